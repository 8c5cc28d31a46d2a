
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
    ' Names the upper parts use for the same axes: the top side is the columns, the left side the rows.
    ColumnAxis = AxisIndexColumn
    TableColumnOlapDimension = AxisIndexColumn
    COL_INDEX = AxisIndexColumn
    TABLE_AXIS_COLUMNS = AxisIndexColumn
    TopSideQueryAxis = AxisIndexColumn
    x_Column = AxisIndexColumn
    tiColumnAxis = AxisIndexColumn
    XColumnAxis = AxisIndexColumn
    ColumnsIndex = AxisIndexColumn
    taiColumns = AxisIndexColumn
    oncolumns = AxisIndexColumn
    TableColumnAxisIndex = AxisIndexColumn
    Cols = AxisIndexColumn
    COLUMNS_INDEX = AxisIndexColumn
    taxColumn = AxisIndexColumn
    TableColumnAxis = AxisIndexColumn
    ColumnsAxis = AxisIndexColumn
    ColumnIndex = AxisIndexColumn
    ColumnAxisTable = AxisIndexColumn
    ColAxis = AxisIndexColumn
    CCCOLUMNS = AxisIndexColumn
    AxisColumns = AxisIndexColumn
    RowAxis = AxisIndexRow
    TableRowOlapDimension = AxisIndexRow
    ROW_INDEX = AxisIndexRow
    TABLE_AXIS_ROWS = AxisIndexRow
    LeftSideQueryAxis = AxisIndexRow
    y_Row = AxisIndexRow
    tiRowAxis = AxisIndexRow
    YRowAxis = AxisIndexRow
    taiRows = AxisIndexRow
    onrows = AxisIndexRow
    RowsIndex = AxisIndexRow
    TableRowAxisIndex = AxisIndexRow
    ROWS_INDEX = AxisIndexRow
    taxRow = AxisIndexRow
    RowsAxis = AxisIndexRow
    RowIndex = AxisIndexRow
    RowAxisTable = AxisIndexRow
    CCROWS = AxisIndexRow
    AxisRows = AxisIndexRow
    Filter = AxisIndexFilter
    PageAxis = AxisIndexFilter
    IndexFilter = AxisIndexFilter
    FilterIndex = AxisIndexFilter
    ' Names of the solutions code's repeat of this enum, so that one copy can serve both.
    heMyTableAxisCols = AxisIndexColumn
    XAxis = AxisIndexColumn
    heMyTableAxisRows = AxisIndexRow
    ' Names the result views' files use for the same axes.
    ColumnTableAxis = AxisIndexColumn
    cpColumnOnCube = AxisIndexColumn
    tiColumnIndex = AxisIndexColumn
    eColumn = AxisIndexColumn
    TARGET_COLUMNS_INDEX = AxisIndexColumn
    COLUMNS_Axis = AxisIndexColumn
    COLUMN_INDEX = AxisIndexColumn
    TableAxisColumn = AxisIndexColumn
    On_Columns = AxisIndexColumn
    Axis0Index = AxisIndexColumn
    RowTableAxis = AxisIndexRow
    cpRowOnCube = AxisIndexRow
    tiRowIndex = AxisIndexRow
    eRow = AxisIndexRow
    TARGET_ROWS_INDEX = AxisIndexRow
    ROWS_Axis = AxisIndexRow
    TableAxisRow = AxisIndexRow
    On_Rows = AxisIndexRow
    Axis1Index = AxisIndexRow
    Roue = AxisIndexRow
    FilterAxis = AxisIndexFilter
    VariableAxis = AxisIndexFilter
    Unknown = AxisIndexUndefined
    None = AxisIndexUndefined
    NO_AXIS = AxisIndexUndefined
    Undefined = AxisIndexUndefined
    ' The columns axis when it also holds the measures, told apart from the plain columns.
    ColumnsAndMeasures = 3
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

''' <summary>
''' The hierarchy count QueryAxisObject.GetDrillUpMemberString is given: a member on an axis of
''' more than one hierarchy is drilled up through Extract.
''' </summary>
Public Enum TableLevelEnum
    tblpDrillUpMemberMore = 2
End Enum
