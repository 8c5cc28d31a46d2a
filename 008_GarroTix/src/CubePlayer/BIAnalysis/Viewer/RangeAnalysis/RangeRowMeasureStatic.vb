' Pairs one query measure with the value a range row holds for it. It turns that value into a
' Double for sorting and a string for display. UniqueName and Caption come from the wrapped
' QueryMeasure. Callers set CellValue after construction, and it may hold a Double or a
' QueryStaticReportCell.
Imports SPCN = GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis

Public Class RangeRowMeasureStatic

#Region "   Class variables   "

    Private mvarQueryMeasureStatic As SPCN.QueryContext.QueryMeasure
    ''' <summary>
    ''' Raw cell content, which stays Nothing until CellValue is set.
    ''' </summary>
    Private mvarValue As Object

#End Region

#Region "   Constructors   "

    Public Sub New(ByRef MyQueryMeasure As SPCN.QueryContext.QueryMeasure)
        mvarQueryMeasureStatic = MyQueryMeasure
    End Sub

#End Region

#Region "   Class properties   "

    Public ReadOnly Property QueryMeasure() As SPCN.QueryContext.QueryMeasure
        Get
            Return mvarQueryMeasureStatic
        End Get
    End Property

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

    Public Property CellValue() As Object
        Get
            Return mvarValue
        End Get
        Set(ByVal Value As Object)
            mvarValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 when CellValue is Nothing, is a report cell flagged CellIsNull, or is any type
    ''' other than Double or QueryStaticReportCell. A non-null report cell gives its CellValue as a
    ''' Double.
    ''' </summary>
    Public ReadOnly Property Value() As Double
        Get
            Dim MyValue As Double = 0
            If CellValue Is Nothing Then Return MyValue
            Select Case True
                Case CellValue.GetType Is GetType(Double)
                    Return CDbl(CellValue)
                Case CellValue.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                    Dim MyCell As SPCN.Solutions.QueryStaticReportCell = CType(CellValue, SPCN.Solutions.QueryStaticReportCell)
                    If Not MyCell Is Nothing Then
                        If MyCell.CellIsNull = False Then
                            MyValue = MyCell.CellValue
                        End If
                    End If
            End Select

            Return MyValue
        End Get
    End Property

    Public ReadOnly Property FormattedValue() As String
        Get
            Dim MyFormattedValue As String = ""
            If CellValue Is Nothing Then Return MyFormattedValue
            Select Case True
                Case CellValue.GetType Is GetType(Double)
                    ' Two decimals, a leading zero, a minus sign rather than parentheses, and
                    ' digit grouping: 1234.5 gives 1,234.50 under an en-US culture.
                    Return FormatNumber(Value, 2, TriState.True, TriState.False, TriState.True)
                ' A report cell supplies its own formatted text. If that text is Nothing, or the
                ' value is of any other type, the result is an empty string.
                Case CellValue.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                    Dim MyCell As SPCN.Solutions.QueryStaticReportCell = CType(CellValue, SPCN.Solutions.QueryStaticReportCell)
                    If Not MyCell Is Nothing Then
                        If Not MyCell.CellFormattedValue Is Nothing Then
                            MyFormattedValue = MyCell.CellFormattedValue
                        End If
                    End If
            End Select

            Return MyFormattedValue
        End Get
    End Property

#End Region

End Class

End Namespace
