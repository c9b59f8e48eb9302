''' <summary>
''' Opens the WPF windows for the tool window's commands. The windows are created here, not in the
''' callers, so that a runtime without WPF (Mono) fails only when a window is really opened: a method
''' that names a WPF type cannot be compiled there at all, and the caller's own error handling then
''' reports the failure.
''' </summary>
Friend Module modWpfWindows

    Friend Function QueryRefreshLocalizable() As Boolean
        Return (New wndQueryRefreshLocalizable).QueryRefreshLocalizable
    End Function

    Friend Sub ShowRefreshLocalizable(ByVal MLProject As clsProject)
        Call (New wndRefreshLocalizable).ShowWithProject(MLProject)
    End Sub

    Friend Function QuerySupportMode(ByVal ClassName As String) As enumSourceCodeSupport
        Return New wndUseStringLocalizerInClass().QuerySupportMode(ClassName)
    End Function

    ''' <summary>
    ''' Lists the components and asks whether their old-style XAML localization is updated.
    ''' </summary>
    Friend Function QueryUpdateOldXamlLocalization(ByVal Components As IEnumerable(Of String)) As Boolean?
        Dim ViewModel As New vmUpdateOldXamlLocalization()
        Dim Window As New wndUpdateOldXamlLocalization(ViewModel)
        For Each Component As String In Components
            ViewModel.ComponentList.Add(Component)
        Next
        Return Window.ShowDialog()
    End Function

    Friend Sub ShowMissingUnmanagedResources(ByVal ViewModel As vmMissingUnmanagedResources)
        Dim wndCheck As New wndMissingUnmanagedResources
        wndCheck.ShowWithVM(ViewModel)
    End Sub

End Module
