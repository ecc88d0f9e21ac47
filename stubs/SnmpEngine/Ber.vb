' Part of the SNMP engine shared by the stand-ins for Org.Snmp.Snmp_pp and Lextm.SharpSnmpLib: BER encoding and decoding.
Imports System.Collections.Generic
Imports System.IO

''' <summary>BER tags used by SNMP.</summary>
Public NotInheritable Class BerTag
    Public Const [Integer] As Byte = &H2
    Public Const Bits As Byte = &H3
    Public Const OctetString As Byte = &H4
    Public Const Null As Byte = &H5
    Public Const ObjectIdentifier As Byte = &H6
    Public Const Sequence As Byte = &H30
    Public Const IpAddress As Byte = &H40
    Public Const Counter32 As Byte = &H41
    Public Const Gauge32 As Byte = &H42
    Public Const TimeTicks As Byte = &H43
    Public Const Opaque As Byte = &H44
    Public Const NsapAddress As Byte = &H45
    Public Const Counter64 As Byte = &H46
    Public Const UInteger32 As Byte = &H47
    Public Const NoSuchObject As Byte = &H80
    Public Const NoSuchInstance As Byte = &H81
    Public Const EndOfMibView As Byte = &H82
    Public Const GetRequest As Byte = &HA0
    Public Const GetNextRequest As Byte = &HA1
    Public Const Response As Byte = &HA2
    Public Const SetRequest As Byte = &HA3
    Public Const TrapV1 As Byte = &HA4
    Public Const GetBulkRequest As Byte = &HA5
    Public Const InformRequest As Byte = &HA6
    Public Const TrapV2 As Byte = &HA7
    Public Const Report As Byte = &HA8
End Class

''' <summary>Encoding and decoding of BER type-length-value items.</summary>
Public NotInheritable Class Ber

    Private Sub New()
    End Sub

    Public Shared Function EncodeLength(length As Integer) As Byte()
        If length < &H80 Then Return New Byte() {CByte(length)}
        Dim bytes As New List(Of Byte)
        Dim l As Integer = length
        While l > 0
            bytes.Insert(0, CByte(l And &HFF))
            l = l >> 8
        End While
        bytes.Insert(0, CByte(&H80 Or bytes.Count))
        Return bytes.ToArray
    End Function

    Public Shared Function Tlv(tag As Byte, content As Byte()) As Byte()
        If content Is Nothing Then content = New Byte() {}
        Dim len As Byte() = EncodeLength(content.Length)
        Dim result(content.Length + len.Length) As Byte
        result(0) = tag
        Buffer.BlockCopy(len, 0, result, 1, len.Length)
        Buffer.BlockCopy(content, 0, result, 1 + len.Length, content.Length)
        Return result
    End Function

    Public Shared Function Sequence(tag As Byte, ParamArray items As Byte()()) As Byte()
        Dim ms As New MemoryStream
        For Each item As Byte() In items
            ms.Write(item, 0, item.Length)
        Next
        Return Tlv(tag, ms.ToArray)
    End Function

    ''' <summary>Two's complement content of a signed integer, in the fewest bytes.</summary>
    Public Shared Function IntegerContent(value As Long) As Byte()
        Dim bytes As New List(Of Byte)
        Dim v As Long = value
        Do
            bytes.Insert(0, CByte(v And &HFF))
            v = v >> 8
        Loop Until (v = 0 AndAlso (bytes(0) And &H80) = 0) OrElse (v = -1 AndAlso (bytes(0) And &H80) <> 0)
        Return bytes.ToArray
    End Function

    ''' <summary>Content of an unsigned integer (counters, gauges, time ticks), with a leading zero where the top bit is set.</summary>
    Public Shared Function UnsignedContent(value As ULong) As Byte()
        Dim bytes As New List(Of Byte)
        Dim v As ULong = value
        Do
            bytes.Insert(0, CByte(v And &HFFUL))
            v = v >> 8
        Loop Until v = 0
        If (bytes(0) And &H80) <> 0 Then bytes.Insert(0, 0)
        Return bytes.ToArray
    End Function

    Public Shared Function EncodeInteger(value As Long) As Byte()
        Return Tlv(BerTag.Integer, IntegerContent(value))
    End Function

    Public Shared Function EncodeOctetString(value As Byte()) As Byte()
        Return Tlv(BerTag.OctetString, value)
    End Function

    Public Shared Function DecodeInteger(content As Byte()) As Long
        ' Empty content decodes to 0 here, though X.690 requires an INTEGER to have at least one
        ' content octet.
        If content Is Nothing OrElse content.Length = 0 Then Return 0
        Dim v As Long = If((content(0) And &H80) <> 0, -1L, 0L)
        For Each b As Byte In content
            v = (v << 8) Or b
        Next
        Return v
    End Function

    Public Shared Function DecodeUnsigned(content As Byte()) As ULong
        Dim v As ULong = 0
        If content Is Nothing Then Return 0
        For Each b As Byte In content
            v = (v << 8) Or b
        Next
        Return v
    End Function

    Public Shared Function OidContent(arcs As UInteger()) As Byte()
        Dim ms As New List(Of Byte)
        If arcs Is Nothing OrElse arcs.Length = 0 Then Return New Byte() {0}
        Dim first As ULong
        Dim start As Integer
        If arcs.Length = 1 Then
            first = CULng(arcs(0)) * 40UL
            start = 1
        Else
            first = CULng(arcs(0)) * 40UL + arcs(1)
            start = 2
        End If
        AddBase128(ms, first)
        For i As Integer = start To arcs.Length - 1
            AddBase128(ms, arcs(i))
        Next
        Return ms.ToArray
    End Function

    Private Shared Sub AddBase128(list As List(Of Byte), value As ULong)
        Dim tmp As New List(Of Byte)
        tmp.Add(CByte(value And &H7FUL))
        value = value >> 7
        While value > 0
            tmp.Insert(0, CByte((value And &H7FUL) Or &H80UL))
            value = value >> 7
        End While
        list.AddRange(tmp)
    End Sub

    Public Shared Function DecodeOid(content As Byte()) As UInteger()
        Dim arcs As New List(Of UInteger)
        Dim v As ULong = 0
        Dim first As Boolean = True
        For Each b As Byte In content
            v = (v << 7) Or CULng(b And &H7F)
            If (b And &H80) = 0 Then
                If first Then
                    If v < 40 Then
                        arcs.Add(0) : arcs.Add(CUInt(v))
                    ElseIf v < 80 Then
                        arcs.Add(1) : arcs.Add(CUInt(v - 40UL))
                    Else
                        arcs.Add(2) : arcs.Add(CUInt(v - 80UL))
                    End If
                    first = False
                Else
                    arcs.Add(CUInt(v And &HFFFFFFFFUL))
                End If
                v = 0
            End If
        Next
        Return arcs.ToArray
    End Function

    Public Shared Function ParseOid(text As String) As UInteger()
        If text Is Nothing Then Return New UInteger() {}
        Dim t As String = text.Trim.Trim("."c)
        If t.Length = 0 Then Return New UInteger() {}
        Dim parts As String() = t.Split("."c)
        Dim arcs(parts.Length - 1) As UInteger
        For i As Integer = 0 To parts.Length - 1
            arcs(i) = UInteger.Parse(parts(i).Trim, Globalization.CultureInfo.InvariantCulture)
        Next
        Return arcs
    End Function

    Public Shared Function OidToString(arcs As UInteger()) As String
        If arcs Is Nothing Then Return ""
        Return String.Join(".", Array.ConvertAll(arcs, Function(a) a.ToString(Globalization.CultureInfo.InvariantCulture)))
    End Function

    Public Shared Function OidStartsWith(arcs As UInteger(), prefix As UInteger()) As Boolean
        If arcs Is Nothing OrElse prefix Is Nothing OrElse prefix.Length > arcs.Length Then Return False
        For i As Integer = 0 To prefix.Length - 1
            If arcs(i) <> prefix(i) Then Return False
        Next
        Return True
    End Function

    Public Shared Function OidCompare(a As UInteger(), b As UInteger()) As Integer
        Dim n As Integer = Math.Min(a.Length, b.Length)
        For i As Integer = 0 To n - 1
            If a(i) <> b(i) Then Return If(a(i) < b(i), -1, 1)
        Next
        Return a.Length.CompareTo(b.Length)
    End Function

End Class

''' <summary>One decoded BER item: its tag, its content and where it ended.</summary>
Public Class BerItem
    Public Tag As Byte
    Public Content As Byte()
    ''' <summary>Offset of the content inside the buffer it was read from.</summary>
    Public ContentOffset As Integer
    ''' <summary>Offset just after the item.</summary>
    Public EndOffset As Integer

    Public Shared Function Read(data As Byte(), offset As Integer) As BerItem
        If data Is Nothing OrElse offset + 2 > data.Length Then Throw New SnmpDecodeException("truncated BER item")
        Dim item As New BerItem
        item.Tag = data(offset)
        Dim pos As Integer = offset + 1
        Dim len As Integer = data(pos)
        pos += 1
        If (len And &H80) <> 0 Then
            Dim n As Integer = len And &H7F
            ' Only the definite length form with one to four length octets is read. The indefinite
            ' form, a first length byte of 0x80 that X.690 allows for constructed items, is
            ' rejected here as a bad length.
            If n = 0 OrElse n > 4 OrElse pos + n > data.Length Then Throw New SnmpDecodeException("bad BER length")
            len = 0
            For i As Integer = 0 To n - 1
                len = (len << 8) Or data(pos + i)
            Next
            pos += n
        End If
        If len < 0 OrElse pos + len > data.Length Then Throw New SnmpDecodeException("BER item longer than the message")
        item.ContentOffset = pos
        item.Content = New Byte(len - 1) {}
        Buffer.BlockCopy(data, pos, item.Content, 0, len)
        item.EndOffset = pos + len
        Return item
    End Function

    ''' <summary>The items inside a constructed item (SEQUENCE or PDU).</summary>
    Public Function Children() As List(Of BerItem)
        Dim list As New List(Of BerItem)
        Dim pos As Integer = 0
        While pos < Content.Length
            Dim child As BerItem = Read(Content, pos)
            list.Add(child)
            pos = child.EndOffset
        End While
        Return list
    End Function
End Class

''' <summary>A message that could not be decoded.</summary>
Public Class SnmpDecodeException
    Inherits Exception
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
