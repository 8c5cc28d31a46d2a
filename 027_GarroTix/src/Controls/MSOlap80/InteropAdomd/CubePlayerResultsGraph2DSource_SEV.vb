' Builds drill-down submenus for the members shown in a graph of cube query results, and handles
' the graph's menu commands for chart type, style, label angle and excluded series. The drill-down
' builders take either an ADOMD client member or a parsed query-table member. They append to
' MyMenu an item for the member, a separator, and one item per level below the member's level.
' Each item is tagged with its member or level, and the level clicks are forwarded to
' CubePlayerResultsTableSource. The graph handlers write each choice to the chart control and to
' the settings held in IQueryTableStyle, QueryTableResult, QueryGraph2DAllMember or
' CPGraph2DSetting, then rebuild the chart or call OnPropertyChanged. Most handlers first point
' mvarIQueryGraph2DStyle at this instance and then reach the chart through that field.
Option Strict Off
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerBaseSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerResultsGraph2DSource
        Inherits CubePlayerGraph2DSource

#Region "drill down"
        ''' <summary>
        ''' The ADOMD member gives only a level name, so the level is looked up in
        ''' QueryTableResult.mvarSelectedCube. Example: for a member on Year in a Year &gt; Quarter
        ''' &gt; Month hierarchy, the menu gains the member item, a separator, then Quarter and
        ''' Month. Unlike the QueryTableParserMember overload, this one leaves MyMenu's Click
        ''' handler and its owner's visibility unchanged. Any exception ends the method and keeps
        ''' the items already added.
        ''' </summary>
        Private Sub PrepareDescendantLevels(ByRef MyMember As Microsoft.AnalysisServices.AdomdClient.Member, ByRef MyMenu As ToolStripMenuItem)
            '*** 04/03/2010, code review, this method must be rewritten 

            Try


                '*** 25/03/2010, BugID 90180, see beneath
                Dim alevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                Dim aTIScript As Windows.Forms.ToolStripMenuItem

                ' A member with no children has nothing below it to drill into, so MyMenu is left
                ' exactly as it came in.
                If MyMember.ChildCount > 0 Then
                    ' The lookup can return Nothing, for example when the name is not found in the
                    ' selected cube; in that case no item is added.
                    alevel = QueryTableResult.mvarSelectedCube.LevelFromUniqueName(MyMember.LevelName)
                    If Not alevel Is Nothing Then
                        If Not alevel.NextLevel Is Nothing Then
                            'Add a menu item in order to select a member
                            alevel = alevel.NextLevel
                            ' The member item carries the member in its Tag, so the
                            ' DrillDownMemberMenuClicked handler can tell which member was chosen.
                            aTIScript = New Windows.Forms.ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images(33), AddressOf DrillDownMemberMenuClicked)
                            aTIScript.Tag = MyMember
                            MyMenu.DropDownItems.Add(aTIScript)
                            '*** 04/03/2010, added a separator to the preview menu
                            MyMenu.DropDownItems.Add(New Windows.Forms.ToolStripSeparator)
                            ' Walks the NextLevel chain down to the bottom level, adding one item
                            ' per level in top-down order; the loop ends when NextLevel is
                            ' Nothing.
                            While Not alevel Is Nothing
                                ' The icon index comes from the level's depth, so items for
                                ' different levels get different icons; the click goes to
                                ' DrillDownMemberDescendantLevel, which receives this item as
                                ' sender.
                                aTIScript = New Windows.Forms.ToolStripMenuItem(alevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(alevel.Depth)), AddressOf DrillDownMemberDescendantLevel)
                                '*** 14/04/2010, in fact, this is assoc. with the level, not with the member (otherwise the member would destroy this value)
                                aTIScript.Tag = alevel
                                MyMenu.DropDownItems.Add(aTIScript)
                                If Not alevel.NextLevel Is Nothing Then
                                    alevel = alevel.NextLevel
                                Else
                                    alevel = Nothing
                                End If
                            End While
                        End If
                    End If
                End If


            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' The parsed member carries its own Level, so no cube lookup is needed, but that Level is
        ''' checked for Nothing first. After the Try block, the parent menu's own click is unhooked
        ''' and its owner shown. This happens even when no item was added, and also after an
        ''' exception.
        ''' </summary>
        Private Sub PrepareDescendantLevels(ByRef MyMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember, ByRef MyMenu As ToolStripMenuItem)
            '*** 04/03/2010, code review, this method must be rewritten 

            Try

                Dim alevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
                Dim aTIScript As Windows.Forms.ToolStripMenuItem

                If Not MyMember.Level Is Nothing Then
                    If MyMember.ChildCount > 0 Then
                        If Not MyMember.Level.NextLevel Is Nothing Then
                            'Add a menu item in order to select a member
                            '*** 14/04/2010, the member's level must not be modified
                            alevel = MyMember.Level.NextLevel

                            aTIScript = New Windows.Forms.ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images(33), AddressOf DrillDownMemberMenuClicked)
                            aTIScript.Tag = MyMember
                            MyMenu.DropDownItems.Add(aTIScript)
                            '*** 04/03/2010, added a separator to the preview menu
                            MyMenu.DropDownItems.Add(New Windows.Forms.ToolStripSeparator)
                            While Not alevel Is Nothing
                                aTIScript = New Windows.Forms.ToolStripMenuItem(alevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(alevel.Depth)), AddressOf DrillDownMemberDescendantLevel)

                                '*** 14/04/2010, in fact, this is assoc. with the level, not with the member (otherwise the member would destroy this value)
                                aTIScript.Tag = alevel

                                MyMenu.DropDownItems.Add(aTIScript)
                                If Not alevel.NextLevel Is Nothing Then
                                    alevel = alevel.NextLevel
                                Else
                                    alevel = Nothing
                                End If
                            End While
                        End If
                    End If
                End If


            Catch ex As Exception

            End Try

            '*** 04/03/2010, added the following if blocks, to be discussed
            If MyMenu.DropDownItems.Count > 0 Then
                ' Count includes items that were in MyMenu before this call. Once the menu has a
                ' submenu, clicking it should open the submenu rather than drill on the member.
                ' Removing a handler that was never attached does nothing and raises no error.
                RemoveHandler MyMenu.Click, AddressOf DrillDownMemberMenuClicked
            End If
            ' OwnerItem is Nothing when MyMenu is not inside another menu; otherwise the owner is
            ' made visible even if nothing was added here.
            If Not MyMenu.OwnerItem Is Nothing Then
                MyMenu.OwnerItem.Visible = True
            End If

        End Sub

        '*** 25/03/2010, BugID 90180
        Private Sub DrillDownMemberDescendantLevel(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Passes the sender through unchanged. The sender is the level item built in
            ' PrepareDescendantLevels, whose Tag holds the target level.
            CubePlayerResultsTableSource.DrillDownMemberDescendantLevel(CType(sender, System.Object), CType(e, System.EventArgs))
        End Sub

        '*** 25/03/2010, BugID 90180
        Private Sub DrillDownSetDescendantLevel(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Passes the sender through unchanged. The sender is the level item built in
            ' PrepareSetDescendantLevels, whose Tag holds the target level.
            CubePlayerResultsTableSource.DrillDownSetDescendantLevel(CType(sender, System.Object), CType(e, System.EventArgs))
        End Sub

        ''' <summary>
        ''' Same menu layout as PrepareDescendantLevels for an ADOMD member, but the items are wired
        ''' to the set handlers: DrillDownSetMenuClicked for the member and
        ''' DrillDownSetDescendantLevel for each level.
        ''' </summary>
        Private Sub PrepareSetDescendantLevels(ByRef MyMember As Microsoft.AnalysisServices.AdomdClient.Member, ByRef MyMenu As ToolStripMenuItem)
            '*** 04/03/2010, code review, this method shall be rewritten

            Try

                Dim alevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                Dim aTIScript As Windows.Forms.ToolStripMenuItem

                If MyMember.ChildCount > 0 Then
                    alevel = QueryTableResult.mvarSelectedCube.LevelFromUniqueName(MyMember.LevelName)
                    ' Exit Sub inside the Try leaves the whole method. When the level is not
                    ' found, or is the bottom level, the handler removal and owner visibility
                    ' steps after the Try are skipped. When ChildCount is zero they still run.
                    If alevel Is Nothing Then Exit Sub
                    If alevel.NextLevel Is Nothing Then Exit Sub
                    'Add a menu item in order to select a member
                    alevel = alevel.NextLevel
                    ' The member item is tagged with the ADOMD member itself; the level items
                    ' below are tagged with levels.
                    aTIScript = New Windows.Forms.ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images(33), AddressOf DrillDownSetMenuClicked)
                    aTIScript.Tag = MyMember
                    MyMenu.DropDownItems.Add(aTIScript)
                    '*** 04/03/2010, added a separator to the preview menu
                    MyMenu.DropDownItems.Add(New Windows.Forms.ToolStripSeparator)
                    While Not alevel Is Nothing
                        aTIScript = New Windows.Forms.ToolStripMenuItem(alevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(alevel.Depth)), AddressOf DrillDownSetDescendantLevel)
                        aTIScript.Tag = alevel
                        MyMenu.DropDownItems.Add(aTIScript)
                        If Not alevel.NextLevel Is Nothing Then
                            alevel = alevel.NextLevel
                        Else
                            alevel = Nothing
                        End If
                    End While
                End If

            Catch ex As Exception

            End Try

            '*** 04/03/2010, added the if blocks beneath, to be discussed
            If MyMenu.DropDownItems.Count > 0 Then
                ' Count includes any items present before the call. Unhooking lets a click on the
                ' parent open its submenu instead of running the set drill.
                RemoveHandler MyMenu.Click, AddressOf DrillDownSetMenuClicked
            End If
            ' Shows the owner item whenever there is one, including when nothing was appended.
            If Not MyMenu.OwnerItem Is Nothing Then
                MyMenu.OwnerItem.Visible = True
            End If

        End Sub

        ''' <summary>
        ''' Set-drill counterpart of the QueryTableParserMember overload of PrepareDescendantLevels.
        ''' The level chain is walked from a local copy, so MyMember.Level stays as it was. The
        ''' trailing steps run whether the items were added, skipped or interrupted by an exception.
        ''' </summary>
        Private Sub PrepareSetDescendantLevels(ByRef MyMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember, ByRef MyMenu As ToolStripMenuItem)
            '*** 04/03/2010, code review, this method shall be rewritten

            Try

                Dim aLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
                Dim aTIScript As Windows.Forms.ToolStripMenuItem

                ' A parsed member without a Level yields no items, but the trailing steps below
                ' still run.
                If Not MyMember.Level Is Nothing Then
                    If MyMember.ChildCount > 0 Then
                        If Not MyMember.Level.NextLevel Is Nothing Then
                            'Add a menu item in order to select a member
                            '*** 14/04/2010, the member's level must not be modified
                            aLevel = MyMember.Level.NextLevel

                            aTIScript = New Windows.Forms.ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images(33), AddressOf DrillDownSetMenuClicked)
                            aTIScript.Tag = MyMember
                            '*** 04/03/2010, added a separator to the preview menu
                            MyMenu.DropDownItems.Add(aTIScript)
                            MyMenu.DropDownItems.Add(New Windows.Forms.ToolStripSeparator)
                            ' One item per level below the member, in order down to the bottom
                            ' level; each is tagged with its level for
                            ' DrillDownSetDescendantLevel.
                            While Not aLevel Is Nothing
                                '*** 24/05/2011, BugID 100643
                                aTIScript = New Windows.Forms.ToolStripMenuItem(aLevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(aLevel.Depth)), AddressOf DrillDownSetDescendantLevel)

                                '*** 14/04/2010, in fact, this is assoc. with the level, not with the member (otherwise the member would destroy this value)
                                aTIScript.Tag = aLevel

                                MyMenu.DropDownItems.Add(aTIScript)
                                If Not aLevel.NextLevel Is Nothing Then
                                    aLevel = aLevel.NextLevel
                                Else
                                    aLevel = Nothing
                                End If
                            End While
                        End If
                    End If
                End If

            Catch ex As Exception

            End Try

            '*** 04/03/2010, added the if blocks, to be discussed
            If MyMenu.DropDownItems.Count > 0 Then
                ' Takes effect only if DrillDownSetMenuClicked had been attached to MyMenu.Click;
                ' otherwise nothing changes.
                RemoveHandler MyMenu.Click, AddressOf DrillDownSetMenuClicked
            End If
            ' Makes the owner visible so the submenu can be reached from the enclosing menu.
            If Not MyMenu.OwnerItem Is Nothing Then
                MyMenu.OwnerItem.Visible = True
            End If

        End Sub
#End Region
        ''' <summary>
        ''' Switching to Area from another type first sets depth, elevation and rotation to 10 in
        ''' both the fields and the style object. Choosing Area again keeps the current 3D values.
        ''' The chart type is then always applied, stored and announced.
        ''' </summary>
        Public Overrides Sub OnMenuGraphTypeArea(ByVal sender As Object, ByVal e As System.EventArgs)

            ' Only the 3D reset depends on a type change; a failure while writing the style values
            ' is ignored so the type switch still happens.
            If Not mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Area Then
                Try
                    If Not mvarIQueryGraphStyle Is Nothing Then
                        mvarShow3DDepth = 10
                        mvarShow3DElevation = 10
                        mvarShow3DRotation = 10
                        mvarIQueryGraphStyle.Show3DDepth = mvarShow3DDepth
                        mvarIQueryGraphStyle.Show3DElevation = mvarShow3DElevation
                        mvarIQueryGraphStyle.Show3DRotation = mvarShow3DRotation
                    End If
                Catch ex As Exception

                End Try
            End If

            ' ChartGroups(0) must exist; the type is set on the control before SetGraphProperties
            ' so the properties are applied to the new type.
            GraphControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Area
            mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Area
            ' The style object stores the enum as an Integer, so it can later be read back and
            ' converted to the chart type.
            If Not mvarIQueryGraphStyle Is Nothing Then mvarIQueryGraphStyle.QueryGraph2DType = CInt(mvarGraphType)
            ' Clears the scatter graph before the new properties are applied.
            ClearScatterGraph()
            SetGraphProperties()
            ' Raising GraphStyle after every change lets listeners persist or redraw the new
            ' style.
            OnPropertyChanged(PropertyEnum.GraphStyle, Nothing)

        End Sub

        ''' <summary>
        ''' Same as the Area handler, but also turns stacking off on the control, in mvarShowStacked
        ''' and in the style object. Every switch to Bar therefore starts unstacked, even if
        ''' stacking was on before.
        ''' </summary>
        Public Overrides Sub OnMenuGraphTypeBar(ByVal sender As Object, ByVal e As System.EventArgs)

            If Not mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Bar Then
                Try
                    If Not mvarIQueryGraphStyle Is Nothing Then
                        mvarShow3DDepth = 10
                        mvarShow3DElevation = 10
                        mvarShow3DRotation = 10
                        mvarIQueryGraphStyle.Show3DDepth = mvarShow3DDepth
                        mvarIQueryGraphStyle.Show3DElevation = mvarShow3DElevation
                        mvarIQueryGraphStyle.Show3DRotation = mvarShow3DRotation
                    End If
                Catch ex As Exception

                End Try
            End If

            GraphControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Bar
            ' Stacking is cleared on the control, the field and the style object together so that
            ' all three stay in step.
            GraphControl.ChartGroups(0).Stacked = False
            mvarShowStacked = False
            mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Bar
            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.QueryGraph2DType = CInt(mvarGraphType)
                mvarIQueryGraphStyle.ShowStacked = False
            End If
            ClearScatterGraph()
            SetGraphProperties()
            OnPropertyChanged(PropertyEnum.GraphStyle, Nothing)

        End Sub

        ''' <summary>
        ''' Toggles the first visual-effects style of the chart: calling the handler twice restores
        ''' the original state. The new state is copied to CPGraph2DSetting so the stored setting
        ''' matches what is drawn.
        ''' </summary>
        Public Overrides Sub OnMenuGraphStyleVisualStyles(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                ' Me is never Nothing, so the check that follows always passes and the toggle runs
                ' whenever this line is reached.
                mvarIQueryGraph2DStyle = Me
                If Not mvarIQueryGraph2DStyle Is Nothing Then
                    ' Only style index 0 is toggled; the collection must have at least one style,
                    ' otherwise the exception is caught and nothing is announced.
                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled = Not mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled
                    CPGraph2DSetting.CPGraph2DVisualEffects.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled
                End If
                OnPropertyChanged(PropertyEnum.GraphStyle, Nothing)
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Sets both gradient colours of the chart area and of the plot area to white, which gives
        ''' a plain white background. Each value is written to the control and to CPGraph2DSetting
        ''' so the two stay in step.
        ''' </summary>
        Public Overrides Sub OnMenuGraphStyleBackground(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                mvarIQueryGraph2DStyle = Me
                If Not mvarIQueryGraph2DStyle Is Nothing Then
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.BackColor = Color.White
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.BackColor2 = Color.White
                    CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.BackColor1 = Color.White
                    CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.BackColor2 = Color.White
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.BackColor = Color.White
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.BackColor2 = Color.White
                    CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DStyle.BackColor1 = Color.White
                    CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DStyle.BackColor2 = Color.White
                End If
                OnPropertyChanged(PropertyEnum.GraphStyle, Nothing)
            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Despite its name, this handler does what OnMenuLabelsAngle_000 does. It resets label
        ''' rotation to 0 degrees on the chart, records 0 and the rotation flag in IQueryTableStyle,
        ''' QueryTableResult and QueryGraph2DAllMember, and rebuilds the chart from Grid. An error
        ''' is shown in a message box.
        ''' </summary>
        Public Overrides Sub OnMenuGraphExcludeSerie(ByVal sender As Object, ByVal e As System.EventArgs)

            Try
                mvarIQueryGraph2DStyle = Me
                If Not mvarIQueryGraph2DStyle Is Nothing Then
                    Dim aLabel As C1.Win.C1Chart.Label
                    ' Short-circuit AndAlso guards against a missing label container, a missing
                    ' collection or an empty one before looping.
                    If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count > 0 Then
                        For Each aLabel In mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                            ' Only labels attached to chart group 0 are rotated; labels without
                            ' attach data or on other groups keep their rotation.
                            If Not aLabel.AttachMethodData Is Nothing AndAlso aLabel.AttachMethodData.GroupIndex = 0 Then ' label
                                aLabel.Style.Rotation = C1.Win.C1Chart.RotationEnum.Angle0
                            End If
                        Next
                    End If
                    ' The angle and its flag go to the table style under these keys, so the choice
                    ' is kept with the table's settings.
                    CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Graph_label_rotation", 0)
                    CubePlayerResultsTableSource.IQueryTableStyle.SetValue("doWeHaveGraphLabelRotation", True)
                    QueryTableResult.doWeHaveLabelsAngle = True
                    QueryTableResult.Labels_angle = 0

                    QueryGraph2DAllMember.doWeHaveLabelsAngle = True
                    QueryGraph2DAllMember.Labels_angle = 0
                    ' The rebuild comes after the angle fields are set, so the new chart uses the
                    ' new angle.
                    QueryGraph2DAllMember.InitialiseChart2d(Grid)

                End If
            Catch ex As Exception
                Windows.Forms.MessageBox.Show("Label rotation error" & vbCrLf & ex.Message, "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            End Try

        End Sub

        ''' <summary>
        ''' Excludes one series from the chart: the clicked item's Tag must hold the series index as
        ''' an Integer. Example: clicking an item tagged 2 adds key 2 to GraphExcludedSeriesList.
        ''' Clicking it again leaves the list unchanged, because keys are checked before adding. The
        ''' list is stored in the table style, the 2D chart is rebuilt, and then PrepareGraph3D is
        ''' called.
        ''' </summary>
        Public Overrides Sub OnMenuGraphExcludeSerie_OneSerie(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim aI As Integer
            Try
                ' Exact type comparison: a sender whose type derives from ToolStripMenuItem also
                ' leaves here without any change.
                If Not sender.GetType() Is GetType(ToolStripMenuItem) Then Exit Sub
                Dim aMenuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
                If aMenuItem.Tag Is Nothing Then Exit Sub
                ' Only a boxed Integer Tag is accepted; a Long, a String or any other type leaves
                ' without any change.
                If Not aMenuItem.Tag.GetType() Is GetType(Integer) Then Exit Sub

                aI = CInt(aMenuItem.Tag)
                mvarIQueryGraph2DStyle = Me
                If Not mvarIQueryGraph2DStyle Is Nothing Then
                    ' The list is created on first use; it is a Dictionary used as a set of
                    ' indexes, each with an empty string as its value.
                    If QueryTableResult.GraphExcludedSeriesList Is Nothing Then QueryTableResult.GraphExcludedSeriesList = New Dictionary(Of Integer, String)
                    If Not QueryTableResult.GraphExcludedSeriesList.ContainsKey(aI) Then QueryTableResult.GraphExcludedSeriesList.Add(aI, "")
                    CubePlayerResultsTableSource.IQueryTableStyle.SetValue("GraphExcludedSeriesList", QueryTableResult.GraphExcludedSeriesList)

                    ' The 2D chart is rebuilt before PrepareGraph3D, so both views reflect the
                    ' updated exclusion list.
                    QueryGraph2DAllMember.InitialiseChart2d(Grid)

                    PrepareGraph3D()

                End If
            Catch ex As Exception
                Windows.Forms.MessageBox.Show("Label rotation error" & vbCrLf & ex.Message, "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            End Try

        End Sub

        ''' <summary>
        ''' Clears all series exclusions, creating the list first if it is Nothing, and stores the
        ''' emptied list in the table style. The 2D chart is then rebuilt. Unlike the one-series
        ''' handler, it does not call PrepareGraph3D.
        ''' </summary>
        Public Overrides Sub OnMenuGraphExcludeSerie_Reset(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                ' Non-menu senders are ignored, matching the guard in the one-series handler.
                If Not sender.GetType() Is GetType(ToolStripMenuItem) Then Exit Sub
                Dim aMenuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

                mvarIQueryGraph2DStyle = Me
                If Not mvarIQueryGraph2DStyle Is Nothing Then
                    If QueryTableResult.GraphExcludedSeriesList Is Nothing Then QueryTableResult.GraphExcludedSeriesList = New Dictionary(Of Integer, String)
                    ' Clearing keeps the same Dictionary instance, so any holder of a reference to
                    ' it also sees it empty.
                    QueryTableResult.GraphExcludedSeriesList.Clear()
                    CubePlayerResultsTableSource.IQueryTableStyle.SetValue("GraphExcludedSeriesList", QueryTableResult.GraphExcludedSeriesList)

                    QueryGraph2DAllMember.InitialiseChart2d(Grid)

                End If
            Catch ex As Exception
                Windows.Forms.MessageBox.Show("Label rotation error" & vbCrLf & ex.Message, "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            End Try

        End Sub

        ''' <summary>
        ''' Sets labels on group 0 to 0 degrees and writes 0, with the rotation flag, to
        ''' IQueryTableStyle, QueryTableResult and QueryGraph2DAllMember. The chart is then rebuilt
        ''' from Grid; an error is reported in a message box.
        ''' </summary>
        Public Overrides Sub OnMenuLabelsAngle_000(ByVal sender As Object, ByVal e As System.EventArgs)

            Try
                mvarIQueryGraph2DStyle = Me
                If Not mvarIQueryGraph2DStyle Is Nothing Then
                    Dim aLabel As C1.Win.C1Chart.Label
                    If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count > 0 Then
                        For Each aLabel In mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                            If Not aLabel.AttachMethodData Is Nothing AndAlso aLabel.AttachMethodData.GroupIndex = 0 Then ' label
                                aLabel.Style.Rotation = C1.Win.C1Chart.RotationEnum.Angle0
                            End If
                        Next
                    End If
                    CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Graph_label_rotation", 0)
                    CubePlayerResultsTableSource.IQueryTableStyle.SetValue("doWeHaveGraphLabelRotation", True)
                    QueryTableResult.doWeHaveLabelsAngle = True
                    QueryTableResult.Labels_angle = 0

                    QueryGraph2DAllMember.doWeHaveLabelsAngle = True
                    QueryGraph2DAllMember.Labels_angle = 0
                    ' Rebuilding after the fields are set makes the regenerated labels use the
                    ' stored angle rather than the previous one.
                    QueryGraph2DAllMember.InitialiseChart2d(Grid)

                End If
            Catch ex As Exception
                Windows.Forms.MessageBox.Show("Label rotation error" & vbCrLf & ex.Message, "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            End Try

        End Sub

        ''' <summary>
        ''' Same steps as the 0-degree handler, with 90: group 0 labels get Angle90, and 90 is
        ''' recorded in all three places before the rebuild.
        ''' </summary>
        Public Overrides Sub OnMenuLabelsAngle_090(ByVal sender As Object, ByVal e As System.EventArgs)

            Try
                mvarIQueryGraph2DStyle = Me
                If Not mvarIQueryGraph2DStyle Is Nothing Then
                    Dim aLabel As C1.Win.C1Chart.Label
                    If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count > 0 Then
                        For Each aLabel In mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                            If Not aLabel.AttachMethodData Is Nothing AndAlso aLabel.AttachMethodData.GroupIndex = 0 Then ' label
                                aLabel.Style.Rotation = C1.Win.C1Chart.RotationEnum.Angle90
                            End If
                        Next
                    End If
                    ' The numeric angle stored here must match the RotationEnum value applied to
                    ' the labels above, here 90 and Angle90.
                    CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Graph_label_rotation", 90)
                    CubePlayerResultsTableSource.IQueryTableStyle.SetValue("doWeHaveGraphLabelRotation", True)
                    QueryTableResult.doWeHaveLabelsAngle = True
                    QueryTableResult.Labels_angle = 90

                    QueryGraph2DAllMember.doWeHaveLabelsAngle = True
                    QueryGraph2DAllMember.Labels_angle = 90
                    QueryGraph2DAllMember.InitialiseChart2d(Grid)

                End If
            Catch ex As Exception
                Windows.Forms.MessageBox.Show("Label rotation error" & vbCrLf & ex.Message, "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            End Try

        End Sub

        ''' <summary>
        ''' Same steps as the 0-degree handler, with 180: group 0 labels get Angle180, and 180 is
        ''' recorded in all three places before the rebuild.
        ''' </summary>
        Public Overrides Sub OnMenuLabelsAngle_180(ByVal sender As Object, ByVal e As System.EventArgs)

            Try
                mvarIQueryGraph2DStyle = Me
                If Not mvarIQueryGraph2DStyle Is Nothing Then
                    Dim aLabel As C1.Win.C1Chart.Label
                    If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count > 0 Then
                        For Each aLabel In mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                            If Not aLabel.AttachMethodData Is Nothing AndAlso aLabel.AttachMethodData.GroupIndex = 0 Then ' label
                                aLabel.Style.Rotation = C1.Win.C1Chart.RotationEnum.Angle180
                            End If
                        Next
                    End If
                    ' Stored as 180 to match Angle180 above, so a later rebuild restores the same
                    ' orientation.
                    CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Graph_label_rotation", 180)
                    CubePlayerResultsTableSource.IQueryTableStyle.SetValue("doWeHaveGraphLabelRotation", True)
                    QueryTableResult.doWeHaveLabelsAngle = True
                    QueryTableResult.Labels_angle = 180

                    QueryGraph2DAllMember.doWeHaveLabelsAngle = True
                    QueryGraph2DAllMember.Labels_angle = 180
                    QueryGraph2DAllMember.InitialiseChart2d(Grid)

                End If
            Catch ex As Exception
                Windows.Forms.MessageBox.Show("Label rotation error" & vbCrLf & ex.Message, "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            End Try

        End Sub


    End Class
End Namespace
