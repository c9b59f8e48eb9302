Imports System.Globalization
Imports System.Threading

''' <summary>
''' Switches the user-interface language of the running program. Forms that show ml_string texts
''' attach their ml_UpdateControls to LanguageChanged and refill their texts when it is raised.
''' </summary>
Public Class MLRuntime

    Public Delegate Sub LanguageChangedDelegate()

    Public Shared Event LanguageChanged As LanguageChangedDelegate

    ''' <summary>
    ''' Makes Culture the UI culture of the calling thread and of threads started later, then raises
    ''' LanguageChanged.
    ''' </summary>
    Public Shared Sub SetUiCulture(ByVal Culture As CultureInfo)
        Thread.CurrentThread.CurrentUICulture = Culture
        CultureInfo.DefaultThreadCurrentUICulture = Culture
        RaiseEvent LanguageChanged()
    End Sub

End Class
