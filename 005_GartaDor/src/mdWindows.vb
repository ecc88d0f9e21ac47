' Holds the shared EventLog used for diagnostic entries; initDebugEventlog must run before writing
' to it, registering a GartaDor source under Application on Windows when missing, while elsewhere
' it only prints.
Imports System.Runtime.InteropServices

Module mdWindows
    Public DebugEventlog As New EventLog

    Public Sub initDebugEventlog()
        Try
            If RuntimeInformation.IsOSPlatform(OSPlatform.Windows) Then
                If EventLog.SourceExists("GartaDor") = False Then
                    EventLog.CreateEventSource("GartaDor", "Application")
                End If
                DebugEventlog.Source = "GartaDor"
                DebugEventlog.Log = "Application"
            End If
            Console.WriteLine("Exit initDebugEventLog")


        Catch ex As Exception
            Console.WriteLine("Error in initDebugEventLog " & ex.Message)

        End Try
    End Sub

End Module
