' Walks an SNMP subtree on one agent by sending GETNEXT requests one at a time, each built from
' the OID the previous response returned, and turns each returned value into a row holding its
' OID, syntax name and text value. Both functions run the same loop: send, read the first varbind,
' convert by syntax, stop on a repeated OID or the end-of-view marker, and keep the row only while
' the returned OID still lies under the starting OID. WalkSubTree fills an SNMPWalkCollection and
' shows binary octet strings as colon-separated hex. WalkSubTree2 takes a timeout and port,
' returns a List, keeps the raw octet bytes next to the text, and raises ReturnError when a walk
' fails. Both write the library's shared default timeout and retry count, which are set through
' the type name and so are process-wide.
Option Strict Off
Option Explicit On

Imports FGGeneral

Partial Public Class SNMP_Info

    ''' <summary>
    ''' Walks OIDSubTree with repeated GETNEXT requests. It stops at the first returned OID outside
    ''' the subtree, at a syntax code of &amp;H82, or when the returned OID repeats the last OID. It
    ''' returns Nothing only if a failure leaves no entries.
    ''' </summary>
    Public Function WalkSubTree(ByVal ip As String, ByVal community As String, ByVal version As Integer, ByVal OIDSubTree As String) As FGGeneral.SNMPWalkCollection

        Try
            ' Holds the OID from the previous response so the loop can stop when the agent answers
            ' twice with the same OID; Nothing on the first pass, so that check is skipped once.
            Dim PreviousOID As Org.Snmp.Snmp_pp.Oid = Nothing
            Dim oItems As New SNMPWalkCollection
            Dim OidType As Org.Snmp.Snmp_pp.Oid
            Dim bytes As Byte
            ' Declared outside the loop, so its value carries from one row to the next; an octet
            ' string with no bytes never enters the detection loop and keeps the previous row's
            ' flag.
            Dim IsMacAddress As Boolean

            ' Shared settings written through the type name, not the target, so they apply beyond
            ' this call.
            Org.Snmp.Snmp_pp.SnmpTarget.DefaultTimeout = 5000
            Org.Snmp.Snmp_pp.SnmpTarget.DefaultRetries = 2

            Dim RunLoop As Boolean = True
            Dim snmp As Org.Snmp.Snmp_pp.Snmp = New Org.Snmp.Snmp_pp.Snmp(False)

            Try


                Dim target As Org.Snmp.Snmp_pp.UdpAddress = New Org.Snmp.Snmp_pp.UdpAddress(ip)
                Dim ver As Org.Snmp.Snmp_pp.SnmpVersion
                If version = 1 Then
                    ver = Org.Snmp.Snmp_pp.SnmpVersion.ver1
                ElseIf version = 2 Then
                    ver = Org.Snmp.Snmp_pp.SnmpVersion.ver2
                ElseIf version = 3 Then
                    ver = Org.Snmp.Snmp_pp.SnmpVersion.ver3
                End If

                ' The same community string is passed for both community arguments of the target.
                Dim ctarget As Org.Snmp.Snmp_pp.CTarget = New Org.Snmp.Snmp_pp.CTarget(target, ver, community, community)

                ' The root OID is kept unchanged for the whole walk and is the prefix every
                ' returned OID is tested against.
                Dim oid As Org.Snmp.Snmp_pp.Oid = New Org.Snmp.Snmp_pp.Oid(OIDSubTree)
                Dim vb As Org.Snmp.Snmp_pp.Vb = New Org.Snmp.Snmp_pp.Vb(oid)
                ' The first request asks for the OID after the root itself, so the root's own
                ' value is never returned, only what lies after it.
                Dim pdu As Org.Snmp.Snmp_pp.Pdu = New Org.Snmp.Snmp_pp.Pdu(Org.Snmp.Snmp_pp.PduType.Getnext, vb)

                Do

                    ' Any exception from the request, such as a timeout after the retries, leaves
                    ' the loop and goes to the Catch below, which returns the rows gathered so
                    ' far.
                    Dim result As Org.Snmp.Snmp_pp.Pdu = snmp.Invoke(pdu, ctarget)

                    If RunLoop = True Then
                        ' Each request carries a single varbind, so only the first one in the
                        ' response is read.
                        Dim Vb1 As Org.Snmp.Snmp_pp.Vb = CType(result.Vbs(0), Org.Snmp.Snmp_pp.Vb)
                        Dim smis As Org.Snmp.Snmp_pp.SnmpSyntax = CType(Vb1.Value, Org.Snmp.Snmp_pp.SnmpSyntax)
                        Dim FoundData As Object = Nothing

                        ' Converts the SNMP value into a plain .NET value; each branch has its own
                        ' Try so a failed cast leaves FoundData as Nothing and the walk goes on,
                        ' and the empty branches (null, opaque, void and the no-such and
                        ' end-of-view markers) also leave it Nothing.
                        Select Case smis.SmiSyntax
                            Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_COUNTER32
                                Try
                                    Dim counter As Org.Snmp.Snmp_pp.Counter32 = CType(smis, Org.Snmp.Snmp_pp.Counter32)
                                    FoundData = CLng(FoundData)
                                    FoundData = counter.ValueAsInt64
                                Catch ex As Exception
                                End Try
                            Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_COUNTER64
                                Try
                                    Dim counter As Org.Snmp.Snmp_pp.Counter64 = CType(smis, Org.Snmp.Snmp_pp.Counter64)
                                    FoundData = CLng(FoundData)
                                    FoundData = counter.ValueAsInt64
                                Catch ex As Exception
                                End Try
                            Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_GAUGE32
                                Try
                                    Dim counter As Org.Snmp.Snmp_pp.Gauge32 = CType(smis, Org.Snmp.Snmp_pp.Gauge32)
                                    FoundData = CLng(FoundData)
                                    FoundData = counter.ValueAsInt64
                                Catch ex As Exception
                                End Try
                            Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_INTEGER32
                                Try
                                    Dim counter As Org.Snmp.Snmp_pp.SnmpInt32 = CType(smis, Org.Snmp.Snmp_pp.SnmpInt32)
                                    FoundData = CLng(FoundData)
                                    FoundData = counter.Value
                                Catch ex As Exception
                                End Try
                            Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_IPADDRESS
                                Try
                                    Dim counter As Org.Snmp.Snmp_pp.IpAddress = CType(smis, Org.Snmp.Snmp_pp.IpAddress)
                                    FoundData = CStr(FoundData)
                                    FoundData = counter.ToString

                                Catch ex As Exception
                                End Try

                            Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_OCTETSTRING
                                Try
                                    Dim counter As Org.Snmp.Snmp_pp.OctetStr = CType(smis, Org.Snmp.Snmp_pp.OctetStr)
                                    If Vb1.Oid.ToString.StartsWith("1.3.6.1.4.1.9.9.42.1.2.2") = True Then
                                    End If
                                    ' Treats the string as binary if any byte is below &H20 other
                                    ' than line feed (10) and carriage return (13); a single such
                                    ' byte decides it and ends the scan, while printable text
                                    ' falls through to the library's own string form.
                                    For Each bytes In counter.Bytes
                                        If ((bytes < &H20) And bytes <> 10 And bytes <> 13) Then
                                            IsMacAddress = True
                                            Exit For
                                        Else
                                            IsMacAddress = False
                                        End If
                                    Next bytes

                                    If IsMacAddress Then
                                        Dim MacAdd As String
                                        For Each bytes In counter.Bytes
                                            ' Hex gives no leading zero, so single-digit values
                                            ' are padded: bytes 0, &H1A, &HFF become "0", "1A",
                                            ' "FF", padded to "00", "1A", "FF", and the loop
                                            ' builds "00:1A:FF:".
                                            MacAdd = Hex(bytes)
                                            If MacAdd.Length <> 2 Then
                                                MacAdd = "0" & MacAdd
                                            End If
                                            FoundData = FoundData & MacAdd
                                            FoundData = FoundData & ":"
                                        Next bytes
                                        FoundData = CStr(FoundData)
                                        ' Strips the colon left after the last byte, so
                                        ' "00:1A:FF:" becomes "00:1A:FF"; the length check keeps
                                        ' Left from getting a negative count when there were no
                                        ' bytes.
                                        If Len(FoundData) > 0 Then
                                            FoundData = Left(CStr(FoundData), Len(FoundData) - 1)
                                        End If
                                    Else
                                        FoundData = counter.ToString()
                                    End If


                                Catch ex As Exception
                                End Try

                            Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_TIMETICKS
                                Try
                                    Dim counter As Org.Snmp.Snmp_pp.TimeTicks = CType(smis, Org.Snmp.Snmp_pp.TimeTicks)
                                    FoundData = CLng(FoundData)
                                    FoundData = counter.ValueAsInt64
                                Catch ex As Exception
                                End Try

                            Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_NULL

                            Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_OID
                                Try
                                    Dim oidresult As Org.Snmp.Snmp_pp.Oid = CType(smis, Org.Snmp.Snmp_pp.Oid)
                                    FoundData = oidresult.ToString
                                Catch ex As Exception
                                End Try

                            Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_OPAQUE

                            Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_VOID

                            Case Org.Snmp.Snmp_pp.SmiSyntax.SNMP_SYNTAX_ENDOFMIBVIEW

                            Case Org.Snmp.Snmp_pp.SmiSyntax.SNMP_SYNTAX_NOSUCHINSTANCE

                            Case Org.Snmp.Snmp_pp.SmiSyntax.SNMP_SYNTAX_NOSUCHOBJECT

                        End Select
                        ' Every stored value goes out as a string, whatever numeric or text type
                        ' the Select produced.
                        FoundData = CStr(FoundData)

                        ' Stops before building a row if the agent answered with the same OID as
                        ' last time; without this, an agent that does not advance would keep the
                        ' loop going forever.
                        If IsNothing(PreviousOID) = False Then
                            If Vb1.Oid.ToString = PreviousOID.ToString Then
                                Exit Do
                            End If
                        End If

                        Dim OneItem As SNMP_Walk_Data = New SNMP_Walk_Data
                        OneItem.OID = Vb1.Oid.ToString
                        OneItem.DataType = smis.SmiSyntax.ToString
                        OneItem.Value = FoundData
                        ' The end-of-view marker ends the walk before the row is added, so that
                        ' marker never appears in the results.
                        If smis.SmiSyntax = Org.Snmp.Snmp_pp.SmiSyntax.SMI_ENDOFMIBVIEW Then
                            Exit Do
                        End If
                        ' The returned varbind becomes the base of the next request, so each
                        ' GETNEXT continues from the last OID received.
                        vb = CType(result(0), Org.Snmp.Snmp_pp.Vb)
                        OidType = vb.Oid
                        ' Keeps the row only while the returned OID lies under the root; for a
                        ' root of 1.3.6.1.2.1.1, a reply of 1.3.6.1.2.1.2.1.0 fails the test, is
                        ' dropped and ends the walk.
                        If OidType.StartsWith(oid) = True Then
                            oItems.Add(OneItem)
                        Else
                            Exit Do
                        End If
                        PreviousOID = OidType
                        ' Builds the next request from the current one with the new varbind, so it
                        ' asks for the OID after the one just received.
                        pdu = pdu.Clone(vb)
                    End If
                Loop

                ' Reached only through one of the Exit Do paths, since the loop has no condition
                ' of its own.
                Return oItems
            Catch ex As Exception
                If IsNothing(ex.InnerException) = True Then

                End If

                ' On failure the rows gathered so far are kept; Nothing comes back only when the
                ' walk failed before any row was added.
                If oItems.Count > 0 Then
                    Return oItems
                Else
                    Return Nothing
                End If
            Finally
                ' Runs on every exit from the inner block, including the Return statements, so the
                ' session object is always disposed.
                snmp.Dispose()
            End Try

        Catch ex As Org.Snmp.Snmp_pp.SnmpException
            ' Reached only for exceptions thrown outside the inner Try, such as while creating the
            ' session, because the inner Catch takes every exception inside it.
            Dim myEx As Org.Snmp.Snmp_pp.SnmpException = ex
            Console.WriteLine( _
                    "SnmpException:" & ControlChars.CrLf _
                    & "status : " & myEx.ErrorStatus & ControlChars.CrLf _
                    & "index  : " & myEx.ErrorIndex & ControlChars.CrLf _
                    & "message: " & myEx.Message)
            Return Nothing
        Catch ex As Exception
            Console.WriteLine(ex)
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Same walk as WalkSubTree, but with a caller-chosen timeout and port; octet strings keep the
    ''' library's text form with their raw bytes in Raw, and failures are reported through the
    ''' ReturnError event.
    ''' </summary>
    Public Function WalkSubTree2(ByVal ip As String, ByVal community As String, ByVal version As Integer, ByVal OIDSubTree As String, ByVal Timeout As Integer, Optional ByVal port As Integer = 161) As List(Of SNMP_Walk_Data)


        ' Declared outside the Try so the Catch below can still return the rows gathered before a
        ' failure.
        Dim PreviousOID As Org.Snmp.Snmp_pp.Oid = Nothing
        Dim items As New List(Of SNMP_Walk_Data)
        Try

            Dim OidType As Org.Snmp.Snmp_pp.Oid

            ' Written to the library's shared default, so the value passed here also stays in
            ' place for later walks that do not set it.
            Org.Snmp.Snmp_pp.SnmpTarget.DefaultTimeout = Timeout
            Org.Snmp.Snmp_pp.SnmpTarget.DefaultRetries = 2      '2 times to try again

            Dim snmp As Org.Snmp.Snmp_pp.Snmp = New Org.Snmp.Snmp_pp.Snmp(False)

            Try


                ' The port defaults to 161 through the optional parameter, so callers only pass it
                ' for agents listening elsewhere.
                Dim target As Org.Snmp.Snmp_pp.UdpAddress = New Org.Snmp.Snmp_pp.UdpAddress(ip, port)  '-- snmp default port is 161
                Dim ver As Org.Snmp.Snmp_pp.SnmpVersion
                If version = 1 Then
                    ver = Org.Snmp.Snmp_pp.SnmpVersion.ver1
                ElseIf version = 2 Then
                    ver = Org.Snmp.Snmp_pp.SnmpVersion.ver2
                ElseIf version = 3 Then
                    ver = Org.Snmp.Snmp_pp.SnmpVersion.ver3
                End If

                Dim ctarget As Org.Snmp.Snmp_pp.CTarget = New Org.Snmp.Snmp_pp.CTarget(target, ver, community, community)

                Dim oid As Org.Snmp.Snmp_pp.Oid = New Org.Snmp.Snmp_pp.Oid(OIDSubTree)
                Dim vb As Org.Snmp.Snmp_pp.Vb = New Org.Snmp.Snmp_pp.Vb(oid)
                Dim pdu As Org.Snmp.Snmp_pp.Pdu = New Org.Snmp.Snmp_pp.Pdu(Org.Snmp.Snmp_pp.PduType.Getnext, vb)

                Do

                    Dim result As Org.Snmp.Snmp_pp.Pdu = snmp.Invoke(pdu, ctarget)
                    ' Each request carries a single varbind, so only the first one in the response
                    ' is read.
                    Dim Vb1 As Org.Snmp.Snmp_pp.Vb = CType(result.Vbs(0), Org.Snmp.Snmp_pp.Vb)
                    Dim smis As Org.Snmp.Snmp_pp.SnmpSyntax = CType(Vb1.Value, Org.Snmp.Snmp_pp.SnmpSyntax)
                    Dim FoundData As Object = Nothing
                    ' Reset on every pass so that only octet-string rows carry raw bytes; every
                    ' other syntax leaves Raw as Nothing.
                    Dim bytes() As Byte = Nothing

                    Select Case smis.SmiSyntax
                        Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_COUNTER32
                            Try
                                Dim counter As Org.Snmp.Snmp_pp.Counter32 = CType(smis, Org.Snmp.Snmp_pp.Counter32)
                                FoundData = CLng(FoundData)
                                FoundData = counter.ValueAsInt64
                            Catch ex As Exception
                            End Try
                        Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_COUNTER64
                            Try
                                Dim counter As Org.Snmp.Snmp_pp.Counter64 = CType(smis, Org.Snmp.Snmp_pp.Counter64)
                                FoundData = CLng(FoundData)
                                FoundData = counter.ValueAsInt64
                            Catch ex As Exception
                            End Try
                        Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_GAUGE32
                            Try
                                Dim counter As Org.Snmp.Snmp_pp.Gauge32 = CType(smis, Org.Snmp.Snmp_pp.Gauge32)
                                FoundData = CLng(FoundData)
                                FoundData = counter.ValueAsInt64
                            Catch ex As Exception
                            End Try
                        Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_INTEGER32
                            Try
                                Dim counter As Org.Snmp.Snmp_pp.SnmpInt32 = CType(smis, Org.Snmp.Snmp_pp.SnmpInt32)
                                FoundData = CLng(FoundData)
                                FoundData = counter.Value
                            Catch ex As Exception
                            End Try
                        Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_IPADDRESS
                            Try
                                Dim counter As Org.Snmp.Snmp_pp.IpAddress = CType(smis, Org.Snmp.Snmp_pp.IpAddress)
                                FoundData = CStr(FoundData)
                                FoundData = counter.ToString

                            Catch ex As Exception
                            End Try

                        Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_OCTETSTRING
                            Try
                                Dim counter As Org.Snmp.Snmp_pp.OctetStr = CType(smis, Org.Snmp.Snmp_pp.OctetStr)

                                If Vb1.Oid.ToString.StartsWith("1.3.6.1.4.1.9.9.42.1.2.2") = True Then


                                End If


                                ' No hex formatting here: the library's text goes into Value and
                                ' the untouched bytes go into Raw, so callers can format binary
                                ' values themselves.
                                FoundData = counter.ToString()
                                bytes = counter.Bytes

                            Catch ex As Exception
                            End Try

                        Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_TIMETICKS
                            Try
                                Dim counter As Org.Snmp.Snmp_pp.TimeTicks = CType(smis, Org.Snmp.Snmp_pp.TimeTicks)
                                FoundData = CLng(FoundData)
                                FoundData = counter.ValueAsInt64
                            Catch ex As Exception
                            End Try

                        Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_NULL

                        Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_OID
                            Try
                                Dim oidresult As Org.Snmp.Snmp_pp.Oid = CType(smis, Org.Snmp.Snmp_pp.Oid)
                                FoundData = oidresult.ToString
                            Catch ex As Exception
                            End Try

                        Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_OPAQUE

                        Case Org.Snmp.Snmp_pp.SmiSyntax.SMI_VOID

                        Case Org.Snmp.Snmp_pp.SmiSyntax.SNMP_SYNTAX_ENDOFMIBVIEW

                        Case Org.Snmp.Snmp_pp.SmiSyntax.SNMP_SYNTAX_NOSUCHINSTANCE

                        Case Org.Snmp.Snmp_pp.SmiSyntax.SNMP_SYNTAX_NOSUCHOBJECT

                    End Select
                    FoundData = CStr(FoundData)

                    ' Stops when the agent repeats the previous OID, which would otherwise loop
                    ' forever.
                    If IsNothing(PreviousOID) = False Then
                        If Vb1.Oid.ToString = PreviousOID.ToString Then
                            Exit Do
                        End If
                    End If

                    Dim OneItem As SNMP_Walk_Data = New SNMP_Walk_Data
                    OneItem.OID = Vb1.Oid.ToString
                    OneItem.DataType = smis.SmiSyntax.ToString
                    OneItem.Value = FoundData
                    OneItem.Raw = bytes
                    ' The end-of-view marker ends the walk without adding its row.
                    If smis.SmiSyntax = Org.Snmp.Snmp_pp.SmiSyntax.SMI_ENDOFMIBVIEW Then
                        Exit Do
                    End If
                    vb = CType(result(0), Org.Snmp.Snmp_pp.Vb)
                    OidType = vb.Oid
                    ' Rows are kept only while the returned OID stays under the root; the first
                    ' OID outside it ends the walk and is not added.
                    If OidType.StartsWith(oid) = True Then
                        items.Add(OneItem)
                    Else
                        Exit Do
                    End If
                    PreviousOID = OidType
                    ' The next GETNEXT continues from the OID just received.
                    pdu = pdu.Clone(vb)
                Loop

                Return items

            Catch ex As Exception

                ' The event fires before the partial result is returned, so listeners hear about
                ' the failure even when rows come back.
                RaiseEvent ReturnError("WalkSubTree2", "Walk Error : " & ex.Message.ToString)

                If IsNothing(ex.InnerException) = True Then
                    'This code was implemented because when using SNMPWalk on a HPCOM, it would not
                    'give us the last couple of data els.. and would generate a Timeout on that last
                    ' "WalkSubTree2 : Invoke : 10054, An existing connection was forcibly closed by the remote host"
                End If

                ' A failed walk still returns the rows gathered so far; Nothing only when none
                ' were added.
                If items.Count > 0 Then
                    Return items
                Else
                    Return Nothing
                End If
            Finally
                ' Disposes the session on every exit from the inner block, including the Return
                ' statements.
                snmp.Dispose()

            End Try

        Catch ex As Org.Snmp.Snmp_pp.SnmpException
            Dim myEx As Org.Snmp.Snmp_pp.SnmpException = ex
            ' A session error raised outside the inner Try comes back as Nothing with no message
            ' written and no event raised.
            Return Nothing
        Catch ex As Exception
            Console.WriteLine(ex)
            Return Nothing
        End Try

    End Function

End Class
