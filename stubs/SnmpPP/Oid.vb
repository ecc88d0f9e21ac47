' Stand-in for the Org.Snmp.Snmp_pp SNMP client library, written from its callers in 008_LanroZo: Oid and Vb.
Imports SnmpEngine

Namespace Org.Snmp.Snmp_pp

    ''' <summary>OBJECT IDENTIFIER; ToString is dotted with no leading dot.</summary>
    Public Class Oid
        Inherits SnmpSyntax
        Private ReadOnly _arcs As UInteger()

        Public Sub New(value As String)
            _arcs = Ber.ParseOid(value)
        End Sub

        Friend Sub New(arcs As UInteger())
            _arcs = If(arcs, New UInteger() {})
        End Sub

        Friend ReadOnly Property Arcs As UInteger()
            Get
                Return _arcs
            End Get
        End Property

        Public ReadOnly Property Length As Integer
            Get
                Return _arcs.Length
            End Get
        End Property

        ''' <summary>True when prefix is this OID or an arc-wise prefix of it.</summary>
        Public Function StartsWith(prefix As Oid) As Boolean
            If prefix Is Nothing Then Return False
            Return Ber.OidStartsWith(_arcs, prefix._arcs)
        End Function

        Public Overrides ReadOnly Property SmiSyntax As SmiSyntax
            Get
                Return SmiSyntax.OID
            End Get
        End Property

        Friend Overrides Function Content() As Byte()
            Return Ber.OidContent(_arcs)
        End Function

        Public Overrides Function ToString() As String
            Return Ber.OidToString(_arcs)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other As Oid = TryCast(obj, Oid)
            Return other IsNot Nothing AndAlso Ber.OidCompare(_arcs, other._arcs) = 0
        End Function

        Public Overrides Function GetHashCode() As Integer
            Dim h As Integer = 17
            For Each a As UInteger In _arcs
                h = (h * 31) Xor CInt(a And &H7FFFFFFFUI)
            Next
            Return h
        End Function
    End Class

    ''' <summary>A variable binding: an OID and its value.</summary>
    Public Class Vb
        Private ReadOnly _oid As Oid
        Private _value As SnmpSyntax

        Public Sub New(oid As Oid)
            _oid = oid
            _value = New Null
        End Sub

        Public Sub New(oid As Oid, value As SnmpSyntax)
            _oid = oid
            _value = value
        End Sub

        Public ReadOnly Property Oid As Oid
            Get
                Return _oid
            End Get
        End Property

        Public Property Value As SnmpSyntax
            Get
                Return _value
            End Get
            Set(value As SnmpSyntax)
                _value = value
            End Set
        End Property

        ''' <summary>"oid = value", so the text of a Vb never equals the text of its OID.</summary>
        Public Overrides Function ToString() As String
            Return _oid.ToString & " = " & If(_value Is Nothing, "", _value.ToString)
        End Function
    End Class

End Namespace
