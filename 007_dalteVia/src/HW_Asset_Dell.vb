' Collects the hardware inventory of Dell iDRAC servers over SNMP: memory modules, physical disks,
' power supplies, fans, temperature probes and voltage probes. Each SNMP_HW_Discover function asks
' a network agent, through mgr.NetworkAgent_SNMPWalk, to bulk-walk one table subtree and passes
' the returned rows to its paired WalkTo parser. Each parser builds one asset object per table
' row. A row from the index column creates the entry, and each later row fills one property of the
' entry whose Index equals the OID's last component. The parsers therefore rely on index-column
' rows coming before the other columns; in a walk ordered by OID this holds because the index
' column has the lowest column number.
Imports FGGeneral

Module HW_Asset_Dell

#Region "Discovery"

    ''' <summary>
    ''' Returns the parsed memory list, or Nothing when the walk returns Nothing or any step throws.
    ''' </summary>
    Public Function SNMP_HW_Discover_DelliDrac_Memory(NetworkAgentID As String, IPAddress As String, Cred As DeviceCredential) As List(Of Asset_HW_Memory)
        Dim HW_List As List(Of SNMP_Walk_Data)
        Try
            ' A timeout equal to Nothing (zero for a numeric field) becomes 6000 here, where the
            ' other components use 10000. The value is written onto the passed credential and then
            ' also given as the walk's timeout argument.
            If Cred.Timeout = Nothing Then Cred.Timeout = 6000
            HW_List = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, "1.3.6.1.4.1.674.10892.5.4.1100.50.1", Cred, Cred.Timeout, SNMPWalkMethod.BulkWalk)
            ' When the agent returns Nothing the If is skipped and the function ends without a
            ' Return, so the caller gets Nothing rather than an empty list.
            If IsNothing(HW_List) = False Then
                Return WalkTo_HW_DelliDrac_Memory(HW_List)
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            ' Runs after the Return value has already been computed, so clearing the local here
            ' cannot change what the caller receives.
            HW_List = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Turns flat walk rows into memory entries keyed by Index. A Nothing input gives an empty
    ''' list, while any exception inside the loop is caught and the function ends with no Return, so
    ''' the caller gets Nothing.
    ''' </summary>
    Public Function WalkTo_HW_DelliDrac_Memory(WalkData As List(Of SNMP_Walk_Data)) As List(Of Asset_HW_Memory)
        Dim ReturnValue As List(Of Asset_HW_Memory) = New List(Of Asset_HW_Memory)
        Try

            If IsNothing(WalkData) = False Then
                For Each ThisWalkData As SNMP_Walk_Data In WalkData
                    If ThisWalkData.OID.StartsWith(".") Then
                        ThisWalkData.OID = Right(ThisWalkData.OID, ThisWalkData.OID.Length - 1)
                    End If
                    ' The last element is the row index. For example
                    ' "1.3.6.1.4.1.674.10892.5.4.1100.50.1.8.1.3" splits so that
                    ' OIDArray(OIDArray.Length - 1) is "3".
                    Dim OIDArray = Split(ThisWalkData.OID, ".")

                    ' Select Case True runs only the first Case whose condition is true. Each
                    ' prefix ends with a dot after its column number, so the column 1 prefix
                    ' "...50.1.1.1." cannot also match a column 14 OID "...50.1.14.1.x".
                    Select Case True
                        ' This case has an empty body on purpose. It consumes column 1 rows so
                        ' they are dropped instead of reaching any other case.
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.1100.50.1.1.1.")
                        ' Creates the entry that every later column looks up. Its Index comes from
                        ' the row's value, not from the OID, so the value must equal the OID
                        ' suffix used by the other columns.
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.1100.50.1.2.1.")
                            Dim Mem As New Asset_HW_Memory
                            Mem.Index = CInt(ThisWalkData.Value)
                            ReturnValue.Add(Mem)
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.1100.50.1.8.1.")
                            ' The string component is converted implicitly to Long. A non-numeric
                            ' component throws, which ends parsing and returns Nothing.
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ' List.Find returns the first match or Nothing. If no entry has this
                            ' Index, setting Name throws NullReferenceException and the whole
                            ' result becomes Nothing. With duplicate Index values, only the first
                            ' entry is updated.
                            ReturnValue.Find(Function(p) p.Index = index).Name = ThisWalkData.Value.ToString
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.1100.50.1.10.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ReturnValue.Find(Function(p) p.Index = index).BankLocation = ThisWalkData.Value.ToString
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.1100.50.1.14.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ' Assigned without any conversion, so how the raw SNMP value becomes a
                            ' Size depends on the property's declared type.
                            ReturnValue.Find(Function(p) p.Index = index).Size = ThisWalkData.Value
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.1100.50.1.15.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ReturnValue.Find(Function(p) p.Index = index).Speed = CInt(ThisWalkData.Value)  ''MHz
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.1100.50.1.21.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ReturnValue.Find(Function(p) p.Index = index).Manufacturer = ThisWalkData.Value.ToString
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.1100.50.1.22.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ReturnValue.Find(Function(p) p.Index = index).Partnumber = ThisWalkData.Value.ToString
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.1100.50.1.23.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ' Unlike the other text fields this one is assigned without ToString,
                            ' so the conversion depends on the SerialNumber property type.
                            ReturnValue.Find(Function(p) p.Index = index).SerialNumber = ThisWalkData.Value
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.1100.50.1.5.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ' CInt throws if the value is not numeric, and that discards every
                            ' entry already parsed.
                            ReturnValue.Find(Function(p) p.Index = index).Status = CInt(ThisWalkData.Value)
                    End Select
                Next

                ' Both branches return the same list. A Nothing input therefore yields an empty
                ' list, while a failed walk in the Discover function yields Nothing.
                Return ReturnValue
            Else
                Return ReturnValue

            End If

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Same flow as the memory discovery, but it walks the physical-disk subtree with a 10000
    ''' default timeout.
    ''' </summary>
    Public Function SNMP_HW_Discover_DelliDrac_Disk(NetworkAgentID As String, IPAddress As String, Cred As DeviceCredential) As List(Of Asset_HW_PhysicalDisk)
        Dim HW_List As List(Of SNMP_Walk_Data)
        Try
            ' This default is written back onto Cred, so a later call made with the same
            ' credential object sees 10000 instead of Nothing.
            If Cred.Timeout = Nothing Then Cred.Timeout = 10000
            HW_List = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, "1.3.6.1.4.1.674.10892.5.5.1.20.130.4.1", Cred, Cred.Timeout, SNMPWalkMethod.BulkWalk)
            If IsNothing(HW_List) = False Then
                Return WalkTo_HW_DelliDrac_Disk(HW_List)
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            HW_List = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Parses disk rows. Column 1 creates each entry, and columns 2, 3, 6, 7, 8, 11, 24 and 54 fill
    ''' it by matching the OID suffix against Index.
    ''' </summary>
    Public Function WalkTo_HW_DelliDrac_Disk(WalkData As List(Of SNMP_Walk_Data)) As List(Of Asset_HW_PhysicalDisk)
        Dim ReturnValue As List(Of Asset_HW_PhysicalDisk) = New List(Of Asset_HW_PhysicalDisk)
        Try

            If IsNothing(WalkData) = False Then
                For Each ThisWalkData As SNMP_Walk_Data In WalkData
                    If ThisWalkData.OID.StartsWith(".") Then
                        ThisWalkData.OID = Right(ThisWalkData.OID, ThisWalkData.OID.Length - 1)
                    End If
                    Dim OIDArray = Split(ThisWalkData.OID, ".")

                    Select Case True
                        ' Column 1 is the lowest column walked, so in OID order every disk entry
                        ' exists before its Name, Manufacturer or other rows arrive.
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.5.1.20.130.4.1.1.")
                            Dim disk As New Asset_HW_PhysicalDisk
                            disk.Index = CInt(ThisWalkData.Value)
                            ReturnValue.Add(disk)
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.5.1.20.130.4.1.2.")
                            ' For "1.3.6.1.4.1.674.10892.5.5.1.20.130.4.1.2.5" the index is 5, and
                            ' the entry created from a column 1 value of 5 receives the Name.
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ReturnValue.Find(Function(p) p.Index = index).Name = ThisWalkData.Value.ToString
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.5.1.20.130.4.1.3.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ReturnValue.Find(Function(p) p.Index = index).Manufacturer = ThisWalkData.Value.ToString
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.5.1.20.130.4.1.6.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ReturnValue.Find(Function(p) p.Index = index).PartNumber = ThisWalkData.Value.ToString
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.5.1.20.130.4.1.7.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ReturnValue.Find(Function(p) p.Index = index).SerialNumber = ThisWalkData.Value.ToString
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.5.1.20.130.4.1.8.")  '' Disk Type
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ReturnValue.Find(Function(p) p.Index = index).Type = ThisWalkData.Value.ToString
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.5.1.20.130.4.1.11.") '' Disk size
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ' Size receives the raw value, whereas Type just above is forced to a
                            ' string with ToString.
                            ReturnValue.Find(Function(p) p.Index = index).Size = ThisWalkData.Value
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.5.1.20.130.4.1.54.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ' Case order does not matter here, because the trailing dot makes each
                            ' prefix match exactly one column, so column 54 cannot catch column 5
                            ' rows.
                            ReturnValue.Find(Function(p) p.Index = index).BayLocation = ThisWalkData.Value.ToString
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.5.1.20.130.4.1.24.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ' Status is stored as an Integer. A value CInt cannot convert ends
                            ' parsing and returns Nothing.
                            ReturnValue.Find(Function(p) p.Index = index).Status = CInt(ThisWalkData.Value)
                    End Select
                Next

                Return ReturnValue
            Else
                Return ReturnValue

            End If

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Walks the power-supply subtree with a 10000 default timeout and returns Nothing if the walk
    ''' returns Nothing or throws.
    ''' </summary>
    Public Function SNMP_HW_Discover_DelliDrac_PSU(NetworkAgentID As String, IPAddress As String, Cred As DeviceCredential) As List(Of Asset_HW_PowerSupply)
        Dim HW_List As List(Of SNMP_Walk_Data)
        Try
            If Cred.Timeout = Nothing Then Cred.Timeout = 10000
            HW_List = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, "1.3.6.1.4.1.674.10892.5.4.600.12.1", Cred, Cred.Timeout, SNMPWalkMethod.BulkWalk)
            If IsNothing(HW_List) = False Then
                Return WalkTo_HW_DelliDrac_PSU(HW_List)
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            HW_List = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Parses power-supply rows. Column 2 creates entries, and columns 5, 6, 14 and 15 set Status,
    ''' OutputWatts, InputWatts and Name by row index.
    ''' </summary>
    Public Function WalkTo_HW_DelliDrac_PSU(WalkData As List(Of SNMP_Walk_Data)) As List(Of Asset_HW_PowerSupply)
        Dim ReturnValue As List(Of Asset_HW_PowerSupply) = New List(Of Asset_HW_PowerSupply)
        Try

            If IsNothing(WalkData) = False Then
                For Each ThisWalkData As SNMP_Walk_Data In WalkData
                    If ThisWalkData.OID.StartsWith(".") Then
                        ThisWalkData.OID = Right(ThisWalkData.OID, ThisWalkData.OID.Length - 1)
                    End If
                    Dim OIDArray = Split(ThisWalkData.OID, ".")

                    Select Case True
                        ' Index column 2 sorts before columns 5, 6, 14 and 15 in OID order, which
                        ' lets the Find calls below locate their entry.
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.600.12.1.2.1.")
                            Dim psu As New Asset_HW_PowerSupply
                            psu.Index = CInt(ThisWalkData.Value)
                            ReturnValue.Add(psu)
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.600.12.1.15.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ReturnValue.Find(Function(p) p.Index = index).Name = ThisWalkData.Value.ToString
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.600.12.1.14.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ' InputWatts and OutputWatts take the raw value, so the property types
                            ' decide the conversion.
                            ReturnValue.Find(Function(p) p.Index = index).InputWatts = ThisWalkData.Value ' Watts
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.600.12.1.6.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ReturnValue.Find(Function(p) p.Index = index).OutputWatts = ThisWalkData.Value
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.600.12.1.5.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ' A Status row whose index has no entry makes Find return Nothing. The
                            ' assignment then throws, and the function returns Nothing.
                            ReturnValue.Find(Function(p) p.Index = index).Status = CInt(ThisWalkData.Value)
                    End Select
                Next

                Return ReturnValue
            Else
                Return ReturnValue

            End If

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Walks the fan subtree with a 10000 default timeout and returns the parsed fans, or Nothing
    ''' on a failed walk or error.
    ''' </summary>
    Public Function SNMP_HW_Discover_Dell_iDrac_FAN(NetworkAgentID As String, IPAddress As String, Cred As DeviceCredential) As List(Of Asset_HW_FAN)
        Dim HW_List As List(Of SNMP_Walk_Data)
        Try
            If Cred.Timeout = Nothing Then Cred.Timeout = 10000
            HW_List = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, "1.3.6.1.4.1.674.10892.5.4.700.12.1", Cred, Cred.Timeout, SNMPWalkMethod.BulkWalk)
            If IsNothing(HW_List) = False Then
                Return WalkTo_HW_Dell_iDrac_FAN(HW_List)
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            HW_List = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Parses fan rows. Column 2 creates each entry, and columns 5, 6 and 19 set Status, Value and
    ''' Name on the entry with the matching Index.
    ''' </summary>
    Public Function WalkTo_HW_Dell_iDrac_FAN(WalkData As List(Of SNMP_Walk_Data)) As List(Of Asset_HW_FAN)
        Dim ReturnValue As List(Of Asset_HW_FAN) = New List(Of Asset_HW_FAN)
        Try

            If IsNothing(WalkData) = False Then
                For Each ThisWalkData As SNMP_Walk_Data In WalkData
                    If ThisWalkData.OID.StartsWith(".") Then
                        ThisWalkData.OID = Right(ThisWalkData.OID, ThisWalkData.OID.Length - 1)
                    End If
                    Dim OIDArray = Split(ThisWalkData.OID, ".")

                    Select Case True
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.700.12.1.2.1.")
                            Dim fan As New Asset_HW_FAN
                            ' CInt on the value becomes the lookup key, so fans are identified by
                            ' this value rather than by their position in the list.
                            fan.Index = CInt(ThisWalkData.Value)
                            ReturnValue.Add(fan)
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.700.12.1.19.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ReturnValue.Find(Function(p) p.Index = index).Name = ThisWalkData.Value.ToString
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.700.12.1.6.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ' Value is assigned unconverted, unlike Name, which goes through
                            ' ToString.
                            ReturnValue.Find(Function(p) p.Index = index).Value = ThisWalkData.Value
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.700.12.1.5.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ReturnValue.Find(Function(p) p.Index = index).Status = CInt(ThisWalkData.Value)
                    End Select
                Next

                Return ReturnValue
            Else
                Return ReturnValue

            End If

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Walks the temperature-probe subtree with a 10000 default timeout, following the same
    ''' Nothing-on-failure flow as the other discovery functions.
    ''' </summary>
    Public Function SNMP_HW_Discover_Dell_iDrac_Temp(NetworkAgentID As String, IPAddress As String, Cred As DeviceCredential) As List(Of Asset_HW_Temp)
        Dim HW_List As List(Of SNMP_Walk_Data)
        Try
            If Cred.Timeout = Nothing Then Cred.Timeout = 10000
            HW_List = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, "1.3.6.1.4.1.674.10892.5.4.700.20.1", Cred, Cred.Timeout, SNMPWalkMethod.BulkWalk)
            If IsNothing(HW_List) = False Then
                Return WalkTo_HW_Dell_iDrac_Temp(HW_List)
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            HW_List = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Parses temperature rows. Column 2 creates entries, and columns 4, 5, 6 and 8 set Settings,
    ''' Status, Value and Name by matching the OID suffix to Index.
    ''' </summary>
    Public Function WalkTo_HW_Dell_iDrac_Temp(WalkData As List(Of SNMP_Walk_Data)) As List(Of Asset_HW_Temp)
        Dim ReturnValue As List(Of Asset_HW_Temp) = New List(Of Asset_HW_Temp)
        Try

            If IsNothing(WalkData) = False Then
                For Each ThisWalkData As SNMP_Walk_Data In WalkData
                    If ThisWalkData.OID.StartsWith(".") Then
                        ThisWalkData.OID = Right(ThisWalkData.OID, ThisWalkData.OID.Length - 1)
                    End If
                    Dim OIDArray = Split(ThisWalkData.OID, ".")

                    Select Case True
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.700.20.1.2.1.")
                            Dim temp As New Asset_HW_Temp
                            temp.Index = CInt(ThisWalkData.Value)
                            ReturnValue.Add(temp)
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.700.20.1.8.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ReturnValue.Find(Function(p) p.Index = index).Name = ThisWalkData.Value.ToString
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.700.20.1.4.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ' Settings receives the raw value without conversion.
                            ReturnValue.Find(Function(p) p.Index = index).Settings = ThisWalkData.Value
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.700.20.1.6.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ReturnValue.Find(Function(p) p.Index = index).Value = ThisWalkData.Value ' Temp
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.700.20.1.5.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ' As in the other parsers, a missing entry or a non-numeric status
                            ' throws, and that discards every temperature entry already built.
                            ReturnValue.Find(Function(p) p.Index = index).Status = CInt(ThisWalkData.Value)
                    End Select
                Next

                Return ReturnValue
            Else
                Return ReturnValue

            End If

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Walks voltage probes only when NetworkAgentID is neither Nothing nor empty. Otherwise
    ''' HW_List stays Nothing and the function returns Nothing without contacting any agent.
    ''' </summary>
    Public Function SNMP_HW_Discover_Dell_iDrac_Voltage(NetworkAgentID As String, IPAddress As String, Cred As DeviceCredential) As List(Of Asset_HW_Voltage)
        ' Initialized here because the walk below may be skipped, and the IsNothing test must
        ' still read a defined value.
        Dim HW_List As List(Of SNMP_Walk_Data) = Nothing
        Try
            If Cred.Timeout = Nothing Then Cred.Timeout = 10000
            If String.IsNullOrEmpty(NetworkAgentID) = False Then
                HW_List = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, "1.3.6.1.4.1.674.10892.5.4.600.20.1", Cred, Cred.Timeout, SNMPWalkMethod.BulkWalk)
            End If
            If IsNothing(HW_List) = False Then
                Return WalkTo_HW_Dell_iDrac_Voltage(HW_List)
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            HW_List = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Parses voltage rows. Index rows create entries, and columns 5, 6 and 8 set Status, Value and
    ''' Name on the entry whose Index matches the last OID component.
    ''' </summary>
    Public Function WalkTo_HW_Dell_iDrac_Voltage(WalkData As List(Of SNMP_Walk_Data)) As List(Of Asset_HW_Voltage)
        Dim ReturnValue As List(Of Asset_HW_Voltage) = New List(Of Asset_HW_Voltage)
        Try

            If IsNothing(WalkData) = False Then
                For Each ThisWalkData As SNMP_Walk_Data In WalkData
                    If ThisWalkData.OID.StartsWith(".") Then
                        ThisWalkData.OID = Right(ThisWalkData.OID, ThisWalkData.OID.Length - 1)
                    End If
                    Dim OIDArray = Split(ThisWalkData.OID, ".")

                    Select Case True
                        ' Unlike every other prefix in this module, this one has no trailing dot.
                        ' StartsWith therefore accepts any OID whose text begins with these
                        ' characters.
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.600.20.1.2.1")
                            Dim voltage As New Asset_HW_Voltage
                            voltage.Index = CInt(ThisWalkData.Value)
                            ReturnValue.Add(voltage)
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.600.20.1.8.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ' Name is taken from the value with ToString. A Name row for an index
                            ' that was never created throws, and parsing stops.
                            ReturnValue.Find(Function(p) p.Index = index).Name = ThisWalkData.Value.ToString
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.600.20.1.6.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ReturnValue.Find(Function(p) p.Index = index).Value = ThisWalkData.Value ' Volts
                        Case ThisWalkData.OID.StartsWith("1.3.6.1.4.1.674.10892.5.4.600.20.1.5.1.")
                            Dim index As Long = OIDArray(OIDArray.Length - 1)
                            ' Status comes from CInt. If it fails, the caller sees Nothing rather
                            ' than a partial voltage list.
                            ReturnValue.Find(Function(p) p.Index = index).Status = CInt(ThisWalkData.Value)
                    End Select
                Next

                ' An input of Nothing reaches the Else branch and returns the empty list created
                ' at the start.
                Return ReturnValue
            Else
                Return ReturnValue

            End If

        Catch ex As Exception

        End Try
    End Function

#End Region

End Module
