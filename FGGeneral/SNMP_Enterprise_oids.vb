''' <summary>
''' Names of the private enterprise numbers (1.3.6.1.4.1.n) of the devices the toolset reads.
''' </summary>
<Serializable>
Public Class SNMP_Enterprise_oids
    Private Shared ReadOnly Enterprises As New Dictionary(Of Integer, String) From {
        {2, "IBM"},
        {9, "ciscoSystems"},
        {232, "Compaq"},
        {311, "Microsoft"},
        {674, "Dell Inc."},
        {1588, "Brocade Communication Systems"},
        {5951, "Netscaler"},
        {8072, "net-snmp"},
        {12740, "EqualLogic"},
        {14179, "Airespace"},
        {24681, "QNAP Systems"}}

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Name of the enterprise an OID (e.g. a sysObjectID) belongs to; "" when the OID is not under
    ''' 1.3.6.1.4.1 or the number is not known.
    ''' </summary>
    Public Shared Function getEnterpriseOIDName(oid As String) As String
        Dim arcs() As String = oid.TrimStart("."c).Split("."c)
        Dim number As Integer
        If arcs.Length > 6 AndAlso String.Join(".", arcs, 0, 6) = "1.3.6.1.4.1" AndAlso Integer.TryParse(arcs(6), number) Then
            If Enterprises.ContainsKey(number) Then
                Return Enterprises(number)
            End If
        End If
        Return ""
    End Function
End Class
