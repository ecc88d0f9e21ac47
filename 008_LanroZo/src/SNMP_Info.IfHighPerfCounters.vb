' Polls one network interface over SNMP for its admin and operational status, its last-change
' time, its 64-bit traffic counters and its 32-bit discard, error and queue-length counters,
' sending one Get request per OID. Each reply is converted to a .NET value according to its SMI
' syntax, then routed by OID into a SNMP_IfIndexOperationalStatus record. Results are not returned
' to the caller. They go out through the ReturnSNMPInOutAllCounters event, which is flagged as
' failed if any request failed, and each caught problem is also reported through ReturnError. The
' session is disposed whether the poll succeeds or fails.
Imports System.Math
Imports System.Data.SqlClient
Imports System.IO.StringReader
Imports FGGeneral
Imports Org.Snmp
Imports Org.Snmp.Snmp_pp



Partial Public Class SNMP_Info



    ''' <summary>
    ''' Always returns Nothing, so data reaches the caller only through events. Ifinterface is
    ''' appended as the last OID arc, so it must be the device's interface index. MonitorTime and
    ''' InterfaceType are passed unchanged to the counters event.
    ''' </summary>
    Public Function getSNMP_IfInterfaceHighPerfCounter(ByVal ipaddress As String, _
  ByVal readcommunity As String, ByVal writeCommunity As String _
  , ByVal Ifinterface As Integer, ByVal MonitorTime As Date, _
       Optional ByVal OldUptime As Long = 0, _
       Optional ByVal InterfaceType As Integer = 0) As String

        Try

            ' These are reached through the type name, so they are shared settings. Assigning them
            ' here also changes the defaults for any other SNMP work in the process.
            Snmp_pp.SnmpTarget.DefaultTimeout = _GlobalTimeout
            Snmp_pp.SnmpTarget.DefaultRetries = _GlobalRetries

            Dim requestOid As String
            ' Declared outside the inner Try so that both its Catch and its Finally can dispose
            ' the session.
            Dim s As Snmp = Nothing
            Dim oid As String = ""
            ' Both accumulate across the loop. One failed OID marks the whole poll as failed, and
            ' errormessage keeps only the message of the last failure.
            Dim errormessage As String = ""
            Dim InErrors As Boolean = False

            Try

                ' Fourteen column OIDs, each later suffixed with the interface index. Their order
                ' only sets the request order, because each value is routed by its OID in the
                ' second Select below.
                Dim Snmptable As New ArrayList

                Snmptable.Add("1.3.6.1.2.1.2.2.1.7") 'adminstatus
                Snmptable.Add("1.3.6.1.2.1.2.2.1.8") 'operatorstatus
                Snmptable.Add("1.3.6.1.2.1.2.2.1.9") 'lastafterstatechange

                Snmptable.Add("1.3.6.1.2.1.31.1.1.1.6") 'Interface Highperformance IN Octal CounterTable
                Snmptable.Add("1.3.6.1.2.1.31.1.1.1.7") 'Interface Highperformance IN INUcastPkts CounterTable
                Snmptable.Add("1.3.6.1.2.1.31.1.1.1.8") 'Interface HighPerformance IN NUcastPkts CounterTable
                Snmptable.Add("1.3.6.1.2.1.2.2.1.13") 'Interface IN Discards Counter
                Snmptable.Add("1.3.6.1.2.1.2.2.1.14") 'Interface IN Errors Counter
                Snmptable.Add("1.3.6.1.2.1.31.1.1.1.10") 'Interface Highperformance IN UnknownProts CounterTable
                Snmptable.Add("1.3.6.1.2.1.31.1.1.1.11") 'Interface Highperformance OUT Octal CounterTable
                Snmptable.Add("1.3.6.1.2.1.31.1.1.1.12") 'Interface Highperformance Out INUcastPkts CounterTable
                Snmptable.Add("1.3.6.1.2.1.2.2.1.19") 'Interface OUT Discards Counter
                Snmptable.Add("1.3.6.1.2.1.2.2.1.20") 'Interface OUT Errors Counter
                Snmptable.Add("1.3.6.1.2.1.2.2.1.21") 'Interface OUT QLEN Counter

                s = New Snmp(False)

                Dim peer As New UdpAddress(ipaddress)
                Dim version As SnmpVersion = 1
                Dim t As CTarget = New CTarget(peer, version, readcommunity, writeCommunity)

                Dim snmpvalues As New ArrayList

                Dim index As Integer
                Dim length As Integer

                Dim SNMP_If As New SNMP_IfIndexOperationalStatus

                index = Ifinterface

                For length = 0 To Snmptable.Count - 1

                    ' For example, column 1.3.6.1.2.1.2.2.1.8 with Ifinterface 3 gives the request
                    ' OID 1.3.6.1.2.1.2.2.1.8.3.
                    oid = Snmptable(length) & "." & index
                    requestOid = oid

                    Dim o As Oid = New Oid(requestOid)
                    Dim v As Vb = New Vb(o)


                    ' One Get per OID means fourteen round trips. The loop carries on after a
                    ' failure, so an unreachable device makes each request wait out its own
                    ' timeout and retries.
                    Dim pdu As Pdu = New Pdu(PduType.Get, o)

                    Dim T1 As Object
                    T1 = Nothing


                    Try
                        ' Only the first varbind of the response is read, matching the single OID
                        ' in the request. A value that is not a SnmpSyntax makes the CType below
                        ' fail, and the general Catch handles it.
                        Dim Test As Object = s.Invoke(pdu, t).Vbs(0).Value

                        ' check result
                        Select Case (CType(Test, SnmpSyntax)).SmiSyntax
                            ' Each case replaces T1 with a value of a fixed .NET type. Counters,
                            ' gauges and time ticks become Long, 64-bit counters become ULong,
                            ' integers become Integer, and addresses and strings become String. A
                            ' syntax with no case leaves T1 as Nothing.
                            Case SmiSyntax.SMI_CNTR32
                                Dim tmpCnt32 As Counter32 = CType(Test, Counter32)

                                T1 = CType(T1, Long)

                                T1 = tmpCnt32.ValueAsInt64


                            ' The Counter64 value stays a ULong, so values above Long.MaxValue
                            ' survive until the CULng conversion in the routing Select.
                            Case SmiSyntax.SMI_CNTR64
                                Dim tmpCnt64 As Counter64 = CType(Test, Counter64)
                                T1 = CType(T1, ULong)

                                T1 = tmpCnt64.Value

                            Case SmiSyntax.SMI_GAUGE32
                                Dim tmpGauge32 As Gauge32 = CType(Test, Gauge32)
                                T1 = CType(T1, Long)


                                T1 = tmpGauge32.ValueAsInt64

                            Case SmiSyntax.SMI_INT32
                                Dim tmpInt32 As SnmpInt32 = CType(Test, SnmpInt32)
                                T1 = CType(T1, Integer)
                                T1 = tmpInt32.Value


                            Case SmiSyntax.SMI_IP_ADDR
                                Dim tmpIp As IpAddress = CType(Test, IpAddress)
                                T1 = CType(T1, String)


                                T1 = tmpIp.ToString()

                            Case SmiSyntax.SMI_OCTET_STRING

                                Dim tmpStr As OctetStr = CType(Test, OctetStr)
                                T1 = CType(T1, String)

                                ' Formats a physical address as hex. Each byte becomes two
                                ' uppercase hex digits followed by a colon, so bytes 0x0A, 0x1B,
                                ' 0xFF give "0A:1B:FF:" before the trailing colon is trimmed.
                                If Snmptable(length) = "1.3.6.1.2.1.2.2.1.6" Then
                                    Dim ibytes() As Byte
                                    ibytes = CType(tmpStr, OctetStr).Bytes

                                    T1 = ""

                                    Dim HexaByteValue As String = ""
                                    Dim i As Integer

                                    For i = 0 To ibytes.Length - 1
                                        HexaByteValue = Hex(ibytes(i))
                                        ' Hex returns a single digit for values below 16, for
                                        ' example 5 gives "5", so a leading zero is added.
                                        If HexaByteValue.Length <> 2 Then
                                            HexaByteValue = "0" & HexaByteValue
                                        End If
                                        T1 = T1 & HexaByteValue & ":"

                                    Next

                                    ' Drops the trailing colon. An empty byte array would leave T1
                                    ' empty and make Len - 1 negative, which Left rejects; the
                                    ' general Catch then handles it.
                                    T1 = Left(T1, Len(T1) - 1)

                                Else

                                    T1 = tmpStr.ToString()
                                End If

                            Case SmiSyntax.SMI_TIME_TICKS

                                Dim Temp As TimeTicks = CType(Test, TimeTicks)
                                T1 = CType(T1, Long)

                                T1 = Temp.ValueAsInt64

                            ' These two syntaxes are matched but not converted. T1 stays Nothing,
                            ' so the field becomes 0 without setting InErrors.
                            Case SmiSyntax.SMI_OPAQUE

                            Case SmiSyntax.SMI_UINT32


                        End Select
                    Catch ex As SnmpClassException

                        ' A timeout gets a message pointing at the device configuration, while
                        ' other SNMP errors report the library message. Both kinds mark the poll
                        ' as failed, and the loop continues with the next OID.
                        If ex.Status = SnmpStatusCode.SnmpTimeout Then
                            RaiseEvent ReturnError("Error in getSNMP_IfInterfaceHighPerfCounter -" & ipaddress, "Check the configuration for the device, the community name is wrong or the server is not allowed to query the device " & ex.Message)
                            RaiseEvent ReturnError("Error in getSNMP_IfInterfaceHighPerfCounter -" & ipaddress, "OID = " & oid)
                            errormessage = "Check the configuration for the device, the community name is wrong or the server is not allowed to query the device " & ex.Message
                        Else
                            RaiseEvent ReturnError("Error in getSNMP_IfInterfaceHighPerfCounter -" & ipaddress, ex.Message)
                            RaiseEvent ReturnError("Error in getSNMP_IfInterfaceHighPerfCounter -" & ipaddress, "OID = " & oid)
                            errormessage = ex.Message
                        End If

                        InErrors = True

                        ' Clearing T1 makes the routing Select store 0 in a numeric field, because
                        ' CInt, CLng and CULng of Nothing all give 0.
                        T1 = Nothing
                    Catch ex As Exception

                        RaiseEvent ReturnError("Error in getSNMP_IfInterfaceHighPerfCounter -" & ipaddress, ex.Message)
                        RaiseEvent ReturnError("Error in getSNMP_IfInterfaceHighPerfCounter -" & ipaddress, "OID = " & oid)
                        errormessage = ex.Message
                        InErrors = True
                        T1 = Nothing
                    End Try

                    ' Routes the converted value by the bare column OID, not the indexed one. Only
                    ' the cases for the fourteen requested columns are hit. Fields with no
                    ' requested OID keep whatever a new SNMP_IfIndexOperationalStatus holds, and
                    ' they are still passed to the event. This Select sits outside the inner Try,
                    ' so a failed conversion here, such as CLng of a ULong above Long.MaxValue,
                    ' goes to the outer Catch and no counters event is raised.
                    Select Case CStr(Snmptable(length))
                        Case "1.3.6.1.2.1.2.2.1.1" 'Ifindex
                            SNMP_If.NodeIndex = CLng(T1)

                        Case "1.3.6.1.2.1.2.2.1.2" 'IfDescr
                            SNMP_If.NodeDescr = T1
                        Case "1.3.6.1.2.1.2.2.1.3" 'Iftype
                            SNMP_If.NodeType = CInt(T1)
                        Case "1.3.6.1.2.1.2.2.1.4" 'ifmtu
                            SNMP_If.NodeMTU = CInt(T1)
                        Case "1.3.6.1.2.1.2.2.1.5" 'ifspeed
                            SNMP_If.NodeSpeed = CLng(T1)
                        Case "1.3.6.1.2.1.2.2.1.6" 'physical address
                            SNMP_If.NodePhysAddress = T1
                        Case "1.3.6.1.2.1.2.2.1.7" 'ifAdminStatus
                            SNMP_If.NodeAdminStatus = CInt(T1)
                        Case "1.3.6.1.2.1.2.2.1.8" 'ifoperStatus
                            SNMP_If.NodeOperStatus = CInt(T1)
                        Case "1.3.6.1.2.1.2.2.1.9" 'iflastchange
                            ' The time-ticks value arrives as a Long, so the stored last change is
                            ' its decimal text; 123456 ticks becomes "123456".
                            SNMP_If.NodeLastChange = CStr(T1)

                        Case "1.3.6.1.2.1.2.2.1.10" 'ifInOctets
                            SNMP_If.NodeIfInOctets = CLng(T1)
                        Case "1.3.6.1.2.1.2.2.1.11" 'ifInUcastPkts
                            SNMP_If.NodeIfInUcastPkts = CLng(T1)
                        Case "1.3.6.1.2.1.2.2.1.12" 'ifInNUcastPkts
                            SNMP_If.NodeIfInNUcastPkts = CLng(T1)
                        Case "1.3.6.1.2.1.2.2.1.13" 'ifInDiscards
                            SNMP_If.NodeIfInDiscards = CLng(T1)
                        Case "1.3.6.1.2.1.2.2.1.14" 'ifinerrors
                            SNMP_If.NodeIfInErrors = CLng(T1)
                        Case "1.3.6.1.2.1.2.2.1.15" 'ifinUnknownProtos
                            SNMP_If.NodeIfInUnknownProtos = CLng(T1)
                        Case "1.3.6.1.2.1.2.2.1.16" 'ifOutOctets
                            SNMP_If.NodeIfOutOctets = CLng(T1)
                        Case "1.3.6.1.2.1.2.2.1.17" 'ifoutUcastPkts
                            SNMP_If.NodeIfOutUcastPkts = CLng(T1)

                        Case "1.3.6.1.2.1.2.2.1.18" 'ifOutNUcastPkts
                            SNMP_If.NodeIfOutNUcastPkts = CLng(T1)

                        Case "1.3.6.1.2.1.2.2.1.19" 'ifoutdiscards
                            SNMP_If.NodeIfOutDiscards = CLng(T1)

                        Case "1.3.6.1.2.1.2.2.1.20" 'ifouterrors
                            SNMP_If.NodeIfOutErrors = CLng(T1)

                        Case "1.3.6.1.2.1.2.2.1.21" 'ifOutQlen
                            SNMP_If.NodeIfOutQlen = CLng(T1)
                        Case "1.3.6.1.2.1.2.2.1.22" 'ifspecific Ref moib var for interface type
                            SNMP_If.NodeIfSpecific = CLng(T1)

                        ' CULng accepts both the ULong from a Counter64 and the Long from a
                        ' Counter32. A device that answers these columns with 32-bit values still
                        ' fits.
                        Case "1.3.6.1.2.1.31.1.1.1.6" 'ifHCInOctets
                            SNMP_If.NodeIfHCInOctets = CULng(T1)
                        Case "1.3.6.1.2.1.31.1.1.1.7" 'ifHCInUcastPkts
                            SNMP_If.NodeIfHCInUcastPkts = CULng(T1)
                        Case "1.3.6.1.2.1.31.1.1.1.8" 'ifHCinNUCastpkts
                            SNMP_If.NodeIfHCInNUcastPkts = CULng(T1)
                        Case "1.3.6.1.2.1.31.1.1.1.10" 'ifHCOutOctets
                            SNMP_If.NodeIfHCOutOctets = CULng(T1)
                        Case "1.3.6.1.2.1.31.1.1.1.11" 'ifHCOutUcastPkts
                            SNMP_If.NodeIfHCOutUcastPkts = CULng(T1)
                        Case "1.3.6.1.2.1.31.1.1.1.12" 'ifHcOutNUcastPkts
                            SNMP_If.NodeIfHCOutNUcastPkts = CULng(T1)


                    End Select
                    T1 = Nothing

                Next
                Dim SNMPIfForInterface As SNMP_IfIndexOperationalStatus = SNMP_If

                ' Exactly one counters event is raised once the loop completes. When every request
                ' succeeded, it carries the flag False and the status text "Ok". Otherwise it
                ' carries True and the last error message.
                If InErrors = False Then

                    RaiseEvent ReturnSNMPInOutAllCounters(MonitorTime, ipaddress, Ifinterface, SNMPIfForInterface.NodeIfInOctets, SNMPIfForInterface.NodeIfOutOctets, _
                                                              SNMPIfForInterface.NodeIfInUcastPkts, SNMPIfForInterface.NodeIfInNUcastPkts, SNMPIfForInterface.NodeIfInDiscards, _
                                                                                                             SNMPIfForInterface.NodeIfInErrors, SNMPIfForInterface.NodeIfInUnknownProtos, _
                                                               SNMPIfForInterface.NodeIfOutUcastPkts, SNMPIfForInterface.NodeIfOutNUcastPkts, _
                                                                     SNMPIfForInterface.NodeIfOutDiscards, SNMPIfForInterface.NodeIfOutErrors, SNMPIfForInterface.NodeIfOutQlen, _
                                                                                  False, 0, 0, 2, SNMPIfForInterface.NodeIfHCInOctets, SNMPIfForInterface.NodeIfHCInUcastPkts, _
                                                                                     SNMPIfForInterface.NodeIfHCInNUcastPkts, SNMPIfForInterface.NodeIfHCOutOctets, _
                                                                                           SNMPIfForInterface.NodeIfHCOutUcastPkts, SNMPIfForInterface.NodeIfHCOutNUcastPkts, _
                                                                                                 SNMPIfForInterface.NodeAdminStatus, SNMPIfForInterface.NodeOperStatus, _
                                                                                                               SNMPIfForInterface.NodeLastChange, "Ok", InterfaceType)


                ElseIf InErrors = True Then

                    ' Counters are still reported on failure, with 0 in place of each failed
                    ' value. A consumer must check the flag before trusting them.
                    RaiseEvent ReturnSNMPInOutAllCounters(MonitorTime, ipaddress, Ifinterface, SNMPIfForInterface.NodeIfInOctets, _
                                                          SNMPIfForInterface.NodeIfOutOctets, _
                                                          SNMPIfForInterface.NodeIfInUcastPkts, SNMPIfForInterface.NodeIfInNUcastPkts, _
                                                          SNMPIfForInterface.NodeIfInDiscards, _
                                                          SNMPIfForInterface.NodeIfInErrors, SNMPIfForInterface.NodeIfInUnknownProtos, _
                                                                   SNMPIfForInterface.NodeIfOutUcastPkts, SNMPIfForInterface.NodeIfOutNUcastPkts, _
                                                                         SNMPIfForInterface.NodeIfOutDiscards, SNMPIfForInterface.NodeIfOutErrors, _
                                                                          SNMPIfForInterface.NodeIfOutQlen, _
                                                                                     True, 0, 0, 2, SNMPIfForInterface.NodeIfHCInOctets, SNMPIfForInterface.NodeIfHCInUcastPkts, _
                                                                                       SNMPIfForInterface.NodeIfHCInNUcastPkts, SNMPIfForInterface.NodeIfHCOutOctets, _
                                                                                               SNMPIfForInterface.NodeIfHCOutUcastPkts, SNMPIfForInterface.NodeIfHCOutNUcastPkts, _
                                                                                               SNMPIfForInterface.NodeAdminStatus, SNMPIfForInterface.NodeOperStatus, _
                                                                                                               SNMPIfForInterface.NodeLastChange, errormessage, InterfaceType)

                End If
                SNMPIfForInterface = Nothing

            Catch ex As Exception

                ' Reached for errors outside the per-OID handler, such as an address that
                ' UdpAddress rejects or a failed conversion in the routing Select. No counters
                ' event is raised here. oid names the last OID attempted, or is empty if the loop
                ' never started.
                RaiseEvent ReturnError("Error in getSNMP_IfInterfaceHighPerfCounter - SNMP " & ipaddress, ex.Message)
                RaiseEvent ReturnError("Error in getSNMP_IfInterfaceHighPerfCounter - SNMP " & ipaddress, " Oid = " & oid)

                ' Disposing here and setting s to Nothing keeps the Finally from disposing the
                ' session a second time.
                If IsNothing(s) = False Then
                    s.Dispose()
                    s = Nothing
                End If

            Finally
                ' On the success path, this is where the session is disposed, because the Catch
                ' did not run.
                If IsNothing(s) = False Then
                    s.Dispose()
                    s = Nothing
                End If

            End Try

            ' The function result is always Nothing, so callers must subscribe to the events to
            ' receive any data.
            getSNMP_IfInterfaceHighPerfCounter = Nothing

        Catch ex As Exception
            ' Catches failures outside the session block, such as an error while assigning the
            ' shared timeout and retry defaults.
            RaiseEvent ReturnError("Error in getSNMP_IfInterfaceHighPerfCounter - Generel " & ipaddress, ex.Message)
            getSNMP_IfInterfaceHighPerfCounter = Nothing
        End Try


    End Function


End Class
