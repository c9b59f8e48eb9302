#Region "Imports statements"

Imports System.IO

#End Region

Partial Friend Class clsProject
    Implements System.ComponentModel.INotifyPropertyChanged
    Implements System.ComponentModel.IEditableObject
    Implements IDisposable

#Region "Private member variables"

    Private mProj As EnvDTE.Project

    'Supporting of project controls
    Private mSupportControls As Boolean

    'Supporting of source code
    Private mSupportSourceCode As Boolean

    'Always rescans all controls first, independently of Modified Date
    Private mAlwaysRescanControls As Boolean

    'Always rescans all source code first, independently of Modified Date
    Private mAlwaysRescanSource As Boolean

    ' Perform initial resource scan when creating a (new) database
    Private mPerformInitialScan As Boolean

    ' Alternative Support for C#, VB.Net, VB6 and C++ 
    Private mAlternativeSupport As Boolean

    ' Only language DLLs will be loaded at runtime, original language will be English US (English US as neutral language)
    Private mRuntimeSwitching As Boolean

    ' Scan InitializeComponent methods
    Private mScanInitComp As Boolean

    ' Generate *.Ln.dll satellite dll's for MFC projects
    Private mMfcSatelliteDlls As Boolean

    ' Generate rc file for each language for MFC projects
    Private mMfcPerLanguageRcFile As Boolean

    ' Also generate *.Ln.dll satellite dll for original language in MFC projects
    Private mMfcSatForOriginalLang As Boolean

    Private mGenerateMfcSatelliteDlls As Boolean

    ' Store resx-file for original culture in project's root directory
    Private mResxForOriginalLang As Boolean

    ' Generate *.Designer.Ln.resx resource files for localization of .Net sources
    Private mGenerateMultilangResx As Boolean

    ' Maximum MLID for XAML strings
    Private mMaxMLIdForXaml As Integer

    ' Web project
    Private mWebProject As Boolean

    ' Managed code/C++/cli support
    Private mManagedCode As Boolean
    Private mCppCli As Boolean

    ' Windows Store App
    Private mWindowsStoreApp As Boolean

    ' Base-directory of this project on disk
    Private mBaseDirectory As String

    ' Data-directory of this project on disk
    Private mDataDirectory As String

    ' Project name
    Private mProjectName As String

    ' Uses Telerik RadControls
    Private mUsesTelerik As Boolean

    ' Uses Infragistics UltraControls
    Private mUsesInfragistics As Boolean

    ' Windows Store App uses JavaScript instead of .NET

    Private mUsesJavaScript As Boolean

    ' Scan results objects
    Private mSourceResultsSet As SourceScanResultsCache
    Private mControlsResultsSet As ControlsScanResultsCache

    ' Translation store (database access object)
    Private mTranslationStore As ITranslationStore

    'Project info object
    Private mProjectInfo As IProjectInfo


    Private mProjectStorage As enumProjectStorage

    ' Languages selected for this project
    Private mLanguages As MyCultureInfoCollection

    ' Original language for project, IETF tag
    Private mOriginalIetfTag As String

    ' Original language for project
    Private mOriginalCulture As MyCultureInfo

    ' Original language
    Private mOriginalCultureInfo As Globalization.CultureInfo

    Private mRcUtil As clsRcUtil

    Private mProjectInitState As ProjectInitialisationState

    Private mSourceCodeSupport As enumSourceCodeSupport

    Private mHtmlLocalization As clsAddInSettings.PlainHtmlLocalization

#End Region

    ''' <summary>
    ''' Reads the IETF tag first and falls back to the older numeric culture attribute, so 1033
    ''' becomes "en-US". An invalid tag or number makes CultureInfo throw, and both fields are
    ''' cleared. If neither attribute is usable, both end up as Nothing.
    ''' </summary>
    Friend Sub GetOriginalLanguageFromProjectInfo()
        ' Original language
        mOriginalCultureInfo = Nothing
        mOriginalIetfTag = mProjectInfo.GetStringAttribute("OriginalLanguageIetfTag", "")
        If mOriginalIetfTag.Length > 0 Then
            Try
                mOriginalCultureInfo = New Globalization.CultureInfo(mOriginalIetfTag)
            Catch
                mOriginalCultureInfo = Nothing
                mOriginalIetfTag = Nothing
            End Try
        End If
        ' Also reached when the tag attribute is empty or its culture failed to load.
        If mOriginalCultureInfo Is Nothing Then
            Dim lOriginalLanguage As Integer = mProjectInfo.GetIntegerAttribute("OriginalLanguage", 0)
            If lOriginalLanguage <> 0 Then
                Try
                    mOriginalCultureInfo = New Globalization.CultureInfo(lOriginalLanguage)
                    mOriginalIetfTag = mOriginalCultureInfo.Name
                Catch ex As Exception
                    mOriginalCultureInfo = Nothing
                    mOriginalIetfTag = Nothing
                End Try
            End If
        End If
    End Sub

    Friend Sub InitInactive()
        ' We need to read the original language from the project storage in order to determine
        ' whether or not to show the AddLanguageWizard (and in order to init mOriginalIetfTag)
        ' We're doing this in an additional phase, because we first check for a (solution level)
        ' project info storage before searching for a project specific project info/translation store.
        If mProjectInitState = ProjectInitialisationState.NotInitialised OrElse mProjectInfo Is Nothing Then
            ' Check in order (SolutionLevelXML, AccessDatabase, SingleXML, SqlCompactDatabase)
            Dim SingleXML_Path As String = Nothing, SingleXML_Exists As Boolean = False
            Dim AccessDatabase_Path As String = Nothing, AccessDatabase_Exists As Boolean = False
            Dim SqlCompactDatabase_Path As String = Nothing, SqlCompactDatabase_Exists As Boolean = False
            Dim SolutionLevelXML_ProjectInfoFilename As String = Nothing
            Dim SolutionLevelXML_TranslationFilename As String = Nothing
            Dim SolutionLevelXML_Exists As Boolean = False

            FindDataStore(SingleXML_Path, _
                    SingleXML_Exists, _
                    AccessDatabase_Path, _
                    AccessDatabase_Exists, _
                    SqlCompactDatabase_Path, _
                    SqlCompactDatabase_Exists, _
                    SolutionLevelXML_ProjectInfoFilename, _
                    SolutionLevelXML_TranslationFilename, _
                    SolutionLevelXML_Exists)

            ' The first store found wins, in this order: solution-level XML, single XML, Access
            ' database, SQL Compact database.
            If SolutionLevelXML_Exists Then
                mProjectStorage = enumProjectStorage.SolutionLevelXML

                mProjectInfo = New PdbXml_ProjectInfo
                mProjectInfo.InitForProject(mProj, oDte, False, _
                                            SolutionLevelXML_ProjectInfoFilename)

                ' Reuses the shared solution-level store if another project already opened it.
                If Not SolutionLevelTS Is Nothing Then
                    mTranslationStore = SolutionLevelTS
                Else
                    mTranslationStore = New PdbXml_TranslationStore
                    mTranslationStore.InitForProject(mProj, oDte, False, SolutionLevelXML_TranslationFilename)
                    SolutionLevelTS = mTranslationStore
                End If
                mProjectInitState = ProjectInitialisationState.InitialisedInactive
            ElseIf SingleXML_Exists Then
                mProjectStorage = enumProjectStorage.SingleXML
                mProjectInfo = New MdbTranslationStore
                mProjectInfo.InitForProject(mProj, oDte, False, SingleXML_Path)
                mProjectInitState = ProjectInitialisationState.InitialisedInactive
            ElseIf AccessDatabase_Exists Then
                mProjectStorage = enumProjectStorage.AccessDatabase
                mProjectInfo = New MdbTranslationStore
                mProjectInfo.InitForProject(mProj, oDte, False, AccessDatabase_Path)
                mProjectInitState = ProjectInitialisationState.InitialisedInactive
            ElseIf SqlCompactDatabase_Exists Then
                mProjectStorage = enumProjectStorage.SqlCompactDatabase
                mProjectInfo = New PdbSqlCompact
                mProjectInfo.InitForProject(mProj, oDte, False, SqlCompactDatabase_Path)
                mProjectInitState = ProjectInitialisationState.InitialisedInactive
            End If

            ' If no store was found, the state stays NotInitialised, so a later call searches
            ' again.
            If mProjectInitState = ProjectInitialisationState.InitialisedInactive Then
                GetOriginalLanguageFromProjectInfo()
                InitAttributesFromProjectInfo()
                mProjectInfo.BulkUpdate = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Switches the project to another storage kind. It opens or creates the new store, copies all
    ''' contents into it, closes the old one, removes the old data files from the project, and only
    ''' then installs the new objects. Switching to the kind already in use does nothing.
    ''' </summary>
    Friend Sub ChangeDataStore(ByVal NewStorage As enumProjectStorage)
        Dim AccessDatabasePath As String = Nothing
        Dim SingleXmlPath As String = Nothing
        Dim SqlCompactDatabasePath As String = Nothing
        Dim SqlCompactDatabaseFilename As String = Nothing
        Dim SingleXmlFilename As String = Nothing
        Dim SolutionLevelXmlProjectInfoPath As String = Nothing
        Dim SolutionLevelXmlProjectInfoFilename As String = Nothing
        Dim SolutionLevelXmlTranslationPath As String = Nothing
        Dim SolutionLevelXmlTranslationFilename As String = Nothing

        Dim NewProjectInfo As IProjectInfo = Nothing
        Dim NewTranslationStore As ITranslationStore = Nothing

        If mProjectStorage = NewStorage Then Exit Sub

        ' The item list is captured before any new store is created. The removal step below walks
        ' this same list.
        Dim ProjItems As clsProjectItemArray = New clsProjectItemArray(mProj, clsProjectItemArray.enumFilter.AllExceptResX)
        Select Case NewStorage
            Case enumProjectStorage.SingleXML
                ' An existing project item with the suffix is preferred. Otherwise the file is
                ' placed in the data directory and named after the project, so project "Demo" gets
                ' DataDirectory\Demo_ml.xml.
                SingleXmlPath = FindProjectItemEndsWith(ProjItems, "_ml.xml", Nothing)
                If String.IsNullOrEmpty(SingleXmlPath) Then
                    SingleXmlFilename = mProjectName & "_ml.xml"
                    SingleXmlPath = mDataDirectory & "\" & SingleXmlFilename
                End If
                NewProjectInfo = New MdbTranslationStore
                NewProjectInfo.InitForProject(mProj, oDte, True, SingleXmlPath)
                ' For these storage kinds one object serves as both project info and translation
                ' store. CType throws InvalidCastException if the created object does not
                ' implement ITranslationStore.
                NewTranslationStore = CType(NewProjectInfo, ITranslationStore)
                NewTranslationStore.InitForProject(mProj, oDte, True, SingleXmlPath)
            Case enumProjectStorage.AccessDatabase
                AccessDatabasePath = FindProjectItemEndsWith(ProjItems, "_ml.mlb", "_ml.mdb")
                If String.IsNullOrEmpty(AccessDatabasePath) Then
                    AccessDatabasePath = mDataDirectory & "\" & mProjectName & "_ml.mlb"
                End If
                NewProjectInfo = New MdbTranslationStore
                NewProjectInfo.InitForProject(mProj, oDte, True, AccessDatabasePath)
                NewTranslationStore = CType(NewProjectInfo, ITranslationStore)
                NewTranslationStore.InitForProject(mProj, oDte, True, AccessDatabasePath)
            Case enumProjectStorage.SqlCompactDatabase
                SqlCompactDatabasePath = FindProjectItemEndsWith(ProjItems, "_ml.sdf", "_ml.mlsdf")
                If String.IsNullOrEmpty(SqlCompactDatabasePath) Then
                    SqlCompactDatabaseFilename = mProjectName & "_ml.mlsdf"
                    SqlCompactDatabasePath = mDataDirectory & "\" & SqlCompactDatabaseFilename
                End If
                NewProjectInfo = New PdbSqlCompact
                NewProjectInfo.InitForProject(mProj, oDte, True, SqlCompactDatabasePath)
                NewTranslationStore = CType(NewProjectInfo, ITranslationStore)
                NewTranslationStore.InitForProject(mProj, oDte, True, SqlCompactDatabasePath)
            Case enumProjectStorage.SolutionLevelXML
                SolutionLevelXmlProjectInfoPath = FindProjectItemEndsWith(ProjItems, "_mlp.xml", Nothing)
                If String.IsNullOrEmpty(SolutionLevelXmlProjectInfoPath) Then
                    SolutionLevelXmlProjectInfoFilename = mProjectName & "_mlp.xml"
                    SolutionLevelXmlProjectInfoPath = mDataDirectory & "\" & SolutionLevelXmlProjectInfoFilename
                End If
                NewProjectInfo = New PdbXml_ProjectInfo
                NewProjectInfo.InitForProject(mProj, oDte, True, SolutionLevelXmlProjectInfoPath)
                ' The solution-level translation store is shared by every project in the solution.
                ' It is created once and reused afterwards.
                If SolutionLevelTS Is Nothing Then
                    SolutionLevelXmlTranslationPath = FindSolutionItemEndsWith("_mlt.xml")
                    If String.IsNullOrEmpty(SolutionLevelXmlTranslationPath) Then
                        ' The default file is named after the solution, so Shop.sln gets
                        ' Shop_mlt.xml in the solution's folder.
                        Dim SolutionFilename As String = oDte.Solution.FullName
                        Dim SolutionTitleFilename As String = Path.GetFileNameWithoutExtension(SolutionFilename)
                        Dim SolutionDirectory As String = Path.GetDirectoryName(SolutionFilename)
                        SolutionLevelXmlTranslationFilename = SolutionTitleFilename & "_mlt.xml"
                        SolutionLevelXmlTranslationPath = Path.Combine(SolutionDirectory, SolutionLevelXmlTranslationFilename)
                    End If
                    NewTranslationStore = New PdbXml_TranslationStore
                    NewTranslationStore.InitForProject(mProj, oDte, True, _
                                                SolutionLevelXmlTranslationPath)
                    SolutionLevelTS = NewTranslationStore
                Else
                    NewTranslationStore = SolutionLevelTS
                End If

                ' Ensure that there are no StringIDs in the new translation store that
                ' contain different translations than in the current translation store
                PreprocessBeforeSwitchingToSolutionStore(NewTranslationStore)
        End Select

        ' Copy contents of Current databases to those of the new data store
        mTranslationStore.StoreContents(NewTranslationStore)
        ' Both copies must finish before the current objects are released below.
        mProjectInfo.StoreContents(NewProjectInfo)

        mTranslationStore.BulkUpdate = False
        mProjectInfo.BulkUpdate = False
        ' The shared solution-level store stays open because other projects still use it.
        If mTranslationStore IsNot SolutionLevelTS Then
            ' Close current databases
            mTranslationStore.Dispose()
        End If
        mTranslationStore = Nothing
        mProjectInfo = Nothing


        ' Remove the current database file (ProjectName_ML.mdb or ProjectName_ML.xml)
        ' from the project when switching to a different storage
        If Not WebSite Then
            ' Remove item from project
            Select Case mProjectStorage
                Case enumProjectStorage.AccessDatabase
                    For Each ProjItem As EnvDTE.ProjectItem In ProjItems
                        ' The file name is lower-cased so the suffix test ignores case.
                        Dim FileName As String = ProjItem.FileNames(0).ToLower
                        If FileName.EndsWith("_ml.mlb") OrElse FileName.EndsWith("_ml.mdb") Then
                            ProjItem.Remove()
                        End If
                    Next
                Case enumProjectStorage.SingleXML
                    ' Only the item named exactly after the project is removed here. The lookup
                    ' above accepts any item ending in _ml.xml.
                    SingleXmlFilename = mProjectName & "_ml.xml"
                    For Each ProjItem As EnvDTE.ProjectItem In ProjItems
                        If String.Compare(ProjItem.Name, SingleXmlFilename, True) = 0 Then
                            ProjItem.Remove()
                        End If
                    Next

                Case enumProjectStorage.SqlCompactDatabase
                    For Each ProjItem As EnvDTE.ProjectItem In ProjItems
                        Dim FileName As String = ProjItem.FileNames(0).ToLower
                        If FileName.EndsWith("_ml.sdf") OrElse FileName.EndsWith("_ml.mlsdf") Then
                            ProjItem.Remove()
                        End If
                    Next

                Case enumProjectStorage.SolutionLevelXML
                    ' Solution specific .mlp/xml/sdf files should be removed when the projet storage is switched to solution-level xml
                    For Each ProjItem As EnvDTE.ProjectItem In ProjItems
                        Dim FileName As String = ProjItem.FileNames(0).ToLower
                        If FileName.EndsWith("_ml.sdf") OrElse FileName.EndsWith("_mlp.xml") Then
                            ProjItem.Remove()
                        End If
                    Next
            End Select
        End If

        ' The storage kind is updated last, so the removal step above could still see the old one.
        mTranslationStore = NewTranslationStore
        mProjectInfo = NewProjectInfo
        mProjectStorage = NewStorage
    End Sub

    ''' <summary>
    ''' Renumbers every StringID in this store that clashes with the same ID in the solution-level
    ''' store. Two IDs clash when both resource names are set and differ, or when any language
    ''' present in both stores has a different text. Languages found in only one store never count
    ''' as a clash, and neither does an ID the solution store lacks.
    ''' </summary>
    Private Sub PreprocessBeforeSwitchingToSolutionStore(ByVal NewTranslationStore As ITranslationStore)
        mTranslationStore.BulkUpdate = True
        mProjectInfo.BulkUpdate = True

        ' Check for each StringID in the current translation store, whether it exists in the 
        ' new translation store. It it does, check whether each of the translations associated
        ' with that StringID are the same. If they are not: reassign a new StringID value for
        ' use in this translation store and move all translations set.
        Dim MovedIds As New List(Of IStringID)
        ' This loop only collects the clashing IDs. They are removed after it ends, so the
        ' collection being enumerated is not changed while the loop runs.
        For Each OldStringId As IStringID In mTranslationStore.ProjectStringIDs
            Dim StringId As Integer = OldStringId.ID
            Dim CheckTranslations As Boolean = False
            Dim NewStringId As IStringID = NewTranslationStore.GetStringID(StringId)
            If Not NewStringId Is Nothing Then
                If Not String.IsNullOrEmpty(OldStringId.ResourceName) AndAlso _
                        Not String.IsNullOrEmpty(NewStringId.ResourceName) AndAlso _
                        OldStringId.ResourceName <> NewStringId.ResourceName Then
                    CheckTranslations = True
                Else
                    For Each NewTranslation In NewTranslationStore.TranslationsForID(StringId)
                        Dim OldTranslation As ITranslation = mTranslationStore.TranslationForIDAndLang(StringId, NewTranslation.IetfTag)
                        If Not OldTranslation Is Nothing Then
                            If OldTranslation.Text <> NewTranslation.Text Then
                                CheckTranslations = True
                                Exit For
                            End If
                        End If
                    Next
                End If
                If CheckTranslations Then
                    ' Reassign new StringID to old StringID prior to moving translations
                    ' from the main to the solution level data store
                    Dim MaxStringIdFromMainStore As Integer = mTranslationStore.MaxStringID
                    Dim MaxStringIdFromSolutionStore As Integer = NewTranslationStore.MaxStringID
                    ' The replacement ID is one above the larger maximum of the two stores, so it
                    ' is unused in either. For example, a main maximum of 120 and a solution
                    ' maximum of 340 gives 341.
                    Dim HighestStringID As Integer = Math.Max(MaxStringIdFromMainStore, MaxStringIdFromSolutionStore) + 1
                    mTranslationStore.NewStringID(HighestStringID, OldStringId.Comment, OldStringId.ResourceName)
                    Dim AddStatus As ITranslationStore.AddTranslationStatus
                    Dim OldStatus As ITranslation.enumTranslationStatus
                    For Each OldTranslation As ITranslation In mTranslationStore.TranslationsForID(StringId)
                        Dim OldText As String = Nothing
                        mTranslationStore.AddTranslation(HighestStringID, OldTranslation.IetfTag, OldTranslation.Text, _
                                                         OldTranslation.Status, OldText, AddStatus, OldStatus)
                        ' Mark lCulture.Dirty = True so that the translation will be stored
                        ' in the next StoreProject call
                        If mLanguages.ExistsByIetfTag(OldTranslation.IetfTag) Then mLanguages.GetByIetfTag(OldTranslation.IetfTag).Dirty = True
                    Next
                    Me.Dirty = True

                    ' Show changes in General Window and Resource Window for old StringID
                    Dim NodesToInvalidate As New List(Of clsLanguageGridRow)
                    ' Grid rows are looked up by the old ID before the properties, ASP, source,
                    ' Razor and resource references are rewritten to the new ID.
                    controlToolWindow.GetNodesForStringIdWithLineCheck(mTranslationStore, StringId, Nothing, NodesToInvalidate)
                    For Each Row In NodesToInvalidate
                        Row.InvalidateRow()
                    Next

                    controlToolWindow.UpdateStringIdsInPropertiesForNodes(NodesToInvalidate, HighestStringID)
                    controlToolWindow.UpdateStringIdsInAspScriptForNodes(NodesToInvalidate, HighestStringID, Nothing, Nothing)
                    controlToolWindow.UpdateStringIdsInSourceCodeForNodes(NodesToInvalidate, HighestStringID, Nothing, Nothing)
                    controlToolWindow.UpdateStringIdsInRazorForNodes(NodesToInvalidate, HighestStringID, Nothing, Nothing)
                    controlToolWindow.UpdateStringIdsInResourcesForNodes(NodesToInvalidate, HighestStringID)

                    ' Build list of old StringIDs which are removed from the current
                    ' translation store after the new StringIDs/translations have been added
                    MovedIds.Add(OldStringId)
                End If
            End If
        Next
        ' Remove StringIDs which have been replaced by others
        For Each StringId As IStringID In MovedIds
            mTranslationStore.RemoveStringID(StringId)
        Next

        ' Clean-up
        mTranslationStore.BulkUpdate = False
        ' Bulk update is switched off at the end rather than put back to its earlier value, so
        ' callers get it off either way.
        mProjectInfo.BulkUpdate = False
    End Sub

    ''' <summary>
    ''' The shared solution-level store is released but not disposed. Resetting the state makes the
    ''' next InitInactive search for the data store again.
    ''' </summary>
    Friend Sub CloseDatabase()
        If Not mTranslationStore Is Nothing Then
            If mTranslationStore IsNot SolutionLevelTS Then
                ' Solution level translation stores should remain open during the life
                ' of the add-in
                mTranslationStore.Dispose()
            End If
            mTranslationStore = Nothing
        End If
        If Not mProjectInfo Is Nothing Then
            mProjectInfo = Nothing
        End If
        mProjectInitState = ProjectInitialisationState.NotInitialised

        If Not mSourceResultsSet Is Nothing Then
            mSourceResultsSet.Dispose()
            mSourceResultsSet = Nothing
        End If
        If Not mControlsResultsSet Is Nothing Then
            mControlsResultsSet.Dispose()
            mControlsResultsSet = Nothing
        End If
    End Sub

    Overrides Function ToString() As String
        Return mProjectName
    End Function

    ''' <summary>
    ''' A web site has no project file, so its name comes from the base directory. "C:\Sites\Shop"
    ''' gives "Shop", but "C:\Sites\My.Shop" gives "My" because the last dot is treated as an
    ''' extension.
    ''' </summary>
    Sub ReinitialiseProjectName()
        If WebSite Then
            mProjectName = System.IO.Path.GetFileNameWithoutExtension(mBaseDirectory)
        Else
            mProjectName = System.IO.Path.GetFileNameWithoutExtension(mProj.FullName)
        End If
    End Sub

    ''' <summary>
    ''' The second argument of each Get call is the value used when the project info lacks that
    ''' attribute.
    ''' </summary>
    Friend Sub InitAttributesFromProjectInfo()
        mSupportSourceCode = mProjectInfo.GetBooleanAttribute("SupportSource", True)
        mSupportControls = mProjectInfo.GetBooleanAttribute("SupportControls", True)
        mAlwaysRescanSource = mProjectInfo.GetBooleanAttribute("AlwaysRescanSource", True)
        mAlwaysRescanControls = mProjectInfo.GetBooleanAttribute("AlwaysRescanControls", True)
        mPerformInitialScan = mProjectInfo.GetBooleanAttribute("PerformInitialScan", True)
        mRuntimeSwitching = mProjectInfo.GetBooleanAttribute("RuntimeSwitching", False)

        mMaxMLIdForXaml = mProjectInfo.GetIntegerAttribute("MaxMLIdForXaml", -1)

        ' Initialise mSourceCodeSupport (enumSourceCodeSupport) from project info
        Dim scs As Integer = mProjectInfo.GetIntegerAttribute("SourceCodeSupport", -1)
        ' A value of -1 means the attribute is absent. The older UseNamedResources flag is then
        ' translated, and it is honoured only while UseNamedResourcesEnabled is set.
        If scs = -1 Then
            ' Translate old "UseNamedResources" attribute
            ' to new "mSourceCodeSupport" attribute
            Dim lUseNamedResources As Boolean = False
            If UseNamedResourcesEnabled Then
                lUseNamedResources = mProjectInfo.GetBooleanAttribute("UseNamedResources", False)
            End If
            If lUseNamedResources Then
                mSourceCodeSupport = enumSourceCodeSupport.NamedResources
            Else
                mSourceCodeSupport = enumSourceCodeSupport.MLString
            End If
        Else
            ' The stored integer is cast without a range check.
            mSourceCodeSupport = CType(scs, enumSourceCodeSupport)
        End If

        ' Web projects always turn off alternative support, InitializeComponent scanning and the
        ' third-party control options. Only they read UsesJavaScript.
        If mWebProject Then
            mAlternativeSupport = False
            mScanInitComp = False
            mUsesInfragistics = False
            mUsesTelerik = False
            mUsesJavaScript = mProjectInfo.GetBooleanAttribute("UsesJavaScript", False)
        Else
            mAlternativeSupport = mProjectInfo.GetBooleanAttribute("AlternativeSupport", False)
            mScanInitComp = mProjectInfo.GetBooleanAttribute("ScanInitializeComponents", False)
            mUsesInfragistics = mProjectInfo.GetBooleanAttribute("UsesInfragistics", False)
            mUsesTelerik = mProjectInfo.GetBooleanAttribute("UsesTelerik", False)
            mUsesJavaScript = False
        End If

        ' HTML localization
        mHtmlLocalization = CType(mProjectInfo.GetIntegerAttribute("HtmlLocalization", _
                                    CType(AddInSettings.HtmlLocalization, Integer)), _
                                    clsAddInSettings.PlainHtmlLocalization)

        ' Generate *.Ln.dll satellite dll's for MFC projects
        ' Also generate *.Ln.dll satellite dll for original language in MFC projects
        ' Generate rc file for each language for MFC projects
        ' Per project storage of GenerateMfcSatelliteDlls
        If mCppCli Then
            ' Only C++/CLI projects take this flag from project info. Otherwise mManagedCode keeps
            ' the value it already had.
            mManagedCode = mProjectInfo.GetBooleanAttribute("HandleCppCliAsManaged", AddInSettings.CppCliAsManagedCode)
        End If
        If mManagedCode Then
            mResxForOriginalLang = mProjectInfo.GetBooleanAttribute("ResxForOriginalLang", True)
            mMfcSatelliteDlls = False
            mMfcPerLanguageRcFile = False
            mMfcSatForOriginalLang = False
            ' The default depends on the source-code mode set above, so that step must come first.
            mGenerateMultilangResx = mProjectInfo.GetBooleanAttribute("GenerateMultilangResx", SourceCodeSupport = enumSourceCodeSupport.MLString)
            GenerateMfcSatelliteDlls = False
        Else
            mResxForOriginalLang = True
            mMfcSatelliteDlls = mProjectInfo.GetBooleanAttribute("MfcSatelliteDlls", _
                                            CppMfcSettings.MfcSatelliteDllDefault)
            mMfcPerLanguageRcFile = mProjectInfo.GetBooleanAttribute("MfcPerLanguageRcFile", False)
            mMfcSatForOriginalLang = mProjectInfo.GetBooleanAttribute("MfcSatForOriginalLang", True)
            mGenerateMultilangResx = False
            mGenerateMfcSatelliteDlls = mProjectInfo.GetBooleanAttribute("GenerateMfcSatelliteDlls", CppMfcSettings.GenerateMfcSatelliteDllsDefault)
        End If

    End Sub

    ''' <summary>
    ''' Runs the full initialisation: settings, languages, original language, the ML module,
    ''' resource cultures and translator support. Steps after the original-language choice are
    ''' skipped unless the result is OK, and that result is returned.
    ''' </summary>
    Friend Function InitAttributes(ByRef LanguageAdded As Boolean, _
                                   ByVal MultipleProjectDialogShown As Boolean, _
                                   ByRef WizardWasShown As Boolean) As DialogResult
        Dim WizardResult As DialogResult = DialogResult.OK
        LanguageAdded = False

        ' Get project characteristics (before the multiple-project dialog, InitInactive read them
        ' only for a project that had a store then, not for one whose store was just created)
        InitAttributesFromProjectInfo()

        ' Languages are reloaded from the translation store each time, dropping any in-memory
        ' list.
        mLanguages.Clear()
        mLanguages.InitFromDatabase(mTranslationStore)

        ' Get original language
        If Not mManagedCode AndAlso mLanguages.Count = 0 AndAlso Not MultipleProjectDialogShown Then

            ' Get languages from properties of existing .rc files
            mRcUtil.GetLanguagesFromRc(LanguageAdded)

            ' Select original language
            Using frmSelectLanguageFromRcFileForm = New frmSelectLanguageFromRcFile()
                WizardResult = frmSelectLanguageFromRcFileForm.SelectOrginalLanguage(Me, mOriginalCulture)
                If WizardResult = DialogResult.OK Then
                    ' Store original language
                    mOriginalIetfTag = mOriginalCulture.IetfTag
                    mProjectInfo.SetStringAttribute("OriginalLanguageIetfTag", mOriginalIetfTag)
                    WizardWasShown = True
                End If
            End Using
        End If

        ' Get original and other localization languages
        If WizardResult = DialogResult.OK Then
            If mWindowsStoreApp Then
                If mLanguages.Count = 0 Then
                    Me.GetLanguagesFromWindowsStoreApp(LanguageAdded)
                End If
            End If

            WizardResult = GetOriginalLanguage(MultipleProjectDialogShown, _
                                               WizardWasShown)
        End If

        If WizardResult = DialogResult.OK Then
            ' Add *.ml.cs/*.ML.vb module to project if not present
            Dim MlModuleAdded As Boolean = False
            ' AndAlso binds tighter than OrElse. The module is added when source support uses
            ' MLString, or for any JavaScript or Windows Store project, whatever SupportSourceCode
            ' is.
            If SupportSourceCode AndAlso SourceCodeSupport = enumSourceCodeSupport.MLString OrElse _
                    mUsesJavaScript OrElse mWindowsStoreApp Then
                AddMlStringModule(MlModuleAdded)
            End If

            ' Get other languages from satellite dll/resource dll/resources folder in .Net project
            For Each CultureInfo In New clsResourceCultures(mProj.ProjectItems)
                If Not mLanguages.ExistsByIetfTag(CultureInfo.CultureInfo.Name) Then
                    mLanguages.AddToPdb(CultureInfo, mTranslationStore)
                    LanguageAdded = True
                End If
            Next

            ImportMissingMultiLangResources()

            ' The supported-cultures list is regenerated only when a language or the ML module was
            ' added.
            If LanguageAdded OrElse MlModuleAdded Then
                ' Update .ml file with culture infos of new languages
                GenerateSupportedCulturesList()
            End If

            ' Initialise Microsoft Translation support
            InitMicrosoftTranslatorSupport()

            InitGoogleTranslatorSupport()
        End If

        Return WizardResult
    End Function

    Sub InitMicrosoftTranslatorSupport()
        For Each oCulture As MyCultureInfo In mLanguages
            oCulture.InitMicrosoftTranslatorSupport()
        Next
    End Sub

    Sub InitGoogleTranslatorSupport()
        For Each oCulture As MyCultureInfo In mLanguages
            oCulture.InitGoogleTranslatorSupport()
        Next
    End Sub

    ''' <summary>
    ''' Unmanaged projects first take an ID from resource.h together with its resource name. A
    ''' result of -1 means none was obtained, and the translation store then picks the ID itself.
    ''' </summary>
    Function GetNewStringIDValue(Optional ByVal Comment As String = Nothing) As Integer
        Dim ID As Integer = -1

        ' Get new stringID from resource.h file
        Dim ResourceName As String = Nothing

        If Not mManagedCode Then
            ID = mRcUtil.NewStringIdFromResourceH(ResourceName)
        End If
        If ID <> -1 Then
            mTranslationStore.NewStringID(ID, Comment, ResourceName)
        Else
            ID = mTranslationStore.NewStringID(Comment)
        End If

        Return ID
    End Function

    ' StoreStringIDForProperty:
    ' - Stores the StringID for a property of a component
    Sub StoreStringIdForProperty(ByVal CompName As String, _
                                 ByVal PropName As String, _
                                 ByVal ResourceName As String, _
                                 ByVal StringID As Integer)
        ' Read-only project info and IDs unknown to the translation store are only logged. Nothing
        ' is stored for them.
        If (mProjectInfo.IsReadOnly) Then
            Log("Not storing StringID {0} for property {1} in component {2} in read only database", StringID, PropName, CompName)
            Exit Sub
        End If

        Dim lStringID As IStringID = mTranslationStore.GetStringID(StringID)

        If lStringID Is Nothing Then
            Log("Not storing unknown StringID {0} for property {1} in component {2}", _
                StringID, PropName, CompName)
            Exit Sub

        End If

        Log("Storing StringID {0} for property {1} in component {2}", _
            StringID, PropName, CompName)

        'CHECK IF PN IS ALREADY PRESENT
        Dim lProperty As IControlProperty = mProjectInfo.FindProperty(CompName, PropName)
        ' A new property record is created with this ID and resource name. An existing record only
        ' gets its StringID replaced.
        If lProperty Is Nothing Then
            lProperty = mProjectInfo.AddProperty(CompName, PropName, StringID, True, ResourceName, False)
            mProjectInfo.SetResourceName(lProperty, ResourceName)
        Else
            mProjectInfo.SetStringID(lProperty, StringID)
        End If
        mProjectInfo.SaveProperty(lProperty)
    End Sub

    ''' <summary>
    ''' Copies every translation of the given ID, with its status, onto a newly allocated ID, and
    ''' keeps the comment. The caller's bulk-update setting is restored afterwards. An unknown ID
    ''' still produces a new, empty ID.
    ''' </summary>
    Function CloneStringId(ByVal StringID As Integer) As Integer
        Dim ReturnValue As Integer
        Dim BulkUpdate As Boolean = mTranslationStore.BulkUpdate

        mTranslationStore.BulkUpdate = True

        Dim lStringId As IStringID = mTranslationStore.GetStringID(StringID)
        Dim Comment As String = Nothing
        If Not lStringId Is Nothing Then
            Comment = lStringId.Comment
        End If
        ' Create a new StringID unrelated to the first one
        ReturnValue = GetNewStringIDValue(Comment)

        For Each lTranslation As ITranslation In mTranslationStore.TranslationsForID(StringID)
            Dim OldText As String = Nothing
            Dim AddStatus As ITranslationStore.AddTranslationStatus
            Dim OldStatus As ITranslation.enumTranslationStatus
            mTranslationStore.AddTranslation(ReturnValue, _
                                             lTranslation.IetfTag, lTranslation.Text, lTranslation.Status, _
                                             OldText, _
                                             AddStatus,
                                             OldStatus)
        Next

        mTranslationStore.BulkUpdate = BulkUpdate
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Licensed installs always pass. Unlicensed installs also always pass online and imported
    ''' translations. Global-database translations are capped at 50, and all other statuses at 100.
    ''' Translations in the original language never count.
    ''' </summary>
    Function LicenseCheck( _
            ByVal TranslationStatus As ITranslation.enumTranslationStatus) As Boolean
        If IsLicensed Then
            Return True
        End If

        If TranslationStatus = ITranslation.enumTranslationStatus.tsOnlineTranslation Then
            Return True
        End If

        If TranslationStatus = ITranslation.enumTranslationStatus.tsImportedLocalization Then
            Return True
        End If

        If TranslationStatus = ITranslation.enumTranslationStatus.tsGlobalDatabase Then
            ' The cap checks the existing count, so 49 stored translations still allow one more,
            ' while 50 refuse it.
            If mTranslationStore.CountForStatusAndNotLang( _
                    ITranslation.enumTranslationStatus.tsGlobalDatabase, mOriginalIetfTag) < 50 Then
                Return True
            Else
                Log("Limit for translations from global database reached in unlicensed version")
                clsMessage.ShowMessage(String.Format(MLString.ml_string(1278, _
                    "Limit of {0} translations from global database in unlicensed version reached"), _
                    50), _
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)

                Return False
            End If
        Else
            ' Is there another (online) translation available?
            ' To check if limit is reached, we don't count the online translations using 
            ' the first language as the original language because that would prevent the user 
            ' from obtaining the original static text for languages in unliceed version.
            Dim TotalTranslationCount As Integer = mTranslationStore.CountForNotLang(mOriginalIetfTag)
            Dim NrOnlineTranslations As Integer = mTranslationStore.CountForStatusAndNotLang(ITranslation.enumTranslationStatus.tsOnlineTranslation, mOriginalIetfTag)
            ' Online translations are left out of the count. For example, 130 translations outside
            ' the original language, 40 of them online, count as 90, so the result is still
            ' allowed.
            Dim TranslationCount As Integer = TotalTranslationCount - NrOnlineTranslations
            If TranslationCount < 100 Then
                Return True
            Else
                Log("Limit reached in unlicensed version")
                clsMessage.ShowMessage(String.Format(MLString.ml_string(1279, _
                                           "Limit of {0} translations in unlicensed version reached"), _
                                             100), _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Return False
            End If
        End If
    End Function

End Class
