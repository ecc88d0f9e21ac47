Imports System.Net
Imports System.Net.NetworkInformation
Imports FGGeneral

''' <summary>
''' Ping, ARP and DNS helpers behind the agent's network jobs.
''' </summary>
Module NetworkFunctions

    Public Function PingDevice(ByVal device As String, ByVal timeout As Integer) As PingReplyStatus
        Dim thisStatus As New PingReplyStatus
        Try
            Dim pingTarget As New Ping
            ' Send throws for an unresolvable host, and the Catch turns that into a failed status.
            Dim pingResults As PingReply = pingTarget.Send(device, timeout)
            thisStatus.IPAddress = device
            thisStatus.StatusText = pingResults.Status.ToString
            If pingResults.Status = IPStatus.Success Then
                thisStatus.RTT = pingResults.RoundtripTime
                thisStatus.Status = True
            Else
                thisStatus.Status = False
            End If
            Return thisStatus
        Catch ex As Exception
            thisStatus.Status = False
            thisStatus.StatusText = ex.Message
            Return thisStatus
        End Try
    End Function

    ''' <summary>
    ''' Ping with a TTL, the don't-fragment flag and a payload of MTUSize bytes (0 keeps the
    ''' 32-byte default). IPAddress is the address that answered, a router's when the TTL expired.
    ''' </summary>
    Public Function PingWithOptions(ByVal device As String, ByVal timeout As Integer, ByVal TTL As Integer, ByVal DontFragment As Boolean, ByVal MTUSize As Integer) As PingReplyStatus
        Dim thisStatus As New PingReplyStatus
        Try
            Dim Buffer(If(MTUSize > 0, MTUSize, 32) - 1) As Byte
            Dim pingResults As PingReply = New Ping().Send(device, timeout, Buffer, New PingOptions(TTL, DontFragment))
            thisStatus.Status = pingResults.Status = IPStatus.Success
            thisStatus.StatusText = pingResults.Status.ToString
            thisStatus.RTT = pingResults.RoundtripTime
            thisStatus.Buffer = pingResults.Buffer
            If Not IsNothing(pingResults.Address) Then thisStatus.IPAddress = pingResults.Address.ToString
            If Not IsNothing(pingResults.Options) Then thisStatus.TTL = pingResults.Options.Ttl
            Return thisStatus
        Catch ex As Net.Sockets.SocketException When ex.SocketErrorCode = Net.Sockets.SocketError.MessageSize
            ' Mono throws here where Windows answers PacketTooBig for a don't-fragment packet above the path MTU.
            thisStatus.Status = False
            thisStatus.StatusText = IPStatus.PacketTooBig.ToString
            thisStatus.Buffer = New Byte() {}
            Return thisStatus
        Catch ex As Exception
            thisStatus.Status = False
            thisStatus.StatusText = ex.Message
            Return thisStatus
        End Try
    End Function

    ''' <summary>
    ''' Availability check: Status True when the device answered, ResponseTime the round trip in ms.
    ''' </summary>
    Public Function PingReachability(ByVal device As String, ByVal timeout As Integer, ByVal TTL As Integer) As SNMP_Data
        Dim RetVal As New SNMP_Data
        Dim Reply As PingReplyStatus = PingWithOptions(device, timeout, TTL, False, 0)
        RetVal.Status = Reply.Status
        RetVal.StatusText = Reply.StatusText
        RetVal.ResponseTime = Reply.RTT
        RetVal.Value = Reply.RTT
        Return RetVal
    End Function

    ''' <summary>
    ''' MAC address of a device on the local network by an ARP request (Windows' iphlpapi; the
    ''' request fails, Status False, where that is missing).
    ''' </summary>
    Public Function PingArp(ByVal device As String) As PingReplyStatus
        Dim resStatus As New PingReplyStatus
        Dim sw As New Stopwatch
        Try
            Dim Mac As New PelbeVel.MacClass
            sw.Start()
            Dim macAddr As Byte() = Mac.GetMacAddress(device)
            sw.Stop()
            resStatus.IPAddress = device
            resStatus.RTT = sw.ElapsedMilliseconds
            resStatus.Status = macAddr.Length > 0
            resStatus.MacAddress = Mac.GetMACStringHex(macAddr)
            Return resStatus
        Catch ex As Exception
            resStatus.Status = False
            resStatus.StatusText = ex.Message
            Return resStatus
        End Try
    End Function

    ''' <summary>
    ''' First IPv4 address of a host name, or "" when it does not resolve.
    ''' </summary>
    Public Function GetIPaddressFromDNS(ByVal DNSName As String) As String
        Try
            For Each Address As IPAddress In Dns.GetHostAddresses(DNSName)
                If Address.AddressFamily = Sockets.AddressFamily.InterNetwork Then Return Address.ToString
            Next
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reverse lookup: the host name of an address, or "" when there is none.
    ''' </summary>
    Public Function GetDNSNAme(ByVal IPAddress As String) As String
        Try
            Return Dns.GetHostEntry(IPAddress).HostName
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' IPv4 address of the first network interface that is up.
    ''' </summary>
    Public Function getLocalIPAddress() As String
        Return GetIPAddressFromDefaultNetworkInterface(GetDefaultNetworkInterface())
    End Function

End Module
