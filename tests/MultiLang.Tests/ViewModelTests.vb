''' <summary>
''' The rules of the WPF windows' view models, without a window (WPF does not run under Mono).
''' </summary>
Public Class ViewModelTests

    <Fact>
    Public Sub QueryRefreshLocalizableAnswersYesByDefaultAndStoresTheOptionAtOnce()
        Call New MultiLanguagePackage().InitializeForUnitTests()
        Dim vm As New vmQueryRefreshLocalizable
        Assert.True(vm.DoIt)

        Dim Stored As New WindowsFormsOptions
        Try
            vm.RefreshLocalization = True
            Stored.LoadSettingsFromStorage()
            Assert.True(Stored.RefreshLocalization)
        Finally
            vm.RefreshLocalization = False
        End Try
        Stored.LoadSettingsFromStorage()
        Assert.False(Stored.RefreshLocalization)
    End Sub

End Class
