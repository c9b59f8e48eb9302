' Stand-in for the MAPI mail helper class (Simple MAPI: hand a message to the mail program, which
' shows it for the user to edit and send). There is no mail program here, so SendMailPopup writes
' the message, with its recipients and attachments, as an .eml file (which mail programs open)
' into a folder and tells the user where it is. The folder is MULTILANG_MAIL_DIR if set, else
' "MultiLang mail" in the temporary folder.
Imports System.IO
Imports System.Net.Mail
Imports System.Windows.Forms

Public Class MAPI

    Private ReadOnly mAttachments As New List(Of String)()
    Private ReadOnly mRecipientsTo As New List(Of String)()

    ''' <summary>The .eml file the last SendMailPopup wrote.</summary>
    Public ReadOnly Property LastMessageFile As String

    Public Function AddAttachment(fileName As String) As Boolean
        If Not File.Exists(fileName) Then Return False
        mAttachments.Add(fileName)
        Return True
    End Function

    Public Function AddRecipientTo(address As String) As Boolean
        mRecipientsTo.Add(address)
        Return True
    End Function

    ''' <summary>Writes the message as an .eml file for the user to send, and says where it is.</summary>
    Public Function SendMailPopup(subject As String, body As String) As Integer
        Dim folder = Environment.GetEnvironmentVariable("MULTILANG_MAIL_DIR")
        If String.IsNullOrEmpty(folder) Then folder = Path.Combine(Path.GetTempPath(), "MultiLang mail")
        Directory.CreateDirectory(folder)

        Using msg As New MailMessage()
            msg.From = New MailAddress("multilang@localhost", Environment.UserName)
            For Each a In mRecipientsTo
                msg.To.Add(a)
            Next
            msg.Subject = subject
            msg.Body = body
            msg.SubjectEncoding = Text.Encoding.UTF8
            msg.BodyEncoding = Text.Encoding.UTF8
            ' opened by a mail program as a message still to be sent
            msg.Headers.Add("X-Unsent", "1")
            For Each f In mAttachments
                ' read now, so the file (e.g. a log still being written) is not held open
                msg.Attachments.Add(New Attachment(New MemoryStream(ReadShared(f)), Path.GetFileName(f)))
            Next
            Dim before As New HashSet(Of String)(Directory.GetFiles(folder, "*.eml"))
            Using smtp As New SmtpClient() With {.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory, .PickupDirectoryLocation = folder}
                smtp.Send(msg)
            End Using
            _LastMessageFile = Directory.GetFiles(folder, "*.eml").Where(Function(f) Not before.Contains(f)).FirstOrDefault()
        End Using

        MessageBox.Show("The message has been saved as" & Environment.NewLine & _LastMessageFile & Environment.NewLine &
                        "Open it with your mail program to send it.", subject, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return 0
    End Function

    Private Shared Function ReadShared(fileName As String) As Byte()
        Using fs As New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
            Using ms As New MemoryStream()
                fs.CopyTo(ms)
                Return ms.ToArray()
            End Using
        End Using
    End Function

End Class
