' Part of the Visual Studio stand-in (VsHost): the points where the DTE stand-in (solution, projects,
' project items, windows) hands on to the stand-ins for open documents, text editing, the code model and
' the Windows Forms designer (Document.vb, TextBuffer.vb, TextPoint.vb, CodeModel*.vb, Designer*.vb).
' Each hook says which DTE member calls it.
Friend Module DocumentHooks

    ''' <summary>The DTE that documents, points and code elements report.</summary>
    Private Sub Bind(dte As EnvDTE.DTE)
        If TextBuffer.HostDte Is Nothing Then TextBuffer.HostDte = dte
    End Sub

    ''' <summary>DTE.Documents: the open documents.</summary>
    Friend Function GetDocuments(dte As DteStandIn) As EnvDTE.Documents
        Bind(dte)
        Return DocumentsStandIn.Instance
    End Function

    ''' <summary>DTE.ActiveDocument: the document of the active window, or Nothing.</summary>
    Friend Function GetActiveDocument(dte As DteStandIn) As EnvDTE.Document
        Return DocumentsStandIn.Instance.ActiveDocument
    End Function

    ''' <summary>DTE.ActiveWindow: the active document window, or Nothing.</summary>
    Friend Function GetActiveWindow(dte As DteStandIn) As EnvDTE.Window
        Return DocumentsStandIn.Instance.ActiveWindow
    End Function

    ''' <summary>DTE.Windows: the windows of open documents (the output window is added by the caller).</summary>
    Friend Function GetDocumentWindows(dte As DteStandIn) As IEnumerable(Of EnvDTE.Window)
        Return DocumentsStandIn.Instance.Windows()
    End Function

    ''' <summary>DTE.ExecuteCommand "File.OpenFile", DTE.OpenFile and ProjectItem.Open: opens the file in a window of this view kind (EnvDTE.Constants.vsViewKind*).</summary>
    Friend Function OpenFile(dte As DteStandIn, item As EnvDTE.ProjectItem, fullPath As String, viewKind As String) As EnvDTE.Window
        Bind(dte)
        Return DocumentsStandIn.Instance.OpenFile(fullPath, item, viewKind)
    End Function

    ''' <summary>DTE.ExecuteCommand "View.ViewDesigner": opens the designer of the active document's form.</summary>
    Friend Sub ViewDesigner(dte As DteStandIn)
        Dim Doc As DocumentStandIn = DocumentsStandIn.Instance.ActiveDocument
        If Doc Is Nothing Then Throw New InvalidOperationException("No document is active.")
        OpenFile(dte, Doc.ProjectItem, Doc.FullName, EnvDTE.Constants.vsViewKindDesigner)
    End Sub

    ''' <summary>DTE.ExecuteCommand "File.SaveAll": saves the open documents with unsaved changes.</summary>
    Friend Sub SaveAll(dte As DteStandIn)
        DocumentsStandIn.Instance.SaveAll()
    End Sub

    ''' <summary>ProjectItem.IsOpen: whether the file is open in a window of this view kind (vsViewKindAny: any window).</summary>
    Friend Function IsOpen(fullPath As String, viewKind As String) As Boolean
        Return DocumentsStandIn.Instance.IsOpen(fullPath, viewKind)
    End Function

    ''' <summary>ProjectItem.Document: the open document of the file, or Nothing.</summary>
    Friend Function GetDocument(fullPath As String) As EnvDTE.Document
        Return DocumentsStandIn.Instance.Find(fullPath)
    End Function

    ''' <summary>ProjectItem.Save: saves the file's open document, or its text edited through the code model.</summary>
    Friend Sub SaveDocument(fullPath As String, newFileName As String)
        Dim Doc As DocumentStandIn = DocumentsStandIn.Instance.Find(fullPath)
        If Doc IsNot Nothing Then
            Doc.Save(newFileName)
        Else
            Dim Buffer As TextBuffer = TextBuffer.Existing(fullPath)
            If Buffer IsNot Nothing AndAlso Buffer.Dirty Then Buffer.Save()
        End If
    End Sub

    ''' <summary>ProjectItem.Remove/Delete: closes the file's windows without saving.</summary>
    Friend Sub CloseDocument(fullPath As String)
        Dim Doc As DocumentStandIn = DocumentsStandIn.Instance.Find(fullPath)
        If Doc IsNot Nothing Then Doc.Close(EnvDTE.vsSaveChanges.vsSaveChangesNo)
    End Sub

    ''' <summary>ProjectItem.FileCodeModel: the code model of a VB or C# source file, or Nothing.</summary>
    Friend Function GetFileCodeModel(item As EnvDTE.ProjectItem, fullPath As String) As EnvDTE.FileCodeModel
        Return FileCodeModelStandIn.ForItem(item, fullPath)
    End Function

    ''' <summary>Project.CodeModel: the code model of the project's VB or C# source files, or Nothing.</summary>
    Friend Function GetCodeModel(project As EnvDTE.Project) As EnvDTE.CodeModel
        Return ProjectCodeModelStandIn.ForProject(project)
    End Function

End Module
