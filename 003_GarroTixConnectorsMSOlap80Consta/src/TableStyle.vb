''' <summary>
''' Table cell styles list
''' </summary>
Public Enum TableStyle

  'Name
  QueryTableRowHeaderStyle = 0
  'Name
  QueryTableColumnHeaderStyle = 1
  'Name
  QueryTableExtraRowHeaderStyle = 2
  'Name
  QueryTableExtraColumnHeaderStyle = 3
  'Name
  QueryTableDataStyle = 4
  'Name
  QueryTableEmptyAreaStyle = 5

  'Name
  QuerySumsRightStyle = 6
  'Name
  QuerySumsBottomStyle = 7
  'Name
  QuerySumsRightBottomStyle = 8
  'Name
  QueryPercentInSetRightStyle = 9
  'Name
  QueryPercentInSetBottomStyle = 10
  'Name
  QueryPercentInSetRightBottomStyle = 11
  'Name
  QueryPercentInSeriesRightStyle = 12
  'Name
  QueryPercentInSeriesBottomStyle = 13
  'Name
  QueryPercentInSeriesRightBottomStyle = 14
  'Name
  QueryMaxStyle = 15
  'Name
  QueryMinStyle = 16
  'Name
  QueryAverageRightStyle = 17
  'Name
  QueryAverageBottomStyle = 18
  'Name
  QueryAverageRightBottomStyle = 19
  'Name
  QueryRankRightStyle = 20
  'Name
  QueryRankBottomStyle = 21
  'Name
  QueryRankRightBottomStyle = 22
  'Name
  QueryDifferenceRightStyle = 23
  'Name
  QueryDifferenceBottomStyle = 24
  'Name
  QueryDifferenceRightBottomStyle = 25
  'Name
  QuerySubtotalStyle = 26

  'Common properties
  'Length
  QueryTableRowHeaderLength = 27
  'Length
  QueryTableColumnHeaderLength = 28

End Enum
