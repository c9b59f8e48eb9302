#if true then
' Multi-Language sets the condition above: True when the project does not reference MLRuntime (the
' choice becomes the UI culture of the program's threads), False when it does (MLRuntime switches
' the language and tells the open windows through its LanguageChanged event).
#Const SetCultureHere = True
#else
#Const SetCultureHere = False
#end if

Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows

Namespace MultiLang

    ''' <summary>
    ''' Added by Multi-Language: lets the user choose the language of the program's user interface
    ''' from the languages of SupportedCultures and remembers the choice for the next start.
    ''' </summary>
    Partial Public Class SelectLanguage

        Private SupportedCultures() As String = {}

        ''' <summary>The file that keeps the chosen culture name between runs.</summary>
        Private Shared ReadOnly Property SettingsFile() As String
            Get
                Return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), GetType(SelectLanguage).Assembly.GetName().Name), "SelectLanguage.txt") 'MLHIDE
            End Get
        End Property

        ''' <summary>
        ''' Applies the language chosen last time, then shows the window with that language
        ''' selected. OK applies and remembers the selected language; Cancel keeps the current one.
        ''' </summary>
        Public Sub LoadSettingsAndShow()
            Dim Saved As String = Nothing
            If File.Exists(SettingsFile) Then Saved = File.ReadAllText(SettingsFile).Trim()
            If Not String.IsNullOrEmpty(Saved) AndAlso Array.IndexOf(SupportedCultures, Saved) >= 0 Then
                ApplyCulture(New CultureInfo(Saved))
            End If

            For Each Name As String In SupportedCultures
                Dim ci As New CultureInfo(Name)
                lstLanguages.Items.Add(ci)
                If ci.Name = Thread.CurrentThread.CurrentUICulture.Name Then lstLanguages.SelectedItem = ci
            Next
            If lstLanguages.SelectedIndex < 0 AndAlso lstLanguages.Items.Count > 0 Then lstLanguages.SelectedIndex = 0

            If ShowDialog() = True AndAlso lstLanguages.SelectedItem IsNot Nothing Then
                Dim Chosen As CultureInfo = DirectCast(lstLanguages.SelectedItem, CultureInfo)
                ApplyCulture(Chosen)
                Directory.CreateDirectory(Path.GetDirectoryName(SettingsFile))
                File.WriteAllText(SettingsFile, Chosen.Name)
            End If
        End Sub

        Private Shared Sub ApplyCulture(ByVal Culture As CultureInfo)
#If SetCultureHere Then
            Thread.CurrentThread.CurrentUICulture = Culture
            CultureInfo.DefaultThreadCurrentUICulture = Culture
#Else
            MLRuntime.MLRuntime.SetUiCulture(Culture)
#End If
        End Sub

        Private Sub btOK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
            If lstLanguages.SelectedItem IsNot Nothing Then DialogResult = True
        End Sub

    End Class

End Namespace
