''' <summary>
''' One row of the rttMonCtrlAdminTable (1.3.6.1.4.1.9.9.42.1.2.1.1) of a Cisco device.
''' </summary>
<Serializable>
Public Class SNMP_rttMonCtrlAdminTable
    ''' <summary>
    ''' The key by which SNMP_RttAdminCollection finds and edits a row.
    ''' </summary>
    Public Property rttMonCtrlAdminIndex As Integer
    Public Property rttMonCtrlAdminOwner As String
    Public Property rttMonCtrlAdminTag As String
    Public Property rttMonCtrlAdminRttType As Integer
    ''' <summary>
    ''' Milliseconds, like rttMonCtrlAdminTimeout; rttMonCtrlAdminFrequency is in seconds.
    ''' </summary>
    Public Property rttMonCtrlAdminThreshold As Integer
    Public Property rttMonCtrlAdminFrequency As Integer
    Public Property rttMonCtrlAdminTimeout As Integer
    Public Property rttMonCtrlAdminVerifyData As Boolean
    ''' <summary>
    ''' RowStatus values, among them 1 active, 4 createAndGo and 6 destroy.
    ''' </summary>
    Public Property rttMonCtrlAdminStatus As Integer
    Public Property rttMonCtrlAdminNvgen As Boolean

    Public Sub New()
    End Sub
End Class
