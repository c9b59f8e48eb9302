' Part of the Visual Studio stand-in (VsHost): the points where the DTE stand-in (solution, projects,
' project items, windows) hands on to the stand-ins for open documents, text editing, the code model and
' the Windows Forms designer. Each hook says which DTE member calls it; until a document stand-in fills
' it in, it answers as Visual Studio does when nothing is open.
Friend Module DocumentHooks

    ''' <summary>DTE.Documents: the open documents.</summary>
    Friend Function GetDocuments(dte As DteStandIn) As EnvDTE.Documents
        Throw New NotImplementedException()
    End Function

    ''' <summary>DTE.ActiveDocument: the document of the active window, or Nothing.</summary>
    Friend Function GetActiveDocument(dte As DteStandIn) As EnvDTE.Document
        Return Nothing
    End Function

    ''' <summary>DTE.ActiveWindow: the active document window, or Nothing.</summary>
    Friend Function GetActiveWindow(dte As DteStandIn) As EnvDTE.Window
        Return Nothing
    End Function

    ''' <summary>DTE.Windows: the windows of open documents (the output window is added by the caller).</summary>
    Friend Function GetDocumentWindows(dte As DteStandIn) As IEnumerable(Of EnvDTE.Window)
        Return New EnvDTE.Window() {}
    End Function

    ''' <summary>DTE.ExecuteCommand "File.OpenFile", DTE.OpenFile and ProjectItem.Open: opens the file in a window of this view kind (EnvDTE.Constants.vsViewKind*).</summary>
    Friend Function OpenFile(dte As DteStandIn, item As EnvDTE.ProjectItem, fullPath As String, viewKind As String) As EnvDTE.Window
        Throw New NotImplementedException()
    End Function

    ''' <summary>DTE.ExecuteCommand "View.ViewDesigner": opens the designer of the active document's form.</summary>
    Friend Sub ViewDesigner(dte As DteStandIn)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>DTE.ExecuteCommand "File.SaveAll": saves the open documents with unsaved changes.</summary>
    Friend Sub SaveAll(dte As DteStandIn)
    End Sub

    ''' <summary>ProjectItem.IsOpen: whether the file is open in a window of this view kind (vsViewKindAny: any window).</summary>
    Friend Function IsOpen(fullPath As String, viewKind As String) As Boolean
        Return False
    End Function

    ''' <summary>ProjectItem.Document: the open document of the file, or Nothing.</summary>
    Friend Function GetDocument(fullPath As String) As EnvDTE.Document
        Return Nothing
    End Function

    ''' <summary>ProjectItem.Save: saves the file's open document (under another name when one is given).</summary>
    Friend Sub SaveDocument(fullPath As String, newFileName As String)
    End Sub

    ''' <summary>ProjectItem.Remove/Delete: closes the file's windows without saving.</summary>
    Friend Sub CloseDocument(fullPath As String)
    End Sub

    ''' <summary>ProjectItem.FileCodeModel: the code model of a VB or C# source file, or Nothing.</summary>
    Friend Function GetFileCodeModel(item As EnvDTE.ProjectItem, fullPath As String) As EnvDTE.FileCodeModel
        Return Nothing
    End Function

    ''' <summary>Project.CodeModel: the code model of the project's VB or C# source files, or Nothing.</summary>
    Friend Function GetCodeModel(project As EnvDTE.Project) As EnvDTE.CodeModel
        Return Nothing
    End Function

End Module
