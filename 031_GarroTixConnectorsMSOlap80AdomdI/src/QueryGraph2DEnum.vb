''' <summary>
''' Graph types of a style's QueryGraph2DType. The numbers are those of the chart type that the
''' graph views store there (Line is the XY plot, Gant the Gantt chart).
''' </summary>
Public Enum QueryGraph2DEnum
    Line = 0
    Pie = 1
    Bar = 2
    Area = 3
    Polar = 4
    Radar = 5
    HiLo = 6
    HiLoOpenClose = 7
    Candle = 8
    Bubble = 9
    Gant = 10
End Enum
