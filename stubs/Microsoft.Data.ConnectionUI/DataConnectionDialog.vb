' Stand-in for the data connection dialog (Microsoft.Data.ConnectionUI): a small dialog that
' edits a connection string. The user picks a data source, which starts the string from its
' pattern, edits the string, and for a file-based source picks the database file with Browse.
Imports System.Collections.ObjectModel
Imports System.Data.Common

Namespace Microsoft.Data.ConnectionUI

    ''' <summary>A kind of database the dialog offers, with the connection string a new one starts from.</summary>
    Public Class DataSource
        Public Sub New(displayName As String, connectionStringPattern As String, fileFilter As String)
            Me.DisplayName = displayName
            Me.ConnectionStringPattern = connectionStringPattern
            Me.FileFilter = fileFilter
        End Sub

        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property ConnectionStringPattern As String
        ''' <summary>The file types of a file-based source (Nothing for a server).</summary>
        Public ReadOnly Property FileFilter As String

        Public Overrides Function ToString() As String
            Return DisplayName
        End Function

        ''' <summary>Adds the usual OLE DB sources: an Access file, a SQL Server, and any other (typed in).</summary>
        Public Shared Sub AddStandardDataSources(dialog As DataConnectionDialog)
            dialog.DataSources.Add(New DataSource("Microsoft Access Database File (OLE DB)", "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=", "Access database (*.mdb;*.accdb)|*.mdb;*.accdb|All files (*.*)|*.*"))
            dialog.DataSources.Add(New DataSource("Microsoft SQL Server (OLE DB)", "Provider=SQLOLEDB;Data Source=(local);Initial Catalog=;Integrated Security=SSPI", Nothing))
            dialog.DataSources.Add(New DataSource("Other (connection string)", "", Nothing))
        End Sub
    End Class

    Public Class DataConnectionDialog
        Inherits Form

        Private ReadOnly mSource As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(12, 28), .Width = 456, .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
        Private ReadOnly mText As New TextBox() With {.Multiline = True, .ScrollBars = ScrollBars.Vertical, .Location = New Point(12, 80), .Size = New Size(456, 90), .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
        Private ReadOnly mBrowse As New Button() With {.Text = "Browse...", .Location = New Point(12, 180), .Width = 90, .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left}
        ''' <summary>
        ''' OK closes the dialog with whatever the box holds and never opens a connection to check
        ''' it. The library's dialog builds the string from property controls for each source and
        ''' offers Test Connection and Advanced buttons, which this stub leaves out.
        ''' </summary>
        Private ReadOnly mOk As New Button() With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(312, 180), .Width = 75, .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
        Private ReadOnly mCancel As New Button() With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(393, 180), .Width = 75, .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}

        Public Sub New()
            Text = "Connection Properties"
            ClientSize = New Size(480, 215)
            MinimizeBox = False
            MaximizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            AcceptButton = mOk
            CancelButton = mCancel
            Controls.Add(New Label() With {.Text = "Data source:", .Location = New Point(12, 9), .AutoSize = True})
            Controls.Add(New Label() With {.Text = "Connection string:", .Location = New Point(12, 61), .AutoSize = True})
            Controls.AddRange(New Control() {mSource, mText, mBrowse, mOk, mCancel})
            AddHandler mSource.SelectedIndexChanged, AddressOf SourceChanged
            AddHandler mBrowse.Click, AddressOf BrowseClicked
        End Sub

        Public ReadOnly Property DataSources As New Collection(Of DataSource)()

        Public Property SelectedDataSource As DataSource
            Get
                Return TryCast(mSource.SelectedItem, DataSource)
            End Get
            Set(value As DataSource)
                FillSources()
                mSource.SelectedItem = value
            End Set
        End Property

        Public Property ConnectionString As String
            Get
                Return mText.Text.Trim()
            End Get
            Set(value As String)
                mText.Text = value
            End Set
        End Property

        ''' <summary>Shows the dialog; OK leaves the edited string in ConnectionString.</summary>
        Public Overloads Shared Function Show(dialog As DataConnectionDialog) As DialogResult
            Return dialog.ShowDialog()
        End Function

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            FillSources()
            If mSource.SelectedIndex < 0 AndAlso mSource.Items.Count > 0 Then mSource.SelectedIndex = 0
            UpdateBrowse()
        End Sub

        Private Sub FillSources()
            If mSource.Items.Count = DataSources.Count Then Return
            mSource.Items.Clear()
            For Each s In DataSources
                mSource.Items.Add(s)
            Next
        End Sub

        Private mLastPattern As String = ""

        Private Sub SourceChanged(sender As Object, e As EventArgs)
            Dim s = SelectedDataSource
            If s Is Nothing Then Return
            ' a string still empty or still the previous pattern starts from the new source's pattern
            If ConnectionString.Length = 0 OrElse ConnectionString = mLastPattern Then ConnectionString = s.ConnectionStringPattern
            mLastPattern = s.ConnectionStringPattern
            UpdateBrowse()
        End Sub

        Private Sub UpdateBrowse()
            Dim s = SelectedDataSource
            mBrowse.Enabled = s IsNot Nothing AndAlso s.FileFilter IsNot Nothing
        End Sub

        Private Sub BrowseClicked(sender As Object, e As EventArgs)
            Using ofd As New OpenFileDialog() With {.Filter = SelectedDataSource.FileFilter, .CheckFileExists = True}
                If ofd.ShowDialog(Me) <> DialogResult.OK Then Return
                Dim b As New DbConnectionStringBuilder()
                Try
                    b.ConnectionString = ConnectionString
                Catch ex As ArgumentException
                    b.ConnectionString = SelectedDataSource.ConnectionStringPattern
                End Try
                If b.ContainsKey("Provider") AndAlso ofd.FileName.EndsWith(".accdb", StringComparison.OrdinalIgnoreCase) Then
                    ' the newer Access file format needs the newer provider
                    b("Provider") = "Microsoft.ACE.OLEDB.12.0"
                End If
                b("Data Source") = ofd.FileName
                ConnectionString = b.ConnectionString
            End Using
        End Sub
    End Class

End Namespace
