' Reads Cisco switch state over SNMP and turns raw walk rows into typed lists: trunk state per
' interface, untagged VLAN membership, stack members, stack ports and the physical entity table.
' The fetching methods ask the shared mgr object to walk or get-next a subtree, either through the
' network agent given by ID or, for getCiscoEntityTable, directly from this host. The table
' parsers take the row index from the last OID component and dispatch on the column prefix. The
' first column creates a record and later columns look it up by index, so they rely on the walk
' returning rows in OID order. Errors are swallowed: the trunk and stack readers return whatever
' was parsed before the failure, and the other methods return Nothing.
Imports System.Threading
Imports FGGeneral
Imports Newtonsoft.Json
Imports MongoDB.Driver
Imports MongoDB.Bson

Partial Module Module1

#Region "CISCO VLANs Functions"
    ''' <summary>
    ''' Returns one SNMP_InterfaceTrunkState per walked row, keyed by the interface index found at
    ''' the end of each OID.
    ''' </summary>
    Public Function NetworkAgent_getCiscoVlanTrunkStatusByIfIndex(NetworkAgentid As String, ip As String, Cred As FGGeneral.DeviceCredential, Timeout As Integer) As List(Of SNMP_InterfaceTrunkState)
        Dim Walk As New List(Of SNMP_Walk_Data)
        Dim iftrunkcollection As New List(Of SNMP_InterfaceTrunkState)
        Try
            ' A bulk walk of the trunk-state column through the agent; each returned row is a
            ' single column instance, so there is one walk row per interface.
            Walk = mgr.NetworkAgent_SNMPWalk(NetworkAgentid, ip, "1.3.6.1.4.1.9.9.46.1.6.1.1.14", Cred, Timeout, FGGeneral.SNMPWalkMethod.BulkWalk)

            For Each _wd As SNMP_Walk_Data In Walk
                Dim _ifTrunkstate As New SNMP_InterfaceTrunkState
                ' Some agents return OIDs with a leading dot. Stripping it keeps Split from
                ' producing an empty first element and keeps the prefix checks in the other
                ' parsers consistent.
                If _wd.OID.StartsWith(".") Then _wd.OID = Right(_wd.OID, _wd.OID.Length - 1)

                Dim IntString() As String
                Dim IfIndex As Integer
                IntString = Split(_wd.OID, ".")
                ' The index is the last dotted component, converted implicitly from string. For
                ' example, "1.3.6.1.4.1.9.9.46.1.6.1.1.14.10101" gives IfIndex 10101. A
                ' non-numeric tail throws, and the Catch then handles it.
                IfIndex = IntString(IntString.Length - 1)
                _ifTrunkstate.IfIndex = IfIndex

                ' Only the values 1 and 2 are mapped. Any other number becomes Undefined, while a
                ' non-numeric value throws in CInt and ends the loop.
                Select Case CInt(_wd.Value)
                    Case 1
                        _ifTrunkstate.TrunkState = FGGeneral.Interface_TrunkState.On
                    Case 2
                        _ifTrunkstate.TrunkState = FGGeneral.Interface_TrunkState.Off
                    Case Else
                        _ifTrunkstate.TrunkState = FGGeneral.Interface_TrunkState.Undefined
                End Select
                iftrunkcollection.Add(_ifTrunkstate)
            Next
            Return iftrunkcollection
        Catch ex As System.Exception
            Return iftrunkcollection
        Finally
            ' Return has already captured the list reference before Finally runs, so clearing
            ' these locals does not affect what the caller receives.
            Walk = Nothing
            iftrunkcollection = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds an SNMP credential from a plain community string and version, then sends one get-next
    ''' on the untagged membership column. The timeout is fixed at 2000 instead of taken from the
    ''' caller.
    ''' </summary>
    Public Function NetworkAgent_getCiscoVlanMemberShipUntagged(NetworkAgentID As String, ip As String, community As String, version As Integer) As ArrayList
        Try
            Dim oid As SNMP_Data_Value
            Dim oids As New List(Of SNMP_Data_Value)
            ' The request value is a NULL placeholder, since get-next only needs the OID to start
            ' from.
            oid = New SNMP_Data_Value("1.3.6.1.4.1.9.9.68.1.2.2.1.1", FGGeneral.SNMP_DataType.NULL, Nothing)
            oids.Add(oid)
            Dim cred As New FGGeneral.DeviceCredential
            cred.CredentialType = DeviceCredentialType.SNMP
            cred.CommunityRead = community
            cred.ProtocolVersion = version
            ' Wraps the agent's result array in an ArrayList. Any failure, including in the
            ' request, yields Nothing instead of an empty list.
            Return New ArrayList(mgr.NetworkAgent_SNMPgetnextArray(NetworkAgentID, ip, oids, cred, 2000))
        Catch ex As System.Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds one SNMP_CiscoStackSwitchInfo per stack member by walking the stack switch table and
    ''' filling each record column by column.
    ''' </summary>
    Public Function NetworkAgent_getCiscoStackTable(NetworkAgentid As String, ip As String, Cred As FGGeneral.DeviceCredential, Timeout As Integer) As List(Of SNMP_CiscoStackSwitchInfo)
        Dim Walk As New List(Of SNMP_Walk_Data)
        Dim CiscoStack As New List(Of SNMP_CiscoStackSwitchInfo)
        Try
            ' A bulk walk of the whole switch table returns every column in OID order. All column
            ' 1 rows therefore arrive before any column 2 row, which the Find calls below depend
            ' on.
            Walk = mgr.NetworkAgent_SNMPWalk(NetworkAgentid, ip, "1.3.6.1.4.1.9.9.500.1.2.1", Cred, Timeout, FGGeneral.SNMPWalkMethod.BulkWalk)

            For Each _wd As SNMP_Walk_Data In Walk
                If _wd.OID.StartsWith(".") Then _wd.OID = Right(_wd.OID, _wd.OID.Length - 1)

                Dim IntString() As String = Split(_wd.OID, ".")
                Dim IfIndex As Integer = IntString(IntString.Length - 1)

                ' Select Case True takes the first prefix that matches. The trailing dot in each
                ' prefix stops "…1.1.1." from also matching column "…1.1.10." through "…1.1.13.".
                Select Case True
                    ' Column 1 is the only place a record is created. Every other column only
                    ' updates an existing record.
                    Case _wd.OID.StartsWith("1.3.6.1.4.1.9.9.500.1.2.1.1.1.")
                        Dim CiscoSwitch As New SNMP_CiscoStackSwitchInfo
                        CiscoSwitch.Index = IfIndex
                        CiscoSwitch.SwitchNumCurrent = CInt(_wd.Value)
                        CiscoStack.Add(CiscoSwitch)
                    Case _wd.OID.StartsWith("1.3.6.1.4.1.9.9.500.1.2.1.1.2.")
                        Dim Index As Long : Index = IntString(IntString.Length - 1)
                        ' Find returns Nothing when no record has this index. Setting a property
                        ' on it then throws, and the Catch returns the records built so far, some
                        ' of them only partly filled.
                        CiscoStack.Find(Function(p) p.Index = Index).SwitchNextReload = CInt(_wd.Value)
                    Case _wd.OID.StartsWith("1.3.6.1.4.1.9.9.500.1.2.1.1.3.")
                        Dim Index As Long : Index = IntString(IntString.Length - 1)
                        CiscoStack.Find(Function(p) p.Index = Index).SwitchRole = CInt(_wd.Value)
                    Case _wd.OID.StartsWith("1.3.6.1.4.1.9.9.500.1.2.1.1.4.")
                        Dim Index As Long : Index = IntString(IntString.Length - 1)
                        CiscoStack.Find(Function(p) p.Index = Index).SwitchSwPriority = CInt(_wd.Value)
                    Case _wd.OID.StartsWith("1.3.6.1.4.1.9.9.500.1.2.1.1.5.")
                        Dim Index As Long : Index = IntString(IntString.Length - 1)
                        CiscoStack.Find(Function(p) p.Index = Index).SwitchHwPriority = CInt(_wd.Value)
                    Case _wd.OID.StartsWith("1.3.6.1.4.1.9.9.500.1.2.1.1.6.")
                        Dim Index As Long : Index = IntString(IntString.Length - 1)
                        CiscoStack.Find(Function(p) p.Index = Index).SwitchState = CInt(_wd.Value)
                    Case _wd.OID.StartsWith("1.3.6.1.4.1.9.9.500.1.2.1.1.7.")
                        Dim Index As Long : Index = IntString(IntString.Length - 1)
                        ' The MAC column is converted from the row's raw octets rather than its
                        ' string Value.
                        CiscoStack.Find(Function(p) p.Index = Index).SwitchMacAddress = FGGeneral.mdSyslogFunctions.SNMPOctetToMAC(_wd.Raw)
                    Case _wd.OID.StartsWith("1.3.6.1.4.1.9.9.500.1.2.1.1.8.")
                        Dim Index As Long : Index = IntString(IntString.Length - 1)
                        CiscoStack.Find(Function(p) p.Index = Index).SwitchSoftwareImage = _wd.Value.ToString
                    Case _wd.OID.StartsWith("1.3.6.1.4.1.9.9.500.1.2.1.1.9.")
                        Dim Index As Long : Index = IntString(IntString.Length - 1)
                        CiscoStack.Find(Function(p) p.Index = Index).SwitchPowerBudget = CInt(_wd.Value)
                    Case _wd.OID.StartsWith("1.3.6.1.4.1.9.9.500.1.2.1.1.10.")
                        Dim Index As Long : Index = IntString(IntString.Length - 1)
                        CiscoStack.Find(Function(p) p.Index = Index).SwitchPowerCommitted = CInt(_wd.Value)
                    Case _wd.OID.StartsWith("1.3.6.1.4.1.9.9.500.1.2.1.1.11.")
                        Dim Index As Long : Index = IntString(IntString.Length - 1)
                        CiscoStack.Find(Function(p) p.Index = Index).SwitchSystemPowerPriority = CInt(_wd.Value)
                    Case _wd.OID.StartsWith("1.3.6.1.4.1.9.9.500.1.2.1.1.12.")
                        Dim Index As Long : Index = IntString(IntString.Length - 1)
                        CiscoStack.Find(Function(p) p.Index = Index).SwitchPoeDeviceLowPriority = CInt(_wd.Value)
                    Case _wd.OID.StartsWith("1.3.6.1.4.1.9.9.500.1.2.1.1.13.")
                        Dim Index As Long : Index = IntString(IntString.Length - 1)
                        CiscoStack.Find(Function(p) p.Index = Index).SwitchPoeDeviceHighPriority = CInt(_wd.Value)

                End Select
            Next
            Return CiscoStack
        Catch ex As System.Exception
            Return CiscoStack
        Finally
            Walk = Nothing
            CiscoStack = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the switch table, applied to the stack port table. Here column 1
    ''' (operational status) creates each port record and column 2 adds the neighbor.
    ''' </summary>
    Public Function NetworkAgent_getCiscoStackPortInfo(NetworkAgentid As String, ip As String, Cred As FGGeneral.DeviceCredential, Timeout As Integer) As List(Of SNMP_CiscoStackPortInfo)
        Dim Walk As New List(Of SNMP_Walk_Data)
        Dim CiscoStack As New List(Of SNMP_CiscoStackPortInfo)
        Try
            Walk = mgr.NetworkAgent_SNMPWalk(NetworkAgentid, ip, "1.3.6.1.4.1.9.9.500.1.2.2", Cred, Timeout, FGGeneral.SNMPWalkMethod.BulkWalk)

            For Each _wd As SNMP_Walk_Data In Walk
                If _wd.OID.StartsWith(".") Then _wd.OID = Right(_wd.OID, _wd.OID.Length - 1)

                Dim IntString() As String = Split(_wd.OID, ".")
                Dim IfIndex As Integer = IntString(IntString.Length - 1)

                Select Case True
                    Case _wd.OID.StartsWith("1.3.6.1.4.1.9.9.500.1.2.2.1.1.")
                        Dim CiscoStackPort As New SNMP_CiscoStackPortInfo
                        CiscoStackPort.Index = IfIndex
                        CiscoStackPort.StackPortOperStatus = CInt(_wd.Value)
                        CiscoStack.Add(CiscoStackPort)
                    Case _wd.OID.StartsWith("1.3.6.1.4.1.9.9.500.1.2.2.1.2.")
                        Dim Index As Long : Index = IntString(IntString.Length - 1)
                        ' The neighbor arrives as a number and is stored as its decimal string.
                        ' For example, a value of 2 becomes "2".
                        CiscoStack.Find(Function(p) p.Index = Index).StackPortNeighbor = CStr(CInt(_wd.Value))
                End Select
            Next
            Return CiscoStack
        Catch ex As System.Exception
            Return CiscoStack
        Finally
            Walk = Nothing
            CiscoStack = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Walks the physical entity table directly from this host with the community and version in
    ''' Cred, not through a talritix. Returns Nothing on failure.
    ''' </summary>
    Public Function getCiscoEntityTable(ip As String, Cred As FGGeneral.DeviceCredential, Timeout As Integer) As List(Of SNMP_CiscoEntityPhysical)
        Dim Walk As New List(Of SNMP_Walk_Data)
        Try
            ' The Timeout argument is not passed on. The walk uses only the community string and
            ' protocol version taken from Cred.
            Return WalkToCiscoEntityTable(mgr.SNMPWalkSubtree2(ip, Cred.CommunityRead, Cred.ProtocolVersion, "1.3.6.1.2.1.47.1.1.1"))
        Catch ex As System.Exception
            Return Nothing
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Fetches the same entity subtree as getCiscoEntityTable, but through the agent with a bulk
    ''' walk, and hands the rows to the same parser.
    ''' </summary>
    Public Function NetworkAgent_getCiscoEntityTable(NetworkAgentid As String, ip As String, Cred As FGGeneral.DeviceCredential, Timeout As Integer) As List(Of SNMP_CiscoEntityPhysical)
        Dim Walk As New List(Of SNMP_Walk_Data)
        Try
            Return WalkToCiscoEntityTable(mgr.NetworkAgent_SNMPWalk(NetworkAgentid, ip, "1.3.6.1.2.1.47.1.1.1", Cred, Timeout, FGGeneral.SNMPWalkMethod.BulkWalk))
        Catch ex As System.Exception
            Return Nothing
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Turns entity walk rows into SNMP_CiscoEntityPhysical records keyed by the trailing OID
    ''' index. Shared by both entity fetchers so their output is identical.
    ''' </summary>
    Public Function WalkToCiscoEntityTable(WalkCollection As List(Of SNMP_Walk_Data)) As List(Of SNMP_CiscoEntityPhysical)
        Dim CiscoEntityCollection As New List(Of SNMP_CiscoEntityPhysical)
        Try
            ' When the input is Nothing, execution skips to the end of the function without a
            ' Return, so VB yields Nothing.
            If Not IsNothing(WalkCollection) Then
                For Each _wd As SNMP_Walk_Data In WalkCollection
                    If _wd.OID.StartsWith(".") Then _wd.OID = Right(_wd.OID, _wd.OID.Length - 1)

                    Dim IntString() As String
                    Dim IfIndex As Integer
                    IntString = Split(_wd.OID, ".")
                    IfIndex = IntString(IntString.Length - 1)
                    Select Case True
                        ' Column 1 rows create a record holding the index value.
                        Case _wd.OID.StartsWith("1.3.6.1.2.1.47.1.1.1.1.1.")
                            Dim objSNMPciscoEntityPhysical As New SNMP_CiscoEntityPhysical
                            objSNMPciscoEntityPhysical.Index = IfIndex
                            objSNMPciscoEntityPhysical.entPhysicalIndex = CInt(_wd.Value)
                            CiscoEntityCollection.Add(objSNMPciscoEntityPhysical)
                        ' Column 2 rows also add a new record for their index. Later columns then
                        ' update whichever record with that index Find returns first.
                        Case _wd.OID.StartsWith("1.3.6.1.2.1.47.1.1.1.1.2.")
                            Dim objSNMPciscoEntityPhysical As New SNMP_CiscoEntityPhysical
                            objSNMPciscoEntityPhysical.Index = IfIndex
                            objSNMPciscoEntityPhysical.entPhysicalDescr = _wd.Value.ToString
                            CiscoEntityCollection.Add(objSNMPciscoEntityPhysical)
                        Case _wd.OID.StartsWith("1.3.6.1.2.1.47.1.1.1.1.3.")
                            ' For columns 3 to 16, a missing record makes the assignment throw.
                            ' Unlike the stack readers, the Catch here discards everything and
                            ' returns Nothing.
                            Dim Index As Long : Index = IntString(IntString.Length - 1)
                            CiscoEntityCollection.Find(Function(p) p.Index = Index).entPhysicalVendorType = _wd.Value.ToString
                        Case _wd.OID.StartsWith("1.3.6.1.2.1.47.1.1.1.1.4.")
                            Dim Index As Long : Index = IntString(IntString.Length - 1)
                            CiscoEntityCollection.Find(Function(p) p.Index = Index).entPhysicalContainedIn = CInt(_wd.Value)
                        Case _wd.OID.StartsWith("1.3.6.1.2.1.47.1.1.1.1.5.")
                            Dim Index As Long : Index = IntString(IntString.Length - 1)
                            ' The class value goes through ToString before CInt, so the value must
                            ' be a numeric string or number.
                            CiscoEntityCollection.Find(Function(p) p.Index = Index).entPhysicalClass = CInt(_wd.Value.ToString)
                        Case _wd.OID.StartsWith("1.3.6.1.2.1.47.1.1.1.1.6.")
                            Dim Index As Long : Index = IntString(IntString.Length - 1)
                            CiscoEntityCollection.Find(Function(p) p.Index = Index).entPhysicalParentRelPos = CInt(_wd.Value)
                        Case _wd.OID.StartsWith("1.3.6.1.2.1.47.1.1.1.1.7.")
                            Dim Index As Long : Index = IntString(IntString.Length - 1)
                            CiscoEntityCollection.Find(Function(p) p.Index = Index).entPhysicalName = _wd.Value.ToString
                        Case _wd.OID.StartsWith("1.3.6.1.2.1.47.1.1.1.1.8.")
                            Dim Index As Long : Index = IntString(IntString.Length - 1)
                            CiscoEntityCollection.Find(Function(p) p.Index = Index).entPhysicalHardwareRev = _wd.Value.ToString
                        Case _wd.OID.StartsWith("1.3.6.1.2.1.47.1.1.1.1.9.")
                            Dim Index As Long : Index = IntString(IntString.Length - 1)
                            CiscoEntityCollection.Find(Function(p) p.Index = Index).entPhysicalFirmwareRev = _wd.Value.ToString
                        Case _wd.OID.StartsWith("1.3.6.1.2.1.47.1.1.1.1.10.")
                            Dim Index As Long : Index = IntString(IntString.Length - 1)
                            CiscoEntityCollection.Find(Function(p) p.Index = Index).entPhysicalSoftwareRev = _wd.Value.ToString
                        Case _wd.OID.StartsWith("1.3.6.1.2.1.47.1.1.1.1.11.")
                            Dim Index As Long : Index = IntString(IntString.Length - 1)
                            CiscoEntityCollection.Find(Function(p) p.Index = Index).entPhysicalSerialNum = _wd.Value.ToString
                        Case _wd.OID.StartsWith("1.3.6.1.2.1.47.1.1.1.1.12.")
                            Dim Index As Long : Index = IntString(IntString.Length - 1)
                            CiscoEntityCollection.Find(Function(p) p.Index = Index).entPhysicalMfgName = _wd.Value.ToString
                        Case _wd.OID.StartsWith("1.3.6.1.2.1.47.1.1.1.1.13.")
                            Dim Index As Long : Index = IntString(IntString.Length - 1)
                            CiscoEntityCollection.Find(Function(p) p.Index = Index).entPhysicalModelName = _wd.Value.ToString
                        Case _wd.OID.StartsWith("1.3.6.1.2.1.47.1.1.1.1.14.")
                            Dim Index As Long : Index = IntString(IntString.Length - 1)
                            CiscoEntityCollection.Find(Function(p) p.Index = Index).entPhysicalAlias = _wd.Value.ToString
                        Case _wd.OID.StartsWith("1.3.6.1.2.1.47.1.1.1.1.15.")
                            Dim Index As Long : Index = IntString(IntString.Length - 1)
                            CiscoEntityCollection.Find(Function(p) p.Index = Index).entPhysicalAssetID = _wd.Value.ToString
                        Case _wd.OID.StartsWith("1.3.6.1.2.1.47.1.1.1.1.16.")
                            Dim Index As Long : Index = IntString(IntString.Length - 1)
                            CiscoEntityCollection.Find(Function(p) p.Index = Index).entPhysicalFRU = CInt(_wd.Value)
                    End Select
                Next
                ' Reached only for a non-null input. An empty walk returns an empty list, not
                ' Nothing.
                Return CiscoEntityCollection
            End If
        Catch ex As System.Exception
            ' Any parsing failure, such as a non-numeric index or a row whose index has no record,
            ' makes the whole table Nothing.
            Return Nothing
        Finally
        End Try
    End Function

#End Region 'VLANs

End Module
