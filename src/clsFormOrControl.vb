' Groups the files of one form, control or resource file into a single item that tracks its
' localization state. The constructor links each given file back to this object through ParentFOC
' and caches the files' project items. When a resource text changes, SetItemDirty checks the
' project's translation store for each language and passes the tag to SetDirtyLanguage. That
' method drops languages that need no resx write and collects the rest in a set created on first
' use, next to a set of deleted resource names. The sets are read through DirtyLanguages and
' DeletedResources and emptied by ClearAllDirtyLanguages and ClearDeletedResources.
Imports EnvDTE
Imports System.Collections.Generic
Imports MultiLangUtil

Friend Class clsFormOrControl
    Implements IComparable

    Private mMainFile As clsFile
    Private mSecondaryFile As clsFile
    Private mLocalResourceFile As clsFile
    ''' <summary>
    ''' Project items captured once in the constructor, which IsThisPit compares against, while
    ''' MainPit and DesignerPit ask the files again on each call, so the two agree only as long as
    ''' the files' Pit stays the same.
    ''' </summary>
    Private mMainPit As ProjectItem
    Private mDesignerPit As ProjectItem
    Private mSelected As Boolean
    Private mControlsGridID As Integer
    Private mCurrentLanguage As MyCultureInfo
    ''' <summary>
    ''' When True, the user code lives in the secondary file instead of the main one, and
    ''' UserCodeFile and UserCodePit pick their file by it.
    ''' </summary>
    Private mUserCodeSecond As Boolean
    Private mIsAsp As Boolean
    ''' <summary>
    ''' Set by the constructor and changed in this class only by SwitchToAspCoreResourceFile; it
    ''' decides HasDesigner, DerivedClass, the dirty-language filter and the update-controls mode.
    ''' </summary>
    Private mUiType As enumFormOrControl
    Private mBaseClassName As String
    ''' <summary>
    ''' Both sets stay Nothing until first needed, and AnyDirtyLanguages and AnyDeletedResources
    ''' treat Nothing as empty, so they can be asked without creating a set.
    ''' </summary>
    Private mDirtyLanguages As Wintellect.PowerCollections.Set(Of String)
    Private mDeletedResources As Wintellect.PowerCollections.Set(Of String)
    Private mUpdateControlsDirty As Boolean = False
    Private mRescanResourceNames As Boolean = False
    ''' <summary>
    ''' Stays Visual Basic until changed through ScriptLanguage.
    ''' </summary>
    Private mScriptLanguage As enumProgrammingLanguage = enumProgrammingLanguage.clVisualBasic
    Private mMLProject As clsProject


    ''' <summary>
    ''' Either file may be Nothing, and each given file gets this object as its ParentFOC. New items
    ''' start selected with no current language. Project must be given for
    ''' EffectiveUpdateControlsMode and the dirty-tracking methods, which read it without a check.
    ''' </summary>
    Public Sub New(ByVal MainFile As clsFile, ByVal SecondaryFile As clsFile, _
                   ByVal UiType As enumFormOrControl, ByVal Project As clsProject, _
                   Optional ByVal UserCodeSecond As Boolean = False, _
                   Optional ByVal IsAspFile As Boolean = False, Optional BaseClassName As String = "")

        mMainFile = MainFile
        mSecondaryFile = SecondaryFile

        mUserCodeSecond = UserCodeSecond

        mIsAsp = IsAspFile

        mBaseClassName = BaseClassName

        mMLProject = Project

        If mMainFile Is Nothing Then
            mMainPit = Nothing
        Else
            mMainPit = mMainFile.Pit
            mMainFile.ParentFOC = Me
        End If


        If mSecondaryFile Is Nothing Then
            mDesignerPit = Nothing
        Else
            mDesignerPit = mSecondaryFile.Pit
            mSecondaryFile.ParentFOC = Me
        End If

        mSelected = True
        mCurrentLanguage = Nothing
        mUiType = UiType

    End Sub

    Public ReadOnly Property MainFile() As clsFile
        Get
            MainFile = mMainFile
        End Get
    End Property

    Public ReadOnly Property SecondaryFile() As clsFile
        Get
            SecondaryFile = mSecondaryFile
        End Get
    End Property

    Public Property LocalResourceFile() As clsFile
        Get
            LocalResourceFile = mLocalResourceFile
        End Get
        Set(ByVal value As clsFile)
            mLocalResourceFile = value
            ' The assigned value must not be Nothing, since the setter also writes this object
            ' into its ParentFOC.
            mLocalResourceFile.ParentFOC = Me
        End Set
    End Property

    ''' <summary>
    ''' Returns the secondary file when mUserCodeSecond is set, else the main file, so it is Nothing
    ''' when the chosen file was not given.
    ''' </summary>
    Public ReadOnly Property UserCodeFile() As clsFile
        Get
            If mUserCodeSecond Then
                UserCodeFile = mSecondaryFile
            Else
                UserCodeFile = mMainFile
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads Pit from the main file on each call instead of returning the cached mMainPit.
    ''' </summary>
    Public ReadOnly Property MainPit() As ProjectItem
        Get
            If mMainFile Is Nothing Then
                MainPit = Nothing
            Else
                MainPit = mMainFile.Pit
            End If

        End Get
    End Property

    Public ReadOnly Property DesignerPit() As ProjectItem
        Get
            If mSecondaryFile Is Nothing Then
                DesignerPit = Nothing
            Else
                DesignerPit = mSecondaryFile.Pit
            End If
        End Get
    End Property

    Public ReadOnly Property UserCodePit() As ProjectItem
        Get
            ' Follows the same choice as UserCodeFile and returns Nothing when the chosen file is
            ' missing.
            If mUserCodeSecond Then
                If mSecondaryFile Is Nothing Then
                    UserCodePit = Nothing
                Else
                    UserCodePit = mSecondaryFile.Pit
                End If
            Else
                If mMainFile Is Nothing Then
                    UserCodePit = Nothing
                Else
                    UserCodePit = mMainFile.Pit
                End If
            End If

        End Get
    End Property

    Public Property Selected() As Boolean
        Get
            Selected = mSelected
        End Get
        Set(ByVal value As Boolean)
            mSelected = value
        End Set
    End Property

    Public Property ControlsGridID() As Integer
        Get
            ControlsGridID = mControlsGridID
        End Get
        Set(ByVal value As Integer)
            mControlsGridID = value
        End Set
    End Property

    ''' <summary>
    ''' Global and ASP.NET Core resource files have no designer. Every other UI type is
    ''' treated as having one.
    ''' </summary>
    Public ReadOnly Property HasDesigner() As Boolean
        Get
            Select Case mUiType
                Case enumFormOrControl.GlobalResourceFile, _
                enumFormOrControl.AspCoreResourceFile

                    HasDesigner = False
                Case Else
                    HasDesigner = True
            End Select
        End Get
    End Property

    Public ReadOnly Property UiType() As enumFormOrControl
        Get
            UiType = mUiType
        End Get
    End Property

    ''' <summary>
    ''' Only DerivedForm and DerivedControl count as derived; every other UI type gives False.
    ''' </summary>
    Public ReadOnly Property DerivedClass() As Boolean
        Get
            Select Case mUiType
                Case enumFormOrControl.DerivedForm, enumFormOrControl.DerivedControl
                    DerivedClass = True
                Case Else
                    DerivedClass = False
            End Select
        End Get
    End Property

    Public Property CurrentLanguage() As MyCultureInfo
        Get
            CurrentLanguage = mCurrentLanguage
        End Get
        Set(ByVal value As MyCultureInfo)
            mCurrentLanguage = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing without a main file; CompareTo reads the same name but has no such check.
    ''' </summary>
    Public ReadOnly Property InternalName() As String
        Get
            If mMainFile Is Nothing Then
                InternalName = Nothing
            Else
                InternalName = mMainFile.InternalName
            End If
        End Get
    End Property

    Public ReadOnly Property RelativePath() As String
        Get
            If mMainFile Is Nothing Then
                RelativePath = Nothing
            Else
                RelativePath = mMainFile.RelativePath
            End If
        End Get
    End Property

    Public ReadOnly Property IsAsp() As Boolean
        Get
            IsAsp = mIsAsp
        End Get
    End Property

    Public ReadOnly Property BaseClassName() As String
        Get
            BaseClassName = mBaseClassName
        End Get
    End Property

    ''' <summary>
    ''' Creates the set on first read, so reading this property allocates; AnyDirtyLanguages tests
    ''' for entries without creating it.
    ''' </summary>
    Public ReadOnly Property DirtyLanguages() As Wintellect.PowerCollections.Set(Of String)
        Get
            If mDirtyLanguages Is Nothing Then
                mDirtyLanguages = New Wintellect.PowerCollections.Set(Of String)
            End If
            DirtyLanguages = mDirtyLanguages
        End Get
    End Property

    Public ReadOnly Property AnyDirtyLanguages() As Boolean
        Get
            If mDirtyLanguages Is Nothing Then
                AnyDirtyLanguages = False
            Else
                AnyDirtyLanguages = mDirtyLanguages.Count > 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Like DirtyLanguages, this creates the set on first read; AnyDeletedResources tests without
    ''' creating it.
    ''' </summary>
    Public ReadOnly Property DeletedResources() As Wintellect.PowerCollections.Set(Of String)
        Get
            If mDeletedResources Is Nothing Then
                mDeletedResources = New Wintellect.PowerCollections.Set(Of String)
            End If
            DeletedResources = mDeletedResources
        End Get
    End Property

    Public ReadOnly Property AnyDeletedResources() As Boolean
        Get
            If mDeletedResources Is Nothing Then
                AnyDeletedResources = False
            Else
                AnyDeletedResources = mDeletedResources.Count > 0
            End If
        End Get
    End Property

    Public Property MlUpdateControlsDirty As Boolean
        Get
            Return mUpdateControlsDirty
        End Get
        Set(value As Boolean)
            mUpdateControlsDirty = value
        End Set
    End Property
    Public Property RescanResourceNames As Boolean
        Get
            Return mRescanResourceNames
        End Get
        Set(value As Boolean)
            mRescanResourceNames = value
        End Set
    End Property

    Public Property ScriptLanguage As enumProgrammingLanguage
        Get
            Return mScriptLanguage
        End Get
        Set(ByVal newVal As enumProgrammingLanguage)
            mScriptLanguage = newVal
        End Set
    End Property

    Public ReadOnly Property MLProject As clsProject
        Get
            Return mMLProject
        End Get
    End Property

    ''' <summary>
    ''' Checks run in order and the first match wins. Web projects, WPF UI types and projects
    ''' with alternative support always get ExplicitGlobal, whatever the add-in setting says.
    ''' With source code support, only ImplicitLocal is raised to ExplicitLocal; any
    ''' other setting passes through unchanged.
    ''' </summary>
    Friend ReadOnly Property EffectiveUpdateControlsMode As clsAddInSettings.enumUpdateControlsMode
        Get
            ' Starts from the add-in's global setting. For example, ImplicitLocal in a non-web,
            ' non-WPF project without alternative support but with source code support becomes
            ' ExplicitLocal, while the same setting in a web project becomes ExplicitGlobal.
            Dim Result As clsAddInSettings.enumUpdateControlsMode = AddInSettings.UpdateControlsMode
            If mMLProject.WebProject Then
                Result = clsAddInSettings.enumUpdateControlsMode.ExplicitGlobal
            ElseIf IsWPF(mUiType) Then
                Result = clsAddInSettings.enumUpdateControlsMode.ExplicitGlobal
            ElseIf mMLProject.AlternativeSupport Then
                Result = clsAddInSettings.enumUpdateControlsMode.ExplicitGlobal
            ElseIf mMLProject.SupportSourceCode Then
                If Result = clsAddInSettings.enumUpdateControlsMode.ImplicitLocal Then
                    Result = clsAddInSettings.enumUpdateControlsMode.ExplicitLocal
                End If
            End If
            Return Result
        End Get
    End Property

    Public Function IsThisPit(ByVal Pit As ProjectItem) As Boolean
        ' Compares references with the items cached at construction, so a Nothing Pit matches
        ' whenever either file was missing.
        Return Pit Is mDesignerPit OrElse Pit Is mMainPit
    End Function

    ''' <summary>
    ''' Sets the IetfTag in the list of dirty languages for this form.
    ''' </summary>
    Public Sub SetDirtyLanguage(IetfTag As String)
        ' Starts as dirty and only the rules below can clear it; global and ASP.NET Core resource
        ' files skip every rule, so their tags are always added.
        Dim IsDirty As Boolean = True
        If mUiType <> enumFormOrControl.GlobalResourceFile _
        AndAlso mUiType <> enumFormOrControl.AspCoreResourceFile Then
            'ML60: Without code, there is just one language, so it is never dirty.
            If mMLProject.ManagedCode AndAlso (Not mMLProject.WebProject) _
            AndAlso (Not IsWPF(mUiType)) AndAlso mMLProject.Languages.Count <= 1 Then
                ' In a managed-code, non-web, non-WPF project with at most one language, the tag
                ' is dropped unless the form is localizable.
                If Not mMLProject.ResXUtil.QuickIsLocalizable(Me) Then
                    IsDirty = False
                End If
            End If
            ' In managed code the original language is dropped unless the project keeps a resx for
            ' it; with ResxForOriginalLang False, the original tag never enters the set for a
            ' form.
            If MLProject.IsOriginalLanguage(IetfTag) AndAlso mMLProject.ManagedCode _
            AndAlso mMLProject.ResxForOriginalLang = False Then
                IsDirty = False
            End If
        End If
        If IsDirty Then
            If mDirtyLanguages Is Nothing Then
                mDirtyLanguages = New Wintellect.PowerCollections.Set(Of String)
            End If
            ' The set keeps one entry per tag, so marking a language twice leaves it in once.
            mDirtyLanguages.Add(IetfTag)
        End If
    End Sub

    Public Sub ClearDirtyLanguage(IetfTag As String)
        ' Removing a tag that is absent, or calling this before any tag was set, changes nothing.
        If mDirtyLanguages IsNot Nothing Then
            mDirtyLanguages.Remove(IetfTag)
        End If
    End Sub

    ''' <summary>
    ''' A resource of this form's resource file got StringId: every language that has a text for it
    ''' is marked dirty, so that the resource file is written again for it.
    ''' </summary>
    Public Sub SetItemDirty(StringId As Integer)
        ' Each language is checked on its own, so a string translated into just two languages
        ' marks only those two, and a language without a translation keeps its current state.
        For Each Lang As MyCultureInfo In mMLProject.Languages
            If mMLProject.TranslationStore.TranslationForIDAndLang(StringId, Lang.IetfTag) IsNot Nothing Then
                SetDirtyLanguage(Lang.IetfTag)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The same for a resource of the form's own (local) resx file.
    ''' </summary>
    Public Sub SetLocalRESXItemDirty(StringId As Integer)
        ' Passes straight through, so local resx items follow the same dirty rules as the others.
        SetItemDirty(StringId)
    End Sub

    Public Sub ClearAllDirtyLanguages()
        If mDirtyLanguages IsNot Nothing Then
            mDirtyLanguages.Clear()
        End If
    End Sub

    Public Sub DeleteResource(ResourceName As String)
        ' Names go into a set, so deleting the same name twice records it once.
        If mDeletedResources Is Nothing Then
            mDeletedResources = New Wintellect.PowerCollections.Set(Of String)
        End If
        mDeletedResources.Add(ResourceName)
    End Sub


    Public Sub ClearDeletedResources()
        If mDeletedResources IsNot Nothing Then
            mDeletedResources.Clear()
        End If
    End Sub

    Public Function QuickIsLocalizable() As Boolean
        ' Defers to the project's ResXUtil, passing this object; SetLocalizableFoc does the same
        ' with the new state.
        Return mMLProject.ResXUtil.QuickIsLocalizable(Me)
    End Function

    Public Function SetLocalizableFoc(ByVal NewState As Boolean) As Boolean
        Return mMLProject.ResXUtil.SetLocalizableFoc(Me, NewState)
    End Function

    Public Sub SwitchToAspCoreResourceFile(ClassName As String)
        ' Changing the UI type after construction makes HasDesigner return False and exempts this
        ' item from the dirty-language filter; a main file must exist for the class name to be
        ' stored.
        mUiType = enumFormOrControl.AspCoreResourceFile
        mMainFile.FullClassName = ClassName
    End Sub

    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        Dim AnotherFoc As clsFormOrControl = CType(obj, clsFormOrControl)
        ' Orders items by the main file's internal name using the culture-sensitive
        ' String.CompareTo. obj must be a clsFormOrControl, and both items need a main file, or
        ' the cast or the name lookup throws.
        Return mMainFile.InternalName.CompareTo(AnotherFoc.mMainFile.InternalName)
    End Function

End Class
