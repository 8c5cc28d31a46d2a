Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

' The dashboard saved as a static report (OnSaveAsStaticReport): one report group for each
' dashboard group and one report panel for each panel that holds a table result.
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDashboardSource

    ''' <summary>
    ''' Builds the report in the layout of the dashboard, each panel taking the connection, query,
    ''' layout and table styles of its panel's result, and a graph panel its chart options, as
    ''' AddtoStaticReportGenerator does for one panel. Returns Nothing when no panel holds a result
    ''' or the report is not valid.
    ''' </summary>
    Private Function GetStaticReport(ByVal MyItemName As String, ByVal MyComments As String) As QueryStaticReport
        If MainPanelGroup Is Nothing OrElse MainPanelGroup.SmartPanelGroups Is Nothing Then Return Nothing
        Dim MyReport As New QueryStaticReport
        MyReport.Direction = QueryDashBoard.Direction
        MyReport.ItemName = MyItemName
        ' CreateXMLNode writes the report to its file and reads it back, so the report is built in a
        ' folder of its own, as the results window's report is; the caller writes the file it keeps.
        MyReport.ItemLocation = FormMain.MainForm.DCWorkspaceExplorer.MailDirectory.FullName & "\" & GarroTix.Strings.GuidHelper.GetGUID(False, True)
        MyReport.ItemFile = MyReport.ItemLocation & "\" & MyItemName & ".sreport-cfg"
        Dim MySources As New List(Of CubePlayerDashboardDataSource)
        For Each MyViewer As GarroTix.Controls.SmartPanel.SmartPanelViewer In MainPanelGroup.SmartPanelGroups
            Dim MyGroup As QueryStaticReportGroup = Nothing
            For Each MySmartPanel As GarroTix.Controls.SmartPanel.SmartPanel In MyViewer.SmartPanels
                If MySmartPanel.Controls.Count <= 0 OrElse Not TypeOf MySmartPanel.Controls(0) Is CubePlayerDashboardDataSource Then Continue For
                Dim MySource As CubePlayerDashboardDataSource = CType(MySmartPanel.Controls(0), CubePlayerDashboardDataSource)
                If MySource.QueryDashBoardPanel Is Nothing OrElse MySource.CubePlayerResultsTableSource Is Nothing Then Continue For
                If MySource.CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Continue For
                If MyGroup Is Nothing Then
                    MyGroup = New QueryStaticReportGroup(MyReport)
                    MyGroup.ItemName = MyViewer.Name
                    MyReport.QueryStaticReportGroups.Add(MyGroup)
                End If
                Dim MyPanel As New QueryStaticReportPanel(MyGroup)
                MyPanel.ItemName = MySource.QueryDashBoardPanel.ItemName
                MyGroup.QueryStaticReportPanels.Add(MyPanel)
                MySources.Add(MySource)
            Next
        Next
        Try
            If MySources.Count = 0 Then Return Nothing
            System.IO.Directory.CreateDirectory(MyReport.ItemLocation)
            MyReport.CreateXMLNode()
            If Not MyReport.IsValidDocument Then Return Nothing
            ' The comments need the document. The panels to fill are the ones CreateXMLNode read
            ' back, in the order they were written.
            MyReport.ItemComments = MyComments
            Dim MyPanels As New List(Of QueryStaticReportPanel)
            For Each MyGroup As QueryStaticReportGroup In MyReport.QueryStaticReportGroups
                For Each MyPanel As QueryStaticReportPanel In MyGroup.QueryStaticReportPanels
                    MyPanels.Add(MyPanel)
                Next
            Next
            If MyPanels.Count <> MySources.Count Then Return Nothing
            For i As Integer = 0 To MyPanels.Count - 1
                Dim MyTable As CubePlayerResultsTableSource = MySources(i).CubePlayerResultsTableSource
                Dim MyResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult = MyTable.QueryTableResult
                With MyPanels(i)
                    .ServerName = MyResult.SelectedCube.Server.NetworkName
                    .DatabaseName = MyResult.SelectedCube.Database.Name
                    .CubeName = MyResult.SelectedCube.Name
                    .MdxCommand = MyResult.SourceMdx
                    .FixedRowCount = MyResult.FixedRowCount
                    .FixedColumnCount = MyResult.FixedColumnCount
                    .RowCount = MyResult.RowCount
                    .ColumnCount = MyResult.ColumnCount
                    .MeasureAxisPosition = MyResult.MeasuresAxisPosition
                    .MeasureNotSpecified = MyResult.MeasureNotSpecified
                    .QueryDisplayMode = MyResult.DisplayMode
                    .QueryTableResultsMode = MyResult.ResultsMode
                    If Not MyTable.IQueryTableStyle Is Nothing Then
                        .QueryTableRowHeaderStyle = MyTable.IQueryTableStyle.QueryTableRowHeaderStyle
                        .QueryTableColumnHeaderStyle = MyTable.IQueryTableStyle.QueryTableColumnHeaderStyle
                        .QueryTableExtraRowHeaderStyle = MyTable.IQueryTableStyle.QueryTableExtraRowHeaderStyle
                        .QueryTableExtraColumnHeaderStyle = MyTable.IQueryTableStyle.QueryTableExtraColumnHeaderStyle
                        .QueryTableDataStyle = MyTable.IQueryTableStyle.QueryTableDataStyle
                        .QueryTableEmptyAreaStyle = MyTable.IQueryTableStyle.QueryTableEmptyAreaStyle
                        .QuerySubtotalStyle = MyTable.IQueryTableStyle.QuerySubtotalStyle
                        .QueryTableRowHeaderLength = MyTable.IQueryTableStyle.QueryTableRowHeaderLength
                        .QueryTableColumnHeaderLength = MyTable.IQueryTableStyle.QueryTableColumnHeaderLength
                    End If
                End With
                SetStaticReportGraph(MySources(i), MyPanels(i))
                ' The report keeps the panel's headers and data, as a static report of one panel does.
                MyResult.AddTableHeaderMembers(MyTable.GridQueryControl, MyPanels(i))
                MyResult.AddTableDataMembers(MyTable.GridQueryControl, MyPanels(i))
            Next
        Catch ex As Exception
            Return Nothing
        Finally
            ' The caller set them before asking for the report, as the results window's caller does.
            FormMain.MainForm.SetPanelStatus("")
            FormMain.MainForm.Cursor = Cursors.Default
        End Try
        Return MyReport
    End Function

    ''' <summary>
    ''' Document Generator > Static > Active Panel: the active panel goes to the static report
    ''' generator, as the panel's own Add to static report Generator does.
    ''' </summary>
    Public Overloads Sub AddtoStaticReportGenerator()
        AddtoStaticReportGenerator(CurrentPanelSource)
    End Sub

End Class
End Namespace
