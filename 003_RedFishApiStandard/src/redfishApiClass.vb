Imports RedfishApiStandardClasses
Imports Newtonsoft.Json
Imports RestSharp
Imports RestSharp.Authenticators
''' <summary>
''' Client for one management controller. Every request URL is built from _Protocol, _Host and a
''' host-relative path, and each call builds its own RestClient, so property changes apply from the
''' next request on. Results come back either as Status/StatusText wrappers or as Nothing. Most
''' methods catch exceptions rather than throwing them.
''' </summary>
Public Class RedfishApiClass

#Region "API Privates"
    Public Apppath As String
    ''' <summary>
    ''' Path of the service root. It is appended straight after protocol and host, so it must start
    ''' with "/".
    ''' </summary>
    Public RedfishDiscoveryUri As String = "/redfish/v1/"
    ''' <summary>
    ''' Path that getRedfishSession POSTs to when creating a session. It is also appended after
    ''' protocol and host.
    ''' </summary>
    Public RedfishSessionURI As String = "/redfish/v1/SessionService/Sessions"
    Public RedfishHTTP As String = "https://"
    ''' <summary>
    ''' Read on every request. getRedfishJsonData attaches basic auth only when this value is
    ''' non-empty. getRedfishSession and deleteRedfishSession build a basic-auth authenticator from
    ''' it without checking it. The credentials constructor sets it, while the host-only constructor
    ''' leaves it Nothing until the Username property is assigned.
    ''' </summary>
    Public _Username As String
    ''' <summary>
    ''' Paired with _Username in each basic-auth header. getRedfishSession also copies it into the
    ''' JSON login body, so it travels twice in that request. On GETs it goes out only while
    ''' _Username is non-empty, so a password set without a username is not sent.
    ''' </summary>
    Public _Password As String
    Public _Host As String
    ''' <summary>
    ''' Holds the scheme prefix, including "://", and is set by both constructors from the
    ''' HTTPProtocol argument. Because the prefix already ends in "://", _Host has to be a bare host
    ''' name or host:port, not a full URL.
    ''' </summary>
    Public _Protocol As String
    ''' <summary>
    ''' Request timeout in whole seconds. The host-only constructor leaves it at 10, while the
    ''' credentials constructor overwrites it with its own default of 5.
    ''' </summary>
    Public _Timeout As Integer = 10
    ''' <summary>
    ''' Set by getRedfishSession when the login exchange completes. It holds the token and the
    ''' Location path that deleteRedfishSession needs.
    ''' </summary>
    Public _RedfishSession As RedfishApiSession
    Public _UseSessionAuth As Boolean = False
    Public XAuthToken As String
#End Region

#Region "Debug"
    ''' <summary>
    ''' Shared, so a single flag covers every instance in the process. DebugRedfish and the
    ''' credentials constructor both write it, so constructing a client with debugstate False also
    ''' silences clients created earlier.
    ''' </summary>
    Public Shared ApplicationDebug As Boolean = False
#End Region

    Public Enum HTTPProtocol
        http
        https
    End Enum


#Region "Json"
    ''' <summary>
    ''' All the *FromJson functions below share this shape. NullValueHandling.Ignore means a JSON
    ''' null leaves the property at its default instead of writing Nothing into it. Malformed JSON
    ''' is printed in red on the console and the function returns Nothing. Newtonsoft also gives
    ''' Nothing for empty input, so callers see Nothing in both cases and must check for it.
    ''' </summary>
    Public Function getServiceRootData(json As String) As ServiceRoot
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' Newtonsoft's default member handling skips JSON properties that ServiceRoot does not
            ' map, so extra or vendor-specific members in the root document do not fail the parse.
            ' The Chassis, Systems and Managers links read by the collection getters come from
            ' this object.
            Dim serviceroot As ServiceRoot = JsonConvert.DeserializeObject(Of ServiceRoot)(json, settings)
            Return serviceroot
        Catch ex As Exception
            ' The colour is reset right after the message so that later console output is not left
            ' red.
            Console.ForegroundColor = ConsoleColor.Red
            ' The message is prefixed with the function name, so a console line shows which parse
            ' failed. A Newtonsoft reader error's message also carries the JSON path and position
            ' of the bad token.
            Console.WriteLine("getServiceRootData " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            ' The returned object is already built when Finally runs, so clearing the local
            ' settings does not affect the caller.
            settings = Nothing
        End Try
    End Function
    'Chassis
    Public Function getChassisFromJson(json As String) As Chassis
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' The parsed Chassis carries the Thermal, Power and Sensors link objects that
            ' DiscoverThermal, DiscoverPower and DiscoverSensors follow. Both chassis discovery
            ' walks and redfishGetChassisByChassisURI parse through here.
            Dim chassis As Chassis = JsonConvert.DeserializeObject(Of Chassis)(json, settings)
            Return chassis
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("getChassisFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    'System
    Public Function getSystemFromJson(json As String) As ComputerSystem
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' The parsed system's Storage link is the odataid that getStorageRedfishCollection
            ' follows. redfishDiscoverSystems and redfishGetComputerSystemByComputerSystemURI
            ' parse through here.
            Dim system As ComputerSystem = JsonConvert.DeserializeObject(Of ComputerSystem)(json, settings)
            Return system
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("getSystemFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    'Thermal
    Public Function getChassisThermalFromJson(json As String) As Thermal
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' redfishGetChassisThermalByURI parses through here. DiscoverThermal deserializes the
            ' same type on its own, so for the same malformed body this function prints a red line
            ' while DiscoverThermal prints an uncoloured one.
            Dim thermal As Thermal = JsonConvert.DeserializeObject(Of Thermal)(json, settings)
            Return thermal
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("getChassisThermalFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    'ThermalSubsystem
    Public Function getChassisThermalSubsystemFromJson(json As String) As ThermalSubsystem
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' Parser behind redfishGetChassisThermalSubsystemByURI. A Nothing result there becomes
            ' Status False with the "returned Nothing" text.
            Dim thermalsubsystem As ThermalSubsystem = JsonConvert.DeserializeObject(Of ThermalSubsystem)(json, settings)
            Return thermalsubsystem
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("getChassisThermalSubsystemFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    'ThermalSubsystem
    Public Function getThermalSubsystemFanFromJson(json As String) As ThermalSubsystemFan
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' Parser behind redfishGetThermalSubsystemFanByURI, which stores the object in its Fan
            ' field.
            Dim thermalsubsystemfan As ThermalSubsystemFan = JsonConvert.DeserializeObject(Of ThermalSubsystemFan)(json, settings)
            Return thermalsubsystemfan
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            ' Failures are logged under the prefix getChassisThermalSubsystemFanFromJson, so that
            ' text is what to search for in console output.
            Console.WriteLine("getChassisThermalSubsystemFanFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    'ThermalSubsystem
    Public Function getChassisThermalSubsystemMetricsFromJson(json As String) As ThermalSubSystemMetrics
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' Parser behind redfishGetThermalSubsystemMetricsByURI, which stores the object in
            ' Metrics.
            Dim thermalsubsystemmetrics As ThermalSubSystemMetrics = JsonConvert.DeserializeObject(Of ThermalSubSystemMetrics)(json, settings)
            Return thermalsubsystemmetrics
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("getChassisThermalSubsystemMetricsFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    'Power
    Public Function getChassisPDUPowerSensorFromJson(json As String) As RedfishPDUPowerSensor
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' Parser behind redfishGetPDUPowerSensorByURI, which stores the object in
            ' PDUPowerSensor.
            Dim pdupowersensor As RedfishPDUPowerSensor = JsonConvert.DeserializeObject(Of RedfishPDUPowerSensor)(json, settings)
            Return pdupowersensor
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("getChassisPDUPowerSensorFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    Public Function getFanFromJson(json As String) As Fan
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' Parser behind redfishGetFanByURI. It produces a Fan, a different type from the
            ' ThermalSubsystemFan built by getThermalSubsystemFanFromJson, so callers pick the
            ' parser that matches the resource they fetched.
            Dim fan As Fan = JsonConvert.DeserializeObject(Of Fan)(json, settings)
            Return fan
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("getFanFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    Public Function getThermalSubsystemTempFromJson(json As String) As ThermalSubSystemTemperature
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' Parser behind redfishGetThermalSubsystemTempByURI. It yields
            ' ThermalSubSystemTemperature, which is distinct from the Temperature type that
            ' getTempFromJson builds.
            Dim temperature As ThermalSubSystemTemperature = JsonConvert.DeserializeObject(Of ThermalSubSystemTemperature)(json, settings)
            Return temperature
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("getThermalSubsystemTempFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    Public Function getChassisSensorFromJson(json As String) As RedfishChassisSensor
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' Parser behind redfishGetChassisSensorByDataSourceURI. It builds one
            ' RedfishChassisSensor, not the Sensors document that getChassisSensorsFromJson
            ' returns.
            Dim sensor As RedfishChassisSensor = JsonConvert.DeserializeObject(Of RedfishChassisSensor)(json, settings)
            Return sensor
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("getChassisSensorFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    Public Function getTempFromJson(json As String) As Temperature
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' Parser behind redfishGetTempByURI, which stores the object in Temperature.
            Dim temperature As Temperature = JsonConvert.DeserializeObject(Of Temperature)(json, settings)
            Return temperature
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("getTempFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    Public Function getChassisPowerFromJson(json As String) As Power
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' Shared by redfishGetChassisPowerByURI and getPowerFromJson, so parse failures from
            ' either one are logged under the getChassisPowerFromJson prefix.
            Dim power As Power = JsonConvert.DeserializeObject(Of Power)(json, settings)
            Return power
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("getChassisPowerFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    Public Function getChassisPowerSupplyFromJson(json As String) As PowerSupply
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' Parser behind redfishGetChassisPowerSupplyByURI, which stores the object in
            ' PowerSupply.
            Dim powersupply As PowerSupply = JsonConvert.DeserializeObject(Of PowerSupply)(json, settings)
            Return powersupply
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("getChassisPowerSupplyFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    Public Function getChassisPowerSubsystemFromJson(json As String) As PowerSubsystem
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' Parser behind redfishGetChassisPowerSubsystemByURI, which stores the object in
            ' PowerSubsystem.
            Dim powersubsystem As PowerSubsystem = JsonConvert.DeserializeObject(Of PowerSubsystem)(json, settings)
            Return powersubsystem
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("getChassisPowerSubsystemFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    Public Function getChassisSubsystemPowerSupplyFromJson(json As String) As ChassisSubsystemPowerSupply
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' Parser behind redfishGetChassisSubsystemPowerSupplyByURI, which stores the object in
            ' SubsystemPowerSupply.
            Dim powersupplysubsystem As ChassisSubsystemPowerSupply = JsonConvert.DeserializeObject(Of ChassisSubsystemPowerSupply)(json, settings)
            Return powersupplysubsystem
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("getChassisSubsystemPowerSupplyFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    Public Function getChassisSensorsFromJson(json As String) As Sensors
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' Parser behind redfishGetChassisSensorsByURI. DiscoverSensors deserializes the same
            ' type directly, so its failures do not produce this red message.
            Dim sensors As Sensors = JsonConvert.DeserializeObject(Of Sensors)(json, settings)
            Return sensors
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("getChassisSensorsFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Only the collection document is deserialized. Its Members are odataid references that the
    ''' caller has to fetch one by one, as the discovery methods do.
    ''' </summary>
    Public Function getCollectionFromJson(json As String) As RedfishCollection
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' redfishGetCollectionByURI parses through here. The get*RedfishCollection functions
            ' deserialize RedfishCollection inline instead, so their parse failures print nothing.
            Dim collection As RedfishCollection = JsonConvert.DeserializeObject(Of RedfishCollection)(json, settings)
            Return collection
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("getCollectionFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    Public Function getPowerDistributionFromJson(json As String) As PowerDistribution
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' Parser behind redfishGetPowerDistributionByURI, which stores the object in
            ' PowerDistribution.
            Dim powerdistribution As PowerDistribution = JsonConvert.DeserializeObject(Of PowerDistribution)(json, settings)
            Return powerdistribution
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("getPowerDistributionFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    Public Function getStorageFromJson(json As String) As Storage
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' Used for every member in redfishDiscoverStorage and by
            ' redfishGetSystemsStorageByURI. In the first, a Nothing result is added to the list;
            ' in the second, it turns into Status False.
            Dim storage As Storage = JsonConvert.DeserializeObject(Of Storage)(json, settings)
            Return storage
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("getStorageFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    Public Function getDriveFromJson(json As String) As Drive
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' Parser behind redfishGetSystemsStorageDriveByURI, which stores the object in Drive.
            Dim drive As Drive = JsonConvert.DeserializeObject(Of Drive)(json, settings)
            Return drive
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("getDriveFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    Public Function getMemoryFromJson(json As String) As Memory
        Dim settings As New JsonSerializerSettings()
        settings.NullValueHandling = NullValueHandling.Ignore
        Try
            ' Parser behind redfishGetSystemsMemoryInstanceByURI, which stores the object in
            ' MemoryInstance.
            Dim memory As Memory = JsonConvert.DeserializeObject(Of Memory)(json, settings)
            Return memory
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("getMemoryFromJson " & ex.Message.ToString)
            Console.ResetColor()
            Return Nothing
        Finally
            settings = Nothing
        End Try
    End Function
    Public Function getPowerFromJson(json As String) As Power
        Return getChassisPowerFromJson(json)
    End Function
#End Region

#Region "ServiceRoot"

    ''' <summary>
    ''' Fetches the service root with auth False, so no basic-auth header is sent even when
    ''' credentials are set. It returns a result with Status True and Root, or Status False with the
    ''' fetch error or exception text. It returns Nothing when the fetch gives no result or the body
    ''' does not parse into a ServiceRoot, so callers must check for Nothing before reading Status.
    ''' </summary>
    Public Function redfishDiscoverServiceRoot() As RedfishServiceRootResult
        Dim sURI As String = ""

        Dim JsonData As RedFishData
        Dim _root As ServiceRoot
        Dim res As New RedfishServiceRootResult
        Try
            ' RedfishDiscoveryUri is public and read at call time, so changing it before this call
            ' changes which path is treated as the service root.
            sURI = RedfishDiscoveryUri
            ' With auth False, no credentials go out on this request. A controller that requires
            ' authentication for the root answers with a non-200 status, which ends in the Status
            ' False branch below rather than in the Catch.
            JsonData = getRedfishJsonData(sURI, False)
            If JsonData IsNot Nothing Then
                If JsonData.Status Then
                    _root = getServiceRootData(JsonData.JsonData)
                    ' A Nothing parse result, for example from an empty body, skips this block
                    ' without setting Status. Control then drops through to the final Return
                    ' Nothing.
                    If _root IsNot Nothing Then
                        res.Status = True
                        res.StatusText = "OK"
                        res.Root = _root
                        Return res
                    End If
                Else
                    res.Status = False
                    ' Joins the full URL that getRedfishJsonData stored, its ResponseCode and its
                    ' composed text. For a request where only the status name was available, the
                    ' tail reads "Status Code : Error Message: TimedOut".
                    res.StatusText = JsonData.Uri & " : " & "Error Code : " & JsonData.ResponseCode & " : " & "Status Code : " & JsonData.StatusText
                    Return res

                End If

            End If
        Catch ex As Exception
            ' Both getRedfishJsonData and getServiceRootData catch their own exceptions, so this
            ' branch covers failures in the surrounding steps only.
            res.Status = False
            res.StatusText = "Error in redfishDiscoverServiceRoot " & ex.Message.ToString
            Return res
        Finally
            ' Return res has already captured the object, so setting res to Nothing here does not
            ' change what the caller receives. The same holds for every Finally block in this
            ' class.
            JsonData = Nothing
            _root = Nothing
            res = Nothing
            sURI = Nothing
        End Try
        Return Nothing
    End Function
#End Region

#Region "Chassis"
    ''' <summary>
    ''' Returns one Chassis for each collection member that fetched with HTTP 200. They come in
    ''' Members order, one sequential GET each. A Nothing root or a missing collection gives an
    ''' empty list, not Nothing. Any exception, such as Members being Nothing, gives Nothing.
    ''' </summary>
    Public Function redfishDiscoverChassis(root As ServiceRoot) As List(Of Chassis)
        Dim sURI As String = ""
        Dim colchassis As RedfishCollection
        Dim L As New List(Of Chassis)
        Try
            If root IsNot Nothing Then
                ' getChassisRedfishCollection issues its own GET for root.Chassis.odataid. The
                ' walk therefore costs one request for the collection plus one per member, all run
                ' one after another on the calling thread.
                colchassis = getChassisRedfishCollection(root)
                If colchassis IsNot Nothing Then
                    ' An empty Members list skips the loop and returns the empty L, which is the
                    ' same result a Nothing root gives.
                    If colchassis.Members.Count > 0 Then

                        For Each member As RedfishRef In colchassis.Members

                            sURI = member.odataid
                            ' Members whose fetch fails are skipped without a message, so the list
                            ' can be shorter than Members.
                            Dim jsonData As RedFishData = getRedfishJsonData(sURI)
                            If jsonData IsNot Nothing Then

                                If jsonData.Status = True Then
                                    Dim cha As Chassis = getChassisFromJson(jsonData.JsonData)
                                    ' getChassisFromJson returns Nothing on a parse error, and
                                    ' that Nothing is still added, so entries can be Nothing.
                                    L.Add(cha)
                                End If
                            End If
                        Next
                    End If
                End If

            End If
            Return L
        Catch ex As Exception
            ' The members fetched so far are discarded, and the caller gets Nothing rather than
            ' the partial list.
            Return Nothing
        Finally
            colchassis = Nothing
            L = Nothing
            sURI = Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same walk as redfishDiscoverChassis, but wrapped in a result. Status is True only when at
    ''' least one member fetched. Each failure level gets its own StatusText, and ChassisList stays
    ''' unset on failure.
    ''' </summary>
    Public Function redfishDiscoverChassisList(root As ServiceRoot) As RedfishChassisListResult
        Dim sURI As String = ""
        Dim res As New RedfishChassisListResult
        Dim rediscol As RedfishCollection
        Dim L As New List(Of Chassis)
        Dim rjd As RedFishData
        Try
            If root IsNot Nothing Then
                ' This uses the same collection fetch as redfishDiscoverChassis, so a missing
                ' Chassis link, a failed fetch and a malformed collection body all arrive here as
                ' Nothing.
                rediscol = getChassisRedfishCollection(root)
                If rediscol IsNot Nothing Then
                    ' A Nothing Members throws here. In this method the Catch reports it as Status
                    ' False with the exception message instead of returning Nothing.
                    If rediscol.Members.Count > 0 Then

                        For Each member As RedfishRef In rediscol.Members

                            sURI = member.odataid
                            ' Auth defaults to True, so basic auth goes with each member request
                            ' whenever a username is set.
                            rjd = getRedfishJsonData(sURI)
                            If rjd IsNot Nothing Then

                                If rjd.Status = True Then
                                    Dim cha As Chassis = getChassisFromJson(rjd.JsonData)
                                    L.Add(cha)
                                End If
                            End If
                        Next
                        ' The count is taken after the loop. A collection whose members all failed
                        ' to fetch therefore reports "empty" rather than "No Redfish Chassis
                        ' Members found".
                        If L IsNot Nothing Then
                            If L.Count > 0 Then
                                res.Status = True
                                ' For example, three members fetched gives
                                ' "redfishDiscoveryChassisList - returned 3 Redfish Chassis's".
                                res.StatusText = "redfishDiscoveryChassisList - returned " & L.Count & " Redfish Chassis's"
                                ' ChassisList is the very list built in the loop. Members whose
                                ' body failed to parse are in it as Nothing entries and are
                                ' counted in the StatusText total.
                                res.ChassisList = L
                            Else
                                res.Status = False
                                res.StatusText = "Error in redfishDiscoveryChassisList - Redfish Chassis List is empty"
                            End If
                        Else
                            res.Status = False
                            res.StatusText = "Error in redfishDiscoveryChassisList - Redfish Chassis List is empty"
                        End If
                    Else
                        res.Status = False
                        res.StatusText = "Error in redfishDiscoveryChassisList - No Redfish Chassis Members found"
                    End If
                Else
                    res.Status = False
                    ' Covers a root without a Chassis link, a non-200 collection fetch, where
                    ' JsonData is unset and deserializing it throws inside the getter, and a
                    ' malformed collection body.
                    res.StatusText = "Error in redfishDiscoveryChassisList - No Redfish Chassis list found"
                End If
            Else
                res.Status = False
                ' Testing root up front gives a specific message. Without the test,
                ' getChassisRedfishCollection would fail quietly through its own Catch and the "No
                ' Redfish Chassis list found" text would appear instead.
                res.StatusText = "Error in redfishDiscoveryChassisList - Root is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishDiscoveryChassisList " & ex.Message.ToString
            Return res
        Finally
            rediscol = Nothing
            L = Nothing
            res = Nothing
            rjd = Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' ChassisURI is a host-relative path, such as the odataid of a collection member. Four
    ''' failures are told apart: an empty path leaves URI unset, no fetch result, a failed fetch
    ''' carries getRedfishJsonData's StatusText, and a body that does not parse gives "returned
    ''' Nothing".
    ''' </summary>
    Public Function redfishGetChassisByChassisURI(ChassisURI As String) As RedfishChassisResult
        Dim res As New RedfishChassisResult
        Dim cha As Chassis
        Try
            ' IsNullOrEmpty rejects both Nothing and an empty string. A string of spaces passes
            ' and is sent to the server as the path.
            If Not String.IsNullOrEmpty(ChassisURI) Then
                Dim jsonData As RedFishData = getRedfishJsonData(ChassisURI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        ' getChassisFromJson catches parse errors and prints them in red, so
                        ' malformed JSON lands in the "returned Nothing" branch, not in the Catch.
                        cha = getChassisFromJson(jsonData.JsonData)
                        If cha IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetChassisByChassisURI - returned Redfish Chassis"
                            res.Chassis = cha
                            res.URI = ChassisURI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetChassisByChassisURI - returned Nothing"
                            res.URI = ChassisURI
                        End If
                    Else
                        res.Status = False
                        ' The appended text starts with "Error Message:" as getRedfishJsonData
                        ' composes it, or with "getRedfishData Error root" when the request threw
                        ' inside the fetch.
                        res.StatusText = "redfishGetChassisByChassisURI Failed - " & jsonData.StatusText
                        res.URI = ChassisURI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetChassisByChassisURI - No Json data returned"
                    res.URI = ChassisURI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetChassisByChassisURI - Root is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishGetChassisByChassisURI " & ex.Message.ToString
            res.URI = ChassisURI
            Return res
        Finally
            cha = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function
#End Region

#Region "System"
    ''' <summary>
    ''' A Nothing system or a missing Storage link gives an empty list. Members that fail to fetch
    ''' are skipped, parse failures add Nothing entries, and exceptions give Nothing.
    ''' </summary>
    Public Function redfishDiscoverStorage(System As ComputerSystem) As List(Of Storage)
        Dim sURI As String = ""
        Dim colstorage As RedfishCollection
        Dim L As New List(Of Storage)
        Try
            If System IsNot Nothing Then
                ' getStorageRedfishCollection issues the GET for the system's Storage link. Its
                ' fetch and parse failures are silent and also lead to the empty list.
                colstorage = getStorageRedfishCollection(System)
                If colstorage IsNot Nothing Then
                    If colstorage.Members.Count > 0 Then

                        For Each member As RedfishRef In colstorage.Members

                            ' Each odataid is a host-relative path such as
                            ' "/redfish/v1/Systems/1/Storage/1". It is fetched with basic auth
                            ' when a username is set.
                            sURI = member.odataid
                            Dim jsonData As RedFishData = getRedfishJsonData(sURI)
                            If jsonData IsNot Nothing Then

                                If jsonData.Status = True Then
                                    Dim sto As Storage = getStorageFromJson(jsonData.JsonData)
                                    L.Add(sto)

                                End If
                            End If
                        Next
                    End If
                End If

            End If
            Return L
        Catch ex As Exception
            Return Nothing
        Finally
            colstorage = Nothing
            L = Nothing
            sURI = Nothing
        End Try
        Return Nothing
    End Function
#End Region

#Region "Collection"
    ''' <summary>
    ''' The fetch's Status is not consulted here. The JsonData of whatever getRedfishJsonData
    ''' returns goes straight to the deserializer, and any exception along the way ends in Nothing.
    ''' The Chassis and Systems getters below behave the same way.
    ''' </summary>
    Public Function getManagersRedfishCollection(root As ServiceRoot) As RedfishCollection
        Dim StringURI As String = ""
        Dim jsonsettings As New JsonSerializerSettings With {
                                .NullValueHandling = NullValueHandling.Ignore
                            }
        Try
            ' A Nothing root, or a root without a Managers link, throws here and is caught.
            StringURI = root.Managers.odataid
            ' The fetch result is used without a Nothing or Status check. On a non-200 fetch,
            ' JsonData is unset, DeserializeObject throws on the Nothing argument, and the Catch
            ' returns Nothing. On 200, the body is parsed with the same null-ignoring settings as
            ' the *FromJson functions.
            Return JsonConvert.DeserializeObject(Of RedfishCollection)(getRedfishJsonData(StringURI).JsonData, jsonsettings)
        Catch ex As Exception
            Return Nothing
        Finally
            StringURI = Nothing
            jsonsettings = Nothing
        End Try

    End Function
    Public Function getChassisRedfishCollection(root As ServiceRoot) As RedfishCollection
        Dim StringURI As String = ""
        Dim jsonsettings As New JsonSerializerSettings With {
                                .NullValueHandling = NullValueHandling.Ignore
                            }
        Try
            ' A root whose Chassis link is Nothing throws a NullReferenceException here, and the
            ' Catch returns Nothing. Both chassis discovery walks depend on this getter.
            StringURI = root.Chassis.odataid
            Return JsonConvert.DeserializeObject(Of RedfishCollection)(getRedfishJsonData(StringURI).JsonData, jsonsettings)
        Catch ex As Exception
            Return Nothing
        Finally
            StringURI = Nothing
            jsonsettings = Nothing
        End Try

    End Function
    Public Function getStorageRedfishCollection(System As ComputerSystem) As RedfishCollection
        Dim StringURI As String = ""
        Dim jsonsettings As New JsonSerializerSettings With {
                                .NullValueHandling = NullValueHandling.Ignore
                            }
        Try
            ' The missing Storage link is tested explicitly. A Nothing System still throws on this
            ' line and returns Nothing through the catch.
            If System.Storage Is Nothing Then

                Return Nothing
            Else

                StringURI = System.Storage.odataid
                Return JsonConvert.DeserializeObject(Of RedfishCollection)(getRedfishJsonData(StringURI).JsonData, jsonsettings)
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            StringURI = Nothing
            jsonsettings = Nothing
        End Try

    End Function

    Public Function getSystemsRedfishCollection(root As ServiceRoot) As RedfishCollection
        Dim StringURI As String = ""
        Dim jsonsettings As New JsonSerializerSettings With {
                                .NullValueHandling = NullValueHandling.Ignore
                            }
        Try
            ' Used by redfishDiscoverSystems. A root without a Systems link throws here and comes
            ' back as Nothing.
            StringURI = root.Systems.odataid
            Return JsonConvert.DeserializeObject(Of RedfishCollection)(getRedfishJsonData(StringURI).JsonData, jsonsettings)
        Catch ex As Exception
            Return Nothing
        Finally
            StringURI = Nothing
            jsonsettings = Nothing
        End Try

    End Function
#End Region

#Region "Chassis/Thermal"
    Public Function getThermalCollection()

    End Function

    ''' <summary>
    ''' Follows the chassis's Thermal link. It returns Nothing without a message for a Nothing
    ''' chassis, a missing link, no fetch result or a non-200 fetch. Only exceptions reach the
    ''' console. Because DeserializeObject is called directly here, a parse error is one of those
    ''' exceptions and logs "Error in DiscoverThermal".
    ''' </summary>
    Public Function DiscoverThermal(RedfishChassis As Chassis) As Thermal
        Dim sURI As String = ""
        Dim jsonData As RedFishData

        Dim jsonsettings As New JsonSerializerSettings With {
                                   .NullValueHandling = NullValueHandling.Ignore
                               }
        Try
            If RedfishChassis IsNot Nothing Then

                If RedfishChassis.Thermal IsNot Nothing Then

                    sURI = RedfishChassis.Thermal.odataid
                    jsonData = getRedfishJsonData(sURI)
                    If jsonData IsNot Nothing Then
                        If jsonData.Status = True Then
                            Return JsonConvert.DeserializeObject(Of Thermal)(jsonData.JsonData, jsonsettings)

                        Else
                            ' The non-200 status and its StatusText are dropped here.
                            ' redfishGetChassisThermalByURI, given the same odataid, returns the
                            ' reason in StatusText.
                            Return Nothing
                        End If

                    Else
                        Return Nothing
                    End If


                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If

        Catch ex As Exception
            ' Written in the default console colour and regardless of ApplicationDebug, unlike the
            ' red messages of the *FromJson functions.
            Console.WriteLine("Error in DiscoverThermal " & ex.Message.ToString)
            Return Nothing
        Finally
            sURI = Nothing
            jsonData = Nothing
            jsonsettings = Nothing
        End Try
        Return Nothing
    End Function

#End Region

#Region "Chassis/Power"
    ''' <summary>
    ''' Mirrors DiscoverThermal step for step. It follows the chassis's Power link instead, parses
    ''' into Power, and logs exceptions, including malformed JSON, as "Error in DiscoverPower".
    ''' </summary>
    Public Function DiscoverPower(RedfishChassis As Chassis) As Power
        Dim sURI As String = ""
        Dim jsonData As RedFishData

        Dim jsonsettings As New JsonSerializerSettings With {
                                   .NullValueHandling = NullValueHandling.Ignore
                               }
        Try
            If RedfishChassis IsNot Nothing Then

                If RedfishChassis.Power IsNot Nothing Then

                    sURI = RedfishChassis.Power.odataid
                    jsonData = getRedfishJsonData(sURI)
                    If jsonData IsNot Nothing Then
                        If jsonData.Status = True Then
                            Return JsonConvert.DeserializeObject(Of Power)(jsonData.JsonData, jsonsettings)

                        Else
                            ' The failure reason is dropped. redfishGetChassisPowerByURI, given
                            ' the same odataid, returns it in StatusText.
                            Return Nothing
                        End If

                    Else
                        Return Nothing
                    End If


                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Console.WriteLine("Error in DiscoverPower " & ex.Message.ToString)
            Return Nothing
        Finally
            sURI = Nothing
            jsonData = Nothing
            jsonsettings = Nothing
        End Try
        Return Nothing
    End Function

#End Region

#Region "Chassis/Sensors"
    ''' <summary>
    ''' Same shape as DiscoverThermal, but follows the Sensors link and deserializes into Sensors.
    ''' Parse errors are logged as "Error in DiscoverSensors".
    ''' </summary>
    Public Function DiscoverSensors(RedfishChassis As Chassis) As Sensors
        Dim sURI As String = ""
        Dim jsonData As RedFishData

        Dim jsonsettings As New JsonSerializerSettings With {
                                   .NullValueHandling = NullValueHandling.Ignore
                               }
        Try
            If RedfishChassis IsNot Nothing Then

                If RedfishChassis.Sensors IsNot Nothing Then

                    sURI = RedfishChassis.Sensors.odataid
                    jsonData = getRedfishJsonData(sURI)
                    If jsonData IsNot Nothing Then
                        If jsonData.Status = True Then
                            Return JsonConvert.DeserializeObject(Of Sensors)(jsonData.JsonData, jsonsettings)

                        Else
                            ' As in DiscoverThermal, the status of a failed fetch is not passed
                            ' on. redfishGetChassisSensorsByURI gives the reason in StatusText.
                            Return Nothing
                        End If

                    Else
                        Return Nothing
                    End If


                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Console.WriteLine("Error in DiscoverSensors " & ex.Message.ToString)
            Return Nothing
        Finally
            sURI = Nothing
            jsonData = Nothing
            jsonsettings = Nothing
        End Try
        Return Nothing
    End Function

#End Region

#Region "System"
    ''' <summary>
    ''' Unlike redfishDiscoverChassisList, an exception here returns Nothing rather than a result
    ''' with Status False, so callers must check for Nothing.
    ''' </summary>
    Public Function redfishDiscoverSystems(root As ServiceRoot) As RedfishComputerSystemListResult
        Dim sURI As String = ""
        Dim res As New RedfishComputerSystemListResult
        Dim rediscol As RedfishCollection
        Dim L As New List(Of ComputerSystem)
        Dim rjd As RedFishData
        Try
            If root IsNot Nothing Then
                ' getSystemsRedfishCollection fetches root.Systems.odataid. A missing link, a
                ' failed fetch and a malformed body all arrive here as Nothing and give the "No
                ' Redfish ComputerSystem list found" text.
                rediscol = getSystemsRedfishCollection(root)
                If rediscol IsNot Nothing Then
                    ' An empty Members list gives Status False with "No Redfish ComputerSystem
                    ' Members found" rather than a successful empty result.
                    If rediscol.Members.Count > 0 Then

                        For Each member As RedfishRef In rediscol.Members

                            sURI = member.odataid
                            ' One GET per member, run one after another, for example
                            ' "/redfish/v1/Systems/1", with basic auth when a username is set.
                            rjd = getRedfishJsonData(sURI)
                            If rjd IsNot Nothing Then

                                If rjd.Status = True Then
                                    ' A parse failure still adds a Nothing entry, so
                                    ' ComputerSystem can contain Nothing even when Status is True.
                                    Dim sys As ComputerSystem = getSystemFromJson(rjd.JsonData)
                                    L.Add(sys)
                                End If
                            End If
                        Next
                        If L IsNot Nothing Then
                            If L.Count > 0 Then
                                res.Status = True
                                ' For example, two fetched members give "redfishDiscoverSystems -
                                ' returned 2 Redfish ComputerSystem's". Members that failed to
                                ' fetch are not counted, so the total can be lower than
                                ' Members.Count.
                                res.StatusText = "redfishDiscoverSystems - returned " & L.Count & " Redfish ComputerSystem's"
                                ' ComputerSystem is the list built in the loop, in the same order
                                ' as the collection's Members, minus the members that failed to
                                ' fetch.
                                res.ComputerSystem = L
                            Else
                                res.Status = False
                                res.StatusText = "Error in redfishDiscoverSystems - Redfish ComputerSystem List is empty"
                            End If
                        Else
                            res.Status = False
                            res.StatusText = "Error in redfishDiscoverSystems - Redfish Chassis List is empty"
                        End If
                    Else
                        res.Status = False
                        res.StatusText = "Error in redfishDiscoverSystems - No Redfish ComputerSystem Members found"
                    End If
                Else
                    res.Status = False
                    res.StatusText = "Error in redfishDiscoverSystems - No Redfish ComputerSystem list found"
                End If
            Else
                res.Status = False
                res.StatusText = "Error in redfishDiscoverSystems - Root is nothing"
            End If
            Return res
        Catch ex As Exception
            Return Nothing
        Finally
            rediscol = Nothing
            L = Nothing
            res = Nothing
            rjd = Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Takes the host-relative path of a computer system. Its failure cases match
    ''' redfishGetChassisByChassisURI.
    ''' </summary>
    Public Function redfishGetComputerSystemByComputerSystemURI(ChassisURI As String) As RedfishComputerSystemResult
        Dim res As New RedfishComputerSystemResult
        Dim sys As ComputerSystem
        Try
            ' The argument is a system path such as "/redfish/v1/Systems/1". Nothing and empty
            ' strings are rejected before any request is made.
            If Not String.IsNullOrEmpty(ChassisURI) Then
                Dim jsonData As RedFishData = getRedfishJsonData(ChassisURI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        ' getSystemFromJson prints parse errors in red and returns Nothing, which
                        ' this method reports as "returned Nothing".
                        sys = getSystemFromJson(jsonData.JsonData)
                        If sys IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetComputerSystemByComputerSystemURI - returned Redfish ComputerSystem"
                            res.ComputerSystem = sys
                            res.URI = ChassisURI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetComputerSystemByComputerSystemURI - returned Nothing"
                            res.URI = ChassisURI
                        End If
                    Else
                        res.Status = False
                        ' Holds getRedfishJsonData's composed failure text after the method name,
                        ' for example "redfishGetComputerSystemByComputerSystemURI Failed - Error
                        ' Message: TimedOut" when only the status name was available.
                        res.StatusText = "redfishGetComputerSystemByComputerSystemURI Failed - " & jsonData.StatusText
                        res.URI = ChassisURI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetComputerSystemByComputerSystemURI - No Json data returned"
                    res.URI = ChassisURI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetComputerSystemByComputerSystemURI - Root is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishGetComputerSystemByComputerSystemURI " & ex.Message.ToString
            res.URI = ChassisURI
            Return res
        Finally
            sys = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function
#End Region

#Region "Get Chassis By URI"

    ''' <summary>
    ''' Every *ByURI method in this region follows this pattern. The path is host-relative. Status
    ''' is True only when the fetch returned 200 and the body parsed. URI echoes the path as given,
    ''' not the full URL, except for an empty path, where it stays unset. Exceptions become Status
    ''' False with the exception message.
    ''' </summary>
    Public Function redfishGetChassisThermalByURI(ThermalURI As String) As RedfishChassisThermalResult
        Dim res As New RedfishChassisThermalResult
        Dim therm As Thermal
        Try
            If Not String.IsNullOrEmpty(ThermalURI) Then
                ' Auth defaults to True and no token is passed, so basic auth is sent whenever a
                ' username is set, as on every fetch in this class except the service root.
                Dim jsonData As RedFishData = getRedfishJsonData(ThermalURI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        ' Malformed JSON is handled inside getChassisThermalFromJson, which prints
                        ' it in red and returns Nothing. It therefore reaches the "returned
                        ' Nothing" branch rather than the Catch.
                        therm = getChassisThermalFromJson(jsonData.JsonData)
                        If therm IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetChassisThermalByURI - returned Redfish Thermal"
                            res.Thermal = therm
                            res.URI = ThermalURI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetChassisThermalByURI - returned Nothing"
                            res.URI = ThermalURI
                        End If
                    Else
                        res.Status = False
                        ' Carries getRedfishJsonData's composed text. When neither an error
                        ' message nor a status description is present, the result reads
                        ' "redfishGetChassisThermalByURI Failed - Error Message: " followed by the
                        ' ResponseStatus name.
                        res.StatusText = "redfishGetChassisThermalByURI Failed - " & jsonData.StatusText
                        res.URI = ThermalURI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetChassisThermalByURI - No Json data returned"
                    res.URI = ThermalURI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetChassisThermalByURI - ThermalURI is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishGetChassisThermalByURI " & ex.Message.ToString
            res.URI = ThermalURI
            Return res
        Finally
            therm = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Same pattern as redfishGetChassisThermalByURI, but for a ThermalSubsystem resource such as
    ''' "/redfish/v1/Chassis/1/ThermalSubsystem", parsed by getChassisThermalSubsystemFromJson.
    ''' </summary>
    Public Function redfishGetChassisThermalSubsystemByURI(ThermalURI As String) As RedfishChassisThermalSubsystemResult
        Dim res As New RedfishChassisThermalSubsystemResult
        Dim thermss As ThermalSubsystem
        Try
            If Not String.IsNullOrEmpty(ThermalURI) Then
                Dim jsonData As RedFishData = getRedfishJsonData(ThermalURI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        ' A body that parses but lacks expected members still gives a non-Nothing
                        ' object, because missing JSON members leave properties at their defaults.
                        ' Status True therefore says nothing about which fields were present.
                        thermss = getChassisThermalSubsystemFromJson(jsonData.JsonData)
                        If thermss IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetChassisThermalSubsystemByURI - returned Redfish ThermalSubsystem"
                            res.ThermalSubsystem = thermss
                            res.URI = ThermalURI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetChassisThermalSubsystemByURI - returned Nothing"
                            res.URI = ThermalURI
                        End If
                    Else
                        res.Status = False
                        res.StatusText = "redfishGetChassisThermalSubsystemByURI Failed - " & jsonData.StatusText
                        res.URI = ThermalURI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetChassisThermalSubsystemByURI - No Json data returned"
                    res.URI = ThermalURI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetChassisThermalSubsystemByURI - ThermalSubsystemURI is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishGetChassisThermalSubsystemByURI " & ex.Message.ToString
            res.URI = ThermalURI
            Return res
        Finally
            thermss = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Takes a Power path such as the odataid that DiscoverPower follows. Unlike DiscoverPower, it
    ''' reports each failure in StatusText instead of returning a bare Nothing.
    ''' </summary>
    Public Function redfishGetChassisPowerByURI(PowerURI As String) As RedfishChassisPowerResult
        Dim res As New RedfishChassisPowerResult
        Dim power As Power
        Try
            If Not String.IsNullOrEmpty(PowerURI) Then
                Dim jsonData As RedFishData = getRedfishJsonData(PowerURI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        ' Parse failures print under the getChassisPowerFromJson prefix and come
                        ' back here as "returned Nothing".
                        power = getChassisPowerFromJson(jsonData.JsonData)
                        If power IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetChassisPowerByURI - returned Redfish Thermal"
                            res.Power = power
                            res.URI = PowerURI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetChassisPowerByURI - returned Nothing"
                            res.URI = PowerURI
                        End If
                    Else
                        res.Status = False
                        res.StatusText = "redfishGetChassisPowerByURI Failed - " & jsonData.StatusText
                        res.URI = PowerURI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetChassisPowerByURI - No Json data returned"
                    res.URI = PowerURI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetChassisPowerByURI - PowerURI is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishGetChassisPowerByURI " & ex.Message.ToString
            res.URI = PowerURI
            Return res
        Finally
            power = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Takes the host-relative path of a PDU power sensor resource and parses the body as
    ''' RedfishPDUPowerSensor, with the usual Status, StatusText and URI wrapping.
    ''' </summary>
    Public Function redfishGetPDUPowerSensorByURI(PDUPowerURI As String) As RedfishPDUPowerSensorResult
        Dim res As New RedfishPDUPowerSensorResult
        Dim powersensor As RedfishPDUPowerSensor
        Try
            If Not String.IsNullOrEmpty(PDUPowerURI) Then
                Dim jsonData As RedFishData = getRedfishJsonData(PDUPowerURI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        ' A malformed body prints a red line prefixed
                        ' getChassisPDUPowerSensorFromJson and then takes the Nothing branch.
                        powersensor = getChassisPDUPowerSensorFromJson(jsonData.JsonData)
                        If powersensor IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetChassisPowerByURI - returned Redfish Thermal"
                            res.PDUPowerSensor = powersensor
                            res.URI = PDUPowerURI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetChassisPowerByURI - returned Nothing"
                            res.URI = PDUPowerURI
                        End If
                    Else
                        res.Status = False
                        res.StatusText = "redfishGetChassisPowerByURI Failed - " & jsonData.StatusText
                        res.URI = PDUPowerURI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetChassisPowerByURI - No Json data returned"
                    res.URI = PDUPowerURI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetChassisPowerByURI - PowerURI is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishGetChassisPowerByURI " & ex.Message.ToString
            res.URI = PDUPowerURI
            Return res
        Finally
            powersensor = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Fetches a Sensors resource, the same type DiscoverSensors returns. It parses through
    ''' getChassisSensorsFromJson, so a parse failure prints in red and comes back as Status False
    ''' instead of an uncoloured log line and Nothing.
    ''' </summary>
    Public Function redfishGetChassisSensorsByURI(SensorsURI As String) As RedfishSensorsResult
        Dim res As New RedfishSensorsResult
        Dim sensors As Sensors
        Try
            If Not String.IsNullOrEmpty(SensorsURI) Then
                Dim jsonData As RedFishData = getRedfishJsonData(SensorsURI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        sensors = getChassisSensorsFromJson(jsonData.JsonData)
                        If sensors IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetChassisSensorsByURI - returned Redfish Sensors"
                            res.Sensors = sensors
                            res.URI = SensorsURI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetChassisSensorsByURI - returned Nothing"
                            res.URI = SensorsURI
                        End If
                    Else
                        res.Status = False
                        res.StatusText = "redfishGetChassisSensorsByURI Failed - " & jsonData.StatusText
                        res.URI = SensorsURI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetChassisSensorsByURI - No Json data returned"
                    res.URI = SensorsURI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetChassisSensorsByURI - SensorsURI is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishGetChassisSensorsByURI " & ex.Message.ToString
            res.URI = SensorsURI
            Return res
        Finally
            sensors = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Parses the body as Fan. redfishGetThermalSubsystemFanByURI is the variant that parses into
    ''' ThermalSubsystemFan.
    ''' </summary>
    Public Function redfishGetFanByURI(FanURI As String) As RedfishFanResult
        Dim res As New RedfishFanResult
        Dim fan As Fan
        Try
            If Not String.IsNullOrEmpty(FanURI) Then
                Dim jsonData As RedFishData = getRedfishJsonData(FanURI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        ' getFanFromJson catches malformed JSON, so it becomes the "returned
                        ' Nothing" result here, with URI still set to the path that was asked for.
                        fan = getFanFromJson(jsonData.JsonData)
                        If fan IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetFanByURI - returned Redfish Fan"
                            res.Fan = fan
                            res.URI = FanURI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetFanByURI - returned Nothing"
                            res.URI = FanURI
                        End If
                    Else
                        res.Status = False
                        res.StatusText = "redfishGetFanByURI Failed - " & jsonData.StatusText
                        res.URI = FanURI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetFanByURI - No Json data returned"
                    res.URI = FanURI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetFanByURI - FanURI is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishGetFanByURI " & ex.Message.ToString
            res.URI = FanURI
            Return res
        Finally
            fan = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Like redfishGetFanByURI, but parsed by getThermalSubsystemFanFromJson into
    ''' ThermalSubsystemFan. The result field is still named Fan, so callers tell the two apart by
    ''' the result type.
    ''' </summary>
    Public Function redfishGetThermalSubsystemFanByURI(ThermalSubsystemFanURI As String) As RedfishThermalSubsystemFanResult
        Dim res As New RedfishThermalSubsystemFanResult
        Dim tempfan As ThermalSubsystemFan
        Try
            If Not String.IsNullOrEmpty(ThermalSubsystemFanURI) Then
                Dim jsonData As RedFishData = getRedfishJsonData(ThermalSubsystemFanURI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        tempfan = getThermalSubsystemFanFromJson(jsonData.JsonData)
                        If tempfan IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetThermalSubsystemFanByURI - returned Redfish ThermalSubsystemFan"
                            res.Fan = tempfan
                            res.URI = ThermalSubsystemFanURI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetThermalSubsystemFanByURI - returned Nothing"
                            res.URI = ThermalSubsystemFanURI
                        End If
                    Else
                        res.Status = False
                        res.StatusText = "redfishGetThermalSubsystemFanByURI Failed - " & jsonData.StatusText
                        res.URI = ThermalSubsystemFanURI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetThermalSubsystemFanByURI - No Json data returned"
                    res.URI = ThermalSubsystemFanURI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetThermalSubsystemFanByURI - ThermalSubsystemFanURI is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishGetThermalSubsystemFanByURI " & ex.Message.ToString
            res.URI = ThermalSubsystemFanURI
            Return res
        Finally
            tempfan = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Parses a thermal metrics resource through getChassisThermalSubsystemMetricsFromJson and
    ''' stores it in Metrics.
    ''' </summary>
    Public Function redfishGetThermalSubsystemMetricsByURI(ThermalMetricsURI As String) As RedfishThermalSubsystemMetricsResult
        Dim res As New RedfishThermalSubsystemMetricsResult
        Dim metrics As ThermalSubSystemMetrics
        Try
            If Not String.IsNullOrEmpty(ThermalMetricsURI) Then
                Dim jsonData As RedFishData = getRedfishJsonData(ThermalMetricsURI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        metrics = getChassisThermalSubsystemMetricsFromJson(jsonData.JsonData)
                        If metrics IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetThermalSubsystemMetricsByURI - returned Redfish ThermalSubsystemMetrics"
                            res.Metrics = metrics
                            res.URI = ThermalMetricsURI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetThermalSubsystemMetricsByURI - returned Nothing"
                            res.URI = ThermalMetricsURI
                        End If
                    Else
                        res.Status = False
                        res.StatusText = "redfishGetThermalSubsystemMetricsByURI Failed - " & jsonData.StatusText
                        res.URI = ThermalMetricsURI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetThermalSubsystemMetricsByURI - No Json data returned"
                    res.URI = ThermalMetricsURI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetThermalSubsystemMetricsByURI - ThermalSubsystemMetricsURI is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishGetThermalSubsystemMetricsByURI " & ex.Message.ToString
            res.URI = ThermalMetricsURI
            Return res
        Finally
            metrics = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Parses into Temperature via getTempFromJson. The ThermalSubsystem counterpart is
    ''' redfishGetThermalSubsystemTempByURI, which returns a different type in a field of the same
    ''' name.
    ''' </summary>
    Public Function redfishGetTempByURI(TempURI As String) As RedfishTempResult
        Dim res As New RedfishTempResult
        Dim temp As Temperature
        Try
            If Not String.IsNullOrEmpty(TempURI) Then
                Dim jsonData As RedFishData = getRedfishJsonData(TempURI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        temp = getTempFromJson(jsonData.JsonData)
                        If temp IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetTempByURI - returned Redfish TempResult"
                            res.Temperature = temp
                            res.URI = TempURI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetTempByURI - returned Nothing"
                            res.URI = TempURI
                        End If
                    Else
                        res.Status = False
                        res.StatusText = "redfishGetTempByURI Failed - " & jsonData.StatusText
                        res.URI = TempURI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetTempByURI - No Json data returned"
                    res.URI = TempURI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetTempByURI - ThermalSubsystemTempURI is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishGetTempByURI " & ex.Message.ToString
            res.URI = TempURI
            Return res
        Finally
            temp = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Takes any host-relative path and parses the body as a RedfishChassisSensor. Nothing checks
    ''' that the path names a sensor.
    ''' </summary>
    Public Function redfishGetChassisSensorByDataSourceURI(DataSourceURI As String) As RedfishChassisSensorResult
        Dim res As New RedfishChassisSensorResult
        Dim sensor As RedfishChassisSensor
        Try
            If Not String.IsNullOrEmpty(DataSourceURI) Then
                Dim jsonData As RedFishData = getRedfishJsonData(DataSourceURI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        ' The body of some other resource can still parse here, since unmapped
                        ' JSON members are ignored and missing ones keep their defaults. Status
                        ' True therefore means the body was well-formed JSON, not that it
                        ' described a sensor.
                        sensor = getChassisSensorFromJson(jsonData.JsonData)
                        If sensor IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetChassisSensorByDataSourceURI - returned Redfish Chassis Sensor"
                            res.Sensor = sensor
                            res.URI = DataSourceURI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetChassisSensorByDataSourceURI - returned Nothing"
                            res.URI = DataSourceURI
                        End If
                    Else
                        res.Status = False
                        res.StatusText = "redfishGetChassisSensorByDataSourceURI Failed - " & jsonData.StatusText
                        res.URI = DataSourceURI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetChassisSensorByDataSourceURI - No Json data returned"
                    res.URI = DataSourceURI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetChassisSensorByDataSourceURI - DataSourceURI is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishGetChassisSensorByDataSourceURI " & ex.Message.ToString
            res.URI = DataSourceURI
            Return res
        Finally
            sensor = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Parses into ThermalSubSystemTemperature and stores it in Temperature, the same field name
    ''' redfishGetTempByURI uses for a different type.
    ''' </summary>
    Public Function redfishGetThermalSubsystemTempByURI(ThermalSubsystemTempURI As String) As RedfishThermalSubsystemTempResult
        Dim res As New RedfishThermalSubsystemTempResult
        Dim temp As ThermalSubSystemTemperature
        Try
            If Not String.IsNullOrEmpty(ThermalSubsystemTempURI) Then
                Dim jsonData As RedFishData = getRedfishJsonData(ThermalSubsystemTempURI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        temp = getThermalSubsystemTempFromJson(jsonData.JsonData)
                        If temp IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetThermalSubsystemTempByURI - returned Redfish ThermalSubsystemTemp"
                            res.Temperature = temp
                            res.URI = ThermalSubsystemTempURI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetThermalSubsystemTempByURI - returned Nothing"
                            res.URI = ThermalSubsystemTempURI
                        End If
                    Else
                        res.Status = False
                        res.StatusText = "redfishGetThermalSubsystemTempByURI Failed - " & jsonData.StatusText
                        res.URI = ThermalSubsystemTempURI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetThermalSubsystemTempByURI - No Json data returned"
                    res.URI = ThermalSubsystemTempURI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetThermalSubsystemTempByURI - ThermalSubsystemTempURI is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishGetThermalSubsystemTempByURI " & ex.Message.ToString
            res.URI = ThermalSubsystemTempURI
            Return res
        Finally
            temp = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Parses a PowerSubsystem resource, for example "/redfish/v1/Chassis/1/PowerSubsystem", via
    ''' getChassisPowerSubsystemFromJson.
    ''' </summary>
    Public Function redfishGetChassisPowerSubsystemByURI(PowerSubsystemURI As String) As RedfishChassisPowerSubsystemResult

        Dim res As New RedfishChassisPowerSubsystemResult
        Dim power As PowerSubsystem
        Try
            If Not String.IsNullOrEmpty(PowerSubsystemURI) Then
                Dim jsonData As RedFishData = getRedfishJsonData(PowerSubsystemURI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        power = getChassisPowerSubsystemFromJson(jsonData.JsonData)
                        If power IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetChassisPowerSubsystemByURI - returned Redfish PowerSubsystem"
                            res.PowerSubsystem = power
                            res.URI = PowerSubsystemURI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetChassisPowerSubsystemByURI - returned Nothing"
                            res.URI = PowerSubsystemURI
                        End If
                    Else
                        res.Status = False
                        res.StatusText = "redfishGetChassisPowerSubsystemByURI Failed - " & jsonData.StatusText
                        res.URI = PowerSubsystemURI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetChassisPowerSubsystemByURI - No Json data returned"
                    res.URI = PowerSubsystemURI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetChassisPowerSubsystemByURI - PowerSubsystemURI is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishGetChassisPowerSubsystemByURI " & ex.Message.ToString
            res.URI = PowerSubsystemURI
            Return res
        Finally
            power = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Parses a single PowerSupply via getChassisPowerSupplyFromJson and stores it in PowerSupply.
    ''' </summary>
    Public Function redfishGetChassisPowerSupplyByURI(PowerURI As String) As RedfishChassisPowerSupplyResult
        Dim res As New RedfishChassisPowerSupplyResult
        Dim power As PowerSupply
        Try
            If Not String.IsNullOrEmpty(PowerURI) Then
                Dim jsonData As RedFishData = getRedfishJsonData(PowerURI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        power = getChassisPowerSupplyFromJson(jsonData.JsonData)
                        If power IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetChassisPowerByURI - returned Redfish Thermal"
                            res.PowerSupply = power
                            res.URI = PowerURI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetChassisPowerByURI - returned Nothing"
                            res.URI = PowerURI
                        End If
                    Else
                        res.Status = False
                        res.StatusText = "redfishGetChassisPowerByURI Failed - " & jsonData.StatusText
                        res.URI = PowerURI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetChassisPowerByURI - No Json data returned"
                    res.URI = PowerURI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetChassisPowerByURI - PowerURI is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishGetChassisPowerByURI " & ex.Message.ToString
            res.URI = PowerURI
            Return res
        Finally
            power = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Parses into ChassisSubsystemPowerSupply and stores it in SubsystemPowerSupply.
    ''' redfishGetChassisPowerSupplyByURI is the counterpart that parses into PowerSupply.
    ''' </summary>
    Public Function redfishGetChassisSubsystemPowerSupplyByURI(PowerURI As String) As RedfishChassisPowerSubssytemPowerSupplyResult
        Dim res As New RedfishChassisPowerSubssytemPowerSupplyResult
        Dim ssps As ChassisSubsystemPowerSupply
        Try
            If Not String.IsNullOrEmpty(PowerURI) Then
                Dim jsonData As RedFishData = getRedfishJsonData(PowerURI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        ssps = getChassisSubsystemPowerSupplyFromJson(jsonData.JsonData)
                        If ssps IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetChassisSubsystemPowerSupplyByURI - returned Redfish SubsystemPowerSupply"
                            res.SubsystemPowerSupply = ssps
                            res.URI = PowerURI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetChassisSubsystemPowerSupplyByURI - returned Nothing"
                            res.URI = PowerURI
                        End If
                    Else
                        res.Status = False
                        res.StatusText = "redfishGetChassisSubsystemPowerSupplyByURI Failed - " & jsonData.StatusText
                        res.URI = PowerURI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetChassisSubsystemPowerSupplyByURI - No Json data returned"
                    res.URI = PowerURI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetChassisSubsystemPowerSupplyByURI - SubsystemPowerSupplyURI is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishGetChassisSubsystemPowerSupplyByURI " & ex.Message.ToString
            res.URI = PowerURI
            Return res
        Finally
            ssps = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function

#End Region

#Region "Get System by URI"
    ''' <summary>
    ''' Fetches one storage resource, the same kind redfishDiscoverStorage gathers for each member,
    ''' but reports fetch and parse failures in StatusText instead of skipping them.
    ''' </summary>
    Public Function redfishGetSystemsStorageByURI(StorageURI As String) As RedfishSystemsStorageResult
        Dim res As New RedfishSystemsStorageResult
        Dim sto As Storage
        Try
            If Not String.IsNullOrEmpty(StorageURI) Then
                Dim jsonData As RedFishData = getRedfishJsonData(StorageURI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        ' getStorageFromJson logs malformed JSON in red. The Nothing it returns
                        ' becomes Status False here, whereas redfishDiscoverStorage would add it
                        ' to its list.
                        sto = getStorageFromJson(jsonData.JsonData)
                        If sto IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetSystemsStorageByURI - returned Redfish Systems Storage"
                            res.Storage = sto
                            res.URI = StorageURI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetSystemsStorageByURI - returned Nothing"
                            res.URI = StorageURI
                        End If
                    Else
                        res.Status = False
                        res.StatusText = "redfishGetSystemsStorageByURI Failed - " & jsonData.StatusText
                        res.URI = StorageURI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetSystemsStorageByURI - No Json data returned"
                    res.URI = StorageURI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetSystemsStorageByURI - StorageURI is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishGetSystemsStorageByURI " & ex.Message.ToString
            res.URI = StorageURI
            Return res
        Finally
            sto = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Parses a drive resource, for example "/redfish/v1/Systems/1/Storage/1/Drives/0", into Drive
    ''' through getDriveFromJson.
    ''' </summary>
    Public Function redfishGetSystemsStorageDriveByURI(StorageDriveURI As String) As RedfishSystemsStorageDriveResult
        Dim res As New RedfishSystemsStorageDriveResult
        Dim drive As Drive
        Try
            If Not String.IsNullOrEmpty(StorageDriveURI) Then
                Dim jsonData As RedFishData = getRedfishJsonData(StorageDriveURI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        drive = getDriveFromJson(jsonData.JsonData)
                        If drive IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetSystemsStorageDriveByURI - returned Redfish Systems Storage Drive"
                            res.Drive = drive
                            res.URI = StorageDriveURI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetSystemsStorageDriveByURI - returned Nothing"
                            res.URI = StorageDriveURI
                        End If
                    Else
                        res.Status = False
                        res.StatusText = "redfishGetSystemsStorageDriveByURI Failed - " & jsonData.StatusText
                        res.URI = StorageDriveURI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetSystemsStorageDriveByURI - No Json data returned"
                    res.URI = StorageDriveURI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetSystemsStorageDriveByURI - StorageDriveURI is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishGetSystemsStorageDriveByURI " & ex.Message.ToString
            res.URI = StorageDriveURI
            Return res
        Finally
            drive = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Parses a memory resource such as "/redfish/v1/Systems/1/Memory/1" into Memory through
    ''' getMemoryFromJson.
    ''' </summary>
    Public Function redfishGetSystemsMemoryInstanceByURI(MemoryInstanceURI As String) As RedfishSystemsMemoryInstanceResult
        Dim res As New RedfishSystemsMemoryInstanceResult
        Dim memory As Memory
        Try
            If Not String.IsNullOrEmpty(MemoryInstanceURI) Then
                Dim jsonData As RedFishData = getRedfishJsonData(MemoryInstanceURI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        memory = getMemoryFromJson(jsonData.JsonData)
                        If memory IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetSystemsMemoryInstanceByURI - returned Redfish Systems Memory Instance"
                            res.MemoryInstance = memory
                            res.URI = MemoryInstanceURI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetSystemsMemoryInstanceByURI - returned Nothing"
                            res.URI = MemoryInstanceURI
                        End If
                    Else
                        res.Status = False
                        ' Only this method puts ResponseCode into its failure text alongside the
                        ' fetch's StatusText.
                        res.StatusText = "redfishGetSystemsMemoryInstanceByURI Failed - Response Code: " & jsonData.ResponseCode & " StatusText: " & jsonData.StatusText
                        res.URI = MemoryInstanceURI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetSystemsMemoryInstanceByURI - No Json data returned"
                    res.URI = MemoryInstanceURI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetSystemsMemoryInstanceByURI - MemoryInstanceURI is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishGetSystemsMemoryInstanceByURI " & ex.Message.ToString
            res.URI = MemoryInstanceURI
            Return res
        Finally
            memory = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function
#End Region

#Region "get by URI"
    ''' <summary>
    ''' Parses any path as a RedfishCollection. Its members still have to be fetched one at a time.
    ''' </summary>
    Public Function redfishGetCollectionByURI(URI As String) As RedfishCollectionResult
        Dim res As New RedfishCollectionResult
        Dim RedCol As RedfishCollection
        Try
            If Not String.IsNullOrEmpty(URI) Then
                Dim jsonData As RedFishData = getRedfishJsonData(URI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        ' getCollectionFromJson prints malformed JSON in red and returns Nothing,
                        ' which gives the "returned Nothing" branch.
                        RedCol = getCollectionFromJson(jsonData.JsonData)
                        If RedCol IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetCollectionByURI - returned Redfish Collection"
                            res.RedfishCollection = RedCol
                            res.URI = URI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetCollectionByURI - returned Nothing"
                            res.URI = URI
                        End If
                    Else
                        res.Status = False
                        res.StatusText = "redfishGetCollectionByURI Failed - " & jsonData.StatusText
                        res.URI = URI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetCollectionByURI - No Json data returned"
                    res.URI = URI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetCollectionByURI - URI is nothing"
            End If
            Return res
        Catch ex As Exception
            res.Status = False
            res.StatusText = "Error in redfishGetCollectionByURI " & ex.Message.ToString
            res.URI = URI
            Return res
        Finally
            RedCol = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Parses a power distribution resource via getPowerDistributionFromJson and stores it in
    ''' PowerDistribution.
    ''' </summary>
    Public Function redfishGetPowerDistributionByURI(URI As String) As RedfishPowerDistributionResult
        Dim res As New RedfishPowerDistributionResult
        Dim RedPD As PowerDistribution
        Try
            If Not String.IsNullOrEmpty(URI) Then
                Dim jsonData As RedFishData = getRedfishJsonData(URI)
                If jsonData IsNot Nothing Then

                    If jsonData.Status = True Then
                        RedPD = getPowerDistributionFromJson(jsonData.JsonData)
                        If RedPD IsNot Nothing Then
                            res.Status = True
                            res.StatusText = "redfishGetPowerDistributionByURI - returned Redfish PowerDistribution"
                            res.PowerDistribution = RedPD
                            res.URI = URI
                        Else
                            res.Status = False
                            res.StatusText = "redfishGetPowerDistributionByURI - returned Nothing"
                            res.URI = URI
                        End If
                    Else
                        res.Status = False
                        res.StatusText = "redfishGetPowerDistributionByURI Failed - " & jsonData.StatusText
                        res.URI = URI
                    End If
                Else
                    res.Status = False
                    res.StatusText = "redfishGetPowerDistributionByURI - No Json data returned"
                    res.URI = URI
                End If

            Else
                res.Status = False
                res.StatusText = "Error in redfishGetPowerDistributionByURI - URI is nothing"
            End If
            Return res
        Catch ex As Exception
            ' This is the only *ByURI method that prints exceptions, and it does so only while the
            ' shared ApplicationDebug flag is set.
            If ApplicationDebug Then
                Console.WriteLine("Error in redfishGetPowerDistributionByURI: " & ex.Message.ToString)
            End If


            res.Status = False
            res.StatusText = "Error in redfishGetPowerDistributionByURI " & ex.Message.ToString
            res.URI = URI
            Return res
        Finally
            RedPD = Nothing
            res = Nothing
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Credentials are read on every request, so a change applies from the next call on.
    ''' </summary>
    Public Property Username As String
        Get
            Return _Username
        End Get
        Set(value As String)
            _Username = value
        End Set
    End Property

    Public Property Password As String
        Get
            Return _Password
        End Get
        Set(value As String)
            _Password = value
        End Set
    End Property
    ''' <summary>
    ''' The value is used verbatim in every URL, with no trimming or validation. It must not carry a
    ''' scheme, since _Protocol already supplies one.
    ''' </summary>
    Public Property Host As String
        Get
            Return _Host
        End Get
        Set(value As String)
            _Host = value
        End Set
    End Property

    ''' <summary>
    ''' Read as whole seconds through TimeSpan(0, 0, n), which normalizes larger values. For
    ''' example, 90 becomes 00:01:30.
    ''' </summary>
    Public Property Timeout As Integer
        Get
            Return _Timeout
        End Get
        Set(value As Integer)
            _Timeout = value
        End Set
    End Property
    Public Property UseSessionAuth As Boolean
        Get
            Return _UseSessionAuth
        End Get
        Set(value As Boolean)
            _UseSessionAuth = value
        End Set
    End Property
    ''' <summary>
    ''' Writes the Shared ApplicationDebug flag, so it changes debug output for every instance, not
    ''' just this one.
    ''' </summary>
    Public Property DebugRedfish As Boolean
        Get
            Return ApplicationDebug
        End Get
        Set(value As Boolean)
            ApplicationDebug = value
        End Set
    End Property

    ''' <summary>
    ''' No credentials are set, so getRedfishJsonData sends requests without basic auth, and the
    ''' timeout stays at the field's 10 seconds. Hostname is placed between scheme and path, so a
    ''' "name:port" form carries through into the URL.
    ''' </summary>
    Public Sub New(ByVal Hostname As String, Optional prot As HTTPProtocol = HTTPProtocol.https)
        Try
            ' Stored as given, for example "bmc01" or "bmc01:8443".
            _Host = Hostname
            ' Only the scheme is chosen here. Credentials stay Nothing until the Username and
            ' Password properties are set.
            Select Case prot
                Case HTTPProtocol.http
                    _Protocol = "http://"
                Case HTTPProtocol.https
                    _Protocol = "https://"
            End Select
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The timeout default of 5 overrides the field's 10. debugstate writes the Shared flag, which
    ''' affects all existing instances.
    ''' </summary>
    Public Sub New(ByVal Hostname As String, Username As String, Password As String, Optional prot As HTTPProtocol = HTTPProtocol.https, Optional timeout As Integer = 5, Optional debugstate As Boolean = False)
        Try
            _Host = Hostname
            _Username = Username
            _Password = Password
            ApplicationDebug = debugstate
            ' Stored as seconds. For example, 30 makes every later request use a TimeSpan of
            ' 00:00:30.
            _Timeout = timeout
            Select Case prot
                Case HTTPProtocol.http
                    _Protocol = "http://"
                Case HTTPProtocol.https
                    _Protocol = "https://"
            End Select

        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Creates a session by POSTing a JSON body with username and password to RedfishSessionURI.
    ''' The same credentials also go in a basic-auth header. When the exchange completes, the result
    ''' is stored in _RedfishSession before it is returned. Exceptions return Nothing.
    ''' </summary>
    Public Function getRedfishSession(Root As ServiceRoot) As RedfishApiSession
        Dim StringURI As String = ""

        ' A new RedfishApiSession is made for each call, and _RedfishSession is replaced only
        ' after a completed exchange.
        Dim result As New RedfishApiSession
        Try
            ' The assignment below is process-wide. It replaces, rather than adds to, the protocol
            ' set any other code in the process configured, and it is repeated on every request.
            StringURI = _Protocol & _Host & RedfishSessionURI

            'Ensure TLS1.2 is allowed
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

            If ApplicationDebug Then
                Console.WriteLine("Calling getRedfishSession: " & StringURI)
            End If

            Dim options As New RestClientOptions(StringURI)
            ' Whole seconds only. For example, 5 gives 00:00:05.
            options.Timeout = New TimeSpan(0, 0, _Timeout)
            ' The callback accepts the server only when certificate validation reported no errors.
            options.RemoteCertificateValidationCallback = AddressOf CheckRemoteserverCertificate
            ' Unlike getRedfishJsonData, basic auth is attached here without checking that a
            ' username is set.
            Dim authenticator As New HttpBasicAuthenticator(_Username, _Password)
            options.Authenticator = authenticator
            Dim client As New RestClient(options)
            Dim request As New RestRequest
            request.Method = Method.Post
            request.AddHeader("Accept", "application/json")
            ' Building the body with JObject escapes special characters in the values, so a quote
            ' inside a password is written as an escaped quote and the body stays valid JSON.
            Dim jrequest As New Newtonsoft.Json.Linq.JObject
            jrequest.Add("username", _Username)
            jrequest.Add("password", _Password)
            request.AddParameter("application/json", jrequest.ToString, ParameterType.RequestBody, True)
            Dim resp As Task(Of RestResponse) = client.ExecuteAsync(request)
            ' Wait blocks the calling thread until the request finishes. A failure surfaces as an
            ' AggregateException, which the catch turns into Nothing.
            resp.Wait()

            Dim response = resp.Result
            If Not response Is Nothing Then
                ' Completed means a response arrived, whatever its HTTP status. A rejected login
                ' therefore still produces a session object, with the X-Auth-Token header empty or
                ' absent. XAuthToken is what tells success apart.
                If response.ResponseStatus = ResponseStatus.Completed Then
                    result.XAuthToken = response.GetHeaderValue("X-Auth-Token")
                    result.Server = response.GetHeaderValue("Server")
                    ' Location is kept for deleteRedfishSession, which appends it to protocol and
                    ' host.
                    result.Location = response.GetHeaderValue("Location")
                    ' Only this Completed path updates _RedfishSession. A failed or throwing call
                    ' leaves any earlier session there unchanged.
                    _RedfishSession = result
                    Return result
                End If
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            result = Nothing
            StringURI = Nothing
        End Try
        ' Reached when the response is Nothing or its ResponseStatus is something other than
        ' Completed, such as TimedOut or Error.
        Return Nothing
    End Function

    ''' <summary>
    ''' Ends a session with a DELETE to the session's Location. Location must be a host-relative
    ''' path such as "/redfish/v1/SessionService/Sessions/1", because it is appended to protocol and
    ''' host. A Nothing session throws and returns False. True means only that the request
    ''' completed, not that the server accepted the deletion.
    ''' </summary>
    Public Function deleteRedfishSession(Session As RedfishApiSession) As Boolean
        Dim StringURI As String = ""

        Dim result As New RedfishApiSession
        Try
            StringURI = _Protocol & _Host & Session.Location

            'Ensure TLS1.2 is allowed
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

            If ApplicationDebug Then
                Console.WriteLine("Calling deleteRedfishSession: " & StringURI)
            End If

            Dim options As New RestClientOptions(StringURI)
            options.Timeout = New TimeSpan(0, 0, _Timeout)
            options.RemoteCertificateValidationCallback = AddressOf CheckRemoteserverCertificate
            ' The DELETE carries basic auth built from the current credentials, not the session's
            ' X-Auth-Token.
            Dim authenticator As New HttpBasicAuthenticator(_Username, _Password)
            options.Authenticator = authenticator
            Dim client As New RestClient(options)
            Dim request As New RestRequest
            request.Method = Method.Delete
            request.AddHeader("Accept", "application/json")
            Dim resp As Task(Of RestResponse) = client.ExecuteAsync(request)
            resp.Wait()

            Dim response = resp.Result
            If Not response Is Nothing Then
                ' Completed covers every HTTP status, so a 401 or 404 reply, such as for a session
                ' that is already gone, also returns True.
                If response.ResponseStatus = ResponseStatus.Completed Then
                    Return True
                Else
                    ' ResponseStatus values such as TimedOut, Error or Aborted give False.
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        Finally
            StringURI = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Performs one GET for a host-relative path and wraps the outcome in RedFishData. On HTTP 200
    ''' it returns Status True with the body, code and full URL. Otherwise it returns Status False
    ''' with the code, URL and a composed StatusText, and it also returns Status False with the
    ''' exception text when the request throws. Every fetch in this class goes through it, only
    ''' redfishDiscoverServiceRoot passes auth False, and no caller in this class passes
    ''' AuthAccessToken.
    ''' </summary>
    Public Function getRedfishJsonData(URI As String, Optional auth As Boolean = True, Optional AuthAccessToken As String = "") As RedfishApiStandardClasses.RedFishData
        Dim StringURI As String = _Protocol & _Host & URI
        ' A new result object is made for each call, so results from separate fetches share no
        ' state.
        Dim result As New RedfishApiStandardClasses.RedFishData
        ' The TLS assignment below is process-wide and replaces, rather than adds to, the protocol
        ' set other code in the process configured.
        Try
            'Ensure TLS1.2 is allowed
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
            If ApplicationDebug Then
                Console.WriteLine("Calling getRedfishJsonData: " & StringURI)
            End If
            Dim options As New RestClientOptions(StringURI)
            ' Read at call time, so a change to Timeout takes effect on the next fetch.
            options.Timeout = New TimeSpan(0, 0, _Timeout)
            ' The same callback is used by every request in this class, including the session POST
            ' and DELETE.
            options.RemoteCertificateValidationCallback = AddressOf CheckRemoteserverCertificate
            ' Redirects are followed only for these GETs. The session POST and DELETE do not set
            ' this option.
            options.FollowRedirects = True

            ' Basic auth is attached only when auth is True and a username is set. Otherwise the
            ' request goes out without credentials.
            If auth Then
                ' An empty username means the GET goes out without an Authorization header even
                ' when auth is True, and a password on its own is never sent.
                If Not String.IsNullOrEmpty(_Username) Then
                    Dim authenticator As New HttpBasicAuthenticator(_Username, _Password)
                    options.Authenticator = authenticator

                End If

            End If
            Dim client As New RestClient(options)
            Dim request As New RestRequest
            request.Method = Method.Get
            request.AddHeader("Accept", "application/json")
            ' The token header is added only when a non-empty value is passed in. Nothing in this
            ' method fills it from _RedfishSession.
            If Not String.IsNullOrEmpty(AuthAccessToken) Then
                ' For example, passing a session's XAuthToken sends it as X-Auth-Token alongside
                ' any basic auth set above, so both headers can reach the server in one request.
                request.AddHeader("X-Auth-Token", AuthAccessToken)
            End If

            Dim resp As Task(Of RestResponse) = client.ExecuteAsync(request)
            resp.Wait()

            Dim response = resp.Result
            ' Any status other than 200 lands in the failure branch, including 201 and 204. A
            ' Nothing response would throw here and be handled by the catch.
            If response.StatusCode = Net.HttpStatusCode.OK Then
                ' An empty 200 body gives an empty JsonData, which the *FromJson parsers then turn
                ' into Nothing.
                Dim Json As String = response.Content
                ' Set on this path to the 200 status, so ResponseCode and Status agree.
                result.ResponseCode = response.StatusCode
                result.JsonData = Json
                ' With debug on, every response header and the full body are written to the
                ' console.
                If ApplicationDebug Then
                    For Each header As Parameter In response.Headers
                        Console.WriteLine("Header: " & header.Name & " : " & header.Value.ToString)
                    Next
                    Console.WriteLine("")
                    Console.WriteLine(response.Content)
                    Console.WriteLine("")
                End If

                ' Uri holds the full URL, whereas the *ByURI results store only the path.
                result.Uri = StringURI
                result.Status = True
                Return result
            Else


                ' When no HTTP response arrives, such as on a timeout or a refused connection,
                ' RestSharp reports StatusCode 0, and that value is stored here.
                result.ResponseCode = response.StatusCode

                ' The red diagnostic block is printed whenever RestSharp attached an
                ' ErrorException, regardless of ApplicationDebug.
                If Not response.ErrorException Is Nothing Then

                    Console.ForegroundColor = ConsoleColor.Red
                    Console.WriteLine("")
                    Console.WriteLine(" Response Status " & response.ResponseStatus.ToString)
                    Console.WriteLine(" Response Code " & response.StatusCode.ToString)
                    Console.WriteLine(" Response Description " & response.StatusDescription)
                    Console.WriteLine(" Error URL: " & StringURI)
                    ' Printed in whole seconds, the same number that was turned into the request's
                    ' TimeSpan.
                    Console.WriteLine(" Timeout : " & _Timeout)
                    If Not response.ErrorMessage Is Nothing Then
                        Console.WriteLine(" Error Message: " & response.ErrorMessage)
                    Else
                        Console.WriteLine(" Error Message:")
                    End If
                    Console.WriteLine("")
                    Console.ResetColor()

                End If


                ' Uri is set on the failure path as well, so callers such as
                ' redfishDiscoverServiceRoot can name the URL that failed.
                result.Uri = StringURI
                ' ResponseStatus is an enum, so its ToString is never Nothing. The branch is
                ' therefore chosen only by whether ErrorMessage and StatusDescription are present.
                ' And evaluates every operand, which is harmless here because each operand is only
                ' an Is Nothing test.
                If Not response.ResponseStatus.ToString Is Nothing And Not response.ErrorMessage Is Nothing And Not response.StatusDescription Is Nothing Then
                    ' For example, ResponseStatus Completed, StatusDescription "Not Found" and
                    ' ErrorMessage "x" give "Error Message: Completed Not Found : x".
                    result.StatusText = "Error Message: " & response.ResponseStatus.ToString & " " & response.StatusDescription & " : " & response.ErrorMessage.ToString
                ElseIf Not response.ResponseStatus.ToString Is Nothing And Not response.ErrorMessage Is Nothing Then
                    ' ErrorMessage without StatusDescription: the text is the status name, a space
                    ' and the message, for example "Error Message: TimedOut x".
                    result.StatusText = "Error Message: " & response.ResponseStatus.ToString & " " & response.ErrorMessage
                ElseIf Not response.ResponseStatus.ToString Is Nothing And Not response.StatusDescription Is Nothing Then
                    ' StatusDescription without ErrorMessage, for example "Error Message:
                    ' Completed Not Found".
                    result.StatusText = "Error Message: " & response.ResponseStatus.ToString & " " & response.StatusDescription
                Else
                    ' With neither text present, only the status name remains, for example "Error
                    ' Message: Error".
                    result.StatusText = "Error Message: " & response.ResponseStatus.ToString
                End If

                result.Status = False
                Return result
            End If

        Catch ex As Exception
            ' Printed in the default colour and regardless of ApplicationDebug.
            Console.WriteLine("getRedfishData Error root : " & ex.Message.ToString)
            ' ResponseCode and Uri are not assigned on this path and keep whatever defaults
            ' RedFishData gives them, so callers that show them get no URL for the failure.
            result.Status = False
            ' The AggregateException from Wait has a generic message. InnerException.ToString adds
            ' the underlying cause and its stack trace.
            If ex.InnerException IsNot Nothing Then
                result.StatusText = "getRedfishData Error root : " & ex.Message.ToString & " : " & ex.InnerException.ToString
                Return result
            Else
                result.StatusText = "getRedfishData Error root : " & ex.Message.ToString
                Return result
            End If


        Finally
            StringURI = Nothing
            result = Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Its signature matches RemoteCertificateValidationCallback. It returns True only for
    ''' SslPolicyErrors.None. An untrusted, expired or name-mismatched certificate fails the
    ''' handshake, and the failure comes back in StatusText. A controller's self-signed certificate
    ''' has to chain to a certificate the machine trusts before any https request succeeds. The
    ''' callback plays no part for http.
    ''' </summary>
    Public Function CheckRemoteserverCertificate(ender As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        Try
            ' Comparing the whole flags value with None means any single problem, for example
            ' RemoteCertificateNameMismatch alone, rejects the connection.
            Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
        Catch ex As Exception

        End Try

    End Function
#End Region

End Class
