' A Windows form that gathers SNMP credential settings and either adds a new DeviceCredential to
' the Credentials collection or writes the changes back to an existing one. Callers pick the mode
' by calling AddCredential or EditCredential. Each fills the controls and shows the form. The
' CreateCredential flag and the SelectedCredential field carry that choice to the Apply handler.
' Apply copies the controls into the credential, replaces a zero port or timeout with 161 or 5000,
' and on success raises CredentialAddedSucessfully and closes.
Imports FGGeneral
Imports CalnoVik.Module1

Public Class frmCredentialSNMP
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only AddCredential sets this to True, so a form opened through EditCredential keeps the
    ''' default False and Apply takes the update branch.
    ''' </summary>
    Private CreateCredential As Boolean

    ''' <summary>
    ''' Set by EditCredential, then overwritten field by field in the Apply handler before it is
    ''' passed to UpdateDeviceCredential.
    ''' </summary>
    Private SelectedCredential As DeviceCredential
#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Selecting index 0 here gives Apply a version item to read even if the user never opens the
    ''' combo.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.cmbVersion.SelectedIndex = 0
    End Sub

#End Region

    Private Sub cmdApply_Click(sender As Object, e As EventArgs) Handles cmdApply.Click
        Try
            ' Name is the only field that must be filled in, and a whitespace-only name still
            ' passes this check.
            If String.IsNullOrEmpty(Me.txtName.Text) Then
                MsgBox("Please submit a Name before applying settings.", MsgBoxStyle.Critical, "SNMP Credential")
                Exit Sub
            End If
            If CreateCredential = True Then
                Dim NewSNMPCredential As New DeviceCredential
                NewSNMPCredential.CredentialType = DeviceCredentialType.SNMP
                NewSNMPCredential.ID = Guid.NewGuid.ToString
                NewSNMPCredential.Name = Me.txtName.Text
                NewSNMPCredential.Description = Me.txtDescription.Text
                NewSNMPCredential.CommunityRead = Me.txtReadCommunity.Text
                NewSNMPCredential.CommunityWrite = Me.txtWriteCommunity.Text
                ' Only the items "1" and "2" are mapped, so any other text leaves ProtocolVersion
                ' unchanged.
                Select Case Me.cmbVersion.SelectedItem.ToString
                    Case "1"
                        NewSNMPCredential.ProtocolVersion = 1
                    Case "2"
                        NewSNMPCredential.ProtocolVersion = 2
                End Select
                ' A zero port means the SNMP default: 0 is stored as 161, while 1161 is stored as
                ' 1161.
                If Me.NummericUpDownPort.Value = 0 Then
                    NewSNMPCredential.Port = 161
                Else
                    NewSNMPCredential.Port = CInt(Me.NummericUpDownPort.Value)
                End If
                ' The 5000 default is written back into the control before it is copied, so the
                ' form shows the stored value.
                If Me.NumericUpDownTimeout.Value = 0 Then
                    Me.NumericUpDownTimeout.Value = 5000
                    NewSNMPCredential.Timeout = CInt(Me.NumericUpDownTimeout.Value)
                Else
                    NewSNMPCredential.Timeout = CInt(Me.NumericUpDownTimeout.Value)
                End If
                ' The entry is added before the event is raised, so listeners already find it in
                ' Credentials.
                Credentials.Add(NewSNMPCredential)
                RaiseEvent CredentialAddedSucessfully()
                Me.Close()
            Else
                Me.SelectedCredential.CredentialType = DeviceCredentialType.SNMP
                Me.SelectedCredential.Name = Me.txtName.Text
                Me.SelectedCredential.Description = Me.txtDescription.Text
                Me.SelectedCredential.CommunityRead = Me.txtReadCommunity.Text
                Me.SelectedCredential.CommunityWrite = Me.txtWriteCommunity.Text
                Select Case Me.cmbVersion.SelectedItem.ToString
                    Case "1"
                        Me.SelectedCredential.ProtocolVersion = 1
                    Case "2"
                        Me.SelectedCredential.ProtocolVersion = 2
                End Select
                If Me.NummericUpDownPort.Value = 0 Then
                    Me.SelectedCredential.Port = 161
                Else
                    Me.SelectedCredential.Port = CInt(Me.NummericUpDownPort.Value)
                End If
                If Me.NumericUpDownTimeout.Value = 0 Then
                    Me.NumericUpDownTimeout.Value = 5000
                    Me.SelectedCredential.Timeout = CInt(Me.NumericUpDownTimeout.Value)
                Else
                    Me.SelectedCredential.Timeout = CInt(Me.NumericUpDownTimeout.Value)
                End If
                Dim updateResult As ActionResult
                updateResult = UpdateDeviceCredential(Me.SelectedCredential)
                ' On failure the form stays open with the user's input, so Apply can be tried
                ' again.
                If updateResult.Status = False Then
                    MsgBox("Failed to Update SNMP Credential", MsgBoxStyle.Critical, "Update SNMP Credential")
                    Exit Sub
                Else
                    ' The same event fires after an edit as after an add.
                    RaiseEvent CredentialAddedSucessfully()
                    Me.Close()
                End If
            End If
        Catch ex As Exception
        Finally
        End Try
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Try
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Defaults are set before Show so a new credential starts at port 161 and a 5000 timeout.
    ''' </summary>
    Public Sub AddCredential()
        Try

            CreateCredential = True

            'set defaults

            Me.NummericUpDownPort.Value = 161

            Me.NumericUpDownTimeout.Value = 5000

            Show()

        Catch ex As Exception

        End Try
    End Sub

    Public Sub EditCredential(Credential As DeviceCredential)
        Try
            Me.SelectedCredential = Credential
            Me.txtName.Text = Me.SelectedCredential.Name
            Me.txtDescription.Text = Me.SelectedCredential.Description
            Me.txtReadCommunity.Text = Me.SelectedCredential.CommunityRead
            Me.txtWriteCommunity.Text = Me.SelectedCredential.CommunityWrite
            ' Version 1 maps to index 0 and version 2 to index 1. Any other version keeps the
            ' index set in the constructor.
            Select Case Credential.ProtocolVersion
                Case 1
                    Me.cmbVersion.SelectedIndex = 0
                Case 2
                    Me.cmbVersion.SelectedIndex = 1
            End Select
            ' A stored port or timeout of zero is shown as its default, matching what Apply would
            ' store.
            If Me.SelectedCredential.Port = 0 Then
                Me.NummericUpDownPort.Value = 161
            Else
                Me.NummericUpDownPort.Value = Me.SelectedCredential.Port
            End If
            If Me.SelectedCredential.Timeout = 0 Then
                Me.NumericUpDownTimeout.Value = 5000
            Else
                Me.NumericUpDownTimeout.Value = Me.SelectedCredential.Timeout
            End If

            Show()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The event carries no arguments, so handlers must read the credential data themselves.
    ''' </summary>
    Public Event CredentialAddedSucessfully()


End Class
