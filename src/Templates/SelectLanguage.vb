#if true then
' Multi-Language sets the condition above: True when the project does not reference MLRuntime (the
' choice becomes the UI culture of the program's threads), False when it does (MLRuntime switches
' the language and tells the open forms through its LanguageChanged event).
#Const SetCultureHere = True
#else
#Const SetCultureHere = False
#end if

Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Added by Multi-Language: lets the user choose the language of the program's user interface from
''' the languages of SupportedCultures and remembers the choice for the next start.
''' </summary>
Public Class SelectLanguage

    Private SupportedCultures() As String = {}

    ''' <summary>The file that keeps the chosen culture name between runs.</summary>
    Private Shared ReadOnly Property SettingsFile() As String
        Get
            Return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Application.ProductName), "SelectLanguage.txt") 'MLHIDE
        End Get
    End Property

    ''' <summary>
    ''' Applies the language chosen last time, then shows the dialog with that language selected.
    ''' OK applies and remembers the selected language; Cancel keeps the current one.
    ''' </summary>
    Public Sub LoadSettingsAndShow()
        Dim Saved As String = Nothing
        If File.Exists(SettingsFile) Then Saved = File.ReadAllText(SettingsFile).Trim()
        If Not String.IsNullOrEmpty(Saved) AndAlso Array.IndexOf(SupportedCultures, Saved) >= 0 Then
            ApplyCulture(New CultureInfo(Saved))
        End If

        lstLanguages.Items.Clear()
        For Each Name As String In SupportedCultures
            Dim ci As New CultureInfo(Name)
            lstLanguages.Items.Add(New LanguageItem(ci))
            If ci.Name = Thread.CurrentThread.CurrentUICulture.Name Then lstLanguages.SelectedIndex = lstLanguages.Items.Count - 1
        Next
        If lstLanguages.SelectedIndex < 0 AndAlso lstLanguages.Items.Count > 0 Then lstLanguages.SelectedIndex = 0

        If ShowDialog() = DialogResult.OK AndAlso lstLanguages.SelectedItem IsNot Nothing Then
            Dim Chosen As CultureInfo = DirectCast(lstLanguages.SelectedItem, LanguageItem).Culture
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

    Private Sub lstLanguages_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lstLanguages.DoubleClick
        If lstLanguages.SelectedItem IsNot Nothing Then
            DialogResult = DialogResult.OK
        End If
    End Sub

    ''' <summary>A list entry: shows the language's native name.</summary>
    Private Class LanguageItem
        Public ReadOnly Culture As CultureInfo
        Public Sub New(ByVal Culture As CultureInfo)
            Me.Culture = Culture
        End Sub
        Public Overrides Function ToString() As String
            Return Culture.NativeName
        End Function
    End Class

End Class
