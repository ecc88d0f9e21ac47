' Creates, activates, reads and removes IP SLA monitor rows under the 1.3.6.1.4.1.9.9.42 subtree,
' and adds thin wrappers that pass fixed table OIDs to SNMPGetNextArray. Creating a monitor first
' calls getNextIPSLAIndex to pick a free row index. It then writes that row's columns in one
' SNMPSetArray request while the status column asks for createAndWait, sets the status to 1 in a
' second request, and saves the running configuration. readLatestIPSLA_MonitorValue reads two
' result columns for the same index through SNMPGet, and clearSNMP_IPSLA_Monitor takes the row out
' of service and destroys it. Every public method here catches its own exceptions and reports
' failure through its return value: False, -1, an empty string, Nothing or a Status flag.
Option Explicit On
Imports FGGeneral
Imports Org.Snmp

Partial Public Class SNMP_Info

    ''' <summary>
    ''' Collects every column of one new monitor row in a single varbind list so they reach the
    ''' agent in one SNMPSetArray request, then activates the row in a separate set. On success
    ''' Status is True and IPSLAIndex holds the chosen row. A failed set gives Status False with
    ''' that set's StatusText. An exception gives the fixed text "Failed to Add IP SLA Monitor".
    ''' </summary>
    Public Function setSNMP_IPSLA_Monitor(ByVal ipaddress As String, ByVal readcommunity As String, ByVal writecommunity As String, ByVal Version As Integer, ByVal IPSLA_Monitor As SNMP_rttMonitor) As SNMP_IPSLAData
        Dim constFuncName As String = "setSNMP_IPSLA_Monitor"

        ' The result object is created before the Try so that the Catch branch can fill it in and
        ' return it.
        Dim setReturnData As New SNMP_IPSLAData
        Try
            Dim setSNMPData As New SNMP_Data
            ' Every varbind for the new row is appended here, and each OID ends with the same row
            ' index suffix.
            Dim setSNMPDataValueList As New ArrayList
            Dim setSNMPDataValue As SNMP_Data_Value

            ' The index comes from a walk done with the read community, so it reflects the rows
            ' that exist at that moment. A result of 0 (all of 1–255 taken) or -1 (walk failed)
            ' makes the test below skip every branch.
            Dim IPSLA_Monitor_Index As Integer = getNextIPSLAIndex(ipaddress, readcommunity, version)

            If IPSLA_Monitor_Index > 0 Then
                ' The chosen index is stored on the monitor object, so every OID below and the
                ' activation set after the array set use the same suffix.
                IPSLA_Monitor.rttMonCtrlAdminIndex = IPSLA_Monitor_Index

                ' Each protocol branch writes its own set of columns. Any protocol value other
                ' than icmpEcho, udpJitter and tcpConnect adds nothing to the list.
                If IPSLA_Monitor.rttMonEchoAdminProtocol = IPSLA_RTT_Monitor_Protocols.icmpEcho Then
                    'rttMonCtrlAdminStatus   createAndWait
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.1.1.9." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.INTEGER, 5)
                    setSNMPDataValueList.Add(setSNMPDataValue)
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.1.1.4." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.INTEGER, IPSLA_Monitor.rttMonCtrlAdminRttType)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonEchoAdminProtocol
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.2.1.1." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.INTEGER, IPSLA_Monitor.rttMonEchoAdminProtocol)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonCtrlAdminTag()
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.1.1.3." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.STRING, IPSLA_Monitor.rttMonCtrlAdminTag)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonEchoAdminSourceAddress
                    If IsNothing(IPSLA_Monitor.rttMonEchoAdminSourceAddress) = False Then
                        ' The source address is optional. It is sent only when the string is
                        ' neither Nothing nor empty; otherwise no source column is written for the
                        ' row.
                        If IPSLA_Monitor.rttMonEchoAdminSourceAddress.Length > 0 Then
                            setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.2.1.6." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.IP_ADDRESS, IPSLA_Monitor.rttMonEchoAdminSourceAddress)
                            setSNMPDataValueList.Add(setSNMPDataValue)
                        End If
                    End If

                    'rttMonEchoAdminTartgetAddress
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.2.1.2." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.IP_ADDRESS, IPSLA_Monitor.rttMonEchoAdminTartgetAddress)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonCtrlAdminFrequency
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.1.1.6." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.INTEGER, IPSLA_Monitor.rttMonCtrlAdminFrequency)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonEchoAdminPktDataRequestSize
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.2.1.3." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.INTEGER, IPSLA_Monitor.rttMonEchoAdminPktDataRequestSize)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonScheduleAdminRttStartTime
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.5.1.2." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.TimeTicks, IPSLA_Monitor.rttMonScheduleAdminRttStartTime)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonScheduleAdminRttLife
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.5.1.1." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.INTEGER, IPSLA_Monitor.rttMonScheduleAdminRttLife)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    ' Column 1.3.6.1.4.1.9.9.42.1.2.1.1.10 is set to 1 in the icmpEcho and
                    ' tcpConnect branches but not in the udpJitter branch.
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.1.1.10." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.INTEGER, 1)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                ElseIf IPSLA_Monitor.rttMonEchoAdminProtocol = IPSLA_RTT_Monitor_Protocols.udpJitter Then
                    'rttMonCtrlAdminStatus   createAndWait
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.1.1.9." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.INTEGER, 5)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonCtrlAdminRttType  echo
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.1.1.4." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.INTEGER, IPSLA_Monitor.rttMonCtrlAdminRttType)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonEchoAdminProtocol
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.2.1.1." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.INTEGER, IPSLA_Monitor.rttMonEchoAdminProtocol)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonCtrlAdminTag()
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.1.1.3." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.STRING, IPSLA_Monitor.rttMonCtrlAdminTag)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonEchoAdminTartgetAddress
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.2.1.11." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.STRING, IPSLA_Monitor.rttMonEchoAdminTartgetAddressString)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonEchoAdminSourceAddress
                    If IsNothing(IPSLA_Monitor.rttMonEchoAdminSourceAddress) = False Then
                        If IPSLA_Monitor.rttMonEchoAdminSourceAddress.Length > 0 Then
                            setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.2.1.6." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.IP_ADDRESS, IPSLA_Monitor.rttMonEchoAdminSourceAddress)
                            setSNMPDataValueList.Add(setSNMPDataValue)
                        End If
                    End If

                    'rttMonCtrlAdminFrequency
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.1.1.6." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.INTEGER, IPSLA_Monitor.rttMonCtrlAdminFrequency)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonScheduleAdminRttStartTime
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.5.1.2." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.TimeTicks, IPSLA_Monitor.rttMonScheduleAdminRttStartTime)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonScheduleAdminRttLife
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.5.1.1." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.INTEGER, IPSLA_Monitor.rttMonScheduleAdminRttLife)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                ElseIf IPSLA_Monitor.rttMonEchoAdminProtocol = IPSLA_RTT_Monitor_Protocols.tcpConnect Then

                    'rttMonCtrlAdminStatus   createAndWait
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.1.1.9." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.INTEGER, 5)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonCtrlAdminRttType  echo
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.1.1.4." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.INTEGER, IPSLA_Monitor.rttMonCtrlAdminRttType)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonEchoAdminProtocol
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.2.1.1." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.INTEGER, IPSLA_Monitor.rttMonEchoAdminProtocol)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonCtrlAdminTag()
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.1.1.3." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.STRING, IPSLA_Monitor.rttMonCtrlAdminTag)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonEchoAdminSourceAddress
                    If IsNothing(IPSLA_Monitor.rttMonEchoAdminSourceAddress) = False Then
                        If IPSLA_Monitor.rttMonEchoAdminSourceAddress.Length > 0 Then
                            setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.2.1.6." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.IP_ADDRESS, IPSLA_Monitor.rttMonEchoAdminSourceAddress)
                            setSNMPDataValueList.Add(setSNMPDataValue)
                        End If
                    End If

                    'rttMonEchoAdminTartgetAddress
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.2.1.2." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.IP_ADDRESS, IPSLA_Monitor.rttMonEchoAdminTartgetAddress)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonEchoAdminTargetPort
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.2.1.5." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.INTEGER, IPSLA_Monitor.rttMonEchoAdminTargetPort)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonEchoAdminControlEnable
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.2.1.8." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.INTEGER, IPSLA_Monitor.rttMonEchoAdminControlEnable)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonCtrlAdminFrequency
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.1.1.6." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.INTEGER, IPSLA_Monitor.rttMonCtrlAdminFrequency)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonScheduleAdminRttStartTime
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.5.1.2." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.TimeTicks, IPSLA_Monitor.rttMonScheduleAdminRttStartTime)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    'rttMonScheduleAdminRttLife
                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.5.1.1." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.INTEGER, IPSLA_Monitor.rttMonScheduleAdminRttLife)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                    setSNMPDataValue = New SNMP_Data_Value("1.3.6.1.4.1.9.9.42.1.2.1.1.10." & IPSLA_Monitor.rttMonCtrlAdminIndex, SNMP_DataType.INTEGER, 1)
                    setSNMPDataValueList.Add(setSNMPDataValue)

                End If
            End If

            ' All collected columns go out in one request using the write community. Activation is
            ' attempted only if this request reports success.
            setSNMPData = SNMPSetArray(ipaddress, writecommunity, Version, setSNMPDataValueList)
            If setSNMPData.Status Then
                ' A second, separate set changes the status column from createAndWait (5) to 1,
                ' the RowStatus active value. Activation is therefore requested only after the
                ' request that created and filled the row has succeeded.
                Dim tmpSNMPData As SNMP_Data = SNMPSet(ipaddress, writecommunity, Version, "1.3.6.1.4.1.9.9.42.1.2.1.1.9." & IPSLA_Monitor.rttMonCtrlAdminIndex, 1, SNMP_DataType.INTEGER)
                If tmpSNMPData.Status Then
                    ' The running configuration is saved only after activation succeeds. Its
                    ' result is not used, so Status True depends only on the two sets.
                    CiscoSaveRunningConfig(ipaddress, readcommunity, writecommunity, Version)
                    setReturnData.Status = True
                    setReturnData.IPSLAIndex = IPSLA_Monitor.rttMonCtrlAdminIndex
                Else
                    ' On an activation failure IPSLAIndex is left at its default, so callers
                    ' should test Status before using the index.
                    setReturnData.Status = False
                    setReturnData.StatusText = tmpSNMPData.StatusText
                End If
            Else
                ' A failed array set is passed through unchanged, including its StatusText.
                setReturnData.Status = setSNMPData.Status
                setReturnData.StatusText = setSNMPData.StatusText
            End If
            setSNMP_IPSLA_Monitor = setReturnData
        Catch ex As Exception
            ' An exception replaces the status text with a fixed message, and the exception's own
            ' message is not kept.
            setReturnData.Status = False
            setReturnData.StatusText = "Failed to Add IP SLA Monitor"
            setSNMP_IPSLA_Monitor = setReturnData
        End Try

    End Function

    ''' <summary>
    ''' Finds the lowest unused row index from 1 to 255 by walking column
    ''' 1.3.6.1.4.1.9.9.42.1.2.1.1.2 and treating each entry's last OID component as an index in
    ''' use. For example, entries ending in .1, .2 and .4 give the set {1, 2, 4} and the result 3,
    ''' and an empty walk gives 1. If all of 1–255 are taken, the loop ends without assigning and
    ''' the function returns Integer's default 0. Any exception returns -1.
    ''' </summary>
    Public Function getNextIPSLAIndex(ByVal ipaddress As String, ByVal readCommunity As String, ByVal version As Integer) As Integer
        Dim constFuncName As String = "getNextIPSLAIndex"

        Try
            '*****************************************************************************
            Dim getVLANMembershipTrunkPortsListWalkData As FGGeneral.SNMPWalkCollection
            ' The indices are stored as SortedList keys, so the Contains check below is a key
            ' lookup.
            Dim IPSLAList As New SortedList
            Dim IPSLA_Index As Integer
            Dim tmpOidArray As String()
            '*****************************************************************************
            getVLANMembershipTrunkPortsListWalkData = WalkSubTree(ipaddress, readCommunity, version, "1.3.6.1.4.1.9.9.42.1.2.1.1.2")
            If getVLANMembershipTrunkPortsListWalkData.Count > 0 Then
                For Each SNMPWalkData As FGGeneral.SNMP_Walk_Data In getVLANMembershipTrunkPortsListWalkData
                    ' The row index is the final dot-separated part of the returned OID. CInt
                    ' throws on a non-numeric part, which ends in -1 through the Catch.
                    tmpOidArray = Split(SNMPWalkData.OID, ".")
                    IPSLA_Index = CInt(tmpOidArray(tmpOidArray.Length - 1))
                    ' SortedList.Add throws on a key that is already present, so a walk that
                    ' returns the same index twice also ends in -1.
                    IPSLAList.Add(IPSLA_Index, IPSLA_Index)
                Next
                ' Scanning upward from 1 reuses gaps left by deleted rows before moving above the
                ' highest index in use.
                For tmpIndex As Integer = 1 To 255
                    If IPSLAList.Contains(tmpIndex) = False Then
                        getNextIPSLAIndex = tmpIndex
                        Exit Function
                    End If
                Next
            Else
                getNextIPSLAIndex = 1
            End If
        Catch ex As Exception
            getNextIPSLAIndex = -1
        End Try
    End Function

    ''' <summary>
    ''' Removes a monitor row with three ordered sets using the write community, then saves the
    ''' running configuration. True means only that no exception was raised: each SNMPSet result is
    ''' stored in returnData and replaced by the next one without being inspected.
    ''' </summary>
    Public Function clearSNMP_IPSLA_Monitor(ByVal ipaddress As String, ByVal readCommunity As String, ByVal writeCommunity As String, ByVal version As Integer, ByVal monitorIndex As Integer) As Boolean
        Dim constFuncName As String = "clearSNMP_IPSLA_Monitor"

        Try
            Dim returnData As SNMP_Data
            Const notInService As Integer = 2
            Const notReady As Integer = 3
            Const destroy As Integer = 6

            ' The first set targets a different table, column 1.3.6.1.4.1.9.9.42.1.2.9.1.10, for
            ' the same index. It runs before the main row's status is touched.
            returnData = SNMPSet(ipaddress, writeCommunity, version, "1.3.6.1.4.1.9.9.42.1.2.9.1.10." & monitorIndex, notReady, SNMP_DataType.INTEGER)
            ' The main row's status is moved to notInService first and destroyed in a separate,
            ' later request, in that fixed order.
            returnData = SNMPSet(ipaddress, writeCommunity, version, "1.3.6.1.4.1.9.9.42.1.2.1.1.9." & monitorIndex, notInService, SNMP_DataType.INTEGER)
            returnData = SNMPSet(ipaddress, writeCommunity, version, "1.3.6.1.4.1.9.9.42.1.2.1.1.9." & monitorIndex, destroy, SNMP_DataType.INTEGER)
            ' The configuration is saved after all three sets, whatever their individual results
            ' were.
            CiscoSaveRunningConfig(ipaddress, readCommunity, writeCommunity, version)
            clearSNMP_IPSLA_Monitor = True
        Catch ex As Exception
            clearSNMP_IPSLA_Monitor = False
        End Try
    End Function

    '=====================================================================================================================================
    Public Function SNMPGet(ByVal ipaddress As String, ByVal readcommunity As String, ByVal version As Integer, ByVal OID As String, Optional ByVal Timeout As Integer = 5000) As String
        ' Sends a single GET request for one OID and returns the first variable binding's value as
        ' text. Any exception, such as a timeout or an empty response, makes it return an empty
        ' string instead.
        Dim constFuncName As String = "SNMPGet"

        Try
            Dim _Snmp As New Snmp_pp.Snmp(False)
            Dim destAddress As New Snmp_pp.UdpAddress(ipaddress)
            Dim SnmpVer As Snmp_pp.SnmpVersion
            ' Only versions 1 and 2 are mapped. Any other value leaves SnmpVer at its enum
            ' default.
            If version = 1 Then
                SnmpVer = Snmp_pp.SnmpVersion.ver1
            ElseIf version = 2 Then
                SnmpVer = Snmp_pp.SnmpVersion.ver2
            End If
            ' The caller's Timeout, 5000 by default, is passed to the target together with the
            ' read community.
            Dim Target As New Snmp_pp.CTarget(destAddress, SnmpVer, readcommunity, "", 3, Timeout)
            Dim StartingOid As New Snmp_pp.Oid(OID)
            Dim NewResultVb As New Snmp_pp.Vb(StartingOid)
            Dim oPdu As New Snmp_pp.Pdu(Snmp_pp.PduType.pGetRequest, StartingOid)
            ' Only Vbs(0) is read, matching the single OID placed in the request PDU.
            Dim returnData As String = _Snmp.Invoke(oPdu, Target).Vbs(0).Value.ToString
            _Snmp.Dispose()
            StartingOid = Nothing
            oPdu = Nothing
            SNMPGet = returnData
        Catch ex As Exception
            SNMPGet = ""
        End Try
    End Function
    ''' <summary>
    ''' Reads two columns of the 1.3.6.1.4.1.9.9.42.1.2.10.1 table for MonitorIndex: column 2
    ''' decides success and column 1 becomes Value. A column-2 value of exactly "1" gives Status
    ''' True, StatusText "ok" and DataLoss 0. Any other text, including the empty string SNMPGet
    ''' returns on failure, gives Status False, that raw text as StatusText, and DataLoss 100.
    ''' </summary>
    Public Function readLatestIPSLA_MonitorValue(ByVal ipaddress As String, ByVal readcommunity As String, ByVal version As Integer, ByVal MonitorIndex As Integer) As SNMP_Data
        Dim constFuncName As String = "readLatestIPSLA_MonitorValue"

        Dim returnData As New SNMP_Data
        Try
            ' One poll: returnData is handed back after the first reading.
            While True
                ' Both reads use the read community and a fixed 5000 timeout, and they are sent as
                ' two separate requests.
                Dim SNMPValue As String = SNMPGet(ipaddress, readcommunity, version, "1.3.6.1.4.1.9.9.42.1.2.10.1.2." & MonitorIndex, 5000)
                Dim SNMPValue2 As String = SNMPGet(ipaddress, readcommunity, version, "1.3.6.1.4.1.9.9.42.1.2.10.1.1." & MonitorIndex, 5000)
                If SNMPValue = "1" Then
                    ' OID names column 1 in both outcomes because that column supplies Value.
                    returnData.OID = "1.3.6.1.4.1.9.9.42.1.2.10.1.1." & MonitorIndex
                    returnData.Status = True
                    returnData.StatusText = "ok"
                    returnData.Value = SNMPValue2
                    returnData.DataLoss = 0
                Else
                    returnData.OID = "1.3.6.1.4.1.9.9.42.1.2.10.1.1." & MonitorIndex
                    returnData.Status = False
                    returnData.StatusText = SNMPValue
                    returnData.Value = SNMPValue2
                    returnData.DataLoss = 100
                End If
                Return returnData
            End While
        Catch ex As Exception
            ' On an exception, DataType is set to "integer", the exception message becomes
            ' StatusText, and Value is cleared.
            returnData.DataType = "integer"
            returnData.OID = "1.3.6.1.4.1.9.9.42.1.2.10.1.1." & MonitorIndex
            returnData.Status = False
            returnData.StatusText = ex.Message
            returnData.Value = Nothing
            readLatestIPSLA_MonitorValue = returnData
        End Try
    End Function

    ''' <summary>
    ''' Builds a list of SNMP_Data_Value entries that carry only an OID and a type, with Nothing as
    ''' the value, and passes it with the caller's community and version to SNMPGetNextArray. The
    ''' returned list is handed back unchanged, and Nothing is returned on any exception; the
    ''' wrappers below follow the same pattern. The first OID here is the one
    ''' getCiscoVlanTrunkStatus uses, and the second is the one getCiscoVlanMemberShipUntagged uses.
    ''' </summary>
    Public Function getCiscoPortSecurityStatus(ByVal ip As String, ByVal community As String, ByVal version As Integer) As ArrayList
        Dim constFuncName As String = "getAllCDPEntries"

        Try
            Dim SNMPData_Value As SNMP_Data_Value
            Dim SNMPData_ValueList As New ArrayList
            SNMPData_Value = New SNMP_Data_Value("1.3.6.1.4.1.9.9.46.1.6.1.1.14", SNMP_DataType.INTEGER, Nothing)
            SNMPData_ValueList.Add(SNMPData_Value)
            SNMPData_Value = New SNMP_Data_Value("1.3.6.1.4.1.9.9.68.1.2.2.1.1", SNMP_DataType.INTEGER, Nothing)
            SNMPData_ValueList.Add(SNMPData_Value)

            Dim NeighborList As New ArrayList
            getCiscoPortSecurityStatus = SNMPGetNextArray(ip, community, version, SNMPData_ValueList)

        Catch ex As Exception
            getCiscoPortSecurityStatus = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Single-entry form of the second request made by getCiscoPortSecurityStatus.
    ''' </summary>
    Public Function getCiscoVlanMemberShipUntagged(ByVal ip As String, ByVal community As String, ByVal version As Integer) As ArrayList
        Dim constFuncName As String = "getAllCDPEntries"

        Try
            Dim SNMPData_Value As SNMP_Data_Value
            Dim SNMPData_ValueList As New ArrayList
            SNMPData_Value = New SNMP_Data_Value("1.3.6.1.4.1.9.9.68.1.2.2.1.1", SNMP_DataType.INTEGER, Nothing)
            SNMPData_ValueList.Add(SNMPData_Value)

            Dim NeighborList As New ArrayList
            getCiscoVlanMemberShipUntagged = SNMPGetNextArray(ip, community, version, SNMPData_ValueList)

        Catch ex As Exception
            getCiscoVlanMemberShipUntagged = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Requests columns 3 and 4 of table 1.3.6.1.4.1.9.9.23.1.2.1.1 together in one list.
    ''' </summary>
    Public Function getCiscoCDPCache(ByVal ip As String, ByVal community As String, ByVal version As Integer) As ArrayList
        Dim constFuncName As String = "getAllCDPEntries"

        Try
            Dim SNMPData_Value As SNMP_Data_Value
            Dim SNMPData_ValueList As New ArrayList
            SNMPData_Value = New SNMP_Data_Value("1.3.6.1.4.1.9.9.23.1.2.1.1.3", SNMP_DataType.INTEGER, Nothing)
            SNMPData_ValueList.Add(SNMPData_Value)
            SNMPData_Value = New SNMP_Data_Value("1.3.6.1.4.1.9.9.23.1.2.1.1.4", SNMP_DataType.INTEGER, Nothing)
            SNMPData_ValueList.Add(SNMPData_Value)

            Dim NeighborList As New ArrayList
            getCiscoCDPCache = SNMPGetNextArray(ip, community, version, SNMPData_ValueList)

        Catch ex As Exception
            getCiscoCDPCache = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Starts from the broader prefix 1.3.6.1.4.1.9.9.23.1.2, which is a prefix of both OIDs used
    ''' by getCiscoCDPCache.
    ''' </summary>
    Public Function getCiscoAllCDPEntries(ByVal ip As String, ByVal community As String, ByVal version As Integer) As ArrayList
        Dim constFuncName As String = "getAllCDPEntries"

        Try
            Dim SNMPData_Value As SNMP_Data_Value
            Dim SNMPData_ValueList As New ArrayList
            SNMPData_Value = New SNMP_Data_Value("1.3.6.1.4.1.9.9.23.1.2", SNMP_DataType.INTEGER, Nothing)
            SNMPData_ValueList.Add(SNMPData_Value)

            Dim NeighborList As New ArrayList
            getCiscoAllCDPEntries = SNMPGetNextArray(ip, community, version, SNMPData_ValueList)

        Catch ex As Exception
            getCiscoAllCDPEntries = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Uses the 1.0.8802.1.1.2.1.4 subtree with the STRING type.
    ''' </summary>
    Public Function getCiscoRemoteLLDPEntries(ByVal ip As String, ByVal community As String, ByVal version As Integer) As ArrayList
        Dim constFuncName As String = "getCiscoRemoteLLDPEntries"

        Try
            Dim SNMPData_Value As SNMP_Data_Value
            Dim SNMPData_ValueList As New ArrayList
            SNMPData_Value = New SNMP_Data_Value("1.0.8802.1.1.2.1.4", SNMP_DataType.STRING, Nothing)
            SNMPData_ValueList.Add(SNMPData_Value)

            Dim NeighborList As New ArrayList
            getCiscoRemoteLLDPEntries = SNMPGetNextArray(ip, community, version, SNMPData_ValueList)

        Catch ex As Exception
            getCiscoRemoteLLDPEntries = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Starts from 1.0.8802.1, which is a prefix of the OID getCiscoRemoteLLDPEntries uses, so it
    ''' names a wider subtree with the same STRING type.
    ''' </summary>
    Public Function getCiscoLocalLLDPEntries(ByVal ip As String, ByVal community As String, ByVal version As Integer) As ArrayList
        Dim constFuncName As String = "getCiscoLocalLLDPEntries"

        Try
            Dim SNMPData_Value As SNMP_Data_Value
            Dim SNMPData_ValueList As New ArrayList
            SNMPData_Value = New SNMP_Data_Value("1.0.8802.1", SNMP_DataType.STRING, Nothing)
            SNMPData_ValueList.Add(SNMPData_Value)

            Dim NeighborList As New ArrayList
            getCiscoLocalLLDPEntries = SNMPGetNextArray(ip, community, version, SNMPData_ValueList)

        Catch ex As Exception
            getCiscoLocalLLDPEntries = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same single OID as the first entry of getCiscoPortSecurityStatus.
    ''' </summary>
    Public Function getCiscoVlanTrunkStatus(ByVal ip As String, ByVal community As String, ByVal version As Integer) As ArrayList
        Dim constFuncName As String = "getVlanTrunkStatus"

        Try
            Dim SNMPData_Value As SNMP_Data_Value
            Dim SNMPData_ValueList As New ArrayList
            SNMPData_Value = New SNMP_Data_Value("1.3.6.1.4.1.9.9.46.1.6.1.1.14", SNMP_DataType.INTEGER, Nothing)
            SNMPData_ValueList.Add(SNMPData_Value)

            Dim NeighborList As New ArrayList
            getCiscoVlanTrunkStatus = SNMPGetNextArray(ip, community, version, SNMPData_ValueList)

        Catch ex As Exception
            getCiscoVlanTrunkStatus = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Requests the 1.3.6.1.4.1.9.9.512.1.1.1 subtree with the INTEGER type through the same
    ''' SNMPGetNextArray path as the other wrappers.
    ''' </summary>
    Public Function getCiscoWLANConfig(ByVal ip As String, ByVal community As String, ByVal version As Integer) As ArrayList
        Dim constFuncName As String = "getCiscoWLANConfig"

        Try
            Dim SNMPData_Value As SNMP_Data_Value
            Dim SNMPData_ValueList As New ArrayList
            SNMPData_Value = New SNMP_Data_Value("1.3.6.1.4.1.9.9.512.1.1.1", SNMP_DataType.INTEGER, Nothing)
            SNMPData_ValueList.Add(SNMPData_Value)

            Dim NeighborList As New ArrayList
            getCiscoWLANConfig = SNMPGetNextArray(ip, community, version, SNMPData_ValueList)

        Catch ex As Exception
            getCiscoWLANConfig = Nothing
        End Try
    End Function
End Class
