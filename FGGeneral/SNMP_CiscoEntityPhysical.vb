''' <summary>
''' One row of the ENTITY-MIB entPhysicalTable of a device, as stored in the server's asset table.
''' </summary>
<Serializable>
Public Class SNMP_CiscoEntityPhysical
    ''' <summary>
    ''' The device the row was read from, so rows of many devices can share one table.
    ''' </summary>
    Public Property DeviceID As String
    Public Property Index As Long
    Public Property entPhysicalIndex As Long
    Public Property entPhysicalDescr As String
    Public Property entPhysicalVendorType As String
    ''' <summary>
    ''' The entPhysicalIndex of the entity that contains this one, or 0 for the top of the tree.
    ''' </summary>
    Public Property entPhysicalContainedIn As Long
    Public Property entPhysicalClass As Integer
    Public Property entPhysicalParentRelPos As Long
    Public Property entPhysicalName As String
    Public Property entPhysicalHardwareRev As String
    Public Property entPhysicalFirmwareRev As String
    Public Property entPhysicalSoftwareRev As String
    Public Property entPhysicalSerialNum As String
    Public Property entPhysicalMfgName As String
    Public Property entPhysicalModelName As String
    Public Property entPhysicalAlias As String
    Public Property entPhysicalAssetID As String
    ''' <summary>
    ''' A TruthValue: 1 when the part can be replaced in the field, 2 when it cannot.
    ''' </summary>
    Public Property entPhysicalFRU As Integer
End Class
