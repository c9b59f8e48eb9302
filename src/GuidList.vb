''' <summary>
''' The GUID of the package's command set; the command IDs in it are in PkgCmdIDList.
''' </summary>
Class GuidList
    Public Const guidMultiLanguageCmdSetString As String = "876dc3ff-d7f9-492f-84a5-0a77f3f65d17"
    Public Shared ReadOnly guidMultiLanguageCmdSet As New Guid(guidMultiLanguageCmdSetString)

    Private Sub New()
    End Sub
End Class
