''' <summary>
''' One member of a Cisco StackWise stack (CISCO-STACKWISE-MIB cswSwitchInfoTable).
''' </summary>
<Serializable>
Public Class SNMP_CiscoStackSwitchInfo
    ''' <summary>
    ''' The member's entPhysicalIndex, which keys cswSwitchInfoTable.
    ''' </summary>
    Public Property Index As Long
    Public Property SwitchNumCurrent As Integer
    Public Property SwitchNextReload As Integer
    ''' <summary>
    ''' 1 master, 2 member, 3 not a member, 4 standby.
    ''' </summary>
    Public Property SwitchRole As Integer
    Public Property SwitchSwPriority As Integer
    Public Property SwitchHwPriority As Integer
    Public Property SwitchState As Integer
    Public Property SwitchMacAddress As String
    Public Property SwitchSoftwareImage As String
    ''' <summary>
    ''' Watts the member can supply. SwitchPowerCommitted counts how much of it is allotted.
    ''' </summary>
    Public Property SwitchPowerBudget As Long
    Public Property SwitchPowerCommitted As Long
    Public Property SwitchSystemPowerPriority As Integer
    Public Property SwitchPoeDeviceLowPriority As Integer
    Public Property SwitchPoeDeviceHighPriority As Integer
End Class
