''' <summary>
''' Windows form that reports a selection on its AltaBex1 control by writing to Label1.
''' </summary>
Public Class Form1

    Inherits System.Windows.Forms.Form

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The event carries no address, so the label shows only that a selection happened.
    ''' </summary>
    Private Sub AltaBex1_IPAddressSelected() Handles AltaBex1.IPAddressSelected
        Label1.Text = "Selected"
    End Sub
End Class
