' Builds and runs MDX for the cube player's table when a filter is removed or when a table member
' is turned into a filter. OnRemoveFilter2005 does one of two things: it hands the request to the
' designer through DesignerCommandClick, or it rebuilds the current query from QueryTableResult's
' WITH, axis, cube and cell-property parts with a new WHERE slicer from GetWhereClause2005, then
' records a QueryHistory entry and executes the query. The two context-menu handlers unpack the
' filter object kept in a ToolStripMenuItem's Tag and forward it to OnRemoveFilter2005 or
' OnReplaceFilter. The two GetFilterMdx overloads build a query that swaps one axis for the filter
' set from GetFilterMdxCommand and keeps the other axis and the WHERE clause. They also drop the
' filtered calculated member from the WITH section when nothing else uses it. Each query is built
' as pipe-separated fragments and passed through CommonRoutines.OptimizeMdxCommand.
Imports System
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Resources

Imports GarroTix.Output
Imports GarroTix.UI.Misc
Imports GarroTix.WinForms
Imports C1.C1Preview
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Util
Imports C1.Win.C1FlexGrid.Classic
Imports C1.Win.C1FlexGrid.Util.Printing

Imports GarroTix.AdomdConstants
Imports GarroTix.Excel
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements QueryContext.IQueryGridSyle
#Region "Variables"
#End Region
#Region "Functions"
    Public Sub OnRemoveFilter2005(ByRef MyTableFillters As QueryContext.QueryTableFilters)
        Dim mystr As String = ""
        Dim myfiltermdx As String = ""
        Dim myWithXpths As String = ""
        Dim myFiltersXpths As String = ""
        Dim talam As Boolean = False
        Try
            ' IsItDesigner is read right after CheckForDesigner; when it is set, no MDX is built
            ' here and the request goes to DesignerCommandClick instead.
            CheckForDesigner()
            ' raising the function to interact with Cp-Designer
            If IsItDesigner = True Then
                Dim myDrillOnMem As String = ""
                Dim myCPStrings As New GarroTix.Strings.CPStrings
                Try
                    ' The flag is cleared before dispatching, so a later call takes the designer
                    ' path only if the flag is set again.
                    IsItDesigner = False

                    ' Only the first filter's hierarchy is sent to the designer; a null or empty
                    ' collection ends the call without a command.
                    If Not MyTableFillters Is Nothing AndAlso MyTableFillters.Count > 0 Then
                        myDrillOnMem = MyTableFillters(0).Heirarchy.UniqueName
                    Else
                        Exit Sub
                    End If
                    ' The measure variant is picked when the hierarchy unique name contains
                    ' measuresHUn, ignoring case; any other hierarchy sends "RemoveFilter".
                    If myDrillOnMem.ToUpper.Contains(measuresHUn.ToUpper) Then
                        DesignerCommandClick(Nothing, Nothing, "RemoveFilterMeasure", False, myDrillOnMem, Nothing, "200", "", Nothing, Nothing)
                    Else
                        DesignerCommandClick(Nothing, Nothing, "RemoveFilter", False, myDrillOnMem, Nothing, "200", "", Nothing, Nothing)
                    End If
                Catch ex As Exception
                    GarroTix.Orion.Utility.E(ex)
                End Try
                Exit Sub
            End If

            ' These guards matter because the history code after the Try indexes
            ' MyTableFillters(0).
            If MyTableFillters Is Nothing Then Exit Sub
            If MyTableFillters.Count <= 0 Then Exit Sub

            ' The WITH section is written only if some calculated member, paired with some filter,
            ' has a different unique name (compared ignoring case); when it is written, the whole
            ' original WithClause is used and myWithXpths only acts as that flag.
            If QueryTableResult.WithClause <> "" Then
                QueryTableResult.ExtractWithMembers()
                If QueryTableResult.QueryWithMembers.Count > 0 Then
                    For Each MyQueryWithMember As QueryContext.QueryWithMember In QueryTableResult.QueryWithMembers
                        For Each MyQueryTableFilter As QueryTableFilter In MyTableFillters
                            If Not MyQueryWithMember.UniqueName.ToUpper.Equals(MyQueryTableFilter.UniqueName.ToUpper) Then
                                myWithXpths &= " " & MyQueryWithMember.expression & "|"
                            End If
                        Next
                    Next
                End If
                If Not myWithXpths = "" Then
                    mystr &= "WITH|" & QueryTableResult.WithClause & "|"
                End If
            End If

            ' The axis clauses are reused unchanged. For example, axis 0 "X", no axis 1, cube
            ' "[C]" and slicer "A" give "SELECT|X|ON AXIS(0)|FROM|[C]|WHERE|(|A|)" before
            ' optimisation.
            mystr &= "SELECT|"
            ' QueryAxisObjects(0) is indexed without a count check, so at least one axis must
            ' exist; otherwise the Catch empties mystr.
            mystr &= QueryTableResult.QueryAxisObjects(0).AxisClause & "|"
            mystr &= "ON AXIS(0)|"

            If QueryTableResult.QueryAxisObjects.Count > 1 Then
                mystr &= ",|"
                mystr &= QueryTableResult.QueryAxisObjects(1).AxisClause & "|"
                mystr &= "ON AXIS(1)|"
            End If

            mystr &= "FROM|"
            mystr &= QueryTableResult.CubeName & "|"

            ' GetWhereClause2005 builds the new slicer from the filters passed in; if it returns
            ' an empty string, the query has no WHERE clause.
            myFiltersXpths = GetWhereClause2005(MyTableFillters)
            If Not myFiltersXpths = "" Then
                mystr &= "WHERE|(|" & myFiltersXpths
                mystr &= "|)"
            End If
            ' CELL PROPERTIES is appended after optimisation, joined with CRLFs rather than pipes,
            ' so OptimizeMdxCommand never sees that section.
            mystr = CommonRoutines.OptimizeMdxCommand(mystr)

            If Not QueryTableResult.CellPropertiesClause = "" Then
                mystr &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & QueryTableResult.CellPropertiesClause
            End If
        Catch ex As Exception
            ' Any failure is logged and the query is dropped, but the history entry below is still
            ' created.
            GarroTix.Orion.Utility.E(ex)
            mystr = ""
        End Try
        ' A new history entry replaces mvarQueryInternalBase and is named after the first filter's
        ' caption, e.g. "AddRemoveMembers ( 2004 )" for a caption of "2004".
        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.AddRemoveMembers)
        mvarQueryInternalBase.ShortName = MyTableFillters(0).Caption
        mvarQueryInternalBase.ItemUniqueName = MyTableFillters(0).UniqueName
        mvarQueryInternalBase.FriendlyName = "AddRemoveMembers ( " & mvarQueryInternalBase.ShortName & " )"
        ' A query is executed only when it was built without error.
        If Not mystr = "" Then
            ExecuteInternalQuery(mystr, False)
        End If
    End Sub

    ''' <summary>
    ''' Context-menu handler for removing filters; the menu item's Tag must hold a QueryTableFilters
    ''' collection.
    ''' </summary>
    Private Sub OnRemoveFilter2005Clicked(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim myTableCellXpath As String = String.Empty
        Dim myTableCellFilter As QueryTableFilters
        If sender Is Nothing Then Exit Sub
        ' The Is test compares exact runtime types, so subclasses of ToolStripMenuItem or of
        ' QueryTableFilters are ignored.
        If Not sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub
        Dim MyQueryMenuItem As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        If MyQueryMenuItem Is Nothing Then Exit Sub
        If MyQueryMenuItem.Tag Is Nothing Then Exit Sub
        If Not MyQueryMenuItem.Tag.GetType Is GetType(QueryTableFilters) Then Exit Sub
        myTableCellFilter = Nothing
        Try
            myTableCellFilter = CType(MyQueryMenuItem.Tag, QueryTableFilters)
            If myTableCellFilter Is Nothing Then Exit Sub
            If myTableCellFilter.Count <= 0 Then Exit Sub
            ' Exceptions from the removal are swallowed here, in addition to the logging done
            ' inside OnRemoveFilter2005.
            OnRemoveFilter2005(myTableCellFilter)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Context-menu handler for replacing a filter; here the Tag holds a single QueryTableFilter,
    ''' not a collection.
    ''' </summary>
    Private Sub OnReplaceFilter2005Clicked(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim myTableCellXpath As String = String.Empty
        If sender Is Nothing Then Exit Sub
        If Not sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub
        Dim MyQueryMenuItem As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        If MyQueryMenuItem Is Nothing Then Exit Sub
        If MyQueryMenuItem.Tag Is Nothing Then Exit Sub
        If Not MyQueryMenuItem.Tag.GetType Is GetType(QueryTableFilter) Then Exit Sub
        Dim myTableCellFilter As QueryTableFilter = Nothing
        Try
            myTableCellFilter = CType(MyQueryMenuItem.Tag, QueryTableFilter)
        Catch ex As Exception
        End Try
        If myTableCellFilter Is Nothing Then Exit Sub
        ' A filter without a Level is ignored, because OnReplaceFilter needs the level together
        ' with the member's unique name.
        If Not myTableCellFilter.Level Is Nothing Then
            OnReplaceFilter(myTableCellFilter.Level, myTableCellFilter.UniqueName)

        End If
    End Sub

    ''' <summary>
    ''' Returns a full query in which the parser member's axis is replaced by its filter set, or an
    ''' empty string when GetFilterMdxCommand yields nothing.
    ''' </summary>
    Private Function GetFilterMdx(ByVal MyMdxTableCellMember As QueryContext.QueryTableParserMember) As String
        Dim myfiltermdx As String = ""
        Dim myTabelCellMdx As String = ""
        Dim myWithXpths As String = ""
        myfiltermdx = QueryTableResult.GetFilterMdxCommand(MyMdxTableCellMember)
        If Not myfiltermdx = "" Then
            If Not QueryTableResult.WithClause = "" Then
                myWithXpths = QueryTableResult.WithClause
            End If
            If Not myWithXpths = "" Then
                Dim myExpressionUniqueName As String = ""
                Try
                    ' ExtractWithMembers refills QueryWithMembers, and the Remove below changes
                    ' that shared collection on QueryTableResult itself.
                    QueryTableResult.ExtractWithMembers()
                    If QueryTableResult.QueryWithMembers.Count <= 0 Then Exit Try
                    Dim myOutCellProperties As New GarroTix.Strings.CPStrings
                    ' The pruning happens only when the clicked member is itself a calculated
                    ' member in the WITH section.
                    If Not QueryTableResult.QueryWithMembers(MyMdxTableCellMember.UniqueName) Is Nothing Then
                        Dim myTalam As Boolean = False
                        ' The member is kept if any other calculated member's expression contains
                        ' its unique name (case-sensitive). For example, if B's expression uses A,
                        ' filtering on A keeps A because B depends on it.
                        If QueryTableResult.QueryWithMembers.Count > 1 Then
                            For mycount As Integer = 0 To QueryTableResult.QueryWithMembers.Count - 1
                                If Not QueryTableResult.QueryWithMembers.Item(mycount).UniqueName.Equals(MyMdxTableCellMember.UniqueName) Then
                                    myExpressionUniqueName = QueryTableResult.QueryWithMembers.Item(mycount).expression
                                    If myExpressionUniqueName.Contains(MyMdxTableCellMember.UniqueName) Then
                                        myTalam = True
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                        If myTalam = False Then
                            myOutCellProperties.Add(MyMdxTableCellMember.UniqueName)
                        End If
                    End If
                    ' If nothing is to be removed, myWithXpths keeps the original WithClause text.
                    If myOutCellProperties.Count = 0 Then Exit Try
                    For myCount As Integer = 0 To myOutCellProperties.Count - 1
                        If Not QueryTableResult.QueryWithMembers.Item(myOutCellProperties(myCount)) Is Nothing Then
                            QueryTableResult.QueryWithMembers.Remove(QueryTableResult.QueryWithMembers.Item(myOutCellProperties(myCount)))
                        End If
                    Next
                    ' The WITH text is rebuilt from the remaining members' expressions, each
                    ' prefixed by a space and ended by a pipe; if none remain, no WITH is written.
                    myWithXpths = ""
                    If QueryTableResult.QueryWithMembers.Count > 0 Then
                        For Each MyQueryWithMember As QueryContext.QueryWithMember In QueryTableResult.QueryWithMembers
                            myWithXpths &= " " & MyQueryWithMember.expression & "|"
                        Next
                    End If
                Catch ex As Exception
                    ' If extraction or pruning fails, the query is built with no WITH section at
                    ' all.
                    myWithXpths = ""
                End Try

                If Not myWithXpths = "" Then
                    myTabelCellMdx &= "WITH|" & myWithXpths & "|"
                End If
            End If

            myTabelCellMdx &= "SELECT|"
            ' Only the member's own axis gets the filter set; the other axis keeps its original
            ' clause. A TableAxisIndex that is neither column nor row leaves SELECT with no axes.
            Select Case MyMdxTableCellMember.TableAxisIndex
                Case QueryContext.TableAxisIndexEnum.ColumnAxis
                    If QueryTableResult.QueryAxisObjects.Count > 0 Then
                        ' NON EMPTY is kept by checking the first nine characters of the trimmed
                        ' original clause, ignoring case, so "  non empty {...}" still matches.
                        If Microsoft.VisualBasic.Left(Trim(QueryTableResult.QueryAxisObjects(0).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") Then
                            myTabelCellMdx &= "NON EMPTY|"
                        End If
                    End If
                    myTabelCellMdx &= myfiltermdx
                    myTabelCellMdx &= "|ON AXIS(0)|"

                    If QueryTableResult.QueryAxisObjects.Count > 1 Then
                        myTabelCellMdx &= ",|"
                        myTabelCellMdx &= QueryTableResult.QueryAxisObjects(1).AxisClause & "|"
                        myTabelCellMdx &= "ON AXIS(1)|"
                    End If
                Case QueryContext.TableAxisIndexEnum.RowAxis
                    ' On the row path axis 0 is indexed without a count check, so a row-axis
                    ' member assumes a column axis exists.
                    myTabelCellMdx &= QueryTableResult.QueryAxisObjects(0).AxisClause & "|"
                    myTabelCellMdx &= "ON AXIS(0),|"
                    If QueryTableResult.QueryAxisObjects.Count > 1 Then
                        If Microsoft.VisualBasic.Left(Trim(QueryTableResult.QueryAxisObjects(1).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") Then
                            myTabelCellMdx &= "NON EMPTY|"
                        End If
                    End If
                    myTabelCellMdx &= myfiltermdx
                    myTabelCellMdx &= "|"
                    myTabelCellMdx &= "ON AXIS(1)|"
            End Select
            myTabelCellMdx &= "FROM|"
            myTabelCellMdx &= QueryTableResult.CubeName & "|"
            ' The original WHERE clause is copied as it stands, without the parentheses that
            ' OnRemoveFilter2005 adds around its own slicer.
            If Not QueryTableResult.WhereClause = "" Then
                myTabelCellMdx &= "WHERE|" & QueryTableResult.WhereClause
            End If
            myTabelCellMdx = CommonRoutines.OptimizeMdxCommand(myTabelCellMdx)
        End If
        Return myTabelCellMdx
    End Function

    ''' <summary>
    ''' Same construction as the parser-member overload, but for an ADOMD member. The axis comes
    ''' from GetTableAxisIndex, and the work can target another QueryTableResult.
    ''' </summary>
    Protected Function GetFilterMdx(ByRef MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member, Optional ByVal newQTR As QueryContext.QueryTableResult = Nothing) As String
        Dim myfiltermdx As String = ""
        Dim myTabelCellMdx As String = ""
        Dim myWithXpths As String = ""
        ' With no explicit result object, the control's current QueryTableResult is read and its
        ' QueryWithMembers may be pruned.
        If newQTR Is Nothing Then newQTR = QueryTableResult
        myfiltermdx = newQTR.GetFilterMdxCommand(MyAdomdMember, GetTableAxisIndex(MyAdomdMember))
        If Not myfiltermdx = "" Then
            If Not newQTR.WithClause = "" Then
                myWithXpths = newQTR.WithClause
            End If
            If Not myWithXpths = "" Then
                Dim myExpressionUniqueName As String = ""
                Try
                    newQTR.ExtractWithMembers()
                    If newQTR.QueryWithMembers.Count <= 0 Then Exit Try
                    Dim myOutCellProperties As New GarroTix.Strings.CPStrings
                    ' The dependency check and removal match those of the other overload, keyed
                    ' here on the ADOMD member's UniqueName.
                    If Not newQTR.QueryWithMembers(MyAdomdMember.UniqueName) Is Nothing Then
                        Dim myTalam As Boolean = False
                        If newQTR.QueryWithMembers.Count > 1 Then
                            For mycount As Integer = 0 To newQTR.QueryWithMembers.Count - 1
                                If Not newQTR.QueryWithMembers.Item(mycount).UniqueName.Equals(MyAdomdMember.UniqueName) Then
                                    myExpressionUniqueName = newQTR.QueryWithMembers.Item(mycount).expression
                                    If myExpressionUniqueName.Contains(MyAdomdMember.UniqueName) Then
                                        myTalam = True
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                        If myTalam = False Then
                            myOutCellProperties.Add(MyAdomdMember.UniqueName)
                        End If
                    End If
                    If myOutCellProperties.Count = 0 Then Exit Try
                    For myCount As Integer = 0 To myOutCellProperties.Count - 1
                        If Not newQTR.QueryWithMembers.Item(myOutCellProperties(myCount)) Is Nothing Then
                            ' Removal changes newQTR's collection, so a caller-supplied result
                            ' object is also changed by this call.
                            newQTR.QueryWithMembers.Remove(newQTR.QueryWithMembers.Item(myOutCellProperties(myCount)))
                        End If
                    Next
                    myWithXpths = ""
                    If newQTR.QueryWithMembers.Count > 0 Then
                        For Each MyQueryWithMember As QueryContext.QueryWithMember In newQTR.QueryWithMembers
                            myWithXpths &= " " & MyQueryWithMember.expression & "|"
                        Next
                    End If
                Catch ex As Exception
                    myWithXpths = ""
                End Try

                If Not myWithXpths = "" Then
                    myTabelCellMdx &= "WITH|" & myWithXpths & "|"
                End If
            End If

            myTabelCellMdx &= "SELECT|"
            ' GetTableAxisIndex is called a second time here, so it must return the same value it
            ' gave for GetFilterMdxCommand above.
            Select Case GetTableAxisIndex(MyAdomdMember)
                Case QueryContext.TableAxisIndexEnum.ColumnAxis
                    If newQTR.QueryAxisObjects.Count > 0 Then
                        If Microsoft.VisualBasic.Left(Trim(newQTR.QueryAxisObjects(0).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") Then
                            myTabelCellMdx &= "NON EMPTY|"
                        End If
                    End If
                    myTabelCellMdx &= myfiltermdx
                    myTabelCellMdx &= "|ON AXIS(0)|"

                    If newQTR.QueryAxisObjects.Count > 1 Then
                        myTabelCellMdx &= ",|"
                        myTabelCellMdx &= newQTR.QueryAxisObjects(1).AxisClause & "|"
                        myTabelCellMdx &= "ON AXIS(1)|"
                    End If
                Case QueryContext.TableAxisIndexEnum.RowAxis
                    ' The column axis is copied unchanged, and the filter set goes on axis 1 with
                    ' any NON EMPTY prefix from the original row clause.
                    myTabelCellMdx &= newQTR.QueryAxisObjects(0).AxisClause & "|"
                    myTabelCellMdx &= "ON AXIS(0),|"
                    If newQTR.QueryAxisObjects.Count > 1 Then
                        If Microsoft.VisualBasic.Left(Trim(newQTR.QueryAxisObjects(1).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") Then
                            myTabelCellMdx &= "NON EMPTY|"
                        End If
                    End If
                    myTabelCellMdx &= myfiltermdx
                    myTabelCellMdx &= "|"
                    myTabelCellMdx &= "ON AXIS(1)|"
            End Select
            myTabelCellMdx &= "FROM|"
            myTabelCellMdx &= newQTR.CubeName & "|"
            ' The WHERE clause comes from newQTR, so the slicer matches the result object the
            ' query was built from.
            If Not newQTR.WhereClause = "" Then
                myTabelCellMdx &= "WHERE|" & newQTR.WhereClause
            End If
            myTabelCellMdx = CommonRoutines.OptimizeMdxCommand(myTabelCellMdx)
        End If
        Return myTabelCellMdx
    End Function
#End Region

End Class
End Namespace
