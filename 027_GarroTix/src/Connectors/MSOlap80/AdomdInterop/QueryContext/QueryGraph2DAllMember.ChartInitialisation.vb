' Builds a 2D chart from a flex grid's data in one of three layouts: paired measures, stacked or
' waterfall columns treated as one point, or plain series. Each entry point stores the grid and
' resets the series and point counters. It then copies the color schema from whichever query
' result is present, T result before S result, into the style. Next it runs the chosen layout's
' data, Y-maximum, style, X-axis and Y-axis steps in that order, then the shared graph properties
' and any reference lines. InitialiseChart2d batches the work between BeginUpdate and EndUpdate
' and also applies excluded series and label angles, which InitialiseChart2d_FromOutside does not.
Imports System.Drawing
Imports System.Math

Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports WinForms = System.Windows.Forms

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryGraph2DAllMember
        Inherits BaseObject

#Region "deklaracije za 2D  graf"

#End Region

#Region "2D graf"

#Region "---INITIALISE CHARTS --"
        ''' <summary>
        ''' Postavlja podatke za prikaz grafova različitim tipovima--
        ''' </summary>
        Friend Sub InitialiseChart2d(ByRef MyGrid As C1.Win.C1FlexGrid.C1FlexGrid)

            Try
                ' The grid and zeroed counters are stored before the null checks, so even a call
                ' that exits early leaves them updated.
                Me.Grid = MyGrid
                Me.mvarDataSeries = 0
                Me.mvarDataPoints = 0

                ' Every later step works on the style's chart control, so without the style or its
                ' control nothing else is done.
                If Me.mvarIQueryGraph2DStyle Is Nothing Then Exit Sub
                If Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Exit Sub

                mvarIQueryGraph2DStyle.Chart2DControl.BeginUpdate()

                ' The T result takes precedence: if it exists but has no color schema, the S
                ' result's schema is not consulted and the style keeps the schema it already had.
                If Not Me.QueryGraphSviMemberiKojeImam.QueryTResult Is Nothing Then
                    If Not Me.QueryGraphSviMemberiKojeImam.QueryTResult.GraphColorSchema Is Nothing Then

                        ' The dictionary is converted into a schema object, which is then named
                        ' from the result's schema name and assigned to the style; the conversion
                        ' itself does not set ItemName.
                        Dim qc As QueryGraphColorSchema = Me.GraphSchemaToCollection(Me.QueryGraphSviMemberiKojeImam.QueryTResult.GraphColorSchema)
                        qc.ItemName = Me.QueryGraphSviMemberiKojeImam.QueryTResult.GraphColorSchemaName
                        Me.IQueryGraph2DStyle.QueryGraphColorSchema = qc

                    End If

                ElseIf Not Me.QueryGraphSviMemberiKojeImam.QuerySResult Is Nothing Then

                    If Not Me.QueryGraphSviMemberiKojeImam.QuerySResult.GraphColorSchema Is Nothing Then

                        Dim qc As QueryGraphColorSchema = Me.GraphSchemaToCollection(Me.QueryGraphSviMemberiKojeImam.QuerySResult.GraphColorSchema)
                        qc.ItemName = Me.QueryGraphSviMemberiKojeImam.QuerySResult.GraphColorSchemaName
                        Me.IQueryGraph2DStyle.QueryGraphColorSchema = qc

                    End If

                End If

                ' The pair-measure test comes first, so it wins over the stacked and waterfall
                ' flags when several are set.
                If Me.IsPairMeasure = True Then

                    Me.SetChartDataFor2DGraph_PairMeasure(Me.Grid)

                    ' Exclusions index Group0's current series list, so they apply to whatever
                    ' series exist at this point, between the data step and the Y-maximum step.
                    Me.SetGraphExcludedSeries()

                    Me.FindAxisYMaxValue_PairMeasures()

                    Me.SetStylesForGraph_PairMeasure()

                    Me.SetAxisXForGraph_PairMeasure()

                    Me.SetAxisYForGraph_PairMeasure()

                Else

                    ' Or evaluates both flags; either one alone selects the column-as-one-point
                    ' layout, which has its own data, maximum, style and axis methods.
                    If Me.IfStacked = True Or Me.IsWatterFalls = True Then

                        Me.SetChartDataFor2DGraph_ColumnAsOnePoint(Me.Grid)

                        Me.SetGraphExcludedSeries()

                        Me.FindAxisYMaxValue_ColumnsAsOnePoint()

                        Me.SetStylesForGraph_ColumnsAsOnePoint()

                        Me.SetAxisXForGraph_ColumnsAsOneAxis()

                        Me.SetAxisYForGraph_ColumnAsOnePoint()

                    Else

                        ' Default layout, used when the chart is neither pair-measure, stacked nor
                        ' waterfall.
                        Me.SetChartDataFor2DGraph(Me.Grid)

                        Me.SetGraphExcludedSeries()

                        Me.FindAxisYMaxValue()

                        Me.SetStylesForGraph()

                        Me.SetAxisXForGraph()

                        Me.SetAxisYForGraph()

                    End If

                End If

                ' Runs for all three layouts, after the layout-specific axis setup.
                Me.SetGraphProperties()

                ' Any one of the three reference-line flags leads to a single SetReferenceLine
                ' call.
                If Me.IsReferentnaLinija_Low = True Or Me.IsReferentnaLinija_Mid = True Or Me.IsReferentnaLinija_High = True Then
                    Me.SetReferenceLine()
                End If

                ' Label angles are applied only by this entry point, as the last step inside the
                ' update batch.
                If Me.doWeHaveLabelsAngle Then
                    Me.SetLabelsAngle()
                End If

            Catch ex As Exception
                Me.mvarIQueryGraph2DStyle.Chart2DControl.EndUpdate()
                ' Throw without an argument passes the original exception on with its stack trace
                ' unchanged.
                Throw
            End Try

            ' An exception after BeginUpdate ends the update batch in the Catch before it is
            ' passed on. The early Exit Sub lines return before BeginUpdate, so
            ' nothing is left open on those paths.
            Me.mvarIQueryGraph2DStyle.Chart2DControl.EndUpdate()
        End Sub

        ''' <summary>
        ''' Hides series by setting their Display to Exclude, using the integer keys of the result's
        ''' excluded-series list as indexes into Group0's series list; the string values are not
        ''' read. For example, with keys 2 and 7 and five series, series 2 is excluded and key 7 is
        ''' skipped.
        ''' </summary>
        Private Sub SetGraphExcludedSeries()
            If Not Me.QueryGraphSviMemberiKojeImam.QueryTResult Is Nothing Then

                ' Uses the same T-before-S precedence as the color schema, so the exclusions come
                ' from the result that supplied the colors.
                If Me.QueryGraphSviMemberiKojeImam.QueryTResult.GraphExcludedSeriesList.Count > 0 Then

                    ' Any exception in the loop is swallowed, so exclusions already applied stay
                    ' in place and the chart build carries on.
                    Try
                        For Each s As KeyValuePair(Of Integer, String) In Me.QueryGraphSviMemberiKojeImam.QueryTResult.GraphExcludedSeriesList

                            If Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0 Is Nothing Then
                                ' The key must lie between 0 and Count minus 1 and point to a
                                ' non-null series; other keys are skipped.
                                If s.Key >= 0 AndAlso s.Key < Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count AndAlso Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Item(s.Key) Is Nothing Then
                                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Item(s.Key).Display = SeriesDisplayEnum.Exclude
                                End If
                            End If
                        Next
                    Catch ex As Exception

                    End Try

                End If

            ElseIf Not Me.QueryGraphSviMemberiKojeImam.QuerySResult Is Nothing Then

                ' Same handling as for the T result, used only when there is no T result.
                If Me.QueryGraphSviMemberiKojeImam.QuerySResult.GraphExcludedSeriesList.Count > 0 Then

                    ' As above, failures are swallowed and earlier exclusions remain.
                    Try
                        For Each s As KeyValuePair(Of Integer, String) In Me.QueryGraphSviMemberiKojeImam.QuerySResult.GraphExcludedSeriesList

                            If Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0 Is Nothing Then
                                ' Same range and null test as for the T result.
                                If s.Key >= 0 AndAlso s.Key < Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count AndAlso Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Item(s.Key) Is Nothing Then
                                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Item(s.Key).Display = SeriesDisplayEnum.Exclude
                                End If
                            End If
                        Next
                    Catch ex As Exception

                    End Try

                End If

            End If
        End Sub

        ''' <summary>
        ''' Public entry point with the same schema and layout steps as InitialiseChart2d. It opens
        ''' no BeginUpdate batch, applies no excluded series and sets no label angles, so the chart
        ''' may redraw after each step.
        ''' </summary>
        Public Sub InitialiseChart2d_FromOutside(ByRef MyGrid As C1.Win.C1FlexGrid.C1FlexGrid)

            Try

                Me.Grid = MyGrid
                Me.mvarDataSeries = 0
                Me.mvarDataPoints = 0

                ' As in InitialiseChart2d, a missing style or chart control ends the call with
                ' only the grid and counters set.
                If Me.mvarIQueryGraph2DStyle Is Nothing Then Exit Sub
                If Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Exit Sub

                ' Same T-before-S schema selection as in InitialiseChart2d.
                If Not Me.QueryGraphSviMemberiKojeImam.QueryTResult Is Nothing Then
                    If Not Me.QueryGraphSviMemberiKojeImam.QueryTResult.GraphColorSchema Is Nothing Then

                        Dim qc As QueryGraphColorSchema = Me.GraphSchemaToCollection(Me.QueryGraphSviMemberiKojeImam.QueryTResult.GraphColorSchema)
                        qc.ItemName = Me.QueryGraphSviMemberiKojeImam.QueryTResult.GraphColorSchemaName
                        Me.IQueryGraph2DStyle.QueryGraphColorSchema = qc

                    End If

                ElseIf Not Me.QueryGraphSviMemberiKojeImam.QuerySResult Is Nothing Then

                    If Not Me.QueryGraphSviMemberiKojeImam.QuerySResult.GraphColorSchema Is Nothing Then

                        Dim qc As QueryGraphColorSchema = Me.GraphSchemaToCollection(Me.QueryGraphSviMemberiKojeImam.QuerySResult.GraphColorSchema)
                        qc.ItemName = Me.QueryGraphSviMemberiKojeImam.QuerySResult.GraphColorSchemaName
                        Me.IQueryGraph2DStyle.QueryGraphColorSchema = qc

                    End If

                End If

                ' Same layout choice and step order as InitialiseChart2d, minus the exclusion
                ' step.
                If Me.IsPairMeasure = True Then

                    Me.SetChartDataFor2DGraph_PairMeasure(Me.Grid)

                    Me.FindAxisYMaxValue_PairMeasures()

                    Me.SetStylesForGraph_PairMeasure()

                    Me.SetAxisXForGraph_PairMeasure()

                    Me.SetAxisYForGraph_PairMeasure()

                Else

                    ' Either flag selects the column-as-one-point layout.
                    If Me.IfStacked = True Or Me.IsWatterFalls = True Then

                        Me.SetChartDataFor2DGraph_ColumnAsOnePoint(Me.Grid)

                        Me.FindAxisYMaxValue_ColumnsAsOnePoint()

                        Me.SetStylesForGraph_ColumnsAsOnePoint()

                        Me.SetAxisXForGraph_ColumnsAsOneAxis()

                        Me.SetAxisYForGraph_ColumnAsOnePoint()

                    Else

                        Me.SetChartDataFor2DGraph(Me.Grid)

                        Me.FindAxisYMaxValue()

                        Me.SetStylesForGraph()

                        Me.SetAxisXForGraph()

                        Me.SetAxisYForGraph()

                    End If

                End If

                ' Shared properties are applied for every layout.
                Me.SetGraphProperties()

                ' Any one of the three flags is enough to add the reference lines.
                If Me.IsReferentnaLinija_Low = True Or Me.IsReferentnaLinija_Mid = True Or Me.IsReferentnaLinija_High = True Then
                    Me.SetReferenceLine()
                End If

            Catch ex As Exception
                ' No update batch is open here, so the exception is passed on with no cleanup.
                Throw
            End Try

        End Sub

        ''' <summary>
        ''' Gives the Y-axis scroll bar a flat look and a size of 10, aligned to
        ''' StringAlignment.Far.
        ''' </summary>
        Private Sub SetAxisYScrollBar()
            With Me.mvarIQueryGraph2DStyle.Chart2DControl
                .ChartArea.AxisY.ScrollBar.Appearance = ScrollBarAppearanceEnum.Flat
                .ChartArea.AxisY.ScrollBar.Size = 10
                .ChartArea.AxisY.ScrollBar.Alignment = StringAlignment.Far
            End With
        End Sub

        ''' <summary>
        ''' Copies colors from the integer-keyed dictionary into a new schema object, mapping key N
        ''' to DataPointNColor for N from 1 to 50.
        ''' </summary>
        Private Function GraphSchemaToCollection(ByVal dd As Dictionary(Of Integer, Color)) As Solutions.QueryGraphColorSchema

            Dim qc As Solutions.QueryGraphColorSchema = New Solutions.QueryGraphColorSchema
            If qc Is Nothing Then
                Return Nothing
            End If

            ' The schema dictionary must hold keys 1 to 50 plus 190 and 200. A missing key throws
            ' KeyNotFoundException, which the caller's Try passes on, and every later chart step is
            ' then skipped.
            qc.DataPoint1Color = dd.Item(1)
            ' Each key is read with Item, which throws when the key is absent, so the first
            ' missing key stops the copy and no schema is returned.
            qc.DataPoint2Color = dd.Item(2)
            qc.DataPoint3Color = dd.Item(3)
            qc.DataPoint4Color = dd.Item(4)
            qc.DataPoint5Color = dd.Item(5)
            qc.DataPoint6Color = dd.Item(6)
            qc.DataPoint7Color = dd.Item(7)
            qc.DataPoint8Color = dd.Item(8)
            qc.DataPoint9Color = dd.Item(9)
            qc.DataPoint10Color = dd.Item(10)
            qc.DataPoint11Color = dd.Item(11)
            qc.DataPoint12Color = dd.Item(12)
            qc.DataPoint13Color = dd.Item(13)
            qc.DataPoint14Color = dd.Item(14)
            qc.DataPoint15Color = dd.Item(15)
            qc.DataPoint16Color = dd.Item(16)
            qc.DataPoint17Color = dd.Item(17)
            qc.DataPoint18Color = dd.Item(18)
            qc.DataPoint19Color = dd.Item(19)
            qc.DataPoint20Color = dd.Item(20)
            qc.DataPoint21Color = dd.Item(21)
            qc.DataPoint22Color = dd.Item(22)
            qc.DataPoint23Color = dd.Item(23)
            qc.DataPoint24Color = dd.Item(24)
            qc.DataPoint25Color = dd.Item(25)
            qc.DataPoint26Color = dd.Item(26)
            qc.DataPoint27Color = dd.Item(27)
            qc.DataPoint28Color = dd.Item(28)
            qc.DataPoint29Color = dd.Item(29)
            qc.DataPoint30Color = dd.Item(30)
            qc.DataPoint31Color = dd.Item(31)
            qc.DataPoint32Color = dd.Item(32)
            qc.DataPoint33Color = dd.Item(33)
            qc.DataPoint34Color = dd.Item(34)
            qc.DataPoint35Color = dd.Item(35)
            qc.DataPoint36Color = dd.Item(36)
            qc.DataPoint37Color = dd.Item(37)
            qc.DataPoint38Color = dd.Item(38)
            qc.DataPoint39Color = dd.Item(39)
            qc.DataPoint40Color = dd.Item(40)
            qc.DataPoint41Color = dd.Item(41)
            qc.DataPoint42Color = dd.Item(42)
            qc.DataPoint43Color = dd.Item(43)
            qc.DataPoint44Color = dd.Item(44)
            qc.DataPoint45Color = dd.Item(45)
            qc.DataPoint46Color = dd.Item(46)
            qc.DataPoint47Color = dd.Item(47)
            qc.DataPoint48Color = dd.Item(48)
            qc.DataPoint49Color = dd.Item(49)
            ' Key 50 is the last data-point color; keys 51 to 189 are not read.
            qc.DataPoint50Color = dd.Item(50)

            ' Background and plot-area colors come from keys outside the data-point range, so they
            ' cannot collide with a point color.
            qc.BackgroundColor = dd.Item(190)
            qc.PlotAreaColor = dd.Item(200)

            ' The returned schema has no ItemName; both callers set it right after this call.
            Return qc

        End Function

#End Region

#End Region

    End Class

End Namespace
