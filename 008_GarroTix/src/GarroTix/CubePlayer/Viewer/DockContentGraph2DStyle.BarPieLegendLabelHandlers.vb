' Pushes edits made in the graph style panel onto the live C1Chart and mirrors each accepted value
' into stored graph-style property objects. Every handler returns at once while mvarFirstPass is
' set or mvarIQueryGraph2DStyle is Nothing, so values written to the controls in that state reach
' neither the chart nor the stored settings. Where a setting fits only some charts, the handler
' also checks the first chart group's type or state. It then writes the value to Chart2DControl or
' to mvarIQueryGraph2DStyle, and only afterwards copies it into the matching CP property object if
' that object exists. The read-only properties at the top walk from the label, legend and
' plot-area holders to their child objects, so a handler needs only one null test before
' mirroring. Combo boxes are read by position, so their item order must match the Select Case
' tables below.
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Imports C1.Win.C1Chart
Imports C1.Win.C1Preview
Imports C1.Win.C1FlexGrid
Imports C1.C1Excel
Imports C1.Win.C1Input

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DockContentGraph2DStyle
    Inherits GarroTix.DockingManager.DockContent

#Region "Executer:Method"

    'CPGraph2DLabelProperty
    Public ReadOnly Property CPGraph2DLabelProperty() As CPGraph2DLabelProperty
        Get
            ' Returns Nothing both when CPGraph2DChartLabel is missing and when it carries no
            ' label property, so callers cannot tell the two cases apart and need only one null
            ' test before writing.
            If (Me.CPGraph2DChartLabel Is Nothing) Then Return Nothing
            If (Me.CPGraph2DChartLabel.CPGraph2DLabelProperty Is Nothing) Then Return Nothing
            Return Me.CPGraph2DChartLabel.CPGraph2DLabelProperty
        End Get
    End Property

    'CPGraph2DLengendProperty
    Public ReadOnly Property CPGraph2DLegendProperty() As CPGraph2DLegendProperty
        Get
            ' Same two-step guard as the label property: a missing legend holder and a holder
            ' without a legend property both give Nothing.
            If (Me.CPGraph2DLegend Is Nothing) Then Return Nothing
            If (Me.CPGraph2DLegend.CPGraph2DLegendProperty Is Nothing) Then Return Nothing
            Return (Me.CPGraph2DLegend.CPGraph2DLegendProperty)
        End Get
    End Property

    'CPGraph2DPlotAreaView3D
    Public ReadOnly Property CPGraph2DPlotAreaView3D() As CPGraph2DPlotAreaView3D
        Get
            ' The plot-area properties below all start from CPGraph2DPlotArea, so a missing plot
            ' area makes every one of them return Nothing.
            If (Me.CPGraph2DPlotArea Is Nothing) Then Return Nothing
            If (Me.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D Is Nothing) Then Return Nothing
            Return (Me.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D)
        End Get
    End Property


    'CPGraph2DPlotAreaBar
    Public ReadOnly Property CPGraph2DPlotAreaBar() As CPGraph2DPlotAreaBar
        Get
            ' The bar handlers test this for Nothing before mirroring, so bar edits still reach
            ' the chart when no stored bar settings exist.
            If (Me.CPGraph2DPlotArea Is Nothing) Then Return Nothing
            If (Me.CPGraph2DPlotArea.CPGraph2DPlotAreaBar Is Nothing) Then Return Nothing
            Return (Me.CPGraph2DPlotArea.CPGraph2DPlotAreaBar)
        End Get
    End Property

    'CPGraph2DPlotAreaPie
    Public ReadOnly Property CPGraph2DPlotAreaPie() As CPGraph2DPlotAreaPie
        Get
            ' The pie handlers use this as their mirror target, with the same skip on Nothing.
            If (Me.CPGraph2DPlotArea Is Nothing) Then Return Nothing
            If (Me.CPGraph2DPlotArea.CPGraph2DPlotAreaPie Is Nothing) Then Return Nothing
            Return (Me.CPGraph2DPlotArea.CPGraph2DPlotAreaPie)
        End Get
    End Property

    'CPGraph2DPlotAreaFillStyle
    Public ReadOnly Property CPGraph2DPlotAreaFillStyle() As CPGraph2DPlotAreaFillStyle
        Get
            ' The alpha handler mirrors into this, and only after at least one series has been
            ' changed.
            If (Me.CPGraph2DPlotArea Is Nothing) Then Return Nothing
            If (Me.CPGraph2DPlotArea.CPGraph2DPlotAreaFillStyle Is Nothing) Then Return Nothing
            Return (Me.CPGraph2DPlotArea.CPGraph2DPlotAreaFillStyle)
        End Get
    End Property
#End Region 'Executer:Method

#Region "Executer:Bar:Event"
    'to be passed to the Solution 
    Private Sub OnComboBarAppearance(ByVal sender As Object, ByVal e As System.EventArgs) Handles CboBarAppearance.SelectedIndexChanged
        ' The same mvarFirstPass and null guards open every handler in this file; only the checks
        ' that follow differ from handler to handler.
        If (mvarFirstPass) Then Return
        If (Me.mvarIQueryGraph2DStyle Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing) Then Return
        ' A cleared combo (SelectedIndex -1) or a first chart group that is not a bar chart leaves
        ' the chart and the stored settings untouched.
        Dim myValid = (Me.CboBarAppearance.SelectedIndex >= 0) _
            AndAlso (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Bar)
        If (myValid = True) Then
            ' Positions 0 to 3 map to Overlap, Cluster, Stacked and Side_By_Side. Any other index
            ' matches no case, so the chart keeps its previous appearance.
            Select Case Me.CboBarAppearance.SelectedIndex
                Case 0 : Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Bar.Appearance = BarAppearanceEnum.Overlap
                Case 1 : Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Bar.Appearance = BarAppearanceEnum.Cluster
                Case 2 : Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Bar.Appearance = BarAppearanceEnum.Stacked
                Case 3 : Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Bar.Appearance = BarAppearanceEnum.Side_By_Side
            End Select
            ' The stored appearance is read back from the chart, not from the combo. If the index
            ' matched no case, the previous appearance is stored again.
            If (Not (Me.CPGraph2DPlotAreaBar Is Nothing)) Then
                Me.CPGraph2DPlotAreaBar.Appearance = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Bar.Appearance
            End If
        End If
    End Sub

    Private Sub OnChkBarMultirowChanged(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ChkBarMultirow.CheckedChanged
        If (mvarFirstPass) Then Return
        If (Me.mvarIQueryGraph2DStyle Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing) Then Return
        ' Only the first chart group is consulted, so multirow is ignored unless that group draws
        ' bars.
        If Not (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Bar) Then Return
        If (MySender Is Nothing) Then Return
        ' The sender's exact runtime type must be CheckBox. A control derived from CheckBox fails
        ' this test and the handler does nothing.
        If Not (MySender.GetType Is GetType(CheckBox)) Then Return
        Dim myControl As CheckBox = CType(MySender, CheckBox)
        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Bar.MultiRow = myControl.Checked

        ' The stored flag takes the checkbox state directly rather than reading it back from the
        ' chart.
        If (Not (Me.CPGraph2DPlotAreaBar Is Nothing)) Then Me.CPGraph2DPlotAreaBar.Multirow = myControl.Checked

    End Sub

    Private Sub OnChkBarIs100Percent(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ChkBarIs100Percent.CheckedChanged
        If (mvarFirstPass) Then Return
        If (Me.mvarIQueryGraph2DStyle Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing) Then Return
        If Not (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Bar) Then Return
        'auf 'Not Stacked' wurde die CheckBox einfach Disabled aber nicht Unchecked, daher lässt sich hier 'Is100Percent=True' setzen,
        'was Error'e im Tool macht, so daß beim Control-Paint die StackedProperty getestet wird
        If Not (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = True) Then Return

        If (MySender Is Nothing) Then Return
        If Not (MySender.GetType Is GetType(CheckBox)) Then Return
        Dim myControl As CheckBox = CType(MySender, CheckBox)
        ' The write goes through ChartGroups.Group0, while the guards above read ChartGroups(0).
        ' The stored Is100Percent then copies the checkbox state.
        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Is100Percent = myControl.Checked

        If (Not (Me.CPGraph2DPlotAreaBar Is Nothing)) Then Me.CPGraph2DPlotAreaBar.Is100Percent = myControl.Checked

    End Sub

    Private Sub NUBBarClusterOverlap_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUBBarClusterOverlap.ValueChanged
        If (mvarFirstPass) Then Return
        If (Me.mvarIQueryGraph2DStyle Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing) Then Return
        If Not (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Bar) Then Return
        ' CInt rounds the spinner's Decimal half to even, so 2.5 becomes 2 and 3.5 becomes 4 when
        ' the spinner allows fractions.
        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Bar.ClusterOverlap = CInt(Me.NUBBarClusterOverlap.Value)
        ' The mirror reads ClusterOverlap back from the chart, so it stores the integer the chart
        ' holds rather than the raw spinner value.
        If (Not (Me.CPGraph2DPlotAreaBar Is Nothing)) Then Me.CPGraph2DPlotAreaBar.ClusterOverlap = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Bar.ClusterOverlap
    End Sub

    ''' <summary>
    ''' Same pattern as the overlap handler: bar charts only, CInt rounding, and the stored width
    ''' read back from the first group.
    ''' </summary>
    Private Sub NUBBarClusterWidth_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUBBarClusterWidth.ValueChanged
        If (mvarFirstPass) Then Return
        If (Me.mvarIQueryGraph2DStyle Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing) Then Return
        If Not (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Bar) Then Return
        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Bar.ClusterWidth = CInt(Me.NUBBarClusterWidth.Value)
        If (Not (Me.CPGraph2DPlotAreaBar Is Nothing)) Then Me.CPGraph2DPlotAreaBar.ClusterWidth = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Bar.ClusterWidth
    End Sub

#End Region 'Executer:Bar:Event

#Region "Executer:Pie:Event"

    ''' <summary>
    ''' The pie handlers act only when the first chart group is a pie chart, so the spinners do
    ''' nothing for bar or other chart types.
    ''' </summary>
    Private Sub NUDPieInnerRadius_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDPieInnerRadius.ValueChanged
        If (mvarFirstPass) Then Return
        If (Me.mvarIQueryGraph2DStyle Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing) Then Return
        If Not (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Pie) Then Return
        ' InnerRadius receives the rounded spinner value and is then copied from the chart into
        ' the stored pie settings.
        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Pie.InnerRadius = CInt(Me.NUDPieInnerRadius.Value)
        If (Not (Me.CPGraph2DPlotAreaPie Is Nothing)) Then Me.CPGraph2DPlotAreaPie.InnerRadius = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Pie.InnerRadius
    End Sub

    Private Sub NUDPieOffset_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDPieOffset.ValueChanged
        If (mvarFirstPass) Then Return
        If (Me.mvarIQueryGraph2DStyle Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing) Then Return
        If Not (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Pie) Then Return
        ' The spinner drives Pie.OtherOffset on the chart, while the stored pie setting calls it
        ' Offset. A spinner value of 10 lands as 10 in both.
        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Pie.OtherOffset = CInt(Me.NUDPieOffset.Value)
        If (Not (Me.CPGraph2DPlotAreaPie Is Nothing)) Then Me.CPGraph2DPlotAreaPie.Offset = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Pie.OtherOffset
    End Sub

    Private Sub NUDPieStart_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDPieStart.ValueChanged
        If (mvarFirstPass) Then Return
        If (Me.mvarIQueryGraph2DStyle Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing) Then Return
        If Not (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Pie) Then Return
        ' The start value is rounded by CInt and stored in the pie settings as the chart now holds
        ' it.
        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Pie.Start = CInt(Me.NUDPieStart.Value)
        If (Not (Me.CPGraph2DPlotAreaPie Is Nothing)) Then Me.CPGraph2DPlotAreaPie.Start = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Pie.Start
    End Sub

#End Region 'Executer:Pie:Event

    ''' <summary>
    ''' Not tied to a chart type. Alpha applies to every series of the first group, but only when
    ''' that group, its ChartData and a non-empty SeriesList exist. An empty series list changes
    ''' neither the chart nor the stored fill style.
    ''' </summary>
    Private Sub NUDFillStyleAlpha_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDFillStyleAlpha.ValueChanged
        If (mvarFirstPass) Then Return
        If (Me.mvarIQueryGraph2DStyle Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0 Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count > 0) Then
            Dim mySeries As ChartDataSeries
            For Each mySeries In Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList
                ' Convert.ToByte rounds the Decimal half to even and throws OverflowException
                ' outside 0 to 255, so the spinner's range must stay within a byte. For example,
                ' 127.5 becomes 128.
                mySeries.FillStyle.Alpha = Convert.ToByte(Me.NUDFillStyleAlpha.Value)
            Next
            If (Not (Me.CPGraph2DPlotAreaFillStyle Is Nothing)) Then
                ' Stored as an Integer from the same spinner value. CInt rounds the same way as
                ' Convert.ToByte, so the stored alpha equals the byte written to each series.
                Me.CPGraph2DPlotAreaFillStyle.Alpha = CInt(Me.NUDFillStyleAlpha.Value)
            End If
        End If

    End Sub

#Region "Executer:Legend:Event"

    ''' <summary>
    ''' Unlike most handlers here, this one does not need Chart2DControl. It sets ShowLegend on
    ''' mvarIQueryGraph2DStyle, and the compass and orientation handlers below read that value.
    ''' </summary>
    Private Sub OnChkShowLegend(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ChkShowLegend.CheckedChanged

        If (Me.mvarFirstPass = True) Then Return
        If (Me.mvarIQueryGraph2DStyle Is Nothing) Then Return


        If (MySender Is Nothing) Then Return
        If Not (MySender.GetType Is GetType(CheckBox)) Then Return
        Dim myControl As CheckBox = CType(MySender, CheckBox)

        Me.mvarIQueryGraph2DStyle.ShowLegend = myControl.Checked

        ' The legend's compass, orientation and reversed controls and its style panel follow the
        ' checkbox, so they cannot be used while the legend is hidden.
        Me.CboLegendCompass.Enabled = myControl.Checked
        Me.CboLegendOrientation.Enabled = myControl.Checked
        Me.ChkLegendReversed.Enabled = myControl.Checked
        Me.TabPanelStyleLegend.TabPanelStyle.Enabled = myControl.Checked

        ' The stored legend's Enabled flag copies the checkbox, not the ShowLegend value read
        ' back.
        If (Not (Me.CPGraph2DLegendProperty Is Nothing)) Then Me.CPGraph2DLegendProperty.Enabled = myControl.Checked
    End Sub

    'to be passed to the Solution 
    Private Sub OnComboLegendCompass(ByVal sender As Object, ByVal e As System.EventArgs) Handles CboLegendCompass.SelectedIndexChanged
        If (mvarFirstPass) Then Return
        If (Me.mvarIQueryGraph2DStyle Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing) Then Return
        ' A legend position is applied only while ShowLegend is True. A selection made while it is
        ' False is dropped and is not applied later.
        Dim myValid = (Me.CboLegendCompass.SelectedIndex >= 0) _
            AndAlso (Me.mvarIQueryGraph2DStyle.ShowLegend = True)
        If (myValid = True) Then
            ' Positions 0 to 3 map to North, South, East and West. This order differs from the
            ' data-label compass list further down.
            Select Case Me.CboLegendCompass.SelectedIndex
                Case 0 : Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass = CompassEnum.North
                Case 1 : Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass = CompassEnum.South
                Case 2 : Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass = CompassEnum.East
                Case 3 : Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass = CompassEnum.West
            End Select
            If (Not (Me.CPGraph2DLegendProperty Is Nothing)) Then
                ' The stored compass is read back from the chart's legend. An index of 4 or more
                ' therefore stores the compass the legend already had.
                Me.CPGraph2DLegendProperty.Compass = Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass
            End If
        End If
    End Sub

    'to be passed to the Solution 
    Private Sub OnComboLegendOrientation(ByVal sender As Object, ByVal e As System.EventArgs) Handles CboLegendOrientation.SelectedIndexChanged
        If (mvarFirstPass) Then Return
        If (Me.mvarIQueryGraph2DStyle Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing) Then Return
        ' The orientation combo is gated on ShowLegend and a valid index, just like the compass
        ' combo.
        Dim myValid = (Me.CboLegendOrientation.SelectedIndex >= 0) _
            AndAlso (Me.mvarIQueryGraph2DStyle.ShowLegend = True)
        If (myValid = True) Then
            ' Five positions, 0 to 4: Automatic, Horizontal, HorizontalMixed, Vertical and
            ' VerticalMixed. A higher index leaves the orientation unchanged but still copies it
            ' to the stored legend.
            Select Case Me.CboLegendOrientation.SelectedIndex
                Case 0 : Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation = LegendOrientationEnum.Automatic
                Case 1 : Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation = LegendOrientationEnum.Horizontal
                Case 2 : Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation = LegendOrientationEnum.HorizontalMixed
                Case 3 : Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation = LegendOrientationEnum.Vertical
                Case 4 : Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation = LegendOrientationEnum.VerticalMixed
            End Select
            If (Not (Me.CPGraph2DLegendProperty Is Nothing)) Then
                Me.CPGraph2DLegendProperty.Orientation = Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reversal is not gated on ShowLegend. It is written to the first group's LegendReversed, and
    ''' the stored value is read back from there.
    ''' </summary>
    Private Sub OnChkLegendReversed(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ChkLegendReversed.CheckedChanged

        If (Me.mvarFirstPass = True) Then Return
        If (Me.mvarIQueryGraph2DStyle Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0 Is Nothing) Then Return


        If (MySender Is Nothing) Then Return
        If Not (MySender.GetType Is GetType(CheckBox)) Then Return
        Dim myControl As CheckBox = CType(MySender, CheckBox)

        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.LegendReversed = myControl.Checked

        If (Not (Me.CPGraph2DLegendProperty Is Nothing)) Then
            Me.CPGraph2DLegendProperty.Reversed = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.LegendReversed
        End If
    End Sub

#End Region 'Executer:Legend:Event

#Region "Executer:Chart:ChartLabel"

    ''' <summary>
    ''' Data-label placement goes onto individual chart labels, not onto one chart-wide setting, so
    ''' the chart must already hold labels.
    ''' </summary>
    Private Sub OnCboDataLabelCompass(ByVal sender As Object, ByVal e As System.EventArgs) Handles CboDataLabelCompass.SelectedIndexChanged


        If (Me.mvarFirstPass = True) Then Return
        If (Me.mvarIQueryGraph2DStyle Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing) Then Return
        ' With no labels on the chart, the handler returns before mapping, and the stored label
        ' compass keeps its old value.
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count <= 0) Then Return

        ' The Enabled test ties this handler to OnChkShowDataLabels, which disables the combo
        ' while data labels are hidden. A selection change made in that state has no effect.
        If ((Me.CboDataLabelCompass.SelectedIndex >= 0) AndAlso (Me.CboDataLabelCompass.Enabled = True)) Then

            ' Defaults to Auto, so an index beyond the table behaves as if position 0 had been
            ' chosen.
            Dim myCompass As LabelCompassEnum = LabelCompassEnum.Auto


            ' Eleven positions, 0 to 10, in the combo's own order: Auto, East, North, South,
            ' SouthWest, RadialText, Radial, NorthEast, West, NorthWest, SouthEast.
            Select Case Me.CboDataLabelCompass.SelectedIndex
                Case 0 : myCompass = LabelCompassEnum.Auto
                Case 1 : myCompass = LabelCompassEnum.East
                Case 2 : myCompass = LabelCompassEnum.North
                Case 3 : myCompass = LabelCompassEnum.South
                Case 4 : myCompass = LabelCompassEnum.SouthWest
                Case 5 : myCompass = LabelCompassEnum.RadialText
                Case 6 : myCompass = LabelCompassEnum.Radial
                Case 7 : myCompass = LabelCompassEnum.NorthEast
                Case 8 : myCompass = LabelCompassEnum.West
                Case 9 : myCompass = LabelCompassEnum.NorthWest
                Case 10 : myCompass = LabelCompassEnum.SouthEast
            End Select

            If (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count > 0) Then

                Dim myLabel As C1.Win.C1Chart.Label
                For Each myLabel In Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                    'Einschränken auf die Labels der Gruppe 0, da z.B. eine MekkoOverlapChart ein Label in der Mitte der Säule für x-Wert
                    'und eins oben rechts für den y-Wert hat
                    If ((myLabel.AttachMethodData.GroupIndex = 0) _
                        AndAlso (myLabel.Compass <> myCompass)) Then
                        ' Auto is resolved at the first group-0 label whose compass differs:
                        ' RadialText on a pie chart, North otherwise. Because myCompass is
                        ' overwritten, later labels are compared with and set to the resolved
                        ' value. Example: on a pie chart with labels at East, choosing position 0
                        ' sets every group-0 label to RadialText.
                        If (myCompass = LabelCompassEnum.Auto) Then
                            If (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Pie) Then
                                myCompass = LabelCompassEnum.RadialText
                            Else
                                myCompass = LabelCompassEnum.North
                            End If

                        End If

                        myLabel.Compass = myCompass
                    End If
                Next

                If Not ((Me.CPGraph2DChartLabel Is Nothing) OrElse (Me.CPGraph2DChartLabel.CPGraph2DLabelProperty Is Nothing)) Then
                    ' The stored compass is the resolved value when any group-0 label differed. If
                    ' none differed, the chosen value, possibly Auto itself, is stored.
                    Me.CPGraph2DChartLabel.CPGraph2DLabelProperty.Compass = myCompass
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets ShowDataValues on mvarIQueryGraph2DStyle; no chart checks are made.
    ''' </summary>
    Private Sub OnChkShowDataLabels(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ChkShowDataLabels.CheckedChanged
        If (Me.mvarFirstPass = True) Then Return
        If (Me.mvarIQueryGraph2DStyle Is Nothing) Then Return
        If (MySender Is Nothing) Then Return
        If Not (MySender.GetType Is GetType(CheckBox)) Then Return
        Dim myControl As CheckBox = CType(MySender, CheckBox)

        Me.mvarIQueryGraph2DStyle.ShowDataValues = myControl.Checked

        ' The compass combo, offset spinner, connected checkbox and data-label style panel are
        ' enabled together. The compass handler also checks this Enabled state.
        Me.CboDataLabelCompass.Enabled = myControl.Checked
        Me.NUDDatalabels.Enabled = myControl.Checked
        Me.ChkDataLabelConnected.Enabled = myControl.Checked
        Me.TabPanelStyleDataLabel.TabPanelStyle.Enabled = myControl.Checked

        ' The stored label settings' Enabled flag copies the checkbox, through the null-safe
        ' property at the top of the file.
        If (Not (Me.CPGraph2DLabelProperty Is Nothing)) Then Me.CPGraph2DLabelProperty.Enabled = myControl.Checked

    End Sub

    ' for each DataLabel
    Private Sub OnNUDDatalabelsValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDDatalabels.ValueChanged
        ' Requires at least one chart label. With none, neither the labels nor the stored offset
        ' change.
        If (Me.mvarFirstPass = True) Then Return
        If (Me.mvarIQueryGraph2DStyle Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count <= 0) Then Return

        ' The offset is rounded by CInt, so 4.5 gives 4 and 5.5 gives 6 when the spinner allows
        ' fractions.
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count > 0) Then
            Dim myLabel As C1.Win.C1Chart.Label
            For Each myLabel In Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                'Einschränken auf die Labels der Gruppe 0, da z.B. eine MekkoOverlapChart ein Label in der Mitte der Säule für x-Wert
                'und eins oben rechts für den y-Wert hat
                If (myLabel.AttachMethodData.GroupIndex = 0) Then myLabel.Offset = CInt(Me.NUDDatalabels.Value)
            Next
            If Not ((Me.CPGraph2DChartLabel Is Nothing) OrElse (Me.CPGraph2DChartLabel.CPGraph2DLabelProperty Is Nothing)) Then
                ' The stored offset is converted from the spinner again rather than read from a
                ' label. It is therefore saved even when no label belongs to group 0.
                Me.CPGraph2DChartLabel.CPGraph2DLabelProperty.Offset = CInt(Me.NUDDatalabels.Value)
            End If
        End If
    End Sub

    'for each DataLabel
    Private Sub OnChkDataLabelConnected(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ChkDataLabelConnected.CheckedChanged
        ' Needs at least one chart label and a sender of exact type CheckBox before anything is
        ' written.
        If (Me.mvarFirstPass = True) Then Return
        If (Me.mvarIQueryGraph2DStyle Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing) Then Return
        If (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count <= 0) Then Return
        If (MySender Is Nothing) Then Return
        If Not (MySender.GetType Is GetType(CheckBox)) Then Return
        Dim myControl As CheckBox = CType(MySender, CheckBox)

        If (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count > 0) Then
            Dim myLabel As C1.Win.C1Chart.Label
            For Each myLabel In Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                'Einschränken auf die Labels der Gruppe 0, da z.B. eine MekkoOverlapChart ein Label in der Mitte der Säule für x-Wert
                'und eins oben rechts für den y-Wert hat
                If (myLabel.AttachMethodData.GroupIndex = 0) Then myLabel.Connected = myControl.Checked
            Next

            If Not ((Me.CPGraph2DChartLabel Is Nothing) OrElse (Me.CPGraph2DChartLabel.CPGraph2DLabelProperty Is Nothing)) Then
                ' As with the offset, the stored Connected flag comes from the checkbox. It is set
                ' even if no group-0 label was changed.
                Me.CPGraph2DChartLabel.CPGraph2DLabelProperty.Connected = myControl.Checked
            End If
        End If

    End Sub

#End Region 'Executer:Chart:ChartLabel

#Region "Executer:Header:Event"

    ''' <summary>
    ''' Header visibility goes straight to the chart's Header. The header compass, text box and
    ''' header style panel are usable only while the header shows.
    ''' </summary>
    Private Sub OnChkShowHeader(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ChkShowHeader.CheckedChanged
        If (Me.mvarFirstPass = True) Then Return
        If (Me.mvarIQueryGraph2DStyle Is Nothing) Then Return
        If (MySender Is Nothing) Then Return
        If Not (MySender.GetType Is GetType(CheckBox)) Then Return
        Dim myControl As CheckBox = CType(MySender, CheckBox)

        Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible = myControl.Checked

        Me.CboHeaderCompass.Enabled = myControl.Checked
        Me.TextBoxHeader.Enabled = myControl.Checked
        Me.TabPanelStyleHeader.TabPanelStyle.Enabled = myControl.Checked

        ' The stored header title's Enabled flag follows the checkbox whenever a header holder
        ' exists.
        If Not (Me.CPGraph2DHeader Is Nothing) Then
            Me.CPGraph2DHeader.CPGraph2DTitle.Enabled = myControl.Checked
        End If

    End Sub

#End Region 'Executer:Header:Event

End Class
End Namespace
