''' <summary>
''' The cached chart queries of the management server.
''' </summary>
<Serializable>
Public Class ChartCacheConfCollection
    Inherits List(Of ChartCacheConf)

    Public Sub New()
    End Sub
End Class
