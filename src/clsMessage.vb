''' <summary>The package's message box: every message goes out under the package's name.</summary>
Friend Class clsMessage

    Public Shared Function ShowMessage(ByVal Text As String, ByVal Buttons As MessageBoxButtons, ByVal Icon As MessageBoxIcon, _
                                       ByVal DefaultButton As MessageBoxDefaultButton) As DialogResult
        Return MessageBox.Show(Text, ml_string(94, "Multi-Language for Visual Studio"), Buttons, Icon, DefaultButton)
    End Function

End Class
