' Serves the operations a remote server calls back on this network agent: SNMP get, get-next
' walks, walks and sets over versions 1, 2c and 3, ping and DNS lookups, LDAP and WMI queries, and
' management of syslog listeners and log routes. Each interface method is a thin dispatcher
' wrapped in a Try/Catch, and the SNMP ones pick a worker by Cred.ProtocolVersion. Version 3 goes
' to workers that build authentication and privacy providers and run engine discovery, while other
' versions go to workers that send a community string. The workers turn SharpSnmpLib Variables
' into SNMP_Data or SNMP_Walk_Data through the Convert helpers near the end, so those helpers
' decide the DataType and Value text every caller sees. The syslog methods change
' Startup.SysLogList, Startup.LogConfList and mddefaults.AgentConfiguration, which are shared with
' the rest of the agent, and the add and remove methods save the configuration in a Finally.
Imports System
Imports IXRAVIO
Imports FGGeneral
Imports GartaDor.NetworkFunctions
Imports GartaDor.Startup
Imports GartaDor.SNMP
Imports GartaDor.WindowsRelated
Imports GartaDor.NetworkDevices
Imports System.Data
''' <summary>
'''  The commands here will be called from Evtelin Server and should be implemented here
''' </summary>
''' <remarks></remarks>
Public Class CallBackEvtelinNetworkAgent
    Implements IXRAVIO.Evtelin.Agent.Contracts.ICallBackEvtelinNetworkAgent

    ''' <summary>
    ''' Reads the running application's version from My.Application.Info and returns it in its
    ''' four-part dotted ToString form. If reading it throws, the caller gets the fixed text No
    ''' Information instead of an error.
    ''' </summary>
    Public Function NetworkAgentGetNetworkAgentVersion() As String Implements IXRAVIO.Evtelin.Agent.Contracts.ICallBackEvtelinNetworkAgent.NetworkAgentGetNetworkAgentVersion
        Try
            Return My.Application.Info.Version.ToString
        Catch ex As Exception
            Return "No Information"
        End Try
    End Function

    ''' <summary>
    ''' Passes through the list from getDotNetFrameWorkVersions. When that call throws, callers get
    ''' Nothing, not an empty list, so they must test for Nothing before enumerating.
    ''' </summary>
    Public Function NetworkAgentgetDotNetVersions() As List(Of String) Implements IXRAVIO.Evtelin.Agent.Contracts.ICallBackEvtelinNetworkAgent.NetworkAgentgetDotNetVersions
        Try
            Return getDotNetFrameWorkVersions()
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Chooses the batch-get worker by protocol. ProtocolVersion 3 goes to SNMPgetArrayV3 with
    ''' user-based security, and every other value goes to SNMPgetArray, which sends the read
    ''' community. Either way all OIDs in SNMPValues travel together in one Get request rather than
    ''' one request per OID.
    ''' </summary>
    Public Function NetworkAgentSNMPgetArray(IPAddress As String, SNMPValues As List(Of SNMP_Data_Value), Cred As DeviceCredential, Timeout As Integer) As List(Of SNMP_Walk_Data) Implements IXRAVIO.Evtelin.Agent.Contracts.ICallBackEvtelinNetworkAgent.NetworkAgentSNMPgetArray
        Try
            If Cred.ProtocolVersion = 3 Then
                Return SNMPgetArrayV3(IPAddress, SNMPValues, Cred, Timeout)
            Else
                Return SNMPgetArray(IPAddress, SNMPValues, Cred, Timeout)
            End If
        Catch ex As Exception
            ' The workers catch most of their own errors. This Catch handles what escapes them,
            ' writes it to both the event log and the console, and returns an empty list, so this
            ' path never hands back Nothing.
            mddefaults.DebugEventlog.WriteEntry("NetworkAgent_SNMPgetArray ended with error" & ex.Message.ToString, EventLogEntryType.Error, 501)
            Console.WriteLine(DateTime.Now & " NetworkAgent_SNMPgetArray ended with error" & ex.Message.ToString)
            Return New List(Of SNMP_Walk_Data)

        Finally
        End Try
    End Function


    ''' <summary>
    ''' Runs a subtree walk for each requested OID through SNMPGetNextArray and returns the combined
    ''' rows. An exception that escapes that call yields Nothing instead of a list.
    ''' </summary>
    Public Function NetworkAgentSNMPgetnextArray(IPAddress As String, SNMPValues As List(Of SNMP_Data_Value), Cred As DeviceCredential, Timeout As Integer) As List(Of SNMP_Walk_Data) Implements IXRAVIO.Evtelin.Agent.Contracts.ICallBackEvtelinNetworkAgent.NetworkAgentSNMPgetnextArray
        Dim ResultValues As New List(Of SNMP_Walk_Data)
        Try
            ResultValues = SNMPGetNextArray(IPAddress, SNMPValues, Cred, Timeout)
            Return ResultValues
        Catch ex As Exception
            Return Nothing
        Finally
            ' The Return expression has already been evaluated when Finally runs, so clearing the
            ' local here does not change the list handed to the caller.
            ResultValues = Nothing
        End Try
    End Function

    ''' <summary>
    ''' For every entry in SNMPValues, in list order, walks the subtree under its OID and appends
    ''' the rows, so the result is the concatenation of those walks. Example: two OIDs whose
    ''' subtrees hold 3 and 2 rows give 5 entries, the first OID's 3 rows first. Protocol 1 or 2
    ''' walks with the community string and 3 with user-based security. Any other ProtocolVersion
    ''' skips every OID and returns an empty list.
    ''' </summary>
    Public Function SNMPGetNextArray(IPAddress As String, SNMPValues As List(Of SNMP_Data_Value), Cred As DeviceCredential, Timeout As Integer) As List(Of SNMP_Walk_Data)
        Dim ResultValues As New List(Of SNMP_Walk_Data)
        Try

            For Each SNMPVal As SNMP_Data_Value In SNMPValues
                If Cred.ProtocolVersion = 1 Or Cred.ProtocolVersion = 2 Then
                    Console.WriteLine(DateTime.Now & " SNMPGetNextArray v1/v2" & IPAddress & " - " & SNMPVal.OID)
                    Dim tmplist As List(Of SNMP_Walk_Data) = SNMP_walkV2(IPAddress, SNMPVal.OID, Cred, Timeout, SNMPWalkMethod.WalkWithinSubtree)
                    ' The walk workers catch their own errors and return what they converted. A
                    ' failing OID therefore adds its partial or empty rows and the loop moves on
                    ' to the next OID. The Nothing test keeps AddRange from receiving Nothing.
                    If Not tmplist Is Nothing Then ResultValues.AddRange(tmplist)
                ElseIf Cred.ProtocolVersion = 3 Then
                    Console.WriteLine(DateTime.Now & " SNMPGetNextArray v3" & IPAddress & " - " & SNMPVal.OID)
                    Dim tmplist As List(Of SNMP_Walk_Data) = SNMP_walkV3(IPAddress, SNMPVal.OID, Cred, Timeout, SNMPWalkMethod.WalkWithinSubtree)
                    If Not tmplist Is Nothing Then ResultValues.AddRange(tmplist)
                End If
            Next
            Return ResultValues
        Catch ex As Exception
            ' Errors go to the event log on Windows and to the console elsewhere. The rows
            ' collected before the failure are still returned rather than Nothing.
            If System.Runtime.InteropServices.RuntimeInformation.IsOSPlatform(System.Runtime.InteropServices.OSPlatform.Windows) Then
                mddefaults.DebugEventlog.WriteEntry("SNMPGetNextArray ended with error" & ex.Message.ToString, EventLogEntryType.Error, 501)
            Else
                Console.WriteLine(DateTime.Now & " SNMPGetNextArray ended with error" & ex.Message.ToString)
            End If

            Return ResultValues
        Finally
            ' As elsewhere in this class, this clearing happens after the return value is fixed
            ' and has no effect on what the caller receives.
            ResultValues = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Single-OID get. For version 3 the OID is wrapped in an SNMP_Data_Value because the v3 worker
    ''' reads only its OID, so the Integer type and Nothing value given here never reach the device.
    ''' Other versions use the community-based get.
    ''' </summary>
    Public Function NetworkAgentSNMPget(IPAddress As String, OID As String, Cred As DeviceCredential, Timeout As Integer) As SNMP_Data Implements IXRAVIO.Evtelin.Agent.Contracts.ICallBackEvtelinNetworkAgent.NetworkAgentSNMPget
        Try
            If Cred.ProtocolVersion = 3 Then
                Dim SNMPVal As New SNMP_Data_Value(OID, SNMP_DataType.Integer, Nothing)
                Return NetworkAgent_SNMPGETv3_Windows(IPAddress, SNMPVal, Cred, Timeout)
            Else
                Return NetworkAgent_SNMP_GET_Windows(IPAddress, OID, Cred, Timeout)
            End If

        Catch ex As Exception
            ' After logging, the function runs off its end without a Return. The caller then
            ' receives Nothing rather than an SNMP_Data with Status False, and must handle both
            ' forms.
            If System.Runtime.InteropServices.RuntimeInformation.IsOSPlatform(System.Runtime.InteropServices.OSPlatform.Windows) Then
                mddefaults.DebugEventlog.WriteEntry("NetworkAgent_SNMP_GET ended with error" & ex.Message.ToString, EventLogEntryType.Error, 501)
            Else
                Console.WriteLine(DateTime.Now & " NetworkAgent_SNMP_GET ended with error" & ex.Message.ToString)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Performs an SNMPv3 Get of one OID in several steps. It builds the providers from the
    ''' credential strings, asks the agent for its engine parameters with a discovery request, sends
    ''' the Get, retries once when the agent reports a stale time window, and converts the single
    ''' returned variable. Failures come back either as an SNMP_Data with Status False and a
    ''' StatusText, or as Nothing when the agent's report carries no variables.
    ''' </summary>
    Public Function NetworkAgent_SNMPGETv3_Windows(ByVal IPAddress As String, ByVal SNMPValues As SNMP_Data_Value, Cred As DeviceCredential, ByVal Timeout As Integer) As SNMP_Data
        Dim sw As New Stopwatch
        Dim ResultValue As New ArrayList
        Dim RetVal As New SNMP_Data
        Dim VarToGet As New List(Of Lextm.SharpSnmpLib.Variable)
        Dim MyVersion As Lextm.SharpSnmpLib.VersionCode
        Dim AuthenticationProvider As Lextm.SharpSnmpLib.Security.IAuthenticationProvider
        Dim PrivacyProvider As Lextm.SharpSnmpLib.Security.IPrivacyProvider
        Dim Port As Integer
        Dim endpoint As Net.IPEndPoint
        Dim reportMsg As Lextm.SharpSnmpLib.Messaging.ReportMessage
        Dim Request As Lextm.SharpSnmpLib.Messaging.GetRequestMessage
        Dim response As Lextm.SharpSnmpLib.Messaging.ISnmpMessage

        Try
            ' Only ProtocolVersion 3 builds providers here. For 1 or 2 both providers stay Nothing
            ' while the request below is still built as v3, so this worker is meant for v3
            ' credentials, which is how the dispatcher uses it.
            Select Case Cred.ProtocolVersion
                Case 1
                Case 2
                Case 3
                    Console.WriteLine(DateTime.Now & " NetworkAgent_SNMPGETv3_Windows " & IPAddress & " Timeout: " & Timeout & " " & SNMPValues.OID)
                    MyVersion = Lextm.SharpSnmpLib.VersionCode.V3

                    Dim MyAuthLevel As Lextm.SharpSnmpLib.Levels = Lextm.SharpSnmpLib.Levels.Privacy

                    ' AuthProtocol must equal one of these exact strings. Any other value leaves
                    ' AuthenticationProvider Nothing: the DEFAULT privacy case below then picks
                    ' DefaultPair, and the cipher cases receive Nothing.
                    Select Case Cred.AuthProtocol
                        Case "DEFAULT"
                            AuthenticationProvider = Lextm.SharpSnmpLib.Security.DefaultAuthenticationProvider.Instance
                        Case "MD5"
                            AuthenticationProvider = New Lextm.SharpSnmpLib.Security.MD5AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(Cred.AuthPassword))
                        Case "SHA1"
                            AuthenticationProvider = New Lextm.SharpSnmpLib.Security.SHA1AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(Cred.AuthPassword))
                        Case "SHA256"
                            AuthenticationProvider = New Lextm.SharpSnmpLib.Security.SHA256AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(Cred.AuthPassword))
                        Case "SHA384"
                            AuthenticationProvider = New Lextm.SharpSnmpLib.Security.SHA384AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(Cred.AuthPassword))
                        Case "SHA512"
                            AuthenticationProvider = New Lextm.SharpSnmpLib.Security.SHA512AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(Cred.AuthPassword))
                    End Select

                    ' The privacy providers take the authentication provider because the privacy
                    ' key is derived through the same hash. DEFAULT keeps the AuthenticationProvider
                    ' picked above without privacy, and uses DefaultPair when none was picked.
                    Select Case Cred.PrivProtocol
                        Case "DEFAULT"
                            'Implies no encryption
                            PrivacyProvider = If(AuthenticationProvider Is Nothing, Lextm.SharpSnmpLib.Security.DefaultPrivacyProvider.DefaultPair, New Lextm.SharpSnmpLib.Security.DefaultPrivacyProvider(AuthenticationProvider))
                        ' PrivProtocol must equal one of these exact strings. Any other value
                        ' leaves PrivacyProvider Nothing when the requests below are built.
                        Case "DES"
                            PrivacyProvider = New Lextm.SharpSnmpLib.Security.DESPrivacyProvider(New Lextm.SharpSnmpLib.OctetString(Cred.PrivPassword), AuthenticationProvider)
                        Case "3DES"
                            PrivacyProvider = New Lextm.SharpSnmpLib.Security.TripleDESPrivacyProvider(New Lextm.SharpSnmpLib.OctetString(Cred.PrivPassword), AuthenticationProvider)
                        Case "AES"
                            PrivacyProvider = New Lextm.SharpSnmpLib.Security.AESPrivacyProvider(New Lextm.SharpSnmpLib.OctetString(Cred.PrivPassword), AuthenticationProvider)
                        Case "AES192"
                            PrivacyProvider = New Lextm.SharpSnmpLib.Security.AES192PrivacyProvider(New Lextm.SharpSnmpLib.OctetString(Cred.PrivPassword), AuthenticationProvider)
                        Case "AES256"
                            PrivacyProvider = New Lextm.SharpSnmpLib.Security.AES256PrivacyProvider(New Lextm.SharpSnmpLib.OctetString(Cred.PrivPassword), AuthenticationProvider)
                    End Select
            End Select
            ' A port of 0 means not configured and falls back to 161, the standard SNMP agent
            ' port. Any other value, negative included, goes to IPEndPoint, which throws for
            ' values outside 0 to 65535 and so ends in the Catch.
            If Cred.Port = 0 Then
                Port = 161
            Else
                Port = Cred.Port
            End If
            VarToGet.Add(New Lextm.SharpSnmpLib.Variable(New Lextm.SharpSnmpLib.ObjectIdentifier(SNMPValues.OID)))
            ' IPAddress.Parse accepts only a literal address. A host name throws a FormatException
            ' and the method returns through the Catch.
            endpoint = New Net.IPEndPoint(Net.IPAddress.Parse(IPAddress), Port)
            'Security parameters discovery
            reportMsg = Lextm.SharpSnmpLib.Messaging.Messenger.GetNextDiscovery(Lextm.SharpSnmpLib.SnmpType.GetRequestPdu).GetResponse(Timeout, endpoint)
            ' The discovery report fetched just before supplies the engine ID, boots and time this
            ' first request is stamped with. Without it the agent would reply with a report
            ' instead of the data.
            Request = New Lextm.SharpSnmpLib.Messaging.GetRequestMessage(Lextm.SharpSnmpLib.VersionCode.V3, Lextm.SharpSnmpLib.Messaging.Messenger.NextMessageId, Lextm.SharpSnmpLib.Messaging.Messenger.NextRequestId, New Lextm.SharpSnmpLib.OctetString(Cred.Username), VarToGet, PrivacyProvider, Lextm.SharpSnmpLib.Messaging.Messenger.MaxMessageSize, reportMsg)
            response = Request.GetResponse(Timeout, endpoint)

            ' An agent answers with a Report instead of a Response when it rejects the request's
            ' security parameters. The first variable's Id names the reason.
            If TypeOf response Is Lextm.SharpSnmpLib.Messaging.ReportMessage Then
                ' check whether it is UnknownEngineID
                If response.Pdu.Variables.Count = 0 Then
                    Console.WriteLine("wrong report message received")
                    ' Unlike the other failures this returns Nothing, so callers must handle a
                    ' Nothing result as well as Status False.
                    Return Nothing
                End If

                Dim id As Lextm.SharpSnmpLib.ObjectIdentifier = response.Pdu.Variables(0).Id

                ' Only NotInTimeWindow is retried, because the fresh engine time in the report can
                ' cure it. Any other reason, such as an unknown user name or a wrong digest, is
                ' returned at once with the library's error text in StatusText.
                If id <> Lextm.SharpSnmpLib.Messaging.Messenger.NotInTimeWindow Then
                    Dim ErrorText As String = Lextm.SharpSnmpLib.Messaging.Messenger.GetErrorMessage(id)
                    Console.WriteLine(ErrorText)
                    RetVal.Status = False
                    RetVal.StatusText = "SNMPGetV3 Failed, " & ErrorText
                    Return RetVal
                End If
                ' The retry uses the report just received as its source of current engine time.
                ' This overload also takes a context name, which here is the username, or an empty
                ' string when the username is blank. Only this one retry is made.
                Request = New Lextm.SharpSnmpLib.Messaging.GetRequestMessage(Lextm.SharpSnmpLib.VersionCode.V3, Lextm.SharpSnmpLib.Messaging.Messenger.NextMessageId, Lextm.SharpSnmpLib.Messaging.Messenger.NextRequestId, New Lextm.SharpSnmpLib.OctetString(Cred.Username), New Lextm.SharpSnmpLib.OctetString(If(String.IsNullOrWhiteSpace(Cred.Username), String.Empty, Cred.Username)), VarToGet, PrivacyProvider, Lextm.SharpSnmpLib.Messaging.Messenger.MaxMessageSize, response)
                response = Request.GetResponse(Timeout, endpoint)
            ElseIf response.Pdu.ErrorStatus.ToInt32() <> 0 Then
                RetVal.OID = SNMPValues.OID
                RetVal.Status = False
                RetVal.StatusText = "NetworkAgent_SNMPGETv3_Windows Failed, No SNMP Value returned " & response.ToString
                Return RetVal
            End If

            ' Exactly one variable is expected for a one-OID get. Zero or several variables are
            ' reported as no value returned.
            If response.Pdu.Variables.Count = 1 Then
                ' On success the converter fills in the DataType, the value text, the OID as
                ' returned by the agent, Status True and StatusText OK. It returns Nothing only
                ' for a Nothing variable or a conversion that throws.
                RetVal = ConvertLextmVarToSNMPData(response.Pdu.Variables(0))

                If Not IsNothing(RetVal) Then
                    Console.WriteLine("NetworkAgent_SNMPGETv3_Windows " & IPAddress & " OID " & RetVal.OID & " Value " & RetVal.Value.ToString)
                    Return RetVal
                Else
                    RetVal = New SNMP_Data
                    RetVal.OID = SNMPValues.OID
                    RetVal.Status = False
                    RetVal.StatusText = "SNMPGetV3 Failed"
                    Return RetVal
                End If
            Else
                RetVal.OID = SNMPValues.OID
                RetVal.Status = False
                RetVal.StatusText = "SNMPGetV3 Failed, No SNMP Value returned"
                Return RetVal
            End If
        Catch ex As Exception
            If System.Runtime.InteropServices.RuntimeInformation.IsOSPlatform(System.Runtime.InteropServices.OSPlatform.Windows) Then
                mddefaults.DebugEventlog.WriteEntry("NetworkAgent_SNMPGETv3 ended with error" & ex.Message.ToString, EventLogEntryType.Error, 501)
                Console.WriteLine("NetworkAgent_SNMPGETv3 ended with error" & ex.Message.ToString)
            Else
                Console.WriteLine(DateTime.Now & " NetworkAgent_SNMPGETv3 ended with error" & ex.Message.ToString)
            End If
            ' RetVal is either the instance created at the top or a converted result. Its Status
            ' and StatusText carry only what was set before the exception, and the exception text
            ' itself goes only to the logs.
            Return RetVal
        Finally
            AuthenticationProvider = Nothing
            PrivacyProvider = Nothing
            endpoint = Nothing
            Request = Nothing
            response = Nothing
            reportMsg = Nothing
            VarToGet = Nothing
            ' Clearing RetVal after the Return has been evaluated does not affect the object
            ' already handed to the caller.
            RetVal = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Community-based Get of one OID for v1 and v2c. It sends CommunityRead, times the network
    ''' call, and returns the first variable as an SNMP_Data with DataType, Value, Status True,
    ''' StatusText OK and ResponseTime in milliseconds. Any exception, including a timeout, becomes
    ''' Status False with the exception message, so every path returns an SNMP_Data.
    ''' </summary>
    Public Function NetworkAgent_SNMP_GET_Windows(IPAddress As String, OID As String, Cred As DeviceCredential, Timeout As Integer) As SNMP_Data
        Dim myVersion As Lextm.SharpSnmpLib.VersionCode
        Dim RetVal As New SNMP_Data
        Dim sw As New Stopwatch
        Try
            Dim Port As Integer
            Dim tmpResponse As IList(Of Lextm.SharpSnmpLib.Variable)
            Dim VarToGet As New List(Of Lextm.SharpSnmpLib.Variable)
            ' ProtocolVersion 3 maps to V3 here too, but the request still carries only a
            ' community string. The dispatcher sends v3 credentials to the v3 worker instead.
            Select Case Cred.ProtocolVersion
                Case 1
                    myVersion = Lextm.SharpSnmpLib.VersionCode.V1
                Case 2
                    myVersion = Lextm.SharpSnmpLib.VersionCode.V2
                Case 3
                    myVersion = Lextm.SharpSnmpLib.VersionCode.V3
            End Select
            ' 0 selects port 161, and any other value, negative ones included, is passed through
            ' to IPEndPoint unchanged.
            If Cred.Port = 0 Then Port = 161 Else Port = Cred.Port
            Console.WriteLine(DateTime.Now & " NetworkAgent_SNMP_GET_Windows " & IPAddress & " Timeout: " & Timeout & " " & OID)
            ' The stopwatch runs only around building the variable and the Get itself.
            ' ResponseTime is therefore close to the device round trip and excludes the console
            ' logging above.
            sw.Start()
            VarToGet.Add(New Lextm.SharpSnmpLib.Variable(New Lextm.SharpSnmpLib.ObjectIdentifier(OID)))
            ' Messenger.Get sends one request and waits up to Timeout milliseconds for the answer.
            ' Only the first variable of the returned list is read below.
            tmpResponse = Lextm.SharpSnmpLib.Messaging.Messenger.Get(myVersion, New Net.IPEndPoint(Net.IPAddress.Parse(IPAddress), Port), New Lextm.SharpSnmpLib.OctetString(Cred.CommunityRead), VarToGet, Timeout)
            sw.Stop()

            If Not IsNothing(tmpResponse) Then
                ' The SharpSnmpLib type code is mapped to the same DataType names the Convert
                ' helpers use, for example Integer32 to Integer. Type codes not listed leave
                ' DataType at its default.
                Select Case tmpResponse(0).Data.TypeCode
                    Case Lextm.SharpSnmpLib.SnmpType.Counter32
                        RetVal.DataType = "Counter32"
                    Case Lextm.SharpSnmpLib.SnmpType.Counter64
                        RetVal.DataType = "Counter64"
                    Case Lextm.SharpSnmpLib.SnmpType.OctetString
                        RetVal.DataType = "OctetString"
                    Case Lextm.SharpSnmpLib.SnmpType.Gauge32
                        RetVal.DataType = "Gauge32"
                    Case Lextm.SharpSnmpLib.SnmpType.Integer32
                        RetVal.DataType = "Integer"
                    Case Lextm.SharpSnmpLib.SnmpType.IPAddress
                        RetVal.DataType = "IPAddress"
                    Case Lextm.SharpSnmpLib.SnmpType.TimeTicks
                        RetVal.DataType = "TimeTicks"
                    Case Lextm.SharpSnmpLib.SnmpType.NetAddress
                        RetVal.DataType = "NetAddress"
                    Case Lextm.SharpSnmpLib.SnmpType.ObjectIdentifier
                        RetVal.DataType = "ObjectIdentifier"
                    Case Lextm.SharpSnmpLib.SnmpType.Unknown
                        RetVal.DataType = "Unknown"
                    Case Lextm.SharpSnmpLib.SnmpType.NoSuchInstance
                        RetVal.DataType = "NoSuchInstance"
                    Case Lextm.SharpSnmpLib.SnmpType.NoSuchObject
                        RetVal.DataType = "NoSuchObject"
                End Select
                ' TimeTicks are stored as the plain unsigned count of hundredths of a second, for
                ' example 8640000 for one day, instead of the library's text form. Every other
                ' type uses Data.ToString.
                If tmpResponse(0).Data.TypeCode = Lextm.SharpSnmpLib.SnmpType.TimeTicks Then

                    Dim tmpTimeTicks As Lextm.SharpSnmpLib.TimeTicks = tmpResponse(0).Data
                    RetVal.Value = tmpTimeTicks.ToUInt32

                Else
                    RetVal.Value = tmpResponse(0).Data.ToString
                End If

                RetVal.Status = True
                RetVal.OID = OID
                RetVal.StatusText = "OK"
                RetVal.ResponseTime = sw.ElapsedMilliseconds
                Return RetVal
            Else
                RetVal.Status = False
                RetVal.OID = OID
                RetVal.StatusText = "No data returned"
                Return RetVal
            End If

        Catch ex As Exception
            RetVal.Status = False
            RetVal.OID = OID
            RetVal.StatusText = ex.Message.ToString
            Return RetVal
        End Try
    End Function

    ''' <summary>
    ''' Walk entry point. ProtocolVersion 1 or 2 goes to the community-based walker, and every other
    ''' value, not only 3, goes to the v3 walker. Method selects either the library's default walk
    ''' mode or a walk confined to the start OID's subtree.
    ''' </summary>
    Public Function NetworkAgentSNMPWalk(IPAddress As String, OID As String, Cred As DeviceCredential, Timeout As Integer, Method As SNMPWalkMethod) As List(Of SNMP_Walk_Data) Implements IXRAVIO.Evtelin.Agent.Contracts.ICallBackEvtelinNetworkAgent.NetworkAgentSNMPWalk
        Try
            If Cred.ProtocolVersion = 1 Or Cred.ProtocolVersion = 2 Then
                Return SNMP_walkV2(IPAddress, OID, Cred, Timeout, Method)
            Else
                Return SNMP_walkV3(IPAddress, OID, Cred, Timeout, Method)
            End If
        Catch ex As Exception
            ' If a failure escapes the walker, the caller gets Nothing, whereas the walkers' own
            ' catches return the list converted so far.
            If System.Runtime.InteropServices.RuntimeInformation.IsOSPlatform(System.Runtime.InteropServices.OSPlatform.Windows) Then
                mddefaults.DebugEventlog.WriteEntry("Error in SNMP_walk " & ex.Message.ToString, EventLogEntryType.Error, 501)
                Return Nothing
            Else
                Console.WriteLine("Error in SNMP_walk " & ex.Message.ToString)
                Return Nothing
            End If

        Finally
        End Try
    End Function


    ''' <summary>
    ''' Walks from OID with a community string. Version 1 uses Messenger.Walk, which steps through
    ''' the tree with GetNext requests, and v2c uses Messenger.BulkWalk with GetBulk requests. Each
    ''' returned Variable is converted to SNMP_Walk_Data, and the list is saved to a file in the
    ''' agent folder and returned. On error the list converted so far is returned, which is empty
    ''' when the walk call itself throws, because conversion starts only after it finishes.
    ''' </summary>
    Public Function SNMP_walkV2(IPAddress As String, OID As String, Cred As DeviceCredential, Timeout As Integer, Method As SNMPWalkMethod) As List(Of SNMP_Walk_Data)
        Dim myResult As New List(Of SNMP_Walk_Data)
        Dim MyVersion As Lextm.SharpSnmpLib.VersionCode
        Dim TempResult As New List(Of Lextm.SharpSnmpLib.Variable)
        Dim VarToGet As New List(Of Lextm.SharpSnmpLib.Variable)
        Dim Result As Integer
        Dim Port As Integer
        Dim Mode As Lextm.SharpSnmpLib.Messaging.WalkMode
        ' ContextNeName is never filled in, so the BulkWalk calls below always send an empty
        ' context name.
        Dim ContextNeName As String = String.Empty
        Try

            Select Case Cred.ProtocolVersion
                Case 1
                    MyVersion = Lextm.SharpSnmpLib.VersionCode.V1
                Case 2
                    MyVersion = Lextm.SharpSnmpLib.VersionCode.V2
                Case 3
                    MyVersion = Lextm.SharpSnmpLib.VersionCode.V3

            End Select
            Select Case Method
                Case SNMPWalkMethod.WalkDefault
                    Mode = Lextm.SharpSnmpLib.Messaging.WalkMode.Default
                Case SNMPWalkMethod.WalkWithinSubtree
                    Mode = Lextm.SharpSnmpLib.Messaging.WalkMode.WithinSubtree
            End Select
            If Cred.Port = 0 Then
                Port = 161
            Else
                Port = Cred.Port
            End If

            If System.Runtime.InteropServices.RuntimeInformation.IsOSPlatform(System.Runtime.InteropServices.OSPlatform.Windows) Then
                Console.WriteLine(DateTime.Now & " SNMP_walkV2 " & IPAddress & " Timeout: " & Timeout & " " & OID)
            Else
            End If

            Dim startObjectId As New Lextm.SharpSnmpLib.ObjectIdentifier(OID)
            ' Only V1 and V2 have branches here. A v3 credential reaching this method directly
            ' produces no request, and an empty list is saved and returned.
            If MyVersion = Lextm.SharpSnmpLib.VersionCode.V1 Then
                If Method = SNMPWalkMethod.WalkDefault Then
                    Result = Lextm.SharpSnmpLib.Messaging.Messenger.Walk(MyVersion, New Net.IPEndPoint(Net.IPAddress.Parse(IPAddress), Port), New Lextm.SharpSnmpLib.OctetString(Cred.CommunityRead), startObjectId, TempResult, Timeout, Lextm.SharpSnmpLib.Messaging.WalkMode.Default)
                Else
                    Result = Lextm.SharpSnmpLib.Messaging.Messenger.Walk(MyVersion, New Net.IPEndPoint(Net.IPAddress.Parse(IPAddress), Port), New Lextm.SharpSnmpLib.OctetString(Cred.CommunityRead), startObjectId, TempResult, Timeout, Lextm.SharpSnmpLib.Messaging.WalkMode.WithinSubtree)
                End If

            ElseIf MyVersion = Lextm.SharpSnmpLib.VersionCode.V2 Then
                If Method = SNMPWalkMethod.WalkDefault Then
                    Console.WriteLine("SNMP_WalkV2 WalkDefault")
                    ' The 10 is the max-repetitions value of each GetBulk request: the agent may
                    ' return up to 10 successive variables per round trip, and BulkWalk keeps
                    ' sending requests until the walk mode's end is reached. The two Nothing
                    ' arguments stand for no privacy provider and no discovery report, as v2c has
                    ' neither.
                    Lextm.SharpSnmpLib.Messaging.Messenger.BulkWalk(Lextm.SharpSnmpLib.VersionCode.V2, New Net.IPEndPoint(Net.IPAddress.Parse(IPAddress), Port), New Lextm.SharpSnmpLib.OctetString(Cred.CommunityRead), New Lextm.SharpSnmpLib.OctetString(If(String.IsNullOrWhiteSpace(ContextNeName), String.Empty, ContextNeName)), startObjectId, TempResult, Timeout, 10, Lextm.SharpSnmpLib.Messaging.WalkMode.Default, Nothing, Nothing)
                Else
                    Console.WriteLine("SNMP_WalkV2 WalkWithinSubtree")
                    Lextm.SharpSnmpLib.Messaging.Messenger.BulkWalk(Lextm.SharpSnmpLib.VersionCode.V2, New Net.IPEndPoint(Net.IPAddress.Parse(IPAddress), Port), New Lextm.SharpSnmpLib.OctetString(Cred.CommunityRead), New Lextm.SharpSnmpLib.OctetString(If(String.IsNullOrWhiteSpace(ContextNeName), String.Empty, ContextNeName)), startObjectId, TempResult, Timeout, 10, Lextm.SharpSnmpLib.Messaging.WalkMode.WithinSubtree, Nothing, Nothing)
                End If
            End If
            If Not IsNothing(TempResult) Then
                If TempResult.Count > 0 Then
                    For Each TempVar As Lextm.SharpSnmpLib.Variable In TempResult
                        ' Each variable becomes one SNMP_Walk_Data in the order the walk produced
                        ' them. The converter returns Nothing for a variable it cannot convert,
                        ' and that Nothing is added to the list as it is.
                        myResult.Add(ConvertVariableToSNMPWalkData(TempVar))
                    Next
                End If


                If Not IsNothing(myResult) Then
                    mddefaults.DebugEventlog.WriteEntry("SNMP_Walk ended Successfully, returned variables " & myResult.Count, EventLogEntryType.Information, 503)
                    Console.WriteLine("SNMP_Walk ended Successfully, returned variables " & myResult.Count)
                Else

                    mddefaults.DebugEventlog.WriteEntry("SNMP_Walk ended but with no variables", EventLogEntryType.Error, 501)
                    Console.WriteLine(DateTime.Now & " SNMP_Walk ended but with no variables")
                End If
                ' Every walk that gets this far is written by SaveSNMPWalk, including one with
                ' zero rows. The file sits under Startup.AgentPath and is named SNMPWalk_ followed
                ' by the current time as an OLE Automation date number.
                SaveSNMPWalk(Startup.AgentPath & "\SNMPWalk_" & Now.ToOADate.ToString, myResult)
                Return myResult
            Else
                mddefaults.DebugEventlog.WriteEntry("SNMP_Walk ended but with no variables", EventLogEntryType.Error, 501)

            End If
            Return myResult
        Catch ex As Exception
            mddefaults.DebugEventlog.WriteEntry("SNMP_Walk ended with error" & ex.Message.ToString, EventLogEntryType.Error, 501)
            Console.WriteLine("SNMP_Walk ended with error" & ex.Message.ToString)
            Return myResult
        Finally
            TempResult = Nothing
            myResult = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Walks from OID with SNMPv3 user-based security. It builds the providers from the credential
    ''' and runs a discovery request for the agent's engine parameters. It then calls
    ''' Messenger.BulkWalk with the username, an empty context, up to 10 repetitions per request,
    ''' the privacy provider and the discovery report. Rows are converted as in the v2 walk but not
    ''' saved to a file, and results are logged only to the event log.
    ''' </summary>
    Public Function SNMP_walkV3(IPAddress As String, OID As String, Cred As DeviceCredential, Timeout As Integer, Method As SNMPWalkMethod) As List(Of SNMP_Walk_Data)
        Dim myResult As New List(Of SNMP_Walk_Data)
        Dim AuthenticationProvider As Lextm.SharpSnmpLib.Security.IAuthenticationProvider
        Dim PrivacyProvider As Lextm.SharpSnmpLib.Security.IPrivacyProvider
        Dim MyVersion As Lextm.SharpSnmpLib.VersionCode
        Dim TempResult As New List(Of Lextm.SharpSnmpLib.Variable)
        Dim VarToGet As New List(Of Lextm.SharpSnmpLib.Variable)
        Dim Result As Integer
        Dim Port As Integer
        Dim endpoint As Net.IPEndPoint
        Dim reportMsg As Lextm.SharpSnmpLib.Messaging.ReportMessage
        Dim Request As Lextm.SharpSnmpLib.Messaging.GetRequestMessage
        Dim response As Lextm.SharpSnmpLib.Messaging.ISnmpMessage
        Dim Mode As Lextm.SharpSnmpLib.Messaging.WalkMode
        Dim ContextNeName As String = String.Empty

        Try
            Select Case Cred.ProtocolVersion
                Case 1
                Case 2
                Case 3
                    If System.Runtime.InteropServices.RuntimeInformation.IsOSPlatform(System.Runtime.InteropServices.OSPlatform.Windows) Then
                        Console.WriteLine(DateTime.Now & " SNMP_walkV3 " & IPAddress & " Timeout: " & Timeout & " " & OID)
                    Else
                    End If
                    MyVersion = Lextm.SharpSnmpLib.VersionCode.V3
                    Dim MyAuthLevel As Lextm.SharpSnmpLib.Levels = Lextm.SharpSnmpLib.Levels.Privacy

                    ' Uses the same exact-string selection as the v3 get. An AuthProtocol or
                    ' PrivProtocol outside these cases leaves the matching provider Nothing for
                    ' the BulkWalk below.
                    Select Case Cred.AuthProtocol
                        Case "DEFAULT"
                            AuthenticationProvider = Lextm.SharpSnmpLib.Security.DefaultAuthenticationProvider.Instance
                        Case "MD5"
                            AuthenticationProvider = New Lextm.SharpSnmpLib.Security.MD5AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(Cred.AuthPassword))
                        Case "SHA1"
                            AuthenticationProvider = New Lextm.SharpSnmpLib.Security.SHA1AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(Cred.AuthPassword))
                        Case "SHA256"
                            AuthenticationProvider = New Lextm.SharpSnmpLib.Security.SHA256AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(Cred.AuthPassword))
                        Case "SHA384"
                            AuthenticationProvider = New Lextm.SharpSnmpLib.Security.SHA384AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(Cred.AuthPassword))
                        Case "SHA512"
                            AuthenticationProvider = New Lextm.SharpSnmpLib.Security.SHA512AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(Cred.AuthPassword))
                    End Select

                    Select Case Cred.PrivProtocol
                        Case "DEFAULT"
                            'Implies no encryption
                            PrivacyProvider = If(AuthenticationProvider Is Nothing, Lextm.SharpSnmpLib.Security.DefaultPrivacyProvider.DefaultPair, New Lextm.SharpSnmpLib.Security.DefaultPrivacyProvider(AuthenticationProvider))
                        Case "DES"
                            PrivacyProvider = New Lextm.SharpSnmpLib.Security.DESPrivacyProvider(New Lextm.SharpSnmpLib.OctetString(Cred.PrivPassword), AuthenticationProvider)
                        Case "3DES"
                            PrivacyProvider = New Lextm.SharpSnmpLib.Security.TripleDESPrivacyProvider(New Lextm.SharpSnmpLib.OctetString(Cred.PrivPassword), AuthenticationProvider)
                        Case "AES"
                            PrivacyProvider = New Lextm.SharpSnmpLib.Security.AESPrivacyProvider(New Lextm.SharpSnmpLib.OctetString(Cred.PrivPassword), AuthenticationProvider)
                        Case "AES192"
                            PrivacyProvider = New Lextm.SharpSnmpLib.Security.AES192PrivacyProvider(New Lextm.SharpSnmpLib.OctetString(Cred.PrivPassword), AuthenticationProvider)
                        Case "AES256"
                            PrivacyProvider = New Lextm.SharpSnmpLib.Security.AES256PrivacyProvider(New Lextm.SharpSnmpLib.OctetString(Cred.PrivPassword), AuthenticationProvider)
                    End Select
            End Select
            Select Case Method
                Case SNMPWalkMethod.WalkDefault
                    Mode = Lextm.SharpSnmpLib.Messaging.WalkMode.Default
                Case SNMPWalkMethod.WalkWithinSubtree
                    Mode = Lextm.SharpSnmpLib.Messaging.WalkMode.WithinSubtree
            End Select
            If Cred.Port = 0 Then
                Port = 161
            Else
                Port = Cred.Port
            End If
            ' This endpoint serves both the discovery and the v3 BulkWalk, while the v1 and v2
            ' branches build their own endpoints.
            endpoint = New Net.IPEndPoint(Net.IPAddress.Parse(IPAddress), Port)
            'Security parameters discovery
            reportMsg = Lextm.SharpSnmpLib.Messaging.Messenger.GetNextDiscovery(Lextm.SharpSnmpLib.SnmpType.GetRequestPdu).GetResponse(Timeout, endpoint)
            Dim startObjectId As New Lextm.SharpSnmpLib.ObjectIdentifier(OID)
            If MyVersion = Lextm.SharpSnmpLib.VersionCode.V1 Then
                If Method = SNMPWalkMethod.WalkDefault Then
                    Result = Lextm.SharpSnmpLib.Messaging.Messenger.Walk(MyVersion, New Net.IPEndPoint(Net.IPAddress.Parse(IPAddress), Port), New Lextm.SharpSnmpLib.OctetString(Cred.CommunityRead), startObjectId, TempResult, Timeout, Lextm.SharpSnmpLib.Messaging.WalkMode.Default)
                Else
                    Result = Lextm.SharpSnmpLib.Messaging.Messenger.Walk(MyVersion, New Net.IPEndPoint(Net.IPAddress.Parse(IPAddress), Port), New Lextm.SharpSnmpLib.OctetString(Cred.CommunityRead), startObjectId, TempResult, Timeout, Lextm.SharpSnmpLib.Messaging.WalkMode.WithinSubtree)
                End If
            ElseIf MyVersion = Lextm.SharpSnmpLib.VersionCode.V2 Then
                If Method = SNMPWalkMethod.WalkDefault Then
                    Lextm.SharpSnmpLib.Messaging.Messenger.BulkWalk(Lextm.SharpSnmpLib.VersionCode.V2, New Net.IPEndPoint(Net.IPAddress.Parse(IPAddress), Port), New Lextm.SharpSnmpLib.OctetString(Cred.CommunityRead), New Lextm.SharpSnmpLib.OctetString(If(String.IsNullOrWhiteSpace(ContextNeName), String.Empty, ContextNeName)), startObjectId, TempResult, Timeout, 10, Lextm.SharpSnmpLib.Messaging.WalkMode.Default, Nothing, Nothing)
                Else
                    Lextm.SharpSnmpLib.Messaging.Messenger.BulkWalk(Lextm.SharpSnmpLib.VersionCode.V2, New Net.IPEndPoint(Net.IPAddress.Parse(IPAddress), Port), New Lextm.SharpSnmpLib.OctetString(Cred.CommunityRead), New Lextm.SharpSnmpLib.OctetString(If(String.IsNullOrWhiteSpace(ContextNeName), String.Empty, ContextNeName)), startObjectId, TempResult, Timeout, 10, Lextm.SharpSnmpLib.Messaging.WalkMode.WithinSubtree, Nothing, Nothing)
                End If
            ElseIf MyVersion = Lextm.SharpSnmpLib.VersionCode.V3 Then
                ' PrivacyProvider is the only security object passed, so the authentication chosen
                ' above reaches the requests through it. reportMsg gives the first bulk request
                ' the engine ID and time from the discovery just made.
                If Method = SNMPWalkMethod.WalkDefault Then
                    Result = Lextm.SharpSnmpLib.Messaging.Messenger.BulkWalk(Lextm.SharpSnmpLib.VersionCode.V3, endpoint, New Lextm.SharpSnmpLib.OctetString(Cred.Username), New Lextm.SharpSnmpLib.OctetString(String.Empty), startObjectId, TempResult, Timeout, 10, Lextm.SharpSnmpLib.Messaging.WalkMode.Default, PrivacyProvider, reportMsg)
                Else
                    Result = Lextm.SharpSnmpLib.Messaging.Messenger.BulkWalk(Lextm.SharpSnmpLib.VersionCode.V3, endpoint, New Lextm.SharpSnmpLib.OctetString(Cred.Username), New Lextm.SharpSnmpLib.OctetString(String.Empty), startObjectId, TempResult, Timeout, 10, Lextm.SharpSnmpLib.Messaging.WalkMode.WithinSubtree, PrivacyProvider, reportMsg)
                End If
            End If
            If Not IsNothing(TempResult) Then
                If TempResult.Count > 0 Then
                    For Each TempVar As Lextm.SharpSnmpLib.Variable In TempResult
                        myResult.Add(ConvertVariableToSNMPWalkData(TempVar))
                    Next
                End If
                If Not IsNothing(myResult) Then
                    mddefaults.DebugEventlog.WriteEntry("SNMP_Walk ended Successfully, returned variables " & myResult.Count, EventLogEntryType.Information, 503)
                Else

                    mddefaults.DebugEventlog.WriteEntry("SNMP_Walk ended but with no variables", EventLogEntryType.Error, 501)

                End If
                Return myResult
            Else
                mddefaults.DebugEventlog.WriteEntry("SNMP_Walk ended but with no variables", EventLogEntryType.Error, 501)

            End If
            Return myResult
        Catch ex As Exception
            mddefaults.DebugEventlog.WriteEntry("SNMP_Walk ended with error" & ex.Message.ToString, EventLogEntryType.Error, 501)
            ' On an exception the list converted so far is returned. If the discovery or the walk
            ' call throws, that list is still empty.
            Return myResult
        Finally
            TempResult = Nothing

            AuthenticationProvider = Nothing
            PrivacyProvider = Nothing
            endpoint = Nothing
            reportMsg = Nothing
            Request = Nothing
            response = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gets every OID in SNMPValues with one community-based Get request, for v1 or v2c, and
    ''' converts each returned variable into SNMP_Walk_Data in the order the agent sent them.
    ''' Results are added only after Messenger.Get returns, so any failure inside the request leaves
    ''' the list empty, and the Catch logs it and returns that empty list rather than Nothing.
    ''' </summary>
    Public Function SNMPgetArray(IPAddress As String, SNMPValues As List(Of SNMP_Data_Value), Cred As DeviceCredential, Timeout As Integer) As List(Of SNMP_Walk_Data)
        Dim myVersion As Lextm.SharpSnmpLib.VersionCode
        Dim RetVal As New SNMP_Data
        Dim sw As New Stopwatch
        Dim tmpArrayList As New ArrayList
        Dim ResultList As New List(Of SNMP_Walk_Data)
        Dim VarToGet As New List(Of Lextm.SharpSnmpLib.Variable)
        Dim TempResult As New List(Of Lextm.SharpSnmpLib.Variable)
        Try
            Select Case Cred.ProtocolVersion
                Case "1"
                    myVersion = Lextm.SharpSnmpLib.VersionCode.V1
                Case "2"
                    myVersion = Lextm.SharpSnmpLib.VersionCode.V2
                Case "3"
                    myVersion = Lextm.SharpSnmpLib.VersionCode.V3
            End Select
            Dim Port As Integer
            If Cred.Port = 0 Then Port = 161 Else Port = Cred.Port
            If System.Runtime.InteropServices.RuntimeInformation.IsOSPlatform(System.Runtime.InteropServices.OSPlatform.Windows) Then
                Console.WriteLine(DateTime.Now & " SNMPgetArray " & IPAddress & " Timeout: " & Timeout)
            Else
            End If
            ' Each OID becomes a Variable without a value, which is how a Get request names the
            ' objects it wants.
            For Each SNMPValue In SNMPValues
                VarToGet.Add(New Lextm.SharpSnmpLib.Variable(New Lextm.SharpSnmpLib.ObjectIdentifier(SNMPValue.OID)))
            Next
            ' One request carries all OIDs, so the agent answers them in a single response within
            ' a single Timeout.
            TempResult = Lextm.SharpSnmpLib.Messaging.Messenger.Get(myVersion, New Net.IPEndPoint(Net.IPAddress.Parse(IPAddress), Port), New Lextm.SharpSnmpLib.OctetString(Cred.CommunityRead), VarToGet, Timeout)

            If Not IsNothing(TempResult) Then
                If TempResult.Count > 0 Then
                    For Each TempVar As Lextm.SharpSnmpLib.Variable In TempResult
                        ResultList.Add(ConvertVariableToSNMPWalkData(TempVar))
                    Next
                End If
            End If
            Return ResultList
        Catch ex As Exception
            If System.Runtime.InteropServices.RuntimeInformation.IsOSPlatform(System.Runtime.InteropServices.OSPlatform.Windows) Then
                mddefaults.DebugEventlog.WriteEntry("SNMPgetArray ended with error" & ex.Message.ToString, EventLogEntryType.Error, 501)
            Else
                Console.WriteLine(DateTime.Now & " SNMPgetArray ended with error" & ex.Message.ToString)
            End If
            Return ResultList
        Finally
            VarToGet = Nothing
            TempResult = Nothing
            ResultList = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gets every OID in SNMPValues in one SNMPv3 Get, with the same discovery and single
    ''' NotInTimeWindow retry as the one-OID v3 get, and converts each returned variable into
    ''' SNMP_Walk_Data. A non-zero error status yields an empty list. A report with no variables, or
    ''' any report other than NotInTimeWindow, yields Nothing, so callers see both forms of failure.
    ''' </summary>
    Public Function SNMPgetArrayV3(IPAddress As String, SNMPValues As List(Of SNMP_Data_Value), Cred As DeviceCredential, Timeout As Integer) As List(Of SNMP_Walk_Data)
        Dim sw As New Stopwatch
        Dim tmpArrayList As New ArrayList
        Dim ResultValue As New List(Of SNMP_Walk_Data)
        Dim VarToGet As New List(Of Lextm.SharpSnmpLib.Variable)
        Dim SNMPData As New List(Of Lextm.SharpSnmpLib.Variable)
        Dim MyVersion As Lextm.SharpSnmpLib.VersionCode
        Dim AuthenticationProvider As Lextm.SharpSnmpLib.Security.IAuthenticationProvider
        Dim PrivacyProvider As Lextm.SharpSnmpLib.Security.IPrivacyProvider
        Dim endpoint As Net.IPEndPoint
        Dim reportMsg As Lextm.SharpSnmpLib.Messaging.ReportMessage
        Dim Request As Lextm.SharpSnmpLib.Messaging.GetRequestMessage
        Dim response As Lextm.SharpSnmpLib.Messaging.ISnmpMessage
        Try
            If System.Runtime.InteropServices.RuntimeInformation.IsOSPlatform(System.Runtime.InteropServices.OSPlatform.Windows) Then
                Console.WriteLine(DateTime.Now & " SNMPgetArrayV3 " & IPAddress & " Timeout: " & Timeout)
            Else
            End If
            ' Versions 1 and 2 only set MyVersion and leave both providers Nothing, while the Get
            ' below is still built as v3. This worker is therefore meant for v3 credentials, as
            ' the dispatcher arranges.
            Select Case Cred.ProtocolVersion
                Case 1
                    MyVersion = Lextm.SharpSnmpLib.VersionCode.V1
                Case 2
                    MyVersion = Lextm.SharpSnmpLib.VersionCode.V2
                Case 3
                    MyVersion = Lextm.SharpSnmpLib.VersionCode.V3

                    Select Case Cred.AuthProtocol
                        Case "DEFAULT"
                            AuthenticationProvider = Lextm.SharpSnmpLib.Security.DefaultAuthenticationProvider.Instance
                        Case "MD5"
                            AuthenticationProvider = New Lextm.SharpSnmpLib.Security.MD5AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(Cred.AuthPassword))
                        Case "SHA1"
                            AuthenticationProvider = New Lextm.SharpSnmpLib.Security.SHA1AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(Cred.AuthPassword))
                        Case "SHA256"
                            AuthenticationProvider = New Lextm.SharpSnmpLib.Security.SHA256AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(Cred.AuthPassword))
                        Case "SHA384"
                            AuthenticationProvider = New Lextm.SharpSnmpLib.Security.SHA384AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(Cred.AuthPassword))
                        Case "SHA512"
                            AuthenticationProvider = New Lextm.SharpSnmpLib.Security.SHA512AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(Cred.AuthPassword))
                    End Select

                    Select Case Cred.PrivProtocol
                        Case "DEFAULT"
                            'Implies no encryption
                            PrivacyProvider = If(AuthenticationProvider Is Nothing, Lextm.SharpSnmpLib.Security.DefaultPrivacyProvider.DefaultPair, New Lextm.SharpSnmpLib.Security.DefaultPrivacyProvider(AuthenticationProvider))
                        Case "DES"
                            PrivacyProvider = New Lextm.SharpSnmpLib.Security.DESPrivacyProvider(New Lextm.SharpSnmpLib.OctetString(Cred.PrivPassword), AuthenticationProvider)
                        Case "3DES"
                            PrivacyProvider = New Lextm.SharpSnmpLib.Security.TripleDESPrivacyProvider(New Lextm.SharpSnmpLib.OctetString(Cred.PrivPassword), AuthenticationProvider)
                        Case "AES"
                            PrivacyProvider = New Lextm.SharpSnmpLib.Security.AESPrivacyProvider(New Lextm.SharpSnmpLib.OctetString(Cred.PrivPassword), AuthenticationProvider)
                        Case "AES192"
                            PrivacyProvider = New Lextm.SharpSnmpLib.Security.AES192PrivacyProvider(New Lextm.SharpSnmpLib.OctetString(Cred.PrivPassword), AuthenticationProvider)
                        Case "AES256"
                            PrivacyProvider = New Lextm.SharpSnmpLib.Security.AES256PrivacyProvider(New Lextm.SharpSnmpLib.OctetString(Cred.PrivPassword), AuthenticationProvider)
                    End Select


            End Select
            Dim Port As Integer
            If Cred.Port = 0 Then
                Port = 161
            Else
                Port = Cred.Port
            End If
            For Each SNMPValue In SNMPValues
                VarToGet.Add(New Lextm.SharpSnmpLib.Variable(New Lextm.SharpSnmpLib.ObjectIdentifier(SNMPValue.OID)))
            Next
            endpoint = New Net.IPEndPoint(Net.IPAddress.Parse(IPAddress), Port)
            'Security parameters discovery
            reportMsg = Lextm.SharpSnmpLib.Messaging.Messenger.GetNextDiscovery(Lextm.SharpSnmpLib.SnmpType.GetRequestPdu).GetResponse(Timeout, endpoint)
            ' First request, stamped with the engine values from the discovery report. The
            ' response is either the data or a Report that may call for the retry below.
            Request = New Lextm.SharpSnmpLib.Messaging.GetRequestMessage(Lextm.SharpSnmpLib.VersionCode.V3, Lextm.SharpSnmpLib.Messaging.Messenger.NextMessageId, Lextm.SharpSnmpLib.Messaging.Messenger.NextRequestId, New Lextm.SharpSnmpLib.OctetString(Cred.Username), VarToGet, PrivacyProvider, Lextm.SharpSnmpLib.Messaging.Messenger.MaxMessageSize, reportMsg)
            response = Request.GetResponse(Timeout, endpoint)

            If TypeOf response Is Lextm.SharpSnmpLib.Messaging.ReportMessage Then
                ' check whether it is UnknownEngineID
                If response.Pdu.Variables.Count = 0 Then
                    Console.WriteLine("wrong report message received")
                    Return Nothing
                End If

                Dim id As Lextm.SharpSnmpLib.ObjectIdentifier = response.Pdu.Variables(0).Id

                If id <> Lextm.SharpSnmpLib.Messaging.Messenger.NotInTimeWindow Then
                    Dim ErrorText As String = Lextm.SharpSnmpLib.Messaging.Messenger.GetErrorMessage(id)
                    Console.WriteLine(ErrorText)
                    Return Nothing
                End If
                ' As in the one-OID get, the retry uses the Report as its time source. It sends
                ' the username, or an empty string when the username is blank, as the context
                ' name.
                Request = New Lextm.SharpSnmpLib.Messaging.GetRequestMessage(Lextm.SharpSnmpLib.VersionCode.V3, Lextm.SharpSnmpLib.Messaging.Messenger.NextMessageId, Lextm.SharpSnmpLib.Messaging.Messenger.NextRequestId, New Lextm.SharpSnmpLib.OctetString(Cred.Username), New Lextm.SharpSnmpLib.OctetString(If(String.IsNullOrWhiteSpace(Cred.Username), String.Empty, Cred.Username)), VarToGet, PrivacyProvider, Lextm.SharpSnmpLib.Messaging.Messenger.MaxMessageSize, response)
                response = Request.GetResponse(Timeout, endpoint)
            ElseIf response.Pdu.ErrorStatus.ToInt32() <> 0 Then
                Return ResultValue
            End If

            If Not IsNothing(response.Pdu.Variables) Then
                If response.Pdu.Variables.Count > 0 Then
                    For Each TempVar In response.Pdu.Variables
                        ResultValue.Add(ConvertVariableToSNMPWalkData(TempVar))
                    Next
                Else
                    Return ResultValue
                End If
            Else
                Return ResultValue
            End If

            Return ResultValue
        Catch ex As Exception
            If System.Runtime.InteropServices.RuntimeInformation.IsOSPlatform(System.Runtime.InteropServices.OSPlatform.Windows) Then
                mddefaults.DebugEventlog.WriteEntry("SNMPgetArrayV3 ended with error" & ex.Message.ToString, EventLogEntryType.Error, 501)
            Else
                Console.WriteLine(DateTime.Now & " SNMPgetArrayV3 ended with error" & ex.Message.ToString)
            End If
            Return ResultValue
        Finally
            VarToGet = Nothing
            SNMPData = Nothing
            ResultValue = Nothing

            endpoint = Nothing
            reportMsg = Nothing
            Request = Nothing
            response = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Write SNMP Error returned from the device to the event log
    ''' </summary>
    ''' <param name="SubRoutine"></param>
    ''' <param name="Message"></param>
    ''' <remarks></remarks>
    Private Sub CatchError(ByVal SubRoutine As String, ByVal Message As String)
        ' Writes the routine name and message as one error entry. If that write throws, a second
        ' entry with the exception text is attempted, and if that one throws too, the exception
        ' leaves this method.
        Try
            mddefaults.DebugEventlog.WriteEntry(SubRoutine & " " & Message, EventLogEntryType.Error, 501)
        Catch ex As Exception
            mddefaults.DebugEventlog.WriteEntry("Error in CatchError " & ex.Message.ToString, EventLogEntryType.Error, 501)
        End Try
    End Sub

    ''' <summary>
    ''' Executes SNMP Walk on device IPAddress with OID and ReadCommunity and returns List of resulted values
    ''' </summary>
    ''' <param name="IPAddress"></param>
    ''' <param name="OID"></param>
    ''' <param name="ReadCommunity"></param>
    ''' <param name="Version"></param>
    ''' <returns>List(Of SNMP_Walk_Data)</returns>
    ''' <remarks></remarks>
    Public Function SNMP_walk1(IPAddress As String, OID As String, ReadCommunity As String, Version As Integer, Timeout As Integer, Method As SNMPWalkMethod) As List(Of SNMP_Walk_Data)
        ' Walks with a plain read community on the fixed port 161, whatever port a credential
        ' might hold. Version 1 uses Messenger.Walk and any other version uses BulkWalk with up to
        ' 10 repetitions, both in the mode chosen from Method. Unlike the credential-based walkers
        ' it maps each variable itself. If an exception occurs it returns the rows built so far.
        Dim MyVersion As Lextm.SharpSnmpLib.VersionCode
        Dim myResult As New List(Of SNMP_Walk_Data)
        Dim TempResult As New System.Collections.Generic.List(Of Lextm.SharpSnmpLib.Variable)
        Dim VarToGet As New System.Collections.Generic.List(Of Lextm.SharpSnmpLib.Variable)
        Dim Result As Integer
        Dim Mode As Lextm.SharpSnmpLib.Messaging.WalkMode
        Try
            Select Case Version
                Case 1
                    MyVersion = Lextm.SharpSnmpLib.VersionCode.V1
                Case 2
                    MyVersion = Lextm.SharpSnmpLib.VersionCode.V2
                Case 3
                    MyVersion = Lextm.SharpSnmpLib.VersionCode.V3

            End Select
            Select Case Method
                Case SNMPWalkMethod.WalkDefault
                    Mode = Lextm.SharpSnmpLib.Messaging.WalkMode.Default
                Case SNMPWalkMethod.WalkWithinSubtree
                    Mode = Lextm.SharpSnmpLib.Messaging.WalkMode.WithinSubtree
            End Select

            Dim startObjectId As New Lextm.SharpSnmpLib.ObjectIdentifier(OID)
            If MyVersion = Lextm.SharpSnmpLib.VersionCode.V1 Then
                Result = Lextm.SharpSnmpLib.Messaging.Messenger.Walk(MyVersion, New Net.IPEndPoint(Net.IPAddress.Parse(IPAddress), 161), New Lextm.SharpSnmpLib.OctetString(ReadCommunity), startObjectId, TempResult, Timeout, Mode)
            Else
                ' This BulkWalk overload takes no context name and gets Nothing for privacy and
                ' report, so no v3 security is applied even when Version is 3.
                Result = Lextm.SharpSnmpLib.Messaging.Messenger.BulkWalk(MyVersion, New Net.IPEndPoint(Net.IPAddress.Parse(IPAddress), 161), New Lextm.SharpSnmpLib.OctetString(ReadCommunity), startObjectId, TempResult, Timeout, 10, Mode, Nothing, Nothing)
            End If
            If Not IsNothing(TempResult) Then
                For Each TempVar As Lextm.SharpSnmpLib.Variable In TempResult
                    Dim walkdata As New SNMP_Walk_Data
                    Select Case TempVar.Data.TypeCode
                        Case Lextm.SharpSnmpLib.SnmpType.Counter32
                            walkdata.DataType = "Counter32"
                        Case Lextm.SharpSnmpLib.SnmpType.Counter64
                            walkdata.DataType = "Counter64"
                        Case Lextm.SharpSnmpLib.SnmpType.OctetString
                            walkdata.DataType = "OctetString"
                        Case Lextm.SharpSnmpLib.SnmpType.Gauge32
                            walkdata.DataType = "Gauge32"
                        Case Lextm.SharpSnmpLib.SnmpType.Integer32
                            walkdata.DataType = "Integer"
                        Case Lextm.SharpSnmpLib.SnmpType.IPAddress
                            walkdata.DataType = "IPAddress"
                        Case Lextm.SharpSnmpLib.SnmpType.TimeTicks
                            walkdata.DataType = "TimeTicks"
                        Case Lextm.SharpSnmpLib.SnmpType.NetAddress
                            walkdata.DataType = "NetAddress"
                        Case Lextm.SharpSnmpLib.SnmpType.ObjectIdentifier
                            walkdata.DataType = "ObjectIdentifier"
                        Case Lextm.SharpSnmpLib.SnmpType.Unknown
                            walkdata.DataType = "Unknown"
                        Case Lextm.SharpSnmpLib.SnmpType.NoSuchInstance
                            walkdata.DataType = "NoSuchInstance"
                        Case Lextm.SharpSnmpLib.SnmpType.NoSuchObject
                            walkdata.DataType = "NoSuchObject"
                    End Select

                    walkdata.OID = TempVar.Id.ToString
                    walkdata.Value = TempVar.Data.ToString
                    ' Raw holds the OctetString's bytes as received from GetRaw. Values of other
                    ' types leave Raw at its default, unlike ConvertVariableToSNMPWalkData, which
                    ' fills Raw for every type.
                    If TempVar.Data.TypeCode = Lextm.SharpSnmpLib.SnmpType.OctetString Then
                        Dim tmpOctet As Lextm.SharpSnmpLib.OctetString = TempVar.Data
                        walkdata.Raw = tmpOctet.GetRaw
                    End If
                    ' TimeTicks overwrite the text set just above with the plain unsigned count,
                    ' for example 6000 for one minute of hundredths of a second.
                    If TempVar.Data.TypeCode = Lextm.SharpSnmpLib.SnmpType.TimeTicks Then
                        Dim tmpTimeTicks As Lextm.SharpSnmpLib.TimeTicks = TempVar.Data
                        Dim tmpValue As UInt32 = tmpTimeTicks.ToUInt32
                        walkdata.Value = tmpValue.ToString
                    End If
                    myResult.Add(walkdata)
                Next
                Return myResult
            Else
            End If

        Catch ex As Exception
            Return myResult
        End Try
    End Function

    ''' <summary>
    ''' Routes a set by protocol: 1 and 2 share the community-based worker and 3 goes to the v3
    ''' worker. Any other value is rejected with Status False and a fixed message, without
    ''' contacting the device.
    ''' </summary>
    Public Function NetworkAgentSNMPset(IPAddress As String, SNMPValues As List(Of SNMP_Data_Value), Cred As DeviceCredential, Timeout As Integer) As SNMP_Data Implements IXRAVIO.Evtelin.Agent.Contracts.ICallBackEvtelinNetworkAgent.NetworkAgentSNMPset
        Dim Return_Value As New SNMP_Data
        Try
            Select Case Cred.ProtocolVersion
                Case 1
                    Return NetworkAgentSNMPSet_SNMPv2(IPAddress, SNMPValues, Cred, Timeout)
                Case 2
                    Return NetworkAgentSNMPSet_SNMPv2(IPAddress, SNMPValues, Cred, Timeout)
                Case 3
                    Return NetworkAgentSNMPSet_SNMPv3(IPAddress, SNMPValues, Cred, Timeout)
                Case Else
                    Return_Value.Status = False
                    Return_Value.StatusText = "Error in NetworkAgentSNMPSet, No known protocolversion chosen"
                    Return Return_Value
            End Select

        Catch ex As Exception
            Return_Value.Status = False
            Return_Value.StatusText = "Error in NetworkAgentSNMPSet " & ex.Message
            Return Return_Value
        End Try
    End Function



    ''' <summary>
    ''' Writes all entries of SNMPValues in one Set request using CommunityWrite. A Nothing list is
    ''' rejected before any network traffic. Each entry becomes a typed Variable through
    ''' ConvertSNMPValueDataToLextmVar, and success here means only that Messenger.Set returned
    ''' without an exception.
    ''' </summary>
    Public Function NetworkAgentSNMPSet_SNMPv2(IPAddress As String, SNMPValues As List(Of SNMP_Data_Value), Cred As DeviceCredential, Timeout As Integer) As SNMP_Data
        Dim Return_Value As New SNMP_Data
        Dim MyVersion As Lextm.SharpSnmpLib.VersionCode
        Dim VarToGet As New List(Of Lextm.SharpSnmpLib.Variable)
        Dim Endpoint As Net.IPEndPoint
        Dim Port As Integer
        Try
            'Check if the values is nothing, return error in that case
            If SNMPValues Is Nothing Then
                Return_Value.Status = False
                Return_Value.StatusText = "SNMPSet_SNMPv2 - No Values applied"
                Return Return_Value
            End If
            Select Case Cred.ProtocolVersion
                Case 1
                    MyVersion = Lextm.SharpSnmpLib.VersionCode.V1
                Case 2
                    MyVersion = Lextm.SharpSnmpLib.VersionCode.V2
                Case 3
                    MyVersion = Lextm.SharpSnmpLib.VersionCode.V3
            End Select
            ' Any value that is not positive, negative included, falls back to 161. This differs
            ' from the other workers, which fall back only for 0.
            If Cred.Port > 0 Then
                Port = Cred.Port
            Else
                Port = 161
            End If
            Console.WriteLine(DateTime.Now & " NetworkAgentSNMPSet_SNMPv2 " & IPAddress & " Timeout: " & Timeout & " " & SNMPValues.Item(0).Value.ToString)
            ' Every entry in SNMPValues goes into the one Set request, in list order. An empty
            ' list throws at Item(0) above and is reported through the Catch.
            VarToGet.AddRange(SNMPValues.Select(Function(v) ConvertSNMPValueDataToLextmVar(v)))
            Endpoint = New Net.IPEndPoint(Net.IPAddress.Parse(IPAddress), Port)
            ' The variables returned by Set are discarded. Any exception from the call, such as a
            ' timeout, becomes Status False with its message as StatusText.
            Lextm.SharpSnmpLib.Messaging.Messenger.[Set](MyVersion, Endpoint, New Lextm.SharpSnmpLib.OctetString(Cred.CommunityWrite), VarToGet, Timeout)
            Return_Value.Status = True
            Return_Value.StatusText = "SNMPSet OK"
            Return Return_Value
        Catch ex As Exception
            Return_Value.Status = False
            Return_Value.StatusText = ex.Message.ToString()
            Return Return_Value
        Finally
            VarToGet = Nothing
            Endpoint = Nothing
            Port = 0
            MyVersion = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets each value with a separate SNMPSet call on an SNMP_Info object, in list order.
    ''' Return_Value is overwritten each time, so only the last call's result is returned. An
    ''' exception stops the loop, leaves the sets already done in place on the device, and comes
    ''' back as Status False with its message.
    ''' </summary>
    Public Function NetworkAgentSNMPSet_SNMPv2Old(IPAddress As String, SNMPValues As List(Of SNMP_Data_Value), Cred As DeviceCredential, Timeout As Integer) As SNMP_Data
        Dim Return_Value As New SNMP_Data
        Dim SNMPDevice As New LanroZo.SNMP_Info
        Try
            For Each OIDVal In SNMPValues
                Return_Value = SNMPDevice.SNMPSet(IPAddress, Cred.CommunityWrite, Cred.ProtocolVersion, OIDVal.OID, OIDVal.Value, OIDVal.Datatype)
            Next
            Return Return_Value
        Catch ex As Exception
            Return_Value.Status = False
            Return_Value.StatusText = ex.Message
            Return Return_Value
        Finally
            SNMPDevice = Nothing

        End Try
    End Function

    ''' <summary>
    ''' SNMPv3 Set of all entries in SNMPValues in one request, in the same sequence as the v3 get.
    ''' It builds providers from the credential strings, runs discovery, sends a first Set, and
    ''' retries once when the agent reports NotInTimeWindow. Error statuses are turned into readable
    ''' text through LextmErrorStatusToString. The success path returns the first echoed variable.
    ''' </summary>
    Public Function NetworkAgentSNMPSet_SNMPv3(IPAddress As String, SNMPValues As List(Of SNMP_Data_Value), Cred As DeviceCredential, Timeout As Integer) As SNMP_Data
        Dim sw As New Stopwatch
        Dim ResultValue As New ArrayList
        Dim RetVal As New SNMP_Data
        Dim VarToSet As New List(Of Lextm.SharpSnmpLib.Variable)
        Dim MyVersion As Lextm.SharpSnmpLib.VersionCode
        Dim AuthenticationProvider As Lextm.SharpSnmpLib.Security.IAuthenticationProvider
        Dim PrivacyProvider As Lextm.SharpSnmpLib.Security.IPrivacyProvider
        Dim Port As Integer
        Dim endpoint As Net.IPEndPoint
        Dim reportMsg As Lextm.SharpSnmpLib.Messaging.ReportMessage
        Dim Request As Lextm.SharpSnmpLib.Messaging.SetRequestMessage
        Dim response As Lextm.SharpSnmpLib.Messaging.ISnmpMessage

        Try
            ' A Nothing list is rejected with Status False before any provider is built or packet
            ' sent.
            If SNMPValues Is Nothing Then
                RetVal.Status = False
                RetVal.StatusText = "NetworkAgentSNMPSet_SNMPv3 - No Values applied"
                Return RetVal
            End If
            Console.WriteLine(DateTime.Now & " NetworkAgentSNMPSet_SNMPv2 " & IPAddress & " Timeout: " & Timeout & " " & SNMPValues.Item(0).Value.ToString)
            Select Case Cred.ProtocolVersion
                Case 1

                Case 2
                Case 3

                    MyVersion = Lextm.SharpSnmpLib.VersionCode.V3
                    Dim MyAuthLevel As Lextm.SharpSnmpLib.Levels = Lextm.SharpSnmpLib.Levels.Privacy

                    Select Case Cred.AuthProtocol
                        Case "DEFAULT"
                            AuthenticationProvider = Lextm.SharpSnmpLib.Security.DefaultAuthenticationProvider.Instance
                        Case "MD5"
                            AuthenticationProvider = New Lextm.SharpSnmpLib.Security.MD5AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(Cred.AuthPassword))
                        Case "SHA1"
                            AuthenticationProvider = New Lextm.SharpSnmpLib.Security.SHA1AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(Cred.AuthPassword))
                        Case "SHA256"
                            AuthenticationProvider = New Lextm.SharpSnmpLib.Security.SHA256AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(Cred.AuthPassword))
                        Case "SHA384"
                            AuthenticationProvider = New Lextm.SharpSnmpLib.Security.SHA384AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(Cred.AuthPassword))
                        Case "SHA512"
                            AuthenticationProvider = New Lextm.SharpSnmpLib.Security.SHA512AuthenticationProvider(New Lextm.SharpSnmpLib.OctetString(Cred.AuthPassword))
                    End Select

                    Select Case Cred.PrivProtocol
                        Case "DEFAULT"
                            'Implies no encryption
                            PrivacyProvider = If(AuthenticationProvider Is Nothing, Lextm.SharpSnmpLib.Security.DefaultPrivacyProvider.DefaultPair, New Lextm.SharpSnmpLib.Security.DefaultPrivacyProvider(AuthenticationProvider))
                        Case "DES"
                            PrivacyProvider = New Lextm.SharpSnmpLib.Security.DESPrivacyProvider(New Lextm.SharpSnmpLib.OctetString(Cred.PrivPassword), AuthenticationProvider)
                        Case "3DES"
                            PrivacyProvider = New Lextm.SharpSnmpLib.Security.TripleDESPrivacyProvider(New Lextm.SharpSnmpLib.OctetString(Cred.PrivPassword), AuthenticationProvider)
                        Case "AES"
                            PrivacyProvider = New Lextm.SharpSnmpLib.Security.AESPrivacyProvider(New Lextm.SharpSnmpLib.OctetString(Cred.PrivPassword), AuthenticationProvider)
                        Case "AES192"
                            PrivacyProvider = New Lextm.SharpSnmpLib.Security.AES192PrivacyProvider(New Lextm.SharpSnmpLib.OctetString(Cred.PrivPassword), AuthenticationProvider)
                        Case "AES256"
                            PrivacyProvider = New Lextm.SharpSnmpLib.Security.AES256PrivacyProvider(New Lextm.SharpSnmpLib.OctetString(Cred.PrivPassword), AuthenticationProvider)
                    End Select
            End Select

            If Cred.Port = 0 Then
                Port = 161
            Else
                Port = Cred.Port
            End If
            ' As in the v2 set, every entry in SNMPValues goes into the one Set request, in list
            ' order. An empty list throws at Item(0) above and is reported through the Catch.
            VarToSet.AddRange(SNMPValues.Select(Function(v) ConvertSNMPValueDataToLextmVar(v)))
            endpoint = New Net.IPEndPoint(Net.IPAddress.Parse(IPAddress), Port)
            'Security parameters discovery
            reportMsg = Lextm.SharpSnmpLib.Messaging.Messenger.GetNextDiscovery(Lextm.SharpSnmpLib.SnmpType.GetRequestPdu).GetResponse(Timeout, endpoint)
            ' This first SetRequestMessage uses the overload without context name and message
            ' size, with the discovery report as its engine-time source.
            Request = New Lextm.SharpSnmpLib.Messaging.SetRequestMessage(Lextm.SharpSnmpLib.VersionCode.V3, Lextm.SharpSnmpLib.Messaging.Messenger.NextMessageId, Lextm.SharpSnmpLib.Messaging.Messenger.NextRequestId, New Lextm.SharpSnmpLib.OctetString(Cred.Username), VarToSet, PrivacyProvider, reportMsg)
            response = Request.GetResponse(Timeout, endpoint)

            If TypeOf response Is Lextm.SharpSnmpLib.Messaging.ReportMessage Then
                ' check whether it is UnknownEngineID
                If response.Pdu.Variables.Count = 0 Then
                    Console.WriteLine("wrong report message received")
                    ' A report with no variables returns Nothing rather than an SNMP_Data with
                    ' Status False, so callers of the set must handle both.
                    Return Nothing
                End If

                Dim id As Lextm.SharpSnmpLib.ObjectIdentifier = response.Pdu.Variables(0).Id

                ' As in the gets, only NotInTimeWindow leads to the single retry below. Every
                ' other report reason is returned with the library's error text.
                If id <> Lextm.SharpSnmpLib.Messaging.Messenger.NotInTimeWindow Then
                    Dim ErrorText As String = Lextm.SharpSnmpLib.Messaging.Messenger.GetErrorMessage(id)
                    Console.WriteLine(ErrorText)
                    RetVal.Status = False
                    RetVal.StatusText = "SNMPSetV3 Failed, " & ErrorText
                    Return RetVal
                End If
                Request = New Lextm.SharpSnmpLib.Messaging.SetRequestMessage(Lextm.SharpSnmpLib.VersionCode.V3, Lextm.SharpSnmpLib.Messaging.Messenger.NextMessageId, Lextm.SharpSnmpLib.Messaging.Messenger.NextRequestId, New Lextm.SharpSnmpLib.OctetString(Cred.Username), New Lextm.SharpSnmpLib.OctetString(If(String.IsNullOrWhiteSpace(Cred.Username), String.Empty, Cred.Username)), VarToSet, PrivacyProvider, Lextm.SharpSnmpLib.Messaging.Messenger.MaxMessageSize, response)
                response = Request.GetResponse(Timeout, endpoint)
            ElseIf response.Pdu.ErrorStatus.ToInt32() <> 0 Then

                Select Case response.Pdu.ErrorStatus
                    Case response.Pdu.ErrorStatus

                End Select
                ' Example: an agent answering with error status 17 gives StatusText SNMPSetV3
                ' Failed, Not Writable. The OID placed in RetVal is always the first one
                ' requested, because the response's error index is not read.
                RetVal.OID = SNMPValues.Item(0).OID
                RetVal.Status = False
                RetVal.StatusText = "SNMPSetV3 Failed, " & LextmErrorStatusToString(response.Pdu.ErrorStatus)
                Return RetVal
            End If

            If response.Pdu.Variables.Count = VarToSet.Count Then
                ' A successful set echoes the written variables; the first is returned with Status
                ' True.
                RetVal = ConvertLextmVarToSNMPData(response.Pdu.Variables(0))

                If Not IsNothing(RetVal) Then
                    Console.WriteLine("NetworkAgent_SNMPSETv3_Windows " & IPAddress & " OID " & RetVal.OID & " Value " & RetVal.Value.ToString)
                    Return RetVal
                Else
                    RetVal = New SNMP_Data
                    RetVal.OID = SNMPValues.Item(0).OID
                    RetVal.Status = False
                    RetVal.StatusText = "SNMPSetV3 Failed"
                    Return RetVal
                End If
            Else
                ' A count that differs from the number of variables sent, for example 2 echoed for
                ' 3 set, is reported as no value returned.
                RetVal.OID = SNMPValues.Item(0).OID
                RetVal.Status = False
                RetVal.StatusText = "SNMPSetV3 Failed, No SNMP Value returned"
                Return RetVal
            End If
        Catch ex As Exception
            If System.Runtime.InteropServices.RuntimeInformation.IsOSPlatform(System.Runtime.InteropServices.OSPlatform.Windows) Then
                mddefaults.DebugEventlog.WriteEntry("NetworkAgent_SNMPSETv3 ended with error" & ex.Message.ToString, EventLogEntryType.Error, 501)
            Else
                Console.WriteLine(DateTime.Now & " NetworkAgent_SNMPSETv3 ended with error" & ex.Message.ToString)
            End If
            Return RetVal
        Finally
            AuthenticationProvider = Nothing
            PrivacyProvider = Nothing
            endpoint = Nothing
            Request = Nothing
            response = Nothing
            reportMsg = Nothing
            VarToSet = Nothing
            RetVal = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns current NetworkAgentConfiguration for this NetworkAgent as Object
    ''' </summary>
    ''' <returns>NetworkAgentConfigurationClass</returns>
    ''' <remarks></remarks>
    Function NetworkAgentGetNetworkAgentConfiguration() As NetworkAgentConfigurationClass Implements IXRAVIO.Evtelin.Agent.Contracts.ICallBackEvtelinNetworkAgent.NetworkAgentGetNetworkAgentConfiguration
        ' Returns the configuration object held in mddefaults.AgentConfiguration, the same object
        ' the syslog binding methods below change and save.
        Try
            Return mddefaults.AgentConfiguration
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Stores the new ID in the shared configuration and saves it. Return Nothing in a Boolean
    ''' function yields False, so the result is True only when the ID is not Nothing and
    ''' SaveConfiguration reports success. A Nothing ID, a failed save and an exception all give
    ''' False.
    ''' </summary>
    Public Function NetworkAgentSetNetworkAgentID(NetworkAgentID As String) As Boolean Implements IXRAVIO.Evtelin.Agent.Contracts.ICallBackEvtelinNetworkAgent.NetworkAgentSetNetworkAgentID
        Try
            If Not IsNothing(NetworkAgentID) Then
                ' The ID changes in memory before the save, so after a failed save the new ID is
                ' still in the configuration object while the method returns False.
                mddefaults.AgentConfiguration.NetworkAgentID = NetworkAgentID
                If SaveConfiguration() Then
                    Return True
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Return Nothing
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Ping an IPAddress with Timeout and Retries
    ''' </summary>
    ''' <param name="IPAddress"></param>
    ''' <returns>SNMP_Data</returns>
    ''' <remarks></remarks>
    Public Function NetworkAgentAvailabilityPing(IPAddress As String, Timeout As Integer, Retries As Integer) As SNMP_Data Implements IXRAVIO.Evtelin.Agent.Contracts.ICallBackEvtelinNetworkAgent.NetworkAgentAvailabilityPing
        ' Pings through PingReachability with the given Timeout and a fixed 128 as third argument.
        ' An exception yields Nothing instead of an SNMP_Data.
        Try
            Return PingReachability(IPAddress, Timeout, 128)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Forwards the options unchanged to PingWithOptions. When callers omit them, TTL is 128,
    ''' fragmentation is allowed and MTUSize is 0.
    ''' </summary>
    Public Function NetworkAgentPingWithOptions(IPAddress As String, Timeout As Integer, Optional TTL As Integer = 128, Optional DontFragment As Boolean = False, Optional MTUSize As Integer = 0) As PingReplyStatus Implements IXRAVIO.Evtelin.Agent.Contracts.ICallBackEvtelinNetworkAgent.NetworkAgentPingWithOptions
        Try
            Return PingWithOptions(IPAddress, Timeout, TTL, DontFragment, MTUSize)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reverse lookup through GetDNSNAme. A failure gives an empty string instead of an exception.
    ''' </summary>
    Public Function NetworkAgentGetDNSName(IPAddress As String) As String Implements IXRAVIO.Evtelin.Agent.Contracts.ICallBackEvtelinNetworkAgent.NetworkAgentGetDNSName
        Try
            Return GetDNSNAme(IPAddress)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Forward lookup through GetIPaddressFromDNS. A failure gives an empty string, so callers must
    ''' test for it before parsing the result as an address.
    ''' </summary>
    Public Function NetworkAgentGetIPaddressFromDNS(DNSName As String) As String Implements IXRAVIO.Evtelin.Agent.Contracts.ICallBackEvtelinNetworkAgent.NetworkAgentGetIPaddressFromDNS
        Try
            Return GetIPaddressFromDNS(DNSName)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' ARP-based reachability check through NetworkFunctions.PingArp. An exception yields Nothing.
    ''' </summary>
    Public Function NetworkAgentPingArp(IPAddress As String) As PingReplyStatus Implements IXRAVIO.Evtelin.Agent.Contracts.ICallBackEvtelinNetworkAgent.NetworkAgentPingArp
        Try
            Return NetworkFunctions.PingArp(IPAddress)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' ICMP reachability check through NetworkFunctions.PingDevice with the given Timeout. An
    ''' exception yields Nothing.
    ''' </summary>
    Public Function NetworkAgentPing(IPAddress As String, Timeout As Integer) As PingReplyStatus Implements IXRAVIO.Evtelin.Agent.Contracts.ICallBackEvtelinNetworkAgent.NetworkAgentPing
        Try
            Return NetworkFunctions.PingDevice(IPAddress, Timeout)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the query through LDAP.LDAPQuery, passing BaseDN before Query, which is the reverse of
    ''' this method's own parameter order, and 500 as the last argument. Any failure returns
    ''' Nothing.
    ''' </summary>
    Public Function NetworkAgentLdapQuery(ByVal Hostname As String, ByVal Timeout As Integer, ByVal Cred As DeviceCredential, Optional ByVal Query As String = "", Optional ByVal BaseDN As String = "", Optional ByVal PropertiesToLoad As List(Of String) = Nothing) As LDAPResults Implements IXRAVIO.Evtelin.Agent.Contracts.ICallBackEvtelinNetworkAgent.NetworkAgentLdapQuery
        Dim Username As String = ""
        Dim Password As String = ""
        Try
            Return LDAP.LDAPQuery(Hostname, Cred, Timeout, BaseDN, Query, PropertiesToLoad, 500)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Shuts down the agent's WCF channel factory. Close is tried first for an orderly shutdown,
    ''' and if it throws, Abort tears the factory down at once. A factory in any state other than
    ''' Opened is left as it is.
    ''' </summary>
    Public Sub NetworkAgentDisconnect() Implements IXRAVIO.Evtelin.Agent.Contracts.ICallBackEvtelinNetworkAgent.NetworkAgentDisconnect
        Try
            If wcfNetworkAgentClient.factory.State = ServiceModel.CommunicationState.Opened Then
                Try
                    wcfNetworkAgentClient.factory.Close()

                Catch ex As Exception
                    wcfNetworkAgentClient.factory.Abort()
                End Try
            End If


        Catch ex As Exception
            wcfNetworkAgentClient.factory.Abort()
        End Try
    End Sub

    ''' <summary>
    ''' Runs a WMI query on a remote host with the given credential and returns the rows as a
    ''' DataSet.
    ''' </summary>
    Public Function NetworkAgentWMIQuery(IPAddress As String, Credential As DeviceCredential, WMIQuery As String) As DataSet Implements IXRAVIO.Evtelin.Agent.Contracts.ICallBackEvtelinNetworkAgent.NetworkAgentWMIQuery
        Dim wmib As NSWMI.WMIClass
        Dim RetValue As New DataSet
        Try
            wmib = New NSWMI.WMIClass(Credential, IPAddress, False)

            If Not IsNothing(wmib) Then
                ' When the connection is not established, the empty DataSet created at the top is
                ' returned. Callers therefore cannot tell a failed connection from a query with no
                ' rows, and errors also return that DataSet.
                If wmib.IsConnected Then
                    RetValue = wmib.WMIQuery(WMIQuery)
                    Return RetValue
                End If

                Return RetValue
            Else
                Return RetValue
            End If
        Catch ex As Exception
            Return RetValue
        Finally
            wmib = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Turns one SharpSnmpLib Variable into SNMP_Walk_Data. DataType comes from the type code,
    ''' Value is text or the unsigned count for TimeTicks, OID is dotted text, and Raw holds the
    ''' value's BER content bytes. A Nothing variable reaches the end without a Return, and an
    ''' exception is logged; both give Nothing, which the callers in this class add to their lists
    ''' without checking.
    ''' </summary>
    Public Function ConvertVariableToSNMPWalkData(ByVal Var As Lextm.SharpSnmpLib.Variable) As SNMP_Walk_Data
        Dim walkdata As New SNMP_Walk_Data
        Try
            If Not IsNothing(Var) Then
                Select Case Var.Data.TypeCode
                    Case Lextm.SharpSnmpLib.SnmpType.Counter32
                        walkdata.DataType = "Counter32"
                    Case Lextm.SharpSnmpLib.SnmpType.Counter64
                        walkdata.DataType = "Counter64"
                    Case Lextm.SharpSnmpLib.SnmpType.OctetString
                        walkdata.DataType = "OctetString"
                    Case Lextm.SharpSnmpLib.SnmpType.Gauge32
                        walkdata.DataType = "Gauge32"
                    Case Lextm.SharpSnmpLib.SnmpType.Integer32
                        walkdata.DataType = "Integer"
                    Case Lextm.SharpSnmpLib.SnmpType.IPAddress
                        walkdata.DataType = "IPAddress"
                    Case Lextm.SharpSnmpLib.SnmpType.TimeTicks
                        walkdata.DataType = "TimeTicks"
                    Case Lextm.SharpSnmpLib.SnmpType.NetAddress
                        walkdata.DataType = "NetAddress"
                    Case Lextm.SharpSnmpLib.SnmpType.ObjectIdentifier
                        walkdata.DataType = "ObjectIdentifier"
                    Case Lextm.SharpSnmpLib.SnmpType.Unknown
                        walkdata.DataType = "Unknown"
                    Case Lextm.SharpSnmpLib.SnmpType.NoSuchInstance
                        walkdata.DataType = "NoSuchInstance"
                    Case Lextm.SharpSnmpLib.SnmpType.NoSuchObject
                        walkdata.DataType = "NoSuchObject"
                End Select
                If Var.Data.TypeCode = Lextm.SharpSnmpLib.SnmpType.TimeTicks Then

                    Dim tmpTimeTicks As Lextm.SharpSnmpLib.TimeTicks = Var.Data
                    walkdata.Value = tmpTimeTicks.ToUInt32
                Else
                    walkdata.Value = Var.Data.ToString
                End If
                walkdata.OID = Var.Id.ToString
                ' Raw is the value's BER encoding with tag and length stripped by SNMPDataToRaw.
                ' For an Integer32 of 5, encoded 02 01 05, Raw is the single byte 05.
                walkdata.Raw = SNMPDataToRaw(Var.Data.ToBytes)
                Return walkdata
            End If
        Catch ex As Exception
            mddefaults.DebugEventlog.WriteEntry("ConvertVariableToSNMPWalkData error" & ex.Message.ToString, EventLogEntryType.Error, 601)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same type mapping as ConvertVariableToSNMPWalkData, but it fills an SNMP_Data marked Status
    ''' True and StatusText OK, with no Raw bytes. It returns Nothing for a Nothing variable or when
    ''' conversion throws, which the v3 get and set treat as failure.
    ''' </summary>
    Public Function ConvertLextmVarToSNMPData(ByVal v As Lextm.SharpSnmpLib.Variable) As SNMP_Data
        Dim SNMPData As New SNMP_Data
        Try
            If Not IsNothing(v) Then
                Select Case v.Data.TypeCode
                    Case Lextm.SharpSnmpLib.SnmpType.Counter32
                        SNMPData.DataType = "Counter32"
                    Case Lextm.SharpSnmpLib.SnmpType.Counter64
                        SNMPData.DataType = "Counter64"
                    Case Lextm.SharpSnmpLib.SnmpType.OctetString
                        SNMPData.DataType = "OctetString"
                    Case Lextm.SharpSnmpLib.SnmpType.Gauge32
                        SNMPData.DataType = "Gauge32"
                    Case Lextm.SharpSnmpLib.SnmpType.Integer32
                        SNMPData.DataType = "Integer"
                    Case Lextm.SharpSnmpLib.SnmpType.IPAddress
                        SNMPData.DataType = "IPAddress"
                    Case Lextm.SharpSnmpLib.SnmpType.TimeTicks
                        SNMPData.DataType = "TimeTicks"
                    Case Lextm.SharpSnmpLib.SnmpType.NetAddress
                        SNMPData.DataType = "NetAddress"
                    Case Lextm.SharpSnmpLib.SnmpType.ObjectIdentifier
                        SNMPData.DataType = "ObjectIdentifier"
                    Case Lextm.SharpSnmpLib.SnmpType.Unknown
                        SNMPData.DataType = "Unknown"
                    Case Lextm.SharpSnmpLib.SnmpType.NoSuchInstance
                        SNMPData.DataType = "NoSuchInstance"
                    Case Lextm.SharpSnmpLib.SnmpType.NoSuchObject
                        SNMPData.DataType = "NoSuchObject"
                End Select
                If v.Data.TypeCode = Lextm.SharpSnmpLib.SnmpType.TimeTicks Then

                    Dim tmpTimeTicks As Lextm.SharpSnmpLib.TimeTicks = v.Data
                    SNMPData.Value = tmpTimeTicks.ToUInt32
                Else
                    SNMPData.Value = v.Data.ToString
                End If

                SNMPData.Status = True
                SNMPData.OID = v.Id.ToString
                SNMPData.StatusText = "OK"
                SNMPData.Status = True
                Return SNMPData
            End If
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds the typed Variable a Set request sends from an SNMP_Data_Value, converting Value to
    ''' the SharpSnmpLib type named by Datatype. NoSuchInstance, Unknown and NoSuchObject have no
    ''' case body, so they, any Datatype without a branch, and any conversion error all yield
    ''' Nothing.
    ''' </summary>
    Public Function ConvertSNMPValueDataToLextmVar(OIDVal As SNMP_Data_Value) As Lextm.SharpSnmpLib.Variable
        Dim tmpVar As Lextm.SharpSnmpLib.Variable
        Try
            Select Case OIDVal.Datatype
                Case SNMP_DataType.Counter32 'Counter32
                    tmpVar = New Lextm.SharpSnmpLib.Variable(New Lextm.SharpSnmpLib.ObjectIdentifier(OIDVal.OID), New Lextm.SharpSnmpLib.Counter32(OIDVal.Value))
                Case SNMP_DataType.Counter64
                    tmpVar = New Lextm.SharpSnmpLib.Variable(New Lextm.SharpSnmpLib.ObjectIdentifier(OIDVal.OID), New Lextm.SharpSnmpLib.Counter64(OIDVal.Value))
                Case SNMP_DataType.Gauge32
                    tmpVar = New Lextm.SharpSnmpLib.Variable(New Lextm.SharpSnmpLib.ObjectIdentifier(OIDVal.OID), New Lextm.SharpSnmpLib.Gauge32(OIDVal.Value))
                Case SNMP_DataType.Integer
                    tmpVar = New Lextm.SharpSnmpLib.Variable(New Lextm.SharpSnmpLib.ObjectIdentifier(OIDVal.OID), New Lextm.SharpSnmpLib.Integer32(OIDVal.Value))
                Case SNMP_DataType.IPAddress
                    tmpVar = New Lextm.SharpSnmpLib.Variable(New Lextm.SharpSnmpLib.ObjectIdentifier(OIDVal.OID), New Lextm.SharpSnmpLib.IP(OIDVal.Value.ToString))

                Case SNMP_DataType.NetAddress
                    Dim DataBytes(3) As Byte
                    Dim tmpIP() As String
                    tmpIP = Split(OIDVal.Value, ".")
                    DataBytes(0) = CType(tmpIP(0), Byte)
                    DataBytes(1) = CType(tmpIP(1), Byte)
                    DataBytes(2) = CType(tmpIP(2), Byte)
                    DataBytes(3) = CType(tmpIP(3), Byte)

                    tmpVar = New Lextm.SharpSnmpLib.Variable(New Lextm.SharpSnmpLib.ObjectIdentifier(OIDVal.OID), New Lextm.SharpSnmpLib.OctetString(DataBytes))
                Case SNMP_DataType.NoSuchInstance
                Case SNMP_DataType.ObjectIdentifier
                    tmpVar = New Lextm.SharpSnmpLib.Variable(New Lextm.SharpSnmpLib.ObjectIdentifier(OIDVal.OID), New Lextm.SharpSnmpLib.ObjectIdentifier(OIDVal.Value.ToString))
                Case SNMP_DataType.OctetString
                    tmpVar = New Lextm.SharpSnmpLib.Variable(New Lextm.SharpSnmpLib.ObjectIdentifier(OIDVal.OID), New Lextm.SharpSnmpLib.OctetString(OIDVal.Value.ToString))
                Case SNMP_DataType.TimeTicks
                    tmpVar = New Lextm.SharpSnmpLib.Variable(New Lextm.SharpSnmpLib.ObjectIdentifier(OIDVal.OID), New Lextm.SharpSnmpLib.TimeTicks(OIDVal.Value))
                Case SNMP_DataType.Unknown
                Case SNMP_DataType.NoSuchObject
            End Select
            Return tmpVar
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Strips the tag and length bytes of a BER encoding and keeps only
    ''' the content. Example: an OctetString "abc" encodes as 04 03 61 62 63 and comes back as 61 62
    ''' 63. Content of 128 bytes or more uses a multi-byte length, and those length bytes are
    ''' skipped as well.
    ''' </summary>
    Public Function SNMPDataToRaw(SNMPRawData As Byte()) As Byte()
        Dim tmpData As New List(Of Byte)
        Try
            'Did not find any other way to skip the first two positions in the snmp SNMP_Data table than to use the array and trimming away the first two values
            If Not IsNothing(SNMPRawData) Then
                ' Input of length 0 to 2 returns Nothing. A value whose encoding is only tag and
                ' length, such as an empty OctetString 04 00, therefore gives Nothing rather than
                ' an empty array.
                If SNMPRawData.Length > 2 Then
                    Dim HeaderLength As Integer = 2
                    ' A length byte with its top bit set gives, in its low seven bits, the number
                    ' of length bytes that follow. For 81 that is one extra byte and a header of
                    ' 3; for 82 it is two and a header of 4, so content starts at index 4.
                    If (SNMPRawData(1) And &H80) <> 0 Then HeaderLength = 2 + (SNMPRawData(1) And &H7F)
                    For t = HeaderLength To SNMPRawData.Length - 1
                        tmpData.Add(SNMPRawData(t))
                    Next
                    Return tmpData.ToArray
                End If
            End If
            Return Nothing

        Catch ex As Exception
            Return Nothing
        End Try
    End Function



    ''' <summary>
    ''' Builds a new list describing each running syslog listener by port, bound address, UUID and
    ''' status. If an exception occurs mid-loop, the entries built so far are returned.
    ''' </summary>
    Public Function NetworkAgentGetSyslogServerBindingsAsList() As List(Of SyslogBindingInfo)
        Dim RS As New List(Of SyslogBindingInfo)
        Try
            For Each syslog As AsyncServer In Startup.SysLogList
                Dim tmpBinding As New SyslogBindingInfo
                tmpBinding.PortBinding = syslog.SyslogPort
                tmpBinding.IPBinding = syslog.BindingAddress.ToString
                tmpBinding.UUID = syslog.UUID
                tmpBinding.State = syslog.SyslogStatus
                RS.Add(tmpBinding)
            Next
            Return RS
        Catch ex As Exception
            Return RS
        End Try
    End Function

    ''' <summary>
    ''' Adds a syslog listener for an IP and port pair that is not yet configured. It returns True
    ''' only when the new listener reaches Running, and a pair already present returns False without
    ''' changes.
    ''' </summary>
    Public Function NetworkAgentAddSyslogServerBinding(Binding As SyslogBinding) As Boolean
        Try
            ' A binding counts as a duplicate only when both IPBinding and PortBinding match, so
            ' the same IP on another port is a new binding.
            Dim BindingExists = (From b As SyslogBinding In mddefaults.AgentConfiguration.SyslogServerBinding Where b.IPBinding = Binding.IPBinding And b.PortBinding = Binding.PortBinding Select b).FirstOrDefault
            If IsNothing(BindingExists) Then
                ' The binding enters the configuration before its listener starts and leaves it
                ' again if the start fails. The Finally
                ' saves the configuration on every path, including a duplicate and a failed start.
                mddefaults.AgentConfiguration.SyslogServerBinding.Add(Binding)

                If Startup.AddAsyncServerToSyslogList(Binding) Then
                    SyncLock Startup.SysLogList
                        ' The new listener is taken as the last entry of SysLogList, inside the
                        ' lock, so this depends on AddAsyncServerToSyslogList appending it at the
                        ' end. A listener that is not Running is removed from the list again.
                        Dim Listener As AsyncServer = Startup.SysLogList.Last
                        ' Returning inside the SyncLock still releases the lock and still runs the
                        ' Finally that saves the configuration.
                        If Listener.SyslogStatus = SyslogServerStatus.Running Then Return True
                        Startup.SysLogList.Remove(Listener)
                    End SyncLock
                End If
                mddefaults.AgentConfiguration.SyslogServerBinding.Remove(Binding)
            Else
                Return False
            End If

            Return False
        Catch ex As Exception
            Return False
        Finally
            Startup.SaveConfiguration()
        End Try
    End Function

    ''' <summary>
    ''' Removes the listener with the given UUID. Configuration entries with its IP and port are
    ''' deleted, and the listener leaves SysLogList only if StopSyslogServer reports success. An
    ''' unknown UUID leaves asyncserver Nothing, the property read below throws, and False is
    ''' returned, while the Finally saves on every path.
    ''' </summary>
    Public Function NetworkAgentRemoveSyslogServerBinding(BindingUUID As String) As Boolean
        Dim BindingInfo As New SyslogBinding
        Dim asyncserver As AsyncServer

        Try
            asyncserver = (From s As AsyncServer In Startup.SysLogList Where s.UUID = BindingUUID Select s).FirstOrDefault
            ' The address and port are copied from the listener because the configuration is keyed
            ' by IP and port, not by UUID.
            BindingInfo.IPBinding = asyncserver.BindingAddress.ToString
            BindingInfo.PortBinding = asyncserver.SyslogPort
            SyncLock (mddefaults.AgentConfiguration.SyslogServerBinding)
                ' RemoveAll deletes every configuration entry with this IP and port, even if there
                ' is more than one.
                mddefaults.AgentConfiguration.SyslogServerBinding.RemoveAll(Function(b As SyslogBinding) b.IPBinding = BindingInfo.IPBinding And b.PortBinding = BindingInfo.PortBinding)
            End SyncLock

            If Not IsNothing(asyncserver) Then
                If asyncserver.StopSyslogServer Then
                    Startup.SysLogList.RemoveAll(Function(s As AsyncServer) s.UUID = BindingUUID)
                End If

            End If
            ' True is returned once the configuration entries are gone, whether or not the
            ' listener stopped and left SysLogList.
            Return True
        Catch ex As Exception
            Return False
        Finally
            Startup.SaveConfiguration()
        End Try
    End Function

    ''' <summary>
    ''' Stops a listener by UUID but keeps it in SysLogList and in the configuration, so
    ''' NetworkAgentStartSyslogServerBinding can start it again. An unknown UUID returns False, and
    ''' nothing is saved.
    ''' </summary>
    Public Function NetworkAgentStopSyslogServerBinding(SyslogUUID As String) As Boolean
        Try
            Dim syslogserver = (From s As AsyncServer In Startup.SysLogList Where s.UUID = SyslogUUID Select s).FirstOrDefault
            If Not IsNothing(syslogserver) Then
                Return syslogserver.StopSyslogServer
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Starts a listener already present in SysLogList, found by UUID, and returns its Start
    ''' result. An unknown UUID returns False, and nothing is saved.
    ''' </summary>
    Public Function NetworkAgentStartSyslogServerBinding(SyslogUUID As String) As Boolean
        Try
            Dim syslogserver = (From s As AsyncServer In Startup.SysLogList Where s.UUID = SyslogUUID Select s).FirstOrDefault
            If Not IsNothing(syslogserver) Then
                Return syslogserver.Start
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds a log route. Routes are keyed by IPAddress, so a second configuration for an address
    ''' already present is refused with False. The check and the add happen under one lock on
    ''' LogConfList, so two calls of this method cannot both pass the check for the same address.
    ''' </summary>
    Public Function NetworkAgentAddSyslogLogConfiguration(Logconf As SyslogLogConfiguration) As Boolean
        Try
            SyncLock (Startup.LogConfList)
                Dim LogRoute = (From l In Startup.LogConfList Where l.IPAddress = Logconf.IPAddress Select l).FirstOrDefault
                If IsNothing(LogRoute) Then
                    Startup.LogConfList.Add(Logconf)
                    Return True
                Else
                    Return False
                End If
            End SyncLock
        Catch ex As Exception
            Return False
        Finally
            ' The configuration is saved on every path, including a refused duplicate.
            Startup.SaveConfiguration()
        End Try
    End Function

    ''' <summary>
    ''' Removes every route whose IPAddress equals Logconf.IPAddress; no other field of Logconf is
    ''' compared. True is returned even when nothing matched, a Nothing argument returns False, and
    ''' the configuration is saved either way.
    ''' </summary>
    Public Function NetworkAgentRemoveSyslogLogConfiguration(Logconf As SyslogLogConfiguration) As Boolean
        Try
            If Not IsNothing(Logconf) Then
                SyncLock (Startup.LogConfList)
                    Startup.LogConfList.RemoveAll(Function(l As SyslogLogConfiguration) l.IPAddress = Logconf.IPAddress)
                    Return True
                End SyncLock
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        Finally
            Startup.SaveConfiguration()
        End Try
    End Function

    ''' <summary>
    ''' Returns the shared LogConfList object itself, the same list the add and remove methods lock
    ''' and change.
    ''' </summary>
    Public Function NetworkAgentGetSyslogLogConfigurationsAsList() As List(Of SyslogLogConfiguration)
        Try
            Return Startup.LogConfList
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Maps an SNMP error-status code to text. Codes 0 to 18 cover the standard SNMP error
    ''' statuses, for example 2 gives No Such Name and 17 gives Not Writable. Any other code falls
    ''' back to the Integer32's own text.
    ''' </summary>
    Public Function LextmErrorStatusToString(ErrorStatus As Lextm.SharpSnmpLib.Integer32) As String
        Try
            Select Case ErrorStatus.ToInt32
                Case 0
                    Return "No Error"
                Case 1
                    Return "Too Big"
                Case 2
                    Return "No Such Name"
                Case 3
                    Return "Bad Value"
                Case 4
                    Return "ReadOnly"
                Case 5
                    Return "Gen Error"
                Case 6
                    Return "No Access"
                Case 7
                    Return "Wrong Type"
                Case 8
                    Return "Wrong Length"
                Case 9
                    Return "Wrong Encoding"
                Case 10
                    Return "Wrong Value"
                Case 11
                    Return "No Creation"
                Case 12
                    Return "Inconsistent Value"
                Case 13
                    Return "Resource Unavailable"
                Case 14
                    Return "Commit Failed"
                Case 15
                    Return "Undo Failed"
                Case 16
                    Return "Authorization Error"
                Case 17
                    Return "Not Writable"
                Case 18
                    Return "Inconsistent Name"
                Case Else
                    Return ErrorStatus.ToString
            End Select
        Catch ex As Exception

        End Try
    End Function

End Class
