' Describes one band of a range analysis: a low and high bound, the grid cell style used to paint
' values in it, selection and found flags, and the rows assigned to it. Each instance gets its own
' generated ID at construction, and the row list is created only when first read. The color and
' font properties read from the style and fall back to fixed defaults while no style is set.
' GetMeasureValue totals one measure over the band's rows.
Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis

    Public Class RangeStatic

        Private mvarLowValue As Double
        Private mvarHighValue As Double
        Private mvarStyle As C1.Win.C1FlexGrid.CellStyle
        Private mvarIsFound As Boolean
        Private mvarIsSelected As Boolean
        Private mvarID As String
        Private mvarName As String
        Private mvarRangeRows As RangeRowsStatic
        Private mvarCaption As String

        Public Sub New()
            Me.mvarHighValue = 0
            Me.mvarLowValue = 0
            Me.mvarStyle = Nothing
            Me.mvarIsSelected = False
            Me.mvarIsFound = False
            ' ID is fixed here and has no setter, so it identifies this band for its whole life.
            Me.mvarID = GarroTix.Strings.GuidHelper.GetGUID(False, True)
            Me.mvarName = ""
            Me.mvarCaption = ""
        End Sub

        ''' <summary>
        ''' Created on first read so a band with no rows still returns an empty list rather than
        ''' Nothing.
        ''' </summary>
        Public ReadOnly Property RangeRowsStatic() As RangeRowsStatic
            Get
                If Me.mvarRangeRows Is Nothing Then

                    Me.mvarRangeRows = New RangeRowsStatic
                End If
                Return Me.mvarRangeRows
            End Get
        End Property

        Public Property Caption() As String
            Get
                Return Me.mvarCaption
            End Get
            Set(ByVal value As String)
                Me.mvarCaption = value
            End Set
        End Property

        ''' <summary>
        ''' An empty stored name reads back as Group, so assigning an empty string restores that
        ''' default.
        ''' </summary>
        Public Property Name() As String
            Get
                If Me.mvarName = "" Then
                    Return "Group"
                End If
                Return Me.mvarName
            End Get
            Set(ByVal value As String)
                Me.mvarName = value
            End Set
        End Property

        Public ReadOnly Property ID() As String
            Get
                Return Me.mvarID
            End Get
        End Property

        ''' <summary>
        ''' Both bounds are shown with two decimals, a leading zero and digit grouping, for example
        ''' 1234.5 as 1,234.50 under an en-US culture.
        ''' </summary>
        Public ReadOnly Property FormatedLowValue() As String
            Get

                Return FormatNumber(Me.mvarLowValue, 2, TriState.True, TriState.False, TriState.True)
            End Get
        End Property

        Public ReadOnly Property FormatedHighValue() As String
            Get
                Return FormatNumber(Me.mvarHighValue, 2, TriState.True, TriState.False, TriState.True)

            End Get
        End Property

        Public Property Style() As C1.Win.C1FlexGrid.CellStyle
            Get
                Return Me.mvarStyle
            End Get
            Set(ByVal value As C1.Win.C1FlexGrid.CellStyle)
                Me.mvarStyle = value
            End Set
        End Property

        Public Property HighValue() As Double
            Get
                Return Me.mvarHighValue
            End Get
            Set(ByVal value As Double)
                Me.mvarHighValue = value
            End Set
        End Property

        Public Property IsFound() As Boolean
            Get
                Return Me.mvarIsFound
            End Get
            Set(ByVal value As Boolean)
                Me.mvarIsFound = value
            End Set
        End Property

        Public Property IsSelected() As Boolean
            Get
                Return Me.mvarIsSelected
            End Get
            Set(ByVal value As Boolean)
                Me.mvarIsSelected = value
            End Set
        End Property

        ''' <summary>
        ''' Without a style, painting falls back to black text, a white background, a dark gray
        ''' border and 8-point regular Tahoma.
        ''' </summary>
        Public ReadOnly Property ForeColor() As System.Drawing.Color
            Get

                If Me.mvarStyle Is Nothing Then
                    Return System.Drawing.Color.Black
                Else
                    Return Me.mvarStyle.ForeColor
                End If
            End Get
        End Property

        Public ReadOnly Property BackColor() As System.Drawing.Color
            Get
                If Me.mvarStyle Is Nothing Then
                    Return System.Drawing.Color.White
                Else
                    Return Me.mvarStyle.BackColor
                End If
            End Get
        End Property

        Public ReadOnly Property BorderColor() As System.Drawing.Color
            Get
                If Me.mvarStyle Is Nothing Then
                    Return System.Drawing.Color.DarkGray
                Else
                    Return Me.mvarStyle.Border.Color
                End If
            End Get
        End Property

        Public ReadOnly Property Font() As System.Drawing.Font
            Get
                If Me.mvarStyle Is Nothing Then
                    ' A new Font object is created on each read while no style is set.
                    Return New System.Drawing.Font("Tahoma", 8, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
                Else
                    Return Me.mvarStyle.Font
                End If
            End Get
        End Property

        ''' <summary>
        ''' LowValue and HighValue are set independently of each other.
        ''' </summary>
        Public Property LowValue() As Double
            Get
                Return Me.mvarLowValue
            End Get
            Set(ByVal value As Double)
                Me.mvarLowValue = value
            End Set
        End Property

        ''' <summary>
        ''' Adds up the named measure's Value over every row in the band and returns 0 when there
        ''' are none; rows holding 10 and 2.5 give 12.5. Each row is expected to hold a measure
        ''' under that name.
        ''' </summary>
        Public Function GetMeasureValue(ByRef MyMeasureUniqueName As String) As Double
            Dim myRangRow As RangeRowStatic
            Dim myResult As Double = 0
            If Me.RangeRowsStatic.Count <= 0 Then
                Return myResult
            End If
            For Each myRangRow In Me.RangeRowsStatic
                myResult += myRangRow.RangeRowMeasuresStatic(MyMeasureUniqueName).Value
            Next
            Return myResult
        End Function

    End Class

    ''' <summary>
    ''' Plain list of bands.
    ''' </summary>
    Public Class RangesStatic
        Inherits System.Collections.Generic.List(Of RangeStatic)
    End Class

End Namespace
