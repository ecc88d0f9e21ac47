''' <summary>
''' One OID with the type and value to send in a Set (or Get) request.
''' </summary>
<Serializable>
Public Class SNMP_Data_Value
    Public Property OID As String
    Public Property Datatype As SNMP_DataType
    Public Property Value As Object

    Public Sub New()
    End Sub

    Public Sub New(OID As String, Datatype As SNMP_DataType, Value As Object)
        Me.OID = OID
        Me.Datatype = Datatype
        Me.Value = Value
    End Sub
End Class
