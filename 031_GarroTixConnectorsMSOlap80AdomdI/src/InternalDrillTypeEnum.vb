Public Enum InternalDrillTypeEnum
    ''' <summary>
    ''' UnKnown is -1, so the default value 0 is DrillDownCell.
    ''' </summary>
    UnKnown = -1
    DrillDownCell = 0
    ''' <summary>
    ''' Members after DrillDownCell count up implicitly from 1. Inserting one shifts every value
    ''' after it.
    ''' </summary>
    DrillDownSet
    DrillDownSetMore
    DrillDownLevel
    DrillDownLevelMore
    DrillDownLevelExtended
    DrillDownLevelExtendedMore
    DrillDownMember
    DrillDownMemberMore
    DrillDownMemberExtended
    DrillDownMemberExtendedMore
    DrillUpCell
    DrillUpLevel
    DrillUpLevelMore
    DrillUpMember
    DrillUpMemberMore
    DrillUpSet
    DrillUpSetMore
    FilterMember
    FilterFastMember
    FilterMemberMore
    IsolateMember
    IsolateFastMember
    IsolateMemberMore
    ChangeAxis
    Refresh
    AddRemoveMembers
    AddLevel
    AddDimension
    PasteSpecial
    Exception
    EmptyCellSet
    SameAsParent
    ExceptionAki
    PushToFilter
    ReplaceDimensionAndPushToFilter
    GoFirst
    GoLast
    GoNext
    GoPrevious
    PivotDrillDown
    PivotDrillUp
    PivotDrillLevel
    PivotRemove
    PivotIsolate
End Enum
