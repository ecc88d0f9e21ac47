' Stand-in for the Evtelin management server: the data of its ISyslogServerManager side, read from a JSON fixture
' file (SyslogServerManager.json). Device records point at 127.0.0.x. Sample tables stand for the server's database:
' each names the SQL (or WMI) source table it stands for, its columns, the texts a query must hold to be answered
' by it (Match) and its rows; the rows of one device are picked by the table's device (or host) column.
Imports System.Data
Imports FGGeneral
Imports Newtonsoft.Json

Public Class ServerFixture
    Public Agents As New List(Of NetworkAgentLocalDevice)
    Public Credentials As New List(Of DeviceCredential)
    Public Devices As New List(Of DeviceSettings)
    Public Interfaces As New List(Of FixtureInterface)
    Public MacTables As New List(Of FixtureMacEntry)
    Public Entities As New List(Of SNMP_CiscoEntityPhysical)
    Public MonitorLists As New List(Of FixtureMonitorList)
    Public MonitorAvailability As New List(Of AvailabilityByMonitor)
    Public SampleTables As New List(Of SampleTable)
    Public Tags As New List(Of TagData)
    Public UserProfiles As New List(Of UserProfile)
    Public ChartCache As New ChartCacheConfCollection
    Public UpdatePaths As New List(Of UpdatePath)
    Public vmInfrastructures As New List(Of FixtureVmInfrastructure)
    Public ServiceContracts As New List(Of Asset_ServiceContract)
    Public Schedules As New List(Of ScheduleSettings)
    Public Maintenance As New List(Of String)
    ''' <summary>Neighbour names found by DiscoverLLDPRemoteNeighboursByDeviceID, by device ID.</summary>
    Public LLDPNeighbours As New Dictionary(Of String, List(Of String))

    Public Shared Function Load(Path As String) As ServerFixture
        Return JsonConvert.DeserializeObject(Of ServerFixture)(IO.File.ReadAllText(Path), New JsonSerializerSettings With {.ObjectCreationHandling = ObjectCreationHandling.Replace})
    End Function

    ''' <summary>
    ''' The rows of the sample table that answers Query: its Source is the table after the query's first "from", and
    ''' each of its Match texts is in the query (the table with the most Match texts wins). Rows are those whose
    ''' KeyColumn equals Key (all rows when the table has no such column); the key column is left out of the answer.
    ''' Nothing when no sample table answers the query.
    ''' </summary>
    Public Function SampleRows(Query As String, KeyColumn As String, Key As String) As DataSet
        Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Query, "\bfrom\s+([A-Za-z_0-9]+)", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If Not m.Success Then Return Nothing
        Dim source As String = m.Groups(1).Value
        Dim sample As SampleTable = SampleTables.Where(Function(t) String.Equals(t.Source, source, StringComparison.OrdinalIgnoreCase) AndAlso t.Match.All(Function(x) Query.IndexOf(x, StringComparison.OrdinalIgnoreCase) >= 0)).OrderByDescending(Function(t) t.Match.Count).FirstOrDefault
        If IsNothing(sample) Then Return Nothing

        Dim keyIndex As Integer = sample.Columns.FindIndex(Function(c) String.Equals(c, KeyColumn, StringComparison.OrdinalIgnoreCase))
        Dim table As New DataTable(source)
        For i As Integer = 0 To sample.Columns.Count - 1
            If i <> keyIndex Then table.Columns.Add(sample.Columns(i), GetType(Object))
        Next
        For Each row As List(Of Object) In sample.Rows
            If keyIndex >= 0 AndAlso CStr(row(keyIndex)) <> Key Then Continue For
            Dim values As New List(Of Object)
            For i As Integer = 0 To row.Count - 1
                If i <> keyIndex Then values.Add(If(IsNothing(row(i)), DBNull.Value, row(i)))
            Next
            table.Rows.Add(values.ToArray)
        Next
        Dim ds As New DataSet
        ds.Tables.Add(table)
        Return ds
    End Function
End Class

Public Class SampleTable
    Public Source As String
    Public Match As New List(Of String)
    Public Columns As New List(Of String)
    Public Rows As New List(Of List(Of Object))
End Class

Public Class FixtureInterface
    Public DeviceIP As String
    Public IfAlias As String
    Public [Interface] As SNMP_Interface
End Class

Public Class FixtureMacEntry
    Public DeviceID As String
    Public Entry As SNMP_MacAddressTable
End Class

Public Class FixtureMonitorList
    Public Info As MonitorListInfo
    ''' <summary>Dotted addresses of the list's devices; the server hands them out as INET_ATON numbers.</summary>
    Public Devices As New List(Of String)
    Public Monitors As New List(Of MonitorListItem)
End Class

Public Class FixtureVmInfrastructure
    Public Configuration As vmInfrastructureConfiguration
    Public Hosts As New List(Of vmHost)
    Public SavedHosts As New List(Of vmInfrastructureHost)
    Public Guests As New List(Of vmGuest)
End Class
