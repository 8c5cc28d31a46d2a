' Handles a context-menu command that drills a table member down to a chosen descendant level and
' runs the resulting MDX. It first picks the query state to work from: a QueryTableResult rebuilt
' from a stored base MDX when table operations are active, otherwise the current QueryTableResult.
' It then reads the clicked menu item, its Level tag and the member stored on the parent or
' grandparent menu item to find the member, its axis and the drill mode. In designer mode the
' command is forwarded to DesignerCommandClick. Otherwise a new QueryHistory entry is started and
' the descendant MDX is generated, optionally extended with cell properties and table operations,
' and handed to LetsExecute.
Imports System
Imports System.Object
Imports System.Drawing
Imports System.Data
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports System.String

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.C1Preview
Imports C1.Win.C1Ribbon
Imports C1.Win.C1Input

Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Orion
Imports GarroTix.Strings
Imports System.Runtime.CompilerServices
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "VARIABLES"

#End Region

#Region "DD MEMBER"

    ''' <summary>
    ''' Click handler for a level item in a member's drill submenu; sender must be that
    ''' ToolStripMenuItem, and e is only passed on to AdditionalRowsAndColumnsCalculation.
    ''' </summary>
    Friend Sub DrillDownMemberDescendantLevel(ByVal sender As Object, ByVal e As EventArgs)
        Dim isH As Boolean = False
        Dim tableAxis As String
        Dim uniqueNameMember As String
        Dim deepLevel As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
        Dim strIn As String = ""
        Dim dimensionProperty As String = ""

        Dim toolStripMenuItem As ToolStripMenuItem
        Dim titlePrefix As String

        '*******************************************
        Dim QT As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
        Dim TbsBase As String
        Dim isExpand As Boolean = False
        Dim TableOperationsBaseMDXCondition As Boolean
        ' Both conditions are needed: a non-empty TableOperationsList and a non-empty stored
        ' "TableOperationsBaseMDX"; if either is missing, QT falls back to the current result.
        If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
            TableOperationsBaseMDXCondition = True
        End If

        If TableOperationsBaseMDXCondition = True Then
            TbsBase = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
            ' Rebuilds the query from the stored base MDX on the same cube and the same row and
            ' column hierarchies, so the drill starts from the query as it was before table
            ' operations were added to it.
            QT = New QueryContext.QueryTableResult(QueryTableResult.SelectedCube, TbsBase, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
            ' Carries the operations and display mode over so the rebuilt result behaves like the
            ' current one when the operations are applied again further down.
            QT.TableOperationsList = QueryTableResult.TableOperationsList
            QT.DisplayMode = QueryTableResult.DisplayMode

            Try
                Dim QueryMeasuresString As String = IQueryTableStyle.GetValue(Of String)("TableOperationsQueryMeasures")
                For Each QM As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                    ' Measures whose caption contains SUMA_STRING or AVG_STRING are skipped, so
                    ' only the base measures move to the rebuilt query; an exception here is
                    ' swallowed and QT keeps whatever measures were added before it.
                    If Not (QM.MeasureCaption.Contains(SUMA_STRING) OrElse QM.MeasureCaption.Contains(AVG_STRING)) Then
                        QT.QueryMeasures.Add(QM)
                    End If
                Next
            Catch ex As Exception

            End Try
        Else
            ' Without table operations the drill works directly on the current result.
            QT = QueryTableResult
        End If

        '***************************************************
        If sender Is Nothing Then Return
        ' This is an exact type comparison, so a subclass of ToolStripMenuItem is rejected just as
        ' any other type is; the Level check below works the same way.
        If sender.GetType IsNot GetType(ToolStripMenuItem) Then Return
        toolStripMenuItem = sender
        If toolStripMenuItem Is Nothing Then Return
        If toolStripMenuItem.Tag Is Nothing Then Return
        If toolStripMenuItem.Tag.GetType IsNot GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) Then Return
        ' The member to drill is read from the owner item's tag, so an item with no owner or an
        ' untagged owner leaves nothing to drill and the method returns.
        If toolStripMenuItem.OwnerItem Is Nothing Then Return
        If toolStripMenuItem.OwnerItem.Tag Is Nothing Then Return
        deepLevel = toolStripMenuItem.Tag

        ' The menu text prefix picks the mode: "(+)" sets isExpand, "(H)" sets isH with isExpand
        ' false, and any other text leaves both false.
        isH = False
        titlePrefix = "(-) "
        If toolStripMenuItem.Text.StartsWith("(+)") Then
            isExpand = True
            titlePrefix = "(+) "
        ElseIf toolStripMenuItem.Text.StartsWith("(H)") Then
            isExpand = False
            titlePrefix = "(H) "
            isH = True
        End If
        tableAxis = ""
        uniqueNameMember = ""
        ' Select Case True takes the first case that is true. The parent's tag wins over the
        ' grandparent's, and a QueryTableParserMember is tried before an ADOMD Member. The
        ' results, uniqueNameMember and tableAxis, are used only on the designer path; both stay
        ' empty if no case matches, and tableAxis also stays empty when the axis is neither rows
        ' nor columns.
        Select Case True
            ' A QueryTableParserMember carries its own TableAxisIndex, so the axis is read
            ' straight from it.
            Case toolStripMenuItem.OwnerItem.Tag.GetType Is GetType(QueryTableParserMember)
                Dim objTableMember As QueryTableParserMember = toolStripMenuItem.OwnerItem.Tag
                uniqueNameMember = objTableMember.UniqueName
                Select Case objTableMember.TableAxisIndex
                    Case QueryContext.TableAxisIndexEnum.TableRowOlapDimension
                        tableAxis = "Row"
                    Case QueryContext.TableAxisIndexEnum.TableColumnOlapDimension
                        tableAxis = "Col"
                End Select
            ' An ADOMD Member has no axis of its own, so GetTableAxisIndex works out which table
            ' axis it lies on.
            Case toolStripMenuItem.OwnerItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                Dim objTableMember As Microsoft.AnalysisServices.AdomdClient.Member = toolStripMenuItem.OwnerItem.Tag
                uniqueNameMember = objTableMember.UniqueName
                Select Case GetTableAxisIndex(objTableMember)
                    Case QueryContext.TableAxisIndexEnum.TableRowOlapDimension
                        tableAxis = "Row"
                    Case QueryContext.TableAxisIndexEnum.TableColumnOlapDimension
                        tableAxis = "Col"
                End Select
            ' The grandparent cases cover a level item nested one submenu deeper under the
            ' member's item; they are reached only when the parent's tag is neither member type.
            Case (toolStripMenuItem.OwnerItem.OwnerItem IsNot Nothing) AndAlso (toolStripMenuItem.OwnerItem.OwnerItem.Tag.GetType Is GetType(QueryTableParserMember))
                Dim objTableMember As QueryTableParserMember = toolStripMenuItem.OwnerItem.OwnerItem.Tag
                uniqueNameMember = objTableMember.UniqueName
                Select Case objTableMember.TableAxisIndex
                    Case QueryContext.TableAxisIndexEnum.TableRowOlapDimension
                        tableAxis = "Row"
                    Case QueryContext.TableAxisIndexEnum.TableColumnOlapDimension
                        tableAxis = "Col"
                End Select

            Case (toolStripMenuItem.OwnerItem.OwnerItem IsNot Nothing) AndAlso (toolStripMenuItem.OwnerItem.OwnerItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member))
                Dim objTableMember As Microsoft.AnalysisServices.AdomdClient.Member = toolStripMenuItem.OwnerItem.OwnerItem.Tag
                uniqueNameMember = objTableMember.UniqueName
                Select Case GetTableAxisIndex(objTableMember)
                    Case QueryContext.TableAxisIndexEnum.TableRowOlapDimension
                        tableAxis = "Row"
                    Case QueryContext.TableAxisIndexEnum.TableColumnOlapDimension
                        tableAxis = "Col"
                End Select
        End Select

        ' When IsItDesigner is true after CheckForDesigner, the command is forwarded instead of
        ' executed.
        CheckForDesigner()

        If IsItDesigner = True Then
            Try
                ' This test is for designer!
                IsItDesigner = False
                ' The flag is cleared before forwarding. The command code is "10", with "H"
                ' appended in H mode. The method exits after this block whether or not forwarding
                ' throws, and any error goes to Utility.E.
                DesignerCommandClick(sender, Nothing, "DDMember", isExpand, uniqueNameMember, deepLevel, "10" + If(isH, "H", ""), tableAxis, Nothing, Nothing)
            Catch ex As Exception
                GarroTix.Orion.Utility.E(ex)
            End Try
            Exit Sub
        End If


        ' Repeats the first dispatch in the same case order, so the member used to build the query
        ' is the same one the designer path would have received.
        Select Case True
            Case toolStripMenuItem.OwnerItem.Tag.GetType Is GetType(QueryTableParserMember)
                Dim objTableMember As QueryTableParserMember = toolStripMenuItem.OwnerItem.Tag
                ' Each drill replaces the pending history entry with a new one of type DDMember.
                If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.DDMember)
                ' The names combine member and level captions; for example, member "Spain" and
                ' level "City" give ShortName "Spain, City" and FriendlyName "DD " plus the
                ' localized member word plus "(Spain, City)".
                mvarQueryInternalBase.ShortName = objTableMember.Caption + ", " + deepLevel.Caption
                mvarQueryInternalBase.ItemUniqueName = deepLevel.UniqueName
                mvarQueryInternalBase.FriendlyName = "DD " + My.Resources.CubePlayerLocalization.Z0007_MEMBER + "(" + mvarQueryInternalBase.ShortName + ")"
                Select Case objTableMember.TableAxisIndex
                    Case QueryContext.TableAxisIndexEnum.TableRowOlapDimension
                        Dim sX As New CPStrings
                        ' Collects the row axis dimensions into sX, which does the job that the
                        ' hierarchies list does in the ADOMD Member branches.
                        QT.ExtractRowDimensions(sX, True)
                        ' Builds the descendants set from the member's hierarchy, the target
                        ' level, the member itself, the number of hierarchies on the axis and the
                        ' two mode flags.
                        strIn = QT.QueryAxisObjects(QueryContext.TableAxisIndexEnum.TableRowOlapDimension).GetDescendantMemberString(objTableMember.HierarchyUniqueName, deepLevel.UniqueName, objTableMember.UniqueName, QT.CPRowQueryHierarchies.Count, isExpand, isH)
                        ' Splices that set into a full query for the row axis, using the member
                        ' level's hierarchy and the axis dimension list.
                        dimensionProperty = QT.GetInsertDimensionMdx(objTableMember.Level.Heirarchy, sX, strIn, "", QueryContext.TableAxisIndexEnum.TableRowOlapDimension, True, True)
                    Case QueryContext.TableAxisIndexEnum.TableColumnOlapDimension
                        Dim sX As New CPStrings
                        QT.ExtractColumnDimensions(sX, True)
                        strIn = QT.QueryAxisObjects(QueryContext.TableAxisIndexEnum.TableColumnOlapDimension).GetDescendantMemberString(objTableMember.HierarchyUniqueName, deepLevel.UniqueName, objTableMember.UniqueName, QT.CPColumnQueryHierarchies.Count, isExpand, isH)
                        dimensionProperty = QT.GetInsertDimensionMdx(objTableMember.Level.Heirarchy, sX, strIn, "", QueryContext.TableAxisIndexEnum.TableColumnOlapDimension, True, True)
                End Select
            Case toolStripMenuItem.OwnerItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                Dim objTableMember As Microsoft.AnalysisServices.AdomdClient.Member = toolStripMenuItem.OwnerItem.Tag
                If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.DDMember)
                mvarQueryInternalBase.ShortName = objTableMember.Caption + ", " + deepLevel.Caption
                mvarQueryInternalBase.ItemUniqueName = deepLevel.UniqueName
                mvarQueryInternalBase.FriendlyName = "DD " + My.Resources.CubePlayerLocalization.Z0007_MEMBER + "(" + mvarQueryInternalBase.ShortName + ")"
                ' An ADOMD Member has no hierarchy object here, so its parent hierarchy's unique
                ' name comes from mvarCurrentCube and is used both for the descendants set and to
                ' look up the Heirarchy in the axis collection.
                Select Case GetTableAxisIndex(objTableMember)
                    Case QueryContext.TableAxisIndexEnum.TableRowOlapDimension
                        ' A missing or empty row hierarchy collection leaves the Select without
                        ' building a query, and dimensionProperty stays empty.
                        If QT.CPRowQueryHierarchies Is Nothing Then Exit Select
                        If QT.CPRowQueryHierarchies.Count <= 0 Then Exit Select
                        ' The list holds the unique name of every hierarchy on the axis, in
                        ' collection order, for GetInsertDimensionMdx.
                        Dim hierarchies As CPStrings = New CPStrings
                        For Each heirarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In QueryTableResult.CPRowQueryHierarchies
                            hierarchies.Add(heirarchy.UniqueName)
                        Next
                        ' The hierarchy count passed here comes from QT, while the names in the
                        ' loop above come from QueryTableResult.
                        strIn = QT.QueryAxisObjects(QueryContext.TableAxisIndexEnum.TableRowOlapDimension).GetDescendantMemberString(mvarCurrentCube.GetParentHeirarchyUniqueName(objTableMember), deepLevel.UniqueName, objTableMember.UniqueName, QT.CPRowQueryHierarchies.Count, isExpand, isH)
                        dimensionProperty = QT.GetInsertDimensionMdx(QT.CPRowQueryHierarchies.Item(mvarCurrentCube.GetParentHeirarchyUniqueName(objTableMember)), hierarchies, strIn, "", QueryContext.TableAxisIndexEnum.TableRowOlapDimension, True, True)
                    Case QueryContext.TableAxisIndexEnum.TableColumnOlapDimension
                        If QT.CPColumnQueryHierarchies Is Nothing Then Exit Select
                        If QT.CPColumnQueryHierarchies.Count <= 0 Then Exit Select
                        Dim hierarchies As CPStrings = New CPStrings
                        For Each heirarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In QT.CPColumnQueryHierarchies
                            hierarchies.Add(heirarchy.UniqueName)
                        Next
                        strIn = QT.QueryAxisObjects(QueryContext.TableAxisIndexEnum.TableColumnOlapDimension).GetDescendantMemberString(mvarCurrentCube.GetParentHeirarchyUniqueName(objTableMember), deepLevel.UniqueName, objTableMember.UniqueName, QT.CPColumnQueryHierarchies.Count, isExpand, isH)
                        dimensionProperty = QT.GetInsertDimensionMdx(QT.CPColumnQueryHierarchies.Item(mvarCurrentCube.GetParentHeirarchyUniqueName(objTableMember)), hierarchies, strIn, "", QueryContext.TableAxisIndexEnum.TableColumnOlapDimension, True, True)
                End Select

            ' Same steps as the parent QueryTableParserMember case, but with the member read from
            ' the grandparent item.
            Case (toolStripMenuItem.OwnerItem.OwnerItem IsNot Nothing) AndAlso (toolStripMenuItem.OwnerItem.OwnerItem.Tag.GetType Is GetType(QueryTableParserMember))
                Dim objTableMember As QueryTableParserMember = toolStripMenuItem.OwnerItem.OwnerItem.Tag
                If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.DDMember)
                mvarQueryInternalBase.ShortName = objTableMember.Caption + ", " + deepLevel.Caption
                mvarQueryInternalBase.ItemUniqueName = deepLevel.UniqueName
                mvarQueryInternalBase.FriendlyName = "DD " + My.Resources.CubePlayerLocalization.Z0007_MEMBER + "(" + mvarQueryInternalBase.ShortName + ")"
                Select Case objTableMember.TableAxisIndex
                    Case QueryContext.TableAxisIndexEnum.TableRowOlapDimension
                        Dim sX As New CPStrings
                        QT.ExtractRowDimensions(sX, True)
                        strIn = QT.QueryAxisObjects(QueryContext.TableAxisIndexEnum.TableRowOlapDimension).GetDescendantMemberString(objTableMember.HierarchyUniqueName, deepLevel.UniqueName, objTableMember.UniqueName, QT.CPRowQueryHierarchies.Count, isExpand, isH)
                        dimensionProperty = QT.GetInsertDimensionMdx(objTableMember.Level.Heirarchy, sX, strIn, "", QueryContext.TableAxisIndexEnum.TableRowOlapDimension, True, True)
                    Case QueryContext.TableAxisIndexEnum.TableColumnOlapDimension
                        Dim sX As New CPStrings
                        QT.ExtractColumnDimensions(sX, True)
                        strIn = QT.QueryAxisObjects(QueryContext.TableAxisIndexEnum.TableColumnOlapDimension).GetDescendantMemberString(objTableMember.HierarchyUniqueName, deepLevel.UniqueName, objTableMember.UniqueName, QT.CPColumnQueryHierarchies.Count, isExpand, isH)
                        dimensionProperty = QT.GetInsertDimensionMdx(objTableMember.Level.Heirarchy, sX, strIn, "", QueryContext.TableAxisIndexEnum.TableColumnOlapDimension, True, True)
                End Select

            ' Same steps as the parent ADOMD Member case, but with the member read from the
            ' grandparent item.
            Case (toolStripMenuItem.OwnerItem.OwnerItem IsNot Nothing) AndAlso (toolStripMenuItem.OwnerItem.OwnerItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member))
                Dim objTableMember As Microsoft.AnalysisServices.AdomdClient.Member = toolStripMenuItem.OwnerItem.OwnerItem.Tag
                If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.DDMember)
                mvarQueryInternalBase.ShortName = objTableMember.Caption + ", " + deepLevel.Caption
                mvarQueryInternalBase.ItemUniqueName = deepLevel.UniqueName
                mvarQueryInternalBase.FriendlyName = "DD " + My.Resources.CubePlayerLocalization.Z0007_MEMBER + "(" + mvarQueryInternalBase.ShortName + ")"
                Select Case GetTableAxisIndex(objTableMember)
                    Case QueryContext.TableAxisIndexEnum.TableRowOlapDimension
                        If QT.CPRowQueryHierarchies Is Nothing Then Exit Select
                        If QT.CPRowQueryHierarchies.Count <= 0 Then Exit Select
                        Dim hierarchies As CPStrings = New CPStrings
                        For Each heirarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In QT.CPRowQueryHierarchies
                            hierarchies.Add(heirarchy.UniqueName)
                        Next
                        strIn = QT.QueryAxisObjects(QueryContext.TableAxisIndexEnum.TableRowOlapDimension).GetDescendantMemberString(mvarCurrentCube.GetParentHeirarchyUniqueName(objTableMember), deepLevel.UniqueName, objTableMember.UniqueName, QT.CPRowQueryHierarchies.Count, isExpand, isH)
                        dimensionProperty = QT.GetInsertDimensionMdx(QT.CPRowQueryHierarchies.Item(mvarCurrentCube.GetParentHeirarchyUniqueName(objTableMember)), hierarchies, strIn, "", QueryContext.TableAxisIndexEnum.TableRowOlapDimension, True, True)
                    Case QueryContext.TableAxisIndexEnum.TableColumnOlapDimension
                        If QT.CPColumnQueryHierarchies Is Nothing Then Exit Select
                        If QT.CPColumnQueryHierarchies.Count <= 0 Then Exit Select
                        Dim hierarchies As CPStrings = New CPStrings
                        For Each heirarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In QT.CPColumnQueryHierarchies
                            hierarchies.Add(heirarchy.UniqueName)
                        Next

                        strIn = QT.QueryAxisObjects(QueryContext.TableAxisIndexEnum.TableColumnOlapDimension).GetDescendantMemberString(mvarCurrentCube.GetParentHeirarchyUniqueName(objTableMember), deepLevel.UniqueName, objTableMember.UniqueName, QT.CPColumnQueryHierarchies.Count, isExpand, isH)
                        dimensionProperty = QT.GetInsertDimensionMdx(QT.CPColumnQueryHierarchies.Item(mvarCurrentCube.GetParentHeirarchyUniqueName(objTableMember)), hierarchies, strIn, "", QueryContext.TableAxisIndexEnum.TableColumnOlapDimension, True, True)
                End Select
        End Select
        ' Cell properties are appended only when a query was built and QT has a non-empty clause;
        ' for example, "SELECT ... FROM [Cube]" becomes that text, two line breaks, "CELL
        ' PROPERTIES", a line break, then the clause.
        If Not String.IsNullOrEmpty(dimensionProperty) Then
            If QT.CellPropertiesClause <> "" Then dimensionProperty &= vbNewLine & vbNewLine & "CELL PROPERTIES" & vbNewLine & QT.CellPropertiesClause
        End If

        ' The base query is saved before AdditionalRowsAndColumnsCalculation extends it. That
        ' saved value is what the next drill reads at the top of this method, so each drill starts
        ' from a query without the added rows and columns.
        If TestingMod_SumAndAverage Then
            If QT.TableOperationsList.Count > 0 Then
                Me.IQueryTableStyle.SetValue("TableOperationsBaseMDX", dimensionProperty)
                Me.TableOperationsBaseMDX = dimensionProperty
                ' The returned text, with the operations applied, replaces the query that will be
                ' executed.
                dimensionProperty = AdditionalRowsAndColumnsCalculation(sender, e, QT, dimensionProperty)
            End If
        End If

        ' Runs the final query. If no branch built one, dimensionProperty is still empty at this
        ' point and is passed on as it is.
        LetsExecute(dimensionProperty)
    End Sub

#End Region

End Class
End Namespace
