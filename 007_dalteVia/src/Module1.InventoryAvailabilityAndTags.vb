' Console diagnostics and helpers built on the shared mgr object and SNMP table readers. They read
' single SNMP values, turn an availability query result into a summary record, map SLA period
' names to SQL time filters, add and list tags, and walk LLDP and entity tables of devices. Device
' details always come from mgr as DeviceSettings, and most SNMP traffic goes through a network
' agent, in several places via the module-level NetworkAgentID. MonitorCiscoVPN fills that
' variable only when it is empty, CheckCiscoEntity overwrites it per device, and CheckSNMP reads
' it as it stands. Most routines swallow exceptions, so a failure shows only as missing console
' output or an empty or Nothing result.
Imports System.Threading
Imports FGGeneral
Imports MongoDB.Driver
Imports LanroZo
Imports NSWMI
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports MongoDB.Bson


Partial Module Module1


    ''' <summary>
    ''' Returns the whole ARP entry whose PhysAddress equals MacAddress as an exact string match. No
    ''' match gives Nothing from SingleOrDefault. Two or more matches, or a Nothing table, throw
    ''' inside the Try, and the function then ends without a Return, which also yields Nothing, so
    ''' callers cannot tell "absent" from "duplicated".
    ''' </summary>
    Function getIPfromArpTable(ByVal MacAddress As String, ByVal ArpTable As List(Of SNMP_ipnetToMediaTable)) As SNMP_ipnetToMediaTable

        Try
            Return ArpTable.Where(Function(x) x.PhysAddress = MacAddress).SingleOrDefault
        Catch ex As Exception

        End Try

    End Function


    ''' <summary>
    ''' Looks up the device named by My.Settings.CiscoInventoryDevice and prints three entity values
    ''' only when the settings exist, the sysObjectID is non-empty and contains the prefix tested
    ''' below, and the device is up. Any failing check, or an exception, ends silently with no
    ''' output.
    ''' </summary>
    Public Sub CiscoInventory()
        Try
            Dim D As DeviceSettings

            D = mgr.getDeviceSettings(My.Settings.CiscoInventoryDevice)

            If IsNothing(D) = False Then
                If String.IsNullOrEmpty(D.SNMP_SysObjectID) = False Then
                    If D.SNMP_SysObjectID.Contains("1.3.6.1.4.1.9") = True Then
                        If D.Status = DeviceStatus.StatusUp Then
                            ' For these two sysObjectID values the three reads are issued once
                            ' beforehand with their results discarded, so each value is queried
                            ' twice. Other devices that pass the checks go straight to the
                            ' printout.
                            If D.SNMP_SysObjectID = "1.3.6.1.4.1.9.12.3.1.3.1812" Or D.SNMP_SysObjectID = "1.3.6.1.4.1.9.12.3.1.3.1824" Then
                                SNMPGetOctetStringByDeviceSettings(D, "1.3.6.1.2.1.47.1.1.1.1.2.149")
                                SNMPGetOctetStringByDeviceSettings(D, "1.3.6.1.2.1.47.1.1.1.1.11.22")
                                SNMPGetOctetStringByDeviceSettings(D, "1.3.6.1.2.1.47.1.1.1.1.9.22")
                            End If

                            Console.WriteLine("Description " & SNMPGetOctetStringByDeviceSettings(D, "1.3.6.1.2.1.47.1.1.1.1.2.149"))
                            Console.WriteLine("Serial Number " & SNMPGetOctetStringByDeviceSettings(D, "1.3.6.1.2.1.47.1.1.1.1.11.22"))
                            Console.WriteLine("Firmware " & SNMPGetOctetStringByDeviceSettings(D, "1.3.6.1.2.1.47.1.1.1.1.9.22"))

                        End If
                    End If
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the agent's SNMP value as a string, or "" on every failure path. Those paths are an
    ''' empty NetworkAgentID, an agent mgr does not know, a Nothing result, Status False, a Nothing
    ''' value, or any exception. Result starts as Nothing, so skipping the agent call falls through
    ''' to "".
    ''' </summary>
    Function SNMPGetOctetStringByDeviceSettings(ByVal Device As DeviceSettings, ByVal OID As String) As String
        Try
            Dim Result As SNMP_Data
            Dim tmpValue As String = ""
            If String.IsNullOrEmpty(Device.NetworkAgentID) = False Then
                If mgr.NetworkAgent_Exist(Device.NetworkAgentID) Then
                    ' The timeout is taken from the SNMP credential itself; a Nothing Device or
                    ' CredentialSNMP throws here, and the Catch turns that into "".
                    Result = mgr.NetworkAgent_SNMPGet(Device.NetworkAgentID, Device.IPAddress, OID, Device.CredentialSNMP, Device.CredentialSNMP.Timeout)
                End If
            End If

            If IsNothing(Result) = False Then
                If Result.Status = True Then
                    If IsNothing(Result.Value) = False Then
                        ' A value that CType cannot turn into a String throws and also comes back
                        ' as "".
                        tmpValue = CType(Result.Value, String)
                    Else
                        tmpValue = ""
                    End If
                Else
                    tmpValue = ""
                End If
            Else
                tmpValue = ""
            End If
            Return tmpValue
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Function getMonitorAvailability(ByVal MonitorID As Integer, TimeRange As PredefinedReportTime, ByVal SLAPeriod As String) As AvailabilityByMonitor
        Dim RetValue As AvailabilityByMonitor
        Dim tmpSQL As String
        Try


            ' The predefined range is resolved against DateTime.MinValue, and the resulting
            ' TimeFrom and TimeTo are spliced into the SQL text through ToString.
            Dim TR As ReportTime = SetPredefinedReportTime(TimeRange, DateTime.MinValue)

            ' The inner query counts samples with loss 0 as available, samples with loss 100 as
            ' lost, and all samples as total, grouped by monitor agent and type. The outer query
            ' gives avail*100/total as DECIMAL(15,2). For example, 92 clean, 3 partial and 5 lost
            ' samples out of 100 give 92.00, 5 and 100. Partial-loss samples count only toward the
            ' total.
            tmpSQL = "select convert(DECIMAL(15,2),(avail * 100.0)/ total) As 'Avail %',Loss as 'Packet Loss'," & vbTab & "Total as 'Total Packets', MonitorType, MonitorAgent From " &
                     "(select sum(case when loss = 0 then 1 else 0 end) as 'Avail',sum(case when loss = 100 then 1 else 0 end) as 'Loss',count(loss) as 'Total', snmpmonitors.monitortype as 'MonitorType', snmpmonitors.monitoragent as 'MonitorAgent' from snmpdata, snmpmonitors with (NOLOCK) where snmpdata.id = snmpmonitors.id and timecollected between " & TR.TimeFrom.ToString & " and " & TR.TimeTo.ToString & " and snmpdata.id = " & MonitorID & " group by snmpmonitors.monitoragent, snmpmonitors.monitortype) as abc "

            Return RetValue

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Reads only the first row of the first table, taking columns by position: 0 as the
    ''' percentage, 1 as failed and 2 as total, which is the column order of the query in
    ''' getMonitorAvailability. An empty table, missing table or Nothing dataset throws at Rows(0)
    ''' and returns Nothing.
    ''' </summary>
    Function getDeviceAvailabilityFromDataset(ByVal Data As DataSet) As AvailabilityByDevice
        Dim RetValue As AvailabilityByDevice = Nothing
        Try
            If IsNothing(Data.Tables(0).Rows.Count) = False Then
                Dim Row As DataRow
                Row = Data.Tables(0).Rows(0)
                RetValue = New AvailabilityByDevice

                If IsDBNull(Row(0)) = False Then
                    RetValue.AvailabilityPercent = CType(Row(0), Double)
                Else
                    RetValue.AvailabilityPercent = 0
                End If

                If IsDBNull(Row(1)) = False Then
                    RetValue.AvailabilityFailed = CType(Row(1), Double)
                Else
                    RetValue.AvailabilityFailed = 0
                End If

                If IsDBNull(Row(2)) = False Then
                    RetValue.TotalAvailability = CType(Row(2), Double)
                Else
                    RetValue.TotalAvailability = 0
                End If

                ' Success is derived rather than read, so partial-loss samples count as successes.
                ' With 100 total and 5 fully lost, success is 95 even when the percentage column
                ' says 92.00.
                RetValue.AvailabilitySuccess = RetValue.TotalAvailability - RetValue.AvailabilityFailed

            End If

            Return RetValue
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a fragment beginning with "and", to be appended to an existing WHERE clause. An
    ''' empty string means no time restriction, and that is what "24x7x365", any unrecognised name
    ''' and any exception produce.
    ''' </summary>
    Function SLAPeriodToSQL(ByVal SLAPeriod As String) As String
        Try

            Select Case SLAPeriod
                Case "24x7x365"

                    Return ""

                Case "8x16x365"

                    ' timecollected is treated as seconds after 1/1/1970. Hours 8 through 16 pass
                    ' inclusively, so a sample at 16:59 is kept and one at 17:00 is dropped.
                    Return "and (datename(HOUR,DATEADD([second], timecollected, '1/1/1970')) >= 8 and datename(HOUR,DATEADD([second], timecollected, '1/1/1970')) <= 16)"

                Case "8x16xNoWeekend"
                    ' Weekends are excluded by matching the English day names 'Saturday' and
                    ' 'Sunday', which datename(dw) returns only under an English session language.
                    Return "and (datename(HOUR,DATEADD([second], timecollected, '1/1/1970')) >= 8 and datename(HOUR,DATEADD([second], timecollected, '1/1/1970')) <= 16) and not " &
                            "(datename(dw,DATEADD([second], timecollected, '1/1/1970')) = 'Saturday') and not (datename(dw,DATEADD([second], timecollected, '1/1/1970')) = 'Sunday')"

                Case Else

                    Return ""
            End Select

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Puts a fixed device name into maintenance mode and immediately takes it out again. The exit
    ''' call spells the name with different letter case, and any error from either call is ignored.
    ''' </summary>
    Sub TestMaintenance()

        Try
            mgr.Maint_DeviceEnterMaintenanceModeByDeviceName("ghs.googlehosted.com", "EVTELIN", "", False, DateTime.MinValue)

            mgr.Maint_DeviceExitMaintenanceModeByDeviceName("ghs.googlehosted.coM", "EVTELIN")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds the tag only when the existence check succeeds and its StatusText is exactly "FALSE".
    ''' Any other text with Status True does nothing, and the result of Tags_Add_Tag is not
    ''' examined.
    ''' </summary>
    Public Sub AddTAg()
        Try
            Dim TName = "Evtelin Security Server"

            Dim TagResult As ActionResult
            Dim RR As ActionResult

            RR = mgr.Tags_CheckIfExist_ByTagName(TName)

            If IsNothing(RR) = False Then
                If RR.Status = True Then
                    If RR.StatusText = "TRUE" Then
                        Console.WriteLine("Tag Already Exist")
                    ElseIf RR.StatusText = "FALSE" Then
                        TagResult = mgr.Tags_Add_Tag(TName, "")

                    End If
                Else
                    Console.WriteLine("Error whren Checking Tag " & RR.StatusText)

                End If
            Else
                Console.WriteLine("Error whren Checking Tag")
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Has no Try block, so an exception from Tags_Get_All_Tags or from printing reaches the
    ''' caller, unlike the other routines here.
    ''' </summary>
    Public Sub ListAllTags()
        Dim aa As List(Of TagData)

        aa = mgr.Tags_Get_All_Tags

        If IsNothing(aa) = False Then
            For Each tg In aa
                Console.WriteLine("TAg " & tg.TagID & " #" & tg.TagName & " " & tg.TagDescription)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Prompts for a device identifier on the console, performs one SNMP walk whose result is
    ''' discarded, then polls the two IPsec tables forever. It never returns normally; only an
    ''' exception ends it, and that exception is swallowed.
    ''' </summary>
    Private Sub MonitorCiscoVPN()
        Try
            Console.WriteLine("VPN L2L Monitor via SNMP")
            Console.WriteLine("")
            Console.WriteLine("Select devcice IP to monitor. :")

            Dim str As String = Console.ReadLine
            Console.WriteLine("")

            If String.IsNullOrEmpty(str) = False Then
                Dim D As DeviceSettings

                D = mgr.getDeviceSettings(str)

                If IsNothing(D) = False Then
                    ' An agent ID already set on the module wins over this device's own agent, so
                    ' a value left by an earlier routine decides where the polls are sent.
                    If String.IsNullOrEmpty(NetworkAgentID) Then
                        NetworkAgentID = D.NetworkAgentID
                    End If
                    Dim OID As String
                    OID = "1.3.6.1.4.1.9.9.171.1.2.3.1.7"

                    mgr.NetworkAgent_SNMPWalk(NetworkAgentID, D.IPAddress, OID, D.CredentialSNMP, 5000, SNMPWalkMethod.Walk)

                    While True
                        SNMPModule.getSNMP_IPSEC_ikePeerTable(NetworkAgentID, D.IPAddress, D.CredentialSNMP)
                        SNMPModule.getSNMP_IPSEC_PhaseTwoTable(NetworkAgentID, D.IPAddress, D.CredentialSNMP)

                        ' 300000 ms is a five-minute pause between polling rounds.
                        Thread.Sleep(300000)

                    End While

                Else
                    Console.WriteLine("Could not find Device, exiting")
                End If
            Else
                Console.WriteLine("Could not retrieve anything")
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Function WalkToCiscoIPSEC(WalkList As List(Of SNMP_Walk_Data))

    End Function

    ''' <summary>
    ''' Builds one neighbour record per LLDP remote entry and prints its details, then prints every
    ''' known interface of the device sorted by IfIndex together with the neighbours linked to it.
    ''' All agent reads use the module NetworkAgentID rather than D.NetworkAgentID, with a 3000 ms
    ''' timeout.
    ''' </summary>
    Private Sub CheckSNMP()
        Try
            Dim Snmp As New LanroZo.SNMP_Info

            Dim D As DeviceSettings
            D = mgr.getDeviceSettings(My.Settings.CheckSNMPDevice)

            Dim Cred As DeviceCredential

            Cred = D.CredentialSNMP
            Cred = D.CredentialSNMP

            Dim IF_List As List(Of SNMP_Interface)
            IF_List = mgr.SNMPGetAllInterfacesByDeviceAsList(D.IPAddress)
            If IsNothing(IF_List) Then IF_List = New List(Of SNMP_Interface)

            Dim LLDP As List(Of SNMP_lldpRemTable)
            LLDP = NetworkAgent_getLLDPRemote(NetworkAgentID, D.IPAddress, Cred, 3000)

            ' The interface list and local port table fall back to empty lists, but the remote
            ' table does not. A Nothing remote table throws in OrderBy, and the whole routine ends
            ' through the Catch with nothing printed.
            LLDP = LLDP.OrderBy(Function(l) l.lldpRemIndex).ToList

            Dim LLDP_Local As List(Of SNMP_lldpLocPortTable)
            LLDP_Local = NetworkAgent_getLLDPLocal(NetworkAgentID, D.IPAddress, Cred, 3000)
            If IsNothing(LLDP_Local) Then LLDP_Local = New List(Of SNMP_lldpLocPortTable)

            Dim LLDP_Remote_MAnAddress As List(Of SNMP_lldpRemManAddr)
            LLDP_Remote_MAnAddress = NetworkAgent_getLLDPRemoteManAddr(NetworkAgentID, D.IPAddress, Cred, 3000)

            Dim LLDP_Interface As New List(Of SNMP_LLDP_Interface)


            For Each Item In LLDP
                Dim LLDP_IF As New SNMP_LLDP_Interface
                LLDP_IF.DeviceID = D.DeviceID
                LLDP_IF.RemotePortDescription = Item.lldpRemPortDesc
                LLDP_IF.RemoteSystem = Item.lldpRemSysdesc
                LLDP_IF.RemoteChassisID = Item.lldpRemChassisId
                LLDP_IF.RemoteHostname = Item.lldpRemSysName
                LLDP_IF.RemoteLocalPortNum = Item.lldpRemLocalPortNum



                Console.WriteLine("LLDP Index " & Item.lldpRemIndex)
                ' When the remote port description is empty, the port ID is stored instead. The
                ' console lines below still print both raw values.
                If String.IsNullOrEmpty(Item.lldpRemPortDesc) Then
                    If String.IsNullOrEmpty(Item.lldpRemPortId) = False Then

                        LLDP_IF.RemotePortDescription = Item.lldpRemPortId

                    End If
                End If

                Console.WriteLine("LLDP Port Description " & Item.lldpRemPortDesc)
                Console.WriteLine("LLDP Port ID " & Item.lldpRemPortId)
                Console.WriteLine("LLDP System Description " & Item.lldpRemSysdesc)
                Console.WriteLine("LLDP System Name " & Item.lldpRemSysName)
                Console.WriteLine("LLDP System Chassis ID " & Item.lldpRemChassisId)
                Console.WriteLine("LLDP System Chassis SubType " & Item.lldpRemChassisIdSubtype.ToString)
                Console.WriteLine("LLDP Local Port Number " & Item.lldpRemLocalPortNum)

                Dim LP As SNMP_lldpLocPortTable

                ' The local port is matched on its port number and is used only for printing; it
                ' does not feed the stored record.
                LP = LLDP_Local.Where(Function(l) l.lldpLocPortNum = Item.lldpRemLocalPortNum).FirstOrDefault

                If IsNothing(LP) = False Then
                    Console.WriteLine("LLDP Local Port Description " & LP.lldpLocPortDesc)
                    Console.WriteLine("LLDP Local Port ID " & LP.lldpLocPortNum)
                End If

                Dim IF_Value As SNMP_Interface

                ' Links the neighbour to an interface by assuming the LLDP local port number
                ' equals the ifIndex. Without a match, LocalIfIndex keeps the value a new
                ' SNMP_LLDP_Interface starts with.
                IF_Value = IF_List.Where(Function(sk) sk.IfIndex = Item.lldpRemLocalPortNum).FirstOrDefault

                If IsNothing(IF_Value) = False Then
                    Console.WriteLine("LLDP Local IfIndex " & IF_Value.IfIndex)
                    LLDP_IF.LocalIfIndex = IF_Value.IfIndex
                End If

                If IsNothing(LLDP_Remote_MAnAddress) = False Then
                    Dim LRMA As List(Of SNMP_lldpRemManAddr)
                    ' Management addresses are tied to the neighbour through lldpRemIndex, so a
                    ' neighbour advertising several addresses gets all of them appended.
                    LRMA = LLDP_Remote_MAnAddress.Where(Function(l) l.lldpRemIndex = Item.lldpRemIndex).ToList

                    If IsNothing(LRMA) = False Then
                        For Each r In LRMA
                            Console.WriteLine("LLDP Management Address " & r.lldpRemManAddr)
                            Console.WriteLine("LLDP Management OID " & r.lldpRemManAddrOID)
                            LLDP_IF.RemoteManagementAddress.Add(r.lldpRemManAddr)
                        Next
                    End If
                End If

                LLDP_Interface.Add(LLDP_IF)
                Console.WriteLine("")
            Next

            Console.WriteLine("")

            ' Only interfaces present in IF_List appear in this pass. A neighbour whose local port
            ' matched no interface is shown only in the first pass. An interface with several
            ' neighbours prints one line per neighbour, and one without neighbours prints just its
            ' description and index.
            IF_List = IF_List.OrderBy(Function(i) i.IfIndex).ToList

            For Each v In IF_List
                Dim LLDP_Value As List(Of SNMP_LLDP_Interface)
                LLDP_Value = LLDP_Interface.Where(Function(x) x.LocalIfIndex = v.IfIndex).ToList

                If IsNothing(LLDP_Value) = False Then
                    If LLDP_Value.Count > 0 Then
                        For Each ll In LLDP_Value
                            If IsNothing(LLDP_Value) = False Then
                                Console.WriteLine(v.IfDescr & vbTab & " " & v.IfIndex & " " & ll.RemoteChassisID & " " & ll.RemoteHostname & " " & ll.RemotePortDescription)

                                If ll.RemoteManagementAddress.Count > 0 Then
                                    For Each p In ll.RemoteManagementAddress
                                        Console.WriteLine("LLDP Management IP " & p)
                                    Next
                                End If
                            Else
                                Console.WriteLine(v.IfDescr & vbTab & " " & v.IfIndex & " ")

                            End If
                        Next
                    Else
                        Console.WriteLine(v.IfDescr & vbTab & " " & v.IfIndex & " ")
                    End If

                End If
            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' For every device mgr returns for the OID prefix, fetches the entity table, through the
    ''' network agent when the device has one and directly otherwise. Each entity is stamped with
    ''' its DeviceID, and all of them are returned, including entities that were already stored or
    ''' are never printed.
    ''' </summary>
    Private Function CheckCiscoEntity() As List(Of SNMP_CiscoEntityPhysical)
        Dim RetValue As New List(Of SNMP_CiscoEntityPhysical)

        Try
            Dim D As List(Of DeviceSettings)
            D = mgr.getDeviceSettingsByDeviceOID("1.3.6.1.4.1.9")

            Dim CEP_List As List(Of SNMP_CiscoEntityPhysical)

            For Each dev In D
                Dim Cred As DeviceCredential = dev.CredentialSNMP
                Dim IP As String = dev.IPAddress
                ' The module NetworkAgentID is overwritten for each device, even with an empty
                ' value, and later routines that read it see the last device's agent.
                NetworkAgentID = dev.NetworkAgentID

                If String.IsNullOrEmpty(dev.NetworkAgentID) = False Then
                    CEP_List = NetworkAgent_getCiscoEntityTable(NetworkAgentID, IP, Cred, 5000)
                Else
                    CEP_List = getCiscoEntityTable(IP, Cred, 5000)
                End If

                If IsNothing(CEP_List) = False Then

                    Dim li = CEP_List.Select(Function(c) c).ToList

                    If IsNothing(li) = False Then
                        For Each Ent In li
                            Ent.DeviceID = dev.DeviceID
                            Dim RR As ActionResult
                            ' The entity is added only when the check succeeds and reports
                            ' "FALSE". An exception anywhere ends the loop, and the function
                            ' then returns the entities collected so far.
                            RR = mgr.CheckIfExist_Asset_HW_EntityPhysical(Ent.DeviceID, Ent.Index)

                            If IsNothing(RR) = False AndAlso RR.Status = True Then
                                If RR.StatusText = "FALSE" Then
                                    mgr.Add_Asset_HW_EntityPhysical(Ent)
                                End If
                            End If

                            ' Only entities with a model name and entPhysicalClass 3 are printed,
                            ' as a semicolon-separated line; the filter does not affect what is
                            ' stored or returned.
                            If String.IsNullOrEmpty(Ent.entPhysicalModelName) = False Then
                                If Ent.entPhysicalClass = 3 Then
                                    Console.WriteLine(dev.HostName & ";" & dev.IPAddress & ";" & Ent.entPhysicalDescr & ";" & Ent.entPhysicalSerialNum & ";" & Ent.entPhysicalSoftwareRev & ";" & Ent.entPhysicalHardwareRev & ";" & Ent.entPhysicalModelName & ";" & Ent.entPhysicalClass)

                                End If

                            End If
                        Next

                        RetValue.AddRange(li)
                    End If

                End If
            Next

            Return RetValue
        Catch ex As Exception
            Return RetValue
        End Try
    End Function


End Module
