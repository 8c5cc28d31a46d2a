' Turns the query result shown in this form into one of two outputs: a static report with one
' group and one panel, which is registered with the workspace's static report generator, or an
' Excel workbook written to a new GUID-named folder under the mail directory. Both read the same
' results table source (QueryTableResult, GridQueryControl, IQueryTableStyle) and take the item
' name from the form's Tag when it holds a QueryDesigner. Each sets the main form's wait cursor
' and status text before building and resets them afterwards, also when an exception is caught.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.AdomdServer
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormQueryDesignerSource
        Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource

        ''' <summary>
        ''' Returns without doing anything when table display is off, no project is loaded or the
        ''' generator control is missing. Otherwise it builds a report skeleton, fills its panel
        ''' from the current grid, graph style and layout, saves it and hands it to the generator.
        ''' </summary>
        Protected Overrides Sub AddtoStaticReportGenerator()
            ' ItemFile starts empty and is used only as an argument to GetStaticReportName and as
            ' the report's ItemFile.
            Dim ItemFile As String = ""
            Dim ItemName As String = ""
            Dim StaticReportLocation As String = ""
            Dim Comments As String = ""
            Dim StaticReport As QueryStaticReport
            Dim StaticReportGroup As QueryStaticReportGroup
            Dim StaticReportPanel As QueryStaticReportPanel


            If Not IsTableDisplayEnabled Then
                Return
            End If

            If FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.Project Is Nothing Then
                Return
            End If

            If FormMain.MainForm.DCWorkspaceExplorer.StaticReportGeneratorControl Is Nothing Then
                Return
            End If


            ' The exact type comparison means the Tag must be a QueryDesigner itself; a derived
            ' type falls through and leaves ItemName and Comments empty.
            If Not Me.Tag Is Nothing Then
                If Me.Tag.GetType() Is GetType(QueryDesigner) Then
                    If CheckItemName(CType(Me.Tag, QueryDesigner).ItemName) Then
                        ItemName = CType(Me.Tag, QueryDesigner).ItemName
                        ' Comments are taken only when CheckItemName accepts the designer's name,
                        ' so a rejected name also drops the comments.
                        Comments = CType(Me.Tag, QueryBase).ItemComments
                    End If

                End If
            End If

            ' An empty name falls back to the base name "StaticReport", and either way
            ' GetStaticReportName decides the final name.
            If Not ItemName.Equals(String.Empty) Then
                ItemName = FormMain.MainForm.DCWorkspaceExplorer.StaticReportGeneratorControl.GetStaticReportName(ItemFile, ItemName)
            Else
                ItemName = FormMain.MainForm.DCWorkspaceExplorer.StaticReportGeneratorControl.GetStaticReportName(ItemFile, "StaticReport")
            End If


            ' The report lives in the generator's static report directory, stored as a full path.
            StaticReportLocation = FormMain.MainForm.DCWorkspaceExplorer.StaticReportGeneratorControl.StaticReportDirectoryInfo.FullName

            ' An empty name from GetStaticReportName aborts here, before the cursor and status
            ' change, so nothing needs resetting.
            If ItemName = "" Then
                Return
            End If

            With FormMain.MainForm
                .Cursor = Cursors.WaitCursor
                .SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)
            End With

            ' The skeleton is a vertical report holding one group, "Group 1", with one panel,
            ' "Panel 1". Each child is built with its owner and also added to the owner's
            ' collection.
            StaticReport = New QueryStaticReport()
            StaticReport.Direction = QueryDocumentDirection.Vertical
            StaticReport.ItemName = ItemName
            StaticReport.ItemFile = ItemFile
            StaticReport.ItemLocation = StaticReportLocation

            StaticReportGroup = New QueryStaticReportGroup(StaticReport)
            StaticReportGroup.ItemName = "Group 1"
            StaticReport.QueryStaticReportGroups.Add(StaticReportGroup)

            StaticReportPanel = New QueryStaticReportPanel(StaticReportGroup)
            StaticReportPanel.ItemName = "Panel 1"
            StaticReportGroup.QueryStaticReportPanels.Add(StaticReportPanel)

            Try
                ' The XML node is created before any panel data is set, and the panel is filled
                ' only when the report then reports itself valid.
                StaticReport.CreateXMLNode()

                If StaticReport.IsValidDocument Then
                    ' SaveReport stays False while the panel properties are assigned and is set
                    ' back to True just before SaveDocument.
                    StaticReport.SaveReport = False
                    ' The loop reuses the StaticReportGroup variable and fills only groups with
                    ' exactly one panel; with the skeleton above that is one pass over "Panel 1".
                    For Each StaticReportGroup In StaticReport.QueryStaticReportGroups
                        If Not StaticReportGroup.QueryStaticReportPanels Is Nothing AndAlso StaticReportGroup.QueryStaticReportPanels.Count = 1 Then
                            StaticReportPanel = StaticReportGroup.QueryStaticReportPanels(0)
                            ' Server network name, database, cube and source MDX identify where
                            ' the panel's query comes from; the fixed and total row and column
                            ' counts and the measure axis settings describe the grid's shape.
                            StaticReportPanel.ServerName = CubePlayerResultsTableSource.QueryTableResult.SelectedCube.Server.NetworkName
                            StaticReportPanel.DatabaseName = CubePlayerResultsTableSource.QueryTableResult.SelectedCube.Database.Name
                            StaticReportPanel.CubeName = CubePlayerResultsTableSource.QueryTableResult.SelectedCube.Name
                            StaticReportPanel.MdxCommand = CubePlayerResultsTableSource.QueryTableResult.SourceMdx
                            StaticReportPanel.FixedRowCount = CubePlayerResultsTableSource.QueryTableResult.FixedRowCount
                            StaticReportPanel.FixedColumnCount = CubePlayerResultsTableSource.QueryTableResult.FixedColumnCount
                            StaticReportPanel.RowCount = CubePlayerResultsTableSource.QueryTableResult.RowCount
                            StaticReportPanel.ColumnCount = CubePlayerResultsTableSource.QueryTableResult.ColumnCount
                            StaticReportPanel.MeasureAxisPosition = CubePlayerResultsTableSource.QueryTableResult.MeasuresAxisPosition
                            StaticReportPanel.MeasureNotSpecified = CubePlayerResultsTableSource.QueryTableResult.MeasureNotSpecified

                            ' Graph settings are copied only when a graph style exists; otherwise
                            ' the panel keeps its own defaults for all of them.
                            If Not Me.IQueryGraphStyle Is Nothing Then
                                StaticReportPanel.QueryGraph2DType = IQueryGraphStyle.QueryGraph2DType
                                StaticReportPanel.ShowLegend = Me.IQueryGraphStyle.ShowLegend
                                StaticReportPanel.ShowLabels = Me.IQueryGraphStyle.ShowLabels
                                StaticReportPanel.ShowInverted = Me.IQueryGraphStyle.ShowInverted
                                StaticReportPanel.ShowOutline = Me.IQueryGraphStyle.ShowOutline
                                StaticReportPanel.ShowStacked = Me.IQueryGraphStyle.ShowStacked
                                StaticReportPanel.DrawGradient = Me.IQueryGraphStyle.DrawGradient
                                StaticReportPanel.DrawHatched = Me.IQueryGraphStyle.DrawHatched
                                StaticReportPanel.GridLinesAxisX = Me.IQueryGraphStyle.GridLinesAxisX
                                StaticReportPanel.GridLinesAxisY = Me.IQueryGraphStyle.GridLinesAxisY
                                StaticReportPanel.AxisXReversed = Me.IQueryGraphStyle.AxisXReversed
                                StaticReportPanel.AxisXVisible = Me.IQueryGraphStyle.AxisXVisible
                                StaticReportPanel.AxisYReversed = Me.IQueryGraphStyle.AxisYReversed
                                StaticReportPanel.AxisYVisible = Me.IQueryGraphStyle.AxisYVisible
                                StaticReportPanel.Show3D = Me.IQueryGraphStyle.Show3D
                                StaticReportPanel.Show3DDepth = Me.IQueryGraphStyle.Show3DDepth
                                StaticReportPanel.Show3DElevation = Me.IQueryGraphStyle.Show3DElevation
                                StaticReportPanel.Show3DRotation = Me.IQueryGraphStyle.Show3DRotation
                                StaticReportPanel.Show3DShading = Me.IQueryGraphStyle.Show3DShading
                                StaticReportPanel.ClusterOverlap = Me.IQueryGraphStyle.ClusterOverlap
                                StaticReportPanel.ClusterWidth = Me.IQueryGraphStyle.ClusterWidth
                                StaticReportPanel.Offset = Me.IQueryGraphStyle.Offset
                                StaticReportPanel.LastMeasure = Me.IQueryGraphStyle.LastMeasure
                                StaticReportPanel.SchemaName = IQueryGraphStyle.SchemaName
                                ' Show2DGraph and the graph style XML each sit in their own Try
                                ' with an empty Catch, so a failure leaves that setting at its
                                ' default and the report is still built.
                                Try
                                    StaticReportPanel.Show2DGraph = Me.IsGraphPanelPresent
                                Catch ex As Exception

                                End Try
                                Try
                                    StaticReportPanel.SetGraph2DStyleInnerXML(Me.QueryDesigner.GetGraph2DStyleInnerXML())
                                Catch ex As Exception

                                End Try
                            End If

                            ' The display mode, results mode and every table style region
                            ' (headers, data, empty area, sums, percentages, max/min, average,
                            ' rank, difference, subtotal) plus header lengths are copied from the
                            ' live table.
                            StaticReportPanel.QueryDisplayMode = CubePlayerResultsTableSource.QueryTableResult.DisplayMode
                            StaticReportPanel.QueryTableResultsMode = CubePlayerResultsTableSource.QueryTableResult.ResultsMode
                            StaticReportPanel.QueryTableRowHeaderStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryTableRowHeaderStyle
                            StaticReportPanel.QueryTableColumnHeaderStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryTableColumnHeaderStyle
                            StaticReportPanel.QueryTableExtraRowHeaderStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryTableExtraRowHeaderStyle
                            StaticReportPanel.QueryTableExtraColumnHeaderStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryTableExtraColumnHeaderStyle
                            StaticReportPanel.QueryTableDataStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryTableDataStyle
                            StaticReportPanel.QueryTableEmptyAreaStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryTableEmptyAreaStyle

                            StaticReportPanel.QuerySumsRightStyle = CubePlayerResultsTableSource.IQueryTableStyle.QuerySumsRightStyle
                            StaticReportPanel.QuerySumsBottomStyle = CubePlayerResultsTableSource.IQueryTableStyle.QuerySumsBottomStyle
                            StaticReportPanel.QuerySumsRightBottomStyle = CubePlayerResultsTableSource.IQueryTableStyle.QuerySumsRightBottomStyle

                            StaticReportPanel.QueryPercentInSetRightStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryPercentInSetRightStyle
                            StaticReportPanel.QueryPercentInSetBottomStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryPercentInSetBottomStyle
                            StaticReportPanel.QueryPercentInSetRightBottomStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryPercentInSetRightBottomStyle

                            StaticReportPanel.QueryPercentInSeriesRightStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryPercentInSeriesRightStyle
                            StaticReportPanel.QueryPercentInSeriesBottomStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryPercentInSeriesBottomStyle
                            StaticReportPanel.QueryPercentInSeriesRightBottomStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryPercentInSeriesRightBottomStyle

                            StaticReportPanel.QueryMaxStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryMaxStyle
                            StaticReportPanel.QueryMinStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryMinStyle

                            StaticReportPanel.QueryAverageRightStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryAverageRightStyle
                            StaticReportPanel.QueryAverageBottomStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryAverageBottomStyle
                            StaticReportPanel.QueryAverageRightBottomStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryAverageRightBottomStyle

                            StaticReportPanel.QueryRankRightStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryRankRightStyle
                            StaticReportPanel.QueryRankBottomStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryRankBottomStyle
                            StaticReportPanel.QueryRankRightBottomStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryRankRightBottomStyle

                            StaticReportPanel.QueryDifferenceRightStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryDifferenceRightStyle
                            StaticReportPanel.QueryDifferenceBottomStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryDifferenceBottomStyle
                            StaticReportPanel.QueryDifferenceRightBottomStyle = CubePlayerResultsTableSource.IQueryTableStyle.QueryDifferenceRightBottomStyle

                            StaticReportPanel.QuerySubtotalStyle = CubePlayerResultsTableSource.IQueryTableStyle.QuerySubtotalStyle

                            StaticReportPanel.QueryTableRowHeaderLength = CubePlayerResultsTableSource.IQueryTableStyle.QueryTableRowHeaderLength
                            StaticReportPanel.QueryTableColumnHeaderLength = CubePlayerResultsTableSource.IQueryTableStyle.QueryTableColumnHeaderLength

                            ' Bottom maps to Horizontal and Right maps to Vertical; any other
                            ' panel direction leaves the panel's default.
                            Select Case MainPanelViewer.PanelDirection
                                Case GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Bottom
                                    StaticReportPanel.PanelDirection = QueryDocumentDirection.Horizontal
                                Case GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Right
                                    StaticReportPanel.PanelDirection = QueryDocumentDirection.Vertical
                            End Select
                            ' PanelLag takes the first smart panel's percentage as an integer; if
                            ' PanelPercent is a Double such as 62.5, Convert.ToInt32 rounds half
                            ' to even and gives 62.
                            If Me.IsGraphPanelPresent Then
                                StaticReportPanel.PanelLag = Convert.ToInt32(MainPanelViewer.SmartPanels(0).PanelPercent)
                            End If
                            ' Header members are added before data members, and exception members
                            ' only when the result defines exceptions, all read from the grid into
                            ' the panel.
                            CubePlayerResultsTableSource.QueryTableResult.AddTableHeaderMembers(CubePlayerResultsTableSource.GridQueryControl, StaticReportPanel)
                            CubePlayerResultsTableSource.QueryTableResult.AddTableDataMembers(CubePlayerResultsTableSource.GridQueryControl, StaticReportPanel)
                            If CubePlayerResultsTableSource.QueryTableResult.IsExceptionDefined Then
                                CubePlayerResultsTableSource.QueryTableResult.AddExceptionMembers(CubePlayerResultsTableSource.GridQueryControl, StaticReportPanel)
                            End If
                            ' An empty Comments string leaves the panel's ItemComments untouched.
                            If Not Comments = "" Then
                                StaticReportPanel.ItemComments = Comments
                            End If

                        End If
                    Next
                    StaticReport.SaveReport = True
                    ' The save goes through the panel's reference back to its report.
                    ' StaticReportPanel holds the last panel filled in the loop, or the skeleton
                    ' panel if none was filled.
                    StaticReportPanel.QueryStaticReport.SaveDocument()
                    ' The finished report is registered with the generator; the True argument is
                    ' passed through as is.
                    FormMain.MainForm.DCWorkspaceExplorer.StaticReportGeneratorControl.AddStaticReport(StaticReport, True)
                End If

            Catch ex As Exception
                ' On any error the status and cursor are reset and the message is shown with the
                ' form's caption; the lines after the Try reset them again in every case.
                FormMain.MainForm.SetPanelStatus("")
                FormMain.MainForm.Cursor = Cursors.Default
                MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            FormMain.MainForm.SetPanelStatus("")
            FormMain.MainForm.Cursor = Cursors.Default
        End Sub


        ''' <summary>
        ''' Returns the full path of the written .xls, or "" when the Tag is not a QueryDesigner or
        ''' anything throws. MyItemName is ByRef, so the caller also gets the designer's item name.
        ''' For example, an item "Sales" gives &lt;MailDirectory&gt;\&lt;guid&gt;\Sales.xls.
        ''' </summary>
        Friend Function GetMailExcelFile(ByRef MyItemName As String) As String
            Dim QueryExcelBook As QueryContextExcelBook
            Dim ItemFile As String = ""
            Dim strFileName As String = ""
            Dim DirectoryInfo As IO.DirectoryInfo

            Try
                ' Both Tag checks return "" before any folder is touched or the cursor changes,
                ' and leave MyItemName as the caller passed it.
                If Me.Tag Is Nothing Then
                    Return strFileName
                ElseIf Me.Tag.GetType() IsNot GetType(QueryDesigner) Then
                    Return strFileName
                Else
                    MyItemName = CType(Me.Tag, QueryDesigner).ItemName
                End If

                ' Each call gets its own GUID-named subfolder under the mail directory, so
                ' workbooks from separate calls do not overwrite each other.
                ItemFile = FormMain.MainForm.DCWorkspaceExplorer.MailDirectory.FullName & "\" & Strings.GuidHelper.GetGUID(False, True)
                strFileName = ItemFile & "\" & MyItemName & ".xls"

                If strFileName = "" Then
                    Return ""
                End If

                ' An existing folder with this name is deleted recursively before it is created
                ' again, so the folder holds only this workbook.
                DirectoryInfo = New IO.DirectoryInfo(ItemFile)
                If DirectoryInfo.Exists Then
                    DirectoryInfo.Delete(True)
                End If

                DirectoryInfo.Create()

                ' The wait cursor is set only after the folder exists; the success path and the
                ' Catch both reset it.
                With FormMain.MainForm
                    .Cursor = Cursors.WaitCursor
                    .SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)
                End With

                QueryExcelBook = New QueryContextExcelBook


                ' The sheet is named after the item, or "Mysheet" when the designer's item name is
                ' empty.
                If Not MyItemName = "" Then
                    QueryExcelBook.SaveSheet(CubePlayerResultsTableSource.QueryTableResult, CubePlayerResultsTableSource.GridQueryControl, MyItemName, False, Nothing)
                Else
                    QueryExcelBook.SaveSheet(CubePlayerResultsTableSource.QueryTableResult, CubePlayerResultsTableSource.GridQueryControl, "Mysheet", False, Nothing)
                End If

                ' The workbook is written to the full path built above, and that path is what the
                ' caller receives.
                QueryExcelBook.Save(strFileName)

                FormMain.MainForm.Cursor = Cursors.Default
                FormMain.MainForm.SetPanelStatus("")

                Return strFileName

            Catch ex As Exception
                ' The exception is swallowed; after resetting cursor and status, control falls
                ' through to the empty return below.
                FormMain.MainForm.Cursor = Cursors.Default
                FormMain.MainForm.SetPanelStatus("")
            End Try

            ' Reached only after the Catch, because the success path has already returned the file
            ' name.
            FormMain.MainForm.Cursor = Cursors.Default
            FormMain.MainForm.SetPanelStatus("")
            Return ""
        End Function

    End Class
End Namespace
