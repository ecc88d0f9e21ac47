Imports System.Diagnostics
Imports System.IO
Imports System.Threading
Imports Xunit

''' <summary>
''' Debian's snmpd on udp:127.0.0.1:16161 with tests/data/snmpd/snmpd.conf (read community public, read-write
''' community private, v3 user snmpuser), started from the repository root so that its pass_persist lines find
''' stubs/SnmpDevice and its data files. Shared by the test classes of the collection "snmpd"; stopped at the end.
''' </summary>
Public Class SnmpdFixture
    Implements IDisposable

    Public Const Host As String = "127.0.0.1"
    Public Const Port As Integer = 16161
    ''' <summary>The agent as 008's UdpAddress takes it ("host/port").</summary>
    Public Const Address As String = "127.0.0.1/16161"

    Private ReadOnly Snmpd As Process
    Private ReadOnly StateDir As String = Path.Combine(Path.GetTempPath(), "snmpd-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Started As New ManualResetEventSlim(False)

    Public Sub New()
        Dim root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
        Dim conf As String = Path.Combine(root, "tests", "data", "snmpd", "snmpd.conf")
        Directory.CreateDirectory(StateDir)
        Dim psi As New ProcessStartInfo("snmpd", "-f -Lo -C -c """ & conf & """ udp:" & Host & ":" & Port) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .WorkingDirectory = root}
        ' No MIB files are loaded (the agent serves numeric OIDs), and the engine state stays out of /var/lib/snmp.
        psi.EnvironmentVariables("MIBS") = ""
        psi.EnvironmentVariables("SNMP_PERSISTENT_DIR") = StateDir
        Snmpd = Process.Start(psi)
        AddHandler Snmpd.OutputDataReceived, Sub(s, e) If e.Data IsNot Nothing AndAlso e.Data.StartsWith("NET-SNMP version") Then Started.Set()
        AddHandler Snmpd.ErrorDataReceived, Sub(s, e) Return
        Snmpd.BeginOutputReadLine()
        Snmpd.BeginErrorReadLine()
        If Not Started.Wait(15000) OrElse Snmpd.HasExited Then
            Dispose()
            Throw New InvalidOperationException("snmpd did not start on udp:" & Host & ":" & Port)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The pass_persist handlers end when snmpd closes their pipes.
        If Not Snmpd.HasExited Then
            Snmpd.Kill()
            Snmpd.WaitForExit()
        End If
        If Directory.Exists(StateDir) Then Directory.Delete(StateDir, True)
    End Sub
End Class

''' <summary>TCP ports of 127.0.0.1 for the servers the fixtures start.</summary>
Public Module TcpPorts
    Public Function FreeTcpPort() As Integer
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        FreeTcpPort = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
    End Function

    ''' <summary>Waits up to ten seconds for a server to listen on the port.</summary>
    Public Sub WaitForTcpPort(port As Integer)
        For i As Integer = 1 To 100
            Try
                Using c As New Net.Sockets.TcpClient("127.0.0.1", port)
                End Using
                Exit Sub
            Catch ex As Net.Sockets.SocketException
                Thread.Sleep(100)
            End Try
        Next
    End Sub
End Module

<CollectionDefinition("snmpd")>
Public Class SnmpdCollection
    Implements ICollectionFixture(Of SnmpdFixture)
End Class
