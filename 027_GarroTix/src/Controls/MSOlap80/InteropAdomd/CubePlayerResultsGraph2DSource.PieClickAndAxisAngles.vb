' Handles the 2D chart's interactive commands: a left click on a pie slice pulls it out or pushes
' it back, and tagged ToolStripMenuItem clicks change the axis scrollbars, annotation rotation,
' the first visual-effects style, the Y-axis start and the three Y reference lines. The menu
' handlers first point mvarIQueryGraph2DStyle at this instance and read the live chart through it.
' Each command keeps its result in up to three places: the persisted IQueryTableStyle values, the
' QueryTableResult fields, and either CPGraph2DSetting or QueryGraph2DAllMember. Y-start and
' reference-line changes take effect only when QueryGraph2DAllMember.InitialiseChart2d(Grid)
' rebuilds the chart at the end of each path.
#Region "Imports"
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win
Imports C1.Win.C1FlexGrid
Imports GarroTix.CP3.Expressions
#End Region

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsGraph2DSource
    Inherits CubePlayerGraph2DSource

#Region "OnGraphControl... EVENTS"
    ''' <summary>
    ''' Mouse-up handler for pie charts: toggles the pull-out offset of the slice under the cursor;
    ''' all other charts, buttons and legend clicks leave the chart unchanged.
    ''' </summary>
    Protected Overridable Sub OnGraphControlPieMoueUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Try
            Dim Chart2d As C1Chart.C1Chart
            Chart2d = DirectCast(sender, C1Chart.C1Chart)

            ' Only the left button acts; right-clicks and other buttons fall straight through to
            ' the end of the handler.
            If e.Button.Equals(System.Windows.Forms.MouseButtons.Left) Then

                'Only for pies: move the pie slices
                If Not Chart2d.ChartGroups(0).ChartType = C1Chart.Chart2DTypeEnum.Pie Then
                    Exit Sub
                End If

                Dim Koji As C1Chart.ChartRegionEnum
                ' Clicks in the legend region end the handler here, before any series lookup.
                Koji = Chart2d.ChartRegionFromCoord(e.X, e.Y)
                Select Case Koji
                    Case C1Chart.ChartRegionEnum.Legend
                        Exit Sub
                End Select

                Dim cg As C1Chart.ChartGroup
                ' The index outputs start at -1 so a failed lookup cannot leave a value that
                ' passes the W = 0, Y >= 0, Z >= 0 test below.
                Dim X As Integer, Y As Integer, Z As Integer, W As Integer, kojiIndex As Integer
                Dim lcs As C1Chart.ChartDataSeries
                X = -1
                Y = -1
                Z = -1
                W = -1
                cg = Chart2d.ChartGroups(0)
                lcs = Nothing
                Dim dOk As Boolean
                Dim chartRegion As C1Chart.ChartRegionEnum = Chart2d.ChartRegionFromCoord(e.X, e.Y)
                'Pie slices can be pulled out (offset)
                If chartRegion.Equals(C1Chart.ChartRegionEnum.Legend) Then
                    dOk = Chart2d.Legend.SeriesFromCoord(e.X, e.Y, X, Y)
                    If dOk Then
                        lcs = cg.ChartData.SeriesList(Y)
                        If (lcs.Display = C1Chart.SeriesDisplayEnum.Show) Then lcs.Display = C1Chart.SeriesDisplayEnum.Hide Else lcs.Display = C1Chart.SeriesDisplayEnum.Show
                    End If
                Else
                    ' With YCoord focus, CoordToDataIndex fills Y with the series index, Z with
                    ' the point index and W with the distance from the click to that point; it
                    ' returns True when a point was found.
                    dOk = cg.CoordToDataIndex(e.X, e.Y, C1Chart.CoordinateFocusEnum.YCoord, Y, Z, W)
                    If dOk Then
                        ' W = 0 means the click landed on the slice itself, not just near it, and
                        ' the non-negative indices confirm a real series and point were resolved.
                        If W = 0 AndAlso Y >= 0 AndAlso Z >= 0 Then
                            'WE HAVE A SINGLE DATAPOINT FOR DATASERIES (V17 change)
                            lcs = cg.ChartData.SeriesList(Y)

                            ' Offset works as a two-state toggle: a slice at 0 moves out to 40,
                            ' and a slice at any non-zero offset, for example 40 or 15, goes back
                            ' to 0.
                            kojiIndex = lcs.Offset
                            If kojiIndex = 0 Then
                                kojiIndex = 40
                            Else
                                kojiIndex = 0
                            End If
                            lcs.Offset = kojiIndex
                        End If
                    End If
                End If
            End If
        Catch ExL As Exception
            ' Any exception ends the handler with the chart as it was, for example when sender is
            ' not a C1Chart and DirectCast throws, or when the chart has no chart groups.
            Exit Sub
        End Try
    End Sub
#End Region

#Region "OnAxisTextAngle OnAxisYTextAngle orientation of the axis annotation"
    ''' <summary>
    ''' Menu handler for the X axis: a tag beginning with "SB" switches the X scrollbar, and any
    ''' other string tag is read as an annotation rotation.
    ''' </summary>
    Private Sub OnAxisTextAngle(ByVal sender As Object, ByVal e As EventArgs)
        Dim commandTag As String = ""
        Dim iAnnotationRotation As Integer
        ' The handler reads the chart through mvarIQueryGraph2DStyle, so it is pointed at this
        ' instance before any access.
        mvarIQueryGraph2DStyle = Me
        ' Comparison binds tighter than Not, so this reads as Not ((sender Is Nothing) = True) and
        ' continues only for a non-null sender.
        If Not sender Is Nothing = True Then
            ' The exact-type test accepts only ToolStripMenuItem itself; a sender of a derived
            ' menu item type is ignored.
            If sender.GetType Is GetType(ToolStripMenuItem) Then
                Dim tsmi As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
                If tsmi Is Nothing = False AndAlso tsmi.Tag Is Nothing = False Then
                    ' Only string tags carry commands; a tag of any other type ends the handler
                    ' without change.
                    If tsmi.Tag.GetType Is GetType(String) Then
                        commandTag = CType(tsmi.Tag, String)
                        If commandTag.StartsWith("SB") = True Then
                            ' "SB_OFF" hides the scrollbar and every other tag starting with "SB"
                            ' shows it.
                            If commandTag = "SB_OFF" Then
                                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ScrollBar.Visible = False
                            Else
                                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ScrollBar.Visible = True
                            End If

                            ' The stored setting is copied from the chart's actual scrollbar
                            ' state, and only when the X-axis setting object exists.
                            If CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX Is Nothing = False Then CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX.Scrollbar = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ScrollBar.Visible

                        Else
                            iAnnotationRotation = 0
                            Try
                                ' A non-numeric tag makes the conversion throw, and the catch
                                ' falls back to a rotation of 0, i.e. horizontal text.
                                iAnnotationRotation = CType(commandTag, Integer)
                            Catch ex As Exception
                                'DO NOTHING
                                iAnnotationRotation = 0
                            End Try
                            Try
                                ' If the chart rejects the value, the exception is swallowed and
                                ' the previous rotation stays on the axis.
                                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.AnnotationRotation = iAnnotationRotation
                            Catch ex As Exception
                                'DO NOTHING
                            End Try

                            ' The saved rotation is read back from the axis, not taken from the
                            ' parsed tag, so after a rejected value the setting still matches what
                            ' the chart shows.
                            If CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX Is Nothing = False Then CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX.AnnotationRotation = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.AnnotationRotation

                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Menu handler for the Y axis; the tag prefixes are tested in a fixed order (SB, VS,
    ''' Y_MIN_START, Y_REFRENCE_VALUE, then a number), so a command tag is never mistaken for a
    ''' rotation.
    ''' </summary>
    Private Sub OnAxisYTextAngle(ByVal sender As Object, ByVal e As EventArgs)
        Dim commandTag As String = ""
        Dim iAnnotationRotation As Integer
        mvarIQueryGraph2DStyle = Me
        If Not sender Is Nothing = True Then
            If sender.GetType Is GetType(ToolStripMenuItem) Then
                Dim tsmi As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
                If tsmi Is Nothing = False AndAlso tsmi.Tag Is Nothing = False Then
                    If tsmi.Tag.GetType Is GetType(String) Then
                        commandTag = CType(tsmi.Tag, String)
                        If commandTag.StartsWith("SB") = True Then
                            ' "SB_OFF" hides the Y scrollbar and every other "SB" tag shows it;
                            ' the result is mirrored as on the X axis.
                            If commandTag = "SB_OFF" Then
                                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ScrollBar.Visible = False
                            Else
                                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ScrollBar.Visible = True
                            End If

                            ' The Y-axis setting object is updated only when it exists, using the
                            ' scrollbar state now on the chart.
                            If CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY Is Nothing = False Then CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY.Scrollbar = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ScrollBar.Visible

                        Else
                            If commandTag.StartsWith("VS") = True Then
                                ' "VSON" enables the first visual-effects style and every other
                                ' "VS" tag disables it; unlike the scrollbar, this choice is not
                                ' written to any setting here.
                                If commandTag = "VSON" Then
                                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled = True
                                Else
                                    mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled = False
                                End If
                            Else
                                If commandTag.StartsWith("Y_MIN_START") = True Then

                                    'SETUP Y AXIS SCALING 
                                    Dim iYStart As Double
                                    ' The axis's current minimum seeds the dialog, so the user
                                    ' starts from the value the chart is showing now.
                                    iYStart = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Min
                                    Dim iReferenceValue As Double = 0
                                    Dim dialog As New Dialog_Graph_Y_Start("", "")

                                    dialog.FrozenColumns = iYStart
                                    ' The dialog is told whether a custom Y start is already in
                                    ' force, which it uses through DoWeHaveFrozenColumns.
                                    If QueryTableResult.DoWeHaveY_StartFor_Graph = True Then
                                        dialog.DoWeHaveFrozenColumns = True ' SET START FOR MINIMUM ALREADY
                                    Else
                                        dialog.DoWeHaveFrozenColumns = False 'DON'T HAVE START MIN FOR GRAPH
                                    End If
                                    dialog.ImageList16 = ImageList16
                                    dialog.ImageList16Olap = ImageList16Olap
                                    dialog.SetButtonIcons()
                                    ' ShowDialog blocks until the user closes the dialog; the
                                    ' results are read from it before it is closed and disposed.
                                    dialog.ShowDialog()
                                    Dim dOk As Boolean = False
                                    Dim doResetToDefault As Boolean = False
                                    ' Only a confirmed dialog yields a value; DialogOk False
                                    ' leaves dOk False and the handler exits below with nothing
                                    ' changed.
                                    If dialog.DialogOk = True Then
                                        dOk = True
                                        iReferenceValue = dialog.FrozenColumns
                                        doResetToDefault = dialog.ResetToDefault
                                    End If
                                    dialog.Close()
                                    dialog.Dispose()
                                    dialog = Nothing
                                    ' Cancelling ends here, before any stored value is written.
                                    If dOk = False Then Exit Sub

                                    ' Both branches store the entered value; reset only marks the
                                    ' start as not in force. For example, entering 50 with reset
                                    ' stores 50 with the flag False, so the chart falls back to
                                    ' its default scaling while 50 is kept for next time.
                                    If doResetToDefault = True Then
                                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHaveY_StartFor_Graph", False)
                                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Y_Start_For_Graph", iReferenceValue)
                                        QueryTableResult.DoWeHaveY_StartFor_Graph = False
                                        QueryTableResult.Y_Start_For_Graph = iReferenceValue
                                        ' The chart is rebuilt from Grid so the new Y start, or
                                        ' the default scaling, takes effect.
                                        QueryGraph2DAllMember.InitialiseChart2d(Grid)
                                    Else
                                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHaveY_StartFor_Graph", True)
                                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Y_Start_For_Graph", iReferenceValue)
                                        ' The flag is set both in the persisted style and in
                                        ' QueryTableResult, so the current chart and a later
                                        ' reload agree.
                                        QueryTableResult.DoWeHaveY_StartFor_Graph = True 'RED REFERENCE VALUE -  NOT DEFAULT AUTO 10% SCALING 
                                        QueryTableResult.Y_Start_For_Graph = iReferenceValue
                                        QueryGraph2DAllMember.InitialiseChart2d(Grid)
                                    End If
                                Else


                                    ' The prefix is matched exactly as written, so only tags
                                    ' spelled "Y_REFRENCE_VALUE..." reach this branch.
                                    If commandTag.StartsWith("Y_REFRENCE_VALUE") = True Then 'OBSOLETE
                                        'SETUP Y AXIS SCALING 
                                        Dim iReferenceValue As Double
                                        ' Follows the same flow as Y_MIN_START: the current axis
                                        ' minimum seeds the dialog, and the confirmed value, held
                                        ' in iReferenceValue_Mid_High, is written to the same
                                        ' Y_Start keys.
                                        iReferenceValue = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Min
                                        Dim iReferenceValue_Mid_High As Double = 0
                                        Dim dialog As New Dialog_Graph_Y_Start("", "")

                                        dialog.FrozenColumns = iReferenceValue
                                        If QueryTableResult.DoWeHaveY_StartFor_Graph = True Then
                                            dialog.DoWeHaveFrozenColumns = True
                                        Else
                                            dialog.DoWeHaveFrozenColumns = False
                                        End If
                                        dialog.ImageList16 = ImageList16
                                        dialog.ImageList16Olap = ImageList16Olap
                                        dialog.SetButtonIcons()
                                        dialog.ShowDialog()
                                        Dim dOk As Boolean = False
                                        Dim doResetToDefault As Boolean = False
                                        If dialog.DialogOk = True Then
                                            dOk = True
                                            iReferenceValue_Mid_High = dialog.FrozenColumns
                                            doResetToDefault = dialog.ResetToDefault
                                        End If
                                        dialog.Close()
                                        dialog.Dispose()
                                        dialog = Nothing
                                        ' A cancelled dialog leaves every setting unchanged.
                                        If dOk = False Then Exit Sub

                                        If doResetToDefault = True Then
                                            CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHaveY_StartFor_Graph", False)
                                            CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Y_Start_For_Graph", iReferenceValue_Mid_High)
                                            QueryTableResult.DoWeHaveY_StartFor_Graph = False
                                            QueryTableResult.Y_Start_For_Graph = iReferenceValue_Mid_High
                                            QueryGraph2DAllMember.InitialiseChart2d(Grid)
                                        Else
                                            CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHaveY_StartFor_Graph", True)
                                            CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Y_Start_For_Graph", iReferenceValue_Mid_High)
                                            QueryTableResult.DoWeHaveY_StartFor_Graph = True
                                            QueryTableResult.Y_Start_For_Graph = iReferenceValue_Mid_High
                                            QueryGraph2DAllMember.InitialiseChart2d(Grid)
                                        End If
                                    Else
                                        iAnnotationRotation = 0
                                        Try
                                            ' Any tag not matched above is read as a rotation
                                            ' angle; a non-numeric tag gives 0.
                                            iAnnotationRotation = CType(commandTag, Integer)
                                        Catch ex As Exception
                                            'DO NOTHING
                                            iAnnotationRotation = 0
                                        End Try
                                        Try
                                            ' A value the chart rejects is swallowed, leaving the
                                            ' previous Y rotation in place.
                                            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.AnnotationRotation = iAnnotationRotation
                                        Catch ex As Exception
                                            'DO NOTHING
                                        End Try

                                        ' As on the X axis, the saved Y rotation is taken back
                                        ' from the chart so the setting reflects what is shown.
                                        If CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY Is Nothing = False Then CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY.AnnotationRotation = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.AnnotationRotation

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Menu handler for the three Y reference lines, low, mid and high; mid has two values, a low
    ''' and a high bound. Each line has an on/off flag and value(s) kept in IQueryTableStyle,
    ''' QueryTableResult and QueryGraph2DAllMember, and the three copies are always written together
    ''' before the chart is rebuilt.
    ''' </summary>
    Private Sub OnAxisYReferenceLine(ByVal sender As Object, ByVal e As EventArgs)

        Dim commandTag As String = ""
        Dim iReferenceValue As Double = 0
        ' Set before any chart access, as in the axis handlers.
        mvarIQueryGraph2DStyle = Me
        If Not sender Is Nothing = True Then
            If sender.GetType Is GetType(ToolStripMenuItem) Then
                Dim tsmi As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
                If tsmi Is Nothing = False AndAlso tsmi.Tag Is Nothing = False Then
                    If tsmi.Tag.GetType Is GetType(String) Then
                        commandTag = CType(tsmi.Tag, String)
                        'Y_REFERENCE_LINE_CLEAR
                        'Y_REFERENCE_LINE_LOW          
                        'Y_REFERENCE_LINE_MID          
                        'Y_REFERENCE_LINE_HIGH
                        If commandTag = "Y_REFERENCE_LINE_CLEAR" Then
                            CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHave_Reference_Line_Graph_Low", False)
                            ' iReferenceValue is still 0 at this point, so the persisted values
                            ' become 0 alongside the fields zeroed below.
                            CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Reference_Line_Graph_Value_Low", iReferenceValue)
                            QueryTableResult.DoWeHave_Reference_Line_Graph_Low = False
                            QueryTableResult.Reference_Line_Graph_Value_Low = 0
                            QueryGraph2DAllMember.ReferentnaLinijaVrijednost_Low = 0
                            ' The drawing flag is copied from QueryTableResult, so the chart
                            ' member and the result cannot disagree.
                            QueryGraph2DAllMember.IsReferentnaLinija_Low = QueryTableResult.DoWeHave_Reference_Line_Graph_Low

                            CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHave_Reference_Line_Graph_Mid", False)
                            CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Reference_Line_Graph_Value_Mid_Low", iReferenceValue)
                            CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Reference_Line_Graph_Value_Mid_High", iReferenceValue)
                            QueryTableResult.DoWeHave_Reference_Line_Graph_Mid = False
                            QueryTableResult.Reference_Line_Graph_Value_Mid_Low = 0
                            QueryTableResult.Reference_Line_Graph_Value_Mid_High = 0
                            QueryGraph2DAllMember.ReferentnaLinijaVrijednost_Mid_Low = 0
                            QueryGraph2DAllMember.ReferentnaLinijaVrijednost_Mid_High = 0
                            QueryGraph2DAllMember.IsReferentnaLinija_Mid = QueryTableResult.DoWeHave_Reference_Line_Graph_Mid

                            CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHave_Reference_Line_Graph_High", False)
                            CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Reference_Line_Graph_Value_High", iReferenceValue)
                            QueryTableResult.DoWeHave_Reference_Line_Graph_High = False
                            QueryTableResult.Reference_Line_Graph_Value_High = 0
                            QueryGraph2DAllMember.ReferentnaLinijaVrijednost_High = 0
                            QueryGraph2DAllMember.IsReferentnaLinija_High = QueryTableResult.DoWeHave_Reference_Line_Graph_High

                            ' One rebuild after all three lines are cleared, so the chart removes
                            ' them together.
                            QueryGraph2DAllMember.InitialiseChart2d(Grid)

                        Else

                            ' Any other reference-line tag opens the value dialog for the line it
                            ' names.
                            If commandTag.StartsWith("Y_REFERENCE_LINE") = True Then
                                Dim iValueMid_High As Double = 0
                                Dim iValue As Double = 0
                                If commandTag = "Y_REFERENCE_LINE_LOW" Then
                                    ' The stored value for the named line seeds the dialog; a tag
                                    ' not naming low, mid or high leaves iValue at 0.
                                    iValue = CubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of Double)("Reference_Line_Graph_Value_Low")
                                Else
                                    If commandTag = "Y_REFERENCE_LINE_MID" Then
                                        iValue = CubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of Double)("Reference_Line_Graph_Value_Mid_Low")
                                        ' Mid is the only line with a second value, the upper
                                        ' bound, which is passed to the dialog through Mid_High.
                                        iValueMid_High = CubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of Double)("Reference_Line_Graph_Value_Mid_High")
                                    Else
                                        If commandTag = "Y_REFERENCE_LINE_HIGH" Then
                                            iValue = CubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of Double)("Reference_Line_Graph_Value_High")
                                        End If
                                    End If
                                End If
                                'SETUP Y AXIS SCALING 
                                Dim dialog As New Dialog_Graph_Y_Start("", "")

                                dialog.FrozenColumns = iValue
                                ' The full tag is passed to the dialog as MojLevelName, so the
                                ' dialog receives which line is being edited.
                                dialog.MojLevelName = CType(tsmi.Tag, String)
                                If commandTag = "Y_REFERENCE_LINE_LOW" Then
                                    dialog.FrozenColumns = iValue
                                    ' For the reference lines the dialog receives the inverse of
                                    ' the stored on/off flag, whereas the Y-start dialog receives
                                    ' the flag itself.
                                    dialog.DoWeHaveFrozenColumns = Not CubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of Boolean)("DoWeHave_Reference_Line_Graph_Low")
                                Else
                                    If commandTag = "Y_REFERENCE_LINE_MID" Then
                                        dialog.FrozenColumns = iValue
                                        dialog.Mid_High = iValueMid_High
                                        dialog.DoWeHaveFrozenColumns = Not CubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of Boolean)("DoWeHave_Reference_Line_Graph_Mid")
                                    Else
                                        If commandTag = "Y_REFERENCE_LINE_HIGH" Then
                                            dialog.FrozenColumns = iValue
                                            dialog.DoWeHaveFrozenColumns = Not CubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of Boolean)("DoWeHave_Reference_Line_Graph_High")
                                        End If
                                    End If
                                End If

                                dialog.ImageList16 = ImageList16
                                dialog.ImageList16Olap = ImageList16Olap
                                dialog.SetButtonIcons()
                                ' Shown with this control as owner, so the dialog stays in front
                                ' of it while open.
                                dialog.ShowDialog(Me)
                                Dim dOk As Boolean = False
                                Dim doResetToDefault As Boolean = False
                                If dialog.DialogOk = True Then
                                    dOk = True
                                    ' The entered value and mid upper bound are read before the
                                    ' dialog is disposed; for the low and high lines Mid_High
                                    ' comes back but is not stored.
                                    iValue = dialog.FrozenColumns
                                    iValueMid_High = dialog.Mid_High
                                    doResetToDefault = dialog.ResetToDefault
                                End If
                                dialog.Close()
                                dialog.Dispose()
                                dialog = Nothing
                                ' Cancelling leaves every reference-line setting as it was.
                                If dOk = False Then Exit Sub

                                Dim referenceExtend As String = ""
                                If commandTag = "Y_REFERENCE_LINE_LOW" Then
                                    referenceExtend = "_Low"
                                Else
                                    If commandTag = "Y_REFERENCE_LINE_MID" Then
                                        referenceExtend = "_Mid"
                                    Else
                                        If commandTag = "Y_REFERENCE_LINE_HIGH" Then
                                            referenceExtend = "_High"
                                        End If
                                    End If
                                End If
                                ' A confirmed dialog turns the line on unless reset was chosen.
                                ' For example, entering 120 for the high line without reset stores
                                ' flag True and value 120; with reset it stores flag False and
                                ' still keeps 120.
                                Dim qDoWeHave As Boolean = True
                                If doResetToDefault = True Then
                                    qDoWeHave = False
                                End If
                                If commandTag = "Y_REFERENCE_LINE_LOW" Then
                                    ' Low line: flag and value are written to the persisted style
                                    ' first, then to QueryTableResult and the chart member.
                                    CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHave_Reference_Line_Graph_Low", qDoWeHave)
                                    CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Reference_Line_Graph_Value_Low", iValue)
                                    QueryTableResult.DoWeHave_Reference_Line_Graph_Low = qDoWeHave
                                    QueryTableResult.Reference_Line_Graph_Value_Low = iValue
                                    QueryGraph2DAllMember.ReferentnaLinijaVrijednost_Low = iValue
                                    QueryGraph2DAllMember.IsReferentnaLinija_Low = QueryTableResult.DoWeHave_Reference_Line_Graph_Low
                                Else
                                    If commandTag = "Y_REFERENCE_LINE_MID" Then
                                        ' Mid line: both bounds are written with a single shared
                                        ' flag, so the two bounds are always on or off together.
                                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHave_Reference_Line_Graph_Mid", qDoWeHave)
                                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Reference_Line_Graph_Value_Mid_Low", iValue)
                                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Reference_Line_Graph_Value_Mid_High", iValueMid_High)
                                        QueryTableResult.DoWeHave_Reference_Line_Graph_Mid = qDoWeHave
                                        QueryTableResult.Reference_Line_Graph_Value_Mid_Low = iValue
                                        QueryTableResult.Reference_Line_Graph_Value_Mid_High = iValueMid_High
                                        QueryGraph2DAllMember.ReferentnaLinijaVrijednost_Mid_Low = iValue
                                        QueryGraph2DAllMember.ReferentnaLinijaVrijednost_Mid_High = iValueMid_High
                                        QueryGraph2DAllMember.IsReferentnaLinija_Mid = QueryTableResult.DoWeHave_Reference_Line_Graph_Mid
                                    Else
                                        If commandTag = "Y_REFERENCE_LINE_HIGH" Then
                                            ' High line: same three stores as the low line, with
                                            ' its own flag and value.
                                            CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHave_Reference_Line_Graph_High", qDoWeHave)
                                            CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Reference_Line_Graph_Value_High", iValue)
                                            QueryTableResult.DoWeHave_Reference_Line_Graph_High = qDoWeHave
                                            QueryTableResult.Reference_Line_Graph_Value_High = iValue
                                            QueryGraph2DAllMember.ReferentnaLinijaVrijednost_High = iValue
                                            QueryGraph2DAllMember.IsReferentnaLinija_High = QueryTableResult.DoWeHave_Reference_Line_Graph_High
                                        End If
                                    End If
                                End If

                                ' Rebuild the chart from Grid so the changed line is drawn or
                                ' removed; this also runs for an unrecognised line tag, where
                                ' nothing was stored.
                                QueryGraph2DAllMember.InitialiseChart2d(Grid)

                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub
#End Region


End Class
End Namespace
