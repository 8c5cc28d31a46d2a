Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' What the two static report windows share: the report as a mail attachment, a report panel turned
''' into a live query editor of the workspace, the workspace's document and static report
''' generators, and the export of their tables (which the designer's table uses too).
''' </summary>
Friend Module StaticReportSourceCommon

    ''' <summary>
    ''' Writes the report as a .sreport-cfg file (the layout the dashboard's Save as Static Report
    ''' writes and StaticReport reads) in a new mail folder and returns its path, or "" on failure.
    ''' </summary>
    Friend Function GetMailReportFile(ByVal MyReport As QueryStaticReport, ByRef MyItemName As String) As String
        If MyReport Is Nothing Then Return ""
        Try
            MyItemName = MyReport.ItemName
            Dim MyFile As String = MailAttachments.NewMailFolder() & "\" & MyItemName & ".sreport-cfg"
            Dim MyXmlDoc As New GarroTix.Orion.Core.CubePlayerXmlDocument
            Dim MyRoot As System.Xml.XmlElement = MyXmlDoc.CreateElement("StaticReport")
            MyRoot.SetAttribute("name", MyItemName)
            MyRoot.SetAttribute("description", "")
            MyXmlDoc.AppendChild(MyRoot)
            MyXmlDoc.InsertBefore(MyXmlDoc.CreateXmlDeclaration("1.0", "UTF-16", ""), MyRoot)
            Dim MyReports As System.Xml.XmlElement = MyXmlDoc.CreateElement("QueryStaticReports")
            MyRoot.AppendChild(MyReports)
            MyReports.InnerXml = MyReport.GetOuterXML()
            MyXmlDoc.Save(MyFile)
            Return MyFile
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The panel as a query editor in a new workspace solution (WorkspaceExplorer's
    ''' LoadItemInWorkspace), run in a window of its own when MyRun is set.
    ''' </summary>
    Friend Function LoadPanelInWorkspace(ByVal MyPanel As QueryStaticReportPanel, ByVal MyRun As Boolean, Optional ByVal MyCheckName As Boolean = False) As QueryEditor
        If MyPanel Is Nothing Then Return Nothing
        Return FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.LoadItemInWorkspace(MyPanel, MyRun, MyCheckName)
    End Function

    ''' <summary>
    ''' The panel's query goes to the document generator as an editor, named as the generator's
    ''' items are.
    ''' </summary>
    Friend Sub AddPanelToDocumentGenerator(ByVal MyPanel As QueryStaticReportPanel, ByVal MyFire As Boolean)
        Dim MyEditor As QueryEditor = LoadPanelInWorkspace(MyPanel, False, True)
        If Not MyEditor Is Nothing Then FormMain.MainForm.DCWorkspaceExplorer.DocumentGeneratorControl.AddDocument(MyEditor, MyFire)
    End Sub

    Friend Sub AddReportToStaticReportGenerator(ByVal MyReport As QueryStaticReport)
        If MyReport Is Nothing Then Exit Sub
        FormMain.MainForm.DCWorkspaceExplorer.StaticReportGeneratorControl.AddStaticReport(MyReport, True)
    End Sub

    ''' <summary>
    ''' Export to Excel: the tables as shown, a sheet each named after its panel, in the file the
    ''' user names in the export dialog (as the dashboard's table export asks for it).
    ''' </summary>
    Friend Sub ExportToExcel(ByVal MyOwner As Form, ByVal MyItemName As String, ByVal MySheetNames As IEnumerable(Of String), ByVal MyGrids As IEnumerable(Of C1.Win.C1FlexGrid.C1FlexGrid))
        Dim MyDialog As New DialogFileLocation(DialogFileLocation.FileTypeEnum.Excel, Nothing)
        MyDialog.AllowReplacing = True
        If MyItemName <> "" Then MyDialog.txtItemName.Text = MyItemName
        MyDialog.ShowDialog(MyOwner)
        MyOwner.RemoveOwnedForm(MyDialog)
        If Not MyDialog.DialogOk OrElse MyDialog.ItemFile = "" Then Exit Sub
        Try
            FormMain.MainForm.Cursor = Cursors.WaitCursor
            FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)
            Dim MyBook As New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextExcelBook
            For i As Integer = 0 To MyGrids.Count - 1
                MyBook.SaveSheet(MyOwner, MyGrids(i), If(MySheetNames(i) = "", "Mysheet" & (i + 1).ToString, MySheetNames(i)))
            Next
            MyBook.Save(MyDialog.ItemFile)
            If MyDialog.OpenDocument Then System.Diagnostics.Process.Start(MyDialog.ItemFile)
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        Finally
            FormMain.MainForm.Cursor = Cursors.Default
            FormMain.MainForm.SetPanelStatus("")
        End Try
    End Sub

End Module

End Namespace
