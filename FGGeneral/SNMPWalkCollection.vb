''' <summary>
''' The rows of a walk, in the order the agent returned them.
''' </summary>
<Serializable>
Public Class SNMPWalkCollection
    Inherits List(Of SNMP_Walk_Data)

    Public Sub New()
    End Sub
End Class
