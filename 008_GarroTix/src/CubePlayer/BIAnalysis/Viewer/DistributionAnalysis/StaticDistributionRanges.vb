' Models one value range for static distribution analysis: its bounds, display color and cell
' style, its selection and found flags, and the grid cells that fall in it, whose values it
' totals. Cells are added through AddRangeCell, which gives each cell a reference back to its
' range. StaticDistributionRanges is a plain list of these ranges.
Imports System.Collections.Generic
Imports System.Drawing
Imports C1.Win.C1FlexGrid


Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
Public Class StaticDistributionRange
    ''' <summary>
    ''' The bounds are typed Object and start as the boxed Double 0.0. The caption properties pass
    ''' them to FormatNumber, so any value stored here must convert to a number.
    ''' </summary>
    Private mvarLow As Object = 0.0
    Private mvarHigh As Object = 0.0

    Private mvarColor As Color = Color.White
    Private mvarIsSelected As Boolean = False

    Private mvarStyle As CellStyle = Nothing
    Private mvarIsFound As Boolean = False

    Private mvarCells As StaticDistributionCells = New StaticDistributionCells

    ''' <summary>
    ''' The getter recreates the cell list if it was cleared, so callers never receive Nothing.
    ''' </summary>
    Public ReadOnly Property StaticCells() As StaticDistributionCells
        Get
            If mvarCells Is Nothing Then mvarCells = New StaticDistributionCells
            Return mvarCells
        End Get
    End Property

    ''' <summary>
    ''' The new cell is built with the source grid, its row and column, its value and this range,
    ''' and is then appended to StaticCells.
    ''' </summary>
    Friend Sub AddRangeCell(ByRef MySourceGrid As C1FlexGrid, ByVal MyRow As Int32, ByVal MyColumn As Int32, ByRef MyCellValue As Object)
        Dim MyItem As StaticDistributionCell = New StaticDistributionCell(MySourceGrid, Me, MyRow, MyColumn, MyCellValue)

        StaticCells.Add(MyItem)
    End Sub

    ''' <summary>
    ''' Falls back to black when no cell style has been assigned.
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
        Set(ByVal Value As Boolean)
            mvarIsFound = Value
        End Set
    End Property


    Public Property Style() As CellStyle
        Get
            Return mvarStyle
        End Get
        Set(ByVal Value As CellStyle)
            mvarStyle = Value
        End Set
    End Property

    ''' <summary>
    ''' Low repersents the minimum value with the range
    ''' </summary>
    Public Property Low() As Object
        Get
            Return mvarLow
        End Get
        Set(ByVal Value As Object)
            mvarLow = Value
        End Set
    End Property

    ''' <summary>
    ''' same as Low but in this case represents the maximm value with the range
    ''' </summary>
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
        Set(ByVal Value As Color)
            mvarColor = Value
        End Set
    End Property


    Public Property IsSelected() As Boolean
        Get
            Return mvarIsSelected
        End Get
        Set(ByVal Value As Boolean)
            mvarIsSelected = Value
        End Set
    End Property


    Public ReadOnly Property Caption() As String
        Get
            ' The format uses two decimals, a leading zero, a minus sign rather than parentheses,
            ' and digit grouping. For example, Low 1234.5 and High 2000 give "1,234.50 - 2,000.00"
            ' when the culture groups with commas.
            Return FormatNumber(mvarLow, 2, TriState.True, TriState.False, TriState.True) & " - " & FormatNumber(mvarHigh, 2, TriState.True, TriState.False, TriState.True)
        End Get
    End Property

    ''' <summary>
    ''' Uses the same format as Caption but with four decimals, so 0.5 gives "0.5000".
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
    ''' Adds up the Value of every cell in the range, and returns 0 when the range has no cells.
    ''' </summary>
    Public ReadOnly Property Sum() As Double
        Get
            Dim MyCell As StaticDistributionCell

            Dim MyValue As Double = 0

            If StaticCells Is Nothing Then Return MyValue
            If StaticCells.Count <= 0 Then Return MyValue

            For Each MyCell In StaticCells
                MyValue += MyCell.Value
            Next
            Return MyValue
        End Get
    End Property
End Class

''' <summary>
''' Adds no members of its own to List(Of StaticDistributionRange).
''' </summary>
Public Class StaticDistributionRanges
    Inherits List(Of StaticDistributionRange)
End Class
End Namespace
