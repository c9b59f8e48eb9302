Public Class wndUseStringLocalizerInClass

    ''' <summary>
    ''' Asks how the texts of one class are localized: through the IStringLocalizer or through named
    ''' resources. Closing the window without a choice keeps the project's mode, the string
    ''' localizer.
    ''' </summary>
    Friend Function QuerySupportMode(ByVal ClassName As String) As enumSourceCodeSupport
        Dim vm As New vmUseStringLocalizerInClass
        vm.win = Me
        vm.ClassName = ClassName
        vm.Mode = enumSourceCodeSupport.StringLocalizer
        DataContext = vm
        ShowDialog()
        Return vm.Mode
    End Function

End Class
