Imports System.IO
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' The Reports page of the registered objects panel: the static reports registered with the
''' solution client, one node each. Reports are added from files, from the local and remote
''' repositories, run (their reports open in the workspace), edited, renamed, mailed and
''' unregistered from here. Files from elsewhere are copied into the client's static report
''' folder first.
''' </summary>
Public Class StaticReportExplorer
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

    Private Const STATIC_REPORT_EXTENSION As String = ".sreport-cfg"
    Private Const STATIC_REPORT_IMAGE As Integer = 111

    Private ReadOnly MenuReports As New ContextMenuStrip
    Private mvarFindNode As TreeNode

    Private ReadOnly Property Client() As Client
        Get
            Return FormMain.MainForm.SolutionClient
        End Get
    End Property

    ''' <summary>The node FindTreeNode found last (Nothing when none was found).</summary>
    Public Property FindNode() As TreeNode
        Get
            Return mvarFindNode
        End Get
        Set(ByVal value As TreeNode)
            mvarFindNode = value
        End Set
    End Property

    Friend Sub InitialiseControlState()
        MenuReports.Items.Clear()
        MenuReports.Items.Add("Run", Nothing, AddressOf OnMenuExecuteItem)
        MenuReports.Items.Add("Edit...", Nothing, AddressOf OnMenuEdit)
        MenuReports.Items.Add(New ToolStripSeparator)
        MenuReports.Items.Add("Rename", Nothing, AddressOf OnMenuRename)
        MenuReports.Items.Add("Delete", Nothing, AddressOf OnMenuDelete)
        MenuReports.Items.Add("Send by mail...", Nothing, AddressOf OnMenuMail)
        MenuReports.Items.Add("Properties...", Nothing, AddressOf OnMenuProperties)
        TreeViewControl.ContextMenuStrip = MenuReports
        TreeViewControl.ImageList = FormMain.MainForm.ImageList16

        TreeViewControl.Nodes.Clear()
        If Client Is Nothing OrElse Client.StaticReports Is Nothing Then Exit Sub
        For Each report As StaticReport In Client.StaticReports
            AddStaticReport_StartUp(report, False, -1)
        Next
    End Sub

#Region " Adding "

    ''' <summary>
    ''' Reads a static report file: registered with the client (and kept), or as a temporary
    ''' report. A file outside the static report folder is copied into it under a free name.
    ''' </summary>
    Private Function LoadStaticReport(ByVal MyFile As String, ByVal MyRegister As Boolean) As StaticReport
        If Client Is Nothing OrElse Not File.Exists(MyFile) Then Return Nothing
        Dim source As New FileInfo(MyFile)
        Dim workFile As String = source.FullName
        If Not String.Equals(source.DirectoryName, New DirectoryInfo(Client.StaticReportDirectory).FullName, StringComparison.OrdinalIgnoreCase) Then
            Dim name As String = Path.GetFileNameWithoutExtension(source.Name)
            workFile = HelperClass.GetFileName(Client.StaticReportDirectory, name, STATIC_REPORT_EXTENSION, 100000)
            If workFile = "" Then Return Nothing
            File.Copy(source.FullName, workFile)
        End If

        Dim report As StaticReport
        If MyRegister Then
            Dim errorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
            report = Client.RegisterStaticReport(New FileInfo(workFile), errorInfo, True)
        Else
            report = New StaticReport(Client, workFile)
            report.IsTempStaticReport = True
        End If
        If report Is Nothing OrElse Not report.IsValidDocument Then
            MessageBox.Show("Could not add the static report." & vbCrLf & "Static report is not valid.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return Nothing
        End If
        Return report
    End Function

    ''' <summary>
    ''' Adds a report file: registered and shown in the tree (and run when MyOpenItem), or only
    ''' run when MyIncludeInTree is False.
    ''' </summary>
    Friend Sub AddExistingStaticReport(ByVal MyFileInfo As FileInfo, Optional ByVal MyIncludeInTree As Boolean = True, Optional ByVal MyOpenItem As Boolean = True)
        If MyFileInfo Is Nothing Then Exit Sub
        Dim report As StaticReport = LoadStaticReport(MyFileInfo.FullName, MyIncludeInTree)
        If report Is Nothing Then Exit Sub
        If MyIncludeInTree Then
            AddStaticReport_StartUp(report, MyOpenItem, -1)
        Else
            ExecuteItem(report)
        End If
    End Sub

    ''' <summary>Runs a report of the remote files repository without registering it.</summary>
    Friend Sub AddRepositoryStaticReport(ByVal MyRepositoryFile As GarroTix.Compatibility.RepositoryFile)
        Dim report As StaticReport = GetStaticReportFromRFR(MyRepositoryFile)
        If report IsNot Nothing Then ExecuteItem(report)
    End Sub

    Friend Function GetStaticReportFromRFR(ByVal MyRepositoryFile As GarroTix.Compatibility.RepositoryFile) As StaticReport
        If MyRepositoryFile Is Nothing OrElse MyRepositoryFile.FileInfo Is Nothing Then Return Nothing
        Return LoadStaticReport(MyRepositoryFile.FileInfo.FullName, False)
    End Function

    Friend Function GetStaticReportFromLRF(ByVal MyRepositoryFile As LocalRepositoryFile) As StaticReport
        If MyRepositoryFile Is Nothing Then Return Nothing
        Return LoadStaticReport(MyRepositoryFile.DisplayFile, False)
    End Function

    ''' <summary>Reads a local repository report in place, for dropping its queries on an editor.</summary>
    Friend Function GetStaticReportFromLRF_DropOnEditor(ByVal MyRepositoryFile As LocalRepositoryFile) As StaticReport
        If Client Is Nothing OrElse MyRepositoryFile Is Nothing OrElse Not File.Exists(MyRepositoryFile.DisplayFile) Then Return Nothing
        Dim report As New StaticReport(Client, MyRepositoryFile.DisplayFile)
        report.IsTempStaticReport = True
        If Not report.IsValidDocument Then Return Nothing
        Return report
    End Function

    ''' <summary>
    ''' The Workspace panel's Create Report...: the reports of the static report generator in one
    ''' static report file named in the dialog (as Save As > Static Report asks for it), registered
    ''' and run, or listed in the local repository.
    ''' </summary>
    Friend Sub CreateStaticReport(ByVal MyReports As IEnumerable(Of QueryStaticReport))
        If Client Is Nothing OrElse Not MyReports.Any() Then Exit Sub
        Dim MyDialog As New DialogCreateFile
        DialogCreateFile.LocationList.Source1 = "SR"
        MyDialog.ItemExtension = STATIC_REPORT_EXTENSION
        MyDialog.ItemName = MyReports.First().ItemName
        MyDialog.RegisteredLocation = Client.StaticReportDirectory
        MyDialog.ItemLocation = If(FormMain.MainForm.CPConfiguration.StaticReportDirectory = "", Client.StaticReportDirectory, FormMain.MainForm.CPConfiguration.StaticReportDirectory)
        MyDialog.ShowDialog(FormMain.MainForm)
        Dim MyFile As String = MyDialog.ItemFile
        Dim MyRegister As Boolean = MyDialog.Register
        Dim MyOk As Boolean = MyDialog.DialogOk AndAlso MyDialog.ItemName <> ""
        MyDialog.Close()
        MyDialog.Dispose()
        If Not MyOk Then Exit Sub
        Dim MyXmlDoc As New GarroTix.Orion.Core.CubePlayerXmlDocument
        Dim MyRoot As System.Xml.XmlElement = MyXmlDoc.CreateElement("StaticReport")
        MyRoot.SetAttribute("name", Path.GetFileNameWithoutExtension(MyFile))
        MyRoot.SetAttribute("description", "")
        MyXmlDoc.AppendChild(MyRoot)
        MyXmlDoc.InsertBefore(MyXmlDoc.CreateXmlDeclaration("1.0", "UTF-16", ""), MyRoot)
        MyRoot.AppendChild(MyXmlDoc.CreateElement("QueryStaticReports")).InnerXml = String.Concat(MyReports.Select(Function(r) r.GetOuterXML()))
        MyXmlDoc.Save(MyFile)
        If MyRegister Then AddExistingStaticReport(New FileInfo(MyFile)) Else FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.AddFile(MyFile)
    End Sub

    ''' <summary>Shows a registered report at MyIndex (at the end when out of range).</summary>
    Friend Sub AddStaticReport_StartUp(ByVal MyItem As StaticReport, Optional ByVal MyOpenItem As Boolean = False, Optional ByVal MyIndex As Integer = -1)
        If MyItem Is Nothing Then Exit Sub
        Dim node As New TreeNode(MyItem.ItemName, STATIC_REPORT_IMAGE, STATIC_REPORT_IMAGE) With {.Tag = MyItem}
        If MyIndex >= 0 AndAlso MyIndex <= TreeViewControl.Nodes.Count Then
            TreeViewControl.Nodes.Insert(MyIndex, node)
        Else
            TreeViewControl.Nodes.Add(node)
        End If
        TreeViewControl.SelectedNode = node
        If MyOpenItem Then ExecuteItem(MyItem)
    End Sub

    Friend Sub AddStaticReport(ByVal MyItem As StaticReport, ByVal MyOpenItem As Boolean, ByVal MyIndex As Integer, ByVal MyDescription As String)
        AddStaticReport_StartUp(MyItem, MyOpenItem, MyIndex)
    End Sub

    ''' <summary>Sets FindNode to the node of MyItem (the same object, or the same name).</summary>
    Friend Sub FindTreeNode(ByVal MyItem As StaticReport, Optional ByVal MyNodes As TreeNodeCollection = Nothing, Optional ByVal MySelectNode As Boolean = False)
        If MyItem Is Nothing Then Exit Sub
        If MyNodes Is Nothing Then MyNodes = TreeViewControl.Nodes
        For Each node As TreeNode In MyNodes
            Dim report As StaticReport = TryCast(node.Tag, StaticReport)
            If report IsNot Nothing AndAlso (report Is MyItem OrElse String.Equals(report.ItemName, MyItem.ItemName, StringComparison.OrdinalIgnoreCase)) Then
                mvarFindNode = node
                If MySelectNode Then TreeViewControl.SelectedNode = node
                Exit Sub
            End If
            FindTreeNode(MyItem, node.Nodes, MySelectNode)
            If mvarFindNode IsNot Nothing Then Exit Sub
        Next
    End Sub

#End Region

#Region " Commands "

    Private ReadOnly Property SelectedReport() As StaticReport
        Get
            If TreeViewControl.SelectedNode Is Nothing Then Return Nothing
            Return TryCast(TreeViewControl.SelectedNode.Tag, StaticReport)
        End Get
    End Property

    ''' <summary>Opens every report of the static report in its window (the Reports page is left as it is).</summary>
    Friend Sub ExecuteItem(ByVal MyItem As StaticReport)
        If MyItem Is Nothing OrElse MyItem.QueryStaticReports Is Nothing Then Exit Sub
        ' A report registered at start-up or from its file holds its reports once the file is read.
        If MyItem.QueryStaticReports.Count = 0 Then MyItem = New StaticReport(Client, MyItem.ItemFile)
        Dim generator As StaticReportGenerator = FormMain.MainForm.DCWorkspaceExplorer.StaticReportGeneratorControl
        FormMain.MainForm.Cursor = Cursors.WaitCursor
        Try
            For Each report As QueryStaticReport In MyItem.QueryStaticReports
                generator.ExecuteItem(report)
            Next
        Finally
            FormMain.MainForm.Cursor = Cursors.Default
        End Try
    End Sub

    Public Sub OnMenuExecuteItem(ByVal sender As Object, ByVal e As EventArgs)
        ExecuteItem(SelectedReport)
    End Sub

    ''' <summary>F5: reads the selected report's file again and runs it.</summary>
    Public Sub OnMenuExecuteItem_F5(ByVal sender As Object, ByVal e As EventArgs)
        Dim report As StaticReport = SelectedReport
        If report Is Nothing Then Exit Sub
        Dim fresh As New StaticReport(Client, report.ItemFile)
        If fresh.IsValidDocument Then ExecuteItem(fresh) Else ExecuteItem(report)
    End Sub

    Public Sub OnMenuEdit(ByVal sender As Object, ByVal e As EventArgs)
        If SelectedReport Is Nothing Then Exit Sub
        FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.EditStaticReport(SelectedReport)
    End Sub

    Public Sub OnMenuRename(ByVal sender As Object, ByVal e As EventArgs)
        Dim report As StaticReport = SelectedReport
        If report Is Nothing Then Exit Sub
        Dim names As New List(Of String)
        For Each other As StaticReport In Client.StaticReports
            names.Add(other.ItemName)
        Next
        Dim newName As String = Nothing
        Using dialog As New DialogRenameItem(report.ItemName, names)
            dialog.ShowDialog(FormMain.MainForm)
            If dialog.DialogOk Then newName = dialog.NewName
        End Using
        If String.IsNullOrEmpty(newName) OrElse newName = report.ItemName Then Exit Sub
        Dim errorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        If Client.RenameStaticReport(report, newName, errorInfo) Then TreeViewControl.SelectedNode.Text = report.ItemName
    End Sub

    Public Sub OnMenuDelete(ByVal sender As Object, ByVal e As EventArgs)
        Dim report As StaticReport = SelectedReport
        If report Is Nothing Then Exit Sub
        If MessageBox.Show("Remove the static report '" & report.ItemName & "'?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub
        Dim errorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        If Client.UnRegisterStaticReport(report, errorInfo) Then TreeViewControl.SelectedNode.Remove()
    End Sub

    Public Sub OnMenuMail(ByVal sender As Object, ByVal e As EventArgs)
        Dim report As StaticReport = SelectedReport
        If report Is Nothing Then Exit Sub
        FormMain.MainForm.Cursor = Cursors.WaitCursor
        FormMain.MainForm.MailFromAnyWhere(Me, EventArgs.Empty, report.ItemFile)
        FormMain.MainForm.StatusBarSetPanelStatusOFF()
    End Sub

    Private Sub OnMenuProperties(ByVal sender As Object, ByVal e As EventArgs)
        If SelectedReport IsNot Nothing Then ShowProperties.ShowProperty(SelectedReport)
    End Sub

    Protected Overrides Sub OnTreeViewControlDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        ExecuteItem(SelectedReport)
    End Sub

    ''' <summary>
    ''' A report node is dragged with the left button as a copy, its report stored under its exact
    ''' Type, as the dashboard explorer drags a dashboard (the control panel takes it as a tile).
    ''' </summary>
    Protected Overrides Sub OnTreeViewItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)
        If e.Button <> MouseButtons.Left OrElse Not TypeOf e.Item Is TreeNode Then Exit Sub
        Dim MyReport As Object = CType(e.Item, TreeNode).Tag
        If MyReport Is Nothing OrElse MyReport.GetType IsNot GetType(StaticReport) Then Exit Sub
        Dim MyData As New DataObject
        MyData.SetData(GetType(StaticReport), MyReport)
        TreeViewControl.DoDragDrop(MyData, DragDropEffects.Copy)
    End Sub

#End Region

End Class

End Namespace
