' Handles the 2D results chart's menu actions: label rotation, point size, line thickness, chart
' type and menu localization. The label, point and line handlers write the choice into the table
' style store under a named key and copy it onto QueryTableResult and QueryGraph2DAllMember. They
' then call InitialiseChart2d with the grid, and the rotation handlers also turn the existing
' labels directly. Graph-type handlers set the type of chart group 0, record it in mvarGraphType
' and the graph style interface, run SetGraphProperties and raise a GraphType property change.
' Setting SelectedLanguage picks a culture, and ResetLocalization then reloads each menu caption
' from the localized resources.
Option Strict Off
Option Explicit On

Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid

Imports GarroTix.Connectors.MSOlap80.Constants

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsGraph2DSource
  Inherits CubePlayerGraph2DSource

#Region " Handle user events "

#Region " Label rotation events "
    ' -----------------------------------------------------------------------------------------------
    ' OnMenuLabelsAngle270
    ' -----------------------------------------------------------------------------------------------
    Public Overrides Sub OnMenuLabelsAngle_270(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            mvarIQueryGraph2DStyle = Me
            If mvarIQueryGraph2DStyle Is Nothing = False Then

                ' Only labels attached to chart group 0 (AttachMethodData.GroupIndex 0) are
                ' turned; labels with no attach data or on another group keep their rotation. The
                ' three-part test skips the loop when the label collection is missing or empty.
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing = False AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing = False AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count > 0 Then
                    For Each _Label As C1.Win.C1Chart.Label In mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                        If _Label.AttachMethodData Is Nothing = False Then
                            If _Label.AttachMethodData.GroupIndex = 0 Then
                                _Label.Style.Rotation = RotationEnum.Rotate270
                            End If
                        End If
                    Next
                End If

                ' The angle is stored in the table style under Graph_label_rotation along with a
                ' flag, so the choice is kept with the table's settings. The same pair is then
                ' copied onto QueryTableResult and QueryGraph2DAllMember.
                CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Graph_label_rotation", 270)
                CubePlayerResultsTableSource.IQueryTableStyle.SetValue("doWeHaveGraphLabelRotation", True)
                QueryTableResult.doWeHaveLabelsAngle = True
                QueryTableResult.Labels_angle = 270

                QueryGraph2DAllMember.doWeHaveLabelsAngle = True
                QueryGraph2DAllMember.Labels_angle = 270
                ' Called after QueryGraph2DAllMember has received the new angle and flag.
                QueryGraph2DAllMember.InitialiseChart2d(Grid)
            End If

        Catch ex As Exception
            ' A failure anywhere in the steps above is shown to the user in an error box instead
            ' of reaching the menu event's caller.
            MessageBox.Show("Label rotation error" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' -----------------------------------------------------------------------------------------------
    ' OnMenuLabelsAngleReset
    ' -----------------------------------------------------------------------------------------------
    Public Overrides Sub OnMenuLabelsAngle_Reset(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Follows the same steps as the 270 handler, but turns group 0 labels back to Rotate0 and
        ' stores angle 0.
        Try
            mvarIQueryGraph2DStyle = Me

            If mvarIQueryGraph2DStyle Is Nothing = False Then

                If mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing = False AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing = False AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count > 0 Then
                    For Each _Label As C1.Win.C1Chart.Label In mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection
                        If _Label.AttachMethodData Is Nothing = False Then
                            If _Label.AttachMethodData.GroupIndex = 0 Then
                                _Label.Style.Rotation = RotationEnum.Rotate0
                            End If
                        End If
                    Next
                End If

                ' Storing 0 with the flag False records in the table style that no rotation
                ' override is active.
                CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Graph_label_rotation", 0)
                CubePlayerResultsTableSource.IQueryTableStyle.SetValue("doWeHaveGraphLabelRotation", False)

                QueryTableResult.doWeHaveLabelsAngle = False
                QueryTableResult.Labels_angle = 0

                QueryGraph2DAllMember.doWeHaveLabelsAngle = True
                QueryGraph2DAllMember.Labels_angle = 0

                ' The chart is rebuilt from the grid once QueryGraph2DAllMember holds angle 0.
                QueryGraph2DAllMember.InitialiseChart2d(Grid)
            End If

        Catch ex As Exception
            MessageBox.Show("Label rotation error" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
#End Region

#Region " Line size and thickness events "
    ' -----------------------------------------------------------------------------------------------
    ' OnMenuPoint_size
    ' -----------------------------------------------------------------------------------------------
    Public Overrides Sub OnMenuPoint_size(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Dialog_Size serves both the point size and line thickness menus. The first constructor
        ' argument differs between them. DoWeLineThickness and FrozenColumns carry the current
        ' flag and value into the dialog, and FrozenColumns returns the chosen value.
        Dim dlgSize As Dialog_Size
        Dim DoWeApply As Boolean
        Dim PointSize As Integer
        Dim ResetSize As Boolean
        Try
            mvarIQueryGraph2DStyle = Me
            If mvarIQueryGraph2DStyle Is Nothing = False Then
                dlgSize = New Dialog_Size("POINT_SIZE", "")
                dlgSize.DoWeLineThickness = QueryTableResult.doWeHavePointSize
                dlgSize.FrozenColumns = QueryTableResult.PointSize
                dlgSize.ImageList16 = ImageList16
                dlgSize.ImageList16Olap = ImageList16Olap

                dlgSize.SetButtonIcons()
                dlgSize.ShowDialog()
                ' These defaults cover the cancel path. When DialogOk is not True, DoWeApply stays
                ' False and the method exits after the dialog is released, leaving every stored
                ' value untouched.
                DoWeApply = False
                ResetSize = False
                PointSize = 1
                If dlgSize.DialogOk = True Then
                    DoWeApply = True
                    PointSize = dlgSize.FrozenColumns
                    ResetSize = dlgSize.ResetToDefault 'If OK and reset button is placed - remove default settings (properties)
                End If
                ' The dialog is closed and disposed before the cancel check, so it is released
                ' whether or not the user confirmed.
                dlgSize.Close()
                dlgSize.Dispose()
                dlgSize = Nothing
                If DoWeApply = False Then Exit Sub
                ' The size is stored even when reset is chosen; reset only clears the flag.
                ' Example: picking 4 and pressing OK stores Graph_point_size 4 with
                ' doWeHavePointSize True. Pressing OK with reset chosen stores the dialog's value
                ' with the flag False.
                CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Graph_point_size", PointSize)
                CubePlayerResultsTableSource.IQueryTableStyle.SetValue("doWeHavePointSize", Not ResetSize)
                QueryTableResult.doWeHavePointSize = Not ResetSize
                QueryTableResult.PointSize = PointSize

                QueryGraph2DAllMember.doWeHavePointSize = Not ResetSize
                QueryGraph2DAllMember.PointSize = PointSize
                ' QueryGraph2DAllMember gets the same flag and size as QueryTableResult before the
                ' chart is rebuilt from the grid.
                QueryGraph2DAllMember.InitialiseChart2d(Grid)

            End If

        Catch ex As Exception
            MessageBox.Show("Set point size" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' -----------------------------------------------------------------------------------------------
    ' OnMenuLabels_line_thickness
    ' -----------------------------------------------------------------------------------------------
    Public Overrides Sub OnMenuLabelsLine_thickness(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Follows the same flow as OnMenuPoint_size, but reads and writes the line thickness
        ' values and the Graph_line_thickness key.
        Dim dlgSize As Dialog_Size
        Dim DoWeApply As Boolean
        Dim LineSize As Integer
        Dim ResetSize As Boolean
        Try
            mvarIQueryGraph2DStyle = Me
            If mvarIQueryGraph2DStyle Is Nothing = False Then
                dlgSize = New Dialog_Size("LINE_THICKNESS", "")
                dlgSize.DoWeLineThickness = QueryTableResult.doWeHaveLineThickness
                dlgSize.FrozenColumns = QueryTableResult.LineThickness
                dlgSize.ImageList16 = ImageList16
                dlgSize.ImageList16Olap = ImageList16Olap

                dlgSize.SetButtonIcons()
                dlgSize.ShowDialog()
                DoWeApply = False
                ResetSize = False
                LineSize = 1

                If dlgSize.DialogOk = True Then
                    DoWeApply = True
                    LineSize = dlgSize.FrozenColumns
                    ResetSize = dlgSize.ResetToDefault 'If OK and reset button is placed - remove default settings (properties)
                End If
                dlgSize.Close()
                dlgSize.Dispose()
                dlgSize = Nothing
                If DoWeApply = False Then Exit Sub
                ' On OK the chosen thickness goes to the table style, QueryTableResult and
                ' QueryGraph2DAllMember. A reset clears the flag in all three but still stores the
                ' thickness.
                CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Graph_line_thickness", LineSize)
                CubePlayerResultsTableSource.IQueryTableStyle.SetValue("doWeHaveLineThickness", Not ResetSize)

                QueryTableResult.doWeHaveLineThickness = Not ResetSize
                QueryTableResult.LineThickness = LineSize

                QueryGraph2DAllMember.doWeHaveLineThickness = Not ResetSize
                QueryGraph2DAllMember.LineThickness = LineSize
                QueryGraph2DAllMember.InitialiseChart2d(Grid)
            End If

        Catch ex As Exception
            ' Errors from the dialog or the chart rebuild are reported in a message box and not
            ' rethrown.
            MessageBox.Show("Label thickness" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
#End Region

#End Region

#Region " Hide and show unused controls "
    ' -----------------------------------------------------------------------------------------------
    ' ClearScatterGraph
    ' -----------------------------------------------------------------------------------------------
    Private Sub ClearScatterGraph()

    End Sub
#End Region

#Region " Set graph type "

#Region " Overriden menu results 2D graph "
    ' -----------------------------------------------------------------------------------------------
    ' OnMenuGraphType_Line
    ' -----------------------------------------------------------------------------------------------
    Public Overrides Sub OnMenuGraphTypeLine(ByVal sender As Object, ByVal e As System.EventArgs)

        ' The 3D view is reset only when switching from another type, so choosing Line again keeps
        ' the user's depth, elevation and rotation. The fields are reset only when
        ' mvarIQueryGraphStyle exists. Errors in this block are ignored, so the type change still
        ' goes ahead.
        If mvarGraphType <> C1.Win.C1Chart.Chart2DTypeEnum.XYPlot Then
            Try
                If mvarIQueryGraphStyle Is Nothing = False Then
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
        ' This step is outside the Try, so a failure setting the type of chart group 0 propagates
        ' to the caller.
        GraphControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
        mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot

        If mvarIQueryGraphStyle Is Nothing = False Then
            mvarIQueryGraphStyle.QueryGraph2DType = mvarGraphType
        End If

        ' By this point the type is recorded in both mvarGraphType and the style interface, so
        ' SetGraphProperties runs with the new type. Listeners are told last through
        ' OnPropertyChanged with GraphType.
        ClearScatterGraph()
        SetGraphProperties()


        OnPropertyChanged(PropertyEnum.GraphType, Nothing)

    End Sub

    ' -----------------------------------------------------------------------------------------------
    ' OnMenuGraphType_pie
    ' -----------------------------------------------------------------------------------------------
    Public Overrides Sub OnMenuGraphTypePie(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Coming from another type, Pie resets elevation to 75 instead of 10, while depth and
        ' rotation still go to 10.
        If mvarGraphType <> C1.Win.C1Chart.Chart2DTypeEnum.Pie Then
            Try
                If mvarIQueryGraphStyle Is Nothing = False Then
                    mvarShow3DDepth = 10
                    mvarShow3DElevation = 75
                    mvarShow3DRotation = 10
                    mvarIQueryGraphStyle.Show3DDepth = mvarShow3DDepth
                    mvarIQueryGraphStyle.Show3DElevation = mvarShow3DElevation
                    mvarIQueryGraphStyle.Show3DRotation = mvarShow3DRotation
                End If

            Catch ex As Exception
            End Try
        End If
        GraphControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Pie


        ' When group 1 exists, it gets the same Stacked setting as group 0. Example: after Stacked
        ' bar has set group 0 Stacked True, choosing Pie stacks group 1 too; if group 0 is not
        ' stacked, group 1 is unstacked.
        If GraphControl.ChartGroups(0).Stacked = True AndAlso GraphControl.ChartGroups(1) Is Nothing = False Then
            GraphControl.ChartGroups(1).Stacked = True
        Else
            If GraphControl.ChartGroups(0).Stacked = False AndAlso GraphControl.ChartGroups(1) Is Nothing = False Then
                GraphControl.ChartGroups(1).Stacked = False
            End If
        End If


        mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Pie

        If mvarIQueryGraphStyle Is Nothing = False Then
            mvarIQueryGraphStyle.QueryGraph2DType = mvarGraphType
        End If

        ClearScatterGraph()
        SetGraphProperties()


        OnPropertyChanged(PropertyEnum.GraphType, Nothing)

        ' Only the pie handler calls PrepareGraph3D, and it does so after the GraphType
        ' notification.
        PrepareGraph3D()

    End Sub

    ' -----------------------------------------------------------------------------------------------
    ' OnMenuGraphType_stackedbar
    ' -----------------------------------------------------------------------------------------------
    Public Overrides Sub OnMenuGraphTypeStackedbar(ByVal sender As Object, ByVal e As System.EventArgs)

        ' The test compares against Bar, so switching from any chart already of type Bar keeps the
        ' current 3D view.
        If mvarGraphType <> C1.Win.C1Chart.Chart2DTypeEnum.Bar Then
            Try
                If mvarIQueryGraphStyle Is Nothing = False Then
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
        ' Stacked bar is a Bar chart with Stacked turned on. The flag is also kept in
        ' mvarShowStacked and passed to the style interface, so it is recorded alongside the type.
        GraphControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Bar
        GraphControl.ChartGroups(0).Stacked = True
        mvarShowStacked = True

        mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Bar

        If mvarIQueryGraphStyle Is Nothing = False Then
            mvarIQueryGraphStyle.QueryGraph2DType = mvarGraphType
            mvarIQueryGraphStyle.ShowStacked = mvarShowStacked
        End If

        ClearScatterGraph()
        SetGraphProperties()


        OnPropertyChanged(PropertyEnum.GraphType, Nothing)

    End Sub


    ' -----------------------------------------------------------------------------------------------
    ' OnMenuGraphType_polar
    ' -----------------------------------------------------------------------------------------------
    Public Overrides Sub OnMenuGraphTypeStackedPolar(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Switching to Polar from another type resets depth, elevation and rotation to 10 in both
        ' the fields and the style interface.
        If mvarGraphType <> C1.Win.C1Chart.Chart2DTypeEnum.Polar Then
            Try
                If mvarIQueryGraphStyle Is Nothing = False Then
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
        ' The type is applied to chart group 0 and recorded before SetGraphProperties and the
        ' GraphType notification.
        GraphControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Polar
        mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Polar

        If mvarIQueryGraphStyle Is Nothing = False Then
            mvarIQueryGraphStyle.QueryGraph2DType = mvarGraphType
        End If

        ClearScatterGraph()
        SetGraphProperties()


        OnPropertyChanged(PropertyEnum.GraphType, Nothing)

    End Sub


    ' -----------------------------------------------------------------------------------------------
    ' OnMenuGraphType_radar
    ' -----------------------------------------------------------------------------------------------
    Public Overrides Sub OnMenuGraphTypeStackedRadar(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Switching to Radar from another type resets depth, elevation and rotation to 10;
        ' reselecting Radar leaves them as they are.
        If mvarGraphType <> C1.Win.C1Chart.Chart2DTypeEnum.Radar Then
            Try
                If mvarIQueryGraphStyle Is Nothing = False Then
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
        ' The type is applied to chart group 0 and recorded before SetGraphProperties and the
        ' GraphType notification.
        GraphControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Radar
        mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Radar

        If mvarIQueryGraphStyle Is Nothing = False Then
            mvarIQueryGraphStyle.QueryGraph2DType = mvarGraphType
        End If

        ClearScatterGraph()
        SetGraphProperties()

        OnPropertyChanged(PropertyEnum.GraphType, Nothing)

    End Sub


#End Region

#Region " Overriden menu results scatter graph "
    ''' <summary>
    ''' The bubble, candle, high-low, high-low-open-close and Gantt handlers switch the type without
    ''' the 3D view reset the other handlers perform. Each one sets the type on group 0, records it,
    ''' runs SetGraphProperties and then raises GraphType.
    ''' </summary>
    Public Overrides Sub OnMenuGraphTypeBubble(ByVal sender As Object, ByVal e As System.EventArgs)

        GraphControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Bubble
        mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Bubble

        If mvarIQueryGraphStyle Is Nothing = False Then
            mvarIQueryGraphStyle.QueryGraph2DType = mvarGraphType
        End If

        ClearScatterGraph()
        SetGraphProperties()

        OnPropertyChanged(PropertyEnum.GraphType, Nothing)


    End Sub


    ' -----------------------------------------------------------------------------------------------
    ' OnMenuGraphType_candle
    ' -----------------------------------------------------------------------------------------------
    Public Overrides Sub OnMenuGraphTypeCandle(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Same sequence as the bubble handler, with the Candle type.
        GraphControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Candle
        mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Candle

        If mvarIQueryGraphStyle Is Nothing = False Then
            mvarIQueryGraphStyle.QueryGraph2DType = mvarGraphType
        End If

        ClearScatterGraph()
        SetGraphProperties()


        OnPropertyChanged(PropertyEnum.GraphType, Nothing)

    End Sub


    ' -----------------------------------------------------------------------------------------------
    ' OnMenuGraphType_HiLo
    ' -----------------------------------------------------------------------------------------------
    Public Overrides Sub OnMenuGraphTypeHiLo(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Same sequence as the bubble handler, with the HiLo type.
        GraphControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.HiLo
        mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.HiLo

        If mvarIQueryGraphStyle Is Nothing = False Then
            mvarIQueryGraphStyle.QueryGraph2DType = mvarGraphType
        End If

        ClearScatterGraph()
        SetGraphProperties()


        OnPropertyChanged(PropertyEnum.GraphType, Nothing)

    End Sub


    ' -----------------------------------------------------------------------------------------------
    ' OnMenuGraphType_hiLoOpenClose
    ' -----------------------------------------------------------------------------------------------
    Public Overrides Sub OnMenuGraphTypeHiLoOpenClose(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Same sequence as the bubble handler, with the HiLoOpenClose type.
        GraphControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.HiLoOpenClose
        mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.HiLoOpenClose

        If mvarIQueryGraphStyle Is Nothing = False Then
            mvarIQueryGraphStyle.QueryGraph2DType = mvarGraphType
        End If

        ClearScatterGraph()
        SetGraphProperties()


        OnPropertyChanged(PropertyEnum.GraphType, Nothing)

    End Sub

    ' -----------------------------------------------------------------------------------------------
    ' OnMenuGraphTypeGant
    ' -----------------------------------------------------------------------------------------------
    Public Overrides Sub OnMenuGraphTypeGant(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Same sequence as the bubble handler, with the Gantt type.
        GraphControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Gantt
        mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Gantt

        If mvarIQueryGraphStyle Is Nothing = False Then
            mvarIQueryGraphStyle.QueryGraph2DType = mvarGraphType
        End If

        ClearScatterGraph()
        SetGraphProperties()

        OnPropertyChanged(PropertyEnum.GraphType, Nothing)

    End Sub

#End Region

#End Region

#Region "Multi language support"
    ''' <summary>
    ''' Reloads each menu caption from the CubePlayerLocalization resources using mvarCulture.
    ''' SelectedLanguage calls it after choosing a culture.
    ''' </summary>
    Public Overrides Sub ResetLocalization()
        ' Errors are swallowed. If one lookup fails, the captions after it keep their previous
        ' text and the rest of the menu stays untranslated.
        Try
            ' When no culture has been chosen yet, the current culture read first is replaced at
            ' once by the culture built on the next line, so this fallback does not depend on the
            ' thread's culture.
            If mvarCulture Is Nothing = True Then
                mvarCulture = Globalization.CultureInfo.CurrentCulture
                mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("") ' reverting back to EN language
            End If
            ' The resource culture must be set before the captions are read, because each resource
            ' property lookup uses it.
            My.Resources.CubePlayerLocalization.Culture = mvarCulture

            Me.menuInternalDrillDownMember.Text = My.Resources.CubePlayerLocalization.MENU_INTERNAL_DRILL_DOWN_MEMBER
            Me.menuInternalDrillDownLevel.Text = My.Resources.CubePlayerLocalization.MENU_INTERNAL_DRILL_DOWN_LEVEL
            Me.menuInternalDrillDownSet.Text = My.Resources.CubePlayerLocalization.MENU_INTERNAL_DRILL_DOWN_SET
            Me.menuInternalDrillUpMember.Text = My.Resources.CubePlayerLocalization.MENU_INTERNAL_DRILL_UP_MEMBER
            Me.menuInternalDrillUpSet.Text = My.Resources.CubePlayerLocalization.MENU_INTERNAL_DRILL_UP_SET

            Me.menuDrillDownCell.Text = My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_CELL
            Me.menuDrillDownSet.Text = My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_SET
            Me.menuDrillDownLevel.Text = My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_LEVEL
            Me.menuDrillDownLevelExtended.Text = My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_LEVEL_EXTENDED
            Me.menuDrillDownMember.Text = My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MEMBER
            Me.menuDrillDownMemberExtended.Text = My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MEMBER_EXTENDED
            Me.menuDrillUpCell.Text = My.Resources.CubePlayerLocalization.MENU_DRILL_UP_CELL
            Me.menuDrillUpSet.Text = My.Resources.CubePlayerLocalization.MENU_DRILL_UP_SET
            Me.menuDrillUpMember.Text = My.Resources.CubePlayerLocalization.MENU_DRILL_UP_MEMBER

            ' Only the captions listed here are localized; other menu items keep the text they
            ' already have.
            Me.menuFilter.Text = My.Resources.CubePlayerLocalization.MENU_FILTER


            Me.menuAddRemoveMembers.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_ADD_REMOVE_OBJECTS
            Me.menuAddDimension.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_ADD_CUBE_DIMENSIONS

            ' The graph type menu captions cover bar, stacked bar, pie, line, polar and radar. The
            ' scatter-style types handled above get no caption here.
            Me.menuGraphType.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_2D_TYPE
            Me.menuSelectedMeasure.Text = My.Resources.CubePlayerLocalization.MENU_SELECTED_MEASURE
            Me.menuGraphTypeBar.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_TYPE_BAR
            Me.menuGraphTypeStackedbar.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_TYPE_STACKED_BAR
            Me.menuGraphTypePie.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_TYPE_PIE
            Me.menuGraphTypeLine.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_TYPE_LINE
            Me.menuGraphTypePolar.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_TYPE_POLAR
            Me.menuGraphTypeRadar.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_TYPE_RADAR

        Catch ex As Exception
        End Try
    End Sub
    ' -----------------------------------------------------------------------------------
    ' Property Selected language
    ' -----------------------------------------------------------------------------------
    Public Overrides Property SelectedLanguage() As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum
        Get
            Return Me.mvarSelectedLanguage
        End Get
        Set(value As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum)
            ' Work happens only when the value changes, so setting the same language again does
            ' not reload the captions.
            If mvarSelectedLanguage <> value Then
                mvarSelectedLanguage = value
                ' Makes sure mvarCulture is set even for a language with no case below. Example:
                ' if mvarCulture was Nothing and the value matches no case, the current culture is
                ' kept, and ResetLocalization uses it instead of its own fallback.
                If mvarCulture Is Nothing Then mvarCulture = Globalization.CultureInfo.CurrentCulture
                ' Each known language maps to a specific culture name. A language with no case
                ' here keeps whatever culture was already in mvarCulture.
                Select Case mvarSelectedLanguage
                    Case LanguageEnum.En
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
                    Case LanguageEnum.Hr
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case LanguageEnum.Fr
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                    Case LanguageEnum.De
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                    Case LanguageEnum.Es
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                End Select
                ' Runs only after mvarCulture has been chosen, so ResetLocalization assigns that
                ' culture to the resources before reading the captions.
                ResetLocalization()
            End If
        End Set
    End Property
#End Region


End Class
End Namespace
