' Example: 008's SNMP_Info against an agent given as "host/port" (default: the test snmpd on 127.0.0.1/16161).
Imports LanroZo

''' <summary>
''' Runs SNMP_Info calls against one agent, one after another: it reads sysDescr and the Cisco
''' five-minute CPU figure, walks the IF-MIB ifDescr column and prints each OID with its value, then
''' writes sysLocation with the write community "private" and reads it back with "public".
''' </summary>
Module Module1
    Sub Main(args() As String)
        Dim agent As String = If(args.Length > 0, args(0), "127.0.0.1/16161")
        Dim snmp As New SNMP_Info
        Console.WriteLine("sysDescr: " & snmp.getSNMP_SysDescr(agent, "public", "").Value)
        Console.WriteLine("Cisco CPU 5 min: " & snmp.getSNMPCiscoCPU5Min(agent, "public", "", "") & " %")
        For Each row As FGGeneral.SNMP_Walk_Data In snmp.WalkSubTree(agent, "public", 2, "1.3.6.1.2.1.2.2.1.2")
            Console.WriteLine(row.OID & " = " & row.Value)
        Next
        snmp.SNMPSet(agent, "private", 2, "1.3.6.1.2.1.1.6.0", "Rack 7", FGGeneral.SNMP_DataType.String)
        Console.WriteLine("sysLocation: " & snmp.SNMPGet(agent, "public", 2, "1.3.6.1.2.1.1.6.0"))
    End Sub
End Module
