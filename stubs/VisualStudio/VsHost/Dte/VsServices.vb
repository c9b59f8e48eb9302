' Part of the Visual Studio stand-in (VsHost): the shell services the package asks its site for by
' interface: SVsSolution (IVsSolution: a project's hierarchy by unique name, whose IVsAggregatableProject
' gives the project type GUIDs of its project file) and SVsRunningDocumentTable (IVsRunningDocumentTable
' over the open documents).
Imports Microsoft.VisualStudio.Shell.Interop

Public Class SolutionServiceStandIn
    Implements IVsSolution

    Friend Const S_OK As Integer = 0
    Friend Const S_FALSE As Integer = 1
    Friend Const E_INVALIDARG As Integer = &H80070057

    Private ReadOnly mSolution As SolutionStandIn
    Private ReadOnly mHierarchies As New Dictionary(Of ProjectStandIn, ProjectHierarchyStandIn)

    Public Sub New(solution As SolutionStandIn)
        mSolution = solution
    End Sub

    Public Function GetProjectOfUniqueName(pszUniqueName As String, ByRef ppHierarchy As IVsHierarchy) As Integer Implements IVsSolution.GetProjectOfUniqueName
        Dim project = mSolution.AllProjects.FirstOrDefault(Function(p) String.Equals(p.UniqueName, pszUniqueName, StringComparison.OrdinalIgnoreCase))
        If project Is Nothing Then
            ppHierarchy = Nothing
            Return E_INVALIDARG
        End If
        Dim hierarchy As ProjectHierarchyStandIn = Nothing
        If Not mHierarchies.TryGetValue(project, hierarchy) Then
            hierarchy = New ProjectHierarchyStandIn(project)
            mHierarchies(project) = hierarchy
        End If
        ppHierarchy = hierarchy
        Return S_OK
    End Function

#Region "Members the package does not call"
    ''' <summary>
    ''' These throw NotImplementedException in this stub, where Visual Studio's solution service
    ''' implements them.
    ''' </summary>
    Public Function [GetProjectEnum]([grfEnumFlags] As UInteger, ByRef [rguidEnumOnlyThisType] As System.Guid, ByRef [ppenum] As Microsoft.VisualStudio.Shell.Interop.IEnumHierarchies) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.GetProjectEnum
        Throw New NotImplementedException()
    End Function
    Public Function [CreateProject](ByRef [rguidProjectType] As System.Guid, [lpszMoniker] As String, [lpszLocation] As String, [lpszName] As String, [grfCreateFlags] As UInteger, ByRef [iidProject] As System.Guid, ByRef [ppProject] As IntPtr) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.CreateProject
        Throw New NotImplementedException()
    End Function
    Public Function [GenerateUniqueProjectName]([lpszRoot] As String, ByRef [pbstrProjectName] As String) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.GenerateUniqueProjectName
        Throw New NotImplementedException()
    End Function
    Public Function [GetProjectOfGuid](ByRef [rguidProjectID] As System.Guid, ByRef [ppHierarchy] As Microsoft.VisualStudio.Shell.Interop.IVsHierarchy) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.GetProjectOfGuid
        Throw New NotImplementedException()
    End Function
    Public Function [GetGuidOfProject]([pHierarchy] As Microsoft.VisualStudio.Shell.Interop.IVsHierarchy, ByRef [pguidProjectID] As System.Guid) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.GetGuidOfProject
        Throw New NotImplementedException()
    End Function
    Public Function [GetSolutionInfo](ByRef [pbstrSolutionDirectory] As String, ByRef [pbstrSolutionFile] As String, ByRef [pbstrUserOptsFile] As String) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.GetSolutionInfo
        Throw New NotImplementedException()
    End Function
    Public Function [AdviseSolutionEvents]([pSink] As Microsoft.VisualStudio.Shell.Interop.IVsSolutionEvents, ByRef [pdwCookie] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.AdviseSolutionEvents
        Throw New NotImplementedException()
    End Function
    Public Function [UnadviseSolutionEvents]([dwCookie] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.UnadviseSolutionEvents
        Throw New NotImplementedException()
    End Function
    Public Function [SaveSolutionElement]([grfSaveOpts] As UInteger, [pHier] As Microsoft.VisualStudio.Shell.Interop.IVsHierarchy, [docCookie] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.SaveSolutionElement
        Throw New NotImplementedException()
    End Function
    Public Function [CloseSolutionElement]([grfCloseOpts] As UInteger, [pHier] As Microsoft.VisualStudio.Shell.Interop.IVsHierarchy, [docCookie] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.CloseSolutionElement
        Throw New NotImplementedException()
    End Function
    Public Function [GetProjectOfProjref]([pszProjref] As String, ByRef [ppHierarchy] As Microsoft.VisualStudio.Shell.Interop.IVsHierarchy, ByRef [pbstrUpdatedProjref] As String, [puprUpdateReason] As Microsoft.VisualStudio.Shell.Interop.VSUPDATEPROJREFREASON()) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.GetProjectOfProjref
        Throw New NotImplementedException()
    End Function
    Public Function [GetProjrefOfProject]([pHierarchy] As Microsoft.VisualStudio.Shell.Interop.IVsHierarchy, ByRef [pbstrProjref] As String) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.GetProjrefOfProject
        Throw New NotImplementedException()
    End Function
    Public Function [GetProjectInfoOfProjref]([pszProjref] As String, [propid] As Integer, ByRef [pvar] As Object) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.GetProjectInfoOfProjref
        Throw New NotImplementedException()
    End Function
    Public Function [AddVirtualProject]([pHierarchy] As Microsoft.VisualStudio.Shell.Interop.IVsHierarchy, [grfAddVPFlags] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.AddVirtualProject
        Throw New NotImplementedException()
    End Function
    Public Function [GetItemOfProjref]([pszProjref] As String, ByRef [ppHierarchy] As Microsoft.VisualStudio.Shell.Interop.IVsHierarchy, ByRef [pitemid] As UInteger, ByRef [pbstrUpdatedProjref] As String, [puprUpdateReason] As Microsoft.VisualStudio.Shell.Interop.VSUPDATEPROJREFREASON()) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.GetItemOfProjref
        Throw New NotImplementedException()
    End Function
    Public Function [GetProjrefOfItem]([pHierarchy] As Microsoft.VisualStudio.Shell.Interop.IVsHierarchy, [itemid] As UInteger, ByRef [pbstrProjref] As String) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.GetProjrefOfItem
        Throw New NotImplementedException()
    End Function
    Public Function [GetItemInfoOfProjref]([pszProjref] As String, [propid] As Integer, ByRef [pvar] As Object) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.GetItemInfoOfProjref
        Throw New NotImplementedException()
    End Function
    Public Function [GetUniqueNameOfProject]([pHierarchy] As Microsoft.VisualStudio.Shell.Interop.IVsHierarchy, ByRef [pbstrUniqueName] As String) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.GetUniqueNameOfProject
        Throw New NotImplementedException()
    End Function
    Public Function [GetProperty]([propid] As Integer, ByRef [pvar] As Object) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.GetProperty
        Throw New NotImplementedException()
    End Function
    Public Function [SetProperty]([propid] As Integer, [var] As Object) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.SetProperty
        Throw New NotImplementedException()
    End Function
    Public Function [OpenSolutionFile]([grfOpenOpts] As UInteger, [pszFilename] As String) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.OpenSolutionFile
        Throw New NotImplementedException()
    End Function
    Public Function [QueryEditSolutionFile](ByRef [pdwEditResult] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.QueryEditSolutionFile
        Throw New NotImplementedException()
    End Function
    Public Function [CreateSolution]([lpszLocation] As String, [lpszName] As String, [grfCreateFlags] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.CreateSolution
        Throw New NotImplementedException()
    End Function
    Public Function [GetProjectFactory]([dwReserved] As UInteger, [pguidProjectType] As System.Guid(), [pszMkProject] As String, ByRef [ppProjectFactory] As Microsoft.VisualStudio.Shell.Interop.IVsProjectFactory) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.GetProjectFactory
        Throw New NotImplementedException()
    End Function
    Public Function [GetProjectTypeGuid]([dwReserved] As UInteger, [pszMkProject] As String, ByRef [pguidProjectType] As System.Guid) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.GetProjectTypeGuid
        Throw New NotImplementedException()
    End Function
    Public Function [OpenSolutionViaDlg]([pszStartDirectory] As String, [fDefaultToAllProjectsFilter] As Integer) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.OpenSolutionViaDlg
        Throw New NotImplementedException()
    End Function
    Public Function [AddVirtualProjectEx]([pHierarchy] As Microsoft.VisualStudio.Shell.Interop.IVsHierarchy, [grfAddVPFlags] As UInteger, ByRef [rguidProjectID] As System.Guid) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.AddVirtualProjectEx
        Throw New NotImplementedException()
    End Function
    Public Function [QueryRenameProject]([pProject] As Microsoft.VisualStudio.Shell.Interop.IVsProject, [pszMkOldName] As String, [pszMkNewName] As String, [dwReserved] As UInteger, ByRef [pfRenameCanContinue] As Integer) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.QueryRenameProject
        Throw New NotImplementedException()
    End Function
    Public Function [OnAfterRenameProject]([pProject] As Microsoft.VisualStudio.Shell.Interop.IVsProject, [pszMkOldName] As String, [pszMkNewName] As String, [dwReserved] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.OnAfterRenameProject
        Throw New NotImplementedException()
    End Function
    Public Function [RemoveVirtualProject]([pHierarchy] As Microsoft.VisualStudio.Shell.Interop.IVsHierarchy, [grfRemoveVPFlags] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.RemoveVirtualProject
        Throw New NotImplementedException()
    End Function
    Public Function [CreateNewProjectViaDlg]([pszExpand] As String, [pszSelect] As String, [dwReserved] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.CreateNewProjectViaDlg
        Throw New NotImplementedException()
    End Function
    Public Function [GetVirtualProjectFlags]([pHierarchy] As Microsoft.VisualStudio.Shell.Interop.IVsHierarchy, ByRef [pgrfAddVPFlags] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.GetVirtualProjectFlags
        Throw New NotImplementedException()
    End Function
    Public Function [GenerateNextDefaultProjectName]([pszBaseName] As String, [pszLocation] As String, ByRef [pbstrProjectName] As String) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.GenerateNextDefaultProjectName
        Throw New NotImplementedException()
    End Function
    Public Function [GetProjectFilesInSolution]([grfGetOpts] As UInteger, [cProjects] As UInteger, [rgbstrProjectNames] As String(), ByRef [pcProjectsFetched] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.GetProjectFilesInSolution
        Throw New NotImplementedException()
    End Function
    Public Function [CanCreateNewProjectAtLocation]([fCreateNewSolution] As Integer, [pszFullProjectFilePath] As String, ByRef [pfCanCreate] As Integer) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsSolution.CanCreateNewProjectAtLocation
        Throw New NotImplementedException()
    End Function
#End Region
End Class

''' <summary>A project's hierarchy: its project type GUIDs (ProjectTypeGuids of the project file, else its kind).</summary>
Public Class ProjectHierarchyStandIn
    Implements IVsHierarchy, IVsAggregatableProject

    Private ReadOnly mProject As ProjectStandIn

    Public Sub New(project As ProjectStandIn)
        mProject = project
    End Sub

    Public Function GetAggregateProjectTypeGuids(ByRef pbstrProjTypeGuids As String) As Integer Implements IVsAggregatableProject.GetAggregateProjectTypeGuids
        Dim guids = If(mProject.File Is Nothing, Nothing, mProject.File.GetProperty("ProjectTypeGuids"))
        pbstrProjTypeGuids = If(String.IsNullOrWhiteSpace(guids), mProject.Kind, guids.Trim())
        Return SolutionServiceStandIn.S_OK
    End Function

#Region "Members the package does not call"
    ''' <summary>
    ''' Visual Studio's project hierarchy implements these members; here they all throw
    ''' NotImplementedException.
    ''' </summary>
    Public Function [SetSite]([psp] As Microsoft.VisualStudio.OLE.Interop.IServiceProvider) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsHierarchy.SetSite
        Throw New NotImplementedException()
    End Function
    Public Function [GetSite](ByRef [ppSP] As Microsoft.VisualStudio.OLE.Interop.IServiceProvider) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsHierarchy.GetSite
        Throw New NotImplementedException()
    End Function
    Public Function [QueryClose](ByRef [pfCanClose] As Integer) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsHierarchy.QueryClose
        Throw New NotImplementedException()
    End Function
    Public Function [Close]() As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsHierarchy.Close
        Throw New NotImplementedException()
    End Function
    Public Function [GetGuidProperty]([itemid] As UInteger, [propid] As Integer, ByRef [pguid] As System.Guid) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsHierarchy.GetGuidProperty
        Throw New NotImplementedException()
    End Function
    Public Function [SetGuidProperty]([itemid] As UInteger, [propid] As Integer, ByRef [rguid] As System.Guid) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsHierarchy.SetGuidProperty
        Throw New NotImplementedException()
    End Function
    Public Function [GetProperty]([itemid] As UInteger, [propid] As Integer, ByRef [pvar] As Object) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsHierarchy.GetProperty
        Throw New NotImplementedException()
    End Function
    Public Function [SetProperty]([itemid] As UInteger, [propid] As Integer, [var] As Object) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsHierarchy.SetProperty
        Throw New NotImplementedException()
    End Function
    Public Function [GetNestedHierarchy]([itemid] As UInteger, ByRef [iidHierarchyNested] As System.Guid, ByRef [ppHierarchyNested] As IntPtr, ByRef [pitemidNested] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsHierarchy.GetNestedHierarchy
        Throw New NotImplementedException()
    End Function
    Public Function [GetCanonicalName]([itemid] As UInteger, ByRef [pbstrName] As String) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsHierarchy.GetCanonicalName
        Throw New NotImplementedException()
    End Function
    Public Function [ParseCanonicalName]([pszName] As String, ByRef [pitemid] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsHierarchy.ParseCanonicalName
        Throw New NotImplementedException()
    End Function
    Public Function [Unused0]() As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsHierarchy.Unused0
        Throw New NotImplementedException()
    End Function
    Public Function [AdviseHierarchyEvents]([pEventSink] As Microsoft.VisualStudio.Shell.Interop.IVsHierarchyEvents, ByRef [pdwCookie] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsHierarchy.AdviseHierarchyEvents
        Throw New NotImplementedException()
    End Function
    Public Function [UnadviseHierarchyEvents]([dwCookie] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsHierarchy.UnadviseHierarchyEvents
        Throw New NotImplementedException()
    End Function
    Public Function [Unused1]() As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsHierarchy.Unused1
        Throw New NotImplementedException()
    End Function
    Public Function [Unused2]() As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsHierarchy.Unused2
        Throw New NotImplementedException()
    End Function
    Public Function [Unused3]() As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsHierarchy.Unused3
        Throw New NotImplementedException()
    End Function
    Public Function [Unused4]() As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsHierarchy.Unused4
        Throw New NotImplementedException()
    End Function
    Public Function [SetInnerProject]([punkInner] As Object) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsAggregatableProject.SetInnerProject
        Throw New NotImplementedException()
    End Function
    Public Function [InitializeForOuter]([pszFilename] As String, [pszLocation] As String, [pszName] As String, [grfCreateFlags] As UInteger, ByRef [iidProject] As System.Guid, ByRef [ppvProject] As IntPtr, ByRef [pfCanceled] As Integer) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsAggregatableProject.InitializeForOuter
        Throw New NotImplementedException()
    End Function
    Public Function [OnAggregationComplete]() As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsAggregatableProject.OnAggregationComplete
        Throw New NotImplementedException()
    End Function
    Public Function [SetAggregateProjectTypeGuids]([lpstrProjTypeGuids] As String) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsAggregatableProject.SetAggregateProjectTypeGuids
        Throw New NotImplementedException()
    End Function
#End Region
End Class

''' <summary>The running document table: the open documents, each with a cookie.</summary>
Public Class RunningDocumentTableStandIn
    Implements IVsRunningDocumentTable

    Private ReadOnly mDte As DteStandIn
    Private ReadOnly mCookies As New Dictionary(Of String, UInteger)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly mMonikers As New Dictionary(Of UInteger, String)

    Public Sub New(dte As DteStandIn)
        mDte = dte
    End Sub

    ''' <summary>
    ''' Cookies are handed out by this lookup, numbered from 1 in the order paths are first asked
    ''' for, and are kept for the table's life. Visual Studio gives a cookie when a document is
    ''' registered and drops it when the document closes, so a reopened file gets a new cookie there
    ''' but the same one here.
    ''' </summary>
    Private Function CookieOf(fullPath As String) As UInteger
        Dim cookie As UInteger
        If Not mCookies.TryGetValue(fullPath, cookie) Then
            cookie = CUInt(mCookies.Count + 1)
            mCookies(fullPath) = cookie
            mMonikers(cookie) = fullPath
        End If
        Return cookie
    End Function

    Private Function FullPath(document As String) As String
        Return IO.Path.GetFullPath(document.Replace("\"c, IO.Path.DirectorySeparatorChar))
    End Function

    ''' <summary>S_OK with the document's cookie when the file is open, else S_FALSE.</summary>
    Public Function FindAndLockDocument(dwRDTLockType As UInteger, pszMkDocument As String, ByRef ppHier As IVsHierarchy, ByRef pitemid As UInteger, ByRef ppunkDocData As IntPtr, ByRef pdwCookie As UInteger) As Integer Implements IVsRunningDocumentTable.FindAndLockDocument
        ' The hierarchy and document data are never returned, and the item id is always
        ' UInteger.MaxValue, the value of VSITEMID_NIL. Visual Studio fills these in for an open
        ' document.
        ppHier = Nothing
        pitemid = UInteger.MaxValue
        ppunkDocData = IntPtr.Zero
        pdwCookie = 0
        Dim path = FullPath(pszMkDocument)
        ' The lock type is ignored and no lock is taken, unlike Visual Studio's table, which adds
        ' the read or edit lock that dwRDTLockType asks for.
        If Not DocumentHooks.IsOpen(path, EnvDTE.Constants.vsViewKindAny) Then Return SolutionServiceStandIn.S_FALSE
        pdwCookie = CookieOf(path)
        Return SolutionServiceStandIn.S_OK
    End Function

    Public Function UnlockDocument(grfRDTLockType As UInteger, dwCookie As UInteger) As Integer Implements IVsRunningDocumentTable.UnlockDocument
        ' Both arguments are ignored and nothing changes; Visual Studio releases the lock of the
        ' given kind on that cookie.
        Return SolutionServiceStandIn.S_OK
    End Function

    Public Function SaveDocuments(grfSaveOpts As UInteger, pHier As IVsHierarchy, itemid As UInteger, docCookie As UInteger) As Integer Implements IVsRunningDocumentTable.SaveDocuments
        Dim path As String = Nothing
        If Not mMonikers.TryGetValue(docCookie, path) Then Return SolutionServiceStandIn.E_INVALIDARG
        ' grfSaveOpts, pHier and itemid are ignored here, and only the one cookie's document is
        ' saved. Visual Studio honours the save flags, for example saving only when the document
        ' is dirty.
        DocumentHooks.SaveDocument(path, "")
        Return SolutionServiceStandIn.S_OK
    End Function

    Public Function GetRunningDocumentsEnum(ByRef ppenum As IEnumRunningDocuments) As Integer Implements IVsRunningDocumentTable.GetRunningDocumentsEnum
        Dim cookies As New List(Of UInteger)
        For Each document As EnvDTE.Document In DocumentHooks.GetDocuments(mDte)
            cookies.Add(CookieOf(FullPath(document.FullName)))
        Next
        ppenum = New RunningDocumentsEnumStandIn(cookies)
        Return SolutionServiceStandIn.S_OK
    End Function

    Public Function GetDocumentInfo(docCookie As UInteger, ByRef pgrfRDTFlags As UInteger, ByRef pdwReadLocks As UInteger, ByRef pdwEditLocks As UInteger, ByRef pbstrMkDocument As String, ByRef ppHier As IVsHierarchy, ByRef pitemid As UInteger, ByRef ppunkDocData As IntPtr) As Integer Implements IVsRunningDocumentTable.GetDocumentInfo
        Dim path As String = Nothing
        If Not mMonikers.TryGetValue(docCookie, path) Then Return SolutionServiceStandIn.E_INVALIDARG
        ' The flags and lock counts are fixed (no flags, no read locks, one edit lock), and no
        ' hierarchy, item or document data is given. Visual Studio reports the document's real
        ' values instead. A cookie here keeps answering after its document has closed.
        pgrfRDTFlags = 0
        pdwReadLocks = 0
        pdwEditLocks = 1
        pbstrMkDocument = path
        ppHier = Nothing
        pitemid = UInteger.MaxValue
        ppunkDocData = IntPtr.Zero
        Return SolutionServiceStandIn.S_OK
    End Function

#Region "Members the package does not call"
    ''' <summary>
    ''' Visual Studio's running document table implements these members; this stub throws
    ''' NotImplementedException from each.
    ''' </summary>
    Public Function [RegisterAndLockDocument]([grfRDTLockType] As UInteger, [pszMkDocument] As String, [pHier] As Microsoft.VisualStudio.Shell.Interop.IVsHierarchy, [itemid] As UInteger, [punkDocData] As IntPtr, ByRef [pdwCookie] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsRunningDocumentTable.RegisterAndLockDocument
        Throw New NotImplementedException()
    End Function
    Public Function [LockDocument]([grfRDTLockType] As UInteger, [dwCookie] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsRunningDocumentTable.LockDocument
        Throw New NotImplementedException()
    End Function
    Public Function [RenameDocument]([pszMkDocumentOld] As String, [pszMkDocumentNew] As String, [pHier] As IntPtr, [itemidNew] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsRunningDocumentTable.RenameDocument
        Throw New NotImplementedException()
    End Function
    Public Function [AdviseRunningDocTableEvents]([pSink] As Microsoft.VisualStudio.Shell.Interop.IVsRunningDocTableEvents, ByRef [pdwCookie] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsRunningDocumentTable.AdviseRunningDocTableEvents
        Throw New NotImplementedException()
    End Function
    Public Function [UnadviseRunningDocTableEvents]([dwCookie] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsRunningDocumentTable.UnadviseRunningDocTableEvents
        Throw New NotImplementedException()
    End Function
    Public Function [NotifyDocumentChanged]([dwCookie] As UInteger, [grfDocChanged] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsRunningDocumentTable.NotifyDocumentChanged
        Throw New NotImplementedException()
    End Function
    Public Function [NotifyOnAfterSave]([dwCookie] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsRunningDocumentTable.NotifyOnAfterSave
        Throw New NotImplementedException()
    End Function
    Public Function [NotifyOnBeforeSave]([dwCookie] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsRunningDocumentTable.NotifyOnBeforeSave
        Throw New NotImplementedException()
    End Function
    Public Function [RegisterDocumentLockHolder]([grfRDLH] As UInteger, [dwCookie] As UInteger, [pLockHolder] As Microsoft.VisualStudio.Shell.Interop.IVsDocumentLockHolder, ByRef [pdwLHCookie] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsRunningDocumentTable.RegisterDocumentLockHolder
        Throw New NotImplementedException()
    End Function
    Public Function [UnregisterDocumentLockHolder]([dwLHCookie] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsRunningDocumentTable.UnregisterDocumentLockHolder
        Throw New NotImplementedException()
    End Function
    Public Function [ModifyDocumentFlags]([docCookie] As UInteger, [grfFlags] As UInteger, [fSet] As Integer) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IVsRunningDocumentTable.ModifyDocumentFlags
        Throw New NotImplementedException()
    End Function
#End Region
End Class

''' <summary>The cookies of the documents open when the enumeration was asked for.</summary>
Public Class RunningDocumentsEnumStandIn
    Implements IEnumRunningDocuments

    Private ReadOnly mCookies As List(Of UInteger)
    Private mNext As Integer

    Public Sub New(cookies As List(Of UInteger))
        mCookies = cookies
    End Sub

    Public Function [Next](celt As UInteger, rgelt As UInteger(), ByRef pceltFetched As UInteger) As Integer Implements IEnumRunningDocuments.Next
        pceltFetched = 0
        While pceltFetched < celt AndAlso mNext < mCookies.Count
            rgelt(CInt(pceltFetched)) = mCookies(mNext)
            mNext += 1
            pceltFetched += 1UI
        End While
        Return If(pceltFetched = celt, SolutionServiceStandIn.S_OK, SolutionServiceStandIn.S_FALSE)
    End Function

    Public Function Reset() As Integer Implements IEnumRunningDocuments.Reset
        mNext = 0
        Return SolutionServiceStandIn.S_OK
    End Function

#Region "Members the package does not call"
    ''' <summary>
    ''' Skip and Clone throw NotImplementedException here, where Visual Studio's enumerator supports
    ''' both.
    ''' </summary>
    Public Function [Skip]([celt] As UInteger) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IEnumRunningDocuments.Skip
        Throw New NotImplementedException()
    End Function
    Public Function [Clone](ByRef [ppenum] As Microsoft.VisualStudio.Shell.Interop.IEnumRunningDocuments) As Integer Implements Microsoft.VisualStudio.Shell.Interop.IEnumRunningDocuments.Clone
        Throw New NotImplementedException()
    End Function
#End Region
End Class
