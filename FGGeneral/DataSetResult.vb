Imports System.Data
''' <summary>
''' The answer of the management server to a database query.
''' </summary>
<Serializable>
Public Class DataSetResult
    Public Property Data As DataSet
End Class
