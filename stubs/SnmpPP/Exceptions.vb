' Stand-in for the Org.Snmp.Snmp_pp SNMP client library, written from its callers in 008_LanroZo: the exceptions.
Namespace Org.Snmp.Snmp_pp

    ''' <summary>A library or transport failure, such as a timeout (Status = SnmpTimeout).</summary>
    Public Class SnmpClassException
        Inherits Exception

        Private ReadOnly _status As SnmpStatusCode

        Public Sub New(status As SnmpStatusCode, message As String)
            MyBase.New(message)
            _status = status
        End Sub

        Public Sub New(status As SnmpStatusCode, message As String, inner As Exception)
            MyBase.New(message, inner)
            _status = status
        End Sub

        Public ReadOnly Property Status As SnmpStatusCode
            Get
                Return _status
            End Get
        End Property
    End Class

    ''' <summary>The agent answered with a non-zero error-status.</summary>
    Public Class SnmpException
        Inherits Exception

        Private ReadOnly _errorStatus As Integer
        Private ReadOnly _errorIndex As Integer

        Public Sub New(errorStatus As Integer, errorIndex As Integer)
            MyBase.New("SNMP error " & ErrorStatusName(errorStatus) & " (" & errorStatus & ") at index " & errorIndex)
            _errorStatus = errorStatus
            _errorIndex = errorIndex
        End Sub

        Public ReadOnly Property ErrorStatus As Integer
            Get
                Return _errorStatus
            End Get
        End Property

        Public ReadOnly Property ErrorIndex As Integer
            Get
                Return _errorIndex
            End Get
        End Property

        Private Shared Function ErrorStatusName(status As Integer) As String
            Dim names As String() = {"noError", "tooBig", "noSuchName", "badValue", "readOnly", "genErr", "noAccess", "wrongType",
                "wrongLength", "wrongEncoding", "wrongValue", "noCreation", "inconsistentValue", "resourceUnavailable", "commitFailed",
                "undoFailed", "authorizationError", "notWritable", "inconsistentName"}
            If status >= 0 AndAlso status < names.Length Then Return names(status)
            Return "unknown"
        End Function
    End Class

End Namespace
