' Clears the set functions of one axis, swaps the row and column contents of the query designer,
' and loads the designer from a layout's inner XML. The swap first snapshots each axis: its list
' items, set functions, dimension hierarchies and generate flag. It then empties both axes, adds
' each snapshot to the other axis and sends a single refresh notification. Loading clears every
' data source, selector and parser object collection, then applies the XML and resets the measure
' styles. It then rebuilds the parser objects and menus before notifying the row and column data
' sources. ClearFunctionsOnAxis swallows any exception, while the load routes one to
' GarroTix.Orion.Utility.E.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.InteropAdomd.Extentions
Namespace Forms.MSOlap80.InteropAdomd

Partial Public Class FormQueryDesignerSource
    Inherits FormQueryResultsSource

#Region "Protected Friend Methods"

    ''' <summary>
    ''' Resets one axis: it clears the function selector, strips every inner function from each
    ''' hierarchy, empties the axis' data items and rebuilds its toolbar. Exceptions inside the Try
    ''' are swallowed, so a failure can leave the axis partly cleared.
    ''' </summary>
    Private Sub ClearFunctionsOnAxis(MySource As String)
        ' Only "COLUMN" in any letter case picks the column branch, and every other value clears
        ' the row axis. A Nothing argument throws here, before either Try is entered.
        If MySource.ToUpper = "COLUMN" Then
            Try
                'Clear the QueryDesigner.ColumnFunctionSelector items
                If Not QueryColumnFunctionSelector.ParserFunctions Is Nothing Then QueryColumnFunctionSelector.ClearAllItems(False)
                'Clear dimension function structures
                If ColumnDataSource.IsDimensionFunctionDefined Then
                    For Each MyHeirarchy In ColumnDataSource.CPHeirarchies
                        If MyHeirarchy.CPInnerFunctions.Count > 0 Then
                            ' Indices run from the last inner function down to 0, so each Remove
                            ' leaves the indices still to visit unchanged. For three functions the
                            ' loop removes index 2, then 1, then 0.
                            For MyInnerFunctionIndex As Integer = MyHeirarchy.CPInnerFunctions.Count - 1 To 0 Step -1
                                MyHeirarchy.CPInnerFunctions.Remove(MyHeirarchy.CPInnerFunctions(MyInnerFunctionIndex))
                            Next
                        End If
                    Next
                End If
                ' This call runs even when ParserFunctions was Nothing and the guarded call above
                ' was skipped.
                mvarQueryColumnFunctionSelector.ClearAllItems(False)
                'Clear columndatasource items
                ColumnDataSource.ClearAllItems(True)
                'Prepare the querydesigner.columndatasource.toolbar
                If Not mvarColumnDataSource Is Nothing Then mvarColumnDataSource.PrepareSetToolbar(Me)
            Catch ex As Exception
            End Try
        Else
            Try
                'Clear the QueryDesigner.RowFunctionSelector items
                If Not QueryRowFunctionSelector.ParserFunctions Is Nothing Then QueryRowFunctionSelector.ClearAllItems(False)
                'Clear dimension function structures
                If RowDataSource.IsDimensionFunctionDefined Then
                    For Each MyHeirarchy In RowDataSource.CPHeirarchies
                        If MyHeirarchy.CPInnerFunctions.Count > 0 Then
                            ' Same backward removal as in the column branch, so removing an entry
                            ' never shifts one not yet visited.
                            For MyInnerFunctionIndex As Integer = MyHeirarchy.CPInnerFunctions.Count - 1 To 0 Step -1
                                MyHeirarchy.CPInnerFunctions.Remove(MyHeirarchy.CPInnerFunctions(MyInnerFunctionIndex))
                            Next
                        End If
                    Next
                End If
                mvarQueryRowFunctionSelector.ClearAllItems(False)
                'Clear rowdatasource items
                RowDataSource.ClearAllItems(True)
                ' Only the row branch reapplies dimension-measure compatibility after the axis has
                ' been emptied.
                If mvarQueryDesigner.UseDimensionMeasureCompatibility Then m_SetDimensionMeasureCompatibility()
                'Prepare the querydesigner.rowdatasource.toolbar
                If Not mvarRowDataSource Is Nothing Then mvarRowDataSource.PrepareSetToolbar(Me)
            Catch ex As Exception
                Dim MyMissingValue As String = ""
            End Try
        End If
    End Sub

    'Swap the items of rows and columns in the query designer
    Private Function OnItemSwapped() As Boolean
        ' Each axis' hierarchies default to an empty collection. An axis without dimension
        ' functions therefore passes an empty set to the other axis when the structures are
        ' swapped.
        Dim MyColumns As CPHeirarchies = New CPHeirarchies
        Dim MyRows As CPHeirarchies
        MyRows = New CPHeirarchies
        Dim MyColumnBackup As Boolean = False
        Dim MyRowBackup As Boolean = False
        Dim MyColumnParserFunctions As ParserFunctions = Nothing
        Dim MyRowParserFunctions As ParserFunctions = Nothing
        Dim MyRowObjects() As Object = Nothing
        Dim MyColumnObjects() As Object = Nothing
        Dim MyListViewObject As ListViewItem
        ' Generate flags are read before anything is cleared and end up crossed over: the row axis
        ' receives the column flag and the column axis the row flag.
        MyColumnBackup = ColumnDataSource.UseGenerateFunction
        MyRowBackup = RowDataSource.UseGenerateFunction
        'Test for no items in rows and columns, then exit function
        If Not RowDataSource.DataItems.Count > 0 AndAlso Not ColumnDataSource.DataItems.Count > 0 Then Return False

        'Try to save the row parserfunctions
        Dim MyCount As Integer
        ' An empty axis skips its snapshot, so its arrays and functions stay Nothing and nothing
        ' is moved from it. When only one axis has items, the swap still runs and that axis ends
        ' up empty.
        If RowDataSource.DataItems.Count > 0 Then
            MyCount = 0
            ReDim MyRowObjects(RowDataSource.DataItems.Count - 1)
            For Each MyListViewObject In RowDataSource.DataItems
                ' Clones are taken because the originals are removed when DataItems is cleared
                ' below. The copies belong to no list, so they can be added to the other axis.
                MyRowObjects(MyCount) = MyListViewObject.Clone
                MyCount += 1
            Next

            If Not QueryRowFunctionSelector.ParserFunctions Is Nothing Then
                If QueryRowFunctionSelector.ParserFunctions.Count > 0 Then
                    MyRowParserFunctions = New ParserFunctions
                    ' Copies run from the last function to the first, so the saved collection
                    ' holds them in the reverse of the selector's order. For functions A, B, C it
                    ' holds C, B, A.
                    For MyCount = QueryRowFunctionSelector.ParserFunctions.Count - 1 To 0 Step -1
                        MyRowParserFunctions.Add(QueryRowFunctionSelector.ParserFunctions(MyCount))
                    Next
                    ' The row selector is emptied here, before the column functions are added to
                    ' it further down.
                    QueryRowFunctionSelector.ClearAllItems(True)
                End If
            End If
            ' Hierarchies are cloned only when a dimension function exists and the collection is
            ' non-empty; otherwise MyRows stays the empty collection created above.
            If RowDataSource.IsDimensionFunctionDefined AndAlso Not RowDataSource.CPHeirarchies Is Nothing AndAlso RowDataSource.CPHeirarchies.Count > 0 Then
                MyRows = RowDataSource.CPHeirarchies.Clone
            End If
        End If
        'Try to save the column parserfunctions
        If ColumnDataSource.DataItems.Count > 0 Then
            MyCount = 0
            ReDim MyColumnObjects(ColumnDataSource.DataItems.Count - 1)
            For Each MyListViewObject In ColumnDataSource.DataItems
                MyColumnObjects(MyCount) = MyListViewObject.Clone
                MyCount += 1
            Next

            If Not QueryColumnFunctionSelector.ParserFunctions Is Nothing Then
                If QueryColumnFunctionSelector.ParserFunctions.Count > 0 Then
                    MyColumnParserFunctions = New ParserFunctions
                    ' Same reversed copy as for the rows, so the saved column functions are held
                    ' last-first.
                    For MyCount = QueryColumnFunctionSelector.ParserFunctions.Count - 1 To 0 Step -1
                        MyColumnParserFunctions.Add(QueryColumnFunctionSelector.ParserFunctions(MyCount))
                    Next
                    QueryColumnFunctionSelector.ClearAllItems(True)
                End If
            End If
            If ColumnDataSource.IsDimensionFunctionDefined AndAlso Not ColumnDataSource.CPHeirarchies Is Nothing AndAlso ColumnDataSource.CPHeirarchies.Count > 0 Then
                MyColumns = ColumnDataSource.CPHeirarchies.Clone
            End If

        End If

        'Clear rows and columns
        RowDataSource.DataItems.Clear()
        ' Both axes are cleared only after both snapshots are complete. Clearing one earlier would
        ' lose its items before they were saved.
        ColumnDataSource.DataItems.Clear()

        'Add back items start querydesigner.columndatasource.dataitems
        Dim MyLoop, MyLowerBound, MyUpperBound As Integer
        If Not MyRowObjects Is Nothing AndAlso MyRowObjects.Length > 0 Then
            ' The bounds run from 0 to the item count minus one, as sized by the ReDim above.
            MyLowerBound = LBound(MyRowObjects)
            MyUpperBound = UBound(MyRowObjects)
            For MyLoop = MyLowerBound To MyUpperBound
                ' Each clone's Tag is passed along with it, so the column source receives the same
                ' payload the row item carried.
                ColumnDataSource.AddListItem(CType(MyRowObjects(MyLoop), ListViewItem), CType(MyRowObjects(MyLoop), ListViewItem).Tag)
            Next

            If Not MyRowParserFunctions Is Nothing AndAlso MyRowParserFunctions.Count > 0 Then
                ' The saved functions are added from index 0 upward, that is, in the order they
                ' were copied.
                For MyLoop = 0 To MyRowParserFunctions.Count - 1
                    QueryColumnFunctionSelector.AddSetFunction(CType(MyRowParserFunctions(MyLoop), ParserFunction))
                Next
            End If
        End If
        'Add back items start querydesigner.rowdatasource.dataitems
        If Not MyColumnObjects Is Nothing AndAlso MyColumnObjects.Length > 0 Then
            MyLowerBound = LBound(MyColumnObjects)
            MyUpperBound = UBound(MyColumnObjects)
            For MyLoop = MyLowerBound To MyUpperBound
                RowDataSource.AddListItem(CType(MyColumnObjects(MyLoop), ListViewItem), CType(MyColumnObjects(MyLoop), ListViewItem).Tag)
            Next

            If Not MyColumnParserFunctions Is Nothing AndAlso MyColumnParserFunctions.Count > 0 Then
                For MyLoop = 0 To MyColumnParserFunctions.Count - 1
                    QueryRowFunctionSelector.AddSetFunction(CType(MyColumnParserFunctions(MyLoop), ParserFunction))
                Next
            End If
        End If
        'Swap the dimension function structures and the generate settings
        RowDataSource.SetCPHierarchies(MyColumns, MyColumnBackup)
        ' The columns receive the row hierarchies and generate flag, mirroring the call above for
        ' the rows.
        ColumnDataSource.SetCPHierarchies(MyRows, MyRowBackup)
        ' A single refresh notification, sent for the row source, follows all changes to both axes
        ' before True is returned.
        OnQueryDesignerDataSource(RowDataSource, QueryDesignerDataSource.PropertyEnum.RefreshDataSource, Nothing)
        Return True
        'End of try switching the items
    End Function

    ''' <summary>
    ''' Entry point that only forwards to PrepareQueryDesigner_New.
    ''' </summary>
    Protected Sub PrepareQueryDesigner(MyInnerXML As String)
        PrepareQueryDesigner_New(MyInnerXML)
    End Sub

#End Region

    ''' <summary>
    ''' Steps run in a fixed order: clear everything, load the XML, reset styles, rebuild parser
    ''' objects and selectors, sync the menus and measure placement, then notify.
    ''' </summary>
    Private Sub PrepareQueryDesigner_New(MyInnerXML As String)
        'Clear all collections
        Try
            ColumnDataSource.ClearAllItems(False)
            MeasureDataSource.ClearAllItems(False)
            FilterDataSource.ClearAllItems(False)
            RowDataSource.ClearAllItems(False)
            MemberPropertyDataSource.ClearAllItems(False)
            Me.mvarQueryRowFunctionSelector.ClearAllItems(False)
            Me.mvarQueryColumnFunctionSelector.ClearAllItems(False)
            ' Failures while clearing the parser object collections are swallowed, so the load
            ' continues.
            Try
                QueryDesigner.RowParserObjects.Clear()
                QueryDesigner.ColumnParserObjects.Clear()
                QueryDesigner.FilterParserObjects.Clear()
                QueryDesigner.DataParserObjects.Clear()
            Catch ex As Exception
            End Try

            ' IsAkBool stays True through the XML load and parser preparation and is set False
            ' before the data source notifications.
            QueryDesigner.IsAkBool = True
            'Set the rowdatasource to default
            QueryDesigner.SetInnerXML(MyInnerXML)

            ' Every measure style loaded from the XML is given the designer's table data style.
            For Each MyMeasureStyle As QueryMeasureStyle In QueryDesigner.QueryMeasureStyles
                MyMeasureStyle.Style = QueryDesigner.QueryTableDataStyle
            Next

            If Not CubePlayerResultsTableSource.GridQueryControl Is Nothing Then
                ' Scans backward so that removing a style does not shift the indexes still to
                ' check. Only styles at index 21 and above whose names end in "_MeasureStyle" are
                ' removed; lower indexes are never touched.
                For MyCount = CubePlayerResultsTableSource.GridQueryControl.Styles.Count - 1 To 21 Step -1
                    If CubePlayerResultsTableSource.GridQueryControl.Styles(MyCount).Name.EndsWith("_MeasureStyle") Then
                        CubePlayerResultsTableSource.GridQueryControl.Styles.Remove(MyCount)
                    End If
                Next
            End If

            QueryDesigner.RemoveMeasureStyle(True)

            QueryDesigner.IsAkBool = True
            ' Parser objects are rebuilt for the row, column, measure and filter sources. The
            ' member property source is cleared above but not prepared here.
            mvarRowDataSource.PrepareParserObjects()
            mvarColumnDataSource.PrepareParserObjects()
            mvarMeasureDataSource.PrepareParserObjects()
            mvarFilterDataSource.PrepareParserObjects()
            mvarQueryRowFunctionSelector.InitialiseControlState()
            mvarQueryColumnFunctionSelector.InitialiseControlState()
            ' The generate menus take the loaded layout's checks before the measure placement is
            ' synced: that sync rebuilds the query, writing the menus' checks back to the designer.
            If Not ColumnDataSource.MenuUseGenerate Is Nothing Then ColumnDataSource.MenuUseGenerate.Checked = mvarQueryDesigner.UseColumnGenerateFunction
            If Not RowDataSource.MenuUseGenerate Is Nothing Then RowDataSource.MenuUseGenerate.Checked = mvarQueryDesigner.UseRowGenerateFunction
            ' mvarRecordChanges is False while the measure placement is synced, True while the
            ' filter's inner query menus are prepared, and False again during the notifications.
            mvarRecordChanges = False
            ' IsMeasureInRow is always set to the opposite of IsMeasureInColumn, so exactly one of
            ' them is True.
            Me.IsMeasureInColumn = mvarQueryDesigner.IsMeasureInColumn
            If IsMeasureInColumn = False Then
                IsMeasureInRow = True
            Else
                IsMeasureInRow = False
            End If
            mvarRecordChanges = True
            ' The filter's inner query menus are prepared for every server type except Xmla.
            If Not mvarQueryDesigner.Cube.ServerType = OlapServerType.Xmla Then FilterDataSource.PrepareInnerQueryMenus()
            mvarRecordChanges = False
            QueryDesigner.IsAkBool = False
            ' The row source is initialised and the column source refreshed, both after IsAkBool
            ' has returned to False.
            OnQueryDesignerDataSource(RowDataSource, QueryDesignerDataSource.PropertyEnum.InitialiseDataSource, Nothing)
            OnQueryDesignerDataSource(ColumnDataSource, QueryDesignerDataSource.PropertyEnum.RefreshDataSource, Nothing)
            QueryDesigner.IsAkBool = False
            mvarRecordChanges = True

            ' When a 2D graph setting exists, it is reloaded from the designer's graph style XML,
            ' read after the layout has been applied.
            If Not Me.QueryDesigner.CPGraph2DSetting Is Nothing Then
                Dim InnerXml As String = Me.QueryDesigner.GetGraph2DStyleInnerXML
                Me.QueryDesigner.CPGraph2DSetting.SetnnerXML(InnerXml)
            End If
            If mvarQueryDesigner.UseDimensionMeasureCompatibility Then m_SetDimensionMeasureCompatibility()
        Catch ex As Exception
            ' Any exception in the load skips the remaining steps and is passed here.
            GarroTix.Orion.Utility.E(ex)
        End Try

    End Sub

End Class

End Namespace
