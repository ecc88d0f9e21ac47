''' <summary>
''' A network scan known to the management server and its state.
''' </summary>
<Serializable>
Public Class ScannerDeviceCollectionInfo
    Public Property Description As String
End Class
