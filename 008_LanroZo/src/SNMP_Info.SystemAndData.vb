' Reads single values from a device over SNMP: fixed reads of two system scalars, plus generic Get
' and GetNext reads for any OID given as text. Each method sets the SnmpTarget default timeout and
' retries, opens its own Snmp session, builds a UDP target with both communities, sends one PDU
' naming one OID and takes the first variable binding of the reply. Results come back in an
' SNMP_Data: Status True with Value and DataType on success, or Status False with StatusText after
' raising ReturnError with the address or a context text. The timeout and retries are shared
' defaults: getSNMP_SysLocation writes its own parameters into them, while the other methods reset
' them from _GlobalTimeout and _GlobalRetries on every call.
Imports FGGeneral
Imports Org.Snmp
Imports Org.Snmp.Snmp_pp

Partial Public Class SNMP_Info
    ''' <summary>
    ''' Reads the scalar at 1.3.6.1.2.1.1.5.0 over SNMP v1 and returns it as text with carriage
    ''' returns removed.
    ''' </summary>
    Function getSNMP_SysName(ByVal ipaddress As String, ByVal readcommunity As String, ByVal writeCommunity As String) As FGGeneral.SNMP_Data
        Dim res As New SNMP_Data
        ' The outer Try only catches what the inner handlers let escape, such as a failure while
        ' setting the defaults, an exception thrown by a ReturnError handler, or a Dispose that
        ' throws in Catch or Finally.
        Try
            ' Set before every request, so a value left by getSNMP_SysLocation's own Timeout and
            ' Retries parameters does not carry over into this read.
            SnmpTarget.DefaultTimeout = _GlobalTimeout
            SnmpTarget.DefaultRetries = _GlobalRetries
            Dim snmp As Snmp_pp.Snmp = Nothing
            Try
                ' A new session per call; nothing is shared between calls, and each path below
                ' disposes it.
                snmp = New Snmp_pp.Snmp(False)
                Dim target As Snmp_pp.Address = New Snmp_pp.UdpAddress(ipaddress)
                Dim c As Snmp_pp.SnmpVersion = SnmpVersion.ver1
                Dim s_target As Snmp_pp.CTarget = New Snmp_pp.CTarget(target, c, readcommunity, writeCommunity)
                Dim oid As New Snmp_pp.Oid("1.3.6.1.2.1.1.5.0")
                Dim tvb As New Vb(oid)
                Dim pdu As Pdu = New Pdu(PduType.Get, oid)
                ' Only one OID is requested, so the reply's first variable binding holds the
                ' answer.
                Dim aAmount As SnmpSyntax = snmp.Invoke(pdu, s_target).Vbs(0).Value
                ' CType throws InvalidCastException when the agent answers with any other syntax,
                ' which sends the call to the Catch with Status False.
                Dim s As String = CType(aAmount, Org.Snmp.Snmp_pp.OctetStr).ToString
                ' Only carriage returns are removed; a value of "host" & vbCrLf comes back as
                ' "host" & vbLf.
                s = s.Replace(vbCr, "")
                res.Status = True
                res.Value = s
                ' The enum name of the syntax, "OctetString" on this path.
                res.DataType = aAmount.SmiSyntax.ToString
                oid = Nothing
                pdu = Nothing
                aAmount = Nothing
                ' Return inside the Try still runs the Finally, which disposes the session on the
                ' success path.
                Return res
            Catch ex As Exception
                RaiseEvent ReturnError(ipaddress & " Error in getSNMP_SysName - generel", ex.Message)
                ' The session is disposed and set to Nothing here, so the Finally that runs
                ' afterwards skips its own Dispose.
                If IsNothing(snmp) = False Then
                    snmp.Dispose()
                    snmp = Nothing
                End If
                res.Status = False
                res.StatusText = ipaddress & " Error in getSNMP_SysName - generel" & ex.Message
                Return res
            Finally
                If IsNothing(snmp) = False Then
                    snmp.Dispose()
                    snmp = Nothing
                End If
            End Try
        Catch ex As Exception
            RaiseEvent ReturnError(ipaddress & " Error in getSNMP_SysName - end", ex.Message)
            res.Status = False
            res.StatusText = ipaddress & " Error in getSNMP_SysName - generel" & ex.Message
            Return res
        End Try
    End Function

    ''' <summary>
    ''' Reads the scalar at 1.3.6.1.2.1.1.6.0 over SNMP v1, using the caller's Timeout and Retries
    ''' instead of the global values.
    ''' </summary>
    Function getSNMP_SysLocation(ByVal ipaddress As String, ByVal readcommunity As String, ByVal writeCommunity As String, Optional ByVal Timeout As Integer = 3000, Optional ByVal Retries As Integer = 3) As FGGeneral.SNMP_Data
        Dim res As New SNMP_Data
        Try
            ' These are the shared defaults, so they stay in force until another method in this
            ' file resets them from _GlobalTimeout and _GlobalRetries.
            SnmpTarget.DefaultTimeout = Timeout
            SnmpTarget.DefaultRetries = Retries
            Dim snmp As Snmp_pp.Snmp = Nothing
            Try
                snmp = New Snmp_pp.Snmp(False)
                Dim target As Snmp_pp.Address = New Snmp_pp.UdpAddress(ipaddress)
                Dim c As Snmp_pp.SnmpVersion = SnmpVersion.ver1
                Dim s_target As Snmp_pp.CTarget = New Snmp_pp.CTarget(target, c, readcommunity, writeCommunity)
                Dim oid As New Snmp_pp.Oid("1.3.6.1.2.1.1.6.0")
                Dim tvb As New Vb(oid)
                Dim pdu As Pdu = New Pdu(PduType.Get, oid)
                Dim aAmount As SnmpSyntax = snmp.Invoke(pdu, s_target).Vbs(0).Value
                ' Throws InvalidCastException for any syntax other than an octet string, which
                ' leads to Status False.
                Dim s As OctetStr = CType(aAmount, Org.Snmp.Snmp_pp.OctetStr)
                ' With no Finally block in this method, the session is disposed on the success
                ' path here, before the result is filled in.
                snmp.Dispose()
                snmp = Nothing
                res.Status = True
                res.Value = s.ToString
                res.DataType = aAmount.SmiSyntax.ToString
                oid = Nothing
                pdu = Nothing
                aAmount = Nothing
                Return res
            Catch ex As Exception
                RaiseEvent ReturnError("getSNMP_SysLocation - SNMP", ex.Message)
                If IsNothing(snmp) = False Then
                    snmp.Dispose()
                    snmp = Nothing
                End If
                res.Status = False
                res.StatusText = "getSNMP_SysLocation - SNMP " & ex.Message
                Return res
            End Try
        Catch ex As Exception
            ' Reached only when the inner Catch itself throws, for example from a ReturnError
            ' handler or from Dispose.
            RaiseEvent ReturnError("getSNMP_SysLocation - Generel", ex.Message)
            res.Status = False
            res.StatusText = "getSNMP_SysLocation - SNMP " & ex.Message
            Return res
        End Try
    End Function
    ''' <summary>
    ''' Reads one value by Get over SNMP v1, or v2c when version is 2, and converts it by its syntax. Counters, gauges and time
    ''' ticks come back as Long, Int32 as Integer, and IP addresses and octet strings as String.
    ''' </summary>
    Function getSNMP_Data(ByVal ipaddress As String, ByVal readcommunity As String, ByVal writeCommunity As String, ByVal OID As String, Optional ByVal version As Integer = 1) As FGGeneral.SNMP_Data
        ' On success this holds Value, DataType, the requested OID and StatusText "OK"; on failure
        ' only Status False and the exception message.
        Dim res As New SNMP_Data
        Try
            SnmpTarget.DefaultTimeout = _GlobalTimeout
            SnmpTarget.DefaultRetries = _GlobalRetries
            Dim snmp As Snmp_pp.Snmp = Nothing
            Try
                snmp = New Snmp_pp.Snmp(False)
                Dim target As Snmp_pp.Address = New Snmp_pp.UdpAddress(ipaddress)
                ' Only version 2 selects v2c; any other number, such as 3, falls back to v1.
                Dim c As Snmp_pp.SnmpVersion = If(version = 2, SnmpVersion.ver2, SnmpVersion.ver1)
                Dim s_target As Snmp_pp.CTarget = New Snmp_pp.CTarget(target, c, readcommunity, writeCommunity)
                Dim snmpOid As New Snmp_pp.Oid(OID)
                Dim tvb As New Vb(snmpOid)
                Dim pdu As Pdu = New Pdu(PduType.Get, snmpOid)
                Dim ret As Vb = snmp.Invoke(pdu, s_target).Vbs(0)
                Dim val As Object = Nothing
                Dim aAmount As SnmpSyntax = ret.Value
                ' Every listed case sets DataType, and the check after the Select relies on that
                ' to tell handled syntaxes from the rest.
                Select Case aAmount.SmiSyntax
                    Case SmiSyntax.Counter32
                        res.DataType = SmiSyntax.Counter32.ToString
                        Dim c32 As Counter32 = CType(aAmount, Org.Snmp.Snmp_pp.Counter32)
                        val = CLng(val)
                        ' Value ends up as a boxed Long, so callers cast Value according to the
                        ' DataType text.
                        val = c32.ValueAsInt64
                    Case SmiSyntax.Counter64
                        res.DataType = SmiSyntax.Counter64.ToString
                        Dim c64 As Counter64 = CType(aAmount, Org.Snmp.Snmp_pp.Counter64)
                        val = CLng(val)
                        val = c64.ValueAsInt64
                    Case SmiSyntax.Gauge32
                        res.DataType = SmiSyntax.Gauge32.ToString
                        Dim c64 As Gauge32 = CType(aAmount, Org.Snmp.Snmp_pp.Gauge32)
                        val = CLng(val)
                        val = c64.ValueAsInt64
                    Case SmiSyntax.Int32
                        res.DataType = SmiSyntax.Int32.ToString
                        Dim a32 As SnmpInt32 = CType(aAmount, Org.Snmp.Snmp_pp.SnmpInt32)
                        val = CInt(val)
                        val = a32.Value
                    Case SmiSyntax.IPAddress
                        res.DataType = SmiSyntax.IPAddress.ToString
                        Dim a32 As IpAddress = CType(aAmount, Org.Snmp.Snmp_pp.IpAddress)
                        val = CStr(val)
                        ' The address is returned as its text form, not as bytes.
                        val = a32.ToString
                    Case SmiSyntax.OctetString
                        res.DataType = SmiSyntax.OctetString.ToString
                        Dim aos As OctetStr = CType(aAmount, Org.Snmp.Snmp_pp.OctetStr)
                        val = CStr(val)
                        val = aos.ToString
                    Case SmiSyntax.TimeTicks
                        res.DataType = SmiSyntax.TimeTicks.ToString
                        Dim c64 As TimeTicks = CType(aAmount, Org.Snmp.Snmp_pp.TimeTicks)
                        val = CLng(val)
                        val = c64.ValueAsInt64
                    ' Opaque and NsapAddress, like any syntax not listed above, are returned as text
                    ' with their syntax as DataType.
                    Case SmiSyntax.SMI_OPAQUE
                    Case SmiSyntax.SMI_NSAP
                    ' The exception message is the enum name, so for an OID the agent lacks
                    ' StatusText becomes "SNMP_SYNTAX_NOSUCHOBJECT" and Status False.
                    Case SmiSyntax.SNMP_SYNTAX_NOSUCHOBJECT, SmiSyntax.SNMP_SYNTAX_NOSUCHINSTANCE, SmiSyntax.SMI_ENDOFMIBVIEW
                        Throw New Exception(aAmount.SmiSyntax.ToString)
                End Select
                ' res starts with no DataType, so this branch runs only when no case above set
                ' one.
                If String.IsNullOrEmpty(res.DataType) Then
                    res.DataType = aAmount.SmiSyntax.ToString
                    val = aAmount.ToString
                End If
                snmpOid = Nothing
                pdu = Nothing
                aAmount = Nothing
                res.Value = val
                ' The OID text is echoed exactly as the caller passed it, not as the agent formats
                ' it.
                res.OID = OID
                res.Status = True
                res.StatusText = "OK"
                Return res
            Catch ex As Exception
                RaiseEvent ReturnError(ipaddress & " getSNMP_Data - generel", ex.Message)
                If IsNothing(snmp) = False Then
                    snmp.Dispose()
                    snmp = Nothing
                End If
                res.Status = False
                ' Unlike the fixed reads, StatusText is only the exception message, without
                ' address or method name.
                res.StatusText = ex.Message
                Return res
            Finally
                If IsNothing(snmp) = False Then
                    snmp.Dispose()
                    snmp = Nothing
                End If
            End Try
        Catch ex As Exception
            RaiseEvent ReturnError(ipaddress & " getSNMP_Data - end ", ex.Message)
            res.Status = False
            res.StatusText = ex.Message
            Return res
        End Try
    End Function
    ''' <summary>
    ''' Same steps and conversions as getSNMP_Data, but sends GetNext, so the answer is the first
    ''' OID after the one given, in OID order; asking for 1.3.6.1.2.1.1.5 returns the value of
    ''' 1.3.6.1.2.1.1.5.0 when the agent has that object.
    ''' </summary>
    Function getNextSNMP_Data(ByVal ipaddress As String, ByVal readcommunity As String, ByVal writeCommunity As String, ByVal OID As String, Optional ByVal version As Integer = 1) As FGGeneral.SNMP_Data
        Dim res As New SNMP_Data
        Try
            SnmpTarget.DefaultTimeout = _GlobalTimeout
            SnmpTarget.DefaultRetries = _GlobalRetries
            Dim snmp As Snmp_pp.Snmp = Nothing
            Try
                snmp = New Snmp_pp.Snmp(False)
                Dim target As Snmp_pp.Address = New Snmp_pp.UdpAddress(ipaddress)
                Dim c As Snmp_pp.SnmpVersion = If(version = 2, SnmpVersion.ver2, SnmpVersion.ver1)
                Dim s_target As Snmp_pp.CTarget = New Snmp_pp.CTarget(target, c, readcommunity, writeCommunity)
                Dim snmpOid As New Snmp_pp.Oid(OID)
                Dim tvb As New Vb(snmpOid)
                ' GetNext lets the OID name a subtree or a non-existent instance; the agent
                ' answers with the next object it has.
                Dim pdu As Pdu = New Pdu(PduType.GetNext, snmpOid)
                Dim ret As Vb = snmp.Invoke(pdu, s_target).Vbs(0)
                Dim val As Object = Nothing
                Dim aAmount As SnmpSyntax = ret.Value
                Select Case aAmount.SmiSyntax
                    Case SmiSyntax.Counter32
                        res.DataType = SmiSyntax.Counter32.ToString
                        Dim c32 As Counter32 = CType(aAmount, Org.Snmp.Snmp_pp.Counter32)
                        val = CLng(val)
                        val = c32.ValueAsInt64
                    Case SmiSyntax.Counter64
                        res.DataType = SmiSyntax.Counter64.ToString
                        Dim c64 As Counter64 = CType(aAmount, Org.Snmp.Snmp_pp.Counter64)
                        val = CLng(val)
                        val = c64.ValueAsInt64
                    Case SmiSyntax.Gauge32
                        res.DataType = SmiSyntax.Gauge32.ToString
                        Dim c64 As Gauge32 = CType(aAmount, Org.Snmp.Snmp_pp.Gauge32)
                        val = CLng(val)
                        val = c64.ValueAsInt64
                    Case SmiSyntax.Int32
                        res.DataType = SmiSyntax.Int32.ToString
                        Dim a32 As SnmpInt32 = CType(aAmount, Org.Snmp.Snmp_pp.SnmpInt32)
                        val = CInt(val)
                        val = a32.Value
                    Case SmiSyntax.IPAddress
                        res.DataType = SmiSyntax.IPAddress.ToString
                        Dim a32 As IpAddress = CType(aAmount, Org.Snmp.Snmp_pp.IpAddress)
                        val = CStr(val)
                        val = a32.ToString
                    Case SmiSyntax.OctetString
                        res.DataType = SmiSyntax.OctetString.ToString
                        Dim aos As OctetStr = CType(aAmount, Org.Snmp.Snmp_pp.OctetStr)
                        val = CStr(val)
                        val = aos.ToString
                    Case SmiSyntax.TimeTicks
                        res.DataType = SmiSyntax.TimeTicks.ToString
                        Dim c64 As TimeTicks = CType(aAmount, Org.Snmp.Snmp_pp.TimeTicks)
                        val = CLng(val)
                        val = c64.ValueAsInt64
                    ' As in getSNMP_Data, an unlisted syntax is returned as text with its syntax
                    ' as DataType.
                    Case SmiSyntax.SMI_OPAQUE
                    Case SmiSyntax.SMI_NSAP
                    ' When the agent answers with end of MIB view past its last object, this
                    ' throws, so the result has Status False and StatusText "SMI_ENDOFMIBVIEW"
                    ' instead of a value.
                    Case SmiSyntax.SNMP_SYNTAX_NOSUCHOBJECT, SmiSyntax.SNMP_SYNTAX_NOSUCHINSTANCE, SmiSyntax.SMI_ENDOFMIBVIEW
                        Throw New Exception(aAmount.SmiSyntax.ToString)
                End Select
                ' Same fallback as in getSNMP_Data: reached only for syntaxes whose case did not
                ' set DataType.
                If String.IsNullOrEmpty(res.DataType) Then
                    res.DataType = aAmount.SmiSyntax.ToString
                    val = aAmount.ToString
                End If
                snmpOid = Nothing
                pdu = Nothing
                aAmount = Nothing
                res.Value = val
                ' For GetNext the value belongs to the OID that follows the one asked for, so OID
                ' holds the OID that answered.
                res.OID = ret.Oid.ToString
                res.Status = True
                res.StatusText = "OK"
                Return res
            Catch ex As Exception
                RaiseEvent ReturnError(ipaddress & " getNextSNMP_Data - generel", ex.Message)
                If IsNothing(snmp) = False Then
                    snmp.Dispose()
                    snmp = Nothing
                End If
                res.Status = False
                ' As in getSNMP_Data, StatusText carries just the exception message, such as the
                ' syntax name thrown above.
                res.StatusText = ex.Message
                Return res
            Finally
                ' Runs after both the success return and the Catch; the Catch has already set snmp
                ' to Nothing, so the session is disposed once on either path.
                If IsNothing(snmp) = False Then
                    snmp.Dispose()
                    snmp = Nothing
                End If
            End Try
        Catch ex As Exception
            RaiseEvent ReturnError(ipaddress & " getNextSNMP_Data - end ", ex.Message)
            res.Status = False
            res.StatusText = ex.Message
            Return res
        End Try
    End Function
End Class
