''' <summary>
''' Holds the numeric IDs of the package's two menu commands.
''' </summary>
Class PkgCmdIDList

    Public Const cmdidMultiLanguage As UInt32 = &H100
    Public Const cmdidMultiLanguageWindow As UInt32 = &H101

    Private Sub New()
    End Sub

End Class
