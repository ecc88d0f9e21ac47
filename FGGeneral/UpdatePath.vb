''' <summary>
''' A place agents fetch updates from.
''' </summary>
<Serializable>
Public Class UpdatePath
    Public Property Description As String
    Public Property Path As String
    Public Property PathType As UpdatePathtypes
End Class
