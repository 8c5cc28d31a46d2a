' Classifies one measure's cell values into numeric ranges and colours a grid or a 3D bar chart to
' match. PrepareDistributionRanges must run first: it turns the rows of RangeData and the entries
' of RangeColors into a list of ranges, and registers one grid style per range under the range's
' ID. After that, the grid SetStyle overload is called once per cell. It finds the first range in
' list order that holds the cell's value, styles and labels the row, and records the row in that
' range, with a fallback for values at the measure's Max or Min. IsRangeAvailable and Rows then
' read back what those calls recorded. The chart overload only recolours bars and records nothing.
Option Explicit On
Option Strict On

Imports GarroTix.Math.Statistics
Imports System.Windows.Forms
Imports System.Drawing

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis

    Public Class RangeMeasureStatic


        ''' <summary>
        ''' Aliases share the value of the name they equal, so they compare equal to it. For
        ''' example, Average0315 and Average_68_LOW are both 2, and Maximum25 and Max_20 are both
        ''' 10.
        ''' </summary>
        Public Enum BalanceValueStaticTypeEnum
            Mean
            Median
            Average_68_LOW
            Average_68_HIGH
            Average_95_LOW
            Average_95_HIGH
            StdDev_1_LOW
            StdDev_1_HIGH
            StdDev_3_LOW
            StdDev_3_HIGH
            Max_20
            Max_40
            Max_60
            Max_80
            ' The names InitialiseRangeControls tests for the same buttons.
            Average0315 = Average_68_LOW
            Average1685 = Average_68_HIGH
            Average05 = Average_95_LOW
            Average195 = Average_95_HIGH
            AverageStdDevMinus = StdDev_1_LOW
            AverageStdDev = StdDev_1_HIGH
            Average3StdDevMinus = StdDev_3_LOW
            Average3StdDev = StdDev_3_HIGH
            Maximum25 = Max_20
            Maximum50 = Max_40
            Maximum75 = Max_60
            Maximum95 = Max_80
        End Enum

#Region "Member Variables"

        ''' <summary>
        ''' Held as passed to the constructor. UniqueName and Caption read its name and caption on
        ''' every call.
        ''' </summary>
        Private mvarQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure

        Private mvarIsPercent As Boolean

        ''' <summary>
        ''' Its Max and Min drive the fallback at the end of the grid SetStyle. If it is still
        ''' Nothing there, that fallback throws, and the empty catch swallows the error.
        ''' </summary>
        Private mvarDescriptiveStatistics As DescriptiveStatistics
        Private mvarArray As Array

        Private mvarLowColor As Color
        Private mvarHighColor As Color
        Private mvarReferenceColor As Color

        ''' <summary>
        ''' Low and high segment counts default to 5 each in the constructor. The setters store any
        ''' integer, with no range check.
        ''' </summary>
        Private mvarLowSegments As Integer
        Private mvarHighSegments As Integer

        Private mvarBalanceValueType As BalanceValueStaticTypeEnum

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Sets defaults: 5 low and 5 high segments, SteelBlue for low, Red for high, White for
        ''' reference, Mean as the balance type, and no statistics, range data or colours.
        ''' </summary>
        Public Sub New(ByRef MyQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
            mvarQueryMeasure = MyQueryMeasure

            mvarDescriptiveStatistics = Nothing
            mvarArray = Nothing
            mvarLowSegments = 5
            mvarHighSegments = 5

            mvarLowColor = Color.SteelBlue
            mvarHighColor = Color.Red
            mvarReferenceColor = Color.White
            mvarBalanceValueType = BalanceValueStaticTypeEnum.Mean

            ' The backing field is declared further down, in the Range Data region. Resetting it
            ' here leaves PrepareDistributionRanges with nothing to build until RangeData is
            ' assigned.
            mvarRangeData = Nothing
            mvarRangeColors = Nothing

            mvarIsPercent = False
        End Sub

#End Region

#Region "Destructors"

#End Region

#Region "Properties"

        Public Property Array() As Array
            Get
                Return mvarArray
            End Get
            Set(ByVal value As Array)
                mvarArray = value
            End Set
        End Property

        Public Property DescriptiveStatistics() As DescriptiveStatistics
            Get
                Return mvarDescriptiveStatistics
            End Get
            Set(ByVal Value As DescriptiveStatistics)
                mvarDescriptiveStatistics = Value
            End Set
        End Property

        Public Property LowColor() As Color
            Get
                Return mvarLowColor
            End Get
            Set(ByVal value As Color)
                ' The guard only skips assigning an equal colour. Nothing else happens on change,
                ' so setting a colour does not restyle ranges already built.
                If Not mvarLowColor.Equals(value) Then
                    mvarLowColor = value
                End If
            End Set
        End Property

        Public Property HighColor() As Color
            Get
                Return mvarHighColor
            End Get
            Set(ByVal value As Color)
                If Not mvarHighColor.Equals(value) Then
                    mvarHighColor = value
                End If
            End Set
        End Property

        Public Property ReferenceColor() As Color
            Get
                Return mvarReferenceColor
            End Get
            Set(ByVal value As Color)
                If Not mvarReferenceColor.Equals(value) Then
                    mvarReferenceColor = value
                End If
            End Set
        End Property

        Public Property LowSegments() As Integer
            Get
                Return mvarLowSegments
            End Get
            Set(ByVal value As Integer)
                If mvarLowSegments <> value Then
                    mvarLowSegments = value
                End If
            End Set
        End Property

        Public Property HighSegments() As Integer
            Get
                Return mvarHighSegments
            End Get
            Set(ByVal value As Integer)
                If mvarHighSegments <> value Then
                    mvarHighSegments = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Stored only. No range bounds are recomputed here when the balance type changes.
        ''' </summary>
        Public Property BalanceValueType() As BalanceValueStaticTypeEnum
            Get
                Return mvarBalanceValueType
            End Get
            Set(ByVal value As BalanceValueStaticTypeEnum)
                If mvarBalanceValueType <> value Then
                    mvarBalanceValueType = value
                End If
            End Set
        End Property

        Public Property IsPercent() As Boolean
            Get
                Return mvarIsPercent
            End Get
            Set(ByVal value As Boolean)
                mvarIsPercent = value
            End Set
        End Property

        Public ReadOnly Property QueryMeasure() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
            Get
                Return mvarQueryMeasure
            End Get
        End Property


        ''' <summary>
        ''' Returns the measure name from the query measure, not a separate unique-name field.
        ''' </summary>
        Public ReadOnly Property UniqueName() As String
            Get
                Return QueryMeasure.MeasureName
            End Get
        End Property

        Public ReadOnly Property Caption() As String
            Get
                Return QueryMeasure.MeasureCaption
            End Get
        End Property

#Region "Range Data"

        Private mvarRangeData(,) As Double
        ''' <summary>
        ''' PrepareDistributionRanges reads one range per first-dimension row. It takes the low
        ''' bound from the lowest second-dimension index and the high bound from the highest, and
        ''' ignores any columns between them. For example, {{0,10},{10,20}} yields ranges 0-10 and
        ''' 10-20.
        ''' </summary>
        Public Property RangeData() As Double(,)
            Get
                Return mvarRangeData
            End Get
            Set(ByVal Value As Double(,))
                mvarRangeData = Value
            End Set
        End Property

#Region "Ranges"

        Private mvarRanges As RangesStatic
        ''' <summary>
        ''' Creates the collection on first read, so callers always get a list. The Nothing checks
        ''' below therefore pass, and the Count test is the one that decides.
        ''' </summary>
        Public ReadOnly Property RangesStatic() As RangesStatic
            Get
                If mvarRanges Is Nothing Then
                    mvarRanges = New RangesStatic
                End If
                Return mvarRanges
            End Get
        End Property

#End Region

#Region "Colors"

        Private mvarRangeColors() As Color
        ''' <summary>
        ''' Read by PrepareDistributionRanges with a counter that starts at 0, so entry i colours
        ''' the i-th RangeData row whatever that array's lower bound is. It needs at least as many
        ''' entries as RangeData has rows.
        ''' </summary>
        Public Property RangeColors() As Color()
            Get
                Return mvarRangeColors
            End Get
            Set(ByVal Value As Color())
                mvarRangeColors = Value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' True once the grid SetStyle has recorded at least one row in a selected range. Ranges
        ''' that matched while unselected also collect rows, but they do not count here.
        ''' </summary>
        Public ReadOnly Property IsRangeAvailable() As Boolean
            Get
                If Me.RangesStatic Is Nothing Then
                    Return False
                End If

                If Me.RangesStatic.Count <= 0 Then
                    Return False
                End If

                For Each _Range As RangeStatic In Me.RangesStatic
                    If _Range.IsSelected AndAlso _Range.RangeRowsStatic.Count > 0 Then
                        Return True
                    End If
                Next
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Totals the recorded rows over the selected ranges only. For example, selected ranges
        ''' holding 3 and 2 rows plus an unselected range holding 4 give 5.
        ''' </summary>
        Public ReadOnly Property Rows() As Integer
            Get
                Dim _Rows As Integer = 0
                If Me.RangesStatic Is Nothing Then
                    Return _Rows
                End If
                If Me.RangesStatic.Count <= 0 Then
                    Return _Rows
                End If
                For Each _Range As RangeStatic In Me.RangesStatic
                    If _Range.IsSelected AndAlso _Range.RangeRowsStatic.Count > 0 Then
                        _Rows += _Range.RangeRowsStatic.Count
                    End If
                Next
                Return _Rows
            End Get
        End Property

#End Region

#End Region

#Region "Methods"

        ''' <summary>
        ''' Colours every bar of one chart row, columns 0 to MyColumns minus 1, with the back colour
        ''' of each selected range that holds the value. It does not stop at the first match, so if
        ''' ranges overlap, the last matching range in the list sets the final colour. Unselected
        ''' ranges, values outside every range, and a MyCalculation other than 1 or 2 leave the bars
        ''' unchanged.
        ''' </summary>
        Friend Sub SetStyle(ByRef MySourceChart3D As C1.Win.C1Chart3D.C1Chart3D,
                            ByVal MyRow As Integer,
                            ByVal MyColumns As Integer,
                            ByVal MyCellValue As Double,
                            Optional ByVal MyCalculation As Integer = 1)

            If Me.RangesStatic Is Nothing Then
                Exit Sub
            End If
            If Me.RangesStatic.Count <= 0 Then
                Exit Sub
            End If
            Dim nColumn As Integer
            ' Mode 1 treats ranges as low-inclusive (low <= x < high) and mode 2 as high-inclusive
            ' (low < x <= high). With ranges 0-10 and 10-20, a value of 10 goes to the second
            ' range in mode 1 and the first in mode 2.
            Select Case MyCalculation
                Case 1
                    For Each _Range As RangeStatic In Me.RangesStatic
                        If _Range.IsSelected Then
                            If MyCellValue >= _Range.LowValue AndAlso MyCellValue < _Range.HighValue Then
                                For nColumn = 0 To MyColumns - 1
                                    MySourceChart3D.ChartGroups.Group0.Bar.SetBarColor(MyRow, nColumn, _Range.Style.BackColor)
                                Next
                            End If
                        End If
                    Next
                Case 2

                    For Each _Range As RangeStatic In Me.RangesStatic
                        If _Range.IsSelected Then
                            If MyCellValue > _Range.LowValue AndAlso MyCellValue <= _Range.HighValue Then
                                For nColumn = 0 To MyColumns - 1
                                    MySourceChart3D.ChartGroups.Group0.Bar.SetBarColor(MyRow, nColumn, _Range.Style.BackColor)
                                Next
                            End If
                        End If
                    Next
            End Select
        End Sub

        ''' <summary>
        ''' Styles one grid cell by the range that holds its value, then styles and labels its row,
        ''' and records the row in that range. The first range in list order that holds the value
        ''' decides the outcome, even an unselected one, and the method exits there. A value that no
        ''' range claims goes to the Max/Min fallback below. Any exception, including a Nothing
        ''' MyCellValue failing GetType, is swallowed, and the cell stays as it was.
        ''' </summary>
        Friend Sub SetStyle(ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid,
                            ByVal MyRow As Integer,
                            ByVal MyColumn As Integer,
                            ByRef MyCellValue As Object,
                            Optional ByVal MyCalculation As Integer = 1)

            Dim _Range As RangeStatic
            Dim nColumn As Integer
            Dim oldStyle As C1.Win.C1FlexGrid.CellStyle
            Dim nCount As Integer
            Dim nCellValue As Double

            If Me.RangesStatic Is Nothing Then
                Exit Sub
            End If
            If Me.RangesStatic.Count <= 0 Then
                Exit Sub
            End If

            nCellValue = 0
            Try

                ' Only a Double or a report cell yields a number. A value of any other type, or a
                ' null report cell, is classified as 0. For example, with ranges 0-10 and 10-20 in
                ' mode 1, a null cell lands in the first range.
                Select Case True
                    Case MyCellValue.GetType Is GetType(System.Double) : nCellValue = CDbl(MyCellValue)
                    Case MyCellValue.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                        Dim cell As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell = CType(MyCellValue, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                        If Not cell Is Nothing AndAlso cell.CellIsNull = False Then
                            nCellValue = cell.CellValue
                        End If
                End Select

                ' nCount becomes the 1-based position of the current range in the whole list,
                ' unselected ranges included, and it is the number shown in the row label.
                nCount = 0
                Select Case MyCalculation
                    Case 1


                        For Each _Range In Me.RangesStatic
                            nCount += 1
                            ' Selected ranges style and label the row. Unselected ranges only
                            ' record the match (the Else branch), yet still end the search, so a
                            ' later selected range that overlaps never sees the value.
                            If _Range.IsSelected Then
                                If nCellValue >= _Range.LowValue AndAlso nCellValue < _Range.HighValue Then
                                    ' The style was registered under the range's ID by
                                    ' PrepareDistributionRanges. If it is missing from this grid,
                                    ' the range is skipped entirely, records nothing, and the loop
                                    ' moves on to the next range.
                                    If Not MySourceGrid.Styles(_Range.Style.Name) Is Nothing Then
                                        oldStyle = MySourceGrid.GetCellStyle(MyRow, MyColumn)
                                        MySourceGrid.SetCellStyle(MyRow, MyColumn, MySourceGrid.Styles(_Range.Style.Name))
                                        _Range.IsFound = True
                                        ' Collects the row for IsRangeAvailable and Rows only
                                        ' while its UserData is still a RangeRowStatic. The
                                        ' UserData is replaced by the range a few lines down, so
                                        ' later cells of the same row do not add it again or move
                                        ' it to another range.
                                        If Not MySourceGrid.Rows(MyRow).UserData Is Nothing AndAlso MySourceGrid.Rows(MyRow).UserData.GetType Is GetType(RangeRowStatic) Then
                                            _Range.RangeRowsStatic.Add(CType(MySourceGrid.Rows(MyRow).UserData, RangeRowStatic))
                                        End If

                                        ' Grows the row when it is shorter than the range font.
                                        ' For example, a font height of 15 and a displayed height
                                        ' of 13 make the row 17.
                                        If MySourceGrid.Rows(MyRow).HeightDisplay < MySourceGrid.Styles(_Range.Style.Name).Font.Height Then
                                            MySourceGrid.Rows(MyRow).Height = MySourceGrid.Styles(_Range.Style.Name).Font.Height + 2
                                        End If
                                        ' Column 0 holds the range label, so it is made visible
                                        ' once any row is classified.
                                        MySourceGrid.Cols(0).Visible = True
                                        MySourceGrid.Rows(MyRow).UserData = _Range
                                        With MySourceGrid
                                            ' Walks every column of the row: column 0 gets the
                                            ' label and the Col_ style, member header cells get
                                            ' the Col_ style, and other cells carrying user data
                                            ' get the range colour. The cell being classified is
                                            ' skipped because it was styled above.
                                            For nColumn = 0 To .Cols.Count - 1
                                                If nColumn = 0 Then
                                                    If _Range.Name <> "" Then
                                                        ' For a third range named Sales whose formatted
                                                        ' bounds read 10 and 20, the label is "Sales - 3 -
                                                        ' 10 <= X < 20". An unnamed range shows "Group" in
                                                        ' place of the name.
                                                        .Item(MyRow, nColumn) = _Range.Name & " - " & nCount.ToString & " - " & _Range.FormatedLowValue + " <= X < " & _Range.FormatedHighValue
                                                    Else
                                                        .Item(MyRow, nColumn) = "Group - " & nCount.ToString & " - " & _Range.FormatedLowValue + " <= X < " & _Range.FormatedHighValue
                                                    End If
                                                    ' The range keeps the text of the last label written
                                                    ' for it, so every row in the range shows the same
                                                    ' caption.
                                                    _Range.Caption = CStr(.Item(MyRow, nColumn))
                                                    If Not MySourceGrid.Styles("Col_" & _Range.Style.Name) Is Nothing Then
                                                        .SetCellStyle(MyRow, nColumn, .Styles("Col_" & _Range.Style.Name))
                                                    End If
                                                End If
                                                ' Cells without user data keep their own style, so
                                                ' only cells that carry member or cell objects are
                                                ' recoloured.
                                                If Not .GetUserData(MyRow, nColumn) Is Nothing Then
                                                    Select Case True
                                                        Case .GetUserData(MyRow, nColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                                                            If Not MySourceGrid.Styles("Col_" & _Range.Style.Name) Is Nothing Then
                                                                .SetCellStyle(MyRow, nColumn, .Styles("Col_" & _Range.Style.Name))
                                                            End If
                                                        Case .GetUserData(MyRow, nColumn).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)
                                                            If Not MySourceGrid.Styles("Col_" & _Range.Style.Name) Is Nothing Then
                                                                .SetCellStyle(MyRow, nColumn, .Styles("Col_" & _Range.Style.Name))
                                                            End If
                                                        ' In mode 1, a data cell takes a derived style that
                                                        ' keeps its own number format. This keeps the
                                                        ' figures formatted as before while the back colour
                                                        ' changes.
                                                        Case nColumn <> MyColumn
                                                            oldStyle = MySourceGrid.GetCellStyle(MyRow, nColumn)
                                                            If oldStyle Is Nothing Then oldStyle = .GetCellStyleDisplay(MyRow, nColumn)
                                                            ' The style name joins the range style name, "_R_"
                                                            ' and the cell's format, so each range and format
                                                            ' pair shares one grid style. For example, range
                                                            ' style S with format N2 uses S_R_N2.
                                                            SetOnlyCellStyle1(MySourceGrid, oldStyle, MyRow, nColumn, .Styles(_Range.Style.Name), _Range.Style.Name & "_R_" & oldStyle.Format)
                                                    End Select
                                                End If
                                            Next
                                        End With
                                        Exit Sub
                                    End If
                                End If

                            Else
                                ' An unselected range still marks itself found and takes the row,
                                ' but leaves its styling and label untouched.
                                If nCellValue >= _Range.LowValue AndAlso nCellValue < _Range.HighValue Then
                                    _Range.IsFound = True
                                    If Not MySourceGrid.Rows(MyRow).UserData Is Nothing AndAlso MySourceGrid.Rows(MyRow).UserData.GetType Is GetType(RangeRowStatic) Then
                                        _Range.RangeRowsStatic.Add(CType(MySourceGrid.Rows(MyRow).UserData, RangeRowStatic))
                                    End If
                                    Exit Sub
                                End If
                            End If
                        Next
                    ' Same flow as mode 1 with the high-inclusive test. Here, though, the
                    ' neighbouring data cells take the range style directly rather than a
                    ' format-keeping copy.
                    Case 2

                        For Each _Range In Me.RangesStatic
                            nCount += 1
                            If _Range.IsSelected Then
                                If nCellValue > _Range.LowValue AndAlso nCellValue <= _Range.HighValue Then
                                    If Not MySourceGrid.Styles(_Range.Style.Name) Is Nothing Then
                                        ' The value cell takes the range style as it is. Its
                                        ' earlier format is replaced by whatever format that style
                                        ' carries.
                                        MySourceGrid.SetCellStyle(MyRow, MyColumn, MySourceGrid.Styles(_Range.Style.Name))
                                        _Range.IsFound = True
                                        If Not MySourceGrid.Rows(MyRow).UserData Is Nothing AndAlso MySourceGrid.Rows(MyRow).UserData.GetType Is GetType(RangeRowStatic) Then
                                            _Range.RangeRowsStatic.Add(CType(MySourceGrid.Rows(MyRow).UserData, RangeRowStatic))
                                        End If
                                        If MySourceGrid.Rows(MyRow).HeightDisplay < MySourceGrid.Styles(_Range.Style.Name).Font.Height Then
                                            MySourceGrid.Rows(MyRow).Height = MySourceGrid.Styles(_Range.Style.Name).Font.Height + 2
                                        End If
                                        MySourceGrid.Cols(0).Visible = True
                                        MySourceGrid.Rows(MyRow).UserData = _Range
                                        With MySourceGrid
                                            For nColumn = 0 To .Cols.Count - 1
                                                If nColumn = 0 Then
                                                    If _Range.Name <> "" Then
                                                        .Item(MyRow, nColumn) = _Range.Name & " - " & nCount.ToString & " - " & _Range.FormatedLowValue + " < X <= " & _Range.FormatedHighValue
                                                    Else
                                                        .Item(MyRow, nColumn) = "Group - " & nCount.ToString & " - " & _Range.FormatedLowValue + " < X <= " & _Range.FormatedHighValue
                                                    End If
                                                    _Range.Caption = CStr(.Item(MyRow, nColumn))
                                                    If Not MySourceGrid.Styles("Col_" & _Range.Style.Name) Is Nothing Then
                                                        .SetCellStyle(MyRow, nColumn, .Styles("Col_" & _Range.Style.Name))
                                                    End If
                                                End If
                                                If Not .GetUserData(MyRow, nColumn) Is Nothing Then
                                                    Select Case True
                                                        ' Only report members get the Col_ style in this
                                                        ' mode. A cell holding any other user data object,
                                                        ' adomd members included, falls to Case Else and
                                                        ' takes the plain range style.
                                                        Case .GetUserData(MyRow, nColumn).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)
                                                            If Not MySourceGrid.Styles("Col_" & _Range.Style.Name) Is Nothing Then
                                                                .SetCellStyle(MyRow, nColumn, .Styles("Col_" & _Range.Style.Name))
                                                            End If
                                                        Case Else
                                                            If nColumn <> MyColumn Then
                                                                ' Assigning the shared range style directly means
                                                                ' the format of the range style replaces the cell's
                                                                ' own format.
                                                                .SetCellStyle(MyRow, nColumn, .Styles(_Range.Style.Name))
                                                            End If
                                                    End Select

                                                End If

                                            Next

                                        End With

                                        Exit Sub
                                    End If
                                End If
                            Else
                                If nCellValue > _Range.LowValue AndAlso nCellValue <= _Range.HighValue Then
                                    _Range.IsFound = True
                                    If Not MySourceGrid.Rows(MyRow).UserData Is Nothing AndAlso MySourceGrid.Rows(MyRow).UserData.GetType Is GetType(RangeRowStatic) Then
                                        _Range.RangeRowsStatic.Add(CType(MySourceGrid.Rows(MyRow).UserData, RangeRowStatic))
                                    End If
                                    Exit Sub
                                End If
                            End If
                        Next
                End Select

                ' Reached only when no range claimed the value. In mode 1 a value equal to the
                ' high bound of the last range fails "< High". In mode 2 a value equal to the low
                ' bound of the first range fails "> Low". Comparing with the measure's Max and Min
                ' puts those values in the range of the highest upper or the lowest lower bound,
                ' wherever it stands in the list. For example, with ranges 0-10 and 10-20, Max 20
                ' and mode 1, a cell of 20 matches nothing in the loop and lands here in range 2.
                ' If DescriptiveStatistics is Nothing, this access throws into the empty catch.
                Select Case True
                    ' Select Case True takes the first true branch. When Max equals Min, as when
                    ' every value is the same, only this Max branch is tried.
                    Case nCellValue = DescriptiveStatistics.Max
                        ' A range added after it, or one narrowed, may stand after the range that
                        ' reaches the maximum; nCount is that range's position, for its label.
                        _Range = Me.RangesStatic.OrderByDescending(Function(r) r.HighValue).First()
                        nCount = Me.RangesStatic.IndexOf(_Range) + 1
                        ' Unlike the main loop, an unselected first or last range here records
                        ' nothing and leaves the value unclassified; so does a top range that ends
                        ' below the maximum (deleted or narrowed), short of a rounding of its bound.
                        If _Range.IsSelected AndAlso nCellValue - _Range.HighValue <= System.Math.Abs(nCellValue) * 0.000000001 Then
                            If Not MySourceGrid.Styles(_Range.Style.Name) Is Nothing Then
                                MySourceGrid.SetCellStyle(MyRow, MyColumn, MySourceGrid.Styles(_Range.Style.Name))
                                _Range.IsFound = True
                                If Not MySourceGrid.Rows(MyRow).UserData Is Nothing AndAlso MySourceGrid.Rows(MyRow).UserData.GetType Is GetType(RangeRowStatic) Then
                                    _Range.RangeRowsStatic.Add(CType(MySourceGrid.Rows(MyRow).UserData, RangeRowStatic))
                                End If
                                If MySourceGrid.Rows(MyRow).HeightDisplay < MySourceGrid.Styles(_Range.Style.Name).Font.Height Then
                                    MySourceGrid.Rows(MyRow).Height = MySourceGrid.Styles(_Range.Style.Name).Font.Height + 2
                                End If
                                MySourceGrid.Cols(0).Visible = True
                                MySourceGrid.Rows(MyRow).UserData = _Range
                                With MySourceGrid
                                    For nColumn = 0 To .Cols.Count - 1
                                        If nColumn = 0 Then
                                            ' The label uses the interval notation of the active
                                            ' mode, so fallback rows read like rows matched in the
                                            ' main loop.
                                            Select Case MyCalculation
                                                Case 1
                                                    If _Range.Name <> "" Then
                                                        .Item(MyRow, nColumn) = _Range.Name & " - " & nCount.ToString & " - " & _Range.FormatedLowValue + " <= X < " & _Range.FormatedHighValue
                                                    Else
                                                        .Item(MyRow, nColumn) = "Group - " & nCount.ToString & " - " & _Range.FormatedLowValue + " <= X < " & _Range.FormatedHighValue
                                                    End If
                                                Case 2
                                                    If _Range.Name <> "" Then
                                                        .Item(MyRow, nColumn) = _Range.Name & " - " & nCount.ToString & " - " & _Range.FormatedLowValue + " < X <= " & _Range.FormatedHighValue
                                                    Else
                                                        .Item(MyRow, nColumn) = "Group - " & nCount.ToString & " - " & _Range.FormatedLowValue + " < X <= " & _Range.FormatedHighValue
                                                    End If
                                            End Select

                                            _Range.Caption = CStr(.Item(MyRow, nColumn))
                                            If Not MySourceGrid.Styles("Col_" & _Range.Style.Name) Is Nothing Then
                                                .SetCellStyle(MyRow, nColumn, .Styles("Col_" & _Range.Style.Name))
                                            End If

                                        End If
                                        If Not .GetUserData(MyRow, nColumn) Is Nothing Then
                                            Select Case True
                                                Case .GetUserData(MyRow, nColumn).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)
                                                    If Not MySourceGrid.Styles("Col_" & _Range.Style.Name) Is Nothing Then
                                                        .SetCellStyle(MyRow, nColumn, .Styles("Col_" & _Range.Style.Name))
                                                    End If
                                                ' In the fallback, neighbouring data cells take the
                                                ' range style directly, in both modes, without the
                                                ' format-keeping copy used by the mode 1 loop.
                                                Case nColumn <> MyColumn
                                                    .SetCellStyle(MyRow, nColumn, .Styles(_Range.Style.Name))
                                            End Select
                                        End If

                                    Next

                                End With
                                Exit Sub
                            End If
                        End If

                    ' Reached for values at the measure's minimum that no range claimed, most
                    ' often in mode 2, where the lowest bound is excluded.
                    Case nCellValue = DescriptiveStatistics.Min
                        _Range = Me.RangesStatic.OrderBy(Function(r) r.LowValue).First()
                        ' Reset so the label shows that range's position, since the loop has left
                        ' nCount at its end value.
                        nCount = Me.RangesStatic.IndexOf(_Range) + 1
                        ' Mirrors the Max test, with the gap measured the other way. A lowest
                        ' range that starts above the minimum by more than the relative tolerance
                        ' leaves the cell unclassified.
                        If _Range.IsSelected AndAlso _Range.LowValue - nCellValue <= System.Math.Abs(nCellValue) * 0.000000001 Then
                            If Not MySourceGrid.Styles(_Range.Style.Name) Is Nothing Then
                                MySourceGrid.SetCellStyle(MyRow, MyColumn, MySourceGrid.Styles(_Range.Style.Name))
                                _Range.IsFound = True
                                If Not MySourceGrid.Rows(MyRow).UserData Is Nothing AndAlso MySourceGrid.Rows(MyRow).UserData.GetType Is GetType(RangeRowStatic) Then
                                    _Range.RangeRowsStatic.Add(CType(MySourceGrid.Rows(MyRow).UserData, RangeRowStatic))
                                End If
                                If MySourceGrid.Rows(MyRow).HeightDisplay < MySourceGrid.Styles(_Range.Style.Name).Font.Height Then
                                    MySourceGrid.Rows(MyRow).Height = MySourceGrid.Styles(_Range.Style.Name).Font.Height + 2
                                End If
                                MySourceGrid.Cols(0).Visible = True
                                MySourceGrid.Rows(MyRow).UserData = _Range
                                With MySourceGrid
                                    For nColumn = 0 To .Cols.Count - 1
                                        If nColumn = 0 Then
                                            Select Case MyCalculation
                                                Case 1
                                                    If _Range.Name <> "" Then
                                                        .Item(MyRow, nColumn) = _Range.Name & " - " & nCount.ToString & " - " & _Range.FormatedLowValue + " <= X < " & _Range.FormatedHighValue
                                                    Else
                                                        .Item(MyRow, nColumn) = "Group - " & nCount.ToString & " - " & _Range.FormatedLowValue + " <= X < " & _Range.FormatedHighValue
                                                    End If
                                                Case 2
                                                    If _Range.Name <> "" Then
                                                        .Item(MyRow, nColumn) = _Range.Name & " - " & nCount.ToString & " - " & _Range.FormatedLowValue + " < X <= " & _Range.FormatedHighValue
                                                    Else
                                                        .Item(MyRow, nColumn) = "Group - " & nCount.ToString & " - " & _Range.FormatedLowValue + " < X <= " & _Range.FormatedHighValue
                                                    End If
                                            End Select
                                            _Range.Caption = CStr(.Item(MyRow, nColumn))
                                            If Not MySourceGrid.Styles("Col_" & _Range.Style.Name) Is Nothing Then
                                                .SetCellStyle(MyRow, nColumn, .Styles("Col_" & _Range.Style.Name))
                                            End If

                                        End If
                                        If Not .GetUserData(MyRow, nColumn) Is Nothing Then
                                            Select Case True
                                                Case .GetUserData(MyRow, nColumn).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)
                                                    If Not MySourceGrid.Styles("Col_" & _Range.Style.Name) Is Nothing Then
                                                        .SetCellStyle(MyRow, nColumn, .Styles("Col_" & _Range.Style.Name))
                                                    End If
                                                Case nColumn <> MyColumn
                                                    .SetCellStyle(MyRow, nColumn, .Styles(_Range.Style.Name))
                                            End Select

                                        End If

                                    Next

                                End With
                                ' After this branch the method ends without a match for any value
                                ' that is neither Max nor Min and that no range claimed. The cell
                                ' and row keep their earlier styles, and no range records the row.
                                Exit Sub
                            End If
                        End If
                End Select
            Catch ex As Exception

            End Try

        End Sub


        ''' <summary>
        ''' Applies a named grid style to one cell. It reuses the style if the grid already has one
        ''' by that name, and otherwise adds one based on cStyle, so the cStyle passed in only
        ''' matters the first time a name is used. The row then grows to the font height plus 2 if
        ''' needed. Errors are swallowed.
        ''' </summary>
        Private Sub SetOnlyCellStyle(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As C1.Win.C1FlexGrid.CellStyle, Optional ByVal StyleStrig As String = "My_Style_")
            Try
                If Not ThisGrid.Styles(StyleStrig) Is Nothing Then
                    cStyle = ThisGrid.Styles(StyleStrig)
                Else
                    cStyle = ThisGrid.Styles.Add(StyleStrig, cStyle)
                End If
                ThisGrid.SetCellStyle(Row, Column, cStyle)
                If cStyle.Font.Height + 2 > ThisGrid.Rows(Row).Height Then
                    ThisGrid.Rows(Row).Height = cStyle.Font.Height + 2
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Works like SetOnlyCellStyle, but also copies the Format of cStyleWithFormat onto the
        ''' named style before applying it. Because the grid SetStyle builds the name from that same
        ''' format, a reused style already carries it.
        ''' </summary>
        Private Sub SetOnlyCellStyle1(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal cStyleWithFormat As C1.Win.C1FlexGrid.CellStyle, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As C1.Win.C1FlexGrid.CellStyle, Optional ByVal StyleStrig As String = "My_Style_")
            Try
                If Not ThisGrid.Styles(StyleStrig) Is Nothing Then
                    cStyle = ThisGrid.Styles(StyleStrig)
                Else
                    cStyle = ThisGrid.Styles.Add(StyleStrig, cStyle)
                End If
                ' The assignment affects the shared style, so it applies to every cell already
                ' using this name.
                cStyle.Format = cStyleWithFormat.Format
                ThisGrid.SetCellStyle(Row, Column, cStyle)
                If cStyle.Font.Height + 2 > ThisGrid.Rows(Row).Height Then
                    ThisGrid.Rows(Row).Height = cStyle.Font.Height + 2
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds the range list from RangeData and RangeColors, one range per RangeData row in
        ''' row order, all selected and not yet found. Each range also gets a grid style named by
        ''' its ID, which the grid SetStyle later looks up. If RangeData is Nothing, the list is
        ''' left empty.
        ''' </summary>
        Friend Sub PrepareDistributionRanges(ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyName As String = "")

            ' Cleared first, so ranges and recorded rows from an earlier build are dropped even if
            ' the rebuild below fails.
            Me.RangesStatic.Clear()

            Dim row As Integer
            Dim nRow As Integer
            Dim _Style As C1.Win.C1FlexGrid.CellStyle
            Dim _RangeStatic As RangeStatic

            Try
                With MySourceGrid
                    If Not Me.RangeData Is Nothing Then

                        row = 0
                        For nRow = Me.RangeData.GetLowerBound(0) To Me.RangeData.GetUpperBound(0)
                            _RangeStatic = New RangeStatic

                            'Set Style 
                            _Style = .Styles.Add(_RangeStatic.ID)
                            ' The font is a regular-weight copy of the grid font, and text and
                            ' images are centred. The grid SetStyle compares this font's height
                            ' with row heights.
                            _Style.Font = New System.Drawing.Font(.Font, FontStyle.Regular)
                            ' If RangeColors has fewer entries than RangeData has rows, this
                            ' throws. The empty catch then keeps the ranges added so far, and the
                            ' loop stops there.
                            _Style.BackColor = Me.RangeColors(row)
                            _Style.ForeColor = .ForeColor
                            _Style.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                            _Style.ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter

                            'Set Range
                            _RangeStatic.Name = MyName
                            ' Values pass through CDbl, so RangeData must hold numbers, or strings
                            ' that convert to them. A value that does not convert throws into the
                            ' empty catch and ends the build at that row.
                            _RangeStatic.LowValue = CDbl(Me.RangeData.GetValue(nRow, Me.RangeData.GetLowerBound(1)))
                            _RangeStatic.HighValue = CDbl(Me.RangeData.GetValue(nRow, Me.RangeData.GetUpperBound(1)))
                            _RangeStatic.Style = _Style
                            ' New ranges start selected, so each one takes part in grid and chart
                            ' styling until a caller unselects it.
                            _RangeStatic.IsSelected = True
                            _RangeStatic.IsFound = False

                            Me.RangesStatic.Add(_RangeStatic)

                            ' This counter indexes RangeColors from 0, independent of RangeData's
                            ' own lower bound.
                            row += 1
                        Next
                    End If
                End With
            Catch ex As Exception
            End Try

        End Sub

#End Region

    End Class 'RangeMeasureStatic

End Namespace
