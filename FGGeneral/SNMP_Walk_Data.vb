''' <summary>
''' One row of a walk: the OID, its SNMP type as text and its value.
''' </summary>
<Serializable>
Public Class SNMP_Walk_Data
    Public Property OID As String
    Public Property DataType As String
    Public Property Value As Object
    ''' <summary>The bytes of an octet string value.</summary>
    Public Property Raw As Byte()

    Public Sub New()
    End Sub
End Class
