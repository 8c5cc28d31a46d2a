' Menu handlers and helpers that switch the table's extra columns and rows on and off: a
' user-group column, hidden columns and a column-number row and column. Each handler first changes
' flags and collections on QueryStaticResult, then saves them through IQueryTableStyle.SetValue,
' then inserts or removes grid rows or columns. QueryStaticResult.FixedColumnCount and
' FixedRowCount must move in step with every grid insert or remove, because later loops index the
' grid with them. The Grid*Correction properties turn the same flags into index offsets. Most
' handlers finish by redrawing mini graphs, since column positions have shifted.
Imports System.ComponentModel
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.UI.Commands.MSOlap80

Imports C1.Win.C1FlexGrid

Imports GarroTix.ComponentModelUI.MSOlap80
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Dialogs.MSOlap80
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.AdomdClient
Imports GarroTix.WinForms
Imports GarroTix.Common
Imports GarroTix.Utility
Imports GarroTix.MiniGraph
Imports GarroTix.ComponentModelUI


Namespace Controls.MSOlap80.InteropAdomd
 Partial Public Class CubePlayerStaticReportTableSource
  Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource



  ''' <summary>
  ''' The menu item's Tag must be a QueryStaticReportHierarchy, or the handler returns before
  ''' anything changes. The handler shows the grouping dialog for that row hierarchy's members,
  ''' records the groups the dialog returns, and then adds, refreshes or removes the group column.
  ''' </summary>
  Public Sub OnMenu_UserGroupsSet(ByVal sender As System.Object, ByVal e As System.EventArgs)
   If sender Is Nothing Then Return
   ' The type must match exactly, so a class derived from ToolStripMenuItem is ignored as well.
   If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Return
   If CType(sender, ToolStripMenuItem).Tag Is Nothing Then Return
   Dim mymenuitem As Windows.Forms.ToolStripMenuItem = CType(sender, ToolStripMenuItem)

   Dim ModelHierarchy As QueryStaticReportHierarchy = Nothing
   If CType(mymenuitem.Tag, Object).GetType Is GetType(QueryStaticReportHierarchy) Then ModelHierarchy = mymenuitem.Tag
   Dim NumberOfGroups As Integer = 0
   Dim DoWeHaveGroups As Boolean = False
   Dim DoIHave As Boolean = False
   If ModelHierarchy Is Nothing Then Return
   If QueryStaticResult Is Nothing Then Return

   Dim myQueryCellArrayMeta As QueryAdomdCellMembers = Nothing
   Dim myQueryTableParserMeta As QueryTableParserMembers = Nothing
   Dim myAxisIndex As QueryContext.TableAxisIndexEnum = -1

   Dim DoIHaveCubeMemebers As QueryStaticReportMembers = QueryStaticResult.RowHeirarchies.Item(ModelHierarchy.HierarchyUniqueName).QueryStaticReportMembers
   Dim MdxCommand As String = ""
   Dim WithMemberFormulaExpression As String = ""

   Dim mydialog As New DialogOrganizeDimensionMembers_SetGroupsStatic(ModelHierarchy, 0)

   mydialog.ImageList16 = ImageList16
   mydialog.ImageList16Olap = ImageList16Olap
   mydialog.mvarIConfiguration = IQueryTableStyle

   ' DoWeHaveGroups keeps the state from before the dialog, and DoIHave takes the state after an
   ' OK. The later Select compares the two to decide whether to refresh, remove or insert the
   ' group column.
   mydialog.DoWeHaveGroups = QueryStaticResult.DoIHaveUserGroups
   mydialog.GroupsName = QueryStaticResult.UserGroupsName
   DoWeHaveGroups = QueryStaticResult.DoIHaveUserGroups

   mydialog.SetButtonIcons()
   ' Select Case True runs only the first true branch, so when the row hierarchy supplies members
   ' they take precedence over the cell-array members.
   Select Case True
    Case DoIHaveCubeMemebers Is Nothing = False
     mydialog.Members = DoIHaveCubeMemebers
    Case myQueryCellArrayMeta Is Nothing = False
     mydialog.Members = myQueryCellArrayMeta
   End Select
   mydialog.ShowDialog(ParentForm)
   Me.BringToFront()

   ' Values are read back only on OK; on cancel DoIHave stays False, so no group numbers are
   ' merged below.
   If mydialog.DialogOk Then
    MdxCommand = mydialog.MdxCommand
    WithMemberFormulaExpression = mydialog.WithMemberExpression
    NumberOfGroups = mydialog.BrojGrupe

    QueryStaticResult.DoIHaveUserGroups = mydialog.DoWeHaveGroups
    QueryStaticResult.UserGroupsName = mydialog.GroupsName
    DoIHave = QueryStaticResult.DoIHaveUserGroups
   End If

   mydialog.Close()
   mydialog.Dispose()
   mydialog = Nothing

   ' These settings are saved even when the dialog was cancelled, and UserGroupsHierarchy is
   ' pointed at this hierarchy only when the dialog returns groups.
   IQueryTableStyle.SetValue("DoIHaveUserGroups", QueryStaticResult.DoIHaveUserGroups)
   IQueryTableStyle.SetValue("UserGroupsName", QueryStaticResult.UserGroupsName)
   IQueryTableStyle.SetValue("UserGroupsCollection", QueryStaticResult.UserGroupsCollection)

   If DoIHave Then
    QueryStaticResult.UserGroupsHierarchy = ModelHierarchy.HierarchyUniqueName
    IQueryTableStyle.SetValue("UserGroupsHierarchy", QueryStaticResult.UserGroupsHierarchy)
   End If

   Select Case True
    ' No merge happens when there are no groups now or the group number is negative.
    Case DoIHave = False, NumberOfGroups <= -1
    Case ELSE
     ' MdxCommand is split on the whole ",|" string. Each non-empty piece becomes a key mapped to
     ' the group number as text, and an existing key is removed and re-added so the newest number
     ' wins. For example, "A,|B,|" with group 2 gives A→"2" and B→"2", and the empty last piece is
     ' skipped.
     Dim ArMemberi() As String = Split(MdxCommand, ",|")
     If ArMemberi.Length > 0 Then
      For Each ItemList As String In ArMemberi
       If String.IsNullOrEmpty(ItemList) = False Then
        If QueryStaticResult.UserGroupsCollection.ContainsKey(ItemList) = False Then
         QueryStaticResult.UserGroupsCollection.Add(ItemList, NumberOfGroups.ToString)
        Else
         QueryStaticResult.UserGroupsCollection.Remove(ItemList)
         QueryStaticResult.UserGroupsCollection.Add(ItemList, NumberOfGroups.ToString)
        End If
       End If
      Next
     End If
     ' Saved again because the earlier save ran before this merge.
     IQueryTableStyle.SetValue("UserGroupsCollection", QueryStaticResult.UserGroupsCollection)
   End Select

   Dim UserGroupsCalculatedMembers As String = ""
   Dim UserWithMemberExpression As String = ""

   Select Case True
    ' Groups existed before and still exist, so the column is already present. The grid is only
    ' refilled by Finalize, and merging is turned back on for the fixed columns and the summary
    ' rows.
    Case DoWeHaveGroups And DoIHave
     GridQueryControl.BeginUpdate()
     Dim iRows As Integer = 0
     QueryStaticResult.ShowQueryTableResult_Finalize(GridQueryControl)
     GridQueryControl.AutoSizeCol(iRows)

     For i = 0 To QueryStaticResult.FixedColumnCount - 1
      GridQueryControl.Cols(i).AllowMerging = True
     Next
     If ResultsMode <> QueryContext.GridResultsModeEnum.PeriodicalResults Then
      For i = 0 To QueryStaticResult.SumRowCount - 1
       ' Summary rows follow the data rows. With FixedRowCount 2, RowCount 10 and SumRowCount 2,
       ' this marks rows 12 and 13.
       GridQueryControl.Rows(QueryStaticResult.FixedRowCount + QueryStaticResult.RowCount + i).AllowMerging = True
      Next
     End If
     GridQueryControl.EndUpdate()
    ' Reached when groups existed before but DoIHave is False. The last header row is scanned for
    ' the "UGRH" marker in UserData, and that column is removed, with the frozen and fixed counts
    ' lowered to match.
    Case DoWeHaveGroups
     For iCol = 0 To QueryStaticResult.FixedColumnCount
      If GridQueryControl.GetUserData(QueryStaticResult.FixedRowCount - 1, iCol) Is Nothing = False Then
       If GridQueryControl.GetUserData(QueryStaticResult.FixedRowCount - 1, iCol).GetType() Is GetType(String) Then
        If CType(GridQueryControl.GetUserData(QueryStaticResult.FixedRowCount - 1, iCol), String) = "UGRH" Then
         GridQueryControl.Cols.Remove(iCol)
         If GridQueryControl.Cols.Frozen > 0 Then
          GridQueryControl.Cols.Frozen = GridQueryControl.Cols.Frozen - 1
         End If
         QueryStaticResult.FixedColumnCount = QueryStaticResult.FixedColumnCount - 1
        End If
       End If
      End If
     Next
    ' Groups are new, so a column is inserted after the row-number, column-number and pivot
    ' columns. With row and column numbers on and no pivot, it goes in at index 2.
    Case DoIHave
     GridQueryControl.BeginUpdate()
     Dim icol As Integer = 0
     icol = GridFixedColumnNumberCorrection
     GridQueryControl.Cols.Insert(icol)
     QueryStaticResult.FixedColumnCount += 1
     If GridQueryControl.Cols.Frozen > 0 Then
      GridQueryControl.Cols.Frozen = GridQueryControl.Cols.Frozen + 1
     End If

     QueryStaticResult.ShowQueryTableResult_Finalize(GridQueryControl)
     GridQueryControl.AutoSizeCol(icol)

     For i = 0 To QueryStaticResult.FixedColumnCount - 1
      GridQueryControl.Cols(i).AllowMerging = True
     Next
     If ResultsMode <> QueryContext.GridResultsModeEnum.PeriodicalResults Then
      For i = 0 To QueryStaticResult.SumRowCount - 1
       GridQueryControl.Rows(QueryStaticResult.FixedRowCount + QueryStaticResult.RowCount + i).AllowMerging = True
      Next
     End If
     GridQueryControl.EndUpdate()
   End Select

   ' Each measure that has a Display configuration is passed to SetMiniGraph, so graphs are
   ' rebuilt against the new column layout.
   If varMiniGraph.Active Then
    Dim ListMiniGraphConfig As New List(Of IMiniGraphConfiguration)
    For Each cQueryTableMeasure As QueryContext.QueryMeasure In QueryStaticResult.QueryMeasures
     If cQueryTableMeasure.Display Is Nothing = False Then ListMiniGraphConfig.Add(cQueryTableMeasure.Display)
    Next
    SetMiniGraph(ListMiniGraphConfig, False)
   End If

  End Sub
  ''' <summary>
  ''' The Tag only has to be non-null; it is not otherwise read. All group state is reset to empty,
  ''' with a fresh dictionary, and then saved. Any column marked "UGRH" in the last header row is
  ''' removed from the grid.
  ''' </summary>
  Public Sub OnMenu_UserGroupsRemove(ByVal sender As System.Object, ByVal e As System.EventArgs)
   If sender Is Nothing Then Return
   If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Return
   If CType(sender, ToolStripMenuItem).Tag Is Nothing Then Return
   Dim mymenuitem As Windows.Forms.ToolStripMenuItem = CType(sender, ToolStripMenuItem)

   Dim NumberOfGroups As Integer = 0
   Dim DoWeHaveGroups As Boolean = False
   Dim DoIHave As Boolean = False
   If QueryStaticResult Is Nothing Then Return

   QueryStaticResult.DoIHaveUserGroups = False
   QueryStaticResult.UserGroupsName = ""
   QueryStaticResult.UserGroupsHierarchy = ""
   QueryStaticResult.UserGroupsCollection = New Dictionary(Of String, String)

   IQueryTableStyle.SetValue("DoIHaveUserGroups", QueryStaticResult.DoIHaveUserGroups)
   IQueryTableStyle.SetValue("UserGroupsName", QueryStaticResult.UserGroupsName)
   IQueryTableStyle.SetValue("UserGroupsCollection", QueryStaticResult.UserGroupsCollection)
   IQueryTableStyle.SetValue("UserGroupsHierarchy", "")

   For ic = 0 To QueryStaticResult.FixedColumnCount
    If GridQueryControl.GetUserData(QueryStaticResult.FixedRowCount - 1, ic) Is Nothing = False Then
     If GridQueryControl.GetUserData(QueryStaticResult.FixedRowCount - 1, ic).GetType() Is GetType(String) Then
      If CType(GridQueryControl.GetUserData(QueryStaticResult.FixedRowCount - 1, ic), String) = "UGRH" Then
       GridQueryControl.Cols.Remove(ic)
       If GridQueryControl.Cols.Frozen > 0 Then GridQueryControl.Cols.Frozen -= 1
       QueryStaticResult.FixedColumnCount -= 1
      End If
     End If
    End If
   Next

   If varMiniGraph.Active Then
    Dim ListMiniGraphConfig As New List(Of IMiniGraphConfiguration)
    For Each cQueryTableMeasure As QueryContext.QueryMeasure In QueryStaticResult.QueryMeasures
     If cQueryTableMeasure.Display Is Nothing = False Then ListMiniGraphConfig.Add(cQueryTableMeasure.Display)
    Next
    SetMiniGraph(ListMiniGraphConfig, False)
   End If

  End Sub

  ''' <summary>
  ''' An exception is shown in a message. If hiding throws, the hidden-column settings are not saved.
  ''' </summary>
  Public Sub OnHideColumn(ByVal sender As Object, ByVal e As System.EventArgs)
   Dim sMeasureHierarchyName As String = ""
   Try
    ' The column index is taken from mvarMouseCol, not from the sender.
    Dim mcol = mvarMouseCol

    Dim MdxCommand As String = ""
    Dim wold As DialogOrganizeAllDimensionMembersColors
    Dim DoIHaveDialogToEditResults As Boolean = False


    If QueryStaticResult Is Nothing Then Exit Sub
    ' Hiding happens first, so if it throws, the Catch below skips the two saves.
    QueryStaticResult.SetTableExtendedTableProperties_HideRowCol(GridQueryControl, mcol, True, True)
    IQueryTableStyle.SetValue("HidenColsList", QueryStaticResult.HidenColsList)
    IQueryTableStyle.SetValue("DoWeHaveHidenColsList", QueryStaticResult.DoWeHaveHidenColsList)

   Catch ex As Exception
    MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
   End Try
  End Sub
  Public Sub OnUnHideColumn(ByVal sender As Object, ByVal e As System.EventArgs)
   Dim sMeasureHierarchyName As String = ""
   Try
    Dim mcol = mvarMouseCol

    Dim MdxCommand As String = ""
    Dim wold As DialogOrganizeAllDimensionMembersColors
    Dim DoIHaveDialogToEditResults As Boolean = False


    If QueryStaticResult Is Nothing Then Exit Sub
    ' Unlike OnUnHideAllColumns, the last argument here is False. Afterwards the saved flag is
    ' recomputed from how many entries remain in HidenColsList.
    QueryStaticResult.SetTableExtendedTableProperties_UnHideRowCol(GridQueryControl, mcol, True, False)
    IQueryTableStyle.SetValue("HidenColsList", QueryStaticResult.HidenColsList)

    If QueryStaticResult.HidenColsList.Count > 0 Then
     IQueryTableStyle.SetValue("DoWeHaveHidenColsList", True)
     QueryStaticResult.DoWeHaveHidenColsList = True
    Else
     IQueryTableStyle.SetValue("DoWeHaveHidenColsList", False)
     QueryStaticResult.DoWeHaveHidenColsList = False
    End If
   Catch ex As Exception
    MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
   End Try
  End Sub
  Public Sub OnUnHideAllColumns(ByVal sender As Object, ByVal e As System.EventArgs)
   Dim sMeasureHierarchyName As String = ""
   Try
    Dim mcol = mvarMouseCol
    Dim MdxCommand As String = ""
    Dim wold As DialogOrganizeAllDimensionMembersColors
    Dim DoIHaveDialogToEditResults As Boolean = False


    If QueryStaticResult Is Nothing Then Exit Sub
    ' The list is cleared after unhiding, so the saved list is empty and the flag is saved as
    ' False.
    QueryStaticResult.SetTableExtendedTableProperties_UnHideRowCol(GridQueryControl, mcol, True, True)
    QueryStaticResult.HidenColsList.Clear()
    IQueryTableStyle.SetValue("HidenColsList", QueryStaticResult.HidenColsList)
    IQueryTableStyle.SetValue("DoWeHaveHidenColsList", False)
   Catch ex As Exception
    MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
   End Try
  End Sub


  ''' <summary>
  ''' Counts the fixed columns that precede the user-group column: one each for row numbers, column
  ''' numbers and the pivoted layout. Any exception, including a missing QueryStaticResult, is
  ''' swallowed and the count reached so far is returned.
  ''' </summary>
  Public ReadOnly Property GridFixedColumnNumberCorrection() As Integer
   Get
    Dim iCorrection As Integer = 0

    Try
     If QueryStaticResult.DoIHaveRowNumbers Then iCorrection += 1
     If QueryStaticResult.DoIHaveColNumbers Then iCorrection += 1

     Select Case mvarDisplayMode
      Case QueryContext.DisplayModeEnum.TwoDimensionalGridPivoted
       iCorrection += 1
     End Select

    Catch ex As Exception

    End Try

    Return iCorrection
   End Get
  End Property
  ''' <summary>
  ''' Same count as GridFixedColumnNumberCorrection, plus one for the user-group column. With all
  ''' four features on in the pivoted layout, it returns 4.
  ''' </summary>
  Public ReadOnly Property GridColumnNumberCorrection() As Integer
   Get
    Dim iCorrection As Integer = 0

    Try
     If QueryStaticResult.DoIHaveUserGroups Then iCorrection += 1
     If QueryStaticResult.DoIHaveRowNumbers Then iCorrection += 1
     If QueryStaticResult.DoIHaveColNumbers Then iCorrection += 1

     Select Case mvarDisplayMode
      Case QueryContext.DisplayModeEnum.TwoDimensionalGridPivoted
       iCorrection += 1
     End Select

    Catch ex As Exception

    End Try

    Return iCorrection
   End Get
  End Property
  ''' <summary>
  ''' Only the column-number row adds a row offset, because it is inserted at row 0.
  ''' </summary>
  Public ReadOnly Property GridRowNumberCorrection() As Integer
   Get
    Dim iCorrection As Integer = 0

    Try
     If QueryStaticResult.DoIHaveColNumbers Then iCorrection += 1
    Catch ex As Exception
    End Try

    Return iCorrection
   End Get
  End Property


  ''' <summary>
  ''' Row 0 is inserted for column numbers, and FixedRowCount and the grid's Rows.Fixed both grow by
  ''' one. A column is also inserted at index 0, or at index 1 in the pivoted layout so the pivot
  ''' column stays first, and the result's FixedColumnCount is increased.
  ''' </summary>
  Public Sub OnMenu_ColNumbersSet(ByVal sender As System.Object, ByVal e As System.EventArgs)
   Dim iColOrder As Integer = 0
   Dim findOrder As Boolean = False
   Dim DoIHave As Boolean = False
   If QueryStaticResult Is Nothing Then Exit Sub

   QueryStaticResult.DoIHaveColNumbers = True
   IQueryTableStyle.SetValue("DoIHaveColNumbers", QueryStaticResult.DoIHaveColNumbers)
   GridQueryControl.BeginUpdate()

   Dim idxcol As Integer = 0
   GridQueryControl.Rows.Insert(idxcol)
   QueryStaticResult.FixedRowCount += 1
   GridQueryControl.AutoSizeRow(idxcol)
   GridQueryControl.Rows.Fixed += 1

   iColOrder = 0
   findOrder = False
   DoIHave = False

   idxcol = 0
   ' Index 1 in the pivoted layout matches the column OnMenu_ColNumbersRemove deletes.
   If mvarDisplayMode = QueryContext.DisplayModeEnum.TwoDimensionalGridPivoted Then idxcol = 1
   GridQueryControl.Cols.Insert(idxcol)
   QueryStaticResult.FixedColumnCount += 1

   QueryStaticResult.ShowQueryTableResult_Finalize(GridQueryControl)
   GridQueryControl.AutoSizeCol(idxcol)

   For i = 0 To QueryStaticResult.FixedColumnCount - 1
    GridQueryControl.Cols(i).AllowMerging = True
   Next

   GridQueryControl.EndUpdate()
   CheckAndRedrawMiniGraphs()

   ' The grid's calculation support is started only if it is not running yet.
   ' OnMenu_ColNumbersRemove turns it off.
   If DirectCast(GridQueryControl, MultiSelectFlexGrid).IsCalcInitialized = False Then DirectCast(GridQueryControl, MultiSelectFlexGrid).InitCalc()
  End Sub
  ''' <summary>
  ''' Moves the frozen-column count by +1 when adding and -1 when removing. A decrement applies only
  ''' when the count is above 0, so it never goes negative. When DoWeFrozenColumns is set, the
  ''' stored iFrozenRowNumber gets the same change. For example, Frozen 3 when removing becomes 2;
  ''' Frozen 0 when removing stays 0; Frozen 0 when adding becomes 1.
  ''' </summary>
  Private Sub FrozenColsCorrection(ByRef mygridcontrol As C1FlexGrid, ByVal DoWeHaveToAdd As Boolean)
   Dim iFrozen As Integer = -1
   Dim myiFrozenRowNumber As Integer = GridQueryControl.Cols.Frozen
   If DoWeHaveToAdd = True Then iFrozen = 1

   If QueryStaticResult.DoWeFrozenColumns Then
    ' When DoWeFrozenColumns is set, the stored value replaces the grid's current frozen count as
    ' the starting point.
    myiFrozenRowNumber = IQueryTableStyle.GetValue(Of Integer)("iFrozenRowNumber")

    Select Case True
     Case myiFrozenRowNumber > 0 And DoWeHaveToAdd = False, myiFrozenRowNumber >= 0 And DoWeHaveToAdd
      myiFrozenRowNumber += iFrozen
      IQueryTableStyle.SetValue("iFrozenRowNumber", myiFrozenRowNumber)
    End Select
   End If

   Select Case True
    Case GridQueryControl.Cols.Frozen > 0 And DoWeHaveToAdd = False, GridQueryControl.Cols.Frozen >= 0 And DoWeHaveToAdd
     GridQueryControl.Cols.Frozen += iFrozen
   End Select
  End Sub
  ''' <summary>
  ''' A non-null sender means the call came from the menu. A null sender clears the flag only in
  ''' comparative results mode. In every case, calculation is turned off and the number row and
  ''' column are removed.
  ''' </summary>
  Public Sub OnMenu_ColNumbersRemove(ByVal sender As System.Object, ByVal e As System.EventArgs)
   Dim idxcol As Integer = 0
   Dim DoWeRemovingColumns As Boolean = False
   Dim DoIHave As Boolean = False
   If QueryStaticResult Is Nothing Then Exit Sub
   ' Calculation is switched off before the structural removal below.
   DirectCast(GridQueryControl, MultiSelectFlexGrid).InitCalcOff()

   Select Case True
    Case sender Is Nothing = False
     QueryStaticResult.DoIHaveColNumbers = False
     IQueryTableStyle.SetValue("DoIHaveColNumbers", QueryStaticResult.DoIHaveColNumbers)
    Case ResultsMode = QueryContext.GridResultsModeEnum.ComparativeResults
     If Not QueryStaticResult Is Nothing Then
      QueryStaticResult.DoIHaveColNumbers = False
      IQueryTableStyle.SetValue("DoIHaveColNumbers", QueryStaticResult.DoIHaveColNumbers)
     End If
   End Select

   ' Row 0 and column 0 (column 1 when pivoted) are removed, and the fixed counts in both the
   ' result and the grid each drop by one.
   GridQueryControl.Cols.Remove(If(mvarDisplayMode = QueryContext.DisplayModeEnum.TwoDimensionalGridPivoted, 1, idxcol))
   GridQueryControl.Rows.Remove(idxcol)
   QueryStaticResult.FixedRowCount -= 1
   QueryStaticResult.FixedColumnCount -= 1
   GridQueryControl.Cols.Fixed -= 1
   GridQueryControl.Rows.Fixed -= 1

   ' Mini graphs are checked and redrawn because every column has shifted left by one.
   CheckAndRedrawMiniGraphs()
  End Sub

 End Class

End Namespace
