Friend Class frmSelectLanguageFromRcFile

#Region "Public Interface"
	Public Function SelectOrginalLanguage(ByVal MLProject As clsProject, ByRef ciSelected As MyCultureInfo) As DialogResult
		' Editing starts before binding, so checkbox changes made through bsClsProject can be
		' rolled back by CancelEdit.
		MLProject.BeginEdit()
		bsClsProject.DataSource = MLProject
		bsMyCultureInfo.DataSource = MLProject.Languages
		SelectOrginalLanguage = ShowDialog(modGlobal.controlToolWindow)
		' Current is read even after Cancel. With an empty language list it is Nothing, and the
		' result is forced to Cancel even if OK was pressed.
		ciSelected = bsMyCultureInfo.Current
		If ciSelected Is Nothing Then
			SelectOrginalLanguage = DialogResult.Cancel
		End If
		'workaround to confirm new language, if edit was cancel this might causes an exception after wards by
		'switching the new databinding from a canceled edit bound object to a non edit bound object
		If SelectOrginalLanguage = DialogResult.OK Then
			' Reached only on OK with a language selected; any other outcome discards the option
			' changes.
			MLProject.EndEdit()
		Else
			MLProject.CancelEdit()
		End If
	End Function

#End Region

#Region "Lifetime"
	Protected Overridable Sub ml_UpdateControls()
       Text = ml_string(1875, "Select original language from .rc file.")
       btCancel.Text = ml_string(43, "Cancel")
       btOK.Text = ml_string(40, "OK")
       cbGenerateSatelliteDlls.Text = ml_string(3910, "Generate Satellite Dll projects automatically")
       cbMfcPerLanguageRcFile.Text = ml_string(1655, "Use separate .rc file for each language")
       cbMfcSatelliteDlls.Text = ml_string(1481, "Use Satellite Dlls")
       cbMfcSatForOriginalLanguage.Text = ml_string(1872, "Generate satellite Dll for original language")
       cbSupportControls.Text = ml_string(3873, "Support UI")
       cbSupportSourceCode.Text = ml_string(3878, "Support Source Code")
       gbBasicSupportOptions.Text = ml_string(3913, "Custom Support Options")
       gbOriginalLanguage.Text = ml_string(1626, "Original Language")
       gbSupportOptions.Text = ml_string(3912, "Support Options")
       lblBasicOptionInfo.Text = ml_string(3879, "UI and Source Code support is core functionality of Multi-Language.")
       lblTitle.Text = ml_string(1876, "The following languages were detected in the .rc file.")
       VisibleNameDataGridViewTextBoxColumn.HeaderText = ml_string(396, "Language")
	End Sub

	Public Sub New()
		MyBase.New()

		'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
		InitializeComponent()

		ml_UpdateControls()
       ' Shared event. The handler is removed in Disposed, or the event would keep this form
       ' alive.
       AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
	End Sub

	Private Sub frmSelectLanguageFromRcFile_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
       'If NOT done you will keep inactive languages in memory 
       RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
	End Sub
#End Region

End Class
