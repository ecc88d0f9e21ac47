Imports FGGeneral
Imports LanroZo
Imports System.Web
Module Cisco_Config_Management
    ''' <summary>
    ''' Drives a copy on the fixed row 102 through the network agent. It destroys the row, walks the
    ''' table, creates and starts the copy via the FTP location, walks again, then polls the row
    ''' state every 5 seconds. Nothing is returned, and any exception ends the sub silently in the
    ''' empty Catch.
    ''' </summary>
    Public Sub CiscoCopyTFTP(DeviceIP As String, DeviceBackup As String, Filnavn As String)
        Try
            ' Cred is the device SNMP credential and is passed unchanged to every SNMP call in
            ' this sub: destroy, walk, create, state read and fail-cause read.
            Dim Cred As FGGeneral.DeviceCredential = New FGGeneral.DeviceCredential
            Cred.CommunityRead = "public"
            Cred.CommunityWrite = "<write-community>"
            Cred.ProtocolVersion = 2

            Dim backuplocation As NetworkBackupLocation
            backuplocation = New NetworkBackupLocation
            backuplocation.TransferType = TransferProtocol.TFTP
            backuplocation.IP = DeviceBackup

            Dim backuplocation2 As NetworkBackupLocation
            backuplocation2 = New NetworkBackupLocation
            backuplocation2.TransferType = TransferProtocol.FTP
            backuplocation2.IP = DeviceBackup

            ' BackupCred carries the file-server login. NetworkAgentCopyCiscoConfigToServer adds
            ' the username and password columns only for FTP or SCP locations with a non-Nothing
            ' credential, which holds for backuplocation2.
            Dim BackupCred As New FGGeneral.DeviceCredential
            BackupCred.CredentialType = 11
            BackupCred.Username = "cisco"
            BackupCred.Password = "<backup-password>"


            ' Clearing row 102 first lets the create that follows start from an empty row. The 102
            ' here must equal SnmpSessionId inside NetworkAgentCopyCiscoConfigToServer, which is
            ' fixed at that value, or the state reads below would look at a different row.
            NetworkAgentCopyConfig_Destroy(DeviceIP, Cred, 102)



            ' Walks the copy-table subtree on the device. The function hands nothing back to this
            ' sub, so the walk does not change the flow that follows.
            NetworkAgentGetCopyConfigInformation(DeviceIP, Cred)
            ' Only the FTP location is passed, so the copy row is created with protocol 2 and the
            ' login columns from BackupCred.
            NetworkAgentCopyCiscoConfigToServer(DeviceIP, Cred, Filnavn, backuplocation2, BackupCred)

            NetworkAgentGetCopyConfigInformation(DeviceIP, Cred)

            ' The loop leaves only when the state text is exactly "Failed" or "Successful". An
            ' empty string (unknown or missing value) or Nothing (the read threw) keeps it
            ' polling.
            While True

                ' Passes 102 again so the read targets the same row that was created above.
                Dim CopyState As String = NetworkAgentCopyConfig_GetCopyState(DeviceIP, Cred, 102)
                If CopyState = "Failed" Then
                    ' Reads the fail-cause column of the same row before leaving the loop.
                    NetworkAgentCopyConfig_GetFailCause(DeviceIP, Cred, 102)
                    Exit While
                End If
                If CopyState = "Successful" Then
                    Exit While
                End If

                ' 5000 ms between state reads, so a copy that takes about 20 s is seen after
                ' roughly four or five reads.
                System.Threading.Thread.Sleep(5000)
            End While

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sends a SET with an empty varbind list to DeviceIP through mgr with a 10000 ms timeout. The
    ''' function has no As clause and no Return, so callers receive Nothing.
    ''' </summary>
    Public Function NetworkAgentStartCopyConfig(DeviceIP As String, SNMPCred As FGGeneral.DeviceCredential)
        Try

            Dim objSNMPData As List(Of SNMP_Data_Value) = New List(Of SNMP_Data_Value)

            ' objSNMPData is still empty at this point, so the SET carries no variables.
            mgr.NetworkAgent_SNMPSet(NetworkAgentID, DeviceIP, objSNMPData, SNMPCred, 10000)



        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    ''' Sets column .14 of row UniqeID to 6, the destroy value used before every create in this
    ''' module. The list is built locally and sent with a 10000 ms timeout, and an exception from
    ''' the SET is swallowed.
    ''' </summary>
    Public Function NetworkAgentCopyConfig_Destroy(DeviceIP As String, SNMPCred As FGGeneral.DeviceCredential, UniqeID As Integer)
        Dim objSNMPData As List(Of SNMP_Data_Value) = New List(Of SNMP_Data_Value)
        Try

            ' The row index is appended as the last OID arc. UniqeID 102 gives
            ' "1.3.6.1.4.1.9.9.96.1.1.1.1.14.102", the same OID that the create in
            ' NetworkAgentCopyCiscoConfigToServer writes.
            Dim dvOID As SNMP_Data_Value = New SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.14." & UniqeID, SNMP_DataType.SNMP_Integer, 6)

            objSNMPData.Add(dvOID)

            mgr.NetworkAgent_SNMPSet(NetworkAgentID, DeviceIP, objSNMPData, SNMPCred, 10000)
        Catch ex As Exception
        Finally
            ' Runs on both success and exception because it sits in Finally, so the list is
            ' emptied whichever way the SET ends.
            objSNMPData.Clear()
            objSNMPData = Nothing

        End Try


    End Function


    ''' <summary>
    ''' Reads column .10 of row UniqeID and maps 1 to 4 onto Waiting, Running, Successful and
    ''' Failed. Any other integer, or a Nothing value, returns the initial "". If the GET throws,
    ''' for example when objSNMP comes back Nothing and .Value is read, the Catch has no Return, so
    ''' the function yields Nothing.
    ''' </summary>
    Public Function NetworkAgentCopyConfig_GetCopyState(DeviceIP As String, SNMPCred As FGGeneral.DeviceCredential, UniqeID As Integer) As String
        Dim objSNMPData As List(Of SNMP_Data_Value) = New List(Of SNMP_Data_Value)
        Dim objSNMP As FGGeneral.SNMP_Data
        Dim StateData As String = ""
        Try

            ' For UniqeID 102 the OID is "1.3.6.1.4.1.9.9.96.1.1.1.1.10.102", the state column of
            ' the row CiscoCopyTFTP polls.
            objSNMP = mgr.NetworkAgent_SNMPGet(NetworkAgentID, DeviceIP, "1.3.6.1.4.1.9.9.96.1.1.1.1.10." & UniqeID, SNMPCred, 10000)

            ' Guards against a response whose Value is Nothing, which leaves StateData as "".
            If (Not IsNothing(objSNMP.Value)) Then

                ' varState is an Object, so each Case below compares it with the integer at run
                ' time rather than at compile time.
                Dim varState As Object = objSNMP.Value

                'copyState
                Select Case varState
                    Case 1
                        StateData = "Waiting"

                    Case 2
                        StateData = "Running"

                    Case 3
                        ' This spelling, with one "l", is what CiscoCopyTFTP compares against to
                        ' stop polling. The direct and agent status readers further down use
                        ' "Successfull" instead, so each caller must match its own reader.
                        StateData = "Successful"

                    Case 4
                        StateData = "Failed"

                End Select
            End If
            ' Returning inside Try still runs the Finally block before the value reaches the
            ' caller.
            Return StateData
        Catch ex As Exception

        Finally
            objSNMP = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Reads column .13 of row UniqeID through mgr with a 10000 ms timeout. The Select Case lists
    ''' the meaning of values 1 to 8 as comments, and callers get no value back from this function.
    ''' </summary>
    Public Function NetworkAgentCopyConfig_GetFailCause(DeviceIP As String, SNMPCred As FGGeneral.DeviceCredential, UniqeID As Integer)
        Dim objSNMPData As List(Of SNMP_Data_Value) = New List(Of SNMP_Data_Value)
        Dim objSNMP As FGGeneral.SNMP_Data

        Try

            ' Same row-index scheme as the state read: UniqeID 102 targets "…1.1.1.1.13.102".
            objSNMP = mgr.NetworkAgent_SNMPGet(NetworkAgentID, DeviceIP, "1.3.6.1.4.1.9.9.96.1.1.1.1.13." & UniqeID, SNMPCred, 10000)

            If (Not IsNothing(objSNMP.Value)) Then

                Dim varState As Object = objSNMP.Value

                'copyFailCause
                Select Case varState
                    Case 1
                        'copyFailCauseUnknown
                    Case 2
                        'copyFailCauseDeviceBusy
                    Case 3
                        'copyFailCauseBadFileName
                    Case 4
                        'copyFailCauseTftpServerNotReachable
                    Case 5
                        'copyFailCauseTftpServerError
                    Case 6
                        'copyFailCauseTftpTimeOut
                    Case 7
                        'copyFailCauseTftpFileNotFound
                    Case 8
                        'copyFailCauseTftpTooLarge

                End Select
            End If

        Catch ex As Exception

        Finally
            objSNMP = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Walks the whole copy-table subtree, which covers every column of every row, using the
    ''' NextOID walk method and a 10000 ms timeout. The loop visits each returned entry, and
    ''' WalkData is cleared in Finally.
    ''' </summary>
    Public Function NetworkAgentGetCopyConfigInformation(DeviceIP As String, SNMPCred As FGGeneral.DeviceCredential)
        Dim WalkData As List(Of SNMP_Walk_Data)

        Try

            WalkData = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, DeviceIP, "1.3.6.1.4.1.9.9.96.1.1.1", SNMPCred, 10000, SNMPWalkMethod.NextOID)

            ' A Nothing walk result skips the loop instead of throwing.
            If (Not IsNothing(WalkData)) Then
                For Each dat As SNMP_Walk_Data In WalkData

                Next

            End If

        Catch ex As Exception

        Finally
            WalkData = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Builds its own SNMP v2 credential that holds only the given write community, then sends one
    ''' OctetString SET. The OID is a fixed prefix followed by the TFTPServer text, and the value is
    ''' the file name. Because the server text becomes the OID suffix, a dotted address adds one OID
    ''' arc per octet.
    ''' </summary>
    Public Function NetworkAgentCopyCiscoConfigToTFTPServer(DeviceIP As String, CommunityWR As String, SNMPVerstion As Integer, TFTPServer As String, ConfigurationFileName As String) As SNMP_Data
        Dim objSNMPData As List(Of SNMP_Data_Value) = New List(Of SNMP_Data_Value)
        Dim objSNMP As FGGeneral.SNMP_Data

        Try

            Dim Cred As FGGeneral.DeviceCredential = New FGGeneral.DeviceCredential
            Cred.CommunityWrite = CommunityWR
            Cred.ProtocolVersion = 2
            ' CredentialType and ProtocolVersion are fixed here, independent of the SNMPVerstion
            ' argument.
            Cred.CredentialType = FGGeneral.DeviceCredentialType.SNMPV2


            Dim dvOID As SNMP_Data_Value = New SNMP_Data_Value("1.3.6.1.4.1.9.2.1.55." & TFTPServer, SNMP_DataType.SNMP_OctetString, ConfigurationFileName)
            objSNMPData.Add(dvOID)

            objSNMP = New FGGeneral.SNMP_Data
            ' Returns whatever the SET returns. An exception falls into a Catch with no Return, so
            ' the caller then receives Nothing.
            objSNMP = mgr.NetworkAgent_SNMPSet(NetworkAgentID, DeviceIP, objSNMPData, Cred, 10000)
            Return objSNMP



        Catch ex As Exception
        End Try
    End Function


    ''' <summary>
    ''' Builds one SET for the fixed row 102 with these varbinds in order: row status 4, protocol,
    ''' source 4, destination 1, server IP, file name, then the optional login, and last row status
    ''' 1. The SET is sent with the device credential SNMPCred. It returns mgr's result, or Nothing
    ''' on exception.
    ''' </summary>
    Public Function NetworkAgentCopyCiscoConfigToServer(DeviceIP As String, SNMPCred As FGGeneral.DeviceCredential, ConfigurationFileName As String, BackupLocation As NetworkBackupLocation, Optional BackupCredential As FGGeneral.DeviceCredential = Nothing) As SNMP_Data
        Dim objSNMP As FGGeneral.SNMP_Data
        ' The row index is fixed, so concurrent calls for one device write the same row. Pollers
        ' must read row 102, as CiscoCopyTFTP does.
        Dim SnmpSessionId As Integer = 102
        Dim objSNMPdata As List(Of SNMP_Data_Value) = New List(Of SNMP_Data_Value)
        Dim objSNMPd As SNMP_Data_Value

        Try

            '1.3.6.1.4.1.9.9.96.1.1.1.1.14.1999  : 4 = CreatAndWait row state (Used for new rows)
            objSNMPd = New SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.14." & SnmpSessionId, SNMP_DataType.SNMP_Integer, 4)
            objSNMPdata.Add(objSNMPd)

            ' 1.3.6.1.4.1.9.9.96.1.1.1.1.2.1999 : 2 = FTP, 1= TFTP etc.
            Dim Transfer As Integer
            ' Maps the location's protocol to the integer written into column .2: TFTP 1, FTP 2,
            ' SCP 4, SFTP 5. Any other TransferProtocol value leaves Transfer at its default 0.
            Select Case BackupLocation.TransferType
                Case TransferProtocol.TFTP
                    Transfer = 1
                Case TransferProtocol.FTP
                    Transfer = 2
                Case TransferProtocol.SCP
                    Transfer = 4
                Case TransferProtocol.SFTP
                    Transfer = 5
            End Select

            ' The value written here is the Transfer integer chosen above; for an FTP location,
            ' for example, the varbind carries 2.
            Dim SNMPdvOID As SNMP_Data_Value = New SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.2." & SnmpSessionId, SNMP_DataType.SNMP_Integer, Transfer)
            objSNMPdata.Add(SNMPdvOID)

            '1.3.6.1.4.1.9.9.96.1.1.1.1.3.1999 : Source file type: 4=running-config, 3=startup-configuration
            Dim SNMPdv5OID As SNMP_Data_Value = New SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.3." & SnmpSessionId, SNMP_DataType.SNMP_Integer, 4)
            objSNMPdata.Add(SNMPdv5OID)

            '1.3.6.1.4.1.9.9.96.1.1.1.1.4.1999 : Destination file type
            Dim SNMPdv6OID As SNMP_Data_Value = New SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.4." & SnmpSessionId, SNMP_DataType.SNMP_Integer, 1)
            objSNMPdata.Add(SNMPdv6OID)

            '1.3.6.1.4.1.9.9.96.1.1.1.1.5.1999 : IP address of FTP Server
            Dim SNMPdv7OID As SNMP_Data_Value = New SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.5." & SnmpSessionId, SNMP_DataType.SNMP_IP, BackupLocation.IP)
            ' BackupLocation.IP is sent with the SNMP_IP type, so it has to be a form that
            ' SNMP_Data_Value can encode as an address.
            objSNMPdata.Add(SNMPdv7OID)

            '1.3.6.1.4.1.9.9.96.1.1.1.1.6.1999 : Configurationfilename
            Dim SNMPdv8OID As SNMP_Data_Value = New SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.6." & SnmpSessionId, SNMP_DataType.SNMP_OctetString, ConfigurationFileName)
            objSNMPdata.Add(SNMPdv8OID)

            '1.3.6.1.4.1.9.9.96.1.1.1.1.7.1999 : FTP username 
            If (BackupLocation.TransferType = TransferProtocol.SCP Or BackupLocation.TransferType = TransferProtocol.FTP) And Not IsNothing(BackupCredential) Then
                Dim SNMPdv9OID As SNMP_Data_Value = New SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.7." & SnmpSessionId, SNMP_DataType.SNMP_OctetString, BackupCredential.Username)
                objSNMPdata.Add(SNMPdv9OID)

                '1.3.6.1.4.1.9.9.96.1.1.1.1.8.1999 : FTP password 
                Dim SNMPdv10OID As SNMP_Data_Value = New SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.8." & SnmpSessionId, SNMP_DataType.SNMP_OctetString, BackupCredential.Password)
                objSNMPdata.Add(SNMPdv10OID)

            End If

            '1.3.6.1.4.1.9.9.96.1.1.1.1.14.1999 : Schedule the file transfer = 1
            Dim dvOID As SNMP_Data_Value = New SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.14." & SnmpSessionId, SNMP_DataType.SNMP_Integer, 1)
            ' This varbind follows the earlier row-status 4 in the same list, so the device
            ' receives the row status twice within one SET, the start value last.
            objSNMPdata.Add(dvOID)

            ' The SET uses SNMPCred, the device's SNMP credential; BackupCredential is used only
            ' as column data above.
            objSNMP = mgr.NetworkAgent_SNMPSet(NetworkAgentID, DeviceIP, objSNMPdata, SNMPCred, 10000)
            Return objSNMP

        Catch ex As Exception
        End Try

    End Function

    Public Sub ShowCiscoCopyStatus()


    End Sub

    ''' <summary>
    ''' Copies running-config to FTP over SNMP straight from this host through SNMP_Info, not
    ''' through a talritix. Returns Status False before any SNMP request when BackupLocation
    ''' has no BackupCredentials.
    ''' </summary>
    Public Function CiscoCopyRunningConfigToFTPBySNMP(ByVal IPAddress As String, ByVal Cred As FGGeneral.DeviceCredential, ByVal BackupLocation As NetworkBackupLocation, ByVal Timeout As Integer) As FGGeneral.ActionResult


        ' SNMP_Info sends the requests straight from this host, so the device must be reachable
        ' from here with the community in Cred.
        Dim Snmp As SNMP_Info = New SNMP_Info
        ' SNMPCommandTable gathers the column values that go out together in a single SET further
        ' down.
        Dim SNMPCommandTable As List(Of FGGeneral.SNMP_Data_Value) = New List(Of FGGeneral.SNMP_Data_Value)
        Dim Result As FGGeneral.ActionResult = New FGGeneral.ActionResult
        Dim SNMPCredentials As FGGeneral.DeviceCredential

        ' Each call picks a random row index, so separate runs against one device seldom share a
        ' row. The destroy sent before the SET clears any leftover row with this index.
        Dim SessionID As Integer = FGGeneral.mdSyslogFunctions.getRandomInt(1, 254)

        'creating backup file name
        Try
            ' The name is IPAddress, then the "yyyyddMM" stamp, then "HHmmss", joined by
            ' underscores with ".conf" appended. The date part puts the day digits before the
            ' month digits. Date.Now is read twice, so the date and time parts come from two
            ' separate clock reads.
            Dim filename As String = IPAddress & "_" & Date.Now.ToString("yyyyddMM") & "_" & Date.Now.ToString("HHmmss") & ".conf"
            ' Recorded before the credential check, so the assigned name appears in DataString
            ' even when the function returns early.
            Result.DataString.Add("Assigned backup Filename : " & filename)

            ' SNMPCredentials supplies the username and password written to columns .7 and .8
            ' further down.
            If Not IsNothing(BackupLocation.BackupCredentials) Then
                SNMPCredentials = BackupLocation.BackupCredentials
            Else
                Result.Status = False
                Result.StatusText = "Failed to Copy running-config, no Backup Credentials supplied."
                Return Result
            End If


            '1.3.6.1.4.1.9.9.96.1.1.1.1.14.1999 : 6 = Destroy
            Dim SNMPVariable6 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.14." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_Integer, 6)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.2.1999 : 2 = FTP, 1 = TFTP
            Dim SNMPVariable7 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.2." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_Integer, 2)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.3.1999 : 4 = Running-Config
            Dim SNMPVariable8 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.3." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_Integer, 4)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.4.1999 : Destination file type
            Dim SNMPVariable9 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.4." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_Integer, 1)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.5.1999 : IPAddress of backupserver
            Dim SNMPVariable10 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.5." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_IP, BackupLocation.IP)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.6.1999 : Filename 
            Dim SNMPVariable11 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.6." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_String, filename)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.7.1999 : FTP username
            Dim SNMPVariable12 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.7." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_String, SNMPCredentials.Username)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.8.1999 : FTP password
            Dim SNMPVariable13 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.8." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_String, SNMPCredentials.Password)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.14.1999 : 4 = CreateAndGo (creates the row and starts the copy)
            Dim SNMPVariable14 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.14." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_Integer, 4)

            ' The destroy is sent in its own SET first. The varbinds then go in this order: protocol,
            ' source, destination, server, file name and login, with createAndGo (4) last.
            Dim SNMPDestroyTable As List(Of FGGeneral.SNMP_Data_Value) = New List(Of FGGeneral.SNMP_Data_Value)
            ' The destroy goes out in a SET of its own, so the create that follows never shares a
            ' request with it.
            SNMPDestroyTable.Add(SNMPVariable6)
            ' The destroy's return value is not examined. Only an exception from this call changes
            ' the outcome, by jumping to the Catch.
            Snmp.SNMPSetArrayList(IPAddress, SNMPDestroyTable, Cred, Timeout)
            SNMPCommandTable.Add(SNMPVariable7)
            SNMPCommandTable.Add(SNMPVariable8)
            SNMPCommandTable.Add(SNMPVariable9)
            SNMPCommandTable.Add(SNMPVariable10)
            SNMPCommandTable.Add(SNMPVariable11)
            SNMPCommandTable.Add(SNMPVariable12)
            SNMPCommandTable.Add(SNMPVariable13)
            SNMPCommandTable.Add(SNMPVariable14)

            ' If this SET returns Nothing, neither branch below runs, and Result goes back with
            ' only the file-name line added and Status as ActionResult initializes it.
            Dim SNMPResult As FGGeneral.SNMP_Data = Snmp.SNMPSetArrayList(IPAddress, SNMPCommandTable, Cred, Timeout)

            'Check Result of configure backup from device
            If Not IsNothing(SNMPResult) Then
                If SNMPResult.Status Then
                    Result.DataString.Add("Backup configuration configured on device : Successfully")
                    ' cnt rises on every pass whatever the read returned. Reads happen at cnt 0
                    ' through 10, and the check after the eleventh read ends the loop, so about 11
                    ' reads and 10 one-second sleeps at most.
                    Dim cnt As Integer = 0
                    While 1 = 1
                        ' Polls the same SessionID row that was just created, using Cred for the
                        ' read community.
                        Dim BackupStatus As FGGeneral.ActionResult = CiscoGetCopyStatusBySNMP(IPAddress, Cred, SessionID, Timeout)
                        If Not IsNothing(BackupStatus) Then
                            If BackupStatus.Status Then
                                Console.WriteLine(BackupStatus.StatusText)
                                Select Case BackupStatus.StatusText
                                    ' "Failed" here is the copy state reported by the device, as
                                    ' opposed to "FAILED", which CiscoGetCopyStatusBySNMP returns
                                    ' when the read itself failed.
                                    Case "Failed"
                                        'Failed writing, config may be to large
                                        Result.Status = False
                                        Result.StatusText = "Failed to copy running-config to FTP Server"
                                        Exit While
                                    ' Waiting and Running fall through to the counter and the
                                    ' sleep, so a copy that runs longer than the poll window ends
                                    ' by the cnt limit.
                                    Case "Running", "Waiting"

                                    ' Must match the "Successfull" text that
                                    ' CiscoGetCopyStatusBySNMP sets for state 3, spelled with two
                                    ' l's. Changing either side breaks success detection.
                                    Case "Successfull"
                                        Result.Status = True
                                        Result.StatusText = "Sucessfully copied running-config to FTP Server"
                                        Exit While
                                End Select
                            Else
                                ' A read that failed (Status False, text "FAILED") is printed and
                                ' the loop continues.
                                Console.WriteLine(BackupStatus.StatusText)
                            End If

                        End If
                        ' Reaching the limit only adds a DataString line. Status and StatusText
                        ' keep whatever they held before the loop.
                        If cnt = 10 Then
                            Result.DataString.Add("Failed to get backupstatus from device")
                            Exit While
                        End If

                        System.Threading.Thread.Sleep(1000)
                        cnt = cnt + 1
                    End While

                Else
                    ' The device-side error text is kept in DataString, and StatusText gets the
                    ' fixed message.
                    Result.DataString.Add(SNMPResult.StatusText)
                    Result.Status = False
                    Result.StatusText = "Failed to Copy running-config to FTP Server - could not configure device"
                End If
            End If

            Return Result
        Catch ex As Exception
            ' Any exception, including a Nothing BackupLocation or BackupCredentials member
            ' access, lands here with the exception message appended to a fixed prefix.
            Result.Status = False
            Result.StatusText = "Failed CiscoCopyRunningConfigToTFTPBySNMP " & ex.Message.ToString()
            Return Result

        Finally
            ' Finally runs after the Return value is already fixed, so clearing these locals does
            ' not affect the Result handed back.
            Snmp = Nothing
            SNMPCommandTable = Nothing
            SNMPCredentials = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Reads column .10 of row SessionID with SNMP_Info, using only Cred.CommunityRead and
    ''' Cred.ProtocolVersion. Values 1 to 4 become Waiting, Running, Successfull and Failed, each
    ''' with Status True. A non-Nothing response whose DataType is not "Int32" leaves the Try
    ''' without a Return, so the function yields Nothing.
    ''' </summary>
    Public Function CiscoGetCopyStatusBySNMP(ByVal IPAddress As String, ByVal Cred As FGGeneral.DeviceCredential, ByVal SessionID As Integer, ByVal Timeout As Integer) As FGGeneral.ActionResult
        Dim Result As FGGeneral.ActionResult = New FGGeneral.ActionResult
        Dim Snmp As SNMP_Info = New SNMP_Info
        Dim SNMPResult As SNMP_Walk_Data

        Try
            ' 1.3.6.1.4.1.9.9.96.1.1.1.1.10.2228 : 3 = Successful, 2 = Running

            SNMPResult = Snmp.SNMPGetData(IPAddress, Cred.CommunityRead, Cred.ProtocolVersion, "1.3.6.1.4.1.9.9.96.1.1.1.1.10." & SessionID.ToString(), Timeout)

            If Not IsNothing(SNMPResult) Then

                ' Only a value reported with DataType "Int32" is mapped; other data types are not
                ' matched.
                If SNMPResult.DataType = "Int32" Then
                    Console.WriteLine("Return Val " & SNMPResult.Value.ToString)
                    Dim varState As Object = SNMPResult.Value

                    'copyState
                    Select Case varState
                        Case 1
                            'Waiting
                            Result.StatusText = "Waiting"
                            ' Status True means the read succeeded, not that the copy did. The
                            ' copy outcome lives only in StatusText, which is why the pollers test
                            ' Status first and then switch on StatusText.
                            Result.Status = True

                        Case 2
                            'Running
                            Result.StatusText = "Running"
                            Result.Status = True

                        Case 3
                            'Successfull
                            Result.StatusText = "Successfull"
                            Result.Status = True

                        Case 4
                            'Failed
                            Result.StatusText = "Failed"
                            Result.Status = True

                    End Select

                    ' An Int32 value outside 1 to 4 reaches this Return with StatusText never set
                    ' by this method.
                    Return Result
                End If
            Else
                ' The uppercase "FAILED" differs from the copy state "Failed", so the pollers
                ' never mistake a failed read for a failed copy.
                Result.StatusText = "FAILED"
                Result.Status = False
                Return Result
            End If

        Catch ex As Exception
            ' Exceptions from SNMPGetData or from reading the value take the same "FAILED" path as
            ' a Nothing response.
            Result.StatusText = "FAILED"
            Result.Status = False
            Return Result

        End Try

    End Function

    ''' <summary>
    ''' Same read through the talritix, using the full credential. A response with Status False
    ''' gives "FAILED". A Nothing response or value throws into the catch, which also gives
    ''' "FAILED".
    ''' </summary>
    Public Function CiscoGetCopyStatusBySNMP_NetworkAgent(ByVal NetworkAgentID As String, ByVal device As String, ByVal Cred As FGGeneral.DeviceCredential, ByVal SessionID As Integer, ByVal Timeout As Integer) As FGGeneral.ActionResult
        Dim Result As FGGeneral.ActionResult = New FGGeneral.ActionResult
        Dim SNMPResult As FGGeneral.SNMP_Data

        Try
            ' 1.3.6.1.4.1.9.9.96.1.1.1.1.10.2228 : 3 = Successful, 2 = Running

            SNMPResult = mgr.NetworkAgent_SNMPGet(NetworkAgentID, device, "1.3.6.1.4.1.9.9.96.1.1.1.1.10." & SessionID.ToString(), Cred, Timeout)

            ' Reading .Status on a Nothing response throws, and the Catch turns that into "FAILED"
            ' as well.
            If SNMPResult.Status Then
                Console.WriteLine("Return Val " & SNMPResult.Value.ToString)
                ' varState is an Object, so the Case values are compared with it at run time.
                Dim varState As Object = SNMPResult.Value

                'copyState
                Select Case varState
                    Case 1
                        'Waiting
                        Result.StatusText = "Waiting"
                        ' As in the direct reader, Status True only marks a successful read; the
                        ' copy state is carried by StatusText.
                        Result.Status = True

                    Case 2
                        'Running
                        Result.StatusText = "Running"
                        Result.Status = True

                    Case 3
                        'Successfull
                        Result.StatusText = "Successfull"
                        ' "Successfull" here has to match the Case text in the three agent copy
                        ' loops.
                        Result.Status = True

                    Case 4
                        'Failed
                        Result.StatusText = "Failed"
                        Result.Status = True

                End Select

                ' A value outside 1 to 4 returns Result without a StatusText set here, and the
                ' callers' Select Case then matches none of its cases.
                Return Result
            Else
                ' The uppercase "FAILED" keeps a failed read apart from the copy state "Failed".
                Result.StatusText = "FAILED"
                Result.Status = False
                Return Result
            End If

        Catch ex As Exception
            Result.StatusText = "FAILED"
            Result.Status = False
            Return Result

        End Try

    End Function

    ''' <summary>
    ''' Copies running-config to SFTP through the talritix. Returns before any SNMP call when
    ''' BackupCredentials is missing. The SET always uses 10000 ms, and Timeout applies only to the
    ''' status reads.
    ''' </summary>
    Public Function CiscoCopyRunningConfigToSFTPBySNMP_NetworkAgent(ByVal NetworkagentID As String, ByVal device As String, ByVal Cred As FGGeneral.DeviceCredential, ByVal BackupLocation As NetworkBackupLocation, ByVal Timeout As Integer) As FGGeneral.ActionResult
        ' The commands for the create are collected here and sent together in the second SET.
        Dim SNMPCommandTable As List(Of FGGeneral.SNMP_Data_Value) = New List(Of FGGeneral.SNMP_Data_Value)
        Dim Result As FGGeneral.ActionResult = New FGGeneral.ActionResult
        Dim SNMPCredentials As FGGeneral.DeviceCredential

        Try
            ' SessionID picks the copy row. The file name below uses a fixed yyyyMMdd_HHmmss UTC
            ' stamp, so it holds no spaces, slashes or colons.
            Dim SessionID As Integer = FGGeneral.mdSyslogFunctions.getRandomInt(1, 254)

            'creating backup file name
            Dim filename As String = device & "_" & System.DateTime.UtcNow.ToString("yyyyMMdd_HHmmss", System.Globalization.CultureInfo.InvariantCulture) & ".conf"

            ' The login columns are always sent in this variant, and the protocol value is fixed
            ' at 5, so BackupLocation.TransferType is never read.
            If Not IsNothing(BackupLocation.BackupCredentials) Then
                SNMPCredentials = BackupLocation.BackupCredentials
            Else
                Result.Status = False
                Result.StatusText = "Failed to Copy running-config, no Backup Credentials supplied."
                Return Result
            End If

            '1.3.6.1.4.1.9.9.96.1.1.1.1.14.1999 : 6 = Destroy
            Dim SNMPVariable6 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.14." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_Integer, 6)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.2.1999 : 5 = SFTP
            Dim SNMPVariable7 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.2." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_Integer, 5)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.3.1999 : 4 = Running-Config
            Dim SNMPVariable8 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.3." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_Integer, 4)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.4.1999 : Destination file type
            Dim SNMPVariable9 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.4." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_Integer, 1)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.5.1999 : IPAddress of backupserver
            Dim SNMPVariable10 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.5." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_IP, BackupLocation.IP)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.6.1999 : Filename 
            Dim SNMPVariable11 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.6." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_String, filename)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.7.1999 : Server username
            Dim SNMPVariable12 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.7." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_String, SNMPCredentials.Username)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.8.1999 : Server password
            Dim SNMPVariable13 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.8." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_String, SNMPCredentials.Password)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.14.1999 : 4 = CreateAndGo (creates the row and starts the copy)
            Dim SNMPVariable14 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.14." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_Integer, 4)

            ' Same order as the direct FTP copy: destroy in its own SET first, the column values,
            ' then createAndGo last.
            mgr.NetworkAgent_SNMPSet(NetworkagentID, device, New List(Of FGGeneral.SNMP_Data_Value) From {SNMPVariable6}, Cred, 10000)
            ' The list holds protocol, source, destination, server, file name and login, in that
            ' order, with the row-status varbind added last.
            SNMPCommandTable.Add(SNMPVariable7)
            SNMPCommandTable.Add(SNMPVariable8)
            SNMPCommandTable.Add(SNMPVariable9)
            SNMPCommandTable.Add(SNMPVariable10)
            SNMPCommandTable.Add(SNMPVariable11)
            SNMPCommandTable.Add(SNMPVariable12)
            SNMPCommandTable.Add(SNMPVariable13)
            SNMPCommandTable.Add(SNMPVariable14)

            ' Both SETs use the device credential Cred and a fixed 10000 ms, whatever Timeout is.
            Dim SNMPResult As FGGeneral.SNMP_Data = mgr.NetworkAgent_SNMPSet(NetworkagentID, device, SNMPCommandTable, Cred, 10000)

            'Check Result of configure backup from device
            If Not IsNothing(SNMPResult) Then
                ' A Nothing SNMPResult skips this block, and Result is returned without Status or
                ' StatusText set here.
                If SNMPResult.Status Then

                    ' This poll ends when the device reports Failed or Successfull, or after 10
                    ' failed status reads, reading once a second.
                    Dim cnt As Integer = 0
                    ' Waiting and Running do not increase cnt, so a copy that stays in those
                    ' states keeps this loop polling. Each failed read can cost up to Timeout plus
                    ' the 1000 ms sleep; with Timeout 5000 ten failed reads can take about 60 s.
                    While 1 = 1
                        Dim BackupStatus As FGGeneral.ActionResult = CiscoGetCopyStatusBySNMP_NetworkAgent(NetworkagentID, device, Cred, SessionID, Timeout)
                        If Not IsNothing(BackupStatus) Then
                            If BackupStatus.Status Then
                                Console.WriteLine(BackupStatus.StatusText)
                                Select Case BackupStatus.StatusText
                                    ' "Failed" is the device's copy state. A failed read arrives
                                    ' as "FAILED" with Status False and goes to the counting
                                    ' branch instead.
                                    Case "Failed"
                                        'Failed writing, config may be to large
                                        Result.Status = False
                                        Result.StatusText = "Failed to copy running-config to SFTP Server"
                                        Exit While
                                    Case "Running", "Waiting"

                                    ' Must match the two-l "Successfull" produced by
                                    ' CiscoGetCopyStatusBySNMP_NetworkAgent for state 3.
                                    Case "Successfull"
                                        Result.Status = True
                                        Result.StatusText = "Sucessfully copied running-config to SFTP Server"
                                        Exit While
                                End Select
                            Else
                                Console.WriteLine(BackupStatus.StatusText)
                                ' Only reads that returned Status False are counted here.
                                cnt = cnt + 1
                            End If

                        End If
                        If cnt = 10 Then
                            ' Unlike the direct FTP function, hitting the limit here sets Status
                            ' False and overwrites StatusText.
                            Result.Status = False
                            Result.StatusText = "Failed to get backupstatus from device"
                            Exit While
                        End If

                        System.Threading.Thread.Sleep(1000)
                    End While
                Else
                    ' The device-side error text goes to DataString, and StatusText gets the fixed
                    ' message.
                    Result.DataString.Add(SNMPResult.StatusText)
                    Result.Status = False
                    Result.StatusText = "Failed to Copy running-config to SFTP Server"
                End If
            End If

            Return Result
        Catch ex As Exception
            ' A Nothing BackupLocation, or an exception from mgr, ends up here with the exception
            ' message appended.
            Result.Status = False
            Result.StatusText = "Failed CiscoCopyRunningConfigToTFTPByNetworkAgent " & ex.Message.ToString()
            Return Result

        End Try


    End Function

    ''' <summary>
    ''' TFTP through the talritix. No login columns are sent, so only BackupLocation.IP is
    ''' read. The SET always uses 10000 ms, and Timeout applies only to the status reads.
    ''' </summary>
    Public Function CiscoCopyRunningConfigToTFTPBySNMP_NetworkAgent(ByVal NetworkagentID As String, ByVal device As String, ByVal Cred As FGGeneral.DeviceCredential, ByVal BackupLocation As NetworkBackupLocation, ByVal Timeout As Integer) As FGGeneral.ActionResult
        ' No credential check runs in this variant. The SET carries only protocol 1, source,
        ' destination, server IP and file name before the row-status varbind.
        Dim SNMPCommandTable As List(Of FGGeneral.SNMP_Data_Value) = New List(Of FGGeneral.SNMP_Data_Value)
        Dim Result As FGGeneral.ActionResult = New FGGeneral.ActionResult
        Try
            ' SessionID picks the copy row. The file name below uses a fixed yyyyMMdd_HHmmss UTC
            ' stamp, independent of the machine's culture.
            Dim SessionID As Integer = FGGeneral.mdSyslogFunctions.getRandomInt(1, 254)

            'creating backup file name
            Dim filename As String = device & "_" & System.DateTime.UtcNow.ToString("yyyyMMdd_HHmmss", System.Globalization.CultureInfo.InvariantCulture) & ".conf"

            '1.3.6.1.4.1.9.9.96.1.1.1.1.14.1999 : 6 = Destroy
            Dim SNMPVariable6 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.14." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_Integer, 6)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.2.1999 : 1 = TFTP
            Dim SNMPVariable7 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.2." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_Integer, 1)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.3.1999 : 4 = Running-Config
            Dim SNMPVariable8 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.3." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_Integer, 4)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.4.1999 : Destination file type
            Dim SNMPVariable9 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.4." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_Integer, 1)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.5.1999 : IPAddress of backupserver
            Dim SNMPVariable10 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.5." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_IP, BackupLocation.IP)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.6.1999 : Filename 
            Dim SNMPVariable11 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.6." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_String, filename)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.14.1999 : 4 = CreateAndGo (creates the row and starts the copy)
            Dim SNMPVariable14 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.14." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_Integer, 4)

            ' Destroy in its own SET first, createAndGo last. This variant has no username or password columns.
            mgr.NetworkAgent_SNMPSet(NetworkagentID, device, New List(Of FGGeneral.SNMP_Data_Value) From {SNMPVariable6}, Cred, 10000)
            ' Same column order as the SFTP variant minus the username and password varbinds.
            SNMPCommandTable.Add(SNMPVariable7)
            SNMPCommandTable.Add(SNMPVariable8)
            SNMPCommandTable.Add(SNMPVariable9)
            SNMPCommandTable.Add(SNMPVariable10)
            SNMPCommandTable.Add(SNMPVariable11)
            SNMPCommandTable.Add(SNMPVariable14)

            ' Cred and the fixed 10000 ms are used for both SETs; Timeout only reaches the status
            ' reads in the loop below.
            Dim SNMPResult As FGGeneral.SNMP_Data = mgr.NetworkAgent_SNMPSet(NetworkagentID, device, SNMPCommandTable, Cred, 10000)

            'Check Result of configure backup from device
            If Not IsNothing(SNMPResult) Then
                ' A Nothing SNMPResult skips the poll, and Result is returned as initialized.
                If SNMPResult.Status Then

                    ' This poll ends on Failed or Successfull, or after 10 failed status reads,
                    ' reading once a second.
                    Dim cnt As Integer = 0
                    ' Only failed reads advance cnt, so Waiting or Running keeps polling. Ten
                    ' failed reads at Timeout 5000 can take up to about 60 s including the
                    ' one-second sleeps.
                    While 1 = 1
                        Dim BackupStatus As FGGeneral.ActionResult = CiscoGetCopyStatusBySNMP_NetworkAgent(NetworkagentID, device, Cred, SessionID, Timeout)
                        If Not IsNothing(BackupStatus) Then
                            If BackupStatus.Status Then
                                Console.WriteLine(BackupStatus.StatusText)
                                Select Case BackupStatus.StatusText
                                    Case "Failed"
                                        'Failed writing, config may be to large
                                        Result.Status = False
                                        Result.StatusText = "Failed to copy running-config to TFTP Server"
                                        Exit While
                                    Case "Running", "Waiting"

                                    ' Compared against the two-l "Successfull" from
                                    ' CiscoGetCopyStatusBySNMP_NetworkAgent.
                                    Case "Successfull"
                                        Result.Status = True
                                        Result.StatusText = "Sucessfully copied running-config to TFTP Server"
                                        Exit While
                                End Select
                            Else
                                Console.WriteLine(BackupStatus.StatusText)
                                ' Counting happens only in this branch, where the read returned
                                ' Status False.
                                cnt = cnt + 1
                            End If

                        End If
                        ' At the limit Status is set False with a fixed message, ending the loop.
                        If cnt = 10 Then
                            Result.Status = False
                            Result.StatusText = "Failed to get backupstatus from device"
                            Exit While
                        End If

                        System.Threading.Thread.Sleep(1000)
                    End While


                Else
                    ' The SET's own StatusText is kept in DataString for the caller.
                    Result.DataString.Add(SNMPResult.StatusText)
                    Result.Status = False
                    Result.StatusText = "Failed to Copy running-config to TFTP Server"
                End If
            End If

            Return Result
        Catch ex As Exception
            Result.Status = False
            Result.StatusText = "Failed CiscoCopyRunningConfigToTFTPByNetworkAgent " & ex.Message.ToString()
            Return Result

        End Try
    End Function

    ''' <summary>
    ''' FTP through the talritix. BackupCredentials is required for the login columns, and the
    ''' function returns before any SNMP call without it. The SET always uses 10000 ms.
    ''' </summary>
    Public Function CiscoCopyRunningConfigToFTPBySNMP_NetworkAgent(ByVal NetworkagentID As String, ByVal device As String, ByVal Cred As FGGeneral.DeviceCredential, ByVal BackupLocation As NetworkBackupLocation, ByVal Timeout As Integer) As FGGeneral.ActionResult
        ' Sends protocol 2 with the login columns taken from BackupLocation.BackupCredentials. As
        ' in the SFTP variant, BackupLocation.TransferType is not read.
        Dim SNMPCommandTable As List(Of FGGeneral.SNMP_Data_Value) = New List(Of FGGeneral.SNMP_Data_Value)
        Dim Result As FGGeneral.ActionResult = New FGGeneral.ActionResult
        Dim SNMPCredentials As FGGeneral.DeviceCredential

        Try
            ' The file name below is device_<yyyyMMdd><hour><minute>.conf. Hour and minute are
            ' appended without padding, so 11:05 gives "115".
            Dim SessionID As Integer = FGGeneral.mdSyslogFunctions.getRandomInt(1, 254)

            'creating backup file name
            Dim filename As String = device & "_" & System.DateTime.Now.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & System.DateTime.Now.Hour & System.DateTime.Now.Minute & ".conf"

            ' SNMPCredentials supplies only the username and password columns; the SETs themselves
            ' use Cred.
            If Not IsNothing(BackupLocation.BackupCredentials) Then
                SNMPCredentials = BackupLocation.BackupCredentials
            Else
                Result.Status = False
                Result.StatusText = "Failed to Copy running-config, no Backup Credentials supplied."
                Return Result
            End If

            '1.3.6.1.4.1.9.9.96.1.1.1.1.14.1999 : 6 = Destroy
            Dim SNMPVariable6 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.14." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_Integer, 6)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.2.1999 : 2 = FTP, 1 = TFTP
            Dim SNMPVariable7 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.2." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_Integer, 2)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.3.1999 : 4 = Running-Config
            Dim SNMPVariable8 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.3." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_Integer, 4)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.4.1999 : Destination file type
            Dim SNMPVariable9 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.4." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_Integer, 1)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.5.1999 : IPAddress of backupserver
            Dim SNMPVariable10 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.5." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_IP, BackupLocation.IP)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.6.1999 : Filename 
            Dim SNMPVariable11 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.6." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_String, filename)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.7.1999 : FTP username
            Dim SNMPVariable12 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.7." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_String, SNMPCredentials.Username)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.8.1999 : FTP password
            Dim SNMPVariable13 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.8." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_String, SNMPCredentials.Password)
            '1.3.6.1.4.1.9.9.96.1.1.1.1.14.1999 : 4 = CreateAndGo (creates the row and starts the copy)
            Dim SNMPVariable14 As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.96.1.1.1.1.14." & SessionID.ToString(), FGGeneral.SNMP_DataType.SNMP_Integer, 4)

            ' Destroy in its own SET first, the column values including login, then createAndGo last.
            mgr.NetworkAgent_SNMPSet(NetworkagentID, device, New List(Of FGGeneral.SNMP_Data_Value) From {SNMPVariable6}, Cred, 10000)
            ' Column values in the same order as the other agent variants, with the row-status
            ' varbind last.
            SNMPCommandTable.Add(SNMPVariable7)
            SNMPCommandTable.Add(SNMPVariable8)
            SNMPCommandTable.Add(SNMPVariable9)
            SNMPCommandTable.Add(SNMPVariable10)
            SNMPCommandTable.Add(SNMPVariable11)
            SNMPCommandTable.Add(SNMPVariable12)
            SNMPCommandTable.Add(SNMPVariable13)
            SNMPCommandTable.Add(SNMPVariable14)

            ' The create SET uses Cred and a fixed 10000 ms timeout.
            Dim SNMPResult As FGGeneral.SNMP_Data = mgr.NetworkAgent_SNMPSet(NetworkagentID, device, SNMPCommandTable, Cred, 10000)

            'Check Result of configure backup from device
            If Not IsNothing(SNMPResult) Then
                If SNMPResult.Status Then

                    ' This poll ends on Failed or Successfull, or after 10 failed status reads,
                    ' reading once a second.
                    Dim cnt As Integer = 0
                    ' Only failed reads advance cnt, so the loop ends on Failed, Successfull or
                    ' the tenth failed read. Waiting and Running keep it polling without a bound.
                    While 1 = 1
                        Dim BackupStatus As FGGeneral.ActionResult = CiscoGetCopyStatusBySNMP_NetworkAgent(NetworkagentID, device, Cred, SessionID, Timeout)
                        If Not IsNothing(BackupStatus) Then
                            If BackupStatus.Status Then
                                Console.WriteLine(BackupStatus.StatusText)
                                Select Case BackupStatus.StatusText
                                    Case "Failed"
                                        'Failed writing, config may be to large
                                        Result.Status = False
                                        Result.StatusText = "Failed to copy running-config to FTP Server"
                                        Exit While
                                    Case "Running", "Waiting"

                                    ' This case text must stay in step with the "Successfull"
                                    ' spelling set for state 3 by the agent status reader.
                                    Case "Successfull"
                                        Result.Status = True
                                        Result.StatusText = "Sucessfully copied running-config to FTP Server"
                                        Exit While
                                End Select
                            Else
                                Console.WriteLine(BackupStatus.StatusText)
                                ' Counted only when the status read itself failed.
                                cnt = cnt + 1
                            End If

                        End If
                        ' Ten failed reads end the loop with Status False and a fixed message.
                        If cnt = 10 Then
                            Result.Status = False
                            Result.StatusText = "Failed to get backupstatus from device"
                            Exit While
                        End If

                        System.Threading.Thread.Sleep(1000)
                    End While


                Else
                    ' The SET's StatusText is preserved in DataString.
                    Result.DataString.Add(SNMPResult.StatusText)
                    Result.Status = False
                    Result.StatusText = "Failed to Copy running-config to FTP Server"
                End If
            End If

            Return Result
        Catch ex As Exception
            Result.Status = False
            Result.StatusText = "Failed CiscoCopyRunningConfigToTFTPByNetworkAgent " & ex.Message.ToString()
            Return Result

        End Try


    End Function


    ''' <summary>
    ''' For each device returned under the fixed OID prefix, picks those whose IP starts with the
    ''' ASABackupNetwork setting and that have a web credential. It then sends a URL-encoded "copy
    ''' /noconfirm running-config" CLI command through mgr.getPIX_CLI, logging in with that web
    ''' credential. No SNMP is used on this path, and no result is checked.
    ''' </summary>
    Public Sub CiscoBackupToFTPByWebProtocol()
        Dim devices As List(Of DeviceSettings) = mgr.getDeviceSettingsByDeviceOID("1.3.6.1.4.1.9")

        Dim TestBackup As NetworkBackupLocation
        TestBackup = New NetworkBackupLocation

        For Each d As DeviceSettings In devices
            Console.WriteLine("IP : " & d.IPAddress & " " & d.SNMP_SysObjectID)
            ' StartsWith is a plain text prefix test, so a setting of "a.b.1" also matches devices
            ' at "a.b.10" or "a.b.100".
            If d.IPAddress.StartsWith(My.Settings.ASABackupNetwork) Then
                ' Both a non-empty CredentialWeb_ID and a loaded CredentialWeb object are required
                ' before any command is built.
                If Not String.IsNullOrEmpty(d.CredentialWeb_ID) Then
                    If IsNothing(d.CredentialWeb) = False Then
                        Console.WriteLine("Backup Configuration " & d.IPAddress)

                        Dim Credentials As FGGeneral.DeviceCredential
                        Credentials = d.CredentialWeb

                        If Not IsNothing(Credentials) Then
                            Dim Protocol As String = "ftp"
                            Dim Username As String = "cisco"
                            Dim Password As String = "<backup-password>"

                            Dim FTPServer As String = "10.1.101.211"
                            Dim ConfigType As String = "STARTUP"
                            ' The file name is DeviceID, then ConfigType, then the text returned
                            ' by DateTimeToUtc for the MSSQL database type, with ".conf" appended.
                            ' ConfigType only labels the file; the copy source in Cmd is fixed.
                            Dim ConfigFile As String = d.DeviceID & "_" & ConfigType & "_" & FGGeneral.mdSyslogFunctions.DateTimeToUtc(Date.Now, FGGeneral.DatabaseType.MSSQL) & ".conf"

                            Dim TFTPServer As String = "10.1.101.211"
                            Dim Cmd As String

                            ' HttpUtility.UrlEncode turns spaces into "+" and percent-encodes ":",
                            ' "/" and "@", so "copy /noconfirm" becomes "copy+%2fnoconfirm" and
                            ' the FTP URL is encoded as a whole.
                            Cmd = HttpUtility.UrlEncode("copy /noconfirm running-config " & Protocol & "://" & Username & ":" & Password & "@" & FTPServer & "/" & ConfigFile)

                            ' The CLI login uses the device's web credential, including its Port;
                            ' the FTP login is embedded in Cmd itself.
                            mgr.getPIX_CLI(Credentials.Username, Credentials.Password, d.IPAddress, Cmd, Credentials.Port)

                        End If
                    End If
                End If
            End If
        Next

    End Sub

#Region "Copy to FTP"

    ''' <summary>
    ''' Same CLI copy path as CiscoBackupToFTPByWebProtocol, but devices are filtered by the
    ''' CiscoBackupNetwork prefix setting and by the SNMP credential. The SNMP credential's
    ''' Username, Password and Port are then used for the CLI login. Results of getPIX_CLI are not
    ''' inspected.
    ''' </summary>
    Public Sub CiscoBackupToFTPByFTP()
        Dim devices As List(Of DeviceSettings) = mgr.getDeviceSettingsByDeviceOID("1.3.6.1.4.1.9")

        'Backup Credentials
        Dim BackupCred As New FGGeneral.DeviceCredential
        BackupCred.CredentialType = 11
        BackupCred.Name = ""
        BackupCred.Username = "cisco"
        BackupCred.Password = "<backup-password>"

        Dim TestBackup As NetworkBackupLocation
        TestBackup = New NetworkBackupLocation
        TestBackup.IP = "10.1.101.211"
        TestBackup.TransferType = TransferProtocol.FTP
        TestBackup.BackupCredentials = BackupCred

        For Each d As DeviceSettings In devices
            Console.WriteLine("IP : " & d.IPAddress & " " & d.SNMP_SysObjectID)
            ' A plain text prefix test against the CiscoBackupNetwork setting, with the same
            ' prefix caveat as the web variant.
            If d.IPAddress.StartsWith(My.Settings.CiscoBackupNetwork) Then
                If Not String.IsNullOrEmpty(d.CredentialSNMP_ID) Then
                    If IsNothing(d.CredentialSNMP) = False Then
                        Console.WriteLine("Backup Configuration " & d.IPAddress)

                        Dim Credentials As FGGeneral.DeviceCredential
                        Credentials = d.CredentialSNMP

                        If Not IsNothing(Credentials) Then
                            Dim Protocol As String = "ftp"
                            Dim Username As String = "cisco"
                            Dim Password As String = "<backup-password>"

                            Dim FTPServer As String = "10.1.101.211"
                            Dim ConfigType As String = "STARTUP"
                            Dim ConfigFile As String = d.DeviceID & "_" & ConfigType & "_" & FGGeneral.mdSyslogFunctions.DateTimeToUtc(Date.Now, FGGeneral.DatabaseType.MSSQL) & ".conf"

                            Dim TFTPServer As String = "10.1.101.211"
                            Dim Cmd As String

                            ' Encoded exactly as in the web variant: spaces become "+" and ":",
                            ' "/" and "@" are percent-encoded.
                            Cmd = HttpUtility.UrlEncode("copy /noconfirm running-config " & Protocol & "://" & Username & ":" & Password & "@" & FTPServer & "/" & ConfigFile)

                            mgr.getPIX_CLI(Credentials.Username, Credentials.Password, d.IPAddress, Cmd, Credentials.Port)

                        End If
                    End If
                End If
            End If
        Next


    End Sub

#End Region

    ''' <summary>
    ''' Runs the agent TFTP copy for each device under the fixed OID prefix that has no
    ''' NetworkAgentID of its own, a non-empty IP, and an SNMP credential with a write community. It
    ''' waits 5000 ms per status read, and the ActionResult of each copy is discarded.
    ''' </summary>
    Public Sub TestCiscoBackupRunningConfigToTFTP()
        Try

            Dim devices As List(Of DeviceSettings) = mgr.getDeviceSettingsByDeviceOID("1.3.6.1.4.1.9")

            Dim TestBackup As NetworkBackupLocation
            TestBackup = New NetworkBackupLocation
            TestBackup.IP = "10.1.101.211"
            TestBackup.TransferType = TransferProtocol.TFTP

            For Each d As DeviceSettings In devices
                Console.WriteLine("IP : " & d.IPAddress & " " & d.SNMP_SysObjectID)

                ' Only devices without their own agent pass this test, yet the call below sends
                ' through the NetworkAgentID in scope here rather than d.NetworkAgentID.
                If String.IsNullOrEmpty(d.NetworkAgentID) Then
                    If Not String.IsNullOrEmpty(d.IPAddress) Then
                        If Not String.IsNullOrEmpty(d.CredentialSNMP_ID) Then
                            If IsNothing(d.CredentialSNMP) = False Then
                                Console.WriteLine("Backup Configuration " & d.IPAddress)

                                Dim Credentials As FGGeneral.DeviceCredential
                                Credentials = d.CredentialSNMP

                                If Not IsNothing(Credentials) Then
                                    ' A write community is required because the copy is started by
                                    ' SNMP SETs; devices without one are only reported on the
                                    ' console.
                                    If Not String.IsNullOrEmpty(Credentials.CommunityWrite) Then
                                        CiscoCopyRunningConfigToTFTPBySNMP_NetworkAgent(NetworkAgentID, d.IPAddress, Credentials, TestBackup, 5000)
                                    Else
                                        Console.WriteLine("No SNMP Write Community configured.")
                                    End If 'No Write Community
                                Else
                                    Console.WriteLine("No SNMP Community configured.")
                                End If 'No Community Configured
                            End If
                        End If
                    End If ' If IP and SNMPID
                End If 'No NetworkAgent
            Next

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Runs the agent FTP copy only for the device whose IP equals the CiscoBackupDevice setting
    ''' exactly, with the login from BackupCred. The result is discarded and exceptions end the sub
    ''' silently.
    ''' </summary>
    Public Sub TestCiscoBackupRunningConfigToFTPBySNMP_NetworkAgent()
        Try

            Dim devices As List(Of DeviceSettings) = mgr.getDeviceSettingsByDeviceOID("1.3.6.1.4.1.9")

            'Backup Credentials
            Dim BackupCred As New FGGeneral.DeviceCredential
            BackupCred.CredentialType = 11
            BackupCred.Name = ""
            BackupCred.Username = "cisco"
            BackupCred.Password = "<backup-password>"

            Dim TestBackup As NetworkBackupLocation
            TestBackup = New NetworkBackupLocation
            TestBackup.IP = "10.1.101.211"
            TestBackup.TransferType = TransferProtocol.FTP
            TestBackup.BackupCredentials = BackupCred

            For Each d As DeviceSettings In devices
                Console.WriteLine("IP : " & d.IPAddress & " " & d.SNMP_SysObjectID)

                ' An exact string comparison, so at most the devices whose IP text matches the
                ' setting exactly are processed.
                If d.IPAddress = My.Settings.CiscoBackupDevice Then
                    If Not String.IsNullOrEmpty(d.CredentialSNMP_ID) Then
                        If IsNothing(d.CredentialSNMP) = False Then
                            Console.WriteLine("Backup Configuration " & d.IPAddress)

                            Dim Credentials As FGGeneral.DeviceCredential
                            Credentials = d.CredentialSNMP

                            If Not IsNothing(Credentials) Then
                                If Not String.IsNullOrEmpty(Credentials.CommunityWrite) Then
                                    CiscoCopyRunningConfigToFTPBySNMP_NetworkAgent(NetworkAgentID, d.IPAddress, Credentials, TestBackup, 5000)
                                Else
                                    Console.WriteLine("No SNMP Write Community configured.")
                                End If 'No Write Community
                            Else
                                Console.WriteLine("No SNMP Community configured.")
                            End If 'No Community Configured
                        End If

                    End If ' If IP and SNMPID
                End If
            Next

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' With device given, loads only that device's settings; otherwise it loads every device under
    ''' the fixed OID prefix. It prints an analysis, waits for a key, then goes through devices
    ''' without an agent, with an IP, an SNMP credential, Status Up and a write community. With
    ''' Verify True it only reports them; otherwise it runs the direct FTP copy and prints the
    ''' outcome.
    ''' </summary>
    Public Sub TestCiscoBackupRunningConfigToFTPBySNMP(ByVal Verify As Boolean, Optional device As String = "")
        Try

            Dim devices As List(Of DeviceSettings) = New List(Of DeviceSettings)
            If Not String.IsNullOrEmpty(device) Then
                ' getDeviceSettings' result is added without a Nothing test, so a lookup that
                ' returns Nothing leads to an exception later that the empty Catch absorbs.
                devices.Add(mgr.getDeviceSettings(device))
            Else
                devices = mgr.getDeviceSettingsByDeviceOID("1.3.6.1.4.1.9")
            End If


            'Backup Credentials
            Dim BackupCred As New FGGeneral.DeviceCredential
            BackupCred.CredentialType = 11
            BackupCred.Name = ""
            BackupCred.Username = "cisco"
            BackupCred.Password = "<backup-password>"

            Dim TestBackup As NetworkBackupLocation
            TestBackup = New NetworkBackupLocation
            TestBackup.IP = "10.49.103.190"
            TestBackup.TransferType = TransferProtocol.FTP
            TestBackup.BackupCredentials = BackupCred
            Console.WriteLine("")
            Console.WriteLine("Found " & devices.Count & " Cisco devices")

            Console.WriteLine("")
            Console.WriteLine("Analyzing Devices before Copy")
            ' Only prints counts and a list; it does not remove any device from the list processed
            ' below.
            AnalyseDeviceSettingsBeforeCopy(devices)


            Console.WriteLine("")
            Console.Write("Press Any Key to continue")
            ' ReadKey blocks until a key is pressed, so this sub only proceeds when run with an
            ' interactive console.
            Console.ReadKey()

            For Each d As DeviceSettings In devices
                Console.WriteLine("IP : " & d.IPAddress & " " & d.SNMP_SysObjectID)

                'Check if Device is already assign to TalriTix
                If String.IsNullOrEmpty(d.NetworkAgentID) Then
                    If Not String.IsNullOrEmpty(d.IPAddress) Then
                        If Not String.IsNullOrEmpty(d.CredentialSNMP_ID) Then
                            If Not IsNothing(d.CredentialSNMP) Then
                                ' Devices whose status is not Up are skipped without any console
                                ' message.
                                If d.Status = DeviceStatus.StatusUp Then 'Check if Device Is UP
                                    If Verify Then
                                        Console.WriteLine("  Verified device " & d.IPAddress & " ready for backup")
                                    Else
                                        Console.WriteLine("  Backup Configuration " & d.IPAddress)
                                    End If

                                    Dim Credentials As FGGeneral.DeviceCredential
                                    Credentials = d.CredentialSNMP
                                    If Not IsNothing(Credentials) Then
                                        If Not String.IsNullOrEmpty(Credentials.CommunityWrite) Then
                                            ' In verify mode the write-community check still runs
                                            ' and reports a missing community, but no copy is
                                            ' attempted.
                                            If Not Verify Then
                                                ' Uses the direct path from this host with the
                                                ' device's SNMP credential, the FTP location whose
                                                ' BackupCredentials supply the login, and 5000 ms
                                                ' per SNMP request.
                                                Dim result As FGGeneral.ActionResult = CiscoCopyRunningConfigToFTPBySNMP(d.IPAddress, Credentials, TestBackup, 5000)
                                                If Not IsNothing(result) Then
                                                    If result.Status Then
                                                        Console.WriteLine("Status for " & d.IPAddress & " " & result.StatusText)
                                                    Else
                                                        Console.WriteLine("Status for " & d.IPAddress & " " & result.StatusText)
                                                        ' DataString is printed only on failure; it can hold
                                                        ' the assigned file name, the SET error text and the
                                                        ' poll-limit note.
                                                        If Not IsNothing(result.DataString) Then
                                                            For Each line In result.DataString
                                                                Console.WriteLine(" " & line)
                                                            Next
                                                        End If

                                                    End If
                                                End If
                                            End If

                                        Else
                                            Console.WriteLine("    No SNMP Write Community configured.")
                                        End If 'No Write Community
                                    Else
                                        Console.WriteLine("    No SNMP Community configured.")
                                    End If 'No Community Configured

                                End If 'not Down Device
                            Else
                                Console.WriteLine("    No SNMP Device Credentials supplied.")
                            End If 'Has No Credentials
                        Else
                            Console.WriteLine("    No SNMP Device Credentials supplied.")
                        End If 'Has Credentials


                    End If ' If IP and SNMPID

                Else
                    Console.WriteLine("    Device Managed by TalriTix.")
                End If 'No NetworkAgent

            Next

        Catch ex As Exception

        End Try


    End Sub


    ''' <summary>
    ''' Counts active devices that are up and active devices that are down, then lists every device
    ''' that has no SNMP credential or an empty write community, by host name when set and by IP
    ''' otherwise. Both branches end with the same ready message, and exceptions are swallowed.
    ''' </summary>
    Public Sub AnalyseDeviceSettingsBeforeCopy(ByVal DeviceList As List(Of DeviceSettings))
        Try

            ' Inactive devices fall in neither count; VB's And evaluates both enum comparisons on
            ' each device.
            Dim DevicesUp As Integer = DeviceList.AsEnumerable.Count(Function(d As DeviceSettings) d.Status = DeviceStatus.StatusUp And d.State = DeviceState.Active)
            Dim DevicesDown As Integer = DeviceList.AsEnumerable.Count(Function(d As DeviceSettings) d.Status = DeviceStatus.StatusDown And d.State = DeviceState.Active)

            Console.WriteLine("Device Up " & DevicesUp)
            Console.WriteLine("Device Down " & DevicesDown)

            Dim DeviceListWriteComm As List(Of DeviceSettings)
            ' OrElse stops before reading CommunityWrite when CredentialSNMP is Nothing, so
            ' devices without a credential are listed instead of throwing. This list is not
            ' filtered by State, so inactive devices appear too.
            DeviceListWriteComm = DeviceList.Where(Function(d As DeviceSettings) IsNothing(d.CredentialSNMP) OrElse String.IsNullOrEmpty(d.CredentialSNMP.CommunityWrite)).ToList()

            Console.WriteLine("")
            If DeviceListWriteComm.Count > 0 Then

                Console.WriteLine("Found " & DeviceListWriteComm.Count & " devices where the SNMP Write Community is not configured!")
                Console.WriteLine("")
                Console.WriteLine("  Device List with No SNMP Write Credentials")

                For Each d As DeviceSettings In DeviceListWriteComm
                    ' Falls back to the IP only when HostName is Nothing or empty.
                    If String.IsNullOrEmpty(d.HostName) Then
                        Console.WriteLine("   Device " & d.IPAddress)
                    Else
                        Console.WriteLine("   Device " & d.HostName)
                    End If

                Next
                Console.WriteLine("All devices has been analysed and are ready for backup.......")

            Else
                Console.WriteLine("All devices has been analysed and are ready for backup.......")

            End If


        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Runs the agent SFTP copy for the device whose IP equals the CiscoBackupDevice setting, with
    ''' BackupCred as the login. The SFTP variant writes protocol 5 itself, so
    ''' TestBackup.TransferType does not change what is sent.
    ''' </summary>
    Public Sub TestCiscoBackupRunningConfigToSFTPBySNMP()
        Try

            Dim devices As List(Of DeviceSettings) = mgr.getDeviceSettingsByDeviceOID("1.3.6.1.4.1.9")

            'Backup Credentials
            Dim BackupCred As New FGGeneral.DeviceCredential
            BackupCred.CredentialType = 11
            BackupCred.Name = ""
            BackupCred.Username = "cisco"
            BackupCred.Password = "<backup-password>"

            Dim TestBackup As NetworkBackupLocation
            TestBackup = New NetworkBackupLocation
            TestBackup.IP = "10.1.101.122"
            TestBackup.TransferType = TransferProtocol.SFTP
            TestBackup.BackupCredentials = BackupCred

            For Each d As DeviceSettings In devices
                Console.WriteLine("IP : " & d.IPAddress & " " & d.SNMP_SysObjectID)

                ' Exact match against the setting, so any other device in the list is only printed
                ' and skipped.
                If d.IPAddress = My.Settings.CiscoBackupDevice Then
                    If Not String.IsNullOrEmpty(d.CredentialSNMP_ID) Then
                        If IsNothing(d.CredentialSNMP) = False Then
                            Console.WriteLine("Backup Configuration " & d.IPAddress)

                            Dim Credentials As FGGeneral.DeviceCredential
                            Credentials = d.CredentialSNMP

                            If Not IsNothing(Credentials) Then
                                If Not String.IsNullOrEmpty(Credentials.CommunityWrite) Then
                                    ' The returned ActionResult is not kept, so this sub reports
                                    ' the outcome only through the copy function's console lines.
                                    CiscoCopyRunningConfigToSFTPBySNMP_NetworkAgent(NetworkAgentID, d.IPAddress, Credentials, TestBackup, 5000)

                                Else
                                    Console.WriteLine("No SNMP Write Community configured.")
                                End If 'No Write Community
                            Else
                                Console.WriteLine("No SNMP Community configured.")
                            End If 'No Community Configured
                        End If
                    End If
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub
End Module
