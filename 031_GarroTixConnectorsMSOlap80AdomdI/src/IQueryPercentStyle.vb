''' <summary>
''' Style strings of the percent-in-series and percent-in-set areas of a query table.
''' </summary>
Public Interface IQueryPercentStyle
    Property QueryPercentInSeriesBottomStyle() As String
    Property QueryPercentInSeriesRightBottomStyle() As String
    Property QueryPercentInSeriesRightStyle() As String
    Property QueryPercentInSetBottomStyle() As String
    Property QueryPercentInSetRightBottomStyle() As String
    Property QueryPercentInSetRightStyle() As String
End Interface
