' Pings every address in a numeric range in parallel and raises Discoveret for each one that
' answers. DiscoverDevice copies the protocol flags from the settings, expands StartIP to EndIP
' into an array and passes each entry to ScanDevice, running up to 100 at once.
Imports System.Diagnostics

Imports System.Net.Sockets
Imports FGGeneral
Imports System.Management

Public Class DeviceDiscoveryClass
    ''' <summary>
    ''' Set by DiscoverDevice before the parallel loop and then read by every concurrent ScanDevice
    ''' call.
    ''' </summary>
    Private _useIMCP, _useWMI, _useSNMMP As Boolean
    Public Event Discoveret()

    Public Function DiscoverDevice(ByVal Settings As DiscoverySettings)
        Try
            If Not IsNothing(Settings) Then
                _useIMCP = Settings.useIcmp
                _useSNMMP = Settings.useSNMP
                _useWMI = Settings.useWMI
            End If
            Dim count As Integer = 1
            ' VB array bounds are inclusive, so StartIP 10 and EndIP 12 give devices(2), whose
            ' three slots hold 10, 11 and 12.
            Dim devices(Settings.EndIP - Settings.StartIP) As Long
            Dim i As Integer
            For offset As Long = Settings.StartIP To Settings.EndIP
                devices(i) = offset
                i = i + 1
            Next
            Dim sw As New Stopwatch
            sw.Start()
            Dim po As New ParallelOptions
            po.MaxDegreeOfParallelism = 100

            ' Each address gets one ping with a one-second wait.
            Parallel.ForEach(devices, po, Sub(dev)
                                              ScanDevice(dev, count, 1)
                                          End Sub)

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Pings one address (its INET_ATON number) PingCount times, waiting TimeoutSeconds for each
    ''' reply, when ICMP is on, and raises Discoveret at the first reply.
    ''' </summary>
    Private Sub ScanDevice(ByVal Device As Long, ByVal PingCount As Integer, ByVal TimeoutSeconds As Integer)
        Try
            If _useIMCP Then
                Using p As New System.Net.NetworkInformation.Ping
                    For n As Integer = 1 To PingCount
                        Dim reply = p.Send(mdSyslogFunctions.INET_NTOA(Device), TimeoutSeconds * 1000)
                        If reply.Status = System.Net.NetworkInformation.IPStatus.Success Then
                            ' Raised on worker threads with no arguments, so a handler cannot tell
                            ' which address replied.
                            RaiseEvent Discoveret()
                            Exit For
                        End If
                    Next
                End Using
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
