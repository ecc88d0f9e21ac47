''' <summary>
''' The current log file of one device: where it is, how many events and bytes it holds, and
''' where it is archived.
''' </summary>
<Serializable>
Public Class FileLogProperties
    Public Property Device As String
    Public Property Filename As String
    Public Property FilePath As String
    Public Property ArchivePath As String
    Public Property ArchiveFilename As String
    Public Property EventCount As Long
    Public Property FileSize As Long
    Public Property LastWrite As DateTime

    Public Sub New()
    End Sub
End Class
