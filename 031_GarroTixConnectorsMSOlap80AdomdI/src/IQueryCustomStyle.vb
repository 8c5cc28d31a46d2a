''' <summary>
''' Style strings of the maximum, minimum, rank and difference areas of a query table.
''' </summary>
Public Interface IQueryCustomStyle
    Property QueryMaxStyle() As String
    Property QueryMinStyle() As String
    Property QueryRankBottomStyle() As String
    Property QueryRankRightBottomStyle() As String
    Property QueryDifferenceRightStyle() As String
End Interface
