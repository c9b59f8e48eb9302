' Shows the refresh dialog modally and runs the work once the window has loaded. Window_Loaded
' queues Run at ContextIdle so the window renders first, and Run then closes it, which ends
' ShowDialog.
Imports System.Windows.Threading

Public Class wndRefreshLocalizable

    Private _vm As vmRefreshLocalizable

    Friend Sub ShowWithProject(ByVal MLProject As clsProject)

        _vm = New vmRefreshLocalizable(MLProject)

        DataContext = _vm

        Me.ShowDialog()
    End Sub

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dispatcher.BeginInvoke(DispatcherPriority.ContextIdle, New System.Action(AddressOf Run))
    End Sub

    Private Sub Run()

        _vm.Run()

        Close()

    End Sub

End Class
