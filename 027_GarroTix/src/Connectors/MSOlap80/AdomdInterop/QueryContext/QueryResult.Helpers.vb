' This part of the class feeds a query table result into a C1FlexGrid. It collects the members
' behind a grid row or column, either from Member objects stored as cell user data or, in tree
' view, from the row and column parsers. It writes cell values as formatted or raw text.
' ShowQueryTableResult_Finalize runs after the grid has been filled and applies every display
' option in a fixed order. Paired flags such as bIsBlanksRow and bBlanksRowNeedReset carry state
' between calls, so each decoration is applied once and undone once. Hierarchy styles are kept as
' format strings in HierarchyStyleCollection, keyed by hierarchy UniqueName.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports C1.Win.C1FlexGrid
Imports GarroTix.Common.DataGridExport
Imports GarroTix.Orion
Imports GarroTix.Common.DataGridExport.Grid
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimensions


Namespace Connectors.MSOlap80.AdomdInterop.QueryContext


    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult

        ''' <summary>
        ''' In Classical and FullView modes, the tuple is read back from the grid's header cells,
        ''' and MyIncludeMeasure is ignored. In TreeView, the parser hierarchies are used, and Index
        ''' and the grid are not read. Any other display mode returns an empty list.
        ''' </summary>
        Public Overridable Function GetDimensionTuplesMembers(ByVal MyTableAxisIndex As TableAxisIndexEnum, ByVal MyIncludeMeasure As Boolean, ByVal Index As Integer, ByRef MyGridcontrol As C1.Win.C1FlexGrid.C1FlexGrid) As ArrayList
            Dim retval As New ArrayList
            Select Case Me.mvarDisplayMode
                Case DisplayModeEnum.Classical, DisplayModeEnum.FullView
                    Select Case MyTableAxisIndex
                        Case TableAxisIndexEnum.ROWS_INDEX
                            ' With no row axis or no row hierarchies, nothing is read and the
                            ' empty list is returned.
                            If Not mvarRowAxis Is Nothing AndAlso Not CPRowQueryHierarchies Is Nothing AndAlso CPRowQueryHierarchies.Count > 0 Then
                                Dim MyColumnCounter As Integer
                                ' Only the row header columns are walked, at grid row Index. For
                                ' example, GridColumnNumberCorrection=1 and FixedColumnCount=4
                                ' inspect columns 1, 2 and 3, giving at most three single-member
                                ' lists.
                                For MyColumnCounter = Me.GridColumnNumberCorrection To Me.FixedColumnCount - 1
                                    Dim myCellsList As New QueryAdomdCellMembers
                                    Dim MyMember As Microsoft.AnalysisServices.AdomdClient.Member
                                    ' Header cells whose user data is not an AdomdClient.Member,
                                    ' such as plain text or Nothing, are skipped. The result can
                                    ' therefore hold fewer lists than there are header columns.
                                    If TypeOf MyGridcontrol.GetUserData(Index, MyColumnCounter) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                        MyMember = CType(MyGridcontrol.GetUserData(Index, MyColumnCounter), Microsoft.AnalysisServices.AdomdClient.Member)
                                        myCellsList.Add(MyMember)
                                        If myCellsList.Count > 0 Then
                                            retval.Add(myCellsList)
                                        End If
                                    End If
                                Next
                            End If
                        Case TableAxisIndexEnum.COLUMNS_INDEX
                            If Not mvarColumnAxis Is Nothing AndAlso Not CPColumnQueryHierarchies Is Nothing AndAlso CPColumnQueryHierarchies.Count > 0 Then
                                Dim MyRowCounter As Integer
                                ' This mirrors the row case: the column header rows from
                                ' GridRowNumberCorrection to FixedRowCount-1 are walked at grid
                                ' column Index.
                                For MyRowCounter = Me.GridRowNumberCorrection To Me.FixedRowCount - 1
                                    Dim myCellsList As New QueryAdomdCellMembers
                                    Dim MyMember As Microsoft.AnalysisServices.AdomdClient.Member
                                    If TypeOf MyGridcontrol.GetUserData(MyRowCounter, Index) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                        MyMember = CType(MyGridcontrol.GetUserData(MyRowCounter, Index), Microsoft.AnalysisServices.AdomdClient.Member)
                                        myCellsList.Add(MyMember)
                                        If myCellsList.Count > 0 Then
                                            retval.Add(myCellsList)
                                        End If
                                    End If
                                Next
                            End If
                    End Select

                Case DisplayModeEnum.TreeView
                    Select Case MyTableAxisIndex
                        Case TableAxisIndexEnum.ROWS_INDEX
                            ' With a missing parser, or a parser with no hierarchies, an empty
                            ' list is returned before any member is read.
                            If mvarTableRowParser Is Nothing Then Return retval
                            If mvarTableRowParser.Hierarchies Is Nothing Then Return retval
                            If mvarTableRowParser.Hierarchies.Count <= 0 Then Return retval
                            ' Each hierarchy yields at most one QueryTableParserMembers list, in
                            ' the parser's hierarchy order.
                            For Each p As QueryTableParserHeirarchy In mvarTableRowParser.Hierarchies
                                Dim pp As New QueryTableParserMembers
                                If Not p.ParserMembers Is Nothing AndAlso p.ParserMembers.Count > 0 Then
                                    For Each pm As QueryTableParserMember In p.ParserMembers
                                        If MyIncludeMeasure Then
                                            pp.Add(pm, True)
                                        Else
                                            ' Both sides are upper-cased, so the measures level is
                                            ' matched without regard to case and dropped when
                                            ' MyIncludeMeasure is False.
                                            If Not pm.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then
                                                pp.Add(pm, True)
                                            End If
                                        End If
                                    Next
                                End If
                                ' A hierarchy left with no members, for example one holding only
                                ' measures while measures are excluded, adds nothing. The result
                                ' can therefore be shorter than the hierarchy list.
                                If pp.Count > 0 Then retval.Add(pp)
                            Next
                        Case TableAxisIndexEnum.COLUMNS_INDEX
                            ' The column branch repeats the row branch against the column parser,
                            ' with the same early returns on missing or empty hierarchies.
                            If mvarTableColumnParser Is Nothing Then Return retval
                            If mvarTableColumnParser.Hierarchies Is Nothing Then Return retval
                            If mvarTableColumnParser.Hierarchies.Count <= 0 Then Return retval
                            For Each p As QueryTableParserHeirarchy In mvarTableColumnParser.Hierarchies
                                Dim pp As New QueryTableParserMembers
                                If Not p.ParserMembers Is Nothing AndAlso p.ParserMembers.Count > 0 Then
                                    For Each pm As QueryTableParserMember In p.ParserMembers
                                        If MyIncludeMeasure Then
                                            pp.Add(pm, True)
                                        Else
                                            If Not pm.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then
                                                pp.Add(pm)
                                            End If
                                        End If
                                    Next
                                End If
                                If pp.Count > 0 Then retval.Add(pp)
                            Next
                    End Select
            End Select
            Return retval
        End Function
        ''' <summary>
        ''' Finalize reads this flag to decide whether DisplayZerosInsteadNULLs runs.
        ''' </summary>
        Public Overloads Property IsItReplaceNULLwithZeros() As Boolean
            Get
                Return bIsItReplaceNULLwithZeros
            End Get
            Set(ByVal Value As Boolean)
                bIsItReplaceNULLwithZeros = Value
            End Set
        End Property
        ''' <summary>
        ''' This writes one ADOMD cell into the grid. A missing cell becomes "", while a cell
        ''' without a value becomes Nothing, so the two cases stay distinguishable in the grid.
        ''' </summary>
        Private Sub SetCellValue(ByRef Mygridcontrol As C1.Win.C1FlexGrid.C1FlexGrid, myTableCell As Microsoft.AnalysisServices.AdomdClient.Cell, myGridRow As Integer, myGridColumn As Integer)
            If Not myTableCell Is Nothing Then
                Try
                    ' Or does not short-circuit, so both FormattedValue and Value are read here.
                    ' If either read throws, the catch below puts the error text into the cell and
                    ' the method stops.
                    If Not myTableCell.FormattedValue Is Nothing Or Not myTableCell.Value Is Nothing Then
                    End If

                Catch ex As Exception
                    ' The exception message is preferred. The fixed text is used only when the
                    ' message is empty.
                    If Not String.IsNullOrEmpty(ex.Message) Then
                        Mygridcontrol(myGridRow, myGridColumn) = ex.Message
                    Else
                        Mygridcontrol(myGridRow, myGridColumn) = "error while reading cell properties value and formatted value"
                    End If
                    Return
                End Try

                ' The formatted value is used only when it exists and neither IsNonFormatedValue
                ' nor ImaLiCellProperties is set. For example, with a formatted value present and
                ' IsNonFormatedValue True, the raw Value is written instead.
                If Not myTableCell.FormattedValue Is Nothing AndAlso Not IsNonFormatedValue AndAlso Not ImaLiCellProperties Then
                    Mygridcontrol(myGridRow, myGridColumn) = myTableCell.FormattedValue
                Else
                    Try
                        '''''''' NEMA FORMATIRANJA, treba uzeti sirovu vrednost
                        If Not myTableCell.Value Is Nothing Then
                            ' The raw value is written as-is. A null value or a failed read leaves
                            ' the cell as Nothing rather than "".
                            Mygridcontrol(myGridRow, myGridColumn) = myTableCell.Value
                        Else
                            Mygridcontrol(myGridRow, myGridColumn) = Nothing
                        End If
                    Catch ex As Exception
                        Mygridcontrol(myGridRow, myGridColumn) = Nothing
                    End Try

                End If
            Else
                Mygridcontrol(myGridRow, myGridColumn) = ""
            End If
        End Sub

        ''' <summary>
        ''' This is the FullView counterpart and takes a QueryTableCell's stored original values
        ''' instead of a live ADOMD cell. Besides the two global switches, a per-cell server format
        ''' flag (DaLiImaServerFormatSingleCell) also forces the raw ValueOriginal.
        ''' </summary>
        Private Sub SetCellValueFullView(ByRef Mygridcontrol As C1.Win.C1FlexGrid.C1FlexGrid, myTableCell As QueryTableCell, myGridRow As Integer, myGridColumn As Integer)
            If Not myTableCell Is Nothing Then
                If Not myTableCell.FormattedValueOriginal Is Nothing AndAlso Not IsNonFormatedValue AndAlso Not myTableCell.DaLiImaServerFormatSingleCell AndAlso Not ImamLi_Cell_Property Then
                    Mygridcontrol(myGridRow, myGridColumn) = myTableCell.FormattedValueOriginal
                Else
                    '''''''' NEMA FORMATIRANJA, treba uzeti sirovu vrednost
                    If Not myTableCell.ValueOriginal Is Nothing Then
                        Mygridcontrol(myGridRow, myGridColumn) = myTableCell.ValueOriginal
                    Else
                        Mygridcontrol(myGridRow, myGridColumn) = Nothing
                    End If
                End If
            Else
                Mygridcontrol(myGridRow, myGridColumn) = ""
            End If
        End Sub

        ''' <summary>
        ''' The order flips with the axes: when they are swapped, row colours are applied before
        ''' column colours; otherwise column colours go first.
        ''' </summary>
        Private Sub RowColumnColorsFinalize(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            If DoIHaveSwapedAxes Then
                If DoIHaveRowColors Then
                    SetTableExtendedTableProperties_SetRowColors(MyGridControl) ' care row static properites
                End If
                If DoIHaveColumnColors Then
                    SetTableExtendedTableProperties_SetColumnColors(MyGridControl) ' care column static properites
                End If
            Else
                If DoIHaveColumnColors Then
                    SetTableExtendedTableProperties_SetColumnColors(MyGridControl) ' care column static properites
                End If
                If DoIHaveRowColors Then
                    SetTableExtendedTableProperties_SetRowColors(MyGridControl) ' care row static properites
                End If
            End If
        End Sub

        ''' <summary>
        ''' Finalize copies this string to the grid's FilterDefinition, but only when the two
        ''' differ.
        ''' </summary>
        Public Property FilterDefinitoin() As String
            Get
                Return mvarFilterDefinition
            End Get
            Set(ByVal value As String)
                mvarFilterDefinition = value
            End Set
        End Property
        Public Property FilterBlockChange() As Boolean
            Get
                Return mvarFilterBlockChange
            End Get
            Set(ByVal value As Boolean)
                mvarFilterBlockChange = value
            End Set
        End Property

        ''' <summary>
        ''' Everything runs inside one Try, so the first failing step skips all later steps and is
        ''' reported with this method's name. Options are applied in sequence because later steps,
        ''' such as hiding, freezing and visibility, act on the grid as the earlier steps left it.
        ''' </summary>
        Public Sub ShowQueryTableResult_Finalize(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Try
                ' Grid filters are switched on only when the measures sit on the columns axis; any
                ' other position turns them off.
                If MeasuresAxisPosition <> CellsetAxisId.COLUMNS Then
                    SetFiltersOnGridOff(MyGridControl)
                Else
                    SetFiltersOnGridOn(MyGridControl)
                End If

                If DoIHaveUserGroups Then
                    SetTableExtendedTableProperties_SetUserGroups(MyGridControl)
                End If

                ' Row numbers and Excel-style column numbering are left out in print preview mode.
                If DoIHaveRowNumbers AndAlso ResultsMode <> GridResultsModeEnum.DataPrintPreview Then
                    SetTableExtendedTableProperties_SetRowNumbers(MyGridControl)
                End If
                If DoIHaveColNumbers AndAlso ResultsMode <> GridResultsModeEnum.DataPrintPreview Then
                    SetTableExtendedTableProperties_SetExcelMode(MyGridControl)
                End If

                If DoIhaveNewColumnsOrder Then
                    SetTableExtendedTableProperties_SetNewColumnOrders(MyGridControl)
                End If

                ' bColorizeRowsColsFirst only decides whether row and column colours are applied
                ' before or after ranges and exceptions. Ranges are drawn only when RangeNumber is
                ' above zero.
                If Not bColorizeRowsColsFirst Then
                    RowColumnColorsFinalize(MyGridControl)

                    If DoIHaveRanges AndAlso RangeNumber > 0 Then
                        DisplayRanges(MyGridControl, False)
                    End If

                    If IsExceptionDefined Then
                        DisplayExceptions(MyGridControl, False)
                    End If

                Else
                    If DoIHaveRanges AndAlso RangeNumber > 0 Then
                        DisplayRanges(MyGridControl, False)
                    End If

                    If IsExceptionDefined Then
                        DisplayExceptions(MyGridControl, False)
                    End If
                    RowColumnColorsFinalize(MyGridControl)

                End If

                ' FilterTimeMember runs before the row and column placeholders are displayed.
                If bUseDM_PlaceHolders Then
                    FilterTimeMember()
                    DisplayRowPlaceHolders(MyGridControl, False)
                    DisplayColumnPlaceHolders(MyGridControl, False)
                End If

                ' Each blank option is applied once and then marked as needing a reset, so
                ' repeated Finalize calls do not reapply it. For example, a first call with
                ' bIsBlanksColumns=True displays the blanks and sets bBlanksColumnNeedReset=True;
                ' a later call with bIsBlanksColumns=False resets them and clears the flag.
                If bIsBlanksColumns AndAlso Not bBlanksColumnNeedReset Then
                    DisplayColumnBlanks(MyGridControl, False)
                    bBlanksColumnNeedReset = True
                End If

                If bIsBlanksRow AndAlso Not bBlanksRowNeedReset Then
                    DisplayRowBlanks(MyGridControl, False)
                    bBlanksRowNeedReset = True
                End If

                ' The reset runs only when blanks were applied earlier and are now switched off.
                If Not bIsBlanksColumns AndAlso bBlanksColumnNeedReset Then
                    DisplayColumnBlanksReset(MyGridControl, False)
                    bBlanksColumnNeedReset = False
                End If

                If Not bIsBlanksRow AndAlso bBlanksRowNeedReset Then
                    DisplayRowBlanksReset(MyGridControl, False)
                    bBlanksRowNeedReset = False
                End If

                ' AndAlso binds tighter than OrElse, so a changed caption forces
                ' DisplayHierarchyCaption on every call, even if short names were already shown.
                If bIsShortHierarchyName AndAlso Not bHeadersNeedReset OrElse bDoIHierarchyChangedCaption Then
                    DisplayHierarchyCaption(MyGridControl, False)
                    bHeadersNeedReset = True
                End If

                ' The short-name captions are reset only when short names are off, were applied
                ' before and no changed caption is pending.
                If Not bIsShortHierarchyName AndAlso bHeadersNeedReset AndAlso Not bDoIHierarchyChangedCaption Then
                    DisplayHierarchyCaptionReset(MyGridControl, False)
                    bHeadersNeedReset = False
                End If

                If DoIHaveMergedRowsMode Then
                    DisplayRowsMergedMode(MyGridControl, False)
                End If

                If DoWeHaveHierarchyStyleCollection() Then
                    SetHierarchyStyles(MyGridControl)
                End If

                If DoWeHaveHidenColsList Then
                    SetTableExtendedTableProperties_HideColumns(MyGridControl)
                End If

                If ColapsExpandExtraColumns Then
                    SetTableExtendedTableProperties_ColapsExpandExtraColumns(MyGridControl)
                End If

                ' An explicit NumberOfFrozenColumns wins. Otherwise, the header columns beyond the
                ' grid's own fixed columns are frozen; for example, FixedColumnCount=4 and
                ' Cols.Fixed=1 freeze 3 columns.
                If DoWeFrozenColumns Then
                    MyGridControl.Cols.Frozen = NumberOfFrozenColumns
                Else
                    If Me.mvarDisplayMode = DisplayModeEnum.TreeView Then
                        MyGridControl.Cols.Frozen = FixedColumnCount - MyGridControl.Cols.Fixed
                    Else
                        MyGridControl.Cols.Frozen = FixedColumnCount - MyGridControl.Cols.Fixed
                    End If

                End If

                If bDoWeHaveBars Then
                    ShowBarsOnTheGrid(MyGridControl)
                End If

                ' The NULL-to-zero display runs after bars and before filter type, clipboard and
                ' wrap settings.
                If IsItReplaceNULLwithZeros Then
                    DisplayZerosInsteadNULLs(MyGridControl, False)
                End If

                SetRowHeadersFilterType(MyGridControl)

                SetFilterViewExcelMode(MyGridControl)

                SetGridClipBoard(MyGridControl, True)

                SetColumnWrap(MyGridControl, ColumnWrap)
                SetRowWrap(MyGridControl, RowWrap)

                ' The background image is stretched when set. Otherwise it is cleared, so an image
                ' from an earlier call does not stay on the grid.
                If IsItStilSaSlikom_Tablica Then
                    MyGridControl.BackgroundImage = StilSaSlikom_Slika_Tablica
                    MyGridControl.BackgroundImageLayout = ImageLayout.Stretch
                Else
                    MyGridControl.BackgroundImage = Nothing
                    MyGridControl.BackgroundImageLayout = ImageLayout.None
                End If

                If IsPivotTable Or IsMixedTable Then
                    ' The row header columns beyond those the pivot layout uses are hidden. For
                    ' example, GridColumnNumberCorrection=1, PivotTable_UsedColumnsInRowHeaders=2
                    ' and FixedColumnCount=6 hide columns 4 and 5.
                    For i As Integer = Me.GridColumnNumberCorrection + PivotTable_UsedColumnsInRowHeaders + 1 To Me.FixedColumnCount - 1
                        MyGridControl.Cols(i).Visible = False
                    Next
                End If

                ' The grid's filter definition is assigned only when it differs from the stored
                ' one, so an unchanged definition is not set again.
                If FilterDefinitoin <> MyGridControl.FilterDefinition Then
                    MyGridControl.FilterDefinition = FilterDefinitoin
                End If

            Catch exc As Exception
                GarroTix.Orion.Utility.EMSG_SenderName(exc, "ShowQueryTableResult_Finalize")
            End Try
        End Sub
        ''' <summary>
        ''' Only the stored styles are emptied. The grid argument is not used, so styles already
        ''' drawn stay until the grid is redrawn.
        ''' </summary>
        Public Sub ClearHierarchyStyles(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Me.HierarchyStyleCollection.Clear()
        End Sub
        ''' <summary>
        ''' The style is removed by the hierarchy's UniqueName. A hierarchy with no stored style is
        ''' a no-op.
        ''' </summary>
        Public Sub ClearHierarchyStyle(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, hh As Heirarchy)
            If Me.HierarchyStyleCollection.ContainsKey(hh.UniqueName) Then
                Me.HierarchyStyleCollection.Remove(hh.UniqueName)
            End If
        End Sub
        ''' <summary>
        ''' Each row and column hierarchy that has a stored format string is passed to
        ''' DisplayTextAngle, with True for row hierarchies and False for column hierarchies.
        ''' Hierarchies without an entry are left untouched.
        ''' </summary>
        Public Sub SetHierarchyStyles(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid) Implements ITableResult.SetHierarchyStyles
            Dim bDoNotSaveStyles As Boolean = False
            For Each hh As Heirarchy In CPRowQueryHierarchies
                If HierarchyStyleCollection.ContainsKey(hh.UniqueName) Then
                    DisplayTextAngle(MyGridControl, hh, True, HierarchyStyleCollection.Item(hh.UniqueName), True)
                End If
            Next
            For Each hh As Heirarchy In CPColumnQueryHierarchies
                If HierarchyStyleCollection.ContainsKey(hh.UniqueName) Then
                    DisplayTextAngle(MyGridControl, hh, False, HierarchyStyleCollection.Item(hh.UniqueName), True)
                End If
            Next
        End Sub

        ''' <summary>
        ''' A single format string is applied straight to one hierarchy, without reading or changing
        ''' HierarchyStyleCollection.
        ''' </summary>
        Public Sub SetHierarchyStyle(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal IsRow As Boolean, ByVal hh As Heirarchy, ByVal hierarchyFormatString As String) Implements ITableResult.SetHierarchyStyle
            Dim bDoNotSaveStyles As Boolean = False
            DisplayTextAngle(MyGridControl, hh, IsRow, hierarchyFormatString, True)
        End Sub

    End Class

End Namespace
