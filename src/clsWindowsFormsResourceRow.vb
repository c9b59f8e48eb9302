''' <summary>
''' A row of the resources tree that stands for an entry of a Windows Forms form's own resx file,
''' added when a control property is localized through that file.
''' </summary>
Friend Class clsWindowsFormsResourceRow
    Inherits clsLanguageGridRow

    Sub New(ByVal NType As enumNodeType, _
            ByVal Project As clsProject, _
            ByVal Name As String, _
            ByVal ComponentName As String, _
            ByVal FileObject As clsFile)
        MyBase.New(NType, Project, Name, ComponentName, FileObject, Nothing)
    End Sub
End Class
