' Inserts MDX text into the form's query editor, either from a repository file pasted from the
' clipboard or dropped on the editor, or by a plain editor paste. OnMenuPaste looks for a file
' name on the clipboard and passes a valid LocalRepositoryFile to PasteExternalFile.
' PasteExternalFile branches on the file type, loads the dashboard, solution, static report or
' designer, and for the first three lets the user pick one query in DialogSelectSingleQuery. Each
' path compares the source's server, database and cube with the editor's own, ignoring case, and a
' mismatch goes through ServerDBCube before the text is inserted at the caret. The undo and redo
' handlers forward to the editor and refresh the main form's menus, and find opens the main form's
' shared find panel on this editor's find control.
#Region "Imports"

Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.AdomdParser
Imports GarroTix.DockingManager
Imports GarroTix.Utility.Documents
Imports GarroTix.Utility.Hotspots
Imports GarroTix.Orion.Connectors
Imports GarroTix.Common.Licensing
#End Region

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMDXQuerySource
    Inherits DockContent
    Implements ISavableDocument

#Region "Drag and Drop MDX"
    ''' <summary>
    ''' Returns True only when control reaches the final Return with bResult set. Every Exit
    ''' Function inside returns the function's default False and also skips the copy into MdxCommand
    ''' after the Try block. Exceptions are swallowed; after one, the copy still runs and whatever
    ''' bResult holds is returned.
    ''' </summary>
    Public Overloads Function PasteExternalFile(ByRef MyCPRepositoryFile As LocalRepositoryFile) As Boolean
        Dim bResult As Boolean = False
        Try
            ' An invalid file inserts nothing, but the text is still copied to MdxCommand and
            ' False is returned.
            If MyCPRepositoryFile.IsValid Then
                Select Case MyCPRepositoryFile.FileType
                    Case LocalRepositoryFileEnum.DashBoard
                        Dim oDashBoard As QueryDashBoard = Nothing
                        oDashBoard = FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.GetDashboardfromLRF(MyCPRepositoryFile, False)

                        ' If the dashboard cannot be loaded, the function leaves with False and
                        ' inserts nothing.
                        If oDashBoard Is Nothing Then Exit Function
                        Dim oDiag As DialogSelectSingleQuery
                        Dim oItem As Object = Nothing
                        oDiag = New DialogSelectSingleQuery
                        oDiag.InitialiseControlState(MyCPRepositoryFile.DisplayName, oDashBoard)
                        ' ShowDialog blocks until the picker closes. SendToBack and FocusEnsure
                        ' then return focus to the main window before the result is read.
                        oDiag.ShowDialog(Me)
                        oDiag.SendToBack()
                        FormMain.MainForm.FocusEnsure()
                        ' The selection is read only on OK, so a cancel leaves oItem as Nothing
                        ' and exits below.
                        If oDiag.DialogOk Then
                            oItem = oDiag.SelectedObject
                        End If
                        ' The dialog is detached from this owner and disposed after its selection
                        ' has been copied into oItem.
                        Me.RemoveOwnedForm(oDiag)
                        oDiag.Dispose()
                        oDiag = Nothing
                        If oItem Is Nothing Then Exit Function
                        ' The types are compared exactly, so an object whose type derives from
                        ' QueryDashBoardPanel is rejected as well.
                        If oItem.GetType IsNot GetType(QueryDashBoardPanel) Then Exit Function

                        Dim strMDX As String
                        Dim strServer As String = ""
                        Dim strDatabase As String = ""
                        Dim strCube As String = ""
                        strMDX = CType(oItem, QueryDashBoardPanel).MdxCommand
                        ' An empty command is reported through EmptyMDX, and the editor text stays
                        ' unchanged.
                        If strMDX = "" Then
                            EmptyMDX()
                            Exit Function
                        End If

                        ' Null names stay as "", so the ToLower calls in the comparison below
                        ' cannot fail on them.
                        If CType(oItem, QueryDashBoardPanel).ServerName IsNot Nothing Then
                            strServer = CType(oItem, QueryDashBoardPanel).ServerName
                        End If
                        If CType(oItem, QueryDashBoardPanel).DatabaseName IsNot Nothing Then
                            strDatabase = CType(oItem, QueryDashBoardPanel).DatabaseName
                        End If
                        If CType(oItem, QueryDashBoardPanel).CubeName IsNot Nothing Then
                            strCube = CType(oItem, QueryDashBoardPanel).CubeName
                        End If

                        ' The comparison ignores case. A source cube "SALES" against an editor
                        ' cube "Sales" inserts without asking, while server "A" against "B" shows
                        ' the ServerDBCube prompt.
                        If strServer.ToLower <> Me.mvarQueryEditor.ServerName.ToLower OrElse strDatabase.ToLower <> Me.mvarQueryEditor.DatabaseName.ToLower OrElse strCube.ToLower <> Me.mvarQueryEditor.CubeName.ToLower Then
                            Dim oRes As DialogResult = ServerDBCube(strServer, strDatabase, strCube)
                            ' Yes keeps the copied command and No abandons the paste. Any other
                            ' result falls out of the Select and still inserts.
                            Select Case oRes
                                'Stay with command copied
                                Case DialogResult.Yes
                                    strMDX = strMDX

                                Case DialogResult.No
                                    Exit Function
                            End Select
                        Else
                            strMDX = strMDX
                        End If
                        ' The text goes in at the caret of the active text area. The editor's
                        ' MdxCommand is brought in line only after the Try block.
                        Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(strMDX)

                        bResult = True
                        Exit Select
                    Case LocalRepositoryFileEnum.DynamicDocument
                        Dim iCount As Integer = 0
                        Dim oSolution As Solution = Nothing
                        oSolution = FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.GetSolutionFromLRF(MyCPRepositoryFile, False)

                        ' A solution that cannot be loaded ends the paste with False.
                        If oSolution Is Nothing Then Exit Function
                        Dim bHasQueries As Boolean
                        ' Select Case True runs the first case whose condition holds, so
                        ' bHasQueries is True when any of the three lists is non-empty.
                        Select Case True
                            Case oSolution.QueryDesigners.Count > 0
                                bHasQueries = True
                            Case oSolution.QueryEditors.Count > 0
                                bHasQueries = True
                            Case oSolution.QueryDashboards.Count > 0
                                bHasQueries = True
                        End Select
                        If Not bHasQueries Then Exit Function
                        ' Dashboards count double. For example, one designer alone gives 1 and is
                        ' inserted with no dialog, but one dashboard alone gives 2 and opens the
                        ' picker. With iCount at most 1, the dashboard count must be 0, so the
                        ' Else branch only meets a single designer or editor.
                        iCount = oSolution.QueryDesigners.Count + oSolution.QueryEditors.Count + oSolution.QueryDashboards.Count * 2
                        If iCount > 1 Then
                            Dim oDiag As DialogSelectSingleQuery
                            Dim oItem As Object = Nothing
                            oDiag = New DialogSelectSingleQuery
                            ' The picker lists the solution's designers, editors and dashboard
                            ' panels under the file's display name.
                            oDiag.InitialiseControlState(MyCPRepositoryFile.DisplayName, oSolution)
                            oDiag.ShowDialog(Me)
                            oDiag.SendToBack()
                            FormMain.MainForm.FocusEnsure()
                            If oDiag.DialogOk Then
                                oItem = oDiag.SelectedObject
                            End If
                            Me.RemoveOwnedForm(oDiag)
                            oDiag.Dispose()
                            oDiag = Nothing
                            ' A cancelled picker leaves oItem as Nothing, so nothing is inserted
                            ' and False is returned.
                            If oItem Is Nothing Then Exit Function
                            'Pasted item may be designer, editor or Dashboardpanel
                            If oItem.GetType Is GetType(QueryDesigner) Then

                                Dim strMDX As String
                                Dim strServer As String = ""
                                Dim strDatabase As String = ""
                                Dim strCube As String = ""
                                ' The selection is matched by exact type. A designer, an editor
                                ' and a dashboard panel each supply MdxCommand and the three
                                ' connection names separately.
                                strMDX = CType(oItem, QueryDesigner).MdxCommand
                                If strMDX = "" Then
                                    EmptyMDX()
                                    Exit Function
                                End If
                                If CType(oItem, QueryDesigner).ServerName IsNot Nothing Then strServer = CType(oItem, QueryDesigner).ServerName
                                If CType(oItem, QueryDesigner).DatabaseName IsNot Nothing Then strDatabase = CType(oItem, QueryDesigner).DatabaseName
                                If CType(oItem, QueryDesigner).CubeName IsNot Nothing Then strCube = CType(oItem, QueryDesigner).CubeName

                                If strServer.ToLower <> Me.mvarQueryEditor.ServerName.ToLower OrElse strDatabase.ToLower <> Me.mvarQueryEditor.DatabaseName.ToLower OrElse strCube.ToLower <> Me.mvarQueryEditor.CubeName.ToLower Then
                                    Dim oRes As DialogResult = ServerDBCube(strServer, strDatabase, strCube)
                                    Select Case oRes
                                        'Stay with command copied
                                        Case DialogResult.Yes
                                            strMDX = strMDX

                                        Case DialogResult.No
                                            Exit Function
                                    End Select
                                Else
                                    strMDX = strMDX
                                End If
                                Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(strMDX)
                                bResult = True
                            ElseIf oItem.GetType Is GetType(QueryEditor) Then

                                Dim strMDX As String
                                Dim strServer As String = ""
                                Dim strDatabase As String = ""
                                Dim strCube As String = ""
                                strMDX = CType(oItem, QueryEditor).MdxCommand
                                If strMDX = "" Then
                                    EmptyMDX()
                                    Exit Function
                                End If
                                If CType(oItem, QueryEditor).ServerName IsNot Nothing Then strServer = CType(oItem, QueryEditor).ServerName
                                If CType(oItem, QueryEditor).DatabaseName IsNot Nothing Then strDatabase = CType(oItem, QueryEditor).DatabaseName
                                If CType(oItem, QueryEditor).CubeName IsNot Nothing Then strCube = CType(oItem, QueryEditor).CubeName

                                If strServer.ToLower <> Me.mvarQueryEditor.ServerName.ToLower OrElse strDatabase.ToLower <> Me.mvarQueryEditor.DatabaseName.ToLower OrElse strCube.ToLower <> Me.mvarQueryEditor.CubeName.ToLower Then
                                    Dim oRes As DialogResult = ServerDBCube(strServer, strDatabase, strCube)
                                    Select Case oRes
                                        'Stay with command copied
                                        Case DialogResult.Yes
                                            strMDX = strMDX

                                        Case DialogResult.No
                                            Exit Function
                                    End Select
                                Else
                                    strMDX = strMDX
                                End If
                                Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(strMDX)
                                bResult = True

                            ElseIf oItem.GetType Is GetType(QueryDashBoardPanel) Then

                                Dim oPanel As QueryDashBoardPanel = CType(oItem, QueryDashBoardPanel)
                                If oPanel.MdxCommand = "" Then
                                    EmptyMDX()
                                    Exit Function
                                End If
                                ' InsertPastedMdx performs the null-to-empty handling, the
                                ' comparison and the prompt; False means the user chose No.
                                If Not InsertPastedMdx(oPanel.MdxCommand, oPanel.ServerName, oPanel.DatabaseName, oPanel.CubeName) Then Exit Function
                                bResult = True

                            End If
                        Else
                            ' With exactly one query there is no dialog. A designer is taken
                            ' before an editor. On this branch an empty designer command exits
                            ' without calling EmptyMDX.
                            If oSolution.QueryDesigners.Count > 0 Then
                                ' Only the first designer is read here. With iCount at most 1, the
                                ' list holds exactly one entry.
                                Dim strMDX As String = oSolution.QueryDesigners(0).MdxCommand
                                If strMDX = "" Then Exit Function
                                Dim oQuery As QueryDesigner = oSolution.QueryDesigners(0)
                                If Not InsertPastedMdx(strMDX, oQuery.ServerName, oQuery.DatabaseName, oQuery.CubeName) Then Exit Function
                                bResult = True
                            ElseIf oSolution.QueryEditors.Count > 0 Then
                                Dim strMDX As String = oSolution.QueryEditors(0).MdxCommand
                                Dim strServer As String = ""
                                Dim strDatabase As String = ""
                                Dim strCube As String = ""
                                If strMDX = "" Then
                                    EmptyMDX()
                                    Exit Function
                                End If
                                ' The single editor is held as Object and cast back to QueryEditor
                                ' for each name.
                                Dim oQuery As Object = oSolution.QueryEditors(0)
                                If CType(oQuery, QueryEditor).ServerName IsNot Nothing Then strServer = CType(oQuery, QueryEditor).ServerName
                                If CType(oQuery, QueryEditor).DatabaseName IsNot Nothing Then strDatabase = CType(oQuery, QueryEditor).DatabaseName
                                If CType(oQuery, QueryEditor).CubeName IsNot Nothing Then strCube = CType(oQuery, QueryEditor).CubeName

                                If strServer.ToLower <> Me.mvarQueryEditor.ServerName.ToLower OrElse strDatabase.ToLower <> Me.mvarQueryEditor.DatabaseName.ToLower OrElse strCube.ToLower <> Me.mvarQueryEditor.CubeName.ToLower Then
                                    Dim oRes As DialogResult = ServerDBCube(strServer, strDatabase, strCube)
                                    Select Case oRes
                                        'Stay with command copied
                                        Case DialogResult.Yes
                                            strMDX = strMDX

                                        Case DialogResult.No
                                            Exit Function
                                    End Select
                                Else
                                    strMDX = strMDX
                                End If
                                Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(strMDX)
                                bResult = True
                            End If
                        End If
                    Case LocalRepositoryFileEnum.StaticReport

                        Dim oStatic As StaticReport = Nothing
                        ' The report is loaded through the drop-on-editor variant of the
                        ' explorer's loader.
                        oStatic = FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.GetStaticReportFromLRF_DropOnEditor(MyCPRepositoryFile)

                        If oStatic Is Nothing Then Exit Function
                        Dim oDiag As DialogSelectSingleQuery
                        Dim oItem As Object = Nothing
                        Dim bUseParentName As Boolean = False
                        oDiag = New DialogSelectSingleQuery
                        oDiag.InitialiseControlState(MyCPRepositoryFile.DisplayName, oStatic)
                        oDiag.ShowDialog(Me)
                        oDiag.SendToBack()
                        FormMain.MainForm.FocusEnsure()
                        If oDiag.DialogOk Then
                            oItem = oDiag.SelectedObject
                            ' UseParentName is read only when the picker closes with OK.
                            bUseParentName = oDiag.UseParentName
                        End If
                        Me.RemoveOwnedForm(oDiag)
                        oDiag.Dispose()
                        oDiag = Nothing
                        If oItem Is Nothing Then Exit Function
                        ' Only a static report panel can be pasted from a static report. Any other
                        ' selection ends with False.
                        If oItem.GetType IsNot GetType(QueryStaticReportPanel) Then Exit Function

                        Dim strMDX As String
                        Dim strServer As String = ""
                        Dim strDatabase As String = ""
                        Dim strCube As String = ""

                        strMDX = CType(oItem, QueryStaticReportPanel).MdxCommand
                        If strMDX = "" Then
                            EmptyMDX()
                            Exit Function
                        End If
                        If CType(oItem, QueryStaticReportPanel).ServerName IsNot Nothing Then
                            strServer = CType(oItem, QueryStaticReportPanel).ServerName
                        End If
                        If CType(oItem, QueryStaticReportPanel).DatabaseName IsNot Nothing Then
                            strDatabase = CType(oItem, QueryStaticReportPanel).DatabaseName
                        End If
                        If CType(oItem, QueryStaticReportPanel).CubeName IsNot Nothing Then
                            strCube = CType(oItem, QueryStaticReportPanel).CubeName
                        End If

                        ' The same case-insensitive comparison as the other branches; a mismatch
                        ' asks through ServerDBCube before inserting.
                        If strServer.ToLower <> Me.mvarQueryEditor.ServerName.ToLower OrElse strDatabase.ToLower <> Me.mvarQueryEditor.DatabaseName.ToLower OrElse strCube.ToLower <> Me.mvarQueryEditor.CubeName.ToLower Then
                            Dim oRes As DialogResult = ServerDBCube(strServer, strDatabase, strCube)
                            Select Case oRes
                                'Stay with command copied
                                Case DialogResult.Yes
                                    strMDX = strMDX

                                Case DialogResult.No
                                    Exit Function
                            End Select
                        Else
                            strMDX = strMDX
                        End If
                        Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(strMDX)
                        bResult = True

                    Case LocalRepositoryFileEnum.Designers
                        Dim oQueryDesigner As QueryDesigner = Nothing
                        ' The designer is looked up by the file's DisplayFile rather than by the
                        ' repository file object.
                        oQueryDesigner = FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.GetDesignerfromLRF(MyCPRepositoryFile.DisplayFile)
                        ' bResult is set before the checks. The Exit Function paths below still
                        ' return False, so True comes back once the insertion completes, or if an
                        ' exception is caught after this point.
                        bResult = True
                        If oQueryDesigner Is Nothing Then Exit Function
                        Dim strMDX As String
                        Dim strServer As String = ""
                        Dim strDatabase As String = ""
                        Dim strCube As String = ""
                        strMDX = oQueryDesigner.MdxCommand
                        ' An empty designer command is reported, and the function returns False.
                        If strMDX = "" Then
                            EmptyMDX()
                            Exit Function
                        End If
                        If oQueryDesigner.ServerName IsNot Nothing Then strServer = oQueryDesigner.ServerName
                        If oQueryDesigner.DatabaseName IsNot Nothing Then strDatabase = oQueryDesigner.DatabaseName
                        If oQueryDesigner.CubeName IsNot Nothing Then strCube = oQueryDesigner.CubeName

                        ' As in the other branches, only a differing server, database or cube
                        ' triggers the prompt, and only No stops the insert.
                        If strServer.ToLower <> Me.mvarQueryEditor.ServerName.ToLower OrElse strDatabase.ToLower <> Me.mvarQueryEditor.DatabaseName.ToLower OrElse strCube.ToLower <> Me.mvarQueryEditor.CubeName.ToLower Then
                            Dim oRes As DialogResult = ServerDBCube(strServer, strDatabase, strCube)
                            Select Case oRes
                                'Stay with command copied
                                Case DialogResult.Yes
                                    strMDX = strMDX

                                Case DialogResult.No
                                    Exit Function
                            End Select
                        Else
                            strMDX = strMDX
                        End If
                        Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(strMDX)
                End Select
            End If

        Catch eX As System.Exception
        End Try
        'Copy to Document
        Me.MdxQueryEditor.MdxCommand = Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.Document.TextContent
        ' The line just above has already set MdxCommand to the whole text area content, so the
        ' editor's command includes any inserted text.
        Return bResult
    End Function

    ''' <summary>
    ''' Inserts a pasted query's MDX at the caret. A source server, database or cube that differs
    ''' from the editor's (ignoring case; Nothing counts as "") asks first, and only No stops the
    ''' paste, returning False.
    ''' </summary>
    Private Function InsertPastedMdx(ByVal MyMdx As String, ByVal MyServer As String, ByVal MyDatabase As String, ByVal MyCube As String) As Boolean
        ' Nothing is treated as "", so a source with no server name compares equal to an editor
        ' whose ServerName is "".
        If MyServer Is Nothing Then MyServer = ""
        If MyDatabase Is Nothing Then MyDatabase = ""
        If MyCube Is Nothing Then MyCube = ""
        If MyServer.ToLower <> Me.mvarQueryEditor.ServerName.ToLower OrElse MyDatabase.ToLower <> Me.mvarQueryEditor.DatabaseName.ToLower OrElse MyCube.ToLower <> Me.mvarQueryEditor.CubeName.ToLower Then
            ' Any answer other than No goes on to insert the text.
            If ServerDBCube(MyServer, MyDatabase, MyCube) = DialogResult.No Then Return False
        End If
        Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(MyMdx)
        Return True
    End Function

#End Region

#Region "Copy/Paste"

    ''' <summary>
    ''' A remembered clipboard file path selects the repository-file paste; without one, the editor
    ''' performs its own paste.
    ''' </summary>
    Friend Sub OnMenuPaste(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuPaste.Click
        Try
            If Me.mvarClipBoardFile <> "" Then
                ' The path is cleared first, so it is set again only if the clipboard still
                ' carries a file name.
                Me.mvarClipBoardFile = ""
                Dim oDat As System.Windows.Forms.IDataObject
                oDat = System.Windows.Forms.Clipboard.GetDataObject()
                ' When the clipboard holds text, the format scan is skipped and the path stays "",
                ' so this click pastes nothing.
                If Not oDat.GetDataPresent(DataFormats.Text) Then
                    Dim fs As String()
                    fs = oDat.GetFormats
                    If Not fs Is Nothing AndAlso fs.Length > 0 Then
                        For Each sItem As String In fs
                            ' Only FileNameW is acted on. The other listed formats match cases
                            ' with no body, so they are passed over.
                            Select Case sItem
                                'Incepem sa controlam fiecare format pentru ca unele sunt intere si providerul nu le poate folosi
                                Case "Shell IDList Array"  'Format de Draguire din explorer
                                Case "DataObjectAttributes"  'Windows Explorer drag and drop
                                Case "FileDrop"
                                Case "FileNameW"
                                    ' The FileNameW data is read as a string array, and its first
                                    ' entry is taken as the path. A failed cast lands in the
                                    ' Catch.
                                    Me.mvarClipBoardFile = CType(oDat.GetData(sItem), String())(0)
                                    ' The Paste menu stays enabled only while a path is held.
                                    Me.MenuPaste.Enabled = Me.mvarClipBoardFile <> ""
                                Case "FileName"
                                Case "Shell Object Offsets"
                                Case "Preferred DropEffect"  'Format de Draguire din explorer
                            End Select
                        Next
                    End If
                End If

                If Me.mvarClipBoardFile <> "" Then
                    Dim oFile As New LocalRepositoryFile(Me.mvarClipBoardFile)
                    ' An invalid file clears the path and disables Paste until a new path is
                    ' stored.
                    If oFile.IsValid Then
                        ' The Boolean result is not used; the menus are refreshed below in any
                        ' case.
                        PasteExternalFile(oFile)
                    Else
                        Me.mvarClipBoardFile = ""
                        Me.MenuPaste.Enabled = False
                    End If
                End If
            Else

                ' The ordinary editor paste is used when no file path was remembered.
                Me.MdxQueryEditor.Paste()
            End If
            ' Refreshing the main form's menus after either route keeps their enabled states in
            ' step with the editor.
            SetMainFormMenus()
        Catch ex As System.Exception
        End Try

    End Sub

#End Region

#Region "Undo/Redo/Replace"
    ''' <summary>
    ''' Redo runs on the editor, then the main form's menus are refreshed. Exceptions are ignored.
    ''' </summary>
    Friend Sub OnMenuRedo(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuRedo.Click
        Try
            Me.MdxQueryEditor.Redo()

            SetMainFormMenus()
        Catch ex As System.Exception
        End Try
    End Sub

    Friend Sub OnMenuSelectAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuSelectAll.Click
    End Sub

    ''' <summary>
    ''' Undo mirrors Redo: the editor step first, then the menu refresh.
    ''' </summary>
    Friend Sub OnMenuUndo(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuUndo.Click
        Try
            Me.MdxQueryEditor.Undo()
            SetMainFormMenus()
        Catch ex As System.Exception
        End Try
    End Sub

#End Region

#Region "Find/FindAgain"

    ''' <summary>
    ''' Does nothing when the main form has no find/replace panel.
    ''' </summary>
    Friend Sub OnMenuFind(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFind.Click
        'Managed by Main Form
        If FormMain.MainForm.DCFindReplace IsNot Nothing Then
            ' The shared panel is unhidden before this editor's find control is placed in it.
            If FormMain.MainForm.DCFindReplace.IsHidden Then
                FormMain.MainForm.DCFindReplace.IsHidden = False
            End If

            ' The search text is seeded from the selection only when something is selected;
            ' otherwise the control keeps its earlier state.
            If Me.MdxQueryEditor.SelectedText.Length > 0 Then

                Me.FindReplaceMDXEditor.InitialiseControlState(Me.MdxQueryEditor.SelectedText)
            End If
            ' ViewItem shows this form's own find/replace control in the main form's shared panel.
            FormMain.MainForm.DCFindReplace.ViewItem(Me.FindReplaceMDXEditor)
        End If
    End Sub
#End Region

End Class
End Namespace
