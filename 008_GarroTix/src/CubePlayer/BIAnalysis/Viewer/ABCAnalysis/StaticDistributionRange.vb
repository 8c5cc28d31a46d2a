' Holds one value band of a distribution, bounded by Low and High, with its display color and
' style, selected and found flags, and the cells that fall into it. AddRangeCell creates a
' StaticDistributionCell that knows this range and adds it to StaticCells, and Sum totals the
' values of those cells. Caption and the formatted bounds render Low and High as numbers.
Option Explicit On

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
''' <summary>
''' Static distribution range class
''' For the static analysis
''' </summary>
Public Class StaticDistributionRange

    ''' <summary>
    ''' Low and High are typed Object but start as Double zero; the formatting properties hand them
    ''' to FormatNumber, so they are expected to hold numeric values.
    ''' </summary>
    Private mvarLow As Object = 0.0R

    Private mvarHigh As Object = 0.0R

    Private mvarColor As Color = Color.White

    Private mvarIsSelected As Boolean = False

    ''' <summary>
    ''' With no style assigned, ForeColor falls back to black.
    ''' </summary>
    Private mvarStyle As C1.Win.C1FlexGrid.CellStyle = Nothing

    Private mvarIsFound As Boolean = False


    Private mvarCells As StaticDistributionCells = New StaticDistributionCells()

    ''' <summary>
    ''' Rebuilds an empty list if the field is ever Nothing, so callers always get a list to add to.
    ''' </summary>
    Public ReadOnly Property StaticCells() As StaticDistributionCells
        Get
            If mvarCells Is Nothing Then
                mvarCells = New StaticDistributionCells()

            End If

            Return mvarCells

        End Get

    End Property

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

    Public Property Style() As C1.Win.C1FlexGrid.CellStyle
        Get
            Return mvarStyle

        End Get
        Set(ByVal Value As C1.Win.C1FlexGrid.CellStyle)
            mvarStyle = Value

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
            ' Two-decimal band label: Low 10 and High 20.5 give "10.00 - 20.50".
            Return FormatNumber(mvarLow, 2, TriState.True, TriState.False, TriState.True) & " - " & _
                FormatNumber(mvarHigh, 2, TriState.True, TriState.False, TriState.True)

        End Get

    End Property

    ''' <summary>
    ''' Four decimals for finer bounds: 0.1234567 shows as "0.1235".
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
    ''' Adds the Value of every cell in the band; an empty band sums to 0.
    ''' </summary>
    Public ReadOnly Property Sum() As Double

        Get
            Dim MySum As Double = 0

            If StaticCells Is Nothing Then
                Return MySum

            End If

            If StaticCells.Count <= 0 Then
                Return MySum

            End If

            For Each oStaticDistributionCell As StaticDistributionCell In StaticCells
                MySum += oStaticDistributionCell.Value

            Next

            Return MySum

        End Get

    End Property


    ''' <summary>
    ''' Passes Me so each new cell is tied to this range; there is no duplicate check, so adding the
    ''' same row and column twice counts the value twice in Sum.
    ''' </summary>
    Friend Sub AddRangeCell(ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByRef MyCellValue As Object)
        Dim MyStaticDistributionCell As New StaticDistributionCell(MySourceGrid, Me, MyRow, MyColumn, MyCellValue)
        StaticCells.Add(MyStaticDistributionCell)

    End Sub


End Class
End Namespace
