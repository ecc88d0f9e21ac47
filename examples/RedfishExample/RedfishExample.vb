' Example: RedfishExample.exe host:port user password [http|https]
Imports RedFishApiStandard

''' <summary>
''' Discovers a Redfish service with RedfishApiClass: the service root is fetched first, and its
''' Root object is passed to the chassis and computer-system discovery calls. Each result's
''' StatusText is printed, but its items are listed only when Status is true, and a failed root
''' lookup ends the run. The protocol is https unless the fourth argument is exactly "http".
''' </summary>
Module RedfishExample
    Sub Main(args As String())
        Dim prot = If(args.Length > 3 AndAlso args(3) = "http", RedfishApiClass.HTTPProtocol.http, RedfishApiClass.HTTPProtocol.https)
        Dim rf As New RedfishApiClass(args(0), args(1), args(2), prot)

        Dim root = rf.redfishDiscoverServiceRoot()
        Console.WriteLine("Service root: " & root.StatusText)
        If Not root.Status Then Return
        Console.WriteLine("  " & root.Root.Vendor & " " & root.Root.Product & ", Redfish " & root.Root.RedfishVersion)

        Dim chassis = rf.redfishDiscoverChassisList(root.Root)
        Console.WriteLine(chassis.StatusText)
        If chassis.Status Then chassis.ChassisList.ForEach(Sub(c) Console.WriteLine("  Chassis " & c.Id & ": " & c.Name))

        Dim systems = rf.redfishDiscoverSystems(root.Root)
        Console.WriteLine(systems.StatusText)
        If systems.Status Then systems.ComputerSystem.ForEach(Sub(s) Console.WriteLine("  System " & s.Id & ": " & s.Name))
    End Sub
End Module
