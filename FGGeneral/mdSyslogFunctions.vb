''' <summary>
''' Shared helper functions for converting and formatting values read from devices.
''' </summary>
Public Module mdSyslogFunctions

    ''' <summary>
    ''' Turns seconds since 1970-01-01 00:00 UTC into a Date of Kind Utc.
    ''' </summary>
    Public Function UTCtoDateTime(ByVal UTCSeconds As Long) As Date
        Return New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(UTCSeconds)
    End Function

    ''' <summary>
    ''' Turns a Date into seconds since 1970-01-01 00:00 UTC; a local Date is converted first.
    ''' </summary>
    Public Function DateTimeToUtc(ByVal inDate As Date, Optional ByVal DBType As DatabaseType = DatabaseType.MSSQL) As Long
        Return CLng(Math.Floor((inDate.ToUniversalTime - New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds))
    End Function

    ''' <summary>
    ''' Formats a duration in seconds as e.g. "1d 2h 3m 4s"; the day part is left out below one
    ''' day and fractions of a second are dropped.
    ''' </summary>
    Public Function getPrettyTimeFromSeconds(ByVal Seconds As Double) As String
        Dim span As TimeSpan = TimeSpan.FromSeconds(Math.Floor(Seconds))
        Dim pretty As String = span.Hours & "h " & span.Minutes & "m " & span.Seconds & "s"
        If span.Days > 0 Then
            pretty = span.Days & "d " & pretty
        End If
        Return pretty
    End Function

    ''' <summary>
    ''' Turns a dotted IPv4 address into its number (a*256^3 + b*256^2 + c*256 + d), the form the
    ''' database keeps. Anything other than four parts gives 0, a part that is not a number -1.
    ''' </summary>
    Public Function INET_ATON(ByVal ipaddress As String) As Long
        Try
            Dim res() As String = Split(ipaddress, ".")
            If UBound(res) = 3 Then
                Return CLng(res(0)) * 16777216 + CLng(res(1)) * 65536 + CLng(res(2)) * 256 + CLng(res(3))
            Else
                Return 0
            End If
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Turns the number of an IPv4 address back into dotted form; "-1" when it is out of range.
    ''' </summary>
    Public Function INET_NTOA(ByVal Longip As Long) As String
        If Longip < 0 Or Longip > 4294967295L Then Return "-1"
        Return (Longip >> 24 And 255) & "." & (Longip >> 16 And 255) & "." & (Longip >> 8 And 255) & "." & (Longip And 255)
    End Function

    ''' <summary>
    ''' Formats the bytes of an SNMP octet string holding a MAC address as "00:1A:2B:3C:4D:5E".
    ''' </summary>
    Public Function SNMPOctetToMAC(ByVal Octets As Byte()) As String
        If IsNothing(Octets) Then Return ""
        Return String.Join(":", Octets.Select(Function(b) b.ToString("X2")))
    End Function

    ''' <summary>
    ''' Formats the bytes of a MAC address (an LLDP chassis or port ID) like SNMPOctetToMAC.
    ''' </summary>
    Public Function ByteToMacAddress(ByVal MacBytes As Byte()) As String
        Return SNMPOctetToMAC(MacBytes)
    End Function

    ''' <summary>
    ''' Takes the MAC address from the last six numbers of an OID (the index of a forwarding table
    ''' row), formatted like SNMPOctetToMAC.
    ''' </summary>
    Public Function SNMPOIDToMAC(ByVal OID As String) As String
        Try
            Dim parts() As String = OID.Trim("."c).Split("."c)
            If parts.Length < 6 Then Return ""
            Return String.Join(":", parts.Skip(parts.Length - 6).Select(Function(p) CByte(p).ToString("X2")))
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Formats an elapsed time given in ticks (100 ns) like getPrettyTimeFromSeconds.
    ''' </summary>
    Public Function getPrettyTimeFromTimeticks(ByVal Ticks As Long) As String
        Return getPrettyTimeFromSeconds(TimeSpan.FromTicks(Ticks).TotalSeconds)
    End Function

    ''' <summary>
    ''' Formats an SNMP TimeTicks value (hundredths of a second, as in sysUpTime) like
    ''' getPrettyTimeFromSeconds.
    ''' </summary>
    Public Function getPrettyTimeFromSysUptime(ByVal Timeticks As Long) As String
        Return getPrettyTimeFromSeconds(Timeticks / 100)
    End Function

    ''' <summary>
    ''' Formats a byte count with the largest fitting unit, e.g. 1536 as "1.5 KB".
    ''' </summary>
    Public Function CalcBytesShortSizeDescr(ByVal Bytes As Long) As String
        Dim units() As String = {"B", "KB", "MB", "GB", "TB", "PB"}
        Dim size As Double = Bytes
        Dim unit As Integer = 0
        While size >= 1024 And unit < units.Length - 1
            size = size / 1024
            unit += 1
        End While
        Return size.ToString("0.#", Globalization.CultureInfo.InvariantCulture) & " " & units(unit)
    End Function

    Private RandomNumbers As New Random

    ''' <summary>
    ''' A random whole number from Min to Max, both included.
    ''' </summary>
    Public Function getRandomInt(ByVal Min As Integer, ByVal Max As Integer) As Integer
        SyncLock RandomNumbers
            Return RandomNumbers.Next(Min, Max + 1)
        End SyncLock
    End Function

    ''' <summary>
    ''' Reads an LDAP GeneralizedTime such as "20240131235959.0Z" as a UTC Date.
    ''' </summary>
    Public Function ZuluTimeToDatetime(ByVal ZuluTime As String) As Date
        Return Date.ParseExact(ZuluTime.Substring(0, 14), "yyyyMMddHHmmss", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AssumeUniversal Or Globalization.DateTimeStyles.AdjustToUniversal)
    End Function

    ''' <summary>
    ''' The time range of a report period, in seconds since 1970 (DateTimeToUtc), counted back from
    ''' Reference (Date.MinValue means now): Today from midnight, This_week from Monday midnight,
    ''' LastMonth the whole previous calendar month. Both ends are included.
    ''' </summary>
    Public Function SetPredefinedReportTime(ByVal TimeRange As PredefinedReportTime, ByVal Reference As Date) As ReportTime
        Dim result As New ReportTime
        If Reference = Date.MinValue Then Reference = Date.Now
        Select Case TimeRange
            Case PredefinedReportTime.Today
                result.TimeFrom = DateTimeToUtc(Reference.Date)
                result.TimeTo = DateTimeToUtc(Reference)
            Case PredefinedReportTime.This_week
                result.TimeFrom = DateTimeToUtc(Reference.Date.AddDays(-((Reference.DayOfWeek + 6) Mod 7)))
                result.TimeTo = DateTimeToUtc(Reference)
            Case PredefinedReportTime.LastMonth
                Dim firstOfMonth As New Date(Reference.Year, Reference.Month, 1)
                result.TimeFrom = DateTimeToUtc(firstOfMonth.AddMonths(-1))
                result.TimeTo = DateTimeToUtc(firstOfMonth) - 1
        End Select
        Return result
    End Function

    ''' <summary>
    ''' The software version in a Cisco sysDescr, e.g. "15.2(4)E7" from "Cisco IOS Software, ...
    ''' Version 15.2(4)E7, RELEASE SOFTWARE (fc2)". Empty when the text names no version.
    ''' </summary>
    Public Function getIoSVersionFromDescription(ByVal Description As String) As String
        Try
            Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Description, "Version\s+([^\s,]+)", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If m.Success Then
                Return m.Groups(1).Value
            End If
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function

End Module
