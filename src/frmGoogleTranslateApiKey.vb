''' <summary>
''' Dialog that explains the paid translation service and collects an API key: ShowGoogleApiInfo
''' shows it modally over the tool window and, only when OK is chosen, stores the key and the
''' don't-show-again choice in the general settings and saves them. Label texts come from localized
''' strings, set once at construction and again on each runtime language change; the handler is
''' detached when the form is disposed.
''' </summary>
Friend Class frmGoogleTranslateApiKey
    Private Response As DialogResult
    Public Function ShowGoogleApiInfo() As DialogResult
        Response = System.Windows.Forms.DialogResult.Cancel
        Response = Me.ShowDialog(controlToolWindow)
        If Response = System.Windows.Forms.DialogResult.OK Then
            GeneralSettings.GoogleApiKey = Me.txtGoogleApiKey.Text
            ' The setting is stored inverted: checking the box turns the info display off.
            GeneralSettings.ShowGoogleTranslatorInfo = Not Me.cbDontShowAgain.Checked
            GeneralSettings.SaveSettingsToStorage()
        End If

        Return Response
    End Function

    Private Sub linkGoogleApi_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkGoogleApi.LinkClicked
        ' Marks the link visited before opening the pricing page with the shell's default handler.
        linkGoogleApi.LinkVisited = True
        System.Diagnostics.Process.Start("http://code.google.com/apis/language/translate/v2/pricing.html")
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        Me.btCancel.Text = MLString.ml_string(43, "Cancel")
        Me.btOK.Text = MLString.ml_string(40, "OK")

        Me.cbDontShowAgain.Text = MLString.ml_string(3829, "Don't show again")
        Me.lblInfo1.Text = MLString.ml_string(1722, "Google Online Translation is now available as a paid service.")
        Me.lblInfo2.Text = MLString.ml_string(1727, "Multi-Language for Visual Studio contains its own key for the Google Translator, but this key is restricted with a daily quota. The quota applies to all users.")
        Me.lblInfo3.Text = MLString.ml_string(1728, "The daily quota may be changed or set to zero at any time, without notice.")
        Me.lblInfo4.Text = MLString.ml_string(1723, "To use this service without restrictions, you must obtain your own API key and pay for the service. The price (as of November 2011) is 20 US dollars per million characters. You can obtain more information under:")
        Me.lblInfo5.Text = MLString.ml_string(1725, "To obtain an API key you will have to:")
        Me.lblInfo6.Text = MLString.ml_string(1726, "Enter your API key here:")
        Me.lblMicrosoftTranslator.Text = MLString.ml_string(1729, "Note")
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        ' Hooked after the first update so later language switches relabel the open form; the
        ' matching RemoveHandler in the Disposed handler keeps the shared event from holding the
        ' form alive.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub frmGoogleTranslateApiKey_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub
End Class
