Imports System.Globalization

''' <summary>
''' Chooses the language of this package's own user interface and what happens at start-up (the
''' settings UiLanguageMode and UiCulture). The languages offered are the neutral texts that are
''' built in plus every culture whose satellite resources lie beside the package. The choice is
''' made the UI culture through MlRuntime, which tells every open form to refill its texts.
''' </summary>
Friend Class SelectLanguage

    Private Class LanguageItem
        Public Culture As CultureInfo
        Public Sub New(ByVal ci As CultureInfo)
            Culture = ci
        End Sub
        Public Overrides Function ToString() As String
            If Culture.Name.Length = 0 Then
                Return ml_string(9181, "English (built in)")
            End If
            Return Culture.NativeName & " - " & Culture.DisplayName
        End Function
    End Class

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' <summary>
    ''' The built-in texts first, then the cultures that have a satellite resource file
    ''' (&lt;culture&gt;\MultiLang.resources.dll) beside the package.
    ''' </summary>
    Friend Shared Function AvailableLanguages() As List(Of CultureInfo)
        Dim Result As New List(Of CultureInfo)
        Result.Add(CultureInfo.InvariantCulture)
        Dim Asm As Reflection.Assembly = GetType(SelectLanguage).Assembly
        Dim Dir As String = IO.Path.GetDirectoryName(Asm.Location)
        Dim SatelliteName As String = Asm.GetName().Name & ".resources.dll"
        If Not String.IsNullOrEmpty(Dir) AndAlso IO.Directory.Exists(Dir) Then
            For Each SubDir As String In IO.Directory.GetDirectories(Dir)
                If IO.File.Exists(IO.Path.Combine(SubDir, SatelliteName)) Then
                    Dim Name As String = IO.Path.GetFileName(SubDir)
                    If MyCultureInfo.DoesCultureExist(Name) Then
                        Result.Add(New CultureInfo(Name))
                    End If
                End If
            Next
        End If
        Return Result
    End Function

    ''' <summary>
    ''' With ForceShow the dialog is always shown (the menu). Otherwise the start-up setting
    ''' decides: the saved language is set, the default leaves the UI culture alone, and
    ''' ShowDialog asks.
    ''' </summary>
    Public Sub LoadSettingsAndShow(ByVal ForceShow As Boolean)
        If Not ForceShow Then
            Select Case AddInSettings.UiLanguageMode
                Case clsAddInSettings.enumStartupMode.UseSavedCulture
                    If AddInSettings.UiCulture IsNot Nothing Then
                        MlRuntime.MlRuntime.SetUiCulture(AddInSettings.UiCulture)
                    End If
                    Exit Sub
                Case clsAddInSettings.enumStartupMode.UseDefaultCulture
                    Exit Sub
            End Select
        End If

        lbLanguages.Items.Clear()
        Dim Current As CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
        For Each ci As CultureInfo In AvailableLanguages()
            Dim Index As Integer = lbLanguages.Items.Add(New LanguageItem(ci))
            ' The current UI culture, or its neutral parent, is preselected.
            If ci.Name.Length > 0 AndAlso (ci.Name = Current.Name OrElse ci.Name = Current.Parent.Name) Then
                lbLanguages.SelectedIndex = Index
            End If
        Next
        If lbLanguages.SelectedIndex < 0 Then lbLanguages.SelectedIndex = 0

        Select Case AddInSettings.UiLanguageMode
            Case clsAddInSettings.enumStartupMode.UseSavedCulture
                rbUseSaved.Checked = True
            Case clsAddInSettings.enumStartupMode.ShowDialog
                rbShowDialog.Checked = True
            Case Else
                rbUseDefault.Checked = True
        End Select

        Me.ShowDialog(controlToolWindow)
    End Sub

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        Try
            Dim Item As LanguageItem = CType(lbLanguages.SelectedItem, LanguageItem)
            If Item Is Nothing Then Exit Sub
            If rbUseSaved.Checked Then
                AddInSettings.UiLanguageMode = clsAddInSettings.enumStartupMode.UseSavedCulture
            ElseIf rbShowDialog.Checked Then
                AddInSettings.UiLanguageMode = clsAddInSettings.enumStartupMode.ShowDialog
            Else
                AddInSettings.UiLanguageMode = clsAddInSettings.enumStartupMode.UseDefaultCulture
            End If
            AddInSettings.UiCulture = Item.Culture
            Me.DialogResult = DialogResult.OK
            Me.Close()
            MlRuntime.MlRuntime.SetUiCulture(Item.Culture)
        Catch ex As Exception
            Dim ErrFrm As New frmError
            ErrFrm.ShowError(ex, "Unhandled error")
        End Try
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(9180, "User Interface Language")
        lblTitle.Text = ml_string(9182, "Language of the user interface:")
        gbStartup.Text = ml_string(9183, "At start-up")
        rbUseDefault.Text = ml_string(9184, "Use the language of Visual Studio")
        rbUseSaved.Text = ml_string(9185, "Use the language chosen here")
        rbShowDialog.Text = ml_string(9186, "Ask with this dialog")
        btOK.Text = ml_string(40, "OK")
        btCancel.Text = ml_string(43, "Cancel")
    End Sub

    Private Sub SelectLanguage_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
