' One value band of a distribution: its closed low and high bounds, its display colour and grid
' style, a selection flag, and the cells placed in it. DistributionMeasure builds the bands and
' fills them through AddRangeCell. Sum then totals those cells' values, and each DistributionCell
' divides by it to give its share within the band.
Imports C1.Win.C1FlexGrid

Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
    Public Class DistributionRange
        Private mvarLow As Object = 0.0
        Private mvarHigh As Object = 0.0
        Private mvarColor As System.Drawing.Color = System.Drawing.Color.White
        Private mvarIsSelected As Boolean = False
        Private mvarStyle As CellStyle = Nothing
        Private mvarIsFound As Boolean = False
        Private mvarCells As DistributionCells = New DistributionCells

        Public ReadOnly Property Cells As DistributionCells
            Get
                ' Recreated if Nothing, so callers never get Nothing from Cells.
                If mvarCells Is Nothing Then mvarCells = New DistributionCells
                Return mvarCells
            End Get
        End Property

        Public ReadOnly Property ForeColor As System.Drawing.Color
            Get
                ' Black is returned while no style is set.
                If mvarStyle Is Nothing Then Return System.Drawing.Color.Black
                Return mvarStyle.ForeColor
            End Get
        End Property

        ''' <summary>
        ''' Set by DistributionMeasure.SetStyle once a cell lands in this band;
        ''' PrepareDistributionRanges resets it to False.
        ''' </summary>
        Public Property IsFound As Boolean
            Get
                Return mvarIsFound
            End Get
            Set(ByVal Value As Boolean)
                mvarIsFound = Value
            End Set
        End Property
        Public Property Style As CellStyle
            Get
                Return mvarStyle
            End Get
            Set(ByVal value As CellStyle)
                mvarStyle = value
            End Set
        End Property


        ''' <summary>
        ''' Held as Object with a default of 0.0; DistributionMeasure compares it through CDbl, so
        ''' it must hold something convertible to Double.
        ''' </summary>
        Public Property Low As Object
            Get
                Return mvarLow
            End Get
            Set(ByVal Value As Object)
                mvarLow = Value
            End Set
        End Property
        Public Property High As Object
            Get
                Return mvarHigh
            End Get
            Set(ByVal Value As Object)
                mvarHigh = Value
            End Set
        End Property
        Public Property Color As System.Drawing.Color
            Get
                Return mvarColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                mvarColor = Value
            End Set
        End Property
        Public Property IsSelected As Boolean
            Get
                Return mvarIsSelected
            End Get
            Set(ByVal Value As Boolean)
                mvarIsSelected = Value
            End Set
        End Property
        ''' <summary>
        ''' Shows both bounds with two decimals: low 0 and high 12.5 give 0.00 - 12.50 under a
        ''' dot-decimal culture.
        ''' </summary>
        Public ReadOnly Property Caption As String
            Get
                Return FormatNumber(mvarLow, 2, TriState.True, TriState.False, TriState.True) & " - " & _
                       FormatNumber(mvarHigh, 2, TriState.True, TriState.False, TriState.True)
            End Get
        End Property
        ''' <summary>
        ''' Four-decimal form of a bound: 12.5 becomes 12.5000.
        ''' </summary>
        Public ReadOnly Property FormatedLowValue As String
            Get
                Return FormatNumber(mvarLow, 4, TriState.True, TriState.False, TriState.True)
            End Get
        End Property
        Public ReadOnly Property FormatedHighValue As String
            Get
                Return FormatNumber(mvarHigh, 4, TriState.True, TriState.False, TriState.True)
            End Get
        End Property
        ''' <summary>
        ''' Total of every recorded cell's Value, recomputed on each call; 0 when the band has no
        ''' cells.
        ''' </summary>
        Public ReadOnly Property Sum As Double
            Get
                Dim MySum As Double = 0
                If Me.Cells Is Nothing Then Return MySum
                If Me.Cells.Count <= 0 Then Return MySum

                For Each MyCell As Viewer.DistributionAnalysis.DistributionCell In Me.Cells
                    MySum += MyCell.Value
                Next
                Return MySum
            End Get
        End Property

        ''' <summary>
        ''' The new cell points back at this band, so its PercentInSeries divides by this band's
        ''' Sum.
        ''' </summary>
        Friend Sub AddRangeCell(ByRef MySourceGrid As C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByRef MyCellValue As Object)
            Dim MyCell As New DistributionCell(MySourceGrid, Me, MyRow, MyColumn, MyCellValue)
            Me.Cells.Add(MyCell)
        End Sub
    End Class
End Namespace
