' Stand-in for an SNMP device's vendor tables: a pass_persist handler for Debian's snmpd (PING, get, getnext, set)
' that serves the OIDs of a data file and keeps what SETs write, so new rows show in later walks.
'
' Data file, one entry a line:   <oid> <type> <value>      type: integer, gauge, counter, counter64, timeticks,
'                                                          ipaddress, objectid, string, octet (hex bytes)
'                                rowstatus <column oid>    SET 4/5 creates the row (reads 1/2), 6 deletes it
'                                indexstring <column oid>  a created row gets this column = its index as a string
'                                creatable <entry oid>     SETs may create cells under it (a rowstatus entry is too)
'                                default <column oid> <type> [<value>]
'                                                          a created row gets this column while it has none
'                                onactive <rowstatus column oid> <column oid> <type> <value>
'                                                          a SET making a row active (1 or 4) then sets this column
'                                                          of the row, as a device reports a job it has run
' Lines starting with # are comments. Start: snmpd.conf  pass_persist <subtree> /usr/bin/mono SnmpDevice.exe <data file>
Imports System.IO
Imports System.Linq

Public Module Program

    Private Class OidValue
        Public Type As String
        Public Value As String
    End Class

    ''' <summary>Orders OIDs arc by arc, as an agent walks them.</summary>
    Private Class OidComparer
        Implements IComparer(Of String)
        Public Function Compare(x As String, y As String) As Integer Implements IComparer(Of String).Compare
            Dim a() As Long = Arcs(x), b() As Long = Arcs(y)
            For i As Integer = 0 To Math.Min(a.Length, b.Length) - 1
                If a(i) <> b(i) Then Return a(i).CompareTo(b(i))
            Next
            Return a.Length.CompareTo(b.Length)
        End Function
    End Class

    Private ReadOnly Values As New SortedDictionary(Of String, OidValue)(New OidComparer)
    Private ReadOnly RowStatusColumns As New List(Of String)
    Private ReadOnly IndexStringColumns As New List(Of String)
    Private ReadOnly CreatableEntries As New List(Of String)
    Private ReadOnly OnActive As New List(Of String())
    Private ReadOnly Defaults As New List(Of String())

    Public Function Main(args() As String) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: SnmpDevice.exe <data file>")
            Return 1
        End If
        LoadData(args(0))
        Dim line As String = Console.ReadLine()
        While line IsNot Nothing
            Select Case line.Trim().ToLowerInvariant()
                Case "ping"
                    Reply("PONG")
                Case "get"
                    DoGet(Norm(Console.ReadLine()))
                Case "getnext"
                    DoGetNext(Norm(Console.ReadLine()))
                Case "set"
                    Dim oid As String = Norm(Console.ReadLine())
                    Reply(DoSet(oid, Console.ReadLine()))
            End Select
            line = Console.ReadLine()
        End While
        Return 0
    End Function

    Private Sub LoadData(path As String)
        For Each raw As String In File.ReadAllLines(path)
            Dim line As String = raw.Trim()
            If line.Length = 0 OrElse line.StartsWith("#") Then Continue For
            Dim parts() As String = line.Split(New Char() {" "c, ChrW(9)}, 3, StringSplitOptions.RemoveEmptyEntries)
            If parts(0) = "rowstatus" Then
                RowStatusColumns.Add(Norm(parts(1)))
                CreatableEntries.Add(Norm(parts(1)).Substring(0, Norm(parts(1)).LastIndexOf("."c)))
            ElseIf parts(0) = "creatable" Then
                CreatableEntries.Add(Norm(parts(1)))
            ElseIf parts(0) = "onactive" Then
                OnActive.Add(line.Split(New Char() {" "c, ChrW(9)}, 5, StringSplitOptions.RemoveEmptyEntries).Skip(1).ToArray())
            ElseIf parts(0) = "default" Then
                Defaults.Add(line.Split(New Char() {" "c, ChrW(9)}, 4, StringSplitOptions.RemoveEmptyEntries).Skip(1).ToArray())
            ElseIf parts(0) = "indexstring" Then
                IndexStringColumns.Add(Norm(parts(1)))
            Else
                Values(Norm(parts(0))) = New OidValue With {.Type = parts(1).ToLowerInvariant(), .Value = If(parts.Length > 2, parts(2), "")}
            End If
        Next
    End Sub

    Private Sub DoGet(oid As String)
        If Values.ContainsKey(oid) Then
            SendValue(oid)
        ElseIf CreatableEntries.Any(Function(e) oid.StartsWith(e & ".")) Then
            ' An absent cell of a table whose rows SETs may create: snmpd reads the unknown type as "no such
            ' instance" yet lets a SET create it (after NONE it answers notWritable).
            Reply("." & oid & vbLf & "none" & vbLf)
        Else
            Reply("NONE")
        End If
    End Sub

    Private Sub DoGetNext(oid As String)
        Dim cmp As New OidComparer
        Dim nextOid As String = Values.Keys.FirstOrDefault(Function(k) cmp.Compare(k, oid) > 0)
        If nextOid Is Nothing Then
            Reply("NONE")
        Else
            SendValue(nextOid)
        End If
    End Sub

    ''' <summary>
    ''' Stores one SET varbind ("type value" as snmpd writes it) and answers DONE, or wrong-type when
    ''' the OID holds a value of another type.
    ''' </summary>
    Private Function DoSet(oid As String, typeAndValue As String) As String
        Dim parts() As String = typeAndValue.Trim().Split(New Char() {" "c}, 2)
        Dim type As String = parts(0).ToLowerInvariant()
        Dim value As String = If(parts.Length > 1, parts(1).Trim(), "")
        If value.Length >= 2 AndAlso value.StartsWith("""") AndAlso value.EndsWith("""") Then value = value.Substring(1, value.Length - 2)
        If Values.ContainsKey(oid) AndAlso Kind(Values(oid).Type) <> Kind(type) Then
            Return "wrong-type"
        End If

        ' A row index may span several arcs: find the RowStatus column this OID lies under.
        Dim statusColumn As String = RowStatusColumns.FirstOrDefault(Function(rs) oid.StartsWith(rs & "."))
        If statusColumn IsNot Nothing Then
            Dim index As String = oid.Substring(statusColumn.Length + 1)
            Dim entry As String = statusColumn.Substring(0, statusColumn.LastIndexOf("."c))
            Select Case value
                Case "6"
                    ' destroy: every column <entry>.<column>.<index> of the row
                    For Each k As String In Values.Keys.Where(Function(o) o.StartsWith(entry & ".") AndAlso o.Substring(entry.Length + 1) = o.Substring(entry.Length + 1).Split("."c)(0) & "." & index).ToList()
                        Values.Remove(k)
                    Next
                    Return "DONE"
                Case "4"
                    value = "1"
                Case "5"
                    value = "2"
            End Select
            If value = "1" OrElse value = "4" Then
                For Each a As String() In OnActive.Where(Function(x) Norm(x(0)) = statusColumn)
                    Values(Norm(a(1)) & "." & index) = New OidValue With {.Type = a(2).ToLowerInvariant(), .Value = a(3)}
                Next
            End If
            For Each ic As String In IndexStringColumns
                If ic.StartsWith(entry & ".") AndAlso Not Values.ContainsKey(ic & "." & index) Then
                    Values(ic & "." & index) = New OidValue With {.Type = "string", .Value = IndexToText(index)}
                End If
            Next
            For Each d As String() In Defaults.Where(Function(x) Norm(x(0)).StartsWith(entry & ".") AndAlso Not Values.ContainsKey(Norm(x(0)) & "." & index))
                Values(Norm(d(0)) & "." & index) = New OidValue With {.Type = d(1).ToLowerInvariant(), .Value = If(d.Length > 2, d(2), "")}
            Next
        End If
        Values(oid) = New OidValue With {.Type = type, .Value = value}
        Return "DONE"
    End Function

    Private Sub SendValue(oid As String)
        Dim v As OidValue = Values(oid)
        Console.Out.Write("." & oid & vbLf & v.Type & vbLf & v.Value & vbLf)
        Console.Out.Flush()
    End Sub

    Private Sub Reply(text As String)
        Console.Out.Write(text & vbLf)
        Console.Out.Flush()
    End Sub

    Private Function Norm(oid As String) As String
        Return If(oid, "").Trim().TrimStart("."c)
    End Function

    Private Function Arcs(oid As String) As Long()
        Return oid.Split("."c).Select(Function(a) CLng(a)).ToArray()
    End Function

    ''' <summary>A length-prefixed string index, e.g. 5.103.117.101.115.116, as its text "guest".</summary>
    Private Function IndexToText(index As String) As String
        Dim a() As Long = Arcs(index)
        Return New String(a.Skip(1).Take(CInt(a(0))).Select(Function(c) ChrW(CInt(c))).ToArray())
    End Function

    ''' <summary>string and octet (hex) are both OCTET STRING.</summary>
    Private Function Kind(type As String) As String
        Return If(type = "octet", "string", type)
    End Function

End Module
