Imports System.ServiceModel.Description
Imports System.Xml.Serialization
Imports System.IO
Imports System.Net
Imports FGGeneral

Module Startup

    Public AllowedIP As New List(Of IPAddress)
    Public LogConfList As New List(Of SyslogLogConfiguration)
    Public AgentPath As String
    Public AgentUniqeID As String
    Public LogPath As String
    Public Logger As LogfileLogging
    Public Mongo As MongoDB_COntext
    Public SysLogList As New List(Of AsyncServer)

    ''' <summary>
    ''' Runs start-up and, once a configuration has loaded, never returns: both branches end in an
    ''' endless one-second sleep, so it must run on its own thread. The order is: read the file, set
    ''' the agent IP, call InitReconnectTimer, build the allow list and log path, start the
    ''' listeners, then save, so that defaults filled in here are written back. Any exception is
    ''' written to the debug event log and the sub ends.
    ''' </summary>
    Public Sub StartGartaDorWorkerThread()
        Try
            AgentPath = My.Application.Info.DirectoryPath
            ' debug log to eventviewer.
            mddefaults.initDebugEventlog()
            ' An empty application directory skips all start-up work.
            If AgentPath <> "" Then

                ' Without a config file, CreateNewAgentConfiguration writes defaults and the sub
                ' returns with no listeners running.
                If IO.File.Exists(AgentPath & "\networkagent.conf") Then

                    'Lees de configuratie.
                    If LoadConfiguration() Then
                        mddefaults.DebugEventlog.WriteEntry("Network Agent Configuration Loaded", EventLogEntryType.Information, 503)

                        ' AgentIP is replaced by the local lookup on every start, so the value
                        ' stored in the file is not used here.
                        AgentConfiguration.AgentIP = getLocalIPAddress()

                        ' start a tSyslogClient conneciton to the server.
                        InitReconnectTimer()

                        If AgentConfiguration.EnableSyslogServer = True Then
                            ' LogConfList takes the same list object as the configuration, so
                            ' SyslogReceived reads the loaded rules directly.
                            LogConfList = AgentConfiguration.LogConfigurations
                            If Not IsNothing(AgentConfiguration) Then
                                If Not IsNothing(AgentConfiguration.AllowedIP) Then
                                    If AgentConfiguration.AllowedIP.Count = 0 Then
                                        AgentConfiguration.AllowedIP.Add("0.0.0.0")
                                    End If

                                    For Each IP As String In AgentConfiguration.AllowedIP

                                        If IP = "0.0.0.0" Then
                                            AllowedIP.Add(IPAddress.Any)
                                        Else
                                            ' IPAddress.Parse throws on a malformed entry; the
                                            ' outer Catch then logs it and start-up ends before
                                            ' any listener is started.
                                            AllowedIP.Add(IPAddress.Parse(IP))
                                        End If
                                    Next


                                End If
                                ' A missing LogPath defaults to a Logs folder beside the
                                ' executable, and it is stored in the configuration so that the
                                ' save below keeps it.
                                If String.IsNullOrEmpty(AgentConfiguration.LogPath) = True Then
                                    Directory.CreateDirectory(AgentPath & "\Logs")
                                    AgentConfiguration.LogPath = AgentPath & "\Logs"
                                End If
                                LogPath = AgentConfiguration.LogPath
                                ' start the Log filewriter
                                If Directory.Exists(LogPath) = False Then
                                    ' A failure here is ignored; the Exists check below then
                                    ' leaves Logger unset.
                                    Try
                                        Directory.CreateDirectory(LogPath)
                                    Catch ex As Exception
                                    End Try
                                End If
                                If Directory.Exists(LogPath) = True Then
                                    Logger = New LogfileLogging(LogFileType.SYSLOG, "Syslog", 5000)
                                End If

                                ' start the SysLogservers
                                For Each SBind As SyslogBinding In AgentConfiguration.SyslogServerBinding
                                    ' The Boolean result is ignored, so a binding that fails to
                                    ' start does not stop the bindings after it.
                                    AddAsyncServerToSyslogList(SBind)
                                Next
                            End If


                            ' save configuration
                            SaveConfiguration()


                            ' Keeps the worker thread alive while the listeners and timer run.
                            Do
                                Threading.Thread.Sleep(1000)
                            Loop

                        Else
                            SaveConfiguration()

                            Do
                                Threading.Thread.Sleep(1000)
                            Loop
                        End If


                    End If ' Leesconfiguratie.

                Else
                    'geeft de standaardwaarde aan vanaf de nieuwe installatie.
                    CreateNewAgentConfiguration()
                End If

            End If ' if Agentpath <> ""

        Catch ex As Exception
            Try
                mddefaults.DebugEventlog.WriteEntry("Error in StartGartaDorWorkerThread " & ex.Message.ToString, EventLogEntryType.Error)
            Catch
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Creates, wires and starts one listener, and adds it to SysLogList only after Start succeeds.
    ''' Any exception returns False, and the server is not kept in the list.
    ''' </summary>
    Public Function AddAsyncServerToSyslogList(ByVal ServerBinding As SyslogBinding) As Boolean
        Try
            Dim tmpSyslog As New AsyncServer(ServerBinding.IPBinding, ServerBinding.PortBinding)
            AddHandler tmpSyslog.AsyncServerError, AddressOf ShowError
            AddHandler tmpSyslog.SyslogReceived, AddressOf SyslogReceived
            tmpSyslog.Start()
            ' Locked because SysLogList is module-level state shared across threads.
            SyncLock SysLogList
                SysLogList.Add(tmpSyslog)
            End SyncLock

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes a default configuration with syslog disabled and one binding on "Any" port 514. Any
    ''' exception is swallowed, so nothing may be written and the caller is not told.
    ''' </summary>
    Public Sub CreateNewAgentConfiguration()

        Try
            LocalIP = getLocalIPAddress()
            AgentConfiguration = New NetworkAgentConfigurationClass
            AgentConfiguration.ReconnectTime = 10
            ' connectToServer reads this value as seconds for all four binding timeouts, so 120
            ' gives two-minute timeouts.
            AgentConfiguration.ConnectionTimeout = 120
            AgentConfiguration.ManagementServer = " "
            AgentConfiguration.Port = 3898
            AgentConfiguration.AgentIP = LocalIP
            AgentConfiguration.AgentMacAddress = LocalMacAddress
            AgentConfiguration.NetworkAgentID = " "
            AgentConfiguration.EnableSyslogServer = False
            Dim newSyslogBind As New SyslogBinding
            newSyslogBind.IPBinding = "Any"
            newSyslogBind.PortBinding = 514
            AgentConfiguration.SyslogServerBinding.Add(newSyslogBind)

            SaveConfiguration()

        Catch ex As Exception

        End Try
    End Sub

    Public Sub ShowError(ByVal SubRoutine As String, ByVal Message As String)

        Try

        Catch ex As Exception

        End Try
    End Sub
    Public Sub DataReceived(ByVal inDatetime As Date, ByVal IPaddress As String, ByVal Data As String, ByVal Bytes As Integer)
        Try

        Catch ex As Exception

        End Try

    End Sub
    Public Sub SyslogReceived(ByVal SyslogData As SyslogPacket)
        Dim Matchfound As SyslogLogConfiguration
        Try
            If Not IsNothing(SyslogData) Then

                ' When several rules share an address, FirstOrDefault makes the first one in the
                ' list win.
                Matchfound = (From f As SyslogLogConfiguration In LogConfList Where f.IPAddress = SyslogData.IPAddress Select f).FirstOrDefault

                If IsNothing(Matchfound) Then
                    Matchfound = (From f As SyslogLogConfiguration In LogConfList Where f.IPAddress = "0.0.0.0" Select f).FirstOrDefault
                End If

                If Not IsNothing(Matchfound) Then
                    If ValidateFilter(SyslogData.ToString, Matchfound) = True Then
                        If Matchfound.LogToFile = True Then

                            ' make new dir if not exist.
                            If Directory.Exists(AgentConfiguration.LogPath & "\" & SyslogData.IPAddress) = False Then
                                ' Each sending device gets its own subfolder under LogPath, named
                                ' after its IP address.
                                Directory.CreateDirectory(AgentConfiguration.LogPath & "\" & SyslogData.IPAddress)
                            End If
                            Dim Newlogdata As New LogFileQueueData
                            Newlogdata.LogFilePath = AgentConfiguration.LogPath & "\" & SyslogData.IPAddress
                            ' Dashes and slashes are removed from the packet's culture-formatted
                            ' short date, which gives one file per device per day.
                            Newlogdata.LogfileName = SyslogData.Date.ToShortDateString.Replace("-", "").Replace("/", "") & ".log"
                            ' LogDate is the time the packet was handled, not the packet's own
                            ' date.
                            Newlogdata.LogDate = Date.Now.ToString
                            Newlogdata.EventData = Trim(SyslogData.ToString)
                            Newlogdata.FileType = LogFileType.SYSLOG
                            Newlogdata.Device = SyslogData.IPAddress
                            Logger.PutToLogQueue(Newlogdata)


                        End If
                        If Matchfound.RelayToServer = True Then
                            If wcfNetworkAgentClient.AgentConnected = True Then
                                ' The packet is not relayed while disconnected.
                                wcfNetworkAgentClient.NetworkAgentSendSyslog(AgentConfiguration.NetworkAgentID, SyslogData)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any error is logged and that packet is skipped; the listener keeps delivering later
            ' packets.
            mddefaults.DebugEventlog.WriteEntry("Error in SyslogReceived " & ex.Message.ToString, EventLogEntryType.Error, 504)
        Finally
            Matchfound = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Passes when the rule has no filters or when any filter string occurs in the packet text.
    ''' String.Contains compares case-sensitively, so the filters {"deny","drop"} pass "...deny
    ''' tcp..." but reject "...DENY...". A rule whose Filter is Nothing throws on Count and returns
    ''' False.
    ''' </summary>
    Public Function ValidateFilter(ByVal SyslogData As String, ByVal SyslogLogFilter As SyslogLogConfiguration) As Boolean
        Try
            If SyslogLogFilter.Filter.Count = 0 Then
                'no filters added, so always return true.
                Return True
            End If

            For Each filter As String In SyslogLogFilter.Filter
                If SyslogData.Contains(filter) = True Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function




    ''' <summary>
    ''' AgentConfiguration is replaced only after deserialization succeeds, so a corrupt file leaves
    ''' the previous value in place; the error is logged and False is returned.
    ''' </summary>
    Public Function LoadConfiguration() As Boolean
        Dim XS As New XmlSerializer(GetType(NetworkAgentConfigurationClass))
        Try
            If IO.File.Exists(AgentPath & "/networkagent.conf") Then
                Using objStream As FileStream = New FileStream(AgentPath & "\networkagent.conf", FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                    Dim tmpConfig As NetworkAgentConfigurationClass = XS.Deserialize(objStream)
                    AgentConfiguration = tmpConfig

                End Using
                Return True
            Else
                Return False

            End If




        Catch ex As Exception
            mddefaults.DebugEventlog.WriteEntry("Error in LoadConfiguration " & ex.Message, System.Diagnostics.EventLogEntryType.Error, 101)
            Return False
        Finally
            XS = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Rewrites the whole file, because FileMode.Create truncates it. Returns False without writing
    ''' when no configuration exists, and also when any write error occurs, which is swallowed.
    ''' </summary>
    Public Function SaveConfiguration() As Boolean
        Try

            If Not IsNothing(AgentConfiguration) Then
                ' A Nothing ManagementServer is replaced with an empty string before serializing.
                If IsNothing(AgentConfiguration.ManagementServer) Then
                    AgentConfiguration.ManagementServer = ""
                End If
                Dim xs As New XmlSerializer(GetType(NetworkAgentConfigurationClass))
                Dim writer As New FileStream(AgentPath & "/networkagent.conf", FileMode.Create)
                Try
                    xs.Serialize(writer, AgentConfiguration)
                Finally
                    ' The stream is closed even if Serialize throws; the outer Catch then returns
                    ' False.
                    writer.Close()
                End Try
                writer = Nothing
                xs = Nothing
            Else
                Return False
            End If
            Return True

        Catch ex As Exception


            Return False
        End Try
    End Function

    ''' <summary>
    ''' Serializes the walk list to Path, replacing any existing file, and echoes the path to the
    ''' console only when running interactively. Errors are logged and return False.
    ''' </summary>
    Public Function SaveSNMPWalk(ByVal Path As String, ByVal SNMPWalkData As List(Of SNMP_Walk_Data)) As Boolean
        Try

            If Not IsNothing(SNMPWalkData) Then
                Dim xs As New XmlSerializer(GetType(List(Of SNMP_Walk_Data)))
                Dim writer As New FileStream(Path, FileMode.Create)
                Try
                    xs.Serialize(writer, SNMPWalkData)
                Finally
                    writer.Close()
                End Try
                writer = Nothing
                xs = Nothing
            Else
                Return False
            End If
            If Environment.UserInteractive = True Then
                Console.WriteLine(Date.Now.ToString & " SaveSNMPWalk: " & Path)

            End If
            Return True

        Catch ex As Exception
            mddefaults.DebugEventlog.WriteEntry("Error in SaveSNMPWalk " & ex.Message.ToString, EventLogEntryType.Error, 503)
            Return False
        End Try
    End Function

End Module
