Option Explicit On
Option Strict On


''' <summary>
''' None is declared first, so it is 0 and the value of any unset field of this type.
''' </summary>
Public Enum CubeAxisIndexEnum

    None

    Measures

    Filters
    Columns
    Rows

End Enum

Public Enum QueryShowLevelEnum

    DimensionCaption
    DimensionName

    LevelCaption
    LevelName

End Enum

''' <summary>
''' This is the value returned by each class's ObjectType property.
''' </summary>
Public Enum ObjectTypeEnum

    BaseObject
    BaseCollection

    QueryTableCellMembers
    CubeMeasures
    ParserParameter

    QueryTableParserMember
    QueryTableParserMembers

    TableMember
    TableMembers

    TableAxisColMember

    TableAxisCollection

    QueryTable

    QueryResult
    QueryMeasure
    QueryMeasures
    QueryMemberProperty
    QueryMemberProperties
    QueryTableCell
    AxisObject
    QueryAxisObjects
    QueryDrillDown
    QueryDrillUp
    ' The table result and graph member objects of the upper parts, which had no value here.
    TableResult = 22
    QueryGraph2DAllMember = 23
End Enum
