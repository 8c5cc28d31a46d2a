' Handles grid context-menu actions for a cube table: removing the row-number column, adding or
' removing members of one hierarchy, and organizing members or their colors through dialogs. The
' member actions read the current query from QueryTableResult and the cube from mvarCurrentCube,
' show a dialog, and take the MDX it returns. They rebuild the query where needed, set
' mvarQueryInternalBase to a QueryHistory entry, and run the result through ExecuteInternalQuery.
' Settings such as "DoIHaveRowNumbers" and "TableOperationsBaseMDX" are kept in IQueryTableStyle
' so other code can read them back. Grid edits run between BeginUpdate and EndUpdate, and mini
' graphs are redrawn afterwards.
Option Strict On
Option Explicit On
Imports System
Imports System.Collections
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports System.AppDomain
Imports System.Security.Permissions

Imports C1.Win.C1Chart
Imports C1.Win.C1Preview

Imports System.ComponentModel.ToolboxItemAttribute
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Strings

Imports Microsoft.AnalysisServices

Imports GarroTix.Dialogs.MSOlap80.InteropAdomd


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
	Inherits CubePlayerBaseSource
	Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

    ''' <summary>
    ''' Removes the row-number column from the grid. A non-null sender means a menu click, which
    ''' always clears the row-number flag. A null sender means a call from code, which clears the
    ''' flag only in CelDocument mode. Either way the grid column is then searched for and removed.
    ''' </summary>
    Public Sub OnMenu_RowNumbersRemove(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim CheckFormat, CheckFormatInfoDisplay As Boolean
        Dim iColumn As Integer = 0
        CheckFormatInfoDisplay = False
        CheckFormat = False
        ' Returns before BeginUpdate, so an early exit never leaves the grid with updates
        ' suspended.
        If QueryTableResult Is Nothing Then
            Exit Sub
        End If

        ' Stop updating the grid screen
        GridQueryControl.BeginUpdate()

        If Not sender Is Nothing Then
            QueryTableResult.DoIHaveRowNumbers = False
            Me.IQueryTableStyle.SetValue("DoIHaveRowNumbers", QueryTableResult.DoIHaveRowNumbers)
        Else
            If ResultsMode = GridResultsModeEnum.CelDocument Then
                If Not QueryTableResult Is Nothing Then
                    QueryTableResult.DoIHaveRowNumbers = False
                    Me.IQueryTableStyle.SetValue("DoIHaveRowNumbers", QueryTableResult.DoIHaveRowNumbers)
                End If
            End If
        End If

        ' Scans the last fixed header row for the column whose user data is the string "RWNH". The
        ' bound is inclusive, so with FixedColumnCount = 2 the columns checked are 0, 1 and 2.
        For j As Integer = 0 To QueryTableResult.FixedColumnCount Step 1
            If GridQueryControl.GetUserData(QueryTableResult.FixedRowCount - 1, j) IsNot Nothing Then
                ' User data can be any object, so it is type-checked before CStr to avoid a
                ' conversion error on non-string data.
                If GridQueryControl.GetUserData(QueryTableResult.FixedRowCount - 1, j).GetType Is GetType(String) Then
                    If CStr(GridQueryControl.GetUserData(QueryTableResult.FixedRowCount - 1, j)) = "RWNH" Then
                        ' Only the first matching column is removed, and FixedColumnCount drops by
                        ' one to match. The loop exits at once because later column indexes have
                        ' shifted.
                        Me.GridQueryControl.Cols.Remove(j)
                        QueryTableResult.FixedColumnCount = QueryTableResult.FixedColumnCount - 1
                        Exit For
                    End If
                End If
            End If
        Next

        ' Change fixed columns count in grid 
        Me.GridQueryControl.Cols.[Fixed] = GridColumnNumberCorrection

        ' Resume updating the grid screen
        GridQueryControl.EndUpdate()

        ' Ok so now work out if there are any minigraphs to resize, then also do them
        CheckAndRedrawMiniGraphs()
    End Sub
    ''' <summary>
    ''' Does nothing unless the mini graph is active. Otherwise it collects the Display
    ''' configuration of every measure that has one and reapplies them through SetMiniGraph.
    ''' </summary>
    Private Sub CheckAndRedrawMiniGraphs()
        If Me.varMiniGraph.Active = True Then
            Dim mgis As New List(Of GarroTix.MiniGraph.IMiniGraphConfiguration)
            For Each qm As QueryMeasure In Me.QueryTableResult.QueryMeasures
                If Not qm.Display Is Nothing Then
                    mgis.Add(qm.Display)
                End If
            Next
            Dim mgcol As Integer
            ' The frozen column count is saved before SetMiniGraph and restored after it, so it
            ' ends up the same as it was before the call.
            mgcol = Me.GridQueryControl.Cols.Frozen
            Me.SetMiniGraph(mgis, False)
            Me.GridQueryControl.Cols.Frozen = mgcol
        End If
    End Sub
    ''' <summary>
    ''' Uses the same scan as OnMenu_RowNumbersRemove to return the index of the column marked
    ''' "RWNH", or -1 when none is found. For example, a marker in column 0 returns 0.
    ''' </summary>
    Public Function Find_RowNumbersColumns() As Integer
        Dim Disp As Integer = -1

        For iColumn As Integer = 0 To QueryTableResult.FixedColumnCount
            If GridQueryControl.GetUserData(QueryTableResult.FixedRowCount - 1, iColumn) IsNot Nothing Then
                If GridQueryControl.GetUserData(QueryTableResult.FixedRowCount - 1, iColumn).GetType Is GetType(String) Then
                    If CStr(GridQueryControl.GetUserData(QueryTableResult.FixedRowCount - 1, iColumn)) = "RWNH" Then
                        Return iColumn
                    End If
                End If
            End If
        Next

        Return Disp
    End Function
    ''' <summary>
    ''' Adds or removes members of one hierarchy on a grid axis. The clicked menu item's Tag
    ''' supplies the member, which is either a parser member from a grid cell or an AdomdClient
    ''' Member. That member fixes the hierarchy and the axis. The dialog returns a member set
    ''' expression, which is inserted into the query for that axis, and the new MDX is executed.
    ''' </summary>
    Public Overrides Sub OnMenuOrganizeMembers(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim MyDialog As DialogOrganizeDimensionMembers
        Dim hierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
        Dim hierarchyUniqueName As String = ""
        Dim strFieldMembersExpression As String
        Dim mdxFilter As String = ""
        Dim MyMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim MyMemberSet As QueryAdomdCellMembers
        Dim MyMdxTableCellMember As QueryTableParserMember
        Dim MyMdxTableCellMemebers As QueryTableParserMembers
        Dim MyMenuItem As ToolStripMenuItem
        Dim TempMdxFilter As String
        Dim withMemberExpression As String = ""

        Dim MyMdxString As String

        Dim Query As QueryTableResult
        Dim MyQueryMeasure As QueryMeasure
        Dim MyException As Exception
        Dim CPStringMyRows As CPStrings
        Dim CPStringMyCols As CPStrings
        Dim MemberCaption As CPStrings
        Dim MemberUniqueName As CPStrings

        If QueryTableResult Is Nothing Then
            Exit Sub
        End If
        If QueryTableResult.CellSet Is Nothing Then
            Exit Sub
        End If
        If mvarCurrentCube Is Nothing Then
            Exit Sub
        End If

        If sender Is Nothing Then
            Exit Sub
        End If
        ' The check is an exact type match, so a class derived from ToolStripMenuItem is rejected
        ' here.
        If sender.GetType IsNot GetType(ToolStripMenuItem) Then
            Exit Sub
        End If
        MyMenuItem = CType(sender, ToolStripMenuItem)

        If MyMenuItem Is Nothing Then
            Exit Sub
        End If
        If MyMenuItem.Tag Is Nothing Then
            Exit Sub
        End If

        MyMdxTableCellMemebers = Nothing
        MyMemberSet = Nothing
        MyMdxTableCellMember = Nothing
        MyMember = Nothing

        ' Select Case True runs the first branch whose test holds. A Tag of any other type leaves
        ' hierarchyUniqueName empty, and the method exits at the next check.
        Select Case True
            Case MyMenuItem.Tag.GetType Is GetType(QueryTableParserMember)

                MyMdxTableCellMember = CType(MyMenuItem.Tag, QueryTableParserMember)
                hierarchyUniqueName = MyMdxTableCellMember.HierarchyUniqueName
                MyMdxTableCellMemebers = QueryTableResult.GetDimensionMembers(MyMdxTableCellMember, True)

            Case MyMenuItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)

                MyMember = CType(MyMenuItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                hierarchyUniqueName = mvarCurrentCube.GetParentHeirarchyUniqueName(MyMember)
                ' For an AdomdClient member, the axis comes from GetTableAxisIndex, and the
                ' members shown are read from that axis of the result.
                MyMemberSet = QueryTableResult.GetDimensionMembers(MyMember, GetTableAxisIndex(MyMember))

        End Select

        If hierarchyUniqueName = "" Then
            Exit Sub
        End If

        hierarchy = mvarCurrentCube.HeirarchyFromUniqueName(hierarchyUniqueName)
        If hierarchy Is Nothing Then
            Exit Sub
        End If

        MyDialog = New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogOrganizeDimensionMembers(hierarchy)
        MyDialog.ImageList16 = ImageList16
        MyDialog.ImageList16Olap = ImageList16Olap
        MyDialog.SetButtonIcons()

        ' At most one of the two collections is set by the branch above, and the dialog receives
        ' whichever one it is.
        Select Case True
            Case Not MyMdxTableCellMemebers Is Nothing
                MyDialog.Members = MyMdxTableCellMemebers
            Case Not MyMemberSet Is Nothing
                MyDialog.Members = MyMemberSet
        End Select

        MyDialog.WithMemberExpression = QueryTableResult.WithClause
        MyDialog.ShowDialog(Me)
        If MyDialog.DialogOk = True Then
            strFieldMembersExpression = MyDialog.MdxCommand
            withMemberExpression = MyDialog.WithMemberExpression
        End If

        ' The dialog is closed and disposed whether or not the user confirmed. Only the strings
        ' copied out above are used afterwards.
        MyDialog.Close()
        MyDialog.Dispose()
        MyDialog = Nothing


        MyMdxString = ""
        mdxFilter = ""

        If strFieldMembersExpression <> "" Then

            ' When table operations exist and a base MDX was stored, a fresh QueryTableResult is
            ' built from that stored MDX rather than from the current query. It shares the current
            ' cube, axis hierarchies, display mode and operations list.
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso _
               Not String.IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                Dim OriginalQuery As String = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                Query = New QueryTableResult(QueryTableResult.SelectedCube, OriginalQuery, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)

                Query.DisplayMode = QueryTableResult.DisplayMode
                Query.TableOperationsList = QueryTableResult.TableOperationsList

                Try
                    For Each queryMeasureTemp As QueryMeasure In QueryTableResult.QueryMeasures
                        ' Measures whose caption contains SUMA_STRING or AVG_STRING are not copied
                        ' into the rebuilt query. Any exception during the copy is swallowed, so
                        ' the measure list may stay partial.
                        If Not (queryMeasureTemp.MeasureCaption.Contains(SUMA_STRING) OrElse queryMeasureTemp.MeasureCaption.Contains(AVG_STRING)) Then
                            Query.QueryMeasures.Add(queryMeasureTemp)
                        End If
                    Next
                Catch ex As Exception

                End Try
            Else
                Query = Me.QueryTableResult
            End If

            ' The WITH clause passed on is the base query's own, and it replaces the value read
            ' from the dialog.
            withMemberExpression = Query.WithClause

            ' Takes the axis from the clicked member, collects the other dimensions already on
            ' that axis, and has GetInsertDimensionMdx place the dialog's expression for this
            ' hierarchy among them.
            If Not MyMdxTableCellMember Is Nothing Then
                Select Case MyMdxTableCellMember.TableAxisIndex
                    Case TableAxisIndexEnum.AxisColumns
                        CPStringMyCols = New CPStrings
                        Query.ExtractColumnDimensions(CPStringMyCols, True)
                        MyMdxString = Query.GetInsertDimensionMdx(MyMdxTableCellMember.Level.Heirarchy, CPStringMyCols, strFieldMembersExpression, withMemberExpression, TableAxisIndexEnum.AxisColumns, True, True)
                    Case TableAxisIndexEnum.AxisRows
                        CPStringMyRows = New CPStrings
                        Query.ExtractRowDimensions(CPStringMyRows, True)
                        MyMdxString = Query.GetInsertDimensionMdx(MyMdxTableCellMember.Level.Heirarchy, CPStringMyRows, strFieldMembersExpression, withMemberExpression, TableAxisIndexEnum.AxisRows, True, True)
                End Select
            Else
                If Not MyMember Is Nothing Then
                    Select Case Me.GetTableAxisIndex(MyMember)
                        Case TableAxisIndexEnum.AxisColumns
                            CPStringMyCols = New CPStrings
                            Query.ExtractColumnDimensions(CPStringMyCols, True)
                            MyMdxString = Query.GetInsertDimensionMdx(mvarCurrentCube.GetParentHeirarchy(MyMember), _
                                                                      CPStringMyCols, strFieldMembersExpression, withMemberExpression, TableAxisIndexEnum.AxisColumns, True, True)
                        Case TableAxisIndexEnum.AxisRows
                            CPStringMyRows = New CPStrings
                            Query.ExtractRowDimensions(CPStringMyRows, True)
                            MyMdxString = Query.GetInsertDimensionMdx(mvarCurrentCube.GetParentHeirarchy(MyMember), _
                                                                      CPStringMyRows, strFieldMembersExpression, withMemberExpression, TableAxisIndexEnum.AxisRows, True, True)
                    End Select
                End If
            End If

            ' The command is optimized first, and CELL PROPERTIES is appended afterwards, so the
            ' optimizer never sees that clause.
            MyMdxString = CommonRoutines.OptimizeMdxCommand(MyMdxString)

            If Not Query.CellPropertiesClause = "" Then
                MyMdxString = MyMdxString & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & Query.CellPropertiesClause
            End If

            ' Names are set on the history entry only when the hierarchy's unique name differs
            ' from its dimension's. For a dimension named Time with a hierarchy named Fiscal,
            ' ShortName becomes "Time.Fiscal".
            mvarQueryInternalBase = New QueryHistory(Me.mvarQueryHistories.Parent, InternalDrillTypeEnum.AddRemoveMember)
            If Not hierarchy.Dimension.UniqueName = hierarchy.UniqueName Then
                mvarQueryInternalBase.ShortName = hierarchy.Dimension.Name & "." & hierarchy.Name
                mvarQueryInternalBase.ItemUniqueName = hierarchy.Dimension.UniqueName & "." & hierarchy.UniqueName
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0008_ADD_REMOVE_MEMBER & "(" & mvarQueryInternalBase.ShortName & ")"
            End If

            ' With table operations present, the new MDX is stored as the operations base, both in
            ' the style settings and in the property. AdditionalRowsAndColumnsCalculation then
            ' returns the MDX that is actually run.
            If TestingMod_SumAndAverage = True Then
                If Query.TableOperationsList.Count > 0 Then
                    'Check if Original Query was modified in order to add/remove members 
                    'in this case the new query cant use Existing Table Operations List (Messed up totals if do not use Original Query)
                    'So, method look for original query and update the Table Operations List with that original query, if existing

                    Me.IQueryTableStyle.SetValue("TableOperationsBaseMDX", MyMdxString)
                    Me.TableOperationsBaseMDX = MyMdxString

                    MyMdxString = AdditionalRowsAndColumnsCalculation(sender, e, Query, MyMdxString)
                End If
            End If

            ' An empty command means the dialog was cancelled or no axis matched, so no query is
            ' run.
            If Not MyMdxString = "" Then
                Me.ExecuteInternalQuery(MyMdxString, False)
            End If

        End If

    End Sub
    ''' <summary>
    ''' Warns that the current edition's license restricts this feature.
    ''' </summary>
    Private Sub MessageEditionRestriction()

        MessageBox.Show(My.Resources.CubePlayerLocalization.Z0024_LICENSE_RESTRICTION_1 & vbCrLf & vbCrLf & My.Resources.CubePlayerLocalization.Z0024_LICENSE_RESTRICTION, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)

    End Sub
    ''' <summary>
    ''' Warns that the report is protected against this change.
    ''' </summary>
    Private Sub MessageProtectionRestriction()

        MessageBox.Show(My.Resources.CubePlayerLocalization.Z0023_REPORT_PROTECTED & vbCrLf & vbCrLf & My.Resources.CubePlayerLocalization.Z0023_REPORT_PROTECTED_1, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)

    End Sub
    ''' <summary>
    ''' Opens the dialog for organizing members across all dimensions and runs the MDX it returns.
    ''' The action is blocked when bOrganizeMembers_QTR is False. In that case the DE and SE
    ''' editions get the edition warning and every other edition gets the protection warning.
    ''' </summary>
    Public Sub OnOrganizeMembers(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MyDialog As DialogOrganizeAllDimensionMembers
        Dim strMdx As String

        If QueryTableResult.bOrganizeMembers_QTR = False Then
            If CPEdition1 = "DE" Or CPEdition1 = "SE" Then
                Call MessageEditionRestriction()
            Else
                Call MessageProtectionRestriction()
            End If

            Exit Sub
        End If


        strMdx = ""

        If QueryTableResult Is Nothing Then
            Exit Sub
        End If
        If mvarCurrentCube Is Nothing Then
            Exit Sub
        End If
        If QueryTableResult.CellSet Is Nothing Then
            Exit Sub
        End If

        ' The history entry is set before the dialog opens, so it is replaced even when the user
        ' cancels.
        mvarQueryInternalBase = New QueryHistory(Me.mvarQueryHistories.Parent, InternalDrillTypeEnum.OrganizeMembers)
        mvarQueryInternalBase.ShortName = "Organize Members"
        mvarQueryInternalBase.ItemUniqueName = "Organize Members"
        mvarQueryInternalBase.FriendlyName = "Organize Members"

        MyDialog = New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogOrganizeAllDimensionMembers(QueryTableResult)
        MyDialog.ImageList16 = ImageList16
        MyDialog.ImageList16Olap = ImageList16Olap
        MyDialog.SetButtonIcons()

        ' Shows the wait cursor on the top-level form only while the dialog loads its state,
        ' because IntialiseControlState runs before the dialog is shown.
        If Not Me.TopLevelControl Is Nothing Then
            Me.TopLevelControl.Cursor = Cursors.WaitCursor
        End If
        MyDialog.IntialiseControlState()
        If Not Me.TopLevelControl Is Nothing Then
            Me.TopLevelControl.Cursor = Cursors.Default
        End If

        ' This dialog is owned by the parent form, while the other dialogs in this class are owned
        ' by the control itself.
        MyDialog.ShowDialog(Me.ParentForm)
        If MyDialog.DialogOk = True Then
            strMdx = MyDialog.MdxCommand
        End If

        MyDialog.Close()
        MyDialog.Dispose()
        MyDialog = Nothing

        If Not strMdx = "" Then
            Me.ExecuteInternalQuery(strMdx, False)
        End If

    End Sub

    ''' <summary>
    ''' Opens the member-colors dialog for the current result. On OK it copies the dialog's row and
    ''' column array lists into this control's RowArrayListSet and ColArrayListSet.
    ''' </summary>
    Public Sub OnOrganizeMembersColors(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim resultX As ArrayList
        Dim MyDialog As DialogOrganizeAllDimensionMembersColors
        Dim strMdx As String
        Dim resultY As ArrayList

        strMdx = ""

        If QueryTableResult Is Nothing Then
            Exit Sub
        End If
        If mvarCurrentCube Is Nothing Then
            Exit Sub
        End If
        If QueryTableResult.CellSet Is Nothing Then
            Exit Sub
        End If


        MyDialog = New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogOrganizeAllDimensionMembersColors(QueryTableResult, False)
        MyDialog.ImageList16 = Me.ImageList16
        MyDialog.ImageList16Olap = Me.ImageList16Olap
        MyDialog.SetButtonIcons()

        If Not Me.TopLevelControl Is Nothing Then
            Me.TopLevelControl.Cursor = Cursors.WaitCursor
        End If
        MyDialog.IntialiseControlState()
        If Not Me.TopLevelControl Is Nothing Then
            Me.TopLevelControl.Cursor = Cursors.Default
        End If

        MyDialog.ShowDialog(Me)
        resultY = New ArrayList
        resultX = New ArrayList
        If MyDialog.DialogOk = True Then
            strMdx = MyDialog.MdxCommand
            Me.RowArrayListSet = MyDialog.RowArrayListSet
            Me.ColArrayListSet = MyDialog.ColArrayListSet
        End If

        MyDialog.Close()
        MyDialog.Dispose()
        MyDialog = Nothing


    End Sub
    ''' <summary>
    ''' Gets or sets the ColArrayList field directly. The list is stored by reference, so the dialog
    ''' and this control share the same list object.
    ''' </summary>
    Public Property ColArrayListSet() As ArrayList
        Get
            Return ColArrayList
        End Get
        Set(ByVal Value As ArrayList)
            ColArrayList = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the RowArrayList field directly. As with ColArrayListSet, the list is stored by
    ''' reference.
    ''' </summary>
    Public Property RowArrayListSet() As ArrayList
        Get
            Return RowArrayList
        End Get
        Set(ByVal Value As ArrayList)
            RowArrayList = Value
        End Set
    End Property
    ''' <summary>
    ''' Builds a pipe-separated MDX query that puts the parent filter of the given member on that
    ''' member's axis and keeps the other axis as it is. OptimizeMdxCommand then turns the tokens
    ''' into the final command. An empty string is returned when no parent filter exists.
    ''' </summary>
    Private Function GetParentFilterMdx(ByVal MyMdxTableCellMember As QueryTableParserMember) As String
        Dim returnValue As String = ""
        Dim QueryWithMember As QueryWithMember
        Dim WithMemberNewColl As CPStrings
        Dim newWith As String = ""

        Dim myFilter As String = ""
        Dim myString As String
        Dim i2 As Integer
        Dim removeTitle As Boolean

        ' Get Clause for the Parent
        myFilter = QueryTableResult.GetFilterParentMdxCommand(MyMdxTableCellMember)

        If Not myFilter = "" Then

            If Not QueryTableResult.WithClause = "" Then
                newWith = QueryTableResult.WithClause
            End If

            If Not newWith = "" Then

                myString = ""
                Try
                    ' ExtractWithMembers fills QueryTableResult.QueryWithMembers, and the removals
                    ' below change that live collection on the result itself.
                    QueryTableResult.ExtractWithMembers()


                    If QueryTableResult.QueryWithMembers.Count > 0 Then
                        WithMemberNewColl = New CPStrings

                        ' The member's own calculated member is dropped unless another calculated
                        ' member's expression contains its unique name. For example, if member B's
                        ' expression mentions A, then A is kept.
                        If Not QueryTableResult.QueryWithMembers(MyMdxTableCellMember.UniqueName) Is Nothing Then
                            removeTitle = False
                            If QueryTableResult.QueryWithMembers.Count > 1 Then

                                For i2 = 0 To QueryTableResult.QueryWithMembers.Count - 1 Step 1
                                    If Not QueryTableResult.QueryWithMembers(i2).UniqueName.Equals(MyMdxTableCellMember.UniqueName) Then
                                        myString = QueryTableResult.QueryWithMembers(i2).Expression
                                        If myString.Contains(MyMdxTableCellMember.UniqueName) Then
                                            removeTitle = True
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If

                            If removeTitle = False Then
                                WithMemberNewColl.Add(MyMdxTableCellMember.UniqueName)
                            End If

                        End If

                        If Not WithMemberNewColl.Count = 0 Then
                            For i2 = 0 To WithMemberNewColl.Count - 1 Step 1
                                If Not QueryTableResult.QueryWithMembers(WithMemberNewColl.Item(i2)) Is Nothing Then
                                    QueryTableResult.QueryWithMembers.Remove(QueryTableResult.QueryWithMembers(WithMemberNewColl.Item(i2)))
                                End If
                            Next i2

                            ' NOW GET WITH MEMBER STRING
                            newWith = ""
                            ' The remaining calculated members are rebuilt into the WITH text,
                            ' each followed by a pipe token.
                            If QueryTableResult.QueryWithMembers.Count > 0 Then
                                For Each QueryWithMember In QueryTableResult.QueryWithMembers
                                    newWith = newWith & " " & QueryWithMember.Expression & "|"
                                Next

                            End If
                        End If
                    End If

                Catch ex As Exception

                    ' Any failure drops the WITH clause entirely rather than emitting a partial
                    ' one.
                    newWith = ""
                End Try

            End If

            If Not newWith = "" Then
                returnValue = returnValue & "WITH|" & newWith & "|"
            End If

            returnValue = returnValue & "SELECT|"

            ' On the columns axis, the filter goes on AXIS(0) and the axis-1 clause is copied
            ' unchanged. On the rows axis, the axis-0 clause is copied and the filter goes on
            ' AXIS(1). In both cases NON EMPTY is kept when the replaced axis had it.
            Select Case MyMdxTableCellMember.TableAxisIndex
                Case TableAxisIndexEnum.AxisColumns

                    If QueryTableResult.QueryAxisObjects.Count > 0 Then
                        ' Compares the first nine characters of the trimmed clause in upper case,
                        ' so a clause starting "non empty {" matches, as does one starting "NON
                        ' EMPTY".
                        If Microsoft.VisualBasic.Left(Trim(QueryTableResult.QueryAxisObjects(0).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") Then
                            returnValue = returnValue & "NON EMPTY|"
                        End If
                    End If

                    returnValue = returnValue & myFilter & "|ON AXIS(0)|"

                    If QueryTableResult.QueryAxisObjects.Count > 1 Then

                        returnValue = returnValue & ",|"
                        returnValue = returnValue & QueryTableResult.QueryAxisObjects(1).AxisClause & "|"
                        returnValue = returnValue & "ON AXIS(1)|"

                    End If

                Case TableAxisIndexEnum.AxisRows
                    returnValue = returnValue & QueryTableResult.QueryAxisObjects(0).AxisClause & "|"
                    returnValue = returnValue & "ON AXIS(0)," & "|"

                    If QueryTableResult.QueryAxisObjects.Count > 1 Then

                        If Microsoft.VisualBasic.Left(Trim(QueryTableResult.QueryAxisObjects(1).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") Then
                            returnValue = returnValue & "NON EMPTY|"
                        End If
                    End If

                    returnValue = returnValue & myFilter & "|"
                    returnValue = returnValue & "ON AXIS(1)|"

            End Select

            ' FROM uses QueryTableResult.CubeName.
            returnValue = returnValue & "FROM|"
            ' Changed to cubename from selectedcube info ..
            returnValue = returnValue & QueryTableResult.CubeName & "|"

            ' The slicer is carried over only when the current query has a WHERE clause.
            If Not QueryTableResult.WhereClause = "" Then
                returnValue = returnValue & "WHERE|" & QueryTableResult.WhereClause
            End If

            returnValue = CommonRoutines.OptimizeMdxCommand(returnValue)
        End If

        Return returnValue

    End Function

End Class
End Namespace
