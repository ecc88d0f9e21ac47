' Entry point that chooses between a console Redfish probe and the Windows Forms interface. When
' any argument is present, it reads an address from the console, queries the Redfish service root
' over HTTPS, and prints the product, vendor and version or the error text. Without arguments it
' runs Form1. An exception in either path is written to the console.
Imports RedFishApiStandard
Module Startup

    <STAThread()> _
    Public Sub main()

        Dim commandLineArgs As String()

        Try
            ' Startup checks
            commandLineArgs = System.Environment.GetCommandLineArgs()
            ' The first element of GetCommandLineArgs is the program itself, so this test means at
            ' least one real argument was given. Only its presence matters; its value is not read.
            If commandLineArgs.Length > 1 Then

                Dim address As String

                Console.WriteLine("Evtelin Scanner Console")
                Console.WriteLine("")

                Console.WriteLine("Redfish Test : ")
                address = Console.ReadLine
                Dim r As New RedFishApiStandard.RedfishApiClass(address, RedfishApiClass.HTTPProtocol.HTTPS)
                Dim Result As RedfishServiceRootResult = r.redfishDiscoverServiceRoot

                ' There are three outcomes: no result object, a result whose Status is False with
                ' its StatusText, or a successful root.
                If Not Result Is Nothing Then
                    If Result.Status = True Then
                        Console.WriteLine("Redfish Root : " & Result.Root.Product & " " & Result.Root.Vendor & " " & Result.Root.RedfishVersion)
                    Else
                        Console.WriteLine("Redfish Error : " & Result.StatusText)
                    End If
                Else
                    Console.WriteLine("Error in Redfish Console nothing")
                End If

            Else
                ' Visual styles must be enabled before any form or control is created, so this
                ' call precedes Application.Run.
                Application.EnableVisualStyles()

                Application.DoEvents()
                Application.Run(New Form1)


            End If
        Catch ex As Exception
            Console.WriteLine("Error in Evtelin Nettwork Scanner Console! " & ex.Message.ToString)

        End Try

    End Sub

End Module
