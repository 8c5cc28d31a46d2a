' Responds to a mouse release on the results 2D chart. A left click is passed to the pie handler,
' while a right click saves the current 3D view into the graph style and then builds a context
' popup that depends on the chart region under the pointer. The popup is assembled each time from
' menu item fields that are kept across clicks, so every branch clears and refills the collections
' it uses before showing it. In the data area, the clicked series and point are turned into grid
' row and column coordinates, which are passed to OnFastMouseUp or OnFullMouseUp according to the
' display mode. The selected measure's tag decides how those coordinates are found. ClearAllMenues
' empties the drill, filter, isolate and push-to-filter submenus.
Option Explicit On
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsGraph2DSource
  Inherits CubePlayerGraph2DSource

#Region "Graph Component"

  ''' <summary>
  ''' The left button goes to the pie handler, the right button builds a popup, and any other button
  ''' ends at the final Else without doing anything.
  ''' </summary>
  Protected Overrides Sub OnGraphControlMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GraphControl.MouseUp

    ' The check compares exact runtime types with Is, so a class derived from C1Chart is also
    ' rejected, not only a null sender. This guard is what makes the direct cast to C1Chart
    ' further down succeed.
    If (Not sender.GetType Is GetType(C1Chart)) Then Exit Sub

    If (e.Button = Windows.Forms.MouseButtons.Left) Then

      OnGraphControlPieMoueUp(sender, e)


    ElseIf (e.Button = Windows.Forms.MouseButtons.Right) Then

      ' The chart's current 3D depth, elevation and rotation are copied into the fields and the
      ' style object before any popup appears, so a view the user rotated with the mouse is kept.
      ' Any failure here is swallowed so the menu still opens.
      Try
        If ((Me.Show3D) AndAlso (Not mvarIQueryGraphStyle Is Nothing)) Then
          mvarShow3DDepth = Me.GraphControl.ChartArea.PlotArea.View3D.Depth
          mvarShow3DElevation = Me.GraphControl.ChartArea.PlotArea.View3D.Elevation
          mvarShow3DRotation = Me.GraphControl.ChartArea.PlotArea.View3D.Rotation
          mvarIQueryGraphStyle.Show3DDepth = mvarShow3DDepth
          mvarIQueryGraphStyle.Show3DElevation = mvarShow3DElevation
          mvarIQueryGraphStyle.Show3DRotation = mvarShow3DRotation
        End If

      Catch ex As Exception

      End Try

      Dim MyChart As C1Chart = CType(sender, C1Chart)

      ' lIndex, cIndex and gIndex start at -1 so that a hit test which fills nothing fails the
      ' later ">= 0" checks. The chart group is always taken from index 0, before any call below
      ' can overwrite nIndex.
      Dim nIndex As Integer = 0
      Dim lIndex As Integer = -1
      Dim cIndex As Integer = -1
      Dim gIndex As Integer = -1
      Dim MyChartGroup As ChartGroup = MyChart.ChartGroups(nIndex)
      Dim ChartReg As ChartRegionEnum
      ' The region at the click position selects the Select Case branch below. Regions that have
      ' no Case fall to Case Else and show no menu.
      ChartReg = MyChart.ChartRegionFromCoord(e.X, e.Y)

      Dim sMeasurecaption As String = ""
      Dim bIsAllMeasure As Boolean = False

      Dim Calculated As Boolean = True
      ' The menu text offers the opposite of the current state. When the first visual-effects
      ' style is enabled, the item reads as the "off" action.
      If (Not Me.Chart2DControl.VisualEffects.Styles(0).Enabled) Then Calculated = False
      If (Calculated) Then
        Me.menuGraphStyleVisualStyle.Text = My.Resources.CubePlayerLocalization.Z0047_VS_OFF
      Else
        Me.menuGraphStyleVisualStyle.Text = My.Resources.CubePlayerLocalization.Z0047_VS_ON
      End If

      ' The captions are reapplied from the localization resources on every right click, before
      ' any branch uses the items.
      Me.menuGraphStyleBackground.Text = My.Resources.CubePlayerLocalization.Z0047_BACGROUND_CLEAR
      Me.menuGraphStyle.Text = My.Resources.CubePlayerLocalization.Z0047_GRAPH_STYLES

      Me.menuGraphExcludeSerie.Text = My.Resources.CubePlayerLocalization.Z0093_EXCLUDE
      Me.menuGraphExcludeSerie_OneSerie.Text = My.Resources.CubePlayerLocalization.Z0093_EXCLUDE_ONE_SERIE
      Me.menuGraphExcludeSerie_Reset.Text = My.Resources.CubePlayerLocalization.Z0093_EXCLUDE_RESET

      Me.menuGraphStyleLabelAngle.Text = My.Resources.CubePlayerLocalization.Z0076_LABELS_ANGLE
      Me.menuGraphStyleLabelAngle_000.Text = "0"
      Me.menuGraphStyleLabelAngle_090.Text = "90"
      Me.menuGraphStyleLabelAngle_180.Text = "180"
      Me.menuGraphStyleLabelAngle_270.Text = "270"
      Me.menuGraphStyleLabelAngle_Reset.Text = My.Resources.CubePlayerLocalization.Z00069_Reset

      Me.menuGraphStylePointSize.Text = My.Resources.CubePlayerLocalization.Z0084_POINT_SIZE
      Me.menuGraphStyleLineThicknes.Text = My.Resources.CubePlayerLocalization.Z0084_LINE_THICKNESS

      Select Case (ChartReg)

        ' A legend entry gets only the graph-type item and the style submenu, with no measure or
        ' exclusion items. Exceptions while building or showing the menu are swallowed.
        Case ChartRegionEnum.LegendEntry

          Dim sMeasureName As String = ""

          Try

            ' The same item instances are moved into the popup on each click, so clearing first
            ' keeps them from piling up on top of what the previous right click built.
            Me.PopupMenu.Items.Clear()

            Me.PopupMenu.Items.Add(Me.menuGraphType)
            Me.PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)


            If (Me.menuGraphStyle.DropDownItems.Count > 0) Then
              Me.menuGraphStyle.DropDownItems.Clear()
            End If
            If (Me.menuGraphStyleLabelAngle.DropDownItems.Count > 0) Then
              Me.menuGraphStyleLabelAngle.DropDownItems.Clear()
            End If
            Me.menuGraphStyle.DropDownItems.Clear()

            Me.menuGraphStyle.DropDownItems.Add(Me.menuGraphStyleVisualStyle)
            Me.menuGraphStyle.DropDownItems.Add(Me.menuGraphStyleBackground)
            Me.menuGraphStyle.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)


            Me.menuGraphStyleLabelAngle.DropDownItems.Add(Me.menuGraphStyleLabelAngle_000)
            Me.menuGraphStyleLabelAngle.DropDownItems.Add(Me.menuGraphStyleLabelAngle_090)
            Me.menuGraphStyleLabelAngle.DropDownItems.Add(Me.menuGraphStyleLabelAngle_180)
            Me.menuGraphStyleLabelAngle.DropDownItems.Add(Me.menuGraphStyleLabelAngle_270)
            Me.menuGraphStyleLabelAngle.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)
            Me.menuGraphStyleLabelAngle.DropDownItems.Add(Me.menuGraphStyleLabelAngle_Reset)
            Me.menuGraphStyle.DropDownItems.Add(Me.menuGraphStyleLabelAngle)
            Me.menuGraphStyle.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)


            Me.menuGraphStyle.DropDownItems.Add(Me.menuGraphStylePointSize)
            Me.menuGraphStyle.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)

            Me.menuGraphStyle.DropDownItems.Add(Me.menuGraphStyleLineThicknes)

            Me.PopupMenu.Items.Add(Me.menuGraphStyle)

            ' The click point is in chart client coordinates, so it is converted to screen
            ' coordinates before the popup is shown.
            Me.PopupMenu.Show(GraphControl.PointToScreen(New Point(e.X, e.Y)))

          Catch ex As Exception

          End Try

        ' Both axis branches clear the popup and let AxisFormatMenues fill it, passing the axis
        ' name as a string key.
        Case ChartRegionEnum.AxisX

          Dim cCaption As String = ""

          If (PopupMenu.Items.Count > 0) Then Me.PopupMenu.Items.Clear()
          Me.AxisFormatMenues(Nothing, "AxisX")
          Me.PopupMenu.Show(GraphControl.PointToScreen(New Point(e.X, e.Y)))

        Case ChartRegionEnum.AxisY

          Dim cCaption As String = ""

          If (PopupMenu.Items.Count > 0) Then Me.PopupMenu.Items.Clear()
          Me.AxisFormatMenues(Nothing, "AxisY")
          Me.PopupMenu.Show(GraphControl.PointToScreen(New Point(e.X, e.Y)))


        ' A text label opens a menu only if it resolves to a legend series that has a tagged label
        ' in the selected measure's LegendLabels. Each failed guard exits the Sub without showing
        ' anything.
        Case ChartRegionEnum.TextLabel


          ' SeriesFromCoord returns the group and series indices by reference into nIndex and
          ' lIndex. The series index is then used directly as the position in LegendLabels.
          If (MyChart.Legend.SeriesFromCoord(e.X, e.Y, nIndex, lIndex)) Then

            If (lIndex < 0) Then Exit Sub
            If (Me.QueryTableResult.QueryMeasures Is Nothing) Then Exit Sub
            If (Me.QueryTableResult.QueryMeasures.Count <= 0) Then Exit Sub


            If (Me.menuSelectedMeasure.Tag Is Nothing) Then Exit Sub
            If (Not Me.menuSelectedMeasure.Tag.GetType Is GetType(QueryGraph2DAllMember)) Then Exit Sub


            Dim MyGraphMember As QueryContext.QueryGraph2DAllMember = CType(Me.menuSelectedMeasure.Tag, QueryGraph2DAllMember)

            If (MyGraphMember.LegendLabels Is Nothing) Then Exit Sub
            If (MyGraphMember.LegendLabels.Count <= 0) Then Exit Sub
            ' This bounds check keeps Item(lIndex) inside the list. For example, with three labels
            ' only series 0 to 2 get a menu.
            If (lIndex >= MyGraphMember.LegendLabels.Count) Then Exit Sub

            Dim myGraphLabel As GraphLabel = Nothing

            myGraphLabel = MyGraphMember.LegendLabels.Item(lIndex)

            If (myGraphLabel Is Nothing) Then Exit Sub
            If (myGraphLabel.Tag Is Nothing) Then Exit Sub

            If (Me.PopupMenu.Items.Count > 0) Then Me.PopupMenu.Items.Clear()
            Me.PopupMenu.Items.Add(Me.menuGraphType)
            Me.PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
            Me.PopupMenu.Items.Add(Me.menuSelectedMeasure)

            ' Only Full, Fast and Fast_Teoriman add mode-specific items. For any other display
            ' mode the popup is still shown, with just the three base entries.
            Select Case (Me.QueryTableResult.DisplayMode)

              Case QueryContext.DisplayModeEnum.Full
                Me.OnFullLegendMouseUp(MyChart, e, myGraphLabel, MyGraphMember)

              Case QueryContext.DisplayModeEnum.Fast, _
                     QueryContext.DisplayModeEnum.Fast_Teoriman
                Me.OnFastLegendMouseUp(MyChart, e, myGraphLabel, MyGraphMember)

            End Select

            Me.PopupMenu.Show(GraphControl.PointToScreen(New Point(e.X, e.Y)))
            Exit Sub

          Else

            Exit Sub

          End If


        ' Each chart type sets a hit-test focus and a tolerance. Plain bars use Primary focus, and
        ' every other type, stacked bars included, keeps Secondary. Bars and areas allow a
        ' tolerance of 0, and every other chart type allows 5.
        Case ChartRegionEnum.DataArea

          Dim MyCoordinateFocusEnum As C1.Win.C1Chart.CoordinateFocusEnum = C1.Win.C1Chart.CoordinateFocusEnum.Secondary
          Dim IsStacked As Boolean = MyChartGroup.Stacked
          Dim MaxDepth As Integer = 5


          Select Case (MyChartGroup.ChartType)

            Case C1.Win.C1Chart.Chart2DTypeEnum.Bar
              If (Not IsStacked) Then
                MyCoordinateFocusEnum = CoordinateFocusEnum.Primary
                MaxDepth = 0
              Else
                MaxDepth = 0
              End If

            Case C1.Win.C1Chart.Chart2DTypeEnum.Area
              MaxDepth = 0

          End Select

          ' gIndex receives the distance that CoordToDataIndex reports, and it must not exceed
          ' MaxDepth. On a line chart a click reported 4 away still counts (4 <= 5), while a bar
          ' needs 0. When the test fails, no popup is shown.
          If (MyChartGroup.CoordToDataIndex(e.X, e.Y, MyCoordinateFocusEnum, lIndex, cIndex, gIndex)) Then
            If ((lIndex >= 0) AndAlso (cIndex >= 0) AndAlso (gIndex <= MaxDepth)) Then

              ' bIsAllMeasure is set only when the selected measure's tag is exactly a
              ' QueryGraph2DAllMember flagged IsAllMeasure. It later stops the grid coordinate
              ' mapping but not the popup.
              If ((Not Me.menuSelectedMeasure.Tag Is Nothing) AndAlso (Me.menuSelectedMeasure.Tag.GetType Is GetType(QueryGraph2DAllMember))) Then
                If (CType(Me.menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsAllMeasure) Then
                  bIsAllMeasure = True
                End If
              End If

              If (PopupMenu.Items.Count > 0) Then Me.PopupMenu.Items.Clear()

              If (Me.menuGraphStyle.DropDownItems.Count > 0) Then
                Me.menuGraphStyle.DropDownItems.Clear()
              End If

              If (Me.menuGraphStyleLabelAngle.DropDownItems.Count > 0) Then
                Me.menuGraphStyleLabelAngle.DropDownItems.Clear()
              End If

              Me.PopupMenu.Items.Add(Me.menuGraphType)
              Me.PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)

              Me.menuGraphStyle.DropDownItems.Add(Me.menuGraphStyleVisualStyle)
              Me.menuGraphStyle.DropDownItems.Add(Me.menuGraphStyleBackground)
              Me.menuGraphStyle.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)


              Me.menuGraphStyleLabelAngle.DropDownItems.Add(Me.menuGraphStyleLabelAngle_000)
              Me.menuGraphStyleLabelAngle.DropDownItems.Add(Me.menuGraphStyleLabelAngle_090)
              Me.menuGraphStyleLabelAngle.DropDownItems.Add(Me.menuGraphStyleLabelAngle_180)
              Me.menuGraphStyleLabelAngle.DropDownItems.Add(Me.menuGraphStyleLabelAngle_270)
              Me.menuGraphStyleLabelAngle.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)
              Me.menuGraphStyleLabelAngle.DropDownItems.Add(Me.menuGraphStyleLabelAngle_Reset)
              Me.menuGraphStyle.DropDownItems.Add(Me.menuGraphStyleLabelAngle)
              Me.menuGraphStyle.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)

              Me.menuGraphStyle.DropDownItems.Add(Me.menuGraphStylePointSize)
              Me.menuGraphStyle.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)

              Me.menuGraphStyle.DropDownItems.Add(Me.menuGraphStyleLineThicknes)

              ' The clicked series index is stored on the exclude item so that the item carries
              ' which series to exclude.
              Me.menuGraphExcludeSerie_OneSerie.Tag = CObj(lIndex)
              Me.menuGraphExcludeSerie.DropDownItems.Add(Me.menuGraphExcludeSerie_OneSerie)
              Me.menuGraphExcludeSerie.DropDownItems.Add(Me.menuGraphExcludeSerie_Reset)

              Me.PopupMenu.Items.Add(Me.menuGraphExcludeSerie)
              Me.PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)


              Me.PopupMenu.Items.Add(Me.menuGraphStyle)
              Me.PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)


              Me.PopupMenu.Items.Add(Me.menuSelectedMeasure)

              ' In every mode, Exit Select on the all-measure, pair-measure or stacked guards
              ' leaves the whole DisplayMode Select. In that case neither OnFastMouseUp nor
              ' OnFullMouseUp runs, but the popup below is still shown.
              Select Case (Me.QueryTableResult.DisplayMode)

                Case QueryContext.DisplayModeEnum.Fast _
                  , QueryContext.DisplayModeEnum.Fast_Teoriman

                  If (bIsAllMeasure) Then Exit Select
                  If ((Not Me.QueryGraph2DAllMember Is Nothing) AndAlso (Me.QueryGraph2DAllMember.IsPairMeasure)) Then Exit Select
                  If ((Not Me.QueryGraph2DAllMember Is Nothing) AndAlso (Me.QueryGraph2DAllMember.IfStacked)) Then Exit Select

                  ' In Fast mode the series index picks the grid row (one series per data row) and
                  ' the point index picks the column, both offset past the fixed cells. For example,
                  ' lIndex 2 with FixedRowCount 1 gives row 3.
                  Dim AxisRow As Integer = lIndex + Me.QueryTableResult.FixedRowCount
                  Dim AxisCol As Integer = cIndex + Me.QueryTableResult.FixedColumnCount

                  ' Inside this inner Select, Exit Select leaves only the measures-position
                  ' choice, so OnFastMouseUp still runs with whatever AxisRow and AxisCol hold at
                  ' that point.
                  Select Case (Me.QueryTableResult.MeasuresAxisPosition)

                    Case QueryTableResult.MeasuresAxisPositionEnum.Column

                      If (Me.QueryTableResult.QueryMeasures Is Nothing) Then Exit Select
                      If (Me.QueryTableResult.QueryMeasures.Count <= 0) Then Exit Select

                      ' Without a usable graph member tag or caption, the column is worked out
                      ' arithmetically as series times measure count plus the fixed columns. For
                      ' example, lIndex 2 with 3 measures and 1 fixed column gives column 7.
                      If (Me.menuSelectedMeasure.Tag Is Nothing) Then
                        AxisCol = lIndex * Me.QueryTableResult.QueryMeasures.Count + Me.QueryTableResult.FixedColumnCount
                        Exit Select
                      End If

                      If (Me.menuSelectedMeasure.Tag.GetType Is GetType(QueryGraph2DAllMember)) Then
                        sMeasurecaption = CType(Me.menuSelectedMeasure.Tag, QueryGraph2DAllMember).GraphName
                      Else
                        AxisCol = lIndex * Me.QueryTableResult.QueryMeasures.Count + Me.QueryTableResult.FixedColumnCount
                        Exit Select
                      End If

                      If (sMeasurecaption = "") Then
                        AxisCol = lIndex * Me.QueryTableResult.QueryMeasures.Count + Me.QueryTableResult.FixedColumnCount
                        Exit Select
                      End If

                      Dim rowIndex As Integer
                      rowIndex = cIndex + Me.QueryTableResult.FixedRowCount

                      Dim MeasuteLevelIndex As Integer = -1


                      ' With a caption, the fixed header rows of the source grid are scanned
                      ' column by column, starting from the source's first data column, to find
                      ' the header of the measure that matches the clicked point.
                      If (Me.QueryTableSource IsNot Nothing) AndAlso (Me.QueryTableResult IsNot Nothing) AndAlso (Me.QueryTableSource.GridQueryControl IsNot Nothing) Then

                        Dim Index As Integer = 0

                        ' The counter starts at one minus the number of axis objects and goes up
                        ' once per matching measure header before it is compared. With two axis
                        ' objects it starts at -1, so point 0 is the first matching header and
                        ' point 1 is the second.
                        Index = (1 - Me.QueryTableResult.QueryAxisObjects.Count)

                        Dim GridQueryControl As C1FlexGrid = Me.QueryTableSource.GridQueryControl

                        Dim MyCell As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
                        Dim MyMeasure As QueryContext.QueryMeasure = Nothing
                        Dim bTest As Boolean = False

                        If (GridQueryControl.Rows.Fixed > 0) Then
                          For cellIndex As Integer = Me.QueryTableSource.FixedColumnCount To GridQueryControl.Cols.Count - 1
                            For rowIDx As Integer = 0 To GridQueryControl.Rows.Fixed - 1
                              ' A header cell matches only when its user data is an ADOMD Member
                              ' on level "[Measures].[MeasuresLevel]" whose caption equals the
                              ' selected measure's GraphName. If no column matches, AxisCol keeps
                              ' cIndex + FixedColumnCount.
                              If (Not GridQueryControl.GetUserData(rowIDx, cellIndex) Is Nothing) AndAlso (GridQueryControl.GetUserData(rowIDx, cellIndex).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)) Then
                                If (CType(GridQueryControl.GetUserData(rowIDx, cellIndex), Microsoft.AnalysisServices.AdomdClient.Member).LevelName.Equals("[Measures].[MeasuresLevel]")) _
                                AndAlso (CType(GridQueryControl.GetUserData(rowIDx, cellIndex), Microsoft.AnalysisServices.AdomdClient.Member).Caption.Equals(sMeasurecaption)) Then
                                  Index = Index + 1
                                  ' The first header whose running count reaches cIndex sets the
                                  ' column. bTest then breaks the outer column loop as well,
                                  ' because Exit For leaves only the inner row loop.
                                  If (Index = cIndex) Then
                                    AxisCol = cellIndex
                                    bTest = True
                                    Exit For
                                  End If
                                End If
                              End If
                            Next
                            If (bTest) Then
                              Exit For
                            End If
                          Next
                        End If

                        ' The grid scrolls to the target only when that cell's user data is
                        ' exactly an ADOMD Cell. Otherwise the grid is left as it is, and the
                        ' coordinates are still passed on.
                        If (Not GridQueryControl.GetUserData(AxisRow, AxisCol) Is Nothing) AndAlso (GridQueryControl.GetUserData(AxisRow, AxisCol).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)) Then
                          MyCell = CType(GridQueryControl.GetUserData(AxisRow, AxisCol), Microsoft.AnalysisServices.AdomdClient.Cell)
                        End If


                        If (Not MyCell Is Nothing) Then
                          GridQueryControl.ShowCell(AxisRow, AxisCol)
                        End If

                        GridQueryControl = Nothing


                      End If

                    ' With measures on rows, each series spans one grid row per measure. For
                    ' example, lIndex 2 with 3 measures and 1 fixed row gives row 7, while the
                    ' column stays at cIndex plus the fixed columns.
                    Case QueryTableResult.MeasuresAxisPositionEnum.Rows

                      If (Me.QueryTableResult.QueryMeasures Is Nothing) Then Exit Select
                      If (Me.QueryTableResult.QueryMeasures.Count <= 0) Then Exit Select

                      AxisRow = Me.QueryTableResult.FixedRowCount + (lIndex * Me.QueryTableResult.QueryMeasures.Count)


                      Dim MyLabel As GraphLabel = Nothing

                      ' When the series on the chart's first group carries a GraphLabel tag, that
                      ' label's Index replaces the computed row.
                      If ((Not Me.GraphControl.ChartGroups(0).ChartData.SeriesList(lIndex).Tag Is Nothing) AndAlso (Me.GraphControl.ChartGroups(0).ChartData.SeriesList(lIndex).Tag.GetType Is GetType(GraphLabel))) Then
                        MyLabel = CType(Me.GraphControl.ChartGroups(0).ChartData.SeriesList(lIndex).Tag, GraphLabel)
                      End If

                      If (Not MyLabel Is Nothing) Then
                        AxisRow = MyLabel.Index
                      End If


                      If (Not Me.QueryTableSource Is Nothing) AndAlso (Not Me.QueryTableResult Is Nothing) AndAlso (Not Me.QueryTableSource.GridQueryControl Is Nothing) Then

                        Dim MyGrid As C1FlexGrid = Me.QueryTableSource.GridQueryControl

                        Dim MyCell As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
                        Dim MyMeasure As QueryContext.QueryMeasure = Nothing


                        If ((Not MyGrid.GetUserData(AxisRow, AxisCol) Is Nothing) AndAlso (MyGrid.GetUserData(AxisRow, AxisCol).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell))) Then
                          MyCell = CType(MyGrid.GetUserData(AxisRow, AxisCol), Microsoft.AnalysisServices.AdomdClient.Cell)
                        End If


                        If (Not MyCell Is Nothing) Then
                          MyGrid.ShowCell(AxisRow, AxisCol)
                        End If

                        MyGrid = Nothing

                      End If


                  End Select

                  ' The handler receives grid coordinates that include the fixed rows and columns.
                  OnFastMouseUp(MyChart, AxisRow, AxisCol, e)


                ' In Full mode, AxisRow and AxisCol start as the plain series and point indices,
                ' without fixed-cell offsets. Only the Rows branch adds FixedRowCount.
                Case QueryContext.DisplayModeEnum.Full

                  If (bIsAllMeasure) Then Exit Select
                  If ((Not Me.QueryGraph2DAllMember Is Nothing) AndAlso (Me.QueryGraph2DAllMember.IsPairMeasure)) Then Exit Select
                  If ((Not Me.QueryGraph2DAllMember Is Nothing) AndAlso (Me.QueryGraph2DAllMember.IfStacked)) Then Exit Select

                  Dim AxisRow As Integer = lIndex
                  Dim AxisCol As Integer = cIndex

                  Select Case (Me.QueryTableResult.MeasuresAxisPosition)

                    Case QueryTableResult.MeasuresAxisPositionEnum.Column

                      If (Me.QueryTableResult.QueryMeasures Is Nothing) Then Exit Select
                      If (Me.QueryTableResult.QueryMeasures.Count <= 0) Then Exit Select

                      Dim cCurrentH As Integer = -1

                      ' When the grid is filtered, the series index counts visible rows only, so
                      ' it is mapped back to the real row. For example, with 1 fixed row, row 1
                      ' hidden and rows 2 and 3 visible, lIndex 1 reaches row 3 and gives AxisRow
                      ' 2. If no visible row matches, AxisRow stays lIndex.
                      If (Me.QueryTableResult.IsGridFiltered) Then

                        For cellIndex As Integer = Me.QueryTableResult.FixedRowCount To Me.QueryTableResult.RowCount + Me.QueryTableResult.FixedRowCount - 1

                          If (Me.Grid.Rows(cellIndex).Visible) Then

                            cCurrentH = cCurrentH + 1

                            If (AxisRow = cCurrentH) Then
                              AxisRow = cellIndex - Me.QueryTableResult.FixedRowCount
                              Exit For
                            End If
                          End If
                        Next
                      End If

                      ' Without a usable graph member caption, the column falls back to cIndex
                      ' times the measure count, with no fixed-column offset here.
                      If (Me.menuSelectedMeasure.Tag Is Nothing) Then
                        AxisCol = cIndex * Me.QueryTableResult.QueryMeasures.Count
                        Exit Select
                      End If

                      If (Me.menuSelectedMeasure.Tag.GetType Is GetType(QueryGraph2DAllMember)) Then
                        sMeasurecaption = CType(Me.menuSelectedMeasure.Tag, QueryGraph2DAllMember).GraphName
                      Else
                        AxisCol = cIndex * Me.QueryTableResult.QueryMeasures.Count
                        Exit Select
                      End If

                      If (sMeasurecaption = "") Then
                        AxisCol = cIndex * Me.QueryTableResult.QueryMeasures.Count
                        Exit Select
                      End If


                      Dim rowIndex As Integer
                      rowIndex = lIndex + Me.QueryTableResult.FixedRowCount

                      Dim MeasuteLevelIndex As Integer = -1


                      ' The scan reads the data array row at lIndex plus FixedRowCount, which is
                      ' the unremapped series index, across the array's full second dimension. It
                      ' counts cells whose measure caption matches the selected measure.
                      If (Not Me.QueryTableResult.DataArray Is Nothing) Then
                        For cellIndex As Integer = Me.QueryTableResult.DataArray.GetLowerBound(1) To Me.QueryTableResult.DataArray.GetUpperBound(1)
                          Dim MyCell As QueryContext.QueryTableCell = CType(Me.QueryTableResult.DataArray.GetValue(rowIndex, cellIndex), QueryContext.QueryTableCell)
                          If (MyCell.CellMeasureCaption = sMeasurecaption) Then
                            MeasuteLevelIndex = MeasuteLevelIndex + 1
                            ' The counter starts at -1, so match number cIndex + 1 is the one that
                            ' wins. For example, with cIndex 1, matches at columns 3 and 5, and 2
                            ' fixed columns, the second match gives AxisCol 3.
                            If (MeasuteLevelIndex = cIndex) Then
                              AxisCol = cellIndex
                              AxisCol = AxisCol - Me.QueryTableResult.FixedColumnCount
                              Exit For
                            End If
                          End If

                        Next
                      End If


                    Case QueryTableResult.MeasuresAxisPositionEnum.Rows

                      If (Me.QueryTableResult.QueryMeasures Is Nothing) Then Exit Select
                      If (Me.QueryTableResult.QueryMeasures.Count <= 0) Then Exit Select

                      ' With measures on rows, each series spans one row per measure plus the
                      ' fixed rows. For example, lIndex 1 with 2 measures and 1 fixed row gives
                      ' row 3, and AxisCol stays cIndex.
                      AxisRow = lIndex * Me.QueryTableResult.QueryMeasures.Count + Me.QueryTableResult.FixedRowCount

                  End Select

                  OnFullMouseUp(MyChart, AxisRow, AxisCol, e)


              End Select

              ' The popup appears only after a successful data-point hit, and it comes after the
              ' mode handler has run, so that handler can still adjust the menu items.
              Me.PopupMenu.Show(GraphControl.PointToScreen(New Point(e.X, e.Y)))

            End If
          End If

          ' A data-area click that misses every point, or lands outside the tolerance, ends here
          ' with no popup.
          Exit Sub

        Case Else

          Exit Sub

      End Select

    Else
      Exit Sub

    End If

  End Sub

  ''' <summary>
  ''' Empties the drop-downs of the drill-down, drill-up, filter, isolate and push-to-filter menus,
  ''' so they can be refilled without entries left from an earlier build.
  ''' </summary>
  Private Sub ClearAllMenues()

    Me.menuDrillDownCell.DropDownItems.Clear()
    Me.menuDrillDownSet.DropDownItems.Clear()
    Me.menuDrillDownLevel.DropDownItems.Clear()
    Me.menuDrillDownLevelExtended.DropDownItems.Clear()
    Me.menuDrillDownMember.DropDownItems.Clear()
    Me.menuDrillDownMemberExtended.DropDownItems.Clear()

    Me.menuDrillUpCell.DropDownItems.Clear()
    Me.menuDrillUpSet.DropDownItems.Clear()
    Me.menuDrillUpMember.DropDownItems.Clear()

    Me.menuFilter.DropDownItems.Clear()
    Me.menuIsolate.DropDownItems.Clear()
    Me.menuPushToFilter.DropDownItems.Clear()

  End Sub


#End Region


End Class
End Namespace
