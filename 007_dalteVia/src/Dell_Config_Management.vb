Imports FGGeneral
''' <summary>
''' Drives an upload of a device configuration file and then watches the device's copy operation,
''' all over SNMP. The driver function sets up backup locations and credentials and sends an upload
''' request for each one it uses. It stops at the first request whose result is missing or has a
''' false Status. It then polls the device's copy state until it reports success or failure. The
''' request builder turns a backup location and an optional destination credential into an ordered
''' list of SNMP values, and sends the whole list in one set call. The same SNMP credential
''' authenticates every device call.
''' </summary>
Module Dell_Config_Management
    ''' <summary>
    ''' Sends a TFTP upload and then an SCP upload of the same file to the same device, returning
    ''' the first failing or missing result. Only when both succeed does it go on to query copy
    ''' information and enter the polling loop.
    ''' </summary>
    Function DellCopyConfiguraiton()
        Try
            Dim backup As New NetworkBackupLocation
            backup.TransferType = TransferProtocol.TFTP
            backup.IP = "172.16.1.30"
            Dim ftpbackup As New NetworkBackupLocation
            ftpbackup.TransferType = TransferProtocol.FTP
            ftpbackup.IP = "172.16.1.30"
            Dim scpbackup As New NetworkBackupLocation
            scpbackup.TransferType = TransferProtocol.SCP
            scpbackup.IP = "172.16.1.30"

            ' The SSH-typed credential is used only as the destination login for the SCP upload.
            ' The SNMP credential with a write community authenticates every request to the
            ' device.
            Dim ftpusername As New DeviceCredential
            ftpusername.CredentialType = DeviceCredentialType.SSH
            ftpusername.Username = "backupuser"
            ftpusername.Password = "<PASSWORD>"
            Dim cred As New DeviceCredential
            cred.CredentialType = DeviceCredentialType.SNMP
            cred.CommunityWrite = "public"

            ' The TFTP upload needs no backup credential.
            Dim SetResult As FGGeneral.SNMP_Data = NetworkAgentDellAgentTransferUploadToServer("10.1.101.9", cred, "DellFTPTest.txt", backup)
            ' IsNothing is tested first, so OrElse never reads Status on a missing result.
            If IsNothing(SetResult) OrElse SetResult.Status = False Then Return SetResult
            ' The SCP upload passes the SSH credential, which supplies the destination user and
            ' password.
            SetResult = NetworkAgentDellAgentTransferUploadToServer("10.1.101.9", cred, "DellFTPTest.txt", scpbackup, ftpusername)
            If IsNothing(SetResult) OrElse SetResult.Status = False Then Return SetResult


            ' The result of this query is not kept; the loop below relies only on the copy state.
            NetworkAgentGetCopyConfigInformation("10.1.101.9", cred)
            ' The loop polls the copy state every 5000 ms until the copy fails or succeeds.
            Do
                ' Any state other than Failed or Successful, including an unexpected string, keeps
                ' the loop running, and it has no attempt limit.
                Dim CopyState As String = NetworkAgentCopyConfig_GetCopyState("10.1.101.9", cred, 101)
                If CopyState = "Failed" Then
                    ' On failure the cause is queried but its result is discarded before the loop
                    ' exits.
                    NetworkAgentCopyConfig_GetFailCause("10.1.101.9", cred, 101)
                    Exit Do
                End If
                If CopyState = "Successful" Then Exit Do
                Threading.Thread.Sleep(5000)

            Loop
        Catch ex As Exception
            ' A bare Throw rethrows the original exception with its stack trace intact.
            Throw

        End Try
    End Function

    ''' <summary>
    ''' Builds one SNMP set request that describes an upload of ConfigurationFileName to
    ''' BackupLocation, then sends it to DeviceIP.
    ''' </summary>
    Function NetworkAgentDellAgentTransferUploadToServer(ByVal DeviceIP As String, ByVal SNMPCred As FGGeneral.DeviceCredential, ByVal ConfigurationFileName As String, ByVal BackupLocation As NetworkBackupLocation, Optional ByVal BackupCredential As FGGeneral.DeviceCredential = Nothing) As FGGeneral.SNMP_Data

        ' The values go into the set request in the order they are added to this list.
        Dim SNMPList As New List(Of SNMP_Data_Value)
        Try
            Dim transferProtValue As Integer
            ' TFTP maps to 1, SFTP to 5 and SCP to 6; any other type, such as FTP, leaves the
            ' value at 0.
            Select Case BackupLocation.TransferType
                Case TransferProtocol.TFTP
                    transferProtValue = 1
                Case TransferProtocol.SFTP
                    transferProtValue = 5
                Case TransferProtocol.SCP
                    transferProtValue = 6
            End Select
            'agent-transfer-source-protocol(1)
            Dim value As New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.674.10895.5000.2.6132.1.1.1.2.9.1.1", FGGeneral.SNMP_DataType.Int, transferProtValue)
            SNMPList.Add(value)
            'agent-transfer-source-path(3)
            Dim value2 As New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.674.10895.5000.2.6132.1.1.1.2.9.1.3", FGGeneral.SNMP_DataType.String, "/")
            SNMPList.Add(value2)
            'agent-transfer-source-file(4)
            Dim value3 As New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.674.10895.5000.2.6132.1.1.1.2.9.1.4", FGGeneral.SNMP_DataType.String, ConfigurationFileName)
            SNMPList.Add(value3)
            'agent-transfer-remote-operation-type(5)
            Dim value4 As New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.674.10895.5000.2.6132.1.1.1.2.9.1.5", FGGeneral.SNMP_DataType.Int, 3)
            SNMPList.Add(value4)
            'transaction-state(8)
            Dim value5 As New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.674.10895.5000.2.6132.1.1.1.2.9.1.8", FGGeneral.SNMP_DataType.Int, 1)
            SNMPList.Add(value5)
            'agent-transfer-dest-address(9)
            Dim value6 As New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.674.10895.5000.2.6132.1.1.1.2.9.1.9", FGGeneral.SNMP_DataType.Inet, BackupLocation.IP)
            SNMPList.Add(value6)
            'agent-transfer-dest-user(11)
            If (BackupLocation.TransferType = TransferProtocol.SCP Or BackupLocation.TransferType = TransferProtocol.SFTP) AndAlso Not IsNothing(BackupCredential) Then
                Dim value7 As New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.674.10895.5000.2.6132.1.1.1.2.9.1.11", FGGeneral.SNMP_DataType.String, BackupCredential.Username)
                SNMPList.Add(value7)
                'agent-transfer-dest-password(12)
                Dim value8 As New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.674.10895.5000.2.6132.1.1.1.2.9.1.12", FGGeneral.SNMP_DataType.String, BackupCredential.Password)
                SNMPList.Add(value8)
            End If
            'agent-transfer-create-row(6)
            Dim value9 As New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.674.10895.5000.2.6132.1.1.1.2.9.1.6", FGGeneral.SNMP_DataType.Int, 1)
            SNMPList.Add(value9)

            ' All values go in a single set call, with 10000 passed as the timeout argument.
            Return mgr.NetworkAgent_SNMPSet(NetworkAgentID, DeviceIP, SNMPList, SNMPCred, 10000)
        Catch ex As Exception
            Throw

        End Try
    End Function


    Function agentTransferGetStatus()

    End Function
End Module
