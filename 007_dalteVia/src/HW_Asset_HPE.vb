' Collects hardware inventory from HPE servers over SNMP: each Discover function walks one subtree
' through the network agent and passes the raw rows to its matching WalkTo parser. Each parser
' turns the flat list of OID/value rows into asset records, one per table row. It creates a record
' when it meets an index column row, then finds that record by index for every other column. So
' index rows must come before the rows that fill in their attributes, and a subtree walk returns
' the table's columns in order.
Imports FGGeneral
Module HW_Asset_HPE
    ''' <summary>
    ''' Returns the parsed memory modules. It returns Nothing if the walk returns Nothing or
    ''' anything in it throws.
    ''' </summary>
    Public Function SNMP_HW_Discover_HPE_iLo_Memory(ByVal NetworkAgentID As String, ByVal IPAddress As String, ByVal Cred As DeviceCredential) As List(Of Asset_HW_Memory)
        Dim WalkData As List(Of SNMP_Walk_Data)
        Try
            ' A zero timeout means none was set, so memory walks fall back to 6000.
            If Cred.Timeout = 0 Then Cred.Timeout = 6000
            ' Walks only the memory module table subtree, so every row the parser gets has this
            ' prefix.
            WalkData = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, "1.3.6.1.4.1.232.6.2.14.13.1", Cred, Cred.Timeout, SNMPWalkMethod.Subtree)
            If Not IsNothing(WalkData) Then
                Return WalkTo_HW_HPE_iLo_Memory(WalkData)
            End If
        Catch ex As Exception
            ' Any failure in the walk or the parser gives the caller Nothing instead of a partial
            ' list.
            Return Nothing
        Finally
            WalkData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds one Asset_HW_Memory per index row and fills its other fields from the column rows
    ''' that share its trailing index. A Nothing input gives an empty list.
    ''' </summary>
    Public Function WalkTo_HW_HPE_iLo_Memory(ByVal WalkData As List(Of SNMP_Walk_Data)) As List(Of Asset_HW_Memory)
        Dim Result As New List(Of Asset_HW_Memory)
        Try
            If Not IsNothing(WalkData) Then
                For Each WalkLine As SNMP_Walk_Data In WalkData
                    ' Some agents report OIDs with a leading dot. Removing it lets the StartsWith
                    ' prefixes below match, and it changes the OID on the row object itself.
                    If WalkLine.OID.StartsWith(".") Then WalkLine.OID = Microsoft.VisualBasic.Right(WalkLine.OID, WalkLine.OID.Length - 1)
                    ' The last dot-separated part of the OID is the table row index. It is used to
                    ' find the record each column value belongs to.
                    Dim Values() As String = Split(WalkLine.OID, ".")
                    ' Select Case True runs only the first Case whose prefix matches. Rows
                    ' matching no prefix are ignored.
                    Select Case True
                        Case WalkLine.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.1100.50.1.1.1.")
                            'cpqSeMemBDName
                            'Not Implemented - No data corresponding to Index
                        Case WalkLine.OID.StartsWith("1.3.6.1.4.1.232.6.2.14.13.1.1.")
                            'cpqHeResMemBoardIndex
                            Dim Asset_HW_Memory As New Asset_HW_Memory
                            ' The index value stored here is what the later Find calls compare
                            ' against the OID suffix.
                            Asset_HW_Memory.Index = WalkLine.Value
                            Result.Add(Asset_HW_Memory)
                        Case WalkLine.OID.StartsWith("1.3.6.1.4.1.232.6.2.14.13.1.13.")
                            'cpqHeResMem2ModuleIndex
                            Dim ModuleIndex As Long = CType(Values(Values.Length - 1), Long)
                            ' For example, ".1.3.6.1.4.1.232.6.2.14.13.1.13.3" becomes
                            ' "...13.1.13.3" and ModuleIndex 3, so the record with Index 3 gets
                            ' this Name. If no index row for 3 came first, Find returns Nothing
                            ' and the assignment throws.
                            Result.Find(Function(p) p.Index = ModuleIndex).Name = WalkLine.Value.ToString
                        Case WalkLine.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.1100.50.1.10.1.")
                            'cpqSeCpuSlot
                            Dim ModuleIndex As Long = CType(Values(Values.Length - 1), Long)
                            Result.Find(Function(p) p.Index = ModuleIndex).BankLocation = WalkLine.Value.ToString
                        Case WalkLine.OID.StartsWith("1.3.6.1.4.1.232.6.2.14.13.1.6.")
                            'cpqHeResMem2ModuleSize
                            Dim ModuleIndex As Long = CType(Values(Values.Length - 1), Long)
                            Result.Find(Function(p) p.Index = ModuleIndex).Size = WalkLine.Value
                        Case WalkLine.OID.StartsWith("1.3.6.1.4.1.232.6.2.14.13.1.14.")
                            'cpqHeResMem2ModuleSpeed
                            Dim ModuleIndex As Long = CType(Values(Values.Length - 1), Long)
                            Result.Find(Function(p) p.Index = ModuleIndex).Speed = WalkLine.Value
                        Case WalkLine.OID.StartsWith("1.3.6.1.4.1.232.6.2.14.13.1.9.")
                            'cpqHeResMem2ModuleManufacturer
                            Dim ModuleIndex As Long = CType(Values(Values.Length - 1), Long)
                            Result.Find(Function(p) p.Index = ModuleIndex).Manufacturer = WalkLine.Value.ToString
                        Case WalkLine.OID.StartsWith("1.3.6.1.4.1.232.6.2.14.13.1.10.")
                            'cpqHeResMem2ModulePartNumber
                            Dim ModuleIndex As Long = CType(Values(Values.Length - 1), Long)
                            Result.Find(Function(p) p.Index = ModuleIndex).Partnumber = WalkLine.Value.ToString
                        Case WalkLine.OID.StartsWith("1.3.6.1.4.1.232.6.2.14.13.1.18.")
                            'cpqHeResMem2ModuleSerialNumber
                            Dim ModuleIndex As Long = CType(Values(Values.Length - 1), Long)
                            ' Status and serial use CType, so a value that cannot convert throws
                            ' into the Catch below.
                            Result.Find(Function(p) p.Index = ModuleIndex).SerialNumber = CType(WalkLine.Value, String)
                        Case WalkLine.OID.StartsWith("1.3.6.1.4.1.232.6.2.14.13.1.20.")
                            'cpqHeResMem2ModuleStatus 
                            Dim ModuleIndex As Long = CType(Values(Values.Length - 1), Long)
                            Result.Find(Function(p) p.Index = ModuleIndex).Status = CType(WalkLine.Value, Integer)
                    End Select
                Next
                ' Both branches return the same list, which is empty when nothing matched or the
                ' input was Nothing.
                Return Result
            Else
                Return Result
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Same walk-then-parse flow as the memory discovery, applied to the physical drive table.
    ''' </summary>
    Public Function SNMP_HW_Discover_HPE_iLo_Disk(ByVal NetworkAgentID As String, ByVal IPAddress As String, ByVal Cred As DeviceCredential) As List(Of Asset_HW_PhysicalDisk)
        Dim WalkData As List(Of SNMP_Walk_Data)
        Try
            ' Drive walks get a longer default timeout of 10000 when none is set.
            If Cred.Timeout = 0 Then Cred.Timeout = 10000
            ' Only the physical drive table subtree is requested. Its index, model, serial, size
            ' and status columns are parsed below.
            WalkData = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, "1.3.6.1.4.1.232.3.2.5.1.1", Cred, Cred.Timeout, SNMPWalkMethod.Subtree)
            If Not IsNothing(WalkData) Then
                Return WalkTo_HW_HPE_iLo_Disk(WalkData)
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            WalkData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the memory parser. Index rows create Asset_HW_PhysicalDisk records, and the other
    ''' columns are matched to those records by the final OID part.
    ''' </summary>
    Public Function WalkTo_HW_HPE_iLo_Disk(ByVal WalkData As List(Of SNMP_Walk_Data)) As List(Of Asset_HW_PhysicalDisk)
        Dim Result As New List(Of Asset_HW_PhysicalDisk)
        Try
            If Not IsNothing(WalkData) Then
                For Each WalkLine As SNMP_Walk_Data In WalkData
                    If WalkLine.OID.StartsWith(".") Then WalkLine.OID = Microsoft.VisualBasic.Right(WalkLine.OID, WalkLine.OID.Length - 1)
                    Dim Values() As String = Split(WalkLine.OID, ".")
                    Select Case True
                        ' The trailing dot in each prefix keeps a column such as 4 from matching
                        ' 45 or 46.
                        Case WalkLine.OID.StartsWith("1.3.6.1.4.1.232.3.2.5.1.1.2.")
                            'cpqDaPhyDrvIndex 
                            Dim Asset_HW_PhysicalDisk As New Asset_HW_PhysicalDisk
                            Asset_HW_PhysicalDisk.Index = WalkLine.Value
                            Result.Add(Asset_HW_PhysicalDisk)
                        Case WalkLine.OID.StartsWith("1.3.6.1.4.1.232.3.2.5.1.1.64.")
                            'cpqDaPhyDrvModel
                            Dim PhyDrvIndex As Long = CType(Values(Values.Length - 1), Long)
                            Result.Find(Function(p) p.Index = PhyDrvIndex).Name = WalkLine.Value.ToString
                        Case WalkLine.OID.StartsWith("1.3.6.1.4.1.232.3.2.5.1.1.3.")
                            'cpqDaPhyDrvPartNumber
                            Dim PhyDrvIndex As Long = CType(Values(Values.Length - 1), Long)
                            Result.Find(Function(p) p.Index = PhyDrvIndex).PartNumber = WalkLine.Value.ToString
                        Case WalkLine.OID.StartsWith("1.3.6.1.4.1.232.3.2.5.1.1.51.")
                            'cpqDaPhyDrvSerialNum
                            Dim PhyDrvIndex As Long = CType(Values(Values.Length - 1), Long)
                            Result.Find(Function(p) p.Index = PhyDrvIndex).SerialNumber = WalkLine.Value.ToString
                        Case WalkLine.OID.StartsWith("1.3.6.1.4.1.232.3.2.5.1.1.4.")
                            'cpqDaPhyDrvType
                            Dim PhyDrvIndex As Long = CType(Values(Values.Length - 1), Long)
                            Result.Find(Function(p) p.Index = PhyDrvIndex).Type = WalkLine.Value.ToString
                        Case WalkLine.OID.StartsWith("1.3.6.1.4.1.232.3.2.5.1.1.45.")
                            '    cpqDaPhyDrvSize
                            Dim PhyDrvIndex As Long = CType(Values(Values.Length - 1), Long)
                            ' CLng converts the reported size to a Long. A non-numeric value
                            ' throws, and the function then returns Nothing.
                            Result.Find(Function(p) p.Index = PhyDrvIndex).Size = CLng(WalkLine.Value)
                        Case WalkLine.OID.StartsWith("1.3.6.1.4.1.232.3.2.5.1.1.64.")
                            'cpqDaPhyDrvLocation
                            Dim PhyDrvIndex As Long = CType(Values(Values.Length - 1), Long)
                            Result.Find(Function(p) p.Index = PhyDrvIndex).BayLocation = WalkLine.Value.ToString
                        Case WalkLine.OID.StartsWith("1.3.6.1.4.1.232.3.2.5.1.1.6.")
                            ' cpqDaPhyDrvStatus 
                            Dim PhyDrvIndex As Long = CType(Values(Values.Length - 1), Long)
                            ' Status stays as the raw integer code the agent reports. It is not
                            ' mapped to text here.
                            Result.Find(Function(p) p.Index = PhyDrvIndex).Status = CType(WalkLine.Value, Integer)
                    End Select
                Next
                ' Drives whose column rows were missing keep their default field values. Only the
                ' Index is certain to be set.
                Return Result
            Else
                Return Result
            End If
        Catch ex As Exception
        End Try
    End Function
End Module
