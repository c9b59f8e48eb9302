#if true then
' Multi-Language sets the condition above: True when the project does not reference MLRuntime,
' False when it does (MLRuntime then also tells the open pages through its LanguageChanged event).
#Const SetCultureHere = True
#else
#Const SetCultureHere = False
#end if

Imports System.Globalization
Imports Windows.Globalization
Imports Windows.UI.Xaml
Imports Windows.UI.Xaml.Navigation

Namespace MultiLang

    ''' <summary>Where the app goes after the language is chosen, and with which arguments.</summary>
    Public Class SelectLanguageParameters
        Public Property MainPageType As Type
        Public Property Arguments As Object
    End Class

    ''' <summary>
    ''' Added by Multi-Language: the page that lets the user choose the app's language from the
    ''' languages of SupportedCultures, then goes on to the main page. The choice is kept by the
    ''' system (PrimaryLanguageOverride).
    ''' </summary>
    Public NotInheritable Class SelectLanguage
        Inherits Windows.UI.Xaml.Controls.Page

        Private SupportedCultures() As String = {}

        Private mParameters As SelectLanguageParameters

        Protected Overrides Sub OnNavigatedTo(ByVal e As NavigationEventArgs)
            mParameters = TryCast(e.Parameter, SelectLanguageParameters)
            Dim Current As String = ApplicationLanguages.PrimaryLanguageOverride
            For Each Name As String In SupportedCultures
                Dim ci As New CultureInfo(Name)
                lstLanguages.Items.Add(ci)
                If ci.Name = Current Then lstLanguages.SelectedItem = ci
            Next
            If lstLanguages.SelectedIndex < 0 AndAlso lstLanguages.Items.Count > 0 Then lstLanguages.SelectedIndex = 0
        End Sub

        Private Sub btOK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
            Dim Chosen As CultureInfo = TryCast(lstLanguages.SelectedItem, CultureInfo)
            If Chosen IsNot Nothing Then
                ApplicationLanguages.PrimaryLanguageOverride = Chosen.Name
#If Not SetCultureHere Then
                MLRuntime.MLRuntime.SetUiCulture(Chosen)
#End If
            End If
            If mParameters IsNot Nothing Then Frame.Navigate(mParameters.MainPageType, mParameters.Arguments)
        End Sub

    End Class

End Namespace
