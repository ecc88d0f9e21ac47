' Holds device availability readings and rules whose conditions compare each device's expected
' Status with its latest reading. Evaluation first copies every reading's status onto the
' conditions named for that device, then tests them with All or Any; copied values persist between
' calls.
Option Explicit On
Imports FGGeneral

Public Class AvailabilityData
    Public Device As String
    Public TimeOfDay As DateTime
    Public Availability As DeviceStatus
    Public Maintenance As Integer

End Class
Public Class DeviceRuleCondition
    Public Name As String
    Public Status As DeviceStatus
    Public CheckType As ThresholdCheckType
    ''' <summary>
    ''' Observed status, overwritten by PopulateRuleByDevice; conditions without a matching reading
    ''' keep their earlier value.
    ''' </summary>
    Public ValueToEvalate As DeviceStatus
End Class
Public Class AvailabilityRule
    Public RuleID As Integer
    Public RuleName As String
    Public Conditions As New List(Of DeviceRuleCondition)

    Public Function EvaluateAllConditions(AvailData As List(Of AvailabilityData)) As Boolean


        For Each Data As AvailabilityData In AvailData
            PopulateRuleByDevice(Data.Device, Data.Availability)
        Next
        ' With no conditions, All returns True.
        Return Conditions.All(Function(e) e.Status = e.ValueToEvalate)
    End Function
    Public Function EvaluateAnyConditions(AvailData As List(Of AvailabilityData)) As Boolean
        For Each Data As AvailabilityData In AvailData
            PopulateRuleByDevice(Data.Device, Data.Availability)
        Next
        ' With no conditions, Any returns False.
        Return Conditions.Any(Function(e) e.Status = e.ValueToEvalate)
    End Function

    Private Sub PopulateRuleByDevice(ByVal Device As String, ByVal Value As DeviceStatus)
        Try

            For Each Condition In Conditions
                ' If several readings share one device, the last reading in the list wins.
                If Condition.Name = Device Then
                    Condition.ValueToEvalate = Value
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub

    Public Function EvaluateRulesInAvailData()

    End Function


End Class
