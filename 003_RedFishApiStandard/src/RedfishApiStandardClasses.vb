Imports Newtonsoft.Json

' Data classes of the Redfish client (RedFishApiStandard.RedfishApiClass): the Redfish documents it parses, named after
' the DMTF Redfish schema, the raw fetch result, the session, and the Status/StatusText wrappers its calls return.
' A global namespace, because redfishApiClass.vb imports it by this name.
Namespace Global.RedfishApiStandardClasses

    ''' <summary>
    ''' Outcome of one GET: Status is True only for HTTP 200, JsonData is the body, Uri the full URL.
    ''' </summary>
    Public Class RedFishData
        ''' <summary>
        ''' Only 200 counts, so a 201 or 204 reply also gives False even though HTTP treats both as
        ''' success.
        ''' </summary>
        Public Property Status As Boolean
        Public Property StatusText As String
        ''' <summary>
        ''' The body is kept as raw text, so each caller can deserialize it into the document class
        ''' it expects, such as ServiceRoot or Chassis.
        ''' </summary>
        Public Property JsonData As String
        ''' <summary>
        ''' Net resolves through the project's System import, and casting to Integer gives the
        ''' numeric code, for example 404 for NotFound.
        ''' </summary>
        Public Property ResponseCode As Net.HttpStatusCode
        ''' <summary>
        ''' This is the full URL with the host, unlike RedfishRef.odataid, which holds a path such
        ''' as /redfish/v1/Chassis.
        ''' </summary>
        Public Property Uri As String
    End Class

    Public Class RedfishApiSession
        ''' <summary>
        ''' Value of the X-Auth-Token header; under the Redfish standard, requests in the session
        ''' send it back in that header instead of user credentials.
        ''' </summary>
        Public Property XAuthToken As String
        Public Property Server As String
        ''' <summary>
        ''' Location header of the session-create response, which is the session resource's path;
        ''' under Redfish, a DELETE on it ends the session.
        ''' </summary>
        Public Property Location As String
    End Class

    ''' <summary>
    ''' A link to another resource, as in {"@odata.id": "/redfish/v1/Chassis"}.
    ''' </summary>
    Public Class RedfishRef
        ''' <summary>
        ''' A VB identifier cannot contain @ or a dot, so this attribute maps the JSON key. Without
        ''' it, Newtonsoft would look for "odataid" and leave the property Nothing.
        ''' </summary>
        <JsonProperty("@odata.id")>
        Public Property odataid As String
    End Class

    Public Class RedfishCollection
        ''' <summary>
        ''' Each member is only a link, so reading a member's document takes a further GET on its
        ''' odataid. If Members is absent from the JSON, the list stays Nothing rather than empty.
        ''' </summary>
        Public Property Members As List(Of RedfishRef)
    End Class

    Public Class ServiceRoot
        Public Property RedfishVersion As String
        Public Property Product As String
        Public Property Vendor As String
        Public Property Chassis As RedfishRef
        Public Property Systems As RedfishRef
        Public Property Managers As RedfishRef
    End Class

    Public Class Chassis
        Public Property Id As String
        Public Property Name As String
        ''' <summary>
        ''' By default, Newtonsoft ignores JSON properties that have no matching member.
        ''' ThermalSubsystem and PowerSubsystem links in a chassis document are therefore dropped,
        ''' and only these three links are kept.
        ''' </summary>
        Public Property Thermal As RedfishRef
        Public Property Power As RedfishRef
        Public Property Sensors As RedfishRef
    End Class

    Public Class ComputerSystem
        Public Property Id As String
        Public Property Name As String
        Public Property Storage As RedfishRef
    End Class

    ' Documents that are only parsed and handed back to the caller.

    Public Class Thermal
        ''' <summary>
        ''' Only Id and Name survive deserialization. Readings and every other field of the document
        ''' are dropped for the same reason as the missing chassis links, and this holds for each
        ''' class below that has only these two properties.
        ''' </summary>
        Public Property Id As String
        Public Property Name As String
    End Class

    Public Class ThermalSubsystem
        Public Property Id As String
        Public Property Name As String
    End Class

    Public Class ThermalSubsystemFan
        Public Property Id As String
        Public Property Name As String
    End Class

    Public Class ThermalSubSystemMetrics
        Public Property Id As String
        Public Property Name As String
    End Class

    Public Class RedfishPDUPowerSensor
        Public Property Id As String
        Public Property Name As String
    End Class

    Public Class Fan
        Public Property Id As String
        Public Property Name As String
    End Class

    Public Class ThermalSubSystemTemperature
        Public Property Id As String
        Public Property Name As String
    End Class

    Public Class RedfishChassisSensor
        Public Property Id As String
        Public Property Name As String
    End Class

    Public Class Temperature
        Public Property Id As String
        Public Property Name As String
    End Class

    Public Class Power
        Public Property Id As String
        Public Property Name As String
    End Class

    Public Class PowerSupply
        Public Property Id As String
        Public Property Name As String
    End Class

    Public Class PowerSubsystem
        Public Property Id As String
        Public Property Name As String
    End Class

    Public Class ChassisSubsystemPowerSupply
        Public Property Id As String
        Public Property Name As String
    End Class

    Public Class Sensors
        Public Property Id As String
        Public Property Name As String
    End Class

    Public Class PowerDistribution
        Public Property Id As String
        Public Property Name As String
    End Class

    Public Class Storage
        Public Property Id As String
        Public Property Name As String
    End Class

    Public Class Drive
        Public Property Id As String
        Public Property Name As String
    End Class

    Public Class Memory
        Public Property Id As String
        Public Property Name As String
    End Class

    ' Results of the client's calls.

    Public Class RedfishServiceRootResult
        ''' <summary>
        ''' The Status and StatusText pair repeats in every result class below. Test Status before
        ''' reading the payload property, which is a reference type that starts as Nothing.
        ''' </summary>
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property Root As ServiceRoot
    End Class

    Public Class RedfishChassisListResult
        Public Property Status As Boolean
        Public Property StatusText As String
        ''' <summary>
        ''' This list holds full Chassis documents, whereas a RedfishCollection holds only links to
        ''' them.
        ''' </summary>
        Public Property ChassisList As List(Of Chassis)
    End Class

    Public Class RedfishComputerSystemListResult
        Public Property Status As Boolean
        Public Property StatusText As String
        ''' <summary>
        ''' Despite the singular name, this is a list of documents.
        ''' </summary>
        Public Property ComputerSystem As List(Of ComputerSystem)
    End Class

    Public Class RedfishChassisResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        Public Property Chassis As Chassis
    End Class

    Public Class RedfishComputerSystemResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        Public Property ComputerSystem As ComputerSystem
    End Class

    Public Class RedfishChassisThermalResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        Public Property Thermal As Thermal
    End Class

    Public Class RedfishChassisThermalSubsystemResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        Public Property ThermalSubsystem As ThermalSubsystem
    End Class

    Public Class RedfishChassisPowerResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        Public Property Power As Power
    End Class

    Public Class RedfishPDUPowerSensorResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        Public Property PDUPowerSensor As RedfishPDUPowerSensor
    End Class

    Public Class RedfishSensorsResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        Public Property Sensors As Sensors
    End Class

    Public Class RedfishFanResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        Public Property Fan As Fan
    End Class

    Public Class RedfishThermalSubsystemFanResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        ''' <summary>
        ''' Typed as ThermalSubsystemFan, while RedfishFanResult.Fan uses the Fan class, so the two
        ''' results are not interchangeable.
        ''' </summary>
        Public Property Fan As ThermalSubsystemFan
    End Class

    Public Class RedfishThermalSubsystemMetricsResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        Public Property Metrics As ThermalSubSystemMetrics
    End Class

    Public Class RedfishTempResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        Public Property Temperature As Temperature
    End Class

    Public Class RedfishChassisSensorResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        Public Property Sensor As RedfishChassisSensor
    End Class

    Public Class RedfishThermalSubsystemTempResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        ''' <summary>
        ''' Typed as ThermalSubSystemTemperature, while RedfishTempResult.Temperature uses the
        ''' Temperature class.
        ''' </summary>
        Public Property Temperature As ThermalSubSystemTemperature
    End Class

    Public Class RedfishChassisPowerSubsystemResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        Public Property PowerSubsystem As PowerSubsystem
    End Class

    Public Class RedfishChassisPowerSupplyResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        Public Property PowerSupply As PowerSupply
    End Class

    Public Class RedfishChassisPowerSubssytemPowerSupplyResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        ''' <summary>
        ''' Typed as ChassisSubsystemPowerSupply, which is distinct from the PowerSupply class that
        ''' RedfishChassisPowerSupplyResult carries.
        ''' </summary>
        Public Property SubsystemPowerSupply As ChassisSubsystemPowerSupply
    End Class

    Public Class RedfishSystemsStorageResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        Public Property Storage As Storage
    End Class

    Public Class RedfishSystemsStorageDriveResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        Public Property Drive As Drive
    End Class

    Public Class RedfishSystemsMemoryInstanceResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        Public Property MemoryInstance As Memory
    End Class

    Public Class RedfishCollectionResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        ''' <summary>
        ''' One result shape serves every collection, because a RedfishCollection only lists member
        ''' links, whatever kind of resource they point to.
        ''' </summary>
        Public Property RedfishCollection As RedfishCollection
    End Class

    Public Class RedfishPowerDistributionResult
        Public Property Status As Boolean
        Public Property StatusText As String
        Public Property URI As String
        Public Property PowerDistribution As PowerDistribution
    End Class

End Namespace
