''' <summary>
''' Kind of interface an SNMP_IfIndexOperationalStatus describes.
''' </summary>
<Serializable>
Public Enum SNMP_InterfaceType
    ''' <summary>
    ''' Zero, so a new SNMP_IfIndexOperationalStatus reports Unknown until InterfaceType is set.
    ''' </summary>
    Unknown = 0
    FibreChannel = 1
End Enum

''' <summary>
''' One row of the interface table (ifTable, ifXTable, or a fibre channel port table).
''' </summary>
<Serializable>
Public Class SNMP_IfIndexOperationalStatus
    Public Property InterfaceType As SNMP_InterfaceType
    Public Property NodeIndex As Long
    Public Property NodeDescr As String
    Public Property NodeType As Integer
    Public Property NodeMTU As Integer
    ''' <summary>
    ''' ifSpeed in bits per second. As a Gauge32 it tops out at 4294967295, about 4.29 Gbit/s.
    ''' </summary>
    Public Property NodeSpeed As Long
    Public Property NodePhysAddress As String
    ''' <summary>
    ''' 1 up, 2 down, 3 testing in both status columns; ifOperStatus also has further states.
    ''' </summary>
    Public Property NodeAdminStatus As Integer
    Public Property NodeOperStatus As Integer
    Public Property NodeLastChange As String
    Public Property NodeIfName As String
    Public Property NodeIfAlias As String
    ''' <summary>
    ''' The plain counters are Counter32 values that wrap at 4294967295. A Long holds the full range
    ''' without sign trouble.
    ''' </summary>
    Public Property NodeIfInOctets As Long
    Public Property NodeIfInUcastPkts As Long
    Public Property NodeIfInNUcastPkts As Long
    Public Property NodeIfInDiscards As Long
    Public Property NodeIfInErrors As Long
    Public Property NodeIfInUnknownProtos As Long
    Public Property NodeIfOutOctets As Long
    Public Property NodeIfOutUcastPkts As Long
    Public Property NodeIfOutNUcastPkts As Long
    Public Property NodeIfOutDiscards As Long
    Public Property NodeIfOutErrors As Long
    Public Property NodeIfOutQlen As Long
    Public Property NodeIfSpecific As Long
    ''' <summary>
    ''' ULong, because the 64-bit HC counters can pass Long.MaxValue (about 9.2e18) and reach 2^64 -
    ''' 1.
    ''' </summary>
    Public Property NodeIfHCInOctets As ULong
    Public Property NodeIfHCInUcastPkts As ULong
    Public Property NodeIfHCInNUcastPkts As ULong
    Public Property NodeIfHCOutOctets As ULong
    Public Property NodeIfHCOutUcastPkts As ULong
    Public Property NodeIfHCOutNUcastPkts As ULong

    Public Sub New()
    End Sub
End Class
