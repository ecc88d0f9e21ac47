' Stand-in for the Lextm.SharpSnmpLib SNMP library, written from its callers in 005_GartaDor: versions, types and the data classes.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Text
Imports SnmpEngine

Namespace Lextm.SharpSnmpLib

    ''' <summary>SNMP version; V1 is the zero value.</summary>
    Public Enum VersionCode
        V1 = 0
        V2 = 1
        V3 = 3
    End Enum

    ''' <summary>SNMPv3 message flags.</summary>
    <Flags>
    Public Enum Levels
        None = 0
        Authentication = 1
        Privacy = 2
        Reportable = 4
    End Enum

    ''' <summary>Data and PDU types, valued by their BER tags.</summary>
    Public Enum SnmpType
        Integer32 = &H2
        OctetString = &H4
        Null = &H5
        ObjectIdentifier = &H6
        IPAddress = &H40
        Counter32 = &H41
        Gauge32 = &H42
        TimeTicks = &H43
        Opaque = &H44
        NetAddress = &H45
        Counter64 = &H46
        Unsigned32 = &H47
        NoSuchObject = &H80
        NoSuchInstance = &H81
        EndOfMibView = &H82
        GetRequestPdu = &HA0
        GetNextRequestPdu = &HA1
        ResponsePdu = &HA2
        SetRequestPdu = &HA3
        GetBulkRequestPdu = &HA5
        ReportPdu = &HA8
        Unknown = &HFFFF
    End Enum

    ''' <summary>An SNMP value.</summary>
    Public Interface ISnmpData
        ReadOnly Property TypeCode As SnmpType
        ''' <summary>The whole BER encoding: tag, length and content.</summary>
        Function ToBytes() As Byte()
    End Interface

    Public Module SnmpDataExtension
        <Extension>
        Public Function ToBytes(data As ISnmpData) As Byte()
            Return data.ToBytes()
        End Function
    End Module

    ''' <summary>Conversions between the data classes and the engine's varbinds.</summary>
    Friend Module DataWire
        Friend Function Content(data As ISnmpData) As Byte()
            Return BerItem.Read(data.ToBytes, 0).Content
        End Function

        Friend Function ToVarBind(v As Variable, withValue As Boolean) As VarBind
            If Not withValue OrElse v.Data Is Nothing Then Return New VarBind(v.Id.Arcs, BerTag.Null, Nothing)
            Dim item As BerItem = BerItem.Read(v.Data.ToBytes, 0)
            Return New VarBind(v.Id.Arcs, item.Tag, item.Content)
        End Function

        Friend Function FromVarBind(vb As VarBind) As Variable
            Return New Variable(New ObjectIdentifier(vb.Oid), FromWire(vb.Tag, vb.Data))
        End Function

        Friend Function FromWire(tag As Byte, data As Byte()) As ISnmpData
            Select Case tag
                Case BerTag.Integer : Return New Integer32(CInt(Ber.DecodeInteger(data)))
                Case BerTag.OctetString : Return New OctetString(data)
                Case BerTag.ObjectIdentifier : Return New ObjectIdentifier(Ber.DecodeOid(data))
                Case BerTag.IpAddress : Return New IP(data)
                Case BerTag.Counter32 : Return New Counter32(CUInt(Ber.DecodeUnsigned(data) And &HFFFFFFFFUL))
                Case BerTag.Gauge32 : Return New Gauge32(CUInt(Ber.DecodeUnsigned(data) And &HFFFFFFFFUL))
                Case BerTag.TimeTicks : Return New TimeTicks(CUInt(Ber.DecodeUnsigned(data) And &HFFFFFFFFUL))
                Case BerTag.Counter64 : Return New Counter64(Ber.DecodeUnsigned(data))
                Case Else : Return New RawData(tag, data)
            End Select
        End Function
    End Module

    ''' <summary>A variable binding: an OID and its value.</summary>
    Public NotInheritable Class Variable
        Private ReadOnly _id As ObjectIdentifier
        Private ReadOnly _data As ISnmpData

        Public Sub New(id As ObjectIdentifier)
            Me.New(id, New RawData(BerTag.Null, Nothing))
        End Sub

        Public Sub New(id As ObjectIdentifier, data As ISnmpData)
            _id = id
            _data = data
        End Sub

        Public ReadOnly Property Id As ObjectIdentifier
            Get
                Return _id
            End Get
        End Property

        Public ReadOnly Property Data As ISnmpData
            Get
                Return _data
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return "Variable: Id: " & _id.ToString & "; Data: " & If(_data Is Nothing, "", _data.ToString)
        End Function
    End Class

    ''' <summary>OBJECT IDENTIFIER; ToString is dotted with no leading dot.</summary>
    Public NotInheritable Class ObjectIdentifier
        Implements ISnmpData
        Private ReadOnly _arcs As UInteger()

        Public Sub New(text As String)
            _arcs = Ber.ParseOid(text)
        End Sub

        Friend Sub New(arcs As UInteger())
            _arcs = If(arcs, New UInteger() {})
        End Sub

        Friend ReadOnly Property Arcs As UInteger()
            Get
                Return _arcs
            End Get
        End Property

        Public ReadOnly Property TypeCode As SnmpType Implements ISnmpData.TypeCode
            Get
                Return SnmpType.ObjectIdentifier
            End Get
        End Property

        Public Function ToBytes() As Byte() Implements ISnmpData.ToBytes
            Return Ber.Tlv(BerTag.ObjectIdentifier, Ber.OidContent(_arcs))
        End Function

        Public Overrides Function ToString() As String
            Return Ber.OidToString(_arcs)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other As ObjectIdentifier = TryCast(obj, ObjectIdentifier)
            Return other IsNot Nothing AndAlso Ber.OidCompare(_arcs, other._arcs) = 0
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return ToString.GetHashCode
        End Function

        Public Shared Operator =(a As ObjectIdentifier, b As ObjectIdentifier) As Boolean
            If a Is Nothing Then Return b Is Nothing
            Return a.Equals(b)
        End Operator

        Public Shared Operator <>(a As ObjectIdentifier, b As ObjectIdentifier) As Boolean
            Return Not a = b
        End Operator
    End Class

    ''' <summary>OCTET STRING; text is UTF-8, GetRaw gives the bytes.</summary>
    Public NotInheritable Class OctetString
        Implements ISnmpData
        Private ReadOnly _raw As Byte()

        Public Sub New(text As String)
            ' A null string here, or a null array in the other constructor, gives an empty OCTET
            ' STRING in this stub, where the library throws ArgumentNullException.
            _raw = Encoding.UTF8.GetBytes(If(text, ""))
        End Sub

        Public Sub New(raw As Byte())
            _raw = If(raw, New Byte() {})
        End Sub

        Public Function GetRaw() As Byte()
            Return _raw
        End Function

        Public ReadOnly Property TypeCode As SnmpType Implements ISnmpData.TypeCode
            Get
                Return SnmpType.OctetString
            End Get
        End Property

        Public Function ToBytes() As Byte() Implements ISnmpData.ToBytes
            Return Ber.Tlv(BerTag.OctetString, _raw)
        End Function

        Public Overrides Function ToString() As String
            Return Encoding.UTF8.GetString(_raw)
        End Function
    End Class

    ''' <summary>INTEGER / Integer32; usable in Select Case.</summary>
    Public NotInheritable Class Integer32
        Implements ISnmpData
        Private ReadOnly _value As Integer

        Public Sub New(value As Integer)
            _value = value
        End Sub

        Public Function ToInt32() As Integer
            Return _value
        End Function

        Public ReadOnly Property TypeCode As SnmpType Implements ISnmpData.TypeCode
            Get
                Return SnmpType.Integer32
            End Get
        End Property

        Public Function ToBytes() As Byte() Implements ISnmpData.ToBytes
            Return Ber.Tlv(BerTag.Integer, Ber.IntegerContent(_value))
        End Function

        Public Overrides Function ToString() As String
            Return _value.ToString(CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other As Integer32 = TryCast(obj, Integer32)
            Return other IsNot Nothing AndAlso other._value = _value
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return _value
        End Function

        Public Shared Operator =(a As Integer32, b As Integer32) As Boolean
            If a Is Nothing Then Return b Is Nothing
            Return a.Equals(b)
        End Operator

        Public Shared Operator <>(a As Integer32, b As Integer32) As Boolean
            Return Not a = b
        End Operator
    End Class

    ''' <summary>The unsigned types (Counter32, Gauge32, Counter64, TimeTicks): one value, encoded under the type's BER tag.</summary>
    Public MustInherit Class UnsignedData
        Implements ISnmpData
        ''' <summary>
        ''' Counter32, Gauge32, Counter64 and TimeTicks override neither Equals nor =, so two
        ''' instances with the same value compare unequal, unlike the library's classes, which
        ''' compare by value. Only TimeTicks has ToUInt32 here; the library's ToUInt32 on Counter32
        ''' and Gauge32 and ToUInt64 on Counter64 are absent.
        ''' </summary>
        Protected ReadOnly _value As ULong
        Private ReadOnly _type As SnmpType

        Protected Sub New(type As SnmpType, value As ULong)
            _type = type
            _value = value
        End Sub

        Public ReadOnly Property TypeCode As SnmpType Implements ISnmpData.TypeCode
            Get
                Return _type
            End Get
        End Property

        Public Function ToBytes() As Byte() Implements ISnmpData.ToBytes
            Return Ber.Tlv(CByte(_type), Ber.UnsignedContent(_value))
        End Function

        Public Overrides Function ToString() As String
            Return _value.ToString(CultureInfo.InvariantCulture)
        End Function
    End Class

    Public NotInheritable Class Counter32
        Inherits UnsignedData
        Public Sub New(value As UInteger)
            MyBase.New(SnmpType.Counter32, value)
        End Sub
    End Class

    Public NotInheritable Class Gauge32
        Inherits UnsignedData
        Public Sub New(value As UInteger)
            MyBase.New(SnmpType.Gauge32, value)
        End Sub
    End Class

    Public NotInheritable Class Counter64
        Inherits UnsignedData
        Public Sub New(value As ULong)
            MyBase.New(SnmpType.Counter64, value)
        End Sub
    End Class

    ''' <summary>Hundredths of a second.</summary>
    Public NotInheritable Class TimeTicks
        Inherits UnsignedData
        Public Sub New(value As UInteger)
            MyBase.New(SnmpType.TimeTicks, value)
        End Sub

        Public Function ToUInt32() As UInteger
            Return CUInt(_value)
        End Function

        Public Overrides Function ToString() As String
            Return TimeSpan.FromMilliseconds(_value * 10.0).ToString
        End Function
    End Class

    ''' <summary>IpAddress (four bytes); ToString gives the dotted form.</summary>
    Public NotInheritable Class IP
        Implements ISnmpData
        Private ReadOnly _raw As Byte()

        Public Sub New(address As String)
            _raw = Net.IPAddress.Parse(address.Trim).GetAddressBytes
        End Sub

        Friend Sub New(raw As Byte())
            _raw = If(raw, New Byte() {})
        End Sub

        Public ReadOnly Property TypeCode As SnmpType Implements ISnmpData.TypeCode
            Get
                Return SnmpType.IPAddress
            End Get
        End Property

        Public Function ToBytes() As Byte() Implements ISnmpData.ToBytes
            Return Ber.Tlv(BerTag.IpAddress, _raw)
        End Function

        Public Overrides Function ToString() As String
            Return String.Join(".", Array.ConvertAll(_raw, Function(b) b.ToString(CultureInfo.InvariantCulture)))
        End Function
    End Class

    ''' <summary>NULL, the v2c exception values and any other type, kept as tag and content.</summary>
    Friend NotInheritable Class RawData
        Implements ISnmpData
        ''' <summary>
        ''' NULL, noSuchObject, noSuchInstance and endOfMibView all share this one Friend class, not
        ''' the library's separate Null, NoSuchObject, NoSuchInstance and EndOfMibView classes, so
        ''' callers can tell them apart only by TypeCode or ToString. Opaque and every other
        ''' untranslated tag also end up here, and a tag that SnmpType does not define gets TypeCode
        ''' Unknown.
        ''' </summary>
        Private ReadOnly _tag As Byte
        Private ReadOnly _raw As Byte()

        Friend Sub New(tag As Byte, raw As Byte())
            _tag = tag
            _raw = If(raw, New Byte() {})
        End Sub

        Public ReadOnly Property TypeCode As SnmpType Implements ISnmpData.TypeCode
            Get
                If [Enum].IsDefined(GetType(SnmpType), CInt(_tag)) Then Return CType(_tag, SnmpType)
                Return SnmpType.Unknown
            End Get
        End Property

        Public Function ToBytes() As Byte() Implements ISnmpData.ToBytes
            Return Ber.Tlv(_tag, _raw)
        End Function

        Public Overrides Function ToString() As String
            Select Case _tag
                Case BerTag.Null : Return "Null"
                Case BerTag.NoSuchObject : Return "NoSuchObject"
                Case BerTag.NoSuchInstance : Return "NoSuchInstance"
                Case BerTag.EndOfMibView : Return "EndOfMibView"
                Case Else : Return BitConverter.ToString(_raw).Replace("-", " ")
            End Select
        End Function
    End Class

End Namespace
