' Holds one query measure's distribution settings and splits its cell values into static value
' ranges that colour grid cells and 3D chart bars. PrepareDistributionRanges turns each row of
' RangeData and the matching entry of RangeColors into a StaticDistributionRange with its own grid
' style, and it has to run before either SetStyle overload has any ranges to match against. The
' grid SetStyle reads a number out of several cell types, finds the first range holding it,
' applies that range's style and records the cell in the range, while the chart overload only
' recolours a bar. Cell, Cells and IsRangeAvailable then read back the cells recorded in selected
' ranges.
Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
    ''' <summary>
    ''' Wraps a single QueryMeasure, and UniqueName, Caption and PrepareRangeStyles read straight
    ''' from it, so the measure given to the constructor must not be Nothing when they are used.
    ''' </summary>
    Public Class StaticDistributionMeasure

#Region "Private Storage Members"
        Private mvarQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
        Private mvarDescriptiveStatistics As GarroTix.Math.Statistics.DescriptiveStatistics
        Private mvarArray As System.Array
        Private mvarBalanceValueType As StaticDistributionMeasure.StaticBalanceValueTypeEnum
        Private mvarLowSegments As Integer
        Private mvarHighSegments As Integer
        ''' <summary>
        ''' Each row describes one range: the value in the first column becomes its low bound and
        ''' the value in the last column its high bound.
        ''' </summary>
        Private mvarRangeData As Double(,)
        ''' <summary>
        ''' Matched to the rows of mvarRangeData by position, so entry n colours range n and there
        ''' must be at least as many colours as rows.
        ''' </summary>
        Private mvarRangeColors As System.Drawing.Color()

        Private mvarLowColor As System.Drawing.Color
        Private mvarHighColor As System.Drawing.Color
        Private mvarReferenceColor As System.Drawing.Color

        ''' <summary>
        ''' Created on first read of StaticRanges and emptied by PrepareDistributionRanges, and
        ''' shared by every matching and lookup member below.
        ''' </summary>
        Private mvarRanges As StaticDistributionRanges
#End Region

        Public Sub New(ByRef MyQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)

            'Storage Members
            mvarQueryMeasure = MyQueryMeasure
            mvarDescriptiveStatistics = Nothing
            mvarArray = Nothing
            ' Defaults are balancing on the mean, five segments on each side, and a SteelBlue to
            ' Red colour scale with White as the reference colour.
            mvarBalanceValueType = StaticBalanceValueTypeEnum.Mean
            mvarLowSegments = 5
            mvarHighSegments = 5
            mvarRangeData = Nothing
            mvarRangeColors = Nothing
            mvarLowColor = Drawing.Color.SteelBlue
            mvarHighColor = Drawing.Color.Red
            mvarReferenceColor = Drawing.Color.White

            'Other Members Will Be Initially Empty

        End Sub


#Region "Properties"

        Public Property LowColor() As System.Drawing.Color
            Get
                Return mvarLowColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                If mvarLowColor.Equals(Value) = False Then mvarLowColor = Value
            End Set
        End Property
        Public Property HighColor() As System.Drawing.Color
            Get
                Return mvarHighColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                If mvarHighColor.Equals(Value) = False Then mvarHighColor = Value
            End Set
        End Property
        Public Property ReferenceColor() As System.Drawing.Color
            Get
                Return mvarReferenceColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                If mvarReferenceColor.Equals(Value) = False Then mvarReferenceColor = Value
            End Set
        End Property

        Public ReadOnly Property QueryMeasure() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
            Get
                Return mvarQueryMeasure
            End Get
        End Property

        Public ReadOnly Property UniqueName() As String
            Get
                Return mvarQueryMeasure.MeasureName
            End Get
        End Property

        Public ReadOnly Property Caption() As String
            Get
                Return mvarQueryMeasure.MeasureCaption
            End Get
        End Property

        ''' <summary>
        ''' The setter keeps the caller's array reference, so later changes made through that
        ''' reference are seen here.
        ''' </summary>
        Public Property Array() As System.Array
            Get
                Return mvarArray
            End Get
            Set(ByVal Value As System.Array)
                mvarArray = Value
            End Set
        End Property

        ''' <summary>
        ''' Supplies Max, which both SetStyle overloads read whenever a value falls outside every
        ''' range, so it must be set before those calls.
        ''' </summary>
        Public Property DescriptiveStatistics() As GarroTix.Math.Statistics.DescriptiveStatistics
            Get
                Return mvarDescriptiveStatistics
            End Get
            Set(ByVal Value As GarroTix.Math.Statistics.DescriptiveStatistics)
                mvarDescriptiveStatistics = Value
            End Set
        End Property

        Public Property StaticBalanceValueType() As StaticDistributionMeasure.StaticBalanceValueTypeEnum
            Get
                Return mvarBalanceValueType
            End Get
            Set(ByVal Value As StaticDistributionMeasure.StaticBalanceValueTypeEnum)
                If mvarBalanceValueType <> Value Then mvarBalanceValueType = Value
            End Set
        End Property

        Public Property LowSegments() As Integer
            Get
                Return mvarLowSegments
            End Get
            Set(ByVal Value As Integer)
                If mvarLowSegments <> Value Then mvarLowSegments = Value
            End Set
        End Property

        Public Property HighSegments() As Integer
            Get
                Return mvarHighSegments
            End Get
            Set(ByVal Value As Integer)
                If mvarHighSegments <> Value Then mvarHighSegments = Value
            End Set
        End Property

        Public Property RangeData() As Double(,)
            Get
                Return mvarRangeData
            End Get
            Set(ByVal Value As Double(,))
                mvarRangeData = Value
            End Set
        End Property

        Public Property RangeColors() As System.Drawing.Color()
            Get
                Return mvarRangeColors
            End Get
            Set(ByVal Value As System.Drawing.Color())
                mvarRangeColors = Value
            End Set
        End Property

        ''' <summary>
        ''' Never returns Nothing: the collection is created on first access and the same instance
        ''' is returned afterwards.
        ''' </summary>
        Public ReadOnly Property StaticRanges() As StaticDistributionRanges
            Get
                If mvarRanges Is Nothing Then
                    mvarRanges = New StaticDistributionRanges()
                End If
                Return mvarRanges
            End Get
        End Property

        ''' <summary>
        ''' True only when at least one selected range has recorded a cell; freshly prepared ranges
        ''' have no cells, so this stays False until the grid SetStyle has added some.
        ''' </summary>
        Public ReadOnly Property IsRangeAvailable() As Boolean
            Get
                If StaticRanges Is Nothing Then
                    Return False
                ElseIf StaticRanges.Count <= 0 Then
                    Return False
                Else
                    For Each myStaticDistributionRange As StaticDistributionRange In StaticRanges
                        If myStaticDistributionRange.IsSelected AndAlso myStaticDistributionRange.StaticCells.Count > 0 Then
                            Return True
                        End If
                    Next
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Sums recorded cells over selected ranges only; for example, selected ranges holding 4
        ''' and 0 cells plus an unselected range holding 7 give 4.
        ''' </summary>
        Public ReadOnly Property Cells() As Integer
            Get
                Dim myCount As Integer = 0
                If StaticRanges Is Nothing Then
                    Return myCount
                ElseIf StaticRanges.Count <= 0 Then
                    Return myCount
                Else
                    For Each myStaticDistributionRange As StaticDistributionRange In StaticRanges
                        If myStaticDistributionRange.IsSelected AndAlso myStaticDistributionRange.StaticCells.Count > 0 Then
                            myCount += myStaticDistributionRange.StaticCells.Count
                        End If
                    Next
                    Return myCount
                End If
            End Get
        End Property

        ''' <summary>
        ''' Looks the grid position up in each selected, non-empty range in list order and returns
        ''' the first cell found; Nothing means no selected range recorded that row and column.
        ''' </summary>
        Default Public ReadOnly Property Cell(ByVal MyRow As Integer, ByVal MyCol As Integer) As StaticDistributionCell
            Get
                If StaticRanges Is Nothing Then
                    Return Nothing
                ElseIf StaticRanges.Count <= 0 Then
                    Return Nothing
                Else
                    Dim myStaticDistributionCell As StaticDistributionCell = Nothing
                    Dim myFound As Boolean = False
                    For Each myStaticDistributionRange As StaticDistributionRange In StaticRanges
                        If myStaticDistributionRange.IsSelected AndAlso myStaticDistributionRange.StaticCells.Count > 0 Then
                            myStaticDistributionCell = Nothing
                            myStaticDistributionCell = myStaticDistributionRange.StaticCells(MyRow, MyCol)
                            If Not myStaticDistributionCell Is Nothing Then
                                myFound = True
                                Exit For
                            End If
                        End If
                    Next
                    If myFound = False Then
                        Return Nothing
                    Else
                        Return myStaticDistributionCell
                    End If
                End If
            End Get
        End Property

#End Region

#Region "Internal Methods"

        ''' <summary>
        ''' Colours one bar of chart group 0 by its value; unlike the grid overload it records no
        ''' cell and leaves IsFound untouched.
        ''' </summary>
        Friend Sub SetStyle(ByRef MySourceChart3D As C1.Win.C1Chart3D.C1Chart3D, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByVal MyCellValue As Double)
            If StaticRanges Is Nothing Then
            ElseIf StaticRanges.Count <= 0 Then
            Else
                Dim myValue As Double = MyCellValue
                ' Ranges are tested in list order with inclusive bounds, so a value on a shared
                ' boundary, such as 10 with ranges 0–10 and 10–20, goes to the earlier range.
                For Each myStaticRange As StaticDistributionRange In StaticRanges
                    If myStaticRange.IsSelected Then
                        If myValue >= CDbl(myStaticRange.Low) AndAlso myValue <= CDbl(myStaticRange.High) Then
                            MySourceChart3D.ChartGroups.Group0.Bar.SetBarColor(MyRow, MyColumn, myStaticRange.Style.BackColor)
                            Exit Sub
                        End If
                    Else
                        ' A matching unselected range still claims the value and ends the search,
                        ' so the bar keeps its current colour instead of falling through to a
                        ' later selected range.
                        If myValue >= CDbl(myStaticRange.Low) AndAlso myValue <= CDbl(myStaticRange.High) Then
                            Exit Sub
                        End If
                    End If
                Next
                ' Reached only when no range holds the value. The comparison is True only when the
                ' value equals DescriptiveStatistics.Max, which is then given to the last range;
                ' with ranges ending at 99.5 and a Max of 100, a value of 100 takes the last
                ' range's colour, while any other unmatched value is left alone.
                Dim myLastRange As Boolean = True
                If myLastRange = (myValue = Me.DescriptiveStatistics.Max) Then
                    Dim myStaticRange As StaticDistributionRange = StaticRanges(StaticRanges.Count - 1)
                    If myStaticRange.IsSelected Then
                        MySourceChart3D.ChartGroups.Group0.Bar.SetBarColor(MyRow, MyColumn, myStaticRange.Style.BackColor)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Styles one grid cell by the range its value falls in and adds the cell to that range,
        ''' which is how the lookup members above get their cells.
        ''' </summary>
        Friend Sub SetStyle(ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByRef MyCellValue As Object)
            If StaticRanges Is Nothing Then
            ElseIf StaticRanges.Count <= 0 Then
            Else
                ' Stays 0 when the cell is null or of an unrecognised type, so such cells are
                ' matched as if their value were zero.
                Dim myValue As Double = 0.0F
                Dim myType As Boolean = True
                ' Compares exact runtime types, so a subclass of one of these cell types is not
                ' recognised and keeps the value 0.
                If myType = (MyCellValue.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)) Then
                    Dim myQueryStaticReportCellTemp As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell = CType(MyCellValue, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                    If Not myQueryStaticReportCellTemp Is Nothing AndAlso myQueryStaticReportCellTemp.CellIsNull = False Then
                        myValue = myQueryStaticReportCellTemp.CellValue
                    End If
                ElseIf myType = (MyCellValue.GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)) Then
                    Dim myCellValueTemp As Microsoft.AnalysisServices.AdomdClient.Cell = CType(MyCellValue, Microsoft.AnalysisServices.AdomdClient.Cell)
                    If Not myCellValueTemp Is Nothing AndAlso Not myCellValueTemp.Value Is Nothing Then
                        myValue = CType(myCellValueTemp.Value, Double)
                    End If
                ElseIf myType = (MyCellValue.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)) Then
                    Dim myQueryTableCellTemp As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell = CType(MyCellValue, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                    If Not myQueryTableCellTemp Is Nothing AndAlso Not myQueryTableCellTemp.ValueOriginal Is Nothing Then
                        myValue = CType(myQueryTableCellTemp.ValueOriginal, Double)
                    End If
                End If
                ' Same first-match, inclusive-bounds rule as the chart overload. A selected range
                ' applies its style only when the grid holds a style with its name; if not, the
                ' loop carries on to later ranges.
                For Each myStaticRange As StaticDistributionRange In StaticRanges
                    If myStaticRange.IsSelected Then
                        If myValue >= CDbl(myStaticRange.Low) AndAlso myValue <= CDbl(myStaticRange.High) Then
                            If Not MySourceGrid.Styles.Item(myStaticRange.Style.Name) Is Nothing Then
                                MySourceGrid.SetCellStyle(MyRow, MyColumn, MySourceGrid.Styles.Item(myStaticRange.Style.Name))
                                myStaticRange.IsFound = True
                                myStaticRange.AddRangeCell(MySourceGrid, MyRow, MyColumn, MyCellValue)
                                Exit Sub
                            End If
                        End If
                    Else
                        ' An unselected range records the cell and marks itself found but leaves
                        ' the cell's style as it was.
                        If myValue >= CDbl(myStaticRange.Low) AndAlso myValue <= CDbl(myStaticRange.High) Then
                            myStaticRange.IsFound = True
                            myStaticRange.AddRangeCell(MySourceGrid, MyRow, MyColumn, MyCellValue)
                            Exit Sub
                        End If
                    End If
                Next
                ' Same fallback as the chart overload: a value equal to Max that no range holds
                ' goes to the last range, and is styled and recorded only if that range is
                ' selected and its style exists in the grid.
                Dim myLastRange As Boolean = True
                If myLastRange = (myValue = Me.DescriptiveStatistics.Max) Then
                    Dim myStaticRange As StaticDistributionRange = StaticRanges(StaticRanges.Count - 1)
                    If myStaticRange.IsSelected Then
                        If Not MySourceGrid.Styles.Item(myStaticRange.Style.Name) Is Nothing Then
                            MySourceGrid.SetCellStyle(MyRow, MyColumn, MySourceGrid.Styles.Item(myStaticRange.Style.Name))
                            myStaticRange.IsFound = True
                            myStaticRange.AddRangeCell(MySourceGrid, MyRow, MyColumn, MyCellValue)
                        Else
                        End If
                    Else
                    End If
                Else
                End If
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the range list from RangeData and RangeColors, adding one cell style per range
        ''' to the source grid; clearing first means each call discards earlier ranges and their
        ''' recorded cells.
        ''' </summary>
        Friend Sub PrepareDistributionRanges(ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
            ByRef MyTargetGrid As C1.Win.C1FlexGrid.C1FlexGrid)
            StaticRanges.Clear()
            Try
                With MySourceGrid
                    ' With RangeData Nothing the list stays empty, and both SetStyle overloads
                    ' then leave every cell unchanged.
                    If Not RangeData Is Nothing Then
                        Dim myNumber As Integer = 0
                        For myRow As Integer = RangeData.GetLowerBound(0) To RangeData.GetUpperBound(0)
                            Dim myStaticDistributionRange As StaticDistributionRange = New StaticDistributionRange()
                            ' Styles are named CPRangeStyle_0, CPRangeStyle_1 and so on by row
                            ' position, and the grid SetStyle finds each range's style again by
                            ' this name.
                            Dim myStaticRangeStyle As C1.Win.C1FlexGrid.CellStyle = .Styles.Add("CPRangeStyle_" & myNumber.ToString())
                            myStaticRangeStyle.Font = New System.Drawing.Font(.Font, FontStyle.Regular)
                            ' RangeColors needs one entry per row of RangeData. A shortfall
                            ' throws, and the catch below passes the exception on to the caller.
                            myStaticRangeStyle.BackColor = RangeColors(myNumber)
                            myStaticRangeStyle.ForeColor = .ForeColor
                            myStaticRangeStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                            myStaticRangeStyle.ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter

                            ' With a 3×2 array, rows 0 to 2 yield three ranges, and range 1 takes
                            ' RangeData(1,0) as Low and RangeData(1,1) as High; both are converted
                            ' with CDbl when matched.
                            myStaticDistributionRange.Low = RangeData.GetValue(myRow, RangeData.GetLowerBound(1))
                            myStaticDistributionRange.High = RangeData.GetValue(myRow, RangeData.GetUpperBound(1))
                            myStaticDistributionRange.Color = RangeColors(myNumber)
                            myStaticDistributionRange.Style = myStaticRangeStyle
                            ' New ranges start selected and not found, with no recorded cells, so
                            ' all of them take part in the next SetStyle pass.
                            myStaticDistributionRange.IsSelected = True
                            myStaticDistributionRange.IsFound = False
                            myStaticDistributionRange.StaticCells.Clear()

                            Me.StaticRanges.Add(myStaticDistributionRange)

                            myNumber += 1
                        Next
                    End If
                End With
            Catch myException As Exception
                ' Rethrows with the original stack trace; any ranges added before the failure stay
                ' in the list.
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Registers one grid style per entry of RangeColors, taking font, fore colour and
        ''' alignment from MyStyle and the number format from the measure, without creating any
        ''' ranges; any exception ends the method quietly and keeps the styles added so far.
        ''' </summary>
        Friend Sub PrepareRangeStyles(ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyStyle As C1.Win.C1FlexGrid.CellStyle)
            Dim myCellStyle As C1.Win.C1FlexGrid.CellStyle
            Try
                If mvarRangeColors Is Nothing Then Exit Sub
                If mvarRangeColors.Length <= 0 Then Exit Sub
                Dim myNumber As Integer = 0
                ' Numbering starts at 1, so three colours give CPRangeStyle_1 to CPRangeStyle_3.
                For mySequence As Integer = mvarRangeColors.GetLowerBound(0) To mvarRangeColors.GetUpperBound(0)
                    myNumber += 1
                    myCellStyle = MySourceGrid.Styles.Add("CPRangeStyle_" & myNumber.ToString())
                    myCellStyle.Font = New System.Drawing.Font(MyStyle.Font, FontStyle.Regular)
                    myCellStyle.BackColor = mvarRangeColors(mySequence)
                    myCellStyle.ForeColor = MyStyle.ForeColor
                    myCellStyle.TextAlign = MyStyle.TextAlign
                    myCellStyle.Format = Me.QueryMeasure.FormatString
                Next
            Catch myException As Exception
                'do nothing
            End Try
        End Sub


#End Region

#Region "Internal Enums"

        ''' <summary>
        ''' Member order fixes the numeric values 0 to 13 noted beside each name, so inserting or
        ''' reordering members changes the value of every later member; the constructor selects
        ''' Mean.
        ''' </summary>
        Public Enum StaticBalanceValueTypeEnum
            Mean                            ' 0
            Median                          ' 1
            Average_68_LOW                  ' 2
            Average_68_HIGH                 ' 3
            Average_95_LOW                  ' 4
            Average_95_HIGH                 ' 5
            StdDev_1_LOW                    ' 6
            StdDev_1_HIGH                   ' 7
            StdDev_3_LOW                    ' 8
            StdDev_3_HIGH                   ' 9
            Max_20                          ' 10
            Max_40                          ' 11
            Max_60                          ' 12
            Max_80                          ' 13
        End Enum


#End Region

    End Class

End Namespace
