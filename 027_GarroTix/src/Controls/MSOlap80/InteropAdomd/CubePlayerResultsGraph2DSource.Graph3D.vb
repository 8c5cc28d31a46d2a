' Builds the optional 3D surface view that sits beside the 2D chart in Panel1, copying the 2D
' chart's labels and colors and plotting the data grid of the selected measure. PrepareGraph3D
' takes one of two paths. In the first, it removes the 3D chart and splitter so the 2D chart fills
' the panel. In the second, it adds them, restores the split and styles and fills the 3D chart,
' with both charts held in update mode. The 3D axis labels are read from the 2D chart's value
' labels and series, so the 2D chart must be populated first; the matching QueryMeasure supplies
' the Z range and number format, which SetAxisFormats turns into an annotation format string.
Imports GarroTix.Common.CP3Definitions
Imports GarroTix.Common.CP3Definitions.DisplayLanguages
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports GarroTix.Utility.DelimitedStringOperations
Imports GarroTix.Controls.AdomdControlBase
Imports GarroTix.Common.ImageOption
Imports GarroTix.Utility
Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1Chart
Imports System.Linq


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsGraph2DSource
    Inherits CubePlayerGraph2DSource

    ''' <summary>
    ''' QueryTableResult.Graph3D chooses between the two layouts; the 3D branch copies its X and Y
    ''' labels from GraphControl, so that chart must already hold its value labels and series.
    ''' </summary>
    Protected Overrides Sub PrepareGraph3D()


        If Not QueryTableResult.Graph3D Then

            ' The 3D chart and splitter are taken out of the panel if present, and the 2D chart,
            ' docked Fill, takes the whole area.
            If Panel1.Controls.ContainsKey("Graphcontrol3D") Then
                Panel1.Controls.RemoveByKey("GraphControl3D")
            End If
            If Panel1.Controls.ContainsKey("Splitter1") Then
                Panel1.Controls.RemoveByKey("Splitter1")
            End If
            GraphControl3D.Visible = False
            Splitter1.Visible = False
            GraphControl.Dock = DockStyle.Fill

        Else

            ' Without a 3D control there is nothing to show, and leaving before BeginUpdate means
            ' no update is left open.
            If GraphControl3D Is Nothing Then Exit Sub


            ' Both charts stay in update mode until after the Try, so the layout and styling below
            ' are drawn once; EndUpdate runs whether the Try finishes, exits early or swallows an
            ' exception.
            GraphControl.BeginUpdate()
            GraphControl3D.BeginUpdate()
            ' Done only the first time: the 2D chart docks Left and the splitter Right, before the
            ' 3D chart is added next to them.
            If Not Panel1.Controls.ContainsKey("Splitter1") Then
                GraphControl.Dock = DockStyle.Left
                Splitter1.Dock = DockStyle.Right
                Panel1.Controls.Add(Splitter1)

                Dim tempSize As Size = New Size(Panel1.Width / 2, Panel1.Height)
                ' The stored position is a percentage of the panel width: width 800 and position
                ' 25 give 800 * 0.25 = 200 pixels. Without one the split is half the width. The
                ' Double result is rounded when it is assigned to the Integer.
                If Not QueryTableResult Is Nothing AndAlso QueryTableResult.DoWeHave3DsplitterPosition Then

                    Dim tempSize2 As Size = New Size(Panel1.Width, Panel1.Height)
                    Dim tempSplitterPositionInPixels As Integer = Panel1.Width * (QueryTableResult.Graph3DSplitterPosition / 100)
                    Splitter1.SplitPosition = tempSplitterPositionInPixels
                Else
                    Splitter1.SplitPosition = (Panel1.Width / 2)
                End If

            End If
            ' The 3D chart is docked Right at half the width, and the 2D chart is switched to Fill
            ' so it takes whatever space the 3D chart and splitter leave.
            If Not Panel1.Controls.ContainsKey("Graphcontrol3D") Then
                Panel1.Controls.Add(GraphControl3D)
                Dim tempSize3 As Size = New Size(Panel1.Width / 2, Panel1.Height)
                GraphControl3D.Dock = DockStyle.Right
                GraphControl3D.Size = tempSize3
                GraphControl.Dock = DockStyle.Fill
                'reset splitter position if it exists in Query Table Result

            End If

            ' This runs on every call, not only when the controls were just added, so a saved
            ' percentage replaces the half-width defaults set above.
            If Not QueryTableResult Is Nothing AndAlso QueryTableResult.DoWeHave3DsplitterPosition Then

                Dim tempSizeReset As Size = New Size(Panel1.Width, Panel1.Height)
                Dim tempSplitterPositionReset As Integer = Panel1.Width * (QueryTableResult.Graph3DSplitterPosition / 100)
                Splitter1.SplitPosition = tempSplitterPositionReset
            Else
                Splitter1.SplitPosition = (Panel1.Width / 2)


            End If

            Try
                ' The tooltip helper is created once per instance and is bound to the 3D chart's
                ' window handle.
                If mvarChart3DTooltips Is Nothing Then
                    mvarChart3DTooltips = New GarroTix.Common.Tooltips(GraphControl3D.Handle.ToInt32, "", False, 1000, True, Color.LightYellow, Color.Black)
                End If

                GraphControl3D.Refresh()

                With GraphControl3D
                    ' Labels from an earlier build are cleared so the label loops below do not
                    ' append duplicates.
                    .ChartArea.AxisX.ValueLabels.Clear()
                    .ChartArea.AxisY.ValueLabels.Clear()
                    .ChartArea.AxisZ.ValueLabels.Clear()


                    ' If no caption matches, the For Each variable is left on the last measure
                    ' rather than Nothing, so the caption is compared again below. An empty
                    ' collection leaves it Nothing. In either case Exit Try skips all styling and
                    ' data but still reaches EndUpdate.
                    Dim tempQM As QueryMeasure
                    For Each tempQM In QueryTableResult.QueryMeasures
                        If tempQM.MeasureCaption.ToUpper = QueryGraph2DAllMember.GraphUniqueName.ToUpper Then
                            Exit For
                        End If
                    Next

                    If tempQM Is Nothing OrElse tempQM.MeasureCaption.ToUpper <> QueryGraph2DAllMember.GraphUniqueName.ToUpper Then Exit Try


                    With GraphControl3D
                        .ChartArea.View.IsInteractive = True
                        .ChartArea.View.PreviewMethod = C1.Win.C1Chart3D.PreviewMethodEnum.Rotate
                        ' Back colors and foreground colors follow the 2D chart so the two views
                        ' look alike.
                        .ChartArea.Style.BackColor = GraphControl.ChartArea.Style.BackColor
                        .BackColor = GraphControl.BackColor

                        ' When the flag is set, the image is stretched and the chart area is made
                        ' transparent so the image shows through. Otherwise the image is still
                        ' assigned but drawn unscaled, and the chart area colors stay as copied.
                        If Not QueryTableResult Is Nothing AndAlso QueryTableResult.IsItStilSaSlikom_Graf Then
                            GraphControl3D.BackgroundImage = QueryTableResult.StilSaSlikom_Slika_Graf
                            GraphControl3D.BackgroundImageLayout = ImageLayout.Stretch
                            GraphControl3D.ChartArea.Style.BackColor = Color.Transparent
                            GraphControl3D.ChartArea.Style.BackColor2 = Color.Transparent

                        Else
                            GraphControl3D.BackgroundImage = QueryTableResult.StilSaSlikom_Slika_Graf
                            GraphControl3D.BackgroundImageLayout = ImageLayout.None
                        End If
                        GraphControl3D.ChartArea.Style.ForeColor = GraphControl.ChartArea.AxisX.ForeColor
                        GraphControl3D.ForeColor = GraphControl.ChartArea.AxisX.ForeColor

                        GraphControl3D.ChartArea.AxisX.MajorGrid.Style.Color = GraphControl.ChartArea.AxisX.ForeColor
                        GraphControl3D.ChartArea.AxisY.MajorGrid.Style.Color = GraphControl.ChartArea.AxisY.ForeColor
                        GraphControl3D.ChartArea.AxisZ.MajorGrid.Style.Color = GraphControl.ChartArea.AxisX.ForeColor


                        .UseDoubleBuffer = True
                        ' These zoom and shift values are fixed and do not depend on the panel
                        ' size.
                        .ChartArea.View.ViewportScale = 1.6
                        .ChartArea.View.ViewportHorizontalShift = 0.2
                        .ChartArea.View.ViewportVerticalShift = -0.15

                        .ChartArea.AxisX.Visible = True
                        .ChartArea.AxisY.Visible = True


                        .ChartArea.AxisX.AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.ValueLabels
                        .ChartArea.AxisY.AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.ValueLabels

                        .ChartArea.AxisY.AnnoRotated = True
                        .ChartArea.AxisX.AnnoRotated = True
                        .ChartArea.AxisZ.AnnoRotated = True
                        .ChartArea.AxisX.AnnoPosition = C1.Win.C1Chart3D.AnnoPositionEnum.Edge
                        .ChartArea.AxisY.AnnoPosition = C1.Win.C1Chart3D.AnnoPositionEnum.Edge
                        .ChartArea.AxisZ.AnnoPosition = C1.Win.C1Chart3D.AnnoPositionEnum.Edge

                        .ChartArea.AxisZ.MajorGrid.IsOnXZPlane = True
                        .ChartArea.AxisZ.MajorGrid.IsOnYZPlane = True

                        ' The 3D Y axis takes the 2D X axis categories. Each label is copied in
                        ' order with values 0, 1, 2, and so on, matching the zero-based grid
                        ' filled below. UnitMajor 1 gives one tick per category.
                        With .ChartArea.AxisY
                            .AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.ValueLabels
                            .AnnoFormat = C1.Win.C1Chart3D.FormatEnum.NoFormat
                            .AutoMax = True
                            .AutoMin = True
                            .UnitMajor = 1

                            Dim tempValue As Integer = 0
                            For Each ltvw As ValueLabel In GraphControl.ChartArea.AxisX.ValueLabels
                                Dim vla As New C1.Win.C1Chart3D.Chart3DAxisLabel
                                vla.Text = ltvw.Text
                                vla.Value = tempValue
                                .ValueLabels.Add(vla)
                                tempValue = tempValue + 1
                            Next

                        End With

                        .ChartGroups.ContourStyles.ColorSet = C1.Win.C1Chart3D.ColorSetEnum.RainBow


                        Dim tempLevel1Caption As String = ""
                        Dim tempTotalLevel1Caption As String = ""


                        ' The 3D X axis is labelled with the 2D chart's series labels, again
                        ' numbered from 0, so each series takes one position along X.
                        With .ChartArea.AxisX

                            Dim tempValue As Integer = 0
                            For Each ltvw As ChartDataSeries In GraphControl.ChartGroups.Group0.ChartData.SeriesList
                                Dim vla As New C1.Win.C1Chart3D.Chart3DAxisLabel
                                vla.Text = ltvw.Label
                                vla.Value = tempValue
                                .ValueLabels.Add(vla)
                                tempValue = tempValue + 1
                            Next

                        End With
                        .ChartArea.AxisZ.ShouldSerializeMax()
                        .ChartArea.AxisZ.ShouldSerializeMin()
                        .ChartArea.AxisZ.ShouldSerializeUnitMajor()
                        .ChartArea.AxisZ.ShouldSerializeUnitMinor()


                        Dim lDataSet As C1.Win.C1Chart3D.Chart3DDataSetGrid = .ChartGroups.Group0.ChartData.Set

                        ' The grid size comes from the bounds of the data array: the count along
                        ' dimension 1 becomes RowCount and the count along dimension 0 becomes
                        ' ColumnCount. A Data array of (1 To 3, 1 To 4) gives 4 rows and 3
                        ' columns.
                        lDataSet.RowCount = QueryGraph2DAllMember.Data.GetUpperBound(1) - QueryGraph2DAllMember.Data.GetLowerBound(1) + 1
                        lDataSet.ColumnCount = QueryGraph2DAllMember.Data.GetUpperBound(0) - QueryGraph2DAllMember.Data.GetLowerBound(0) + 1
                        lDataSet.RowOrigin = 0
                        lDataSet.ColumnOrigin = 0
                        lDataSet.RowDelta = 1
                        lDataSet.ColumnDelta = 1

                        ' Each cell is copied with both indices reduced by one, which maps an
                        ' array whose bounds start at 1 onto zero-based grid indices. The first
                        ' grid index comes from dimension 0 and the second from dimension 1.
                        For r As Integer = QueryGraph2DAllMember.Data.GetLowerBound(0) To QueryGraph2DAllMember.Data.GetUpperBound(0)
                            For c As Integer = QueryGraph2DAllMember.Data.GetLowerBound(1) To QueryGraph2DAllMember.Data.GetUpperBound(1)
                                lDataSet.Item(r - 1, c - 1) = QueryGraph2DAllMember.Data.GetValue(r, c)
                            Next
                        Next

                        With .ChartArea.AxisZ
                            .AutoMajor = True
                            .AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.Values

                            ' The Z range is set by hand so that zero is always included with 10%
                            ' headroom. A max of 500 and a min of -200 give -220 to 550, while a
                            ' measure with no negative values starts at 0.
                            .AutoMax = False
                            .AutoMin = False

                            If tempQM.MeasureMaxValue >= 0 Then
                                GraphControl3D.ChartArea.AxisZ.Max = tempQM.MeasureMaxValue * 1.1
                            Else
                                GraphControl3D.ChartArea.AxisZ.Max = 0
                            End If
                            If tempQM.MeasureMinValue >= 0 Then
                                GraphControl3D.ChartArea.AxisZ.Min = 0
                            Else
                                GraphControl3D.ChartArea.AxisZ.Min = tempQM.MeasureMinValue * 1.1
                            End If


                            ' The format is chosen after Max is set because SetAxisFormats reads
                            ' it. Doubling the automatic major unit halves the number of Z
                            ' annotations.
                            .AnnoFormat = C1.Win.C1Chart3D.FormatEnum.userfmt
                            SetAxisFormats(GraphControl3D.ChartArea.AxisZ, tempQM.FormatStringToUse)
                            .UnitMajor = .UnitMajor * 2

                        End With

                        With .ChartGroups
                            ' This drops the first color of the rainbow contour set chosen
                            ' earlier, so zoning starts at the second color.
                            .ContourStyles.Colors.RemoveAt(0)
                        End With


                        With .ChartGroups.Group0
                            .Elevation.MeshTopColor = Drawing.Color.Gainsboro
                            .Elevation.IsShaded = True
                            .Elevation.IsMeshed = True
                            .Elevation.Transparency = 200
                            .Contour.IsZoned = True


                        End With

                    End With
                End With


            Catch ex As Exception




            End Try


            ' This is reached whichever way the Try ended, so both charts leave update mode and
            ' are shown together with the splitter.
            GraphControl.EndUpdate()
            GraphControl3D.EndUpdate()
            GraphControl.Visible = True
            GraphControl3D.Visible = True
            Splitter1.Visible = True

        End If

    End Sub
    ''' <summary>
    ''' Picks the Z annotation format from the axis Max. A format containing % is kept as it is.
    ''' Otherwise a Max below 1000 (or negative) keeps the measure's format, 1000 up to a million
    ''' uses a thousands-scaled K format, and larger values use a millions-scaled M format. In .NET
    ''' format strings each comma just before the decimal point divides by 1000, so with Max
    ''' 2,500,000 a value of 1,500,000 shows as 1.50 M. Max already includes the 10% headroom, so a
    ''' measure peaking at 950 gives Max 1045 and K labels.
    ''' </summary>
    Private Sub SetAxisFormats(ByRef A As C1.Win.C1Chart3D.Chart3DAxis, ByVal Mformat As String)
        If Mformat.Contains("%") Then
            A.AnnoFormatString = Mformat
        Else
            If True = ((A.Max >= 0) And (A.Max < 1000)) Then
                A.AnnoFormatString = Mformat

            ElseIf True = ((A.Max >= 1000) And (A.Max < 1000000)) Then
                A.AnnoFormatString = "#,#0,.00 K"
            ElseIf True = (A.Max >= 1000000) Then
                A.AnnoFormatString = "#,#0,,.00 M"
            Else
                A.AnnoFormatString = Mformat
            End If
        End If

    End Sub

    Private Sub OnChartControl3DSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GraphControl3D.SizeChanged
        Dim tempText As String = ""
    End Sub

    Private Sub OnChartControl3DChartChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GraphControl3D.ChartChanged
        Dim tempText As String = ""
    End Sub

    Private Sub OnChartControl3DKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles GraphControl3D.KeyPress
        Dim tempText As String = ""
    End Sub

    Private Sub OnChartControl3DKeyDown_II(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GraphControl3D.KeyDown
        Dim tempText As String = ""
        ' R is marked handled and its KeyPress is suppressed, so neither the 3D chart nor the
        ' KeyPress handler receives it.
        If e.KeyCode = Keys.R Then
            Dim tempKeyText As String = ""
            e.Handled = True
            e.SuppressKeyPress = True
        End If
    End Sub

End Class
End Namespace
