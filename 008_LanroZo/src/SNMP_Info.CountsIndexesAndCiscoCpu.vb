' Reads interface counters, interface indexes, a table of row settings and a single gauge from
' network devices over SNMP, and hands the results back either as return values or through the
' class's events. One method builds a list of OIDs and passes it to SNMPGetArray. The others each
' open their own Snmp session against a version 1 or 2 CTarget, send Get or GetNext requests,
' convert the reply syntax and then dispose the session. Table walks repeat GetNext, cloning the
' request from the last returned varbind, until the returned OID leaves the requested prefix. Each
' session method first copies _GlobalTimeout and _GlobalRetries into the SnmpTarget defaults, so
' those fields must be set before any call.
Imports Org.Snmp.Snmp_pp
Imports FGGeneral

Partial Public Class SNMP_Info
#Region "Variable"
#End Region
#Region "INOUT"
#Region "Hex"
    ''' <summary>
    ''' Reads seven columns of one table row, indexed by Ifinterface, in a single request and
    ''' forwards them through ReturnSNMPInOutAllCounters. Only the fields filled below carry values;
    ''' every other counter in the event keeps whatever a new SNMP_IfIndexOperationalStatus holds.
    ''' </summary>
    Public Sub getSNMP_IfFibreChannelInterfaceCounter(ByVal ipaddress As String, ByVal readcommunity As String, ByVal writeCommunity As String, ByVal Ifinterface As Integer, ByVal MonitorTime As DateTime, Optional ByVal OldUptime As Long = 0, Optional ByVal InterfaceType As Integer = 0)
        Try
            ' The order of the Add calls fixes the positions read back from Result.Value: 0 is the
            ' description, 1 oper status, 2 admin status, 3 and 4 octets, 5 and 6 non-unicast
            ' packets. Inserting or reordering an OID shifts every index read below.
            Dim oidCollection As New ArrayList
            Dim oids As SNMP_Data_Value

            oids = New SNMP_Data_Value("1.3.6.1.4.1.1588.2.1.1.1.6.2.1.1." & Ifinterface, SNMP_DataType.Integer, Nothing) 'Node Descr
            oidCollection.Add(oids)

            oids = New SNMP_Data_Value("1.3.6.1.4.1.1588.2.1.1.1.6.2.1.4." & Ifinterface, SNMP_DataType.Integer, Nothing) 'NodeOperStatus
            oidCollection.Add(oids)

            oids = New SNMP_Data_Value("1.3.6.1.4.1.1588.2.1.1.1.6.2.1.5." & Ifinterface, SNMP_DataType.Integer, Nothing) 'NodeAdminStatus
            oidCollection.Add(oids)

            oids = New SNMP_Data_Value("1.3.6.1.4.1.1588.2.1.1.1.6.2.1.12." & Ifinterface, SNMP_DataType.IntegerG32, Nothing) 'NodeIfInOctets
            oidCollection.Add(oids)

            oids = New SNMP_Data_Value("1.3.6.1.4.1.1588.2.1.1.1.6.2.1.11." & Ifinterface, SNMP_DataType.IntegerG32, Nothing) 'NodeIfOutOctets
            oidCollection.Add(oids)

            oids = New SNMP_Data_Value("1.3.6.1.4.1.1588.2.1.1.1.6.2.1.18." & Ifinterface, SNMP_DataType.IntegerG32, Nothing) 'NodeIfInNUcastPkts
            oidCollection.Add(oids)

            oids = New SNMP_Data_Value("1.3.6.1.4.1.1588.2.1.1.1.6.2.1.30." & Ifinterface, SNMP_DataType.IntegerG32, Nothing) 'NodeIfOutNUcastPkts
            oidCollection.Add(oids)
            Dim Result As SNMP_Data
            Result = New SNMP_Data
            Result = SNMPGetArray(ipaddress, readcommunity, 1, oidCollection, 3000, 3)
            Dim IfIndexOperationalInfo As New SNMP_IfIndexOperationalStatus
            ' When SNMPGetArray returns Nothing, no event of any kind is raised, so a listener
            ' sees neither a sample nor an error for this call.
            If Not IsNothing(Result) Then
                If Result.Status = True Then
                    ' The first column is turned into a label, e.g. a returned 5 gives "Data
                    ' Port-5". Each counter goes through ToString and then CInt or CLng, so a
                    ' value that does not parse throws and ends in ReturnError instead of a
                    ' counter event.
                    IfIndexOperationalInfo.NodeDescr = "Data Port-" & Result.Value(0).Value.ToString
                    IfIndexOperationalInfo.NodeAdminStatus = CInt(Result.Value(2).Value.ToString)
                    IfIndexOperationalInfo.NodeOperStatus = CInt(Result.Value(1).Value.ToString)
                    IfIndexOperationalInfo.NodeIfInOctets = CLng(Result.Value(3).Value.ToString)
                    IfIndexOperationalInfo.NodeIfOutOctets = CLng(Result.Value(4).Value.ToString)
                    IfIndexOperationalInfo.NodeIfInNUcastPkts = CLng(Result.Value(5).Value.ToString)
                    IfIndexOperationalInfo.NodeIfOutNUcastPkts = CLng(Result.Value(6).Value.ToString)
                    ' On success the error flag is False and the status text is "OK". The literal
                    ' 0, 0, 1 and the final 1 are passed unchanged in both branches.
                    RaiseEvent ReturnSNMPInOutAllCounters(MonitorTime, ipaddress, Ifinterface, IfIndexOperationalInfo.NodeIfInOctets, IfIndexOperationalInfo.NodeIfOutOctets, _
                                                          IfIndexOperationalInfo.NodeIfInUcastPkts, IfIndexOperationalInfo.NodeIfInNUcastPkts, IfIndexOperationalInfo.NodeIfInDiscards, IfIndexOperationalInfo.NodeIfInErrors, IfIndexOperationalInfo.NodeIfInUnknownProtos, _
                                                          IfIndexOperationalInfo.NodeIfOutUcastPkts, IfIndexOperationalInfo.NodeIfOutNUcastPkts, IfIndexOperationalInfo.NodeIfOutDiscards, IfIndexOperationalInfo.NodeIfOutErrors, IfIndexOperationalInfo.NodeIfOutQlen, False, 0, 0, 1, _
                                                          IfIndexOperationalInfo.NodeIfHCInOctets, IfIndexOperationalInfo.NodeIfHCInUcastPkts, IfIndexOperationalInfo.NodeIfHCInNUcastPkts, IfIndexOperationalInfo.NodeIfHCOutOctets, IfIndexOperationalInfo.NodeIfHCOutUcastPkts, IfIndexOperationalInfo.NodeIfHCOutNUcastPkts, IfIndexOperationalInfo.NodeAdminStatus, IfIndexOperationalInfo.NodeOperStatus, IfIndexOperationalInfo.NodeLastChange, "OK", 1)
                Else
                    ' A reply with Status False still raises the event, with the error flag True
                    ' and Result.StatusText as the text. The counters come from the new, unfilled
                    ' IfIndexOperationalInfo.
                    RaiseEvent ReturnSNMPInOutAllCounters(MonitorTime, ipaddress, Ifinterface, IfIndexOperationalInfo.NodeIfInOctets, IfIndexOperationalInfo.NodeIfOutOctets, _
                                                         IfIndexOperationalInfo.NodeIfInUcastPkts, IfIndexOperationalInfo.NodeIfInNUcastPkts, IfIndexOperationalInfo.NodeIfInDiscards, IfIndexOperationalInfo.NodeIfInErrors, IfIndexOperationalInfo.NodeIfInUnknownProtos, _
                                                         IfIndexOperationalInfo.NodeIfOutUcastPkts, IfIndexOperationalInfo.NodeIfInNUcastPkts, IfIndexOperationalInfo.NodeIfOutDiscards, IfIndexOperationalInfo.NodeIfOutErrors, IfIndexOperationalInfo.NodeIfOutQlen, True, 0, 0, 1, _
                                                         IfIndexOperationalInfo.NodeIfHCInOctets, IfIndexOperationalInfo.NodeIfHCInUcastPkts, IfIndexOperationalInfo.NodeIfHCInNUcastPkts, IfIndexOperationalInfo.NodeIfHCOutOctets, IfIndexOperationalInfo.NodeIfHCOutUcastPkts, IfIndexOperationalInfo.NodeIfHCOutNUcastPkts, IfIndexOperationalInfo.NodeAdminStatus, IfIndexOperationalInfo.NodeOperStatus, IfIndexOperationalInfo.NodeLastChange, Result.StatusText, 1)
                End If
            End If
        Catch ex As Exception
            ' Reached by network failures and by failed conversions alike, and no counter event
            ' follows in this path.
            RaiseEvent ReturnError("Error in getSNMP_IfFibreInterfaceCounter - SNMP " & ipaddress, ex.Message)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Returns the scalar read first. The GetNext walk that follows only runs to the end of the
    ''' column and its values are discarded, but an exception during the walk still turns the result
    ''' into 0. Because the return type is Integer, the final Return Nothing yields 0, so a failure
    ''' looks the same as a device reporting zero.
    ''' </summary>
    Public Function getSNMP_InterfaceCount(ByVal ipaddress As String, ByVal readcommunity As String, ByVal writecommunity As String) As Integer
        Try
            ' The defaults are set before the Snmp object and target are created, so the session
            ' built below uses them.
            SnmpTarget.DefaultTimeout = _GlobalTimeout 'parameters
            SnmpTarget.DefaultRetries = _GlobalRetries 'nothing much happening regarding opening channel
            Dim s As Snmp = Nothing
            s = New Snmp(False)
            Try
                Dim addr As New UdpAddress(ipaddress)
                Dim v As SnmpVersion = SnmpVersion.One
                Dim t As New CTarget(addr, v, readcommunity, writecommunity)
                ' The ".0" suffix addresses the single instance of a scalar object, so one Get is
                ' enough.
                Dim o As New Oid("1.3.6.1.2.1.2.1.0")
                Dim varBind As New Vb(o)
                Dim reqPdu As New Pdu(PduType.Get, o)
                Dim result As Pdu = s.Invoke(reqPdu, t)
                Dim vbRes As Vb = result.Vbs(0)
                ' Assigning vbRes.Value to SnmpInt32 is a runtime conversion. A reply of another
                ' syntax throws here and is reported through ReturnError.
                Dim valueReceived As SnmpInt32 = vbRes.Value
                Dim frameIdentifier As New Oid("1.3.6.1.2.1.2.2.1.1")
                varBind = New Vb(frameIdentifier)
                ' GetNext on the bare column prefix returns its first instance. Each pass then
                ' clones the request with the last returned varbind, so the agent answers with the
                ' next instance.
                reqPdu = New Pdu(PduType.GetNext, frameIdentifier)
                While True
                    result = s.Invoke(reqPdu, t)
                    vbRes = result.Vbs(0)
                    ' The loop ends as soon as the agent returns an OID outside the column, e.g.
                    ' the first OID of the next column. That reply is not used.
                    If Not vbRes.Oid.StartsWith(frameIdentifier) Then Exit While
                    varBind = result(0)
                    If Not varBind.Oid.StartsWith(frameIdentifier) Then Exit While
                    reqPdu = reqPdu.Clone(varBind)
                End While
                ' On the success path the session is disposed here, while the catch below disposes
                ' it only if it was created.
                s.Dispose()
                s = Nothing
                varBind = Nothing
                reqPdu = Nothing
                result = Nothing
                vbRes = Nothing
                Return valueReceived.Value
            Catch ex As Exception
                RaiseEvent ReturnError("getSNMP_InterfaceCount - SNMP " & ipaddress, ex.Message)
                If Not IsNothing(s) Then
                    s.Dispose()
                    s = Nothing
                End If
            End Try
        Catch ex As Exception
            RaiseEvent ReturnError("getSNMP_InterfaceCount - Generel " & ipaddress, ex.Message)
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the values of every instance in the column, in the order the walk meets them, or
    ''' Nothing after any error. Example: replies ...1.1.1 = 1 and ...1.1.2 = 2, followed by an OID
    ''' under ...1.2, give the list {1, 2}.
    ''' </summary>
    Public Function getSNMP_InterfaceIndexNumber(ByVal ipaddress As String, ByVal readcommunity As String, ByVal writecommunity As String) As ArrayList
        Try
            SnmpTarget.DefaultTimeout = _GlobalTimeout 'parameters
            SnmpTarget.DefaultRetries = _GlobalRetries 'parameters nothing much happening regarding opening channel
            Dim s As Snmp = Nothing
            Try
                Dim _ArrayList As New ArrayList
                ' The session is created inside the inner Try, so the catch below can dispose it.
                s = New Snmp(False)
                Dim addr As New UdpAddress(ipaddress)
                Dim v As SnmpVersion = SnmpVersion.One
                Dim t As New CTarget(addr, v, readcommunity, writecommunity)
                Dim o As New Oid("1.3.6.1.2.1.2.1.0")
                Dim varBind As New Vb(o)
                Dim reqPdu As New Pdu(PduType.Get, o)
                Dim result As Pdu = s.Invoke(reqPdu, t)
                Dim vbRes As Vb = result.Vbs(0)
                Dim valueReceived As SnmpSyntax = vbRes.Value
                Dim valueSent As SnmpInt32 = valueReceived
                Dim TotalInterface As Integer = valueSent.Value
                Dim frameIdentifier As New Oid("1.3.6.1.2.1.2.2.1.1")
                varBind = New Vb(frameIdentifier)
                reqPdu = New Pdu(PduType.GetNext, frameIdentifier)
                While True
                    result = s.Invoke(reqPdu, t)
                    vbRes = result.Vbs(0)
                    valueReceived = vbRes.Value
                    ' The prefix test comes before the SnmpInt32 conversion, so the reply lying
                    ' past the column, which may be of another syntax, is never converted.
                    If Not vbRes.Oid.StartsWith(frameIdentifier) Then Exit While
                    valueSent = valueReceived
                    ' Each instance value is stored as an Integer, so callers unbox it from the
                    ' ArrayList.
                    _ArrayList.Add(valueSent.Value)
                    varBind = result(0)
                    If Not varBind.Oid.StartsWith(frameIdentifier) Then Exit While
                    reqPdu = reqPdu.Clone(varBind)
                End While
                s.Dispose()
                s = Nothing
                varBind = Nothing
                reqPdu = Nothing
                result = Nothing
                valueReceived = Nothing
                Return _ArrayList
            Catch ex As Exception
                RaiseEvent ReturnError("getSNMP_InterfaceIndexNumber - SNMP " & ipaddress, ex.Message)
                s.Dispose()
                s = Nothing
            End Try
        Catch ex As Exception
            RaiseEvent ReturnError("getSNMP_InterfaceIndexNumber - Generel " & ipaddress, ex.Message)
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Walks the whole table entry, every column of every row, into SNMP_RttAdminCollection, one
    ''' SNMP_rttMonCtrlAdminTable per row index. Returns Nothing on any error.
    ''' </summary>
    Public Function getSNMP_rttMonCtrlAdminIndex(ByVal ipaddress As String, ByVal readcommunity As String, ByVal version As Integer) As SNMP_RttAdminCollection
        Try
            SnmpTarget.DefaultTimeout = _GlobalTimeout 'parameters
            SnmpTarget.DefaultRetries = _GlobalRetries 'parameters nothing much happening regarding opening channel
            Dim s As Snmp = Nothing
            Try
                Dim _ArrayList As New ArrayList
                Dim _SNMP_RttAdminCollection As New SNMP_RttAdminCollection
                s = New Snmp(False)
                Dim addr As New UdpAddress(ipaddress)
                Dim v As SnmpVersion
                ' Only 1 and 2 are mapped. Any other number leaves v at the default value of
                ' SnmpVersion.
                If version = 1 Then
                    v = SnmpVersion.One
                ElseIf version = 2 Then
                    v = SnmpVersion.Two
                End If
                ' The read community fills both community slots of the target.
                Dim t As New CTarget(addr, v, readcommunity, readcommunity)
                Dim o As New Oid("1.3.6.1.4.1.9.9.42.1.2.1.1")
                Dim varBind As New Vb(o)
                ' There is no first Get here. GetNext on the entry prefix returns the first row of
                ' the first column, and the walk goes on column by column until a reply leaves the
                ' entry.
                Dim reqPdu As New Pdu(PduType.GetNext, o)
                Dim result As Pdu
                Dim vbRes As Vb
                Dim valueReceived As SnmpSyntax
                While True
                    result = s.Invoke(reqPdu, t)
                    vbRes = result.Vbs(0)
                    valueReceived = vbRes.Value
                    Dim valueoid As Oid = vbRes.Oid
                    If Not valueoid.StartsWith(o) Then Exit While
                    Dim voidsplit As String
                    Dim fullOID As String
                    fullOID = valueoid.ToString
                    ' The last arc of the returned OID is taken as the row index, e.g. ...1.1.4.7
                    ' gives row 7 and, through the branches below, column 4. This relies on the
                    ' index being a single arc.
                    Dim sp As String() = Split(valueoid.ToString, ".")
                    voidsplit = sp(sp.Length - 1)
                    ' Find returns -1 for an index not yet seen. A row is created the first time
                    ' its index appears, normally during column 1, and later columns update that
                    ' same object instead of adding a duplicate.
                    If _SNMP_RttAdminCollection.Find(CInt(voidsplit)) = -1 Then
                        Dim s_SNMPRttAdmin As New SNMP_rttMonCtrlAdminTable
                        s_SNMPRttAdmin.rttMonCtrlAdminIndex = CInt(voidsplit)
                        _SNMP_RttAdminCollection.Add(s_SNMPRttAdmin)
                    End If
                    ' The trailing dot keeps column 10 out of this branch: ...1.1.10.7 contains
                    ' ...1.1.1 followed by "0", not ".", so it falls through to the last test.
                    ' Because Contains matches substrings, the order of these tests matters.
                    If fullOID.Contains("1.3.6.1.4.1.9.9.42.1.2.1.1.1.") Then
                        _SNMP_RttAdminCollection.set_CtrlAdminIndex(CInt(voidsplit), CInt(valueReceived.ToString))
                    ElseIf fullOID.Contains("1.3.6.1.4.1.9.9.42.1.2.1.1.2") Then
                        _SNMP_RttAdminCollection.set_CtrlAdminOwner(CInt(voidsplit), valueReceived.ToString)
                    ElseIf fullOID.Contains("1.3.6.1.4.1.9.9.42.1.2.1.1.3") Then
                        _SNMP_RttAdminCollection.set_CtrlAdminTag(CInt(voidsplit), valueReceived.ToString)
                    ElseIf fullOID.Contains("1.3.6.1.4.1.9.9.42.1.2.1.1.4") Then
                        ' Numeric columns are parsed from the value's text with CInt, so a
                        ' non-numeric reply throws and the whole walk returns Nothing.
                        _SNMP_RttAdminCollection.set_CtrlAdminRttType(CInt(voidsplit), CInt(valueReceived.ToString))
                    ElseIf fullOID.Contains("1.3.6.1.4.1.9.9.42.1.2.1.1.5") Then
                        _SNMP_RttAdminCollection.set_CtrlAdminThreshold(CInt(voidsplit), CInt(valueReceived.ToString))
                    ElseIf fullOID.Contains("1.3.6.1.4.1.9.9.42.1.2.1.1.6") Then
                        _SNMP_RttAdminCollection.set_CtrlAdminFrequency(CInt(voidsplit), CInt(valueReceived.ToString))
                    ElseIf fullOID.Contains("1.3.6.1.4.1.9.9.42.1.2.1.1.7") Then
                        _SNMP_RttAdminCollection.set_CtrlAdminTimeout(CInt(voidsplit), CInt(valueReceived.ToString))
                    ElseIf fullOID.Contains("1.3.6.1.4.1.9.9.42.1.2.1.1.8") Then
                        ' CBool of the parsed integer gives False for 0 and True for any other
                        ' value, so 1 and 2 both become True.
                        _SNMP_RttAdminCollection.set_CtrlAdminVerifyData(CInt(voidsplit), CBool(CInt(valueReceived.ToString)))
                    ElseIf fullOID.Contains("1.3.6.1.4.1.9.9.42.1.2.1.1.9") Then
                        _SNMP_RttAdminCollection.set_CtrlAdminStatus(CInt(voidsplit), CInt(valueReceived.ToString))
                    ElseIf fullOID.Contains("1.3.6.1.4.1.9.9.42.1.2.1.1.10") Then
                        _SNMP_RttAdminCollection.set_CtrlADmihnNvgen(CInt(voidsplit), CBool(CInt(valueReceived.ToString)))
                    End If
                    varBind = result(0)
                    valueoid = varBind.Oid
                    If Not valueoid.StartsWith(o) Then Exit While
                    reqPdu = reqPdu.Clone(varBind)
                End While
                s.Dispose()
                s = Nothing
                varBind = Nothing
                reqPdu = Nothing
                result = Nothing
                vbRes = Nothing
                ' The collection is returned with every row found, including rows whose columns
                ' matched none of the branches above.
                Return _SNMP_RttAdminCollection
            Catch ex As Exception
                RaiseEvent ReturnError("getSNMP_InterfaceIndexNumber - SNMP " & ipaddress, ex.Message)
                s.Dispose()
                s = Nothing
            End Try
        Catch ex As Exception
            RaiseEvent ReturnError("getSNMP_InterfaceIndexNumber - Generel " & ipaddress, ex.Message)
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Reads the in and out octet counters of one interface with two separate Get requests and
    ''' delivers them through ReturnSNMPInOut, stamped with DateTime.Now. The function returns
    ''' Nothing on every path, so callers receive the data only from the event.
    ''' </summary>
    Public Function getSNMP_InOutBytes(ByVal ipaddress As String, ByVal readcommunity As String, ByVal writeCommunity As String, ByVal IfInterface As Integer) As String

        Try
            SnmpTarget.DefaultTimeout = _GlobalTimeout 'parameters
            SnmpTarget.DefaultRetries = _GlobalRetries 'parameters nothing much happening regarding opening channel
            Dim s As Snmp = Nothing
            Try
                s = New Snmp(False)
                Dim addr As New UdpAddress(ipaddress)
                Dim v As SnmpVersion = SnmpVersion.One
                Dim t As New CTarget(addr, v, readcommunity, writeCommunity)

                ' IfInOctets and IfOutOctets are OID strings of the class. Appending "." and the
                ' interface number addresses one row, e.g. interface 3 gives the column OID
                ' followed by ".3".
                Dim oidIfInOctets As New Oid(IfInOctets & "." & IfInterface)
                Dim oidIfOutOctets As New Oid(IfOutOctets & "." & IfInterface)

                Dim vbInOctets As New Vb(oidIfInOctets)
                Dim vbOutOctets As New Vb(oidIfOutOctets)

                Dim InOctetspdu As New Pdu(PduType.Get, oidIfInOctets)
                Dim OutOctetspdu As New Pdu(PduType.Get, oidIfOutOctets)

                ' The two Gets are separate round trips, so the counters are not sampled at the
                ' same instant.
                Dim InOctetresult As Pdu = s.Invoke(InOctetspdu, t)
                Dim OutOctetresult As Pdu = s.Invoke(OutOctetspdu, t)

                Dim vbreceivedInOct As Vb = InOctetresult.Vbs(0)
                Dim vbreceivedOutOct As Vb = OutOctetresult.Vbs(0)

                Dim InOctetvalueReceived As SnmpSyntax = vbreceivedInOct.Value
                Dim OutOctetvalueReceived As SnmpSyntax = vbreceivedOutOct.Value

                ' These conversions throw if the agent replies with another syntax, which sends
                ' control to the error path below.
                Dim InOctetvalue As Counter32 = InOctetvalueReceived
                Dim OutOctetvalue As Counter32 = OutOctetvalueReceived

                ' The error flag is False here. The catch raises the same event with True, so
                ' listeners tell a real sample from a failure by that flag.
                RaiseEvent ReturnSNMPInOut(DateTime.Now, ipaddress, IfInterface, InOctetvalue.ValueAsInt64, OutOctetvalue.ValueAsInt64, False)

                InOctetspdu = Nothing
                OutOctetspdu = Nothing

                InOctetresult = Nothing

                vbreceivedInOct = Nothing

                InOctetvalueReceived = Nothing

                InOctetvalue = Nothing
                OutOctetvalue = Nothing
            Catch ex As Exception
                RaiseEvent ReturnError("getSNMP_InOutBytes - SNMP " & ipaddress, ex.Message)
                ' After a failure inside the session the event is still raised, with zero counters
                ' and the error flag True, so a listener receives exactly one ReturnSNMPInOut for
                ' each call that reaches this Try.
                RaiseEvent ReturnSNMPInOut(DateTime.Now, ipaddress, IfInterface, 0, 0, True)
                ' Returning from inside the Catch still runs the Finally block, so the session is
                ' disposed on both paths.
                Return Nothing
            Finally
                s.Dispose()
                s = Nothing
            End Try

        Catch ex As Exception
            RaiseEvent ReturnError("getSNMP_InOutBytes - Generel " & ipaddress, ex.Message)
        End Try

        Return Nothing

    End Function
    ''' <summary>
    ''' Reads one fixed gauge instance, the OID ending in ".1", and returns it as Long. On failure
    ''' the function reaches End Function without a Return, so Visual Basic returns the Long default
    ''' 0, the same as a reading of 0.
    ''' </summary>
    Public Function getSNMPCiscoCPU5Min(ByVal IPAddress As String, ByVal readcommunity As String, ByVal writecommunity As String, ByVal OID As String) As Long
        Try
            'Node CPU Utilisation (5 min ave - %): 10
            SnmpTarget.DefaultTimeout = _GlobalTimeout 'parameters
            SnmpTarget.DefaultRetries = _GlobalRetries 'parameters nothing much happening regarding opening channel
            Dim s As Snmp = Nothing
            Try
                s = New Snmp(False)
                Dim addr As New UdpAddress(IPAddress)
                Dim v As SnmpVersion = SnmpVersion.One
                Dim t As New CTarget(addr, v, readcommunity, writecommunity)

                Dim oidCPU As New Oid("1.3.6.1.4.1.9.9.109.1.1.1.1.5.1")
                Dim varBind As New Vb(oidCPU)
                Dim reqPdu As New Pdu(PduType.Get, oidCPU)
                Dim result As Pdu = s.Invoke(reqPdu, t)

                Dim vbRes As Vb = result.Vbs(0)
                Dim valueReceived As SnmpSyntax = vbRes.Value
                ' The assignment converts the reply to Gauge32 at run time and throws if the agent
                ' answers with another syntax, for example when the instance does not exist.
                Dim value As Gauge32 = valueReceived
                ' The session is disposed before returning. The catch below does the same only
                ' when s was created.
                s.Dispose()
                s = Nothing
                oidCPU = Nothing
                reqPdu = Nothing

                Return value.ValueAsInt64
            Catch ex As Exception
                RaiseEvent ReturnError("getSNMPCiscoCPU5Min - SNMP " & IPAddress, ex.Message)
                If Not IsNothing(s) Then
                    s.Dispose()
                    s = Nothing
                End If
            End Try
        Catch ex As Exception
            RaiseEvent ReturnError("Error in getSNMPCiscoCPU5Min - Generel " & IPAddress, ex.Message)
        End Try
    End Function

#End Region

End Class
