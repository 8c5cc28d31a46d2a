' Exports the viewer's query result grid to an Excel workbook, closes the viewer window, and
' records query history for undo and redo. The Excel export runs in one of two ways. It can run
' silently into a fresh folder under the workspace mail directory, or through a save dialog that
' also carries border, spanning, Excel 2003 and GIS column options. Both export paths take the
' sheet name from whichever query object sits in the form's Tag, and both hand the grid and its
' result to QueryContextExcelBook.SaveSheet and Save. Closing cancels a running asynchronous query
' only after the user confirms, then releases results, grid, chart, history and the table source
' before activating what remains in the dock pane. UpdateHistory appends a snapshot to the lazily
' created history collection, first dropping entries past the current position.
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid

Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryResultsSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource
    Implements GarroTix.Utility.Documents.ISavableDocument

#Region "Private variables"
    ''' <summary>
    ''' Sheet name chosen by the last dialog export, taken from the Tag object's item or parameter
    ''' name.
    ''' </summary>
    Private mvarName As String
    ''' <summary>
    ''' Folder the save dialog opens in, kept per window and updated only when the user confirms a
    ''' dialog export.
    ''' </summary>
    Private LastExcelLocationToSave As String
    ''' <summary>
    ''' Backing field for the lazily created CPInternalQueries property.
    ''' </summary>
    Private mvarCPInternalQueries As CPInternalQueries
#End Region


#Region "EXPORT TO EXCEL"

    ''' <summary>
    ''' Writes the grid to "&lt;mail directory&gt;\&lt;new GUID&gt;\&lt;item name&gt;.xls" and
    ''' returns that path. It also hands back the item name through MyItemName for the caller. The
    ''' result is "" when table display is off, when Tag is empty, when Tag is none of the four
    ''' handled query types, or when saving throws.
    ''' </summary>
    Friend Function GetMailExcelFile(ByRef MyItemName As String) As String
        Dim directory As String = ""
        Dim FILE_NAME As String = ""
        Try
            If IsTableDisplayEnabled = False Then Return FILE_NAME
            If Me.Tag Is Nothing Then Return FILE_NAME

            ' ************************************************************
            ' Declare and assign options
            ' ************************************************************
            Select Case True
                ' The check compares exact runtime types, so an object of a derived class falls to
                ' Case Else and no file is produced.
                Case Me.Tag.GetType Is GetType(QueryDesigner)
                    MyItemName = CType(Me.Tag, QueryDesigner).ItemName
                Case Me.Tag.GetType Is GetType(QueryEditor)
                    MyItemName = CType(Me.Tag, QueryEditor).ItemName
                Case Me.Tag.GetType Is GetType(QueryParameter)
                    MyItemName = CType(Me.Tag, QueryParameter).MdxParameterName
                Case Me.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory)
                    MyItemName = CType(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory).ItemName
                Case Else
                    Return FILE_NAME
            End Select
            ' A new GUID folder per call keeps repeated mail exports of the same item from
            ' colliding on file name.
            directory = FormMain.MainForm.DCWorkspaceExplorer.MailDirectory.FullName & "\" & GarroTix.Strings.GuidHelper.GetGUID(False, True)
            FILE_NAME = directory & "\" & MyItemName & ".xls"
            If FILE_NAME = "" Then Return ""

            Dim _DirectoryInfo As New IO.DirectoryInfo(directory)

            ' Any existing folder of that name is deleted with its contents before it is
            ' recreated, so the folder holds only this workbook.
            If _DirectoryInfo.Exists Then _DirectoryInfo.Delete(True)
            _DirectoryInfo.Create()

            ' ************************************************************
            ' Generate file 
            ' ************************************************************
            FormMain.MainForm.Cursor = Cursors.WaitCursor
            FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)
            ' A plain book with default options: no GIS export and no GIS column map, as the
            ' SaveSheet call below passes False and Nothing.
            Dim QueryContextExcelBook As New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextExcelBook()

            If Not (MyItemName = "") Then
                QueryContextExcelBook.SaveSheet(CubePlayerResultsTableSource.QueryTableResult, CubePlayerResultsTableSource.GridQueryControl, MyItemName, False, Nothing)
            Else
                QueryContextExcelBook.SaveSheet(CubePlayerResultsTableSource.QueryTableResult, CubePlayerResultsTableSource.GridQueryControl, "Mysheet", False, Nothing)
            End If
            QueryContextExcelBook.Save(FILE_NAME)
            FormMain.MainForm.Cursor = Cursors.Default
            FormMain.MainForm.SetPanelStatus("")

            Return FILE_NAME
        Catch ex As Exception
            ' On failure the cursor and status bar are restored, and control falls through to
            ' return "" instead of a path.
            FormMain.MainForm.Cursor = Cursors.Default
            FormMain.MainForm.SetPanelStatus("")
        End Try
        FormMain.MainForm.Cursor = Cursors.Default
        FormMain.MainForm.SetPanelStatus("")
        Return ""
    End Function

    ''' <summary>
    ''' Dialog-driven export. It gathers a description for every grid column, shows the location
    ''' dialog, and applies the chosen options to a QueryContextExcelBook. It then saves the
    ''' workbook and, if requested, opens the file with its associated program.
    ''' </summary>
    Public Overrides Sub OnMenuExportToExcel(ByVal sender As Object, ByVal e As EventArgs)
        Dim ExportForGis As Boolean
        Dim QueryContextExcelBook As QueryContextExcelBook
        Dim FILE_DIALOG As DialogFileLocation
        Dim FILE_NAME As String = ""
        Dim FILE_OPEN As Boolean
        Dim itemName As String = ""
        Dim GisColumnDictionary As Dictionary(Of String, List(Of String))
        Dim GRID_COLUMN_NAME_AND_DESCRIPTION As Dictionary(Of String, List(Of String))
        Dim ExcelBorderi As Boolean
        Dim SpanRows As Boolean
        Dim SpanColumns As Boolean
        ' "2007" unless the dialog's Excel 2003 box is checked; the string only selects the
        ' CompatibilityMode set below.
        Dim Compatibility As String = "2007"


        If IsTableDisplayEnabled = False Then Exit Sub

        Try

            ' Resolves the default item name shown in the dialog; an unrecognised Tag type leaves
            ' it "".
            If Not (Me.Tag Is Nothing) Then
                Select Case True
                    Case Me.Tag.GetType Is GetType(QueryDesigner)
                        itemName = CType(Me.Tag, QueryDesigner).ItemName
                    Case Me.Tag.GetType Is GetType(QueryEditor)
                        itemName = CType(Me.Tag, QueryEditor).ItemName
                    Case Me.Tag.GetType Is GetType(QueryParameter)
                        itemName = CType(Me.Tag, QueryParameter).MdxParameterName
                    Case Me.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory)
                        itemName = CType(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory).ItemName
                End Select
            End If

            GRID_COLUMN_NAME_AND_DESCRIPTION = Nothing

            Try
                ' Maps a readable description of each column to a list holding that column's grid
                ' name, so the dialog can offer columns, for example for GIS mapping, by their
                ' header text.
                GRID_COLUMN_NAME_AND_DESCRIPTION = New Dictionary(Of String, List(Of String))
                For index As Integer = 0 To CubePlayerResultsTableSource.GridQueryControl.Cols.Count - 1
                    Dim column_description As String = String.Empty

                    If String.IsNullOrEmpty(CubePlayerResultsTableSource.GridQueryControl.Cols(index).Name) Then
                        'Implement safe index to avoid duplicate key exception when exporting 
                        'safe index is created by defining such a columns as index always new 
                        'formed string from iteration index
                        'e.g. SafeIndex0 , SafeIndex1 and so on untill all empty (with no name defined in column)
                        'column is covered. This is because cube player is not able to define own unique index 
                        'on empty columns in C1FlexGrid control (this is possible when export is made by MDX expression editor
                        'or datapilot windows of cube player
                        CubePlayerResultsTableSource.GridQueryControl.Cols(index).Name = "SafeIndex_" & index.ToString()
                    End If

                    ' Joins the texts of all fixed (header) rows of this column with " - ", adding
                    ' the separator only once some text has been collected. For example, header
                    ' cells "Sales" and "Q1" in a non-fixed column give "Sales - Q1 (Column
                    ' header)".
                    For item As Integer = 0 To CubePlayerResultsTableSource.GridQueryControl.Rows.Fixed - 1
                        Dim cell = CubePlayerResultsTableSource.GridQueryControl.Item(item, index)
                        Dim val As String
                        If cell Is Nothing Then val = "" Else val = cell.ToString

                        If (item = CubePlayerResultsTableSource.GridQueryControl.Rows.Fixed - 1) Then
                            column_description = column_description & val
                        Else
                            column_description = column_description & val
                            If Not (column_description = "") Then
                                column_description = column_description & " - "
                            End If
                        End If
                    Next

                    ' Columns inside the fixed range are row headers; the suffix also tells a row
                    ' header and a column header with the same text apart.
                    If index < CubePlayerResultsTableSource.GridQueryControl.Cols.Fixed Then
                        column_description = column_description & " " & "(Row header)"

                    Else
                        column_description = column_description & " " & "(Column header)"
                    End If

                    Dim entry As List(Of String) = New List(Of String)
                    entry.Add(CubePlayerResultsTableSource.GridQueryControl.Cols(index).Name)

                    ' When two columns produce the same description, only the first is kept,
                    ' because Dictionary.Add would throw on a duplicate key.
                    If Not GRID_COLUMN_NAME_AND_DESCRIPTION.ContainsKey(column_description) Then
                        GRID_COLUMN_NAME_AND_DESCRIPTION.Add(column_description, entry)
                    End If

                Next

            Catch ex As Exception
                ' A failure here leaves a partly filled or empty map, which is still passed to the
                ' dialog.
                GarroTix.Utility.Ostalo.E(ex)
            End Try

            FILE_DIALOG = New DialogFileLocation(DialogFileLocation.FileTypeEnum.Excel, GRID_COLUMN_NAME_AND_DESCRIPTION)
            FILE_DIALOG.AllowReplacing = True


            If Not (itemName = "") Then
                FILE_DIALOG.txtItemName.Text = itemName
            End If

            ExportForGis = False
            GisColumnDictionary = Nothing
            FILE_DIALOG.Location = LastExcelLocationToSave
            FILE_DIALOG.ShowDialog(Me)

            ' These defaults stay in force when the dialog is cancelled; FILE_NAME then stays ""
            ' and the method returns after disposing the dialog.
            ExcelBorderi = False
            SpanRows = False
            SpanColumns = False
            Compatibility = "2007"
            FormMain.MainForm.FocusEnsure()

            If FILE_DIALOG.DialogOk = True Then
                FILE_NAME = FILE_DIALOG.ItemFile
                FILE_OPEN = FILE_DIALOG.OpenDocument
                LastExcelLocationToSave = FILE_DIALOG.ItemLocation

                If FILE_DIALOG.CheckBoxExportToExcel2003.Checked = True Then Compatibility = "2003"
                ExcelBorderi = FILE_DIALOG.ExcelBorderi
                SpanRows = FILE_DIALOG.SpanRows
                SpanColumns = FILE_DIALOG.SpanColumns
                ExportForGis = FILE_DIALOG.ExportForGis
                ' A GIS export forces row and column spanning off, whatever was ticked.
                If ExportForGis = True Then
                    SpanRows = False
                    SpanColumns = False
                End If
                ' Only GIS column entries with a non-null value list are copied; the rest are left
                ' out of the export.
                If FILE_DIALOG.GisColumn IsNot Nothing Then
                    GisColumnDictionary = New Dictionary(Of String, List(Of String))
                    For Each kvp As KeyValuePair(Of String, List(Of String)) In FILE_DIALOG.GisColumn
                        If kvp.Value IsNot Nothing Then
                            GisColumnDictionary.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                End If

            End If
            ' The dialog is released before any file work, so it is gone even though the export
            ' may still fail.
            RemoveOwnedForm(FILE_DIALOG)
            FILE_DIALOG.Dispose()
            If FILE_NAME = "" Then Return

            FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)
            QueryContextExcelBook = New QueryContextExcelBook

            If Compatibility = "2003" Then
                QueryContextExcelBook.CompatibilityMode = CompatibilityMode.Excel2003
            Else
                QueryContextExcelBook.CompatibilityMode = CompatibilityMode.Excel2007
            End If

            QueryContextExcelBook.DaLiBorder = ExcelBorderi
            QueryContextExcelBook.DaLiDaSpanamColumn = SpanColumns
            QueryContextExcelBook.DaLiDaSpanamRow = SpanRows

            ' The Tag is resolved again here to set mvarName, the sheet name. An empty name or a
            ' missing Tag gives the sheet "Mysheet".
            If Not (Me.Tag Is Nothing) Then
                ' ************************************************************
                ' Declare and assign options
                ' ************************************************************
                Select Case True
                    Case Me.Tag.GetType Is GetType(QueryDesigner)
                        Me.mvarName = CType(Me.Tag, QueryDesigner).ItemName
                    Case Me.Tag.GetType Is GetType(QueryEditor)
                        Me.mvarName = CType(Me.Tag, QueryEditor).ItemName
                    Case Me.Tag.GetType Is GetType(QueryParameter)
                        Me.mvarName = CType(Me.Tag, QueryParameter).MdxParameterName
                    Case Me.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory)
                        Me.mvarName = CType(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory).ItemName
                End Select

                If Not (mvarName = "") Then
                    QueryContextExcelBook.SaveSheet(CubePlayerResultsTableSource.QueryTableResult, CubePlayerResultsTableSource.GridQueryControl, mvarName, _
                                                    ExportForGis, GisColumnDictionary)
                Else
                    QueryContextExcelBook.SaveSheet(CubePlayerResultsTableSource.QueryTableResult, CubePlayerResultsTableSource.GridQueryControl, "Mysheet", _
                                                     ExportForGis, GisColumnDictionary)
                End If
            Else
                QueryContextExcelBook.SaveSheet(CubePlayerResultsTableSource.QueryTableResult, CubePlayerResultsTableSource.GridQueryControl, "Mysheet", _
                                                ExportForGis, GisColumnDictionary)
            End If

            QueryContextExcelBook.Save(FILE_NAME)

            ' Process.Start with a file path opens it through the shell's file association.
            If FILE_OPEN = True Then System.Diagnostics.Process.Start(FILE_NAME)

        Catch ex As Exception
            ' Errors are reported, and the status bar is cleared both here and after the Try, so
            ' it never stays on the generating message.
            GarroTix.Orion.Utility.E(ex)
            FormMain.MainForm.SetPanelStatus("")
        End Try
        FormMain.MainForm.SetPanelStatus("")
    End Sub

    Public Overrides Sub OnMenuExportToPDF(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

#End Region

#Region "Graph2D"

    ''' <summary>
    ''' After the base class shows the 2D graph, the main form's menus and toolbars are rebuilt. The
    ''' rebuild is skipped while the main form reports it is checking tabs.
    ''' </summary>
    Public Overrides Sub OnShowGraph2D(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        MyBase.OnShowGraph2D(MySender, MyEvent)

        If FormMain.MainForm.IsTabChecking = False Then
            FormMain.MainForm.InitialiseMenuState()
            FormMain.MainForm.InitialiseGeneralToolbar()
            FormMain.MainForm.InitialiseApplicationToolbar()
        End If
    End Sub
    ''' <summary>
    ''' Initial graph display, delegated to the base class without refreshing menus or toolbars.
    ''' </summary>
    Public Sub OnShowGraph2D_Init(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        MyBase.OnShowGraph2D_Init(MySender, MyEvent)
    End Sub


#End Region

#Region "Close"

    ''' <summary>
    ''' Closing from outside goes through the same path as the close command, with no sender.
    ''' </summary>
    Public Overrides Sub CloseContent()
        OnClose(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Shuts the viewer down in two guarded phases. First, a running asynchronous query is
    ''' cancelled, and answering No to the prompt abandons the close entirely. Second, the results,
    ''' grid, chart, history and table source are released, the dock content is hidden and closed,
    ''' and the pane's remaining active content is activated.
    ''' </summary>
    Public Overrides Sub OnClose(ByVal MySender As Object, ByVal MyEvent As EventArgs)

        Try
            If Not (Me.CubePlayerResultsTableSource Is Nothing) Then
                If Not (Me.CubePlayerResultsTableSource.CPAsynQuery Is Nothing) Then
                    If CubePlayerResultsTableSource.CPAsynQuery.IsBusy Then
                        ' This Exit Sub is the only way the user can stop the close; any exception
                        ' in this phase is swallowed and the cleanup continues.
                        If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00051_ON_SHUT_DOWN_CANCEL_QUERY_1, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then Exit Sub

                        FormMain.MainForm.Cursor = Cursors.WaitCursor
                        FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.Z00051_ON_SHUT_DOWN_CANCEL_QUERY_2)
                        CubePlayerResultsTableSource.CancelQuery()
                        FormMain.MainForm.Cursor = Cursors.Default
                        FormMain.MainForm.SetPanelStatus("")
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

        Try

            ' ************************************************************
            ' Internal
            ' ************************************************************
            If Not (Me.QueryTableResult Is Nothing) Then
                ' The phase-two steps run in one outer Try, so an exception at any step skips all
                ' later steps, including the dock close.
                Me.QueryTableResult.CleanupALL()
            End If

            If Not (Me.QueryTableSource.GridQueryControl Is Nothing) Then
                ' Setting both counts to zero empties the grid before its owner is disposed below.
                Me.QueryTableSource.GridQueryControl.Cols.Count = 0
                Me.QueryTableSource.GridQueryControl.Rows.Count = 0
            End If

            If Not (Me.CubePlayerResultsGraph2DSource Is Nothing) Then
                If Not (Me.CubePlayerResultsGraph2DSource.Chart2DControl Is Nothing) Then
                    Try
                        Call Me.CubePlayerResultsGraph2DSource.Chart2DControl.Dispose()
                        Call Me.CubePlayerResultsGraph2DSource.Dispose()
                    Catch ex As Exception
                    End Try

                End If
            End If

            ' Both the property and its backing field are cleared. The property creates an empty
            ' collection when the field is Nothing, so this call never finds it missing.
            If Not (Me.CPInternalQueries Is Nothing) Then
                Me.CPInternalQueries.Clear()
            End If


            If Not (mvarCPInternalQueries Is Nothing) Then
                mvarCPInternalQueries.Clear()
            End If

            If Not (Me.CubePlayerResultsTableSource.varMiniGraph Is Nothing) Then
                If Not (Me.CubePlayerResultsTableSource.varMiniGraph.Renderers Is Nothing) Then
                    Me.CubePlayerResultsTableSource.varMiniGraph.Renderers.Clear()
                End If
                Me.CubePlayerResultsTableSource.varMiniGraph.Clear()
            End If

            ' The pane is read before the content is hidden and closed, so it is still known for
            ' reactivating its other content afterwards.
            Dim _CurrentPane As GarroTix.DockingManager.DockPane = Me.DockHandler.PanelPane

            Try

                ' Disposal and hiding share a Try; a failure in either is ignored, and the close
                ' below still runs.
                Me.CubePlayerResultsTableSource.Dispose()
                If Not (Me.DockHandler Is Nothing) Then
                    Me.DockHandler.Hide()
                End If

            Catch ex As Exception
            End Try


            ' Close is skipped when disposing the table source has already disposed this form.
            If Me.IsDisposed = False Then
                Me.DockHandler.Close()
            End If

            If _CurrentPane Is Nothing Then Exit Sub

            ' ************************************************************
            ' Activate parent
            ' ************************************************************
            If (FormMain.MainForm.IsDockStateAutoHide(_CurrentPane.DockState)) = False Then
                If Not (_CurrentPane.ActiveContent Is Nothing) Then _CurrentPane.ActiveContent.DockHandler.Activate()
            End If

        Catch ex As Exception
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' Ctrl+N calls OnControlKey(True). F1 without Ctrl opens the export MDX help topic in the main
    ''' form's selected language, and any help failure is ignored. Ctrl+F1 does nothing.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.Control = True AndAlso e.KeyCode = Global.System.Windows.Forms.Keys.N Then OnControlKey(True)
        If e.Control = True AndAlso e.KeyCode = Global.System.Windows.Forms.Keys.F1 Then
        Else
            Select Case e.KeyCode
                Case Global.System.Windows.Forms.Keys.Menu
                Case Global.System.Windows.Forms.Keys.F1
                    Try
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.CubePlayerExportMDX, FormMain.MainForm.SelectedLanguage)
                    Catch ex As Exception
                    End Try
            End Select
        End If
    End Sub

    Private Sub OnMeKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Global.System.Windows.Forms.Keys.ControlKey
            Case Global.System.Windows.Forms.Keys.Menu
            Case Global.System.Windows.Forms.Keys.F1
        End Select
    End Sub
#Region "UNDO REDO"
#Region "HISTORY"

    ''' <summary>
    ''' Snapshot of the query the viewer currently shows within the undo/redo history.
    ''' </summary>
    Private trenutniHistori As CPInternalQuery
    ''' <summary>
    ''' Position of the current entry in the history. After every UpdateHistory it equals the entry
    ''' count, so the newest entry's position is the count itself.
    ''' </summary>
    Private trenutni_index_u_redo_undo_steku As Integer

    Friend Property CurrentHistory() As CPInternalQuery
        Get
            Return trenutniHistori
        End Get
        Set(ByVal value As CPInternalQuery)
            trenutniHistori = value
        End Set
    End Property
    Public ReadOnly Property CurrentHistoryIndex() As Integer
        Get
            Return trenutni_index_u_redo_undo_steku
        End Get
    End Property

    Public ReadOnly Property CPInternalQueries() As CPInternalQueries
        Get
            ' Created on first access, so callers always get a collection, never Nothing.
            If mvarCPInternalQueries Is Nothing Then mvarCPInternalQueries = New CPInternalQueries()
            Return mvarCPInternalQueries
        End Get
    End Property

    ''' <summary>
    ''' Adds a history entry for the given query and makes it current. Any entries left after an
    ''' undo are dropped first, so redo can no longer reach them. For example, with five entries and
    ''' a current index of 3, indexer positions 3 and 4 are removed; the new entry then gets Index
    ''' 4, and the current index becomes 4.
    ''' </summary>
    Private Sub UpdateHistory(ByRef MyHistory As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory)
        Dim mvarNewInternalQuery As New CPInternalQuery(MyHistory)
        If mvarNewInternalQuery Is Nothing Then Exit Sub

        ' Truncation needs the current index to be below the count and more than one entry to
        ' exist. With a single entry nothing is removed, whatever the index.
        If trenutni_index_u_redo_undo_steku < Me.CPInternalQueries.Count AndAlso Me.CPInternalQueries.Count > 1 Then
            ' Entries are first copied to a separate list, so removing them does not shift the
            ' positions the copy loop reads.
            Dim lista As ArrayList = New ArrayList
            For i As Integer = trenutni_index_u_redo_undo_steku To Me.CPInternalQueries.Count - 1
                lista.Add(Me.CPInternalQueries(i))
            Next

            If lista.Count > 0 Then
                ' A failed removal stops further removals silently; the new entry is still
                ' appended after whatever remains.
                Try
                    For i As Integer = 0 To lista.Count - 1
                        Me.CPInternalQueries.Remove(CType(lista(i), CPInternalQuery))
                    Next
                Catch ex As Exception
                End Try
            End If

        End If

        ' Measures are cloned, so later changes to the live result do not alter the stored
        ' snapshot. A failure here only leaves the snapshot without measures and does not block
        ' the Add.
        Try
            mvarNewInternalQuery.QueryMeasures = Me.QueryTableResult.QueryMeasures.Clone()
            mvarNewInternalQuery.IsExceptionDefined = Me.QueryTableResult.IsExceptionDefined
        Catch ex As Exception
        End Try
        Me.CPInternalQueries.Add(mvarNewInternalQuery, True)
        ' Index is assigned after Add, so it matches the new count and the 1-based position
        ' described above.
        mvarNewInternalQuery.Index = Me.CPInternalQueries.Count

        trenutni_index_u_redo_undo_steku = Me.CPInternalQueries.Count
        trenutniHistori = mvarNewInternalQuery
        ' The same snapshot is taken again through the current-history reference, this time
        ' outside any guard, so a failure here propagates to the caller.
        trenutniHistori.QueryMeasures = Me.QueryTableResult.QueryMeasures.Clone()
        trenutniHistori.IsExceptionDefined = Me.QueryTableResult.IsExceptionDefined

        ' Rebuilds the undo and redo menus from the updated collection and index.
        Me.UpdateHistoryMenus()

    End Sub
#End Region
#End Region


End Class
End Namespace
