' Stand-in for the Org.Snmp.Snmp_pp SNMP client library, written from its callers in 008_LanroZo: the value classes.
Imports System.Globalization
Imports System.Text
Imports SnmpEngine

Namespace Org.Snmp.Snmp_pp

    ''' <summary>Base of every SNMP value.</summary>
    Public MustInherit Class SnmpSyntax
        Public MustOverride ReadOnly Property SmiSyntax As SmiSyntax

        ''' <summary>The BER content of the value.</summary>
        Friend MustOverride Function Content() As Byte()

        Friend Function ToVarBind(oid As Oid) As VarBind
            Return New VarBind(oid.Arcs, CByte(CInt(SmiSyntax)), Content())
        End Function

        ''' <summary>A received value as the matching class.</summary>
        Friend Shared Function FromWire(tag As Byte, data As Byte()) As SnmpSyntax
            Select Case tag
                Case BerTag.Integer : Return New SnmpInt32(CInt(Ber.DecodeInteger(data)))
                Case BerTag.OctetString : Return New OctetStr(data)
                Case BerTag.ObjectIdentifier : Return New Oid(Ber.DecodeOid(data))
                Case BerTag.IpAddress : Return New IpAddress(data)
                Case BerTag.Counter32 : Return New Counter32(CLng(Ber.DecodeUnsigned(data) And &HFFFFFFFFUL))
                Case BerTag.Gauge32 : Return New Gauge32(CLng(Ber.DecodeUnsigned(data) And &HFFFFFFFFUL))
                Case BerTag.TimeTicks : Return New TimeTicks(CLng(Ber.DecodeUnsigned(data) And &HFFFFFFFFUL))
                Case BerTag.Counter64 : Return New Counter64(Ber.DecodeUnsigned(data))
                Case BerTag.UInteger32 : Return New SnmpUInt32(CLng(Ber.DecodeUnsigned(data) And &HFFFFFFFFUL))
                Case BerTag.Null, BerTag.NoSuchObject, BerTag.NoSuchInstance, BerTag.EndOfMibView : Return New Null(tag)
                Case Else : Return New Opaque(tag, data)
            End Select
        End Function
    End Class

    ''' <summary>INTEGER / Integer32.</summary>
    Public Class SnmpInt32
        Inherits SnmpSyntax
        Private ReadOnly _value As Integer

        Public Sub New(value As Integer)
            _value = value
        End Sub

        Public ReadOnly Property Value As Integer
            Get
                Return _value
            End Get
        End Property

        Public Overrides ReadOnly Property SmiSyntax As SmiSyntax
            Get
                Return SmiSyntax.Int32
            End Get
        End Property

        Friend Overrides Function Content() As Byte()
            Return Ber.IntegerContent(_value)
        End Function

        Public Overrides Function ToString() As String
            Return _value.ToString(CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>Unsigned 32-bit value; base of Counter32, Gauge32 and TimeTicks.</summary>
    Public Class SnmpUInt32
        Inherits SnmpSyntax
        Private ReadOnly _value As Long

        ''' <summary>A negative Integer is taken as the unsigned value of the same bits.</summary>
        Public Sub New(value As Long)
            _value = value And &HFFFFFFFFL
        End Sub

        Public ReadOnly Property ValueAsInt64 As Long
            Get
                Return _value
            End Get
        End Property

        Public ReadOnly Property Value As UInteger
            Get
                Return CUInt(_value)
            End Get
        End Property

        Public Overrides ReadOnly Property SmiSyntax As SmiSyntax
            Get
                Return SmiSyntax.SMI_UINT32
            End Get
        End Property

        Friend Overrides Function Content() As Byte()
            Return Ber.UnsignedContent(CULng(_value))
        End Function

        Public Overrides Function ToString() As String
            Return _value.ToString(CultureInfo.InvariantCulture)
        End Function
    End Class

    Public Class Counter32
        Inherits SnmpUInt32

        Public Sub New(value As Long)
            MyBase.New(value)
        End Sub

        Public Overrides ReadOnly Property SmiSyntax As SmiSyntax
            Get
                Return SmiSyntax.Counter32
            End Get
        End Property
    End Class

    Public Class Gauge32
        Inherits SnmpUInt32

        Public Sub New(value As Long)
            MyBase.New(value)
        End Sub

        Public Overrides ReadOnly Property SmiSyntax As SmiSyntax
            Get
                Return SmiSyntax.Gauge32
            End Get
        End Property
    End Class

    ''' <summary>Hundredths of a second; ToString gives a readable duration.</summary>
    Public Class TimeTicks
        Inherits SnmpUInt32

        Public Sub New(value As Long)
            MyBase.New(value)
        End Sub

        Public Overrides ReadOnly Property SmiSyntax As SmiSyntax
            Get
                Return SmiSyntax.TimeTicks
            End Get
        End Property

        Public Overrides Function ToString() As String
            Dim t As Long = ValueAsInt64
            Dim days As Long = t \ 8640000L
            Dim hours As Long = (t \ 360000L) Mod 24
            Dim minutes As Long = (t \ 6000L) Mod 60
            Dim seconds As Long = (t \ 100L) Mod 60
            Dim hundredths As Long = t Mod 100
            Return String.Format(CultureInfo.InvariantCulture, "{0} {1}, {2}:{3:00}:{4:00}.{5:00}", days, If(days = 1, "day", "days"), hours, minutes, seconds, hundredths)
        End Function
    End Class

    ''' <summary>Counter64.</summary>
    Public Class Counter64
        Inherits SnmpSyntax
        Private ReadOnly _value As ULong

        Public Sub New(value As Long)
            _value = BitConverter.ToUInt64(BitConverter.GetBytes(value), 0)
        End Sub

        Public Sub New(value As ULong)
            _value = value
        End Sub

        Public ReadOnly Property Value As ULong
            Get
                Return _value
            End Get
        End Property

        Public ReadOnly Property ValueAsInt64 As Long
            Get
                Return BitConverter.ToInt64(BitConverter.GetBytes(_value), 0)
            End Get
        End Property

        Public Overrides ReadOnly Property SmiSyntax As SmiSyntax
            Get
                Return SmiSyntax.Counter64
            End Get
        End Property

        Friend Overrides Function Content() As Byte()
            Return Ber.UnsignedContent(_value)
        End Function

        Public Overrides Function ToString() As String
            Return _value.ToString(CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>OCTET STRING; text is read and written one character per byte (ISO-8859-1).</summary>
    Public Class OctetStr
        Inherits SnmpSyntax
        Private ReadOnly _bytes As Byte()
        Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

        ''' <summary>Nothing gives an empty string.</summary>
        Public Sub New(value As String)
            _bytes = Latin1.GetBytes(If(value, ""))
        End Sub

        Public Sub New(value As Byte())
            _bytes = If(value, New Byte() {})
        End Sub

        Public ReadOnly Property Bytes As Byte()
            Get
                Return CType(_bytes.Clone, Byte())
            End Get
        End Property

        Public ReadOnly Property Length As Integer
            Get
                Return _bytes.Length
            End Get
        End Property

        Public Overrides ReadOnly Property SmiSyntax As SmiSyntax
            Get
                Return SmiSyntax.OctetString
            End Get
        End Property

        Friend Overrides Function Content() As Byte()
            Return _bytes
        End Function

        Public Overrides Function ToString() As String
            Return Latin1.GetString(_bytes)
        End Function
    End Class

    ''' <summary>IpAddress (four bytes); ToString gives the dotted form.</summary>
    Public Class IpAddress
        Inherits SnmpSyntax
        Private ReadOnly _bytes As Byte()

        Public Sub New(value As String)
            _bytes = System.Net.IPAddress.Parse(value.Trim).GetAddressBytes
        End Sub

        Public Sub New(value As Byte())
            _bytes = If(value, New Byte() {})
        End Sub

        Public Overrides ReadOnly Property SmiSyntax As SmiSyntax
            Get
                Return SmiSyntax.IpAddress
            End Get
        End Property

        Friend Overrides Function Content() As Byte()
            Return _bytes
        End Function

        Public Overrides Function ToString() As String
            Return String.Join(".", Array.ConvertAll(_bytes, Function(b) b.ToString(CultureInfo.InvariantCulture)))
        End Function
    End Class

    ''' <summary>NULL, and the v2c exception values noSuchObject, noSuchInstance and endOfMibView.</summary>
    Public Class Null
        Inherits SnmpSyntax
        Private ReadOnly _tag As Integer

        Public Sub New()
            _tag = BerTag.Null
        End Sub

        Friend Sub New(tag As Integer)
            _tag = tag
        End Sub

        Public Overrides ReadOnly Property SmiSyntax As SmiSyntax
            Get
                Return New SmiSyntax(_tag)
            End Get
        End Property

        Friend Overrides Function Content() As Byte()
            Return New Byte() {}
        End Function

        Public Overrides Function ToString() As String
            If _tag = BerTag.Null Then Return ""
            Return SmiSyntax.ToString
        End Function
    End Class

    ''' <summary>Any other value (Opaque, NsapAddress, BITS, unknown tags), kept as its raw content.</summary>
    Public Class Opaque
        Inherits SnmpSyntax
        Private ReadOnly _tag As Integer
        Private ReadOnly _bytes As Byte()

        Public Sub New(value As Byte())
            Me.New(BerTag.Opaque, value)
        End Sub

        Friend Sub New(tag As Integer, value As Byte())
            _tag = tag
            _bytes = If(value, New Byte() {})
        End Sub

        Public ReadOnly Property Bytes As Byte()
            Get
                Return CType(_bytes.Clone, Byte())
            End Get
        End Property

        Public Overrides ReadOnly Property SmiSyntax As SmiSyntax
            Get
                Return New SmiSyntax(_tag)
            End Get
        End Property

        Friend Overrides Function Content() As Byte()
            Return _bytes
        End Function

        Public Overrides Function ToString() As String
            Return BitConverter.ToString(_bytes).Replace("-", " ")
        End Function
    End Class

End Namespace
