Public Class DesignerHostStandIn
    Public Shared Function Load(path As String, pit As EnvDTE.ProjectItem) As DesignerHostStandIn
        Return Nothing
    End Function
    Public ReadOnly Property Changed As Boolean
    Public Sub Flush()
    End Sub
    Public Sub Dispose()
    End Sub
End Class
