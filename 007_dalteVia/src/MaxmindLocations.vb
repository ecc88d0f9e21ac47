Imports MongoDB.Bson

''' <summary>
''' Filled either from the web service JSON or from the two database documents, so which fields are
''' set depends on the path taken.
''' </summary>
Public Class IPStackLocation
    ''' <summary>
    ''' None of the fields has an initializer, so each string stays Nothing until its setter runs.
    ''' Code that reads an IPStackLocation must allow for Nothing in any field that the chosen
    ''' filling path did not assign.
    ''' </summary>
    Private _ip As String
    Private _type As String
    Private _continent_code As String
    Private _continent_name As String
    Private _country_name As String
    Private _country_code As String
    Private _region_code As String
    Private _region_name As String
    Private _city As String
    Private _zip As String
    ''' <summary>
    ''' Kept as text. The database path copies the block's string as is, and the JSON path converts
    ''' the number to a string.
    ''' </summary>
    Private _latitude As String
    ''' <summary>
    ''' _longitude has the same text form as _latitude. Neither field is parsed here, so an empty or
    ''' malformed coordinate is stored exactly as given, and any numeric use needs its own
    ''' conversion.
    ''' </summary>
    Private _longitude As String


    ''' <summary>
    ''' These properties have no access modifier, which makes them Public in a VB class. Each getter
    ''' returns its backing field and each setter overwrites it with no check or trimming, so
    ''' callers and serializers see exactly the value last assigned.
    ''' </summary>
    Property ip As String
        Get
            Return _ip
        End Get
        Set(value As String)
            _ip = value
        End Set
    End Property

    Property type As String
        Get
            Return _type
        End Get
        Set(value As String)
            _type = value
        End Set
    End Property

    Property continent_code As String
        Get
            Return _continent_code
        End Get
        Set(value As String)
            _continent_code = value
        End Set
    End Property

    Property continent_name As String
        Get
            Return _continent_name
        End Get
        Set(value As String)
            _continent_name = value
        End Set
    End Property

    Property country_name As String
        Get
            Return _country_name
        End Get
        Set(value As String)
            _country_name = value
        End Set
    End Property
    ''' <summary>
    ''' country_code takes any string. Nothing here checks its length or case, so its form depends
    ''' on whichever path set it.
    ''' </summary>
    Property country_code As String
        Get
            Return _country_code
        End Get
        Set(value As String)
            _country_code = value
        End Set
    End Property

    Property region_code As String
        Get
            Return _region_code
        End Get
        Set(value As String)
            _region_code = value
        End Set
    End Property

    Property region_name As String
        Get
            Return _region_name
        End Get
        Set(value As String)
            _region_name = value
        End Set
    End Property

    Property city As String
        Get
            Return _city
        End Get
        Set(value As String)
            _city = value
        End Set
    End Property

    Property zip As String
        Get
            Return _zip
        End Get
        Set(value As String)
            _zip = value
        End Set
    End Property

    ''' <summary>
    ''' Because latitude is a String, sorting or comparing these values compares text, not numbers.
    ''' For example, "10.5" sorts before "9.2".
    ''' </summary>
    Property latitude As String
        Get
            Return _latitude
        End Get
        Set(value As String)
            _latitude = value
        End Set
    End Property

    Property longitude As String
        Get
            Return _longitude
        End Get
        Set(value As String)
            _longitude = value
        End Set
    End Property
End Class
''' <summary>
''' One document per address range in the "MaxmindIPBlockLocations" collection. IPStart and IPStop
''' are numeric bounds compared with the converted address.
''' </summary>
Public Class MaxmindIPBlockLocations

    ''' <summary>
    ''' The driver maps a property named Id to _id. Declaring it as Object accepts whatever type the
    ''' stored _id has.
    ''' </summary>
    Private _Id As Object
    ''' <summary>
    ''' Long rather than Integer, so addresses above 2147483647 in the 32-bit range still fit.
    ''' </summary>
    Private _IPStart As Long
    ''' <summary>
    ''' _IPStop is a Long like _IPStart, so both bounds cover the same range. Its default is 0 when
    ''' the stored document has no such element.
    ''' </summary>
    Private _IPStop As Long
    ''' <summary>
    ''' _Network is held as text only. Nothing in this class derives IPStart or IPStop from it or
    ''' checks it against them.
    ''' </summary>
    Private _Network As String
    ''' <summary>
    ''' _GeoNameID is a Long, and a missing element leaves it at 0. Together with the rule that 0
    ''' skips the city lookup, a block without a geoname yields no city data.
    ''' </summary>
    Private _GeoNameID As Long
    ''' <summary>
    ''' Both country geoname ids are stored but never compared with anything in this class. When
    ''' absent they default to 0.
    ''' </summary>
    Private _registered_country_geoname_id As Long
    Private _represented_country_geoname_id As Long
    ''' <summary>
    ''' The two flags default to False. A document that lacks either element therefore reads as not
    ''' an anonymous proxy and not a satellite provider.
    ''' </summary>
    Private _is_anonymous_proxy As Boolean
    Private _is_satellite_provider As Boolean
    Private _postal_code As String
    ''' <summary>
    ''' _latitude is a string here as well, so it can be copied straight into
    ''' IPStackLocation.latitude without conversion.
    ''' </summary>
    Private _latitude As String
    Private _longitude As String
    ''' <summary>
    ''' _accuracy_radius is an Integer that defaults to 0. A 0 can mean either a stored zero or a
    ''' missing element, and nothing here tells them apart.
    ''' </summary>
    Private _accuracy_radius As Integer

    ''' <summary>
    ''' Id is marked Public explicitly, while the other properties are Public by default. Both forms
    ''' give the same access.
    ''' </summary>
    Public Property Id As Object
        Get
            Return _Id
        End Get
        Set(value As Object)
            _Id = value
        End Set
    End Property

    ''' <summary>
    ''' The setters for IPStart and IPStop accept any pair of Long values and do not enforce IPStart
    ''' &lt;= IPStop. Under the ascending IPStop search, blocks 0–99 and 100–199 with address 150
    ''' skip the first block (99 &lt; 150) and take the second.
    ''' </summary>
    Property IPStart As Long
        Get
            Return _IPStart
        End Get
        Set(value As Long)
            _IPStart = value
        End Set
    End Property

    ''' <summary>
    ''' Inclusive upper bound. The lookup filters on IPStop &gt;= address and sorts ascending on it.
    ''' </summary>
    Property IPStop As Long
        Get
            Return _IPStop
        End Get
        Set(value As Long)
            _IPStop = value
        End Set
    End Property
    ''' <summary>
    ''' Network is a pass-through string, kept alongside the numeric bounds.
    ''' </summary>
    Property Network As String
        Get
            Return _Network
        End Get
        Set(value As String)
            _Network = value
        End Set
    End Property
    ''' <summary>
    ''' Key into MaxmindIPCity.geoname_id. A value of 0 skips the city lookup.
    ''' </summary>
    Property GeoNameID As Long
        Get
            Return _GeoNameID
        End Get
        Set(value As Long)
            _GeoNameID = value
        End Set
    End Property

    ''' <summary>
    ''' These Long properties store the ids as given. No lookup on them happens in this class.
    ''' </summary>
    Property registered_country_geoname_id As Long
        Get
            Return _registered_country_geoname_id
        End Get
        Set(value As Long)
            _registered_country_geoname_id = value
        End Set
    End Property

    Property represented_country_geoname_id As Long
        Get
            Return _represented_country_geoname_id
        End Get
        Set(value As Long)
            _represented_country_geoname_id = value
        End Set
    End Property

    Property is_anonymous_proxy As Boolean
        Get
            Return _is_anonymous_proxy
        End Get
        Set(value As Boolean)
            _is_anonymous_proxy = value
        End Set
    End Property

    Property is_satellite_provider As Boolean
        Get
            Return _is_satellite_provider
        End Get
        Set(value As Boolean)
            _is_satellite_provider = value
        End Set
    End Property

    ''' <summary>
    ''' postal_code stays Nothing when the stored document lacks it.
    ''' </summary>
    Property postal_code As String
        Get
            Return _postal_code
        End Get
        Set(value As String)
            _postal_code = value
        End Set
    End Property

    Property latitude As String
        Get
            Return _latitude
        End Get
        Set(value As String)
            _latitude = value
        End Set
    End Property

    Property longitude As String
        Get
            Return _longitude
        End Get
        Set(value As String)
            _longitude = value
        End Set
    End Property

    ''' <summary>
    ''' accuracy_radius is stored as given, with no range check, so negative values are accepted.
    ''' </summary>
    Property accuracy_radius As Integer
        Get
            Return _accuracy_radius
        End Get
        Set(value As Integer)
            _accuracy_radius = value
        End Set
    End Property
End Class
''' <summary>
''' One document per geoname in the "MaxmindIPCity" collection. Only city_name, country_iso_code,
''' country_name, continent_name and continent_code are copied into IPStackLocation.
''' </summary>
Public Class MaxmindIPCity
    ''' <summary>
    ''' Unlike the block class, this expects the stored _id to be an ObjectId.
    ''' </summary>
    Private _Id As BsonObjectId
    ''' <summary>
    ''' _geoname_id is a Long, the same type as the block's GeoNameID, so the two can be matched as
    ''' numbers without conversion.
    ''' </summary>
    Private _geoname_id As Long
    ''' <summary>
    ''' _locale_code is kept but not among the fields copied into IPStackLocation.
    ''' </summary>
    Private _locale_code As String
    Private _continent_code As String
    Private _continent_name As String
    ''' <summary>
    ''' Copied into IPStackLocation.country_code.
    ''' </summary>
    Private _country_iso_code As String
    Private _country_name As String
    ''' <summary>
    ''' The subdivision codes and names, metro code and time zone are plain strings that default to
    ''' Nothing. None of them reaches IPStackLocation.
    ''' </summary>
    Private _subdivision_1_iso_code As String
    Private _subdivision_1_name As String
    Private _subdivision_2_iso_code As String
    Private _subdivision_2_name As String
    ''' <summary>
    ''' _city_name is the value copied into IPStackLocation.city. It can be Nothing for a geoname
    ''' that has no city name.
    ''' </summary>
    Private _city_name As String
    Private _metro_code As String
    Private _time_zone As String
    ''' <summary>
    ''' _is_in_european_union defaults to False, so a missing element reads the same as a stored
    ''' False.
    ''' </summary>
    Private _is_in_european_union As Boolean


    ''' <summary>
    ''' The BsonObjectId setter accepts Nothing as well as any ObjectId, because no check is made
    ''' before assignment.
    ''' </summary>
    Property Id As BsonObjectId
        Get
            Return _Id
        End Get
        Set(ByVal value As BsonObjectId)
            _Id = value
        End Set
    End Property

    ''' <summary>
    ''' Matched against the GeoNameID of the block found for the address.
    ''' </summary>
    Property geoname_id As Long
        Get
            Return _geoname_id
        End Get
        Set(value As Long)
            _geoname_id = value
        End Set
    End Property

    Property locale_code As String
        Get
            Return _locale_code
        End Get
        Set(value As String)
            _locale_code = value
        End Set
    End Property

    Property continent_code As String
        Get
            Return _continent_code
        End Get
        Set(value As String)
            _continent_code = value
        End Set
    End Property

    Property continent_name As String
        Get
            Return _continent_name
        End Get
        Set(value As String)
            _continent_name = value
        End Set
    End Property

    ''' <summary>
    ''' country_iso_code goes into country_code, while country_name goes into the field of the same
    ''' name. The two properties are therefore filled from differently named sources.
    ''' </summary>
    Property country_iso_code As String
        Get
            Return _country_iso_code
        End Get
        Set(value As String)
            _country_iso_code = value
        End Set
    End Property

    Property country_name As String
        Get
            Return _country_name
        End Get
        Set(value As String)
            _country_name = value
        End Set
    End Property

    Property subdivision_1_iso_code As String
        Get
            Return _subdivision_1_iso_code
        End Get
        Set(value As String)
            _subdivision_1_iso_code = value
        End Set
    End Property

    Property subdivision_1_name As String
        Get
            Return _subdivision_1_name
        End Get
        Set(value As String)
            _subdivision_1_name = value
        End Set
    End Property

    Property subdivision_2_iso_code As String
        Get
            Return _subdivision_2_iso_code
        End Get
        Set(value As String)
            _subdivision_2_iso_code = value
        End Set
    End Property

    Property subdivision_2_name As String
        Get
            Return _subdivision_2_name
        End Get
        Set(value As String)
            _subdivision_2_name = value
        End Set
    End Property

    ''' <summary>
    ''' city_name is a plain pass-through. Any trimming or fallback text has to happen where it is
    ''' copied.
    ''' </summary>
    Property city_name As String
        Get
            Return _city_name
        End Get
        Set(value As String)
            _city_name = value
        End Set
    End Property

    Property metro_code As String
        Get
            Return _metro_code
        End Get
        Set(value As String)
            _metro_code = value
        End Set
    End Property

    Property time_zone As String
        Get
            Return _time_zone
        End Get
        Set(value As String)
            _time_zone = value
        End Set
    End Property

    ''' <summary>
    ''' is_in_european_union is stored but not copied into IPStackLocation.
    ''' </summary>
    Property is_in_european_union As Boolean
        Get
            Return _is_in_european_union
        End Get
        Set(value As Boolean)
            _is_in_european_union = value
        End Set
    End Property
End Class
