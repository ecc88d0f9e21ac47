''' <summary>
''' The rows of the rttMonCtrlAdminTable, looked up by their rttMonCtrlAdminIndex.
''' </summary>
<Serializable>
Public Class SNMP_RttAdminCollection
    Inherits List(Of SNMP_rttMonCtrlAdminTable)

    ''' <summary>
    ''' Starts empty. Rows are added with the List methods and then edited by their
    ''' rttMonCtrlAdminIndex.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Position of the row with this rttMonCtrlAdminIndex, or -1 when there is none.
    ''' </summary>
    Public Overloads Function Find(index As Integer) As Integer
        ' FindIndex returns the first match, so with duplicate indexes only the first row is ever
        ' found. Overloads keeps List.Find(Predicate) callable beside this version.
        Return FindIndex(Function(row) row.rttMonCtrlAdminIndex = index)
    End Function

    ''' <summary>
    ''' Every setter indexes with Find's result. An index with no row gives Me(-1), which throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Sub set_CtrlAdminIndex(index As Integer, value As Integer)
        ' This changes the key itself. For example, after set_CtrlAdminIndex(5, 7) the row answers
        ' to 7, so later calls must pass 7 and Find(5) gives -1.
        Me(Find(index)).rttMonCtrlAdminIndex = value
    End Sub

    Public Sub set_CtrlAdminOwner(index As Integer, value As String)
        Me(Find(index)).rttMonCtrlAdminOwner = value
    End Sub

    Public Sub set_CtrlAdminTag(index As Integer, value As String)
        Me(Find(index)).rttMonCtrlAdminTag = value
    End Sub

    Public Sub set_CtrlAdminRttType(index As Integer, value As Integer)
        Me(Find(index)).rttMonCtrlAdminRttType = value
    End Sub

    Public Sub set_CtrlAdminThreshold(index As Integer, value As Integer)
        Me(Find(index)).rttMonCtrlAdminThreshold = value
    End Sub

    Public Sub set_CtrlAdminFrequency(index As Integer, value As Integer)
        Me(Find(index)).rttMonCtrlAdminFrequency = value
    End Sub

    Public Sub set_CtrlAdminTimeout(index As Integer, value As Integer)
        Me(Find(index)).rttMonCtrlAdminTimeout = value
    End Sub

    Public Sub set_CtrlAdminVerifyData(index As Integer, value As Boolean)
        Me(Find(index)).rttMonCtrlAdminVerifyData = value
    End Sub

    Public Sub set_CtrlAdminStatus(index As Integer, value As Integer)
        Me(Find(index)).rttMonCtrlAdminStatus = value
    End Sub

    Public Sub set_CtrlADmihnNvgen(index As Integer, value As Boolean)
        Me(Find(index)).rttMonCtrlAdminNvgen = value
    End Sub
End Class
