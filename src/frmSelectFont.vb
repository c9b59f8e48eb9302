''' <summary>
''' Chooses the font and size in which one language's texts are shown; the sample text is drawn
''' in the current choice. Only OK hands the choice back.
''' </summary>
Friend Class frmSelectFont

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' <summary>
    ''' FontName and FontSize are changed only on OK with a font selected; Cancel leaves both as
    ''' passed in.
    ''' </summary>
    Public Function SelectFont(ByVal LanguageName As String, _
                               ByRef FontName As String, _
                               ByRef FontSize As Integer, _
                               ByVal SampleText As String, _
                               ByVal Caption As String) As DialogResult
        lblLanguage.Text = LanguageName
        lblCaption.Text = Caption
        txtSample.Text = SampleText

        cboFont.Items.Clear()
        For Each Family As System.Drawing.FontFamily In System.Drawing.FontFamily.Families
            cboFont.Items.Add(Family.Name)
        Next
        ' A stored font that is not installed is still added, so it stays selectable. With
        ' FontName Nothing, no font is selected and OK returns nothing.
        If FontName IsNot Nothing AndAlso Not cboFont.Items.Contains(FontName) Then
            cboFont.Items.Add(FontName)
        End If
        cboFont.SelectedItem = FontName
        ' NumericUpDown throws on a value outside its range, so FontSize is clamped first: a size
        ' below Minimum becomes Minimum, and one above Maximum becomes Maximum.
        nudSize.Value = Math.Max(nudSize.Minimum, Math.Min(nudSize.Maximum, FontSize))
        ' Called directly because neither the SelectedItem nor the Value assignment raises a
        ' change event when the value is already the same.
        UpdateSample()

        Dim Result As DialogResult = Me.ShowDialog(controlToolWindow)
        If Result = DialogResult.OK AndAlso cboFont.SelectedItem IsNot Nothing Then
            FontName = CStr(cboFont.SelectedItem)
            FontSize = CInt(nudSize.Value)
        End If
        Return Result
    End Function

    Private Sub UpdateSample()
        If cboFont.SelectedItem IsNot Nothing Then
            Try
                txtSample.Font = New System.Drawing.Font(CStr(cboFont.SelectedItem), CSng(nudSize.Value))
            Catch ex As ArgumentException
                ' A family without a regular style keeps the previous sample font.
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The sample is redrawn on every change of the font or the size.
    ''' </summary>
    Private Sub cboFont_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFont.SelectedIndexChanged
        UpdateSample()
    End Sub

    Private Sub nudSize_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudSize.ValueChanged
        UpdateSample()
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(9080, "Select Font")
        lblFont.Text = ml_string(9081, "Font:")
        lblSize.Text = ml_string(9082, "Size:")
        btOK.Text = ml_string(40, "OK")
        btCancel.Text = ml_string(43, "Cancel")
    End Sub

    Private Sub frmSelectFont_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
