Public Class wndQueryRefreshLocalizable

    Private _vm As New vmQueryRefreshLocalizable

    ''' <summary>
    ''' Asks whether the Localizable property of the forms is to be refreshed. Closing the window
    ''' without an answer counts as Yes, as the view model's default says.
    ''' </summary>
    Friend Function QueryRefreshLocalizable() As Boolean
        DataContext = _vm
        ShowDialog()
        Return _vm.DoIt
    End Function

End Class
