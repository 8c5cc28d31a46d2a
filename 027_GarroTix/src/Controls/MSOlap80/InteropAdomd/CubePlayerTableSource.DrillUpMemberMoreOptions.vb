' Drills several chosen members up at once in the cube table view and runs the rewritten MDX. The
' clicked menu item's Tag carries the candidate members, either parsed table members or ADOMD cell
' members, and each kind runs through its own parallel branch. Both branches show a multi-select
' dialog, turn every listed member into an axis set string, collect those strings per axis, re-add
' the measures set where needed and ask the table result for a new MDX statement. That statement
' then gets the cell properties clause and optional sum and average additions before going to
' LetsExecute, while mvarQueryInternalBase records the drill for history.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

    ''' <summary>
    ''' Exits quietly on a missing sender, on a sender whose runtime type is not exactly
    ''' ToolStripMenuItem (a subclass fails the Is test), or on a menu item with no Tag. Past those
    ''' guards it always ends in LetsExecute, even when nothing was built.
    ''' </summary>
    Protected Overrides Sub DrillUpMemberMoreOptions(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim RowsStrings As GarroTix.Strings.CPStrings
        Dim MdxSentence As String
        ' Holds the set string for one listed member at a time; it is cleared at the start of each
        ' item in the second pass, so a member that yields nothing cannot reuse the previous
        ' member's string.
        Dim EmpListStrdest As String = ""
        MdxSentence = ""
        ' ColumnsStrings and RowsStrings gather one set string per listed member for the columns
        ' and rows axes, in list order, and are later handed to GetInsertDimensionMdx.
        Dim ColumnsStrings As New GarroTix.Strings.CPStrings
        RowsStrings = New GarroTix.Strings.CPStrings
        If sender Is Nothing Then
            Exit Sub
        ElseIf Not sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
            Exit Sub
        End If
        Dim menuitem As ToolStripMenuItem
        menuitem = sender
        If menuitem Is Nothing Then
            Exit Sub
        ElseIf menuitem.Tag Is Nothing Then
            Exit Sub
        Else
            If Not mvarQueryInternalBase Is Nothing Then
                mvarQueryInternalBase = Nothing
            End If
            ' A fresh drill-up-more QueryHistory under the same parent as mvarQueryHistories
            ' replaces any previous one on every call; its names are filled in from the checked
            ' members below.
            mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.idtDrillUpMemberMore)
            Dim curTableResult As QueryTableResult
            ' With sum and average operations active and a base MDX stored, the drill works on a
            ' table rebuilt from that base statement and the current row and column hierarchies,
            ' not on the displayed one. Display mode, the operations list and the measures without
            ' marker captions are carried over, and the totals are added back after the new MDX is
            ' built. With no operations, the displayed QueryTableResult is used as is.
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                Dim basemdxTable As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                curTableResult = New QueryTableResult(QueryTableResult.SelectedCube, basemdxTable, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                curTableResult.DisplayMode = QueryTableResult.DisplayMode
                curTableResult.TableOperationsList = QueryTableResult.TableOperationsList
                For Each qmItem As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                    Try
                        ' Contains is an ordinal, case-sensitive substring test, so any caption
                        ' that merely includes a marker is dropped. A missing caption counts as a
                        ' plain measure, and an exception skips only the current measure.
                        Dim qmCaption As String = If(qmItem.MeasureCaption, "")
                        If Not (qmCaption.Contains(SUMA_STRING) OrElse qmCaption.Contains(AVG_STRING)) Then
                            curTableResult.QueryMeasures.Add(qmItem)
                        End If
                    Catch ex As Exception
                    End Try
                Next
            Else
                curTableResult = Me.QueryTableResult
            End If
            ' filterdrills is fixed at True, so each test reads as "the Tag's exact runtime type
            ' is this type". A Tag of any other type, a subclass included, skips both branches and
            ' leaves MdxSentence empty.
            Dim filterdrills As Boolean = True
            If filterdrills = CBool(menuitem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)) Then
                Dim FItem As QueryTableParserMember
                Dim ItemMembers As QueryTableParserMembers
                ' Parsed table members carry their own axis, hierarchy unique name and level, so
                ' this branch reads them directly.
                ItemMembers = CType(menuitem.Tag, QueryTableParserMembers)
                Dim DmultSel As Dialogs.MSOlap80.InteropAdomd.DialogMultipleDrillSelect
                DmultSel = New Dialogs.MSOlap80.InteropAdomd.DialogMultipleDrillSelect
                ' The list view uses the OLAP image list, every entry shows the same icon index,
                ' and each entry keeps its member in Tag so the checked state can be mapped back
                ' to a member after the dialog closes.
                DmultSel.ListViewControl.SmallImageList = ImageList16Olap
                DmultSel.ImageList16 = Me.ImageList16
                DmultSel.ImageList16Olap = Me.ImageList16Olap
                DmultSel.SetButtonIcons()
                Dim litem As ListViewItem
                For Each FItem In ItemMembers
                    litem = New ListViewItem
                    litem.Text = FItem.Caption
                    litem.ImageIndex = 33
                    litem.Tag = FItem
                    DmultSel.AddItem(litem)
                Next
                ' ShowDialog is modal, so the code below runs only once the user closes the
                ' dialog; DialogOk, not the returned DialogResult, decides whether anything is
                ' built.
                DmultSel.ShowDialog(Me)
                If DmultSel.DialogOk Then
                    ' The first pass only notes which axes hold at least one checked member. An
                    ' axis with no checked member is left out of the rebuild, even though its
                    ' unchecked members still produce strings in the second pass.
                    Dim findcolumns As Boolean = False
                    Dim findRows As Boolean = False
                    ' -- FindObjects in Rows or Columns --
                    For Each litem In DmultSel.ListViewControl.Items
                        If litem.Checked Then
                            FItem = CType(litem.Tag, QueryTableParserMember)
                            ' A member on an axis other than Rows or Columns sets neither flag,
                            ' and in the second pass it yields no string, so it is dropped.
                            Select Case FItem.TableAxisIndex
                                Case QueryContext.TableAxisIndexEnum.Rows
                                    findRows = True
                                Case QueryContext.TableAxisIndexEnum.Columns
                                    findcolumns = True
                            End Select
                        End If
                    Next
                    ' Every listed member yields a set string. A checked member below the top
                    ' level gets a drill-up-more string for its hierarchy, while a checked
                    ' top-level member and every unchecked member just re-extract their
                    ' hierarchy's current set.
                    For Each litem In DmultSel.ListViewControl.Items
                        FItem = Nothing
                        EmpListStrdest = ""
                        If litem.Checked Then
                            FItem = CType(litem.Tag, QueryTableParserMember)
                            ' ShortName and ItemUniqueName gather the checked members as
                            ' comma-separated lists in list order. VB treats a Nothing string as
                            ' equal to "", so the first member is assigned whether the fresh
                            ' history starts with Nothing or empty text.
                            If mvarQueryInternalBase.ShortName = "" Then
                                mvarQueryInternalBase.ShortName = FItem.Caption
                            Else
                                mvarQueryInternalBase.ShortName &= "," & FItem.Caption
                            End If
                            If mvarQueryInternalBase.ItemUniqueName = "" Then
                                mvarQueryInternalBase.ItemUniqueName = FItem.UniqueName
                            Else
                                mvarQueryInternalBase.ItemUniqueName &= "," & FItem.UniqueName
                            End If
                            ' Rewritten on each checked member, so the last write, holding the
                            ' full list, wins. Example: checking 2019 and then Q1 gives ShortName
                            ' "2019,Q1" and FriendlyName "DU Member more ( 2019,Q1 )".
                            mvarQueryInternalBase.FriendlyName = "DU Member more ( " & mvarQueryInternalBase.ShortName & " )"
                            Select Case FItem.TableAxisIndex
                                Case QueryContext.TableAxisIndexEnum.Rows
                                    ' Depth 0 is the top level of the hierarchy; only deeper
                                    ' members get the drill-up string.
                                    If FItem.Level.Depth > 0 Then
                                        EmpListStrdest = curTableResult.QueryAxisObjects(QueryContext.TableAxisIndexEnum.Rows).GetDrillUpMemberString(FItem.HierarchyUniqueName, FItem.UniqueName, QueryContext.TableLevelEnum.tblpDrillUpMemberMore)
                                    Else
                                        EmpListStrdest = curTableResult.QueryAxisObjects(QueryContext.TableAxisIndexEnum.Rows).GetExtractString(FItem.HierarchyUniqueName)
                                    End If
                                Case QueryContext.TableAxisIndexEnum.Columns
                                    If FItem.Level.Depth > 0 Then
                                        EmpListStrdest = curTableResult.QueryAxisObjects(QueryContext.TableAxisIndexEnum.Columns).GetDrillUpMemberString(FItem.HierarchyUniqueName, FItem.UniqueName, QueryContext.TableLevelEnum.tblpDrillUpMemberMore)
                                    Else
                                        EmpListStrdest = curTableResult.QueryAxisObjects(QueryContext.TableAxisIndexEnum.Columns).GetExtractString(FItem.HierarchyUniqueName)
                                    End If
                            End Select
                        Else
                            FItem = CType(litem.Tag, QueryTableParserMember)
                            Select Case FItem.TableAxisIndex
                                Case QueryContext.TableAxisIndexEnum.Rows
                                    EmpListStrdest = curTableResult.QueryAxisObjects(QueryContext.TableAxisIndexEnum.Rows).GetExtractString(FItem.HierarchyUniqueName)
                                Case QueryContext.TableAxisIndexEnum.Columns
                                    EmpListStrdest = curTableResult.QueryAxisObjects(QueryContext.TableAxisIndexEnum.Columns).GetExtractString(FItem.HierarchyUniqueName)
                            End Select
                        End If
                        ' A string is kept only if it is non-empty and its member's axis had a
                        ' checked member. Example: a checked Time member on rows, an unchecked
                        ' Product member on rows and an unchecked Customer member on columns give
                        ' RowsStrings = [Time drill-up, Product extract] and an empty
                        ' ColumnsStrings, so only rows are rewritten.
                        If EmpListStrdest <> "" Then
                            If findcolumns Then
                                If FItem.TableAxisIndex = QueryContext.TableAxisIndexEnum.Columns Then
                                    ColumnsStrings.Add(EmpListStrdest)
                                End If
                            End If
                            If findRows Then
                                If FItem.TableAxisIndex = QueryContext.TableAxisIndexEnum.Rows Then
                                    RowsStrings.Add(EmpListStrdest)
                                End If
                            End If
                        End If
                    Next
                    ' -- Verify if Measures is another axis position --
                    If ColumnsStrings.Count > 0 AndAlso RowsStrings.Count > 0 Then
                        ' With both axes rebuilt, the measures set is re-extracted and appended
                        ' last to whichever axis holds it, because the strings above cover only
                        ' the listed members. MeasureNotSpecified skips this, only the cube's
                        ' first measure dimension is used, and nothing is added when the cube has
                        ' none.
                        If Not curTableResult.MeasureNotSpecified Then
                            Select Case curTableResult.MeasuresAxisPosition
                                Case QueryContext.TableAxisIndexEnum.Columns
                                    If Not mvarCurrentCube.MeasureDimensions Is Nothing Then
                                        If mvarCurrentCube.MeasureDimensions.Count > 0 Then
                                            ColumnsStrings.Add(curTableResult.QueryAxisObjects(QueryContext.TableAxisIndexEnum.Columns).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                                        End If
                                    End If
                                Case QueryContext.TableAxisIndexEnum.Rows
                                    If Not mvarCurrentCube.MeasureDimensions Is Nothing Then
                                        If mvarCurrentCube.MeasureDimensions.Count > 0 Then
                                            RowsStrings.Add(curTableResult.QueryAxisObjects(QueryContext.TableAxisIndexEnum.Rows).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                                        End If
                                    End If
                            End Select
                        End If
                        ' Both lists go in together; the one-list calls below also name the axis
                        ' their list belongs to.
                        MdxSentence = curTableResult.GetInsertDimensionMdx(ColumnsStrings, RowsStrings)
                    ElseIf ColumnsStrings.Count > 0 Then
                        ' -- Verify if Measures is another axis position --
                        If Not curTableResult.MeasureNotSpecified Then
                            ' With only columns rebuilt, measures are appended only if they sit on
                            ' columns; measures on rows get no string, since no rows list is
                            ' passed.
                            Select Case curTableResult.MeasuresAxisPosition
                                Case QueryContext.TableAxisIndexEnum.Columns
                                    If Not mvarCurrentCube.MeasureDimensions Is Nothing Then
                                        If mvarCurrentCube.MeasureDimensions.Count > 0 Then
                                            ColumnsStrings.Add(curTableResult.QueryAxisObjects(QueryContext.TableAxisIndexEnum.Columns).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                                        End If
                                    End If
                            End Select
                        End If
                        MdxSentence = curTableResult.GetInsertDimensionMdx(ColumnsStrings, QueryContext.TableAxisIndexEnum.Columns)
                    ElseIf RowsStrings.Count > 0 Then
                        ' -- Verify if Measures is another axis position --
                        If Not curTableResult.MeasureNotSpecified Then
                            ' Mirror of the columns-only case: measures are appended only when
                            ' they sit on rows.
                            Select Case curTableResult.MeasuresAxisPosition
                                Case QueryContext.TableAxisIndexEnum.Rows
                                    If Not mvarCurrentCube.MeasureDimensions Is Nothing Then
                                        If mvarCurrentCube.MeasureDimensions.Count > 0 Then
                                            RowsStrings.Add(curTableResult.QueryAxisObjects(QueryContext.TableAxisIndexEnum.Rows).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                                        End If
                                    End If
                            End Select
                        End If
                        MdxSentence = curTableResult.GetInsertDimensionMdx(RowsStrings, QueryContext.TableAxisIndexEnum.Rows)
                    End If
                End If
                ' The dialog is closed and disposed whether or not the user confirmed, so each
                ' command opens a new one.
                DmultSel.Close()
                DmultSel.Dispose()
                DmultSel = Nothing
            ElseIf filterdrills = CBool(menuitem.Tag.GetType Is GetType(QueryAdomdCellMembers)) Then
                Dim FItem As Member
                Dim ItemMembers As QueryAdomdCellMembers
                ItemMembers = CType(menuitem.Tag, QueryAdomdCellMembers)
                Dim DmultSel As Dialogs.MSOlap80.InteropAdomd.DialogMultipleDrillSelect
                DmultSel = New Dialogs.MSOlap80.InteropAdomd.DialogMultipleDrillSelect
                DmultSel.ListViewControl.SmallImageList = ImageList16Olap
                DmultSel.ImageList16 = Me.ImageList16
                DmultSel.ImageList16Olap = Me.ImageList16Olap
                DmultSel.SetButtonIcons()
                Dim litem As ListViewItem
                For Each FItem In ItemMembers
                    litem = New ListViewItem
                    litem.Text = FItem.Caption
                    litem.ImageIndex = 33
                    litem.Tag = FItem
                    DmultSel.AddItem(litem)
                Next
                DmultSel.ShowDialog(Me)
                If DmultSel.DialogOk Then
                    Dim findcolumns As Boolean = False
                    Dim findRows As Boolean = False
                    ' -- FindObjects in Rows or Columns --
                    For Each litem In DmultSel.ListViewControl.Items
                        If litem.Checked Then
                            FItem = CType(litem.Tag, Member)
                            ' GetTableAxisIndex is called again at each later use instead of being
                            ' cached, so it must return the same axis for a member every time, or
                            ' flags and string routing would disagree.
                            Select Case GetTableAxisIndex(FItem)
                                Case QueryContext.TableAxisIndexEnum.Rows
                                    findRows = True
                                Case QueryContext.TableAxisIndexEnum.Columns
                                    findcolumns = True
                            End Select
                        End If
                    Next
                    For Each litem In DmultSel.ListViewControl.Items
                        FItem = Nothing
                        EmpListStrdest = ""
                        If litem.Checked Then
                            FItem = CType(litem.Tag, Member)
                            If mvarQueryInternalBase.ShortName = "" Then
                                mvarQueryInternalBase.ShortName = FItem.Caption
                            Else
                                mvarQueryInternalBase.ShortName &= "," & FItem.Caption
                            End If
                            If mvarQueryInternalBase.ItemUniqueName = "" Then
                                mvarQueryInternalBase.ItemUniqueName = FItem.UniqueName
                            Else
                                mvarQueryInternalBase.ItemUniqueName &= "," & FItem.UniqueName
                            End If
                            mvarQueryInternalBase.FriendlyName = "DU Member more ( " & mvarQueryInternalBase.ShortName & " )"
                            ' Checked members below the top level get a drill-up-more string for
                            ' their parent hierarchy, while top-level ones re-extract that
                            ' hierarchy's current set.
                            Select Case GetTableAxisIndex(FItem)
                                Case QueryContext.TableAxisIndexEnum.Rows
                                    If FItem.LevelDepth > 0 Then
                                        EmpListStrdest = curTableResult.QueryAxisObjects(QueryContext.TableAxisIndexEnum.Rows).GetDrillUpMemberString(Me.mvarCurrentCube.GetParentHeirarchyUniqueName(FItem), FItem.UniqueName, QueryContext.TableLevelEnum.tblpDrillUpMemberMore)
                                    Else
                                        EmpListStrdest = curTableResult.QueryAxisObjects(QueryContext.TableAxisIndexEnum.Rows).GetExtractString(Me.mvarCurrentCube.GetParentHeirarchyUniqueName(FItem))
                                    End If
                                Case QueryContext.TableAxisIndexEnum.Columns
                                    If FItem.LevelDepth > 0 Then
                                        EmpListStrdest = curTableResult.QueryAxisObjects(QueryContext.TableAxisIndexEnum.Columns).GetDrillUpMemberString(Me.mvarCurrentCube.GetParentHeirarchyUniqueName(FItem), FItem.UniqueName, QueryContext.TableLevelEnum.tblpDrillUpMemberMore)
                                    Else
                                        EmpListStrdest = curTableResult.QueryAxisObjects(QueryContext.TableAxisIndexEnum.Columns).GetExtractString(Me.mvarCurrentCube.GetParentHeirarchyUniqueName(FItem))
                                    End If
                            End Select
                        Else
                            ' Unchecked members keep their hierarchy as it stands, so an axis with
                            ' any checked member is rebuilt in full.
                            FItem = CType(litem.Tag, Member)
                            Select Case GetTableAxisIndex(FItem)
                                Case QueryContext.TableAxisIndexEnum.Rows
                                    EmpListStrdest = curTableResult.QueryAxisObjects(QueryContext.TableAxisIndexEnum.Rows).GetExtractString(Me.mvarCurrentCube.GetParentHeirarchyUniqueName(FItem))
                                Case QueryContext.TableAxisIndexEnum.Columns
                                    EmpListStrdest = curTableResult.QueryAxisObjects(QueryContext.TableAxisIndexEnum.Columns).GetExtractString(Me.mvarCurrentCube.GetParentHeirarchyUniqueName(FItem))
                            End Select
                        End If
                        ' Same rule as the parsed-member branch: a string counts only when it is
                        ' non-empty and its axis had a checked member.
                        If EmpListStrdest <> "" Then
                            If findcolumns Then
                                If GetTableAxisIndex(FItem) = QueryContext.TableAxisIndexEnum.Columns Then
                                    ColumnsStrings.Add(EmpListStrdest)
                                End If
                            End If
                            If findRows Then
                                If GetTableAxisIndex(FItem) = QueryContext.TableAxisIndexEnum.Rows Then
                                    RowsStrings.Add(EmpListStrdest)
                                End If
                            End If
                        End If
                    Next
                    ' -- Verify if Measures is another axis position --
                    If ColumnsStrings.Count > 0 AndAlso RowsStrings.Count > 0 Then
                        ' Measures are re-added to the axis that holds them, using the cube's
                        ' first measure dimension when one exists.
                        If Not curTableResult.MeasureNotSpecified Then
                            Select Case curTableResult.MeasuresAxisPosition
                                Case QueryContext.TableAxisIndexEnum.Columns
                                    If Not mvarCurrentCube.MeasureDimensions Is Nothing Then
                                        If mvarCurrentCube.MeasureDimensions.Count > 0 Then
                                            ColumnsStrings.Add(curTableResult.QueryAxisObjects(QueryContext.TableAxisIndexEnum.Columns).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                                        End If
                                    End If
                                Case QueryContext.TableAxisIndexEnum.Rows
                                    If Not mvarCurrentCube.MeasureDimensions Is Nothing Then
                                        If mvarCurrentCube.MeasureDimensions.Count > 0 Then
                                            RowsStrings.Add(curTableResult.QueryAxisObjects(QueryContext.TableAxisIndexEnum.Rows).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                                        End If
                                    End If
                            End Select
                        End If
                        ' Both axes changed, so both lists go in; the calls below pass a single
                        ' list with its axis.
                        MdxSentence = curTableResult.GetInsertDimensionMdx(ColumnsStrings, RowsStrings)
                    ElseIf ColumnsStrings.Count > 0 Then
                        ' -- Verify if Measures is another axis position --
                        If Not curTableResult.MeasureNotSpecified Then
                            Select Case curTableResult.MeasuresAxisPosition
                                Case QueryContext.TableAxisIndexEnum.Columns
                                    If Not mvarCurrentCube.MeasureDimensions Is Nothing Then
                                        If mvarCurrentCube.MeasureDimensions.Count > 0 Then
                                            ColumnsStrings.Add(curTableResult.QueryAxisObjects(QueryContext.TableAxisIndexEnum.Columns).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                                        End If
                                    End If
                            End Select
                        End If
                        MdxSentence = curTableResult.GetInsertDimensionMdx(ColumnsStrings, QueryContext.TableAxisIndexEnum.Columns)
                    ElseIf RowsStrings.Count > 0 Then
                        ' -- Verify if Measures is another axis position --
                        If Not curTableResult.MeasureNotSpecified Then
                            Select Case curTableResult.MeasuresAxisPosition
                                Case QueryContext.TableAxisIndexEnum.Rows
                                    If Not mvarCurrentCube.MeasureDimensions Is Nothing Then
                                        If mvarCurrentCube.MeasureDimensions.Count > 0 Then
                                            RowsStrings.Add(curTableResult.QueryAxisObjects(QueryContext.TableAxisIndexEnum.Rows).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                                        End If
                                    End If
                            End Select
                        End If
                        MdxSentence = curTableResult.GetInsertDimensionMdx(RowsStrings, QueryContext.TableAxisIndexEnum.Rows)
                    End If
                End If
                ' Disposed on both OK and cancel, like the dialog in the parsed-member branch.
                DmultSel.Close()
                DmultSel.Dispose()
                DmultSel = Nothing
            End If
            ' The clause is appended only to a non-empty statement and only when the table result
            ' has one, separated by a blank line. Example: the clause "VALUE, FORMATTED_VALUE"
            ' ends the statement with "CELL PROPERTIES" on one line and "VALUE, FORMATTED_VALUE"
            ' on the next.
            If Not String.IsNullOrEmpty(MdxSentence) Then
                If Not curTableResult.CellPropertiesClause = "" Then
                    MdxSentence &= vbNewLine & vbNewLine & "CELL PROPERTIES" & vbNewLine & curTableResult.CellPropertiesClause
                End If
            End If
            ' Sum and average rows and columns are added only while TestingMod_SumAndAverage is
            ' set, operations exist on the table result and a statement was built.
            If TestingMod_SumAndAverage Then
                If curTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(MdxSentence) Then
                    ' The plain statement is saved as the new base, both in the style store and in
                    ' TableOperationsBaseMDX, before the totals are added, so the next drill
                    ' rebuilds from the statement without them.
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", MdxSentence)
                    TableOperationsBaseMDX = MdxSentence
                    MdxSentence = AdditionalRowsAndColumnsCalculation(sender, e, curTableResult, MdxSentence)
                End If
            End If
            ' Runs whatever was built. After a cancelled dialog, with no member checked, or with a
            ' Tag of another type, MdxSentence is still empty when it is passed.
            LetsExecute(MdxSentence)
        End If
    End Sub

End Class
End Namespace
