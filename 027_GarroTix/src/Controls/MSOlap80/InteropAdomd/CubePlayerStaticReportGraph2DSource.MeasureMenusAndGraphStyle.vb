' Builds the measure drop-down from the graph members of QueryStaticResult and exposes the 2D
' graph style settings for the chart in GraphControl. Each menu item carries its member in Tag,
' and the selected member lives in menuSelectedMeasure.Tag, which the QueryGraph2DAllMember
' property reads back. The prepare methods clear that selection and then either pass a menu item
' to OnMenuStandardGraph or store a pair member directly. Most style setters store the value in a
' field, push it onto GraphControl and then copy it onto mvarIQueryGraphStyle when that object is
' set. ShowLabelsX, ShowDataValues and ShowStacked also depend on a selected member and stop early
' without one.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports System.ComponentModel
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports C1.Win.C1Chart
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerStaticReportGraph2DSource
    Inherits CubePlayerStaticReportBaseSource
    Implements QueryContext.IQueryGraph2DStyle

#Region " IQueryGraphStyle (Graph Settings) "
#Region " Member variables "

#End Region
#Region " Protected Methods "
    ''' <summary>
    ''' Rebuilds the menu and then picks one item by handing it to OnMenuStandardGraph as if it were
    ''' clicked. An item whose member's GraphName equals LastMeasureName wins; otherwise the first
    ''' item is used. Example: members with GraphName "A", "B", "C" and LastMeasureName "C" select
    ''' C, while LastMeasureName "" or "D" selects A. With no members nothing is called and the
    ''' selection stays Nothing.
    ''' </summary>
    Protected Overridable Sub PrepareGraphMeasureMenus()
        ' Clearing the items and Tag first means QueryGraph2DAllMember returns Nothing until a new
        ' selection is made, so setters that need a member do nothing in between.
        menuSelectedMeasure.DropDownItems.Clear()
        menuSelectedMeasure.Tag = Nothing

        Dim itemMeasure As QueryContext.QueryGraph2DAllMember
        Dim itemMenu As ToolStripMenuItem

        Dim LastMeasureFound As Boolean = False
        If Not QueryStaticResult Is Nothing Then
            If QueryStaticResult.QueryGraph2DAllMembers.Count > 0 Then
                For Each itemMeasure In QueryStaticResult.QueryGraph2DAllMembers
                    ' Links each member back to this control through its IQueryGraph2DStyle
                    ' property before any item can be chosen.
                    itemMeasure.IQueryGraph2DStyle = Me

                    ' The member flagged IsAllMeasure gets the fixed caption "All"; every other
                    ' item shows its GraphName. Restoring by name still compares GraphName, not
                    ' the caption.
                    If itemMeasure.IsAllMeasure Then
                        itemMenu = New ToolStripMenuItem("All")
                    Else
                        itemMenu = New ToolStripMenuItem(itemMeasure.GraphName)
                    End If

                    ' Every item gets the same image from ImageList16, looked up by index, so that
                    ' index must exist in the list.
                    itemMenu.Image = ImageList16.Images.Item(101)
                    itemMenu.Tag = itemMeasure
                    ' Clicks go to OnMenuStandardGraph, the same handler this method calls
                    ' directly below with EventArgs.Empty.
                    AddHandler itemMenu.Click, AddressOf OnMenuStandardGraph
                    menuSelectedMeasure.DropDownItems.Add(itemMenu)

                    ' Only records whether a match exists; once one is found, no further names are
                    ' compared. String.Equals is ordinal and case-sensitive, so "sales" does not
                    ' match "Sales", and an empty LastMeasureName never counts as a match.
                    If Not LastMeasureFound Then
                        If Not QueryStaticResult.LastMeasureName.Equals(String.Empty) Then
                            If QueryStaticResult.LastMeasureName.Equals(itemMeasure.GraphName) Then
                                LastMeasureFound = True
                            End If
                        End If
                    End If
                Next
            End If
        End If
        ' Second pass over the built items to find the matching one. When several members share
        ' the GraphName, the first one in menu order is the one selected.
        If LastMeasureFound And menuSelectedMeasure.DropDownItems.Count > 0 Then
            For Each itemMenu In menuSelectedMeasure.DropDownItems
                If Not itemMenu.Tag Is Nothing Then
                    ' GetType Is checks the exact runtime type, so a Tag holding a subclass or
                    ' another object type is skipped.
                    If itemMenu.Tag.GetType Is GetType(QueryContext.QueryGraph2DAllMember) Then
                        If DirectCast(itemMenu.Tag, QueryContext.QueryGraph2DAllMember).GraphName.Equals(QueryStaticResult.LastMeasureName) Then
                            OnMenuStandardGraph(itemMenu, EventArgs.Empty)
                            ' Leaving here is what stops the first-item fallback below from
                            ' replacing the restored choice.
                            Exit Sub
                        End If
                    End If
                End If
            Next
        End If

        ' Reached when LastMeasureName was empty or matched nothing. Item 0 is then selected,
        ' which is the "All" item when the first member is the all-measure member.
        If menuSelectedMeasure.DropDownItems.Count > 0 Then
            OnMenuStandardGraph(menuSelectedMeasure.DropDownItems.Item(0), EventArgs.Empty)
        End If
    End Sub
    ''' <summary>
    ''' Builds the menu and restores the item named by LastMeasureName exactly as
    ''' PrepareGraphMeasureMenus does, but has no first-item fallback. Without a match the items are
    ''' listed, Tag stays Nothing, and QueryGraph2DAllMember returns Nothing.
    ''' </summary>
    Private Sub PrepareGraphMeasureMenus_AddMenu()
        menuSelectedMeasure.DropDownItems.Clear()
        menuSelectedMeasure.Tag = Nothing

        Dim itemMeasure As QueryContext.QueryGraph2DAllMember
        Dim itemMenu As ToolStripMenuItem

        Dim LastMeasureFound As Boolean = False
        If Not QueryStaticResult Is Nothing Then
            If QueryStaticResult.QueryGraph2DAllMembers.Count > 0 Then
                For Each itemMeasure In QueryStaticResult.QueryGraph2DAllMembers
                    itemMeasure.IQueryGraph2DStyle = Me

                    If itemMeasure.IsAllMeasure Then
                        itemMenu = New ToolStripMenuItem("All")
                    Else
                        itemMenu = New ToolStripMenuItem(itemMeasure.GraphName)
                    End If

                    itemMenu.Image = ImageList16.Images.Item(101)
                    itemMenu.Tag = itemMeasure
                    AddHandler itemMenu.Click, AddressOf OnMenuStandardGraph
                    menuSelectedMeasure.DropDownItems.Add(itemMenu)

                    If Not LastMeasureFound Then
                        If Not QueryStaticResult.LastMeasureName.Equals(String.Empty) Then
                            If QueryStaticResult.LastMeasureName.Equals(itemMeasure.GraphName) Then
                                LastMeasureFound = True
                            End If
                        End If
                    End If
                Next
            End If
        End If
        ' Same exact-type and ordinal name checks as the restore pass in PrepareGraphMeasureMenus;
        ' the first matching item in menu order is selected.
        If LastMeasureFound And menuSelectedMeasure.DropDownItems.Count > 0 Then
            For Each itemMenu In menuSelectedMeasure.DropDownItems
                If Not itemMenu.Tag Is Nothing Then
                    If itemMenu.Tag.GetType Is GetType(QueryContext.QueryGraph2DAllMember) Then
                        If DirectCast(itemMenu.Tag, QueryContext.QueryGraph2DAllMember).GraphName.Equals(QueryStaticResult.LastMeasureName) Then
                            OnMenuStandardGraph(itemMenu, EventArgs.Empty)
                            Exit Sub
                        End If
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Builds the menu without calling OnMenuStandardGraph. It then selects the first member
    ''' flagged IsPairMeasure by writing it straight into menuSelectedMeasure.Tag, so no click
    ''' handling runs for it.
    ''' </summary>
    Private Sub PrepareGraphMeasureMenus_NoExecute()
        menuSelectedMeasure.DropDownItems.Clear()
        menuSelectedMeasure.Tag = Nothing

        Dim itemMeasure As QueryContext.QueryGraph2DAllMember
        Dim itemMenu As ToolStripMenuItem

        Dim LastMeasureFound As Boolean = False
        If Not QueryStaticResult Is Nothing Then
            If QueryStaticResult.QueryGraph2DAllMembers.Count > 0 Then
                For Each itemMeasure In QueryStaticResult.QueryGraph2DAllMembers
                    itemMeasure.IQueryGraph2DStyle = Me

                    If itemMeasure.IsAllMeasure Then
                        itemMenu = New ToolStripMenuItem("All")
                    Else
                        itemMenu = New ToolStripMenuItem(itemMeasure.GraphName)
                    End If

                    itemMenu.Image = ImageList16.Images.Item(101)
                    itemMenu.Tag = itemMeasure
                    AddHandler itemMenu.Click, AddressOf OnMenuStandardGraph
                    menuSelectedMeasure.DropDownItems.Add(itemMenu)

                    If Not LastMeasureFound Then
                        If Not QueryStaticResult.LastMeasureName.Equals(String.Empty) Then
                            If QueryStaticResult.LastMeasureName.Equals(itemMeasure.GraphName) Then
                                LastMeasureFound = True
                            End If
                        End If
                    End If
                Next
            End If
        End If

        Dim LastMeasurePairFound As QueryContext.QueryGraph2DAllMember
        If Not QueryStaticResult Is Nothing Then
            ' Walks all members in order. When none is a pair measure, Tag stays Nothing and
            ' LastMeasureName keeps its old value.
            For Each LastMeasurePairFound In QueryStaticResult.QueryGraph2DAllMembers
                If LastMeasurePairFound.IsPairMeasure Then
                    menuSelectedMeasure.Tag = LastMeasurePairFound

                    ' Writing the pair member's GraphName back into LastMeasureName lets a later
                    ' PrepareGraphMeasureMenus call restore this same member by name.
                    QueryStaticResult.LastMeasureName = LastMeasurePairFound.GraphName
                    Exit For
                End If
            Next
        End If
    End Sub
    'Add Layout Report
    Private Sub PrepareGraphMeasureMenus_PairMeasures()
        ' Builds the items only and selects nothing, so after this call Tag is Nothing and
        ' QueryGraph2DAllMember returns Nothing until an item is chosen.
        menuSelectedMeasure.DropDownItems.Clear()
        menuSelectedMeasure.Tag = Nothing

        Dim itemMeasure As QueryContext.QueryGraph2DAllMember
        Dim itemMenu As ToolStripMenuItem

        Dim LastMeasureFound As Boolean = False
        If Not QueryStaticResult Is Nothing Then
            If QueryStaticResult.QueryGraph2DAllMembers.Count > 0 Then
                For Each itemMeasure In QueryStaticResult.QueryGraph2DAllMembers
                    itemMeasure.IQueryGraph2DStyle = Me

                    If itemMeasure.IsAllMeasure Then
                        itemMenu = New ToolStripMenuItem("All")
                    Else
                        itemMenu = New ToolStripMenuItem(itemMeasure.GraphName)
                    End If

                    itemMenu.Image = ImageList16.Images.Item(101)
                    itemMenu.Tag = itemMeasure
                    AddHandler itemMenu.Click, AddressOf OnMenuStandardGraph
                    menuSelectedMeasure.DropDownItems.Add(itemMenu)

                    If Not LastMeasureFound Then
                        If Not QueryStaticResult.LastMeasureName.Equals(String.Empty) Then
                            If QueryStaticResult.LastMeasureName.Equals(itemMeasure.GraphName) Then
                                LastMeasureFound = True
                            End If
                        End If
                    End If
                Next
            End If
        End If
    End Sub
    'End Add Layout Report
#End Region

#Region " IQueryGraphStyle Properties "
    ''' <summary>
    ''' Returns the linked style object's setting, or Nothing when either the linked object or its
    ''' setting is missing. Callers such as ShowLegend still check each nested part for Nothing.
    ''' </summary>
    Public ReadOnly Property CPGraph2DSetting() As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CPGraph2DSetting Implements QueryContext.IQueryGraph2DStyle.CPGraph2DSetting
        Get
            If Not mvarIQueryGraphStyle Is Nothing Then
                If Not mvarIQueryGraphStyle.CPGraph2DSetting Is Nothing Then
                    Return mvarIQueryGraphStyle.CPGraph2DSetting
                End If
            End If

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Pattern shared by the setters below: store the field, apply the value to GraphControl, then
    ''' mirror it onto mvarIQueryGraphStyle when present. The mirror is written on every set, even
    ''' when the value is unchanged.
    ''' </summary>
    Public Property AxisXReversed As Boolean Implements QueryContext.IQueryGraph2DStyle.AxisXReversed
        Get
            Return mvarAxisXReversed
        End Get
        Set(ByVal Value As Boolean)
            mvarAxisXReversed = Value

            GraphControl.ChartArea.AxisX.Reversed = mvarAxisXReversed

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.AxisXReversed = mvarAxisXReversed
            End If
        End Set
    End Property

    Public Property AxisXVisible As Boolean Implements QueryContext.IQueryGraph2DStyle.AxisXVisible
        Get
            Return mvarAxisXVisible
        End Get
        Set(ByVal Value As Boolean)
            mvarAxisXVisible = Value

            GraphControl.ChartArea.AxisX.Visible = mvarAxisXVisible

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.AxisXVisible = mvarAxisXVisible
            End If
        End Set
    End Property

    Public Property AxisYReversed As Boolean Implements QueryContext.IQueryGraph2DStyle.AxisYReversed
        Get
            Return mvarAxisYReversed
        End Get
        Set(ByVal Value As Boolean)
            mvarAxisYReversed = Value

            GraphControl.ChartArea.AxisY.Reversed = mvarAxisYReversed

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.AxisYReversed = mvarAxisYReversed
            End If
        End Set
    End Property

    Public Property AxisYVisible As Boolean Implements QueryContext.IQueryGraph2DStyle.AxisYVisible
        Get
            Return mvarAxisYVisible
        End Get
        Set(ByVal Value As Boolean)
            mvarAxisYVisible = Value

            GraphControl.ChartArea.AxisY.Visible = mvarAxisYVisible

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.AxisYVisible = mvarAxisYVisible
            End If
        End Set
    End Property

    Public ReadOnly Property Chart2DControl As C1.Win.C1Chart.C1Chart Implements QueryContext.IQueryGraph2DStyle.Chart2DControl
        Get
            Return GraphControl
        End Get
    End Property

    Public Property ClusterOverlap As Integer Implements QueryContext.IQueryGraph2DStyle.ClusterOverlap
        Get
            Return mvarClusterOverlap
        End Get
        Set(ByVal Value As Integer)
            mvarClusterOverlap = Value

            ' Only the first chart group's bar settings change here; ChartGroups(1) keeps its own
            ' cluster values.
            GraphControl.ChartGroups(0).Bar.ClusterOverlap = mvarClusterOverlap

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.ClusterOverlap = mvarClusterOverlap
            End If
        End Set
    End Property

    Public Property ClusterWidth As Integer Implements QueryContext.IQueryGraph2DStyle.ClusterWidth
        Get
            Return mvarClusterWidth
        End Get
        Set(ByVal Value As Integer)
            mvarClusterWidth = Value

            ' Like ClusterOverlap, this affects ChartGroups(0) only.
            GraphControl.ChartGroups(0).Bar.ClusterWidth = mvarClusterWidth

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.ClusterWidth = mvarClusterWidth
            End If
        End Set
    End Property

    Public Property DrawGradient As Boolean Implements QueryContext.IQueryGraph2DStyle.DrawGradient
        Get
            Return mvarDrawGradient
        End Get
        Set(ByVal Value As Boolean)
            mvarDrawGradient = Value

            ' No chart property is assigned; the setter stores the flag and forces a repaint after
            ' the field changes, so the stored value is in place before the chart redraws.
            GraphControl.Refresh()

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.DrawGradient = mvarDrawGradient
            End If
        End Set
    End Property

    Public Property DrawHatched As Boolean Implements QueryContext.IQueryGraph2DStyle.DrawHatched
        Get
            Return mvarDrawHatched
        End Get
        Set(ByVal Value As Boolean)
            mvarDrawHatched = Value

            ' Same as DrawGradient: the value is only stored, then the chart repaints and the
            ' value is mirrored.
            GraphControl.Refresh()

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.DrawHatched = mvarDrawHatched
            End If
        End Set
    End Property

    Public Property GridLinesAxisX As Boolean Implements QueryContext.IQueryGraph2DStyle.GridLinesAxisX
        Get
            Return mvarGridLinesAxisX
        End Get
        Set(ByVal Value As Boolean)
            mvarGridLinesAxisX = Value

            ' Major and minor gridlines are switched together; there is no separate control for
            ' each.
            GraphControl.ChartArea.AxisX.GridMajor.Visible = mvarGridLinesAxisX
            GraphControl.ChartArea.AxisX.GridMinor.Visible = mvarGridLinesAxisX

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.GridLinesAxisX = mvarGridLinesAxisX
            End If
        End Set
    End Property

    Public Property GridLinesAxisY As Boolean Implements QueryContext.IQueryGraph2DStyle.GridLinesAxisY
        Get
            Return mvarGridLinesAxisY
        End Get
        Set(ByVal Value As Boolean)
            mvarGridLinesAxisY = Value

            ' As on the X axis, major and minor Y gridlines follow the same flag.
            GraphControl.ChartArea.AxisY.GridMajor.Visible = mvarGridLinesAxisY
            GraphControl.ChartArea.AxisY.GridMinor.Visible = mvarGridLinesAxisY

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.GridLinesAxisY = mvarGridLinesAxisY
            End If
        End Set
    End Property

    Public Property Offset As Integer Implements QueryContext.IQueryGraph2DStyle.Offset
        Get
            Return mvarOffset
        End Get
        Set(ByVal Value As Integer)
            mvarOffset = Value

            Dim itemSeries As C1.Win.C1Chart.ChartDataSeries
            ' Offset reaches the chart only when group 0 is a pie; there it is written onto every
            ' series in that group. For other chart types, or an empty series list, the value is
            ' only stored and mirrored.
            Select Case GraphControl.ChartGroups.Item(0).ChartType
                Case C1.Win.C1Chart.Chart2DTypeEnum.Pie
                    If GraphControl.ChartGroups.Item(0).ChartData.SeriesList.Count > 0 Then
                        For Each itemSeries In GraphControl.ChartGroups.Item(0).ChartData.SeriesList
                            itemSeries.Offset = mvarOffset
                        Next
                    End If
            End Select

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.Offset = mvarOffset
            End If
        End Set
    End Property

    Public Property Show3D As Boolean Implements QueryContext.IQueryGraph2DStyle.Show3D
        Get
            Return mvarShow3D
        End Get
        Set(ByVal Value As Boolean)
            ' Turning 3D on copies the stored depth, elevation, rotation and shading into View3D;
            ' turning it off zeroes depth, elevation and rotation and leaves shading as it was.
            mvarShow3D = Value

            GraphControl.ChartGroups(0).Use3D = mvarShow3D

            If mvarShow3D Then
                ' Reads through the Show3D* getters, so values set earlier while 3D was off take
                ' effect now.
                GraphControl.ChartArea.PlotArea.View3D.Depth = Show3DDepth
                ' Pie charts get 90 minus the stored elevation, matching the Show3DElevation
                ' setter. Example: a stored 30 gives 60 for a pie and 30 for any other chart type.
                If Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Pie Then
                    GraphControl.ChartArea.PlotArea.View3D.Elevation = 90 - Show3DElevation
                Else
                    GraphControl.ChartArea.PlotArea.View3D.Elevation = Show3DElevation
                End If
                GraphControl.ChartArea.PlotArea.View3D.Rotation = Show3DRotation
                GraphControl.ChartArea.PlotArea.View3D.Shading = Show3DShading
            Else
                GraphControl.ChartArea.PlotArea.View3D.Depth = 0
                GraphControl.ChartArea.PlotArea.View3D.Elevation = 0
                GraphControl.ChartArea.PlotArea.View3D.Rotation = 0
            End If

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.Show3D = mvarShow3D
            End If
        End Set
    End Property

    Public Property Show3DDepth As Integer Implements QueryContext.IQueryGraph2DStyle.Show3DDepth
        Get
            Return mvarShow3DDepth
        End Get
        Set(ByVal Value As Integer)
            mvarShow3DDepth = Value

            ' While 3D is off, the depth is kept only in the field until the Show3D setter applies
            ' it.
            If Show3D Then
                GraphControl.ChartArea.PlotArea.View3D.Depth = Value
            End If

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.Show3DDepth = mvarShow3DDepth
            End If
        End Set
    End Property

    Public Property Show3DElevation As Integer Implements QueryContext.IQueryGraph2DStyle.Show3DElevation
        Get
            Return mvarShow3DElevation
        End Get
        Set(ByVal Value As Integer)
            mvarShow3DElevation = Value

            ' Uses the same pie rule as Show3D so both paths agree: a value of 20 gives
            ' View3D.Elevation 70 for a pie and 20 otherwise. While 3D is off the value is only
            ' stored.
            If Show3D Then
                If Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Pie Then
                    GraphControl.ChartArea.PlotArea.View3D.Elevation = 90 - Value
                Else
                    GraphControl.ChartArea.PlotArea.View3D.Elevation = Value
                End If
            End If

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.Show3DElevation = mvarShow3DElevation
            End If
        End Set
    End Property

    Public Property Show3DRotation As Integer Implements QueryContext.IQueryGraph2DStyle.Show3DRotation
        Get
            Return mvarShow3DRotation
        End Get
        Set(ByVal Value As Integer)
            mvarShow3DRotation = Value

            ' As with depth, rotation reaches View3D only while 3D is on.
            If Show3D Then
                GraphControl.ChartArea.PlotArea.View3D.Rotation = Value
            End If

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.Show3DRotation = mvarShow3DRotation
            End If
        End Set
    End Property

    Public Property Show3DShading As C1.Win.C1Chart.ShadingEnum Implements QueryContext.IQueryGraph2DStyle.Show3DShading
        Get
            Return mvarShow3DShading
        End Get
        Set(ByVal Value As C1.Win.C1Chart.ShadingEnum)
            mvarShow3DShading = Value

            ' Shading reaches the chart only while Show3D is on. A value set while 3D is off stays
            ' stored until the Show3D setter turns 3D on and applies it.
            If Show3D Then
                GraphControl.ChartArea.PlotArea.View3D.Shading = Value
            End If

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.Show3DShading = mvarShow3DShading
            End If
        End Set
    End Property

    Public Property ShowInverted As Boolean Implements QueryContext.IQueryGraph2DStyle.ShowInverted
        Get
            Return mvarShowInverted
        End Get
        Set(ByVal Value As Boolean)
            mvarShowInverted = Value

            ' The flag passes straight to ChartArea.Inverted; no other chart settings are
            ' adjusted.
            GraphControl.ChartArea.Inverted = Value

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.ShowInverted = mvarShowInverted
            End If
        End Set
    End Property

    Public Property ShowLabels As Boolean Implements QueryContext.IQueryGraph2DStyle.ShowLabels
        Get
            Return mvarShowLabels
        End Get
        Set(ByVal Value As Boolean)
            ' No chart property is set here; the value is only stored and mirrored. ShowDataValues
            ' writes the mirror's ShowLabels directly and leaves this field alone.
            mvarShowLabels = Value

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.ShowLabels = mvarShowLabels
            End If
        End Set
    End Property

    Public Property ShowLabelsX As Boolean Implements QueryContext.IQueryGraph2DStyle.ShowLabelsX
        Get
            Return mvarShowLabelsX
        End Get
        Set(ByVal Value As Boolean)
            ' Without a selected member the assignment is ignored completely: the field, the
            ' mirror and the axis keep their old values.
            If QueryGraph2DAllMember Is Nothing Then
                Exit Property
            End If

            mvarShowLabelsX = Value

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.ShowLabelsX = mvarShowLabelsX
            End If

            ' Field and mirror are updated before the member rebuilds the X axis with
            ' SetAxisXForGraph.
            QueryGraph2DAllMember.SetAxisXForGraph()
        End Set
    End Property

    Public Property ShowLabelsY As Boolean Implements QueryContext.IQueryGraph2DStyle.ShowLabelsY
        Get
            Return mvarShowLabelsY
        End Get
        Set(ByVal Value As Boolean)
            ' Stored and mirrored only; nothing on the chart changes here.
            mvarShowLabelsY = Value

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.ShowLabelsY = mvarShowLabelsY
            End If
        End Set
    End Property

    Public Property ShowLegend As Boolean Implements QueryContext.IQueryGraph2DStyle.ShowLegend
        Get
            Return mvarShowLegend
        End Get
        Set(ByVal Value As Boolean)
            mvarShowLegend = Value

            ' The legend switches on the chart first; the mirror then gets the flag and, when
            ' every nested part exists, its legend property's Enabled.
            GraphControl.Legend.Visible = Value

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.ShowLegend = mvarShowLegend

                If Not mvarIQueryGraphStyle.CPGraph2DSetting Is Nothing Then
                    If Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DLegend Is Nothing Then
                        If Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DLegend.CPGraph2DLegendProperty Is Nothing Then
                            mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DLegend.CPGraph2DLegendProperty.Enabled = mvarShowLegend
                        End If
                    End If
                End If
            End If
        End Set
    End Property

    Public Property ShowOutline As Boolean Implements QueryContext.IQueryGraph2DStyle.ShowOutline
        Get
            Return mvarShowOutline
        End Get
        Set(ByVal Value As Boolean)
            mvarShowOutline = Value

            GraphControl.ChartGroups(0).ShowOutline = Value

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.ShowOutline = mvarShowOutline
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter and setter use mvarShowPointValues. Setting the value it already holds does
    ''' nothing at all, not even mirroring.
    ''' </summary>
    Public Property ShowDataValues As Boolean Implements QueryContext.IQueryGraph2DStyle.ShowDataValues
        Get
            Return mvarShowPointValues
        End Get
        Set(value As Boolean)

            If mvarShowPointValues <> value Then
                mvarShowPointValues = value

                ' The mirror's ShowLabels and the label property's Enabled are written only when
                ' the whole chain from the mirror down to CPGraph2DLabelProperty exists.
                If Not mvarIQueryGraphStyle Is Nothing AndAlso Not mvarIQueryGraphStyle.CPGraph2DSetting Is Nothing Then
                    If Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartLabel Is Nothing Then
                        If Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty Is Nothing Then
                            mvarIQueryGraphStyle.ShowLabels = value
                            mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty.Enabled = value
                        End If
                    End If
                End If

                ' The new value is already stored at this point, so without a selected member it
                ' is kept but the graph is not rebuilt.
                If QueryGraph2DAllMember Is Nothing Then
                    Exit Property
                End If
                ' Pair members rebuild through SetGraphProperties_PairMeasure, all others through
                ' SetGraphProperties.
                If QueryGraph2DAllMember.IsPairMeasure Then
                    QueryGraph2DAllMember.SetGraphProperties_PairMeasure()
                Else
                    QueryGraph2DAllMember.SetGraphProperties()
                End If
            End If
        End Set
    End Property

    Public Property ShowStacked As Boolean Implements QueryContext.IQueryGraph2DStyle.ShowStacked
        Get
            Return mvarShowStacked
        End Get
        Set(ByVal Value As Boolean)
            ' The field is set before the member check. Without a member, the chart and the mirror
            ' keep their old state even though the getter returns the new value.
            mvarShowStacked = Value

            If QueryGraph2DAllMember Is Nothing Then
                Exit Property
            End If

            ' The Y axis top follows the member's StackedMaxY when stacked and MaxY when not, so
            ' switching modes rescales the axis each time.
            If mvarShowStacked Then
                GraphControl.ChartGroups(0).Stacked = True

                GraphControl.ChartArea.AxisY.Max = QueryGraph2DAllMember.StackedMaxY
            Else
                GraphControl.ChartGroups(0).Stacked = False

                GraphControl.ChartArea.AxisY.Max = QueryGraph2DAllMember.MaxY
            End If

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.ShowStacked = mvarShowStacked
            End If

            ' Only when group 0 is a pie does the second chart group follow the stacked flag; for
            ' other chart types ChartGroups(1) is left unchanged.
            If mvarShowStacked And GraphControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Pie Then
                'ShowStacked is for one series
                GraphControl.ChartGroups(1).Stacked = True
            End If
            If Not mvarShowStacked And GraphControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Pie Then
                'ShowStacked is for one series
                GraphControl.ChartGroups(1).Stacked = False
            End If
        End Set
    End Property
#End Region

#Region " IQueryGraphStyle (not global settings) "


    ''' <summary>
    ''' Returns the selected member from menuSelectedMeasure.Tag, or Nothing when Tag is empty or
    ''' holds anything other than exactly a QueryGraph2DAllMember, since subclasses fail the GetType
    ''' Is check.
    ''' </summary>
    Public ReadOnly Property QueryGraph2DAllMember As QueryContext.QueryGraph2DAllMember
        Get
            If menuSelectedMeasure.Tag Is Nothing Then
                Return Nothing
            End If
            If Not menuSelectedMeasure.Tag.GetType Is GetType(QueryContext.QueryGraph2DAllMember) Then
                Return Nothing
            End If
            Return DirectCast(menuSelectedMeasure.Tag, QueryContext.QueryGraph2DAllMember)
        End Get
    End Property

    Public Property GraphType As C1.Win.C1Chart.Chart2DTypeEnum Implements QueryContext.IQueryGraph2DStyle.GraphType
        Get
            Return mvarGraphType
        End Get
        Set(ByVal Value As C1.Win.C1Chart.Chart2DTypeEnum)
            ' The field is stored before SetGraphProperties runs, so that call sees the new type.
            ' The mirror receives it through a property with a different name, QueryGraph2DType.
            mvarGraphType = Value

            SetGraphProperties()

            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.QueryGraph2DType = mvarGraphType
            End If
        End Set
    End Property

    Public Property QueryGraphColorSchema As QueryGraphColorSchema Implements QueryContext.IQueryGraph2DStyle.QueryGraphColorSchema
        Get
            Return mvarQueryGraphColorSchema
        End Get
        Set(ByVal Value As QueryGraphColorSchema)
            ' Only stored; neither the chart nor the mirror is updated by this setter.
            mvarQueryGraphColorSchema = Value
        End Set
    End Property

#End Region
#End Region

    Private Sub OnGraphControlMouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles GraphControl.MouseDown
        ' A Nothing Tag is ignored; the Else branch holds all the work.
        If Me.Tag Is Nothing Then
        Else
            ' Matches by full type name string, so only a Tag of exactly
            ' CubePlayerStaticReportMultiDataSource under this name reacts; that object then gets
            ' OnPanelChanged(True). Other Tag types are ignored.
            Select Case Me.Tag.GetType.FullName
                Case "GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportMultiDataSource"
                    DirectCast(Me.Tag, CubePlayerStaticReportMultiDataSource).OnPanelChanged(True)
            End Select
        End If
    End Sub
End Class
End Namespace
