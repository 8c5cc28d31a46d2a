''' <summary>
''' The table axis a static report member stands on: columns or rows.
''' </summary>
Public Enum TableAxisIndexEnum
    heMyTableAxisCols = 0
    heMyTableAxisRows = 1
    ColumnAxis = heMyTableAxisCols
    XAxis = heMyTableAxisCols
    Row = heMyTableAxisRows
End Enum
