#if true then
' Multi-Language sets the condition above: True when the project does not reference MLRuntime,
' False when it does (MLRuntime then also tells the open forms through its LanguageChanged event).
#Const SetCultureHere = True
#else
#Const SetCultureHere = False
#end if

Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Added by Multi-Language (smart devices): lets the user choose the language of the program's user
''' interface from the languages of SupportedCultures and remembers the choice in a file beside the
''' program.
''' </summary>
Public Class SelectLanguage
    Inherits Form

    Private SupportedCultures() As String = {}

    Private WithEvents lstLanguages As New ListBox
    Private WithEvents btOK As New Button

    Public Sub New()
        Text = "Select Language"
        btOK.Text = "OK"
        btOK.Dock = DockStyle.Bottom
        lstLanguages.Dock = DockStyle.Fill
        Controls.Add(lstLanguages)
        Controls.Add(btOK)
    End Sub

    Private Shared ReadOnly Property SettingsFile() As String
        Get
            Return Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase), "SelectLanguage.txt") 'MLHIDE
        End Get
    End Property

    ''' <summary>
    ''' Applies the language chosen last time, then shows the dialog with that language selected. OK
    ''' applies and remembers the selected language.
    ''' </summary>
    Public Sub LoadSettingsAndShow()
        If File.Exists(SettingsFile) Then
            Dim Saved As String
            Using r As StreamReader = File.OpenText(SettingsFile)
                Saved = r.ReadToEnd().Trim()
            End Using
            If Array.IndexOf(SupportedCultures, Saved) >= 0 Then ApplyCulture(New CultureInfo(Saved))
        End If
        For Each Name As String In SupportedCultures
            lstLanguages.Items.Add(Name)
            If Name = UiCulture.Name Then lstLanguages.SelectedIndex = lstLanguages.Items.Count - 1
        Next
        If lstLanguages.SelectedIndex < 0 AndAlso lstLanguages.Items.Count > 0 Then lstLanguages.SelectedIndex = 0

        If ShowDialog() = DialogResult.OK AndAlso lstLanguages.SelectedIndex >= 0 Then
            Dim Chosen As String = CStr(lstLanguages.SelectedItem)
            ApplyCulture(New CultureInfo(Chosen))
            Using w As StreamWriter = File.CreateText(SettingsFile)
                w.Write(Chosen)
            End Using
        End If
    End Sub

    Private Shared Sub ApplyCulture(ByVal Culture As CultureInfo)
        UiCulture = Culture
#If Not SetCultureHere Then
        MLRuntime.MLRuntime.SetUiCulture(Culture)
#End If
    End Sub

    Private Sub btOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btOK.Click
        DialogResult = DialogResult.OK
    End Sub

End Class
