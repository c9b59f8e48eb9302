Imports MultiLangUtil
Imports System.IO
Imports System.Text
Imports EnvDTE
Imports System.Resources
Imports System.ComponentModel.Design
Imports VSLangProj
Imports Wintellect.PowerCollections

''' <summary>
''' Exports translations to resx files for one clsProject and registers those files as project items
''' with suitable code generators.
''' </summary>
Friend Class clsResXUtil

    Private mMLProject As clsProject

    Public Sub New(ByVal MLProject As clsProject)
        mMLProject = MLProject
    End Sub

    ''' <summary>Called when "Export after transfer" is checked.</summary>
    Friend Sub ExportToResx_AllStr_AllLang(ByVal ResxPitArray As clsProjectItemArray, ByVal WithProgress As enumProgress)
        ' Exports every project language, including the original one when ResxForOriginalLang is
        ' set.
        ExportToResx_AllStr_SelLang(ResxPitArray, mMLProject.Languages, WithProgress)
    End Sub

    ''' <summary>Called when "Export after transfer" is checked.</summary>
    Friend Sub ExportToResx_AllStr_SelLang(ByVal ResxPitArray As clsProjectItemArray, ByVal SelectedLanguages As MyCultureInfoCollection, ByVal WithProgress As enumProgress)
        ' The neutral file is written first, then one satellite file per language. The progress
        ' bar advances once for the neutral file and once for each language that is actually
        ' exported.
        modGlobal.oOutputPane.OutputString("in ExportToResx_AllStr_SelLang" & vbCrLf)
        Try
            'Export the neutral file
            ExportToResx_AllStr_Neutral(ResxPitArray)

            If WithProgress = enumProgress.WithProgress Then
                modProgress.IncrementProgressBar()
            End If

            'Export the satellite files
            For Each mci As MyCultureInfo In SelectedLanguages
                'Export to the original language resx file is also in resx format in an LPP project.
                If mMLProject.ResxForOriginalLang OrElse Not mMLProject.IsOriginalLanguage(mci) Then
                    ExportToResx_AllStr_SingleLang(ResxPitArray, mci)
                    If WithProgress = enumProgress.WithProgress Then
                        modProgress.IncrementProgressBar()
                    End If
                End If
            Next
        Catch ex As Exception
            'Sometimes we get a "Key not valid for dictionary" or 
            'InvalidOperationException: "backingStore is being enumerated"
            'former from ITranslationStore.TranslationForIDAndLang
            'and latter from custom dict class.
            Dim fError As New frmError
            fError.ShowError(ex, "Unhandled error")
        End Try

    End Sub

    ''' <summary>
    ''' For each global resource, the original language rewrites the neutral resx. Every selected
    ''' language, the original one included, also gets a tagged resx next to the main item.
    ''' </summary>
    Friend Sub ExportAdditionalGlobalResources(ByVal ResxPitArray As clsProjectItemArray, ByVal SelectedLanguages As MyCultureInfoCollection, ByVal WithProgress As enumProgress)
        modGlobal.oOutputPane.OutputString("in ExportAdditionalGlobalResources" & vbCrLf)
        Try
            For Each foc As clsFormOrControl In mMLProject.FormsAndControls.GlobalResources
                Dim mainPit As EnvDTE.ProjectItem = foc.MainPit
                Dim directory As String = System.IO.Path.GetDirectoryName(mainPit.FileNames(0))
                Dim fileNameWithoutExt As String = IO.Path.GetFileNameWithoutExtension(foc.InternalName)
                Dim writeToProject As Boolean = IsWPF(foc.UiType)

                For Each mci As MyCultureInfo In SelectedLanguages
                    Dim localizableFileShortName As String
                    Dim localizableFileFullName As String

                    If mci.IetfTag = mMLProject.OriginalIetfTag Then
                        ' An open code view is closed with its changes saved before the neutral
                        ' file is overwritten, so editor and disk do not diverge.
                        If mainPit.IsOpen(EnvDTE.Constants.vsViewKindCode) Then
                            mainPit.Open(EnvDTE.Constants.vsViewKindCode).Close(vsSaveChanges.vsSaveChangesYes)
                        End If

                        'In this case we export global strings to the "neutral" file
                        localizableFileShortName = fileNameWithoutExt & ".resx"
                        localizableFileFullName = directory & "\" & localizableFileShortName

                        Log("Exporting to " & localizableFileFullName)
                        ' Passing DeletedResources lets keys removed from the global resource
                        ' disappear from the neutral file.
                        Dim bWroteFile As Boolean = mMLProject.ResXUtil.ExportToResxSingleCulture(localizableFileFullName, foc.InternalName, "", False, foc.DeletedResources)
                        If bWroteFile Then
                            SetAndRunCustomTool(mainPit, False)
                        End If
                    End If

                    localizableFileShortName = fileNameWithoutExt & "." & mci.IetfTag & ".resx"
                    localizableFileFullName = directory & "\" & localizableFileShortName

                    Log("Exporting to " & localizableFileFullName)
                    Dim bWasWritten As Boolean = Me.ExportToResxSingleCulture(localizableFileFullName, foc.InternalName, mci.IetfTag, False)
                    If bWasWritten Then
                        AddResxToProjectLocalOrGlobal(ResxPitArray, mainPit, localizableFileFullName, writeToProject, False, False)
                    End If
                    ' The dirty flag is cleared even when nothing was written for this language.
                    foc.ClearDirtyLanguage(mci.IetfTag)
                Next
            Next
        Catch ex As Exception
            'Sometimes we get a "Key not valid for dictionary" or 
            'InvalidOperationException: "backingStore is being enumerated"
            'former from ITranslationStore.TranslationForIDAndLang
            'and latter from custom dict class.
            Dim fError As New frmError
            fError.ShowError(ex, "Unhandled error")
        End Try

    End Sub

    ''' <summary>
    ''' Writes MultiLang.resx from the original-language translations. The file is fully regenerated
    ''' each time, so nothing from an earlier file is merged.
    ''' </summary>
    Friend Sub ExportToResx_AllStr_Neutral(ByVal ResxPitArray As clsProjectItemArray)
        Try
            If mMLProject.GenerateMultilangResx Then
                Dim multiLangDir As String = mMLProject.GlobalResxDirectory
                Dim multiLangResxShortName As String = "MultiLang.resx"
                Dim multiLangResx As String = multiLangDir & "\" & multiLangResxShortName
                Log("Exporting to " & multiLangResx)

                ' The export goes ahead only when CheckOutAndCheckReadOnly returns False.
                ' Otherwise the file is left as it is.
                If Not CheckOutAndCheckReadOnly(multiLangResx) Then
                    'Original language strings go into main MultiLang.resx file
                    Dim translations As ICollection(Of ITranslation) = mMLProject.TranslationStore.TranslationsForLang(mMLProject.OriginalIetfTag, ITranslationStore.SortTranslations.stNone)
                    System.IO.Directory.CreateDirectory(multiLangDir)

                    Dim resxWriter As ResXResourceWriter
                    Dim strId As Integer
                    Dim strText, resourceName As String
                    Log("Creating Resource Writer object")
                    resxWriter = New ResXResourceWriter(multiLangResx)
                    If resxWriter IsNot Nothing Then
                        Log("Resource Writer object created.")
                    End If

                    'Write all strings into multilang.resx
                    For Each translation In translations
                        ' Resource names are "_" plus the string ID. Example: ID 42 becomes "_42".
                        strId = translation.ID
                        strText = translation.Text
                        resourceName = "_" & Convert.ToString(strId)
                        ' An empty or missing text is written as one space, never as an empty
                        ' value.
                        If String.IsNullOrEmpty(strText) Then
                            strText = " "
                        End If
                        Dim resXDataNode As New ResXDataNode(resourceName, strText)
                        Dim stringId As IStringID = mMLProject.TranslationStore.GetStringID(strId)

                        If stringId IsNot Nothing Then
                            ' The neutral file carries the string's comment. Satellite files carry
                            ' the translation status instead.
                            resXDataNode.Comment = stringId.Comment
                        End If

                        resxWriter.AddResource(resXDataNode)
                    Next
                    Log("About to call ResourceWriter.Generate.")
                    resxWriter.OpenIfEmpty()
                    resxWriter.Generate()
                    resxWriter.Close()

                    ' The global file counts as WPF as soon as the project has at least one WPF
                    ' form or control.
                    Dim bWpf As Boolean = (mMLProject.FormsAndControls.WpfCount > 0)
                    AddGlobalResxToProject(ResxPitArray, bWpf, multiLangResx, True)
                End If
            End If
        Catch ex As Exception
            Dim fError As New frmError
            fError.ShowError(ex, "Unhandled error")
        End Try

    End Sub

    ''' <summary>Adds a "MultiLang.resx" resource file as ProjectItem.</summary>
    Friend Sub CreateNamedResourceFile()
        Try
            ' Creates the named-resources file only if no file with that internal name is
            ' registered yet. An existing file of that name on disk is replaced by an empty resx.
            Dim fileClass As clsFile = mMLProject.FormsAndControls.Files.FindByInternalName(mMLProject.FileForNamedResources)
            If fileClass Is Nothing Then
                If mMLProject.WindowsStoreApp Then
                    'Writes the same MultiLang.resx file as SaveNamedResourcesIntoResxFile
                    Dim directory As String = mMLProject.NamedResxDirectory
                    ' For Windows Store apps the file goes into a subfolder named after the
                    ' original IETF tag.
                    Dim resourceDir As String = mMLProject.NamedResxDirectory & "\" & mMLProject.OriginalIetfTag
                    Dim shortName As String = mMLProject.FileForNamedResources
                    Dim namedResourceFile As String = resourceDir & "\" & shortName
                    Log("Creating " & namedResourceFile)

                    IO.Directory.CreateDirectory(resourceDir)
                    Dim resxWriter As New ResXResourceWriter(namedResourceFile)
                    resxWriter.OpenIfEmpty()
                    resxWriter.Generate()
                    resxWriter.Close()

                    Log("Adding resource file {0} to project.", namedResourceFile)

                    ' Store apps use BuildAction None and no custom tool. MultiLang.resx then
                    ' yields a single generated class and no compiled satellite.
                    Dim pit As ProjectItem = mMLProject.Project.ProjectItems.AddFromFile(namedResourceFile)
                    'By setting "None", WindowsStoreApp doesn't compile the resx file to "obj/debug/multilang.xx.Resor".
                    pit.Properties.Item("BuildAction").Value = prjBuildAction.prjBuildActionNone

                    'Make sure MultiLang.resx only gets its resource compiled to ml_resources class once! Set these properties
                    'only for MultiLang.resx. Other localized files have this set to "ResXFileCodeGenerator"
                    'for resx files, and "VbMyResourcesResXFileCodeGenerator" for resw files.
                    pit.Properties.Item("CustomTool").Value = ""
                    pit.Properties.Item("CustomToolNamespace").Value = ""

                    fileClass = mMLProject.FormsAndControls.Files.AddProjectItem(mMLProject, pit)
                    Dim newGlobalResource As New clsFormOrControl(fileClass, fileClass, enumFormOrControl.GlobalResourceFile, mMLProject, False, False, "")
                    mMLProject.FormsAndControls.Add(newGlobalResource)

                Else
                    'Writes the same MultiLang.resx file as SaveNamedResourcesIntoResxFile
                    Dim directory As String = mMLProject.NamedResxDirectory
                    Dim shortName As String = mMLProject.FileForNamedResources
                    Dim namedResourceFile As String = directory & "\" & shortName
                    Log("Creating " & namedResourceFile)


                    IO.Directory.CreateDirectory(directory)
                    Dim resxWriter As New ResXResourceWriter(namedResourceFile)
                    resxWriter.OpenIfEmpty()
                    resxWriter.Generate()
                    resxWriter.Close()

                    Log("Adding resource file {0} to project.", namedResourceFile)

                    ' Added as an embedded resource unless the project is C++ or a web project.
                    Dim pit As ProjectItem = AddResxFileToProject(mMLProject.Project.ProjectItems, namedResourceFile)

                    ' Websites get no custom tool. Among the other project types, only
                    ' Silverlight, VB and C# get one here.
                    If Not mMLProject.WebSite Then
                        If mMLProject.SilverlightProject Then
                            pit.Properties.Item("CustomTool").Value = "PublicResXFileCodeGenerator"
                            pit.Properties.Item("CustomToolNamespace").Value = ""
                        Else
                            Select Case mMLProject.ProgrammingLanguage
                                Case enumProgrammingLanguage.clVisualBasic
                                    pit.Properties.Item("CustomTool").Value = "VbMyResourcesResXFileCodeGenerator"
                                    pit.Properties.Item("CustomToolNamespace").Value = "My.Resources"
                                Case enumProgrammingLanguage.clCSharp
                                    pit.Properties.Item("CustomTool").Value = "ResXFileCodeGenerator"
                                    pit.Properties.Item("CustomToolNamespace").Value = ""
                            End Select
                        End If
                    End If

                    fileClass = mMLProject.FormsAndControls.Files.AddProjectItem(mMLProject, pit)
                    Dim newGlobalResource As New clsFormOrControl(fileClass, fileClass, enumFormOrControl.GlobalResourceFile, mMLProject, False, False, "")
                    mMLProject.FormsAndControls.Add(newGlobalResource)

                    ' Only the non-Store branch refreshes the resource prefix from the new item.
                    mMLProject.ReinitResourcePrefix(pit)
                End If
            End If
        Catch ex As Exception
            Dim fError As New frmError
            fError.ShowError(ex, "Unhandled error")
        End Try

    End Sub

    ''' <summary>Sets the custom tool for the specified ProjectItem.</summary>
    ''' <remarks>Called from UpdateAppWithSelectedLanguages to compile the neutral language resource file. Seems to also work for satellite resx files.</remarks>
    Public Sub SetAndRunCustomTool(ByVal Pit As EnvDTE.ProjectItem, ByVal IsLocalResourceFile As Boolean)

        ' Websites keep their custom tool settings, but the tool is still run below.
        If Not mMLProject.WebSite Then
            'These are the settings for the neutral language resx file MultiLang.resx
            'This is included in global or local resources
            If Pit.Name.ToLowerInvariant = "multilang.resx" AndAlso mMLProject.FormsAndControls.Files.FindByProjectItem(Pit) Is Nothing Then
                ' The name test comes before the project-type tests, so MultiLang.resx gets the
                ' public generator with the ml_resources namespace. The comparison ignores case, and
                ' only the exact name matches, not "MultiLang.de.resx". The named-resource file of
                ' the same name (the one among the project's files) keeps the generator it was created
                ' with, whose namespace its named resources are written with.
                Pit.Properties.Item("CustomTool").Value = "PublicResXFileCodeGenerator"
                Pit.Properties.Item("CustomToolNamespace").Value = ml_resources_namespace()

            ElseIf mMLProject.WindowsStoreApp Then
                Pit.Properties.Item("CustomTool").Value = ""
                Pit.Properties.Item("CustomToolNamespace").Value = ""

            ElseIf mMLProject.SilverlightProject Then
                If IsLocalResourceFile Then
                    Pit.Properties.Item("CustomTool").Value = "PublicResXFileCodeGenerator"
                    Pit.Properties.Item("CustomToolNamespace").Value = ml_resources_namespace()
                Else
                    Pit.Properties.Item("CustomTool").Value = "PublicResXFileCodeGenerator"
                    Pit.Properties.Item("CustomToolNamespace").Value = ""
                End If

            ElseIf mMLProject.WPFProject Then
                'In WPF projects, the neutral language resource compiles to Resources, whereas
                'satellite resources compile to Window-/PageNameX, depending on which window/page/component they correspond to.
                If IsLocalResourceFile Then
                    'Namespace is the root namespace. Class name is ml_resources
                    Pit.Properties.Item("CustomTool").Value = "PublicResXFileCodeGenerator"
                    Pit.Properties.Item("CustomToolNamespace").Value = ml_resources_namespace()
                Else
                    Select Case mMLProject.ProgrammingLanguage
                        Case enumProgrammingLanguage.clVisualBasic
                            Pit.Properties.Item("CustomTool").Value = "PublicVbMyResourcesResXFileCodeGenerator"
                            Pit.Properties.Item("CustomToolNamespace").Value = "My.Resources"
                        Case enumProgrammingLanguage.clCSharp
                            'This generates the "ml_resources" class in the "namespace My.Resources"
                            'It seems that the namespace is ignored in the CustomToolNamespace property, preventing
                            'different namespaces for each window.
                            Pit.Properties.Item("CustomTool").Value = "PublicResXFileCodeGenerator"
                            Pit.Properties.Item("CustomToolNamespace").Value = ""
                    End Select
                End If
            Else
                Select Case mMLProject.ProgrammingLanguage
                    Case enumProgrammingLanguage.clVisualBasic
                        Pit.Properties.Item("CustomTool").Value = "VbMyResourcesResXFileCodeGenerator"
                    Case enumProgrammingLanguage.clCSharp
                        Pit.Properties.Item("CustomTool").Value = "PublicResXFileCodeGenerator"
                End Select

                If mMLProject.WebSite Then
                    'In websites we don't set a namespace, otherwise we get
                    'errors "clMyNamespaceCache is not declared".
                    Pit.Properties.Item("CustomToolNamespace").Value = "Resources"
                Else
                    Select Case mMLProject.ProgrammingLanguage
                        Case enumProgrammingLanguage.clVisualBasic
                            Pit.Properties.Item("CustomToolNamespace").Value = "My.Resources"
                        Case enumProgrammingLanguage.clCSharp
                            Pit.Properties.Item("CustomToolNamespace").Value = ""
                    End Select
                End If
            End If
        End If

        Try
            CloseCustomToolGeneratedFile(Pit.Name)
            ' RunCustomTool is only available when the item's Object is a VSProjectItem. Other
            ' items keep their properties without regeneration.
            Dim vsPit As VSLangProj.VSProjectItem = TryCast(Pit.Object, VSLangProj.VSProjectItem)
            If vsPit IsNot Nothing Then
                vsPit.RunCustomTool()
            End If
            ' The patch must run after RunCustomTool, because it edits the freshly generated
            ' designer file.
            If mMLProject.SilverlightProject Then
                'I wanted to avoid that a Silverlight app needs to be compiled twice after an 
                'attempted WCF service call, but so far I couldn't figure out why the call
                'to "NewWithStringId" in the generated ml_resources.vb/cs file fail, apparently
                'because the constructor clasl is not public.
                PatchPublicConstructor(Pit.FileNames(0))
            End If
        Catch ex As Exception
            Using fError As New frmError
                fError.ShowError(ex, "Error running custom tool")
            End Using
        End Try

    End Sub

    ''' <summary>Returns either ml_resources or Rootnamespace.ml_resources</summary>
    Private Function ml_resources_namespace()
        ' VB gets just "ml_resources" because VB adds the root namespace itself. C# needs it
        ' spelled out, e.g. root "MyApp" gives "MyApp.ml_resources".
        Dim namespace1 As String = String.Empty
        Select Case mMLProject.ProgrammingLanguage
            Case enumProgrammingLanguage.clVisualBasic
                namespace1 = "ml_resources"
            Case Else
                Dim sRootNamespace As String = mMLProject.RootNamespace
                If String.IsNullOrEmpty(sRootNamespace) Then
                    namespace1 = "ml_resources"
                Else
                    namespace1 = String.Format("{0}.ml_resources", sRootNamespace)
                End If
        End Select
        Return namespace1
    End Function

    ''' <summary>For no obvious reason we get compiler errors "ml_resources class is not defined in a Silverlight 5 app".
    ''' This utility looks if the NewWithStringId constructor is made public in the generated ml_resources.vb/cs file. If not,
    ''' we do it, and then the app compiles just fine!</summary>
    ''' <param name="FullPathResx">Better would seem to be to have the ResX file name as parameter</param>
    Private Sub PatchPublicConstructor(ByVal FullPathResx As String)
        ' The designer file is derived from the resx path. Example: "C:\p\MultiLang.resx" becomes
        ' "C:\p\MultiLang.designer.vb" or "C:\p\MultiLang.designer.cs". Other languages return
        ' without touching anything.
        Dim designerFileContent As String = Nothing
        Dim designerModifiedContent As String = Nothing
        Dim directory As String = System.IO.Path.GetDirectoryName(FullPathResx)
        Dim fileNameWithoutExt As String = IO.Path.GetFileNameWithoutExtension(FullPathResx)
        Dim fullNameDesignerFile As String = IO.Path.Combine(directory, fileNameWithoutExt)
        Select Case mMLProject.ProgrammingLanguage
            Case enumProgrammingLanguage.clVisualBasic
                fullNameDesignerFile &= ".designer.vb"
            Case enumProgrammingLanguage.clCSharp
                fullNameDesignerFile &= ".designer.cs"
            Case Else
                Return
        End Select
        Using reader As System.IO.StreamReader = GetStreamReader(fullNameDesignerFile)
            designerFileContent = reader.ReadToEnd
        End Using
        'I cut the magic string for search and replace from the file frmMLConfig.Designer.vb, where
        'it's generated with firends.
        Select Case mMLProject.ProgrammingLanguage
            ' VB replaces every "Friend Sub New" in the file. C# replaces every "internal
            ' MultiLang" with "public MultiLang", which covers the constructors.
            Case enumProgrammingLanguage.clVisualBasic
                designerModifiedContent = designerFileContent.Replace("Friend Sub New", "Public Sub New")
            Case enumProgrammingLanguage.clCSharp
                designerModifiedContent = designerFileContent.Replace("internal " & fileNameWithoutExt, "public " & fileNameWithoutExt)
        End Select

        If HasContent(designerModifiedContent) Then
            ' The file is rewritten as UTF-8 with a byte order mark, replacing the generated
            ' content.
            Using sw As New System.IO.StreamWriter(fullNameDesignerFile, False, Encoding.UTF8)
                sw.Write(designerModifiedContent)
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Writes MultiLang.&lt;tag&gt;.resx, e.g. "MultiLang.de-DE.resx", from that language's
    ''' translations.
    ''' </summary>
    Friend Sub ExportToResx_AllStr_SingleLang(ByVal ResxPitArray As clsProjectItemArray, ByVal mci As MyCultureInfo)
        'a MyCultureInfo with an empty iso code can't be saved to a ResX file
        Try
            If mMLProject.GenerateMultilangResx Then
                Dim multiLangDir As String
                Dim multiLangResxShortName As String
                Dim multiLangResx As String
                Dim strId As Integer
                Dim strText, resourceName As String
                Dim ietfTag As String = mci.IetfTag

                multiLangDir = mMLProject.GlobalResxDirectory
                multiLangResxShortName = "MultiLang." & ietfTag & ".resx"
                multiLangResx = multiLangDir & "\" & multiLangResxShortName
                Log("Exporting to " & multiLangResx)
                Log("Creating Resource Writer object")
                If Not CheckOutAndCheckReadOnly(multiLangResx) Then
                    Using resxWriter As New ResXResourceWriter(multiLangResx)

                        Dim translations As ICollection(Of ITranslation) = mMLProject.TranslationStore.TranslationsForLang(ietfTag, ITranslationStore.SortTranslations.stNone)
                        ' With no translations, an empty resx is still generated but is not added
                        ' to the project.
                        If translations.Count > 0 Then
                            'Write all strings into multilang.resx
                            For Each translation In translations
                                strId = translation.ID
                                strText = translation.Text
                                resourceName = "_" & Convert.ToString(strId)
                                If String.IsNullOrEmpty(strText) Then
                                    strText = " "
                                End If
                                Dim resXDataNode As New ResXDataNode(resourceName, strText)
                                ' The comment holds the numeric translation status. Example: a
                                ' status whose value is 2 is stored as "2".
                                resXDataNode.Comment = CType(translation.Status, Integer).ToString
                                resxWriter.AddResource(resXDataNode)
                            Next
                            AddGlobalResxToProject(ResxPitArray, False, multiLangResx, False)
                        End If

                        Log("About to call ResourceWriter.Generate.")
                        resxWriter.OpenIfEmpty()
                        resxWriter.Generate()
                        resxWriter.Close()
                    End Using

                    ' The language is marked clean only when the file passed the check-out and
                    ' read-only test.
                    mci.Dirty = False
                End If
            End If
        Catch ex As Exception
            Dim fError As New frmError
            fError.ShowError(ex, "Unhandled error")
        End Try

    End Sub

    ''' <summary>Stores all resource strings into the CompName.xy.resx in the App_LocalResources Directory.</summary>
    Friend Sub ExportLocalResxForWebProjects(ByVal ResxPitArray As clsProjectItemArray)
        ' Web page resources go to App_LocalResources beside the page. The page extension stays in
        ' the name, e.g. "Default.aspx.resx" and "Default.aspx.de-DE.resx".
        For Each wp As clsFormOrControl In mMLProject.FormsAndControls.WithDesigner
            Dim directory As String = IO.Path.GetDirectoryName(wp.MainPit.FileNames(0)) & "\" & "App_LocalResources"
            Dim fileNameWithoutExt As String = IO.Path.GetFileName(wp.InternalName)
            Dim localizableFileShortName As String = fileNameWithoutExt & ".resx"
            Dim localizableFileFullName As String = directory & "\" & localizableFileShortName

            Log("Exporting to " & localizableFileFullName)
            IO.Directory.CreateDirectory(directory)
            Dim bWasWritten As Boolean = Me.ExportToResxSingleCulture(localizableFileFullName, wp.InternalName, "", False)
            ' The progress bar advances per file attempt, whether or not the file was written.
            IncrementProgressBar()
            If bWasWritten Then
                AddResxToProjectItems(ResxPitArray, mMLProject.Project.ProjectItems, localizableFileFullName, False, True, False)
            End If
            For Each mci As MyCultureInfo In mMLProject.Languages
                'Export to the original language resx file is also in resx format in an LPP project.
                If mMLProject.ResxForOriginalLang OrElse Not mMLProject.IsOriginalLanguage(mci) Then
                    ' The file name uses CultureInfo.Name, while translations are looked up by
                    ' IetfTag.
                    localizableFileShortName = fileNameWithoutExt & "." & mci.CultureInfo.Name & ".resx"
                    localizableFileFullName = directory & "\" & localizableFileShortName

                    Log("Exporting to " & localizableFileFullName)
                    bWasWritten = Me.ExportToResxSingleCulture(localizableFileFullName, wp.InternalName, mci.IetfTag, False)
                    IncrementProgressBar()
                    If bWasWritten Then
                        AddResxToProjectItems(ResxPitArray, mMLProject.Project.ProjectItems, localizableFileFullName, False, False, False)
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>Stores all resource strings for English and set languages into a CompName.Lang.resx file.</summary>
    ''' <remarks>Used when setting is "Export after transfer" - the names of the string would then be CompName.LangNeutral.resx for
    ''' the English strings, and CompName.Lang.resx for satellite translations. This function is similiar to ConvertResxFiles.</remarks>
    Friend Sub ExportLocalResxForWindowsForms(ByVal ResxPitArray As clsProjectItemArray,
                                         ByRef SelectedLanguages As MyCultureInfoCollection,
                                         ByVal CleanUpResourceStrings As Boolean)
        ' Only languages in SelectedLanguages are written, and only for forms and controls that
        ' have a selected designer.
        CloseNonVisibleWindows()
        For Each foc As clsFormOrControl In mMLProject.FormsAndControls.WithDesignerSelected
            Dim writeToProject As Boolean
            writeToProject = IsWPF(foc.UiType)
            Dim directory As String = IO.Path.GetDirectoryName(foc.MainPit.FileNames(0))
            Dim fileNameWithoutExt As String = IO.Path.GetFileNameWithoutExtension(foc.InternalName)
            Dim localizableFileShortName As String = fileNameWithoutExt & ".resx"
            Dim localizableFileFullName As String = directory & "\" & localizableFileShortName

            Log("Exporting to " & localizableFileFullName)
            IO.Directory.CreateDirectory(directory)
            For Each mci As MyCultureInfo In SelectedLanguages
                localizableFileShortName = fileNameWithoutExt & "." & mci.CultureInfo.Name & ".resx"
                localizableFileFullName = directory & "\" & localizableFileShortName

                Log("Exporting to " & localizableFileFullName)
                'Sub-functions Export... set culture-dependent resx properties.
                Dim bWasWritten As Boolean = Me.ExportToResxSingleCulture(localizableFileFullName, foc.InternalName, mci.IetfTag, CleanUpResourceStrings)
                If bWasWritten Then
                    ' Satellite files are nested under the form's own project item, not under the
                    ' project root.
                    AddResxToProjectItems(ResxPitArray, foc.MainPit.ProjectItems, localizableFileFullName, writeToProject, False, True)
                End If
                ' The language is marked clean for the form even when no file was written.
                foc.ClearDirtyLanguage(mci.IetfTag)
                Call IncrementProgressBar()
            Next

        Next

    End Sub

    ''' <summary>Called by clsMultiLangProject.StoreAllResourcesInResX before the new resx file is written. All old resx files
    ''' deleted. If we don't delete the generated resx resources here, the file will get not cleaned!</summary>
    Friend Sub StoreDirtyAspCoreResources(ByVal ResxPitArray As clsProjectItemArray)
        ' AspNetCore resource files live under BaseDirectory\AspNetCoreResourceDirectory, named
        ' after the component with the root namespace removed.
        Dim localizeDirectory As String = IO.Path.Combine(mMLProject.BaseDirectory, mMLProject.AspNetCoreResourceDirectory)
        Dim rootNamespace As String = mMLProject.RootNamespace & "."
        Dim origIetfTag As String = mMLProject.OriginalIetfTag

        For Each filename As String In mMLProject.DirtyAspCoreLanguages.Keys
            Dim deletedResources As ICollection(Of String) = Nothing

            If mMLProject.DeletedAspCoreResources.ContainsKey(filename) Then
                'This puts ISO.resx file into deletion list each time some key was deleted. We
                'need to make sure the invariant file still exists after deletion!
                deletedResources = mMLProject.DeletedAspCoreResources(filename)
                ' When keys were deleted from a file, every project language is marked dirty for
                ' it, so each language file is rewritten and loses the deleted keys.
                For Each ci As MyCultureInfo In mMLProject.Languages
                    mMLProject.DirtyAspCoreLanguages.Add(filename, ci.IetfTag)
                Next
            End If

            Dim componentName As String = filename
            ' The root namespace prefix is stripped case-insensitively. Example: root "MyApp"
            ' turns "MyApp.Controllers.HomeController" into "Controllers.HomeController". With an
            ' empty root namespace the prefix is just ".".
            If componentName.StartsWith(rootNamespace, True, Globalization.CultureInfo.InvariantCulture) Then
                componentName = componentName.Substring(rootNamespace.Length)
            End If
            Dim invariantFile As String = IO.Path.Combine(localizeDirectory, componentName) & ".resx"
            ' Two layouts are possible. One is dotted, as in
            ' "Resources\Controllers.HomeController.resx". The other uses folders, as in
            ' "Resources\Controllers\HomeController.resx". The dotted file is kept if it already
            ' exists; otherwise the folder form is used and its directory is created.
            Dim newInvariantFile As String = IO.Path.Combine(localizeDirectory, componentName.Replace("."c, "\"c)) & ".resx"

            If IO.File.Exists(invariantFile) Then
                newInvariantFile = invariantFile
            End If

            Dim targetDirectory As String = IO.Path.GetDirectoryName(newInvariantFile)
            IO.Directory.CreateDirectory(targetDirectory)
            Dim fileNameWithoutExt As String = IO.Path.GetFileNameWithoutExtension(newInvariantFile)

            ' The neutral file is rewritten only when the original language is dirty for this
            ' file. CleanUpResourceStrings is True here, so strings no longer produced are dropped
            ' from the file.
            If mMLProject.DirtyAspCoreLanguages.Contains(filename, origIetfTag) Then
                'English language is always treated as dirty
                'Always export the neutral - which for LPP is also English. It is not intended as a fallback,
                'but still required.
                If mMLProject.ResXUtil.ExportToResxSingleCulture(newInvariantFile, filename, "", True, deletedResources) Then
                    AddResxToProjectItems(ResxPitArray, mMLProject.Project.ProjectItems, newInvariantFile, False, True, True)
                End If
            End If

            ' Satellite files are written only when the project has more than one language. Each
            ' one sits next to the neutral file, e.g. "HomeController.de-DE.resx".
            If mMLProject.Languages.Count > 1 Then
                'Now export the .xx-XX.resx file(s)
                For Each loc As String In mMLProject.DirtyAspCoreLanguages(filename)
                    ' The original language gets its own tagged file only when ResxForOriginalLang
                    ' is set. Otherwise its texts exist only in the neutral file.
                    If mMLProject.ResxForOriginalLang OrElse loc <> origIetfTag Then
                        Dim targetFileShortName As String = fileNameWithoutExt & "." & loc & ".resx"
                        Dim targetFileFullName As String = targetDirectory & "\" & targetFileShortName
                        Log("Exporting to " & targetFileFullName)
                        If mMLProject.ResXUtil.ExportToResxSingleCulture(targetFileFullName, filename, loc, True, deletedResources) Then
                            mMLProject.ResXUtil.AddResxToProjectItems(ResxPitArray, mMLProject.Project.ProjectItems, targetFileFullName, False, False, True)
                        End If
                    End If
                Next
            End If
        Next

        ' Both dirty lists are cleared even for files whose export wrote nothing or failed, so the
        ' next call starts with empty lists.
        mMLProject.DirtyAspCoreLanguages.Clear()
        mMLProject.DeletedAspCoreResources.Clear()
    End Sub

    Friend Sub StoreAspCoreResources(ByVal ResxPitArray As clsProjectItemArray)
        'Grab a list of all components:
        Dim allComponents As List(Of String) = GetAllClassesInProject2(mMLProject)
        ' Only components listed in ProjectInfo.Components are marked. Other classes in the
        ' project get no resx file.
        Dim builtComponents As ICollection(Of String) = mMLProject.ProjectInfo.Components

        For Each component As String In allComponents
            'We don't have to check here if the resx file of this component needs to be updated
            'because we write the RESX for the neutral language ("en") and every satellite
            'language anyway, regardless if dirty or not.
            If builtComponents.Contains(component) Then
                ' Marking every language dirty for every component turns the following dirty-only
                ' export into a full export.
                For Each mci As MyCultureInfo In mMLProject.Languages
                    mMLProject.DirtyAspCoreLanguages.Add(component, mci.IetfTag)
                Next
            End If
        Next

        StoreDirtyAspCoreResources(ResxPitArray)
    End Sub

    ''' <summary>
    ''' Writes one component's resx for one language and returns True when the file was chosen for
    ''' writing. An empty IetfTag means the neutral file, which takes the original-language texts.
    ''' Nothing happens unless the component has properties or there are deleted resources to drop.
    ''' The result reports the decision to write, and callers use it to decide whether to add the
    ''' file to the project.
    ''' </summary>
    Public Function ExportToResxSingleCulture(ByVal ResXFileName As String,
                                              ByVal CompName As String,
                                              ByVal IetfTag As String,
                                              ByVal CleanUpResourceStrings As Boolean,
                                              Optional ByVal DeletedResources As ICollection(Of String) = Nothing) As Boolean
        Dim writeFile As Boolean = False
        Dim properties As ICollection(Of IControlProperty) = Nothing
        properties = mMLProject.ProjectInfo.PropertiesForComponent(CompName)

        Dim langIetfTag As String
        If properties.Count > 0 OrElse (Not DeletedResources Is Nothing AndAlso DeletedResources.Count > 0) Then
            If IetfTag.Length = 0 Then
                langIetfTag = mMLProject.OriginalIetfTag
            Else
                langIetfTag = IetfTag
            End If
            ' An existing file is always rewritten, even if no translation exists, so deleted or
            ' deselected entries get removed. A new file is created only when at least one
            ' selected property has a translation in langIetfTag.
            If IO.File.Exists(ResXFileName) Then
                writeFile = True
            Else
                For Each ccp As IControlProperty In properties
                    If ccp.Selected Then
                        If mMLProject.TranslationStore.TranslationForIDAndLang(ccp.StringID, langIetfTag) IsNot Nothing Then
                            writeFile = True
                            'Write the resx file even if CleanupResourceStrings is true.
                            Exit For
                        End If
                    End If
                Next
            End If
            If writeFile Then
                If Not CheckOutAndCheckReadOnly(ResXFileName) Then
                    'Always create a backup for merging original translations.
                    'Also if setting is RemoveStrings.

                    Dim bakFileName As String = Nothing
                    ' The old file is renamed to a backup before the new writer opens the same
                    ' path. The backup is the source for merging metadata and unmanaged entries,
                    ' and it is restored if writing fails.
                    If RenameFileToBackup(ResXFileName, bakFileName) Then
                        Dim resXWriter As ResXResourceWriter = Nothing
                        Try
                            resXWriter = New ResXResourceWriter(ResXFileName)
                            'Following code is adopted from LanguageSafeResX. It allows safe editing of .resx files,
                            'where the original text is still kept in the resx file so that intellisense and the designer don't produce invalid code when the original strings were
                            'encoded with non-ASCII characters.
                            Dim writtenResources As New [Set](Of String)(StringComparer.InvariantCultureIgnoreCase)
                            ' writtenResources holds every name the merge steps must not copy
                            ' again from the backup. writtenAndWrittenOut holds only names taken
                            ' from properties, for duplicate detection. Both compare names
                            ' case-insensitively, so "Label1.Text" and "label1.text" count as the
                            ' same resource.
                            Dim writtenAndWrittenOut As New [Set](Of String)(StringComparer.InvariantCultureIgnoreCase)

                            For Each ccp As IControlProperty In properties
                                If writtenAndWrittenOut.Contains(ccp.ResourceName) Then
                                    Log("Duplicate resource name {0} detected for resource file {1}", ccp.ResourceName, ResXFileName)
                                Else
                                    If ccp.Selected Then
                                        Dim propText As String = Nothing
                                        Dim translation As ITranslation = Nothing
                                        translation = mMLProject.TranslationStore.TranslationForIDAndLang(ccp.StringID, langIetfTag)
                                        If translation IsNot Nothing Then
                                            propText = translation.Text
                                        End If
                                        If Not propText Is Nothing Then
                                            Try
                                                Dim dataNode As New ResXDataNode(ccp.ResourceName, propText)
                                                Dim strId As IStringID = mMLProject.TranslationStore.GetStringID(translation.ID)

                                                'Comments prevent resgen to output the text from the comments, leading to
                                                'bloated resources for those .net strings which contain comments in the base language
                                                dataNode.Comment = strId.Comment
                                                ' If building the node fails, for example when
                                                ' GetStringID returns Nothing, the error is
                                                ' reported. The name is still added to both sets
                                                ' below, so the backup's old value for that name is
                                                ' not copied back.
                                                resXWriter.AddResource(dataNode)
                                            Catch ex As Exception
                                                AddError(String.Format(MLString.ml_string(510, "Error exporting resource string. Name={0}. Text={1}"), ccp.ResourceName, propText))
                                            End Try
                                        End If
                                        writtenResources.Add(ccp.ResourceName)
                                        writtenAndWrittenOut.Add(ccp.ResourceName)
                                    Else
                                        ' In a language file, a deselected property is marked as
                                        ' written without writing it, so its old value is dropped
                                        ' from the backup. In the neutral file (empty IetfTag), a
                                        ' deselected property is not marked, so its existing value
                                        ' survives the merge.
                                        If IetfTag.Length <> 0 Then
                                            'Remove property from the selected language file if the
                                            '"Not selected" flag was set.
                                            writtenResources.Add(ccp.ResourceName)
                                        End If
                                    End If
                                End If
                            Next

                            ' Metadata is copied first, and each metadata key is marked as
                            ' written. The data pass below then skips those keys, so no name ends
                            ' up as both metadata and data.
                            If IO.File.Exists(bakFileName) Then
                                Using resxReader As New ResXResourceReader(bakFileName, mMLProject.TypeResolver)
                                    Dim irResxReader As IResourceReader = resxReader
                                    If Not irResxReader Is Nothing Then
                                        resxReader.BasePath = IO.Path.GetDirectoryName(bakFileName)
                                        Dim dic As IDictionaryEnumerator = resxReader.GetMetadataEnumerator
                                        While (dic.MoveNext())
                                            Try
                                                Dim key As String = dic.Key.ToString
                                                If dic.Value Is Nothing Then
                                                    AddError(String.Format(MLString.ml_string(511, "Value of existing resource {0} is NULL/Nothing!"), dic.Key))
                                                ElseIf TypeOf dic.Value Is String Then
                                                    Dim str As String = CStr(dic.Value)
                                                    resXWriter.AddMetadata(key, str)
                                                ElseIf TypeOf dic.Value Is Byte() Then
                                                    Dim buf As Byte() = CType(dic.Value, Byte())
                                                    resXWriter.AddMetadata(key, buf)
                                                Else
                                                    resXWriter.AddMetadata(key, dic.Value)
                                                End If
                                                writtenResources.Add(key)
                                            Catch ex As Exception
                                                AddError(String.Format(MLString.ml_string(512, "Error reexporting existing resource. Name={0}"), dic.Key))
                                            End Try
                                        End While
                                    End If
                                    irResxReader.Close()
                                End Using

                                Using resXReaderWithOriginalData As New ResXResourceReader(bakFileName, mMLProject.TypeResolver)
                                    Dim irResXReaderWithOriginalData As IResourceReader = resXReaderWithOriginalData
                                    If irResXReaderWithOriginalData IsNot Nothing Then
                                        Dim bakDirectory As String = IO.Path.GetDirectoryName(bakFileName)
                                        resXReaderWithOriginalData.BasePath = bakDirectory
                                        resXReaderWithOriginalData.UseResXDataNodes = True
                                        Dim dic As IDictionaryEnumerator = irResXReaderWithOriginalData.GetEnumerator
                                        While dic.MoveNext()
                                            Dim originalResource As DictionaryEntry = CType(dic.Current, DictionaryEntry)
                                            If Not writtenResources.Contains(originalResource.Key.ToString) Then
                                                Dim dataNode As ResXDataNode = CType(originalResource.Value, ResXDataNode)
                                                Dim copyDataNode As Boolean = True
                                                ' A backup string entry is dropped when
                                                ' CleanUpResourceStrings is set or its name is in
                                                ' DeletedResources. Names starting with ">>" are
                                                ' always kept, and so are non-string entries such as
                                                ' images.
                                                If TypeOf dataNode.GetValue(mMLProject.TypeResolver) Is String AndAlso
                                                    Not dataNode.Name.StartsWith(">>") AndAlso
                                                    ((CleanUpResourceStrings) OrElse
                                                     (Not DeletedResources Is Nothing AndAlso
                                                      DeletedResources.Contains(dataNode.Name))) Then
                                                    'If the string is from a Global=False component and not selected, don't put
                                                    'the original value into the new resx file if the RemoveResources flag was
                                                    'set.
                                                    copyDataNode = False
                                                End If
                                                If copyDataNode Then
                                                    ' File references that point into the backup's
                                                    ' directory are rewritten relative to it. Example:
                                                    ' with bakDirectory "C:\p\Forms",
                                                    ' "C:\p\Forms\logo.png" becomes "logo.png". The +1
                                                    ' drops the path separator.
                                                    If dataNode.FileRef IsNot Nothing AndAlso dataNode.FileRef.FileName.StartsWith(bakDirectory) Then
                                                        'Adjust file ref to the new directory the ResX file is written to
                                                        Dim newFileRef As String = dataNode.FileRef.FileName.Substring(bakDirectory.Length + 1)
                                                        dataNode = New ResXDataNode(dataNode.Name, New ResXFileRef(newFileRef, dataNode.FileRef.TypeName))
                                                    End If
                                                    resXWriter.AddResource(dataNode)
                                                End If
                                            End If
                                        End While
                                    End If
                                    irResXReaderWithOriginalData.Close()
                                End Using
                            End If

                            ' Generate must follow both merge passes. The writer takes no more
                            ' resources after Generate.
                            resXWriter.OpenIfEmpty()
                            resXWriter.Generate()
                            resXWriter.Close()
                            resXWriter = Nothing

                        Catch ex As Exception
                            Using fError As New frmError
                                fError.ShowError(ex, "Error exporting to ResX file")
                            End Using
                            If resXWriter IsNot Nothing Then
                                resXWriter.Close()
                                resXWriter = Nothing
                            End If
                            ' The new file is deleted and the backup moved back in its place, so a
                            ' failed export leaves the previous resx unchanged.
                            Try
                                If IO.File.Exists(bakFileName) Then
                                    Log("Restore old resx file after exception")
                                    IO.File.Delete(ResXFileName)
                                    IO.File.Move(bakFileName, ResXFileName)
                                End If
                            Catch ex2 As Exception
                                'We're already in the exception, so we don't generate a further
                                'error message.
                                Log(ex2.GetType.ToString & " restoring resx file after exception")
                            End Try
                        End Try
                        ' This runs after both success and failure. On failure it only finds a
                        ' backup if the restore above did not move it.
                        If IO.File.Exists(bakFileName) Then
                            Try
                                'The function caller will insert a backup line into
                                'the undo file. Here we delete the backup *after* writing
                                'the new resx file.
                                Log("After export: Deleting " & bakFileName)
                                IO.File.Delete(bakFileName)
                            Catch ex As Exception
                                'Don't want to generate an error message here
                                Log(ex.GetType.ToString & " deleting " & bakFileName)
                            End Try
                        End If
                    End If
                End If
            End If
        End If

        Return writeFile
    End Function

    ''' <summary>Exports all strings from the original language file to a ResX file for a single component.</summary>
    ''' <param name="Nodes">Selected ResourceNames of a single component, that shall be exported to the language ResX file.
    ''' They are prefixed either with Neutral, mci or Text_ or Text_mci_ to respect the original language resource if the prefixes
    ''' Neutral_ and mci_ are used.</param>
    Public Sub ExportSpecificNodesToOriginalResx(ByVal ResXFileName As String, ByVal CompName As String, ByVal Nodes As List(Of clsLanguageGridRow))
        ' Writes the given grid rows into the component's original-language resx. Existing entries
        ' not covered by a row are kept from the backup, with no cleanup.
        If Not CheckOutAndCheckReadOnly(ResXFileName) Then
            Dim bakFileName As String = Nothing
            If RenameFileToBackup(ResXFileName, bakFileName) Then
                Dim resXWriter As ResXResourceWriter = Nothing
                Try
                    resXWriter = New ResXResourceWriter(ResXFileName)
                    'Following code is adopted from LanguageSafeResX. It allows safe editing of .resx files,
                    'where the original text is still kept in the resx file so that intellisense and the designer don't produce invalid code when the original strings were
                    'encoded with non-ASCII characters.
                    Dim writtenResources As New [Set](Of String)(StringComparer.InvariantCultureIgnoreCase)

                    ' Rows from other components are skipped. Rows whose node type gives no
                    ' resource name are ignored.
                    For Each row As clsLanguageGridRow In Nodes
                        If row.ComponentName = CompName Then
                            Dim resourceName As String = Nothing
                            If IsControls(row.NodeType) Then
                                'GetQualifiedControlName returns ResourceName
                                Dim freeControlNode As clsControlsNodeBase = TryCast(row, clsControlsNodeBase)
                                If freeControlNode IsNot Nothing Then
                                    resourceName = freeControlNode.ResourceName
                                End If
                            ElseIf IsAsp(row.NodeType) Then
                                Dim stringInfo As HtmlStringInfo = TryCast(row.AssociatedObject, HtmlStringInfo)
                                If stringInfo IsNot Nothing Then
                                    resourceName = stringInfo.ResourceName
                                End If
                            ElseIf IsAdditionalResources(row.NodeType) Then
                                resourceName = row.Name
                            End If

                            If resourceName IsNot Nothing Then
                                ' The first row with a given name wins. Later duplicates are only
                                ' logged.
                                If writtenResources.Contains(resourceName) Then
                                    Log("Duplicate resource name {0} detected for resource file {1}", resourceName, ResXFileName)
                                Else
                                    Try
                                        Dim dataNode As New ResXDataNode(resourceName, row.TextForUpdate)
                                        dataNode.Comment = row.Comment
                                        resXWriter.AddResource(dataNode)
                                    Catch ex As Exception
                                        AddError(String.Format(MLString.ml_string(510, "Error exporting resource string. Name={0}. Text={1}"), resourceName, row.OriginalText))
                                    End Try
                                End If
                                writtenResources.Add(resourceName)
                            End If
                        End If
                    Next

                    ' The merge from the backup follows the same two passes as
                    ' ExportToResxSingleCulture: metadata first, then data entries not yet
                    ' written.
                    If IO.File.Exists(bakFileName) Then


                        Using resxReader As New ResXResourceReader(bakFileName, mMLProject.TypeResolver)
                            Dim irResxReader As IResourceReader = resxReader
                            If Not irResxReader Is Nothing Then
                                resxReader.BasePath = IO.Path.GetDirectoryName(bakFileName)
                                Dim dic As IDictionaryEnumerator = resxReader.GetMetadataEnumerator
                                While (dic.MoveNext())
                                    Try
                                        Dim key As String = dic.Key.ToString
                                        If dic.Value Is Nothing Then
                                            AddError(String.Format(MLString.ml_string(511, "Value of existing resource {0} is NULL/Nothing!"), dic.Key))
                                        ElseIf TypeOf dic.Value Is String Then
                                            Dim str As String = CStr(dic.Value)
                                            resXWriter.AddMetadata(key, str)
                                        ElseIf TypeOf dic.Value Is Byte() Then
                                            Dim buf As Byte() = CType(dic.Value, Byte())
                                            resXWriter.AddMetadata(key, buf)
                                        Else
                                            resXWriter.AddMetadata(key, dic.Value)
                                        End If
                                        writtenResources.Add(key)
                                    Catch ex As Exception
                                        AddError(String.Format(MLString.ml_string(512, "Error reexporting existing resource. Name={0}"), dic.Key))
                                    End Try
                                End While
                            End If
                            irResxReader.Close()
                        End Using

                        Using resXReaderWithOriginalData As New ResXResourceReader(bakFileName, mMLProject.TypeResolver)
                            Dim irResXReaderWithOriginalData As IResourceReader = resXReaderWithOriginalData
                            If irResXReaderWithOriginalData IsNot Nothing Then
                                Dim bakDirectory As String = IO.Path.GetDirectoryName(bakFileName)
                                resXReaderWithOriginalData.BasePath = bakDirectory
                                resXReaderWithOriginalData.UseResXDataNodes = True
                                Dim dic As IDictionaryEnumerator = irResXReaderWithOriginalData.GetEnumerator
                                While dic.MoveNext()
                                    Dim originalResource As DictionaryEntry = CType(dic.Current, DictionaryEntry)
                                    If Not writtenResources.Contains(CStr(originalResource.Key)) Then
                                        Dim dataNode As ResXDataNode = CType(originalResource.Value, ResXDataNode)

                                        If dataNode.FileRef IsNot Nothing AndAlso dataNode.FileRef.FileName.StartsWith(bakDirectory) Then
                                            'Adjust file ref to the new directory the ResX file is written to
                                            Dim newFileRef As String = dataNode.FileRef.FileName.Substring(bakDirectory.Length + 1)
                                            ' File references inside the backup's directory are
                                            ' made relative, as in ExportToResxSingleCulture.
                                            dataNode = New ResXDataNode(dataNode.Name, New ResXFileRef(newFileRef, dataNode.FileRef.TypeName))
                                        End If
                                        resXWriter.AddResource(dataNode)
                                    End If
                                End While
                            End If
                            irResXReaderWithOriginalData.Close()
                        End Using

                    End If
                    resXWriter.OpenIfEmpty()
                    resXWriter.Generate()
                    resXWriter.Close()
                    resXWriter = Nothing

                Catch ex As Exception
                    Using fError As New frmError
                        fError.ShowError(ex, "Error exporting to ResX file")
                    End Using
                    If resXWriter IsNot Nothing Then
                        resXWriter.Close()
                        resXWriter = Nothing
                    End If
                    Try
                        If IO.File.Exists(bakFileName) Then
                            Log("Restore old resx file after exception")
                            IO.File.Delete(ResXFileName)
                            IO.File.Move(bakFileName, ResXFileName)
                        End If
                    Catch ex2 As Exception
                        'We're already in the exception, so we don't generate a further
                        'error message.
                        Log(ex2.GetType.ToString & " restoring resx file after exception")
                    End Try
                End Try
                If IO.File.Exists(bakFileName) Then
                    Try
                        'The function caller will insert a backup line into
                        'the undo file. Here we delete the backup *after* writing
                        'the new resx file.
                        Log("After export: Deleting " & bakFileName)
                        IO.File.Delete(bakFileName)
                    Catch ex As Exception
                        'Don't want to generate an error message here
                        Log(ex.GetType.ToString & " deleting " & bakFileName)
                    End Try
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the file under ParentProjectItems. C++ and web projects keep the default build action;
    ''' all others embed it.
    ''' </summary>
    Public Function AddResxFileToProject(ByVal ParentProjectItems As EnvDTE.ProjectItems, _
                                         ByVal ResXFileName As String) As EnvDTE.ProjectItem
        Dim baseDirectory As String = mMLProject.BaseDirectory

        Log("Adding resource file {0} to project.", ResXFileName)
        Dim pit As ProjectItem = ParentProjectItems.AddFromFile(ResXFileName)
        Dim updateBuildAction As Boolean = (mMLProject.ProgrammingLanguage <> enumProgrammingLanguage.clCpp) AndAlso Not mMLProject.WebProject
        If updateBuildAction Then
            pit.Properties.Item("BuildAction").Value = prjBuildAction.prjBuildActionEmbeddedResource
        End If
        Return pit
    End Function

    ''' <summary>Checks if the ResXFileName has already a ProjectItem. If not, create one, and then sets its
    ''' CostomTool and CustomToolNamespace quite intricately according to the project's config in function SetCustomTool.
    ''' </summary>
    Public Sub AddResxToProjectLocalOrGlobal(ByVal ResxPitArray As clsProjectItemArray,
                                             ByVal ParentProjectItem As EnvDTE.ProjectItem,
                                             ByVal ResXFileName As String,
                                             ByVal IsWpf As Boolean,
                                             ByVal IsNeutral As Boolean,
                                             ByVal IsLocalResourceFile As Boolean)
        Dim parentProjectItems As ProjectItems
        ' Web projects and a missing parent item put the file in the project root. Otherwise it is
        ' nested under the parent item.
        If ParentProjectItem Is Nothing Then
            parentProjectItems = mMLProject.Project.ProjectItems
        ElseIf mMLProject.WebProject Then
            'Nota bene: In the case of an LPP web project, the ResX file is written
            'to the given subdirectory, e.g. merge\default.aspx.en.resx, but must
            'then be added to the project root, since default.aspx.en.resx is a subitem
            'of merge\default.aspx. In a C++ project, the parent item MLString.h doesn't
            'exist in the App_LocalResources folder, so we place it in the project root.
            'It's the same as an open project is missing location info.
            parentProjectItems = mMLProject.Project.ProjectItems
        Else
            parentProjectItems = ParentProjectItem.ProjectItems
        End If
        mMLProject.ResXUtil.AddResxToProjectItems(ResxPitArray, parentProjectItems, ResXFileName, IsWpf, IsNeutral, IsLocalResourceFile)
    End Sub

    ''' <summary>Checks if the ResXFileName has already a ProjectItem. If not, call AddResxFileToProject to add it to
    ''' ParentProjectItems. Keep a reference to the addded file in ResxPitArray.  Then call SetCustomTool which
    ''' sets CustomTool and CustomToolNamespace according to the project's configuration.</summary>
    Public Sub AddResxToProjectItems(ByVal ResxPitArray As clsProjectItemArray,
                                     ByVal ParentProjectItems As EnvDTE.ProjectItems,
                                     ByVal ResXFileName As String,
                                     ByVal IsWpf As Boolean,
                                     ByVal IsNeutral As Boolean,
                                     ByVal IsLocalResourceFile As Boolean)
        ' An item already tracked in ResxPitArray for this full path is reused, so the file is
        ' added to the project only once. The custom tool is reapplied every time.
        Dim pit As EnvDTE.ProjectItem = ResxPitArray.FindByFullPath(ResXFileName)
        If pit Is Nothing Then
            pit = AddResxFileToProject(ParentProjectItems, ResXFileName)
            ResxPitArray.Add(pit)
        End If
        SetCustomToolEx(pit, IsWpf, IsNeutral, IsLocalResourceFile)
    End Sub

    ''' <summary>Finalizes the resx pit by Code Generator settings. This method will separate the LOC compilation
    ''' (ResXFileCodeGenerator) and the UI compilation handling (VbMyResourcesResXFileCodeGenerator
    ''' and namespace My.Resources in VB, or PublicResXFileCodeGenerator & no Namespace in C#).
    ''' Now also used for localizing global resx files.</summary>
    ''' <param name="Pit">The current Resx file ProjectItem</param>
    ''' <param name="IsWpf">Is this a WPF form/page</param>
    ''' <param name="IsNeutral">Is this the neutral resx file</param>
    ''' <param name="IsLocalResourceFile">Is it a resource file (e.g., for a window) in the project root directory
    ''' (true) or an App_LocalResources file (false)</param>
    ''' <remarks>If ReplaceResxGetString, the LOC compiler output goes to the ml_resources class and the
    ''' NOT Files.Singleton namespace.</remarks>
    Private Sub SetCustomToolEx(ByVal Pit As EnvDTE.ProjectItem, _
                               ByVal IsWpf As Boolean, _
                               ByVal IsNeutral As Boolean, _
                               ByVal IsLocalResourceFile As Boolean)
        ' C++ and C++/CLI projects and websites keep whatever generator they have.
        If Not mMLProject.CppCli AndAlso Not mMLProject.ProgrammingLanguage = enumProgrammingLanguage.clCpp Then
            'C++ projects don't follow the Microsoft compiler output convention for ResX
            If Not mMLProject.WebSite Then
                'Leave web projects out of the game, since their files are already rather well sorted.
                If IsNeutral AndAlso IsWpf Then
                    ' Only neutral WPF files, and neutral non-local files under NamedResources,
                    ' get a generator. Every other case clears CustomTool and CustomToolNamespace.
                    SetAndRunCustomTool(Pit, IsLocalResourceFile)
                Else
                    If IsLocalResourceFile Then
                        Pit.Properties.Item("CustomTool").Value = ""
                        Pit.Properties.Item("CustomToolNamespace").Value = ""
                    Else
                        If IsNeutral AndAlso mMLProject.SourceCodeSupport = enumSourceCodeSupport.NamedResources Then
                            SetAndRunCustomTool(Pit, IsLocalResourceFile)
                        Else
                            Pit.Properties.Item("CustomTool").Value = ""
                            Pit.Properties.Item("CustomToolNamespace").Value = ""
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Public Sub AddGlobalResxToProject(ByVal ResxPitArray As clsProjectItemArray,
                                     ByVal IsWpf As Boolean,
                                     ByVal ResXFileName As String,
                                     ByVal IsNeutral As Boolean)
        Dim parentProjectItems As EnvDTE.ProjectItems
        parentProjectItems = mMLProject.Project.ProjectItems
        ' In C++ projects, global resx files are nested under MlString.h instead of the project
        ' root.
        If mMLProject.ProgrammingLanguage = enumProgrammingLanguage.clCpp Then
            parentProjectItems = mMLProject.GetPit("MlString.h").ProjectItems
        End If
        AddResxToProjectItems(ResxPitArray, parentProjectItems, ResXFileName, IsWpf, IsNeutral, False)
    End Sub

    ''' <summary>
    ''' Reads the form's neutral resx (e.g. "Form1.resx" beside Form1.vb) for $this.Localizable.
    ''' Returns False when that file does not exist.
    ''' </summary>
    Public Function QuickIsLocalizable(ByVal foc As clsFormOrControl) As Boolean
        Dim bLocalizable As Boolean = False
        Dim ContainingDirectory, ResXFileNameNoPath, ResxFileName As String
        ContainingDirectory = IO.Path.GetDirectoryName(foc.MainFile.FullPath)
        ResXFileNameNoPath = IO.Path.GetFileNameWithoutExtension(foc.InternalName) & ".resx"
        ResxFileName = ContainingDirectory & "\" & ResXFileNameNoPath
        If IO.File.Exists(ResxFileName) Then
            'Chances are that QuickIsLocalizableCore throws a BadImageFormatException on a 64-bit Windows, and we
            'need to use Wow6432Node.
            Dim metadataOk As Boolean = False
            ' The first attempt uses the project's type resolver. Only if the metadata enumerator
            ' could not be created is the file read again without it.
            Using ResXReader As New ResXResourceReader(ResxFileName, mMLProject.TypeResolver)
                bLocalizable = CType(QuickIsLocalizableCore(ResXReader, ResxFileName, metadataOk), Boolean)
            End Using
            If Not metadataOk Then
                Using ResXReader As New ResXResourceReader(ResxFileName)
                    bLocalizable = CType(QuickIsLocalizableCore(ResXReader, ResxFileName, metadataOk), Boolean)
                End Using
            End If
        End If
        Return bLocalizable
    End Function

    ''' <summary>
    ''' MetaDataEnumOk is only ever set to True here, so the caller must pass it in as False.
    ''' </summary>
    Private Function QuickIsLocalizableCore(ByVal ResXReader As ResXResourceReader, ByVal ResXFileName As String, ByRef MetaDataEnumOk As Boolean)
        Dim bLocalizable As Object = False
        Dim resXIrr As IResourceReader = ResXReader
        If Not resXIrr Is Nothing Then
            ResXReader.BasePath = IO.Path.GetDirectoryName(ResXFileName)
            Dim dic As IDictionaryEnumerator = Nothing
            Try
                dic = ResXReader.GetMetadataEnumerator
                MetaDataEnumOk = True
            Catch ex As Exception
                dic = Nothing
            End Try
            ' The metadata section is searched first. If the key is not there, the data entries
            ' are searched too. Only a Boolean True counts; any other type or value gives False.
            If MetaDataEnumOk Then
                Dim localizeFound As Boolean = False
                While (dic.MoveNext())
                    Try
                        'dic.Key is always a String, both for string values and for image and files. (V9.4.32)
                        If String.Compare(dic.Key.ToString, "$this.Localizable", True) = 0 Then
                            If TypeOf dic.Value Is Boolean AndAlso CType(dic.Value, Boolean) = True Then
                                bLocalizable = True
                            End If
                            localizeFound = True
                            Exit While
                        End If
                    Catch ex As Exception
                        'Catch in case dic.Key or dic.Value are problem in the ResX file(s)
                        AddError("Error enumerating metadata in " & ResXFileName)
                    End Try
                End While
                If Not localizeFound Then
                    Dim idic As IDictionaryEnumerator = resXIrr.GetEnumerator
                    While idic.MoveNext
                        Dim rr As DictionaryEntry = CType(idic.Current, DictionaryEntry)
                        If MatchesNoCase(rr.Key.ToString, "$this.Localizable") Then
                            If TypeOf rr.Value Is Boolean AndAlso CType(rr.Value, Boolean) = True Then
                                bLocalizable = True
                            End If
                            localizeFound = True
                            Exit While
                        End If
                    End While
                End If
            End If
        End If
        Return bLocalizable
    End Function

    Public Function SetLocalizableFoc(ByVal foc As clsFormOrControl, ByVal NewState As Boolean) As Boolean
        Dim OK As Boolean = False
        ' Nothing is changed when the resx already has the requested state. Turning localization
        ' on for an ignored module fails.
        If QuickIsLocalizable(foc) = NewState Then
            OK = True
        ElseIf NewState AndAlso foc.MLProject.ProjectInfo.IsIgnoredModule(foc.InternalName) Then
            ' Any exception below turns the result into False.
            OK = False
        Else
            Try
                Dim Pit As EnvDTE.ProjectItem
                Pit = foc.MainPit
                If Not Pit Is Nothing Then

                    Log("Setting Localizable={0} for {1}", NewState, foc.InternalName)
                    'Introduced when adding the ControlsNodeBase.BaseLine property:
                    CheckOutAllProjectItemFiles(Pit)

                    'Reset the Localizable property in the main/form diisegnefile to avoid
                    'it is reset when the property is set the first time.
                    Using wi As clsDesignerWindowInfo = GetDesignerWindowInfo(Pit, True)
                        If wi.HasDesigner Then
                            If RootIsFormControlWebPage(wi.IDH) Then
                                Dim rootComponent As Object = wi.IDH.RootComponent
                                ' The property is set through the designer's PropertyDescriptor so
                                ' the designer records the change. The window is activated first
                                ' and the document saved afterwards.
                                Dim prop As System.ComponentModel.PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(rootComponent)("Localizable")
                                If CBool(prop.GetValue(rootComponent)) <> NewState Then
                                    wi.Wnd.Activate()
                                    prop.SetValue(rootComponent, NewState)
                                    wi.Doc.Save()
                                End If
                                ' The result is True for any root form, control or page, also when
                                ' the designer value already matched and nothing was set.
                                OK = True
                            End If
                        End If
                    End Using

                End If
            Catch ex As Exception
                OK = False
            End Try
        End If
        Return OK
    End Function

End Class
