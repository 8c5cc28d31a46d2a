' Holds the distribution settings for one query measure and sorts grid or chart cells into value
' bands. PrepareDistributionRanges first turns the RangeData rows and RangeColors into
' DistributionRange objects with matching grid styles. SetStyle is then called once per cell: it
' paints the cell with the first band whose closed interval holds its value and, in the grid case,
' records the cell in that band. IsRangeAvailable, Cells and the Cell indexer read those recorded
' cells back, counting only selected bands. DescriptiveStatistics must be set before SetStyle
' runs, because its Max is read whenever no band ends the search.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1Chart3D
Imports C1.Win.C1FlexGrid

Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
    Public Class DistributionMeasure
        Private mvarQueryMeasure As QueryMeasure = Nothing
        ''' <summary>
        ''' Statistics of the measure's values; SetStyle reads Max to place a value that no band has
        ''' claimed.
        ''' </summary>
        Private mvarDescriptiveStatistics As GarroTix.Math.Statistics.DescriptiveStatistics = Nothing
        Private mvarArray As System.Array = Nothing
        Private mvarBalanceValueType As BalanceValueTypeEnum = BalanceValueTypeEnum.Mean
        Private mvarLowSegments As Integer = 5
        Private mvarHighSegments As Integer = 5
        ''' <summary>
        ''' One row per band: the first column holds the band's low bound and the last column its
        ''' high bound.
        ''' </summary>
        Private mvarRangeData As Double(,) = Nothing
        ''' <summary>
        ''' One colour per band, indexed in step with the rows of RangeData.
        ''' </summary>
        Private mvarRangeColors() As System.Drawing.Color = Nothing
        Private mvarLowColor As System.Drawing.Color = System.Drawing.Color.SteelBlue
        Private mvarHighColor As System.Drawing.Color = System.Drawing.Color.Red
        Private mvarReferenceColor As System.Drawing.Color = System.Drawing.Color.White
        ''' <summary>
        ''' Created on first access through Ranges, so that property never returns Nothing.
        ''' </summary>
        Private mvarRanges As DistributionRanges


        Public Sub New(ByRef MyQueryMeasure As QueryMeasure)
            Me.mvarQueryMeasure = MyQueryMeasure
        End Sub

        Public Property LowColor As System.Drawing.Color
            Get
                Return mvarLowColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                If Not Me.mvarLowColor.Equals(Value) Then
                    mvarLowColor = Value
                End If
            End Set
        End Property
        Public Property HighColor As System.Drawing.Color
            Get
                Return mvarHighColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                If Not Me.mvarHighColor.Equals(Value) Then
                    mvarHighColor = Value
                End If
            End Set
        End Property
        Public Property ReferenceColor As System.Drawing.Color
            Get
                Return mvarReferenceColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                If Not Me.mvarReferenceColor.Equals(Value) Then
                    mvarReferenceColor = Value
                End If
            End Set
        End Property

        ReadOnly Property QueryMeasure As QueryMeasure
            Get
                Return mvarQueryMeasure
            End Get
        End Property
        ''' <summary>
        ''' UniqueName and Caption read straight through to the wrapped QueryMeasure, which must
        ''' have been passed to the constructor.
        ''' </summary>
        ReadOnly Property UniqueName As String
            Get
                Return mvarQueryMeasure.MeasureName
            End Get
        End Property
        ReadOnly Property Caption As String
            Get
                Return mvarQueryMeasure.MeasureCaption
            End Get
        End Property
        Public Property Array As System.Array
            Get
                Return mvarArray
            End Get
            Set(ByVal value As System.Array)
                mvarArray = value
            End Set
        End Property
        Public Property DescriptiveStatistics As GarroTix.Math.Statistics.DescriptiveStatistics
            Get
                Return mvarDescriptiveStatistics
            End Get
            Set(ByVal value As GarroTix.Math.Statistics.DescriptiveStatistics)
                mvarDescriptiveStatistics = value
            End Set
        End Property

        Public Enum BalanceValueTypeEnum
            Mean = 0
            Median = 1
            Average_68_LOW = 2
            Average_68_HIGH = 3
            Average_95_LOW = 4
            Average_95_HIGH = 5
            StdDev_1_LOW = 6
            StdDev_1_HIGH = 7
            StdDev_3_LOW = 8
            StdDev_3_HIGH = 9
            Max_20 = 10
            Max_40 = 11
            Max_60 = 12
            Max_80 = 13
        End Enum
        Public Property BalanceValueType As BalanceValueTypeEnum
            Get
                Return mvarBalanceValueType
            End Get
            Set(ByVal value As BalanceValueTypeEnum)
                If Not Me.mvarBalanceValueType = value Then
                    mvarBalanceValueType = value
                End If
            End Set
        End Property

        Public Property LowSegments As Integer
            Get
                Return mvarLowSegments
            End Get
            Set(ByVal value As Integer)
                If Not mvarLowSegments = value Then
                    mvarLowSegments = value
                End If
            End Set
        End Property
        Public Property HighSegments As Integer
            Get
                Return mvarHighSegments
            End Get
            Set(ByVal value As Integer)
                If Not mvarHighSegments = value Then
                    mvarHighSegments = value
                End If
            End Set
        End Property
        Public Property RangeData As Double(,)
            Get
                Return mvarRangeData
            End Get
            Set(ByVal Value As Double(,))
                mvarRangeData = Value
            End Set
        End Property
        Public Property RangeColors As System.Drawing.Color()
            Get
                Return mvarRangeColors
            End Get
            Set(ByVal Value As System.Drawing.Color())
                mvarRangeColors = Value
            End Set
        End Property

        Public ReadOnly Property Ranges As DistributionRanges
            Get
                If mvarRanges Is Nothing Then mvarRanges = New DistributionRanges
                Return mvarRanges
            End Get
        End Property
        'Has Cells
        Public ReadOnly Property IsRangeAvailable As Boolean
            Get
                If Me.Ranges Is Nothing OrElse Ranges.Count <= 0 Then Return False
                For Each MyRange In Me.Ranges
                    If MyRange.IsSelected AndAlso MyRange.Cells.Count > 0 Then
                        Return True
                    End If
                Next
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Total number of cells held by selected bands. Example: selected bands with 3 and 4 cells
        ''' plus an unselected band with 2 cells give 7.
        ''' </summary>
        ReadOnly Property Cells As Integer
            Get
                Dim MyCells As Integer = 0
                If Me.Ranges Is Nothing OrElse Me.Ranges.Count <= 0 Then Return MyCells
                For Each MyRange In Me.Ranges
                    If MyRange.IsSelected AndAlso MyRange.Cells.Count > 0 Then
                        MyCells += MyRange.Cells.Count
                    End If
                Next

                Return MyCells
            End Get
        End Property
        ''Should not be called if no cells are found - use IsRangeAvailable instead
        Default Public ReadOnly Property Cell(ByVal MyRow As Integer, ByVal MyCol As Integer) As DistributionCell
            Get
                If Me.Ranges Is Nothing Then Return Nothing
                If Me.Ranges.Count <= 0 Then Return Nothing
                Dim MyCell As DistributionCell = Nothing
                Dim IsFound As Boolean = False

                For Each MyRange As DistributionRange In Me.Ranges

                    If MyRange.IsSelected AndAlso MyRange.Cells.Count > 0 Then
                        MyCell = Nothing
                        MyCell = MyRange.Cells.Item(MyRow, MyCol)
                        If Not MyCell Is Nothing Then
                            IsFound = True
                            Exit For
                        End If
                    End If
                Next
                If Not IsFound Then Return Nothing
                Return MyCell
            End Get
        End Property

        ''' <summary>
        ''' Colours one bar of a 3D chart by its value. Bands are checked in list order with both
        ''' bounds inclusive, so a value on a bound shared by two bands goes to the earlier band.
        ''' Example: with bands 0–10 and 10–20 both selected, a value of 10 takes the first band's
        ''' colour. A matching unselected band ends the search and leaves the bar as it is. No cell
        ''' is recorded in either case.
        ''' </summary>
        Friend Sub SetStyle(ByRef MySourceChart3D As C1Chart3D, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByVal MyCellValue As Double)
            If Me.Ranges Is Nothing Then Return
            If Me.Ranges.Count <= 0 Then Return
            Dim MyValue As Double = MyCellValue
            Dim MyRange As DistributionRange
            For Each MyRange In Me.Ranges
                If MyRange.IsSelected Then
                    If MyValue >= CDbl(MyRange.Low) AndAlso MyValue <= CDbl(MyRange.High) Then
                        MySourceChart3D.ChartGroups.Group0.Bar.SetBarColor(MyRow, MyColumn, MyRange.Style.BackColor)
                        Exit Sub
                    End If
                Else
                    If MyValue >= CDbl(MyRange.Low) AndAlso MyValue <= CDbl(MyRange.High) Then
                        Exit Sub
                    End If
                End If
            Next
            ' Reached only when no band holds the value; a value equal to the measure's maximum
            ' goes to the last band, if that band is selected.
            If MyValue = Me.DescriptiveStatistics.Max Then
                MyRange = Me.Ranges(Me.Ranges.Count - 1)
                If MyRange.IsSelected Then MySourceChart3D.ChartGroups.Group0.Bar.SetBarColor(MyRow, MyColumn, MyRange.Style.BackColor)
            End If
        End Sub

        ''' <summary>
        ''' Grid counterpart of the chart version. It reads the number from the raw cell object the
        ''' same way DistributionCell.Value does, then applies the first matching selected band's
        ''' grid style, marks that band found and records the cell in it.
        ''' </summary>
        Friend Sub SetStyle(ByRef MySourceGrid As C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByRef MyCellValue As Object)
            If Me.Ranges Is Nothing Then Return
            If Me.Ranges.Count <= 0 Then Return
            ' Stays 0 for any other object type or an empty value, so such cells land in whichever
            ' band contains 0.
            Dim MyValue As Double = 0
            Select Case True
                Case MyCellValue.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)
                    Dim MyCell As Microsoft.AnalysisServices.AdomdClient.Cell
                    MyCell = CType(MyCellValue, Microsoft.AnalysisServices.AdomdClient.Cell)
                    If Not MyCell Is Nothing AndAlso Not MyCell.Value Is Nothing Then
                        MyValue = CDbl(MyCell.Value)
                    End If

                Case MyCellValue.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                    Dim MyCell As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell = CType(MyCellValue, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                    If Not MyCell Is Nothing AndAlso Not MyCell.ValueOriginal Is Nothing Then
                        MyValue = CDbl(MyCell.ValueOriginal)
                    End If
            End Select
            Dim MyRange As DistributionRange
            For Each MyRange In Me.Ranges
                If MyRange.IsSelected Then
                    If MyValue >= CDbl(MyRange.Low) AndAlso MyValue <= CDbl(MyRange.High) Then
                        ' If the band's style is not in the grid's Styles, this band is passed
                        ' over and the search goes on to later bands.
                        If Not MySourceGrid.Styles(MyRange.Style.Name) Is Nothing Then
                            MySourceGrid.SetCellStyle(MyRow, MyColumn, MySourceGrid.Styles(MyRange.Style.Name))
                            MyRange.IsFound = True
                            MyRange.AddRangeCell(MySourceGrid, MyRow, MyColumn, MyCellValue)
                            Exit Sub
                        End If
                    End If
                Else
                    ' An unselected band still collects the cell and marks itself found, but the
                    ' grid cell keeps its current style.
                    If MyValue >= CDbl(MyRange.Low) AndAlso MyValue <= CDbl(MyRange.High) Then
                        MyRange.IsFound = True
                        MyRange.AddRangeCell(MySourceGrid, MyRow, MyColumn, MyCellValue)
                        Exit Sub
                    End If
                End If
            Next
            ' Fallback for a value no band claimed: a value equal to Max goes to the last band. It
            ' is styled and recorded only when that band is selected and its style exists in the
            ' grid.
            If MyValue = Me.DescriptiveStatistics.Max Then
                MyRange = Me.Ranges(Me.Ranges.Count - 1)
                If MyRange.IsSelected Then
                    If Not MySourceGrid.Styles(MyRange.Style.Name) Is Nothing Then
                        MySourceGrid.SetCellStyle(MyRow, MyColumn, MySourceGrid.Styles(MyRange.Style.Name))
                        MyRange.IsFound = True
                        MyRange.AddRangeCell(MySourceGrid, MyRow, MyColumn, MyCellValue)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds Ranges from RangeData and RangeColors; clearing first drops every previously
        ''' recorded cell and found flag. Each RangeData row becomes a selected band in the same
        ''' order, coloured from RangeColors at the same position, so RangeColors needs at least as
        ''' many entries as RangeData has rows. When RangeData is Nothing the list stays empty.
        ''' Example: RangeData {{0, 10}, {10, 20}} gives bands 0–10 and 10–20 with styles
        ''' CPRangeStyle_0 and CPRangeStyle_1.
        ''' </summary>
        Friend Sub PrepareDistributionRanges(ByRef MySourceGrid As C1FlexGrid, ByRef MyTargetGrid As C1FlexGrid)
            Me.Ranges.Clear()
            Try
                With MySourceGrid
                    If Not Me.RangeData Is Nothing Then
                        Dim MyRange As DistributionRange
                        Dim MyStyle As CellStyle
                        Dim MyRangeIndex As Integer = 0
                        For MyRowIndex As Integer = Me.RangeData.GetLowerBound(0) To Me.RangeData.GetUpperBound(0)
                            MyRange = New DistributionRange
                            ' Style names are numbered from 0 by band position; SetStyle later
                            ' looks each style up again by this name in the grid's Styles.
                            MyStyle = .Styles.Add("CPRangeStyle_" & MyRangeIndex.ToString)

                            MyStyle.Font = New System.Drawing.Font(.Font, FontStyle.Regular)
                            MyStyle.BackColor = Me.RangeColors(MyRangeIndex)
                            MyStyle.ForeColor = .ForeColor
                            MyStyle.TextAlign = TextAlignEnum.CenterCenter
                            MyStyle.ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter
                            ' Bounds are stored as boxed objects and converted back with CDbl when
                            ' SetStyle compares them.
                            MyRange.Low = Me.RangeData.GetValue(MyRowIndex, Me.RangeData.GetLowerBound(1))
                            MyRange.High = Me.RangeData.GetValue(MyRowIndex, Me.RangeData.GetUpperBound(1))
                            MyRange.Color = Me.RangeColors(MyRangeIndex)
                            MyRange.Style = MyStyle
                            MyRange.IsSelected = True
                            MyRange.IsFound = False
                            MyRange.Cells.Clear()
                            Me.Ranges.Add(MyRange)
                            MyRangeIndex += 1
                        Next
                    End If
                End With
            Catch ex As Exception
                ' The exception is rethrown unchanged, so after a failure Ranges holds only the
                ' bands built before it.
                Throw
            End Try

        End Sub

        ''' <summary>
        ''' Adds one grid style per entry of RangeColors. Each style copies the font (set to
        ''' regular), the fore colour and the alignment from MyStyle, and uses the measure's format
        ''' string. Names start at CPRangeStyle_1 and count up, because the index is raised before
        ''' the name is built. Nothing is added when RangeColors is missing or empty. Any exception
        ''' is caught and dropped, leaving whatever styles were added so far.
        ''' </summary>
        Friend Sub PrepareRangeStyles(ByRef MySourceGrid As C1FlexGrid, ByRef MyStyle As CellStyle)
            Try
                If Me.mvarRangeColors Is Nothing Then Return
                If Me.mvarRangeColors.Length <= 0 Then Return
                Dim MyStyle1 As CellStyle

                Dim MyRangeIndex As Integer = 0
                For MyIndex As Integer = Me.mvarRangeColors.GetLowerBound(0) To Me.mvarRangeColors.GetUpperBound(0)
                    MyRangeIndex += 1
                    MyStyle1 = MySourceGrid.Styles.Add("CPRangeStyle_" & MyRangeIndex.ToString)

                    MyStyle1.Font = New System.Drawing.Font(MyStyle.Font, FontStyle.Regular)
                    MyStyle1.BackColor = Me.mvarRangeColors(MyIndex)
                    MyStyle1.ForeColor = MyStyle.ForeColor
                    MyStyle1.TextAlign = MyStyle.TextAlign
                    MyStyle1.Format = QueryMeasure.FormatString

                Next
            Catch ex As Exception

            End Try
        End Sub

    End Class


End Namespace
