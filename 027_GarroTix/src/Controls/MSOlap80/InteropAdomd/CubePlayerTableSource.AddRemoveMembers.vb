' Handles two grid menu actions that rebuild the current MDX query: changing which members of a
' hierarchy appear on an axis, and adding a dimension to an axis or to the slicer. Each action
' opens a modal dialog and copies the MDX fragment and related state it returns before closing and
' disposing it. The fragment is merged into the current query's WITH, axis and WHERE parts through
' QueryTableResult helpers or by hand, and the text goes through
' CommonRoutines.OptimizeMdxCommand. The CELL PROPERTIES clause of the source result is then
' appended. Both actions read QueryTableResult, mvarCurrentCube and the image lists of the
' enclosing class, and set mvarQueryInternalBase to a new QueryHistory before calling
' ExecuteInternalQuery. A small helper compares the GDI object count with a limit.
#Region " imports "

Imports System
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices.Marshal
Imports System.Windows.Forms.SystemInformation
Imports System.Runtime.InteropServices
Imports GarroTix.Common
Imports GarroTix.CP3.Expressions
Imports GarroTix.WinForms
Imports GarroTix.Utility
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Connectors
Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.SP_AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ServerBasic
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ClientBasic
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ClientConsumer
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Strings
Imports GarroTix.Common.AlphaImageList

Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports C1.Win.C1Input
Imports C1.Win.C1Ribbon
Imports C1.Win.C1FlexGrid

#End Region
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region " Ovverridables Menu Methods"

    ''' <summary>
    ''' Entry point for the add/remove members menu item, whose Tag holds the clicked member: either
    ''' a QueryTableParserMember parsed from the MDX or an AdomdClient Member from the cell set.
    ''' Measure members go to OnAddRemoveMeasures instead. Otherwise the chosen members are inserted
    ''' on the member's axis and the rebuilt query is executed, or nothing happens if a guard fails
    ''' or the dialog is not confirmed.
    ''' </summary>
    Public Overrides Sub OnMenuAddRemoveMembers(ByVal MySender As Object, ByVal e As System.EventArgs)
        Dim Row, Col As Integer
        Dim R As Rectangle
        Dim DlgAddRemove As DialogPopupAddRemoveMembers
        Dim MyHeirarchy2 As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
        Dim HeirarchyUniqueName As String = ""
        Dim MyPointScreen As Point
        Dim mdxCommand As String = ""
        Dim MdxCommand2 As String = ""
        Dim Ex As Exception
        Dim VisibleClauseStringMember As String

        ' Each guard exits silently, because without a cell set, a cube, or a menu item carrying a
        ' Tag there is nothing to locate the member from.
        If QueryTableResult Is Nothing Then
            Exit Sub
        End If

        If QueryTableResult.CellSet Is Nothing Then
            Exit Sub
        End If

        If mvarCurrentCube Is Nothing Then
            Exit Sub
        End If

        If MySender Is Nothing Then
            Exit Sub
        End If

        ' The comparison is on the exact runtime type, so a class derived from ToolStripMenuItem
        ' is rejected as well.
        If MySender.GetType IsNot GetType(ToolStripMenuItem) Then
            Exit Sub
        End If

        Dim mnuI As ToolStripMenuItem = CType(MySender, ToolStripMenuItem)

        If mnuI Is Nothing Then
            Exit Sub
        End If

        If mnuI.Tag Is Nothing Then
            Exit Sub
        End If

        Dim QueryMembers As QueryTableParserMembers = Nothing
        Dim MdxTableCellMember As QueryAdomdCellMembers = Nothing
        Dim MdxPointLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
        Dim MdxFromParserMember As QueryTableParserMember = Nothing
        Dim ADOMDMember As Microsoft.AnalysisServices.AdomdClient.Member = Nothing

        ' Select Case on a Boolean splits the two Tag kinds; a Tag of any other type leaves
        ' HeirarchyUniqueName empty, and the check after the block exits.
        Select Case mnuI.Tag.GetType Is GetType(QueryTableParserMember)
            Case True
                'Popolamento ReadOnly Table With Members From MDX collection
                MdxFromParserMember = CType(mnuI.Tag, QueryTableParserMember)
                MdxPointLevel = MdxFromParserMember.Level
                If MdxFromParserMember.Level.IsMeasureLevel = True Then
                    OnAddRemoveMeasures(mnuI.Tag)
                    Exit Sub
                End If
                HeirarchyUniqueName = MdxFromParserMember.HierarchyUniqueName
                ' Parser path: QueryMembers is filled, and the grid position comes from the parser
                ' member itself.
                QueryMembers = QueryTableResult.GetDimensionMembers(MdxFromParserMember, True)
                Row = MdxFromParserMember.Row
                Col = MdxFromParserMember.Column
            Case False
                If mnuI.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                    ADOMDMember = CType(mnuI.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                    ' If the cube cannot resolve a parent level for the member, the handler stops
                    ' before reading its hierarchy.
                    MdxPointLevel = mvarCurrentCube.GetParentLevel(ADOMDMember)
                    If MdxPointLevel Is Nothing Then
                        Exit Sub
                    End If
                    If MdxPointLevel.IsMeasureLevel = True Then
                        OnAddRemoveMeasures(mnuI.Tag)
                        Exit Sub
                    End If
                    HeirarchyUniqueName = mvarCurrentCube.GetParentHeirarchyUniqueName(ADOMDMember)
                    ' ADOMD path: MdxTableCellMember is filled instead of QueryMembers, and the
                    ' position is taken from mvarMouseRow and mvarMouseCol rather than from the
                    ' member.
                    MdxTableCellMember = QueryTableResult.GetDimensionMembers(ADOMDMember, GetTableAxisIndex(ADOMDMember))
                    Row = mvarMouseRow
                    Col = mvarMouseCol
                End If
        End Select

        If HeirarchyUniqueName = "" Then Exit Sub

        MyHeirarchy2 = mvarCurrentCube.HeirarchyFromUniqueName(HeirarchyUniqueName)
        If MyHeirarchy2 Is Nothing Then
            Exit Sub
        End If

        ' If GetCellRect throws, R stays an empty Rectangle, so R.Left and R.Bottom are both 0 and
        ' the dialog is placed at the control's own top-left corner in screen coordinates.
        Try
            R = GridQueryControl.GetCellRect(Row, Col)
        Catch Ex
        End Try

        DlgAddRemove = New DialogPopupAddRemoveMembers(MyHeirarchy2)
        DlgAddRemove.ImageList16 = ImageList16
        DlgAddRemove.ImageList16Olap = ImageList16Olap
        DlgAddRemove.TreeViewControl.ImageList = ImageList16Olap
        DlgAddRemove.SetButtonIcons()

        ' Only the first true case runs; if GetDimensionMembers returned Nothing, neither case
        ' applies and the dialog opens without initial member state. FirstPass is True only for
        ' the duration of the initialisation call.
        Select Case True
            Case QueryMembers IsNot Nothing
                DlgAddRemove.MdxTableParserMember = CType(mnuI.Tag, QueryTableParserMember)
                DlgAddRemove.FirstPass = True
                DlgAddRemove.InitailiseControlState(QueryMembers)
                DlgAddRemove.FirstPass = False
            Case MdxTableCellMember IsNot Nothing
                DlgAddRemove.FirstPass = True
                DlgAddRemove.InitailiseControlState(MdxTableCellMember)
                DlgAddRemove.FirstPass = False
        End Select

        ' The bottom-left corner of the clicked cell is converted to screen coordinates, so the
        ' dialog opens just below that cell.
        MyPointScreen = PointToScreen(New Point(R.Left, R.Bottom))
        DlgAddRemove.StartPosition = FormStartPosition.Manual
        DlgAddRemove.Location = MyPointScreen
        DlgAddRemove.ShowDialog(Me)

        ' Results are copied only on OK. The dialog's Level replaces MdxPointLevel, so the history
        ' names and the ADOMD insertion below use the level chosen in the dialog.
        If DlgAddRemove.DialogOk = True Then
            mdxCommand = DlgAddRemove.MdxCommand
            VisibleClauseStringMember = DlgAddRemove.WithMemberExpression
            MdxPointLevel = DlgAddRemove.Level
        End If

        ' The dialog is closed and disposed on every path, after its values have been copied into
        ' locals.
        DlgAddRemove.Close()
        DlgAddRemove.Dispose()
        DlgAddRemove = Nothing

        Dim MdxCommand3 As String = ""

        ' An empty command, whether from a cancel or an empty selection, ends the handler without
        ' running a query.
        If mdxCommand <> "" Then
            If mdxCommand = "" Then Exit Sub
            Dim mvarQueryTableResult As QueryTableResult

            ' Picks the result to rebuild from. With no table operations, or no stored
            ' TableOperationsBaseMDX, the current result is used. Otherwise a new QueryTableResult
            ' is built from the stored base MDX, which is the query text as it stood before
            ' AdditionalRowsAndColumnsCalculation was applied.
            If Not (QueryTableResult.TableOperationsList.Count > 0) OrElse String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                mvarQueryTableResult = QueryTableResult

            Else
                Dim queryBaseLevelMember As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                mvarQueryTableResult = New QueryTableResult(QueryTableResult.SelectedCube, queryBaseLevelMember, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)

                mvarQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                ' The rebuilt result inherits the display mode and table operations list so later
                ' steps see the same settings.
                mvarQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList

                Try
                    ' Measures whose caption contains SUMA_STRING or AVG_STRING are not copied
                    ' into the rebuilt result. If copying throws, the measures added so far are
                    ' kept and the handler continues.
                    For Each ms As QueryMeasure In QueryTableResult.QueryMeasures
                        If Not (ms.MeasureCaption.Contains(SUMA_STRING) OrElse ms.MeasureCaption.Contains(AVG_STRING)) Then
                            mvarQueryTableResult.QueryMeasures.Add(ms)
                        End If
                    Next
                Catch MeasureEx As Exception
                End Try

            End If

            ' The base's WITH clause is passed to GetInsertDimensionMdx so its calculated members
            ' stay in the new query.
            MdxCommand2 = mvarQueryTableResult.WithClause
            Select Case True

                Case MdxFromParserMember IsNot Nothing

                    ' For each axis, the visible clauses of that axis are extracted first and the
                    ' hierarchy's new member set is inserted among them. Any other axis value
                    ' leaves MdxCommand3 empty, and execution is skipped below.
                    Select Case MdxFromParserMember.TableAxisIndex
                        Case TableAxisIndexEnum.ColumnAxis
                            Dim VisibleCLauseStrings As New CPStrings
                            mvarQueryTableResult.ExtractColumnDimensions(VisibleCLauseStrings, True)
                            MdxCommand3 = mvarQueryTableResult.GetInsertDimensionMdx(MdxFromParserMember.Level.Heirarchy, VisibleCLauseStrings, mdxCommand, MdxCommand2, TableAxisIndexEnum.ColumnAxis, True, True)
                        Case TableAxisIndexEnum.RowAxis
                            Dim VisibleClauseStrings As New CPStrings
                            mvarQueryTableResult.ExtractRowDimensions(VisibleClauseStrings, True)
                            MdxCommand3 = mvarQueryTableResult.GetInsertDimensionMdx(MdxFromParserMember.Level.Heirarchy, VisibleClauseStrings, mdxCommand, MdxCommand2, TableAxisIndexEnum.RowAxis, True, True)
                    End Select
                Case ADOMDMember IsNot Nothing
                    ' The axis is recomputed from the ADOMD member, while the hierarchy comes from
                    ' MdxPointLevel as set by the dialog.
                    Select Case GetTableAxisIndex(ADOMDMember)
                        Case TableAxisIndexEnum.ColumnAxis
                            Dim VisibleClauseStrings As New CPStrings
                            mvarQueryTableResult.ExtractColumnDimensions(VisibleClauseStrings, True)
                            MdxCommand3 = mvarQueryTableResult.GetInsertDimensionMdx(MdxPointLevel.Heirarchy, VisibleClauseStrings, mdxCommand, MdxCommand2, TableAxisIndexEnum.ColumnAxis, True, True)
                        Case TableAxisIndexEnum.RowAxis
                            Dim VisibleClauseStrings As New CPStrings
                            mvarQueryTableResult.ExtractRowDimensions(VisibleClauseStrings, True)
                            MdxCommand3 = mvarQueryTableResult.GetInsertDimensionMdx(MdxPointLevel.Heirarchy, VisibleClauseStrings, mdxCommand, MdxCommand2, TableAxisIndexEnum.RowAxis, True, True)
                    End Select
            End Select

            MdxCommand3 = CommonRoutines.OptimizeMdxCommand(MdxCommand3)

            If mvarQueryTableResult.CellPropertiesClause <> "" Then
                ' CELL PROPERTIES is appended after optimisation, so OptimizeMdxCommand never sees
                ' it; the result is the query, a blank line, "CELL PROPERTIES", a line break, then
                ' the clause.
                MdxCommand3 = MdxCommand3 + vbNewLine + vbNewLine & "CELL PROPERTIES" + vbNewLine + mvarQueryTableResult.CellPropertiesClause
            End If

            ' The history entry is typed IdtAddRemoveMembers and gets its names only when a level
            ' is known.
            mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.IdtAddRemoveMembers)
            If MdxPointLevel IsNot Nothing Then
                ' When the dimension and hierarchy unique names differ, the names combine both
                ' parts: dimension Time with hierarchy Fiscal gives ShortName "Time.Fiscal" and
                ' FriendlyName equal to the resource text followed by "(Time.Fiscal)". Otherwise
                ' only the dimension is used.
                If MdxPointLevel.DimensionUniqueName <> MdxPointLevel.HierarchyUniqueName Then
                    mvarQueryInternalBase.ShortName = MdxPointLevel.Dimension.Name + "." + MdxPointLevel.Heirarchy.Name
                    mvarQueryInternalBase.ItemUniqueName = MdxPointLevel.Dimension.UniqueName + "." + MdxPointLevel.Heirarchy.UniqueName
                    mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0008_ADD_REMOVE_MEMBER + "(" + mvarQueryInternalBase.ShortName + ")"
                Else
                    mvarQueryInternalBase.ShortName = MdxPointLevel.Dimension.Name
                    mvarQueryInternalBase.ItemUniqueName = MdxPointLevel.Dimension.UniqueName
                    mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0008_ADD_REMOVE_MEMBER + "(" + mvarQueryInternalBase.ShortName + ")"
                End If
            End If
            ' With the sum/average mode on and table operations present, the query before extra
            ' calculations is stored as TableOperationsBaseMDX, both in the style and in the
            ' field. AdditionalRowsAndColumnsCalculation then rewrites MdxCommand3, and the next
            ' call to this handler rebuilds from the stored text.
            If TestingMod_SumAndAverage Then
                If mvarQueryTableResult.TableOperationsList.Count > 0 Then
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", MdxCommand3)
                    TableOperationsBaseMDX = MdxCommand3
                    MdxCommand3 = AdditionalRowsAndColumnsCalculation(Nothing, e, mvarQueryTableResult, MdxCommand3)
                End If
            End If
            If MdxCommand3 <> "" Then
                ExecuteInternalQuery(MdxCommand3, False)
            End If

        Else
            Exit Sub

        End If
    End Sub

    ''' <summary>
    ''' Adds a dimension chosen in a dialog either to an axis, through GetAddDimensionMdx, or to the
    ''' slicer (VariableAxis), by assembling the query text by hand. When bAddDimension_QTR is
    ''' False, the report is protected: a warning is shown and nothing changes.
    ''' </summary>
    Public Overrides Sub AddDimension(sender As Object, e As System.EventArgs)

        If QueryTableResult Is Nothing Then Exit Sub
        If QueryTableResult.bAddDimension_QTR = False Then
            Dim errMsg As String = My.Resources.CubePlayerLocalization.Z0023_REPORT_PROTECTED
            errMsg += vbNewLine & vbNewLine & My.Resources.CubePlayerLocalization.Z0023_REPORT_PROTECTED_1
            MessageBox.Show(errMsg,
                                "CubePlayer",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim mdxCommand As String = ""
        Dim mdxCommand2 As String = ""
        Dim WhereClause As String = ""
        Dim withMember As String = ""
        Dim TabIndex As TableAxisIndexEnum
        Dim DlgAddDim As DialogSelectDimension

        If QueryTableResult Is Nothing Then Exit Sub
        If mvarCurrentCube Is Nothing Then Exit Sub
        If QueryTableResult.CellSet Is Nothing Then Exit Sub

        Dim ColumnStrings As QueryStrings = Nothing, RowStrings As QueryStrings = Nothing

        Dim mvarSelectedFilterParserObjects As ParserObjects = Nothing
        Dim MyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing

        ' GetDimensions fills ColumnStrings and RowStrings by reference, and both seed the
        ' dialog's initial state.
        QueryTableResult.GetDimensions(ColumnStrings, RowStrings)

        DlgAddDim = New DialogSelectDimension(mvarCurrentCube, False)

        DlgAddDim.TreeViewDimensions.ImageList = ImageList16Olap
        DlgAddDim.TreeViewControl.ImageList = ImageList16Olap
        DlgAddDim.TreeViewLevel.ImageList = ImageList16Olap

        DlgAddDim.ImageList16 = ImageList16
        DlgAddDim.ImageList16Olap = ImageList16Olap

        DlgAddDim.InitialiseControlState(ColumnStrings, RowStrings)
        ' Existing filter members are passed to the dialog only when the current query has a WHERE
        ' clause.
        If QueryTableResult.WhereClause <> "" Then
            DlgAddDim.InitialiseFilterMembers(QueryTableResult.CellSet.FilterAxis)
        End If

        DlgAddDim.ShowDialog(Me.ParentForm)

        Dim DialogOK As Boolean = False
        If DlgAddDim.DialogOk = True Then
            mdxCommand = DlgAddDim.MdxCommand
            TabIndex = DlgAddDim.TableAxisIndex
            ' The dialog builds a new WHERE clause only if one already exists; otherwise
            ' WhereClause stays empty.
            If QueryTableResult.WhereClause <> "" Then
                WhereClause = DlgAddDim.GetWhereClause(QueryTableResult)
            End If

            If TabIndex = TableAxisIndexEnum.VariableAxis Then
                mvarSelectedFilterParserObjects = DlgAddDim.FilterParserObjects
            End If

            withMember = DlgAddDim.WithMemberExpression
            MyHeirarchy = DlgAddDim.Heirarchy
            DialogOK = True
        End If

        DlgAddDim.Close()
        DlgAddDim.Dispose()
        DlgAddDim = Nothing

        If DialogOK = False Then Exit Sub

        Dim VisibleClauseString As String
        Dim StringFromB As String

        ' Slicer path: an empty or missing set of filter objects ends the action before any query
        ' text is built.
        If TabIndex = TableAxisIndexEnum.VariableAxis Then
            If mvarSelectedFilterParserObjects Is Nothing Then Exit Sub
            If mvarSelectedFilterParserObjects.Count <= 0 Then Exit Sub

            Dim ParserDesigner As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserDesigner
            Dim mvarParserFilterMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFilterMembers
            Dim mvarParserFilterMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFilterMember

            VisibleClauseString = String.Empty
            StringFromB = String.Empty

            ' ParserDesigner turns the selected filter objects into the slicer text. Its
            ' ParserFilterMembers are read only after WhereClause has run, and are copied into a
            ' separate collection for GetFilterWithCommand.
            ParserDesigner = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserDesigner(True, True)
            ParserDesigner.measuresHUN = measuresHUn

            VisibleClauseString = ParserDesigner.WhereClause(mvarSelectedFilterParserObjects, False)
            mvarParserFilterMembers = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFilterMembers()

            If ParserDesigner.ParserFilterMembers IsNot Nothing Then
                If ParserDesigner.ParserFilterMembers.Count > 0 Then
                    For Each mvarParserFilterMember In ParserDesigner.ParserFilterMembers
                        mvarParserFilterMembers.Add(mvarParserFilterMember)
                    Next
                End If
            End If

            If mvarParserFilterMembers IsNot Nothing Then
                If mvarParserFilterMembers.Count > 0 Then
                    StringFromB = ParserDesigner.GetFilterWithCommand(mvarParserFilterMembers)
                End If
            End If

            ' "WITH|" is emitted once: the existing WITH clause comes first, then the filter
            ' definitions, so "MEMBER a" plus "SET b" becomes "WITH|MEMBER a|SET b|".
            If QueryTableResult.WithClause <> "" Then
                mdxCommand2 = mdxCommand2 + "WITH|" + QueryTableResult.WithClause + "|"
                If StringFromB <> "" Then
                    mdxCommand2 = mdxCommand2 + StringFromB + "|"
                End If
            Else
                If StringFromB <> "" Then
                    mdxCommand2 = mdxCommand2 + "WITH|" + StringFromB + "|"
                End If
            End If

            ' Parts are joined with "|" markers and the whole text goes through OptimizeMdxCommand
            ' at the end. Axis 0 is required; axis 1 is added only if it exists, for example
            ' "SELECT|cols|ON AXIS(0)|,|rows|ON AXIS(1)|FROM|cube|".
            mdxCommand2 = mdxCommand2 + "SELECT|"
            If QueryTableResult.QueryAxisObjects.Count <= 0 Then Exit Sub
            mdxCommand2 = mdxCommand2 + QueryTableResult.QueryAxisObjects.Item(0).AxisClause + "|"
            mdxCommand2 = mdxCommand2 + "ON AXIS(0)|"
            If QueryTableResult.QueryAxisObjects.Count > 1 Then
                mdxCommand2 = mdxCommand2 + ",|"
                mdxCommand2 = mdxCommand2 + QueryTableResult.QueryAxisObjects.Item(1).AxisClause + "|"
                mdxCommand2 = mdxCommand2 + "ON AXIS(1)|"
            End If
            mdxCommand2 = mdxCommand2 + "FROM|"
            mdxCommand2 = mdxCommand2 + QueryTableResult.CubeName + "|"
            ' The old WHERE text and the new slicer text share one parenthesised tuple separated
            ' by ",|". Either one alone is also wrapped, and with neither, no WHERE is written.
            If WhereClause <> "" Then
                mdxCommand2 = mdxCommand2 + "WHERE|(|" + WhereClause
                If VisibleClauseString <> "" Then
                    mdxCommand2 = mdxCommand2 + ",|"
                    mdxCommand2 = mdxCommand2 + VisibleClauseString + "|"
                End If
                mdxCommand2 = mdxCommand2 + "|)"
            Else
                If VisibleClauseString <> "" Then
                    mdxCommand2 = mdxCommand2 + "WHERE|(|" + VisibleClauseString
                    mdxCommand2 = mdxCommand2 + "|)"
                End If
            End If
            mdxCommand2 = CommonRoutines.OptimizeMdxCommand(mdxCommand2)
        Else
            ' Axis path: an empty dialog command leaves mdxCommand2 empty, so only the history
            ' entry is created and no query runs.
            If mdxCommand <> "" Then

                mdxCommand2 = QueryTableResult.GetAddDimensionMdx(MyHeirarchy, mdxCommand, withMember, TabIndex, False, 1)
                mdxCommand2 = CommonRoutines.OptimizeMdxCommand(mdxCommand2)
            End If
        End If

        If Not String.IsNullOrEmpty(mdxCommand2) Then
            If QueryTableResult.CellPropertiesClause <> "" Then
                mdxCommand2 = mdxCommand2 + vbNewLine + vbNewLine & "CELL PROPERTIES" + vbNewLine + QueryTableResult.CellPropertiesClause
            End If
        End If

        ' The history entry is created even when no query follows. Its names follow the same
        ' dimension-versus-hierarchy rule as the member handler, using the ADD_DIMENSION resource
        ' text.
        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.IdtAddDimension)

        If MyHeirarchy IsNot Nothing Then
            If MyHeirarchy.Dimension.UniqueName <> MyHeirarchy.UniqueName Then
                mvarQueryInternalBase.ShortName = MyHeirarchy.Dimension.Name + "." + MyHeirarchy.Name
                mvarQueryInternalBase.ItemUniqueName = MyHeirarchy.Dimension.UniqueName + "." + MyHeirarchy.UniqueName
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0008_ADD_DIMENSION + "(" + mvarQueryInternalBase.ShortName + ")"
            Else
                mvarQueryInternalBase.ShortName = MyHeirarchy.Dimension.Name
                mvarQueryInternalBase.ItemUniqueName = MyHeirarchy.Dimension.UniqueName
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0008_ADD_DIMENSION + "(" + mvarQueryInternalBase.ShortName + ")"
            End If
        End If

        If mdxCommand2 <> "" Then
            ExecuteInternalQuery(mdxCommand2, False)
        End If
    End Sub

    ''' <summary>
    ''' True if icons can be displayed on grid cells, false if not
    ''' </summary>
    Private Function ShowIconsonGrid(Optional ByVal MyGDICount As Integer = 1000) As Boolean
        ' MyGDICount is the required headroom: with GDICount 9200, RegistryGDICount 10000 and the
        ' default 1000, the sum 10200 reaches the limit, so the result is False.
        Dim CounterGDI As New GDICounter
        If CounterGDI Is Nothing Then Return False
        If (CounterGDI.GDICount + MyGDICount) >= CounterGDI.RegistryGDICount Then
            Return False
        End If
        Return True
    End Function
#End Region

End Class
End Namespace
