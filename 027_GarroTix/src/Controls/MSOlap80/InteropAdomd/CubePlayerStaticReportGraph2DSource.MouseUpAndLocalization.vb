' Handles mouse-up on the 2D chart and writes the localized captions of its context menus. A left
' click goes to the pie handler. A right click rebuilds the graph-style submenus, finds the chart
' region under the cursor, and shows either an axis-format popup or a type, style and measure
' popup over a data point. ResetLocalization points the resource lookups at the stored culture and
' sets the menu captions. SelectedLanguage maps a language to a culture and calls
' ResetLocalization when the value changes.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Fonts
Imports C1.Win.C1Chart

Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class CubePlayerStaticReportGraph2DSource
    Inherits CubePlayerStaticReportBaseSource
    Implements QueryContext.IQueryGraph2DStyle

#Region "Context menu & its items"


#End Region

    Private Sub OnGraphControlMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles GraphControl.MouseUp

        ' The comparison is on the exact runtime type, so a control derived from C1Chart also
        ' exits here.
        If Not sender.GetType Is GetType(C1Chart) Then
            Exit Sub
        End If

        ' Only the left and right buttons are handled; any other button falls through and does
        ' nothing.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            OnGraphControlPieMoueUp(sender, e)
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then

            Dim MyControlChart As C1Chart = CType(sender, C1Chart)

            Dim ChartGroupIndex As Integer = 0
            Dim ChartDataIndex As Integer = -1, ChartSeriesIndex As Integer = -1, ChartSeriesSetIndex As Integer = -1

            ' Only the first chart group is hit-tested and read for chart type and stacking.
            Dim ChartGroup As ChartGroup = MyControlChart.ChartGroups(ChartGroupIndex)

            Dim ChartRegionEnum As ChartRegionEnum = MyControlChart.ChartRegionFromCoord(e.X, e.Y)

            Dim RetrnValue As String = ""

            Dim VisualStyles As Boolean = True
            ' The caption is chosen from whether the first visual-effect style is enabled. This
            ' runs on every right click because ResetLocalization always sets the VS_ON caption,
            ' whatever the chart's state.
            If Chart2DControl.VisualEffects.Styles(0).Enabled = False Then
                VisualStyles = False
            End If

            If VisualStyles Then
                menuGraphStyleVisualStyle.Text = My.Resources.CubePlayerLocalization.Z0047_VS_OFF
            Else
                menuGraphStyleVisualStyle.Text = My.Resources.CubePlayerLocalization.Z0047_VS_ON
            End If

            ' The submenus are emptied and refilled on each right click. The same item instances
            ' are reused, so without the clear, items would pile up across clicks.
            If menuGraphStyleLabelAngle.DropDownItems.Count > 0 Then
                menuGraphStyleLabelAngle.DropDownItems.Clear()
            End If
            If menuGraphStyle.DropDownItems.Count > 0 Then
                menuGraphStyle.DropDownItems.Clear()
            End If

            menuGraphStyleLabelAngle.DropDownItems.Add(menuGraphStyleLabelAngle_000)
            menuGraphStyleLabelAngle.DropDownItems.Add(menuGraphStyleLabelAngle_090)
            menuGraphStyleLabelAngle.DropDownItems.Add(menuGraphStyleLabelAngle_180)
            menuGraphStyleLabelAngle.DropDownItems.Add(menuGraphStyleLabelAngle_270)
            menuGraphStyleLabelAngle.DropDownItems.Add(New ToolStripSeparator)
            menuGraphStyleLabelAngle.DropDownItems.Add(menuGraphStyleLabelAngle_Reset)

            ' The style submenu gets only angle, point-size and line-thickness items here. The
            ' visual-style and background items are appended later, and only in the data-area
            ' branch.
            menuGraphStyle.DropDownItems.Add(menuGraphStyleLabelAngle)
            menuGraphStyle.DropDownItems.Add(New ToolStripSeparator)
            menuGraphStyle.DropDownItems.Add(menuGraphStylePointSize)
            menuGraphStyle.DropDownItems.Add(New ToolStripSeparator)
            menuGraphStyle.DropDownItems.Add(menuGraphStyleLineThicknes)

            Select Case ChartRegionEnum
                ' Clicks on the legend or legend text show no popup.
                Case ChartRegionEnum.Legend

                Case ChartRegionEnum.LegendText
                    Dim s_Legend As String = ""

                Case ChartRegionEnum.AxisX

                    Dim s_AxisX As String = ""

                    ' The popup is emptied before AxisFormatMenues fills it, so items from an
                    ' earlier popup do not remain.
                    If PopupMenu.Items.Count > 0 Then
                        PopupMenu.Items.Clear()
                    End If
                    AxisFormatMenues(Nothing, "AxisX")
                    ' e.X and e.Y are relative to the chart control, so they are converted to
                    ' screen coordinates to place the popup under the cursor.
                    PopupMenu.Show(GraphControl.PointToScreen(New Point(e.X, e.Y)))


                Case ChartRegionEnum.AxisY
                    Dim s_AxisY As String = ""
                    If PopupMenu.Items.Count > 0 Then
                        PopupMenu.Items.Clear()
                    End If
                    AxisFormatMenues(Nothing, "AxisY")
                    PopupMenu.Show(GraphControl.PointToScreen(New Point(e.X, e.Y)))

                Case ChartRegionEnum.DataArea
                    'find coordinates
                    Dim mCoordinateFocus As CoordinateFocusEnum = CoordinateFocusEnum.XandYCoord
                    Dim mStacked As Boolean = ChartGroup.Stacked
                    ' This is the highest series-set index accepted below. It is 5 for most chart
                    ' types and 0 for bar and pie. For example, a line chart hit with set index 3
                    ' passes, while a bar hit with set index 1 is rejected.
                    Dim mDataSeriesCount As Integer = 5

                    Select Case ChartGroup.ChartType
                        Case Chart2DTypeEnum.Bar


                            If mStacked = False Then
                                ' For an unstacked bar only the X coordinate is used, so a click
                                ' anywhere in a bar's column can match a point.
                                mCoordinateFocus = CoordinateFocusEnum.XCoord
                                mDataSeriesCount = 0
                            Else
                                mDataSeriesCount = 0
                            End If
                        Case Chart2DTypeEnum.Pie
                            mDataSeriesCount = 0
                    End Select

                    ' CoordToDataIndex writes the three indices through its ByRef arguments. They
                    ' start at -1, so a miss leaves them negative.
                    Dim bRtnValue As Boolean = ChartGroup.CoordToDataIndex(e.X, e.Y, mCoordinateFocus, ChartDataIndex, ChartSeriesIndex, ChartSeriesSetIndex)
                    If bRtnValue Then

                        ' The popup appears only when the data and series indices are non-negative
                        ' and the set index is within mDataSeriesCount.
                        Dim tmpVal_0 As Boolean = True
                        If ChartDataIndex < 0 Then tmpVal_0 = False
                        If ChartSeriesIndex < 0 Then tmpVal_0 = False
                        If ChartSeriesSetIndex > mDataSeriesCount Then tmpVal_0 = False

                        If tmpVal_0 Then

                            If PopupMenu.Items.Count > 0 Then
                                PopupMenu.Items.Clear()
                            End If

                            PopupMenu.Items.Add(menuGraphType)
                            PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)

                            ' These two items are added after the rebuilt items, so they appear
                            ' last in the style submenu.
                            menuGraphStyle.DropDownItems.Add(menuGraphStyleVisualStyle)
                            menuGraphStyle.DropDownItems.Add(menuGraphStyleBackground)

                            PopupMenu.Items.Add(menuGraphStyle)
                            PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)

                            PopupMenu.Items.Add(menuSelectedMeasure)
                            PopupMenu.Show(GraphControl.PointToScreen(New Point(e.X, e.Y)))

                        End If
                    End If


            End Select

        End If

    End Sub

#Region "graph work is done by type"

#Region "Localization"
    ''' <summary>
    ''' Sets the culture for resource lookup, then writes the caption of each menu item from the
    ''' localized resources.
    ''' </summary>
    Overrides Sub ResetLocalization()
        ' An exception at any step is caught and dropped. The captions after the failing step keep
        ' their previous text, and no error reaches the caller.
        Try
            ' The CurrentCulture assignment is immediately overwritten, so an unset culture ends
            ' up as the one created from an empty name.
            If mvarCulture Is Nothing Then
                mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
            End If
            ' Resource properties read after this point use this culture, so the assignment must
            ' come before the captions are set.
            My.Resources.CubePlayerLocalization.Culture = mvarCulture

            menuGraphType.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_2D_TYPE
            menuSelectedMeasure.Text = My.Resources.CubePlayerLocalization.MENU_SELECTED_MEASURE

            menuGraphStyle.Text = My.Resources.CubePlayerLocalization.Z0047_GRAPH_STYLES
            ' This is always the ON caption. OnGraphControlMouseUp corrects it from the chart
            ' state before the menu is shown.
            menuGraphStyleVisualStyle.Text = My.Resources.CubePlayerLocalization.Z0047_VS_ON
            menuGraphStyleBackground.Text = My.Resources.CubePlayerLocalization.Z0047_BACGROUND_CLEAR

            menuGraphStyleLabelAngle.Text = My.Resources.CubePlayerLocalization.Z0076_LABELS_ANGLE
            ' The angle captions are fixed numerals and do not depend on the culture.
            menuGraphStyleLabelAngle_000.Text = "0"
            menuGraphStyleLabelAngle_090.Text = "90"
            menuGraphStyleLabelAngle_180.Text = "180"
            menuGraphStyleLabelAngle_270.Text = "270"
            menuGraphStyleLabelAngle_Reset.Text = My.Resources.CubePlayerLocalization.Z00069_Reset
            menuGraphStyleLineThicknes.Text = My.Resources.CubePlayerLocalization.Z0084_LINE_THICKNESS
            menuGraphStylePointSize.Text = My.Resources.CubePlayerLocalization.Z0084_POINT_SIZE

            menuGraphTypeBar.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_TYPE_BAR
            menuGraphTypeStackedbar.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_TYPE_STACKED_BAR
            menuGraphTypePie.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_TYPE_PIE
            menuGraphTypeLine.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_TYPE_LINE
            menuGraphTypePolar.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_TYPE_POLAR
            menuGraphTypeRadar.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_TYPE_RADAR

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Stores the report language and relocalizes the menus when it changes.
    ''' </summary>
    Public Overrides Property SelectedLanguage() As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get

        Set(ByVal Value As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum)
            ' Assigning the current value again does nothing, and ResetLocalization is not called.
            If mvarSelectedLanguage <> Value Then
                mvarSelectedLanguage = Value
                ' The CurrentCulture fallback is kept only when the language matches none of the
                ' cases below and no culture was set before.
                If mvarCulture Is Nothing Then mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                Select Case mvarSelectedLanguage
                    Case LanguageEnum.English
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                    Case LanguageEnum.Croatian
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case LanguageEnum.French
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                    Case LanguageEnum.German
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                    Case LanguageEnum.Spanish
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                End Select
                ' mvarCulture is not Nothing at this point, so ResetLocalization keeps the culture
                ' chosen above instead of replacing it.
                ResetLocalization()
            End If
        End Set
    End Property
#End Region

#End Region

End Class
End Namespace
