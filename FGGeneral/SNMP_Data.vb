''' <summary>
''' Result of one SNMP request: Status/StatusText tell how it went, Value holds what came back.
''' </summary>
<Serializable>
Public Class SNMP_Data
    Public Property Status As Boolean
    Public Property StatusText As String
    Public Property OID As String
    Public Property DataType As String
    ''' <summary>A String, a number, an ArrayList or the Vb array of the response.</summary>
    Public Property Value As Object
    ''' <summary>Milliseconds from request to answer.</summary>
    Public Property ResponseTime As Long
    ''' <summary>Percent of the requests lost.</summary>
    Public Property DataLoss As Integer

    Public Sub New()
    End Sub
End Class
