Imports System.Globalization
Imports System.Threading

Namespace Global.MlRuntime

    ''' <summary>
    ''' Holds the package's UI language. Forms and controls that show ml_string texts attach their
    ''' ml_UpdateControls to LanguageChanged and refill their texts when the language changes.
    ''' </summary>
    Public Class MlRuntime

        Public Shared Event LanguageChanged()

        ''' <summary>
        ''' Makes Culture the UI culture of the calling thread and of threads started later, then
        ''' raises LanguageChanged.
        ''' </summary>
        Public Shared Sub SetUiCulture(ByVal Culture As CultureInfo)
            Thread.CurrentThread.CurrentUICulture = Culture
            CultureInfo.DefaultThreadCurrentUICulture = Culture
            RaiseEvent LanguageChanged()
        End Sub

    End Class

End Namespace
