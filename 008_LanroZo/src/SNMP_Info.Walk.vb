' Walks an agent's MIB tree over SNMP with repeated GetNext requests, and separately reads the
' system description with one SNMPv3 Get. Walk and Walk2 share the same loop: send GetNext,
' convert the first varbind's value to text by its SMI syntax, store a SNMP_Walk_Data row, then
' build the next request from the OID just returned. The loop stops on a repeated OID, an
' EndOfMibView value, an OID outside the root subtree, or an exception, and gathered rows are kept
' when an error ends the walk. Both walks and getSNMP_SysDescrV3 overwrite the Shared SnmpTarget
' timeout and retry defaults before they send anything. The delegates at the end give the
' signatures used for events, such as the ReturnError event that Walk2 and getSNMP_SysDescrV3
' raise.
Imports Org.Snmp.Snmp_pp
Imports FGGeneral

Partial Public Class SNMP_Info

    ''' <summary>
    ''' Walks the subtree under 1.3.6 using community-based SNMP. It returns a SNMPWalkCollection
    ''' with one row per OID, a partial collection if an error occurs after rows were gathered, or
    ''' Nothing if no rows were gathered or setup failed.
    ''' </summary>
    Public Function Walk(ip As String, community As String, version As Integer) As FGGeneral.SNMPWalkCollection
        Try
            ' Maps a root OID string to a label. The loop below then adds the reverse entries, so
            ' the label can be looked up to get a ready Oid object.
            Dim OidList As Hashtable = New Hashtable()
            OidList.Add("1.3.6", "system")
            Dim Oldoid As Oid = Nothing  'om voortgang van de walk te zien en voorkomen dat we in een loop terecht komen
            Dim MySNMPWalkCollection As FGGeneral.SNMPWalkCollection = New FGGeneral.SNMPWalkCollection
            Dim v As SnmpVersion

            ' Enumerates a clone because adding keys to a Hashtable while enumerating its own Keys
            ' throws. For the key "1.3.6" with value "system", it adds Oid(1.3.6) -> "system" and
            ' "system" -> Oid(1.3.6).
            For Each key As Object In CType(OidList.Clone(), Hashtable).Keys
                Dim o As Object = OidList(key)
                Dim keyOid As Oid = New Oid(key.ToString())
                OidList.Add(keyOid, o)
                OidList.Add(o, keyOid)
            Next

            Dim ok As Boolean
            ' These are Shared library defaults rather than settings on this target. Walk2 and
            ' getSNMP_SysDescrV3 overwrite them with their own values, so the last method called
            ' decides them.
            SnmpTarget.DefaultTimeout = 5000
            SnmpTarget.DefaultRetries = 2

            ' ok is set True and is never changed, so the block guarded by it runs on every reply.
            ok = True
            Dim cl = New Snmp(False)
            Try
                Dim agentAddress As UdpAddress = New UdpAddress(ip)
                ' Only 1, 2 and 3 are mapped. Any other number leaves v at its default enum value.
                If version = 1 Then v = SnmpVersion.Ver1
                If version = 2 Then v = SnmpVersion.Ver2
                If version = 3 Then v = SnmpVersion.Ver3
                ' The same community string is passed in both the read and the write community
                ' positions.
                Dim HscTarget As CTarget = New CTarget(agentAddress, v, community, community)

                ' The "system" entry resolves to Oid 1.3.6. This is both the first GetNext
                ' argument and the prefix every returned OID must keep for the walk to continue.
                Dim gettableOid As Oid = OidList("system")
                Dim nextvb As New Vb(gettableOid)
                Dim nextPdu As New Pdu(PduType.GetNext, nextvb)
                Dim result As Pdu = Nothing
                Dim myOid As Oid

                ' Each pass sends one GetNext request. Four exits end the loop normally: a
                ' repeated OID, EndOfMibView, or an OID outside the root (two of these exits
                ' follow this varbind's own checks). Anything thrown goes to the catch below.
                Do
                    result = cl.Invoke(nextPdu, HscTarget)

                    If ok Then

                        Dim walkVb As Vb = result.Vbs(0)
                        Dim Value As SnmpSyntax = walkVb.Value
                        Dim DataValue As Object = Nothing
                        ' Each conversion sits in its own Try. A failed cast leaves DataValue as
                        ' Nothing, and the row is still stored with its OID and syntax name.
                        Select Case Value.SmiSyntax
                            Case SmiSyntax.SMI_COUNTER32
                                Try
                                    Dim c As Counter32 = CType(Value, Counter32)
                                    DataValue = CType(DataValue, Long)
                                    DataValue = c.ValueAsInt64
                                Catch ex As Exception

                                End Try
                            Case SmiSyntax.SMI_COUNTER64
                                Try
                                    Dim c64 As Counter64 = CType(Value, Counter64)
                                    DataValue = CType(DataValue, Long)
                                    DataValue = c64.ValueAsInt64
                                Catch ex As Exception

                                End Try
                            Case SmiSyntax.SMI_GAUGE32
                                Try
                                    Dim c32 As Gauge32 = CType(Value, Gauge32)
                                    DataValue = CType(DataValue, Long)
                                    DataValue = c32.ValueAsInt64
                                Catch ex As Exception

                                End Try

                            Case SmiSyntax.SMI_INTEGER
                                Try
                                    Dim si As SnmpInt32 = CType(Value, SnmpInt32)
                                    DataValue = CType(DataValue, Long)
                                    DataValue = si.Value
                                Catch ex As Exception

                                End Try

                            Case SmiSyntax.SMI_IPADDRESS
                                Try
                                    Dim gg As IpAddress = CType(Value, IpAddress)
                                    DataValue = CType(DataValue, String)
                                    DataValue = gg.ToString

                                Catch ex As Exception

                                End Try
                            ' Octet strings are shown as text unless they hold control bytes. In
                            ' that case they are shown as colon-separated hex.
                            Case SmiSyntax.SMI_OCTETSTRING  'needed because cisco sw end with the string follwed by chr(0) and chr(10) 
                                Try
                                    Dim os As OctetStr = CType(Value, OctetStr)
                                    If walkVb.Oid.ToString.StartsWith("1.3.6.1.4.1.9.9.42.1.2.2") Then

                                    End If
                                    Dim bytes() As Byte
                                    Dim bool As Boolean

                                    bytes = os.Bytes
                                    For Each b As Byte In bytes
                                        ' A byte below 32 that is neither LF (10) nor CR (13)
                                        ' marks the string as binary. For example, "eth0" followed
                                        ' by byte 0 is treated as binary, while "a" CR LF stays
                                        ' text.
                                        If b < 32 And b <> 10 And b <> 13 Then
                                            bool = True
                                            Exit For
                                        Else
                                            bool = False
                                        End If

                                    Next

                                    If bool Then
                                        Dim c As String
                                        bytes = os.Bytes
                                        ' Hex drops leading zeros, so single digits are padded.
                                        ' Bytes 0, 26, 171 give "0", "1A", "AB", which become
                                        ' "00:1A:AB:", and the line below trims the trailing
                                        ' colon.
                                        For Each b As Byte In bytes
                                            c = Hex(b)
                                            If c.Length <> 2 Then c = "0" & c
                                            DataValue = DataValue & c & ":"
                                        Next

                                        DataValue = CType(DataValue, String)
                                        If Len(DataValue) > 0 Then DataValue = Left(DataValue, Len(DataValue) - 1)
                                    Else

                                        DataValue = os.ToString
                                    End If

                                Catch ex As Exception

                                End Try
                            Case SmiSyntax.SMI_TIMETICKS
                                Try
                                    Dim tt As TimeTicks = CType(Value, TimeTicks)
                                    DataValue = CType(DataValue, Long)
                                    DataValue = tt.ValueAsInt64

                                Catch ex As Exception

                                End Try
                            Case SmiSyntax.SMI_OID
                                Try
                                    Dim oo As Oid = CType(Value, Oid)
                                    DataValue = oo.ToString

                                Catch ex As Exception

                                End Try

                            ' BITS, NULL, OPAQUE and NSAP values get no conversion. They are
                            ' stored with Value Nothing but with their syntax name as DataType.
                            Case SmiSyntax.SMI_BITS

                            Case SmiSyntax.SMI_NULL

                            Case SmiSyntax.SMI_OPAQUE

                            Case SmiSyntax.SMI_NSAP


                        End Select
                        ' Numeric results become decimal text. For example, a Counter32 of
                        ' 4294967295 is stored as "4294967295". Nothing stays Nothing.
                        DataValue = CType(DataValue, String)

                        ' Stops before storing when the agent returns the same OID as the previous
                        ' reply, which would otherwise repeat forever.
                        If Not IsNothing(Oldoid) Then
                            If walkVb.Oid.ToString = Oldoid.ToString Then
                                Exit Do
                            End If
                        End If
                        Dim SNMPWalkData As FGGeneral.SNMP_Walk_Data = New FGGeneral.SNMP_Walk_Data
                        SNMPWalkData.OID = walkVb.Oid.ToString
                        SNMPWalkData.DataType = Value.SmiSyntax.ToString
                        SNMPWalkData.Value = DataValue
                        MySNMPWalkCollection.Add(SNMPWalkData)
                        ' The EndOfMibView row has already been added, so it can be the last entry
                        ' in the collection.
                        If Value.SmiSyntax = SmiSyntax.SMI_ENDOFMIBVIEW Then Exit Do

                    End If
                    ' This is the same varbind as walkVb. Because the prefix test comes after the
                    ' row was stored, the first OID outside the subtree is also in the collection.
                    nextvb = result(0) 'First Varbind
                    myOid = nextvb.Oid
                    If Not myOid.StartsWith(gettableOid) Then Exit Do
                    Oldoid = myOid

                    ' The cloned PDU carries the returned varbind, so the next GetNext asks for
                    ' the successor of that OID.
                    nextPdu = nextPdu.Clone(nextvb)
                Loop While True
                Return MySNMPWalkCollection
            Catch walkEx As Exception
                Console.WriteLine(walkEx)
                Dim noval As Boolean = IsNothing(walkEx.InnerException)
                If MySNMPWalkCollection.Count > 0 Then
                    Return MySNMPWalkCollection
                Else
                    Return Nothing
                End If

            Finally
                ' Runs on every path out of the inner Try, including the Return statements, so the
                ' Snmp session is always disposed.
                cl.Dispose()
            End Try
        Catch ex As SnmpException
            Console.WriteLine("SnmpException:" & vbNewLine & "status : " & ex.ErrorStatus & vbNewLine & "index  : " & ex.ErrorIndex & vbNewLine & "message: " & ex.Message)
            Return Nothing
        Catch ex As Exception
            Console.WriteLine(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same walk as Walk, rooted at 1.3.6. It adds a caller-given timeout and port, returns a List
    ''' of rows, reports progress and errors through ReturnError instead of the console, and skips
    ''' varbinds that carry no value.
    ''' </summary>
    Public Function Walk2(ip As String, community As String, ByVal OID As String, version As Integer, ByVal Timeout As Integer, Optional Port As Integer = 161) As System.Collections.Generic.List(Of SNMP_Walk_Data)
        Try
            RaiseEvent ReturnError("Walk2", "Starting")
            Dim Oldoid As Oid = Nothing  'om voortgang van de walk te zien en voorkomen dat we in een loop terecht komen
            Dim MySNMPWalkCollection As System.Collections.Generic.List(Of SNMP_Walk_Data) = New System.Collections.Generic.List(Of SNMP_Walk_Data)
            Dim v As SnmpVersion

            ' Overwrites the Shared default with the caller's value. Retries stay fixed at 2.
            SnmpTarget.DefaultTimeout = Timeout
            SnmpTarget.DefaultRetries = 2
            Dim ok As Boolean
            ok = True
            Dim cl = New Snmp(False)
            Try
                ' The port defaults to 161, the standard SNMP agent port.
                Dim agentAddress As UdpAddress = New UdpAddress(ip, Port)
                If version = 1 Then v = SnmpVersion.Ver1
                If version = 2 Then v = SnmpVersion.Ver2
                If version = 3 Then v = SnmpVersion.Ver3
                Dim HscTarget As CTarget = New CTarget(agentAddress, v, community, community)

                Dim gettableOid As Oid = New Oid("1.3.6")
                Dim nextvb As New Vb(gettableOid)
                Dim nextPdu As New Pdu(PduType.GetNext, nextvb)
                Dim result As Pdu = Nothing
                Dim myOid As Oid

                Do

                    result = cl.Invoke(nextPdu, HscTarget)
                    If ok Then
                        Dim walkVb As Vb = result.Vbs(0)
                        ' A varbind with no value is not stored and skips the repeat check. The
                        ' prefix test and the Oldoid update below still run, so the walk moves on
                        ' past it.
                        If Not IsNothing(walkVb.Value) Then
                            Dim Value As SnmpSyntax = walkVb.Value
                            Dim DataValue As Object = Nothing
                            Select Case Value.SmiSyntax
                                ' The cast result is discarded, so a NULL value is stored with
                                ' Value Nothing, just like the other unconverted syntaxes.
                                Case SmiSyntax.SMI_NULL
                                    Try
                                        Dim nullOs As OctetStr = CType(Value, OctetStr)
                                    Catch ex As Exception

                                    End Try

                                Case SmiSyntax.SMI_COUNTER32
                                    Try
                                        Dim c As Counter32 = CType(Value, Counter32)
                                        DataValue = CType(DataValue, Long)
                                        DataValue = c.ValueAsInt64
                                    Catch ex As Exception

                                    End Try
                                Case SmiSyntax.SMI_COUNTER64
                                    Try
                                        Dim c64 As Counter64 = CType(Value, Counter64)
                                        DataValue = CType(DataValue, Long)
                                        DataValue = c64.ValueAsInt64
                                    Catch ex As Exception

                                    End Try
                                Case SmiSyntax.SMI_GAUGE32
                                    Try
                                        Dim c32 As Gauge32 = CType(Value, Gauge32)
                                        DataValue = CType(DataValue, Long)
                                        DataValue = c32.ValueAsInt64
                                    Catch ex As Exception

                                    End Try

                                Case SmiSyntax.SMI_INTEGER
                                    Try
                                        Dim si As SnmpInt32 = CType(Value, SnmpInt32)
                                        DataValue = CType(DataValue, Long)
                                        DataValue = si.Value
                                    Catch ex As Exception

                                    End Try

                                Case SmiSyntax.SMI_IPADDRESS
                                    Try
                                        Dim gg As IpAddress = CType(Value, IpAddress)
                                        DataValue = CType(DataValue, String)
                                        DataValue = gg.ToString
                                    Catch ex As Exception

                                    End Try

                                Case SmiSyntax.SMI_OCTETSTRING  'needed because cisco sw end with the string follwed by chr(0) and chr(10) 
                                    Try
                                        Dim os As OctetStr = CType(Value, OctetStr)

                                        If walkVb.Oid.ToString.StartsWith("1.3.6.1.4.1.9.9.42.1.2.2") Then
                                        End If
                                        Dim bytes() As Byte
                                        Dim bool As Boolean

                                        bytes = os.Bytes
                                        '17-11-2011
                                        For Each b As Byte In bytes
                                            ' Same control-byte rule as in Walk: any byte below 32
                                            ' other than 10 and 13 switches to hex output.
                                            If b < 32 And b <> 10 And b <> 13 Then
                                                bool = True
                                                Exit For
                                            Else
                                                bool = False
                                            End If

                                        Next

                                        If bool Then
                                            Dim c As String
                                            bytes = os.Bytes
                                            For Each b As Byte In bytes
                                                c = Hex(b)
                                                If c.Length <> 2 Then c = "0" & c
                                                DataValue = DataValue & c & ":"
                                            Next

                                            ' Converts the built hex string before the trailing
                                            ' colon is trimmed. A binary string of one byte 7 ends
                                            ' up as "07".
                                            DataValue = CType(DataValue, String)
                                            If Len(DataValue) > 0 Then DataValue = Left(DataValue, Len(DataValue) - 1)
                                        Else

                                            DataValue = os.ToString
                                        End If

                                    Catch ex As Exception

                                    End Try

                                Case SmiSyntax.SMI_TIMETICKS
                                    Try
                                        Dim tt As TimeTicks = CType(Value, TimeTicks)
                                        DataValue = CType(DataValue, Long)
                                        DataValue = tt.ValueAsInt64
                                    Catch ex As Exception

                                    End Try
                                Case SmiSyntax.SMI_OID
                                    Try
                                        Dim oo As Oid = CType(Value, Oid)
                                        DataValue = oo.ToString

                                    Catch ex As Exception

                                    End Try

                                Case SmiSyntax.SMI_BITS

                                Case SmiSyntax.SMI_OPAQUE

                                Case SmiSyntax.SMI_NSAP

                            End Select
                            DataValue = CType(DataValue, String)

                            ' Compared as strings because two separate Oid objects with the same
                            ' value would not be the same reference.
                            If Not IsNothing(Oldoid) Then
                                'check on loop
                                If walkVb.Oid.ToString = Oldoid.ToString Then
                                    Exit Do
                                End If
                            End If
                            Dim SNMPWalkData As FGGeneral.SNMP_Walk_Data = New FGGeneral.SNMP_Walk_Data
                            SNMPWalkData.OID = walkVb.Oid.ToString
                            SNMPWalkData.DataType = Value.SmiSyntax.ToString
                            SNMPWalkData.Value = DataValue
                            MySNMPWalkCollection.Add(SNMPWalkData)

                            ' Storing the row first means the collection ends with the
                            ' EndOfMibView entry when the agent signals the end this way.
                            If Value.SmiSyntax = SmiSyntax.SMI_ENDOFMIBVIEW Then Exit Do ' af toevoeging 7 NOV 2011 Cisco 1900 and 2900 series loop in GETNEXT
                        End If


                    End If
                    nextvb = result(0) 'First Varbind
                    myOid = nextvb.Oid
                    ' Ends the walk once the agent answers with an OID outside 1.3.6. That reply
                    ' was already added as the final row.
                    If Not myOid.StartsWith(gettableOid) Then Exit Do
                    Oldoid = myOid

                    nextPdu = nextPdu.Clone(nextvb)
                Loop While True
                Return MySNMPWalkCollection
            Catch walkEx As Exception
                ' The error is reported through the event, and any rows gathered are still
                ' returned.
                RaiseEvent ReturnError("Walk2", "Error : " & walkEx.Message.ToString)
                Dim noval As Boolean = IsNothing(walkEx.InnerException)
                If MySNMPWalkCollection.Count > 0 Then
                    Return MySNMPWalkCollection
                Else
                    Return Nothing
                End If

            Finally
                cl.Dispose()
            End Try
        Catch ex As SnmpException
            RaiseEvent ReturnError("Walk2", "Error SNMP Exception : " & ex.Message.ToString)
            Return Nothing
        Catch ex As Exception
            RaiseEvent ReturnError("Walk2", "Error : " & ex.Message.ToString)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads sysDescr with one authenticated and encrypted SNMPv3 Get. It always returns a
    ''' SNMP_Data object: Status True with the text on success, or Status False with StatusText on
    ''' any error.
    ''' </summary>
    Public Function getSNMP_SysDescrV3(ipaddress As String, readcommunity As String, writeCommunity As String, version As Integer) As FGGeneral.SNMP_Data
        Dim MySnmp_Data As FGGeneral.SNMP_Data = New FGGeneral.SNMP_Data
        Try
            ' Takes the timeout and retries from class fields and replaces the Shared defaults
            ' that the walks may have set.
            SnmpTarget.DefaultTimeout = _GlobalTimeout
            SnmpTarget.DefaultRetries = _GlobalRetries
            Dim SysDescr As Org.Snmp.Snmp_pp.SnmpSyntax
            Dim ss As String
            Dim snmpv3 As Org.Snmp.Snmp_pp.Snmp = Nothing
            Try

                snmpv3 = New Org.Snmp.Snmp_pp.Snmp(True)

                ' Registers the USM user on the process-wide V3MP instance on every call. The Get
                ' below is sent as this user.
                Dim usmDb As Org.Snmp.Snmp_pp.UsmDatabase = Org.Snmp.Snmp_pp.V3MP.Instance.Usm
                Org.Snmp.Snmp_pp.V3MP.Instance.Usm.AddUsmUser("snmpuser", Org.Snmp.Snmp_pp.AuthProtocol.HMACSHA, Org.Snmp.Snmp_pp.PrivProtocol.DES, "<auth-password>", "<priv-password>")

                Dim agentAddress As Org.Snmp.Snmp_pp.UdpAddress = New Org.Snmp.Snmp_pp.UdpAddress(ipaddress)
                ' A UTarget identifies the agent by USM user name and the version 3 security
                ' model, not by community.
                Dim HscTarget As Org.Snmp.Snmp_pp.UTarget = New Org.Snmp.Snmp_pp.UTarget(agentAddress, "snmpuser", Org.Snmp.Snmp_pp.SecurityModel.Version3)
                ' 1.3.6.1.2.1.1.1.0 is sysDescr.0 from the standard MIB-II system group.
                Dim gettableOid As Oid = New Oid("1.3.6.1.2.1.1.1.0")

                Dim pduGet As Pdu = New Pdu(PduType.Get, gettableOid)
                ' AuthPriv makes the request use both authentication and privacy, matching the
                ' HMAC-SHA and DES protocols the user was registered with.
                pduGet.SecurityLevel = SecurityLevel.AuthPriv

                SysDescr = snmpv3.Invoke(pduGet, HscTarget).Vbs(0).Value
                ' If the agent returns a value that is not an OctetStr, this cast throws. The
                ' method then returns Status False through the Catch.
                ss = CType(SysDescr, OctetStr).ToString
                ' Removes CR and LF so a multi-line description becomes one line. For example,
                ' "Router" CR LF "Version x" becomes "RouterVersion x".
                ss = ss.Replace(vbCr, "")
                ss = ss.Replace(vbLf, "")

                MySnmp_Data.Status = True
                MySnmp_Data.Value = ss
                MySnmp_Data.DataType = SysDescr.SmiSyntax.ToString
                gettableOid = Nothing
                pduGet = Nothing
                SysDescr = Nothing
                Return MySnmp_Data
            Catch getEx As Exception
                RaiseEvent ReturnError(ipaddress & " get_Sysdescr - generel", getEx.Message)
                ' Setting snmpv3 to Nothing after disposing keeps the Finally block from disposing
                ' it a second time.
                If Not IsNothing(snmpv3) Then
                    snmpv3.Dispose()
                    snmpv3 = Nothing
                End If
                MySnmp_Data.Status = False
                MySnmp_Data.StatusText = ipaddress & " get_Sysdescr - generel " & getEx.Message
                Return MySnmp_Data
            Finally
                If Not IsNothing(snmpv3) Then
                    snmpv3.Dispose()
                    snmpv3 = Nothing
                End If
            End Try
        Catch ex As Exception
            RaiseEvent ReturnError(ipaddress & " get_Sysdescr - end ", ex.Message)
            MySnmp_Data.Status = False
            MySnmp_Data.StatusText = ipaddress & " get_Sysdescr - generel " & ex.Message
            Return MySnmp_Data
        End Try
    End Function

    ''' <summary>
    ''' ReturnError in this file is raised with a routine name and a message text, matching these
    ''' two String parameters.
    ''' </summary>
    Public Delegate Sub ReturnErrorEventHandler(ByVal SubRoutine As String, ByVal Message As String)
    Public Delegate Sub ReturnSNMPErrorEventHandler(ByVal ErrorType As Snmp_ppStatus)
    ''' <summary>
    ''' Carries one interface sample. The 32-bit counters are Long, the high-capacity ifHC counters
    ''' are ULong so their full 64-bit range fits, and the old and new uptime values are passed
    ''' alongside the counters.
    ''' </summary>
    Public Delegate Sub ReturnSNMPInOutAllCountersEventHandler(ByVal DateTime As DateTime, ByVal ipaddress As String, ByVal interfaceid As Integer, ByVal InOctets As Long, ByVal OutOctets As Long, ByVal IfInUcastPkts As Long, ByVal IfInNUcastPkts As Long, ByVal IfInDiscards As Long, ByVal IfInErrors As Long, ByVal IfInUnknownProtos As Long, ByVal IfOutUcastPkts As Long, ByVal IfOutNUcastPkts As Long, ByVal IfOutDiscards As Long, ByVal IfOutErrors As Long, ByVal IfOutQLen As Long, ByVal Failed As Boolean, ByVal newUptime As Long, ByVal oldUptime As Long, ByVal SNMPVersion As Integer, ByVal ifHCInOctets As ULong, ByVal ifHCInUcastPkts As ULong, ByVal ifHCInNucastPkts As ULong, ByVal ifHCOutOctets As ULong, ByVal ifHCOutUcastPkts As ULong, ByVal ifHCOutNucastPkts As ULong, ByVal ifAdminStatus As Integer, ByVal ifOperStatus As Integer, ByVal ifLAstChange As String, ByVal StatusText As String, ByVal InterfaceType As Integer)
    Public Delegate Sub ReturnSNMPInOutEventHandler(ByVal DateTime As DateTime, ByVal ipaddress As String, ByVal interfaceid As Integer, ByVal InOctets As Long, ByVal OutOctets As Long, ByVal Failed As Boolean)
    Public Delegate Sub ReturnSNMPUptimeErrorEventHandler()
    Public Delegate Sub ReturnSNMPUptimeEventHandler(ByVal Uptime As Long)

End Class
