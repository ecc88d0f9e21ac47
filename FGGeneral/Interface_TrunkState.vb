''' <summary>
''' Trunk state of an interface. The two readers of the trunk column name the states differently
''' On/Trunked and Off/Access stand for the same MIB values.
''' </summary>
Public Enum Interface_TrunkState
    Undefined = 0
    [On] = 1
    Trunked = 1
    Off = 2
    Access = 2
End Enum
