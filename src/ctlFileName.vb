''' <summary>
''' A file name box with a browse button. Browsing opens a save or an open file dialog
''' (SaveFileMode) with DialogTitle and Filter, starting at the current name; a name chosen there
''' is put into the box and FileSelectedViaBrowse is raised.
''' </summary>
Friend Class ctlFileName

    Public Event FileSelectedViaBrowse(ByVal sender As Object, ByVal e As EventArgs)

    Private mDialogTitle As String = ""
    Private mFilter As String = ""
    Private mSaveFileMode As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()
    End Sub

    <System.ComponentModel.DefaultValue("")> _
    Public Property FileName() As String
        Get
            Return txtFileName.Text
        End Get
        Set(ByVal Value As String)
            txtFileName.Text = Value
        End Set
    End Property

    <System.ComponentModel.DefaultValue("")> _
    Public Property DialogTitle() As String
        Get
            Return mDialogTitle
        End Get
        Set(ByVal Value As String)
            mDialogTitle = Value
        End Set
    End Property

    <System.ComponentModel.DefaultValue("")> _
    Public Property Filter() As String
        Get
            Return mFilter
        End Get
        Set(ByVal Value As String)
            mFilter = Value
        End Set
    End Property

    <System.ComponentModel.DefaultValue(False)> _
    Public Property SaveFileMode() As Boolean
        Get
            Return mSaveFileMode
        End Get
        Set(ByVal Value As Boolean)
            mSaveFileMode = Value
        End Set
    End Property

    Private Sub btBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btBrowse.Click
        Dim Dlg As FileDialog
        If mSaveFileMode Then
            Dlg = New SaveFileDialog()
        Else
            Dlg = New OpenFileDialog()
        End If
        Using Dlg
            Dlg.Title = mDialogTitle
            Dlg.Filter = mFilter
            Dim Current As String = txtFileName.Text
            If Current.Length > 0 Then
                Try
                    Dim Dir As String = IO.Path.GetDirectoryName(Current)
                    If Dir IsNot Nothing AndAlso IO.Directory.Exists(Dir) Then
                        Dlg.InitialDirectory = Dir
                    End If
                    Dlg.FileName = IO.Path.GetFileName(Current)
                Catch ex As ArgumentException
                    ' A name that is no valid path is ignored as a starting point.
                End Try
            End If
            If Dlg.ShowDialog(Me) = DialogResult.OK Then
                txtFileName.Text = Dlg.FileName
                RaiseEvent FileSelectedViaBrowse(Me, EventArgs.Empty)
            End If
        End Using
    End Sub

End Class
