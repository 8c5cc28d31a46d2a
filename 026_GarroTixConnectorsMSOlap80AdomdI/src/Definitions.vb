
Public Enum TableAxisIndexEnum
    AxisIndexUndefined = -1
    ''' <summary>
    ''' Column 0 and row 1 equal the MDX axis ordinals COLUMNS and ROWS.
    ''' </summary>
    AxisIndexColumn = 0
    AxisIndexRow = 1
    AxisIndexFilter = 2
End Enum

Public Enum TableDrillTypeEnum
    ''' <summary>
    ''' Being 0, this is the default of an unset field.
    ''' </summary>
    TableDrillNone
    TableDrillDownMember
    TableDrillDownLevel
    TableDrillDownSet
    TableDrillUpMember
    TableDrillUpSet
End Enum
