Option Explicit On
Option Strict On
Imports Microsoft.VisualStudio
Imports Microsoft.VisualStudio.Shell.Interop
Imports Microsoft.Win32
Imports System

Module modVisualStudioSdkUtil
    ''' <summary>
    ''' Its GetService supplies every shell service used below. If it is Nothing, the guarded
    ''' methods fail silently and return their defaults.
    ''' </summary>
    Friend MLPackage As MultiLanguagePackage
    ''' <summary>
    ''' Combines solution-save flags and casts them to __FRAMECLOSE for CloseDocument's option
    ''' check.
    ''' </summary>
    Friend Sub CloseRc(ByVal fullPathOfResourceFile As String)
        ' Close document in same way VS shell would if file deleted on disk
        CloseDocument(fullPathOfResourceFile, CType(__VSSLNSAVEOPTIONS.SLNSAVEOPT_NoSave Or __VSSLNSAVEOPTIONS.SLNSAVEOPT_DocClose, __FRAMECLOSE))
    End Sub
    ''' <summary>
    ''' Closes the open document of the file, if there is one. Its changes are saved only when the
    ''' option asks for it; CloseRc closes without saving.
    ''' </summary>
    Friend Sub CloseDocument(ByVal FullPathOfFile As String, ByVal CloseOption As __FRAMECLOSE)
        ' Matches on full path ignoring case and closes only the first match.
        ' FRAMECLOSE_SaveIfDirty saves, FRAMECLOSE_PromptSave asks the user, and any other value
        ' discards changes. Any error is swallowed.
        Try
            For Each Doc As EnvDTE.Document In oDte.Documents
                If String.Equals(Doc.FullName, FullPathOfFile, StringComparison.OrdinalIgnoreCase) Then
                    Select Case CloseOption
                        Case __FRAMECLOSE.FRAMECLOSE_SaveIfDirty : Doc.Close(EnvDTE.vsSaveChanges.vsSaveChangesYes)
                        Case __FRAMECLOSE.FRAMECLOSE_PromptSave : Doc.Close(EnvDTE.vsSaveChanges.vsSaveChangesPrompt)
                        Case Else : Doc.Close(EnvDTE.vsSaveChanges.vsSaveChangesNo)
                    End Select
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Looks the path up in the running document table. On a hit, the cookie is passed straight to
    ''' UnlockDocument so the lookup holds nothing afterwards. Any failure, including a missing
    ''' service, yields False.
    ''' </summary>
    Friend Function IsRunningDocument(ByVal FullPathOfFile As String) As Boolean
        Dim IsRunning As Boolean = False
        Try
            Dim RDT As IVsRunningDocumentTable
            Dim Hier As IVsHierarchy = Nothing
            Dim ItemID As UInteger = UInteger.MaxValue
            Dim docData As IntPtr = IntPtr.Zero
            Dim docCookie As UInteger = UInteger.MaxValue
            RDT = TryCast(MLPackage.GetService(GetType(Microsoft.VisualStudio.Shell.Interop.SVsRunningDocumentTable)), IVsRunningDocumentTable)
            If RDT.FindAndLockDocument(0, FullPathOfFile, Hier, ItemID, docData, docCookie) = VSConstants.S_OK Then
                RDT.UnlockDocument(4 Or 32, docCookie)
                IsRunning = True
            End If
        Catch ex As Exception
        End Try
        IsRunningDocument = IsRunning
    End Function
    ''' <summary>
    ''' Uses the same lookup as IsRunningDocument, then saves just that document through the table
    ''' using its hierarchy, item id and cookie before unlocking. A path that is not loaded is
    ''' skipped silently.
    ''' </summary>
    Friend Sub SaveDocument(ByVal FullPathOfFile As String)
        Try
            Dim RDT As IVsRunningDocumentTable
            Dim Hier As IVsHierarchy = Nothing
            Dim ItemID As UInteger = UInteger.MaxValue
            Dim docData As IntPtr = IntPtr.Zero
            Dim docCookie As UInteger = UInteger.MaxValue
            RDT = TryCast(MLPackage.GetService(GetType(Microsoft.VisualStudio.Shell.Interop.SVsRunningDocumentTable)), IVsRunningDocumentTable)
            If RDT.FindAndLockDocument(0, FullPathOfFile, Hier, ItemID, docData, docCookie) = VSConstants.S_OK Then
                RDT.SaveDocuments(0, Hier, ItemID, docCookie)
                RDT.UnlockDocument(4 Or 32, docCookie)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Walks the running document table one cookie at a time and logs each document's moniker, its
    ''' flags in hex, its edit locks and its read locks.
    ''' </summary>
    Friend Sub DumpRunningDocuments()
        Try
            Dim rdt As IVsRunningDocumentTable
            Dim pEnumRDT As IEnumRunningDocuments = Nothing
            rdt = TryCast(MLPackage.GetService(GetType(Microsoft.VisualStudio.Shell.Interop.SVsRunningDocumentTable)), IVsRunningDocumentTable)
            If rdt.GetRunningDocumentsEnum(pEnumRDT) = VSConstants.S_OK Then
                Do
                    ' The array has two slots, but only index 0 is filled because one element is
                    ' requested per call.
                    Dim rgelt(1) As UInteger
                    Dim pceltFetched As UInteger
                    ' Stops when Next returns anything other than S_OK or fetches no element,
                    ' which ends the loop at the end of the table.
                    If pEnumRDT.[Next](1, rgelt, pceltFetched) <> VSConstants.S_OK OrElse pceltFetched <> 1 Then
                        Exit Do
                    End If
                    Dim info As Microsoft.VisualStudio.Shell.RunningDocumentInfo = GetDocumentInfo(rdt, rgelt(0))
                    Log("Running document: {0},0x{1:X8},{2},{3}", info.Moniker, info.Flags, info.EditLocks, info.ReadLocks)
                Loop
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Starts from the project's Kind. When the solution yields the project's hierarchy and that
    ''' hierarchy reports aggregate project type GUIDs, those are returned instead. Either way the
    ''' result is upper-cased, so callers can search it with case-sensitive Contains.
    ''' </summary>
    Friend Function GetProjectTypeGuids(ByVal DTEProject As EnvDTE.Project) As String
        Dim aggregatedProjectTypeGuids As String = DTEProject.Kind.ToUpper
        Try
            Dim solution As IVsSolution = TryCast(MLPackage.GetService(GetType(Microsoft.VisualStudio.Shell.Interop.SVsSolution)), IVsSolution)
            Dim hierarchy As IVsHierarchy = Nothing
            Dim hr As Integer = solution.GetProjectOfUniqueName(DTEProject.UniqueName, hierarchy)
            Dim projectTypeGuids As String = Nothing
            If hr = VSConstants.S_OK Then
                ' DirectCast throws when the hierarchy is not aggregatable, and the Catch then
                ' keeps Kind.
                hr = DirectCast(hierarchy, IVsAggregatableProject).GetAggregateProjectTypeGuids(projectTypeGuids)
            End If
            If hr = VSConstants.S_OK Then
                aggregatedProjectTypeGuids = projectTypeGuids.ToUpper
            End If
        Catch ex As Exception
        End Try

        GetProjectTypeGuids = aggregatedProjectTypeGuids
    End Function

    ''' <summary>
    ''' Returns True when the type GUID text contains either of two fixed GUIDs. They are written in
    ''' upper case to match GetProjectTypeGuids' upper-cased result.
    ''' </summary>
    Friend Function IsWebProject(ByVal DTEProject As EnvDTE.Project) As Boolean
        Dim SDTs As String = GetProjectTypeGuids(DTEProject)
        If SDTs.Contains("{E24C65DC-7377-472B-9ABA-BC803B73C61A}") _
           OrElse SDTs.Contains("{349C5851-65DF-11DA-9384-00065B846F21}") Then
            Return True
        End If
        Return False
    End Function



    ''' <summary>
    ''' Fills a RunningDocumentInfo from the table. The document data arrives as a raw COM reference
    ''' that must be released: it is wrapped as a managed object, and the raw reference is released
    ''' in Finally even if wrapping fails. On a failed call an empty info is returned.
    ''' </summary>
    Private Function GetDocumentInfo(ByVal rdt As IVsRunningDocumentTable, ByVal docCookie As UInteger) As Microsoft.VisualStudio.Shell.RunningDocumentInfo
        Dim info As New Microsoft.VisualStudio.Shell.RunningDocumentInfo()
        Dim docData As System.IntPtr
        If rdt.GetDocumentInfo(docCookie, info.Flags, info.ReadLocks, info.EditLocks, info.Moniker, info.Hierarchy, info.ItemId, docData) = VSConstants.S_OK Then
            Try
                If docData <> System.IntPtr.Zero Then
                    info.DocData = System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(docData)
                End If
            Finally
                If docData <> System.IntPtr.Zero Then System.Runtime.InteropServices.Marshal.Release(docData)
            End Try
        End If
        Return info
    End Function

    ''' <summary>
    ''' Maps the project to its hierarchy, then asks DynamicTypeService for a type resolution
    ''' service over that hierarchy. Any exception returns Nothing.
    ''' </summary>
    Public Function GetTypeResolver(ByVal DTEProject As EnvDTE.Project) As System.ComponentModel.Design.ITypeResolutionService
        Dim ResultTR As System.ComponentModel.Design.ITypeResolutionService = Nothing
        Try
            Dim Solution As IVsSolution
            Dim DynTypeSvc As Microsoft.VisualStudio.Shell.Design.DynamicTypeService
            Dim Hier As IVsHierarchy = Nothing
            Solution = TryCast(MLPackage.GetService(GetType(Microsoft.VisualStudio.Shell.Interop.SVsSolution)), IVsSolution)
            DynTypeSvc = TryCast(MLPackage.GetService(GetType(Microsoft.VisualStudio.Shell.Design.DynamicTypeService)), Microsoft.VisualStudio.Shell.Design.DynamicTypeService)
            Solution.GetProjectOfUniqueName(DTEProject.UniqueName, Hier)
            ResultTR = DynTypeSvc.GetTypeResolutionService(Hier)
        Catch ex As Exception
        End Try
        GetTypeResolver = ResultTR
    End Function
    ''' <summary>
    ''' Creates a solution folder named "Solution Items" through IVsSolution.CreateProject, asking
    ''' for IVsHierarchy. It then returns the root item's extension object as an EnvDTE.Project.
    ''' Failed HRESULTs throw through ThrowOnFailure, and an extension object that is not a Project
    ''' yields Nothing.
    ''' </summary>
    Public Function CreateSolutionItemsFolder() As EnvDTE.Project
        Dim Solution As IVsSolution = TryCast(MLPackage.GetService(GetType(Microsoft.VisualStudio.Shell.Interop.SVsSolution)), IVsSolution)
        Dim pHier As IntPtr = IntPtr.Zero
        Dim SolutionItemsGuid As New Guid("2150E333-8FDC-42a3-9474-1A3956D46DE8")
        Dim HierGuid As Guid = GetType(Microsoft.VisualStudio.Shell.Interop.IVsHierarchy).GUID
        Microsoft.VisualStudio.ErrorHandler.ThrowOnFailure(Solution.CreateProject(SolutionItemsGuid, Nothing, Nothing, "Solution Items", 0, HierGuid, pHier))
        Dim vsHier As Microsoft.VisualStudio.Shell.Interop.IVsHierarchy = CType(System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(pHier), Microsoft.VisualStudio.Shell.Interop.IVsHierarchy)
        ' Releasing here is correct because the runtime wrapper created above holds its own
        ' reference, so vsHier stays usable.
        System.Runtime.InteropServices.Marshal.Release(pHier)
        ' Extensibility object
        Dim extObject As [Object] = Nothing
        ' VSITEMID_ROOT selects the folder itself rather than an item inside it.
        Microsoft.VisualStudio.ErrorHandler.ThrowOnFailure(vsHier.[GetProperty](Microsoft.VisualStudio.VSConstants.VSITEMID_ROOT, Microsoft.VisualStudio.Shell.Interop.__VSHPROPID.VSHPROPID_ExtObject, extObject))
        Return TryCast(extObject, EnvDTE.Project)
    End Function
End Module
