' Holds the value one query measure takes in one row and turns that raw value into a number or
' display text. The raw value is untyped and may be a plain Double, an ADOMD client Cell or a
' QueryTableCell. Value and FormattedValue test for these same three exact types in the same
' order. They fall back to 0 or an empty string for anything else, including Nothing.
Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
    Public Class RangeRowMeasure

        Private mvarQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
        ''' <summary>
        ''' Raw cell content; Nothing until CellValue is set.
        ''' </summary>
        Private mvarValue As Object

        Public Sub New(ByRef MyQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
            Me.mvarQueryMeasure = MyQueryMeasure
        End Sub

        Public ReadOnly Property QueryMeasure() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
            Get
                Return Me.mvarQueryMeasure
            End Get
        End Property

        ''' <summary>
        ''' Rows look measures up by this name, which comes from the query measure's MeasureName.
        ''' </summary>
        Public ReadOnly Property UniqueName() As String
            Get
                Return Me.QueryMeasure.MeasureName

            End Get
        End Property
        Public ReadOnly Property Caption() As String
            Get
                Return Me.QueryMeasure.MeasureCaption
            End Get
        End Property
        Public Property CellValue() As Object
            Get
                Return Me.mvarValue
            End Get
            Set(ByVal value As Object)
                Me.mvarValue = value
            End Set
        End Property
        Public ReadOnly Property Value() As Double
            Get
                Dim myValue As Double = 0
                If Me.CellValue Is Nothing Then
                    Return myValue
                End If
                Const myDoubleType As Boolean = True
                ' The constant is True, so each test simply asks whether the exact runtime type
                ' matches; GetType Is does not match derived types.
                If myDoubleType = (Me.CellValue.GetType Is GetType(Double)) Then
                    Return CType(Me.CellValue, Double)
                End If

                ' Cell values are converted with CType, so a non-null Value must be convertible to
                ' Double; a Cell whose Value is Nothing reads 0.
                If myDoubleType = (Me.CellValue.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)) Then
                    Dim myCell As Microsoft.AnalysisServices.AdomdClient.Cell
                    myCell = CType(Me.CellValue, Microsoft.AnalysisServices.AdomdClient.Cell)
                    If Not myCell Is Nothing AndAlso Not myCell.Value Is Nothing Then
                        myValue = CType(myCell.Value, Double)
                    End If
                ElseIf myDoubleType = (Me.CellValue.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)) Then
                    Dim myQueryTableCell As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell
                    myQueryTableCell = CType(Me.CellValue, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                    If Not myQueryTableCell Is Nothing AndAlso Not myQueryTableCell.ValueOriginal Is Nothing Then
                        myValue = CType(myQueryTableCell.ValueOriginal, Double)
                    End If

                End If

                Return myValue
            End Get
        End Property

        ''' <summary>
        ''' A Double is formatted to two decimals with grouping, so 1234.5 shows as 1,234.50 under
        ''' an en-US culture. Both cell types return the text the source already formatted. A null
        ''' formatted text, or any other type, gives an empty string.
        ''' </summary>
        Public ReadOnly Property FormattedValue() As String
            Get
                Dim myValue As String = ""
                If Me.CellValue Is Nothing Then
                    Return myValue
                End If
                Const myDoubleType As Boolean = True
                If myDoubleType = (Me.CellValue.GetType Is GetType(Double)) Then
                    Return FormatNumber(Me.Value, 2, TriState.True, TriState.False, TriState.True)
                End If

                If myDoubleType = (Me.CellValue.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)) Then
                    Dim myCell As Microsoft.AnalysisServices.AdomdClient.Cell
                    myCell = CType(Me.CellValue, Microsoft.AnalysisServices.AdomdClient.Cell)
                    If Not myCell Is Nothing AndAlso Not myCell.FormattedValue Is Nothing Then
                        Return myCell.FormattedValue
                    End If
                ElseIf myDoubleType = (Me.CellValue.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)) Then
                    Dim myQueryTableCell As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell
                    myQueryTableCell = CType(Me.CellValue, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                    If Not myQueryTableCell Is Nothing AndAlso Not myQueryTableCell.FormattedValueOriginal Is Nothing Then
                        Return myQueryTableCell.FormattedValueOriginal
                    End If

                End If

                Return myValue
            End Get
        End Property

    End Class
End Namespace
