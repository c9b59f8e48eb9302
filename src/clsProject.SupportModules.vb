' Manages project-level support tasks for one Visual Studio project: it adds and removes
' template-generated helper modules, builds resource names from text, works out the original
' language, and locates the file that holds translations. Most members work on the fields `mProj`,
' `mProgrammingLanguage` and the project flags, so these must be set before any module is added.
' GetOriginalLanguage sets `mOriginalIetfTag`, and both IsOriginalLanguage and
' CheckForInconsistentCase depend on it. FabricateUniqueResourceName builds on
' FabricateNonUniqueResourceName by adding a numeric suffix until the name is free. Grid rows are
' kept in `mStringIDIndex` by string ID, and the scan-cache datasets are cleared of duplicate keys
' before their constraints are switched back on.
Imports EnvDTE
Imports Microsoft.VisualStudio.Shell
Imports EnvDTE80
Imports System.Globalization
Imports System.ComponentModel
Imports MultiLangUtil
Imports Wintellect.PowerCollections
Imports OpenXmlPackaging = DocumentFormat.OpenXml.Packaging
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Data
Imports System.Data.SqlClient
Imports MultiLangUtil.clsCheckProjReferences
Imports System.Runtime.InteropServices
Imports System.Xml.XPath
Imports System.Web
Imports System.Web.Razor
Imports System.CodeDom
Imports MultiLang.MoveString
Imports System.Runtime.Versioning
Imports Newtonsoft.Json
Imports Google
Imports Google.Cloud
Imports Google.Cloud.Translation
Imports Google.Cloud.Translation.V2
Imports System.Runtime.Caching
Imports System.Linq

Partial Friend Class clsProject

#Region " Methods "
    ''' <summary>
    ''' Fabricate a unique ML resource name based on the text.
    ''' </summary>
    Public Function FabricateUniqueResourceName( _
            ByVal Text As String, _
            ByVal PropertiesForComponent As ICollection(Of IControlProperty), _
            ByVal ResourceClassName As String, _
            ByVal ResMap As Dictionary(Of String, clsResourceString)) _
            As String

        ' The base name is already cleaned to identifier form and capped at 30 characters; the
        ' suffix added below can take the result past that cap.
        Dim BaseName As String = FabricateNonUniqueResourceName(Text, ResourceClassName)
        Dim Name As String = BaseName
        Dim Index As Integer = 0
' After any collision, the whole check starts again from here with the new candidate. The
' candidate must then clear both the component's properties and ResMap in a single pass.
Retry:
        For Each prop As IControlProperty In PropertiesForComponent
            ' This comparison ignores case. For example, if a property is named "hello", the base
            ' "Hello" still collides and becomes "Hello0"; if "Hello0" is also taken, the next try
            ' is "Hello1".
            If String.Compare(prop.ResourceName, Name, True) = 0 Then
                Name = BaseName & Index.ToString
                Index += 1
                GoTo Retry
            End If
        Next

        ' ResMap is optional. When it is given, a key that is already present counts as a
        ' collision in the same way, using the dictionary's own key comparison.
        If Not ResMap Is Nothing AndAlso ResMap.ContainsKey(Name) Then
            Name = BaseName & Index.ToString
            Index += 1
            GoTo Retry
        End If

        Return Name

    End Function

    Public Sub GetFunctionsInSourceFiles()
        ' Only unmanaged projects get a function list built from the project code model.
        If mManagedCode = False Then
            mFuntionsInSourceFile = clsFileCodeInfo.InitFromProjectCodeModel(mProj)
        End If
    End Sub

    Public Function IsOriginalLanguage(ByVal IetfTag As String) As Boolean
        ' Both sides come from CultureInfo.Name (for example "en-US"), because GetOriginalLanguage
        ' stores `mOriginalCultureInfo.Name` here. Before that runs, or after it clears the tag,
        ' the tag is Nothing.
        Return mOriginalIetfTag = IetfTag
    End Function

    Public Function IsOriginalLanguage(ByVal ci As CultureInfo) As Boolean
        Return IsOriginalLanguage(ci.Name)
    End Function

    Public Function IsOriginalLanguage(ByVal mci As MyCultureInfo) As Boolean
        Return IsOriginalLanguage(mci.CultureInfo)
    End Function

    Public Sub AddMlStringModule( _
            ByRef MlStringModuleAdded As Boolean)

        ' Kind is upper-cased so that it matches the upper-case literals below whatever its
        ' casing. A kind not listed here adds nothing.
        Select Case mProj.Kind.ToUpper
            Case "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}"
                ' Inside this branch the flags are tested in order, and the first true one picks
                ' the template: smart device, then web application, then web site, then Windows
                ' Store, and the plain template otherwise.
                If mSmartDeviceProject Then
                    AddFileFromTemplate("MlString.vb", AddInSettings.SD_VBMlStringTemplate, MlStringModuleAdded)
                ElseIf WebAppCommon Then
                    AddFileFromTemplate("MlString.vb", AddInSettings.WebApp_VBMlStringTemplate, MlStringModuleAdded)
                ElseIf WebSite Then
                    AddFileFromTemplate("MlString.vb", AddInSettings.Web_VBMlStringTemplate, MlStringModuleAdded)
                ElseIf mWindowsStoreApp Then
                    AddFileFromTemplate("MlString.vb", AddInSettings.WinStore_VBMlStringTemplate, MlStringModuleAdded)
                Else
                    AddFileFromTemplate("MlString.vb", AddInSettings.VBMlStringTemplate, MlStringModuleAdded)
                End If

            Case "{CB4CE8C6-1BDB-4DC7-A4D3-65A1999772F8}"
                AddFileFromTemplate("MlString.vb", AddInSettings.SD_VBMlStringTemplate, MlStringModuleAdded)

            Case "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}"
                If mSmartDeviceProject Then
                    AddFileFromTemplate("MlString.cs", AddInSettings.SD_CSMlStringTemplate, MlStringModuleAdded)
                ElseIf WebAppCommon Then
                    AddFileFromTemplate("MlString.cs", AddInSettings.WebApp_CSMlStringTemplate, MlStringModuleAdded)
                ElseIf WebSite Then
                    AddFileFromTemplate("MlString.cs", AddInSettings.Web_CSMlStringTemplate, MlStringModuleAdded)
                ElseIf mWindowsStoreApp Then
                    AddFileFromTemplate("MlString.cs", AddInSettings.WinStore_CSMlStringTemplate, MlStringModuleAdded)
                Else
                    AddFileFromTemplate("MlString.cs", AddInSettings.CSMlStringTemplate, MlStringModuleAdded)
                End If

            Case "{20D4826A-C6FA-45DB-90F4-C717570B9F32}"
                AddFileFromTemplate("MlString.cs", AddInSettings.SD_CSMlStringTemplate, MlStringModuleAdded)

            Case "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}"
                ' C++ projects need both a .cpp and a .h file. The header is added and included
                ' only when adding the .cpp returned OK, so a cancelled first add leaves neither
                ' file half set up.
                If mManagedCode Then
                    If AddFileFromTemplate("MlString.cpp", AddInSettings.CPPMlStringTemplate_cpp, MlStringModuleAdded) = System.Windows.Forms.DialogResult.OK Then
                        AddFileFromTemplate("MlString.h", AddInSettings.CPPMlStringTemplate_h, MlStringModuleAdded)
                        IncludeMlHeaderFile("MlString.h")
                    End If
                Else
                    If AddFileFromTemplate("MlString.cpp", AddInSettings.Unmanaged_MlString_cpp, MlStringModuleAdded) = System.Windows.Forms.DialogResult.OK Then
                        AddFileFromTemplate("MlString.h", AddInSettings.Unmanaged_MlString_h, MlStringModuleAdded)
                        IncludeMlHeaderFile("MlString.h")
                    End If
                End If

            Case "{E24C65DC-7377-472B-9ABA-BC803B73C61A}"
                ' This branch picks the template from the programming language instead of the
                ' project flags. A language other than VB or C# adds nothing.
                Select Case mProgrammingLanguage
                    Case enumProgrammingLanguage.clVisualBasic
                        AddFileFromTemplate("MlString.vb", AddInSettings.Web_VBMlStringTemplate, MlStringModuleAdded)
                    Case enumProgrammingLanguage.clCSharp
                        AddFileFromTemplate("MlString.cs", AddInSettings.Web_CSMlStringTemplate, MlStringModuleAdded)
                End Select

            Case Else
#If CONFIG <> "Express" Then
                ' In the Express configuration this call is compiled out, so an unknown kind
                ' silently adds nothing.
                Debug.Fail("AddProjectToPdb: unknown kind: " & mProj.Kind & ", " & mProj.Name)
#End If
        End Select

    End Sub

    ''' <summary>
    ''' Returns NotFound when GetPit finds no item. Otherwise, Delete removes the item from the
    ''' project and deletes it from storage, while Remove only takes it out of the project.
    ''' </summary>
    Public Function RemovePitByName(ByVal BaseName As String, ByVal Delete As Boolean) As enumRemoveItemResult
        RemovePitByName = enumRemoveItemResult.NotFound
        Dim Pit As ProjectItem = GetPit(BaseName)
        If Pit IsNot Nothing Then
            If Delete Then
                Pit.Delete()
                RemovePitByName = enumRemoveItemResult.Deleted
            Else
                Pit.Remove()
                RemovePitByName = enumRemoveItemResult.Removed
            End If
        End If
    End Function

    Public Function RemoveMlStringModule(ByVal Delete As Boolean) As enumRemoveItemResult
        RemoveMlStringModule = enumRemoveItemResult.NotFound
        ' Managed projects have a single module, named by MlStringModuleName. Unmanaged projects
        ' have the header/source pair that AddMlStringModule creates.
        If ManagedCode Then
            RemoveMlStringModule = RemovePitByName(MlStringModuleName, Delete)
        Else
            RemoveMlStringModule = RemovePitByName("MlString.h", Delete)
            ' The function returns the outcome of this second call, the .cpp removal, because it
            ' overwrites the header's result.
            RemoveMlStringModule = RemovePitByName("MlString.cpp", Delete)
        End If
    End Function

    Public Sub AddMlWpfModule()
        ' The "added" flag from AddFileFromTemplate is not needed here, so it goes to a throw-away
        ' variable.
        Dim vDummy As Boolean = False
        ' The WPF module is added only when the project is WPF and also uses localized resources;
        ' otherwise nothing happens.
        If mWPFProject Then
            If mWPFLocalizedResources Then
                Select Case mProgrammingLanguage
                    Case enumProgrammingLanguage.clVisualBasic
                        AddFileFromTemplate("MLWpf.vb", AddInSettings.VBMLWpfTemplate, vDummy)
                    Case enumProgrammingLanguage.clCSharp
                        AddFileFromTemplate("MLWpf.cs", AddInSettings.CSMLWpfTemplate, vDummy)
                End Select
            End If
        End If
    End Sub

    Public Sub AddLangExtensionModule(ByRef Added As Boolean)
        If mWPFProject Then
            Select Case mProgrammingLanguage
                Case enumProgrammingLanguage.clVisualBasic
                    AddFileFromTemplate("MLExtension.vb", AddInSettings.VBLangExtensionTemplate, Added)
                Case enumProgrammingLanguage.clCSharp
                    AddFileFromTemplate("MLExtension.cs", AddInSettings.CSLangExtensionTemplate, Added)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Removes names from the project's ignore list when they no longer match the InternalName of
    ''' any form or control in `mFacs`, so the list does not keep stale entries.
    ''' </summary>
    Public Sub CleanUpIgnoredModules()
        If Not mProjectInfo Is Nothing Then
            Dim IgnoredModules As ICollection(Of String) = mProjectInfo.IgnoredModules
            Dim ModulesInProj As New List(Of String)
            Dim srcFileInfo As clsFormOrControl
            For Each srcFileInfo In mFacs
                ModulesInProj.Add(srcFileInfo.InternalName)
            Next

            For Each sIgnoredModule As String In IgnoredModules
                If Not ModulesInProj.Contains(sIgnoredModule) Then
                    mProjectInfo.IgnoreModule(sIgnoredModule, False)
                End If
            Next
        End If
    End Sub

    Public Sub LoadMetaData()
        ' Any earlier metadata object is disposed first, so reloading never leaks the one it
        ' replaces.
        FreeMetaData()
        ' A shared Windows Store project reads its metadata through the project that references
        ' it, when there is one; otherwise it reads from its own project.
        If mWindowsStoreSharedPrj AndAlso mSharedProjectReferrer IsNot Nothing Then
            mMetaData = New clsMetaData(mSharedProjectReferrer, mWindowsStoreApp)
        Else
            mMetaData = New clsMetaData(mProj, mWindowsStoreApp)
        End If
    End Sub

    Public Sub FreeMetaData()
        If mMetaData IsNot Nothing Then
            mMetaData.Dispose()
            mMetaData = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Marks grid rows whose original-language text occurs more than once, tracking
    ''' case-insensitive and exact matches separately. For example, the texts "OK", "Ok" and "OK"
    ''' put all three IDs in the case-insensitive list but only the two "OK" IDs in the
    ''' case-sensitive list.
    ''' </summary>
    Public Sub CheckForInconsistentCase()
        Dim Translations As ICollection(Of ITranslation)
        Translations = mTranslationStore.TranslationsForLang(mOriginalIetfTag, ITranslationStore.SortTranslations.stNone)

        ' Upper-cased texts that occur more than once among the translations. ToUpper uses the
        ' current culture.
        Dim DuplicateUCTexts As IEnumerable(Of String) = From Translation As ITranslation In Translations
                                                         Group Translation By UCText = Translation.Text.ToUpper Into Group
                                                         Where Group.Count > 1
                                                         Select UCText

        Dim DuplicateTexts As IEnumerable(Of String) = From Translation As ITranslation In Translations
                                                       Group Translation By Translation.Text Into Group
                                                       Where Group.Count > 1
                                                       Select Text

        ' Joins every translation back against the duplicate keys to get the IDs of all members of
        ' each duplicate group, not just one per group.
        Dim TranslationsInCI As IEnumerable(Of Integer) = From Translation As ITranslation In Translations
                                                          Join Text In DuplicateUCTexts On Translation.Text.ToUpper Equals Text
                                                          Select Translation.ID

        Dim TranslationsInCS As IEnumerable(Of Integer) = From Translation As ITranslation In Translations
                                                          Join Text In DuplicateTexts On Translation.Text Equals Text
                                                          Select Translation.ID

        ' The deferred LINQ queries run here, and their results are stored so that the per-row
        ' Contains checks below do not run the queries again.
        mDuplicateTrans_CI = New List(Of Integer)(TranslationsInCI)
        mDuplicateTrans_CS = New List(Of Integer)(TranslationsInCS)

        ' Only enabled rows across all grids are updated. Rows not enumerated keep whatever flags
        ' they had before.
        For Each component As clsLanguageGridRow In modNewGridsUtil.GetEnabledNodesForProjectAllGrids(Me)
            component.TextIsDuplicate_CI = mDuplicateTrans_CI.Contains(component.StringId)
            component.TextIsDuplicate_CS = mDuplicateTrans_CS.Contains(component.StringId)
        Next

    End Sub

    Public Function CheckForUsingResourceNamespace(ByVal cf As clsFile) As Integer
        ' Returns 0 without opening the file when no namespace is configured for named resources.
        CheckForUsingResourceNamespace = 0
        If HasContent(mUsingForNamedResources) Then
            ' The view wrapper is disposed by Using even if the check throws. SaveConditional runs
            ' only after the check succeeds.
            Using um As New TextViewWrapper(cf.Pit, False)
                CheckForUsingResourceNamespace = CheckForUsingNamespace(um, mUsingForNamedResources, Me, cf.ProgLang)
                um.SaveConditional()
            End Using
        End If
    End Function

    Public Function CheckForLocalizerObject(ByVal cf As clsFile, ByVal ClassName As String, _
                                            ByVal ViewWrapper As TextViewWrapper, _
                                            ByRef VariableName As String) As Integer
        ' Looks up the named class in the file's code model (the 0 passed to FindSpecificClass is
        ' used as given) and then checks that class for a localizer variable. The variable's name
        ' comes back through VariableName.
        Return modCodeModel.CheckForLocalizerVariable(modCodeModel.FindSpecificClass(cf.Pit.FileCodeModel.CodeElements, ClassName, 0), Me, ViewWrapper, VariableName)
    End Function

    ''' <summary>
    ''' Call this after a row's StringId changes, passing the old value. The index uses -1 to mean
    ''' "no string", and such a value is neither removed nor added. The two-argument Remove takes
    ''' out only this row's entry under that key.
    ''' </summary>
    Public Sub AddToStringIDIndex(ByVal Node As clsLanguageGridRow, ByVal OldID As Integer)
        If OldID <> -1 Then
            mStringIDIndex.Remove(OldID, Node)
        End If
        Dim NewID As Integer = Node.StringId
        If NewID <> -1 Then
            mStringIDIndex.Add(NewID, Node)
        End If
    End Sub

    Public Sub RemoveNodesFromStringIDIndex(ByVal Nodes As TreeGridViewVirtual.TreeGridNodeCollection)
        If Nodes IsNot Nothing Then
            For Each oNode As clsLanguageGridRow In Nodes
                RemoveNodeFromStringIDIndex(oNode)
            Next
        End If
    End Sub

    Public Sub RemoveNodeFromStringIDIndex(ByVal Node As clsLanguageGridRow)
        ' Child rows are removed first, depth-first, so a whole subtree leaves the index before
        ' its root does.
        If Node.HasChildren Then
            RemoveNodesFromStringIDIndex(Node.Nodes)
        End If
        Dim ID As Integer = Node.StringId
        If ID <> -1 Then
            mStringIDIndex.Remove(ID, Node)
        End If
    End Sub
#End Region

#Region " Private members "

    ''' <param name="XmlFileName">Return the XML file to use for the data store when not using a _ml.xml pair</param>
    ''' <param name="XmlFileFound">Return whether an XML file using the older format is found.</param>
    ''' <param name="MdbFileName">Return the MDB file to use for the data store</param>
    ''' <param name="MdbFileFound">Return whether the MDB file is found.</param>
    ''' <param name="SdfFileName">Return the Sdf file to use for the data store</param>
    ''' <param name="SdfFileFound">True if the SDF file is found.</param>
    ''' <param name="XmlFilePairFound">Returns wether an Xml file pair of the format {ProjName}_mlp.xml and {ProjName}_mlt.xml is found in the project</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1021")> _
    Private Sub FindDataStore(ByRef XmlFileName As String, ByRef XmlFileFound As Boolean, ByRef MdbFileName As String, _
                              ByRef MdbFileFound As Boolean, ByRef SdfFileName As String, ByRef SdfFileFound As Boolean, _
                              ByRef XmlProjectInfoName As String, _
                              ByRef XmlTranslationStoreName As String, _
                              ByRef XmlFilePairFound As Boolean)
        ' Every output is reset first, so a caller sees Nothing/False for every store type that
        ' the search below never reached.
        XmlFileName = Nothing
        XmlFileFound = False
        MdbFileName = Nothing
        MdbFileFound = False
        SdfFileName = Nothing
        SdfFileFound = False

        XmlProjectInfoName = Nothing
        XmlTranslationStoreName = Nothing
        XmlFilePairFound = False

        'First search for the new xml combination
        Dim files As New clsProjectItemArray(mProj, clsProjectItemArray.enumFilter.AllExceptResX)
        ' The search stops at the first store found, in this order: the _mlp.xml/_mlt.xml pair, a
        ' single _ml.xml, an SDF file, then an MDB file. The pair's project-info file is searched
        ' in the project, but its translation file is searched in the solution.
        XmlProjectInfoName = FindProjectItemEndsWith(files, "_mlp.xml", Nothing)
        If Not String.IsNullOrEmpty(XmlProjectInfoName) Then
            XmlTranslationStoreName = FindSolutionItemEndsWith("_mlt.xml")
            ' If an _mlp.xml file exists without a matching _mlt.xml, XmlProjectInfoName stays
            ' filled in while XmlFilePairFound is False, and the search falls through to the older
            ' formats.
            XmlFilePairFound = Not String.IsNullOrEmpty(XmlTranslationStoreName)
        End If

        If Not XmlFilePairFound Then
            XmlFileName = FindProjectItemEndsWith(files, "_ml.xml", Nothing)
            XmlFileFound = Not String.IsNullOrEmpty(XmlFileName)

            If Not XmlFileFound Then
                SdfFileName = FindProjectItemEndsWith(files, "_ml.sdf", "_ml.mlsdf")
                SdfFileFound = Not String.IsNullOrEmpty(SdfFileName)

                If Not SdfFileFound Then
                    MdbFileName = FindProjectItemEndsWith(files, "_ml.mlb", "_ml.mdb")
                    MdbFileFound = Not String.IsNullOrEmpty(MdbFileName)
                End If
            End If
        End If
    End Sub

    Private Function FindStdAfxH() As EnvDTE.ProjectItem
        For Each pit As EnvDTE.ProjectItem In New clsProjectItemArray(mProj, clsProjectItemArray.enumFilter.AllExceptResX)
            ' Returns the first item that has the given kind, holds exactly one file and is named
            ' Stdafx.h (case-insensitive), or Nothing if none matches.
            If pit.Kind = "{6BB5F8EE-4483-11D3-8BCF-00C04F8EC28C}" AndAlso pit.FileCount = 1 AndAlso String.Compare(pit.Name, "Stdafx.h", True) = 0 Then
                Return pit
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The result is OK unless the new-project wizard is shown, in which case the wizard's result
    ''' is passed back.
    ''' </summary>
    Private Function GetOriginalLanguage(ByVal MultipleProjectDialogShown As Boolean, ByRef WizardWasShown As Boolean) As DialogResult
        Dim DlgResult As DialogResult = System.Windows.Forms.DialogResult.OK
        ' Project info is tried first. Every later source is tried only while
        ' `mOriginalCultureInfo` is still Nothing.
        GetOriginalLanguageFromProjectInfo()

        'Search in csproj (for Windows Store projects).
        '-------------------------------------------------------------------------------------
        If mOriginalCultureInfo Is Nothing AndAlso mWindowsStoreApp Then
            Try
                Dim xdoc As Xml.Linq.XDocument = Xml.Linq.XDocument.Load(mProj.FullName)
                Dim xreader As Xml.XmlReader = xdoc.CreateReader()

                Dim xRoot As Xml.Linq.XElement = xdoc.Root

                Dim ns As System.Xml.Linq.XNamespace = xRoot.GetDefaultNamespace()

                ' DefaultLanguage elements are looked up in the project file root's default
                ' namespace; without it, namespaced project files would give no matches.
                Dim Elms As IEnumerable(Of Xml.Linq.XElement) = xRoot.Descendants(ns + "DefaultLanguage")
                Dim Langs As IEnumerable(Of String) = Elms.Select(Function(el) el.Value)
                If Langs.Count() > 0 Then
                    'We are going to take into account only one balise...
                    Dim Lang As String = Langs(0)

                    Try
                        ' A name that is not a valid culture makes the constructor throw, and that
                        ' is treated as "no language found" so the fallbacks below still run.
                        mOriginalCultureInfo = New CultureInfo(Lang)
                    Catch ex As Exception
                        mOriginalCultureInfo = Nothing
                    End Try
                End If
            Catch ex As Exception
                Using FormError As frmError = New frmError
                    FormError.ShowError(ex, "Error querying DefaultLanguage")
                End Using
            End Try
        End If

        'get default language from New Project Wizard if no language info exists yet
        '-----------------------------------------------------------------------------------
        If mOriginalCultureInfo Is Nothing Then
            'native language was not found in ProjectInfo, PDB file, csproj file, and resx file
            If MultipleProjectDialogShown Then
                'native language was not specified, even though multiple project dialog was shown
                mOriginalCultureInfo = AddInSettings.DefaultOriginalLanguage
                ' When the multiple-project dialog was already shown, the settings defaults also
                ' fill in the source-code and control support options, so no further dialog is
                ' needed.
                SupportSourceCode = AddInSettings.DefaultSupportSourceCode
                SupportControls = AddInSettings.DefaultSupportControls
            Else
                WizardWasShown = True
                'native language was not specified. Show New Project Wizard, which asks for the native language
                Using frm As New frmNewProjectWizard
                    ' The wizard may leave `mOriginalCultureInfo` as Nothing (for example if
                    ' cancelled). The tag and culture are then cleared below.
                    DlgResult = frm.ShowLangDialog(Me, mOriginalCultureInfo)
                End Using
            End If
        End If

        If mOriginalCultureInfo IsNot Nothing Then
            mOriginalIetfTag = mOriginalCultureInfo.Name
            ' Makes sure the original language is in the language list, adding it to the PDB
            ' through the translation store first, so that GetByIetfTag on the next line can find
            ' it.
            If Not mLanguages.ExistsByIetfTag(mOriginalCultureInfo.Name) Then
                mLanguages.AddToPdb(New MyCultureInfo(mOriginalCultureInfo), mTranslationStore)
            End If
            mOriginalCulture = mLanguages.GetByIetfTag(mOriginalCultureInfo.Name)
            ' The tag is stored under the "OriginalLanguageIetfTag" attribute, and the older
            ' "OriginalLanguage" attribute is removed so only one form remains.
            mProjectInfo.SetStringAttribute("OriginalLanguageIetfTag", mOriginalIetfTag)
            'remove outdated attribute
            mProjectInfo.RemoveAttribute("OriginalLanguage")
        Else
            mOriginalCulture = Nothing
            mOriginalIetfTag = Nothing
        End If

        Return DlgResult

    End Function
#End Region

#Region "Fix DataSet Constraints"

    ''' <summary>
    ''' Keeps the first row for each ControlsScanID and each Component and deletes later duplicates,
    ''' so that switching EnforceConstraints back on does not fail on repeated keys. For example,
    ''' IDs 5, 7, 5 lose the third row.
    ''' </summary>
    Private Sub FixConstraintsInControlsResults()
        Dim processedResults As [Set](Of Integer) = New [Set](Of Integer)()
        Dim row As ControlsScanResultsCache.ControlsScanResultsRow
        ' Select() with no arguments returns an array snapshot of the rows, so deleting rows
        ' inside the loop does not change what is being looped over.
        For Each row In mControlsResultsSet.ControlsScanResults.Select()
            If processedResults.Contains(row.ControlsScanID) Then
                row.Delete()
            Else
                processedResults.Add(row.ControlsScanID)
            End If
        Next

        Dim processedComponents As [Set](Of String) = New [Set](Of String)()
        Dim scRow As ControlsScanResultsCache.SelectedComponentsRow
        For Each scRow In mControlsResultsSet.SelectedComponents.Select()
            If processedComponents.Contains(scRow.Component) Then
                scRow.Delete()
            Else
                processedComponents.Add(scRow.Component)
            End If
        Next
        ' Constraints are checked again when this flag is set, so every duplicate key must be gone
        ' before this line.
        mControlsResultsSet.EnforceConstraints = True
    End Sub
    ''' <summary>
    ''' Same approach as for the controls cache, keyed on SourceScanID: the first row stays and the
    ''' rest are deleted before constraints are enforced.
    ''' </summary>
    Private Sub FixConstraintsInSourceResults()
        Dim processedResults As [Set](Of Integer) = New [Set](Of Integer)()
        Dim row As SourceScanResultsCache.SourceScanResultsRow
        For Each row In mSourceResultsSet.SourceScanResults.Select()
            If processedResults.Contains(row.SourceScanID) Then
                row.Delete()
            Else
                processedResults.Add(row.SourceScanID)
            End If
        Next

        mSourceResultsSet.EnforceConstraints = True
    End Sub
    ''' <summary>
    ''' Same approach again, keyed on NodeName strings for the HTML scan cache.
    ''' </summary>
    Private Sub FixConstraintsInHtmlResults()
        Dim processedResults As [Set](Of String) = New [Set](Of String)()
        Dim row As HtmlScanResultsCache.HtmlScanResultsRow
        For Each row In mHtmlResultsSet.HtmlScanResults.Select()
            If processedResults.Contains(row.NodeName) Then
                row.Delete()
            Else
                processedResults.Add(row.NodeName)
            End If
        Next
        mHtmlResultsSet.EnforceConstraints = True
    End Sub

#End Region

    ''' <summary>
    ''' Fabricate a valid ML resource name based on the original text.
    ''' </summary>
    Private Function FabricateNonUniqueResourceName( _
            ByVal Text As String, _
            ByVal ResourceClassName As String) _
            As String

        ' The text is scanned from the end toward the start. A non-alphanumeric character becomes
        ' "_" only when the character after it is a letter or digit; otherwise it is dropped. For
        ' example, "Hello, world!" becomes "Hello_world", and "Save file..." becomes "Save_file".
        Dim Name As New StringBuilder(Text)
        Dim PreviousCharIsAlphaNum As Boolean = False
        Dim index As Integer
        For index = Name.Length - 1 To 0 Step -1
            If Char.IsLetterOrDigit(Name.Chars(index)) Then
                PreviousCharIsAlphaNum = True
            Else
                If PreviousCharIsAlphaNum Then
                    Name.Chars(index) = "_"c
                Else
                    Name.Remove(index, 1)
                End If
                PreviousCharIsAlphaNum = False
            End If
        Next
        ' If nothing alphanumeric remains (for example "!!!" or an empty string), the fixed name
        ' "res" is used.
        If Name.Length = 0 Then
            Name.Append("res")
        Else
            ' After cleaning, the first character is a letter, a digit or "_". A leading digit
            ' gets a "_" prefix, so "123" becomes "_123".
            If Not Char.IsLetter(Name.Chars(0)) AndAlso Name.Chars(0) <> "_"c Then
                Name.Insert(0, "_"c)
            Else
                ' A name that is a keyword, or that matches the resource class name ignoring case,
                ' also gets a "_" prefix so it does not clash.
                If clsKeywords.Contains(Name.ToString) Then
                    Name.Insert(0, "_"c)
                Else
                    If ResourceClassName.Equals(Name.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                        Name.Insert(0, "_"c)
                    End If
                End If
            End If
        End If
        ' The name is cut to 30 characters after any prefix is added, so a prefixed long name
        ' loses one character from its end.
        If Name.Length > 30 Then
            Name.Length = 30
        End If
        FabricateNonUniqueResourceName = Name.ToString
    End Function

    Private Sub GetFileForNamedResources()
        ' First looks up the configured file name exactly as given, then tries it under the
        ' language's project-properties folder.
        Dim File As clsFile = mFacs.Files.FindByInternalName(mFileForNamedResources)
        If File Is Nothing Then
            'Since VS10, the My Project files are always prefixed with "My Project\"
            Select Case mProgrammingLanguage
                Case enumProgrammingLanguage.clVisualBasic
                    File = mFacs.Files.FindByInternalName("My Project\" & mFileForNamedResources)
                Case enumProgrammingLanguage.clCSharp
                    File = mFacs.Files.FindByInternalName("Properties\" & mFileForNamedResources)
            End Select
        End If
        ' If no file is found, `mNamespaceForNamedResources` keeps its previous value.
        If File IsNot Nothing Then
            mNamespaceForNamedResources = GetResourcePrefix(File.Pit)
        End If
    End Sub

End Class
