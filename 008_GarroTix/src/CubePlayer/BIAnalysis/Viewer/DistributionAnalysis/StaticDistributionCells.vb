' Wraps one cell of a distribution grid and derives its numeric value, percentages and a header
' caption; a list type finds such cells by grid position. The stored cell object may be a static
' report cell, an ADOMD Cell or a query table cell, and Value and Caption branch on its exact
' runtime type. For the first two kinds, Caption reads member objects kept as user data in the
' grid's fixed header rows and columns. For query table cells, it reads the members the cell
' carries itself. PercentInSeries divides by the Sum of the range passed to the constructor.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
Public Class StaticDistributionCell
  ''' <summary>
  ''' Owning range whose Sum is the denominator for PercentInSeries.
  ''' </summary>
  Dim mvarRange As StaticDistributionRange
  Dim mvarRow As Integer
  Dim mvarColumn As Integer
  Dim mvarSourceGrid As C1.Win.C1FlexGrid.C1FlexGrid
  ''' <summary>
  ''' Raw cell object that Value and Caption inspect by type.
  ''' </summary>
  Dim mvarCellValue As Object

  Public Sub New(ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyRange As StaticDistributionRange, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByRef MyCellValue As Object)
    mvarSourceGrid = MySourceGrid
    mvarRange = MyRange
    mvarRow = MyRow
    mvarColumn = MyColumn
    mvarCellValue = MyCellValue
  End Sub

  Public ReadOnly Property CellValue() As Object
    Get
      Return mvarCellValue
    End Get
  End Property

  Public ReadOnly Property SourceGrid() As C1.Win.C1FlexGrid.C1FlexGrid
    Get
      Return mvarSourceGrid
    End Get
  End Property

  ''' <summary>
  ''' Type tests use exact GetType equality, so a subclass of any handled type, an unhandled type or
  ''' Nothing all yield 0.
  ''' </summary>
  Public ReadOnly Property Value() As Double
    Get
      Dim result As Double = 0
      If CellValue Is Nothing Then Return result
      Select Case True
        Case CellValue.GetType Is GetType(QueryStaticReportCell)
          Dim X As QueryStaticReportCell = CType(CellValue, QueryStaticReportCell)
          ' A static report cell flagged as null keeps the default 0 rather than converting its
          ' content.
          If Not X Is Nothing AndAlso Not X.CellIsNull Then result = X.CellValue
        Case CellValue.GetType Is GetType(Cell)
          Dim X As Cell = CType(CellValue, Cell)
          If Not X Is Nothing AndAlso Not X.Value Is Nothing Then result = X.Value
        Case CellValue.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
          Dim X As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell = CType(CellValue, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
          If Not X Is Nothing AndAlso Not X.ValueOriginal Is Nothing Then result = X.ValueOriginal
      End Select
      Return result
    End Get
  End Property

  ''' <summary>
  ''' Being the default property, cell(sum) returns Value / sum. For example, Value 25 with sum 200
  ''' gives 0.125. A zero sum returns 0 instead of dividing, so the result is never Infinity or NaN.
  ''' </summary>
  Default Public ReadOnly Property Percentage(ByVal MySum As Double) As Double
    Get
      If Not MySum = 0 AndAlso Not Value = 0 Then
        Return Value / MySum
      End If
      Return 0
    End Get
  End Property

  Public ReadOnly Property FormattedPercentage(ByVal MySum As Double) As String
    Get
      ' Uses 2 decimals, a leading zero, a plain minus sign for negatives and digit grouping, so
      ' 0.125 becomes "12.50%".
      Return FormatNumber(Percentage(MySum) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
    End Get
  End Property

  Public ReadOnly Property PercentInSeries() As Double
    Get
      ' Same zero guard as Percentage, but the denominator is the owning range's Sum, so the range
      ' must be set before this is read.
      If Not StaticRange.Sum = 0 AndAlso Not Value = 0 Then
        Return Value / StaticRange.Sum
      End If
      Return 0
    End Get
  End Property

  ''' <summary>
  ''' Formats PercentInSeries the same way FormattedPercentage does.
  ''' </summary>
  Public ReadOnly Property FormmatedPercentInSeries() As String
    Get
      Return FormatNumber(PercentInSeries * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
    End Get
  End Property

  Public ReadOnly Property FormattedValue() As String
    Get
      Return FormatNumber(Value, 2, TriState.True, TriState.False, TriState.True)
    End Get
  End Property

  ''' <summary>
  ''' Joins the captions of every non-measure member that heads this cell, with "|" between them,
  ''' for example "2004|Europe". It returns an empty string when the cell is Nothing or of an
  ''' unhandled type.
  ''' </summary>
  Public ReadOnly Property Caption() As String
    Get
      Dim result As String = ""
      If CellValue Is Nothing Then Return result
      Select Case True
        Case CellValue.GetType Is GetType(QueryStaticReportCell)
          Dim m As QueryStaticReportMember
          With SourceGrid
            ' Fixed rows are column headers, so user data at (header row, this column) holds the
            ' members above the cell.
            If .Rows.Fixed > 0 Then
              For t As Integer = 0 To .Rows.Fixed - 1
                If Not .GetUserData(t, Column) Is Nothing AndAlso .GetUserData(t, Column).GetType Is GetType(QueryStaticReportMember) Then
                  m = CType(.GetUserData(t, Column), QueryStaticReportMember)
                  ' Like the other branches, this branch appends the member's Caption.
                  If Not m.LevelUniqueName = "[Measures].[MeasuresLevel]" Then
                    ' The separator is added only when text is already present, so there is no
                    ' leading "|".
                    If Not result = "" Then result = result & "|"
                    result = result & m.MemberCaption
                  End If
                End If
              Next
            End If
            ' Fixed columns are row headers, so user data at (this row, header column) holds the
            ' members beside the cell. These follow the column-header captions.
            If .Cols.Fixed > 0 Then
              For t As Integer = 0 To .Cols.Fixed - 1
                If Not .GetUserData(Row, t) Is Nothing AndAlso .GetUserData(Row, t).GetType Is GetType(QueryStaticReportMember) Then
                  m = CType(.GetUserData(Row, t), QueryStaticReportMember)
                  If Not m.LevelUniqueName = "[Measures].[MeasuresLevel]" Then
                    If Not result = "" Then result = result & "|"
                    result = result & m.MemberCaption
                  End If
                End If
              Next
            End If
          End With
        ' Same header walk as above, for ADOMD Member objects, which expose LevelName and Caption.
        Case CellValue.GetType Is GetType(Cell)
          Dim m As Member
          With SourceGrid
            If .Rows.Fixed > 0 Then
              For t As Integer = 0 To .Rows.Fixed - 1
                If Not .GetUserData(t, Column) Is Nothing AndAlso .GetUserData(t, Column).GetType Is GetType(Member) Then
                  ' Assigned from Object without CType; this relies on late binding, and the
                  ' preceding type check guarantees it is a Member.
                  m = .GetUserData(t, Column)
                  If Not m.LevelName = "[Measures].[MeasuresLevel]" Then
                    If Not result = "" Then result = result & "|"
                    result = result & m.Caption
                  End If
                End If
              Next
            End If
            If .Cols.Fixed > 0 Then
              For t As Integer = 0 To .Cols.Fixed - 1
                If Not .GetUserData(Row, t) Is Nothing AndAlso .GetUserData(Row, t).GetType Is GetType(Member) Then
                  m = .GetUserData(Row, t)
                  If Not m.LevelName = "[Measures].[MeasuresLevel]" Then
                    If Not result = "" Then result = result & "|"
                    result = result & m.Caption
                  End If
                End If
              Next
            End If
          End With
        ' Here the members come from the cell itself rather than from the grid headers.
        Case CellValue.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
          Dim X As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell = CType(CellValue, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
          If Not X.CellMembers Is Nothing Then
            ' Any other CellMembers type ends with an empty caption.
            If Not X.CellMembers.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers) Then Return result
            Dim ParserMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers = CType(X.CellMembers, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)
            If Not ParserMembers Is Nothing AndAlso ParserMembers.Count > 0 Then
              Dim m As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember
              For Each m In ParserMembers
                If Not m.LevelName = "[Measures].[MeasuresLevel]" Then
                  If Not result = "" Then result = result & "|"
                  result = result & m.Caption
                End If
              Next
            End If
          End If
      End Select
      Return result
    End Get
  End Property

  Public ReadOnly Property StaticRange() As StaticDistributionRange
    Get
      Return mvarRange
    End Get
  End Property

  Public ReadOnly Property Row() As Integer
    Get
      Return mvarRow
    End Get
  End Property

  Public ReadOnly Property Column() As Integer
    Get
      Return mvarColumn
    End Get
  End Property


End Class

''' <summary>
''' List of cells with an extra lookup by grid coordinates.
''' </summary>
Public Class StaticDistributionCells

  Inherits List(Of StaticDistributionCell)

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Scans the list in order and returns the first cell with a matching Row and Column. Later
  ''' duplicates are never reached, and Nothing is returned when no cell matches. Each lookup costs
  ''' time proportional to Count.
  ''' </summary>
  Default Public Overloads ReadOnly Property Item(ByVal MyRow As Integer, ByVal MyCol As Integer) As StaticDistributionCell
    Get
      If Count <= 0 Then Return Nothing
      Dim t As Integer
      Dim o As StaticDistributionCell
      For t = 0 To Count - 1
        ' A single Integer argument resolves to the inherited list indexer, not to this
        ' two-argument overload.
        o = Item(t)
        If o.Row = MyRow AndAlso o.Column = MyCol Then

          Return o
        End If
      Next
      Return Nothing
    End Get
  End Property

End Class

End Namespace
