Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

''' <summary>
''' The table axis of a member of the cube's result, as the numbers of TableAxisIndexEnum.
''' </summary>
Public Enum CubeTableAxisIndexEnum
    Col = TableAxisIndexEnum.AxisIndexColumn
    Row = TableAxisIndexEnum.AxisIndexRow
End Enum

''' <summary>
''' The table axis of a level's member, as the numbers of TableAxisIndexEnum.
''' </summary>
Public Enum LevelTableAxisIndexEnum
    Col = TableAxisIndexEnum.AxisIndexColumn
    Row = TableAxisIndexEnum.AxisIndexRow
End Enum

''' <summary>
''' The axis that holds a static report's measures, as its MeasureAxisPosition numbers it.
''' </summary>
Public Enum MeasureAxisPositions
    Columns = 0
    Rows = 1
End Enum
