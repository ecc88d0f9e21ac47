Imports System.IO
Imports System.Security.Principal
Imports System.ServiceProcess
Imports System.Configuration.Install
Imports System.Reflection
Imports System.Threading

''' <summary>
''' This is the service class and the command-line entry point. Main either hands the service to the
''' control manager or handles -i, -u and -c in console mode.
''' </summary>
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class GartaDor
    Inherits System.ServiceProcess.ServiceBase
    Dim t As Thread

    Protected Overrides Sub OnStart(ByVal args() As String)
        Try
            ' The worker is queued on a thread pool thread so OnStart returns without waiting for
            ' it. This Try catches only a failure to queue it; exceptions inside the worker are
            ' not caught here.
            System.Threading.ThreadPool.QueueUserWorkItem(New System.Threading.WaitCallback(AddressOf Startup.StartGartaDorWorkerThread))

        Catch ex As Exception
            EventLog.WriteEntry("GartaDor", "OnStart Error " + ex.Message.ToString, Diagnostics.EventLogEntryType.Error, 101)
        End Try

    End Sub

    ''' <summary>
    ''' Nothing here signals the queued worker. Thread pool threads are background threads, so they
    ''' end when the process exits after Run returns.
    ''' </summary>
    Protected Overrides Sub OnStop()
        Try
            'left blank intentionally
        Catch ex As Exception
            'nowhere to put error
        End Try


    End Sub
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()

        ' This call is required by the Component Designer.
        InitializeComponent()
        mddefaults.initDebugEventlog()

    End Sub

    Private Function IsServiceInstalled() As Boolean
        Try
            Dim services() = ServiceController.GetServices
            Dim NSSNMPTrapService As ServiceController = getServiceByName(services, "GartaDor")
            If Not IsNothing(NSSNMPTrapService) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function getServiceByName(ByVal Services As ServiceController(), ByVal ServiceName As String) As ServiceController
        Try
            For Each SC As ServiceController In Services
                ' The comparison is an exact string match, and only the default name
                ' "GartaDor" is searched for.
                If SC.ServiceName = ServiceName Then
                    Return SC
                End If
            Next
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try


    End Function
    ''' <summary>
    ''' Dispose
    ''' </summary>
    ''' <remarks></remarks>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            ' The base Dispose runs in Finally so that it still runs if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
    ''' <summary>
    ''' The main entry point for the process
    ''' </summary>
    ''' <remarks></remarks>
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Try
            Dim ServicesToRun() As System.ServiceProcess.ServiceBase

            ' More than one NT Service may run within the same process. To add
            ' another service to this process, change the following line to
            ' create a second service object. For example,
            '
            '   ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}
            '
            ServicesToRun = New System.ServiceProcess.ServiceBase() {New GartaDor}
            ' UserInteractive is True when the program is started from a console or desktop, and
            ' False when the service control manager starts it. ServiceBase.Run can only serve the
            ' control manager.
            If Environment.UserInteractive Then

                If My.Application.CommandLineArgs.Count > 0 Then
                    Dim ci = My.Application.CommandLineArgs
                    ' LCase makes the switches case-insensitive, so "-I" behaves like "-i". The
                    ' Count check above ensures element 0 exists.
                    Select Case LCase(ci.ElementAtOrDefault(0))
                        Case "-i"
                            ' The second argument becomes the service name. The same name must be
                            ' passed to -u to remove that instance.
                            If ci.Count > 1 Then
                                If InstallWindowsService(ci.ElementAtOrDefault(1)) Then
                                    Console.WriteLine("GartaDor Installed as a Service [" & ci.ElementAtOrDefault(1) & "]")

                                    EventLog.WriteEntry("GartaDor", "Evtelin Network Agent Service Installed as [" & ci.ElementAtOrDefault(1) & "]", Diagnostics.EventLogEntryType.Information, 200)

                                Else
                                    Console.WriteLine("Could not GartaDor Installed as a Service")

                                End If
                            Else
                                If InstallWindowsService("GartaDor") Then
                                    Console.WriteLine("GartaDor Installed as a Service")
                                    EventLog.WriteEntry("GartaDor", "Evtelin Network Agent Service Installed", Diagnostics.EventLogEntryType.Information, 200)

                                Else
                                    Console.WriteLine("Could not GartaDor Installed as a Service")

                                End If

                            End If
                        Case "-u"
                            If ci.Count > 1 Then
                                ' The existence check comes first so that a missing service gets
                                ' event 203 and its own message, separate from a failed removal
                                ' (202).
                                If IsInstalled(ci.ElementAtOrDefault(1)) Then
                                    If UninstallWindowsService(ci.ElementAtOrDefault(1)) Then
                                        Console.WriteLine(ci.ElementAtOrDefault(1) & " Uninstalled")
                                        EventLog.WriteEntry("GartaDor", "Evtelin Network Agent " & ci.ElementAtOrDefault(1) & " Service Uninstalled", Diagnostics.EventLogEntryType.Information, 201)

                                    Else
                                        Console.WriteLine("Could not Uninstall " & ci.ElementAtOrDefault(1))
                                        ' The service name argument is used as the event source.
                                        ' If no such source exists, WriteEntry tries to register
                                        ' it, which needs administrative rights.
                                        EventLog.WriteEntry(ci.ElementAtOrDefault(1), "Uninstall Failed", Diagnostics.EventLogEntryType.Error, 202)

                                    End If

                                Else
                                    Console.WriteLine("Could not Uninstall " & ci.ElementAtOrDefault(1) & ", service not installed")
                                    EventLog.WriteEntry("GartaDor", "Could not Uninstall " & ci.ElementAtOrDefault(1) & ", service not installed", Diagnostics.EventLogEntryType.Error, 203)
                                End If

                            Else
                                If IsInstalled("GartaDor") Then
                                    If UninstallWindowsService("GartaDor") Then
                                        Console.WriteLine("GartaDor Uninstalled")
                                        EventLog.WriteEntry("GartaDor", "Evtelin Network Agent Service Uninstalled", Diagnostics.EventLogEntryType.Information, 201)

                                    Else
                                        Console.WriteLine("Could not Uninstall GartaDor")
                                        EventLog.WriteEntry("GartaDor", "Uninstall Failed", Diagnostics.EventLogEntryType.Error, 202)

                                    End If
                                Else
                                    Console.WriteLine("Could not Uninstall GartaDor, service not installed")
                                    EventLog.WriteEntry("GartaDor", "Could not Uninstall GartaDor, service not installed", Diagnostics.EventLogEntryType.Error, 203)

                                End If


                            End If
                        Case "-c"
                            Console.WriteLine("Starting GartaDor in Console Mode")
                            Startup.StartGartaDorWorkerThread()

                        ' Any unrecognised first argument runs the worker in the console, the same
                        ' as -c.
                        Case Else
                            Console.WriteLine("Start Case Else")

                            Startup.StartGartaDorWorkerThread()
                    End Select


                Else
                    ' Usage text is shown only when there are no arguments, and the worker then
                    ' runs in the console.
                    Console.WriteLine("Start No CArguments")
                    ShowConsoleOutput()
                    Startup.StartGartaDorWorkerThread()
                End If

            Else
                ' Run blocks until every service in the array has stopped, so the entry below is
                ' written after the service stops, not when it starts.
                System.ServiceProcess.ServiceBase.Run(ServicesToRun)
                EventLog.WriteEntry("GartaDor", "Service startet ", Diagnostics.EventLogEntryType.Information, 100)
            End If

        Catch ex As Exception
            EventLog.WriteEntry("GartaDor", "Error in Main " + ex.Message.ToString, Diagnostics.EventLogEntryType.Error, 102)
        End Try

    End Sub


    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub
    Private components As System.ComponentModel.IContainer
    Public Shared Sub ShowConsoleOutput()
        Try
            Console.WriteLine("Evtelin Network Agent")
            Console.WriteLine("GartaDor -i : Install Service")
            Console.WriteLine("GartaDor -u : UnInstall Service")
            ' Only the default service name is checked. Instances installed under a custom name
            ' are not reported.
            If IsInstalled("GartaDor") Then
                Console.WriteLine("Evtelin Network Agent, already installed !")
            Else
                Console.WriteLine("Evtelin Network Agent, is not installed !")

            End If
        Catch ex As Exception
            'left blank
        End Try

    End Sub
    ''' <summary>
    ''' This registers this executable under the given name without using the assembly's own
    ''' installer classes. It returns False on any failure.
    ''' </summary>
    Public Shared Function InstallWindowsService(ByVal WindowsServiceName As String) As Boolean
        Try
            Dim serviceProcessInstaller1 As ServiceProcessInstaller = New ServiceProcessInstaller
            With serviceProcessInstaller1
                ' With LocalSystem, Username and Password are not used.
                .Account = ServiceAccount.LocalSystem
                .Username = Nothing
                .Password = Nothing
            End With

            Dim serviceInstaller1 As ServiceInstaller = New ServiceInstaller
            With serviceInstaller1
                ' The service name is appended to the display name so that several named instances
                ' can be told apart.
                .DisplayName = "Evtelin Network Agent " & WindowsServiceName
                .Description = "Evtelin Network Agent"
                .ServiceName = WindowsServiceName
                .StartType = ServiceProcess.ServiceStartMode.Automatic
            End With

            ' If no file name is found, the empty default context is kept.
            Dim LocalContext As System.Configuration.Install.InstallContext = New System.Configuration.Install.InstallContext

            Dim fileName As String = Process.GetCurrentProcess().MainModule.FileName

            If Not fileName Is Nothing AndAlso fileName.Length > 0 Then

                Dim fi = New FileInfo(fileName)

                ' This tells the installer which executable to register. It is the file the
                ' command is run from. For example, running C:\Agent\GartaDor.exe gives
                ' "/assemblypath=C:\Agent\GartaDor.exe". If that file is moved later, the
                ' registered service no longer points to it.
                Dim fileInfo = String.Format("/assemblypath={0}", fi.FullName)
                Dim contextParameters = New String() {fileInfo}

                LocalContext = New System.Configuration.Install.InstallContext("", contextParameters)

            End If

            serviceInstaller1.Context = LocalContext
            ' The service account is taken from the parent ServiceProcessInstaller, so Parent must
            ' be set before Install runs.
            serviceInstaller1.Parent = serviceProcessInstaller1
            Dim LocalState As System.Collections.IDictionary = New System.Collections.Hashtable
            ' Install and Commit share one state dictionary. Any exception, including missing
            ' administrative rights, makes the function return False, and the message goes to the
            ' console only.
            serviceInstaller1.Install(LocalState)
            serviceInstaller1.Commit(LocalState)
            Return True
        Catch ex As Exception
            System.Console.WriteLine("Error in InstallWindowsService " & ex.Message.ToString)
            Return False
        End Try

    End Function
    Public Shared Function UninstallWindowsService(ByVal WindowsServiceName As String) As Boolean
        Try
            Dim myServiceInstaller As New ServiceInstaller()
            myServiceInstaller.ServiceName = WindowsServiceName

            Dim LocalContext As System.Configuration.Install.InstallContext = New System.Configuration.Install.InstallContext

            Dim fileName As String = Process.GetCurrentProcess().MainModule.FileName

            If Not fileName Is Nothing AndAlso fileName.Length > 0 Then

                Dim fi = New FileInfo(fileName)

                Dim fileInfo = String.Format("/assemblypath={0}", fi.FullName)
                Dim contextParameters = New String() {fileInfo}

                LocalContext = New System.Configuration.Install.InstallContext("", contextParameters)

            End If

            myServiceInstaller.Context = LocalContext


            ' Removal is done by ServiceName alone. No saved state is passed.
            myServiceInstaller.Uninstall(Nothing)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Installs the services of this assembly unless the named service is already installed
    ''' </summary>
    ''' <param name="WindowsServiceName">The Name of the Service to be installed</param>
    ''' <returns>True if successful</returns>
    ''' <remarks></remarks>
    Public Shared Function InstallService(ByVal WindowsServiceName As String) As Boolean
        Try
            ' WindowsServiceName is used only for this existence check. GetInstaller runs the
            ' installers defined in this assembly, so those installers set the name that is
            ' actually registered.
            If IsInstalled(WindowsServiceName) Then Return True
            Using AssemblyInstaller = GetInstaller()
                Dim SavedState As System.Collections.IDictionary = New System.Collections.Hashtable
                Try
                    AssemblyInstaller.Install(SavedState)
                    AssemblyInstaller.Commit(SavedState)
                    Return True
                Catch ex As Exception
                    Try
                        ' If Install or Commit fails, the partial install is rolled back. A
                        ' failing rollback is swallowed, and False is returned either way.
                        AssemblyInstaller.Rollback(SavedState)
                        Return False
                    Catch
                        Return False
                    End Try
                End Try
            End Using
        Catch ex As Exception
            ' Any other failure reaches the caller only as an ArgumentException with this fixed
            ' message.
            Throw (New ArgumentException("Exception Occured in InstallService"))
        End Try
    End Function
    ''' <summary>
    ''' Uninstalls the specified service
    ''' </summary>
    ''' <param name="ServiceName">The Service to be uninstalled</param>
    ''' <returns>True if successful</returns>
    ''' <remarks></remarks>
    Public Shared Function UninstallService(ByVal ServiceName As String) As Boolean
        Try
            ' A service that is not installed returns False without any uninstall being attempted.
            If Not IsInstalled(ServiceName) Then Return False
            Using AssemblyInstaller = GetInstaller()
                Dim SavedState As System.Collections.IDictionary = New System.Collections.Hashtable
                Try
                    AssemblyInstaller.Uninstall(SavedState)

                    Return True
                Catch ex As Exception
                    EventLog.WriteEntry("GartaDor", "Uninstall Services Failed " + ex.Message.ToString, Diagnostics.EventLogEntryType.Error, 301)
                    ' The failure is logged as 301 and rethrown. The outer handler then logs 302
                    ' and converts it to an ArgumentException.
                    Throw
                End Try
            End Using
        Catch ex As Exception
            EventLog.WriteEntry("GartaDor", "Uninstall Services Failed - Main" + ex.Message.ToString, Diagnostics.EventLogEntryType.Error, 302)
            Throw (New ArgumentException("Exception Occured in UninstallService"))
        End Try
    End Function
    ''' <summary>
    ''' Retrieves the installer for this assembly
    ''' </summary>
    ''' <returns>The assembly installer</returns>
    ''' <remarks></remarks>
    Public Shared Function GetInstaller() As AssemblyInstaller
        Try
            ' If this constructor throws, the exception is passed on to the caller and lands in
            ' that caller's handler.
            Dim AssemblyInstaller As New AssemblyInstaller(GetType(GartaDor).Assembly, Nothing)
            AssemblyInstaller.UseNewContext = True
            Return AssemblyInstaller
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Determines if the specified service is running
    ''' </summary>
    ''' <param name="ServiceName">The name of the service to check</param>
    ''' <returns>True if it is running</returns>
    ''' <remarks></remarks>
    Public Shared Function IsRunning(ByVal ServiceName As String) As Boolean
        Try
            Using Service As New ServiceController(ServiceName)
                ' A service that is not installed, or any error, gives False.
                If Not IsInstalled(ServiceName) Then
                    Return False
                End If
                Return (Service.Status = ServiceControllerStatus.Running)
            End Using
        Catch ex As Exception
            'left blank
        End Try


    End Function
    ''' <summary>
    ''' Checks if the specified item is installed as a service on the local machine
    ''' </summary>
    ''' <param name="ServiceName">The name of the service</param>
    ''' <returns>True if found</returns>
    ''' <remarks></remarks>
    Public Shared Function IsInstalled(ByVal ServiceName As String) As Boolean
        Try
            Using Service As New ServiceController(ServiceName)
                Try
                    'Here we're checking if the Service exists somewhere. If not, it throws an InvalidOperationException
                    Dim s = Service.Status
                Catch
                    Return False
                End Try
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Stops the Service if started
    ''' </summary>
    ''' <param name="ServiceName">The name of the service to be stopped</param>
    ''' <remarks></remarks>
    Public Shared Sub StopWindowsService(ByVal ServiceName As String)
        Try
            If Not IsInstalled(ServiceName) Then Exit Sub
            Using Service As New ServiceController(ServiceName)
                Try
                    ' Stop is called for every state except Stopped, including StopPending.
                    If Not Service.Status = ServiceControllerStatus.Stopped Then
                        Service.Stop()
                        ' If the service has not stopped within 10 seconds, WaitForStatus throws a
                        ' timeout exception, which surfaces as the ArgumentException below.
                        Service.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(10))
                    End If
                Catch
                    Throw
                End Try
            End Using
        Catch ex As Exception
            Throw (New ArgumentException("Exception Occured in StopWindowsService"))

        End Try
    End Sub
    ''' <summary>
    ''' Starts the specified service
    ''' </summary>
    ''' <param name="ServiceName">The name of the service to be started</param>
    ''' <remarks></remarks>
    Public Shared Sub StartWindowsService(ByVal ServiceName As String)
        Try
            If Not IsInstalled(ServiceName) Then Exit Sub
            Using Service As New ServiceController(ServiceName)
                Try
                    If Not Service.Status = ServiceControllerStatus.Running Then
                        Service.Start()
                        ' As with stopping, a service still not running after 10 seconds throws,
                        ' and this surfaces as an ArgumentException.
                        Service.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(10))
                    End If
                Catch
                    Throw
                End Try
            End Using
        Catch ex As Exception
            Throw (New ArgumentException("Exception Occured in StartWindowsService"))

        End Try
    End Sub
End Class
