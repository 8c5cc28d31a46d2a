' Models spreadsheet cells taken from a pivot grid for two kinds of analysis: ABC segmentation and
' value-range distribution. Each cell object keeps the grid, its row and column, and the raw cell
' object, and reads its numeric value and member caption on every access. Grid cells are
' `Microsoft.AnalysisServices.AdomdClient.Cell` objects, while tabular query results are
' `QueryTableCell` objects. ABC cells can be ordered largest value first by
' `ABCAnalysisCellComparer`, and they report their share of the sum held by their
' `ABCAnalysisMeasure`. Distribution cells are created only through
' `DistributionRange.AddRangeCell`, which links each cell back to its range so it can report its
' share of that range's `Sum`.
Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis

''' <summary>
''' One grid cell under ABC analysis, carrying its value, its caption path and three segment slots
''' that other code fills in.
''' </summary>
Public Class ABCAnalysisCell
    Implements IComparable(Of Double)

    ''' <summary>
    ''' Row and column address a cell in `mvarSourceGrid`; `Caption` reads the header user data at
    ''' this address.
    ''' </summary>
    Private mvarRow As Integer
    Private mvarColumn As Integer
    Private mvarSourceGrid As C1.Win.C1FlexGrid.C1FlexGrid
    ''' <summary>
    ''' Either an AdomdClient `Cell` or a `QueryTableCell`; any other type makes `Value` return 0
    ''' and `Caption` return "".
    ''' </summary>
    Private mvarCellValue As Object

    ''' <summary>
    ''' All three segment fields start at the enum's zero value and change only through their
    ''' property setters.
    ''' </summary>
    Private mvarSegmentType As GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum
    Private mvarExpectedSegmentType As GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum
    Private mvarFoundSegmentType As GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum

    ''' <summary>
    ''' Owning measure whose `ParentSum` is the divisor for `Percentage`; it may be Nothing, which
    ''' makes `Percentage` 0.
    ''' </summary>
    Private mvarABCAnalysisMeasure As ABCAnalysisMeasure

    ''' <summary>
    ''' Parameters passed `ByRef` are only read, so the caller's variables are never reassigned.
    ''' </summary>
    Public Sub New(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure, ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByRef MyCellValue As Object)
        mvarABCAnalysisMeasure = MyABCAnalysisMeasure

        mvarSourceGrid = MySourceGrid
        ' Side effect on the shared grid: building any cell switches filtering on for the whole
        ' grid.
        mvarSourceGrid.AllowFiltering = True
        mvarRow = MyRow
        mvarColumn = MyColumn
        mvarCellValue = MyCellValue
        ' 0 is whatever member `ABCSegmentTypeEnum` has for zero, so an untouched cell reports
        ' that segment.
        mvarSegmentType = 0
        mvarExpectedSegmentType = 0
        mvarFoundSegmentType = 0
    End Sub

    Public ReadOnly Property ABCAnalysisMeasure() As ABCAnalysisMeasure
        Get
            Return mvarABCAnalysisMeasure
        End Get
    End Property

    ''' <summary>
    ''' Share of this cell in the measure's total, as a fraction rather than a percent, for example
    ''' 25 / 200 = 0.125.
    ''' </summary>
    Public ReadOnly Property Percentage() As Double
        Get
            If ABCAnalysisMeasure Is Nothing Then
                Return 0
            End If

            ' Guards against dividing by zero; a zero cell value also yields 0 through the final
            ' branch.
            If ABCAnalysisMeasure.ParentSum = 0 Then
                Return 0
            End If

            If ABCAnalysisMeasure IsNot Nothing AndAlso ABCAnalysisMeasure.ParentSum <> 0 AndAlso Value <> 0 Then
                Return Value / ABCAnalysisMeasure.ParentSum
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Scales `Percentage` by 100 and adds "%", so 0.125 becomes "12.50%"; negatives get a leading
    ''' minus rather than parentheses.
    ''' </summary>
    Public ReadOnly Property FormattedPercentage() As String
        Get
            Return FormatNumber(Percentage * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        End Get
    End Property

    ''' <summary>
    ''' Two decimals, with a leading zero and digit grouping in the current culture, so 1234.5
    ''' becomes "1,234.50" under an English culture.
    ''' </summary>
    Public ReadOnly Property FormattedValue() As String

        Get
            Return FormatNumber(Value, 2, TriState.True, TriState.False, TriState.True)
        End Get
    End Property


    Public Property SegmentType() As GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum
        Get
            Return mvarSegmentType
        End Get
        Set(ByVal value As GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum)
            mvarSegmentType = value
        End Set
    End Property

    Public Property ExpectedSegmentType() As GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum
        Get
            Return mvarExpectedSegmentType
        End Get
        Set(ByVal value As GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum)
            mvarExpectedSegmentType = value
        End Set
    End Property

    Public Property FoundSegmentType() As GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum
        Get
            Return mvarFoundSegmentType
        End Get
        Set(ByVal value As GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum)
            mvarFoundSegmentType = value
        End Set
    End Property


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
    ''' Recomputed from `CellValue` on every read; there is no caching, so sorting and percentage
    ''' calls all repeat this conversion.
    ''' </summary>
    Public ReadOnly Property Value() As Double
        Get
            Dim oCell As Microsoft.AnalysisServices.AdomdClient.Cell
            Dim oCellTable As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell
            Dim dblResult As Double
            Dim blnTest As Boolean

            dblResult = 0


            ' Empty cells count as 0, so they sort as zero and add nothing to any sum.
            If CellValue Is Nothing Then
                Return dblResult
            End If


            ' `Select Case True` runs the first `Case` whose expression is True; type tests use
            ' `Is`, so subclasses of either cell type fall through to 0.
            blnTest = True
            Select Case blnTest
                ' A cell with a null value stays 0; any other value is converted implicitly to
                ' Double, and a non-numeric value raises a cast exception.
                Case CellValue.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)
                    oCell = CellValue
                    If Not oCell Is Nothing AndAlso Not oCell.Value Is Nothing Then
                        dblResult = oCell.Value
                    End If

                ' `QueryTableCell` cells read `ValueOriginal` rather than a display value.
                Case CellValue.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                    oCellTable = CellValue
                    If Not oCellTable Is Nothing AndAlso Not oCellTable.ValueOriginal Is Nothing Then
                        dblResult = oCellTable.ValueOriginal
                    End If
            End Select


            Return dblResult
        End Get
    End Property


    ''' <summary>
    ''' Builds a "|"-joined path of the member captions that identify the cell, leaving out members
    ''' of the measures level.
    ''' </summary>
    Public ReadOnly Property Caption() As String
        Get
            Dim strResult As String
            Dim lngRow As Integer
            Dim lngCol As Integer
            Dim oMember As Microsoft.AnalysisServices.AdomdClient.Member
            Dim oColl As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers
            Dim oCell As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell
            Dim oMemberCell As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember
            Dim blnTest As Boolean

            strResult = ""

            If CellValue Is Nothing Then
                Return strResult
            End If

            blnTest = True
            Select Case blnTest
                ' Grid cells take their members from the grid headers: first the fixed rows above
                ' this column, then the fixed columns left of this row. For example, column header
                ' "Q1" and row headers "Europe", "Adult" give "Q1|Europe|Adult".
                Case CellValue.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)

                    With SourceGrid
                        If .Rows.Fixed > 0 Then

                            For lngRow = 0 To .Rows.Fixed - 1
                                ' Only user data whose type is exactly `Member` counts; header
                                ' cells with other user data, or none, are skipped.
                                If Not .GetUserData(lngRow, Column) Is Nothing AndAlso .GetUserData(lngRow, Column).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                    oMember = .GetUserData(lngRow, Column)

                                    ' Measure members name the value itself, not its position, so
                                    ' they are left out of the path.
                                    If oMember.LevelName <> "[Measures].[MeasuresLevel]" Then
                                        If strResult <> "" Then strResult &= "|"
                                        strResult &= oMember.Caption
                                    End If
                                End If
                            Next

                        End If

                        ' `Row` here is this cell's own row, so the loop reads the row header
                        ' cells in front of it.
                        If .Cols.Fixed > 0 Then
                            For lngCol = 0 To .Cols.Fixed - 1
                                If Not .GetUserData(Row, lngCol) Is Nothing AndAlso .GetUserData(Row, lngCol).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                    oMember = .GetUserData(Row, lngCol)

                                    If oMember.LevelName <> "[Measures].[MeasuresLevel]" Then
                                        If strResult <> "" Then strResult &= "|"
                                        strResult &= oMember.Caption
                                    End If
                                End If
                            Next
                        End If
                    End With


                ' Tabular cells carry their members directly, so the grid is not consulted on this
                ' branch.
                Case CellValue.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                    oCell = CellValue

                    If oCell.CellMembers Is Nothing Then
                        Return strResult
                    End If

                    ' Any collection type other than exactly `QueryTableParserMembers` yields an
                    ' empty caption.
                    If Not oCell.CellMembers.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers) Then
                        Return strResult
                    End If

                    oColl = oCell.CellMembers
                    If Not oColl Is Nothing AndAlso oColl.Count > 0 Then
                        ' Members join in collection order, skipping the measures level as in the
                        ' grid branch.
                        For Each oMemberCell In oColl

                            If oMemberCell.LevelName <> "[Measures].[MeasuresLevel]" Then
                                If strResult <> "" Then strResult &= "|"
                                strResult &= oMemberCell.Caption
                            End If
                        Next
                    End If
            End Select

            Return strResult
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

    ''' <summary>
    ''' Lets a cell be compared against a plain number through its `Value`, for example a cell worth
    ''' 5 compared with 3 returns a positive result.
    ''' </summary>
    Public Function CompareTo(ByVal other As Double) As Integer Implements System.IComparable(Of Double).CompareTo
        Return Value.CompareTo(other)
    End Function
End Class

''' <summary>
''' Sort helper for ABC cells.
''' </summary>
Public Class ABCAnalysisCellComparer
    Implements IComparer(Of ABCAnalysisCell)

    ''' <summary>
    ''' Arguments are swapped so that `List.Sort` puts the largest `Value` first; for values 10, 40,
    ''' 25 the order becomes 40, 25, 10.
    ''' </summary>
    Public Function Compare(ByVal x As ABCAnalysisCell, ByVal y As ABCAnalysisCell) As Integer Implements System.Collections.Generic.IComparer(Of ABCAnalysisCell).Compare
        Return y.Value.CompareTo(x.Value)
    End Function
End Class

''' <summary>
''' One value band of a distribution, with its bounds, display styling, selection and found flags,
''' and the cells that fall in it.
''' </summary>
Public Class DistributionRange

    ''' <summary>
    ''' Bounds are held as Object, boxed 0.0 by default, and are passed straight to `FormatNumber`,
    ''' so they must hold something numeric.
    ''' </summary>
    Private mvarLow As Object = 0.0
    Private mvarHigh As Object = 0.0
    ''' <summary>
    ''' White until a caller assigns a colour.
    ''' </summary>
    Private mvarColor As Color = System.Drawing.Color.White
    Private mvarIsSelected As Boolean = False
    Private mvarStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
    Private mvarIsFound As Boolean = False
    ''' <summary>
    ''' Created eagerly here, and the `Cells` getter recreates the list if it is ever Nothing, so
    ''' callers never see Nothing.
    ''' </summary>
    Private mvarCells As DistributionCells = New DistributionCells()

    Public ReadOnly Property Cells() As DistributionCells
        Get
            If mvarCells Is Nothing Then
                mvarCells = New DistributionCells
            End If

            Return mvarCells
        End Get
    End Property

    ''' <summary>
    ''' Falls back to black while no `Style` is assigned; otherwise it follows the style's fore
    ''' colour.
    ''' </summary>
    Public ReadOnly Property ForeColor() As Color
        Get
            If mvarStyle Is Nothing Then
                Return Color.Black
            Else
                Return mvarStyle.ForeColor
            End If
        End Get
    End Property

    Public Property IsFound() As Boolean
        Get
            Return mvarIsFound
        End Get
        Set(ByVal value As Boolean)
            mvarIsFound = value
        End Set
    End Property

    Public Property Style() As C1.Win.C1FlexGrid.CellStyle
        Get
            Return mvarStyle
        End Get
        Set(ByVal value As C1.Win.C1FlexGrid.CellStyle)
            mvarStyle = value
        End Set
    End Property

    Public Property Low() As Object
        Get
            Return mvarLow
        End Get
        Set(ByVal Value As Object)
            mvarLow = Value
        End Set
    End Property

    Public Property High() As Object
        Get
            Return mvarHigh
        End Get
        Set(ByVal Value As Object)
            mvarHigh = Value
        End Set
    End Property


    Public Property Color() As Color
        Get
            Return mvarColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            mvarColor = value
        End Set
    End Property

    Public Property IsSelected() As Boolean
        Get
            Return mvarIsSelected
        End Get
        Set(ByVal value As Boolean)
            mvarIsSelected = value
        End Set
    End Property

    ''' <summary>
    ''' Two-decimal label of the band, for example Low 10 and High 20.5 give "10.00 - 20.50".
    ''' </summary>
    Public ReadOnly Property Caption() As String
        Get
            Return FormatNumber(mvarLow, 2, TriState.True, TriState.False, TriState.True) & " - " & FormatNumber(mvarHigh, 2, TriState.True, TriState.False, TriState.True)
        End Get
    End Property

    ''' <summary>
    ''' Four decimals instead of two, so 0.12345 shows as "0.1235".
    ''' </summary>
    Public ReadOnly Property FormatedLowValue() As String
        Get
            Return FormatNumber(mvarLow, 4, TriState.True, TriState.False, TriState.True)
        End Get
    End Property

    Public ReadOnly Property FormatedHighValue() As String
        Get
            Return FormatNumber(mvarHigh, 4, TriState.True, TriState.False, TriState.True)
        End Get
    End Property


    ''' <summary>
    ''' Adds up every cell `Value` on each read; nothing is cached, so adding cells changes the next
    ''' result at once.
    ''' </summary>
    Public ReadOnly Property Sum() As Double
        Get
            Dim lngResult As Double
            Dim oCell As DistributionCell

            lngResult = 0

            If Cells Is Nothing Then
                Return lngResult
            End If

            If Cells.Count <= 0 Then
                Return lngResult
            End If

            For Each oCell In Cells
                lngResult += oCell.Value
            Next

            Return lngResult
        End Get
    End Property

    ''' <summary>
    ''' Only way shown to fill a range: the new cell gets `Me` as its range, which `PercentInSeries`
    ''' depends on.
    ''' </summary>
    Friend Sub AddRangeCell(ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByRef MyCellValue As Object)
        Dim oCell As DistributionCell

        oCell = New DistributionCell(MySourceGrid, Me, MyRow, MyColumn, MyCellValue)

        Cells.Add(oCell)
    End Sub

End Class

''' <summary>
''' Plain list of ranges with no extra members.
''' </summary>
Public Class DistributionRanges
    Inherits List(Of DistributionRange)
End Class

''' <summary>
''' One grid cell placed in a `DistributionRange`; its value and caption are read the same way as in
''' `ABCAnalysisCell`.
''' </summary>
Public Class DistributionCell
    Private mvarRange As DistributionRange

    Private mvarRow As Integer
    Private mvarColumn As Integer
    Private mvarSourceGrid As C1.Win.C1FlexGrid.C1FlexGrid
    Private mvarCellValue As Object

    ''' <summary>
    ''' Unlike `ABCAnalysisCell`, the constructor leaves the grid's filtering setting alone.
    ''' </summary>
    Public Sub New(ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyRange As DistributionRange, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByRef MyCellValue As Object)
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
    ''' Same conversion as `ABCAnalysisCell.Value`: exact-type match on the raw cell, 0 for Nothing,
    ''' null or any other type.
    ''' </summary>
    Public ReadOnly Property Value() As Double
        Get
            Dim oCell As Microsoft.AnalysisServices.AdomdClient.Cell
            Dim oCellTable As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell
            Dim dblResult As Double
            Dim blnTest As Boolean

            dblResult = 0


            If CellValue Is Nothing Then
                Return dblResult
            End If


            blnTest = True
            Select Case blnTest
                Case CellValue.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)
                    oCell = CellValue
                    If Not oCell Is Nothing AndAlso Not oCell.Value Is Nothing Then
                        dblResult = oCell.Value
                    End If

                Case CellValue.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                    oCellTable = CellValue
                    If Not oCellTable Is Nothing AndAlso Not oCellTable.ValueOriginal Is Nothing Then
                        dblResult = oCellTable.ValueOriginal
                    End If
            End Select


            Return dblResult
        End Get
    End Property

    ''' <summary>
    ''' Share of this cell in its range's total, for example values 30, 50 and 20 give `Sum` 100, so
    ''' the cell worth 50 returns 0.5.
    ''' </summary>
    Public ReadOnly Property PercentInSeries() As Double
        Get
            ' `Range.Sum` walks every cell of the range and is evaluated up to twice here; a zero
            ' sum or zero value returns 0 instead of dividing.
            If Range.Sum <> 0 AndAlso Value <> 0 Then
                Return Value / Range.Sum
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Percent form of `PercentInSeries` with two decimals, so 0.5 becomes "50.00%".
    ''' </summary>
    Public ReadOnly Property FormmatedPercentInSeries() As String
        Get
            Return FormatNumber(PercentInSeries * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        End Get
    End Property

    ''' <summary>
    ''' Same caption rules as `ABCAnalysisCell.Caption`: grid headers for AdomdClient cells,
    ''' `CellMembers` for tabular cells, and the measures level skipped.
    ''' </summary>
    Public ReadOnly Property Caption() As String
        Get
            Dim strResult As String
            Dim lngRow As Integer
            Dim lngCol As Integer
            Dim oMember As Microsoft.AnalysisServices.AdomdClient.Member
            Dim oColl As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers
            Dim oCell As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell
            Dim oMemberCell As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember
            Dim blnTest As Boolean

            strResult = ""

            If CellValue Is Nothing Then
                Return strResult
            End If

            blnTest = True
            Select Case blnTest
                Case CellValue.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)

                    With SourceGrid
                        If .Rows.Fixed > 0 Then

                            For lngRow = 0 To .Rows.Fixed - 1
                                If Not .GetUserData(lngRow, Column) Is Nothing AndAlso .GetUserData(lngRow, Column).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                    oMember = .GetUserData(lngRow, Column)

                                    If oMember.LevelName <> "[Measures].[MeasuresLevel]" Then
                                        If strResult <> "" Then strResult &= "|"
                                        strResult &= oMember.Caption
                                    End If
                                End If
                            Next

                        End If

                        If .Cols.Fixed > 0 Then
                            For lngCol = 0 To .Cols.Fixed - 1
                                If Not .GetUserData(Row, lngCol) Is Nothing AndAlso .GetUserData(Row, lngCol).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                    oMember = .GetUserData(Row, lngCol)

                                    If oMember.LevelName <> "[Measures].[MeasuresLevel]" Then
                                        If strResult <> "" Then strResult &= "|"
                                        strResult &= oMember.Caption
                                    End If
                                End If
                            Next
                        End If
                    End With


                Case CellValue.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                    oCell = CellValue

                    If oCell.CellMembers Is Nothing Then
                        Return strResult
                    End If

                    If Not oCell.CellMembers.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers) Then
                        Return strResult
                    End If

                    oColl = oCell.CellMembers
                    If Not oColl Is Nothing AndAlso oColl.Count > 0 Then
                        For Each oMemberCell In oColl

                            If oMemberCell.LevelName <> "[Measures].[MeasuresLevel]" Then
                                If strResult <> "" Then strResult &= "|"
                                strResult &= oMemberCell.Caption
                            End If
                        Next
                    End If
            End Select

            Return strResult
        End Get
    End Property

    ''' <summary>
    ''' Back-reference set at construction; `PercentInSeries` reads the range total through it.
    ''' </summary>
    Public ReadOnly Property Range() As DistributionRange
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
''' Plain list of distribution cells; `DistributionRange.Sum` iterates it.
''' </summary>
Public Class DistributionCells
    Inherits List(Of DistributionCell)
End Class

End Namespace
