''' <summary>
''' How a walk asks the device. The callers spell one method in several ways (GetNext/SNMPGetNext/
''' NextOID/Walk, GetBulk/BulkWalk/snmpbulkwalk, WalkWithinSubtree/Subtree): each spelling of one
''' meaning is one value.
''' </summary>
<Serializable>
Public Enum SNMPWalkMethod
    WalkDefault = 0
    WalkWithinSubtree = 1
    Subtree = 1
    GETNEXT = 2
    SNMPGetNext = 2
    NextOID = 2
    Walk = 2
    GETBULK = 3
    BulkWalk = 3
    snmpbulkwalk = 3
    WalkEachOID = 4
End Enum
