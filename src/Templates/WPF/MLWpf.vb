Imports System.Globalization
Imports System.Threading
Imports System.Windows
Imports System.Windows.Markup

Namespace MultiLang

    ''' <summary>
    ''' Added by Multi-Language for WPF projects whose XAML resources are localized: switches the user
    ''' interface language. Texts read after the switch (ml_UpdateControls, x:Static ml_resources,
    ''' {m:Lang}) come in the new language, and the open windows take its formatting.
    ''' </summary>
    Public Module MLWpf

        Public Sub SetUiCulture(ByVal Culture As CultureInfo)
            Thread.CurrentThread.CurrentUICulture = Culture
            CultureInfo.DefaultThreadCurrentUICulture = Culture
            If Application.Current IsNot Nothing Then
                For Each w As Window In Application.Current.Windows
                    w.Language = XmlLanguage.GetLanguage(Culture.IetfLanguageTag)
                Next
            End If
        End Sub

    End Module

End Namespace
