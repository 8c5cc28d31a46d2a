' Implements the main viewer form's File menu handlers and saving drill-through results as dynamic
' documents. Exit and licence-change exit close the form. The "new" handlers pass the request to
' the project or workspace explorer panels once every control they depend on exists. The two save
' routines share one sequence: CreateEditorDrillThrough fills the qedd field, the editor is loaded
' with the drill-through command, results mode, exceptions and comments, a dynamic document is
' created from it, and the editor's earlier values are then written back.
Imports System.Drawing.Text
Imports System.Xml.Serialization
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports GarroTix.IO
Imports GarroTix.Connectors
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Utility
Imports GarroTix.Utility.GUI
Imports GarroTix.Utility.Documents
Imports GarroTix.Forms.MSOlap80
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Common
Imports GarroTix.Common.Licensing
Imports GarroTix.Orion
Imports GarroTix.Orion.Applications
Imports GarroTix.Controls.ControlBase
Imports GarroTix.CubePlayer.Viewer

Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class FormMain
        Inherits MainFormBase

#Region "Events"

        ''' <summary>
        ''' Close raises the form's closing events, so any FormClosing handler on the form can still
        ''' cancel the exit.
        ''' </summary>
        Public Sub OnMenuFileExit(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFileExit.Click
            Me.Close()
        End Sub

        ''' <summary>
        ''' Closes the form the same way as File &gt; Exit, whatever value Force has.
        ''' </summary>
        Public Sub OnLicenceChnageExit(Optional ByVal Force As Boolean = False)
            Me.Close()
        End Sub

        ''' <summary>
        ''' Acts as if the explorer's add-connection label had been clicked, passing Nothing as
        ''' sender.
        ''' </summary>
        Private Sub OnMenuFileNewConnection(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFileNewConnection.Click
            ' Each guard returns quietly, so the menu item does nothing while the project explorer
            ' or its connections control or label is not built.
            If DCProjectExplorer Is Nothing Then Return

            If DCProjectExplorer.ConnectionsExplorerControl Is Nothing Then Return
            If DCProjectExplorer.LabelAddConnection Is Nothing Then Return

            DCProjectExplorer.OnLabelAddConnection(Nothing, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Forwards to the workspace explorer's create-dashboard label handler, like a click on
        ''' that label.
        ''' </summary>
        Private Sub OnMenuFileNewDashBoard(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFileNewDashBoard.Click
            If DCWorkspaceExplorer Is Nothing Then Return

            If DCWorkspaceExplorer.DashBoardGeneratorControl Is Nothing Then Return

            If DCWorkspaceExplorer.LabelCreateDashBoard Is Nothing Then Return

            DCWorkspaceExplorer.OnLabelCreateDashBoard(Nothing, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Adds a designer item for the query designer in the active document, working through that
        ''' designer's node in the workspace explorer tree.
        ''' </summary>
        Private Sub OnMenuFileNewDesignerItem(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFileNewDesignerItem.Click
            If DockingManager.ActiveDocument Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return

            ' Both the form's type and its Tag's type must match exactly; a subclass of either
            ' makes the handler return without acting.
            If Not DockingManager.ActiveDocument.DockHandler.Form.GetType() Is GetType(FormQueryDesignerSource) Then Return
            If Not DockingManager.ActiveDocument.DockHandler.Form.Tag.GetType() Is GetType(QueryDesigner) Then Return

            ' The assignment relies on the active document being a FormQueryDesignerSource, which
            ' the type check on its DockHandler form above establishes.
            Dim ff As FormQueryDesignerSource = DockingManager.ActiveDocument
            Dim qd As QueryDesigner = ff.QueryDesigner

            If qd Is Nothing Then Return

            If DCWorkspaceExplorer Is Nothing Then Return
            If DCWorkspaceExplorer.WorkspaceExplorerControl Is Nothing Then Return

            ' FindNode is cleared before the search so that a node left from an earlier search
            ' cannot be taken as a match for qd.
            DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode = Nothing
            DCWorkspaceExplorer.WorkspaceExplorerControl.FindTreeNode(qd, Nothing, True)

            ' Brings the matched node into view only when the search found one; with no match the
            ' method still continues.
            If Not DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode Is Nothing Then
                DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode.EnsureVisible()
            End If

            ' CreateQueryDesignerItem works from the tree's selected node, so there must be a
            ' selected node with a Tag.
            If DCWorkspaceExplorer.WorkspaceExplorerControl.SelectedNode Is Nothing Then Return
            If DCWorkspaceExplorer.WorkspaceExplorerControl.SelectedNode.Tag Is Nothing Then Return

            DCWorkspaceExplorer.WorkspaceExplorerControl.CreateQueryDesignerItem(True, True, False)
        End Sub

#End Region

        ''' <summary>
        ''' Saves a drill-through result from a dashboard panel as a new dynamic document. The
        ''' editor from CreateEditorDrillThrough gets the drill-through command, exceptions and
        ''' comments, the document is created, and then the source query's values are put back. Any
        ''' exception reaching the outer handler ends the save and is logged and shown.
        ''' </summary>
        Private Sub SaveDrillThroughPanel(ByVal ff As FormQueryDrillThrough)

            ' Any exception that is not caught by an inner handler ends here, is logged through
            ' Orion.Utility.E and is shown in an error box.
            Try
                Dim CommandText As String = ""
                Dim Command As String = ""
                Dim Comments As String = ""
                Dim MdxCommand As String = ""

                Dim ExceptionsOld As Boolean = False

                Dim QueryEditor As QueryEditor

                Dim FF1 As QueryDashBoardPanel

                ' The panel's own MdxCommand is read at CommandText below and written back into
                ' qedd after the document has been created.
                FF1 = ff.mvarQueryPanel

                ' qedd is cleared before CreateEditorDrillThrough, so if that call leaves it unset
                ' the check below ends the save instead of reusing an earlier editor.
                qedd = Nothing

                CreateEditorDrillThrough(ff)

                If qedd Is Nothing Then Return
                Dim Exc As QueryExceptions
                ' Exc is always created here; it holds a copy of qedd's exception list so that
                ' list can be put back after the document is made.
                If Exc Is Nothing Then Exc = New QueryExceptions
                CommandText = FF1.MdxCommand
                Command = ""
                Try
                    ' Keeps the newest history entry's command in Command, which is written back
                    ' into that same entry after the document is created.
                    If Not qedd.QueryHistories Is Nothing AndAlso qedd.QueryHistories.Count > 0 Then
                        Command = qedd.QueryHistories(qedd.QueryHistories.Count - 1).MdxCommand
                    End If
                    QueryEditor = qedd
                Catch ex As Exception

                End Try
                ' The form's Tag must hold the server Action; a Tag of another type makes the cast
                ' throw and the outer handler report it.
                If ff.Tag Is Nothing = False Then
                    Dim a As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action = CType(ff.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action)
                    If Not a Is Nothing Then
                        ' Row limit: a NUDRows value above zero is used as given, for example 250
                        ' gives DrillthroughCommand(250); a missing control or a value of 0 gives
                        ' 1000.
                        If ff.bIsDrillThrough Then
                            If Not ff.NUDRows Is Nothing AndAlso ff.NUDRows.Value > 0 Then
                                MdxCommand = a.DrillthroughCommand(ff.NUDRows.Value)
                            Else
                                MdxCommand = a.DrillthroughCommand(1000)
                            End If
                        Else

                            If Not ff.NUDRows Is Nothing AndAlso ff.NUDRows.Value > 0 Then
                                MdxCommand = a.DrillthroughCommandAkiSetValue(ff.NUDRows.Value)
                            Else
                                MdxCommand = a.DrillthroughCommandAkiSetValue(1000)
                            End If

                        End If

                        ' The newest history entry and the editor's MdxCommand both get the
                        ' drill-through command, so the document made from the editor carries it.
                        If Not qedd.QueryHistories Is Nothing AndAlso qedd.QueryHistories.Count > 0 Then
                            QueryEditor.QueryHistories(qedd.QueryHistories.Count - 1).MdxCommand = MdxCommand
                        End If

                        QueryEditor.MdxCommand = MdxCommand
                        Dim ms As QueryContext.GridResultsModeEnum
                        Try
                            ' ms keeps the editor's current results mode so it can be restored
                            ' after the save; the mode then comes from the drill-through control.
                            ms = QueryEditor.QueryTableResultsMode
                            qedd.QueryTableResultsMode = ff.ControlDrillThrough.ResultsMode

                            ' Exc is emptied and refilled from qedd's current exceptions, giving
                            ' the list that is restored at the end; removal runs from the last
                            ' index down so the indexes still to be removed stay valid.
                            If Not Exc Is Nothing Then
                                For i As Integer = Exc.Count - 1 To 0 Step -1
                                    Exc.Remove(Exc(i))
                                Next
                                For Each query_exception As QueryException In qedd.QueryExceptions
                                    Exc.Add(query_exception)
                                Next
                            End If

                            ExceptionsOld = qedd.IsExceptionDefined
                            ' Only when the drill-through control defines exceptions is the
                            ' editor's list replaced; otherwise the document keeps the editor's
                            ' existing exceptions.
                            If ff.ControlDrillThrough.IsExceptionsDefined Then
                                If Not QueryEditor.QueryExceptions Is Nothing Then
                                    For i As Integer = QueryEditor.QueryExceptions.Count - 1 To 0 Step -1
                                        QueryEditor.QueryExceptions.Remove(QueryEditor.QueryExceptions(i))
                                    Next
                                    If ff.ControlDrillThrough.QueryExceptionsDT.Count > 0 Then
                                        Dim fla As Integer = 0
                                        ' Each drill-through exception becomes a QueryMeasure
                                        ' built from its name, caption, limits and empty-cell
                                        ' flag, and is added both to the exception list and as an
                                        ' exception member.
                                        For Each qe As QueryException In ff.ControlDrillThrough.QueryExceptionsDT
                                            Dim QueryMeasure As New QueryContext.QueryMeasure

                                            QueryMeasure.MeasureName = qe.ItemUniqueName
                                            QueryMeasure.MeasureCaption = qe.ItemName
                                            QueryMeasure.MaximumValue = qe.MaxValue
                                            QueryMeasure.MinimumValue = qe.MinValue
                                            QueryMeasure.ExcludeEmptyCells = qe.ExcludeEmptyCells
                                            QueryMeasure.IsExceptionDefined = True

                                            ' The list receives the value returned by Poly.Clone
                                            ' for qe, not qe itself.
                                            QueryEditor.QueryExceptions.Add(GarroTix.Utility.Poly.Clone(qe))
                                            ' The first exception added passes True as the fourth
                                            ' argument to AddExceptionMember and every later one
                                            ' passes False; fla counts the exceptions already
                                            ' added.
                                            If fla = 0 Then
                                                QueryEditor.AddExceptionMember(QueryMeasure, qe.MaxStyle, qe.MinStyle, True, True, "")
                                            Else
                                                QueryEditor.AddExceptionMember(QueryMeasure, qe.MaxStyle, qe.MinStyle, False, True, "")
                                            End If

                                            fla += 1
                                        Next

                                    End If
                                End If
                            End If
                            ' The editor's comments are kept for restoring. The new comments join
                            ' the original WHERE part and the action's MojiFilteri around fixed
                            ' markers: with "W" and "F" the result is "W|1|2|3|4|5|F||||".
                            Comments = qedd.ItemComments
                            QueryEditor.ItemComments = ff.ControlDrillThrough.OriginalWherePart & "|1|2|3|4|5|" & ff.Action.MojiFilteri & "||||"
                            QueryEditor.MdxCommand = MdxCommand
                        Catch ex As Exception
                            ' A failure in this block is logged and shown, but the save goes on,
                            ' so the document is created from whatever values were set before the
                            ' error.
                            Orion.Utility.E(ex)
                            MessageBox.Show("1", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                        Try
                            ' The document must be created here, while the editor still holds the
                            ' drill-through values, because the steps after it restore the earlier
                            ' values.
                            MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.CreateDynamicDocument(QueryEditor)
                        Catch ex As Exception
                            Orion.Utility.E(ex)
                            MessageBox.Show("1", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try

                        ' From here on the editor gets back its earlier history command, MDX text,
                        ' comments, results mode and exceptions.
                        If Not IsNothing(qedd.QueryHistories) AndAlso qedd.QueryHistories.Count > 0 Then
                            qedd.QueryHistories(qedd.QueryHistories.Count - 1).MdxCommand = Command
                        End If


                        Try

                            ' CommandText came from the dashboard panel, so after the save the
                            ' editor holds the panel's MDX text.
                            qedd.MdxCommand = CommandText

                            qedd.ItemComments = Comments
                            qedd.QueryTableResultsMode = ms
                            ' The exception list is emptied and then refilled from the copy kept
                            ' in Exc, in its original order.
                            If Not qedd.QueryExceptions Is Nothing AndAlso Not Exc Is Nothing Then
                                For i As Integer = QueryEditor.QueryExceptions.Count - 1 To 0 Step -1
                                    QueryEditor.QueryExceptions.Remove(QueryEditor.QueryExceptions(i))
                                Next
                                If Not Exc Is Nothing Then
                                    For Each ee As QueryException In Exc
                                        qedd.QueryExceptions.Add(ee)
                                    Next
                                End If
                            End If

                        Catch ex As Exception
                            Orion.Utility.E(ex)
                            MessageBox.Show("1", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    End If
                Else
                    ' Without an Action in the Tag nothing is saved, even though
                    ' CreateEditorDrillThrough has already run and set qedd.
                    Return
                End If
            Catch ex As Exception
                Orion.Utility.E(ex)
                MessageBox.Show("1", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Does the same save as SaveDrillThroughPanel, but the source query is the QueryDesigner
        ''' in mvarQueryDesigner, so the editor's MDX text is reset to the designer's command
        ''' afterwards.
        ''' </summary>
        Private Sub SaveDrillThroughDesigner(ByVal ff As FormQueryDrillThrough)

            Try
                Dim CommandText As String = ""
                Dim Command As String = ""
                Dim Comments As String = ""
                Dim MdxCommand As String = ""

                Dim ExceptionsOld As Boolean = False

                Dim QueryEditor As QueryEditor

                Dim FF1 As QueryDesigner

                FF1 = ff.mvarQueryDesigner

                ' Clearing qedd first lets the check after CreateEditorDrillThrough tell whether
                ' that call produced an editor.
                qedd = Nothing

                CreateEditorDrillThrough(ff)

                If qedd Is Nothing Then Return
                Dim Exc As QueryExceptions
                If Exc Is Nothing Then Exc = New QueryExceptions
                ' The designer's MdxCommand is the text written back into qedd once the document
                ' exists.
                CommandText = FF1.MdxCommand
                Command = ""
                Try
                    If Not qedd.QueryHistories Is Nothing AndAlso qedd.QueryHistories.Count > 0 Then
                        Command = qedd.QueryHistories(qedd.QueryHistories.Count - 1).MdxCommand
                    End If
                    QueryEditor = qedd
                Catch ex As Exception

                End Try
                ' The Tag must be a server Action; any other type makes the cast throw and the
                ' outer handler log and report it.
                If ff.Tag Is Nothing = False Then
                    Dim a As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action = CType(ff.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action)
                    If Not a Is Nothing Then
                        ' Same row rule as for panels: a NUDRows value above zero is passed as the
                        ' row count, otherwise 1000.
                        If ff.bIsDrillThrough Then
                            If Not ff.NUDRows Is Nothing AndAlso ff.NUDRows.Value > 0 Then
                                MdxCommand = a.DrillthroughCommand(ff.NUDRows.Value)
                            Else
                                MdxCommand = a.DrillthroughCommand(1000)
                            End If
                        Else

                            If Not ff.NUDRows Is Nothing AndAlso ff.NUDRows.Value > 0 Then
                                MdxCommand = a.DrillthroughCommandAkiSetValue(ff.NUDRows.Value)
                            Else
                                MdxCommand = a.DrillthroughCommandAkiSetValue(1000)
                            End If

                        End If

                        ' The drill-through command goes into the newest history entry and into
                        ' MdxCommand before the document is created.
                        If Not qedd.QueryHistories Is Nothing AndAlso qedd.QueryHistories.Count > 0 Then
                            QueryEditor.QueryHistories(qedd.QueryHistories.Count - 1).MdxCommand = MdxCommand
                        End If

                        QueryEditor.MdxCommand = MdxCommand
                        Dim ms As QueryContext.GridResultsModeEnum
                        Try
                            ms = QueryEditor.QueryTableResultsMode
                            qedd.QueryTableResultsMode = ff.ControlDrillThrough.ResultsMode

                            ' Exc receives a snapshot of qedd's exceptions after being emptied
                            ' backwards, so the restore further down has the earlier list.
                            If Not Exc Is Nothing Then
                                For i As Integer = Exc.Count - 1 To 0 Step -1
                                    Exc.Remove(Exc(i))
                                Next
                                For Each query_exception As QueryException In qedd.QueryExceptions
                                    Exc.Add(query_exception)
                                Next
                            End If

                            ExceptionsOld = qedd.IsExceptionDefined
                            ' The editor's exceptions are replaced only when the drill-through
                            ' control defines some; each one is added both to the list and as an
                            ' exception member.
                            If ff.ControlDrillThrough.IsExceptionsDefined Then
                                If Not QueryEditor.QueryExceptions Is Nothing Then
                                    For i As Integer = QueryEditor.QueryExceptions.Count - 1 To 0 Step -1
                                        QueryEditor.QueryExceptions.Remove(QueryEditor.QueryExceptions(i))
                                    Next
                                    If ff.ControlDrillThrough.QueryExceptionsDT.Count > 0 Then
                                        Dim fla As Integer = 0
                                        For Each qe As QueryException In ff.ControlDrillThrough.QueryExceptionsDT
                                            Dim QueryMeasure As New QueryContext.QueryMeasure

                                            QueryMeasure.MeasureName = qe.ItemUniqueName
                                            QueryMeasure.MeasureCaption = qe.ItemName
                                            QueryMeasure.MaximumValue = qe.MaxValue
                                            QueryMeasure.MinimumValue = qe.MinValue
                                            QueryMeasure.ExcludeEmptyCells = qe.ExcludeEmptyCells
                                            QueryMeasure.IsExceptionDefined = True

                                            QueryEditor.QueryExceptions.Add(GarroTix.Utility.Poly.Clone(qe))
                                            ' Only the first exception passes True as the fourth
                                            ' argument to AddExceptionMember.
                                            If fla = 0 Then
                                                QueryEditor.AddExceptionMember(QueryMeasure, qe.MaxStyle, qe.MinStyle, True, True, "")
                                            Else
                                                QueryEditor.AddExceptionMember(QueryMeasure, qe.MaxStyle, qe.MinStyle, False, True, "")
                                            End If

                                            fla += 1
                                        Next

                                    End If
                                End If
                            End If
                            Comments = qedd.ItemComments
                            ' Comments are built the same way as for panels: WHERE part,
                            ' "|1|2|3|4|5|", MojiFilteri, then "||||".
                            QueryEditor.ItemComments = ff.ControlDrillThrough.OriginalWherePart & "|1|2|3|4|5|" & ff.Action.MojiFilteri & "||||"
                            QueryEditor.MdxCommand = MdxCommand
                        Catch ex As Exception
                            Orion.Utility.E(ex)
                            MessageBox.Show("1", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                        Try
                            ' The dynamic document is built from the editor while it still holds
                            ' the drill-through values.
                            MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.CreateDynamicDocument(QueryEditor)
                        Catch ex As Exception
                            Orion.Utility.E(ex)
                            MessageBox.Show("1", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try

                        ' Restores the newest history entry to the command saved before the save
                        ' began.
                        If Not IsNothing(qedd.QueryHistories) AndAlso qedd.QueryHistories.Count > 0 Then
                            qedd.QueryHistories(qedd.QueryHistories.Count - 1).MdxCommand = Command
                        End If


                        Try

                            ' Restoring the MDX text, comments, results mode and exception list
                            ' brings back the editor's earlier state.
                            qedd.MdxCommand = CommandText

                            qedd.ItemComments = Comments
                            qedd.QueryTableResultsMode = ms
                            ' The list is emptied from the last index down and then refilled from
                            ' Exc in its original order.
                            If Not qedd.QueryExceptions Is Nothing AndAlso Not Exc Is Nothing Then
                                For i As Integer = QueryEditor.QueryExceptions.Count - 1 To 0 Step -1
                                    QueryEditor.QueryExceptions.Remove(QueryEditor.QueryExceptions(i))
                                Next
                                If Not Exc Is Nothing Then
                                    For Each ee As QueryException In Exc
                                        qedd.QueryExceptions.Add(ee)
                                    Next
                                End If
                            End If

                        Catch ex As Exception
                            Orion.Utility.E(ex)
                            MessageBox.Show("1", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    End If
                Else
                    ' A form without an Action in its Tag produces no document.
                    Return
                End If
            Catch ex As Exception
                Orion.Utility.E(ex)
                MessageBox.Show("1", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub
    End Class

End Namespace
