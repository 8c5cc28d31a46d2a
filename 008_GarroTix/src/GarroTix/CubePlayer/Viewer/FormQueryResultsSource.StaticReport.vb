' The static report of the result shown: the report that Save As Static Report writes, and the
' filling of a report's panels from the result, its table styles and its graph, as the designer
' adds its result to the static report generator.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryResultsSource

    ''' <summary>
    ''' A report of one group and one panel holding the result shown, or Nothing where
    ''' GetEmptyStaticReport gives none.
    ''' </summary>
    Private Function GetStaticReport(ByVal MyItemName As String, ByVal MyComments As String) As QueryStaticReport
        ' When GetEmptyStaticReport gives Nothing, the next line returns at once, so nothing is
        ' filled and the status text and cursor reset below is skipped.
        Dim MyReport As QueryStaticReport = GetEmptyStaticReport(MyItemName, MyComments)
        If MyReport Is Nothing Then Return Nothing
        Try
            ' Any exception while filling discards the whole report, so the caller gets Nothing
            ' rather than a partly filled report; AddtoStaticReportGenerator then saves and adds
            ' nothing.
            FillStaticReportPanels(MyReport, MyComments)
        Catch ex As Exception
            MyReport = Nothing
        End Try
        ' Outside the Try, so the status text is cleared and the cursor set to default whether the
        ' filling succeeded or failed.
        FormMain.MainForm.SetPanelStatus("")
        FormMain.MainForm.Cursor = Cursors.Default
        Return MyReport
    End Function

    ''' <summary>
    ''' Fills the panels of a saved report from the result shown and saves the report again.
    ''' </summary>
    Private Sub PrepareQueryStaticReport(ByVal MyReport As QueryStaticReport, ByVal MyComments As String)
        Try
            FillStaticReportPanels(MyReport, MyComments)
            ' The save comes after the filling in the same Try, so a failure while filling also
            ' skips the save; the exception is handed to Ostalo.E and not rethrown to the caller.
            MyReport.SaveDocument()
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
        ' As in GetStaticReport, the status text and cursor are reset after success and failure
        ' alike.
        FormMain.MainForm.SetPanelStatus("")
        FormMain.MainForm.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Every group holding exactly one panel gets the connection, query, sizes, display modes,
    ''' table styles, graph style and members of the result shown; an empty comment leaves the
    ''' panel's own.
    ''' </summary>
    Private Sub FillStaticReportPanels(ByVal MyReport As QueryStaticReport, ByVal MyComments As String)
        ' The result and table style are read once from the shown table source, so every panel
        ' that qualifies below receives the same values.
        Dim MyResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult = CubePlayerResultsTableSource.QueryTableResult
        Dim MyStyle As IQueryTableStyle = CubePlayerResultsTableSource.IQueryTableStyle
        ' SaveReport is False while the panels are being changed and is set back to True after the
        ' loop.
        MyReport.SaveReport = False
        For Each MyGroup As QueryStaticReportGroup In MyReport.QueryStaticReportGroups
            ' Groups with no panel list, or with zero or more than one panel, are left untouched;
            ' a group of 3 panels, for example, is skipped, so only single-panel groups take the
            ' result.
            If MyGroup.QueryStaticReportPanels Is Nothing OrElse MyGroup.QueryStaticReportPanels.Count <> 1 Then Continue For
            Dim MyPanel As QueryStaticReportPanel = MyGroup.QueryStaticReportPanels(0)
            ' The panel records where its data came from: the network name of the selected cube's
            ' server, its database and cube names, and the MDX that produced the result.
            MyPanel.ServerName = MyResult.SelectedCube.Server.NetworkName
            MyPanel.DatabaseName = MyResult.SelectedCube.Database.Name
            MyPanel.CubeName = MyResult.SelectedCube.Name
            MyPanel.MdxCommand = MyResult.SourceMdx
            ' The fixed and total row and column counts come from the same result as the members
            ' added at the end of the loop.
            MyPanel.FixedRowCount = MyResult.FixedRowCount
            MyPanel.FixedColumnCount = MyResult.FixedColumnCount
            MyPanel.RowCount = MyResult.RowCount
            MyPanel.ColumnCount = MyResult.ColumnCount
            MyPanel.MeasureAxisPosition = MyResult.MeasuresAxisPosition
            MyPanel.MeasureNotSpecified = MyResult.MeasureNotSpecified
            ' Graph settings are copied only when a graph style exists; otherwise the panel keeps
            ' its own graph values, including Show2DGraph and its graph style XML.
            If Not Me.IQueryGraphStyle Is Nothing Then
                With Me.IQueryGraphStyle
                    MyPanel.QueryGraph2DType = .QueryGraph2DType
                    MyPanel.ShowLegend = .ShowLegend
                    MyPanel.ShowLabels = .ShowLabels
                    MyPanel.ShowInverted = .ShowInverted
                    MyPanel.ShowOutline = .ShowOutline
                    MyPanel.ShowStacked = .ShowStacked
                    MyPanel.DrawGradient = .DrawGradient
                    MyPanel.DrawHatched = .DrawHatched
                    MyPanel.GridLinesAxisX = .GridLinesAxisX
                    MyPanel.GridLinesAxisY = .GridLinesAxisY
                    MyPanel.AxisXReversed = .AxisXReversed
                    MyPanel.AxisXVisible = .AxisXVisible
                    MyPanel.AxisYReversed = .AxisYReversed
                    MyPanel.AxisYVisible = .AxisYVisible
                    MyPanel.Show3D = .Show3D
                    MyPanel.Show3DDepth = .Show3DDepth
                    MyPanel.Show3DElevation = .Show3DElevation
                    MyPanel.Show3DRotation = .Show3DRotation
                    MyPanel.Show3DShading = .Show3DShading
                    MyPanel.ClusterOverlap = .ClusterOverlap
                    MyPanel.ClusterWidth = .ClusterWidth
                    MyPanel.Offset = .Offset
                    MyPanel.LastMeasure = .LastMeasure
                    MyPanel.SchemaName = .SchemaName
                End With
                ' Show2DGraph follows whether a graph panel is present in this form, not any value
                ' of the graph style.
                MyPanel.Show2DGraph = Me.IsGraphPanelPresent
                ' The graph style XML is copied only when the form's Tag holds a QueryBase; with
                ' any other Tag the panel keeps its current XML.
                If TypeOf Tag Is QueryBase Then MyPanel.SetGraph2DStyleInnerXML(CType(Tag, QueryBase).GetGraph2DStyleInnerXML())
            End If
            ' From here on, values are copied with no check; MyStyle must not be Nothing, or the
            ' first style read throws and GetStaticReport returns Nothing.
            MyPanel.QueryDisplayMode = MyResult.DisplayMode
            MyPanel.QueryTableResultsMode = MyResult.ResultsMode
            MyPanel.QueryTableRowHeaderStyle = MyStyle.QueryTableRowHeaderStyle
            MyPanel.QueryTableColumnHeaderStyle = MyStyle.QueryTableColumnHeaderStyle
            MyPanel.QueryTableExtraRowHeaderStyle = MyStyle.QueryTableExtraRowHeaderStyle
            MyPanel.QueryTableExtraColumnHeaderStyle = MyStyle.QueryTableExtraColumnHeaderStyle
            MyPanel.QueryTableDataStyle = MyStyle.QueryTableDataStyle
            MyPanel.QueryTableEmptyAreaStyle = MyStyle.QueryTableEmptyAreaStyle
            MyPanel.QuerySumsRightStyle = MyStyle.QuerySumsRightStyle
            MyPanel.QuerySumsBottomStyle = MyStyle.QuerySumsBottomStyle
            MyPanel.QuerySumsRightBottomStyle = MyStyle.QuerySumsRightBottomStyle
            MyPanel.QueryPercentInSetRightStyle = MyStyle.QueryPercentInSetRightStyle
            MyPanel.QueryPercentInSetBottomStyle = MyStyle.QueryPercentInSetBottomStyle
            MyPanel.QueryPercentInSetRightBottomStyle = MyStyle.QueryPercentInSetRightBottomStyle
            MyPanel.QueryPercentInSeriesRightStyle = MyStyle.QueryPercentInSeriesRightStyle
            MyPanel.QueryPercentInSeriesBottomStyle = MyStyle.QueryPercentInSeriesBottomStyle
            MyPanel.QueryPercentInSeriesRightBottomStyle = MyStyle.QueryPercentInSeriesRightBottomStyle
            MyPanel.QueryMaxStyle = MyStyle.QueryMaxStyle
            MyPanel.QueryMinStyle = MyStyle.QueryMinStyle
            MyPanel.QueryAverageRightStyle = MyStyle.QueryAverageRightStyle
            MyPanel.QueryAverageBottomStyle = MyStyle.QueryAverageBottomStyle
            MyPanel.QueryAverageRightBottomStyle = MyStyle.QueryAverageRightBottomStyle
            MyPanel.QueryRankRightStyle = MyStyle.QueryRankRightStyle
            MyPanel.QueryRankBottomStyle = MyStyle.QueryRankBottomStyle
            MyPanel.QueryRankRightBottomStyle = MyStyle.QueryRankRightBottomStyle
            MyPanel.QueryDifferenceRightStyle = MyStyle.QueryDifferenceRightStyle
            MyPanel.QueryDifferenceBottomStyle = MyStyle.QueryDifferenceBottomStyle
            MyPanel.QueryDifferenceRightBottomStyle = MyStyle.QueryDifferenceRightBottomStyle
            MyPanel.QuerySubtotalStyle = MyStyle.QuerySubtotalStyle
            ' The row and column header lengths also come from the table style, alongside the cell
            ' styles above.
            MyPanel.QueryTableRowHeaderLength = MyStyle.QueryTableRowHeaderLength
            MyPanel.QueryTableColumnHeaderLength = MyStyle.QueryTableColumnHeaderLength
            ' PanelLag takes the first smart panel's PanelPercent as a whole number; if that value
            ' is fractional, Convert.ToInt32 rounds half to even, so 62.5 gives 62 and 63.5 gives
            ' 64.
            If Me.IsGraphPanelPresent Then MyPanel.PanelLag = Convert.ToInt32(MainPanelViewer.SmartPanels(0).PanelPercent)
            ' Members are read from the shown grid control after all settings are copied: header
            ' members first, then data members, then exception members only when the result
            ' defines exceptions.
            MyResult.AddTableHeaderMembers(CubePlayerResultsTableSource.GridQueryControl, MyPanel)
            MyResult.AddTableDataMembers(CubePlayerResultsTableSource.GridQueryControl, MyPanel)
            If MyResult.IsExceptionDefined Then MyResult.AddExceptionMembers(CubePlayerResultsTableSource.GridQueryControl, MyPanel)
            ' An empty comment string keeps the panel's existing ItemComments; any other string
            ' replaces them.
            If MyComments <> "" Then MyPanel.ItemComments = MyComments
        Next
        MyReport.SaveReport = True
    End Sub

    ''' <summary>
    ''' Document Generator > Static: the result shown goes to the static report generator as a
    ''' report of its own in the generator's folder, as the designer adds its result.
    ''' </summary>
    Protected Overrides Sub AddtoStaticReportGenerator()
        ' The generator control supplies both the report's name and file and the folder where the
        ' report is stored.
        Dim MyGenerator As StaticReportGenerator = FormMain.MainForm.DCWorkspaceExplorer.StaticReportGeneratorControl
        Dim MyItem As QueryBase = TryCast(Me.Tag, QueryBase)
        Dim MyFile As String = ""
        ' The name is based on the Tag's item name, or on "StaticReport" when the Tag holds no
        ' QueryBase or its name is empty; MyFile is passed in here and later becomes the report's
        ' ItemFile.
        Dim MyName As String = MyGenerator.GetStaticReportName(MyFile, If(MyItem Is Nothing OrElse MyItem.ItemName = "", "StaticReport", MyItem.ItemName))
        ' Without a QueryBase the comment is "", which leaves each panel's own comments in place.
        Dim MyReport As QueryStaticReport = GetStaticReport(MyName, If(MyItem Is Nothing, "", MyItem.ItemComments))
        ' A report that could not be created or filled is neither saved nor added to the
        ' generator.
        If MyReport Is Nothing Then Exit Sub
        ' The file name and the generator's folder path are set before SaveDocument, so the saved
        ' report carries them.
        MyReport.ItemFile = MyFile
        MyReport.ItemLocation = MyGenerator.StaticReportDirectoryInfo.FullName
        MyReport.SaveDocument()
        MyGenerator.AddStaticReport(MyReport, True)
    End Sub

    ''' <summary>Document Generator > Dynamic: the editor of the result shown goes to the document generator.</summary>
    Public Overrides Sub OnMenuAddtoDocumentGenerator(ByVal sender As Object, ByVal e As EventArgs)
        ' Only an editor held in the form's Tag is added; with any other Tag the command does
        ' nothing.
        If TypeOf Me.Tag Is QueryEditor Then FormMain.MainForm.DCWorkspaceExplorer.DocumentGeneratorControl.AddDocument(CType(Me.Tag, QueryEditor))
    End Sub

End Class
End Namespace
