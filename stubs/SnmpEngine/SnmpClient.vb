' Part of the SNMP engine shared by the stand-ins for Org.Snmp.Snmp_pp and Lextm.SharpSnmpLib: UDP request/response with timeouts, retries and request ids.
Imports System.Collections.Generic
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>No response came within the timeout and retries.</summary>
Public Class SnmpTimeoutException
    Inherits Exception
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

''' <summary>Sends SNMP requests over UDP and waits for the matching response.</summary>
Public NotInheritable Class SnmpClient

    Private Shared _lastId As Integer = New Random().Next(1, 100000) * 1000

    Private Sub New()
    End Sub

    ''' <summary>A new request id (also used for SNMPv3 message ids).</summary>
    Public Shared Function NextId() As Integer
        Return Interlocked.Increment(_lastId) And &H7FFFFFFF
    End Function

    ''' <summary>Sends an SNMPv1/v2c request and returns the response PDU. Error status is left for the caller to judge.</summary>
    Public Shared Function Request(endpoint As IPEndPoint, version As Integer, community As Byte(), pdu As SnmpPdu, timeout As Integer, retries As Integer) As SnmpPdu
        If pdu.RequestId = 0 Then pdu.RequestId = NextId()
        Dim msg As New CommunityMessage With {.Version = version, .Community = If(community, New Byte() {}), .Pdu = pdu}
        Dim requestId As Integer = pdu.RequestId
        Dim result As Object = Exchange(endpoint, msg.Encode, timeout, retries,
            Function(data As Byte()) As Object
                If CommunityMessage.PeekVersion(data) <> version Then Return Nothing
                Dim resp As CommunityMessage = CommunityMessage.Decode(data)
                If resp.Pdu.RequestId <> requestId Then Return Nothing
                Return resp.Pdu
            End Function)
        Return CType(result, SnmpPdu)
    End Function

    ''' <summary>
    ''' Sends one datagram and waits up to timeout ms for a datagram that accept turns into a result (Nothing = not ours, keep
    ''' waiting); sends it again up to retries more times. Throws SnmpTimeoutException when nothing matched.
    ''' </summary>
    Public Shared Function Exchange(endpoint As IPEndPoint, payload As Byte(), timeout As Integer, retries As Integer, accept As Func(Of Byte(), Object)) As Object
        If timeout <= 0 Then timeout = 1000
        If retries < 0 Then retries = 0
        Using udp As New UdpClient(endpoint.AddressFamily)
            For attempt As Integer = 0 To retries
                udp.Send(payload, payload.Length, endpoint)
                Dim deadline As DateTime = DateTime.UtcNow.AddMilliseconds(timeout)
                Do
                    Dim left As Integer = CInt((deadline - DateTime.UtcNow).TotalMilliseconds)
                    If left <= 0 Then Exit Do
                    If Not udp.Client.Poll(left * 1000, SelectMode.SelectRead) Then Exit Do
                    Dim from As New IPEndPoint(If(endpoint.AddressFamily = AddressFamily.InterNetworkV6, IPAddress.IPv6Any, IPAddress.Any), 0)
                    Dim data As Byte()
                    Try
                        data = udp.Receive(from)
                    Catch ex As SocketException
                        ' An ICMP port-unreachable shows up here on some systems: treat it as no answer yet.
                        Continue Do
                    End Try
                    Dim result As Object = Nothing
                    Try
                        result = accept(data)
                    Catch ex As SnmpDecodeException
                        result = Nothing
                    End Try
                    If result IsNot Nothing Then Return result
                Loop
            Next
        End Using
        Throw New SnmpTimeoutException("Request to " & endpoint.ToString & " timed out")
    End Function

    ''' <summary>Host name or address text to an endpoint; a name resolves to its first IPv4 address, or IPv6 when preferIPv6.</summary>
    Public Shared Function ResolveEndpoint(host As String, port As Integer, Optional preferIPv6 As Boolean = False) As IPEndPoint
        Dim addr As IPAddress = Nothing
        If Not IPAddress.TryParse(host, addr) Then
            addr = Nothing
            Dim family As AddressFamily = If(preferIPv6, AddressFamily.InterNetworkV6, AddressFamily.InterNetwork)
            For Each a As IPAddress In Dns.GetHostAddresses(host)
                If a.AddressFamily = family Then addr = a : Exit For
            Next
            If addr Is Nothing Then addr = Dns.GetHostAddresses(host)(0)
        End If
        Return New IPEndPoint(addr, port)
    End Function
End Class
