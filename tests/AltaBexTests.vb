Imports System.Linq
Imports System.Windows.Forms
Imports Xunit

Public Class AltaBexTests

    <Fact>
    Public Sub TypingACompleteAddressSelectsIt()
        Using f As New Global.AltaBex.Form1
            Dim box = f.Controls.OfType(Of Global.AltaBex.AltaBex)().First()
            Dim label = f.Controls.OfType(Of Label)().First()
            Dim txt = CType(box.Controls(0), TextBox)
            txt.Text = "127.0.0."
            Assert.Equal("Label1", label.Text)
            txt.Text = "127.0.0.300"
            Assert.Equal("Label1", label.Text)
            txt.Text = "127.0.0.5"
            Assert.Equal("Selected", label.Text)
            Dim fromWorker As String = Nothing
            ' getIPAddress is called on a worker thread, so the chosen address must be readable
            ' off the UI thread.
            Dim t As New System.Threading.Thread(Sub() fromWorker = box.getIPAddress())
            t.Start() : t.Join()
            Assert.Equal("127.0.0.5", fromWorker)
        End Using
    End Sub
End Class
