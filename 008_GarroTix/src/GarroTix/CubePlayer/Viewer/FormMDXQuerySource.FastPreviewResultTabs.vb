' Manages the result tabs of the MDX query form. A tab for a query still running is tagged with a
' Guid; FastPreviewInvoke marshals the finished result onto the UI thread, where
' FastPreviewCallback finds that tab, swaps its Tag for the ISimpleQuery and fills its grid from
' the XML result stream or shows the error text. ImageIndex doubles as tab state (46 pending, 168
' ok, 169 error), and the zoom, re-run, export and info actions run only on 168. A right click on
' a tab header selects it and opens the menu, whose handlers close tabs, copy MDX into the editor,
' re-run, zoom, export or report grid size.
Imports System.Data
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Utility.Documents
Imports GarroTix.Utility
Imports GarroTix.Common.Settings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.Olap.TypeConverter
Imports ICSharpCode
Imports ICSharpCode.TextEditor
Imports ICSharpCode.TextEditor.Actions
Imports ICSharpCode.TextEditor.Document
Imports ICSharpCode.TextEditor.Undo
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing
Imports GarroTix.Common.Symbols
Imports GarroTix.Connectors.MSOlap80.Olap.Helpers
Imports GarroTix.Utility.ExtendedEventArgs
Imports GarroTix.Common.ErrorInfo
Imports GarroTix.WinForms
Imports System.Collections.Generic
Imports GarroTix.Orion.Enums

Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class FormMDXQuerySource
        Inherits GarroTix.DockingManager.DockContent

#Region " Fields "

#End Region 'Fields

#Region " Cube Explorer Control events "

        ''' <summary>
        ''' Places the IntelliSense form at the editor-relative point converted to screen
        ''' coordinates and sets its mode, but shows and activates it only when its IsProcessing
        ''' flag is set; focus goes back to the editor's text area in every case so typing continues
        ''' in the query.
        ''' </summary>
        Private Sub ShowIntelliSense(ByVal fm As FunctionMode, ByVal Point As Point)
            IntelliSenseForm.FunctionMode = fm
            IntelliSenseForm.Owner = Me
            IntelliSenseForm.StartPosition = FormStartPosition.Manual
            IntelliSenseForm.Location = MdxQueryEditor.PointToScreen(Point)
            If IntelliSenseForm.IsProcessing Then
                IntelliSenseForm.BringToFront()
                IntelliSenseForm.Show()
                IntelliSenseForm.Activate()
            End If
            MdxQueryEditor.ActiveTextAreaControl.TextArea.Focus()
        End Sub

#End Region 'Cube Explorer Control events 

#Region " Form Events "
        Private Sub FormMDXQuerySource_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs)
        End Sub
#End Region ' Form Events

#Region " ListView Events "

        Private Sub lvErrors_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        End Sub

#End Region 'ListView Events


#Region " Executing Query "

        ''' <summary>
        ''' Signature matches FastPreviewCallback so an instance can be handed to Control.Invoke
        ''' with the three arguments packed in an Object array in the same order.
        ''' </summary>
        Public Delegate Sub FastPreviewDelegate(ByVal g As Guid, ByVal q As ISimpleQuery, ByVal errMsg As String)

        ''' <summary>
        ''' Entry point for code that finishes a query off the UI thread; Control.Invoke runs
        ''' FastPreviewCallback on the form's thread and blocks the caller until it returns, so the
        ''' grid is only touched from the UI thread.
        ''' </summary>
        Public Sub FastPreviewInvoke(ByVal g As Guid, ByVal q As ISimpleQuery, ByVal errMsg As String)
            'Check if form is closed:
            If IsClosing = True Then
                ' Returning before Invoke avoids marshaling onto a form that is closing and whose
                ' handle may already be gone.
                Exit Sub
            End If

            Dim fpd As New FastPreviewDelegate(AddressOf FastPreviewCallback)
            Me.Invoke(fpd, New Object() {g, q, errMsg})
        End Sub

        ''' <summary>
        ''' True while any result tab still carries a Guid Tag, meaning at least one query started
        ''' from this form has not yet delivered its result through FastPreviewCallback; no tabs, or
        ''' tabs whose Tags are Nothing or queries, give False.
        ''' </summary>
        Public ReadOnly Property IsBlockedByGrid() As Boolean
            Get
                For Each tp As TabPage In tabResults.TabPages
                    If tp.Tag IsNot Nothing Then
                        If tp.Tag.GetType Is GetType(Guid) Then
                            Return True
                        End If
                    End If
                Next

                Return False
            End Get
        End Property

        ''' <summary>
        ''' The tab is located by its Guid Tag; if none matches, for instance because the tab was
        ''' closed meanwhile, the result is dropped without any effect. After a match the Tag
        ''' becomes the query, which is what IsBlockedByGrid and the context-menu handlers read as a
        ''' finished tab.
        ''' </summary>
        Public Sub FastPreviewCallback(ByVal g As Guid, ByVal q As ISimpleQuery, ByVal errMsg As String)
            'Check if form is closed:
            If IsClosing = True Then
                ' IsClosing is tested again because the form may start closing between the check
                ' in FastPreviewInvoke and the marshaled call.
                Exit Sub
            End If

            'Find right TabPage:
            Dim tp As TabPage = Nothing
            For Each t As TabPage In tabResults.TabPages
                If t.Tag IsNot Nothing Then
                    If t.Tag.GetType Is GetType(Guid) Then
                        ' An exact Guid match ties this result to the tab created for the same
                        ' query; the first matching tab wins.
                        If DirectCast(t.Tag, Guid) = g Then
                            tp = t
                            Exit For
                        End If
                    End If
                End If
            Next

            'tp found:
            If tp Is Nothing = False Then
                'Set also ISimpleQuery:
                tp.Tag = q

                ' A non-empty error message takes precedence over the result stream, which is then
                ' not read at all.
                If Not String.IsNullOrEmpty(errMsg) Then
                    tp.ImageIndex = 169 'Error.ico

                    'Stack error message:
                    tp.Controls.RemoveAt(0)
                    ' The tab's first control, the grid, was removed just above, so this label
                    ' becomes the only child and fills the page with the error text while the Tag
                    ' still holds the query.
                    Dim l As New Label
                    l.AutoSize = False 'true makes problems to text align
                    l.Text = errMsg
                    l.Dock = DockStyle.Fill
                    tp.Controls.Add(l)

                Else

                    'Fill FlexGrid:
                    Try

                        ' The tab's first control is expected to be the C1FlexGrid created with
                        ' the tab; the implicit conversion throws for any other control type,
                        ' which ends in the outer Catch.
                        Dim g1 As C1.Win.C1FlexGrid.C1FlexGrid = tp.Controls(0) 'C1FlexGrid

                        'Insert data:
                        tp.ImageIndex = 46 'VMP pending
                        ' DoEvents lets the pending icon repaint before the XML load holds the UI
                        ' thread; it also processes other queued messages, such as clicks, while
                        ' this callback is still running.
                        Application.DoEvents()

                        'Check g1:
                        If g1 Is Nothing = False Then
                            ' BeginUpdate suspends grid repainting during the load; both the
                            ' read-failure branch and the normal path below call EndUpdate to
                            ' resume it.
                            g1.BeginUpdate()

                            'Insert data:
                            Dim ms As MemoryStream = q.Result
                            Try
                                ' The grid is filled from the stream's current position; the zoom
                                ' handler later resets Position to 0 before passing the same
                                ' stream on.
                                g1.ReadXml(ms)
                            Catch ex As Exception
                                ' A stream the grid cannot parse is reported as an empty cellset;
                                ' the tab gets the error icon but keeps its grid and its query
                                ' Tag, so it can still be closed or edited.
                                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00089_EMPTY_CELLSET, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                tp.ImageIndex = 169 'Error.ico
                                g1.EndUpdate()
                                Exit Sub
                            End Try

                            ' Right alignment applies to cells using the grid's Normal style.
                            g1.Styles.Normal.TextAlign = Global.C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                            ' 168 is set only after the data loaded without an exception, and it
                            ' is the state the zoom, re-run, export and info handlers require.
                            tp.ImageIndex = 168 'VMP ok


                            ' Columns are fitted after the data is in and before EndUpdate, so the
                            ' resize is shown in one repaint.
                            g1.AutoSizeCols()
                            g1.EndUpdate()
                        End If

                    Catch ex As Exception
                        ' Any other failure, such as a first control that is not a grid or an
                        ' error while sizing columns, goes to Ostalo.E and leaves the tab icon at
                        ' the pending value 46.
                        Ostalo.E(ex)
                    End Try

                End If

                ' Focus returns to the editor's text area after each result or error, so the user
                ' can keep editing the query (on Mono the editor itself does not hand it on).
                MdxQueryEditor.ActiveTextAreaControl.TextArea.Focus()
            End If
        End Sub
#End Region 'Executing Query

#Region " Context menu: Close "

        ''' <summary>
        ''' Shared by the Close and Close All menu items; only a sender identical to MenuTabClose
        ''' takes the single-tab branch, any other sender is handled as Close All.
        ''' </summary>
        Private Sub MenuTabClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuTabClose.Click, CloseAllToolStripMenuItem.Click
            Try
                If sender IsNot MenuTabClose Then 'called from designer: CloseAllToolStripMenuItem
                    ' Walking backwards keeps unvisited indices valid while pages are removed, and
                    ' the lower bound of 1 means Close All never removes the first tab; with 4
                    ' tabs, pages 3, 2 and 1 go and page 0 remains.
                    For i As Integer = tabResults.TabPages.Count - 1 To 1 Step -1
                        If tabResults.TabPages(i).Tag.GetType Is GetType(Guid) Then
                            Dim g As Guid = tabResults.TabPages(i).Tag
                            ' A Guid Tag means the query is still pending, so it is killed in the
                            ' queue; should its callback still arrive, FastPreviewCallback finds
                            ' no matching tab and returns.
                            SimpleThreadQueue.Instance.Kill(g)
                        Else
                            ' Only pages that are not drill-through have their Tag treated as an
                            ' ISimpleQuery whose result stream is released; drill-through pages
                            ' are simply removed.
                            If tabResults.TabPages(i).Controls(0).GetType IsNot GetType(ControlDrillThrough) Then
                                Try
                                    Dim q As ISimpleQuery = tabResults.TabPages(i).Tag
                                    q.Result.Close()
                                    q.Result.Dispose()
                                    q.Result = Nothing
                                    q = Nothing
                                    ' The forced collection and wait for finalizers reclaim the
                                    ' released result's memory right away, once per closed tab;
                                    ' any failure during release is swallowed so the page is still
                                    ' removed.
                                    GC.Collect()
                                    GC.WaitForPendingFinalizers()
                                Catch ex As Exception
                                End Try
                            End If
                        End If

                        ' Removal happens for every visited page, whether its query was killed,
                        ' its stream released, or the release failed.
                        tabResults.TabPages.Remove(tabResults.TabPages(i))
                    Next
                Else
                    If tabResults.SelectedTab IsNot Nothing Then
                        If tabResults.SelectedTab.Tag IsNot Nothing Then

                            ' Same kill-or-release rules as Close All, applied only to the
                            ' selected tab.
                            If tabResults.SelectedTab.Tag.GetType Is GetType(Guid) Then
                                Dim g As Guid = tabResults.SelectedTab.Tag
                                SimpleThreadQueue.Instance.Kill(g)
                            Else
                                If tabResults.SelectedTab.Controls(0).GetType IsNot GetType(ControlDrillThrough) Then
                                    Try
                                        Dim q As ISimpleQuery = tabResults.SelectedTab.Tag
                                        q.Result.Close()
                                        q.Result.Dispose()
                                        q.Result = Nothing
                                        q = Nothing
                                        GC.Collect()
                                        GC.WaitForPendingFinalizers()
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If

                            tabResults.TabPages.Remove(tabResults.SelectedTab)
                            ' The selection moves to whatever is now the last tab, computed from
                            ' the count after removal.
                            tabResults.SelectedIndex = tabResults.TabPages.Count - 1
                        Else
                            ' A tab whose Tag is Nothing is not closed; the user gets this message
                            ' instead.
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00062_CAN_NOT_CLOSE_TAB, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End If
                End If

            Catch ex As Exception
                Ostalo.E(ex)
            End Try
        End Sub

#End Region 'Context menu: Close

#Region " Context menu: Edit "

        ''' <summary>
        ''' Copies the MDX behind the selected tab into the query editor: a drill-through page
        ''' supplies its drill action's command, any other page the MDX of its ISimpleQuery Tag.
        ''' With text selected in the editor the MDX replaces it; otherwise the user picks Yes
        ''' (insert at caret), No (replace the whole document) or Cancel. The inserted text ends up
        ''' selected and the syntax is rechecked.
        ''' </summary>
        Private Sub MenuTabEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuTabEdit.Click
            Try
                If tabResults.SelectedTab IsNot Nothing Then
                    If tabResults.SelectedTab.Tag IsNot Nothing Then
                        ' Unlike the other menu actions, this only warns and then carries on with
                        ' the load into the editor, unless the query is still running.
                        If tabResults.SelectedTab.ImageIndex <> 168 Then
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00087_PREVIOUS_1 & "." & vbCrLf & My.Resources.CubePlayerLocalization.Z00087_PREVIOUS_2 & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            ' A Guid Tag means no ISimpleQuery exists yet, so the cast below would
                            ' fail; error tabs still carry their query and go on.
                            If tabResults.SelectedTab.Tag.GetType Is GetType(Guid) Then Exit Sub
                        End If

                        'MDX:
                        Dim c As Object = tabResults.SelectedTab.Controls(0)
                        Dim MDX As String
                        If c.GetType Is GetType(ControlDrillThrough) Then
                            'Drill action command:
                            MDX = DirectCast(c, ControlDrillThrough).DrilAction.DrillthroughCommand()
                        Else
                            'Executed MDX:
                            MDX = DirectCast(tabResults.SelectedTab.Tag, ISimpleQuery).MDX
                        End If

                        'Current Offset:
                        Dim offsetCaret As Integer = MdxQueryEditor.ActiveTextAreaControl.TextArea.Caret.Offset

                        'Replace or insert MDX:
                        If MdxQueryEditor.ActiveTextAreaControl.TextArea.SelectionManager.SelectedText <> "" Then
                            ' The start of the first selection is read before InsertString
                            ' replaces the selection, so the new text is selected from that
                            ' offset; a selection starting at 40 with a 120-character MDX selects
                            ' offsets 40 to 159.
                            Dim offsetSelected As Integer = MdxQueryEditor.ActiveTextAreaControl.TextArea.SelectionManager.SelectionCollection(0).Offset
                            'Select MDX in query editor
                            MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(MDX)
                            MdxQueryEditor.Select(offsetSelected, MDX.Length)
                        Else
                            Dim msg As String = ""
                            msg &= My.Resources.CubePlayerLocalization.Z00080_INSERT_MDX & "?"
                            msg &= vbCrLf
                            msg &= vbCrLf & My.Resources.CubePlayerLocalization.Z00080_INSERT_MDX_1 & "."
                            msg &= vbCrLf
                            Dim dlr As System.Windows.Forms.DialogResult
                            'Replace selected text or whole text with new text:
                            dlr = MessageBox.Show(msg, "CubePlayer", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                            If dlr = Windows.Forms.DialogResult.Yes Then
                                'Insert new text after caret:
                                MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(MDX)
                                ' offsetCaret was read before the dialog, so the inserted block is
                                ' selected from where the caret stood; caret at 25 and 80
                                ' characters of MDX select offsets 25 to 104.
                                MdxQueryEditor.Select(offsetCaret, MDX.Length)

                            ElseIf dlr = Windows.Forms.DialogResult.No Then
                                'Select old text, whole document
                                MdxQueryEditor.Select(0, MdxQueryEditor.ActiveTextAreaControl.TextArea.TextView.Document.TextLength)
                                'Replace selected with new text:
                                MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(MDX)
                                'Select only insert text:
                                MdxQueryEditor.Select(0, MDX.Length)
                            Else
                                ' Cancel leaves the editor untouched and skips the syntax check.
                                Exit Sub
                            End If

                        End If

                        'Check syntax:
                        CheckSyntax(False)

                    Else
                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00062_CAN_NOT, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            Catch ex As Exception
                Ostalo.E(ex)
            End Try
        End Sub

#End Region 'Context menu: Edit

#Region " Context menu: New Window "

        ''' <summary>
        ''' Re-runs the tab's MDX, or its drill-through command, through Execute for tabs in the ok
        ''' state only; pending and failed tabs get a message instead.
        ''' </summary>
        Private Sub MenuTabNewWindow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuTabNewWindow.Click
            Try
                If tabResults.SelectedTab IsNot Nothing Then
                    If tabResults.SelectedTab.Tag IsNot Nothing Then
                        If tabResults.SelectedTab.ImageIndex <> 168 Then
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00081_CAN_NOT_CONTINUE & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If

                        Dim mdx As String
                        Dim c As Object = tabResults.SelectedTab.Controls(0)
                        If c.GetType Is GetType(ControlDrillThrough) Then
                            mdx = DirectCast(c, ControlDrillThrough).DrilAction.DrillthroughCommand()
                        Else
                            mdx = DirectCast(tabResults.SelectedTab.Tag, ISimpleQuery).MDX
                        End If

                        ' Execute receives the same text the edit action would put in the editor,
                        ' and the editor's content stays as it is.
                        Execute(mdx)
                    Else
                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00062_CAN_NOT, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            Catch ex As Exception
                Ostalo.E(ex)
            End Try
        End Sub

#End Region 'Context menu: New Window

#Region " Context menu: Zoom "

        ''' <summary>
        ''' Opens the tab's data in FrmFastPreview as an XML stream. A drill-through grid is
        ''' serialized into a new MemoryStream; an ordinary page passes its query's own result
        ''' stream, which therefore stays shared with the tab and is released when the tab is
        ''' closed.
        ''' </summary>
        Private Sub MenuTabZoom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuTabZoom.Click
            Try
                If tabResults.SelectedTab IsNot Nothing Then
                    If tabResults.SelectedTab.Tag IsNot Nothing Then
                        If tabResults.SelectedTab.ImageIndex <> 168 Then
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00081_CAN_NOT_CONTINUE & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If

                        Dim ms As MemoryStream
                        Dim c As Object = tabResults.SelectedTab.Controls(0)

                        If c.GetType Is GetType(ControlDrillThrough) Then
                            Dim g As C1.Win.C1FlexGrid.C1FlexGrid = DirectCast(c, ControlDrillThrough).GridQueryResults 'C1FlexGrid
                            ms = New MemoryStream()
                            g.WriteXml(ms)
                            ' WriteXml leaves the new stream at its end, so it is rewound for the
                            ' preview to read from the start.
                            ms.Position = 0
                        Else
                            Dim q As ISimpleQuery = tabResults.SelectedTab.Tag
                            ms = q.Result
                            ' The stream was already read into the tab's grid, so it is rewound
                            ' before the preview reads it again.
                            ms.Position = 0
                        End If

                        'New FrmFastPreview:
                        FrmFastPreview.Preview(ms)

                    Else
                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00062_CAN_NOT, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            Catch ex As Exception
                Ostalo.E(ex)
            End Try
        End Sub

#End Region 'Context menu: Zoom

#Region " Context menu: import to excel "

        ''' <summary>
        ''' Right-button presses are hit-tested against each tab header rectangle; the first header
        ''' containing the point is selected, and the context menu opens at the click position for
        ''' every tab except tpErrors. A click outside all headers does nothing.
        ''' </summary>
        Private Sub tabResults_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles tabResults.MouseDown
            If e.Button = Windows.Forms.MouseButtons.Right Then
                'Find tabpage:
                Dim tp As TabPage = Nothing
                For i As Integer = 0 To tabResults.TabPages.Count - 1
                    Dim rec As Rectangle = tabResults.GetTabRect(i)
                    If rec.Contains(e.Location) Then
                        tp = tabResults.TabPages(i)
                        Exit For
                    End If
                Next

                'Selected tabpage and Show ContextMenuStrip:
                If tp Is Nothing = False Then
                    tabResults.SelectedTab = tp
                    If tp.Name <> tpErrors.Name Then
                        mnuTab.Show(tabResults, e.Location)
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Exports the selected ok-state tab's grid to an Excel file chosen in DialogFileLocation.
        ''' DrillThroughMdx is an empty string for drill-through pages and Nothing otherwise, which
        ''' is how SaveSheet1 is told the two kinds apart.
        ''' </summary>
        Private Sub MenuTabExportExcel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuTabExportExcel.Click
            If tabResults.SelectedTab IsNot Nothing Then
                If tabResults.SelectedTab.Tag IsNot Nothing Then
                    'Is completely loaded (!i.eVMP_Pending.ico):
                    If tabResults.SelectedTab.ImageIndex <> 168 Then
                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00081_CAN_NOT_CONTINUE & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                    Try
                        Dim c As Object = tabResults.SelectedTab.Controls(0)

                        Dim DrillThroughMdx As String = Nothing
                        Dim gFROM As C1.Win.C1FlexGrid.C1FlexGrid 'C1FlexGrid
                        If c.GetType Is GetType(ControlDrillThrough) Then
                            gFROM = DirectCast(c, ControlDrillThrough).GridQueryResults
                            DrillThroughMdx = ""
                        Else
                            gFROM = tabResults.SelectedTab.Controls(0)  'C1FlexGrid
                        End If

                        Dim dlg As New DialogFileLocation(DialogFileLocation.FileTypeEnum.Excel, Nothing)
                        dlg.AllowReplacing = True
                        dlg.txtItemName.Text = QueryEditor.ItemName
                        dlg.ShowDialog(Me)
                        dlg.SendToBack()
                        FormMain.MainForm.FocusEnsure()
                        If dlg.DialogOk Then
                            Dim fn As String = dlg.ItemFile
                            Dim ex As New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextExcelBook()

                            'File exists:
                            If File.Exists(fn) Then

                                ' Declining keeps the existing file and exits; accepting deletes
                                ' it before saving, so a save that fails afterwards leaves no file
                                ' at that path.
                                If MessageBox.Show("File exists. Overwrite?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                                    Exit Sub
                                End If
                                File.Delete(fn)
                            End If

                            ' The sheet is built from the chosen grid together with the editor's
                            ' cube and item name before the workbook is written to the file.
                            ex.SaveSheet1(QueryEditor.Cube, gFROM, QueryEditor.ItemName, DrillThroughMdx, False, Nothing)
                            ex.Save(fn)

                            ' The saved file is opened with its associated program only when the
                            ' dialog's open option was set.
                            If dlg.OpenDocument Then
                                Process.Start(fn)
                            End If
                        End If
                    Catch ex As Exception
                        Ostalo.E(ex)
                    End Try

                Else
                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z00062_CAN_NOT, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Reports the size of the selected ok-state tab's grid, excluding fixed header rows and
        ''' columns, both in the main form's status panel and in a message box.
        ''' </summary>
        Private Sub MeuTabInfo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MeuTabInfo.Click
            If tabResults.SelectedTab IsNot Nothing Then
                If tabResults.SelectedTab.Tag IsNot Nothing Then
                    'Is completely loaded (!i.eVMP_Pending.ico):
                    If tabResults.SelectedTab.ImageIndex <> 168 Then
                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00081_CAN_NOT_CONTINUE & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                    Try
                        Dim c As Object = tabResults.SelectedTab.Controls(0)
                        Dim g As C1.Win.C1FlexGrid.C1FlexGrid 'C1FlexGrid
                        If c.GetType Is GetType(ControlDrillThrough) Then
                            g = DirectCast(c, ControlDrillThrough).GridQueryResults
                        Else
                            g = tabResults.SelectedTab.Controls(0)  'C1FlexGrid
                        End If

                        ' A grid with 12 rows of which 2 are fixed and 6 columns of which 1 is
                        ' fixed gives 10 rows, 5 columns and 50 cells.
                        Dim iR As Integer = g.Rows.Count - g.Rows.Fixed
                        Dim iC As Integer = g.Cols.Count - g.Cols.Fixed
                        Dim iK As Integer = iR * iC

                        FormMain.MainForm.SBPanelProgress.Text = My.Resources.CubePlayerLocalization.STATUS_ROWS & " " & iR.ToString & ", "
                        FormMain.MainForm.SBPanelProgress.Text &= My.Resources.CubePlayerLocalization.STATUS_COLUMNS & " " & iC.ToString & ", "
                        FormMain.MainForm.SBPanelProgress.Text &= My.Resources.CubePlayerLocalization.STATUS_CELLS & " " & iK.ToString & " "

                        ' The message box shows the same text just written to the status panel.
                        MessageBox.Show(FormMain.MainForm.SBPanelProgress.Text, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Catch ex As Exception
                        Ostalo.E(ex)
                    End Try
                End If
            End If
        End Sub

#End Region 'Context menu: import to excel

    End Class

End Namespace
