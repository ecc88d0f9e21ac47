' Stand-in for the Org.Snmp.Snmp_pp SNMP client library, written from its callers in 008_LanroZo: SmiSyntax, valued by the ASN.1/BER tags.
Namespace Org.Snmp.Snmp_pp

    ''' <summary>
    ''' The syntax of a value, numbered by its BER tag. A structure rather than an Enum, because the callers spell each
    ''' syntax several ways and read ToString as the data type name: every spelling is a field, ToString gives one name.
    ''' </summary>
    <Serializable>
    Public Structure SmiSyntax
        Private ReadOnly _tag As Integer

        Public Sub New(tag As Integer)
            _tag = tag
        End Sub

        ' INTEGER (0x02)
        Public Shared ReadOnly Int32 As New SmiSyntax(&H2)
        Public Shared ReadOnly [INTEGER] As New SmiSyntax(&H2)
        Public Shared ReadOnly Integer32 As New SmiSyntax(&H2)
        Public Shared ReadOnly SMI_SYNTAX_INT As New SmiSyntax(&H2)
        Public Shared ReadOnly SMI_INT32 As New SmiSyntax(&H2)
        Public Shared ReadOnly SMI_INTEGER As New SmiSyntax(&H2)
        Public Shared ReadOnly SMI_INTEGER32 As New SmiSyntax(&H2)
        Public Shared ReadOnly SnmpInteger32 As New SmiSyntax(&H2)
        ' BITS (0x03)
        Public Shared ReadOnly SMI_BITS As New SmiSyntax(&H3)
        ' OCTET STRING (0x04)
        Public Shared ReadOnly OctetString As New SmiSyntax(&H4)
        Public Shared ReadOnly OctetStr As New SmiSyntax(&H4)
        Public Shared ReadOnly OCTET_STR As New SmiSyntax(&H4)
        Public Shared ReadOnly OCTET_STRING As New SmiSyntax(&H4)
        Public Shared ReadOnly SMI_SYNTAX_OCTETS As New SmiSyntax(&H4)
        Public Shared ReadOnly SMI_OCTET_STRING As New SmiSyntax(&H4)
        Public Shared ReadOnly SMI_OCTETSTRING As New SmiSyntax(&H4)
        ' NULL (0x05)
        Public Shared ReadOnly NULL_VALUE As New SmiSyntax(&H5)
        Public Shared ReadOnly SMI_NULL As New SmiSyntax(&H5)
        ' OBJECT IDENTIFIER (0x06)
        Public Shared ReadOnly OID As New SmiSyntax(&H6)
        Public Shared ReadOnly OBJECT_IDENTIFIER As New SmiSyntax(&H6)
        Public Shared ReadOnly SMI_OID As New SmiSyntax(&H6)
        ' IpAddress (0x40)
        Public Shared ReadOnly IpAddress As New SmiSyntax(&H40)
        Public Shared ReadOnly SMI_SYNTAX_IP_ADDRESS As New SmiSyntax(&H40)
        Public Shared ReadOnly SMI_IP_ADDR As New SmiSyntax(&H40)
        Public Shared ReadOnly SMI_IPADDRESS As New SmiSyntax(&H40)
        ' Counter32 (0x41)
        Public Shared ReadOnly Counter32 As New SmiSyntax(&H41)
        Public Shared ReadOnly SMI_SYNTAX_COUNTER32 As New SmiSyntax(&H41)
        Public Shared ReadOnly SMI_CNTR32 As New SmiSyntax(&H41)
        Public Shared ReadOnly SMI_COUNTER32 As New SmiSyntax(&H41)
        Public Shared ReadOnly UNSIGNED32 As New SmiSyntax(&H41)
        ' Gauge32 (0x42)
        Public Shared ReadOnly Gauge32 As New SmiSyntax(&H42)
        Public Shared ReadOnly SMI_SYNTAX_GAUGE32 As New SmiSyntax(&H42)
        Public Shared ReadOnly SMI_GAUGE32 As New SmiSyntax(&H42)
        ' TimeTicks (0x43)
        Public Shared ReadOnly TimeTicks As New SmiSyntax(&H43)
        Public Shared ReadOnly SMI_SYNTAX_TIME_TICKS As New SmiSyntax(&H43)
        Public Shared ReadOnly SMI_TIME_TICKS As New SmiSyntax(&H43)
        Public Shared ReadOnly SMI_TIMETICKS As New SmiSyntax(&H43)
        ' Opaque (0x44)
        Public Shared ReadOnly Opaque As New SmiSyntax(&H44)
        Public Shared ReadOnly OpaqueObj As New SmiSyntax(&H44)
        Public Shared ReadOnly SMI_OPAQUE As New SmiSyntax(&H44)
        ' NsapAddress (0x45)
        Public Shared ReadOnly NsapAddress As New SmiSyntax(&H45)
        Public Shared ReadOnly SMI_NSAP As New SmiSyntax(&H45)
        ' Counter64 (0x46)
        Public Shared ReadOnly Counter64 As New SmiSyntax(&H46)
        Public Shared ReadOnly SMI_SYNTAX_COUNTER64 As New SmiSyntax(&H46)
        Public Shared ReadOnly SMI_CNTR64 As New SmiSyntax(&H46)
        Public Shared ReadOnly SMI_COUNTER64 As New SmiSyntax(&H46)
        ' UInteger32 (0x47)
        Public Shared ReadOnly SMI_UINT32 As New SmiSyntax(&H47)
        Public Shared ReadOnly UnSignedInteger32 As New SmiSyntax(&H47)
        ' v2c exception values (0x80-0x82)
        Public Shared ReadOnly SNMP_SYNTAX_NOSUCHOBJECT As New SmiSyntax(&H80)
        Public Shared ReadOnly SNMP_SYNTAX_NOSUCHINSTANCE As New SmiSyntax(&H81)
        Public Shared ReadOnly SMI_ENDOFMIBVIEW As New SmiSyntax(&H82)
        Public Shared ReadOnly SNMP_SYNTAX_ENDOFMIBVIEW As New SmiSyntax(&H82)
        ' No value at all
        Public Shared ReadOnly SMI_VOID As New SmiSyntax(&HFF)

        Public Shared Widening Operator CType(value As Integer) As SmiSyntax
            Return New SmiSyntax(value)
        End Operator

        Public Shared Widening Operator CType(value As SmiSyntax) As Integer
            Return value._tag
        End Operator

        Public Shared Operator =(a As SmiSyntax, b As SmiSyntax) As Boolean
            Return a._tag = b._tag
        End Operator

        Public Shared Operator <>(a As SmiSyntax, b As SmiSyntax) As Boolean
            Return a._tag <> b._tag
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is SmiSyntax AndAlso CType(obj, SmiSyntax)._tag = _tag
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return _tag
        End Function

        Public Overrides Function ToString() As String
            Select Case _tag
                Case &H2 : Return "Int32"
                Case &H3 : Return "Bits"
                Case &H4 : Return "OctetString"
                Case &H5 : Return "Null"
                Case &H6 : Return "Oid"
                Case &H40 : Return "IPAddress"
                Case &H41 : Return "Counter32"
                Case &H42 : Return "Gauge32"
                Case &H43 : Return "TimeTicks"
                Case &H44 : Return "Opaque"
                Case &H45 : Return "NsapAddress"
                Case &H46 : Return "Counter64"
                Case &H47 : Return "UInteger32"
                Case &H80 : Return "NoSuchObject"
                Case &H81 : Return "NoSuchInstance"
                Case &H82 : Return "EndOfMibView"
                Case &HFF : Return "Void"
                Case Else : Return _tag.ToString
            End Select
        End Function
    End Structure

End Namespace
