' Part of the SNMP engine shared by the stand-ins for Org.Snmp.Snmp_pp and Lextm.SharpSnmpLib: SNMPv3 messages (RFC 3412/3414) and the USM exchange.
Imports System.Collections.Generic
Imports System.Net

''' <summary>A message was rejected by the USM (wrong digest, unknown user, bad decryption) or a USM report came back.</summary>
Public Class SnmpSecurityException
    Inherits Exception
    ''' <summary>The usmStats OID of the report, when the agent sent one.</summary>
    Public ReadOnly ReportOid As UInteger()

    Public Sub New(message As String, Optional reportOid As UInteger() = Nothing)
        MyBase.New(message)
        Me.ReportOid = reportOid
    End Sub
End Class

''' <summary>An SNMPv3 message with the USM security parameters.</summary>
Public Class V3Message
    Public Const FlagAuth As Byte = 1
    Public Const FlagPriv As Byte = 2
    Public Const FlagReportable As Byte = 4

    Public MessageId As Integer
    Public MaxSize As Integer = 65507
    Public Flags As Byte
    Public EngineId As Byte() = New Byte() {}
    Public EngineBoots As Integer
    Public EngineTime As Integer
    Public UserName As Byte() = New Byte() {}
    Public AuthParameters As Byte() = New Byte() {}
    Public PrivParameters As Byte() = New Byte() {}
    Public ContextEngineId As Byte() = New Byte() {}
    Public ContextName As Byte() = New Byte() {}
    Public Pdu As SnmpPdu

    ''' <summary>usmStats OIDs (1.3.6.1.6.3.15.1.1.n.0) that agents report.</summary>
    Public Shared ReadOnly UsmStatsPrefix As UInteger() = {1, 3, 6, 1, 6, 3, 15, 1, 1}
    Public Const UnsupportedSecLevels As Integer = 1
    Public Const NotInTimeWindows As Integer = 2
    Public Const UnknownUserNames As Integer = 3
    Public Const UnknownEngineIds As Integer = 4
    Public Const WrongDigests As Integer = 5
    Public Const DecryptionErrors As Integer = 6

    ''' <summary>The usmStats number of a report PDU (1-6), or 0.</summary>
    Public Function ReportKind() As Integer
        If Pdu Is Nothing OrElse Pdu.Type <> BerTag.Report OrElse Pdu.VarBinds.Count = 0 Then Return 0
        Dim oid As UInteger() = Pdu.VarBinds(0).Oid
        If oid.Length >= 10 AndAlso Ber.OidStartsWith(oid, UsmStatsPrefix) Then Return CInt(oid(9))
        Return 0
    End Function

    Public Shared Function ReportText(kind As Integer) As String
        Select Case kind
            Case UnsupportedSecLevels : Return "unsupported security level"
            Case NotInTimeWindows : Return "not in time window"
            Case UnknownUserNames : Return "unknown user name"
            Case UnknownEngineIds : Return "unknown engine id"
            Case WrongDigests : Return "wrong digest (authentication failed)"
            Case DecryptionErrors : Return "decryption error"
            Case Else : Return "report"
        End Select
    End Function

    Private Function ScopedPdu() As Byte()
        Return Ber.Sequence(BerTag.Sequence, Ber.EncodeOctetString(ContextEngineId), Ber.EncodeOctetString(ContextName), Pdu.Encode)
    End Function

    ''' <summary>Encodes the message, encrypting and authenticating it with the user's keys as the flags ask.</summary>
    Public Function Encode(user As UsmUser) As Byte()
        Dim msgData As Byte()
        AuthParameters = New Byte() {}
        PrivParameters = New Byte() {}
        If (Flags And FlagAuth) <> 0 Then
            If user Is Nothing OrElse user.Auth = AuthAlgorithm.None Then Throw New SnmpSecurityException("authentication requested but the user has no authentication protocol")
            AuthParameters = New Byte(UsmCrypto.MacLength(user.Auth) - 1) {}
        End If
        If (Flags And FlagPriv) <> 0 Then
            If user Is Nothing OrElse user.Priv = PrivAlgorithm.None Then Throw New SnmpSecurityException("privacy requested but the user has no privacy protocol")
            Dim salt As Byte() = Nothing
            Dim cipher As Byte() = UsmCrypto.Encrypt(user.Priv, user.PrivKey(EngineId), EngineBoots, EngineTime, ScopedPdu, salt)
            PrivParameters = salt
            msgData = Ber.EncodeOctetString(cipher)
        Else
            msgData = ScopedPdu()
        End If
        Dim header As Byte() = Ber.Sequence(BerTag.Sequence, Ber.EncodeInteger(MessageId), Ber.EncodeInteger(MaxSize),
                                            Ber.EncodeOctetString(New Byte() {Flags}), Ber.EncodeInteger(3))
        Dim secParams As Byte() = Ber.Sequence(BerTag.Sequence, Ber.EncodeOctetString(EngineId), Ber.EncodeInteger(EngineBoots),
                                               Ber.EncodeInteger(EngineTime), Ber.EncodeOctetString(UserName),
                                               Ber.EncodeOctetString(AuthParameters), Ber.EncodeOctetString(PrivParameters))
        Dim whole As Byte() = Ber.Sequence(BerTag.Sequence, Ber.EncodeInteger(3), header, Ber.EncodeOctetString(secParams), msgData)
        If (Flags And FlagAuth) <> 0 Then
            Dim offset As Integer = AuthParametersOffset(whole)
            Dim mac As Byte() = UsmCrypto.Mac(user.Auth, user.AuthKey(EngineId), whole)
            Buffer.BlockCopy(mac, 0, whole, offset, mac.Length)
            AuthParameters = mac
        End If
        Return whole
    End Function

    ''' <summary>Where the content of msgAuthenticationParameters starts inside an encoded message.</summary>
    Private Shared Function AuthParametersOffset(whole As Byte()) As Integer
        Dim top As BerItem = BerItem.Read(whole, 0)
        Dim parts As List(Of BerItem) = top.Children
        Dim sec As BerItem = parts(2)
        Dim secSeq As BerItem = BerItem.Read(sec.Content, 0)
        Dim secParts As List(Of BerItem) = secSeq.Children
        Return top.ContentOffset + sec.ContentOffset + secSeq.ContentOffset + secParts(4).ContentOffset
    End Function

    ''' <summary>
    ''' Decodes a received message. findUser gives the user for an authenticated message (by user name); the digest is
    ''' checked and the PDU decrypted with that user's keys.
    ''' </summary>
    Public Shared Function Decode(data As Byte(), findUser As Func(Of Byte(), UsmUser)) As V3Message
        Dim top As BerItem = BerItem.Read(data, 0)
        Dim parts As List(Of BerItem) = top.Children
        ' Only msgVersion is checked here. The fourth header field, msgSecurityModel, is never
        ' read, so a message that names another security model is still parsed with the USM
        ' layout. RFC 3412 discards a message whose security model is unknown.
        If parts.Count < 4 OrElse Ber.DecodeInteger(parts(0).Content) <> 3 Then Throw New SnmpDecodeException("not an SNMPv3 message")
        Dim msg As New V3Message
        Dim header As List(Of BerItem) = parts(1).Children
        msg.MessageId = CInt(Ber.DecodeInteger(header(0).Content))
        msg.MaxSize = CInt(Ber.DecodeInteger(header(1).Content))
        msg.Flags = If(header(2).Content.Length > 0, header(2).Content(0), CByte(0))
        Dim secParts As List(Of BerItem) = BerItem.Read(parts(2).Content, 0).Children
        msg.EngineId = secParts(0).Content
        msg.EngineBoots = CInt(Ber.DecodeInteger(secParts(1).Content))
        msg.EngineTime = CInt(Ber.DecodeInteger(secParts(2).Content))
        msg.UserName = secParts(3).Content
        msg.AuthParameters = secParts(4).Content
        msg.PrivParameters = secParts(5).Content

        Dim user As UsmUser = Nothing
        ' The digest is checked here, but the time window is not: the EngineBoots and EngineTime
        ' of an authenticated message are kept as sent. RFC 3414 (3.2, step 7) also has the
        ' receiver reject an authenticated message that falls outside its time window.
        If (msg.Flags And FlagAuth) <> 0 Then
            user = If(findUser Is Nothing, Nothing, findUser(msg.UserName))
            If user Is Nothing OrElse user.Auth = AuthAlgorithm.None Then Throw New SnmpSecurityException("authenticated message for an unknown user")
            Dim copy As Byte() = CType(data.Clone, Byte())
            Dim offset As Integer = AuthParametersOffset(copy)
            Array.Clear(copy, offset, msg.AuthParameters.Length)
            Dim expected As Byte() = UsmCrypto.Mac(user.Auth, user.AuthKey(msg.EngineId), copy)
            If expected.Length <> msg.AuthParameters.Length Then Throw New SnmpSecurityException("wrong digest length in the response")
            For i As Integer = 0 To expected.Length - 1
                If expected(i) <> msg.AuthParameters(i) Then Throw New SnmpSecurityException("wrong digest in the response")
            Next
        End If

        Dim scoped As BerItem
        If (msg.Flags And FlagPriv) <> 0 Then
            If user Is Nothing OrElse user.Priv = PrivAlgorithm.None Then Throw New SnmpSecurityException("encrypted message for a user without privacy")
            Dim plain As Byte() = UsmCrypto.Decrypt(user.Priv, user.PrivKey(msg.EngineId), msg.EngineBoots, msg.EngineTime, msg.PrivParameters, parts(3).Content)
            Try
                scoped = BerItem.Read(plain, 0)
            Catch ex As SnmpDecodeException
                Throw New SnmpSecurityException("the response could not be decrypted")
            End Try
        Else
            scoped = parts(3)
        End If
        Dim scopedParts As List(Of BerItem) = scoped.Children
        msg.ContextEngineId = scopedParts(0).Content
        msg.ContextName = scopedParts(1).Content
        msg.Pdu = SnmpPdu.Decode(scopedParts(2))
        Return msg
    End Function
End Class

''' <summary>What is known of an authoritative engine: its id, boots and time when they were learnt.</summary>
Public Class EngineInfo
    Public EngineId As Byte() = New Byte() {}
    Public Boots As Integer
    Public Time As Integer
    Public LearntAt As DateTime = DateTime.UtcNow

    ''' <summary>The engine's time now, counted on from when it was learnt.</summary>
    Public Function CurrentTime() As Integer
        Return CInt(Math.Min(Integer.MaxValue, Time + CLng((DateTime.UtcNow - LearntAt).TotalSeconds)))
    End Function
End Class

''' <summary>SNMPv3 requests with the USM: discovery, time-window resync, authentication and privacy.</summary>
Public NotInheritable Class UsmClient

    Private Shared ReadOnly _engines As New Dictionary(Of String, EngineInfo)

    Private Sub New()
    End Sub

    ''' <summary>Sends a message and waits for the response or report with the same message id.</summary>
    Public Shared Function Exchange(endpoint As IPEndPoint, msg As V3Message, user As UsmUser, timeout As Integer, retries As Integer) As V3Message
        If msg.MessageId = 0 Then msg.MessageId = SnmpClient.NextId()
        If msg.Pdu.RequestId = 0 Then msg.Pdu.RequestId = SnmpClient.NextId()
        Dim payload As Byte() = msg.Encode(user)
        Dim messageId As Integer = msg.MessageId
        Dim userName As Byte() = msg.UserName
        Dim securityError As SnmpSecurityException = Nothing
        Try
            Return CType(SnmpClient.Exchange(endpoint, payload, timeout, retries,
                Function(data As Byte()) As Object
                    If CommunityMessage.PeekVersion(data) <> 3 Then Return Nothing
                    Dim resp As V3Message
                    Try
                        resp = V3Message.Decode(data, Function(name As Byte()) If(SameBytes(name, userName), user, Nothing))
                    Catch ex As SnmpSecurityException
                        securityError = ex
                        Return Nothing
                    End Try
                    If resp.MessageId <> messageId Then Return Nothing
                    Return resp
                End Function), V3Message)
        Catch ex As SnmpTimeoutException
            ' A response that failed its digest or decryption (a wrong password on our side) is worth more than "timed out".
            If securityError IsNot Nothing Then Throw securityError
            Throw
        End Try
    End Function

    ''' <summary>Engine discovery (RFC 3414 4): an empty unauthenticated request; the report names the engine.</summary>
    Public Shared Function Discover(endpoint As IPEndPoint, timeout As Integer, retries As Integer) As V3Message
        Dim msg As New V3Message With {.Flags = V3Message.FlagReportable, .Pdu = New SnmpPdu(BerTag.GetRequest, Nothing)}
        Return Exchange(endpoint, msg, Nothing, timeout, retries)
    End Function

    Private Shared Function Key(endpoint As IPEndPoint) As String
        Return endpoint.ToString
    End Function

    ''' <summary>The known engine of an endpoint, discovering it the first time.</summary>
    Public Shared Function GetEngine(endpoint As IPEndPoint, timeout As Integer, retries As Integer) As EngineInfo
        SyncLock _engines
            Dim info As EngineInfo = Nothing
            If _engines.TryGetValue(Key(endpoint), info) Then Return info
        End SyncLock
        Dim report As V3Message = Discover(endpoint, timeout, retries)
        Dim found As New EngineInfo With {.EngineId = report.EngineId, .Boots = report.EngineBoots, .Time = report.EngineTime}
        SyncLock _engines
            _engines(Key(endpoint)) = found
        End SyncLock
        Return found
    End Function

    Private Shared Sub Learn(endpoint As IPEndPoint, msg As V3Message)
        SyncLock _engines
            _engines(Key(endpoint)) = New EngineInfo With {.EngineId = msg.EngineId, .Boots = msg.EngineBoots, .Time = msg.EngineTime}
        End SyncLock
    End Sub

    ''' <summary>
    ''' Sends a PDU as user at the given level (1 noAuthNoPriv, 2 authNoPriv, 3 authPriv) and returns the response PDU.
    ''' Discovers the engine when needed and retries once after a notInTimeWindow or unknownEngineID report; other
    ''' reports throw SnmpSecurityException, no answer throws SnmpTimeoutException.
    ''' </summary>
    Public Shared Function Request(endpoint As IPEndPoint, user As UsmUser, level As Integer, contextName As Byte(), pdu As SnmpPdu, timeout As Integer, retries As Integer) As SnmpPdu
        Dim flags As Byte = V3Message.FlagReportable
        If level >= 2 Then flags = flags Or V3Message.FlagAuth
        If level >= 3 Then flags = flags Or V3Message.FlagPriv
        For attempt As Integer = 0 To 2
            Dim engine As EngineInfo = GetEngine(endpoint, timeout, retries)
            pdu.RequestId = SnmpClient.NextId()
            Dim msg As New V3Message With {.Flags = flags, .EngineId = engine.EngineId, .EngineBoots = engine.Boots, .EngineTime = engine.CurrentTime,
                .UserName = user.Name, .ContextEngineId = engine.EngineId, .ContextName = If(contextName, New Byte() {}), .Pdu = pdu}
            Dim resp As V3Message = Exchange(endpoint, msg, user, timeout, retries)
            Dim kind As Integer = resp.ReportKind
            If resp.Pdu.Type = BerTag.Report Then
                If (kind = V3Message.NotInTimeWindows OrElse kind = V3Message.UnknownEngineIds) AndAlso attempt < 2 Then
                    Learn(endpoint, resp)
                    Continue For
                End If
                Throw New SnmpSecurityException("SNMPv3 report: " & V3Message.ReportText(kind), If(resp.Pdu.VarBinds.Count > 0, resp.Pdu.VarBinds(0).Oid, Nothing))
            End If
            Return resp.Pdu
        Next
        Throw New SnmpSecurityException("SNMPv3 engine time could not be synchronised")
    End Function

    Public Shared Function SameBytes(a As Byte(), b As Byte()) As Boolean
        If a Is Nothing OrElse b Is Nothing Then Return a Is b
        If a.Length <> b.Length Then Return False
        For i As Integer = 0 To a.Length - 1
            If a(i) <> b(i) Then Return False
        Next
        Return True
    End Function
End Class
