''' <summary>
''' The package's message box: every message goes out under the package's name. A module, so that
''' callers reach ShowMessage both as clsMessage.ShowMessage and unqualified; the arguments a
''' caller leaves out are those of a plain MessageBox.Show(text).
''' </summary>
Friend Module clsMessage

    Public Function ShowMessage(ByVal Text As String, Optional ByVal Buttons As MessageBoxButtons = MessageBoxButtons.OK, _
                                Optional ByVal Icon As MessageBoxIcon = MessageBoxIcon.None, _
                                Optional ByVal DefaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult
        Return MessageBox.Show(Text, ml_string(94, "Multi-Language for Visual Studio"), Buttons, Icon, DefaultButton)
    End Function

End Module
