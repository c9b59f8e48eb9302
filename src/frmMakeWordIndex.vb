''' <summary>
''' Builds the word index of the global database (translation memory) again: every stored text is
''' split into its words under the neutral language of its language. Shown when an upgrade added
''' the word tables, and from the global database window.
''' </summary>
Public Class frmMakeWordIndex

    Private mCancel As Boolean
    Private mRunning As Boolean

    Private Sub frmMakeWordIndex_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = ml_string(3960, "Word index")
        lblInfo.Text = ml_string(3961, "The word index of the global database is used to find similar texts. Building it may take a while.")
        btnStart.Text = ml_string(3962, "Start")
        btnClose.Text = ml_string(3963, "Close")
    End Sub

    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        btnStart.Enabled = False
        mCancel = False
        mRunning = True
        Try
            Dim Count As Integer = MakeWordIndex(gdb, Sub(Done, Total)
                                                          pbProgress.Maximum = Math.Max(Total, 1)
                                                          pbProgress.Value = Done
                                                          Application.DoEvents()
                                                      End Sub)
            lblInfo.Text = String.Format(ml_string(3964, "{0} texts indexed."), Count)
        Catch ex As Exception
            Dim frm As New frmError
            frm.ShowError(ex, "Error building the word index")
        Finally
            mRunning = False
            btnClose.Text = ml_string(3963, "Close")
        End Try
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        If mRunning Then
            mCancel = True
            DialogResult = DialogResult.None
        End If
    End Sub

    ''' <summary>
    ''' Indexes every text of the global database; Progress is told after each one. Returns the
    ''' number of texts indexed.
    ''' </summary>
    Friend Function MakeWordIndex(Db As IGlobalDatabase, Progress As Action(Of Integer, Integer)) As Integer
        Dim Cultures As New Dictionary(Of Integer, Globalization.CultureInfo)
        Dim Neutral As New Dictionary(Of Integer, Integer)
        For Each lr As IGdbLanguagesRow In Db.Languages
            Neutral(lr.LanguageID) = lr.NeutralID
            Try
                Cultures(lr.LanguageID) = New Globalization.CultureInfo(lr.IetfLanguageTag)
            Catch ex As ArgumentException
                Cultures(lr.LanguageID) = Nothing
            End Try
        Next
        Db.GeneralTexts_Fill()
        Dim Texts As New List(Of IGdbGeneralTextsRow)
        For i As Integer = 0 To Db.GeneralTexts.Count - 1
            Texts.Add(Db.GeneralTexts(i))
        Next
        Dim Done As Integer = 0
        For Each tr As IGdbGeneralTextsRow In Texts
            If mCancel Then Exit For
            If Neutral.ContainsKey(tr.LanguageID) Then
                Db.AddWordIndex(tr.LanguageText, Neutral(tr.LanguageID), Cultures(tr.LanguageID), tr.TextID)
            End If
            Done += 1
            If Progress IsNot Nothing Then Progress(Done, Texts.Count)
        Next
        Db.GeneralTexts.Clear()
        Return Done
    End Function

End Class
