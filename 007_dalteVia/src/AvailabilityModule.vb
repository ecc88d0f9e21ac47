' Builds a semicolon-separated availability report for a hard-coded set of monitor lists, and
' prints a combined availability figure per list to the console. AvailabilitySet drives the run.
' For each list from LoadMonitorLists it fetches the member device addresses and queries 5-minute
' buckets through getDeviceAvailabilityByMinuteIntervalSLA. It converts those buckets with
' DataSetToAvailabilityData and writes per-device up/down counts, followed by one value per day
' read by DataSetToAvailabilityArray from a second query with 1440-minute buckets. The shared slot
' list is then grouped by time, so that a rule with one condition per device can decide slot by
' slot whether the list counts as down. The query and conversion functions share one row shape:
' column 0 is the bucket start, column 1 the availability, and, where present, column 2 the
' maintenance flag and column 3 the sample count.
Imports NSWMI
Imports FGGeneral
Imports FGGeneral.mdSyslogFunctions


Module AvailabilityModule
    ''' <summary>
    ''' Runs the whole report in one pass over the monitor lists. Any exception stops the run for
    ''' all remaining lists and prints its message, and the Using block still closes the CSV file
    ''' with whatever was written so far.
    ''' </summary>
    Public Sub AvailabilitySet()
        Dim DeviceIPs As List(Of String)
        Try
            Dim _MonitorLists As List(Of MonitorListInfo)
            _MonitorLists = LoadMonitorLists()
            Console.WriteLine("LoadMonitorList " & _MonitorLists.Count)
            ' The reporting window is fixed here, and both queries and the daily column list take
            ' these two values. The start must stay at midnight, because daily buckets are matched
            ' to days by exact equality in getDataFromAvailabilityArray.
            Dim startTime As New Date(2020, 1, 1, 0, 0, 0)
            Dim stopTime As New Date(2020, 3, 31, 23, 59, 59)

            ' Each run creates a new file in the application folder whose name carries
            ' DateTime.Now.ToFileTime, so separate runs produce separate files.
            Using SW As IO.StreamWriter = IO.File.CreateText(My.Application.Info.DirectoryPath + "\AvailabilityReport_" + DateTime.Now.ToFileTime.ToString() + ".csv")
                For Each m In _MonitorLists
                    If Not IsNothing(m) Then

                        Console.WriteLine("Description " + m.Description)
                        ' Each list opens with its description on a line of its own, followed by
                        ' one line per device.
                        SW.WriteLine(m.Description + ";")
                        ' Addresses come back as strings and go through INET_NTOA before becoming
                        ' condition names. Those names are used both as query keys, via INET_ATON
                        ' in the query functions, and as the Device tag that every later filter
                        ' matches on.
                        DeviceIPs = mgr.getDeviceIPsFromMonitorList(m.ID)
                        ' A new rule is built for each list, with one condition per device asking
                        ' whether that device equals StatusDown, so conditions from earlier lists
                        ' do not carry over.
                        Dim Rule As New AvailabilityRule
                        Rule.RuleID = 1
                        Rule.RuleName = "Test Rule"

                        'Add Conditions To Rules
                        Console.WriteLine("Creating Rules ")
                        For Each Device In DeviceIPs

                            Rule.Conditions.Add(New DeviceRuleCondition With {.Name = INET_NTOA(Device), .CheckType = ThresholdCheckType.Equal, .Status = DeviceStatus.StatusDown})

                        Next

                        ' Holds the 5-minute rows of every device in the list together. Each row
                        ' is tagged with its device name, which the per-device counts below filter
                        ' on and the slot grouping mixes across devices.
                        Dim DeviceDataList As New List(Of AvailabilityData)
                        For Each condition In Rule.Conditions
                            ' The 5-minute buckets feed the per-device counts and the slot
                            ' grouping below. If a query fails, DataSetToAvailabilityData
                            ' returns an empty list, so that device adds no rows.
                            DeviceDataList.AddRange(DataSetToAvailabilityData(condition.Name, getDeviceAvailabilityByMinuteIntervalSLA(condition.Name, startTime, stopTime, 5, m.SLAPeriod)))
                        Next


                        For Each condition In Rule.Conditions


                            ' Each 5-minute row counts once, whatever its sample count, and
                            ' maintenance rows are already up at this point.
                            Dim deviceUps As Integer = (From d In DeviceDataList Where d.Availability = DeviceStatus.StatusUp And d.Device = condition.Name).Count
                            Dim deviceDowns As Integer = (From d In DeviceDataList Where d.Availability = DeviceStatus.StatusDown And d.Device = condition.Name).Count

                            ' The / operator on two Integers yields a Double, so nothing is
                            ' truncated before the multiply. Example: 8,500 up rows and 100 down
                            ' rows give 8,500 / 8,600 * 100 = 98.84, written as 98.8 by the N1
                            ' format.
                            Dim DeviceAvail As Double = CDbl(deviceUps / (deviceDowns + deviceUps)) * 100
                            ' A second query for the same device with 1440-minute buckets, one per
                            ' day, feeds the daily columns at the end of the line. It is not
                            ' passed through DataSetToAvailabilityData, so its averages are
                            ' written as numbers rather than as up/down states.
                            Dim data = getDeviceAvailabilityByMinuteIntervalSLA(condition.Name, startTime, stopTime, 1440, m.SLAPeriod)
                            ' Line layout: name; Count; rows; Down; n; Up; n; Availability;
                            ' percent; then one value per day of the window.
                            SW.WriteLine(condition.Name + ";Count; " + CountAvailabilityData(condition.Name, DeviceDataList).ToString + "; Down ;" + deviceDowns.ToString + "; Up; " + deviceUps.ToString + "; Availability; " + Format(DeviceAvail, "N1") + "% ; " + String.Join(";", DataSetToAvailabilityArray(condition.Name, data, startTime, stopTime)))
                        Next
                        Dim maintup As Integer = 0
                        ' Counts maintenance rows across every device of the list, and the figure
                        ' is printed to the console only. These rows were already forced to
                        ' StatusUp during conversion.
                        maintup = (From d In DeviceDataList Where d.Maintenance = 1).Count
                        Dim DownCalls As Integer = 0
                        Dim UpCalls As Integer = 0
                        ' Groups the mixed rows by bucket start, so each group holds the rows that
                        ' every device reported for one 5-minute slot. A device with no data in a
                        ' slot is absent from that group, and a device whose slot has both
                        ' maintenance values contributes two rows.
                        Dim GroupedData = (From d In DeviceDataList Select d Group d By TimeofDay = d.TimeOfDay Into AvailGroup = Group).ToList
                        For Each d In GroupedData
                            ' A slot is a down call when Rule.EvaluateAllConditions returns True
                            ' for that slot's rows, and an up call otherwise. Slots where no
                            ' device reported do not form a group and are not counted.
                            If Rule.EvaluateAllConditions(d.AvailGroup.ToList) Then
                                DownCalls += 1
                            Else
                                UpCalls += 1
                            End If
                        Next
                        Dim SystemAvail As Double

                        ' Slot-based figure for the whole list. Example: 8,640 slots with 12 down
                        ' calls give 8,628 / 8,640 * 100 = 99.86, shown as 99.9. It goes to the
                        ' console only, not to the CSV file.
                        SystemAvail = CDbl(UpCalls / (DownCalls + UpCalls)) * 100
                        Console.WriteLine("Calls Down " + DownCalls.ToString + " UpCalls " + UpCalls.ToString + " MaintCalls " + maintup.ToString + " System Availability " + Format(SystemAvail, "N1") + "%")

                        Console.WriteLine("")
                    End If
                Next
            End Using
            Console.WriteLine("")
        Catch ex As Exception
            Console.WriteLine("Error in Availabilityset " + ex.Message.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the device's availability averaged into MinuteInterval-minute buckets, or Nothing if
    ''' building or running the query throws. The bucket expression turns timecollected seconds into
    ''' a date, counts whole minutes since day 0, divides by the interval as integers and multiplies
    ''' back. Example with 5: a sample at 10:07:30 lies 7 minutes past the hour, 7 / 5 * 5 = 5, so
    ''' it lands in the 10:05 bucket. With 1440, every bucket starts at midnight.
    ''' </summary>
    Public Function getDeviceAvailabilityByMinuteInterval(device As String, DateFrom As Date, DateTo As Date, MinuteInterval As Integer) As DataSet
        Try
            Dim _datetimefrom, _datetimeto As Long

            _datetimefrom = DateTimeToUtc(DateFrom, DatabaseType.Mysql)
            _datetimeto = DateTimeToUtc(DateTo, DatabaseType.Mysql)

            Dim dbquery As String

            ' Grouping by Maintenance as well as by bucket means a bucket can come back as two
            ' rows, one per maintenance value. Each row has three columns: bucket start, average
            ' availability and maintenance flag.
            dbquery = "select dateadd([minute], datediff([minute],0,DATEADD([second], timecollected, '1/1/1970')) / " + MinuteInterval.ToString + " * " + MinuteInterval.ToString + ", 0) as 'Time of day', avg(availability) as 'Availability', Maintenance as 'Maintenance' from Availability where timecollected between " + _datetimefrom.ToString + " And " + _datetimeto.ToString + " And device = " + INET_ATON(device).ToString + " group by dateadd([minute], datediff([minute],0,DATEADD([second], timecollected, '1/1/1970')) / " + MinuteInterval.ToString + " * " + MinuteInterval.ToString + ", 0), Maintenance order by 'Time of day' asc"

            Return mgr.GetDataset(dbquery, 0, 0, "", "", "").Data
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Uses the same bucketing as getDeviceAvailabilityByMinuteInterval, with the extra condition
    ''' that SLAPeriodToSQL builds from SLAPeriod. The fourth column is the weight that
    ''' getDataFromAvailabilityArray reads.
    ''' </summary>
    Public Function getDeviceAvailabilityByMinuteIntervalSLA(device As String, DateFrom As Date, DateTo As Date, MinuteInterval As Integer, SLAPeriod As String) As DataSet
        Try
            Dim _datetimefrom, _datetimeto As Long

            _datetimefrom = DateTimeToUtc(DateFrom, DatabaseType.Mysql)
            _datetimeto = DateTimeToUtc(DateTo, DatabaseType.Mysql)

            Dim dbquery As String

            ' Same query as getDeviceAvailabilityByMinuteInterval plus the SLAPeriodToSQL
            ' fragment and a sample count per row. That fragment is joined straight onto the
            ' device number with no space between them.
            dbquery = "select dateadd([minute], datediff([minute],0,DATEADD([second], timecollected, '1/1/1970')) / " + MinuteInterval.ToString + " * " + MinuteInterval.ToString + ", 0) as 'Time of day', avg(availability) as 'Availability', Maintenance as 'Maintenance', count(*) as 'Samples' from Availability where timecollected between " + _datetimefrom.ToString + " And " + _datetimeto.ToString + " And device = " + INET_ATON(device).ToString + SLAPeriodToSQL(SLAPeriod) + " group by dateadd([minute], datediff([minute],0,DATEADD([second], timecollected, '1/1/1970')) / " + MinuteInterval.ToString + " * " + MinuteInterval.ToString + ", 0), Maintenance order by 'Time of day' asc"

            ' Any failure, including one in the query call, becomes Nothing, which
            ' DataSetToAvailabilityData turns into an empty list.
            Return mgr.GetDataset(dbquery, 0, 0, "", "", "").Data
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns availability for a single monitor rather than a device. The table is chosen by
    ''' Mon.MonitorType, and each row is 100 when loss is 0 and 0 otherwise. Rows have only two
    ''' columns, bucket and availability, which fits DataSetToMonitorAvailabilityData reading no
    ''' maintenance column.
    ''' </summary>
    Public Function getMonitorAvailabilityByMinuteIntervalSLA(Mon As MonitorListItem, DateFrom As Date, DateTo As Date, MinuteInterval As Integer, SLAPeriod As String) As DataSet
        Dim dbquery As String = ""
        Try
            Dim _datetimefrom, _datetimeto As Long
            _datetimefrom = DateTimeToUtc(DateFrom, DatabaseType.Mysql)
            _datetimeto = DateTimeToUtc(DateTo, DatabaseType.Mysql)
            ' CPU, Memory and VirtualMemory filter by the monitor's device number, Disk and the
            ' fallback by MonitorID, and Process by both. Any type not listed falls through to the
            ' snmpdata table.
            Select Case Mon.MonitorType
                Case MonitorType.CPU
                    ' Grouping by loss yields one row per distinct loss value in a bucket rather
                    ' than one averaged row. A bucket with both zero and non-zero loss therefore
                    ' returns a 100 row and at least one 0 row.
                    dbquery = "select dateadd([minute], datediff([minute],0,DATEADD([second], timecollected, '1/1/1970')) / " + MinuteInterval.ToString + " * " + MinuteInterval.ToString + ", 0) as 'Time of day', case when loss = 0 then 100 else 0 end as 'Availability' from cpuperf with (nolock) where timecollected between " + _datetimefrom.ToString + " And " + _datetimeto.ToString + " and device = " + CLng(Mon.Device).ToString + " " + SLAPeriodToSQL(SLAPeriod) + " group by dateadd([minute], datediff([minute],0,DATEADD([second], timecollected, '1/1/1970')) / " + MinuteInterval.ToString + " * " + MinuteInterval.ToString + ",0), loss order by 'Time of day' asc"
                Case MonitorType.Disk
                    dbquery = "select dateadd([minute], datediff([minute],0,DATEADD([second], timecollected, '1/1/1970')) / " + MinuteInterval.ToString + " * " + MinuteInterval.ToString + ", 0) as 'Time of day', case when loss = 0 then 100 else 0 end as 'Availability' from storageperf with (nolock) where timecollected between " + _datetimefrom.ToString + " And " + _datetimeto.ToString + " and id = " + Mon.MonitorID.ToString + " " + SLAPeriodToSQL(SLAPeriod) + " group by dateadd([minute], datediff([minute],0,DATEADD([second], timecollected, '1/1/1970')) / " + MinuteInterval.ToString + " * " + MinuteInterval.ToString + ",0), loss order by 'Time of day' asc"
                Case MonitorType.Memory
                    dbquery = "select dateadd([minute], datediff([minute],0,DATEADD([second], timecollected, '1/1/1970')) / " + MinuteInterval.ToString + " * " + MinuteInterval.ToString + ", 0) as 'Time of day', case when loss = 0 then 100 else 0 end as 'Availability' from memperf with (nolock) where timecollected between " + _datetimefrom.ToString + " And " + _datetimeto.ToString + " and device = " + CLng(Mon.Device).ToString + " " + SLAPeriodToSQL(SLAPeriod) + " group by dateadd([minute], datediff([minute],0,DATEADD([second], timecollected, '1/1/1970')) / " + MinuteInterval.ToString + " * " + MinuteInterval.ToString + ",0), loss order by 'Time of day' asc"
                Case MonitorType.VirtualMemory
                    dbquery = "select dateadd([minute], datediff([minute],0,DATEADD([second], timecollected, '1/1/1970')) / " + MinuteInterval.ToString + " * " + MinuteInterval.ToString + ", 0) as 'Time of day', case when loss = 0 then 100 else 0 end as 'Availability' from virtualmemperf with (nolock) where timecollected between " + _datetimefrom.ToString + " And " + _datetimeto.ToString + " and device = " + CLng(Mon.Device).ToString + " " + SLAPeriodToSQL(SLAPeriod) + " group by dateadd([minute], datediff([minute],0,DATEADD([second], timecollected, '1/1/1970')) / " + MinuteInterval.ToString + " * " + MinuteInterval.ToString + ",0), loss order by 'Time of day' asc"
                Case MonitorType.Process
                    dbquery = "select dateadd([minute], datediff([minute],0,DATEADD([second], timecollected, '1/1/1970')) / " + MinuteInterval.ToString + " * " + MinuteInterval.ToString + ", 0) as 'Time of day', case when loss = 0 then 100 else 0 end as 'Availability' from processperf with (nolock) where timecollected between " + _datetimefrom.ToString + " And " + _datetimeto.ToString + " and id = " + Mon.MonitorID.ToString + " and device = " + CLng(Mon.Device).ToString + " " + SLAPeriodToSQL(SLAPeriod) + " group by dateadd([minute], datediff([minute],0,DATEADD([second], timecollected, '1/1/1970')) / " + MinuteInterval.ToString + " * " + MinuteInterval.ToString + ",0), loss order by 'Time of day' asc"
                Case Else
                    dbquery = "select dateadd([minute], datediff([minute],0,DATEADD([second], timecollected, '1/1/1970')) / " + MinuteInterval.ToString + " * " + MinuteInterval.ToString + ", 0) as 'Time of day', case when loss = 0 then 100 else 0 end as 'Availability' from snmpdata with (nolock) where timecollected between " + _datetimefrom.ToString + " And " + _datetimeto.ToString + " and id = " + Mon.MonitorID.ToString + " " + SLAPeriodToSQL(SLAPeriod) + " group by dateadd([minute], datediff([minute],0,DATEADD([second], timecollected, '1/1/1970')) / " + MinuteInterval.ToString + " * " + MinuteInterval.ToString + ",0), loss order by 'Time of day' asc"
            End Select
            ' Returns Nothing both when the result carries no data and when anything above throws,
            ' so callers must check for Nothing.
            Dim _Data = mgr.GetDataset(dbquery, 0, 0, "", "", "")
            If Not IsNothing(_Data.Data) Then

                Return _Data.Data
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns one summary for a device over a predefined range rather than bucketed rows. The
    ''' percentage is computed in SQL and turned into an AvailabilityByDevice by
    ''' getDeviceAvailabilityFromDataset, after which the range and device are stamped onto the
    ''' result. Any exception gives Nothing.
    ''' </summary>
    Public Function getDeviceAvailability(Device As String, TimeRange As PredefinedReportTime, SLAPeriod As String, MaintenanceMode As Boolean) As AvailabilityByDevice
        Try
            Dim _Query As String
            Dim _ReportTime As ReportTime = SetPredefinedReportTime(TimeRange, Date.MinValue)
            Dim MaintWhere As String
            ' When MaintenanceMode is False, maintenance rows are excluded. When it is True,
            ' MaintWhere stays Nothing, which string concatenation treats as empty, so maintenance
            ' rows are included.
            If MaintenanceMode = False Then
                MaintWhere = " and maintenance = 0 "
            End If
            ' Only packetloss 0 counts as available and only 100 as lost, while every non-null
            ' value counts in the total. Example: 2,850 samples at 0, 20 at 100 and 10 at 50 give
            ' 2,850 * 100.00 / 2,880 = 98.96 percent, with 20 lost.
            _Query = "select convert(DECIMAL(15,2),(avail * 100.00)/ total) as 'Avail %',Loss as 'Packet Loss',	Total as 'Total Packets' From " _
        & "(select sum(case when packetloss = 0 then 1 else 0 end) as  'Avail'," _
        & "sum(case when packetloss = 100 then 1 else 0 end) as 'Loss'," _
        & "count(packetloss) as 'Total' from availability with (NOLOCK) where timecollected between " + _ReportTime.TimeFrom.ToString + " and " + _ReportTime.TimeTo.ToString + SLAPeriodToSQL(SLAPeriod) + MaintWhere + " and device = " + INET_ATON(Device).ToString + ") as abc "

            Dim _AvailDataset = mgr.GetDataset(_Query, 0, 0, "", "", "")

            Dim result As AvailabilityByDevice

            result = getDeviceAvailabilityFromDataset(_AvailDataset.Data)

            result.TimeRange = TimeRange
            result.Device = Device
            Return result
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Defines the monitor lists the report covers, in report order. ID is passed to
    ''' mgr.getDeviceIPsFromMonitorList, Description becomes the heading line, and SLAPeriod is one
    ''' of two strings handed to SLAPeriodToSQL.
    ''' </summary>
    Public Function LoadMonitorLists() As List(Of MonitorListInfo)
        Dim _MonitorLists As New List(Of MonitorListInfo)
        Try
            _MonitorLists.Add(New MonitorListInfo With {.ID = 18, .Description = "E-mail (Exchange)", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 19, .Description = "Filservere", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 72, .Description = "ESDH", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 64, .Description = "Intranet", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 21, .Description = "Økonomisystem", .SLAPeriod = "24x7x365", .SLAGoal = 99.9})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 22, .Description = "Dokumentation dokumenthåndtering", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 23, .Description = "Vedligeholdelsessystem/Timeregistrering", .SLAPeriod = "24x7x365", .SLAGoal = 99.9})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 24, .Description = "Kameraovervågning", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 25, .Description = "Telefoni", .SLAPeriod = "24x7x365", .SLAGoal = 99.9})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 26, .Description = "Overvågning- og monitoreringssystem", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 27, .Description = "Restore", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 28, .Description = "Softwareidstributationssoftware", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 39, .Description = "WIFI virtuelle", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 29, .Description = "Terminalserver ADMINISTRATIV", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 30, .Description = "Antivirus, opdatering og nye PCére", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 40, .Description = "Adgangskontrol", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 31, .Description = "Miljøinformationssystem", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 59, .Description = "Laboratoriesystem", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 32, .Description = "Print (Printstyring)", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 33, .Description = "Domain Controllere (DC-teknisk domæne)", .SLAPeriod = "24x7x365", .SLAGoal = 99.9})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 34, .Description = "Domain Controllere (DC-adminisrativt domæne)", .SLAPeriod = "24x7x365", .SLAGoal = 99.9})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 35, .Description = "WSUS (microsoft opdateringsserver)", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 55, .Description = "Visualisering (WMware)", .SLAPeriod = "24x7x365", .SLAGoal = 99.9})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 56, .Description = "Netværk, nøglesystemer BACKBONE", .SLAPeriod = "24x7x365", .SLAGoal = 99.9})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 57, .Description = "Netværk, øvrige systemer UNDERKRYDSFELTER", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 36, .Description = "SCADA RL", .SLAPeriod = "24x7x365", .SLAGoal = 99.9})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 73, .Description = "SCADA RD", .SLAPeriod = "24x7x365", .SLAGoal = 99.9})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 37, .Description = "SCADA RA", .SLAPeriod = "24x7x365", .SLAGoal = 99.9})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 38, .Description = "Anlægsstyring", .SLAPeriod = "24x7x365", .SLAGoal = 99.9})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 10, .Description = "Anlægsstyring (OPC-gateway)", .SLAPeriod = "24x7x365", .SLAGoal = 99.9})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 41, .Description = "Fil og Print server TEKNIK", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 42, .Description = "Terminal server TEKNIK", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 43, .Description = "VDI", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 20, .Description = "SCADA-ovnanlæg", .SLAPeriod = "24x7x365", .SLAGoal = 99.9})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 65, .Description = "Badevandsvarsel", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 65, .Description = "Internet", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 58, .Description = "Emissionsregner", .SLAPeriod = "24x7x365", .SLAGoal = 99.9})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 44, .Description = "DIMS", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 60, .Description = "Ventilation", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 61, .Description = "Bygningsautomation", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 45, .Description = "Weather", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 46, .Description = "Veje-PC (Brovægt)", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 69, .Description = "SingleSignOn", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 71, .Description = "Administration af tynde klienter - ADMINISTRATION", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 47, .Description = "Administration af tynde klienter", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 48, .Description = "Diverse applikationsservere ADMINISTRATION", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 63, .Description = "Diverse applikationsservere TEKNIK", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 62, .Description = "Virtuelle PCére", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 49, .Description = "Firewall", .SLAPeriod = "24x7x365", .SLAGoal = 99.9})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 68, .Description = "WIFI-controllere (Aruba)", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 50, .Description = "SAN + hylder, primær", .SLAPeriod = "24x7x365", .SLAGoal = 99.9})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 70, .Description = "SAN + hylder, primær (3 Lenovo SAN)", .SLAPeriod = "24x7x365", .SLAGoal = 99.9})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 51, .Description = "NAS + hylder, sekundær (3 Synology, 1 QNAP)", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            _MonitorLists.Add(New MonitorListInfo With {.ID = 52, .Description = "DR SAN, NAS + hylder, sekundær", .SLAPeriod = "8x16xNoWeekend", .SLAGoal = 99.8})
            Return _MonitorLists
        Catch ex As Exception
            Console.WriteLine("Error in LoadMonitorList " + ex.Message.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Counts every row tagged with the device, regardless of status or maintenance. It returns 0
    ''' when the query throws, because the exception is swallowed and count keeps its default.
    ''' </summary>
    Public Function CountAvailabilityData(device As String, data As List(Of AvailabilityData)) As Long
        Dim count As Long
        Try
            count = (From d In data Where d.Device = device).Count
        Catch ex As Exception

        End Try
        Return count
    End Function

    ''' <summary>
    ''' Prints the availability of one fixed monitor (1716) over the last month, as returned by
    ''' mgr.getMonitorAvailabilityStatus. Any exception, including one from a Nothing result, is
    ''' ignored without output.
    ''' </summary>
    Public Sub MonitorAvailabilitySet()
        Try
            Dim Availability As AvailabilityByMonitor = mgr.getMonitorAvailabilityStatus(1716, PredefinedReportTime.LastMonth)
            Console.WriteLine("Monitor " & Availability.MonitorID & " " & Availability.TimeRange.ToString & " Availability " & Availability.AvailabilityPercent & "%")

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Turns bucket rows from the device queries into AvailabilityData items tagged with Device.
    ''' Column 1 is read with CInt, which rounds: 99.6 becomes 100 and counts as up, while 99.4
    ''' becomes 99 and counts as down, as does exactly 0.
    ''' </summary>
    Public Function DataSetToAvailabilityData(Device As String, Data As DataSet) As List(Of AvailabilityData)
        Dim result As New List(Of AvailabilityData)
        Try
            If Not IsNothing(Data.Tables(0)) AndAlso Data.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In Data.Tables(0).Rows
                    Dim item As New AvailabilityData
                    item.TimeOfDay = CDate(row(0))
                    Dim avail As Integer = 0
                    avail = CInt(row(1))
                    If avail = 0 Then
                        item.Availability = DeviceStatus.StatusDown
                    ElseIf avail = 100 Then
                        item.Availability = DeviceStatus.StatusUp
                    ElseIf avail < 100 Then
                        item.Availability = DeviceStatus.StatusDown
                    End If
                    item.Maintenance = CInt(row(2))
                    ' Maintenance rows count as up whatever availability was measured, so
                    ' maintenance time is never counted as downtime in AvailabilitySet's counts.
                    If item.Maintenance = 1 Then
                        item.Availability = DeviceStatus.StatusUp
                    End If
                    item.Device = Device
                    result.Add(item)
                Next
            End If
            ' On any exception, including a Nothing DataSet, the function returns an empty
            ' list.
            Return result
        Catch ex As Exception
            Return New List(Of AvailabilityData)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same mapping as DataSetToAvailabilityData, but without a maintenance column or
    ''' override, for the two-column rows of getMonitorAvailabilityByMinuteIntervalSLA. A Nothing
    ''' DataSet or an unreadable row yields an empty list.
    ''' </summary>
    Public Function DataSetToMonitorAvailabilityData(Device As String, Data As DataSet) As List(Of AvailabilityData)
        Dim result As New List(Of AvailabilityData)
        Try
            If Not IsNothing(Data.Tables(0)) AndAlso Data.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In Data.Tables(0).Rows
                    Dim item As New AvailabilityData
                    item.TimeOfDay = CDate(row(0))
                    Dim avail As Integer = 0
                    avail = CInt(row(1))
                    If avail = 0 Then
                        item.Availability = DeviceStatus.StatusDown
                    ElseIf avail = 100 Then
                        item.Availability = DeviceStatus.StatusUp
                    ElseIf avail < 100 Then
                        item.Availability = DeviceStatus.StatusDown
                    End If
                    item.Device = Device
                    result.Add(item)
                Next
            End If
            Return result
        Catch ex As Exception
            Return New List(Of AvailabilityData)
        End Try
    End Function

    ''' <summary>
    ''' Produces one value per calendar day from a daily-bucket DataSet. StopTime is cut to
    ''' midnight, and days are added from StartTime while the last added day is still before it.
    ''' Example: a start at midnight of day 1 and a stop at 23:59:59 on day 3 give days 1, 2 and 3.
    ''' The loop body runs at least once, so a single-day range still yields two days.
    ''' </summary>
    Public Function DataSetToAvailabilityArray(Device As String, Data As DataSet, StartTime As Date, StopTime As Date) As List(Of String)
        Dim result As New List(Of String)
        Dim days As New List(Of Date)
        Try
            StopTime = New Date(StopTime.Year, StopTime.Month, StopTime.Day, 0, 0, 0)
            days.Add(StartTime)
            Do
                StartTime = StartTime.AddDays(1)
                days.Add(StartTime)
            Loop While StartTime < StopTime
            For Each day As Date In days
                ' Each day's value comes from getDataFromAvailabilityArray, which returns 0 for a
                ' day with no rows, and CStr turns it into the text written to the CSV.
                result.Add(CStr(getDataFromAvailabilityArray(day, Data)))
            Next
            Return result
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Builds the same day list as DataSetToAvailabilityArray, but each value is the maintenance
    ''' flag of that day's first row, read by getDataFromAvailabilityArrayMaintenance.
    ''' </summary>
    Public Function DataSetToAvailabilityArrayMaintenance(Device As String, Data As DataSet, StartTime As Date, StopTime As Date) As List(Of String)
        Dim result As New List(Of String)
        Dim days As New List(Of Date)
        Try
            StopTime = New Date(StopTime.Year, StopTime.Month, StopTime.Day, 0, 0, 0)
            days.Add(StartTime)
            Do
                StartTime = StartTime.AddDays(1)
                days.Add(StartTime)
            Loop While StartTime < StopTime
            For Each day As Date In days
                result.Add(CStr(getDataFromAvailabilityArrayMaintenance(day, Data)))
            Next
            Return result
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Returns the whole-number availability for one day by scanning every row whose bucket start
    ''' equals availdate exactly. Example with sample counts: a row of 100 over 200 samples and a
    ''' row of 0 over 88 samples give 20,000 / 288 = 69.4, returned as 69. Without a fourth column
    ''' each row weighs 1, which gives the plain mean of 50.
    ''' </summary>
    Public Function getDataFromAvailabilityArray(availdate As Date, data As DataSet) As Integer
        Try
            If Not IsNothing(data.Tables(0)) AndAlso data.Tables(0).Rows.Count > 0 Then
                Dim total As Double = 0
                Dim samples As Double = 0
                For Each row As DataRow In data.Tables(0).Rows
                    ' Combines all rows for that day. A day split into maintenance and
                    ' non-maintenance rows is weighted by each row's sample count when the
                    ' data carries one. A day with no row returns 0, the same as a fully down day.
                    If CDate(row(0)) = availdate Then
                        Dim weight As Double = If(data.Tables(0).Columns.Count > 3, CDbl(row(3)), 1)
                        total += CDbl(row(1)) * weight
                        samples += weight
                    End If
                Next
                If samples > 0 Then
                    Return CInt(total / samples)
                End If
            End If
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns the column 2 value of the first row whose bucket start equals availdate, so a day
    ''' with both maintenance values reports whichever row the DataSet lists first. It returns 0 for
    ''' no match, empty data or any exception.
    ''' </summary>
    Public Function getDataFromAvailabilityArrayMaintenance(availdate As Date, data As DataSet) As Integer
        Try
            If Not IsNothing(data.Tables(0)) AndAlso data.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In data.Tables(0).Rows
                    If CDate(row(0)) = availdate Then
                        Return CInt(row(2).ToString)
                    End If
                Next
            End If
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function

End Module
