' Provides the find, replace and go-to-line routines, the context-menu handlers and the close
' logic for the MDX query editor document. Find, FindNext, Replace and ReplaceAll share the last
' regex and match start, the replacement count and the replace-all flag, so a Replace call behaves
' differently when ReplaceAll drives it. The two VratiMDX_CPGO functions rewrite one statement of
' a batch and join the statements back into one text. OnClose cancels queued grid work, closes
' helper windows, hides and closes this content, and then activates whatever remains in the same
' dock pane.
Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Xml.XPath
Imports System.Text.RegularExpressions
Imports GarroTix.Orion.Core

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.CP3.Expressions
Imports GarroTix.Forms
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Imports GarroTix.WinForms

Imports GarroTix.Utility.Localization
Imports GarroTix.Utility.Documents
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Cellset


Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMDXQuerySource
    Inherits GarroTix.DockingManager.DockContent
    Implements ISavableDocument

    ''' <summary>
    ''' The statement held in MDXdio is rewritten by AddWithMember with Wstring, and the batch is
    ''' rebuilt from MDXArrayPublic with that rewritten text at position MDXindex. Each later
    ''' statement is preceded by two newlines, BatchJobSeparator and two newlines. For example, with
    ''' three statements and MDXindex 1 the result is MDX &amp; s0 &amp; sep &amp; MDXdio &amp; sep
    ''' &amp; s2, where sep is that separator block. If AddWithMember throws, an empty string is
    ''' returned instead of a partial batch.
    ''' </summary>
    Private Function VratiMDX_CPGO(ByVal MDX As String, ByVal Wstring As String) As String
        Try
            MDXdio = AddWithMember(MDXdio, Wstring)
        Catch ex As Exception
            MDX = ""
            Return MDX
        End Try

        If 0 <> MDXindex Then
            MDX = MDX & MDXArrayPublic(0).Trim()
        Else
            MDX = MDX & MDXdio.Trim()
        End If

        For i As Integer = 1 To MDXArrayPublic.Length - 1

            If i <> MDXindex Then
                MDX = MDX & ControlChars.NewLine + ControlChars.NewLine + BatchJobSeparator + ControlChars.NewLine + ControlChars.NewLine & MDXArrayPublic(i).Trim()
            Else
                MDX = MDX & ControlChars.NewLine + ControlChars.NewLine + BatchJobSeparator + ControlChars.NewLine + ControlChars.NewLine & MDXdio.Trim()
            End If

        Next
        Return MDX

    End Function


    ''' <summary>
    ''' Builds the batch the same way as VratiMDX_CPGO, but the statement at MDXindex is first
    ''' rewritten by AddWithSet instead of AddWithMember; a failure also returns an empty string.
    ''' </summary>
    Private Function VratiMDX_CPGO_Set(ByVal MDX As String, ByVal Wstring As String) As String

        Try
            MDXdio = AddWithSet(MDXdio, Wstring)
        Catch ex As Exception
            MDX = ""
            Return MDX

        End Try

        If 0 <> MDXindex Then
            MDX = MDX + MDXArrayPublic(0).Trim()
        Else
            MDX = MDX + MDXdio.Trim()
        End If
        For i As Integer = 1 To MDXArrayPublic.Length - 1

            If i <> MDXindex Then
                MDX = MDX & ControlChars.NewLine + ControlChars.NewLine + BatchJobSeparator + ControlChars.NewLine + ControlChars.NewLine & MDXArrayPublic(i).Trim()

            Else
                MDX = MDX & ControlChars.NewLine + ControlChars.NewLine + BatchJobSeparator + ControlChars.NewLine + ControlChars.NewLine & MDXdio.Trim()

            End If
        Next
        Return MDX
    End Function

    ''' <summary>
    ''' Moves the caret column right by the length of TempTekstDesno and adds the same length to
    ''' buflen before inserting StoTo, so the insert lands past that text.
    ''' </summary>
    Private Sub PutItDown(ByVal StoTo As String, ByVal buflen As Integer, ByVal TempTekstDesno As String, ByVal IsEmode As Boolean)

        MdxQueryEditor.ActiveTextAreaControl.TextArea.Caret.Column += TempTekstDesno.Length
        buflen += TempTekstDesno.Length
        MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(StoTo, buflen, IsEmode)
    End Sub

    ''' <summary>
    ''' Inserts StoTo with buflen unchanged, so it does not move the caret or add TempTekstDesno's
    ''' length.
    ''' </summary>
    Private Sub ReplacePartOftext(ByVal StoTo As String, ByVal buflen As Integer, ByVal TempTekstDesno As String, ByVal IsEmode As Boolean)
        MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(StoTo, buflen, IsEmode)
    End Sub

    ''' <summary>
    ''' Clears the whole editor and puts the caret back at column 0 before inserting, so StoTo
    ''' becomes the only text; buflen is shifted by TempTekstDesno's length as in PutItDown.
    ''' </summary>
    Private Sub ReplaceText(ByVal StoTo As String, ByVal buflen As Integer, ByVal TempTekstDesno As String, ByVal IsEmode As Boolean)

        MdxQueryEditor.Text = ""
        MdxQueryEditor.ActiveTextAreaControl.TextArea.Caret.Column = 0

        buflen += TempTekstDesno.Length
        MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(StoTo, buflen, IsEmode)

    End Sub

    ''' <summary>
    ''' An empty editor is left alone. If FormatMdxSyntax throws, the handler exits and the original
    ''' text stays in place.
    ''' </summary>
    Private Sub MenuOptimize_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuOptimize.Click
        If (MdxQueryEditor.Text.Length <= 0) Then
            Exit Sub
        End If
        Dim Temp As String = MdxQueryEditor.Text
        Try
            Temp = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.FormatMdxSyntax(Temp)
        Catch ex As Exception
            Exit Sub
        End Try

        ' The formatted text goes in by selecting the whole document and inserting over that
        ' selection. The caret then returns to offset 0 and the main form menus are refreshed for
        ' the changed text.
        Dim sa As New ICSharpCode.TextEditor.Actions.SelectWholeDocument
        sa.Execute(MdxQueryEditor.ActiveTextAreaControl.TextArea)
        MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(Temp)
        MdxQueryEditor.SetPosition(0)
        SetMainFormMenus()

    End Sub

    ''' <summary>
    ''' Errors from the comment toggle are swallowed, so a failed toggle leaves the text as it was
    ''' and raises nothing.
    ''' </summary>
    Private Sub MenuComment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuComment.Click
        Try
            Dim sa As New ICSharpCode.TextEditor.Actions.ToggleComment
            sa.Execute(MdxQueryEditor.ActiveTextAreaControl.TextArea)
        Catch ex As Exception
        End Try
        Exit Sub
    End Sub

    Private Sub MenuFolding_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFolding.Click
        Try
            Dim sa As New ICSharpCode.TextEditor.Actions.ToggleAllFoldings
            sa.Execute(MdxQueryEditor.ActiveTextAreaControl.TextArea)
        Catch ex As Exception
        End Try
        Exit Sub
    End Sub

    ''' <summary>
    ''' The secondary text area's mouse and key handlers are detached before Split and attached
    ''' again afterwards. This way the secondary area that exists after Split is hooked once and
    ''' never twice, and nothing is attached when there is no secondary area.
    ''' </summary>
    Private Sub MenuSplit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuSplit.Click

        Try
            If Not (MdxQueryEditor.SecondaryActiveTextAreaControl Is Nothing) AndAlso Not (MdxQueryEditor.SecondaryActiveTextAreaControl.TextArea Is Nothing) Then
                RemoveHandler MdxQueryEditor.SecondaryActiveTextAreaControl.TextArea.MouseUp, New MouseEventHandler(AddressOf OnSecondaryTextAreaMouseUp)
                RemoveHandler MdxQueryEditor.SecondaryActiveTextAreaControl.TextArea.MouseDown, New MouseEventHandler(AddressOf OnSecondaryTextAreaMouseDown)

                RemoveHandler MdxQueryEditor.SecondaryActiveTextAreaControl.TextArea.KeyUp, New KeyEventHandler(AddressOf OnSecondaryTextAreaKeyUp)
                RemoveHandler MdxQueryEditor.SecondaryActiveTextAreaControl.TextArea.KeyDown, New KeyEventHandler(AddressOf OnSecondaryTextAreaKeyDown)
            End If

        Catch ex As Exception

        End Try

        MdxQueryEditor.Split()

        Try
            If Not (MdxQueryEditor.SecondaryActiveTextAreaControl Is Nothing) AndAlso Not (MdxQueryEditor.SecondaryActiveTextAreaControl.TextArea Is Nothing) Then
                AddHandler MdxQueryEditor.SecondaryActiveTextAreaControl.TextArea.MouseUp, New  _
                                                                  MouseEventHandler(AddressOf OnSecondaryTextAreaMouseUp)
                AddHandler MdxQueryEditor.SecondaryActiveTextAreaControl.TextArea.MouseDown, New  _
                                                                 MouseEventHandler(AddressOf OnSecondaryTextAreaMouseDown)

                AddHandler MdxQueryEditor.SecondaryActiveTextAreaControl.TextArea.KeyUp, New  _
                                                                 KeyEventHandler(AddressOf OnSecondaryTextAreaKeyUp)
                AddHandler MdxQueryEditor.SecondaryActiveTextAreaControl.TextArea.KeyDown, New  _
                                                                 KeyEventHandler(AddressOf OnSecondaryTextAreaKeyDown)
            End If

        Catch ex2 As Exception

        End Try
        Exit Sub
    End Sub
    ''' <summary>
    ''' Two dialogs run in turn. The first chooses an inner query group for the current cube; if it
    ''' is cancelled or throws, selectedGroup stays Nothing and the method returns. The second opens
    ''' an inner query editor for that group, seeded with the editor's selected text as its command.
    ''' </summary>
    Private Sub OnMenuCreateInnerQuery(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCreateInnerQuery.Click
        Dim selectedGroup As CPInnerQueryGroup = Nothing
        Try
            Dim cub As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = Me.QueryEditor.Cube
            Dim dg As New DialogSelectInnerQueryGroup(cub)
            dg.ImageList16 = FormMain.MainForm.ImageList16
            dg.ImageList16Olap = FormMain.MainForm.ImageList16Olap
            dg.InitailiseControlState()
            dg.SetButtonIcons()
            dg.ShowDialog(Me)
            dg.SendToBack()
            FormMain.MainForm.FocusEnsure()
            If dg.DialogOk Then
                selectedGroup = dg.CPInnerQueryGroup
            End If
            dg.Close()
            dg.Dispose()
            dg = Nothing
        Catch ex As Exception

        End Try

        If (selectedGroup Is Nothing) Then
            Return
        End If

        Try
            Dim innerQuery As CPInnerQuery = Nothing


            Dim dg As New DialogInnerQueryEditor(selectedGroup)
            dg.ImageList16 = FormMain.MainForm.ImageList16
            dg.ImageList16Olap = FormMain.MainForm.ImageList16Olap
            dg.MdxCommand = Me.MdxQueryEditor.SelectedText
            dg.InitialiseControlState()
            dg.ShowDialog(Me)
            dg.SendToBack()
            FormMain.MainForm.FocusEnsure()
            If Not dg Is Nothing AndAlso dg.DialogOk Then
                innerQuery = dg.CPInnerQuery
            End If
            dg.Close()
            dg.Dispose()
            dg = Nothing
        Catch Ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' The regex runs on the text from MyStartPos onward, so each match index is relative and
    ''' MyStartPos is added back to get a document offset. Example: MyStartPos 10 and a 3-character
    ''' match at index 5 select offsets 15 to 18, place the caret at 18 and return 18. The regex and
    ''' the match start 15 are stored for FindNext. When there is no match, a message is shown and 0
    ''' is returned. An exception, such as a start beyond the text length making Substring throw, is
    ''' swallowed, so the function returns the default 0.
    ''' </summary>
    Friend Function Find(ByRef MyRegex As Regex, ByVal MyStartPos As Integer) As Integer
        Try
            Dim TempString As String = MdxQueryEditor.Text.Substring(MyStartPos)
            Dim TempMatch As Match = MyRegex.Match(TempString)
            If TempMatch.Success Then
                Dim line As Integer = MdxQueryEditor.Document.GetLineNumberForOffset(TempMatch.Index + MyStartPos)
                MdxQueryEditor.ActiveTextAreaControl.TextArea.ScrollTo(line)
                MdxQueryEditor.Select(TempMatch.Index + MyStartPos, TempMatch.Length)
                mvarFindNextRegex = MyRegex
                mvarFindNextStartPos = TempMatch.Index + MyStartPos
                MdxQueryEditor.SetPosition(TempMatch.Index + TempMatch.Length + MyStartPos)
                Return TempMatch.Index + TempMatch.Length + MyStartPos
            Else

                MessageBox.Show("The specified text was not found.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return 0
            End If
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Searches again from one past the previous match start rather than from its end, so the same
    ''' match is not found twice and a match overlapping it can still be found. Nothing happens
    ''' before a first successful Find.
    ''' </summary>
    Friend Sub FindNext()
        If Not mvarFindNextRegex Is Nothing Then
            Find(mvarFindNextRegex, mvarFindNextStartPos + 1)
        End If
    End Sub

    Friend Function Replace(ByRef MyRegex As Regex, ByVal MyStartPos As Integer, ByVal MyReplaceWith As String, Optional ByVal MyFire As Boolean = True) As Integer
        Try
            ' With a selection that the regex matches in full, the selected text itself is
            ' replaced and the search goes on from the end of the replacement.
            If Not IsItReplaceAll AndAlso MdxQueryEditor.SelectedText.Length > 0 AndAlso MyRegex.Match(MdxQueryEditor.SelectedText).Value = MdxQueryEditor.SelectedText Then

                Dim offset As Integer = MdxQueryEditor.ActiveTextAreaControl.SelectionManager.SelectionCollection(0).Offset
                Dim length As Integer = MdxQueryEditor.SelectedText.Length
                MdxQueryEditor.Document.Replace(offset, length, MyReplaceWith)
                SetMainFormMenus()
                NumberOfChange += 1
                Return Find(MyRegex, MyReplaceWith.Length + offset)

            End If
            ' Otherwise the first match at or after MyStartPos is replaced. The value returned is
            ' the match end in the text as it was before the replacement, not the end of the
            ' inserted text; ReplaceAll corrects for the length change.
            Dim TempString As String = MdxQueryEditor.Text.Substring(MyStartPos)
            Dim TempMatch As Match = MyRegex.Match(TempString)
            If TempMatch.Success Then
                MdxQueryEditor.Document.Replace(TempMatch.Index + MyStartPos, TempMatch.Length, MyReplaceWith)
                SetMainFormMenus()
                NumberOfChange += 1
                Return TempMatch.Index + TempMatch.Length + MyStartPos
            Else
                ' MyFire True is a single replace: the failure is reported and the count is reset.
                ' With MyFire False, nothing is shown while IsItReplaceAll is set, because
                ' ReplaceAll reports the total itself. Outside replace-all, the accumulated count
                ' is shown instead.
                If MyFire Then
                    MessageBox.Show("The specified text was not found.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    NumberOfChange = 0
                    Return 0
                Else

                    If Not IsItReplaceAll Then

                        If NumberOfChange > 0 Then
                            MessageBox.Show(NumberOfChange.ToString + " replacement occured.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            MessageBox.Show("The specified text was not found.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

                        End If

                    End If
                    Return 0
                End If


            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' IsItReplaceAll makes Replace skip its selection branch and its own messages, and each call
    ''' starts at pos. Example: a 3-character match at offset 4 replaced by 5 characters returns 7,
    ''' and the text grows by 2, so pos becomes 9, the end of the inserted text. A return of 0 means
    ''' no further match and ends the loop.
    ''' </summary>
    Friend Sub ReplaceAll(ByRef MyRegex As Regex, ByVal MyReplaceWith As String)
        Try
            Dim pos As Integer = 0

            NumberOfChange = 0
            IsItReplaceAll = True
            ' pos moves past each inserted replacement, so replaced text is not searched again. The
            ' loop bound is read once from the length at entry, which caps the number of passes even if
            ' a replacement creates new matches.
            For i As Integer = 0 To MdxQueryEditor.Text.Length
                Dim lenBefore As Integer = MdxQueryEditor.Text.Length
                Dim Retval As Integer = Replace(MyRegex, pos, MyReplaceWith, False)
                If Retval = 0 Then Exit For
                pos = Retval + MdxQueryEditor.Text.Length - lenBefore
            Next
            If NumberOfChange > 0 Then
                MessageBox.Show(NumberOfChange.ToString + " replacement(s) occured.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception

        End Try

        ' Both fields are reset after the Try block, so they are cleared even when a Replace call
        ' throws inside the loop.
        NumberOfChange = 0
        IsItReplaceAll = False

    End Sub

    ''' <summary>
    ''' MyLine is 1-based and converted to the document's 0-based line index. Numbers outside 1 to
    ''' TotalNumberOfLines are ignored without a message.
    ''' </summary>
    Friend Sub GotoLine(ByVal MyLine As Integer)
        Try
            If MyLine >= 1 AndAlso MyLine <= MdxQueryEditor.Document.TotalNumberOfLines Then
                Dim start As Integer = MdxQueryEditor.Document.GetLineSegment(MyLine - 1).Offset
                Dim length As Integer = MdxQueryEditor.Document.GetLineSegment(MyLine - 1).Length
                MdxQueryEditor.ActiveTextAreaControl.TextArea.ScrollTo(MyLine - 1)
                ' An empty line has length 0, so the selection is widened to one character so that
                ' it is not empty.
                If length = 0 Then length += 1
                MdxQueryEditor.Select(start, length)
                MdxQueryEditor.SetLine(MyLine - 1)

            End If
        Catch ex As Exception

        End Try


    End Sub

    Friend Sub GotoLine()
        Try
            Dim line As Integer = MdxQueryEditor.GetLineFromCharIndex(MdxQueryEditor.SelectionStart)
            line += 1
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Closing from the docking framework goes through the same path as the Close menu item.
    ''' </summary>
    Public Overrides Sub CloseContent()
        OnClose(Nothing, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' IsClosing is set first so that other code can tell the form is closing while this method
    ''' runs. When the grid blocks the form, each result tab whose Tag is a Guid contributes that
    ''' Guid, and the whole list goes to SimpleThreadQueue.KillRange in a single call.
    ''' </summary>
    Public Sub OnClose(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        IsClosing = True

        If Me.IsBlockedByGrid Then
            Dim GuidList As New List(Of Guid)
            Dim TypeOfGuid As Type = GetType(System.Guid)
            For Each Page As TabPage In Me.tabResults.TabPages
                If Page.Tag IsNot Nothing Then
                    If Page.Tag.GetType Is TypeOfGuid Then
                        GuidList.Add(CType(Page.Tag, Guid))

                    End If
                End If
            Next
            If GuidList.Count > 0 Then SimpleThreadQueue.Instance.KillRange(GuidList)
        End If

        ' The dimension tab's finder window is closed, disposed and cleared; an error there does
        ' not stop the rest of the close sequence.
        Try
            If Not Me.StandardDimensionTab Is Nothing Then
                If Not StandardDimensionTab.finder Is Nothing Then
                    StandardDimensionTab.finder.Close()
                    StandardDimensionTab.finder.Dispose()
                    StandardDimensionTab.finder = Nothing
                End If

            End If
        Catch due As Exception

        End Try
        Try
            If Not mvarIntelliSenseForm Is Nothing Then
                mvarIntelliSenseForm.Close()
                mvarIntelliSenseForm.Dispose()
                mvarIntelliSenseForm = Nothing
            End If
            ' The pane is read before Hide and Close so that, once this content is gone, the
            ' pane's remaining active content can be activated. That is skipped when the pane is
            ' in an auto-hide state or has no active content.
            Dim mvarCurrentDockPane As GarroTix.DockingManager.DockPane = DockHandler.PanelPane
            DockHandler.Hide()


            ' Close is called only when the form is not already disposed; Hide runs in either
            ' case.
            If Not Me.IsDisposed Then
                DockHandler.Close()
            End If

            If mvarCurrentDockPane Is Nothing Then Exit Sub

            If Not FormMain.MainForm.IsDockStateAutoHide(mvarCurrentDockPane.DockState) AndAlso Not mvarCurrentDockPane.ActiveContent Is Nothing Then
                mvarCurrentDockPane.ActiveContent.DockHandler.Activate()
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The four menu items are disabled before anything else, so an exception part-way through
    ''' leaves them disabled rather than wrongly enabled. Captions then come from the localization
    ''' resources.
    ''' </summary>
    Public Overrides Sub InitialisePopupMenu()
        Try
            Me.MenuRun.Enabled = False
            Me.MenuClose.Enabled = False
            Me.MenuCloseAll.Enabled = False
            Me.MenuCloseAllExceptMe.Enabled = False

            Me.MenuRun.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_RUN
            Me.MenuDelete.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE
            Me.MenuClose.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_CLOSE
            Me.MenuCloseAll.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_WINDOW_CLOSE_ALL_DOCUMENTS
            Me.MenuCloseAllExceptMe.Text = My.Resources.CubePlayerLocalization.ELEMENT_CLOSE_ALL_BUT_THIS
            Me.MenuTabClose.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_CLOSE

            Me.MenuTabEdit.Text = My.Resources.CubePlayerLocalization.MENU_EDIT
            Me.MenuTabNewWindow.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_WINDOWS_NEW_WINDOW
            Me.MenuTabExportExcel.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_EXPORT_TO_EXCEL


            ' Run is enabled only when the command holds non-blank text. Close All and Close All
            ' But This need more than one visible content in the pane: three contents with one
            ' hidden give n = 2 and enable both. A pane with a single content leaves them
            ' disabled.
            Me.MenuRun.Enabled = Me.MdxQueryEditor.MdxCommand.Trim().Length > 0
            MenuClose.Enabled = True
            If Me.DockHandler.PanelPane IsNot Nothing AndAlso Me.DockHandler.PanelPane.Contents IsNot Nothing Then
                If DockHandler.PanelPane.Contents.Count > 1 Then
                    Dim n As Integer = 0
                    For Each dc As GarroTix.DockingManager.IDockContent In Me.DockHandler.PanelPane.Contents
                        If Not dc.DockHandler.IsHidden Then
                            n += 1

                        End If
                    Next
                    MenuCloseAll.Enabled = n > 1
                    MenuCloseAllExceptMe.Enabled = n > 1
                End If
            End If
        Catch ex As Exception


        End Try

    End Sub

    Private Sub MenuRun_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuRun.Click
        Execute(Nothing)
    End Sub

    Private Sub MenuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuClose.Click
        OnClose(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' FindNode is cleared before FindTreeNode so that a result left over from an earlier search
    ''' cannot select the node to delete. DeleteItem runs only when this query's node was found in
    ''' the workspace explorer.
    ''' </summary>
    Private Sub MenuDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDelete.Click
        If Me.QueryEditor Is Nothing Then Return
        If FormMain.MainForm.DCWorkspaceExplorer IsNot Nothing AndAlso FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl IsNot Nothing Then
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode = Nothing
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindTreeNode(Me.QueryEditor, Nothing, True)
            If Not FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode Is Nothing Then
                FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.DeleteItem(Me.QueryEditor, FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode)
            End If

        End If
    End Sub

    ''' <summary>
    ''' The pane's contents are copied into a separate list first, so closing documents does not
    ''' change the collection that is being enumerated. The copy, which includes this form itself,
    ''' is then passed to CloseDocumentsForThisPanel.
    ''' </summary>
    Private Sub MenuCloseAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCloseAll.Click
        Try
            If Not Me.DockHandler.PanelPane Is Nothing AndAlso Not Me.DockHandler.PanelPane.Contents Is Nothing Then
                If DockHandler.PanelPane.Contents.Count > 0 Then
                    Dim dockcontents As ArrayList = New ArrayList()
                    For Each dc As GarroTix.DockingManager.IDockContent In Me.DockHandler.PanelPane.Contents
                        dockcontents.Add(dc)
                    Next
                    If dockcontents.Count = 0 Then Return

                    FormMain.MainForm.CloseDocumentsForThisPanel(dockcontents, False)
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub


End Class
End Namespace
