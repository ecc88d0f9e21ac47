' Fetches SNMP table data for one device through a network agent and turns each table into a list
' of row objects. Each public get function walks one subtree with mgr.NetworkAgent_SNMPWalk and
' passes the returned rows to the matching WalkTo parser, which builds new objects from them.
' Inside a parser, one creating column adds a new object per index, and every other column finds
' that object by its index string, so the creating column must be seen before the other columns of
' the same index. An exception in a getter or a parser ends in Nothing rather than a partial list.
' Two small string helpers for width and right-padding share no state with the SNMP code.
Imports FGGeneral
Imports LanroZo

''' <summary>
''' Turns SNMP walks of a load-balancer's enterprise subtree 1.3.6.1.4.1.5951 into typed lists.
''' Every walk goes through the talritix manager, and every parser keys its rows by the OID
''' suffix that follows a fixed column prefix.
''' </summary>
Module Citrix_Netscaler
    ''' <summary>
    ''' Walks subtree 1.3.6.1.4.1.5951.4.1.2.2 and parses it with WalkTo_Citrix_ServerList. The
    ''' result is Nothing when the agent id is empty, when the walk returns Nothing, or when
    ''' anything throws. It is an empty list when the walk returns rows that match no known column.
    ''' </summary>
    Public Function getSNMP_Citrix_Netscaler_Server_NetworkAgent(ByVal NetwordAgentID As String, IPAddress As String, Cred As DeviceCredential) As List(Of Citrix_Server)
        Dim ReturnValue As List(Of Citrix_Server)
        Dim WalkData As List(Of SNMP_Walk_Data)
        Try
            ' A zero timeout counts as unset and becomes 10000. Cred.Timeout travels inside Cred
            ' and is also passed as its own argument, so the default is written into Cred first to
            ' keep the two the same.
            If Cred.Timeout = 0 Then
                Cred.Timeout = 10000
            End If
            ' With an empty or Nothing agent id no walk is made, WalkData stays Nothing, and the
            ' Else branch below returns Nothing.
            If String.IsNullOrEmpty(NetwordAgentID) = False Then
                WalkData = mgr.NetworkAgent_SNMPWalk(NetwordAgentID, IPAddress, "1.3.6.1.4.1.5951.4.1.2.2", Cred, Cred.Timeout, SNMPWalkMethod.WalkEachOID)
            End If
            ' An empty list from the walk still goes to the parser and comes back as an empty
            ' list, not Nothing.
            If IsNothing(WalkData) = False Then
                ReturnValue = WalkTo_Citrix_ServerList(WalkData)
                Return ReturnValue
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            ' This clears only the local reference; the list already handed back in ReturnValue is
            ' not affected.
            WalkData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Walks subtree 1.3.6.1.4.1.5951.4.1.2.1 and parses it with WalkTo_Citrix_ServiceList. There
    ''' is no explicit Return Nothing: when the agent id is empty, the walk yields Nothing, or an
    ''' exception is swallowed, control reaches End Function and the function returns its default,
    ''' Nothing.
    ''' </summary>
    Public Function getSNMP_Citrix_Netscaler_Service_NetworkAgent(ByVal NetwordAgentID As String, IPAddress As String, Cred As DeviceCredential) As List(Of Citrix_Service)
        Dim ReturnValue As List(Of Citrix_Service)
        Dim WalkData As List(Of SNMP_Walk_Data)
        Try
            If Cred.Timeout = 0 Then
                Cred.Timeout = 10000
            End If
            If String.IsNullOrEmpty(NetwordAgentID) = False Then
                ' The service table is walked under the same credential and timeout as the server
                ' table; only the subtree differs.
                WalkData = mgr.NetworkAgent_SNMPWalk(NetwordAgentID, IPAddress, "1.3.6.1.4.1.5951.4.1.2.1", Cred, Cred.Timeout, SNMPWalkMethod.WalkEachOID)
            End If
            If IsNothing(WalkData) = False Then
                ReturnValue = WalkTo_Citrix_ServiceList(WalkData)
                Return ReturnValue
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Walks subtree 1.3.6.1.4.1.5951.4.1.2.7 and parses it with WalkTo_Citrix_ServiceGroupList. It
    ''' uses the same timeout default and returns Nothing in the same cases as the service getter.
    ''' </summary>
    Public Function getSNMP_Citrix_Netscaler_ServiceGroup_NetworkAgent(ByVal NetwordAgentID As String, IPAddress As String, Cred As DeviceCredential) As List(Of Citrix_ServiceGroup)
        Dim ReturnValue As List(Of Citrix_ServiceGroup)
        Dim WalkData As List(Of SNMP_Walk_Data)
        Try
            If Cred.Timeout = 0 Then
                Cred.Timeout = 10000
            End If
            If String.IsNullOrEmpty(NetwordAgentID) = False Then
                WalkData = mgr.NetworkAgent_SNMPWalk(NetwordAgentID, IPAddress, "1.3.6.1.4.1.5951.4.1.2.7", Cred, Cred.Timeout, SNMPWalkMethod.WalkEachOID)
            End If
            If IsNothing(WalkData) = False Then
                ReturnValue = WalkTo_Citrix_ServiceGroupList(WalkData)
                Return ReturnValue
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Walks subtree 1.3.6.1.4.1.5951.4.1.3.1 and passes the rows to
    ''' WalkTo_Citrix_vServerList. It yields Nothing on an empty agent id, on no data, or on an
    ''' exception.
    ''' </summary>
    Public Function getSNMP_Citrix_Netscaler_vService_NetworkAgent(ByVal NetwordAgentID As String, IPAddress As String, Cred As DeviceCredential) As List(Of Citrix_vServer)
        Dim ReturnValue As List(Of Citrix_vServer)
        Dim WalkData As List(Of SNMP_Walk_Data)
        Try
            If Cred.Timeout = 0 Then
                Cred.Timeout = 10000
            End If
            If String.IsNullOrEmpty(NetwordAgentID) = False Then
                WalkData = mgr.NetworkAgent_SNMPWalk(NetwordAgentID, IPAddress, "1.3.6.1.4.1.5951.4.1.3.1", Cred, Cred.Timeout, SNMPWalkMethod.WalkEachOID)
            End If
            ' WalkTo_Citrix_vServerList returns Nothing itself if any row fails to convert, so the
            ' result can be Nothing even after a successful walk.
            If IsNothing(WalkData) = False Then
                ReturnValue = WalkTo_Citrix_vServerList(WalkData)
                Return ReturnValue
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Walks subtree 1.3.6.1.4.1.5951.4.1.3.2 and parses it with WalkTo_Citrix_vServerServiceList.
    ''' It follows the same pattern and returns Nothing in the same cases as the service getter.
    ''' </summary>
    Public Function getSNMP_Citrix_Netscaler_vServerService_NetworkAgent(ByVal NetwordAgentID As String, IPAddress As String, Cred As DeviceCredential) As List(Of Citrix_vServerService)
        Dim ReturnValue As List(Of Citrix_vServerService)
        Dim WalkData As List(Of SNMP_Walk_Data)
        Try
            If Cred.Timeout = 0 Then
                Cred.Timeout = 10000
            End If
            If String.IsNullOrEmpty(NetwordAgentID) = False Then
                WalkData = mgr.NetworkAgent_SNMPWalk(NetwordAgentID, IPAddress, "1.3.6.1.4.1.5951.4.1.3.2", Cred, Cred.Timeout, SNMPWalkMethod.WalkEachOID)
            End If
            If IsNothing(WalkData) = False Then
                ReturnValue = WalkTo_Citrix_vServerServiceList(WalkData)
                Return ReturnValue
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Walks subtree 1.3.6.1.4.1.5951.4.1.3.1 and passes the rows to
    ''' WalkTo_Citrix_vServerList. It yields Nothing on an empty agent id, on no data, or on
    ''' an exception.
    ''' </summary>
    Public Function getSNMP_Citrix_Netscaler_vServer_NetworkAgent(ByVal NetwordAgentID As String, IPAddress As String, Cred As DeviceCredential) As List(Of Citrix_vServer)
        Dim ReturnValue As List(Of Citrix_vServer)
        Dim WalkData As List(Of SNMP_Walk_Data)
        Try
            If Cred.Timeout = 0 Then
                Cred.Timeout = 10000
            End If
            If String.IsNullOrEmpty(NetwordAgentID) = False Then
                ' This is the same subtree as getSNMP_Citrix_Netscaler_vService_NetworkAgent uses,
                ' so both functions build their lists from the same rows.
                WalkData = mgr.NetworkAgent_SNMPWalk(NetwordAgentID, IPAddress, "1.3.6.1.4.1.5951.4.1.3.1", Cred, Cred.Timeout, SNMPWalkMethod.WalkEachOID)
            End If
            If IsNothing(WalkData) = False Then
                ReturnValue = WalkTo_Citrix_vServerList(WalkData)
                Return ReturnValue
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Returns the length of the longest string in StringList, found in one pass that keeps a
    ''' running maximum. Example: {"ab", "abcd", "x"} gives 2, then 4, and stays at 4. An empty list
    ''' returns 0.
    ''' </summary>
    Public Function getLongestTextLengthLength(ByVal StringList As List(Of String)) As Integer
        Try
            Dim LongestLength As Integer = 0
            For Each str As String In StringList
                If str.Length > LongestLength Then
                    LongestLength = str.Length
                End If
            Next
            Return LongestLength
        Catch ex As Exception
            Return 32
        End Try
    End Function
    ''' <summary>
    ''' Right-pads StringValue with spaces up to StringLength characters by inserting the padding at
    ''' the end of the string. Example: "ab" with 5 inserts 5 - 2 = 3 spaces and returns "ab   ".
    ''' With 2 the count is 0, so the string comes back unchanged.
    ''' </summary>
    Public Function getStringByLength(ByVal StringValue As String, ByVal StringLength As Integer) As String
        Try
            Return StringValue.Insert(StringValue.Length, New String(" "c, StringLength - StringValue.Length))
        Catch ex As Exception
            Return StringValue
        End Try
    End Function
    ''' <summary>
    ''' Parses rows of the binding table under prefix 1.3.6.1.4.1.5951.4.1.3.2.1. into
    ''' Citrix_vServerService objects. Column 5 creates each object with ServiceHits. Columns 6 to
    ''' 10 and 12 fill fields on the object whose Index matches, and other columns are ignored. A
    ''' Nothing WalkData gives an empty list, while any exception gives Nothing.
    ''' </summary>
    Public Function WalkTo_Citrix_vServerServiceList(WalkData As List(Of SNMP_Walk_Data)) As List(Of Citrix_vServerService)
        Dim ReturnValue As New List(Of Citrix_vServerService)
        Try
            Dim cIndex As String
            If Not IsNothing(WalkData) Then
                For Each item In WalkData
                    ' A leading dot is dropped so the OID can match the prefixes below, which have
                    ' none. For ".1.3.6.1...", Right keeps every character but the first.
                    If item.OID.StartsWith(".") Then item.OID = Right(item.OID, item.OID.Length - 1)
                    Dim Oids As String() = Split(item.OID, ".")
                    ' Select Case True runs the first Case whose StartsWith test is True. Rows
                    ' that match no listed prefix fall through without effect.
                    Select Case True
                        ' Column 5 creates the object here, not column 1, so binding rows are
                        ' keyed by whatever index follows "…3.2.1.5.".
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.2.1.5.")      'citrix Service vService binding.1
                            Dim c As New Citrix_vServerService
                            ' Each prefix with a one-digit column is 29 characters long, so
                            ' Remove(0, 29) leaves only the row index. For example,
                            ' "1.3.6.1.4.1.5951.4.1.3.2.1.5.7" becomes "7", and that string is the
                            ' key later columns use to find this object.
                            c.Index = item.OID.Remove(0, 29)
                            ' CType converts the raw value to Long. A value that cannot be
                            ' converted throws, and the whole result becomes Nothing.
                            c.ServiceHits = CType(item.Value, Long)
                            ReturnValue.Add(c)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.2.1.6.")      'citrix Service vService binding.2 
                            cIndex = item.OID.Remove(0, 29)
                            ' Find returns the first object whose Index equals cIndex exactly. If
                            ' no column-5 row with that index came earlier, Find returns Nothing,
                            ' setting the field throws, and the Catch makes the whole function
                            ' return Nothing.
                            ReturnValue.Find(Function(p) p.Index = cIndex).PersistentHits = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.2.1.7.")       'citrix Service vService binding.7 Weight 
                            cIndex = item.OID.Remove(0, 29)
                            ' Weight is converted to Integer, while the hit counters above are
                            ' converted to Long.
                            ReturnValue.Find(Function(p) p.Index = cIndex).Weight = CType(item.Value, Integer)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.2.1.8.")      'citrix Service vService binding.8
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).ServiceName = item.Value.ToString
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.2.1.9.")      'citrix Service vService binding.9
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).ServiceFullName = item.Value.ToString
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.2.1.10.")     'citrix Service vService binding.10
                            ' Two-digit columns have a 30-character prefix, hence Remove(0, 30).
                            ' For example, "1.3.6.1.4.1.5951.4.1.3.2.1.10.7" also yields "7".
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).FullName = item.Value.ToString
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.2.1.12.")      'citrix Service vService binding.12
                            cIndex = item.OID.Remove(0, 30)
                            ' Column 11 has no Case, so its rows are skipped between columns 10
                            ' and 12.
                            ReturnValue.Find(Function(p) p.Index = cIndex).ServiceEntityType = CType(item.Value, Integer)
                    End Select

                Next
                ' The list keeps the order in which the creating column's rows arrived.
                Return ReturnValue
            Else
                Return ReturnValue
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Parses rows of the table under prefix 1.3.6.1.4.1.5951.4.1.3.1.1. into Citrix_vServer
    ''' objects. Column 1 creates each object with its Name. The listed columns from 2 to 35 fill
    ''' IPAddress, Port, state, connection counts and totals on the object found by index. Columns
    ''' with no Case, such as 6 or 9, are skipped.
    ''' </summary>
    Public Function WalkTo_Citrix_vServerList(WalkData As List(Of SNMP_Walk_Data)) As List(Of Citrix_vServer)
        Dim ReturnValue As New List(Of Citrix_vServer)
        Try
            Dim cIndex As String
            If Not IsNothing(WalkData) Then
                For Each item In WalkData
                    If item.OID.StartsWith(".") Then item.OID = Right(item.OID, item.OID.Length - 1)
                    Dim Oids As String() = Split(item.OID, ".")
                    ' Each prefix ends in a dot, so column 1's test does not catch columns 10 or
                    ' 30. "…3.1.1.1." is not a prefix of "…3.1.1.10.", so those rows reach their
                    ' own Case.
                    Select Case True
                        ' Only this column adds objects, so it must come before every other column
                        ' of the same index in the walk. A walk that lists all column-1 rows first
                        ' meets this.
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.1.1.1.")     'citrix Server, vserver
                            Dim c As New Citrix_vServer
                            c.Index = item.OID.Remove(0, 29)
                            c.Name = item.Value.ToString
                            ReturnValue.Add(c)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.1.1.2.")       'citrix Server, vserver
                            cIndex = item.OID.Remove(0, 29)
                            ' IPAddress is kept as the text form of the raw value.
                            ReturnValue.Find(Function(p) p.Index = cIndex).IPAddress = item.Value.ToString
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.1.1.3.")       'citrix Server, vserver
                            cIndex = item.OID.Remove(0, 29)
                            ' CType to Integer on the raw value. A value that does not convert
                            ' throws, and the function returns Nothing instead of the rows parsed
                            ' so far.
                            ReturnValue.Find(Function(p) p.Index = cIndex).Port = CType(item.Value, Integer)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.1.1.4.")       'citrix Server, vserver
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).Type = CType(item.Value, Integer)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.1.1.5.")       'citrix Server, vserver
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).State = CType(item.Value, Integer)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.1.1.7.")       'citrix Server, vserver
                            cIndex = item.OID.Remove(0, 29)
                            ' Connection counts and the totals below are stored as Long through
                            ' CType. A value outside the Long range throws and also ends in
                            ' Nothing.
                            ReturnValue.Find(Function(p) p.Index = cIndex).CurClntConnections = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.1.1.8.")       'citrix Server, vserver
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).CurSrvConnections = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.1.1.10.")       'citrix Server, vserver
                            ' From column 10 on, the prefix is 30 characters long. Cutting only 29
                            ' would leave a leading dot, giving ".7" instead of "7", and Find
                            ' would match nothing.
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).SurgeCount = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.1.1.30.")       'citrix Server, vserver
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalRequests = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.1.1.31.")       'citrix Server, vserver
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalRequestBytes = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.1.1.32.")       'citrix Server, vserver
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalResponses = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.1.1.33.")       'citrix Server, vserver
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalResponseBytes = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.1.1.34.")       'citrix Server, vserver
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalPktsRecvd = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.3.1.1.35.")       'citrix Server, vserver
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalPktsSent = CType(item.Value, Long)
                    End Select
                Next
                ' A walk with no matching rows returns an empty list, not Nothing.
                Return ReturnValue
            Else
                Return ReturnValue
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Parses the server table under 1.3.6.1.4.1.5951.4.1.2.2.1. into Citrix_Server objects.
    ''' Columns 1 to 8 are all one digit, so every index is cut with Remove(0, 29). Column 1 creates
    ''' the object with ServerName, and columns 2 to 8 set the address, state, delay, full name,
    ''' address type, address and traffic domain id on the object with the same index.
    ''' </summary>
    Public Function WalkTo_Citrix_ServerList(WalkData As List(Of SNMP_Walk_Data)) As List(Of Citrix_Server)
        Dim ReturnValue As New List(Of Citrix_Server)
        Try
            Dim cIndex As String
            If Not IsNothing(WalkData) Then
                For Each item In WalkData
                    ' This is the same leading-dot removal as in the other parsers. Without it no
                    ' prefix would match, and the result would be an empty list.
                    If item.OID.StartsWith(".") Then item.OID = Right(item.OID, item.OID.Length - 1)
                    Dim Oids As String() = Split(item.OID, ".")
                    Select Case True
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.2.1.1.") 'citrix server
                            Dim c As New Citrix_Server
                            ' Example: "1.3.6.1.4.1.5951.4.1.2.2.1.1.4" gives Index "4", and a
                            ' later "1.3.6.1.4.1.5951.4.1.2.2.1.3.4" sets State on that same
                            ' object.
                            c.Index = item.OID.Remove(0, 29)
                            c.ServerName = item.Value.ToString
                            ReturnValue.Add(c)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.2.1.2.") 'citrix server 
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).IPAddress = item.Value.ToString
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.2.1.3.") 'citrix server 
                            cIndex = item.OID.Remove(0, 29)
                            ' State is stored as its raw integer value, with no mapping to names
                            ' here.
                            ReturnValue.Find(Function(p) p.Index = cIndex).State = CType(item.Value, Integer)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.2.1.4.") 'citrix server 
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).ServerDelay = CType(item.Value, Integer)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.2.1.5.") 'citrix server 
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).FullName = item.Value.ToString
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.2.1.6.") 'citrix server 
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).InetAddressType = CType(item.Value, Integer)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.2.1.7.") 'citrix server 
                            cIndex = item.OID.Remove(0, 29)
                            ' CType(item.Value, String) converts the value rather than calling
                            ' ToString. For a Nothing value it gives Nothing, where ToString would
                            ' throw.
                            ReturnValue.Find(Function(p) p.Index = cIndex).InetAddress = CType(item.Value, String)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.2.1.8.") 'citrix server 
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TrafficDomainId = CType(item.Value, Integer)
                    End Select
                Next
                ' Rows outside these eight columns leave the list unchanged.
                Return ReturnValue
            Else
                Return ReturnValue
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Parses the service table under 1.3.6.1.4.1.5951.4.1.2.1.1. into Citrix_Service objects.
    ''' Column 1 creates each object with its Name. Columns 2 to 9 use the 29-character cut, and
    ''' columns 10 and 30 to 59 use the 30-character cut; each sets one field on the object found by
    ''' index. Columns 11 to 29, 46, 50 and 51 have no Case and are ignored.
    ''' </summary>
    Public Function WalkTo_Citrix_ServiceList(WalkData As List(Of SNMP_Walk_Data)) As List(Of Citrix_Service)
        Dim ReturnValue As New List(Of Citrix_Service)
        Try
            Dim cIndex As String
            If Not IsNothing(WalkData) Then
                For Each item In WalkData
                    If item.OID.StartsWith(".") Then item.OID = Right(item.OID, item.OID.Length - 1)
                    Dim Oids As String() = Split(item.OID, ".")
                    Select Case True
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.1.") 'citrix service
                            ' The OID of each creating row is written to the console as it is
                            ' parsed, one line per service.
                            Console.WriteLine(item.OID.ToString)
                            Dim c As New Citrix_Service
                            ' Example: "1.3.6.1.4.1.5951.4.1.2.1.1.1.12" gives Index "12", and
                            ' every later column row ending in ".12" updates this object.
                            c.Index = item.OID.Remove(0, 29)
                            c.Name = item.Value.ToString
                            ReturnValue.Add(c)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.2.") 'citrix service 
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).IPAddress = item.Value.ToString
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.3.") 'citrix service 
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).Port = CType(item.Value, Integer)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.4.") 'citrix service 
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).Type = CType(item.Value, Integer)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.5.") 'citrix service 
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).State = CType(item.Value, Integer)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.6.") 'citrix service 
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).MaxReqPerConn = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.7.") 'citrix service 
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).AvgTransactionTime = CType(item.Value, Integer)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.8.") 'citrix service 
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).EstablishedConn = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.9.") 'citrix service 
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).ActiveConn = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.10.") 'citrix service 
                            ' "…2.1.1.10." is 30 characters long, so Remove(0, 30) leaves the same
                            ' index string that column 1 produced for that row.
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).SurgedCount = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.30.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalRequests = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.31.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalRequestBytes = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.32.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalResponses = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.33.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalResponseBytes = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.34.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalPktsRecvd = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.35.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalPktsSent = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.36.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalSynsRecvd = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.37.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ' GslbSiteName is stored through ToString, so a Nothing value throws
                            ' and ends the parse with Nothing.
                            ReturnValue.Find(Function(p) p.Index = cIndex).GslbSiteName = item.Value.ToString
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.38.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).AvgSrvTTFB = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.39.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalJsTransatcions = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.40.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).dosQDepth = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.41.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).CurClntConnections = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.42.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).RequestRate = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.43.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).RxBytesRate = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.44.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TxBytesRate = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.45.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).SynfloodRate = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.47.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TicksSinceLastStateChange = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.48.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalClients = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.49.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalServers = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.52.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).MaxClients = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.53.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).ActiveTransactions = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.54.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).ServiceFullName = item.Value.ToString
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.55.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).InetAddressType = CType(item.Value, Integer)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.56.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).InetAddress = item.Value.ToString
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.57.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ' TdId keeps its value as text through ToString, while the numeric
                            ' columns around it go through CType.
                            ReturnValue.Find(Function(p) p.Index = cIndex).TdId = item.Value.ToString
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.58.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).GslbState = CType(item.Value, Integer)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.1.1.59.") 'citrix service 
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).CurSrvrConnections = CType(item.Value, Long)
                    End Select
                Next
                ' The list holds one object per column-1 row, in walk order.
                Return ReturnValue
            Else
                Return ReturnValue
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Parses the service group table under 1.3.6.1.4.1.5951.4.1.2.7.1. into Citrix_ServiceGroup
    ''' objects. Column 1 creates each object, and columns 2 to 28 and 31 to 37 each set one field
    ''' on the object with the same index. Columns 29 and 30 have no Case and are skipped.
    ''' </summary>
    Public Function WalkTo_Citrix_ServiceGroupList(WalkData As List(Of SNMP_Walk_Data)) As List(Of Citrix_ServiceGroup)
        Dim ReturnValue As New List(Of Citrix_ServiceGroup)
        Try
            Dim cIndex As String
            If Not IsNothing(WalkData) Then
                For Each item In WalkData
                    If item.OID.StartsWith(".") Then item.OID = Right(item.OID, item.OID.Length - 1)
                    Dim Oids As String() = Split(item.OID, ".")
                    Select Case True
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.1.") 'citrix Service Group
                            Dim c As New Citrix_ServiceGroup
                            ' Column 1 sets Name when the object is created.
                            c.Index = item.OID.Remove(0, 29)
                            c.Name = item.Value.ToString
                            ReturnValue.Add(c)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.2.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 29)
                            ' Column 2 also writes Name, so when it is walked after column 1 its
                            ' value replaces the one column 1 stored.
                            ReturnValue.Find(Function(p) p.Index = cIndex).Name = item.Value.ToString
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.3.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 29)
                            ' CType to String is used here and ToString in the other text columns;
                            ' both store the value as text.
                            ReturnValue.Find(Function(p) p.Index = cIndex).PrimaryIPAddress = CType(item.Value, String)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.4.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).PrimaryPort = CType(item.Value, Integer)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.5.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).ServiceType = CType(item.Value, Integer)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.6.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).State = CType(item.Value, Integer)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.7.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).Weight = CType(item.Value, Integer)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.8.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).MaxReqPerConn = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.9.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 29)
                            ReturnValue.Find(Function(p) p.Index = cIndex).AvgTransactionTime = CType(item.Value, Integer)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.10.") 'citrix Service Group
                            ' From column 10 on, the prefix is 30 characters long. For example,
                            ' "1.3.6.1.4.1.5951.4.1.2.7.1.10.3" gives "3", which matches the index
                            ' stored from column 1.
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).EstablishedConn = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.11.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).ActiveConn = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.12.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).SurgeCount = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.13.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalRequests = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.14.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalRequestBytes = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.15.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalResponses = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.16.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalResponseBytes = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.17.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalPktsRecvd = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.18.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalPktsSent = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.19.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalSynsRecvd = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.20.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).GslbSiteName = item.Value.ToString
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.21.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).AvgSvrTTFB = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.22.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TotalJsTransactions = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.23.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).dosQDepth = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.24.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).CurClntConnections = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.25.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).RequestRate = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.26.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).RxBytesRate = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.27.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TxBytesRate = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.28.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).SynfloodRate = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.31.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ' Column 31 follows column 28 directly, so rows of the two columns
                            ' between them set nothing.
                            ReturnValue.Find(Function(p) p.Index = cIndex).TicksSinceLastChange = CType(item.Value, Long)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.32.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).GroupFullName = item.Value.ToString
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.33.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).Fullname = item.Value.ToString
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.34.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ' The address type is stored as an Integer, while column 35 keeps the
                            ' address itself as text.
                            ReturnValue.Find(Function(p) p.Index = cIndex).PrimaryInetAddressType = CType(item.Value, Integer)
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.35.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).PrimaryInetAddress = item.Value.ToString
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.36.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).ServerName = item.Value.ToString
                        Case Is = item.OID.StartsWith("1.3.6.1.4.1.5951.4.1.2.7.1.37.") 'citrix Service Group
                            cIndex = item.OID.Remove(0, 30)
                            ReturnValue.Find(Function(p) p.Index = cIndex).TrafficDomain = item.Value.ToString
                    End Select
                Next
                ' An exception from any row, such as a missing index or a value that cannot be
                ' converted, drops the whole list, and the function returns Nothing.
                Return ReturnValue
            Else
                Return ReturnValue
            End If
        Catch ex As Exception

        End Try
    End Function

End Module
