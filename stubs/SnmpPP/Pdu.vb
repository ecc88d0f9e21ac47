' Stand-in for the Org.Snmp.Snmp_pp SNMP client library, written from its callers in 008_LanroZo: Pdu.
Imports System.Collections.Generic

Namespace Org.Snmp.Snmp_pp

    ''' <summary>A request or response: its type and its varbinds.</summary>
    Public Class Pdu
        Private ReadOnly _type As PduType
        Private ReadOnly _vbs As Vb()
        Private _securityLevel As SecurityLevel = SecurityLevel.NoAuthNoPriv
        Private _errorStatus As Integer
        Private _errorIndex As Integer
        Private _requestId As Integer

        Public Sub New(type As PduType, oid As Oid)
            Me.New(type, New Vb() {New Vb(oid)})
        End Sub

        Public Sub New(type As PduType, vb As Vb)
            Me.New(type, New Vb() {vb})
        End Sub

        Public Sub New(type As PduType, vbs As Vb())
            _type = type
            _vbs = If(vbs, New Vb() {})
        End Sub

        Public ReadOnly Property Type As PduType
            Get
                Return _type
            End Get
        End Property

        Public ReadOnly Property Vbs As Vb()
            Get
                Return _vbs
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _vbs.Length
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Vb
            Get
                Return _vbs(index)
            End Get
        End Property

        Public Property SecurityLevel As SecurityLevel
            Get
                Return _securityLevel
            End Get
            Set(value As SecurityLevel)
                _securityLevel = value
            End Set
        End Property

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

        Public ReadOnly Property RequestId As Integer
            Get
                Return _requestId
            End Get
        End Property

        ''' <summary>A new request of the same type and security level carrying this varbind.</summary>
        Public Function Clone(vb As Vb) As Pdu
            Return Clone(New Vb() {vb})
        End Function

        ''' <summary>A new request of the same type and security level carrying these varbinds.</summary>
        Public Function Clone(vbs As Vb()) As Pdu
            Dim copy As New Pdu(_type, CType(vbs.Clone, Vb()))
            copy._securityLevel = _securityLevel
            Return copy
        End Function

        ''' <summary>The request as the engine sends it; Get and GetNext carry NULL values.</summary>
        Friend Function ToEngine() As SnmpEngine.SnmpPdu
            Dim list As New List(Of SnmpEngine.VarBind)
            For Each v As Vb In _vbs
                If _type = PduType.Set AndAlso v.Value IsNot Nothing Then
                    list.Add(v.Value.ToVarBind(v.Oid))
                Else
                    list.Add(New SnmpEngine.VarBind(v.Oid.Arcs, SnmpEngine.BerTag.Null, Nothing))
                End If
            Next
            Return New SnmpEngine.SnmpPdu(CByte(_type), list)
        End Function

        Friend Shared Function FromEngine(pdu As SnmpEngine.SnmpPdu) As Pdu
            Dim vbs As New List(Of Vb)
            For Each v As SnmpEngine.VarBind In pdu.VarBinds
                vbs.Add(New Vb(New Oid(v.Oid), SnmpSyntax.FromWire(v.Tag, v.Data)))
            Next
            Dim result As New Pdu(CType(pdu.Type, PduType), vbs.ToArray)
            result._errorStatus = pdu.ErrorStatus
            result._errorIndex = pdu.ErrorIndex
            result._requestId = pdu.RequestId
            Return result
        End Function
    End Class

End Namespace
