' Stand-in for the Evtelin management server: the callback jobs it runs on a logged-on agent.
' A jobs file has one job a line: the callback operation without its "NetworkAgent" prefix, then its arguments,
' separated by blanks ("double quotes" keep blanks in one argument); # starts a comment. A "Cred" line sets
' DeviceCredential properties (Name=value) for the jobs that follow it. SNMP jobs take the timeout from the
' credential. Disconnect ends the list: it is sent after the logon has answered.
'
'   Cred ProtocolVersion=2 CommunityRead=public CommunityWrite=private Port=161 Timeout=2000
'   GetNetworkAgentVersion | getDotNetVersions | GetNetworkAgentConfiguration
'   SNMPget IP OID                    SNMPgetArray IP OID [OID...]       SNMPgetnextArray IP OID [OID...]
'   SNMPWalk IP OID [SNMPWalkMethod]  SNMPset IP OID SNMP_DataType VALUE [OID TYPE VALUE...]
'   SetNetworkAgentID ID              AvailabilityPing IP TIMEOUT RETRIES
'   Ping IP TIMEOUT                   PingWithOptions IP TIMEOUT TTL DONTFRAGMENT SIZE     PingArp IP
'   GetDNSName IP                     GetIPaddressFromDNS NAME
'   LdapQuery HOST TIMEOUT FILTER BASEDN [ATTRIBUTE,ATTRIBUTE...]   (Username/Password/Port from Cred)
'   WMIQuery IP QUERY                 Disconnect
Imports System.Data
Imports System.Reflection
Imports IXRAVIO.Evtelin.Agent.Contracts
Imports FGGeneral

Public Module AgentJobs

    Public Class AgentJob
        Public Text As String
        Public Operation As String
        Public Arguments As List(Of String)
        Public Cred As DeviceCredential
    End Class

    Public Function ParseJobs(Lines As List(Of String)) As List(Of AgentJob)
        Dim jobs As New List(Of AgentJob)
        Dim cred As New DeviceCredential
        For Each line As String In Lines
            Dim words As List(Of String) = SplitWords(line)
            If words.Count = 0 Then Continue For
            If words(0).ToLower = "cred" Then
                ' Each Cred line starts from the previous credential, so later jobs keep what earlier ones set.
                Dim newCred As DeviceCredential = CType(cred.GetType.GetMethod("MemberwiseClone", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(cred, Nothing), DeviceCredential)
                For Each setting As String In words.Skip(1)
                    Dim pos As Integer = setting.IndexOf("="c)
                    Dim prop As PropertyInfo = GetType(DeviceCredential).GetProperty(setting.Substring(0, pos), BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
                    Dim value As String = setting.Substring(pos + 1)
                    If prop.PropertyType.IsEnum Then
                        prop.SetValue(newCred, [Enum].Parse(prop.PropertyType, value, True))
                    Else
                        prop.SetValue(newCred, Convert.ChangeType(value, prop.PropertyType))
                    End If
                Next
                cred = newCred
            Else
                jobs.Add(New AgentJob With {.Text = line.Trim, .Operation = words(0).ToLower, .Arguments = words.Skip(1).ToList, .Cred = cred})
            End If
        Next
        Return jobs
    End Function

    ''' <summary>
    ''' Runs the jobs on the agent and prints each result. Returns True when the list asks for a disconnect.
    ''' </summary>
    Public Function RunJobs(Callback As ICallBackEvtelinNetworkAgent, Jobs As List(Of AgentJob)) As Boolean
        For Each job As AgentJob In Jobs
            If job.Operation = "disconnect" Then Return True
            Print("job " & job.Text)
            Try
                Print("  -> " & Describe(RunJob(Callback, job), "     "))
            Catch ex As Exception
                Print("  -> failed: " & ex.Message)
            End Try
        Next
        Return False
    End Function

    Private Function RunJob(Callback As ICallBackEvtelinNetworkAgent, Job As AgentJob) As Object
        Dim a As List(Of String) = Job.Arguments
        Dim cred As DeviceCredential = Job.Cred
        Select Case Job.Operation
            Case "getnetworkagentversion"
                Return Callback.NetworkAgentGetNetworkAgentVersion()
            Case "getdotnetversions"
                Return Callback.NetworkAgentgetDotNetVersions()
            Case "snmpget"
                Return Callback.NetworkAgentSNMPget(a(0), a(1), cred, cred.Timeout)
            Case "snmpgetarray"
                Return Callback.NetworkAgentSNMPgetArray(a(0), OIDValues(a.Skip(1), 1), cred, cred.Timeout)
            Case "snmpgetnextarray"
                Return Callback.NetworkAgentSNMPgetnextArray(a(0), OIDValues(a.Skip(1), 1), cred, cred.Timeout)
            Case "snmpwalk"
                Dim method As SNMPWalkMethod = SNMPWalkMethod.WalkWithinSubtree
                If a.Count > 2 Then method = CType([Enum].Parse(GetType(SNMPWalkMethod), a(2), True), SNMPWalkMethod)
                Return Callback.NetworkAgentSNMPWalk(a(0), a(1), cred, cred.Timeout, method)
            Case "snmpset"
                Return Callback.NetworkAgentSNMPset(a(0), OIDValues(a.Skip(1), 3), cred, cred.Timeout)
            Case "getnetworkagentconfiguration"
                Return Callback.NetworkAgentGetNetworkAgentConfiguration()
            Case "setnetworkagentid"
                Return Callback.NetworkAgentSetNetworkAgentID(a(0))
            Case "availabilityping"
                Return Callback.NetworkAgentAvailabilityPing(a(0), CInt(a(1)), CInt(a(2)))
            Case "ping"
                Return Callback.NetworkAgentPing(a(0), CInt(a(1)))
            Case "pingwithoptions"
                Return Callback.NetworkAgentPingWithOptions(a(0), CInt(a(1)), CInt(a(2)), CBool(a(3)), CInt(a(4)))
            Case "pingarp"
                Return Callback.NetworkAgentPingArp(a(0))
            Case "getdnsname"
                Return Callback.NetworkAgentGetDNSName(a(0))
            Case "getipaddressfromdns"
                Return Callback.NetworkAgentGetIPaddressFromDNS(a(0))
            Case "ldapquery"
                Dim properties As List(Of String) = Nothing
                If a.Count > 4 Then properties = a(4).Split(","c).ToList
                Return Callback.NetworkAgentLdapQuery(a(0), CInt(a(1)), cred, a(2), a(3), properties)
            Case "wmiquery"
                Return Callback.NetworkAgentWMIQuery(a(0), cred, a(1))
            Case Else
                Throw New ArgumentException("unknown operation " & Job.Operation)
        End Select
    End Function

    ''' <summary>
    ''' OIDs (Width 1) or OID/type/value triples (Width 3) as the SNMP_Data_Value list of the SNMP jobs.
    ''' </summary>
    Private Function OIDValues(Words As IEnumerable(Of String), Width As Integer) As List(Of SNMP_Data_Value)
        Dim values As New List(Of SNMP_Data_Value)
        Dim w As List(Of String) = Words.ToList
        For i As Integer = 0 To w.Count - Width Step Width
            If Width = 1 Then
                values.Add(New SNMP_Data_Value(w(i), SNMP_DataType.Integer, Nothing))
            Else
                values.Add(New SNMP_Data_Value(w(i), CType([Enum].Parse(GetType(SNMP_DataType), w(i + 1), True), SNMP_DataType), w(i + 2)))
            End If
        Next
        Return values
    End Function

    Private Function SplitWords(Line As String) As List(Of String)
        Dim words As New List(Of String)
        Dim word As New Text.StringBuilder
        Dim quoted As Boolean = False
        Dim inWord As Boolean = False
        For Each c As Char In Line.Trim
            If c = """"c Then
                quoted = Not quoted
                inWord = True
            ElseIf c = "#"c AndAlso Not quoted AndAlso Not inWord Then
                Exit For
            ElseIf Char.IsWhiteSpace(c) AndAlso Not quoted Then
                If inWord Then words.Add(word.ToString)
                word.Clear()
                inWord = False
            Else
                word.Append(c)
                inWord = True
            End If
        Next
        If inWord Then words.Add(word.ToString)
        Return words
    End Function

    ''' <summary>
    ''' A result as text: plain values as they are, lists one item a line, DataSets table by table, objects as
    ''' Property=value pairs.
    ''' </summary>
    Public Function Describe(Value As Object, Optional Indent As String = "") As String
        If Value Is Nothing Then Return "Nothing"
        Dim t As Type = Value.GetType
        If TypeOf Value Is String OrElse t.IsPrimitive OrElse t.IsEnum OrElse TypeOf Value Is Date OrElse TypeOf Value Is Decimal Then
            Return Value.ToString
        End If
        If TypeOf Value Is Byte() Then
            Dim bytes As Byte() = CType(Value, Byte())
            Return If(bytes.Length > 64, bytes.Length & " bytes", BitConverter.ToString(bytes))
        End If
        Dim text As New Text.StringBuilder
        If TypeOf Value Is DataSet Then
            Dim ds As DataSet = CType(Value, DataSet)
            text.Append("DataSet with " & ds.Tables.Count & " table(s)")
            For Each table As DataTable In ds.Tables
                text.Append(vbLf & Indent & table.TableName & ": " & table.Rows.Count & " row(s)")
                For Each row As DataRow In table.Rows
                    text.Append(vbLf & Indent & "  " & String.Join(" | ", row.ItemArray))
                Next
            Next
            Return text.ToString
        End If
        If TypeOf Value Is IEnumerable Then
            Dim items As List(Of Object) = CType(Value, IEnumerable).Cast(Of Object).ToList
            text.Append(items.Count & " item(s)")
            For Each item As Object In items
                text.Append(vbLf & Indent & "- " & Describe(item, Indent & "  "))
            Next
            Return text.ToString
        End If
        ' Plain properties on the first line, lists after it, each on lines of its own.
        Dim parts As New List(Of String)
        For Each prop As PropertyInfo In t.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
            If prop.GetIndexParameters.Length > 0 Then Continue For
            Dim propText As String = Describe(prop.GetValue(Value), Indent & "  ")
            If propText.Contains(vbLf) Then
                text.Append(vbLf & Indent & prop.Name & "=" & propText)
            Else
                parts.Add(prop.Name & "=" & propText)
            End If
        Next
        Return String.Join(" ", parts) & text.ToString
    End Function

End Module
