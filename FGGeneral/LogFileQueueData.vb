''' <summary>
''' One event waiting to be appended to LogFilePath\LogfileName.
''' </summary>
<Serializable>
Public Class LogFileQueueData
    Public Property LogFilePath As String
    Public Property LogfileName As String
    Public Property LogDate As String
    Public Property EventData As String
    Public Property FileType As LogFileType
    Public Property Device As String
    Public Property LogSeverityText As String
    Public Property ArchiveFolder As String
    ''' <summary>True to zip the file into ArchiveFolder once a new file name follows it.</summary>
    Public Property PutToArchive As Boolean

    Public Sub New()
    End Sub
End Class
