' Polls one interface of an SNMP agent for its admin and operational state, last-change time and
' traffic and error counters from the standard ifTable. Each column is fetched with its own Get
' request and converted by its SMI type. The converted value is then stored on an
' SNMP_IfIndexOperationalStatus object according to its column. The caller gets the result through
' the ReturnSNMPInOutAllCounters event rather than the return value. Failures are reported through
' ReturnError events, and the SNMP session is disposed on every path out of the inner Try.
Imports Org.Snmp.Snmp_pp
Imports FGGeneral

Partial Public Class SNMP_Info

    ''' <summary>
    ''' Always returns Nothing, so callers must handle the ReturnSNMPInOutAllCounters and
    ''' ReturnError events to see anything. Ifinterface is the ifIndex instance to query.
    ''' MonitorTime and InterfaceType are only passed through to the result event. OldUptime is not
    ''' read here.
    ''' </summary>
    Public Function getSNMP_IfInterfaceCounter(ByVal ipaddress As String, ByVal readcommunity As String, ByVal writeCommunity As String, ByVal Ifinterface As Integer, ByVal MonitorTime As DateTime, Optional ByVal OldUptime As Long = 0, Optional ByVal InterfaceType As Integer = 0) As String
        Try
            ' These are Shared settings on SnmpTarget, so they change the defaults for every
            ' target created afterwards in the process, not just for this call.
            SnmpTarget.DefaultTimeout = _GlobalTimeout
            SnmpTarget.DefaultRetries = _GlobalRetries
            Dim S As Snmp = Nothing
            Dim RetOid As String = ""
            Dim ErrorText As String = ""
            Try
                Dim ErrorHasOccurred As Boolean = False


                ' Each entry is an ifTable column OID without an instance suffix; the interface
                ' index is appended inside the loop. The strings must match the Case labels
                ' further down exactly, or the fetched value is silently dropped.
                Dim SnmpOidArray As New ArrayList
                SnmpOidArray.Add("1.3.6.1.2.1.2.2.1.7") 'Agent Admin State of interface
                SnmpOidArray.Add("1.3.6.1.2.1.2.2.1.8") 'Agent Oper State of interface
                SnmpOidArray.Add("1.3.6.1.2.1.2.2.1.9") 'Agent LastChange
                SnmpOidArray.Add("1.3.6.1.2.1.2.2.1.10")     'Agent Total ifInOctets
                SnmpOidArray.Add("1.3.6.1.2.1.2.2.1.11")     'Agent Total ifInUcastPkts
                SnmpOidArray.Add("1.3.6.1.2.1.2.2.1.12")     'Agent Total ifInNUcastPkts
                SnmpOidArray.Add("1.3.6.1.2.1.2.2.1.13")     'Agent Total ifInDiscards
                SnmpOidArray.Add("1.3.6.1.2.1.2.2.1.14")     'Agent Total ifInErrors
                SnmpOidArray.Add("1.3.6.1.2.1.2.2.1.16")     'Agent Total ifOutOctets
                SnmpOidArray.Add("1.3.6.1.2.1.2.2.1.17")     'Agent Total ifOutUcastPkts
                SnmpOidArray.Add("1.3.6.1.2.1.2.2.1.18")     'Agent Total ifOutNUcastPkts
                SnmpOidArray.Add("1.3.6.1.2.1.2.2.1.19")     'Agent Total ifOutDiscards
                SnmpOidArray.Add("1.3.6.1.2.1.2.2.1.20")     'Agent Total ifOutErrors
                SnmpOidArray.Add("1.3.6.1.2.1.2.2.1.22")     'Agent ifSpecific

                ' Created inside the inner Try so that the Catch and the Finally can dispose it
                ' whether or not the polling succeeds.
                S = New Snmp(False)

                Dim UA As New UdpAddress(ipaddress)

                Dim Version As SnmpVersion = 0

                ' Only Get requests are sent, but the target carries both community strings.
                Dim T_Target As New CTarget(UA, Version, readcommunity, writeCommunity)


                Dim Result As New ArrayList
                Dim SnmpOidArray_counter As Integer
                Dim SnmpOidValue As Integer
                Dim SnmpReturnvalueX As Org.Snmp.Snmp_pp.SnmpSyntax
                ' Collects the converted values. Properties whose columns are not in the list
                ' above, such as the HC counters, InUnknownProtos and OutQlen, are never assigned
                ' here and reach the event with whatever the new object holds.
                Dim NodeIfIFinterface As New SNMP_IfIndexOperationalStatus

                ' The interface index becomes the instance part of every OID, so all columns are
                ' read for the same row.
                SnmpOidValue = Ifinterface
                'Garantere at udover de opdelte porte, bruges den samme initielle værdi til alle porte ved en MIB med flere porte "non multiplexed interface"
                '-------------------------------------------------------------------------------------------------
                For SnmpOidArray_counter = 0 To SnmpOidArray.Count - 1
                    ' Example: column "1.3.6.1.2.1.2.2.1.10" with Ifinterface 3 gives
                    ' "1.3.6.1.2.1.2.2.1.10.3". RetOid keeps the last built OID, which the error
                    ' messages report.
                    RetOid = SnmpOidArray(SnmpOidArray_counter) & "." & SnmpOidValue
                    Dim ServerOid As New Oid(RetOid)
                    Dim ServerVb As New Vb(ServerOid)
                    ' One request per column means 14 round trips per call, and an unreachable
                    ' agent can cost a full timeout with retries on each of them.
                    Dim T_Pdu As New Pdu(PduType.Get, ServerOid)
                    Dim T_ReturnValue As Object = Nothing
                    Try
                        ' Only the first varbind of the response is read, since each request asks
                        ' for a single OID.
                        SnmpReturnvalueX = S.Invoke(T_Pdu, CType(T_Target, SnmpTarget)).Vbs(0).Value
                        ' Counter, gauge and timetick values are widened to Long through
                        ' ValueAsInt64, so a 32-bit unsigned counter above the Int32 maximum stays
                        ' positive. Integer columns such as admin and oper status stay Integer.
                        Select Case SnmpReturnvalueX.SmiSyntax
                            Case SmiSyntax.Counter32
                                T_ReturnValue = CLng(T_ReturnValue)
                                T_ReturnValue = CType(SnmpReturnvalueX, Counter32).ValueAsInt64
                            Case SmiSyntax.Counter64
                                T_ReturnValue = CLng(T_ReturnValue)
                                T_ReturnValue = CType(SnmpReturnvalueX, Counter64).ValueAsInt64
                            Case SmiSyntax.Gauge32
                                T_ReturnValue = CLng(T_ReturnValue)
                                T_ReturnValue = CType(SnmpReturnvalueX, Gauge32).ValueAsInt64
                            Case SmiSyntax.SnmpInteger32 'Integer
                                T_ReturnValue = CInt(T_ReturnValue)
                                T_ReturnValue = CType(SnmpReturnvalueX, SnmpInt32).Value
                            Case SmiSyntax.IpAddress
                                T_ReturnValue = CStr(T_ReturnValue)
                                T_ReturnValue = CType(SnmpReturnvalueX, IpAddress).ToString
                            Case SmiSyntax.OctetStr
                                Dim OctStr As OctetStr = CType(SnmpReturnvalueX, OctetStr)
                                T_ReturnValue = CStr(T_ReturnValue)
                                If SnmpOidArray.Item(SnmpOidArray_counter) = "1.3.6.1.2.1.2.2.1.6" Then
                                    Dim bt As Byte() = OctStr.Bytes
                                    T_ReturnValue = ""
                                    Dim T As String = ""
                                    For HbX As Integer = 0 To bt.Length - 1
                                        T = Hex(bt(HbX))
                                        If T.Length <> 2 Then T = "0" & T
                                        T_ReturnValue = T_ReturnValue & T & ":"
                                    Next
                                    T_ReturnValue = Left(CStr(T_ReturnValue), Len(T_ReturnValue) - 1)
                                Else
                                    T_ReturnValue = OctStr.ToString
                                End If
                            Case SmiSyntax.TimeTicks
                                T_ReturnValue = CLng(T_ReturnValue)
                                T_ReturnValue = CType(SnmpReturnvalueX, TimeTicks).ValueAsInt64
                            ' These syntaxes, and any type not listed, leave T_ReturnValue as
                            ' Nothing, so the matching property below receives Nothing.
                            Case SmiSyntax.UnSignedInteger32 'Unsigned Integer = NULL in GXVLAN + Pica8, Arista
                            Case SmiSyntax.OpaqueObj
                            Case Else
                        End Select
                    Catch ex As SnmpClassException
                        ' A timeout gets a message pointing at the community name or agent access
                        ' rules. Any other SNMP status reports the library's own message.
                        If ex.Status = SnmpStatusCode.SnmpTimeout Then
                            RaiseEvent ReturnError("Error in getSNMP_IfInterfaceCounter -" & ipaddress, "Check the configuration for the device, the community name is wrong or the server is not allowed to query the device " & ex.Message)
                            RaiseEvent ReturnError("Error in getSNMP_IfInterfaceCounter -" & ipaddress, "OID = " & RetOid)
                            ErrorText = "Check the configuration for the device, the community name is wrong or the server is not allowed to query the device " & ex.Message
                        Else
                            ErrorText = ex.Message
                            RaiseEvent ReturnError("Error in getSNMP_IfInterfaceCounter -" & ipaddress, ex.Message)
                            RaiseEvent ReturnError("Error in getSNMP_IfInterfaceCounter -" & ipaddress, "OID = " & RetOid)
                        End If
                        ' The loop does not stop here: the remaining columns are still queried,
                        ' the failed column is stored as Nothing, and ErrorText ends up holding
                        ' only the last error's message.
                        ErrorHasOccurred = True
                        T_ReturnValue = Nothing
                    Catch ex As Exception
                        RaiseEvent ReturnError("Error in getSNMP_IfInterfaceCounter -" & ipaddress, ex.Message)
                        RaiseEvent ReturnError("Error in getSNMP_IfInterfaceCounter -" & ipaddress, "OID = " & RetOid)
                        ErrorText = ex.Message
                        ErrorHasOccurred = True
                        T_ReturnValue = Nothing
                    End Try
                    ' Routes the value to the property for its column by comparing the OID string.
                    Select Case CStr(SnmpOidArray.Item(SnmpOidArray_counter))
                        Case "1.3.6.1.2.1.2.2.1.1"
                            NodeIfIFinterface.NodeIndex = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.2"
                            NodeIfIFinterface.NodeDescr = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.3"
                            NodeIfIFinterface.NodeType = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.4"
                            NodeIfIFinterface.NodeMTU = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.5"
                            NodeIfIFinterface.NodeSpeed = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.6"
                            NodeIfIFinterface.NodePhysAddress = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.7"
                            NodeIfIFinterface.NodeAdminStatus = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.8"
                            NodeIfIFinterface.NodeOperStatus = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.9"
                            NodeIfIFinterface.NodeLastChange = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.10"
                            NodeIfIFinterface.NodeIfInOctets = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.11"
                            NodeIfIFinterface.NodeIfInUcastPkts = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.12"
                            NodeIfIFinterface.NodeIfInNUcastPkts = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.13"
                            NodeIfIFinterface.NodeIfInDiscards = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.14"
                            NodeIfIFinterface.NodeIfInErrors = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.15"
                            NodeIfIFinterface.NodeIfInUnknownProtos = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.16"
                            NodeIfIFinterface.NodeIfOutOctets = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.17"
                            NodeIfIFinterface.NodeIfOutUcastPkts = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.18"
                            NodeIfIFinterface.NodeIfOutNUcastPkts = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.19"
                            NodeIfIFinterface.NodeIfOutDiscards = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.20"
                            NodeIfIFinterface.NodeIfOutErrors = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.21"
                            NodeIfIFinterface.NodeIfOutQlen = T_ReturnValue
                        Case "1.3.6.1.2.1.2.2.1.22"
                            NodeIfIFinterface.NodeIfSpecific = T_ReturnValue
                        Case Else
                    End Select

                    T_ReturnValue = Nothing

                Next

                With NodeIfIFinterface
                    ' Exactly one result event is raised per successful pass through the loop. The
                    ' values are the same either way; only the error flag and the status text
                    ' ("Ok" or the last ErrorText) differ.
                    If ErrorHasOccurred = False Then
                        RaiseEvent ReturnSNMPInOutAllCounters(MonitorTime, ipaddress, Ifinterface, .NodeIfInOctets, .NodeIfOutOctets, .NodeIfInUcastPkts, .NodeIfInNUcastPkts, .NodeIfInDiscards, .NodeIfInErrors, .NodeIfInUnknownProtos, .NodeIfOutUcastPkts, .NodeIfOutNUcastPkts, .NodeIfOutDiscards, .NodeIfOutErrors, .NodeIfOutQlen, False, 0, 0, 1, .NodeIfHCInOctets, .NodeIfHCInUcastPkts, .NodeIfHCInNUcastPkts, .NodeIfHCOutOctets, .NodeIfHCOutUcastPkts, .NodeIfHCOutNUcastPkts, .NodeAdminStatus, .NodeOperStatus, .NodeLastChange, "Ok", InterfaceType)
                    ElseIf ErrorHasOccurred = True Then
                        ' A partial result is still delivered on error, so a handler must check
                        ' the flag before trusting the counters, since failed columns hold
                        ' Nothing.
                        RaiseEvent ReturnSNMPInOutAllCounters(MonitorTime, ipaddress, Ifinterface, .NodeIfInOctets, .NodeIfOutOctets, .NodeIfInUcastPkts, .NodeIfInNUcastPkts, .NodeIfInDiscards, .NodeIfInErrors, .NodeIfInUnknownProtos, .NodeIfOutUcastPkts, .NodeIfOutNUcastPkts, .NodeIfOutDiscards, .NodeIfOutErrors, .NodeIfOutQlen, True, 0, 0, 1, .NodeIfHCInOctets, .NodeIfHCInUcastPkts, .NodeIfHCInNUcastPkts, .NodeIfHCOutOctets, .NodeIfHCOutUcastPkts, .NodeIfHCOutNUcastPkts, .NodeAdminStatus, .NodeOperStatus, .NodeLastChange, ErrorText, InterfaceType)
                    End If
                End With


            Catch ex As Exception

                ' Reached for failures outside the per-column handlers, such as an invalid address
                ' or a failing event handler. The message includes the last OID attempted.
                RaiseEvent ReturnError("Error in getSNMP_IfInterfaceCounter - SNMP " & ipaddress, ex.Message)
                RaiseEvent ReturnError("Error in getSNMP_IfInterfaceCounter - SNMP " & ipaddress, " Oid = " & RetOid)
                ' Setting S to Nothing after disposing keeps the Finally block from disposing the
                ' same session a second time.
                If Not IsNothing(S) Then
                    S.Dispose()
                    S = Nothing
                End If
            Finally
                ' Runs on both the success and error paths, so the session never outlives the
                ' call.
                If Not IsNothing(S) Then
                    S.Dispose()
                    S = Nothing
                End If
            End Try

            Return Nothing
        Catch ex As Exception
            ' Catches errors that happen outside the inner Try, such as when setting the Shared
            ' timeout and retry defaults.
            RaiseEvent ReturnError("Error in getSNMP_IfInterfaceCounter - Generel " & ipaddress, ex.Message)
            Return Nothing
        End Try

    End Function

End Class
