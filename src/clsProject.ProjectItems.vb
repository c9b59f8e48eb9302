' This part of the project class works out resource-name prefixes for resx items and adds
' template-based files to the project. It imports translations from MultiLang resx files into the
' translation store, finds project and Solution Items files by name suffix, finds projects that
' reference a shared project, and registers languages from a per-culture Strings folder. It also
' implements IEditableObject. BeginEdit only raises a flag, EndEdit writes the option fields back
' to mProjectInfo, and CancelEdit reloads them from mProjectInfo. The separate clsProjectItemArray
' flattens a project's item tree into a filtered list of files that exist on disk, with
' case-insensitive lookups by name or by full path.
Option Explicit On
Option Strict On

Imports System.Globalization
Imports System.IO
Imports System.Xml.XPath
Imports EnvDTE
Imports EnvDTE80
Imports VSLangProj
Imports VSLangProj2
Imports VSLangProj80
Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports MultiLangUtil
Imports System.Resources
Imports System.CodeDom
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Reflection
Imports Microsoft
Imports TreeGridViewVirtual

Partial Friend Class clsProject
    Implements System.ComponentModel.IEditableObject
    Implements System.ComponentModel.INotifyPropertyChanged
    Implements IDisposable

    ''' <summary>
    ''' Consulted only for web sites in GetResourcePrefix, where it selects the
    ''' "&lt;RootNamespace&gt;.App_GlobalResources.&lt;name&gt;" form instead of
    ''' "Resources.&lt;name&gt;".
    ''' </summary>
    Private mAspNetCore As Boolean
    ''' <summary>
    ''' Target folder for files that AddFileFromTemplateEx creates; the folder is created on demand
    ''' before any copy.
    ''' </summary>
    Private mCodeDirectory As String
    ''' <summary>
    ''' Folder that holds MultiLang.resx and the MultiLang.&lt;IetfTag&gt;.resx files read by
    ''' ImportMissingMultiLangResources; it is also set as the readers' BasePath.
    ''' </summary>
    Private mGlobalResxDirectory As String

    Private Enum compileAsManagedOptions
        managedNotSet = 0
        managedAssembly = 1
        managedAssemblyPure = 2
        managedAssemblySafe = 3
        managedAssemblyOldSyntax = 4
    End Enum

    Friend Enum ProjectInitialisationState
        NotInitialised
        InitialisedInactive
        InitialisedActive
    End Enum

    ''' <summary>
    ''' Set by BeginEdit. EndEdit and CancelEdit act only while it is True and then clear it, so
    ''' calling either of them without a preceding BeginEdit does nothing.
    ''' </summary>
    Private mEditMode As Boolean

    ''' <summary>
    ''' Builds the resource name prefix for a resx item. A web site gives "Resources.&lt;name&gt;",
    ''' for example "Resources.Strings" for Strings.resx. Other projects derive the prefix from the
    ''' item's CustomTool and CustomToolNamespace properties, and the rule differs between VB and
    ''' C#.
    ''' </summary>
    Private Function GetResourcePrefix(ByVal Pit As ProjectItem) As String
        Dim ResourcePrefix As String = Nothing

        ' The extension is dropped from the first file path, so "...\Form1.resx" gives "Form1",
        ' which is the name part appended below.
        Dim ResxFile As String = Pit.FileNames(0)
        Dim RegularFileName As String = IO.Path.GetFileNameWithoutExtension(ResxFile)
        If WebSite Then
            If mAspNetCore Then
                ResourcePrefix = RootNamespace & ".App_GlobalResources." & RegularFileName
            Else
                ResourcePrefix = "Resources." & RegularFileName
            End If
        Else
            Dim CustomTool As String = Nothing
            ' An item without a CustomTool property throws here, and the code then treats it as
            ' having no tool.
            Try
                CustomTool = CStr(Pit.Properties.Item("CustomTool").Value)
            Catch ex As Exception
                CustomTool = Nothing
            End Try
            ' An empty tool is replaced by the language's default generator and written back to
            ' the item, so this lookup changes the project as a side effect. For other languages
            ' the tool stays empty.
            If String.IsNullOrEmpty(CustomTool) Then
                Select Case mProgrammingLanguage
                    Case enumProgrammingLanguage.clVisualBasic
                        CustomTool = "VbMyResourcesResXFileCodeGenerator"
                        Pit.Properties.Item("CustomTool").Value = CustomTool
                    Case enumProgrammingLanguage.clCSharp
                        CustomTool = "ResXFileCodeGenerator"
                        Pit.Properties.Item("CustomTool").Value = CustomTool
                End Select
            End If
            ' A missing CustomToolNamespace property gives an empty namespace, not an error.
            Try
                ResourcePrefix = CStr(Pit.Properties.Item("CustomToolNamespace").Value)
            Catch ex As Exception
                ResourcePrefix = ""
            End Try

            Select Case mProgrammingLanguage
                Case enumProgrammingLanguage.clVisualBasic
                    ' For VB, the My-resources generator and any tool other than the two plain
                    ' generators leave the prefix as the bare CustomToolNamespace value. Only
                    ' ResXFileCodeGenerator and PublicResXFileCodeGenerator append the file name,
                    ' so namespace "Res" with Texts.resx gives "Res.Texts".
                    If CustomTool = "VbMyResourcesResXFileCodeGenerator" OrElse (CustomTool <> "ResXFileCodeGenerator" AndAlso CustomTool <> "PublicResXFileCodeGenerator") Then
                        ' nothing to add
                    ElseIf String.IsNullOrEmpty(ResourcePrefix) Then
                        ResourcePrefix = RegularFileName
                    Else
                        ResourcePrefix = ResourcePrefix & "." & RegularFileName
                    End If
                Case enumProgrammingLanguage.clCSharp
                    ' For C# with no namespace, the folder between mBaseDirectory and the item
                    ' name is inserted. With base "C:\P" (4 chars), file "C:\P\Res\A.resx" (15)
                    ' and name "A.resx" (6), BaseLen = 15-4-6-2 = 3, and Substring(5,3) gives
                    ' "Res". A file directly in the base folder gives -1 and falls back to
                    ' RootNamespace alone.
                    If String.IsNullOrEmpty(ResourcePrefix) AndAlso ResxFile.StartsWith(mBaseDirectory, StringComparison.CurrentCultureIgnoreCase) Then
                        Dim BaseLen As Integer = ResxFile.Length - mBaseDirectory.Length - Pit.Name.Length - 2
                        If BaseLen > 0 Then
                            ResourcePrefix = RootNamespace & "." & ResxFile.Substring(mBaseDirectory.Length + 1, BaseLen)
                        Else
                            ResourcePrefix = RootNamespace
                        End If
                    End If
                    ' In C# the file name is appended in every case, including when
                    ' CustomToolNamespace was given, for example "Root.Res" becomes "Root.Res.A".
                    ResourcePrefix = ResourcePrefix & "." & RegularFileName
            End Select
        End If
        Return ResourcePrefix
    End Function

    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    ''' <summary>
    ''' No snapshot is taken here. CancelEdit restores the fields by re-reading them from
    ''' mProjectInfo, so only values already saved there can be restored.
    ''' </summary>
    Public Sub BeginEdit() Implements System.ComponentModel.IEditableObject.BeginEdit
        mEditMode = True
    End Sub

    ''' <summary>
    ''' Discards unsaved edits by reloading every option field from the project info.
    ''' </summary>
    Public Sub CancelEdit() Implements System.ComponentModel.IEditableObject.CancelEdit
        If mEditMode Then
            mEditMode = False
            InitAttributesFromProjectInfo()
        End If
    End Sub

    ''' <summary>
    ''' Persists the option fields into mProjectInfo between BulkUpdate True and False. Enum-valued
    ''' settings are stored through CInt. When mProjectInfo is Nothing the edit ends without saving
    ''' anything.
    ''' </summary>
    Public Sub EndEdit() Implements System.ComponentModel.IEditableObject.EndEdit
        If mEditMode Then
            mEditMode = False
            If mProjectInfo IsNot Nothing Then
                mProjectInfo.BulkUpdate = True
                mProjectInfo.SetBooleanAttribute("GenerateMultilangResx", mGenerateMultilangResx)
                mProjectInfo.SetIntegerAttribute("SourceCodeSupport", CInt(mSourceCodeSupport))
                mProjectInfo.SetBooleanAttribute("ResxForOriginalLang", mResxForOriginalLang)
                mProjectInfo.SetStringAttribute("MlHideCommentString", mMlHideString)
                mProjectInfo.SetBooleanAttribute("SupportSource", mSupportSourceCode)
                mProjectInfo.SetBooleanAttribute("SupportControls", mSupportControls)
                mProjectInfo.SetBooleanAttribute("AlwaysRescanSource", mAlwaysRescanSource)
                mProjectInfo.SetBooleanAttribute("AlwaysRescanControls", mAlwaysRescanControls)
                mProjectInfo.SetBooleanAttribute("ScanInitializeComponents", mScanInitComp)
                mProjectInfo.SetBooleanAttribute("HandleCppCliAsManaged", mManagedCode)
                mProjectInfo.SetBooleanAttribute("MfcSatelliteDlls", mMfcSatelliteDlls)
                mProjectInfo.SetBooleanAttribute("GenerateMfcSatelliteDlls", mGenerateMfcSatelliteDlls)
                mProjectInfo.SetBooleanAttribute("MfcPerLanguageRcFile", mMfcPerLanguageRcFile)
                mProjectInfo.SetBooleanAttribute("MfcSatForOriginalLang", mMfcSatForOriginalLang)
                mProjectInfo.SetBooleanAttribute("AlternativeSupport", mAlternativeSupport)
                mProjectInfo.SetIntegerAttribute("HtmlLocalization", CInt(mHtmlLocalization))
                If mCppCli Then mProjectInfo.SetBooleanAttribute("HandleCppCliAsManaged", mManagedCode)
                mProjectInfo.BulkUpdate = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as AddFileFromTemplateEx, but the project item found or added is not returned to the
    ''' caller.
    ''' </summary>
    Private Function AddFileFromTemplate(ByVal MlName As String, ByVal MlTemplate As String, ByRef FileAdded As Boolean) As DialogResult
        Dim Pit As ProjectItem = Nothing
        Return AddFileFromTemplateEx(MlName, MlTemplate, FileAdded, Pit)
    End Function

    ''' <summary>
    ''' Makes sure a file named MlName is in the project. If GetPit finds an item, that item is
    ''' returned unchanged with OK. Otherwise the file is created in mCodeDirectory from MlTemplate,
    ''' asking the user first when a file of that name is already on disk, and then added to the
    ''' project. The result is OK or Cancel; FileAdded is True only when a new item was added.
    ''' </summary>
    Private Function AddFileFromTemplateEx(ByVal MlName As String, ByVal MlTemplate As String, ByRef FileAdded As Boolean, ByRef Pit As ProjectItem) As DialogResult
        Dim ret As DialogResult = DialogResult.OK
        Dim CopyFile As Boolean = False
        Dim AddToProject As Boolean = False
        Dim MlString As String

        FileAdded = False
        Try
            ' Any failure in the lookup is treated as "not in the project" and leads to the add
            ' path.
            Pit = GetPit(MlName)
        Catch
            Pit = Nothing
        End Try
        If Pit Is Nothing Then
            Dim ProjectDir As String = mCodeDirectory
            Directory.CreateDirectory(ProjectDir)
            MlString = ProjectDir & "\" & MlName
            If File.Exists(MlString) Then
                ' Yes keeps the existing disk file, No overwrites it from the template, and Cancel
                ' aborts. Yes and No are mapped to OK, so from here on only OK or Cancel remains.
                ret = clsMessage.ShowMessage(MlName & ml_string(233, " already exists in your project directory.") & vbCrLf & ml_string(234, "Do you want to use this file?"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                If ret = DialogResult.Yes Then ' use existing file
                    CopyFile = False
                    AddToProject = True
                    ret = DialogResult.OK
                ElseIf ret = DialogResult.No Then ' replace existing file
                    CopyFile = True
                    AddToProject = True
                    ret = DialogResult.OK
                Else ' cancel operation
                    CopyFile = False
                    AddToProject = False
                End If
            Else ' file does not yet exist
                CopyFile = True
                AddToProject = True
            End If
            If CopyFile Then
                ' An empty or nonexistent template path turns the result into Cancel, so nothing
                ' is added even when the user chose to replace the file.
                If MlTemplate.Length = 0 Then
                    clsMessage.ShowMessage(ml_string(235, "No template file is defined for the MlString module for this type of project.") & vbCrLf & ml_string(232, "The path to this file can be configured in the setup dialog."), MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                    ret = DialogResult.Cancel
                ElseIf Not File.Exists(MlTemplate) Then
                    clsMessage.ShowMessage(ml_string(236, "The template file for the MlString module") & vbCrLf & MlTemplate & vbCrLf & ml_string(231, "does not exist.") & vbCrLf & ml_string(232, "The path to this file can be configured in the setup dialog."), MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                    ret = DialogResult.Cancel
                Else
                    ' The third argument allows the copy to overwrite an existing file, which the
                    ' "No" answer relies on.
                    File.Copy(MlTemplate, MlString, True)
                End If
            End If
            ' When the user answered Yes, this adds the existing disk file without copying the
            ' template.
            If AddToProject AndAlso ret <> DialogResult.Cancel Then
                Pit = mProj.ProjectItems.AddFromFile(MlString)
                ' Only the two listed project kinds keep their default build action; in every
                ' other kind the new file is set to compile.
                Select Case mProj.Kind.ToUpper
                    Case "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}", "{E24C65DC-7377-472B-9ABA-BC803B73C61A}"
                        ' nothing to do for Web Projects and Web Applications
                    Case Else
                        Pit.Properties.Item("BuildAction").Value = prjBuildAction.prjBuildActionCompile
                End Select
                FileAdded = True
            End If
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Brings entries from the MultiLang resx files into the translation store without overwriting
    ''' anything. Keys must be "_" followed by an integer ID; "_42" gives ID 42, while "_abc" or
    ''' "Title" are skipped. The first pass reads MultiLang.resx as the original language and
    ''' imports only IDs unknown to the store. The second pass reads MultiLang.&lt;IetfTag&gt;.resx
    ''' for each store language and adds only translations that are missing.
    ''' </summary>
    Private Sub ImportMissingMultiLangResources()

        Dim MultilangResxName As String = "MultiLang.resx"
        Dim MultilangResxPath As String = mGlobalResxDirectory & "\" & MultilangResxName
        Dim ResultText As String = Nothing
        Dim AddStatus As ITranslationStore.AddTranslationStatus
        Dim ResultStatus As ITranslation.enumTranslationStatus
        If File.Exists(MultilangResxPath) Then
            Using rr As New ResXResourceReader(MultilangResxPath, mTypeResolver)
                Dim dict As IResourceReader = rr
                If dict IsNot Nothing Then
                    rr.BasePath = mGlobalResxDirectory
                    ' With data nodes enabled, each value comes back as a ResXDataNode, so the
                    ' node comment can be stored with a new StringID. BasePath resolves relative
                    ' file references against the resx folder.
                    rr.UseResXDataNodes = True
                    For Each de As DictionaryEntry In dict
                        Dim s As String = CType(de.Key, String)
                        If s(0) = "_"c Then
                            Dim ID As Integer
                            If Integer.TryParse(s.Substring(1), ID) Then
                                If mTranslationStore.GetStringID(ID) Is Nothing Then
                                    ' the ID is not yet in the project database
                                    ' it is present in MultiLang.resx in the BasePath directory (the "Solution items" folder)
                                    ' import the StringID into the Project database
                                    Dim dataNode As ResXDataNode = CType(de.Value, ResXDataNode)
                                    If dataNode IsNot Nothing Then
                                        ' TryCast yields Nothing for resources that are not
                                        ' strings, so those entries, like empty texts, are
                                        ' ignored.
                                        Dim Text As String = TryCast(dataNode.GetValue(mTypeResolver), String)
                                        If Not String.IsNullOrEmpty(Text) Then
                                            modGlobal.Log("Importing StringID {0} to project database", ID)
                                            ' The StringID is created first, carrying the node
                                            ' comment and the raw key, because the translation
                                            ' that follows is attached to that ID.
                                            mTranslationStore.NewStringID(ID, dataNode.Comment, s)
                                            mTranslationStore.AddTranslation(ID, mOriginalIetfTag, Text, ITranslation.enumTranslationStatus.tsImportedLocalization, ResultText, AddStatus, ResultStatus)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
                dict.Close()
            End Using
        End If

        For Each L As ILanguage In mTranslationStore.AllLanguages
            ' Tag "de-DE" gives "<dir>\MultiLang.de-DE.resx"; languages without such a file are
            ' silently skipped.
            MultilangResxPath = String.Format("{0}\MultiLang.{1}.resx", mGlobalResxDirectory, L.IetfTag)
            If File.Exists(MultilangResxPath) Then
                Using rr As New ResXResourceReader(MultilangResxPath, mTypeResolver)
                    Dim dict As IResourceReader = rr
                    If dict IsNot Nothing Then
                        rr.BasePath = mGlobalResxDirectory
                        rr.UseResXDataNodes = True
                        For Each de As DictionaryEntry In dict
                            Dim s As String = CType(de.Key, String)
                            If s(0) = "_"c Then
                                Dim ID As Integer
                                If Integer.TryParse(s.Substring(1), ID) Then
                                    Dim dataNode As ResXDataNode = CType(de.Value, ResXDataNode)
                                    If dataNode IsNot Nothing Then
                                        Dim Text As String = TryCast(dataNode.GetValue(mTypeResolver), String)
                                        If Not String.IsNullOrEmpty(Text) Then
                                            ' Only missing translations are imported. The StringID
                                            ' is created here only when the localized file has an
                                            ' ID that the original MultiLang.resx did not supply.
                                            If mTranslationStore.TranslationForIDAndLang(ID, L.IetfTag) Is Nothing Then
                                                If mTranslationStore.GetStringID(ID) Is Nothing Then
                                                    modGlobal.Log("Importing StringID {0} to project database", ID)
                                                    mTranslationStore.NewStringID(ID, dataNode.Comment, s)
                                                End If
                                                modGlobal.Log("Import ID={0}, IetfTag={1}, Text = {2}", ID, L.IetfTag, Text)
                                                mTranslationStore.AddTranslation(ID, L.IetfTag, Text, ITranslation.enumTranslationStatus.tsImportedLocalization, ResultText, AddStatus, ResultStatus)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                    dict.Close()
                End Using
            End If
        Next L
    End Sub

    ''' <summary>
    ''' Returns the first file path of the first item whose name ends with either suffix and whose
    ''' file exists on disk. Matching items whose file is missing are logged and skipped, and the
    ''' search goes on. The result is Nothing if no item qualifies, and an empty EndsWith_2 is
    ''' ignored.
    ''' </summary>
    Private Function FindProjectItemEndsWith(ByVal pits As clsProjectItemArray, ByVal EndsWith_1 As String, Optional EndsWith_2 As String = Nothing) As String
        Dim sFileName As String = Nothing
        For Each pit As ProjectItem In pits
            If pit.Name.ToLower.EndsWith(EndsWith_1, StringComparison.InvariantCultureIgnoreCase) OrElse (Not String.IsNullOrEmpty(EndsWith_2) AndAlso pit.Name.ToLower.EndsWith(EndsWith_2, StringComparison.InvariantCultureIgnoreCase)) Then
                sFileName = pit.FileNames(0)
                modGlobal.Log("File detected As ProjectItem: " & sFileName)
                If File.Exists(sFileName) Then
                    modGlobal.Log("File exists")
                    Exit For
                Else
                    modGlobal.Log("File missing")
                    sFileName = Nothing ' for the time being. May get picked up later.
                End If
            End If
        Next
        Return sFileName
    End Function

    ''' <summary>
    ''' Searches only Solution Items folders at solution level, recognised by kind and by a
    ''' UniqueName starting with "Solution Items". The item name is lowercased before an ordinal
    ''' EndsWith, so EndsWith has to be passed in lowercase to match.
    ''' </summary>
    Private Function FindSolutionItemEndsWith(ByVal EndsWith As String) As String
        Dim sFileName As String = Nothing
        ' check for a file in the Solution Items folder
        For Each thisProj As Project In oDte.Solution.Projects
            If thisProj.Kind.ToUpper = "{66A26720-8FB5-11D2-AA7E-00C04F688DDE}" AndAlso thisProj.UniqueName.StartsWith("Solution Items", StringComparison.InvariantCultureIgnoreCase) Then
                For Each solItem As ProjectItem In thisProj.ProjectItems
                    If solItem.Name.ToLower.EndsWith(EndsWith) Then
                        sFileName = solItem.FileNames(1) ' This time "FileNames(1)", not "FileNames(0)", as we have no subitems of solItem
                        modGlobal.Log("File detected As ProjectItem: " & sFileName)
                        If File.Exists(sFileName) Then
                            modGlobal.Log("File exists")
                            Exit For
                        Else
                            modGlobal.Log("File missing")
                            sFileName = Nothing ' for the time being. May get picked up later.
                        End If
                    End If
                Next
                ' Once an existing file is found in one Solution Items folder, the remaining
                ' solution projects are not scanned.
                If Not String.IsNullOrEmpty(sFileName) Then Exit For
            End If
        Next
        Return sFileName
    End Function

    ''' <summary>
    ''' Returns Proj when it has a reference to TargetSharedProject, matched by object identity or
    ''' equal name, or a reference that matches "Windows" through MatchesNoCase. This applies to the
    ''' three listed project kinds, whose Object is cast to VSProject, and the cast throws if it
    ''' does not fit. For a Solution Items folder it recurses into each subproject and returns the
    ''' first match. Every other kind gives Nothing.
    ''' </summary>
    Private Function CheckForReferenceToSharedProject(ByVal Proj As Project, ByVal TargetSharedProject As Project) As Project
        Dim OwnerProject As Project = Nothing
        Select Case Proj.Kind.ToUpper
            Case "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}", "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}", "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}"
                Dim VsProj As VSLangProj.VSProject = CType(Proj.Object, VSLangProj.VSProject)
                For Each ref As VSLangProj.Reference In VsProj.References
                    If ref.SourceProject Is TargetSharedProject Then
                        OwnerProject = Proj
                        Exit For
                    ElseIf ref.Name = TargetSharedProject.Name Then
                        OwnerProject = Proj
                        Exit For
                    ElseIf modGlobal.MatchesNoCase(ref.Name, "Windows") Then
                        OwnerProject = Proj
                        Exit For
                    End If
                Next
            Case "{66A26720-8FB5-11D2-AA7E-00C04F688DDE}"
                ' Solution Items project
                For Each pit As ProjectItem In Proj.ProjectItems
                    If pit.SubProject IsNot Nothing AndAlso TypeOf (pit.SubProject) Is Project Then
                        Dim SharedSubProject As Project = pit.SubProject
                        OwnerProject = CheckForReferenceToSharedProject(SharedSubProject, TargetSharedProject)
                        If OwnerProject IsNot Nothing Then
                            Exit For
                        End If
                    End If
                Next
        End Select
        Return OwnerProject
    End Function

    ''' <summary>
    ''' Registers a language for each culture subfolder of the first top-level "Strings" item that
    ''' contains a Resources.resw, for example Strings\fr-FR\Resources.resw adds fr-FR. Folder names
    ''' that are not valid culture names make GetCultureInfo throw and are skipped. LanguageAdded is
    ''' only ever set to True, so the caller must initialise it.
    ''' </summary>
    Private Sub GetLanguagesFromWindowsStoreApp(ByRef LanguageAdded As Boolean)
        For Each pit As ProjectItem In mProj.ProjectItems
            If pit.Kind = "{6BB5F8EF-4483-11D3-8BCF-00C04F8EC28C}" AndAlso MatchesNoCase(pit.Name, "Strings") Then
                For Each pit2 As ProjectItem In pit.ProjectItems
                    If pit2.Kind = "{6BB5F8EF-4483-11D3-8BCF-00C04F8EC28C}" Then
                        Dim IetfTag As String = pit2.Name
                        Dim CI As CultureInfo = Nothing
                        Try
                            CI = CultureInfo.GetCultureInfo(IetfTag)
                        Catch ex As Exception
                            CI = Nothing
                        End Try
                        If CI IsNot Nothing Then
                            For Each pit3 As ProjectItem In pit2.ProjectItems
                                If pit3.Kind = "{6BB5F8EE-4483-11D3-8BCF-00C04F8EC28C}" AndAlso String.Compare(pit3.Name, "Resources.resw", True) = 0 Then
                                    ' Cultures already in mLanguages are not added again, which
                                    ' keeps repeated scans from creating duplicates in the
                                    ' language list and the store.
                                    If Not mLanguages.ExistsByIetfTag(IetfTag) Then
                                        Dim LI As New MyCultureInfo(CI)

                                        mLanguages.AddToPdb(LI, mTranslationStore)
                                        LanguageAdded = True
                                    End If
                                    ' Only the first Resources.resw of a culture folder is looked
                                    ' at.
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Next
                ' Only the first "Strings" item found at the top level is processed.
                Exit For
            End If
        Next
    End Sub

End Class

''' <summary>
''' List of project files gathered from a project's nested item tree, where each entry's first file
''' exists on disk and no item appears twice.
''' </summary>
Friend Class clsProjectItemArray
    Inherits List(Of ProjectItem)

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Walks the whole item tree of Proj recursively; the default filter keeps every file except
    ''' .resx and .resw files.
    ''' </summary>
    Public Sub New(ByVal Proj As Project, Optional ByVal Filter As enumFilter = enumFilter.AllExceptResX)
        Me.New()
        AddChildren(Proj.ProjectItems, Filter)
    End Sub

    ''' <summary>
    ''' Returns the first item whose name matches case-insensitively, or Nothing.
    ''' </summary>
    Public Function FindByName(ByVal PitName As String) As ProjectItem
        For Each pit As ProjectItem In Me
            If String.Compare(pit.Name, PitName, True) = 0 Then
                Return pit
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Compares FullPath case-insensitively against the item's file names at indices 1 through
    ''' FileCount and returns the first item that matches, or Nothing.
    ''' </summary>
    Public Function FindByFullPath(ByVal FullPath As String) As ProjectItem
        For Each pit As ProjectItem In Me
            Dim cnt As Integer = pit.FileCount
            For i As Integer = 1 To cnt
                If String.Compare(pit.FileNames(CShort(i)), FullPath, True) = 0 Then
                    Return pit
                End If
            Next
        Next
        Return Nothing
    End Function

    Public Function ContainsName(ByVal PitName As String) As Boolean
        For Each pit As ProjectItem In Me
            If String.Compare(pit.Name, PitName, True) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Depth-first walk over the tree. Only items of the file kind pass through the filter, while
    ''' every item, files included, is recursed into so that nested items are reached. Under
    ''' AllExceptResX, Form1.vb with nested Form1.resx keeps Form1.vb and drops Form1.resx. An error
    ''' reading Kind marks the item as a non-file, and an error reading its children skips that
    ''' subtree.
    ''' </summary>
    Private Sub AddChildren(ByVal Pits As ProjectItems, ByVal Filter As enumFilter)
        For Each pit As ProjectItem In Pits
            Dim Ext As String
            Dim IsFile As Boolean = False
            Try
                If pit.Kind = "{6BB5F8EE-4483-11D3-8BCF-00C04F8EC28C}" Then ' it's a file
                    IsFile = True
                End If
            Catch e As Exception
                IsFile = False
            End Try
            If IsFile Then
                Select Case Filter
                    Case enumFilter.AbsolutelyAllFiles
                        AddInternal(pit)
                    Case enumFilter.AllExceptDesigner
                        ' Files whose names contain ".designer." are dropped; AllExceptDesigner
                        ' keeps resx files.
                        If ProjectItemNameContains(pit, ".designer.") Then
                            ' exclude this file
                        Else
                            AddInternal(pit)
                        End If
                    Case enumFilter.AllExceptResX
                        Ext = DotExtension(pit)
                        ' Extensions are compared case-insensitively, so ".RESX" is excluded as
                        ' well.
                        If String.Compare(Ext, ".resx", True) = 0 OrElse String.Compare(Ext, ".resw", True) = 0 Then
                            ' exclude this file
                        Else
                            AddInternal(pit)
                        End If
                    Case enumFilter.AllExceptAspX
                        Ext = DotExtension(pit)
                        If String.Compare(Ext, ".aspx", True) = 0 Then
                            ' exclude this file
                        Else
                            AddInternal(pit)
                        End If
                    Case enumFilter.AllExceptAspXOrResX
                        Ext = DotExtension(pit)
                        If String.Compare(Ext, ".aspx", True) = 0 OrElse String.Compare(Ext, ".resx", True) = 0 OrElse String.Compare(Ext, ".resw", True) = 0 Then
                            ' exclude this file
                        Else
                            AddInternal(pit)
                        End If
                    Case enumFilter.WithFileCodeModel
                        ' Keeps only files for which SupportsFileCodeModel returns True.
                        If Not SupportsFileCodeModel(pit) Then
                            ' exclude this file
                        Else
                            AddInternal(pit)
                        End If
                    Case enumFilter.WithFileCodeModelExceptDesigner
                        If Not SupportsFileCodeModel(pit) OrElse ProjectItemNameContains(pit, ".designer.") Then
                            ' exclude this file
                        Else
                            AddInternal(pit)
                        End If
                    Case enumFilter.OnlyResX
                        Ext = DotExtension(pit)
                        ' OnlyResX is the inverse of AllExceptResX, keeping just the .resx and
                        ' .resw files.
                        If String.Compare(Ext, ".resx", True) = 0 OrElse String.Compare(Ext, ".resw", True) = 0 Then
                            AddInternal(pit)
                        End If
                End Select
            End If
            Try
                If pit.ProjectItems IsNot Nothing Then
                    AddChildren(pit.ProjectItems, Filter)
                End If
            Catch ex As Exception
                ' ignore it and continue
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Adds the item only if its first file exists and the item is not already listed, so an item
    ''' reached twice is kept once.
    ''' </summary>
    Private Sub AddInternal(ByVal Pit As ProjectItem)
        If File.Exists(Pit.FileNames(0)) AndAlso Not Contains(Pit) Then Add(Pit)
    End Sub

    ''' <summary>
    ''' Selects which files AddChildren keeps; folders and other non-file items are never added
    ''' under any value.
    ''' </summary>
    Public Enum enumFilter
        AbsolutelyAllFiles
        AllExceptResX
        AllExceptAspX
        AllExceptAspXOrResX
        AllExceptDesigner
        WithFileCodeModel
        WithFileCodeModelExceptDesigner
        OnlyResX
    End Enum

End Class
