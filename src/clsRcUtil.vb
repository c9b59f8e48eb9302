' Manages the project's .rc resource files and the per-language satellite DLL projects built from
' them in the open solution, reached through oDte. GetRcFiles fills mRcFiles from the project's
' forms-and-controls files, and most other methods hand each clsRcFile the real import, export,
' language and conversion work. The list is Nothing after construction, so GetRcFiles, RcFileScan
' or GetLanguagesFromRc must run before methods that loop over it without a check. RcFileScan
' imports strings, gives each file a string ID range, then scans dialogs and menus with
' mCurrentScan set, so NewStringIdFromResourceH tries the file being scanned first. Satellite
' projects are named ProjectName_IetfTag and found by a recursive search of the solution.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports EnvDTE80
Imports Wintellect.PowerCollections
Imports VB = Microsoft.VisualBasic

Class clsRcUtil
    Private mMLProject As clsProject
    ''' <summary>
    ''' Nothing until GetRcFiles runs; only ChangeOriginalLanguage checks for Nothing before using
    ''' it.
    ''' </summary>
    Private mRcFiles As List(Of clsRcFile)
    ''' <summary>
    ''' Set only inside RcFileScan's dialog and menu loop, and cleared after each file, so
    ''' NewStringIdFromResourceH tries that file first only while it is being scanned.
    ''' </summary>
    Private mCurrentScan As clsRcFile = Nothing

    Sub New(ByVal MLProject As clsProject)
        mMLProject = MLProject
        mRcFiles = Nothing
    End Sub

    ReadOnly Property RcFiles() As List(Of clsRcFile)
        Get
            Return mRcFiles
        End Get
    End Property

    ''' <summary>
    ''' Builds a new list on each call from the first file name of each file's Pit. A name is kept
    ''' only if it ends in .rc (any case), exists on disk, and is not already covered by an earlier
    ''' entry's ContainsFile, so shared or repeated files yield one clsRcFile.
    ''' </summary>
    Function GetRcFiles() As List(Of clsRcFile)
        mRcFiles = New List(Of clsRcFile)

        For Each fm As clsFile In mMLProject.FormsAndControls.Files
            Dim fname As String = fm.Pit.FileNames(0)
            If fname.ToLower.EndsWith(".rc") AndAlso File.Exists(fname) AndAlso Not mRcFiles.Any(Function(r) r.ContainsFile(fname)) Then
                mRcFiles.Add(New clsRcFile(mMLProject, fname, fm))
            End If
        Next

        Return mRcFiles
    End Function

    ''' <summary>
    ''' The order is fixed: preprocessor defines are set on the main project first, then satellite
    ''' projects are added or removed, and only then are strings written. RegenerateForLanguages
    ''' reaches only the single-file export.
    ''' </summary>
    Sub ExportRcStrings(ByVal RegenerateForLanguages As Boolean)
        ' Add or remove preprocessor defines AFX_RESOURCE_DLL and AFX_TARG_xxx
        ' in the Unmanaged exe.
        If mMLProject.MfcSatelliteDlls Then
            AddPreprocessorDefines(mMLProject.Project, mMLProject.OriginalCultureInfo)
        Else
            RemovePreprocessorDefines(mMLProject.Project)
        End If

        ' If the project uses satellite DLLs, make sure any missing satellite DLLs
        ' are added, although don't actually add the IDR_MAINFRAME .rc file to the
        ' project file since the satellite DLL project will be the main .rc file.
        If mMLProject.MfcSatelliteDlls AndAlso mMLProject.GenerateMfcSatelliteDlls Then
            For Each mci As MyCultureInfo In mMLProject.Languages
                Dim SatProjectName As String = mMLProject.ProjectName & "_" & mci.IetfTag
                Dim prjSatDll As EnvDTE.Project = FindSatelliteDllProject(SatProjectName)

                ' A satellite project for the original language exists only when
                ' MfcSatForOriginalLang is set; otherwise one found for that tag is removed from
                ' the solution. A failure to add a project is shown in an error form, and the loop
                ' goes on to the next language.
                If mMLProject.MfcSatForOriginalLang OrElse mci.IetfTag <> mMLProject.OriginalIetfTag Then
                    If prjSatDll Is Nothing Then
                        Try
                            prjSatDll = AddSatelliteDllProject(SatProjectName, mci)
                        Catch ex As Exception
                            Using frm As New frmError()
                                frm.ShowError(ex, "Error adding satellite DLL")
                            End Using
                        End Try
                    End If
                Else
                    If Not prjSatDll Is Nothing Then
                        oDte.Solution.Remove(prjSatDll)
                    End If
                End If
            Next
        End If

        If mMLProject.MfcPerLanguageRcFile Then
            For Each r As clsRcFile In mRcFiles
                r.ExportRcStringsToMultipleFiles()
            Next
        Else
            For Each r As clsRcFile In mRcFiles
                r.ExportRcStringsToFile(RegenerateForLanguages)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each file is rewritten first, then existing satellite projects are switched to the new .rc
    ''' names; ConvertToSingleRcFiles follows the same order.
    ''' </summary>
    Sub ConvertToMultipleRcFiles()
        For Each r As clsRcFile In mRcFiles
            r.ConvertToMultipleRcFiles()
        Next
        SwitchRcFilesInSatelliteDlls()
    End Sub

    Sub ConvertToSingleRcFiles()
        For Each r As clsRcFile In mRcFiles
            r.ConvertToSingleRcFiles()
        Next
        SwitchRcFilesInSatelliteDlls()
    End Sub

    ''' <summary>
    ''' Only refreshes satellite projects that already exist; languages without one are skipped and
    ''' nothing is created here.
    ''' </summary>
    Private Sub SwitchRcFilesInSatelliteDlls()
        If mMLProject.MfcSatelliteDlls Then
            For Each mci As MyCultureInfo In mMLProject.Languages
                Dim SatProjectName As String = mMLProject.ProjectName & "_" & mci.IetfTag
                Dim prjSatDll As EnvDTE.Project = FindSatelliteDllProject(SatProjectName)

                If Not prjSatDll Is Nothing Then
                    SwitchRcFilesInSatelliteDll(prjSatDll, mci)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Forms and controls are reinitialised so the rebuilt .rc list reflects the current project.
    ''' LanguageAdded is passed to every file in turn, and any of them may set it.
    ''' </summary>
    Sub GetLanguagesFromRc(ByRef LanguageAdded As Boolean)
        mMLProject.InitialiseFormsAndControls()

        Dim RcFiles As List(Of clsRcFile) = GetRcFiles()

        For Each r As clsRcFile In RcFiles
            r.GetLanguagesFromRcFile(LanguageAdded)
        Next
    End Sub

    ''' <summary>
    ''' StringsImported is reset here and then set by any file that imports strings;
    ''' NewLanguageAdded is collected from each file but not returned.
    ''' </summary>
    Sub ImportAllRcStrings(ByRef StringsImported As Boolean)
        Dim NewLanguageAdded As Boolean = False

        StringsImported = False

        For Each r As clsRcFile In mRcFiles
            r.ImportAllRcStringsFromFile(StringsImported, NewLanguageAdded)
        Next
    End Sub

    Sub RemoveLanguageFromRcFiles(ByVal IetfTag As String)
        For Each r As clsRcFile In mRcFiles
            r.RemoveLanguageFromRcFiles(IetfTag)
        Next
    End Sub

    Sub ChangeOriginalLanguage(ByVal OldMci As MyCultureInfo, ByVal NewMci As MyCultureInfo)
        If Not mRcFiles Is Nothing Then
            For Each r As clsRcFile In mRcFiles
                r.ChangeOriginalLanguage(OldMci, NewMci)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Assigns consecutive string ID ranges after sorting with CompareMinStringID. Example with
    ''' three unset files: the first gets 128, the second 128+4096=4224, which the mask leaves at
    ''' 4224, so the first gets MaxStringID 4223; the third gets 8320 and the second MaxStringID
    ''' 8319. The last file's MaxStringID is not set here.
    ''' </summary>
    Sub SetMaxStringIdForRcFiles()
        If mRcFiles.Count > 0 Then
            mRcFiles.Sort(AddressOf clsRcFile.CompareMinStringID)

            Dim CurrentMinStringId As Integer = mRcFiles.Item(0).MinStringID

            ' If first .rc file has MinStringId unset, set it to same as normal managed projects.
            If CurrentMinStringId = clsRcFile.UNDEFINED_STRING_ID Then
                CurrentMinStringId = 128
                mRcFiles.Item(0).MinStringID = CurrentMinStringId
            End If

            For i As Integer = 0 To mRcFiles.Count - 2
                Dim NextMinStringId As Integer = mRcFiles.Item(i + 1).MinStringID

                ' If MinStringId is still unset for this .rc file, set it to
                ' 4096 above the previous one.  Also round it down to a
                ' multiple of 16 as required by .rc file string tables.
                If NextMinStringId = clsRcFile.UNDEFINED_STRING_ID Then
                    NextMinStringId = CurrentMinStringId + 4096
                    mRcFiles.Item(i + 1).MinStringID = NextMinStringId
                End If
                ' The masked value feeds the previous file's MaxStringID and the next step, but is
                ' not stored back into MinStringID; a set value of 300 gives 288, so the previous
                ' maximum is 287. The mask also drops any bits above 15.
                NextMinStringId = NextMinStringId And &HFFF0

                CurrentMinStringId = NextMinStringId
                mRcFiles.Item(i).MaxStringID = NextMinStringId - 1
            Next

        End If
    End Sub

    ''' <summary>
    ''' A project of the first Kind matches when its name equals ProjectName ignoring case. A
    ''' project of the second Kind is searched through its items by FindSatelliteDllProjectInFolder,
    ''' which calls back here, so nesting of any depth is covered. Kind is upper-cased so lowercase
    ''' GUID text still matches.
    ''' </summary>
    Private Function CheckSatelliteDllProject(ByVal Proj As EnvDTE.Project, ByVal ProjectName As String) As EnvDTE.Project
        Dim Result As EnvDTE.Project = Nothing

        If Proj.Kind.ToUpper = "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}" AndAlso String.Compare(Proj.Name, ProjectName, True) = 0 Then
            Result = Proj
        ElseIf Proj.Kind.ToUpper = "{66A26720-8FB5-11D2-AA7E-00C04F688DDE}" Then
            Result = FindSatelliteDllProjectInFolder(Proj, ProjectName)
        End If

        Return Result
    End Function

    Private Function FindSatelliteDllProjectInFolder(ByVal Folder As EnvDTE.Project, ByVal ProjectName As String) As EnvDTE.Project
        Dim Result As EnvDTE.Project = Nothing

        ' Only items that carry a SubProject are checked, and the first match ends the search.
        For Each Proj As EnvDTE.ProjectItem In Folder.ProjectItems
            If Not Proj.SubProject Is Nothing AndAlso TypeOf (Proj.SubProject) Is EnvDTE.Project Then
                Result = CheckSatelliteDllProject(Proj.SubProject, ProjectName)

                If Not Result Is Nothing Then
                    Exit For
                End If
            End If
        Next

        Return Result
    End Function

    Private Function FindSatelliteDllProject(ByVal ProjectName As String) As EnvDTE.Project
        Dim Result As EnvDTE.Project = Nothing

        ' DTE collections are indexed from 1, hence 1 To Count; the first top-level project that
        ' contains a match wins.
        For n As Integer = 1 To oDte.Solution.Projects.Count
            If TypeOf (oDte.Solution.Projects.Item(n)) Is EnvDTE.Project Then
                Result = CheckSatelliteDllProject(oDte.Solution.Projects.Item(n), ProjectName)

                If Not Result Is Nothing Then
                    Exit For
                End If
            End If
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Works through late binding on the project's Object. In each configuration that has a
    ''' resource compiler tool, AFX_RESOURCE_DLL and AFX_TARG_ plus the culture's three-letter
    ''' Windows language name (en-US gives AFX_TARG_ENU) are added when a substring test does not
    ''' find them, and the tool's Culture is set to the LCID. Errors are shown in frmError, not
    ''' thrown, so callers carry on.
    ''' </summary>
    Private Sub AddPreprocessorDefines(ByVal DteProject As EnvDTE.Project, ByVal ci As Globalization.CultureInfo)
        Try
            Dim VcProj As Object = DteProject.Object

            If Not VcProj Is Nothing Then
                Dim InterfaceDefineThisLangId As String = "AFX_TARG_" & ci.ThreeLetterWindowsLanguageName

                For Each VcCfg In VcProj.Configurations
                    Dim VcRcTool = VcCfg.Tools.Item("VCResourceCompilerTool")
                    If Not VcRcTool Is Nothing Then
                        Dim PrepDefs As String = VcRcTool.PreprocessorDefinitions

                        If PrepDefs.Length = 0 Then
                            PrepDefs = "AFX_RESOURCE_DLL;" & InterfaceDefineThisLangId
                        Else
                            If Not PrepDefs.Contains("AFX_RESOURCE_DLL") Then
                                PrepDefs &= ";AFX_RESOURCE_DLL"
                            End If

                            If Not PrepDefs.Contains(InterfaceDefineThisLangId) Then
                                PrepDefs &= ";" & InterfaceDefineThisLangId
                            End If
                        End If

                        VcRcTool.PreprocessorDefinitions = PrepDefs

                        VcRcTool.Culture = ci.LCID
                    End If

                Next
            End If

        Catch ex As Exception
            Using frm As New frmError()
                frm.ShowError(ex, "Error adding preprocessor defines AFX_RESOURCE_DLL and AFX_TARG_xxx")
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' Commas are turned into semicolons, both defines are stripped, and semicolon runs are
    ''' collapsed. Example: "WIN32;AFX_RESOURCE_DLL;AFX_TARG_ENU" becomes "WIN32;;AFX_TARG_ENU",
    ''' then "WIN32;;", then "WIN32;".
    ''' </summary>
    Private Sub RemovePreprocessorDefines(ByVal DteProject As EnvDTE.Project)
        Try
            Dim VcProj As Object = DteProject.Object

            If Not VcProj Is Nothing Then
                For Each VcCfg In VcProj.Configurations
                    Dim VcRcTool = VcCfg.Tools.Item("VCResourceCompilerTool")
                    If Not VcRcTool Is Nothing Then
                        Dim PrepDefs As String = VcRcTool.PreprocessorDefinitions
                        Dim OrigSize As Integer = PrepDefs.Length

                        PrepDefs = PrepDefs.Replace(",", ";")
                        PrepDefs = PrepDefs.Replace("AFX_RESOURCE_DLL", "")
                        PrepDefs = Regex.Replace(PrepDefs, "AFX_TARG_[^;]*", "")
                        Do While PrepDefs.Contains(";;")
                            PrepDefs = PrepDefs.Replace(";;", ";")
                        Loop

                        If PrepDefs = ";" Then
                            PrepDefs = ""
                        End If

                        ' Written back only when shorter, so configurations without either define,
                        ' including ones where only commas changed, are left as they were.
                        If PrepDefs.Length < OrigSize Then
                            VcRcTool.PreprocessorDefinitions = PrepDefs
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            Using frm As New frmError()
                frm.ShowError(ex, "Error removing preprocessor defines AFX_RESOURCE_DLL and AFX_TARG_xxx")
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' The project folder is BaseDirectory\ProjectName. The template is copied only when no project
    ''' file is there yet, so an existing one is reused. The project is then added to the solution,
    ''' renamed and given the language's defines.
    ''' </summary>
    Private Function AddSatelliteDllProject(ByVal ProjectName As String, ByVal mci As MyCultureInfo) As EnvDTE.Project
        Dim IetfTag As String = mci.IetfTag
        Dim VcTmpl As String = AddInSettings.Unmanaged_SatelliteDll_prj
        Dim SatDllThisLangPath As String = Path.Combine(mMLProject.BaseDirectory, ProjectName)
        Directory.CreateDirectory(SatDllThisLangPath)
        ' Returns Nothing after telling the user; ExportRcStrings then leaves that language
        ' without a satellite project.
        If Not Directory.Exists(SatDllThisLangPath) Then
            clsMessage.ShowMessage(String.Format("Failed to create the directory: {0}", SatDllThisLangPath), MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            Return Nothing
        End If
        Dim VcprojFileName As String = ProjectName & Path.GetExtension(VcTmpl)
        Dim VcProjThisLang As String = Path.Combine(SatDllThisLangPath, VcprojFileName)

        If Not File.Exists(VcProjThisLang) Then
            File.Copy(VcTmpl, VcProjThisLang)
        End If

        Dim VcProjThisLangPrj As EnvDTE.Project = oDte.Solution.AddFromFile(VcProjThisLang, False)
        VcProjThisLangPrj.Name = ProjectName

        ' Add the preprocessor defines AFX_RESOURCE_DLL and AFX_TARG_xxx.
        AddPreprocessorDefines(VcProjThisLangPrj, mci.CultureInfo)

        Dim VcProjThisLangObj As Object = VcProjThisLangPrj.Object
        Dim VcProjMainObj As Object = mMLProject.Project.Object

        ' Configurations are paired by name and platform. The main project's output path is
        ' adjusted because the satellite project sits one folder deeper: ".\Release" and "Release"
        ' both become "..\Release\fr-FR\", while $(SolutionDir) and rooted paths only gain the
        ' trailing tag folder.
        For Each VcProjThisLangCfg In VcProjThisLangObj.Configurations
            For Each VcProjMainCfg In VcProjMainObj.Configurations
                If VcProjMainCfg.Name = VcProjThisLangCfg.Name AndAlso VcProjMainCfg.Platform.Name = VcProjThisLangCfg.Platform.Name Then
                    Dim RelativeOutDir As String = CStr(VcProjMainCfg.OutputDirectory)

                    If RelativeOutDir.StartsWith(".\") Then
                        RelativeOutDir = "." & RelativeOutDir
                    ElseIf Not RelativeOutDir.StartsWith("$(SolutionDir)") AndAlso Not Path.IsPathRooted(RelativeOutDir) Then
                        RelativeOutDir = "..\" & RelativeOutDir
                    End If

                    If Not RelativeOutDir.EndsWith("\") Then
                        RelativeOutDir &= "\"
                    End If

                    RelativeOutDir &= IetfTag & "\"
                    VcProjThisLangCfg.OutputDirectory = RelativeOutDir
                End If
            Next
        Next

        ' Each .rc file, or its per-language name_tag.rc when per-language files are used, is
        ' added. Header files are added at most once, compared in lower case, and only if they
        ' exist on disk.
        Dim AddedFiles As New [Set](Of String)
        For Each rc As clsRcFile In mRcFiles
            Dim FullPath As String = rc.FullPath

            If mMLProject.MfcPerLanguageRcFile Then
                Dim NewFileNoExt As String = Path.GetFileNameWithoutExtension(FullPath)
                FullPath = Path.Combine(Path.GetDirectoryName(FullPath), NewFileNoExt & "_" & mci.IetfTag & ".rc")
            End If

            VcProjThisLangPrj.ProjectItems.AddFromFile(FullPath)

            Dim HFile As String = rc.HFile
            If HFile.Length > 0 AndAlso Not AddedFiles.Contains(HFile.ToLower()) Then
                If File.Exists(HFile) Then
                    VcProjThisLangPrj.ProjectItems.AddFromFile(HFile)
                End If
                AddedFiles.Add(HFile.ToLower())
            End If
        Next

        Return VcProjThisLangPrj
    End Function

    Private Sub SwitchRcFilesInSatelliteDll(ByVal SatelliteDllProject As EnvDTE.Project, ByVal mci As MyCultureInfo)
        ' Walks backwards because removing an item shifts the indexes of later ones; the name test
        ' on .rc ignores case.
        For n As Integer = SatelliteDllProject.ProjectItems.Count To 1 Step -1
            Dim pi As EnvDTE.ProjectItem = SatelliteDllProject.ProjectItems.Item(n)
            If pi.Name.EndsWith(".rc", True, Nothing) Then
                pi.Remove()
            End If
        Next

        For Each rc As clsRcFile In mRcFiles
            Dim FullPath As String = rc.FullPath

            If mMLProject.MfcPerLanguageRcFile Then
                Dim NewFileNoExt As String = Path.GetFileNameWithoutExtension(FullPath)
                FullPath = Path.Combine(Path.GetDirectoryName(FullPath), NewFileNoExt & "_" & mci.IetfTag & ".rc")
            End If

            ' Unlike AddSatelliteDllProject, only .rc files that exist on disk are added back.
            If File.Exists(FullPath) Then
                SatelliteDllProject.ProjectItems.AddFromFile(FullPath)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Result starts at 128 and is passed to each NewStringId call. If no file reports a free ID,
    ''' whatever Result holds at that point is returned: 128 unless a call changed it. The fallback
    ''' loop follows mRcFiles order and includes the file being scanned again.
    ''' </summary>
    Function NewStringIdFromResourceH(ByRef ResourceName As String) As Integer
        ' First try to find free StringID in the current .rc file, if scanning,
        ' otherwise try all files.
        Dim FreeIdFound As Boolean = False
        Dim Result As Integer = 128
        If Not mCurrentScan Is Nothing Then
            FreeIdFound = mCurrentScan.NewStringId(Result, ResourceName)
        End If

        If Not FreeIdFound Then
            For Each r As clsRcFile In mRcFiles
                FreeIdFound = r.NewStringId(Result, ResourceName)
                If FreeIdFound Then
                    Exit For
                End If
            Next

        End If

        Return Result
    End Function

    Sub RcFileScan(ByRef LanguageAdded As Boolean)
        ' Find all .rc files
        GetRcFiles()

        If mRcFiles.Count > 0 Then
            ' Three steps per file are planned to match the increments that follow: one while
            ' importing and two while scanning.
            Call InitProgressBar(3 * mRcFiles.Count, String.Format(ml_string(1639, "Scanning .rc files: {0}"), mMLProject.ProjectName))

            ' Find all strings in the .rc files
            For Each r As clsRcFile In mRcFiles
                spProgressGlobal.Text = String.Format(ml_string(1640, "Reading strings from {0}"), r.InternalName)
                r.ImportRcFileStrings(LanguageAdded)
                IncrementProgressBar()
            Next

            ' Ranges are assigned after every file's strings are imported and before any scan, so
            ' IDs allocated during scanning use the final ranges.
            SetMaxStringIdForRcFiles()

            ' Now we have to scan them comparing with our database of strings
            ' The idea here is that we find a string, use the existing
            ' resourceID (eg IDS_xxx) if we have it, or if not, we try to find
            ' a free ID in the range for that .rc file (and if we can't we fail!)

            ' Find all dialogs and menus in all resources
            For Each r As clsRcFile In mRcFiles
                ' Points NewStringIdFromResourceH at this file during its scan; it is cleared
                ' afterwards so later calls search every file.
                mCurrentScan = r
                spProgressGlobal.Text = String.Format(ml_string(1641, "Removing ID_STATIC from {0}"), r.InternalName)
                r.RemoveIdcStaticInFile_2()
                IncrementProgressBar()
                spProgressGlobal.Text = String.Format(ml_string(1642, "Scanning dialogs and menus in {0}"), r.InternalName)
                r.ScanSingleRcFileEx()
                IncrementProgressBar()
                mCurrentScan = Nothing
            Next
        End If

    End Sub

End Class
