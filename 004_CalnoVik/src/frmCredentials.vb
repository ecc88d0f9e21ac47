' Lists the shared device credentials in a grouped list view and lets the user add, edit and
' delete them. The add menu items open a per-type credential form, and the edit button opens the
' same kind of form on the selected row's credential. Each form raises CredentialAddedSucessfully,
' which runs SaveDeviceCredentials: it writes the whole shared Credentials collection to
' credentials.xml under Apppath and rebuilds the rows. Rows find their group by the credential
' type's enum name, so the groups must be created before the list is filled.
Imports FGGeneral
Public Class frmCredentials
    ''' <summary>
    ''' The constructor has already built the groups, and InitListviews never clears them. So at
    ''' load time only the columns are rebuilt before the rows are filled, and any exception leaves
    ''' the form as it is.
    ''' </summary>
    Private Sub frmCredentials_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.InitListviews()
            Me.refreshCredentialListView()
        Catch ex As Exception

        End Try

    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Columns and groups are set up here, before Load, so the first refresh can attach rows to
        ' existing groups.
        InitListviews()
        Me.InitCredentialGroups()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub ShowCredentials()

        If Not IsNothing(WMICredArray) Then


        End If

        If Not IsNothing(SNMPCommunityArray) Then
        End If
    End Sub

    ''' <summary>
    ''' Each group's key is the DeviceCredentialType name, which is the same string
    ''' refreshCredentialListView passes to Groups(). Only the second argument is the header the
    ''' user sees.
    ''' </summary>
    Private Sub InitCredentialGroups()
        Try
            Me.lstViewCredentials.Groups.Clear()
            Me.lstViewCredentials.Groups.Add(FGGeneral.DeviceCredentialType.WMI.ToString, "WMI")
            Me.lstViewCredentials.Groups.Add(FGGeneral.DeviceCredentialType.SNMP.ToString, "SNMP")
            Me.lstViewCredentials.Groups.Add(FGGeneral.DeviceCredentialType.VMware.ToString, "VMware")
            Me.lstViewCredentials.Groups.Add(FGGeneral.DeviceCredentialType.HTTP.ToString, "HTTP")
            Me.lstViewCredentials.Groups.Add(FGGeneral.DeviceCredentialType.HTTPS.ToString, "HTTPS")
            Me.lstViewCredentials.Groups.Add(FGGeneral.DeviceCredentialType.Telnet.ToString, "Telnet")
            Me.lstViewCredentials.Groups.Add(FGGeneral.DeviceCredentialType.SSH.ToString, "SSH")
            Me.lstViewCredentials.Groups.Add(FGGeneral.DeviceCredentialType.LDAP.ToString, "LDAP")
            Me.lstViewCredentials.Groups.Add(FGGeneral.DeviceCredentialType.LDAPS.ToString, "LDAPS")
            ' The key stays the enum name Redfish, while the header reads DTMF Redfish.
            Me.lstViewCredentials.Groups.Add(FGGeneral.DeviceCredentialType.Redfish.ToString, "DTMF Redfish")

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Items are cleared along with the columns because each row's subitems are laid out for these
    ''' three columns: Name, Type and Description.
    ''' </summary>
    Private Sub InitListviews()
        Try
            Me.lstViewCredentials.Items.Clear()
            Me.lstViewCredentials.Columns.Clear()
            Me.lstViewCredentials.Columns.Add("Name", 100, HorizontalAlignment.Left)
            Me.lstViewCredentials.Columns.Add("Type", 100, HorizontalAlignment.Left)
            Me.lstViewCredentials.Columns.Add("Description", 100, HorizontalAlignment.Left)

        Catch ex As Exception

        End Try
    End Sub

    Private Sub ToolStripAddSNMPCred_Click(sender As Object, e As EventArgs) Handles ToolStripAddSNMPCred.Click
        Try

            ' The button itself adds nothing. It opens its dropdown, whose WMI, HTTP/HTTPS, SNMP
            ' and Redfish items each open an add form.
            Me.ToolStripAddSNMPCred.ShowDropDown()

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' SNMP communities go to their own array and file, snmpcredentials.xml, apart from
    ''' credentials.xml. The refresh afterwards still builds rows from Credentials.
    ''' </summary>
    Private Sub SaveSNMPCred(ByVal Credentials As SNMPCommunity)
        Try
            SNMPCommunityArray.Add(Credentials)
            SaveSNMPCredentialCollection(Apppath & "\snmpcredentials.xml", SNMPCommunityArray)
            Me.refreshCredentialListView()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Handler for CredentialAddedSucessfully on every add and edit form. It saves the entire
    ''' Credentials collection, not a single entry, so whatever the child form changed there is
    ''' written before the rows are rebuilt.
    ''' </summary>
    Private Sub SaveDeviceCredentials()
        Try

            SaveCredentialsCollection(Apppath & "\credentials.xml")
            Me.refreshCredentialListView()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ToolStripSNMPEditCred_Click(sender As Object, e As EventArgs) Handles ToolStripSNMPEditCred.Click
        Try
            ' Nothing happens unless exactly one row is selected. The row's Tag is its
            ' DeviceCredential, edited in the form that adds that type.
            If Me.lstViewCredentials.SelectedItems.Count = 1 Then
                ' The Tag was set to the DeviceCredential itself when the row was built in
                ' refreshCredentialListView.
                Dim cred As DeviceCredential = CType(Me.lstViewCredentials.SelectedItems(0).Tag, DeviceCredential)
                ' Only WMI, SNMP, HTTP, HTTPS and Redfish have an editor here. Selecting a row of
                ' any other type does nothing.
                Select Case cred.CredentialType
                    Case DeviceCredentialType.WMI
                        Dim frm As New frmCredentialWMI
                        ' The subscription is what makes a successful edit save the file and
                        ' refresh the list.
                        AddHandler frm.CredentialAddedSucessfully, AddressOf SaveDeviceCredentials
                        frm.EditCredential(cred)
                    Case DeviceCredentialType.SNMP
                        Dim frm As New frmCredentialSNMP
                        AddHandler frm.CredentialAddedSucessfully, AddressOf SaveDeviceCredentials
                        frm.EditCredential(cred)
                    ' The three web-based types share one form.
                    Case DeviceCredentialType.HTTP, DeviceCredentialType.HTTPS, DeviceCredentialType.Redfish
                        Dim frm As New frmCredentialWeb
                        AddHandler frm.CredentialAddedSucessfully, AddressOf SaveDeviceCredentials
                        frm.EditCredential(cred)
                End Select
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub refreshCredentialListView()
        Try
            ' If Credentials is Nothing, the existing rows are not cleared.
            If Not Credentials Is Nothing Then
                Me.lstViewCredentials.Items.Clear()
                For Each c As DeviceCredential In Credentials
                    Dim lstItem As New ListViewItem
                    lstItem.Tag = c
                    lstItem.Text = c.Name
                    ' For example, an SNMP credential gives the key "SNMP" and lands in the SNMP
                    ' group. ActiveDirectory, SAN and vCenter have no group created in
                    ' InitCredentialGroups.
                    lstItem.Group = Me.lstViewCredentials.Groups(c.CredentialType.ToString)
                    ' The Type column text comes from this Select. Types whose case is empty add
                    ' no Type text here.
                    Select Case c.CredentialType
                        Case DeviceCredentialType.ActiveDirectory

                        Case DeviceCredentialType.SAN

                        Case DeviceCredentialType.HTTP
                            lstItem.SubItems.Add("HTTP")
                        Case DeviceCredentialType.HTTPS
                            lstItem.SubItems.Add("HTTPS")
                        Case DeviceCredentialType.LDAP

                        Case DeviceCredentialType.LDAPS

                        Case DeviceCredentialType.Redfish
                            lstItem.SubItems.Add("DTMF Redfish")
                        Case DeviceCredentialType.vCenter

                        Case DeviceCredentialType.SNMP
                            lstItem.SubItems.Add("SNMP")
                        Case DeviceCredentialType.SSH

                        Case DeviceCredentialType.Telnet

                        Case DeviceCredentialType.VMware
                            lstItem.SubItems.Add("VMware")
                        Case DeviceCredentialType.WMI
                            lstItem.SubItems.Add("WMI")
                    End Select
                    ' The description is added after the type text, to match the Description
                    ' column.
                    lstItem.SubItems.Add(c.Description)
                    Me.lstViewCredentials.Items.Add(lstItem)
                Next

            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ToolStripSNMPDeleteCred_Click(sender As Object, e As EventArgs) Handles ToolStripSNMPDeleteCred.Click
        Try
            If Me.lstViewCredentials.SelectedItems.Count = 1 Then
                ' Deletion goes ahead only on Yes. No closes the box and changes nothing.
                Dim s As MsgBoxResult = MsgBox("Are you sure you wan't to delete this Credential", MsgBoxStyle.YesNo, "Delete SNMP Credential")
                If s = MsgBoxResult.Yes Then
                    ' The Tag holds the entry that refresh took from Credentials, so Remove
                    ' targets that entry. The file is rewritten and the rows rebuilt right after.
                    Credentials.Remove(CType(Me.lstViewCredentials.SelectedItems(0).Tag, DeviceCredential))
                    SaveCredentialsCollection(Apppath & "\credentials.xml")
                    Me.refreshCredentialListView()

                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Closes the form without saving. Adds, edits and deletes have already been written when they
    ''' happened.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub WMIToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WMIToolStripMenuItem.Click
        Try
            Dim frm As New frmCredentialWMI
            ' The handler links a successful add to saving credentials.xml and refreshing this
            ' list.
            frm.AddCredential()
            AddHandler frm.CredentialAddedSucessfully, AddressOf SaveDeviceCredentials
        Catch ex As Exception

        End Try
    End Sub

    Private Sub HTTPHTTPSToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HTTPHTTPSToolStripMenuItem.Click
        Try
            ' HTTP and HTTPS share the web form. Which one is chosen is left to that form.
            Dim frm As New frmCredentialWeb
            frm.AddCredential()
            AddHandler frm.CredentialAddedSucessfully, AddressOf SaveDeviceCredentials
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SNMPToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SNMPToolStripMenuItem.Click
        Try
            Dim frm As New frmCredentialSNMP
            frm.AddCredential()
            AddHandler frm.CredentialAddedSucessfully, AddressOf SaveDeviceCredentials
        Catch ex As Exception

        End Try
    End Sub

    Private Sub DTMFRedfishToolstripMenuItem_Click(sender As Object, e As EventArgs) Handles DTMFRedfishToolStripMenuItem.Click
        Try
            ' Redfish opens the same web form as the HTTP/HTTPS item, with the same AddCredential
            ' call.
            Dim frm As New frmCredentialWeb
            frm.AddCredential()
            AddHandler frm.CredentialAddedSucessfully, AddressOf SaveDeviceCredentials
        Catch ex As Exception

        End Try
    End Sub

End Class
