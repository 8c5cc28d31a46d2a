' Turns the query result behind a dashboard panel into a new static report and registers it with
' the workspace's static report generator. AddtoStaticReportGenerator builds a report with one
' group holding one panel, creates its XML, and fills the panel from this form's
' CubePlayerResultsTableSource: connection, MDX, grid sizes, table styles and a packed list of
' measures. It then copies the dashboard panel's ExtendedConfiguration text and calls
' SetStaticReportGraph, which copies chart options only when SelectedDisplay is 1. Header, data
' and exception members come from the grid; the report is saved and then added to the generator
' control.
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server


Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDashboardSource
    Inherits Global.GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource

#Region "Add to Static Reports"

    ''' <summary>
    ''' A dashboard panel shown as a graph makes its static report panel a Graph2D panel with the
    ''' dashboard panel's chart options.
    ''' </summary>
    Private Sub SetStaticReportGraph(ByVal MyCurrentPanelSource As CubePlayerDashboardDataSource, ByVal MyQueryStaticReportPanel As QueryStaticReportPanel)
        ' Any other SelectedDisplay value leaves the panel with whatever type and chart settings
        ' it already has, so a table display stays a table.
        If MyCurrentPanelSource.SelectedDisplay = 1 Then
            MyQueryStaticReportPanel.QueryStaticReportType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.Graph2D

            ' Without a dashboard panel the type is still switched to Graph2D, but every chart
            ' option keeps the static panel's own values.
            If Not MyCurrentPanelSource.QueryDashBoardPanel Is Nothing Then
                MyQueryStaticReportPanel.QueryGraph2DType = MyCurrentPanelSource.QueryDashBoardPanel.QueryGraph2DType
                MyQueryStaticReportPanel.ShowLegend = MyCurrentPanelSource.QueryDashBoardPanel.ShowLegend
                MyQueryStaticReportPanel.ShowLabels = MyCurrentPanelSource.QueryDashBoardPanel.ShowLabels
                MyQueryStaticReportPanel.ShowInverted = MyCurrentPanelSource.QueryDashBoardPanel.ShowInverted
                MyQueryStaticReportPanel.ShowOutline = MyCurrentPanelSource.QueryDashBoardPanel.ShowOutline
                MyQueryStaticReportPanel.ShowStacked = MyCurrentPanelSource.QueryDashBoardPanel.ShowStacked
                MyQueryStaticReportPanel.DrawGradient = MyCurrentPanelSource.QueryDashBoardPanel.DrawGradient
                MyQueryStaticReportPanel.DrawHatched = MyCurrentPanelSource.QueryDashBoardPanel.DrawHatched
                MyQueryStaticReportPanel.GridLinesAxisX = MyCurrentPanelSource.QueryDashBoardPanel.GridLinesAxisX
                MyQueryStaticReportPanel.GridLinesAxisY = MyCurrentPanelSource.QueryDashBoardPanel.GridLinesAxisY
                MyQueryStaticReportPanel.AxisXReversed = MyCurrentPanelSource.QueryDashBoardPanel.AxisXReversed
                MyQueryStaticReportPanel.AxisXVisible = MyCurrentPanelSource.QueryDashBoardPanel.AxisXVisible
                MyQueryStaticReportPanel.AxisYReversed = MyCurrentPanelSource.QueryDashBoardPanel.AxisYReversed
                MyQueryStaticReportPanel.AxisYVisible = MyCurrentPanelSource.QueryDashBoardPanel.AxisYVisible
                MyQueryStaticReportPanel.Show3D = MyCurrentPanelSource.QueryDashBoardPanel.Show3D
                MyQueryStaticReportPanel.Show3DDepth = MyCurrentPanelSource.QueryDashBoardPanel.Show3DDepth
                MyQueryStaticReportPanel.Show3DElevation = MyCurrentPanelSource.QueryDashBoardPanel.Show3DElevation
                MyQueryStaticReportPanel.Show3DRotation = MyCurrentPanelSource.QueryDashBoardPanel.Show3DRotation
                MyQueryStaticReportPanel.Show3DShading = MyCurrentPanelSource.QueryDashBoardPanel.Show3DShading
                MyQueryStaticReportPanel.ClusterOverlap = MyCurrentPanelSource.QueryDashBoardPanel.ClusterOverlap
                MyQueryStaticReportPanel.ClusterWidth = MyCurrentPanelSource.QueryDashBoardPanel.ClusterWidth
                MyQueryStaticReportPanel.Offset = MyCurrentPanelSource.QueryDashBoardPanel.Offset
                MyQueryStaticReportPanel.LastMeasure = MyCurrentPanelSource.QueryDashBoardPanel.LastMeasure
                ' The chart options are copied one by one, so an option added to the dashboard
                ' panel must be added here too or the static report drops it.
                MyQueryStaticReportPanel.SchemaName = MyCurrentPanelSource.QueryDashBoardPanel.SchemaName

                ' If IsGraphPanelPresent raises, Show2DGraph keeps its previous value and the copy
                ' carries on.
                Try
                    MyQueryStaticReportPanel.Show2DGraph = IsGraphPanelPresent()
                Catch ex As Exception

                End Try

                ' The style XML is copied last; if reading or applying it fails, the report keeps
                ' the options above with the panel's default style.
                Try
                    MyQueryStaticReportPanel.SetGraph2DStyleInnerXML(MyCurrentPanelSource.QueryDashBoardPanel.GetGraph2DStyleInnerXML)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Entry point for adding the current dashboard panel as a static report. Each guard below
    ''' returns silently, with no message and no cursor change, when the table display is off, no
    ''' project is open, the generator control is missing, or there is no source or dashboard panel.
    ''' </summary>
    Protected Overrides Sub AddtoStaticReportGenerator(ByRef MyCurrentPanelSource As CubePlayerDashboardDataSource)

        If Me.IsTableDisplayEnabled = False Then
            Exit Sub
        End If

        If FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.Project Is Nothing Then
            Exit Sub
        End If

        If FormMain.MainForm.DCWorkspaceExplorer.StaticReportGeneratorControl Is Nothing Then
            Exit Sub
        End If

        If MyCurrentPanelSource Is Nothing Then
            Exit Sub
        End If

        If MyCurrentPanelSource.QueryDashBoardPanel Is Nothing Then
            Exit Sub
        End If

        Dim str_PanelName As String = ""
        Dim sGroupName As String = ""
        Dim sDirName As String = ""

        ' The dashboard item name is used as the report's base name only when CheckItemName
        ' accepts it. Otherwise the fixed base "StaticReport" is passed, and the generator control
        ' derives the final name from it.
        If Me.CheckItemName(MyCurrentPanelSource.QueryDashBoardPanel.ItemName) = True Then
            str_PanelName = MyCurrentPanelSource.QueryDashBoardPanel.ItemName
        End If

        If str_PanelName.Equals(String.Empty) = False Then
            ' sGroupName is empty going in. Whatever it holds afterwards becomes the report's
            ' ItemFile.
            str_PanelName = FormMain.MainForm.DCWorkspaceExplorer.StaticReportGeneratorControl.GetStaticReportName(sGroupName, str_PanelName)
        Else
            str_PanelName = FormMain.MainForm.DCWorkspaceExplorer.StaticReportGeneratorControl.GetStaticReportName(sGroupName, "StaticReport")
        End If

        ' The report is placed in the generator control's static report directory, read as a full
        ' path.
        sDirName = FormMain.MainForm.DCWorkspaceExplorer.StaticReportGeneratorControl.StaticReportDirectoryInfo.FullName

        ' If the generator control returns an empty name, nothing is built, and the cursor and
        ' status are never changed.
        If str_PanelName = "" Then
            Exit Sub
        End If

        ' Wait cursor and status are set here. They are reset at the end of the method on both the
        ' success and the exception paths.
        FormMain.MainForm.Cursor = Cursors.WaitCursor
        FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)

        Dim myQueryStaticReport As New QueryStaticReport

        ' The document is laid out vertically, and its name, file and location come from the
        ' values worked out above.
        myQueryStaticReport.Direction = QueryDocumentDirection.Vertical
        myQueryStaticReport.ItemName = str_PanelName
        myQueryStaticReport.ItemFile = sGroupName
        myQueryStaticReport.ItemLocation = sDirName

        ' The group and panel are built with their parent passed in, and each is also added to its
        ' parent's collection by hand.
        Dim MyQueryStaticReportGroup As New QueryStaticReportGroup(myQueryStaticReport)

        MyQueryStaticReportGroup.ItemName = "Group 1"
        myQueryStaticReport.QueryStaticReportGroups.Add(MyQueryStaticReportGroup)


        Dim MyQueryStaticReportPanel As New QueryStaticReportPanel(MyQueryStaticReportGroup)

        ' The panel name checks only for an empty string, not CheckItemName. An item name rejected
        ' for the report name above can still name the panel, and only an empty name falls back to
        ' "Panel 1".
        If MyCurrentPanelSource.QueryDashBoardPanel.ItemName <> "" Then
            MyQueryStaticReportPanel.ItemName = MyCurrentPanelSource.QueryDashBoardPanel.ItemName
        Else
            MyQueryStaticReportPanel.ItemName = "Panel 1"
        End If

        MyQueryStaticReportGroup.QueryStaticReportPanels.Add(MyQueryStaticReportPanel)

        Try


            ' The XML is created before any panel data is written, because the
            ' ExtendedConfiguration step reads the panel's ItemRoot and QueryDocument.
            myQueryStaticReport.CreateXMLNode()

            ' An invalid document skips all filling, saving and registration, and no message is
            ' shown.
            If myQueryStaticReport.IsValidDocument Then

                ' The report built above holds one group with one panel. The loop variable reuses
                ' the group variable, and only a group with exactly one panel is filled.
                For Each MyQueryStaticReportGroup In myQueryStaticReport.QueryStaticReportGroups

                    If Not MyQueryStaticReportGroup.QueryStaticReportPanels Is Nothing Then

                        If MyQueryStaticReportGroup.QueryStaticReportPanels.Count = 1 Then

                            MyQueryStaticReportPanel = MyQueryStaticReportGroup.QueryStaticReportPanels(0)

                            ' Connection, MDX, grid sizes and modes come from this form's
                            ' CubePlayerResultsTableSource, not from the one on
                            ' MyCurrentPanelSource.
                            MyQueryStaticReportPanel.ServerName = Me.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.Server.NetworkName
                            MyQueryStaticReportPanel.DatabaseName = Me.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.Database.Name
                            MyQueryStaticReportPanel.CubeName = Me.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.Name
                            MyQueryStaticReportPanel.MdxCommand = Me.CubePlayerResultsTableSource.QueryTableResult.SourceMdx
                            MyQueryStaticReportPanel.FixedRowCount = Me.CubePlayerResultsTableSource.QueryTableResult.FixedRowCount
                            MyQueryStaticReportPanel.FixedColumnCount = Me.CubePlayerResultsTableSource.QueryTableResult.FixedColumnCount
                            MyQueryStaticReportPanel.RowCount = Me.CubePlayerResultsTableSource.QueryTableResult.RowCount
                            MyQueryStaticReportPanel.ColumnCount = Me.CubePlayerResultsTableSource.QueryTableResult.ColumnCount
                            MyQueryStaticReportPanel.MeasureAxisPosition = Me.CubePlayerResultsTableSource.QueryTableResult.MeasuresAxisPosition
                            MyQueryStaticReportPanel.MeasureNotSpecified = Me.CubePlayerResultsTableSource.QueryTableResult.MeasureNotSpecified
                            MyQueryStaticReportPanel.QueryDisplayMode = Me.CubePlayerResultsTableSource.QueryTableResult.DisplayMode
                            MyQueryStaticReportPanel.QueryTableResultsMode = Me.CubePlayerResultsTableSource.QueryTableResult.ResultsMode

                            ' Every table style is copied from the same source's IQueryTableStyle.
                            ' These copies are kept by hand, so a style added there needs its own
                            ' line here.
                            MyQueryStaticReportPanel.QueryTableRowHeaderStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryTableRowHeaderStyle
                            MyQueryStaticReportPanel.QueryTableColumnHeaderStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryTableColumnHeaderStyle
                            MyQueryStaticReportPanel.QueryTableExtraRowHeaderStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryTableExtraRowHeaderStyle
                            MyQueryStaticReportPanel.QueryTableExtraColumnHeaderStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryTableExtraColumnHeaderStyle
                            MyQueryStaticReportPanel.QueryTableDataStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryTableDataStyle
                            MyQueryStaticReportPanel.QueryTableEmptyAreaStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryTableEmptyAreaStyle

                            MyQueryStaticReportPanel.QuerySumsRightStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QuerySumsRightStyle
                            MyQueryStaticReportPanel.QuerySumsBottomStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QuerySumsBottomStyle
                            MyQueryStaticReportPanel.QuerySumsRightBottomStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QuerySumsRightBottomStyle
                            MyQueryStaticReportPanel.QueryPercentInSetRightStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryPercentInSetRightStyle
                            MyQueryStaticReportPanel.QueryPercentInSetBottomStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryPercentInSetBottomStyle
                            MyQueryStaticReportPanel.QueryPercentInSetRightBottomStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryPercentInSetRightBottomStyle
                            MyQueryStaticReportPanel.QueryPercentInSeriesRightStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryPercentInSeriesRightStyle
                            MyQueryStaticReportPanel.QueryPercentInSeriesBottomStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryPercentInSeriesBottomStyle
                            MyQueryStaticReportPanel.QueryPercentInSeriesRightBottomStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryPercentInSeriesRightBottomStyle
                            MyQueryStaticReportPanel.QueryMaxStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryMaxStyle
                            MyQueryStaticReportPanel.QueryMinStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryMinStyle
                            MyQueryStaticReportPanel.QueryAverageRightStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryAverageRightStyle
                            MyQueryStaticReportPanel.QueryAverageBottomStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryAverageBottomStyle
                            MyQueryStaticReportPanel.QueryAverageRightBottomStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryAverageRightBottomStyle
                            MyQueryStaticReportPanel.QueryRankRightStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryRankRightStyle
                            MyQueryStaticReportPanel.QueryRankBottomStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryRankBottomStyle
                            MyQueryStaticReportPanel.QueryRankRightBottomStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryRankRightBottomStyle
                            MyQueryStaticReportPanel.QueryDifferenceRightStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryDifferenceRightStyle
                            MyQueryStaticReportPanel.QueryDifferenceBottomStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryDifferenceBottomStyle
                            MyQueryStaticReportPanel.QueryDifferenceRightBottomStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryDifferenceRightBottomStyle

                            MyQueryStaticReportPanel.QuerySubtotalStyle = Me.CubePlayerResultsTableSource.IQueryTableStyle.QuerySubtotalStyle

                            MyQueryStaticReportPanel.QueryTableRowHeaderLength = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryTableRowHeaderLength
                            MyQueryStaticReportPanel.QueryTableColumnHeaderLength = Me.CubePlayerResultsTableSource.IQueryTableStyle.QueryTableColumnHeaderLength
                            Dim extendedconfiguration2 As Boolean = True
                            ' The measure list is built inside its own Try. If any step raises,
                            ' for example because a result is missing, MeasuresInStatic stays
                            ' unset and the report is still built.
                            Try
                                If MyCurrentPanelSource Is Nothing Then
                                    extendedconfiguration2 = False
                                End If
                                If MyCurrentPanelSource.CubePlayerResultsTableSource Is Nothing Then
                                    extendedconfiguration2 = False
                                End If
                                If MyCurrentPanelSource.CubePlayerResultsTableSource.QueryTableResult Is Nothing Then
                                    extendedconfiguration2 = False
                                End If
                                If MyCurrentPanelSource.CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then
                                    extendedconfiguration2 = False
                                End If
                                If MyCurrentPanelSource.CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count = 0 Then
                                    extendedconfiguration2 = False
                                End If
                                If MyCurrentPanelSource.CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count > 2 Then
                                    extendedconfiguration2 = False
                                End If

                                Dim MeasureInValue As String = ""
                                Dim nCount As Integer
                                ' The measure list is packed as "|||||" plus the count, then one
                                ' entry per measure. For example, two measures named Sales and
                                ' Cost give
                                ' "|||||2||||UNAME=Sales||ISNUMERIC=True||FMO=…||FMSS=…||FMSNZ=…||FMU=…||||UNAME=Cost||…",
                                ' with each format string written verbatim.
                                MeasureInValue = "|||||"
                                nCount = MyCurrentPanelSource.CubePlayerResultsTableSource.QueryTableResult.QueryMeasures.Count
                                MeasureInValue = MeasureInValue + nCount.ToString()
                                For Each MyMeasure As QueryMeasure In MyCurrentPanelSource.CubePlayerResultsTableSource.QueryTableResult.QueryMeasures
                                    ' Names and format strings are added as they are, so a value
                                    ' containing "||" runs into the separators.
                                    MeasureInValue = MeasureInValue + "||||UNAME=" + MyMeasure.MeasureName
                                    MeasureInValue = MeasureInValue + "||ISNUMERIC=" + MyMeasure.IsNumeric.ToString()
                                    MeasureInValue = MeasureInValue + "||FMO=" + MyMeasure.FormatStringOriginal
                                    MeasureInValue = MeasureInValue + "||FMSS=" + MyMeasure.FormatStringShort
                                    MeasureInValue = MeasureInValue + "||FMSNZ=" + MyMeasure.FormatStringShortNonZeros
                                    MeasureInValue = MeasureInValue + "||FMU=" + MyMeasure.FormatStringToUse
                                Next
                                MyQueryStaticReportPanel.MeasuresInStatic = MeasureInValue

                            Catch ex As Exception
                                extendedconfiguration2 = False
                            End Try

                            ' ExtendedConfiguration is taken from the dashboard panel stored in
                            ' this form's table source Tag. When no such panel is found, the node
                            ' lookup raises and the Catch skips this whole step, so the static
                            ' panel gets no ExtendedConfiguration element.
                            Try
                                Dim extendedconfiguration As String = Nothing
                                Dim mydashpanel As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel
                                If Not Me.CubePlayerResultsTableSource Is Nothing AndAlso TypeOf (Me.CubePlayerResultsTableSource.Tag) Is CubePlayerDashboardDataSource Then
                                    Dim mycurdache As CubePlayerDashboardDataSource
                                    mycurdache = Me.CubePlayerResultsTableSource.Tag
                                    If Not mycurdache Is Nothing AndAlso Not mycurdache.QueryDashBoardPanel Is Nothing Then
                                        mydashpanel = mycurdache.QueryDashBoardPanel
                                    End If
                                End If

                                Dim mynode As System.Xml.XmlNode = mydashpanel.ItemRoot.SelectSingleNode("ExtendedConfiguration")
                                If Not mynode Is Nothing Then
                                    extendedconfiguration = mynode.InnerText
                                End If

                                ' The element is reused when it exists and otherwise appended to
                                ' the panel's root. If the dashboard panel has no
                                ' ExtendedConfiguration, the element stays empty.
                                mynode = MyQueryStaticReportPanel.ItemRoot.SelectSingleNode("ExtendedConfiguration")
                                If mynode Is Nothing Then
                                    mynode = MyQueryStaticReportPanel.QueryDocument.CreateElement("ExtendedConfiguration")
                                    MyQueryStaticReportPanel.ItemRoot.AppendChild(mynode)
                                End If
                                ' The text is wrapped in CDATA so any markup in the configuration
                                ' is stored as text, not parsed into child nodes.
                                If Not extendedconfiguration Is Nothing Then mynode.InnerXml = String.Format("<![CDATA[{0}]]>", extendedconfiguration)
                            Catch ex As Exception
                            End Try

                            ' Graph settings are applied after the table settings and can switch
                            ' the panel type to Graph2D, so this call must stay after the table
                            ' copy.
                            SetStaticReportGraph(MyCurrentPanelSource, MyQueryStaticReportPanel)

                            ' Header members are added before data members, both read from the
                            ' grid control of this form's table source.
                            Me.CubePlayerResultsTableSource.QueryTableResult.AddTableHeaderMembers(Me.CubePlayerResultsTableSource.GridQueryControl, MyQueryStaticReportPanel)
                            Me.CubePlayerResultsTableSource.QueryTableResult.AddTableDataMembers(Me.CubePlayerResultsTableSource.GridQueryControl, MyQueryStaticReportPanel)

                            ' Exception members are added only when the result defines exceptions,
                            ' so other panels get no exception entries.
                            If (Me.CubePlayerResultsTableSource.QueryTableResult.IsExceptionDefined = True) Then
                                Me.CubePlayerResultsTableSource.QueryTableResult.AddExceptionMembers(Me.CubePlayerResultsTableSource.GridQueryControl, MyQueryStaticReportPanel)
                            End If

                            ' The panel saves through its QueryStaticReport, which writes the
                            ' report document before it is handed to the generator control.
                            MyQueryStaticReportPanel.QueryStaticReport.SaveDocument()

                        End If

                    End If

                Next

                ' Registration runs once, after the loop, and only for a document that passed
                ' IsValidDocument.
                FormMain.MainForm.DCWorkspaceExplorer.StaticReportGeneratorControl.AddStaticReport(myQueryStaticReport, True)

            End If

        Catch ex As Exception
            ' Any exception from the steps above skips adding the report, and its message is
            ' shown to the user. The reset below runs again afterwards, which does no harm.
            FormMain.MainForm.SetPanelStatus("")
            ' Cursor and status are reset before the message box opens, so the user does not see a
            ' wait cursor while the error is shown.
            FormMain.MainForm.Cursor = Cursors.Default
            ' The message box title is the report name worked out earlier.
            MessageBox.Show(ex.Message, str_PanelName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' This reset runs on every path that gets past the name check, whether or not the report
        ' was added.
        FormMain.MainForm.SetPanelStatus("")
        FormMain.MainForm.Cursor = Cursors.Default

    End Sub

#End Region

End Class
End Namespace
