
Public Enum TableAxisIndexEnum
    AxisIndexUndefined = -1
    ''' <summary>
    ''' Column 0 and row 1 equal the MDX axis ordinals COLUMNS and ROWS.
    ''' </summary>
    AxisIndexColumn = 0
    AxisIndexRow = 1
    AxisIndexFilter = 2

    ' Names the files of this part use for the same axes.
    AxisIndexColumns = AxisIndexColumn
    Column = AxisIndexColumn
    Columns = AxisIndexColumn
    Col = AxisIndexColumn
    axColumnIndex = AxisIndexColumn
    taiColumn = AxisIndexColumn
    ColumnAxisIndex = AxisIndexColumn
    AXIS_COLUMNS = AxisIndexColumn
    AxisIndexRows = AxisIndexRow
    Row = AxisIndexRow
    Rows = AxisIndexRow
    axRowIndex = AxisIndexRow
    taiRow = AxisIndexRow
    RowAxisIndex = AxisIndexRow
    AXIS_ROWS = AxisIndexRow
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
