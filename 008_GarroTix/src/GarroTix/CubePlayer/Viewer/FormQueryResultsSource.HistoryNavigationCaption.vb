' Keeps an undo/redo history of executed cube queries for the results form and builds the caption
' of its results table. UpdateHistory1 appends a snapshot of the current query (names, source MDX,
' measures) after dropping any entries past the current position. The Move methods pick an entry,
' make it current and re-run its MDX and measures through the results table source, putting the
' old position back if that throws. CPInternalQueries, the current index and the current entry are
' shared by all of them. After an update, or a move that gets past its guards, the Edit menu's
' First/Last/Undo/Redo items are refreshed. SetCaption stores its result in CaptionOriginal, which
' SetCaption_Ctrl reuses, so SetCaption has to run first.
#Region " Imports "
Imports GarroTix.Connectors.MSOlap80

Imports GarroTix.Forms
Imports GarroTix.Forms.MSOlap80
Imports GarroTix.Forms.MSOlap80.InteropAdomd


Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Controls.MSOlap80.InteropAdomd


Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdConstants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ContextDimensionTypeEnum

Imports C1.Win.C1Preview
Imports C1.Win.C1Ribbon

Imports GarroTix.Common.Win
Imports GarroTix.Common.WinForms
Imports GarroTix.Common.Errors
Imports GarroTix.Common.Types
Imports GarroTix.Common.Tooltips

Imports GarroTix.Utility
Imports GarroTix.Utility.Documents
Imports GarroTix.Utility.DataExchange.Xml

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.ReportingServices
Imports GarroTix.CP3.Expressions
Imports Microsoft.ReportingServices.RdlExpressions



#End Region

Namespace GarroTix.CubePlayer.Viewer


Partial Public Class FormQueryResultsSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource
    Implements ISavableDocument


    ''' <summary>
    ''' Caption last computed by SetCaption, before any new-window marker is added; SetCaption_Ctrl
    ''' rebuilds the visible caption from it.
    ''' </summary>
    Private CaptionOriginal As String

#Region " History "

    ''' <summary>
    ''' Records the query now shown as a new history entry and makes it current, discarding any redo
    ''' entries that lie beyond the current position.
    ''' </summary>
    Private Sub UpdateHistory1(ByRef MyHistory As QueryHistory)

        Dim histori As New CPInternalQuery

        histori.UniqueName = MyHistory.ItemUniqueName
        histori.ShortName = MyHistory.ShortName
        histori.FriendlyName = MyHistory.FriendlyName

        ' The MDX is taken only when the results source and its result both exist; otherwise the
        ' entry keeps no MdxCommand.
        If Not CubePlayerResultsTableSource Is Nothing AndAlso _
           Not CubePlayerResultsTableSource.QueryTableResult Is Nothing Then

            histori.MdxCommand = CubePlayerResultsTableSource.QueryTableResult.SourceMdx
        End If

        If Not histori Is Nothing Then

            ' Truncates the redo branch. With 5 entries and current index 3, positions 3 and 4
            ' (the 4th and 5th entries) are gathered and removed, so the new entry becomes the
            ' 4th.
            If trenutni_index_u_redo_undo_steku < CPInternalQueries.Count AndAlso CPInternalQueries.Count > 1 Then

                ' Entries are gathered first and then removed by reference, because removing them
                ' inside the position loop would shift the entries that remain.
                Dim oneForRemove As New ArrayList

                For i As Integer = trenutni_index_u_redo_undo_steku To CPInternalQueries.Count - 1

                    oneForRemove.Add(CPInternalQueries(i))
                Next

                Dim exc As Exception
                If oneForRemove.Count > 0 Then
                    ' A failure while removing is swallowed, so any entries not yet removed stay
                    ' in the list.
                    Try

                        For i As Integer = 0 To oneForRemove.Count - 1

                            CPInternalQueries.Remove(CType(oneForRemove(i), CPInternalQuery))
                        Next
                    Catch exc

                    End Try
                End If
            End If

            Dim s As String
            ' If QueryTableResult is Nothing or is not a QueryResult, the exception is swallowed
            ' and the entry is added without measures.
            Try

                histori.QueryMeasures = CType(QueryTableResult, QueryResult).QueryMeasures.Clone()
                histori.IsExceptionDefined = QueryTableResult.IsExceptionDefined
            Catch ex As Exception

                s = ""
            End Try

            ' Index is set to Count right after adding, so the third entry gets Index 3. The
            ' current index therefore counts the entries up to and including the current one. The
            ' Move methods rely on this: position index-2 is the previous entry and position index
            ' is the next, given the zero-based positions that MoveLast's Count - 1 uses.
            CPInternalQueries.Add(histori, True)
            histori.Index = CPInternalQueries.Count

            trenutni_index_u_redo_undo_steku = CPInternalQueries.Count
            trenutniHistori = histori

            ' trenutniHistori was just set to histori, so this writes to the same entry again.
            Try

                trenutniHistori.QueryMeasures = CType(QueryTableResult, QueryResult).QueryMeasures.Clone()
                trenutniHistori.IsExceptionDefined = QueryTableResult.IsExceptionDefined
            Catch ex As Exception

            End Try
        End If

        UpdateHistoryMenus()
    End Sub

    ''' <summary>
    ''' Leaves the list and the position unchanged and only refreshes the menu states.
    ''' </summary>
    Private Sub UpdateHistory2(ByRef MyHistory As QueryHistory)

        UpdateHistoryMenus()
    End Sub

    ''' <summary>
    ''' With 4 entries at index 4, First/Undo are enabled (4 &gt; 2) and Last/Redo are disabled. At
    ''' index 2 it is the reverse, so index 2 acts as the lowest reachable position.
    ''' </summary>
    Friend Sub UpdateHistoryMenus()

        Dim cnt_histori As Integer = CPInternalQueries.Count

        ' With zero or one entry nothing is touched, and the menu items keep whatever state they
        ' had.
        If cnt_histori > 1 Then

            FormMain.MainForm.MenuEditGotoFirst.Enabled = (trenutni_index_u_redo_undo_steku > 2)
            FormMain.MainForm.MenuEditGotoLast.Enabled = (trenutni_index_u_redo_undo_steku < cnt_histori)

            FormMain.MainForm.MenuEditUndo.Enabled = (trenutni_index_u_redo_undo_steku > 2)
            FormMain.MainForm.MenuEditRedo.Enabled = (trenutni_index_u_redo_undo_steku < cnt_histori)
        End If
    End Sub

    ''' <summary>
    ''' Jumps to the entry at position 1, the second entry, whose Index is 2. This matches the
    ''' menus, which disable First and Undo at index 2.
    ''' </summary>
    Friend Sub MoveFirst()

        Dim isSuccess As Boolean = True

        If CPInternalQueries.Count <= 1 Then

            Exit Sub
        End If

        Dim histori As CPInternalQuery = CPInternalQueries(1)
        If histori Is Nothing Then Exit Sub

        ' The index moves before the query is re-run. If re-running throws, the exception is
        ' swallowed and the previous index and current entry are restored.
        Dim previousIndex As Integer = trenutni_index_u_redo_undo_steku
        Dim previousHistori As CPInternalQuery = trenutniHistori

        trenutni_index_u_redo_undo_steku = histori.Index

        trenutniHistori = histori

        Try

            ' When there is no results source or result, the position still changes but no query
            ' is re-run.
            If Not CubePlayerResultsTableSource Is Nothing AndAlso _
               Not CubePlayerResultsTableSource.QueryTableResult Is Nothing Then

                QueryTableResult.IsExceptionDefined = histori.IsExceptionDefined

                CubePlayerResultsTableSource.OnReExecuteMeasures1( _
                                                        histori.MdxCommand, _
                                                        isSuccess, _
                                                        histori.QueryMeasures, _
                                                        InternalDrillTypeEnum.INTERNAL_DRILL_MOVE_FIRST, _
                                                        CType(trenutniHistori.Tag, QueryHistory))

                ' An entry that has no QueryHistory tag yet gets one from the results source after
                ' its first re-run. The next visit to that entry then passes that tag to
                ' OnReExecuteMeasures1.
                If histori.Tag Is Nothing Then

                    Dim myQueryHistory As QueryHistory = CubePlayerResultsTableSource.GetQueryHistory(Nothing, InternalDrillTypeEnum.INTERNAL_DRILL_NONE)
                    If Not myQueryHistory Is Nothing Then

                        histori.Tag = myQueryHistory
                    End If
                End If
            End If
        Catch ex As Exception
            trenutni_index_u_redo_undo_steku = previousIndex
            trenutniHistori = previousHistori
        End Try

        UpdateHistoryMenus()
    End Sub

    ''' <summary>
    ''' Steps back one entry. At index 4 it reads position 2, whose Index is 3, so the index becomes
    ''' 3. It depends on Undo being enabled only above index 2.
    ''' </summary>
    Friend Sub MovePrevious()

        If CPInternalQueries.Count <= 0 Then

            Exit Sub
        End If

        Dim isSuccess As Boolean = True

        Dim histori As CPInternalQuery = CPInternalQueries(trenutni_index_u_redo_undo_steku - 2)
        If histori Is Nothing Then Exit Sub

        Dim previousIndex As Integer = trenutni_index_u_redo_undo_steku
        Dim previousHistori As CPInternalQuery = trenutniHistori

        trenutni_index_u_redo_undo_steku = histori.Index

        trenutniHistori = histori

        Try

            If Not CubePlayerResultsTableSource Is Nothing AndAlso _
               Not CubePlayerResultsTableSource.QueryTableResult Is Nothing Then

                QueryTableResult.IsExceptionDefined = histori.IsExceptionDefined

                CubePlayerResultsTableSource.OnReExecuteMeasures1( _
                                                        histori.MdxCommand, _
                                                        isSuccess, _
                                                        histori.QueryMeasures, _
                                                        InternalDrillTypeEnum.INTERNAL_DRILL_MOVE_PREVIOUS, _
                                                        CType(trenutniHistori.Tag, QueryHistory))

                If histori.Tag Is Nothing Then

                    Dim myQueryHistory As QueryHistory = CubePlayerResultsTableSource.GetQueryHistory(Nothing, InternalDrillTypeEnum.INTERNAL_DRILL_NONE)
                    If Not myQueryHistory Is Nothing Then

                        histori.Tag = myQueryHistory
                    End If
                End If
            End If
        Catch ex As Exception
            trenutni_index_u_redo_undo_steku = previousIndex
            trenutniHistori = previousHistori
        End Try

        UpdateHistoryMenus()
    End Sub

    ''' <summary>
    ''' Steps forward one entry. At index 3 it reads position 3, whose Index is 4. It depends on
    ''' Redo being enabled only while the index is below Count.
    ''' </summary>
    Friend Sub MoveNext()

        If CPInternalQueries.Count <= 0 Then

            Exit Sub
        End If

        Dim histori As CPInternalQuery = CPInternalQueries(trenutni_index_u_redo_undo_steku)
        If histori Is Nothing Then Exit Sub

        Dim previousIndex As Integer = trenutni_index_u_redo_undo_steku
        Dim previousHistori As CPInternalQuery = trenutniHistori

        trenutni_index_u_redo_undo_steku = histori.Index

        trenutniHistori = histori

        Try

            If Not CubePlayerResultsTableSource Is Nothing AndAlso _
               Not CubePlayerResultsTableSource.QueryTableResult Is Nothing Then

                QueryTableResult.IsExceptionDefined = histori.IsExceptionDefined

                ' Unlike MoveFirst and MovePrevious, this passes True directly instead of the
                ' isSuccess variable.
                CubePlayerResultsTableSource.OnReExecuteMeasures1( _
                                                        histori.MdxCommand, _
                                                        True, _
                                                        histori.QueryMeasures, _
                                                        InternalDrillTypeEnum.INTERNAL_DRILL_MOVE_NEXT, _
                                                        CType(trenutniHistori.Tag, QueryHistory))

                If histori.Tag Is Nothing Then

                    Dim myQueryHistory As QueryHistory = CubePlayerResultsTableSource.GetQueryHistory(Nothing, InternalDrillTypeEnum.INTERNAL_DRILL_NONE)
                    If Not myQueryHistory Is Nothing Then

                        histori.Tag = myQueryHistory
                    End If
                End If
            End If
        Catch ex As Exception
            trenutni_index_u_redo_undo_steku = previousIndex
            trenutniHistori = previousHistori
        End Try

        UpdateHistoryMenus()
    End Sub

    ''' <summary>
    ''' Jumps to the final entry; its Index equals Count, so afterwards Last and Redo are disabled.
    ''' </summary>
    Friend Sub MoveLast()

        If CPInternalQueries.Count <= 0 Then

            Exit Sub
        End If

        Dim histori As CPInternalQuery = CPInternalQueries(CPInternalQueries.Count - 1)
        If histori Is Nothing Then Exit Sub

        Dim previousIndex As Integer = trenutni_index_u_redo_undo_steku
        Dim previousHistori As CPInternalQuery = trenutniHistori

        trenutni_index_u_redo_undo_steku = histori.Index

        trenutniHistori = histori

        Try

            If Not CubePlayerResultsTableSource Is Nothing AndAlso _
               Not CubePlayerResultsTableSource.QueryTableResult Is Nothing Then

                QueryTableResult.IsExceptionDefined = histori.IsExceptionDefined

                CubePlayerResultsTableSource.OnReExecuteMeasures1( _
                                                        histori.MdxCommand, _
                                                        True, _
                                                        histori.QueryMeasures, _
                                                        InternalDrillTypeEnum.INTERNAL_DRILL_MOVE_LAST, _
                                                        CType(trenutniHistori.Tag, QueryHistory))

                If histori.Tag Is Nothing Then

                    Dim myQueryHistory As QueryHistory = CubePlayerResultsTableSource.GetQueryHistory(Nothing, InternalDrillTypeEnum.INTERNAL_DRILL_NONE)
                    If Not myQueryHistory Is Nothing Then

                        histori.Tag = myQueryHistory
                    End If
                End If
            End If
        Catch ex As Exception
            trenutni_index_u_redo_undo_steku = previousIndex
            trenutniHistori = previousHistori
        End Try

        UpdateHistoryMenus()
    End Sub

    ''' <summary>
    ''' Returns the source MDX of the result currently shown, not the MdxCommand stored in the
    ''' history entry. It returns an empty string when there are fewer than two entries, when the
    ''' source or its result is missing, or when reading fails.
    ''' </summary>
    Friend Function GetCurrentHistoryMDX() As String

        Dim str As String = ""

        If CPInternalQueries.Count <= 1 Then Return str

        Try
            If Not CubePlayerResultsTableSource Is Nothing Then


                If Not CubePlayerResultsTableSource.QueryTableResult Is Nothing Then

                    Return CubePlayerResultsTableSource.QueryTableResult.SourceMdx
                End If
            End If

        Catch ex As Exception
        End Try

        Return str
    End Function

#End Region

#Region " Caption "

    ''' <summary>
    ''' Builds the table caption from the filters of the current result and remembers it in
    ''' CaptionOriginal.
    ''' </summary>
    Public Sub SetCaption()

        Dim str As String = ""

        Try

            If Not QueryTableResult Is Nothing AndAlso _
               Not CType(QueryTableResult, QueryResult).QueryTableFilters Is Nothing AndAlso _
               Not CubePlayerResultsTableSource Is Nothing Then

                If CType(QueryTableResult, QueryResult).QueryTableFilters.Count > 0 Then

                    Dim myQueryTableFilter As QueryTableFilter

                    For Each myQueryTableFilter In CType(QueryTableResult, QueryResult).QueryTableFilters

                        ' Only user-defined filters are named. With filters A (user), B (not) and
                        ' C (user), the caption becomes the table text followed by " (A, C)".
                        If myQueryTableFilter.IsUserDefined Then

                            If str <> "" Then str += ", "

                            str += myQueryTableFilter.Caption
                        End If
                    Next
                Else

                    ' With no filters at all but a non-empty WHERE clause, the caption gets "
                    ' (***)" and the method returns here, leaving CaptionOriginal at its earlier
                    ' value.
                    If CType(QueryTableResult, QueryResult).WhereClause <> "" Then

                        CubePlayerResultsTableSource.Caption = My.Resources.CubePlayerLocalization.Z00035_TABLE + " (***)"

                        Exit Sub
                    End If
                End If
            End If

        Catch ex As Exception

        End Try

        ' Exceptions in the filter loop are swallowed, so any names already joined are still used
        ' from here on.
        If CubePlayerResultsTableSource Is Nothing Then Exit Sub

        If str <> "" Then

            CubePlayerResultsTableSource.Caption = My.Resources.CubePlayerLocalization.Z00035_TABLE + " (" + str + ")"

        Else

            ' Also covers filters that exist but are none of them user-defined: a WHERE clause
            ' still gives " (***)", otherwise the plain table text is used.
            If Not QueryTableResult Is Nothing AndAlso CType(QueryTableResult, QueryResult).WhereClause <> "" Then

                CubePlayerResultsTableSource.Caption = My.Resources.CubePlayerLocalization.Z00035_TABLE + " (***)"

            Else

                CubePlayerResultsTableSource.Caption = My.Resources.CubePlayerLocalization.Z00035_TABLE
            End If
        End If

        CaptionOriginal = CubePlayerResultsTableSource.Caption
    End Sub

    ''' <summary>
    ''' Applies CaptionOriginal to the table, prefixed with the localized new-window text in double
    ''' angle brackets when the table source is a new window. The cast requires QueryTableSource to
    ''' be a CubePlayerTableSource.
    ''' </summary>
    Public Overrides Sub SetCaption_Ctrl()

        If CType(QueryTableSource, CubePlayerTableSource).IsNewWindow Then
            CubePlayerResultsTableSource.Caption = "<<" + My.Resources.CubePlayerLocalization.MAIN_MENU_WINDOWS_NEW_WINDOW + ">> " + CaptionOriginal
        Else
            CubePlayerResultsTableSource.Caption = CaptionOriginal
        End If
    End Sub

#End Region

End Class

End Namespace
