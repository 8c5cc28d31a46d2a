Imports GarroTix.Connectors.MSOlap80.ErrorInfo

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class ReportingServicesExplorer

    ''' <summary>
    ''' Connects the selected server (MenuConnect, Refresh and running a report of a server not yet
    ''' connected) and lists its folders and reports. A failed connection is reported, and the
    ''' node is left empty.
    ''' </summary>
    Private Sub OnMenuConnect(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.SelectedNode Is Nothing OrElse Me.SelectedNode.Tag Is Nothing Then Exit Sub
        If Not Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Server) Then Exit Sub
        Dim MyServer As ReportingServices.ObjectModel.Server = DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Server)
        FormMain.MainForm.Cursor = Cursors.WaitCursor
        Try
            If Not MyServer.IsConnected Then
                Dim MyError As VirtualErrorInfoBase = Nothing
                MyServer.Connect_OLD(Nothing, MyError)
                If Not MyServer.IsConnected Then
                    If MyError IsNot Nothing Then MessageBox.Show(MyError.Description, MyError.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If
            Me.SelectedNode.Nodes.Clear()
            Me.AddFoldersandReports(Me.SelectedNode)
            Me.SelectedNode.Expand()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            FormMain.MainForm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Lists the children of a server or folder node (folders, then reports, each with the
    ''' placeholder so it loads when expanded) or of a report node (its data sets, which can be
    ''' run).
    ''' </summary>
    Private Sub AddFoldersandReports(ByVal MyParentNode As TreeNode)
        If MyParentNode Is Nothing OrElse MyParentNode.Tag Is Nothing Then Exit Sub
        Dim MyItems As ReportingServices.ObjectModel.CatalogItems = Nothing
        Select Case True
            Case MyParentNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Server)
                MyItems = DirectCast(MyParentNode.Tag, ReportingServices.ObjectModel.Server).CatalogItems
            Case MyParentNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Folder)
                MyItems = DirectCast(MyParentNode.Tag, ReportingServices.ObjectModel.Folder).CatalogItems
            Case MyParentNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Report)
                ' The report's data sources and parameters are read first: its data sets' queries
                ' find their data source and parameters among them when run.
                DirectCast(MyParentNode.Tag, ReportingServices.ObjectModel.Report).GetReportDataSources()
                DirectCast(MyParentNode.Tag, ReportingServices.ObjectModel.Report).GetReportParameters()
                For Each MyDataSet As ReportingServices.ObjectModel.ReportDataSet In DirectCast(MyParentNode.Tag, ReportingServices.ObjectModel.Report).GetReportDataSets()
                    Dim MyDataSetNode As New TreeNode(MyDataSet.Name, 102, 102)
                    MyDataSetNode.Tag = MyDataSet
                    MyParentNode.Nodes.Add(MyDataSetNode)
                Next
        End Select
        If MyItems Is Nothing Then Exit Sub
        For Each MyItem As Object In MyItems
            Dim MyNode As TreeNode = Nothing
            If MyItem.GetType() Is GetType(ReportingServices.ObjectModel.Folder) Then
                Me.AddFolder(MyParentNode, DirectCast(MyItem, ReportingServices.ObjectModel.Folder))
                MyNode = MyParentNode.Nodes(MyParentNode.Nodes.Count - 1)
            ElseIf MyItem.GetType() Is GetType(ReportingServices.ObjectModel.Report) Then
                MyNode = New TreeNode(DirectCast(MyItem, ReportingServices.ObjectModel.Report).Name, 112, 112)
                MyNode.Tag = MyItem
                MyParentNode.Nodes.Add(MyNode)
            End If
            If MyNode IsNot Nothing Then MyNode.Nodes.Add(New TreeNode(DUMMY_NODE_CAPTION))
        Next
    End Sub

End Class
End Namespace
