' Reads hardware sensor and component tables from an IBM IMM over SNMP and turns them into typed
' asset lists for temperature, fans, disks, power supplies, memory and voltage. Each category has
' two functions. The SNMP_HW_Discover function fills in a default timeout, asks
' mgr.NetworkAgent_SNMPWalk to walk one table root through the given network agent, and passes the
' rows to the matching WalkTo function. The WalkTo function builds one record per index-column
' row, then fills in that record's other fields from later rows whose last OID component equals
' that index.
Imports System.Collections.Generic

Module HW_Asset_IBM

#Region "Temp"

    'IBM
    Public Function SNMP_HW_Discover_IBM_IMM_Temp(ByVal NetworkAgentID As String, ByVal IPAddress As String, ByVal Cred As FGGeneral.DeviceCredential) As List(Of FGGeneral.Asset_HW_Temp)
        Dim SNMPData As List(Of FGGeneral.SNMP_Walk_Data)
        Try
            ' A timeout of zero means none was set, so 10000 is written into Cred.Timeout before
            ' the walk and passed on as the timeout argument.
            If Cred.Timeout = 0 Then

                Cred.Timeout = 10000
            End If
            ' GetNext walks in lexicographic OID order, so every row of column 1 comes back before
            ' any row of column 2. The parser below depends on that order.
            SNMPData = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, "1.3.6.1.4.1.2.3.51.3.1.1.2.1", Cred, Cred.Timeout, FGGeneral.SNMPWalkMethod.GetNext)

            ' A walk that yields Nothing gives Nothing to the caller rather than an empty list.
            If Not IsNothing(SNMPData) Then
                Return WalkTo_HW_IBM_IMM_Temp(SNMPData)
            End If
            Return Nothing
        Catch ex As Exception
            ' Any exception from the walk or the parser is swallowed here, so the caller cannot
            ' tell a failure from a device with no data.
            Return Nothing
        Finally
            SNMPData = Nothing
        End Try

    End Function

    Public Function WalkTo_HW_IBM_IMM_Temp(ByVal WalkData As List(Of FGGeneral.SNMP_Walk_Data)) As List(Of FGGeneral.Asset_HW_Temp)
        ' The list is filled in walk order, and later columns are matched into it by Index rather
        ' than by position.
        Dim ldata As New List(Of FGGeneral.Asset_HW_Temp)
        Try
            If Not IsNothing(WalkData) Then

                For Each oitem In WalkData
                    ' Some agents return OIDs with a leading dot. Dropping it lets the prefix
                    ' tests below match either form. This reassigns OID on the caller's item.
                    If oitem.OID.StartsWith(".") Then
                        oitem.OID = Right(oitem.OID, oitem.OID.Length - 1)
                    End If
                    ' The last component of the split OID is the table row index. For example,
                    ' "1.3.6.1.4.1.2.3.51.3.1.1.2.1.2.3" ends in "3".
                    Dim oids = Split(oitem.OID, ".")
                    Dim WalkIndex As Long
                    ' Select Case True runs only the first Case whose prefix test is true. Rows
                    ' from columns not listed are ignored.
                    Select Case True
                        ' Column 1 holds the row's own index value, so each of its rows creates
                        ' one record. The trailing dot in every prefix keeps column 11 rows out of
                        ' this case: "...2.1.11.3" does not start with "...2.1.1." because a "1"
                        ' follows where the dot is needed.
                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.1.2.1.1.")
                            Dim odata As New FGGeneral.Asset_HW_Temp
                            odata.Index = oitem.Value
                            ldata.Add(odata)

                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.1.2.1.2.")
                            ' The string component is converted to Long here. A non-numeric
                            ' component throws, the empty Catch handles it, and the function
                            ' returns Nothing.
                            WalkIndex = oids(oids.Length - 1)
                            ' Find returns the first record whose Index equals the row's last
                            ' component, so with duplicate indexes the first record gets the
                            ' field. If no column 1 row created that index, Find gives Nothing and
                            ' setting Name throws. The function then returns Nothing, and every
                            ' record built so far is lost.
                            ldata.Find(Function(p) p.Index = WalkIndex).Name = oitem.Value.ToString

                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.1.2.1.3.")
                            WalkIndex = oids(oids.Length - 1)
                            ' Value is copied as the raw walk value, with no ToString, unlike the
                            ' text fields.
                            ldata.Find(Function(p) p.Index = WalkIndex).Value = oitem.Value

                        ' Columns 4 to 10 match no Case and are skipped. Only column 11 supplies
                        ' the status text.
                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.1.2.1.11.")
                            WalkIndex = oids(oids.Length - 1)
                            ldata.Find(Function(p) p.Index = WalkIndex).StatusString = oitem.Value.ToString

                    End Select
                Next
                Return ldata
            End If
            ' Both an empty walk and a Nothing walk reach a return of an empty list, never
            ' Nothing. Only an exception inside the loop makes this function return Nothing.
            Return ldata
        Catch ex As Exception

        End Try
    End Function

#End Region

#Region "FAN"

    'IBM
    Public Function SNMP_HW_Discover_IBM_IMM_FAN(ByVal NetworkAgentID As String, ByVal IPAddress As String, ByVal Cred As FGGeneral.DeviceCredential) As List(Of FGGeneral.Asset_HW_FAN)
        Dim SNMPData As List(Of FGGeneral.SNMP_Walk_Data)
        Try
            If Cred.Timeout = 0 Then

                Cred.Timeout = 10000
            End If
            ' Same pattern as the temperature walk, against the fan table root. The default
            ' timeout set above applies here as well.
            SNMPData = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, "1.3.6.1.4.1.2.3.51.3.1.3.2.1", Cred, Cred.Timeout, FGGeneral.SNMPWalkMethod.GetNext)

            If Not IsNothing(SNMPData) Then
                Return WalkTo_HW_IBM_IMM_FAN(SNMPData)
            End If
            Return Nothing
        Catch ex As Exception
            Return Nothing
        Finally
            SNMPData = Nothing
        End Try

    End Function

    Public Function WalkTo_HW_IBM_IMM_FAN(ByVal WalkData As List(Of FGGeneral.SNMP_Walk_Data)) As List(Of FGGeneral.Asset_HW_FAN)
        Dim ldata As New List(Of FGGeneral.Asset_HW_FAN)
        Try
            If Not IsNothing(WalkData) Then

                ' The leading-dot strip and the index parsing below match the temperature parser,
                ' so the same ordering rule applies: column 1 must come before any column that
                ' looks records up.
                For Each oitem In WalkData
                    If oitem.OID.StartsWith(".") Then
                        oitem.OID = Right(oitem.OID, oitem.OID.Length - 1)
                    End If
                    Dim oids = Split(oitem.OID, ".")
                    Dim WalkIndex As Long
                    Select Case True
                        ' Fan records carry only Index, Name and StatusString, so only three
                        ' columns are read.
                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.3.2.1.1.")
                            Dim odata As New FGGeneral.Asset_HW_FAN
                            odata.Index = oitem.Value
                            ldata.Add(odata)

                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.3.2.1.2.")
                            WalkIndex = oids(oids.Length - 1)
                            ldata.Find(Function(p) p.Index = WalkIndex).Name = oitem.Value.ToString

                        ' The status comes from column 10. Columns 3 to 9 fall through the Select
                        ' Case unused.
                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.3.2.1.10.")
                            WalkIndex = oids(oids.Length - 1)
                            ' A status row whose index has no record throws inside the loop, and
                            ' the empty Catch turns the whole result into Nothing.
                            ldata.Find(Function(p) p.Index = WalkIndex).StatusString = oitem.Value.ToString


                    End Select
                Next
                Return ldata
            End If
            Return ldata
        Catch ex As Exception

        End Try
    End Function

#End Region

#Region "Disk"

    'IBM
    Public Function SNMP_HW_Discover_IBM_IMM_Disk(ByVal NetworkAgentID As String, ByVal IPAddress As String, ByVal Cred As FGGeneral.DeviceCredential) As List(Of FGGeneral.Asset_HW_PhysicalDisk)
        Dim SNMPData As List(Of FGGeneral.SNMP_Walk_Data)
        Try
            If Cred.Timeout = 0 Then

                Cred.Timeout = 10000
            End If
            ' Walks the physical disk table. The result is Nothing when the walk returns nothing
            ' or anything throws.
            SNMPData = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, "1.3.6.1.4.1.2.3.51.3.1.12.2.1", Cred, Cred.Timeout, FGGeneral.SNMPWalkMethod.GetNext)

            If Not IsNothing(SNMPData) Then
                Return WalkTo_HW_IBM_IMM_Disk(SNMPData)
            End If
            Return Nothing
        Catch ex As Exception
            Return Nothing
        Finally
            SNMPData = Nothing
        End Try

    End Function

    Public Function WalkTo_HW_IBM_IMM_Disk(ByVal WalkData As List(Of FGGeneral.SNMP_Walk_Data)) As List(Of FGGeneral.Asset_HW_PhysicalDisk)
        Dim ldata As New List(Of FGGeneral.Asset_HW_PhysicalDisk)
        Try
            If Not IsNothing(WalkData) Then

                For Each oitem In WalkData
                    If oitem.OID.StartsWith(".") Then
                        oitem.OID = Right(oitem.OID, oitem.OID.Length - 1)
                    End If
                    Dim oids = Split(oitem.OID, ".")
                    Dim WalkIndex As Long
                    Select Case True
                        ' Column 1 rows create the disk records. Columns 2 and 3 then fill Name
                        ' and StatusString on the record with the same index.
                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.12.2.1.1.")
                            Dim odata As New FGGeneral.Asset_HW_PhysicalDisk
                            odata.Index = oitem.Value
                            ldata.Add(odata)

                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.12.2.1.2.")
                            WalkIndex = oids(oids.Length - 1)
                            ldata.Find(Function(p) p.Index = WalkIndex).Name = oitem.Value.ToString

                        ' Column 3 supplies the disk status here. In the temperature and voltage
                        ' tables, column 3 is read as Value.
                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.12.2.1.3.")
                            WalkIndex = oids(oids.Length - 1)
                            ldata.Find(Function(p) p.Index = WalkIndex).StatusString = oitem.Value.ToString

                    End Select
                Next
                Return ldata
            End If
            Return ldata
        Catch ex As Exception

        End Try
    End Function

#End Region

#Region "PSU"

    'IBM
    Public Function SNMP_HW_Discover_IBM_IMM_PSU(ByVal NetworkAgentID As String, ByVal IPAddress As String, ByVal Cred As FGGeneral.DeviceCredential) As List(Of FGGeneral.Asset_HW_PowerSupply)
        Dim SNMPData As List(Of FGGeneral.SNMP_Walk_Data)
        Try
            If Cred.Timeout = 0 Then

                Cred.Timeout = 10000
            End If
            ' Walks the power supply table with the same default timeout and error handling as the
            ' other categories.
            SNMPData = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, "1.3.6.1.4.1.2.3.51.3.1.11.2.1", Cred, Cred.Timeout, FGGeneral.SNMPWalkMethod.GetNext)

            If Not IsNothing(SNMPData) Then
                Return WalkTo_HW_IBM_IMM_PSU(SNMPData)
            End If
            Return Nothing
        Catch ex As Exception
            Return Nothing
        Finally
            SNMPData = Nothing
        End Try

    End Function

    Public Function WalkTo_HW_IBM_IMM_PSU(ByVal WalkData As List(Of FGGeneral.SNMP_Walk_Data)) As List(Of FGGeneral.Asset_HW_PowerSupply)
        Dim ldata As New List(Of FGGeneral.Asset_HW_PowerSupply)
        Try
            If Not IsNothing(WalkData) Then

                For Each oitem In WalkData
                    If oitem.OID.StartsWith(".") Then
                        oitem.OID = Right(oitem.OID, oitem.OID.Length - 1)
                    End If
                    Dim oids = Split(oitem.OID, ".")
                    Dim WalkIndex As Long
                    Select Case True
                        ' Each column 1 row adds one power supply record with Index taken from the
                        ' row value. Columns 2, 3, 5 and 6 are then matched to it by index.
                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.11.2.1.1.")
                            Dim odata As New FGGeneral.Asset_HW_PowerSupply
                            odata.Index = oitem.Value
                            ldata.Add(odata)

                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.11.2.1.2.")
                            WalkIndex = oids(oids.Length - 1)
                            ldata.Find(Function(p) p.Index = WalkIndex).Name = oitem.Value.ToString

                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.11.2.1.3.")
                            WalkIndex = oids(oids.Length - 1)
                            ' The part number comes from column 3, converted to text.
                            ldata.Find(Function(p) p.Index = WalkIndex).Partnumber = oitem.Value.ToString

                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.11.2.1.5.")
                            WalkIndex = oids(oids.Length - 1)
                            ' Column 4 matches no Case, so the serial number is the next field
                            ' read, from column 5.
                            ldata.Find(Function(p) p.Index = WalkIndex).SerialNumber = oitem.Value.ToString

                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.11.2.1.6.")
                            WalkIndex = oids(oids.Length - 1)
                            ldata.Find(Function(p) p.Index = WalkIndex).StatusString = oitem.Value.ToString

                    End Select
                Next
                Return ldata
            End If
            Return ldata
        Catch ex As Exception

        End Try
    End Function

#End Region

#Region "Memory"

    'IBM
    Public Function SNMP_HW_Discover_IBM_IMM_Memory(ByVal NetworkAgentID As String, ByVal IPAddress As String, ByVal Cred As FGGeneral.DeviceCredential) As List(Of FGGeneral.Asset_HW_Memory)
        Dim SNMPData As List(Of FGGeneral.SNMP_Walk_Data)
        Try
            If Cred.Timeout = 0 Then

                Cred.Timeout = 10000
            End If
            ' The memory table is walked under its own root, which differs in its last components
            ' from the other tables.
            SNMPData = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, "1.3.6.1.4.1.2.3.51.3.1.5.21.1", Cred, Cred.Timeout, FGGeneral.SNMPWalkMethod.GetNext)

            If Not IsNothing(SNMPData) Then
                Return WalkTo_HW_IBM_IMM_Memory(SNMPData)
            End If
            Return Nothing
        Catch ex As Exception
            Return Nothing
        Finally
            SNMPData = Nothing
        End Try

    End Function

    Public Function WalkTo_HW_IBM_IMM_Memory(ByVal WalkData As List(Of FGGeneral.SNMP_Walk_Data)) As List(Of FGGeneral.Asset_HW_Memory)
        Dim ldata As New List(Of FGGeneral.Asset_HW_Memory)
        Try
            If Not IsNothing(WalkData) Then

                For Each oitem In WalkData
                    If oitem.OID.StartsWith(".") Then
                        oitem.OID = Right(oitem.OID, oitem.OID.Length - 1)
                    End If
                    Dim oids = Split(oitem.OID, ".")
                    Dim WalkIndex As Long
                    Select Case True
                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.5.21.1.1.")
                            Dim odata As New FGGeneral.Asset_HW_Memory
                            odata.Index = oitem.Value
                            ldata.Add(odata)

                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.5.21.1.2.")
                            WalkIndex = oids(oids.Length - 1)
                            ldata.Find(Function(p) p.Index = WalkIndex).Name = oitem.Value.ToString

                        ' Columns 3 and 5 to 7 are skipped. Only Name, SerialNumber and
                        ' StatusString are filled.
                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.5.21.1.4.")
                            WalkIndex = oids(oids.Length - 1)
                            ldata.Find(Function(p) p.Index = WalkIndex).SerialNumber = oitem.Value.ToString

                        ' As in every parser here, the record lookup assumes the column 1 row for
                        ' this index came earlier in the walk.
                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.5.21.1.8.")
                            WalkIndex = oids(oids.Length - 1)
                            ldata.Find(Function(p) p.Index = WalkIndex).StatusString = oitem.Value.ToString


                    End Select
                Next
                Return ldata
            End If
            Return ldata
        Catch ex As Exception

        End Try
    End Function

#End Region

#Region "Voltage"

    'IBM
    Public Function SNMP_HW_Discover_IBM_IMM_Voltage(ByVal NetworkAgentID As String, ByVal IPAddress As String, ByVal Cred As FGGeneral.DeviceCredential) As List(Of FGGeneral.Asset_HW_Voltage)
        Dim SNMPData As List(Of FGGeneral.SNMP_Walk_Data)
        Try
            If Cred.Timeout = 0 Then

                Cred.Timeout = 10000
            End If
            ' This root is one level above the voltage table the parser reads, so the walk may
            ' return rows outside "...3.1.2.2.1.". Those rows match no Case and are dropped.
            SNMPData = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, "1.3.6.1.4.1.2.3.51.3.1.2", Cred, Cred.Timeout, FGGeneral.SNMPWalkMethod.GetNext)

            If Not IsNothing(SNMPData) Then
                Return WalkTo_HW_IBM_IMM_Voltage(SNMPData)
            End If
            Return Nothing
        Catch ex As Exception
            Return Nothing
        Finally
            SNMPData = Nothing
        End Try

    End Function

    Public Function WalkTo_HW_IBM_IMM_Voltage(ByVal WalkData As List(Of FGGeneral.SNMP_Walk_Data)) As List(Of FGGeneral.Asset_HW_Voltage)
        Dim ldata As New List(Of FGGeneral.Asset_HW_Voltage)
        Try
            If Not IsNothing(WalkData) Then

                For Each oitem In WalkData
                    If oitem.OID.StartsWith(".") Then
                        oitem.OID = Right(oitem.OID, oitem.OID.Length - 1)
                    End If
                    Dim oids = Split(oitem.OID, ".")
                    Dim WalkIndex As Long
                    Select Case True
                        ' Because of the broader walk root, only rows under the full column 1
                        ' prefix create voltage records.
                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.2.2.1.1.")
                            Dim odata As New FGGeneral.Asset_HW_Voltage
                            odata.Index = oitem.Value
                            ldata.Add(odata)

                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.2.2.1.2.")
                            WalkIndex = oids(oids.Length - 1)
                            ldata.Find(Function(p) p.Index = WalkIndex).Name = oitem.Value.ToString

                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.2.2.1.3.")
                            WalkIndex = oids(oids.Length - 1)
                            ' As with temperature, column 3 is stored raw into Value. Column 11
                            ' gives the status.
                            ldata.Find(Function(p) p.Index = WalkIndex).Value = oitem.Value

                        Case oitem.OID.StartsWith("1.3.6.1.4.1.2.3.51.3.1.2.2.1.11.")
                            WalkIndex = oids(oids.Length - 1)
                            ldata.Find(Function(p) p.Index = WalkIndex).StatusString = oitem.Value.ToString

                    End Select
                Next
                ' A walk that returns only rows outside the parsed table ends here with an empty
                ' list, not Nothing.
                Return ldata
            End If
            Return ldata
        Catch ex As Exception

        End Try
    End Function

#End Region

End Module
