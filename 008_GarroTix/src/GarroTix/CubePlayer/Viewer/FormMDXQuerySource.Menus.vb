' The MDX editor's menu items, its error list and its cancel button: the commands they run.
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMDXQuerySource

    ''' <summary>
    ''' As MenuCloseAll, without this document.
    ''' </summary>
    Private Sub MenuCloseAllExceptMe_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCloseAllExceptMe.Click
        If Me.DockHandler.PanelPane Is Nothing OrElse Me.DockHandler.PanelPane.Contents Is Nothing Then Exit Sub
        Dim dockcontents As New ArrayList
        For Each dc As GarroTix.DockingManager.IDockContent In Me.DockHandler.PanelPane.Contents
            If dc IsNot Me Then dockcontents.Add(dc)
        Next
        If dockcontents.Count = 0 Then Exit Sub
        FormMain.MainForm.CloseDocumentsForThisPanel(dockcontents, False)
    End Sub

    Friend Sub OnMenuCopy(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCopy.Click
        Dim MyText As String = Me.MdxQueryEditor.ActiveTextAreaControl.SelectionManager.SelectedText
        If String.IsNullOrEmpty(MyText) Then Exit Sub
        Clipboard.SetText(MyText)
        SetMainFormMenus()
    End Sub

    Friend Sub OnMenuCut(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCut.Click
        Dim MyText As String = Me.MdxQueryEditor.ActiveTextAreaControl.SelectionManager.SelectedText
        If String.IsNullOrEmpty(MyText) Then Exit Sub
        Clipboard.SetText(MyText)
        Me.MdxQueryEditor.ActiveTextAreaControl.SelectionManager.RemoveSelectedText()
        Me.MdxQueryEditor.MdxCommand = Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.Document.TextContent
        SetMainFormMenus()
    End Sub

    Private Sub MenuCheckSyntax_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCheckSyntax.Click
        CheckSyntax(True)
    End Sub

    ''' <summary>
    ''' Stops the query that runs in the background; ButtonCancel.Tag holds it while it runs.
    ''' </summary>
    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        If TypeOf Me.ButtonCancel.Tag Is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPAsynQuery Then
            CType(Me.ButtonCancel.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPAsynQuery).CancelQuery()
        End If
    End Sub

    Private Sub MenuErrorClearAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuErrorClearAll.Click
        Me.lvErrors.Items.Clear()
    End Sub

    Private Sub MenuErrorDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuErrorDelete.Click
        For Each MyItem As ListViewItem In Me.lvErrors.SelectedItems
            Me.lvErrors.Items.Remove(MyItem)
        Next
    End Sub

    ''' <summary>
    ''' The error menu's items follow the list: Clear All needs an error, Delete a selected one.
    ''' </summary>
    Private Sub lvErrors_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lvErrors.MouseDown
        Me.MenuErrorClearAll.Enabled = Me.lvErrors.Items.Count > 0
        Me.MenuErrorDelete.Enabled = Me.lvErrors.SelectedItems.Count > 0
    End Sub

    Private Sub lvErrors_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lvErrors.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Me.MenuErrorDelete.Enabled = Me.lvErrors.SelectedItems.Count > 0
            Me.ErrorPopupMenu.Show(Me.lvErrors, e.Location)
        End If
    End Sub

    ''' <summary>
    ''' Puts the caret on the line and column of the error (both count from 1).
    ''' </summary>
    Private Sub lvErrors_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lvErrors.MouseDoubleClick
        If Me.lvErrors.SelectedItems.Count = 0 Then Exit Sub
        Dim MyItem As ListViewItem = Me.lvErrors.SelectedItems(0)
        Dim MyRow, MyColumn As Integer
        If MyItem.SubItems.Count > 2 AndAlso Integer.TryParse(MyItem.SubItems(1).Text, MyRow) AndAlso Integer.TryParse(MyItem.SubItems(2).Text, MyColumn) Then
            Me.MdxQueryEditor.ActiveTextAreaControl.JumpTo(MyRow - 1, MyColumn - 1)
        End If
        Me.MdxQueryEditor.Focus()
    End Sub

    ''' <summary>
    ''' F2: the line breaks of the selection (or of the whole query) are laid out again by pattern.
    ''' </summary>
    Private Sub MenuInsertFormat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuInsertFormat.Click
        OnMenuNewLine(sender, e)
    End Sub

    ''' <summary>
    ''' The selection goes into the query as an MDX function chosen in the function selector.
    ''' </summary>
    Private Sub MenuInsertMdxFunction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuInsertMdxFunction.Click
        If QueryEditor Is Nothing OrElse QueryEditor.Cube Is Nothing Then Exit Sub
        Dim Selector As New FormOlapFunctionSelector(QueryEditor.Cube)
        Selector.ImageList16 = FormMain.MainForm.ImageList16
        Selector.ImageList16Olap = FormMain.MainForm.ImageList16Olap
        Selector.SetButtonIcons()
        Selector.ShowDialog(Me)
        ' The selector joins the function's parts with "|".
        If Selector.DialogOk Then MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(Selector.ParserFunction.GetFunctionMdx(MdxQueryEditor.SelectedText).Replace("|", ""))
        Selector.Close()
        Selector.Dispose()
        FormMain.MainForm.FocusEnsure()
        CheckSyntax(False)
    End Sub

    ''' <summary>
    ''' A calculated member is made in its editor and written into the query's WITH clause.
    ''' </summary>
    Private Sub MenuInsertWithMember_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuInsertWithMember.Click
        If IntelliSenseForm Is Nothing Then Exit Sub
        IntelliSenseForm.ControlMember = True
        Try
            MenuCreateMember_Control_M(sender, e)
        Finally
            IntelliSenseForm.ControlMember = False
        End Try
    End Sub

    ''' <summary>
    ''' A calculated set is made in its editor and written into the query's WITH clause.
    ''' </summary>
    Private Sub MenuInsertWithSet_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuInsertWithSet.Click
        If IntelliSenseForm Is Nothing Then Exit Sub
        IntelliSenseForm.ControlSet = True
        Try
            MenuCreateSet_Control_S(sender, e)
        Finally
            IntelliSenseForm.ControlSet = False
        End Try
    End Sub

    ''' <summary>
    ''' The cube browser's pages: a chosen (or copied) item goes into the query at the caret,
    ''' Properties shows the item's properties, and the Insert menu's level functions, member
    ''' search and descendant levels write their MDX at the caret.
    ''' </summary>
    Private Sub OnDimensionSourceProperty(ByVal MySender As CalculatedDimensionSource, ByVal MyProperty As CalculatedDimensionSource.PropertyEnum, ByRef MyData As Object) Handles mvarStandardDimensionSource.PropertyChanged, mvarTimeDimensionSource.PropertyChanged, mvarMeasureDimensionSource.PropertyChanged, mvarNamedSetDimensionSource.PropertyChanged
        Dim MyMenu As ToolStripMenuItem = TryCast(MyData, ToolStripMenuItem)
        Select Case MyProperty
            Case CalculatedDimensionSource.PropertyEnum.AddSelectedItem
                DropItemOnEditor(MyData)
            Case CalculatedDimensionSource.PropertyEnum.Properties
                GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ShowProperty.ShowProperty(MyData, MySender.ImageList16)
            Case CalculatedDimensionSource.PropertyEnum.CopyLevelFunction
                ' The function's name is the item's text; its level is the Tag of the menu it sits in.
                If MyMenu Is Nothing OrElse MyMenu.OwnerItem Is Nothing Then Exit Sub
                Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = TryCast(MyMenu.OwnerItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
                If MyLevel Is Nothing OrElse QueryEditor Is Nothing Then Exit Sub
                Dim Selector As New FormOlapInnerFunctionSelector(QueryEditor.Cube, MyMenu.Text, "", MyLevel.Heirarchy.UniqueName)
                Selector.ImageList16 = FormMain.MainForm.ImageList16
                Selector.ImageList16Olap = FormMain.MainForm.ImageList16Olap
                Selector.SetButtonIcons()
                Selector.InitColors()
                Selector.ShowDialog(Me)
                If Selector.DialogOk AndAlso Selector.CPInnerFunction IsNot Nothing Then
                    Dim MyCPLevel As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel(MyLevel, True, True)
                    MyCPLevel.CPInnerFunction = Selector.CPInnerFunction
                    DropItemOnEditor(MyCPLevel.UniqueName)
                End If
                Selector.Close()
                Selector.Dispose()
                FormMain.MainForm.FocusEnsure()
            Case CalculatedDimensionSource.PropertyEnum.CopySearchLevelMembers
                If QueryEditor Is Nothing Then Exit Sub
                Dim Dialog As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectCubeMember(QueryEditor.Cube)
                Dialog.ShowDialog(Me)
                If Dialog.DialogOk AndAlso Dialog.Member IsNot Nothing Then DropItemOnEditor(Dialog.Member.UniqueName)
                Dialog.Dispose()
                FormMain.MainForm.FocusEnsure()
            Case CalculatedDimensionSource.PropertyEnum.CopyDrillDownMemberDescendantLevel
                ' The item's Tag is the level; the member is the Tag of the menu it sits in.
                If MyMenu Is Nothing OrElse MyMenu.OwnerItem Is Nothing Then Exit Sub
                Dim MyMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = TryCast(MyMenu.OwnerItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                Dim MyDescendantLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = TryCast(MyMenu.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
                If MyMember Is Nothing OrElse MyDescendantLevel Is Nothing Then Exit Sub
                DropItemOnEditor("Descendants(" & MyMember.UniqueName & ", " & MyDescendantLevel.UniqueName & ")")
        End Select
    End Sub

    ''' <summary>
    ''' Adds the edited query to the dynamic document generator, its MDX saved first.
    ''' </summary>
    Private Sub OnSaveAsDynamicDocument()
        If mvarQueryEditor Is Nothing Then Exit Sub
        OnSave(Nothing, EventArgs.Empty)
        FormMain.MainForm.DCWorkspaceExplorer.DocumentGeneratorControl.AddDocument(mvarQueryEditor)
    End Sub

End Class
End Namespace
