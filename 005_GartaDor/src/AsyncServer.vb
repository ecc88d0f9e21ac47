Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Globalization
Imports FGGeneral

''' <summary>
''' UDP syslog receiver on one address and port ("Any" for all addresses). Each datagram becomes a
''' SyslogPacket, raised through SyslogReceived on the socket's I/O thread, one at a time, when
''' Startup.AllowedIP holds its sender or IPAddress.Any.
''' </summary>
Public Class AsyncServer
    Private mUdpClient As UdpClient
    Private mBindingAddress As IPAddress
    Private mSyslogPort As Integer
    Private mUUID As String = Guid.NewGuid.ToString
    Private mSyslogStatus As SyslogServerStatus = SyslogServerStatus.Stopped

    Event SyslogReceived(ByVal SyslogData As SyslogPacket)
    Event AsyncServerError(ByVal SubRoutine As String, ByVal Message As String)

    Public Sub New(ByVal IPBinding As String, ByVal PortBinding As Integer)
        If String.IsNullOrEmpty(IPBinding) OrElse LCase(IPBinding) = "any" Then
            mBindingAddress = IPAddress.Any
        Else
            mBindingAddress = IPAddress.Parse(IPBinding)
        End If
        mSyslogPort = PortBinding
    End Sub

    ReadOnly Property SyslogPort As Integer
        Get
            Return mSyslogPort
        End Get
    End Property

    ReadOnly Property BindingAddress As IPAddress
        Get
            Return mBindingAddress
        End Get
    End Property

    ReadOnly Property UUID As String
        Get
            Return mUUID
        End Get
    End Property

    ReadOnly Property SyslogStatus As SyslogServerStatus
        Get
            Return mSyslogStatus
        End Get
    End Property

    ''' <summary>
    ''' Binds the socket and starts receiving. True when running, also when it already was.
    ''' </summary>
    Public Function Start() As Boolean
        Try
            If mSyslogStatus = SyslogServerStatus.Running Then Return True
            mUdpClient = New UdpClient(New IPEndPoint(mBindingAddress, mSyslogPort))
            mSyslogStatus = SyslogServerStatus.Running
            mUdpClient.BeginReceive(AddressOf ReceiveCallback, mUdpClient)
            Return True
        Catch ex As Exception
            mSyslogStatus = SyslogServerStatus.Error
            RaiseEvent AsyncServerError("Start", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Closes the socket; Start binds it again.
    ''' </summary>
    Public Function StopSyslogServer() As Boolean
        Try
            mSyslogStatus = SyslogServerStatus.Stopped
            If Not IsNothing(mUdpClient) Then
                mUdpClient.Close()
                mUdpClient = Nothing
            End If
            Return True
        Catch ex As Exception
            RaiseEvent AsyncServerError("StopSyslogServer", ex.Message)
            Return False
        End Try
    End Function

    Private Sub ReceiveCallback(ByVal ar As IAsyncResult)
        Dim Client As UdpClient = ar.AsyncState
        Dim Sender As New IPEndPoint(IPAddress.Any, 0)
        Dim Data As Byte() = Nothing
        Try
            Data = Client.EndReceive(ar, Sender)
        Catch ex As Exception
            ' A closed socket ends its pending receive with an exception: that is the stop.
            If mSyslogStatus <> SyslogServerStatus.Running OrElse Not Client Is mUdpClient Then Exit Sub
            RaiseEvent AsyncServerError("ReceiveCallback", ex.Message)
        End Try
        Try
            If Not IsNothing(Data) AndAlso Data.Length > 0 AndAlso (AllowedIP.Contains(IPAddress.Any) OrElse AllowedIP.Contains(Sender.Address)) Then
                RaiseEvent SyslogReceived(ParseSyslogPacket(Sender.Address.ToString, Data, Date.Now))
            End If
        Catch ex As Exception
            RaiseEvent AsyncServerError("SyslogReceived", ex.Message)
        End Try
        Try
            If mSyslogStatus = SyslogServerStatus.Running AndAlso Client Is mUdpClient Then
                Client.BeginReceive(AddressOf ReceiveCallback, Client)
            End If
        Catch ex As Exception
            mSyslogStatus = SyslogServerStatus.Error
            RaiseEvent AsyncServerError("ReceiveCallback", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads "&lt;PRI&gt;" (facility = PRI \ 8, severity = PRI mod 8; 13, user.notice, when it is
    ''' missing as RFC 3164 says) and the time stamp of an RFC 5424 ("&lt;13&gt;1 2024-05-01T10:00:00Z
    ''' ...") or RFC 3164 ("&lt;13&gt;May  1 10:00:00 ...") header; Received when there is none.
    ''' The message is everything after the PRI.
    ''' </summary>
    Public Shared Function ParseSyslogPacket(ByVal SenderIP As String, ByVal Data As Byte(), ByVal Received As Date) As SyslogPacket
        Dim Packet As New SyslogPacket
        Dim Text As String = Encoding.UTF8.GetString(Data).TrimEnd(ChrW(0), vbCr, vbLf)
        Dim Pri As Integer = 13
        Dim PriEnd As Integer = Text.IndexOf(">")
        If Text.StartsWith("<") AndAlso PriEnd > 1 AndAlso PriEnd <= 4 AndAlso Integer.TryParse(Text.Substring(1, PriEnd - 1), Pri) Then
            Text = Text.Substring(PriEnd + 1)
        Else
            Pri = 13
        End If
        Packet.IPAddress = SenderIP
        Packet.Facility = Pri \ 8
        Packet.Severity = Pri Mod 8
        Packet.Message = Text
        Packet.Date = Received

        Dim Stamp As DateTimeOffset
        Dim Parts As String() = Text.Split(New Char() {" "c}, 3)
        If Parts.Length > 2 AndAlso Parts(0) = "1" AndAlso DateTimeOffset.TryParse(Parts(1), CultureInfo.InvariantCulture, DateTimeStyles.None, Stamp) Then
            Packet.Date = Stamp.LocalDateTime
        ElseIf Text.Length >= 15 Then
            Dim Local As Date
            If Date.TryParseExact(Text.Substring(0, 15), "MMM d HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, Local) Then
                Packet.Date = Local
            End If
        End If
        Return Packet
    End Function
End Class
