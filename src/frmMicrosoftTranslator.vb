''' <summary>
''' Lets the user choose, from a MyCultureInfo collection, which languages to send to the Microsoft
''' or Google online translator. GetOnlineTranslationLanguages stores the chosen service, clears the
''' selection on languages that service does not support, binds the sorted list to the grid and
''' shows the form modally. Grid edits and the All, None and Invert buttons all check
''' TranslatorSupport, so unsupported languages are not left selected, and then recount the
''' selection so OK is enabled only when something is chosen. Unsupported rows are painted grey.
''' Control texts are translated at construction and again on every runtime language change until
''' the form is disposed.
''' </summary>
Friend Class frmMicrosoftTranslator
	Private mLangCount As Integer
	Private mInitialised As Boolean = False
	Private mLanguageList As MyCultureInfoCollection
	''' <summary>
	''' Must be set before TranslatorSupport is called, because any value other than the two handled
	''' services makes every language count as unsupported.
	''' </summary>
	Private mOnlineTranslator As enumOnlineTranslator = enumOnlineTranslator.otGoogle

	Private Function TranslatorSupport(ByVal mci As MyCultureInfo) As Boolean
		Select Case mOnlineTranslator
			Case enumOnlineTranslator.otMicrosoft : Return mci.MicrosoftTranslatorSupport
			Case enumOnlineTranslator.otGoogle : Return mci.GoogleTranslatorSupport
			Case Else : Return False
		End Select
	End Function

	Public Function GetOnlineTranslationLanguages(ByVal Languages As MyCultureInfoCollection, _
																								ByVal ot As enumOnlineTranslator) As DialogResult

		' Stored first because the support checks in the loop below and in every later event
		' depend on it.
		mOnlineTranslator = ot
		mLanguageList = Languages
		Select Case mOnlineTranslator
			Case enumOnlineTranslator.otMicrosoft
				colSupported.DataPropertyName = "MicrosoftTranslatorSupport"
				Me.Text = "Microsoft Translator"
        lblStatus.Text = OnlineTranslationStatusText(MTStatus)
			Case Else
				colSupported.DataPropertyName = "GoogleTranslatorSupport"
				Me.Text = "Google Translator"
        lblStatus.Text = OnlineTranslationStatusText(GTStatus)
		End Select
		dgvLanguages.DefaultCellStyle.Font = New Font("Arial", 10, FontStyle.Regular)
		For Each mci As MyCultureInfo In mLanguageList
			' Clearing these before binding keeps the first count, and the result, free of
			' languages this service cannot translate.
			If Not TranslatorSupport(mci) Then mci.Selected = False
		Next
		mLanguageList.Sort()
		dgvLanguages.AutoGenerateColumns = False
		dgvLanguages.DataSource = mLanguageList
		' Set only after binding, so CellValueChanged events raised while the grid fills are
		' ignored.
		mInitialised = True
		CountLanguagesAndEnableOK()
		' The chosen languages are not returned; the caller reads the Selected flag on each item
		' after the dialog closes.
		Return Me.ShowDialog(controlToolWindow)

	End Function

	Private Sub dgvLanguages_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvLanguages.CellValueChanged

		Try
			If mInitialised Then
				If e.RowIndex >= 0 Then
					Dim mci As MyCultureInfo
					mci = TryCast(dgvLanguages.Rows(e.RowIndex).DataBoundItem, MyCultureInfo)
					If mci IsNot Nothing Then
						' A tick placed on an unsupported row is undone at once, so it never
						' reaches the count.
						If Not TranslatorSupport(mci) Then mci.Selected = False
					End If
				End If
				' Runs even for header events with RowIndex -1, so the OK state always follows the
				' list.
				CountLanguagesAndEnableOK()
			End If
		Catch ex As Exception
			' Ignore errors
		End Try

	End Sub

	Private Sub dgvLanguages_RowPrePaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowPrePaintEventArgs) Handles dgvLanguages.RowPrePaint

		Try
			If e.RowIndex >= 0 Then
				Dim mci As MyCultureInfo
				mci = TryCast(dgvLanguages.Rows(e.RowIndex).DataBoundItem, MyCultureInfo)
				If mci IsNot Nothing Then
					' White marks a supported language and Gainsboro an unsupported one, set row
					' by row as each row is painted.
					If TranslatorSupport(mci) Then
						dgvLanguages.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.White
					Else
            dgvLanguages.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.Gainsboro
          End If
				End If
			End If
		Catch ex As Exception
			' Ignore errors
    End Try

  End Sub

#Region "Language Selection"

	Private Sub btLangAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btLangAll.Click

		SelectDeselectAllLanguages(True)

	End Sub

	Private Sub btLangNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btLangNone.Click

		SelectDeselectAllLanguages(False)

	End Sub

  Private Sub btLangInvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btLangInvert.Click

    Try
			For Each mci As MyCultureInfo In mLanguageList
				' Only supported languages flip; unsupported ones stay unselected rather than
				' turning on.
				If TranslatorSupport(mci) Then mci.Selected = Not mci.Selected
			Next
      ' The items were changed directly, so the grid is redrawn to show the new check states.
      dgvLanguages.Refresh()
      CountLanguagesAndEnableOK()
    Catch ex As Exception
      Dim ofh As New frmError
      ofh.ShowError(ex, "Unhandled error")
    End Try

  End Sub

#End Region

	Private Sub SelectDeselectAllLanguages(ByVal Value As Boolean)

		Try
			For Each mci As MyCultureInfo In mLanguageList
				If TranslatorSupport(mci) Then mci.Selected = Value
			Next
      dgvLanguages.Refresh()
      CountLanguagesAndEnableOK()
    Catch ex As Exception
      Dim ofh As New frmError
      ofh.ShowError(ex, "Unhandled error")
    End Try

  End Sub

  Private Sub CountLanguagesAndEnableOK()

		' Counts over the whole list, for example three selected gives 3 and enables OK, none
		' selected gives 0 and disables it.
		mLangCount = 0
		For Each ci As MyCultureInfo In mLanguageList
			If ci.Selected Then mLangCount += 1
		Next
		btOK.Enabled = (mLangCount > 0)

	End Sub

	Protected Overridable Sub ml_UpdateControls()
		Me.Text = ml_string(1259, "Online Translation")
		btCancel.Text = ml_string(43, "Cancel")
		btHelp.Text = ml_string(44, "Help")
		btLangAll.Text = ml_string(123, "All")
		btLangInvert.Text = ml_string(125, "Invert")
		btLangNone.Text = ml_string(124, "None")
    btOK.Text = ml_string(40, "OK")
		' Also runs on each LanguageChanged event, so every header is set again in the new
		' language.
		ClsDgvBooleanColumn1.HeaderText = ml_string(1260, "Supported")
		colSupported.HeaderText = ml_string(1260, "Supported")
    colVisibleName.HeaderText = ml_string(396, "Language")
    DataGridViewTextBoxColumn1.HeaderText = ml_string(396, "Language")
    DataGridViewTextBoxColumn2.HeaderText = ml_string(1236, "IETF Tag")
		lblTitle.Text = ml_string(1259, "Online Translation")
	End Sub

  Public Sub New()
    MyBase.New()

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

    ' Translate the static text on the form
    ml_UpdateControls()
    ' Register this form for language change
    AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls

  End Sub

  ''' <summary>
  ''' The handler sits on a shared event, so removing it here stops the disposed form from still
  ''' being called on a language change.
  ''' </summary>
  Private Sub frmMicrosoftTranslator_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed
    ' Un-register form for language change
    RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
  End Sub

End Class
