' Part of the SNMP engine shared by the stand-ins for Org.Snmp.Snmp_pp and Lextm.SharpSnmpLib: varbinds, PDUs and community messages.
Imports System.Collections.Generic

''' <summary>One variable binding as it travels: the OID and the value's BER tag and content.</summary>
Public Class VarBind
    Public Oid As UInteger()
    Public Tag As Byte = BerTag.Null
    Public Data As Byte() = New Byte() {}

    Public Sub New()
    End Sub

    Public Sub New(oid As UInteger(), tag As Byte, data As Byte())
        Me.Oid = oid
        Me.Tag = tag
        Me.Data = If(data, New Byte() {})
    End Sub

    Public Function Encode() As Byte()
        Return Ber.Sequence(BerTag.Sequence, Ber.Tlv(BerTag.ObjectIdentifier, Ber.OidContent(Oid)), Ber.Tlv(Tag, Data))
    End Function

    Public Shared Function Decode(item As BerItem) As VarBind
        Dim parts As List(Of BerItem) = item.Children
        If parts.Count < 2 OrElse parts(0).Tag <> BerTag.ObjectIdentifier Then Throw New SnmpDecodeException("bad varbind")
        Return New VarBind(Ber.DecodeOid(parts(0).Content), parts(1).Tag, parts(1).Content)
    End Function
End Class

''' <summary>An SNMP PDU. For GetBulk, ErrorStatus holds non-repeaters and ErrorIndex max-repetitions.</summary>
Public Class SnmpPdu
    Public Type As Byte = BerTag.GetRequest
    Public RequestId As Integer
    Public ErrorStatus As Integer
    Public ErrorIndex As Integer
    Public VarBinds As New List(Of VarBind)

    Public Sub New()
    End Sub

    Public Sub New(type As Byte, varBinds As IEnumerable(Of VarBind))
        Me.Type = type
        If varBinds IsNot Nothing Then Me.VarBinds.AddRange(varBinds)
    End Sub

    Public Function Encode() As Byte()
        Dim list As New List(Of Byte())
        For Each vb As VarBind In VarBinds
            list.Add(vb.Encode)
        Next
        Return Ber.Sequence(Type, Ber.EncodeInteger(RequestId), Ber.EncodeInteger(ErrorStatus), Ber.EncodeInteger(ErrorIndex),
                            Ber.Sequence(BerTag.Sequence, list.ToArray))
    End Function

    Public Shared Function Decode(item As BerItem) As SnmpPdu
        Dim parts As List(Of BerItem) = item.Children
        If parts.Count < 4 Then Throw New SnmpDecodeException("bad PDU")
        Dim pdu As New SnmpPdu
        pdu.Type = item.Tag
        pdu.RequestId = CInt(Ber.DecodeInteger(parts(0).Content))
        pdu.ErrorStatus = CInt(Ber.DecodeInteger(parts(1).Content))
        pdu.ErrorIndex = CInt(Ber.DecodeInteger(parts(2).Content))
        For Each vbItem As BerItem In parts(3).Children
            pdu.VarBinds.Add(VarBind.Decode(vbItem))
        Next
        Return pdu
    End Function
End Class

''' <summary>An SNMPv1 or v2c message: version (0 = v1, 1 = v2c), community and PDU.</summary>
Public Class CommunityMessage
    Public Version As Integer
    Public Community As Byte()
    Public Pdu As SnmpPdu

    Public Function Encode() As Byte()
        Return Ber.Sequence(BerTag.Sequence, Ber.EncodeInteger(Version), Ber.EncodeOctetString(Community), Pdu.Encode)
    End Function

    Public Shared Function Decode(data As Byte()) As CommunityMessage
        Dim top As BerItem = BerItem.Read(data, 0)
        Dim parts As List(Of BerItem) = top.Children
        If parts.Count < 3 Then Throw New SnmpDecodeException("bad message")
        Dim msg As New CommunityMessage
        msg.Version = CInt(Ber.DecodeInteger(parts(0).Content))
        msg.Community = parts(1).Content
        msg.Pdu = SnmpPdu.Decode(parts(2))
        Return msg
    End Function

    ''' <summary>The version field of any SNMP message (3 for v3), or -1 when it cannot be read.</summary>
    Public Shared Function PeekVersion(data As Byte()) As Integer
        Try
            Dim top As BerItem = BerItem.Read(data, 0)
            Dim first As BerItem = BerItem.Read(top.Content, 0)
            Return CInt(Ber.DecodeInteger(first.Content))
        Catch ex As Exception
            Return -1
        End Try
    End Function
End Class
