''' <summary>
''' Hands the view model a reference to this window and binds the window to it.
''' </summary>
Public Class wndUpdateOldXamlLocalization

    Friend Sub New(ByVal ViewModel As vmUpdateOldXamlLocalization)
        InitializeComponent()
        ViewModel.Wnd = Me
        DataContext = ViewModel
    End Sub

End Class
