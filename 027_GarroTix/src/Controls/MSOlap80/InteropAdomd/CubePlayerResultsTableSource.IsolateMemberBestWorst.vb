' Builds "best" and "worst" context submenus with fixed member counts, turns a clicked item's text
' into a count, and builds and runs a drill-down MDX statement for the top or bottom members under
' a chosen member, measured against a selected cell. The handlers rely on the menu layout: the
' clicked item's Tag holds the cell, and the Tag two owner levels up holds the member to drill
' into. Each run replaces mvarQueryInternalBase with a fresh history entry before the statement is
' built. Each run reads, and may rewrite, the "TableOperationsBaseMDX" style value, which holds
' the query that table operations are rebuilt from.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdDimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports C1.Win.C1FlexGrid
Imports GarroTix.Controls.CubesPlayerResizeBar
Imports GarroTix.Common.Tooltips
Imports GarroTix.Common
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.AlphaImageList
Imports GarroTix.Controls.CubesPlayer.RibbonControls
Imports GarroTix.Controls.SmartTagsMenu
Imports GarroTix.Controls.Adomd.ControlBase

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsTableSource
  Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource

#Region " Isolate Member Best Worst "

  ''' <summary>
  ''' Adds a Best and a Worst submenu under MyMenu. A count item sits in a submenu whose owner is
  ''' MyMenu, so a handler that walks two owner levels up from the item reaches MyMenu's Tag, not
  ''' the Level stored on the submenu. Any exception is swallowed, so the menu can be left partly
  ''' built.
  ''' </summary>
  Private Overloads Sub PrepareIsolateDecendantLevelMenus(ByRef MyTableCell As Cell, ByRef MyMenu As ToolStripMenuItem, ByRef MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
    Try
      Dim mnuBest As ToolStripMenuItem = Nothing
      Dim mnu As ToolStripMenuItem = Nothing

      mnuBest = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_BEST)
      mnuBest.Tag = MyLevel
      MyMenu.DropDownItems.Add(mnuBest)
      ' The texts "5" to "25" must match the literal cases in ReturnMemberCountFromDialog exactly.
      ' Any other text falls through to that method's default of 10.
      mnu = New ToolStripMenuItem("5", Nothing, AddressOf OnIsolateDescendantLevelBestFast)
      mnu.Tag = MyTableCell
      mnuBest.DropDownItems.Add(mnu)
      mnu = New ToolStripMenuItem("10", Nothing, AddressOf OnIsolateDescendantLevelBestFast)
      mnu.Tag = MyTableCell
      mnuBest.DropDownItems.Add(mnu)
      mnu = New ToolStripMenuItem("15", Nothing, AddressOf OnIsolateDescendantLevelBestFast)
      mnu.Tag = MyTableCell
      mnuBest.DropDownItems.Add(mnu)
      mnu = New ToolStripMenuItem("20", Nothing, AddressOf OnIsolateDescendantLevelBestFast)
      mnu.Tag = MyTableCell
      mnuBest.DropDownItems.Add(mnu)
      mnu = New ToolStripMenuItem("25", Nothing, AddressOf OnIsolateDescendantLevelBestFast)
      mnu.Tag = MyTableCell
      mnuBest.DropDownItems.Add(mnu)
      ' The separator carries no handler. Only the following "more options" item opens the count
      ' dialog.
      mnuBest.DropDownItems.Add(New ToolStripSeparator)
      mnu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, AddressOf OnIsolateDescendantLevelBestFast)
      mnu.Tag = MyTableCell
      mnuBest.DropDownItems.Add(mnu)

      Dim mnuWorst As ToolStripMenuItem = Nothing

      ' Mirrors the Best submenu item for item, but wires the worst handler. The two lists must be
      ' kept in step by hand.
      mnuWorst = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_WORST)
      mnuWorst.Tag = MyLevel
      MyMenu.DropDownItems.Add(mnuWorst)
      mnu = New ToolStripMenuItem("5", Nothing, AddressOf OnIsolateDescendantLevelWorstFast)
      mnu.Tag = MyTableCell
      mnuWorst.DropDownItems.Add(mnu)
      mnu = New ToolStripMenuItem("10", Nothing, AddressOf OnIsolateDescendantLevelWorstFast)
      mnu.Tag = MyTableCell
      mnuWorst.DropDownItems.Add(mnu)
      mnu = New ToolStripMenuItem("15", Nothing, AddressOf OnIsolateDescendantLevelWorstFast)
      mnu.Tag = MyTableCell
      mnuWorst.DropDownItems.Add(mnu)
      mnu = New ToolStripMenuItem("20", Nothing, AddressOf OnIsolateDescendantLevelWorstFast)
      mnu.Tag = MyTableCell
      mnuWorst.DropDownItems.Add(mnu)
      mnu = New ToolStripMenuItem("25", Nothing, AddressOf OnIsolateDescendantLevelWorstFast)
      mnu.Tag = MyTableCell
      mnuWorst.DropDownItems.Add(mnu)
      mnuWorst.DropDownItems.Add(New ToolStripSeparator)
      mnu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, AddressOf OnIsolateDescendantLevelWorstFast)
      mnu.Tag = MyTableCell
      mnuWorst.DropDownItems.Add(mnu)
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Maps menu text to a row count. For example, "15" gives 15 and unrecognised text gives 10.
  ''' "More options" gives whatever the dialog returns, or 0 if it is cancelled. Callers treat 0 as
  ''' "do nothing".
  ''' </summary>
  Private Function ReturnMemberCountFromDialog(ByVal myMenuCommandText As String, ByVal IsItBest As Boolean) As Integer
    Dim MemberCount As Integer = 10

    ' Check the menu text
    Select Case myMenuCommandText
      Case "5"
        MemberCount = 5

      Case "10"
        MemberCount = 10

      Case "15"
        MemberCount = 15

      Case "20"
        MemberCount = 20

      Case "25"
        MemberCount = 25

      ' The count is zeroed before the dialog opens. If it is closed without DialogOk, 0 is
      ' returned and the caller aborts.
      Case My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS
        MemberCount = 0

        Dim dlg As New DialogSelectLag

        ' Best or Worst?
        If IsItBest Then
          dlg.Text = My.Resources.CubePlayerLocalization.MENU_BEST
        Else
          dlg.Text = My.Resources.CubePlayerLocalization.MENU_WORST
        End If

        dlg.ShowDialog()
        If dlg.DialogOk Then
          MemberCount = dlg.Index
        End If
        ' The dialog is modal, so its result has been read by this point and it can be closed and
        ' disposed at once.
        dlg.Close()
        dlg.Dispose()
        dlg = Nothing

    End Select

    Return MemberCount
  End Function

  ''' <summary>
  ''' Handles a best-N click whose Tag is a QueryTableCell. It builds the MDX from the grandparent
  ''' item's member, then executes it. Every guard failure returns silently without touching the
  ''' query history.
  ''' </summary>
  Private Sub OnIsolateMemberBest(ByVal sender As Object, ByVal MyEvent As EventArgs)
    Dim mnu As System.Windows.Forms.ToolStripMenuItem = Nothing
    Dim MemberCount As Integer = 10
    Dim MDX As String = ""

    If sender Is Nothing Then
      Return
    End If
    ' GetType Is compares exact types, so a subclass of ToolStripMenuItem, or of QueryTableCell
    ' below, is rejected.
    If Not sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
      Return
    End If

    ' Get the menu
    mnu = CType(sender, System.Windows.Forms.ToolStripMenuItem)
    If mnu Is Nothing Then
      Return
    End If

    ' Verify attached info
    If mnu.Tag Is Nothing Then
      Return
    End If
    If Not mnu.Tag.GetType Is GetType(QueryTableCell) Then
      Return
    End If

    ' Get the selected cell (table space)
    Dim MyTableCell As QueryTableCell = Nothing
    MyTableCell = mnu.Tag

    ' Cek koji je broj odabran u menu
    If (mnu.OwnerItem Is Nothing) Then
      Return
    End If

    If (mnu.OwnerItem.OwnerItem Is Nothing) Then
      Return
    End If

    ' Only nullness is checked here. The member's type is tested after the history entry has been
    ' replaced, so a Tag of another type leaves MDX empty and runs nothing.
    If mnu.OwnerItem.OwnerItem.Tag Is Nothing Then
      Return
    End If

    ' The dialog, if any, opens before any query state is changed, so cancelling leaves everything
    ' as it was.
    MemberCount = ReturnMemberCountFromDialog(mnu.Text, True)
    If MemberCount = 0 Then
      Return
    End If

    MDX = ""

    Try
      ' Reset every time
      If Not mvarQueryInternalBase Is Nothing Then
        mvarQueryInternalBase = Nothing
      End If
      ' From here on, the old history entry is gone even if MDX building later fails or produces
      ' nothing.
      mvarQueryInternalBase = New QueryHistory(Me.mvarQueryHistories.Parent, InternalDrillTypeEnum.InstantSearch)

      Dim BaseMdx As String
      Dim LastQueryTableResult As QueryTableResult = Nothing
      ' When table operations exist and a base statement is stored, the drill runs against a
      ' result rebuilt from that base rather than the displayed result, which may already include
      ' the extra operation rows and columns.
      If (Me.QueryTableResult.TableOperationsList.Count > 0) AndAlso ( _
        Not String.IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) Then
        '' Get the MDX This is a little complicated. If user has done 
        '' filtering and/or ...
        BaseMdx = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
        LastQueryTableResult = New QueryTableResult( _
                Me.QueryTableResult.SelectedCube, _
                BaseMdx, _
                Me.QueryTableResult.CPRowQueryHierarchies, _
                Me.QueryTableResult.CPColumnQueryHierarchies, _
                False)

        LastQueryTableResult.DisplayMode = Me.QueryTableResult.DisplayMode
        ' DisplayMode and the operations list come from the displayed result, so
        ' AdditionalRowsAndColumnsCalculation later sees the same operations.
        LastQueryTableResult.TableOperationsList = Me.QueryTableResult.TableOperationsList

        ' Copy the measures
        ' samo ako je AVG i SUMA fasle

        Try
          ' Measures whose captions contain SUMA_STRING or AVG_STRING are left out. An exception
          ' inside the loop ends it silently, so only the measures already copied remain.
          For Each MyQueryMeasure As QueryMeasure In Me.QueryTableResult.QueryMeasures
            If (MyQueryMeasure.MeasureCaption.Contains(Me.SUMA_STRING) = False) AndAlso (MyQueryMeasure.MeasureCaption.Contains(Me.AVG_STRING) = False) Then
              LastQueryTableResult.QueryMeasures.Add(MyQueryMeasure)
            End If
          Next
        Catch ex As Exception

        End Try
      Else
        ' Without table operations, the displayed result is used directly and nothing is rebuilt.
        LastQueryTableResult = Me.QueryTableResult
      End If

      If (mnu.OwnerItem.OwnerItem.Tag.GetType Is GetType(QueryTableParserMember)) Then
        Dim MydrillDownMemeber As QueryTableParserMember

        MydrillDownMemeber = CType(mnu.OwnerItem.OwnerItem.Tag, QueryTableParserMember)

        ' TableMember and TableCell wrap the parser member and the clicked cell.
        ' GetDrillDownMemberBestMDX receives the count taken from the menu or the dialog.
        MDX = LastQueryTableResult.QueryDrillDown.GetDrillDownMemberBestMDX( _
                                    New TableMember(MydrillDownMemeber), _
                                    MemberCount, _
                                    New TableCell(MyTableCell))

        mvarQueryInternalBase.ShortName = MydrillDownMemeber.Caption
        mvarQueryInternalBase.ItemUniqueName = MydrillDownMemeber.UniqueName
        ' The friendly name combines the localized top-N label with the member caption in
        ' parentheses, for example "label(Caption)".
        mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0022_DDMEMBER_EX_TOP1 & "(" & MydrillDownMemeber.Caption & ")"

      End If

      ' The unwrapped drill statement is stored as the new base before it is wrapped. A later
      ' operation rebuilds from this base, so it does not stack operations on top of operations.
      If Me.TestingMod_SumAndAverage = True Then
        If LastQueryTableResult.TableOperationsList.Count > 0 AndAlso MDX <> "" Then
          IQueryTableStyle.SetValue("TableOperationsBaseMDX", MDX)
          Me.TableOperationsBaseMDX = MDX
          MDX = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, LastQueryTableResult, MDX)
        End If
      End If

    Catch ex As Exception
      ' Clearing MDX after an error makes the check below skip execution, so a half-built
      ' statement never runs.
      MDX = ""
      MessageBox.Show(ex.Message)
    End Try

    ' The query runs only when a statement was produced. The empty string means nothing was built
    ' or an exception was raised while building it.
    If MDX <> "" Then
      ExecuteInternalQuery(MDX, False)
    End If

  End Sub

  ''' <summary>
  ''' Handles a best-N click from a grid whose Tag is an ADOMD Cell and whose grandparent Tag is an
  ''' ADOMD Member. Unlike OnIsolateMemberBest, it takes the sort measure and the opposite-axis
  ''' members from the mouse position instead of the clicked cell.
  ''' </summary>
  Private Sub OnIsolateMemberBestFast(ByVal sender As Object, ByVal MyEvent As EventArgs)
    Dim mnu As System.Windows.Forms.ToolStripMenuItem = Nothing
    Dim MemberCount As Integer = 10
    Dim MDX As String = ""

    If sender Is Nothing Then
      Return
    End If
    If Not sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
      Return
    End If

    ' Get the menu
    mnu = CType(sender, System.Windows.Forms.ToolStripMenuItem)
    If mnu Is Nothing Then
      Return
    End If

    ' Verify attached info
    If mnu.Tag Is Nothing Then
      Return
    End If
    If Not mnu.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then
      Return
    End If

    ' Get the selected cell (table space)
    Dim MyTableCell As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
    MyTableCell = mnu.Tag

    If (mnu.OwnerItem Is Nothing) Then
      Return
    End If

    If (mnu.OwnerItem.OwnerItem Is Nothing) Then
      Return
    End If

    If mnu.OwnerItem.OwnerItem.Tag Is Nothing Then
      Return
    End If

    ' The member type is checked before the history reset, unlike the non-fast handler, so a wrong
    ' Tag type leaves the previous history entry in place.
    If Not mnu.OwnerItem.OwnerItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
      Return
    End If

    MemberCount = ReturnMemberCountFromDialog(mnu.Text, True)
    If MemberCount = 0 Then
      Return
    End If

    MDX = ""

    Try
      ' Reset every time
      If Not mvarQueryInternalBase Is Nothing Then
        mvarQueryInternalBase = Nothing
      End If
      mvarQueryInternalBase = New QueryHistory(Me.mvarQueryHistories.Parent, InternalDrillTypeEnum.InstantSearch)

      Dim MyMemberToDrillDown As Microsoft.AnalysisServices.AdomdClient.Member
      MyMemberToDrillDown = mnu.OwnerItem.OwnerItem.Tag

      Dim LastQueryTableResult As QueryTableResult = Nothing
      If (Me.QueryTableResult.TableOperationsList.Count > 0) AndAlso ( _
                Not String.IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) Then
        '' Get the MDX This is a little complicated. If user has done 
        '' filtering and/or ...
        Dim BaseMdx As String = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
        LastQueryTableResult = New QueryTableResult( _
                Me.QueryTableResult.SelectedCube, _
                BaseMdx, _
                Me.QueryTableResult.CPRowQueryHierarchies, _
                Me.QueryTableResult.CPColumnQueryHierarchies, _
                False)

        LastQueryTableResult.DisplayMode = Me.QueryTableResult.DisplayMode
        LastQueryTableResult.TableOperationsList = Me.QueryTableResult.TableOperationsList

        ' Copy the measures
        ' samo ako je AVG i SUMA fasle

        Try
          For Each MyQueryMeasure As QueryMeasure In Me.QueryTableResult.QueryMeasures
            If (MyQueryMeasure.MeasureCaption.Contains(Me.SUMA_STRING) = False) AndAlso (MyQueryMeasure.MeasureCaption.Contains(Me.AVG_STRING) = False) Then
              LastQueryTableResult.QueryMeasures.Add(MyQueryMeasure)
            End If
          Next
        Catch ex As Exception

        End Try
      Else
        LastQueryTableResult = Me.QueryTableResult

      End If

      Dim MeasureToSort As QueryMeasure = Nothing
      MeasureToSort = Nothing
      ' The measure is looked up on the displayed result at the last recorded mouse row and
      ' column, even when the drill itself uses the rebuilt result.
      MeasureToSort = Me.QueryTableResult.GetFastQueryMeasure(Me.GridQueryControl, Me.mvarMouseRow, Me.mvarMouseCol)

      ' This return sits inside the Try, after the history entry has already been replaced. No
      ' query runs in that case.
      If MeasureToSort Is Nothing Then Return

      ' The member's axis decides which grid line supplies the context members. A row member uses
      ' the mouse row's elements and a column member uses the mouse column's elements. Any other
      ' axis leaves the list empty.
      Dim TableAontext_Axis As TableAxisIndexEnum = GetTableAxisIndex(MyMemberToDrillDown)
      ' The parent level is resolved against the rebuilt or displayed cube, matching the result
      ' that produces the MDX.
      Dim TableAontext_MemberParentLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = LastQueryTableResult.SelectedCube.GetParentLevel(MyMemberToDrillDown)
      Dim drillMemberContext As New TableMember(MyMemberToDrillDown, TableAontext_MemberParentLevel, TableAontext_Axis)

      Dim TargetTableMembersRow As New List(Of ITableMember)

      Select Case TableAontext_Axis
        Case TableAxisIndexEnum.RowAxis
          TargetTableMembersRow = LastQueryTableResult.GetFastDDRowElements(Me.GridQueryControl, Me.mvarMouseRow)
        Case TableAxisIndexEnum.ColumnAxis
          TargetTableMembersRow = LastQueryTableResult.GetFastDDColumnElements(Me.GridQueryControl, Me.mvarMouseCol)
        Case Else

      End Select

      ' The cell passed on is built from the measure and the axis members, not from the clicked
      ' ADOMD Cell.
      MDX = LastQueryTableResult.QueryDrillDown.GetDrillDownMemberBestMDX(drillMemberContext, MemberCount,
                 New TableCell(MeasureToSort, TargetTableMembersRow))

      mvarQueryInternalBase.ShortName = MyMemberToDrillDown.Caption
      mvarQueryInternalBase.ItemUniqueName = MyMemberToDrillDown.UniqueName
      mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0022_DDMEMBER_EX_TOP1 & "(" & MyMemberToDrillDown.Caption & ")"

      ' data za sumu itd.
      If Me.TestingMod_SumAndAverage = True Then
        ' Unlike the other handlers, this does not test for an empty MDX. The only route to this
        ' line assigns MDX from the drill call first.
        If LastQueryTableResult.TableOperationsList.Count > 0 Then
          IQueryTableStyle.SetValue("TableOperationsBaseMDX", MDX)
          Me.TableOperationsBaseMDX = MDX
          MDX = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, LastQueryTableResult, MDX)
        End If
      End If

    Catch ex As Exception
      MDX = ""
      MessageBox.Show(ex.Message)
    End Try

    If MDX <> "" Then
      ExecuteInternalQuery(MDX, False)
    End If

  End Sub


  ''' <summary>
  ''' Worst-N counterpart of OnIsolateMemberBest. The guards, base rebuild and measure filter are
  ''' the same, so changes to one should be repeated in the other.
  ''' </summary>
  Private Sub OnIsolateMemberWorst(ByVal sender As Object, ByVal MyEvent As EventArgs)
    Dim mnu As System.Windows.Forms.ToolStripMenuItem = Nothing
    Dim MemberCount As Integer = 10
    Dim MDX As String = ""

    If sender Is Nothing Then
      Return
    End If
    If Not sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
      Return
    End If

    ' Get the menu
    mnu = CType(sender, System.Windows.Forms.ToolStripMenuItem)
    If mnu Is Nothing Then
      Return
    End If

    ' Verify attached info
    If mnu.Tag Is Nothing Then
      Return
    End If
    If Not mnu.Tag.GetType Is GetType(QueryTableCell) Then
      Return
    End If

    ' Get the selected cell (table space)
    Dim MyTableCell As QueryTableCell = Nothing
    MyTableCell = mnu.Tag

    ' Cek koji je broj odabran u menu
    If (mnu.OwnerItem Is Nothing) Then
      Return
    End If

    If (mnu.OwnerItem.OwnerItem Is Nothing) Then
      Return
    End If

    If mnu.OwnerItem.OwnerItem.Tag Is Nothing Then
      Return
    End If

    ' Passing False only gives the dialog the "worst" caption.
    MemberCount = ReturnMemberCountFromDialog(mnu.Text, False)
    If MemberCount = 0 Then
      Return
    End If

    MDX = ""

    Try
      If Not mvarQueryInternalBase Is Nothing Then
        mvarQueryInternalBase = Nothing
      End If
      mvarQueryInternalBase = New QueryHistory(Me.mvarQueryHistories.Parent, InternalDrillTypeEnum.InstantSearch)

      Dim BaseMdx As String
      Dim LastQueryTableResult As QueryTableResult = Nothing

      If (Me.QueryTableResult.TableOperationsList.Count > 0) AndAlso ( _
        Not String.IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) Then
        '' Get the MDX This is a little complicated. If user has done 
        '' filtering and/or ...
        BaseMdx = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
        LastQueryTableResult = New QueryTableResult( _
                Me.QueryTableResult.SelectedCube, _
                BaseMdx, _
                Me.QueryTableResult.CPRowQueryHierarchies, _
                Me.QueryTableResult.CPColumnQueryHierarchies, _
                False)

        LastQueryTableResult.DisplayMode = Me.QueryTableResult.DisplayMode
        LastQueryTableResult.TableOperationsList = Me.QueryTableResult.TableOperationsList

        ' Copy the measures
        ' samo ako je AVG i SUMA fasle

        Try
          For Each MyQueryMeasure As QueryMeasure In Me.QueryTableResult.QueryMeasures
            If (MyQueryMeasure.MeasureCaption.Contains(Me.SUMA_STRING) = False) AndAlso (MyQueryMeasure.MeasureCaption.Contains(Me.AVG_STRING) = False) Then
              LastQueryTableResult.QueryMeasures.Add(MyQueryMeasure)
            End If
          Next
        Catch ex As Exception

        End Try
      Else
        LastQueryTableResult = Me.QueryTableResult
      End If

      If (mnu.OwnerItem.OwnerItem.Tag.GetType Is GetType(QueryTableParserMember)) Then
        Dim MydrillDownMemeber As QueryTableParserMember

        MydrillDownMemeber = CType(mnu.OwnerItem.OwnerItem.Tag, QueryTableParserMember)
        ' Selects the bottom members through GetDrillDownMemberWorstMDX, with the same arguments
        ' as the best path.
        MDX = LastQueryTableResult.QueryDrillDown.GetDrillDownMemberWorstMDX( _
                                  New TableMember(MydrillDownMemeber), _
                                    MemberCount, _
                                    New TableCell(MyTableCell))

        mvarQueryInternalBase.ShortName = MydrillDownMemeber.Caption
        mvarQueryInternalBase.ItemUniqueName = MydrillDownMemeber.UniqueName
        ' Uses the bottom-N label, so history entries tell worst drills apart from best ones.
        mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0022_DDMEMBER_EX_BOTTOM1 & "(" & MydrillDownMemeber.Caption & ")"

      End If

      If Me.TestingMod_SumAndAverage = True Then
        ' The empty check skips wrapping when the Tag was not a QueryTableParserMember, so no
        ' empty base is stored.
        If LastQueryTableResult.TableOperationsList.Count > 0 AndAlso MDX <> "" Then
          IQueryTableStyle.SetValue("TableOperationsBaseMDX", MDX)
          Me.TableOperationsBaseMDX = MDX
          MDX = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, LastQueryTableResult, MDX)
        End If
      End If

    Catch ex As Exception
      MDX = ""
      MessageBox.Show(ex.Message)
    End Try

    If MDX <> "" Then
      ExecuteInternalQuery(MDX, False)
    End If

  End Sub


#End Region


End Class

End Namespace
