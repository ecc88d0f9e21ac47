' Stand-in for the Lextm.SharpSnmpLib SNMP library, written from its callers in 005_GartaDor: messages and Messenger (get, set, walk, bulk walk, SNMPv3 discovery).
Imports System.Collections.Generic
Imports System.Net
Imports System.Text
Imports Lextm.SharpSnmpLib.Security
Imports SnmpEngine

Namespace Lextm.SharpSnmpLib.Messaging

    Public Enum WalkMode
        ''' <summary>Walks on to the end of the MIB view.</summary>
        [Default] = 0
        ''' <summary>Stops at the end of the start OID's subtree.</summary>
        WithinSubtree = 1
    End Enum

    ''' <summary>The agent answered with a non-zero error status, or a USM report ended the request.</summary>
    Public Class ErrorException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>The PDU of a message.</summary>
    Public Interface ISnmpPdu
        ReadOnly Property TypeCode As SnmpType
        ReadOnly Property RequestId As Integer32
        ReadOnly Property ErrorStatus As Integer32
        ReadOnly Property ErrorIndex As Integer32
        ReadOnly Property Variables As IList(Of Variable)
    End Interface

    ''' <summary>An SNMP message; GetResponse sends it and returns the answer (a response or a report).</summary>
    Public Interface ISnmpMessage
        ReadOnly Property Pdu As ISnmpPdu
        Function GetResponse(timeout As Integer, receiver As IPEndPoint) As ISnmpMessage
    End Interface

    Friend NotInheritable Class PduView
        Implements ISnmpPdu
        Private ReadOnly _pdu As SnmpEngine.SnmpPdu
        Private ReadOnly _variables As New List(Of Variable)

        Friend Sub New(pdu As SnmpEngine.SnmpPdu)
            _pdu = pdu
            For Each vb As VarBind In pdu.VarBinds
                _variables.Add(DataWire.FromVarBind(vb))
            Next
        End Sub

        Public ReadOnly Property TypeCode As SnmpType Implements ISnmpPdu.TypeCode
            Get
                Return CType(_pdu.Type, SnmpType)
            End Get
        End Property

        Public ReadOnly Property RequestId As Integer32 Implements ISnmpPdu.RequestId
            Get
                Return New Integer32(_pdu.RequestId)
            End Get
        End Property

        Public ReadOnly Property ErrorStatus As Integer32 Implements ISnmpPdu.ErrorStatus
            Get
                Return New Integer32(_pdu.ErrorStatus)
            End Get
        End Property

        Public ReadOnly Property ErrorIndex As Integer32 Implements ISnmpPdu.ErrorIndex
            Get
                Return New Integer32(_pdu.ErrorIndex)
            End Get
        End Property

        Public ReadOnly Property Variables As IList(Of Variable) Implements ISnmpPdu.Variables
            Get
                Return _variables
            End Get
        End Property

        Public Overrides Function ToString() As String
            Dim sb As New StringBuilder
            sb.Append(TypeCode.ToString).Append(": request id ").Append(_pdu.RequestId).Append("; error status ").Append(_pdu.ErrorStatus).Append("; error index ").Append(_pdu.ErrorIndex).Append("; variables ").Append(_variables.Count)
            For Each v As Variable In _variables
                sb.Append("; ").Append(v.ToString)
            Next
            Return sb.ToString
        End Function
    End Class

    ''' <summary>A received SNMPv3 message: a response, or a report (see ReportMessage).</summary>
    Public Class ResponseMessage
        Implements ISnmpMessage
        Friend ReadOnly Message As V3Message
        Friend ReadOnly ReceivedAt As DateTime = DateTime.UtcNow
        Private ReadOnly _pdu As PduView

        Friend Sub New(message As V3Message)
            Me.Message = message
            _pdu = New PduView(message.Pdu)
        End Sub

        Public ReadOnly Property Pdu As ISnmpPdu Implements ISnmpMessage.Pdu
            Get
                Return _pdu
            End Get
        End Property

        ''' <summary>A received message is not sent again.</summary>
        Public Function GetResponse(timeout As Integer, receiver As IPEndPoint) As ISnmpMessage Implements ISnmpMessage.GetResponse
            Throw New InvalidOperationException("a received message cannot be sent")
        End Function

        Public Overrides Function ToString() As String
            Return "SNMPv3 message id " & Message.MessageId & "; " & _pdu.ToString
        End Function
    End Class

    ''' <summary>A report: discovery answer or a USM rejection. It carries the agent's engine id, boots and time.</summary>
    Public NotInheritable Class ReportMessage
        Inherits ResponseMessage
        ''' <summary>
        ''' A report is also a ResponseMessage in this stub, so a TypeOf test for ResponseMessage
        ''' matches reports as well; in Lextm.SharpSnmpLib, ReportMessage and ResponseMessage are
        ''' separate sealed classes that do not inherit from each other.
        ''' </summary>
        Friend Sub New(message As V3Message)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>The object GetNextDiscovery gives: GetResponse sends the discovery request and returns the report.</summary>
    Public NotInheritable Class Discovery
        Friend Sub New()
        End Sub

        Public Function GetResponse(timeout As Integer, receiver As IPEndPoint) As ReportMessage
            Try
                Return New ReportMessage(UsmClient.Discover(receiver, timeout, 0))
            Catch ex As SnmpTimeoutException
                Throw New TimeoutException(ex.Message, ex)
            End Try
        End Function
    End Class

    ''' <summary>Common part of the SNMPv3 requests built by hand.</summary>
    Public MustInherit Class V3RequestMessage
        Implements ISnmpMessage
        Private ReadOnly _message As V3Message
        Private ReadOnly _privacy As PrivacyProviderBase
        Private ReadOnly _user As UsmUser
        Private ReadOnly _pdu As PduView

        Friend Sub New(type As Byte, version As VersionCode, messageId As Integer, requestId As Integer, userName As OctetString, contextName As OctetString,
                       variables As IList(Of Variable), privacy As IPrivacyProvider, maxMessageSize As Integer, report As ISnmpMessage)
            If version <> VersionCode.V3 Then Throw New ArgumentException("only SNMPv3 requests are built this way", "version")
            ' A privacy provider that does not derive from PrivacyProviderBase is turned away here
            ' with ArgumentNullException, even when it is not null; Lextm.SharpSnmpLib accepts any
            ' IPrivacyProvider implementation.
            _privacy = TryCast(privacy, PrivacyProviderBase)
            If _privacy Is Nothing Then Throw New ArgumentNullException("privacy")
            Dim known As ResponseMessage = TryCast(report, ResponseMessage)
            If known Is Nothing Then Throw New ArgumentNullException("report")
            _user = _privacy.EngineUser(userName)
            Dim list As New List(Of VarBind)
            For Each v As Variable In variables
                list.Add(DataWire.ToVarBind(v, type = BerTag.SetRequest))
            Next
            Dim pdu As New SnmpEngine.SnmpPdu(type, list) With {.RequestId = requestId}
            Dim flags As Byte = V3Message.FlagReportable
            If _privacy.Level >= 2 Then flags = flags Or V3Message.FlagAuth
            If _privacy.Level >= 3 Then flags = flags Or V3Message.FlagPriv
            Dim elapsed As Integer = CInt((DateTime.UtcNow - known.ReceivedAt).TotalSeconds)
            _message = New V3Message With {.MessageId = messageId, .MaxSize = maxMessageSize, .Flags = flags, .EngineId = known.Message.EngineId,
                .EngineBoots = known.Message.EngineBoots, .EngineTime = known.Message.EngineTime + elapsed, .UserName = _user.Name,
                .ContextEngineId = known.Message.EngineId, .ContextName = If(contextName Is Nothing, New Byte() {}, contextName.GetRaw), .Pdu = pdu}
            _pdu = New PduView(pdu)
        End Sub

        Public ReadOnly Property Pdu As ISnmpPdu Implements ISnmpMessage.Pdu
            Get
                Return _pdu
            End Get
        End Property

        Friend Sub SetBulk(nonRepeaters As Integer, maxRepetitions As Integer)
            _message.Pdu.ErrorStatus = nonRepeaters
            _message.Pdu.ErrorIndex = maxRepetitions
        End Sub

        ''' <summary>Sends the request; returns the response or the agent's report. Throws TimeoutException when nothing comes.</summary>
        Public Function GetResponse(timeout As Integer, receiver As IPEndPoint) As ISnmpMessage Implements ISnmpMessage.GetResponse
            Return Messenger.Send(receiver, _message, _user, timeout)
        End Function

        Public Overrides Function ToString() As String
            Return "SNMPv3 message id " & _message.MessageId & "; " & _pdu.ToString
        End Function
    End Class

    Public NotInheritable Class GetRequestMessage
        Inherits V3RequestMessage

        Public Sub New(version As VersionCode, messageId As Integer, requestId As Integer, userName As OctetString, variables As IList(Of Variable),
                       privacy As IPrivacyProvider, maxMessageSize As Integer, report As ISnmpMessage)
            MyBase.New(BerTag.GetRequest, version, messageId, requestId, userName, Nothing, variables, privacy, maxMessageSize, report)
        End Sub

        Public Sub New(version As VersionCode, messageId As Integer, requestId As Integer, userName As OctetString, contextName As OctetString,
                       variables As IList(Of Variable), privacy As IPrivacyProvider, maxMessageSize As Integer, report As ISnmpMessage)
            MyBase.New(BerTag.GetRequest, version, messageId, requestId, userName, contextName, variables, privacy, maxMessageSize, report)
        End Sub
    End Class

    Public NotInheritable Class SetRequestMessage
        Inherits V3RequestMessage

        Public Sub New(version As VersionCode, messageId As Integer, requestId As Integer, userName As OctetString, variables As IList(Of Variable),
                       privacy As IPrivacyProvider, report As ISnmpMessage)
            MyBase.New(BerTag.SetRequest, version, messageId, requestId, userName, Nothing, variables, privacy, Messenger.MaxMessageSize, report)
        End Sub

        Public Sub New(version As VersionCode, messageId As Integer, requestId As Integer, userName As OctetString, contextName As OctetString,
                       variables As IList(Of Variable), privacy As IPrivacyProvider, maxMessageSize As Integer, report As ISnmpMessage)
            MyBase.New(BerTag.SetRequest, version, messageId, requestId, userName, contextName, variables, privacy, maxMessageSize, report)
        End Sub
    End Class

    ''' <summary>The SNMP operations. Each request is one attempt of timeout ms; a timeout throws TimeoutException, an error status ErrorException.</summary>
    Public NotInheritable Class Messenger

        Private Sub New()
        End Sub

        Private Shared ReadOnly _notInTimeWindow As New ObjectIdentifier("1.3.6.1.6.3.15.1.1.2.0")

        Public Shared ReadOnly Property NextMessageId As Integer
            Get
                Return SnmpClient.NextId()
            End Get
        End Property

        Public Shared ReadOnly Property NextRequestId As Integer
            Get
                Return SnmpClient.NextId()
            End Get
        End Property

        Public Shared ReadOnly Property MaxMessageSize As Integer
            Get
                Return 65507
            End Get
        End Property

        ''' <summary>usmStatsNotInTimeWindows.0, the report a request with stale engine time gets.</summary>
        Public Shared ReadOnly Property NotInTimeWindow As ObjectIdentifier
            Get
                Return _notInTimeWindow
            End Get
        End Property

        ''' <summary>Text for a report's usmStats OID.</summary>
        Public Shared Function GetErrorMessage(id As ObjectIdentifier) As String
            If id IsNot Nothing AndAlso id.Arcs.Length >= 10 AndAlso Ber.OidStartsWith(id.Arcs, V3Message.UsmStatsPrefix) Then
                Return V3Message.ReportText(CInt(id.Arcs(9))) & " (" & id.ToString & ")"
            End If
            Return "unknown report " & If(id Is Nothing, "", id.ToString)
        End Function

        Public Shared Function GetNextDiscovery(type As SnmpType) As Discovery
            ' The type argument is ignored in this stub; in Lextm.SharpSnmpLib, it sets the PDU
            ' type of the discovery request that Discovery sends.
            Return New Discovery
        End Function

        Public Shared Function [Get](version As VersionCode, endpoint As IPEndPoint, community As OctetString, variables As IList(Of Variable), timeout As Integer) As List(Of Variable)
            Return Request(BerTag.GetRequest, version, endpoint, community, variables, timeout)
        End Function

        Public Shared Function [Set](version As VersionCode, endpoint As IPEndPoint, community As OctetString, variables As IList(Of Variable), timeout As Integer) As List(Of Variable)
            Return Request(BerTag.SetRequest, version, endpoint, community, variables, timeout)
        End Function

        ''' <summary>A GetNext walk (v1 or v2c) from seed; appends to list and returns how many were added.</summary>
        Public Shared Function Walk(version As VersionCode, endpoint As IPEndPoint, community As OctetString, table As ObjectIdentifier, list As IList(Of Variable), timeout As Integer, mode As WalkMode) As Integer
            Dim count As Integer = 0
            Dim current As ObjectIdentifier = table
            Do
                Dim pdu As New SnmpEngine.SnmpPdu(BerTag.GetNextRequest, {New VarBind(current.Arcs, BerTag.Null, Nothing)})
                Dim resp As SnmpEngine.SnmpPdu = CommunityRequest(version, endpoint, community, pdu, timeout)
                ' noSuchName is how a v1 agent says the walk has passed the end of its MIB.
                If resp.ErrorStatus = 2 AndAlso version = VersionCode.V1 Then Exit Do
                If resp.ErrorStatus <> 0 Then Throw ErrorFor(resp)
                If resp.VarBinds.Count = 0 Then Exit Do
                Dim vb As VarBind = resp.VarBinds(0)
                If Not Accept(vb, table, current, mode) Then Exit Do
                list.Add(DataWire.FromVarBind(vb))
                count += 1
                current = New ObjectIdentifier(vb.Oid)
            Loop
            Return count
        End Function

        ''' <summary>A GetBulk walk without context name (v2c, or v3 with privacy and the discovery report).</summary>
        Public Shared Function BulkWalk(version As VersionCode, endpoint As IPEndPoint, community As OctetString, table As ObjectIdentifier, list As IList(Of Variable),
                                        timeout As Integer, maxRepetitions As Integer, mode As WalkMode, privacy As IPrivacyProvider, report As ISnmpMessage) As Integer
            Return BulkWalk(version, endpoint, community, Nothing, table, list, timeout, maxRepetitions, mode, privacy, report)
        End Function

        ''' <summary>
        ''' A GetBulk walk from seed, appending to list; returns how many were added. v2c uses community; v3 takes community as
        ''' the user name, contextName, the privacy provider and the discovery report.
        ''' </summary>
        Public Shared Function BulkWalk(version As VersionCode, endpoint As IPEndPoint, community As OctetString, contextName As OctetString, table As ObjectIdentifier, list As IList(Of Variable),
                                        timeout As Integer, maxRepetitions As Integer, mode As WalkMode, privacy As IPrivacyProvider, report As ISnmpMessage) As Integer
            If version = VersionCode.V1 Then Throw New NotSupportedException("SNMP v1 has no GetBulk")
            Dim count As Integer = 0
            Dim current As ObjectIdentifier = table
            Dim known As ISnmpMessage = report
            Do
                Dim pdu As New SnmpEngine.SnmpPdu(BerTag.GetBulkRequest, {New VarBind(current.Arcs, BerTag.Null, Nothing)}) With {.ErrorStatus = 0, .ErrorIndex = maxRepetitions}
                Dim resp As SnmpEngine.SnmpPdu
                If version = VersionCode.V3 Then
                    resp = V3Request(endpoint, community, contextName, pdu, privacy, known, timeout)
                Else
                    resp = CommunityRequest(version, endpoint, community, pdu, timeout)
                End If
                If resp.ErrorStatus <> 0 Then Throw ErrorFor(resp)
                If resp.VarBinds.Count = 0 Then Exit Do
                For Each vb As VarBind In resp.VarBinds
                    If Not Accept(vb, table, current, mode) Then Return count
                    list.Add(DataWire.FromVarBind(vb))
                    count += 1
                    current = New ObjectIdentifier(vb.Oid)
                Next
            Loop
            Return count
        End Function

        ''' <summary>Whether a walk goes on with this varbind: not past the end of the MIB, moving forward, and in the subtree when asked.</summary>
        Private Shared Function Accept(vb As VarBind, table As ObjectIdentifier, current As ObjectIdentifier, mode As WalkMode) As Boolean
            If vb.Tag = BerTag.EndOfMibView Then Return False
            If Ber.OidCompare(vb.Oid, current.Arcs) <= 0 Then Return False
            If mode = WalkMode.WithinSubtree AndAlso Not Ber.OidStartsWith(vb.Oid, table.Arcs) Then Return False
            Return True
        End Function

        ''' <summary>One SNMPv3 exchange in a walk; a notInTimeWindow report is answered once with the report's engine time.</summary>
        Private Shared Function V3Request(endpoint As IPEndPoint, userName As OctetString, contextName As OctetString, pdu As SnmpEngine.SnmpPdu,
                                          privacy As IPrivacyProvider, ByRef known As ISnmpMessage, timeout As Integer) As SnmpEngine.SnmpPdu
            For attempt As Integer = 0 To 1
                pdu.RequestId = NextRequestId
                Dim request As New GetBulkView(pdu, userName, contextName, privacy, known)
                Dim answer As ResponseMessage = CType(request.GetResponse(timeout, endpoint), ResponseMessage)
                If TypeOf answer Is ReportMessage Then
                    Dim id As ObjectIdentifier = If(answer.Pdu.Variables.Count > 0, answer.Pdu.Variables(0).Id, Nothing)
                    If attempt = 0 AndAlso id = NotInTimeWindow Then
                        known = answer
                        Continue For
                    End If
                    Throw New ErrorException("SNMPv3 report: " & GetErrorMessage(id))
                End If
                Return answer.Message.Pdu
            Next
            Throw New ErrorException("SNMPv3 engine time could not be synchronised")
        End Function

        ''' <summary>A GetBulk request built like the hand-made v3 requests.</summary>
        Private NotInheritable Class GetBulkView
            Inherits V3RequestMessage
            Friend Sub New(pdu As SnmpEngine.SnmpPdu, userName As OctetString, contextName As OctetString, privacy As IPrivacyProvider, report As ISnmpMessage)
                MyBase.New(BerTag.GetBulkRequest, VersionCode.V3, NextMessageId, pdu.RequestId, userName, contextName,
                           New List(Of Variable)(pdu.VarBinds.ConvertAll(Function(vb) DataWire.FromVarBind(vb))), privacy, MaxMessageSize, report)
                ' GetBulk carries non-repeaters and max-repetitions where other PDUs carry error status and index.
                SetBulk(pdu.ErrorStatus, pdu.ErrorIndex)
            End Sub
        End Class

        Private Shared Function Request(type As Byte, version As VersionCode, endpoint As IPEndPoint, community As OctetString, variables As IList(Of Variable), timeout As Integer) As List(Of Variable)
            If version = VersionCode.V3 Then Throw New NotSupportedException("SNMPv3 requests are built with GetRequestMessage/SetRequestMessage")
            Dim list As New List(Of VarBind)
            For Each v As Variable In variables
                list.Add(DataWire.ToVarBind(v, type = BerTag.SetRequest))
            Next
            Dim resp As SnmpEngine.SnmpPdu = CommunityRequest(version, endpoint, community, New SnmpEngine.SnmpPdu(type, list), timeout)
            If resp.ErrorStatus <> 0 Then Throw ErrorFor(resp)
            Dim result As New List(Of Variable)
            For Each vb As VarBind In resp.VarBinds
                result.Add(DataWire.FromVarBind(vb))
            Next
            Return result
        End Function

        Private Shared Function CommunityRequest(version As VersionCode, endpoint As IPEndPoint, community As OctetString, pdu As SnmpEngine.SnmpPdu, timeout As Integer) As SnmpEngine.SnmpPdu
            Try
                Return SnmpClient.Request(endpoint, CInt(version), If(community Is Nothing, New Byte() {}, community.GetRaw), pdu, timeout, 0)
            Catch ex As SnmpTimeoutException
                Throw New TimeoutException(ex.Message, ex)
            End Try
        End Function

        ''' <summary>Sends a v3 message and wraps the answer; a failed digest on the answer or no answer throws.</summary>
        Friend Shared Function Send(endpoint As IPEndPoint, message As V3Message, user As UsmUser, timeout As Integer) As ISnmpMessage
            Dim answer As V3Message
            Try
                answer = UsmClient.Exchange(endpoint, message, user, timeout, 0)
            Catch ex As SnmpTimeoutException
                Throw New TimeoutException(ex.Message, ex)
            Catch ex As SnmpSecurityException
                Throw New ErrorException(ex.Message)
            End Try
            If answer.Pdu.Type = BerTag.Report Then Return New ReportMessage(answer)
            Return New ResponseMessage(answer)
        End Function

        Private Shared Function ErrorFor(resp As SnmpEngine.SnmpPdu) As ErrorException
            Return New ErrorException("error status " & resp.ErrorStatus & " at index " & resp.ErrorIndex)
        End Function

    End Class

End Namespace
