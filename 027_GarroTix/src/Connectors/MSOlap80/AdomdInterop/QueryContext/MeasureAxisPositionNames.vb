Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    ' The names this project's files compare MeasuresAxisPosition (QueryResult) and
    ' MeasureAxisPosition (QueryStaticResult) with. Both are the index of the axis that holds the
    ' measures: 0 the columns axis, 1 the rows axis (0 also when no axis holds them, "None").

    Public Enum AxisEnum
        Columns = 0
        Rows = 1
        xlColumns = Columns
        xlRows = Rows
    End Enum

    Public Enum AxisOrientationEnum
        COLUMNS = 0
        ROWS = 1
    End Enum

    Public Enum AxisPositionEnum
        COLUMNS = 0
        ROWS = 1
        xlColumns = COLUMNS
        xlRows = ROWS
    End Enum

    Public Enum AxisPositionValue
        On_Columns = 0
        On_Rows = 1
    End Enum

    Public Enum AxisType
        ColumnAxis = 0
        RowAxis = 1
    End Enum

    Public Enum CellsetAxisId
        COLUMNS = 0
        ROWS = 1
    End Enum

    Public Enum ColumnsFlag
        ColumnPosition_COLUMN = 0
        ColumnPosition_ROW = 1
    End Enum

    ' The application's ABC view names the measures' axis by the position its members take along
    ' the other axis: RowAxisPosition when the measures run along the columns.
    Public Enum ColumnAxisPositionEnum
        RowAxisPosition = 0
        ColumnAxisPosition = 1
    End Enum

    Public Enum CrossJoinAxisEnum
        MeasureInColumn = 0
        MeasureInRow = 1
    End Enum

    Public Enum MeasuresAxisPositionEnum
        ColumnsAxis = 0
        RowsAxis = 1
    End Enum

    Public Enum MeasuresAxisPositions
        Columns = 0
        Rows = 1
    End Enum

    Public Enum MeasuresPosition
        MeasuresINCols = 0
        MeasuresInROWS = 1
    End Enum

    Public Enum PlaceOnAxis
        Columns = 0
        Rows = 1
    End Enum

    Public Enum PositionMeasuresEnum
        Column = 0
        Row = 1
    End Enum

    ''' <summary>
    ''' The axis a table-handler line names: the values of TableAxisIndexEnum.
    ''' </summary>
    Public Enum QueryAxisEnum
        AxisIndexColumn = TableAxisIndexEnum.AxisIndexColumn
        AxisIndexRow = TableAxisIndexEnum.AxisIndexRow
        AxisIndexFilter = TableAxisIndexEnum.AxisIndexFilter
    End Enum

    Public Enum QueryAxisPosition
        Columns = 0
        Rows = 1
    End Enum

    Public Enum QueryAxisPositionEnum
        None = 0
    End Enum

    Public Enum QueryDimensionAxisPositionEnum
        Columns = 0
        Rows = 1
    End Enum

    Public Enum QueryMembersRelationShipEnum
        None = 0
        Rows = 1
    End Enum

    Public Enum QueryMeasuresAxisEnum
        Columns = 0
        Rows = 1
    End Enum

    Public Enum QueryMeasuresAxisPosiotionsEnum
        Columns = 0
        Rows = 1
    End Enum

    ' A static report's measures along the top (columns) or the left (rows).
    Public Enum StaticMeasureAxisPosition
        Top = 0
        Left = 1
    End Enum

    Public Enum TableAxis
        Columns = 0
        Rows = 1
    End Enum

    Public Enum ecQueryAxis
        oAxisColumns = 0
        oAxisRows = 1
    End Enum

    Public Enum enuQueryAxis
        COLUMNS = 0
        ROWS = 1
    End Enum

    Public NotInheritable Class CONSTQueryMeasure
        Public Enum MeasureAxisPositionState
            OnColumnsAxis = 0
            OnRowsAxis = 1
        End Enum
    End Class

    Public NotInheritable Class QueryEnums
        ' Named for the grid line the measure captions lie along, as the partial display's sums
        ' (QueryTableResult.SummaryFast.vb) read them: a header row when the measures are on the columns axis
        ' (0), a header column when they are on the rows axis (1).
        Public Enum Table_Results_Measures_Position
            MeasuresOnColumns = 1
            MeasuresOnRows = 0
        End Enum
    End Class

    Public NotInheritable Class Enums
        Public Enum packAxisPosition
            leftOfAxis0 = 0
            leftOfAxis1 = 1
        End Enum
    End Class

    Partial Public Class QueryTableResult
        Public Enum MeasuresAxisPositionEnum
            Column = 0
            Rows = 1
        End Enum
    End Class

End Namespace
