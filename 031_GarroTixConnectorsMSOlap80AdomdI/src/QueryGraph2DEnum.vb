''' <summary>
''' Graph types of a style's QueryGraph2DType. The numbers are those of the chart type that the
''' graph views store there (Line is the XY plot, Gant the Gantt chart).
''' </summary>
Public Enum QueryGraph2DEnum
    Line = 0
    Bar = 1
    Pie = 2
    Area = 3
    Radar = 4
    Polar = 5
    Bubble = 6
    Candle = 7
    HiLoOpenClose = 8
    HiLo = 9
    Gant = 10
End Enum
