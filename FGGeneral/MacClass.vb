Namespace Global.PelbeVel

    ''' <summary>
    ''' MAC address of a host on the local network, asked with an ARP request (iphlpapi.dll, Windows).
    ''' </summary>
    <Serializable>
    Public Class MacClass

        Private Declare Function SendARP Lib "iphlpapi.dll" (ByVal DestIP As UInteger, ByVal SrcIP As UInteger, ByVal pMacAddr() As Byte, ByRef PhyAddrLen As Integer) As Integer

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Returns the MAC bytes of IPAddress, or an empty array when the host did not answer.
        ''' </summary>
        Public Function GetMacAddress(ByVal IPAddress As String) As Byte()
            Dim macAddr(5) As Byte
            Dim macAddrLen As Integer = macAddr.Length
            Dim remoteIP As System.Net.IPAddress = System.Net.IPAddress.Parse(IPAddress)

            If SendARP(CUInt(remoteIP.Address), 0, macAddr, macAddrLen) <> 0 Then macAddrLen = 0
            ReDim Preserve macAddr(macAddrLen - 1)
            Return macAddr
        End Function

        ''' <summary>
        ''' MAC bytes as upper-case hex pairs joined by ":", such as "00:1A:2B:3C:4D:5E".
        ''' </summary>
        Public Function GetMACStringHex(ByVal MacAddress As Byte()) As String
            If MacAddress Is Nothing Then Return ""
            Return BitConverter.ToString(MacAddress).Replace("-", ":")
        End Function
    End Class
End Namespace
