Public Class wndMissingUnmanagedResources

    ''' <summary>
    ''' Shows the missing resources; the view model's Result tells the caller whether OK was chosen.
    ''' </summary>
    Friend Sub ShowWithVM(ByVal ViewModel As vmMissingUnmanagedResources)
        DataContext = ViewModel
        ShowDialog()
    End Sub

End Class
