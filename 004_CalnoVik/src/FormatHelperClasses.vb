' Sorting support for ListView columns: a column header that carries an ascending flag, and three
' IComparer classes that order ListViewItems by the text of one subitem, read as an IP address, as
' a Long, or as a plain string. Each comparer keeps the column index and SortOrder given to its
' constructor. It computes an ascending result and negates it when the order is Descending, so one
' class serves both directions.
Imports System.Windows.Forms
Imports System.Collections

Public Class ColHeader
    Inherits ColumnHeader

    ''' <summary>
    ''' Sort direction for this column, set by the constructor and public, so other code may read or
    ''' change it later.
    ''' </summary>
    Public Ascending As Boolean

    Public Sub New(ByVal headerText As String, ByVal headerWidth As Integer, ByVal align As HorizontalAlignment, ByVal asc As Boolean)
        Me.Text = headerText
        Me.Width = headerWidth
        TextAlign = align
        Ascending = asc
    End Sub

End Class
Public Class ListviewIPAddressItemSorter
    Implements IComparer


    Private ColumnToSort As Integer
    Private ColumnOrder As SortOrder

    Public Sub New(ByVal Column As Integer, ByVal Order As SortOrder)
        ColumnToSort = Column
        ColumnOrder = Order
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Try
            Dim sx As String = CType(x, ListViewItem).SubItems(ColumnToSort).Text
            Dim sy As String = CType(y, ListViewItem).SubItems(ColumnToSort).Text
            ' Both texts go through INET_ATON and the Long results are compared, so the order
            ' follows those numbers rather than the characters of the text.
            Dim x1 As Long = INET_ATON(sx)
            Dim x2 As Long = INET_ATON(sy)
            Dim returnVal As Integer
            If (x1 > x2) Then
                returnVal = 1
            ElseIf (x1 < x2) Then
                returnVal = -1
            Else
                returnVal = 0
            End If

            ' Negating the ascending result gives descending order, e.g. 1 becomes -1.
            If (ColumnOrder = SortOrder.Descending) Then
                returnVal *= -1
            End If
            Return returnVal

        Catch ex As Exception

        End Try

    End Function

End Class

Public Class ListViewLongItemSorter
    Implements IComparer


    Private ColumnToSort As Integer
    Private ColumnOrder As SortOrder

    Public Sub New(ByVal Column As Integer, ByVal order As SortOrder)
        ColumnToSort = Column
        ColumnOrder = order

    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        Try
            If Not IsNothing(x) And Not IsNothing(y) Then
                Dim s1 As Long = CLng(CType(x, ListViewItem).SubItems(ColumnToSort).Text)
                Dim s2 As Long = CLng(CType(y, ListViewItem).SubItems(ColumnToSort).Text)

                ' Equal values return 0 at once, since negating 0 would change nothing.
                If s1 = s2 Then
                    Return 0
                Else
                    Dim result As Integer = s1.CompareTo(s2)


                    If (ColumnOrder = SortOrder.Descending) Then
                        result *= -1
                    End If
                    Return result
                End If
            End If

        Catch ex As Exception
            ' Reached when either text fails CLng, so each side is parsed again on its own to
            ' still give mixed columns a consistent order.
            Dim t1 As String = CType(x, ListViewItem).SubItems(ColumnToSort).Text
            Dim t2 As String = CType(y, ListViewItem).SubItems(ColumnToSort).Text
            Dim v1, v2 As Long
            Dim n1 As Boolean = TryToLong(t1, v1)
            Dim n2 As Boolean = TryToLong(t2, v2)
            Dim fallback As Integer
            ' Two numbers compare by value, and a lone number sorts after text, e.g. "10" against
            ' "abc" gives 1 in ascending order. Two non-numeric texts fall back to ordinal
            ' character comparison.
            If n1 And n2 Then
                fallback = v1.CompareTo(v2)
            ElseIf n1 Then
                fallback = 1
            ElseIf n2 Then
                fallback = -1
            Else
                fallback = String.CompareOrdinal(t1, t2)
            End If
            If (ColumnOrder = SortOrder.Descending) Then
                fallback *= -1
            End If
            Return fallback
        End Try

    End Function

    ''' <summary>
    ''' Reports through the return value whether CLng accepted s, and leaves the converted value in
    ''' v only on success.
    ''' </summary>
    Private Function TryToLong(ByVal s As String, ByRef v As Long) As Boolean
        Try
            v = CLng(s)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class

Public Class ObjectListviewTextItemSorter
    Implements IComparer


    Private ColumnToSort As Integer
    Private ColumnOrder As SortOrder

    Public Sub New(ByVal Column As Integer, ByVal order As SortOrder)
        ColumnToSort = Column
        ColumnOrder = order

    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim s1 As String = CType(x, ListViewItem).SubItems(ColumnToSort).Text
        Dim s2 As String = CType(y, ListViewItem).SubItems(ColumnToSort).Text

        Dim result As Integer
        ' A Nothing text on the left is ranked first, and it is checked before the right side.
        If (IsNothing(s1)) Then
            result = -1
        ElseIf (IsNothing(s2)) Then

            result = 1
        Else
            ' String.Compare with two arguments is culture-sensitive and case-sensitive.
            result = String.Compare(s1, s2)
        End If

        If (ColumnOrder = SortOrder.Descending) Then
            result *= -1
        End If
        Return result
    End Function

End Class
