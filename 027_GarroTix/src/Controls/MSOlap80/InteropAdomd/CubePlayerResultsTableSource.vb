' Supplies the results-table behaviour of the cube player. After a sort finishes, it re-applies
' the table's display settings, mini-graph data and filtering rule, then forwards the property
' change to listeners through PropertyChanged. It also reads member unique names back out of the
' grid's header cells, where members are stored as cell user data, either as parsed query members
' or as ADOMD client members. The other overrides rebuild the drill-down context submenus for a
' clicked cell. One path starts from a parsed QueryTableCell; a fast path starts from an ADOMD
' cell plus the last mouse position. The enumeration and menu-building overrides swallow their own
' exceptions, so a failure leaves a list or menu partly filled instead of propagating.
Imports System.ComponentModel
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports AdomdClient = Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Collections.Generic
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports C1.C1PrintDocument
Imports C1.Win.C1FlexGrid
Imports GarroTix.Common.Tooltips
Imports IRect = C1.Util.Win.Rect
Imports ISize = C1.Util.Win.Size
Imports C1.Win.C1FlexGridPrintable
Imports C1.Win.C1Input
Imports GarroTix.Common.Vcl
Imports GarroTix.Charts
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ULMetadata
Imports GarroTix.Strings
Imports GarroTix.Controls.MSOlap80.AdomdControlBase


Namespace Controls.MSOlap80.InteropAdomd

    <Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Partial Public Class CubePlayerResultsTableSource
        Inherits CubePlayerTableSource

#Region " Component Designer generated code "

        'Required by the Component Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Component Designer
        'It can be modified using the Component Designer.
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Exceptions from disposing the container are discarded, and the Finally block still
            ' disposes the base class.
            Try
                If disposing Then
                    If Not (components Is Nothing) Then
                        components.Dispose()
                    End If
                End If
            Catch ex As Exception
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            components = New System.ComponentModel.Container()
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        End Sub

#End Region

        ''' <summary>
        ''' Raised at the end of OnPropertyChanged for every property notification, including
        ''' SortCompleted after its extra handling, with the same property and data arguments.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangeHandler

        Public IsFilterTabVisibleCPTRS As Boolean = False
        Public IsMDXTabVisibleCPTRS As Boolean = False
        Private mvarMeasuresHUn As String = ""
        Public finder As Dialogs.MSOlap80.InteropAdomd.DialogFindMemberAtTable
        Private ggrid As C1.Win.C1FlexGrid.C1FlexGrid
        Private qtr As QueryTableResult


#Region " Designer support "
        Public Sub New()
            MyBase.New()
            'This call is required by the Component Designer.
            InitializeComponent()
        End Sub
#End Region

        ''' <summary>
        ''' Only SortCompleted triggers extra work here. The event is raised afterwards in all
        ''' cases, so listeners see the grid already re-laid out.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(ByVal MyProperty As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerBaseSource.PropertyEnum, ByRef MyData As Object)
            If MyProperty = PropertyEnum.SortCompleted Then
                ' Cleared before any redraw so that later graph drawing is not treated as a first
                ' pass; SetExtendedAfterSort clears it again.
                QueryTableResult.GraphExecutionFirstPass = False
                ' In waterfall mode both the mini-graph reload and the grid re-layout are skipped.
                If DisplayMode <> DisplayModeEnum.WaterFall Then
                    MiniGraph_DataReLoad()
                    ' The grid re-layout and filtering rule are applied only when the mini graph
                    ' is not active.
                    If (Not MiniGraph.Active) Then
                        ' Redraw is switched off around blank hiding and auto-sizing so the grid
                        ' repaints once at the end, not after each change.
                        GridQueryControl.Redraw = False
                        SetExtendedAfterSort(GridQueryControl)
                        QueryTableResult.AutoSizeRandC(GridQueryControl)
                        GridQueryControl.Redraw = True
                        ' Runs only after Redraw has been restored.
                        SetTableExtendedTableProperties_SetFixColumnWidth(True)
                        If Not QueryTableResult Is Nothing Then
                            ' Filtering is enabled only when the results are not in decomposition
                            ' mode and measures sit on axis 0; every other combination turns it
                            ' off. For example, measures at axis position 1 in normal mode give
                            ' AllowFiltering False.
                            If QueryTableResult.ResultsMode <> GridResultsModeEnum.Decompositon Then
                                If QueryTableResult.MeasuresAxisPosition = 0 Then
                                    GridQueryControl.AllowFiltering = True
                                Else
                                    GridQueryControl.AllowFiltering = False
                                End If
                            Else
                                GridQueryControl.AllowFiltering = False
                            End If
                        End If
                    End If
                End If

            End If
            RaiseEvent PropertyChanged(Me, MyProperty, MyData)
        End Sub

        ''' <summary>
        ''' Re-applies each optional display setting whose flag is set on QueryTableResult (blank
        ''' columns, blank rows, short hierarchy captions) to the given grid, passing False to each
        ''' call, then clears the first-pass graph flag.
        ''' </summary>
        Private Sub SetExtendedAfterSort(ByRef mygridcontrol As C1.Win.C1FlexGrid.C1FlexGrid)
            If QueryTableResult.bIsBlanksColumns Then
                QueryTableResult.DisplayColumnBlanks(mygridcontrol, False)
            End If
            If QueryTableResult.bIsBlanksRow Then
                QueryTableResult.DisplayRowBlanks(mygridcontrol, False)
            End If
            If QueryTableResult.bIsShortHierarchyName Then
                QueryTableResult.DisplayHierarchyCaption(mygridcontrol, False)
            End If
            QueryTableResult.GraphExecutionFirstPass = False
        End Sub


        ''' <summary>
        ''' Collects the unique names of the members stored as user data down one fixed header
        ''' column. The list is created before any check, so the caller gets an empty list rather
        ''' than Nothing even when MyCol is out of range. myRow is not read.
        ''' </summary>
        Protected Overloads Overrides Sub EnumRowMembersFromGrid(ByRef MyMembers As CPStrings, ByVal myRow As Integer, ByVal MyCol As Integer)
            Dim Rix As Integer
            If MyMembers Is Nothing Then MyMembers = New CPStrings
            Try
                If MyCol < 0 Then Exit Sub
                ' MyCol must be a fixed column; with Cols.Fixed of 2, only columns 0 and 1 pass.
                If MyCol > GridQueryResults.Cols.Fixed - 1 Then Exit Sub

                With GridQueryResults
                    ' Scans from the first non-fixed row and stops before the last SumRowCount
                    ' rows. With Rows.Fixed 2, Rows.Count 12 and SumRowCount 1, rows 2 through 10
                    ' are read.
                    For Rix = .Rows.Fixed To .Rows.Count - QueryTableResult.SumRowCount - 1
                        If Not .GetUserData(Rix, MyCol) Is Nothing Then
                            Dim IsMember As Boolean = True
                            ' IsMember is always True, so each test reduces to the type
                            ' comparison. GetType Is matches the exact type only, so subclasses
                            ' and any other user data are skipped without error.
                            If IsMember = (.GetUserData(Rix, MyCol).GetType Is GetType(QueryTableParserMember)) Then
                                MyMembers.Add(CType(.GetUserData(Rix, MyCol), QueryTableParserMember).UniqueName)
                            ElseIf IsMember = (.GetUserData(Rix, MyCol).GetType Is GetType(AdomdClient.Member)) Then
                                MyMembers.Add(CType(.GetUserData(Rix, MyCol), AdomdClient.Member).UniqueName)
                            End If
                        End If
                    Next
                End With
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Column counterpart: reads member user data across one fixed header row, over all
        ''' non-fixed columns except the trailing SumColumnCount ones.
        ''' </summary>
        Protected Overloads Overrides Sub EnumColMembersFromGrid(ByRef MyMembers As CPStrings, ByVal myRow As Integer, ByVal MyCol As Integer)
            Dim Rix As Integer
            If MyMembers Is Nothing Then MyMembers = New CPStrings
            Try
                If MyCol < 0 Then Exit Sub
                ' MyCol must be a non-fixed column and myRow a fixed row. The column only acts as
                ' a gate, since the loop reads every data column of myRow.
                If MyCol < GridQueryResults.Cols.Fixed Then Exit Sub

                If myRow < 0 Then Exit Sub
                If myRow > GridQueryResults.Rows.Fixed - 1 Then Exit Sub
                With GridQueryResults
                    ' Example: Cols.Fixed 1, Cols.Count 8 and SumColumnCount 2 give columns 1
                    ' through 5.
                    For Rix = .Cols.Fixed To .Cols.Count - QueryTableResult.SumColumnCount - 1

                        If Not .GetUserData(myRow, Rix) Is Nothing Then
                            Dim IsMember As Boolean = True
                            If IsMember = (.GetUserData(myRow, Rix).GetType Is GetType(QueryTableParserMember)) Then
                                MyMembers.Add(CType(.GetUserData(myRow, Rix), QueryTableParserMember).UniqueName)
                            ElseIf IsMember = (.GetUserData(myRow, Rix).GetType Is GetType(AdomdClient.Member)) Then
                                MyMembers.Add(CType(.GetUserData(myRow, Rix), AdomdClient.Member).UniqueName)
                            End If
                        End If

                    Next
                End With
            Catch ex As Exception
            End Try
        End Sub


        ''' <summary>
        ''' The bound comes from QueryTableResult.FixedColumnCount instead of the grid, and MyCol
        ''' must be below FixedColumnCount.
        ''' </summary>
        Protected Overloads Overrides Sub EnumRowMembersFromGrid1(ByRef MyMembers As CPStrings, ByVal myRow As Integer, ByVal MyCol As Integer)
            Dim Rix As Integer
            If MyMembers Is Nothing Then MyMembers = New CPStrings
            Try
                If MyCol < 0 Then Exit Sub
                If MyCol > QueryTableResult.FixedColumnCount - 1 Then Exit Sub

                With GridQueryResults
                    ' Only the column gate uses FixedColumnCount; the row range still comes from
                    ' the grid and excludes the trailing SumRowCount rows.
                    For Rix = .Rows.Fixed To .Rows.Count - QueryTableResult.SumRowCount - 1
                        If Not .GetUserData(Rix, MyCol) Is Nothing Then
                            Dim IsMember As Boolean = True
                            If IsMember = (.GetUserData(Rix, MyCol).GetType Is GetType(QueryTableParserMember)) Then
                                MyMembers.Add(CType(.GetUserData(Rix, MyCol), QueryTableParserMember).UniqueName)
                            ElseIf IsMember = (.GetUserData(Rix, MyCol).GetType Is GetType(AdomdClient.Member)) Then
                                MyMembers.Add(CType(.GetUserData(Rix, MyCol), AdomdClient.Member).UniqueName)
                            End If
                        End If
                    Next
                End With
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Like EnumColMembersFromGrid, except that both the column gate and the scanned column
        ''' range come from QueryTableResult; the row check still uses the grid's fixed rows.
        ''' </summary>
        Protected Overloads Overrides Sub EnumColMembersFromGrid1(ByRef MyMembers As CPStrings, ByVal myRow As Integer, ByVal MyCol As Integer)
            Dim Rix As Integer
            If MyMembers Is Nothing Then MyMembers = New CPStrings
            Try
                If MyCol < 0 Then Exit Sub
                ' This is the complement of the row variant: MyCol must be at least
                ' FixedColumnCount.
                If MyCol < QueryTableResult.FixedColumnCount Then Exit Sub
                If myRow < 0 Then Exit Sub
                If myRow > GridQueryResults.Rows.Fixed - 1 Then Exit Sub
                With GridQueryResults
                    ' Example: FixedColumnCount 2, ColumnCount 10 and SumColumnCount 1 give
                    ' columns 2 through 8. This range is bounded by QueryTableResult.ColumnCount,
                    ' not by GridQueryResults.Cols.Count.
                    For Rix = QueryTableResult.FixedColumnCount To QueryTableResult.ColumnCount - QueryTableResult.SumColumnCount - 1

                        If Not .GetUserData(myRow, Rix) Is Nothing Then
                            Dim IsMember As Boolean = True
                            If IsMember = (.GetUserData(myRow, Rix).GetType Is GetType(QueryTableParserMember)) Then
                                MyMembers.Add(CType(.GetUserData(myRow, Rix), QueryTableParserMember).UniqueName)
                            ElseIf IsMember = (.GetUserData(myRow, Rix).GetType Is GetType(AdomdClient.Member)) Then
                                MyMembers.Add(CType(.GetUserData(myRow, Rix), AdomdClient.Member).UniqueName)
                            End If
                        End If

                    Next
                End With
            Catch ex As Exception
            End Try
        End Sub


        ''' <summary>
        ''' Rebuilds the drill-down-to-level submenu for a parsed table cell. The submenu is cleared
        ''' first, so any early exit leaves it empty instead of showing items from a previous cell.
        ''' </summary>
        Protected Overrides Sub PrepareDescendantLevelsExtended(ByRef MyCell As Object)
            Dim MyItem As ToolStripMenuItem
            'Current MUnit
            Dim CurrentMeasure As QueryMeasure = Nothing
            Try
                menuDrillDownLevelExtended.DropDownItems.Clear()
                Dim MyMember As QueryTableParserMember
                Dim MyData As Object

                If MyCell Is Nothing Then Exit Sub
                ' The type match is exact; raw ADOMD cells are handled by
                ' PrepareDescendantLevelsExtendedFast.
                If MyCell.GetType IsNot GetType(QueryTableCell) Then Exit Sub
                Dim cell As QueryTableCell = CType(MyCell, QueryTableCell)

                'Here we add DrillDown to Descendant Levels But only for Members
                If cell.CellMeasure = "" Then Exit Sub
                CurrentMeasure = Nothing
                ' The cell's measure name must resolve in QueryMeasures; a name that does not
                ' resolve leaves the menu empty.
                CurrentMeasure = QueryTableResult.QueryMeasures.Item(cell.CellMeasure)
                If CurrentMeasure Is Nothing Then Exit Sub

                MyData = cell.CellMembers
                If MyData Is Nothing Then Exit Sub
                If MyData.GetType IsNot GetType(QueryTableParserMembers) Then Exit Sub
                Dim myMembers As QueryTableParserMembers = CType(MyData, QueryTableParserMembers)
                If myMembers.Count <= 0 Then Exit Sub
                For Each MyMember In myMembers
                    ' A member gets an entry only if it has a level, at least one child and a
                    ' level below its own. Leaf members and members on the lowest level are
                    ' skipped.
                    If Not MyMember.Level Is Nothing AndAlso MyMember.ChildCount > 0 AndAlso Not MyMember.Level.NextLevel Is Nothing Then
                        ' The item shows the member's level caption with an icon chosen by level
                        ' depth. The member travels in Tag, and PrepareIsolateLevelMenus fills the
                        ' item's sub-items.
                        MyItem = New ToolStripMenuItem(CType(MyMember.Level, BaseOlapElement).Caption, Me.ImageList16Olap.Images.Item(IconHelper.GetLevelIconIndex(MyMember.Level.Depth)))
                        MyItem.Tag = MyMember
                        PrepareIsolateLevelMenus(cell, CurrentMeasure, MyItem, MyMember.Level)
                        menuDrillDownLevelExtended.DropDownItems.Add(MyItem)
                    End If
                Next

            Catch ex As Exception
            End Try
        End Sub


        ''' <summary>
        ''' Fast-path counterpart for a raw ADOMD cell. The measure and drill-down members are
        ''' looked up from the grid at the last mouse row and column, not from the cell object. The
        ''' cell is only passed on to PrepareIsolateLevelMenus.
        ''' </summary>
        Protected Overrides Sub PrepareDescendantLevelsExtendedFast(ByRef MyCell As Object)
            Dim MyItem As ToolStripMenuItem
            'Current MUnit
            Dim CurrentMeasure As QueryMeasure = Nothing
            Try
                menuDrillDownLevelExtended.DropDownItems.Clear()
                Dim MyLevel As Level
                Dim MyMember As AdomdClient.Member
                Dim MyData As Object

                If MyCell Is Nothing Then Exit Sub
                If MyCell.GetType IsNot GetType(AdomdClient.Cell) Then Exit Sub
                Dim cell As Microsoft.AnalysisServices.AdomdClient.Cell = CType(MyCell, Microsoft.AnalysisServices.AdomdClient.Cell)
                If cell Is Nothing Then Exit Sub
                'Here we add DrillDown to Descendant Levels But only for Members
                CurrentMeasure = Nothing
                CurrentMeasure = QueryTableResult.GetFastQueryMeasure(GridQueryControl, mvarMouseRow, mvarMouseCol)
                If CurrentMeasure Is Nothing Then Exit Sub
                MyData = QueryTableResult.GetFastDrillDownElements(GridQueryControl, mvarMouseRow, mvarMouseCol, Nothing)
                If MyData Is Nothing Then Exit Sub
                ' If the returned object is not a QueryAdomdCellMembers, the cast throws and the
                ' catch leaves the menu empty.
                Dim myMembers As QueryAdomdCellMembers = CType(MyData, QueryAdomdCellMembers)
                If myMembers.Count <= 0 Then Exit Sub
                For Each MyMember In myMembers
                    MyLevel = Nothing
                    ' ADOMD members carry only a level name, so the level is resolved through the
                    ' selected cube. An unresolved name yields Nothing, and that member is
                    ' skipped.
                    MyLevel = QueryTableResult.SelectedCube.LevelFromUniqueName(MyMember.LevelName)
                    If Not MyLevel Is Nothing AndAlso MyMember.ChildCount > 0 AndAlso Not MyLevel.NextLevel Is Nothing Then
                        MyItem = New ToolStripMenuItem(CType(MyLevel, BaseOlapElement).Caption, Me.ImageList16Olap.Images.Item(IconHelper.GetLevelIconIndex(MyLevel.Depth)))
                        MyItem.Tag = MyMember
                        ' This PrepareIsolateLevelMenus overload takes no measure, yet
                        ' CurrentMeasure must still have been found for the menu to be built at
                        ' all.
                        PrepareIsolateLevelMenus(cell, MyItem, MyLevel)
                        menuDrillDownLevelExtended.DropDownItems.Add(MyItem)
                    End If
                Next

            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds the drill-down-to-member submenu. Each expandable member of the parsed cell
        ''' gets one item whose sub-items are the member itself, a separator, and one entry per
        ''' level below the member.
        ''' </summary>
        Protected Overrides Sub PrepareDescendantMembersExtended(ByRef MyCell As Object)
            Dim MyLevel As Level
            'Current MUnit
            Dim CurrentMeasure As QueryMeasure = Nothing
            Try
                menuDrillDownMemberExtended.DropDownItems.Clear()

                'Here we add DrillDown to Descendant Members and their child
                If MyCell Is Nothing Then Exit Sub
                If MyCell.GetType IsNot GetType(QueryTableCell) Then Exit Sub
                Dim cell As QueryTableCell = CType(MyCell, QueryTableCell)
                If cell.CellMeasure = "" Then Exit Sub
                CurrentMeasure = Nothing
                CurrentMeasure = QueryTableResult.QueryMeasures.Item(cell.CellMeasure)
                If CurrentMeasure Is Nothing Then Exit Sub

                Dim MyItem, DnMemberItem As ToolStripMenuItem
                Dim MyData As Object
                Dim MyMember As QueryTableParserMember

                MyData = cell.CellMembers

                If MyData Is Nothing Then Exit Sub
                If MyData.GetType IsNot GetType(QueryTableParserMembers) Then Exit Sub
                Dim myMembers As QueryTableParserMembers = CType(MyData, QueryTableParserMembers)
                If myMembers.Count <= 0 Then Exit Sub
                For Each MyMember In myMembers

                    ' Uses the same expandability test as PrepareDescendantLevelsExtended: a
                    ' level, children, and a level below.
                    If Not MyMember.Level Is Nothing AndAlso MyMember.ChildCount > 0 AndAlso Not MyMember.Level.NextLevel Is Nothing Then
                        MyItem = New ToolStripMenuItem(MyMember.Caption, Me.ImageList16Olap.Images.Item(33))
                        MyItem.Tag = MyMember
                        MyLevel = MyMember.Level.NextLevel

                        'Ta One Member Again
                        DnMemberItem = New ToolStripMenuItem(MyMember.Caption, Me.ImageList16Olap.Images.Item(33))
                        DnMemberItem.Tag = MyMember
                        PrepareIsolateMemberMenus(cell, CurrentMeasure, DnMemberItem)
                        MyItem.DropDownItems.Add(DnMemberItem)
                        MyItem.DropDownItems.Add(New ToolStripSeparator())
                        'Here down is for Descendant Members
                        While Not MyLevel Is Nothing
                            DnMemberItem = New ToolStripMenuItem(CType(MyLevel, BaseOlapElement).Caption, Me.ImageList16Olap.Images.Item(IconHelper.GetLevelIconIndex(MyLevel.Depth)))
                            DnMemberItem.Tag = MyMember
                            PrepareIsolateDecendantLevelMenus(cell, CurrentMeasure, DnMemberItem, MyLevel)
                            MyItem.DropDownItems.Add(DnMemberItem)
                            If Not MyLevel.NextLevel Is Nothing Then
                                MyLevel = MyLevel.NextLevel
                            Else
                                MyLevel = Nothing
                            End If
                        End While
                        ' The member item is added to the menu only after all its sub-items are in
                        ' place.
                        menuDrillDownMemberExtended.DropDownItems.Add(MyItem)
                    End If
                Next
            Catch ex As Exception
            End Try
        End Sub

    End Class
End Namespace
