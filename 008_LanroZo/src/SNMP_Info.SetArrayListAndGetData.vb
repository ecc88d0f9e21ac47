Imports FGGeneral
Imports Org.Snmp

Partial Public Class SNMP_Info

    ''' <summary>
    ''' Sends every entry of SNMPValues in one Set PDU through SNMPSetArray, with the credential's
    ''' write community and SNMP version. The request uses SNMPSetArray's timeout; Timeout is kept
    ''' for the callers' form.
    ''' </summary>
    Public Function SNMPSetArrayList(ByVal IPAddress As String, ByVal SNMPValues As List(Of SNMP_Data_Value), ByVal Cred As DeviceCredential, ByVal Timeout As Integer) As SNMP_Data
        Return SNMPSetArray(IPAddress, Cred.CommunityWrite, Cred.ProtocolVersion, New ArrayList(SNMPValues))
    End Function

    ''' <summary>
    ''' Reads one OID like SNMPGet, but returns the value typed: integers as Integer, counters,
    ''' gauges and time ticks as Long, octet strings as text with their bytes in Raw, anything else
    ''' as text. DataType is the name of the value's .NET type ("Int32", "Int64", "String"). A
    ''' timeout, an error status or a missing value returns Nothing.
    ''' </summary>
    Public Function SNMPGetData(ByVal ipaddress As String, ByVal readcommunity As String, ByVal version As Integer, ByVal OID As String, Optional ByVal Timeout As Integer = 5000) As SNMP_Walk_Data
        Try
            Dim _Snmp As New Snmp_pp.Snmp(False)
            Dim destAddress As New Snmp_pp.UdpAddress(ipaddress)
            Dim SnmpVer As Snmp_pp.SnmpVersion
            If version = 1 Then
                SnmpVer = Snmp_pp.SnmpVersion.ver1
            ElseIf version = 2 Then
                SnmpVer = Snmp_pp.SnmpVersion.ver2
            End If
            Dim Target As New Snmp_pp.CTarget(destAddress, SnmpVer, readcommunity, "", 3, Timeout)
            Dim oPdu As New Snmp_pp.Pdu(Snmp_pp.PduType.pGetRequest, New Snmp_pp.Oid(OID))
            Dim Vb1 As Snmp_pp.Vb = _Snmp.Invoke(oPdu, Target).Vbs(0)
            _Snmp.Dispose()

            Dim result As New SNMP_Walk_Data
            result.OID = Vb1.Oid.ToString
            Dim smis As Snmp_pp.SnmpSyntax = Vb1.Value
            Select Case smis.SmiSyntax
                Case Snmp_pp.SmiSyntax.SMI_INTEGER32
                    result.Value = CInt(smis.ToString)
                Case Snmp_pp.SmiSyntax.SMI_COUNTER32, Snmp_pp.SmiSyntax.SMI_GAUGE32, Snmp_pp.SmiSyntax.SMI_TIMETICKS
                    result.Value = CType(smis, Snmp_pp.SnmpUInt32).ValueAsInt64
                Case Snmp_pp.SmiSyntax.SMI_COUNTER64
                    result.Value = CLng(smis.ToString)
                Case Snmp_pp.SmiSyntax.SMI_OCTETSTRING
                    result.Value = smis.ToString
                    result.Raw = CType(smis, Snmp_pp.OctetStr).Bytes
                Case Snmp_pp.SmiSyntax.SMI_NULL, Snmp_pp.SmiSyntax.SNMP_SYNTAX_NOSUCHOBJECT, Snmp_pp.SmiSyntax.SNMP_SYNTAX_NOSUCHINSTANCE, Snmp_pp.SmiSyntax.SMI_ENDOFMIBVIEW
                    Return Nothing
                Case Else
                    result.Value = smis.ToString
            End Select
            result.DataType = result.Value.GetType.Name
            Return result
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
