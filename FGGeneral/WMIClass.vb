Imports System.Data
Imports System.Management

Namespace Global.NSWMI

    ''' <summary>
    ''' WMI connection to the root\cimv2 namespace of one host, with a device credential, and the
    ''' queries run on it. IsConnected stays False where the connection fails, and on runtimes
    ''' without WMI (Mono).
    ''' </summary>
    <Serializable>
    Public Class WMIClass
        <NonSerialized> Private mScope As ManagementScope
        Public Property IsConnected As Boolean

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Connects at once. A credential without Username connects as the current user, which
        ''' is the only way WMI accepts for the local host.
        ''' </summary>
        Public Sub New(ByVal Credential As FGGeneral.DeviceCredential, ByVal Host As String, ByVal EnablePrivileges As Boolean)
            Try
                Dim Options As New ConnectionOptions
                If Not IsNothing(Credential) AndAlso Not String.IsNullOrEmpty(Credential.Username) Then
                    If String.IsNullOrEmpty(Credential.Domain) Then
                        Options.Username = Credential.Username
                    Else
                        Options.Username = Credential.Domain & "\" & Credential.Username
                    End If
                    Options.Password = Credential.Password
                End If
                Options.EnablePrivileges = EnablePrivileges
                Options.Impersonation = ImpersonationLevel.Impersonate
                mScope = New ManagementScope("\\" & Host & "\root\cimv2", Options)
                mScope.Connect()
                IsConnected = mScope.IsConnected
            Catch ex As Exception
                IsConnected = False
            End Try
        End Sub

        ''' <summary>
        ''' Runs a WQL query and returns one table "WMI" with a column per property and a row per
        ''' object; an empty DataSet when not connected or on error.
        ''' </summary>
        Public Function WMIQuery(ByVal Query As String) As DataSet
            Dim RetValue As New DataSet
            Try
                If Not IsConnected Then Return RetValue
                Dim Table As New DataTable("WMI")
                Using Searcher As New ManagementObjectSearcher(mScope, New ObjectQuery(Query))
                    For Each mo As ManagementObject In Searcher.Get
                        For Each prop As PropertyData In mo.Properties
                            If Not Table.Columns.Contains(prop.Name) Then Table.Columns.Add(prop.Name, GetType(Object))
                        Next
                        Dim row As DataRow = Table.NewRow
                        For Each prop As PropertyData In mo.Properties
                            row(prop.Name) = If(IsNothing(prop.Value), DBNull.Value, prop.Value)
                        Next
                        Table.Rows.Add(row)
                    Next
                End Using
                RetValue.Tables.Add(Table)
                Return RetValue
            Catch ex As Exception
                Return RetValue
            End Try
        End Function

        ''' <summary>
        ''' Caption of the host's operating system, or "" when it cannot be read.
        ''' </summary>
        Public Function WMIgetSW_OperatingSystem() As String
            Try
                Dim ds As DataSet = WMIQuery("Select Caption from Win32_OperatingSystem")
                If ds.Tables.Count = 1 AndAlso ds.Tables(0).Rows.Count > 0 Then
                    Return ds.Tables(0).Rows(0)("Caption").ToString
                End If
                Return ""
            Catch ex As Exception
                Return ""
            End Try
        End Function
    End Class
End Namespace
