' Keeps one query measure's range-analysis settings and turns its range table into Range objects
' for a C1FlexGrid. The constructor sets the defaults: five low and five high segments, SteelBlue,
' Red and White colours, and a Mean reference. Callers then fill RangeData and RangeColors and
' call PrepareDistributionRanges, which rebuilds Ranges with one grid style per range. Ranges is
' created on first use and is shared with whatever fills each range's RangeRows. IsRangeAvailable
' and Rows then read only the selected ranges.
Option Explicit On
Option Strict On

Imports GarroTix.Math.Statistics
Imports System.Windows.Forms
Imports System.Drawing

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis

    ''' <summary>
    ''' The twin of RangeMeasureStatic for the results of a query (its ranges are Range objects);
    ''' its grid styling by cell is in RangeMeasure.Styles.vb.
    ''' One measure's range analysis: the bounds and colours of its ranges, the statistics whose Min
    ''' and Max decide edge values, and the rows found in each range.
    ''' </summary>
    Partial Public Class RangeMeasure


        ''' <summary>
        ''' How the reference value of the ranges is chosen. The second name of each kind is the
        ''' one the ribbon's state code uses, with the same value.
        ''' </summary>
        Public Enum BalanceValueTypeEnum
            ''' <summary>
            ''' Values run from 0 to 13 in declaration order, so Mean is 0 and Max_80 is 13; each
            ''' alias below reuses one of these values instead of adding a new one.
            ''' </summary>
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
            ''' <summary>
            ''' An alias and its original share a value, so comparing or storing either gives the
            ''' same result, and ToString on such a value may return either name.
            ''' </summary>
            AvgWithPercentageLow = Average_68_LOW
            AvgWithPercentageHigh = Average_68_HIGH
            AvgWithPercentageSegmentLow = Average_95_LOW
            AvgWithPercentageSegmentHigh = Average_95_HIGH
            MeanAvgStDev = StdDev_1_LOW
            MeanAvgAndStDev = StdDev_1_HIGH
            MeanAvgStDevX3 = StdDev_3_LOW
            MeanAvgAndStDevX3 = StdDev_3_HIGH
            Maximum20 = Max_20
            Maximum40 = Max_40
            Maximum60 = Max_60
            Maximum80 = Max_80
        End Enum

#Region "Member Variables"

        ''' <summary>
        ''' The measure passed to the constructor; UniqueName and Caption read through it on each
        ''' call.
        ''' </summary>
        Private mvarQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure

        Private mvarIsPercent As Boolean

        Private mvarDescriptiveStatistics As DescriptiveStatistics
        Private mvarArray As Array

        Private mvarLowColor As Color
        Private mvarHighColor As Color
        Private mvarReferenceColor As Color

        ''' <summary>
        ''' Counts of segments below and above the reference value, both 5 after construction.
        ''' </summary>
        Private mvarLowSegments As Integer
        Private mvarHighSegments As Integer

        Private mvarBalanceValueType As BalanceValueTypeEnum

#End Region

#Region "Constructors"

        ''' <summary>
        ''' RangeData and RangeColors stay Nothing until a caller sets them, and
        ''' PrepareDistributionRanges needs both to build anything.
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
            mvarBalanceValueType = BalanceValueTypeEnum.Mean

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

        Public Property BalanceValueType() As BalanceValueTypeEnum
            Get
                Return mvarBalanceValueType
            End Get
            Set(ByVal value As BalanceValueTypeEnum)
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
        ''' Not cached: each call asks the query measure for its MeasureName.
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

        ''' <summary>
        ''' Each row is one range: the value in its first column is the low bound and the value in
        ''' its last column the high bound; any columns between are not read.
        ''' </summary>
        Private mvarRangeData(,) As Double
        Public Property RangeData() As Double(,)
            Get
                Return mvarRangeData
            End Get
            Set(ByVal Value As Double(,))
                mvarRangeData = Value
            End Set
        End Property

#Region "Ranges"

        Private mvarRanges As Ranges
        ''' <summary>
        ''' Created on first access, so callers never get Nothing and all share the one collection
        ''' that PrepareDistributionRanges clears and refills.
        ''' </summary>
        Public ReadOnly Property Ranges() As Ranges
            Get
                If mvarRanges Is Nothing Then
                    mvarRanges = New Ranges
                End If
                Return mvarRanges
            End Get
        End Property

#End Region

#Region "Colors"

        ''' <summary>
        ''' Indexed from zero in step with RangeData's rows, so colour 0 goes to the first row of
        ''' RangeData, whatever that array's lower bound is.
        ''' </summary>
        Private mvarRangeColors() As Color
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
        ''' True once at least one selected range holds a row; unselected ranges are ignored even
        ''' when they have rows, and an empty collection gives False.
        ''' </summary>
        Public ReadOnly Property IsRangeAvailable() As Boolean
            Get
                If Me.Ranges Is Nothing Then
                    Return False
                End If

                If Me.Ranges.Count <= 0 Then
                    Return False
                End If

                For Each _Range As Range In Me.Ranges
                    If _Range.IsSelected AndAlso _Range.RangeRows.Count > 0 Then
                        Return True
                    End If
                Next
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Sums row counts over selected ranges only; for example, selected ranges with 3 and 4
        ''' rows plus an unselected one with 5 give 7.
        ''' </summary>
        Public ReadOnly Property Rows() As Integer
            Get
                Dim _Rows As Integer = 0
                If Me.Ranges Is Nothing Then
                    Return _Rows
                End If
                If Me.Ranges.Count <= 0 Then
                    Return _Rows
                End If
                For Each _Range As Range In Me.Ranges
                    If _Range.IsSelected AndAlso _Range.RangeRows.Count > 0 Then
                        _Rows += _Range.RangeRows.Count
                    End If
                Next
                Return _Rows
            End Get
        End Property

#End Region

#End Region

#Region "Methods"

        ''' <summary>
        ''' Rebuilds Ranges from RangeData, one Range per row, each with its own grid style, and
        ''' copies MyName to every range. Call it after RangeData and RangeColors are set and before
        ''' cells are styled, because the styling looks for these ranges and styles.
        ''' </summary>
        Friend Sub PrepareDistributionRanges(ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyName As String = "")

            ' Clearing first makes a repeat call replace the ranges instead of appending to them;
            ' when RangeData is Nothing the collection is left empty.
            Me.Ranges.Clear()

            Dim row As Integer
            Dim nRow As Integer
            Dim _Style As C1.Win.C1FlexGrid.CellStyle
            Dim _Range As Range

            ' On any exception the loop stops and the ranges added so far remain in Ranges.
            Try
                With MySourceGrid
                    If Not Me.RangeData Is Nothing Then

                        ' row counts ranges from zero to index RangeColors, while nRow follows
                        ' RangeData's own bounds, which need not start at zero.
                        row = 0
                        For nRow = Me.RangeData.GetLowerBound(0) To Me.RangeData.GetUpperBound(0)
                            _Range = New Range

                            'Set Style 
                            _Style = .Styles.Add(_Range.ID)
                            ' The style is named by the range's ID, so each range gets a distinct
                            ' grid style; it takes the grid's font as Regular and the grid's fore
                            ' colour, and centres both text and images.
                            _Style.Font = New System.Drawing.Font(.Font, FontStyle.Regular)
                            _Style.BackColor = Me.RangeColors(row)
                            _Style.ForeColor = .ForeColor
                            _Style.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                            _Style.ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter

                            'Set Range
                            _Range.Name = MyName
                            ' Example: rows {0,10}, {10,20} and {20,30} give three ranges, 0 to
                            ' 10, 10 to 20 and 20 to 30, coloured with RangeColors(0) to
                            ' RangeColors(2).
                            _Range.LowValue = CDbl(Me.RangeData.GetValue(nRow, Me.RangeData.GetLowerBound(1)))
                            _Range.HighValue = CDbl(Me.RangeData.GetValue(nRow, Me.RangeData.GetUpperBound(1)))
                            _Range.Style = _Style
                            ' All ranges start selected and not found. SetStyle sets IsFound and
                            ' fills RangeRows as cells are styled.
                            _Range.IsSelected = True
                            _Range.IsFound = False

                            ' Ranges keeps the same order as the rows of RangeData.
                            Me.Ranges.Add(_Range)

                            row += 1
                        Next
                    End If
                End With
            Catch ex As Exception
            End Try

        End Sub

#End Region

    End Class 'RangeMeasure

End Namespace
