''' <summary>
''' One VLAN of the CISCO-VTP-MIB vtpVlanTable.
''' </summary>
<Serializable>
Public Class SNMP_vtpVLAN
    Public Property VLANIndex As Integer
    Public Property VLANState As Integer
    Public Property VLANType As vtpVlanType
    Public Property VLANName As String
    Public Property VLANMTU As Integer
End Class
