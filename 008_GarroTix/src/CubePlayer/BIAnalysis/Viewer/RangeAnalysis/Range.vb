' Models one value band for range analysis: low and high bounds, an optional grid cell style that
' drives display colors and font, selection and match flags, a generated ID, a name, a caption and
' the rows assigned to the band. The row collection is created lazily on first read, and
' GetMeasureValue walks it to total one measure across the band's rows. An unset style or name
' falls back to fixed defaults when read.
Imports GarroTix.Strings
Imports CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Public Class Range

#Region "Properties"

    ''' <summary>
    ''' Both bounds start at 0 and are set independently. No setter checks that the low bound stays
    ''' at or below the high bound.
    ''' </summary>
    Private mvarLowValue As Double

    Private mvarHighValue As Double

    ''' <summary>
    ''' The style may stay Nothing. ForeColor, BackColor, BorderColor and Font then return black,
    ''' white, dark gray and 8-point Tahoma.
    ''' </summary>
    Private mvarStyle As C1.Win.C1FlexGrid.CellStyle

    Private mvarIsFound As Boolean

    Private mvarIsSelected As Boolean

    Private mvarID As String

    Private mvarName As String


    Private mvarRangeRows As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeRows

#End Region

#Region "Constructors"

    Sub New()
        'Il costruttore
        mvarHighValue = 0


        mvarLowValue = 0

        mvarStyle = Nothing
        mvarIsSelected = False
        mvarIsFound = False
        ' The ID is set only here and exposed read-only, so each instance keeps the same ID for
        ' its whole lifetime.
        mvarID = GuidHelper.GetGUID(False, True)
        mvarName = ""

        mvarCaption = ""
    End Sub

#End Region

#Region "Public Properites"

    ReadOnly Property RangeRows() As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeRows
        Get

            ' The collection is created on first access, so the property never returns Nothing and
            ' callers can count or iterate it without a null check.
            If mvarRangeRows Is Nothing Then mvarRangeRows = New CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeRows
            Return mvarRangeRows
        End Get
    End Property

    Private mvarCaption As String
    Property Caption() As String
        Get
            Return mvarCaption
        End Get
        Set(ByVal value As String)
            mvarCaption = value
        End Set
    End Property

    Public Property Name() As String
        Get
            ' An empty or Nothing name reads back as "Group", because Nothing equals "" in a VB
            ' string comparison. Assigning "" therefore restores that default.
            If mvarName = "" Then
                Return "Group"
            Else
                Return mvarName
            End If

        End Get

        Set(ByVal value As String)
            mvarName = value
        End Set
    End Property

    ReadOnly Property ID() As String
        Get
            Return mvarID
        End Get
    End Property

    ReadOnly Property FormatedLowValue() As String
        Get
            ' Formats with two decimals, a leading zero, a minus sign rather than parentheses for
            ' negatives, and digit grouping from the current culture. With an English culture,
            ' 1234.5 gives "1,234.50" and -0.5 gives "-0.50".
            Return FormatNumber(mvarLowValue, _
                                2, _
                                TriState.True, _
                                TriState.False, _
                                TriState.True)
        End Get
    End Property

    ReadOnly Property FormatedHighValue() As String
        Get
            Return FormatNumber(mvarHighValue, _
                                2, _
                                TriState.True, _
                                TriState.False, _
                                TriState.True)
        End Get
    End Property

    Property Style() As C1.Win.C1FlexGrid.CellStyle
        Get
            Return mvarStyle
        End Get
        Set(ByVal value As C1.Win.C1FlexGrid.CellStyle)
            mvarStyle = value
        End Set
    End Property

    Property HighValue() As Double
        Get
            Return mvarHighValue
        End Get
        Set(ByVal value As Double)
            mvarHighValue = value
        End Set
    End Property

    Property IsFound() As Boolean
        Get
            Return mvarIsFound
        End Get
        Set(ByVal value As Boolean)
            mvarIsFound = value
        End Set
    End Property

    Property IsSelected() As Boolean
        Get
            Return mvarIsSelected
        End Get
        Set(ByVal value As Boolean)
            mvarIsSelected = value
        End Set
    End Property

    ReadOnly Property ForeColor() As System.Drawing.Color
        Get
            If mvarStyle Is Nothing Then Return Color.Black
            Return mvarStyle.ForeColor
        End Get
    End Property

    ReadOnly Property BackColor() As System.Drawing.Color
        Get
            If mvarStyle Is Nothing Then Return Color.White
            Return mvarStyle.BackColor
        End Get
    End Property

    ReadOnly Property BorderColor() As System.Drawing.Color
        Get
            If mvarStyle Is Nothing Then Return Color.DarkGray
            Return mvarStyle.Border.Color
        End Get
    End Property

    ReadOnly Property Font() As System.Drawing.Font
        Get
            ' Builds a fresh Font object on every read while no style is set.
            If mvarStyle Is Nothing Then Return New System.Drawing.Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point)
            Return mvarStyle.Font
        End Get
    End Property

    Public Property LowValue() As Double
        Get
            Return mvarLowValue
        End Get
        Set(ByVal value As Double)
            mvarLowValue = value
        End Set
    End Property

#End Region

#Region "Function"

    ''' <summary>
    ''' Adds up the named measure's Value from each row's RangeRowMeasures. With rows holding 10 and
    ''' 5.5 the result is 15.5, and with no rows it is 0.
    ''' </summary>
    Public Function GetMeasureValue(ByRef MyMeasureUniqueName As String) As Double
        Dim mySum As Double = 0
        If Me.RangeRows.Count <= 0 Then Return mySum

        For Each MyRangeRow As RangeRow In Me.RangeRows
            mySum += MyRangeRow.RangeRowMeasures(MyMeasureUniqueName).Value
        Next

        Return mySum
    End Function

#End Region

End Class
End Namespace
