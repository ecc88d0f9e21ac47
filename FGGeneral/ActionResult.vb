''' <summary>
''' Outcome of an action: Status tells whether it worked, StatusText and DataString say what
''' happened.
''' </summary>
<Serializable>
Public Class ActionResult
    Public Property Status As Boolean
    Public Property StatusText As String
    Public Property DataString As New List(Of String)

    Public Sub New()
    End Sub
End Class
