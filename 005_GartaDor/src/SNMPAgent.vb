' Wraps SharpSnmpLib to read and write values on network devices over SNMP and turns each returned
' Variable into the program's SNMP_Data or SNMP_Walk_Data records. Callers pass a target IP, a
' DeviceCredential supplying community strings, protocol version and port, and a timeout. The
' Linux array get and the walk send their requests through Messenger and pass every returned
' variable to ConvertVariableToSNMPWalkData, which uses SNMPDataToRaw to strip the BER header from
' the encoded value. The Windows array get and the set hand the work to SNMP_Info instead. No
' state is shared between calls, and each method catches its own exceptions and returns an empty
' list, a status-flagged record or Nothing instead of throwing.
Imports FGGeneral
Imports Lextm.SharpSnmpLib
Imports Lextm.SharpSnmpLib.Messaging
Imports System.Net
Imports System.Runtime.InteropServices
Imports LanroZo


Public Class SNMPAgent


    ''' <summary>
    ''' Copies the requested values into an ArrayList and lets SNMP_Info.SNMPGetArrayToWalkData
    ''' carry out the whole request with the read community, protocol version and timeout. Any
    ''' exception is swallowed without logging, and the caller gets the list as it stood, which is
    ''' the empty list if the call never returned.
    ''' </summary>
    Public Function NetworkAgent_SNMPgetArray_Windows(IPAddress As String, SNMPValues As List(Of FGGeneral.SNMP_Data_Value), Cred As DeviceCredential, Timeout As Integer) As List(Of FGGeneral.SNMP_Walk_Data)

        Dim tSNMP As SNMP_Data = New SNMP_Data
        Dim tStopWatch As Stopwatch = New Stopwatch
        Dim ObjectList As ArrayList = New ArrayList
        Dim WalkList As List(Of SNMP_Walk_Data) = New List(Of SNMP_Walk_Data)
        Dim SNMPInfo As SNMP_Info = New SNMP_Info
        Try

            For Each SNMP_Variable As SNMP_Data_Value In SNMPValues
                ObjectList.Add(SNMP_Variable)

            Next
            WalkList = SNMPInfo.SNMPGetArrayToWalkData(IPAddress, Cred.CommunityRead, Cred.ProtocolVersion, ObjectList, Timeout, 3)


            Return WalkList
        Catch ex As Exception


            Return WalkList
        Finally
            ' Clearing these locals does not affect the caller, because the Return expression is
            ' evaluated before Finally runs.
            SNMPInfo = Nothing
            ObjectList = Nothing
            WalkList = Nothing


        End Try

    End Function

    ''' <summary>
    ''' Sends one SNMP GET carrying every requested OID and converts each returned variable, in
    ''' response order, into an SNMP_Walk_Data.
    ''' </summary>
    Public Function NetworkAgent_SNMPgetArray_Linux(IPAddress As String, SNMPValues As List(Of FGGeneral.SNMP_Data_Value), Cred As DeviceCredential, Timeout As Integer) As List(Of FGGeneral.SNMP_Walk_Data)

        Dim tSNMP As SNMP_Data = New SNMP_Data
        Dim tStopWatch As Stopwatch = New Stopwatch
        Dim ObjectList As ArrayList = New ArrayList
        Dim WalkList As List(Of SNMP_Walk_Data) = New List(Of SNMP_Walk_Data)
        Dim Request As List(Of Variable) = New List(Of Variable)
        Dim ReturnSNMPVariables As List(Of Variable) = New List(Of Variable)
        Try
            Dim Version As VersionCode
            ' The version arrives as text here; any value other than "1", "2" or "3" leaves
            ' Version at the enum's default value and the request is still sent.
            Select Case Cred.ProtocolVersion
                Case "1"
                    Version = VersionCode.V1
                Case "2"
                    Version = VersionCode.V2
                Case "3"
                    Version = VersionCode.V3
            End Select
            Dim iPort As Integer
            ' Port 0 means unset and falls back to 161, the standard SNMP agent port.
            If Cred.Port = 0 Then
                iPort = 161
            Else
                iPort = Cred.Port
            End If

            For Each SNMP_Variable As SNMP_Data_Value In SNMPValues


                Request.Add(New Variable(New ObjectIdentifier(SNMP_Variable.OID)))
            Next

            ' IPAddress.Parse throws on a host name or malformed address, which lands in the Catch
            ' and returns the empty list.
            ReturnSNMPVariables = Messenger.Get(Version, New IPEndPoint(Net.IPAddress.Parse(IPAddress), iPort), New OctetString(Cred.CommunityRead), Request, Timeout)
            If IsNothing(ReturnSNMPVariables) Then
            Else
                If ReturnSNMPVariables.Count > 0 Then
                    For Each Var As Variable In ReturnSNMPVariables
                        ' A variable that fails conversion is added as Nothing, so callers may
                        ' meet null entries.
                        WalkList.Add(ConvertVariableToSNMPWalkData(Var))
                    Next
                End If
            End If

            Return WalkList
        Catch ex As Exception
            If RuntimeInformation.IsOSPlatform(OSPlatform.Windows) Then
                mddefaults.DebugEventlog.WriteEntry("NetworkAgent_SNMPgetArray_Linux ended with error" & ex.Message.ToString, EventLogEntryType.Error, 501)
            Else
                Console.WriteLine(Date.Now & " NetworkAgent_SNMPgetArray_Linux ended with error" & ex.Message.ToString)
            End If

            Return WalkList
        Finally
            Request = Nothing
            ReturnSNMPVariables = Nothing
            WalkList = Nothing


        End Try

    End Function
    ''' <summary>
    ''' Fetches a single OID and returns it as an SNMP_Data holding the type name, value, status and
    ''' response time; on any failure Status is False and StatusText holds the reason.
    ''' </summary>
    Public Function NetworkAgent_SNMP_GET(IPAddress As String, OID As String, Cred As DeviceCredential, Timeout As Integer) As SNMP_Data
        Dim tSNMP As SNMP_Data = New SNMP_Data
        Dim tStopWatch As Stopwatch = New Stopwatch
        Dim Variables As New List(Of Variable)
        Dim Request As List(Of Variable) = New List(Of Variable)
        Try
            Dim Version As VersionCode
            ' The version is matched against the numbers 1, 2 and 3; an unmatched value leaves the
            ' enum default.
            Select Case Cred.ProtocolVersion
                Case 1
                    Version = VersionCode.V1
                Case 2
                    Version = VersionCode.V2
                Case 3
                    Version = VersionCode.V3
            End Select

            Dim iPort As Integer
            If Cred.Port = 0 Then
                iPort = 161
            Else
                iPort = Cred.Port
            End If
            Console.WriteLine("NetworkAgent_SNMP_GET " & IPAddress & " OID: " & OID & " Timeout: " & Timeout)

            ' Timing covers only the network round trip of Messenger.Get, so ResponseTime excludes
            ' setup and conversion.
            tStopWatch.Start()

            Request.Add(New Variable(New ObjectIdentifier(OID)))

            Variables = Messenger.Get(Version, New IPEndPoint(Net.IPAddress.Parse(IPAddress), iPort), New OctetString(Cred.CommunityRead), Request, Timeout)
            tStopWatch.Stop()
            If IsNothing(Variables) Then
            Else

                ' Only the first returned variable is read, since the request holds one OID. Any
                ' type not listed, such as Null, leaves DataType at its initial value and only
                ' writes a debug line.
                Select Case Variables(0).Data.TypeCode
                    Case SnmpType.Counter32
                        tSNMP.DataType = "Counter32"
                    Case SnmpType.Counter64
                        tSNMP.DataType = "Counter64"
                    Case SnmpType.OctetString
                        tSNMP.DataType = "OctetString"
                    Case SnmpType.Gauge32
                        tSNMP.DataType = "Gauge32"
                    Case SnmpType.Integer32
                        tSNMP.DataType = "Integer"
                    Case SnmpType.IPAddress
                        tSNMP.DataType = "IPAddress"
                    Case SnmpType.TimeTicks
                        tSNMP.DataType = "TimeTicks"
                    Case SnmpType.NetAddress
                        tSNMP.DataType = "NetAddress"
                    Case SnmpType.ObjectIdentifier
                        tSNMP.DataType = "ObjectIdentifier"
                    Case SnmpType.Unknown
                        tSNMP.DataType = "Unknown"
                    Case SnmpType.NoSuchInstance
                        tSNMP.DataType = "NoSuchInstance"
                    Case SnmpType.NoSuchObject
                        tSNMP.DataType = "NoSuchObject"

                    Case Else
                        Diagnostics.Debug.WriteLine("Unknown")
                End Select

                ' TimeTicks are stored as the raw tick count in hundredths of a second, for
                ' example 360000 for one hour, rather than the formatted text ToString would give;
                ' every other type uses its ToString text.
                If Variables(0).Data.TypeCode = SnmpType.TimeTicks Then
                    Dim tTT As TimeTicks = Variables(0).Data
                    tSNMP.Value = tTT.ToUInt32
                Else

                    tSNMP.Value = Variables(0).Data.ToString
                End If

                tSNMP.Status = True
                tSNMP.OID = OID
                tSNMP.StatusText = "OK"
                tSNMP.ResponseTime = CInt(tStopWatch.ElapsedMilliseconds)
                Console.WriteLine("NetworkAgent_SNMP_GET Info " & IPAddress & " OID: " & OID & tSNMP.StatusText & " Responsetime: " & tSNMP.ResponseTime)
                Return tSNMP
            End If
            ' Reached only when Messenger.Get returns Nothing; ResponseTime is left unset on this
            ' path.
            tSNMP.Status = False
            tSNMP.OID = OID
            tSNMP.StatusText = "No data returned"
            Console.WriteLine("NetworkAgent_SNMP_GET error " & IPAddress & " OID: " & OID & tSNMP.StatusText)
            Return tSNMP

        Catch ex As Exception
            If RuntimeInformation.IsOSPlatform(OSPlatform.Windows) Then
                mddefaults.DebugEventlog.WriteEntry("NetworkAgent_SNMP_GET error" & ex.Message.ToString, EventLogEntryType.Error, 601)
            Else
                Console.WriteLine("NetworkAgent_SNMP_GET error" & ex.Message.ToString)
            End If

            ' A timeout or an agent error lands here, and the exception message becomes
            ' StatusText.
            tSNMP.Status = False
            tSNMP.OID = OID
            tSNMP.StatusText = ex.Message.ToString
            Return tSNMP

        Finally
            ' Clearing tSNMP does not change the return value, which has already been evaluated.
            Variables = Nothing
            Request = Nothing
            tSNMP = Nothing

        End Try

    End Function
    ''' <summary>
    ''' Walks the MIB from OID: v1 credentials use Messenger.Walk, any other version uses
    ''' Messenger.BulkWalk, and every collected variable is converted to SNMP_Walk_Data.
    ''' </summary>
    Public Function SNMP_walk(IPAddress As String, OID As String, Cred As DeviceCredential, Timeout As Integer, Method As SNMPWalkMethod) As List(Of SNMP_Walk_Data)
        Dim WalkList As List(Of SNMP_Walk_Data) = New List(Of SNMP_Walk_Data)
        Dim ReturnSNMPVariables As List(Of Variable) = New List(Of Variable)
        Dim Request As List(Of Variable) = New List(Of Variable)

        Try
            If RuntimeInformation.IsOSPlatform(OSPlatform.Windows) Then
                Diagnostics.Debug.WriteLine(Date.Now & " SNMP_Walk Started")
                Console.WriteLine(Date.Now & " SNMP_Walk Started")
            Else
                Diagnostics.Debug.WriteLine(Date.Now & " SNMP_Walk Started")
            End If

            Dim Version As VersionCode
            Select Case Cred.ProtocolVersion
                Case 1
                    Version = VersionCode.V1
                Case 2
                    Version = VersionCode.V2
                Case 3
                    Version = VersionCode.V3
            End Select

            Dim WalkMode As Lextm.SharpSnmpLib.Messaging.WalkMode
            Select Case Method
                Case SNMPWalkMethod.GETNEXT
                    WalkMode = WalkMode.Default
                Case SNMPWalkMethod.GETBULK
                    WalkMode = WalkMode.WithinSubtree
            End Select

            Dim iPort As Integer
            If Cred.Port = 0 Then
                iPort = 161
            Else
                iPort = Cred.Port
            End If

            Dim SNMP_WalkOID As ObjectIdentifier = New ObjectIdentifier(OID)

            Dim ResultCount As Integer


            ' Method picks the mode passed in each call: GETNEXT gives WalkMode.Default and
            ' GETBULK gives WalkMode.WithinSubtree, which ends the walk once returned OIDs leave
            ' the subtree under OID.
            If Version = VersionCode.V1 Then
                If Method = SNMPWalkMethod.GETNEXT Then
                    ResultCount = Messenger.Walk(Version, New IPEndPoint(Net.IPAddress.Parse(IPAddress), iPort), New OctetString(Cred.CommunityRead), SNMP_WalkOID, ReturnSNMPVariables, Timeout, WalkMode.Default)
                Else
                    ResultCount = Messenger.Walk(Version, New IPEndPoint(Net.IPAddress.Parse(IPAddress), iPort), New OctetString(Cred.CommunityRead), SNMP_WalkOID, ReturnSNMPVariables, Timeout, WalkMode.WithinSubtree)
                End If
            Else
                If Method = SNMPWalkMethod.GETNEXT Then
                    ' Any non-v1 credential, v3 included, is sent as v2 with a max-repetitions of
                    ' 10, so each GETBULK asks for up to 10 following variables. This branch also
                    ' passes an OctetString ahead of the OID, which selects a different BulkWalk
                    ' overload from the branch below.
                    ResultCount = Messenger.BulkWalk(VersionCode.V2, New IPEndPoint(Net.IPAddress.Parse(IPAddress), iPort), New OctetString(Cred.CommunityRead), New OctetString("1.3.6"), SNMP_WalkOID, ReturnSNMPVariables, Timeout, 10, WalkMode.Default, Nothing, Nothing)
                    Diagnostics.Debug.WriteLine("")
                Else
                    ResultCount = Messenger.BulkWalk(VersionCode.V2, New IPEndPoint(Net.IPAddress.Parse(IPAddress), iPort), New OctetString(Cred.CommunityRead), SNMP_WalkOID, ReturnSNMPVariables, Timeout, 10, WalkMode.WithinSubtree, Nothing, Nothing)
                End If
            End If

            ' The walk calls append their results to ReturnSNMPVariables, created above, so the
            ' list is filled in place and an empty walk yields an empty WalkList.
            If IsNothing(ReturnSNMPVariables) Then
            Else
                If ReturnSNMPVariables.Count > 0 Then
                    For Each Var As Variable In ReturnSNMPVariables
                        WalkList.Add(ConvertVariableToSNMPWalkData(Var))
                    Next
                End If
                Diagnostics.Debug.WriteLine("")
                If IsNothing(WalkList) Then
                    If RuntimeInformation.IsOSPlatform(OSPlatform.Windows) Then
                        mddefaults.DebugEventlog.WriteEntry("SNMP_Walk ended but with no variables", EventLogEntryType.Error, 501)
                    Else
                        Console.WriteLine(Date.Now.ToString & " SNMP_Walk ended but with no variables")
                    End If

                Else
                    If RuntimeInformation.IsOSPlatform(OSPlatform.Windows) Then
                        ' The success entry reports the count even when it is zero.
                        mddefaults.DebugEventlog.WriteEntry("SNMP_Walk ended Successfully, returned variables " & WalkList.Count, EventLogEntryType.Information, 503)
                    Else
                        Console.WriteLine(Date.Now.ToString & " SNMP_Walk ended Successfully, returned variables " & WalkList.Count)
                    End If

                End If

                Return WalkList
            End If

            If RuntimeInformation.IsOSPlatform(OSPlatform.Windows) Then
                mddefaults.DebugEventlog.WriteEntry("SNMP_Walk ended but with no variables", EventLogEntryType.Error, 501)
            Else
                Console.WriteLine(Date.Now.ToString & " SNMP_Walk ended but with no variables")
            End If

            Return WalkList

        Catch ex As Exception
            ' A failed walk returns an empty list, because conversion only starts after the walk
            ' returns; errors inside conversion are caught by the converter itself.
            If RuntimeInformation.IsOSPlatform(OSPlatform.Windows) Then
                mddefaults.DebugEventlog.WriteEntry("SNMP_Walk ended with error" & ex.Message.ToString, EventLogEntryType.Error, 501)
            Else
                Console.WriteLine(Date.Now & " SNMP_Walk ended with error" & ex.Message.ToString)
            End If

            Return WalkList
        Finally
            ReturnSNMPVariables = Nothing
            Request = Nothing
            WalkList = Nothing


        End Try

    End Function
    ''' <summary>
    ''' Applies each value through a separate SNMP_Info.SNMPSet call using the write community. Each
    ''' result replaces the last, so only the final set's SNMP_Data is returned and the status of
    ''' earlier sets is not kept. An empty list returns a fresh SNMP_Data.
    ''' </summary>
    Public Function NetworkAgentSNMPSet(IPAddress As String, SNMPValues As List(Of SNMP_Data_Value), Cred As DeviceCredential, Timeout As Integer) As SNMP_Data
        Dim tSNMP As SNMP_Data = New SNMP_Data
        Try
            Dim tSNMPInfo As SNMP_Info = New SNMP_Info
            For Each SNMPValue As SNMP_Data_Value In SNMPValues
                tSNMP = tSNMPInfo.SNMPSet(IPAddress, Cred.CommunityWrite, Cred.ProtocolVersion, SNMPValue.OID, SNMPValue.Value, SNMPValue.Datatype)
            Next
            Return tSNMP
        Catch ex As Exception
            If RuntimeInformation.IsOSPlatform(OSPlatform.Windows) Then
                mddefaults.DebugEventlog.WriteEntry("NetworkAgentSNMPSet error" & ex.Message.ToString, EventLogEntryType.Error, 601)
            Else
                Console.WriteLine("NetworkAgentSNMPSet error" & ex.Message.ToString)
            End If

            ' If a set throws midway, the record from the previous set is reused and marked failed
            ' with the exception text.
            tSNMP.Status = False
            tSNMP.StatusText = ex.Message
            Return tSNMP

        End Try

    End Function
    ''' <summary>
    ''' Maps a SharpSnmpLib Variable onto SNMP_Walk_Data, using the same type names and TimeTicks
    ''' handling as NetworkAgent_SNMP_GET, and adds the OID and the value's raw content bytes.
    ''' </summary>
    Public Function ConvertVariableToSNMPWalkData(Var As Variable) As SNMP_Walk_Data
        Dim tSNMP As SNMP_Walk_Data = New SNMP_Walk_Data
        Try

            ' A Nothing input skips to the end of the function without a Return, so the caller
            ' receives the default value of SNMP_Walk_Data.
            If IsNothing(Var) Then

            Else
                Select Case Var.Data.TypeCode
                    Case SnmpType.Counter32
                        tSNMP.DataType = "Counter32"
                    Case SnmpType.Counter64
                        tSNMP.DataType = "Counter64"
                    Case SnmpType.OctetString
                        tSNMP.DataType = "OctetString"
                    Case SnmpType.Gauge32
                        tSNMP.DataType = "Gauge32"
                    Case SnmpType.Integer32
                        tSNMP.DataType = "Integer"
                    Case SnmpType.IPAddress
                        tSNMP.DataType = "IPAddress"
                    Case SnmpType.TimeTicks
                        tSNMP.DataType = "TimeTicks"
                    Case SnmpType.NetAddress
                        tSNMP.DataType = "NetAddress"
                    Case SnmpType.ObjectIdentifier
                        tSNMP.DataType = "ObjectIdentifier"
                    Case SnmpType.Unknown
                        tSNMP.DataType = "Unknown"
                    Case SnmpType.NoSuchInstance
                        tSNMP.DataType = "NoSuchInstance"
                    Case SnmpType.NoSuchObject
                        tSNMP.DataType = "NoSuchObject"

                    Case Else
                        Diagnostics.Debug.WriteLine("Unknown")
                End Select

                If Var.Data.TypeCode = SnmpType.TimeTicks Then
                    Dim tTT As TimeTicks = Var.Data
                    tSNMP.Value = tTT.ToUInt32
                Else
                    If Var.Data.TypeCode = SnmpType.OctetString Then
                        tSNMP.Value = Var.Data.ToString
                    Else

                        tSNMP.Value = Var.Data.ToString
                    End If

                End If


                tSNMP.OID = Var.Id.ToString
                ' ToBytes yields the BER encoding of the value. SNMPDataToRaw strips its tag and
                ' length header, so Raw holds only the content bytes, or Nothing when the encoding
                ' is two bytes or fewer.
                tSNMP.Raw = SNMPDataToRaw(SnmpDataExtension.ToBytes(Var.Data))
                Return tSNMP
            End If


        Catch ex As Exception
            If RuntimeInformation.IsOSPlatform(OSPlatform.Windows) Then
                mddefaults.DebugEventlog.WriteEntry("ConvertVariableToSNMPWalkData error" & ex.Message.ToString, EventLogEntryType.Error, 601)
            Else
                Console.WriteLine("ConvertVariableToSNMPWalkData error" & ex.Message.ToString)
            End If


            ' Conversion errors are logged and return Nothing, which the walk methods still add to
            ' their lists.
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' Removes the BER tag and length header from an encoded value and returns the remaining
    ''' content bytes.
    ''' </summary>
    Function SNMPDataToRaw(SNMPRawData() As Byte) As Byte()

        Dim tByteArray As List(Of Byte) = New List(Of Byte)
        Try

            If IsNothing(SNMPRawData) = False Then
                ' Two bytes or fewer is treated as header only, so an empty octet string or a Null
                ' (tag plus zero length) returns Nothing, not an empty array.
                If SNMPRawData.Length > 2 Then
                    Dim HeaderLength As Integer = 2
                    ' Byte 1 is the length field. Below 0x80 it is the short form and the header
                    ' is two bytes; with the top bit set, the low seven bits count the length
                    ' bytes that follow. Example: 200 content bytes are encoded with length bytes
                    ' 0x81 0xC8, so 0x81 gives 2 + 1 = 3 header bytes and copying starts at index
                    ' 3.
                    If (SNMPRawData(1) And &H80) <> 0 Then HeaderLength = 2 + (SNMPRawData(1) And &H7F)
                    ' The tag is taken to fit in byte 0. A length count pointing past the end
                    ' raises no exception: the loop runs zero times and an empty array is
                    ' returned.
                    For i = HeaderLength To SNMPRawData.Length - 1
                        tByteArray.Add(SNMPRawData(i))
                    Next
                    Return tByteArray.ToArray()
                Else
                    Return Nothing
                End If

            Else
                Return Nothing

            End If


        Catch ex As Exception
            ' Any error returns Nothing, the same result as the short-input cases.
            Return Nothing

        End Try
    End Function

End Class
