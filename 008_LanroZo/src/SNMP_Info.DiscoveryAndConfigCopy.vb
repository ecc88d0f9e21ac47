' Discovers device resources over SNMP and starts a configuration save through SNMP sets.
' SNMPGetNextArray does the shared work: it takes an ordered list of column OIDs, walks them
' together with repeated GetNext requests, and returns one Vb array per row, with entries in the
' same order as the OIDs passed in. DiscoverFibreChanelPorts and the storage half of
' DiscoverHostResouces read each row's columns by that position, so reordering a request list
' changes which field each value lands in. CPU and per-process lookups use WalkSubTree on a single
' column instead. Several methods catch every exception and return Nothing, so callers must treat
' Nothing as failure.
Imports System.Runtime.InteropServices

Imports System.Net.Dns

Imports Org.Snmp.Snmp_pp
Imports FGGeneral
Partial Public Class SNMP_Info




#Region "CIOLOUPE"

#End Region

    ''' <summary>
    ''' Builds one port record per table row. The five OIDs below are walked in lockstep, so in each
    ''' returned row index 0 is the port index, 1 the node type, 2 the operational status, 3 the
    ''' admin status and 4 the physical address. The fifth column comes from a different table and
    ''' is paired with the others only by walk position. A non-numeric value in any of the first
    ''' four columns makes CInt throw, and the whole result becomes Nothing.
    ''' </summary>
    Public Function DiscoverFibreChanelPorts(ipaddress As String, Community As String, Version As Short) As ArrayList

        Try

            Dim objValuesize As FGGeneral.SNMP_Data_Value
            Dim listobjValues As New ArrayList
            Dim portList As New ArrayList

            objValuesize = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.1588.2.1.1.1.6.2.1.1", FGGeneral.SNMP_DataType.String, Nothing)
            listobjValues.Add(objValuesize)
            objValuesize = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.1588.2.1.1.1.6.2.1.2", FGGeneral.SNMP_DataType.String, Nothing)
            listobjValues.Add(objValuesize)
            objValuesize = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.1588.2.1.1.1.6.2.1.4", FGGeneral.SNMP_DataType.String, Nothing)
            listobjValues.Add(objValuesize)
            objValuesize = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.1588.2.1.1.1.6.2.1.5", FGGeneral.SNMP_DataType.String, Nothing)
            listobjValues.Add(objValuesize)
            objValuesize = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.1588.2.1.1.1.7.2.1.4", FGGeneral.SNMP_DataType.String, Nothing)
            listobjValues.Add(objValuesize)

            Dim res As ArrayList = SNMPGetNextArray(ipaddress, Community, Version, listobjValues)
            If Not IsNothing(res) Then
                Dim tmpList As New ArrayList
                For Each varb As Vb() In res
                    Dim port As New FGGeneral.SNMP_IfIndexOperationalStatus
                    port.InterfaceType = FGGeneral.SNMP_InterfaceType.FibreChannel
                    ' The same index value feeds both the numeric index and the description, e.g.
                    ' index 3 gives "Data Port-3".
                    port.NodeIndex = CInt(varb(0).Value.ToString)
                    port.NodeDescr = "Data Port-" & varb(0).Value.ToString
                    port.NodeAdminStatus = CInt(varb(3).Value.ToString)
                    port.NodeOperStatus = CInt(varb(2).Value.ToString)
                    port.NodeType = CInt(varb(1).Value.ToString)
                    ' A physical address that is not an OctetStr leaves NodePhysAddress unset
                    ' instead of failing the row.
                    If varb(4).Value.SmiSyntax = SmiSyntax.OctetStr Then
                        Dim octStr As OctetStr = CType(varb(4).Value, OctetStr)
                        ' An empty octet string is skipped because Left would then get a length of
                        ' -1 and throw.
                        If octStr.Length > 0 Then
                            Dim macAddr As String
                            Dim bytes() As Byte = octStr.Bytes
                            macAddr = ""
                            Dim hexByte As String = ""
                            ' Each byte becomes two uppercase hex digits followed by a colon. For
                            ' example, bytes 0x10, 0x0A, 0xFF give "10:0A:FF:" before the trailing
                            ' colon is cut.
                            For idx As Integer = 0 To bytes.Length - 1
                                hexByte = Hex(bytes(idx))
                                If hexByte.Length <> 2 Then
                                    hexByte = "0" & hexByte
                                End If
                                macAddr = macAddr & hexByte & ":"
                            Next
                            macAddr = Left(macAddr, Len(macAddr) - 1)
                            port.NodePhysAddress = macAddr
                        End If
                    End If
                    portList.Add(port)
                Next
                Return portList
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Walks several columns at once. Each response PDU is cloned into the next request, so every
    ''' column advances from the OID it last returned. Only the first OID decides when to stop. An
    ''' empty snmpValues list makes snmpValues(0) throw, and the method returns Nothing.
    ''' writecommunity is used as both the read and the write community of the target.
    ''' </summary>
    Public Function SNMPGetNextArray(ipaddress As String, writecommunity As String, version As Integer, snmpValues As ArrayList) As ArrayList

        Dim sd As New FGGeneral.SNMP_Data
        Dim snmpSession As Snmp = Nothing

        Try

            snmpSession = New Snmp(False)
            Dim resultList As New ArrayList
            Dim address As New UdpAddress(ipaddress)
            Dim ver As SnmpVersion
            ' Only 1 and 2 are mapped to a protocol version.
            If version = 1 Then
                ver = SnmpVersion.SNMPv1
            ElseIf version = 2 Then
                ver = SnmpVersion.SNMPv2c
            End If

            Dim vbs(snmpValues.Count - 1) As Vb
            Dim firstValue As FGGeneral.SNMP_Data_Value = CType(snmpValues(0), FGGeneral.SNMP_Data_Value)
            Dim rootOid As New Oid(firstValue.OID)
            Dim lastOid As Oid = Nothing
            Dim target As New CTarget(address, ver, writecommunity, writecommunity)
            Dim idx As Integer = 0

            For Each value As FGGeneral.SNMP_Data_Value In snmpValues
                Dim curOid As New Oid(value.OID)
                ' GetNext ignores request values, so these are placeholders that only fix each
                ' varbind's syntax. TimeTicks and IPAddress still convert value.Value.
                Select Case value.Datatype
                    Case FGGeneral.SNMP_DataType.Integer
                        Dim intVal As New SnmpInt32(0)
                        vbs(idx) = New Vb(curOid, intVal)
                    Case FGGeneral.SNMP_DataType.String
                        Dim strVal As New OctetStr("")
                        vbs(idx) = New Vb(curOid, strVal)
                    Case FGGeneral.SNMP_DataType.TimeTicks
                        Dim ticksVal As New TimeTicks(CLng(value.Value))
                        vbs(idx) = New Vb(curOid, ticksVal)
                    Case FGGeneral.SNMP_DataType.IPAddress
                        Dim ipBytes(3) As Byte
                        Dim parts() As String = Split(CStr(value.Value), ".")
                        ipBytes(0) = CByte(parts(0))
                        ipBytes(1) = CByte(parts(1))
                        ipBytes(2) = CByte(parts(2))
                        ipBytes(3) = CByte(parts(3))
                        Dim ipVal As New OctetStr(ipBytes)
                        vbs(idx) = New Vb(curOid, ipVal)
                End Select
                idx += 1
            Next

            Dim reqPdu As New Pdu(PduType.GetNext, vbs)
            Do
                Dim respPdu As Pdu = snmpSession.Invoke(reqPdu, target)
                Dim respVbs() As Vb = Nothing
                ' Stop when the agent repeats the previous first OID, which means no progress, or
                ' when the first OID leaves the root subtree. For example, with root
                ' 1.3.6.1.2.1.25.2.3.1.1, a reply of 1.3.6.1.2.1.25.2.3.1.1.4 is kept, but
                ' 1.3.6.1.2.1.25.2.3.1.2.1 ends the walk. The check runs before the row is stored,
                ' so the out-of-range row is dropped.
                If (Not IsNothing(lastOid) AndAlso respPdu(0).Oid.ToString = lastOid.ToString) OrElse Not respPdu(0).Oid.StartsWith(rootOid) Then
                    Exit Do
                End If
                lastOid = respPdu(0).Oid
                If respPdu.Count > 0 Then
                    respVbs = respPdu.Vbs
                    resultList.Add(respVbs)
                End If
                ' Reusing the response varbinds as the next request's OIDs is what moves the walk
                ' forward. Without it the same first row would be fetched forever.
                reqPdu = reqPdu.Clone(respPdu.Vbs)
            Loop

            Return resultList

        Catch ex As Exception
            Return Nothing
        Finally
            ' Disposing in Finally releases the session on the normal return and on the exception
            ' path alike.
            If Not IsNothing(snmpSession) Then
                snmpSession.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Runs SNMPGetNextArray on seven columns against a fixed host and discards the rows. Any
    ''' exception is swallowed.
    ''' </summary>
    Public Sub testgetNextArray()
        Try

            Dim objValuesize As FGGeneral.SNMP_Data_Value
            Dim listobjValues As New ArrayList

            objValuesize = New FGGeneral.SNMP_Data_Value("1.3.6.1.2.1.25.2.3.1.1", FGGeneral.SNMP_DataType.Integer, Nothing)
            listobjValues.Add(objValuesize)
            objValuesize = New FGGeneral.SNMP_Data_Value("1.3.6.1.2.1.25.2.3.1.2", FGGeneral.SNMP_DataType.Integer, Nothing)
            listobjValues.Add(objValuesize)
            objValuesize = New FGGeneral.SNMP_Data_Value("1.3.6.1.2.1.25.2.3.1.3", FGGeneral.SNMP_DataType.Integer, Nothing)
            listobjValues.Add(objValuesize)
            objValuesize = New FGGeneral.SNMP_Data_Value("1.3.6.1.2.1.25.2.3.1.4", FGGeneral.SNMP_DataType.Integer, Nothing)
            listobjValues.Add(objValuesize)
            objValuesize = New FGGeneral.SNMP_Data_Value("1.3.6.1.2.1.25.2.3.1.5", FGGeneral.SNMP_DataType.Integer, Nothing)
            listobjValues.Add(objValuesize)
            objValuesize = New FGGeneral.SNMP_Data_Value("1.3.6.1.2.1.25.2.3.1.6", FGGeneral.SNMP_DataType.Integer, Nothing)
            listobjValues.Add(objValuesize)
            objValuesize = New FGGeneral.SNMP_Data_Value("1.3.6.1.2.1.25.2.3.1.7", FGGeneral.SNMP_DataType.Integer, Nothing)
            listobjValues.Add(objValuesize)

            SNMPGetNextArray("10.1.101.201", "public", 1, listobjValues)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Writes three integer columns of the same row, 27, with writeCommunity. It then waits a fixed
    ''' three seconds and reads that row's state column with readCommunity. There is no retry, so a
    ''' copy that is still running after the wait reads as a value other than 3 and the method
    ''' returns False.
    ''' </summary>
    Public Function CiscoSaveRunningConfig(device As String, readCommunity As String, writeCommunity As String, Version As Integer) As Boolean

        Try

            SNMPSet(device, writeCommunity, Version, "1.3.6.1.4.1.9.9.96.1.1.1.1.3.27", 4, FGGeneral.SNMP_DataType.Integer)
            SNMPSet(device, writeCommunity, Version, "1.3.6.1.4.1.9.9.96.1.1.1.1.4.27", 3, FGGeneral.SNMP_DataType.Integer)
            SNMPSet(device, writeCommunity, Version, "1.3.6.1.4.1.9.9.96.1.1.1.1.14.27", 1, FGGeneral.SNMP_DataType.Integer)
            System.Threading.Thread.Sleep(3000)
            Dim sd As FGGeneral.SNMP_Data = getSNMP_Data(device, readCommunity, writeCommunity, "1.3.6.1.4.1.9.9.96.1.1.1.1.10.27", Version)
            ' True means the read succeeded and the copy state is successful (3). The value read
            ' is printed. An exception falls through and returns False.
            If sd.Status AndAlso sd.Value.ToString = "3" Then
                Console.WriteLine("Return Val " & sd.Value.ToString)
                Return True
            Else
                Return False
            End If

        Catch ex As Exception

        End Try

    End Function

    Public Function DiscoverHostResouces(IPAddress As String, Community As String, Version As Integer) As ArrayList

        Try

            ' CPU entries come from a walk of one column, and each returned OID becomes a monitor.
            ' Descriptions are numbered from zero because index starts at its default of 0, giving
            ' "CPU 0", "CPU 1" and so on. If the walk returns Nothing, For Each throws and the
            ' method returns Nothing.
            Dim Monconfigs As New MonitorListCollection
            Dim ressourceList As New ArrayList
            Dim cpu_oids As SNMPWalkCollection = getHostRessources_CPU_OIDS(IPAddress, Community, Version)
            Dim index As Integer
            For Each wd As SNMP_Walk_Data In cpu_oids
                Dim config As New SNMPMonitorConfiguration
                config.MonAgentType = MonitorAgentType.snmp
                config.MonType = MonitorType.cpu
                config.OID = wd.OID
                config.Description = "CPU " & index.ToString
                config.Active = True
                ressourceList.Add(config)
                index += 1
            Next

            Dim listobjValues As New ArrayList
            Dim objValuesize As FGGeneral.SNMP_Data_Value

            objValuesize = New FGGeneral.SNMP_Data_Value("1.3.6.1.2.1.25.2.3.1.1", FGGeneral.SNMP_DataType.Integer, Nothing)
            listobjValues.Add(objValuesize)
            objValuesize = New FGGeneral.SNMP_Data_Value("1.3.6.1.2.1.25.2.3.1.2", FGGeneral.SNMP_DataType.Integer, Nothing)
            listobjValues.Add(objValuesize)
            objValuesize = New FGGeneral.SNMP_Data_Value("1.3.6.1.2.1.25.2.3.1.3", FGGeneral.SNMP_DataType.Integer, Nothing)
            listobjValues.Add(objValuesize)
            objValuesize = New FGGeneral.SNMP_Data_Value("1.3.6.1.2.1.25.2.3.1.4", FGGeneral.SNMP_DataType.Integer, Nothing)
            listobjValues.Add(objValuesize)
            objValuesize = New FGGeneral.SNMP_Data_Value("1.3.6.1.2.1.25.2.3.1.5", FGGeneral.SNMP_DataType.Integer, Nothing)
            listobjValues.Add(objValuesize)
            objValuesize = New FGGeneral.SNMP_Data_Value("1.3.6.1.2.1.25.2.3.1.6", FGGeneral.SNMP_DataType.Integer, Nothing)
            listobjValues.Add(objValuesize)
            Dim varb() As Vb

            ' The storage rows hold six columns in request order: 0 is the row's index value, 1
            ' its type OID and 2 its description.
            Dim res As ArrayList = SNMPGetNextArray(IPAddress, Community, Version, listobjValues)
            If Not IsNothing(res) Then
                For Each varb In res
                    Dim config As New SNMPMonitorConfiguration
                    config.MonAgentType = MonitorAgentType.snmp
                    config.MonType = MonitorType.Storage
                    ' config.OID receives the first column's value, the row index reported by the
                    ' agent, not a full OID string.
                    config.OID = varb(0).Value.ToString
                    config.Description = varb(2).Value.ToString
                    ' Only rows whose type column equals this fixed OID are marked active. All
                    ' other storage rows are still added, with Active left at its default.
                    If varb(1).Value.ToString = "1.3.6.1.2.1.25.2.1.4" Then
                        config.Active = True
                    End If

                    ressourceList.Add(config)
                Next
                Return ressourceList
            Else
                ' A failed storage walk discards the CPU entries already built and returns Nothing
                ' for the whole discovery.
                Return Nothing
            End If
        Catch ex As Exception

            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Delegates to WalkSubTree on a single column and returns its collection as is. Any exception
    ''' becomes Nothing.
    ''' </summary>
    Public Function getHostRessources_CPU_OIDS(ipaddress As String, Community As String, Version As Integer) As SNMPWalkCollection
        Try

            Dim res As New ArrayList
            Dim resarray As New SNMPWalkCollection
            Return WalkSubTree(ipaddress, Community, Version, "1.3.6.1.2.1.25.3.3.1.2")

        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Public Function getHostRessourcesTotalMem(ipAddress As String, Community As String, Version As Integer) As Long
        Try
            ' hrMemorySize in kilobytes, as the agent reports it. No answer ("") falls into the Catch.
            Return CLng(SNMPGet(ipAddress, Community, Version, "1.3.6.1.2.1.25.2.2.0"))
        Catch ex As Exception
            ' Nothing converts to 0 in a Long function, so a failed read cannot be told apart from
            ' a reported size of zero.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Walks one column subtree through WalkSubTree and returns the collection unchanged.
    ''' Exceptions yield Nothing.
    ''' </summary>
    Public Function getHostRessourcesMemForProc(ipaddress As String, Community As String, version As Integer) As SNMPWalkCollection

        Try

            Dim res As New SNMPWalkCollection
            Return WalkSubTree(ipaddress, Community, version, "1.3.6.1.2.1.25.5.1.1.2")
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Public Function ConfigDeviceForIPSLA_Monitoring(ipaddress As String, readcommunity As String, Writecommunity As String, version As Integer) As Boolean

        Try

        Catch ex As Exception

        End Try

    End Function


End Class
