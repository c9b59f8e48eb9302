Option Explicit On
Imports System.Net, System.Net.Sockets
Imports System.Threading
Module modUDP
    ''' <summary>
    ''' Each datagram is the fields joined with this character, and the receiver splits on it.
    ''' </summary>
    Private Const aclPDU_PARAM_SEPARATOR As Char = "|"c
    ' aclPDU_COMMAND_CODES
    Private Const aclPDU_COMMAND_REQUEST_LOGOFF As String = "LOGOFF"
    Private Const aclPDU_COMMAND_REQUEST_UPDATE As String = "REQUEST_UPDATE"
    Private Const aclPDU_COMMAND_REPLY_UPDATE As String = "REPLY_UPDATE"
    ''' <summary>
    ''' These are field positions within a datagram, so a datagram needs at least five fields to be
    ''' handled.
    ''' </summary>
    Private Enum enumParts
        epCOMMAND
        epLOGON_DATE
        epLOGON_TIME
        epLICENSE_KEY
        epHOST_NAME
    End Enum

    ''' <summary>
    ''' Holds one entry per sending IP address that carried this license key. The listener thread
    ''' fills it, and the timer compares its count with the license count.
    ''' </summary>
    Public LoggedOnUsers As System.ComponentModel.BindingList(Of clsLoggedOnUser)
    Private m_Client As UdpClient
    Private m_Port As Integer
    Private m_MyLogonDate As String
    Private m_MyLogonTime As String
    Private m_Timer As System.Threading.Timer
    Private m_szHostName As String
    Private m_GroupAddress As System.Net.IPAddress
    Private m_LocalHost As System.Net.IPHostEntry
    Private m_RemoteEP As System.Net.IPEndPoint
    Private Delimiters As Char() = New Char() {aclPDU_PARAM_SEPARATOR}
    ''' <summary>
    ''' Records this instance's logon date, time and host entry, then starts a fresh user list. The
    ''' first time, it also binds a UDP client to the port, joins the multicast group and starts the
    ''' listener thread. Each call then announces itself with REQUEST_UPDATE and arms a timer that
    ''' checks the user count once after 5 seconds, which gives peers time to reply. Any exception,
    ''' such as the port being in use, is swallowed.
    ''' </summary>
    Friend Sub InitializeAndLogOn(Optional ByVal Port As Integer = 1261)
        Dim Listener As Thread
        m_Port = Port
        m_MyLogonDate = Now.ToShortDateString
        m_MyLogonTime = Now.ToShortTimeString
        m_szHostName = Dns.GetHostName()
        m_LocalHost = Dns.GetHostEntry(m_szHostName)
        ' The list is replaced on each call, so earlier entries are dropped and incoming datagrams
        ' fill it again.
        LoggedOnUsers = New System.ComponentModel.BindingList(Of clsLoggedOnUser)
        Try
            ' A later call reuses the existing client and listener rather than binding the port
            ' again.
            If m_Client Is Nothing Then
                m_Client = New System.Net.Sockets.UdpClient(Port)
                m_GroupAddress = System.Net.IPAddress.Parse("224.0.0.1")
                m_Client.JoinMulticastGroup(m_GroupAddress)
                ' Every send goes to the group address on the same port, so every member listening
                ' there receives it, this instance included.
                m_RemoteEP = New System.Net.IPEndPoint(m_GroupAddress, m_Port)
                Listener = New Thread(AddressOf ListenerThreadMain)
                Listener.Start()
            End If
            SendData(aclPDU_COMMAND_REQUEST_UPDATE, _
                     m_MyLogonDate, _
                     m_MyLogonTime, _
                     AddInSettings.LicenseKey, _
                     m_LocalHost.HostName)
            ' The due time is 5000 ms and the period is infinite, so TimerMethod runs only once.
            m_Timer = New System.Threading.Timer(New TimerCallback(AddressOf TimerMethod), Nothing, 5000, Timeout.Infinite)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Closing the client makes the listener's blocking Receive throw, and that ends the listener
    ''' thread through its Catch.
    ''' </summary>
    Friend Sub TerminateAndLogOff()
        If m_Client IsNot Nothing Then
            m_Client.Close()
            m_Client = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Joins the fields with "|" and sends them as ASCII to the group endpoint. For example, the
    ''' fields ("REQUEST_UPDATE", date, time, key, host) go out as
    ''' "REQUEST_UPDATE|date|time|key|host", and any non-ASCII character is encoded as "?".
    ''' </summary>
    Private Sub SendData(ByVal ParamArray strParts() As String)
        Dim Buf As String = String.Join(aclPDU_PARAM_SEPARATOR, strParts)
        Dim ByteBuf() As Byte
        Dim ByteCount As Integer
        ' ReDim gives Length + 1 bytes, so ByteCount is what limits the send to the bytes actually
        ' encoded.
        ReDim ByteBuf(Buf.Length)
        ByteCount = System.Text.Encoding.ASCII.GetBytes(Buf.ToCharArray(), 0, Buf.Length, ByteBuf, 0)
        m_Client.Send(ByteBuf, ByteCount, m_RemoteEP)
    End Sub
    ''' <summary>
    ''' Loops until Receive throws. LOGOFF removes the sender. REPLY_UPDATE adds or refreshes the
    ''' sender. REQUEST_UPDATE does the same and then answers with REPLY_UPDATE, so the newly
    ''' started instance learns of this one.
    ''' </summary>
    Private Sub ListenerThreadMain()
        Try
            Dim ASCIIEnc As Text.Encoding = Text.Encoding.ASCII
            Dim TextBuf As String
            Dim parts() As String
            Dim ReceivedData() As Byte
            Dim User As clsLoggedOnUser
            Do
                Dim SendingEndPoint As System.Net.IPEndPoint = Nothing
                ReceivedData = m_Client.Receive(SendingEndPoint)
                TextBuf = ASCIIEnc.GetString(ReceivedData)
                parts = TextBuf.Split(Delimiters)
                ' Index 4 (epHOST_NAME) must exist, and the license key must match this
                ' instance's. Shorter datagrams and datagrams from other keys are ignored.
                If parts.Length > CInt(enumParts.epHOST_NAME) AndAlso parts(CInt(enumParts.epLICENSE_KEY)) = AddInSettings.LicenseKey Then
                    Select Case parts(CInt(enumParts.epCOMMAND))
                        Case aclPDU_COMMAND_REQUEST_LOGOFF
                            ' Users are keyed by the sender's IP address, not by the host name in
                            ' the datagram, so two instances on one machine share one entry.
                            RemoveUser(SendingEndPoint.Address.ToString)
                        Case aclPDU_COMMAND_REPLY_UPDATE
                            User = AddUser(SendingEndPoint.Address.ToString)
                            User.LogOnDate = parts(CInt(enumParts.epLOGON_DATE))
                            User.LogOnTime = parts(CInt(enumParts.epLOGON_TIME))
                            User.HostName = parts(CInt(enumParts.epHOST_NAME))
                        Case aclPDU_COMMAND_REQUEST_UPDATE
                            User = AddUser(SendingEndPoint.Address.ToString)
                            User.LogOnDate = parts(CInt(enumParts.epLOGON_DATE))
                            User.LogOnTime = parts(CInt(enumParts.epLOGON_TIME))
                            User.HostName = parts(CInt(enumParts.epHOST_NAME))
                            Dim IsSelf As Boolean = False
                            Dim SendingAddr As System.Net.IPAddress
                            ' Our own looped-back announcement is recognised by comparing the
                            ' sender with every address of this host, and it is not answered. The
                            ' entry added above still stands, so this instance counts itself.
                            For Each SendingAddr In m_LocalHost.AddressList
                                If SendingAddr.Equals(SendingEndPoint.Address) Then
                                    IsSelf = True
                                    Exit For
                                End If
                            Next
                            If Not IsSelf Then
                                SendData(aclPDU_COMMAND_REPLY_UPDATE, _
                                         m_MyLogonDate, _
                                         m_MyLogonTime, _
                                         AddInSettings.LicenseKey, _
                                         m_LocalHost.HostName)
                            End If
                    End Select
                End If

            Loop
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs on a thread-pool thread. If more distinct addresses were seen than mLicenseCount, it
    ''' shows a warning and sets IsLicensed to False. For example, with mLicenseCount = 1 and two
    ''' entries (self and one peer), the singular " license" text is used and the count shown is 2.
    ''' </summary>
    Private Sub TimerMethod(ByVal state As Object)
        Try

            If LoggedOnUsers.Count > mLicenseCount Then
                clsMessage.ShowMessage( _
                    MLString.ml_string(349, "You have ") & CStr(mLicenseCount) & _
                       If(mLicenseCount = 1, MLString.ml_string(298, " license"), MLString.ml_string(881, " licenses")) & _
                       MLString.ml_string(350, " for Multi-Language for Visual Studio.") & vbNewLine & _
                       String.Format(MLString.ml_string(883, "{0} concurrent users have been detected."), LoggedOnUsers.Count), _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Exclamation, _
                    MessageBoxDefaultButton.Button1)
                IsLicensed = False
            End If
        Catch ex As Exception
            ' An exception while checking or showing the message is reported through the error
            ' form, not lost.
            Dim F As New frmError
            F.ShowError(ex, "Unhandled error")
        End Try
    End Sub
    ''' <summary>
    ''' Does a linear search using exact, case-sensitive string equality on the address text, and
    ''' returns Nothing when no entry matches.
    ''' </summary>
    Private Function FindUser(ByVal strIPAddr As String) As clsLoggedOnUser
        For Each User In LoggedOnUsers
            If User.IpAddress.Equals(strIPAddr) Then Return User
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the existing entry or appends a new one, so repeated datagrams from one address
    ''' never create duplicates.
    ''' </summary>
    Private Function AddUser(ByVal strIPAddr As String) As clsLoggedOnUser
        Dim User As clsLoggedOnUser = FindUser(strIPAddr)
        If User Is Nothing Then
            User = New clsLoggedOnUser
            User.IpAddress = strIPAddr
            LoggedOnUsers.Add(User)
        End If
        Return User
    End Function

    Private Sub RemoveUser(ByVal strIPAddr As String)
        Dim User As clsLoggedOnUser = FindUser(strIPAddr)
        If User IsNot Nothing Then LoggedOnUsers.Remove(User)
    End Sub
End Module
''' <summary>
''' Holds one peer, with every value kept as the received text; the date and time are in the
''' sender's short format.
''' </summary>
Friend Class clsLoggedOnUser
    Private mIpAddress As String
    Private mLogOnDate As String
    Private mLogOnTime As String
    Private mHostName As String

    Public Property IpAddress() As String
        Get
            Return mIpAddress
        End Get
        Set(ByVal Value As String)
            mIpAddress = Value
        End Set
    End Property

    Public Property LogOnDate() As String
        Get
            Return mLogOnDate
        End Get
        Set(ByVal Value As String)
            mLogOnDate = Value
        End Set
    End Property

    Public Property LogOnTime() As String
        Get
            Return mLogOnTime
        End Get
        Set(ByVal Value As String)
            mLogOnTime = Value
        End Set
    End Property

    Public Property HostName() As String
        Get
            Return mHostName
        End Get
        Set(ByVal Value As String)
            mHostName = Value
        End Set
    End Property
End Class
