' Replaces a slicer filter on the cube player's table view. A dimension selection dialog is seeded
' from the current query's dimensions and any existing filter members, and its results are read
' back once it closes. In designer mode the chosen filter member unique names go to
' DesignerCommandClick. Otherwise an MDX string is rebuilt from "|" separated tokens (WITH, SELECT
' axes, FROM, WHERE), or produced by GetAddDimensionMdx, and then passed through
' OptimizeMdxCommand. Finally a ReplaceFilter QueryHistory entry is recorded and the query is
' executed. The shared state is QueryTableResult, mvarCurrentCube, WithMembersCollection,
' IsItDesigner and mvarQueryInternalBase.
#Region " Imports "

Imports GarroTix.Orion.Core
Imports GarroTix.Orion
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Orion.Windows.Forms.Tooltips
Imports GarroTix.Orion.Utility

Imports System.Resources

#End Region
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region " Member fields "

#Region " View Mode Changes "

#End Region

#Region " Run Time Context Menus "

#Region " Replace Filter "

    ''' <summary>
    ''' Returns silently when there is no query result, current cube or cell set. MyUniqueName
    ''' identifies the existing WITH member that belongs to the filter being replaced.
    ''' </summary>
    Private Sub OnReplaceFilter_New(ByRef MyLevel As Level, ByVal MyUniqueName As String)
        Dim MyQueryString As String = ""
        Dim MyWithQueryString As String = ""
        Dim TableAxisIndex As TableAxisIndexEnum
        'Get The attached QueryStrings collection
        Dim MyQueryStrings As QueryStrings = Nothing
        Dim WithQueryStrings As QueryStrings = Nothing
        Dim QueryWhereClause As String = ""
        Dim QueryWithClause As String = ""
        Dim FilterAxisParserObjects As ParserObjects = Nothing
        Dim CurrentHeirarchy As Heirarchy = Nothing
        'Get the CubePlayer Dimensions
        If QueryTableResult Is Nothing Then Exit Sub
        If mvarCurrentCube Is Nothing Then Exit Sub
        If QueryTableResult.CellSet Is Nothing Then Exit Sub

        ' Fills the two ByRef collections with the dimensions of the current query and of its WITH
        ' clause, so the dialog can show what is already in use.
        QueryTableResult.GetDimensions(MyQueryStrings, WithQueryStrings)
        Dim mySelectDimension As New DialogSelectDimension(mvarCurrentCube, True)
        'set the image list for the DialogSelectDimension
        mySelectDimension.TreeViewDimensions.ImageList = Me.ImageList16Olap
        mySelectDimension.TreeViewControl.ImageList = Me.ImageList16Olap
        mySelectDimension.TreeViewLevel.ImageList = Me.ImageList16Olap
        mySelectDimension.ImageList16 = Me.ImageList16
        mySelectDimension.ImageList16Olap = Me.ImageList16Olap
        mySelectDimension.InitialiseControlState(MyQueryStrings, WithQueryStrings)

        ' Existing filter members are loaded into the dialog only when the current query already
        ' has a WHERE clause.
        If QueryTableResult.WhereClause <> "" Then mySelectDimension.InitialiseFilterMembers(QueryTableResult.CellSet.FilterAxis, MyLevel)

        mySelectDimension.AddFilter(MyLevel)

        mySelectDimension.ShowDialog(Me)

        ' Every dialog result is captured here, because the dialog is disposed straight
        ' afterwards. On cancel, these locals keep their initial values.
        If mySelectDimension.DialogOk Then
            MyQueryString = mySelectDimension.MdxCommand
            TableAxisIndex = mySelectDimension.TableAxisIndex

            If QueryTableResult.WhereClause <> "" Then
                ' Rebuilds the slicers already in the query, minus the replaced one, so they can
                ' be put back into the new WHERE clause.
                QueryWhereClause = mySelectDimension.GetWhereClause(QueryTableResult, MyLevel, MyUniqueName)
            End If

            If TableAxisIndex = TableAxisIndexEnum.FilterAxis Then
                FilterAxisParserObjects = mySelectDimension.FilterParserObjects
            End If

            QueryWithClause = mySelectDimension.WithMemberExpression

            CurrentHeirarchy = mySelectDimension.Heirarchy
        End If

        mySelectDimension.Close()
        mySelectDimension.Dispose()
        mySelectDimension = Nothing

        CheckForDesigner()

        ' In designer mode no MDX is built. The flag is cleared first, and the chosen member
        ' unique names are handed to DesignerCommandClick. If there are no filter parser objects,
        ' the method returns without calling it.
        If IsItDesigner Then
            Dim HUN As String
            Dim aCollection As CPStrings

            HUN = MyLevel.HierarchyUniqueName
            aCollection = New CPStrings
            Try
                IsItDesigner = False

                If Not FilterAxisParserObjects Is Nothing AndAlso FilterAxisParserObjects.Count > 0 Then

                    Dim aUniqueName As String = ""
                    ' The hierarchy unique name is taken from the first parser object, so all
                    ' chosen members are assumed to belong to one hierarchy.
                    HUN = FilterAxisParserObjects(0).HierarchyUniqueName

                    For i As Integer = 0 To FilterAxisParserObjects.Count - 1
                        aUniqueName = FilterAxisParserObjects(i).UniqueName
                        aCollection.Add(aUniqueName)
                    Next
                Else
                    Exit Sub
                End If
                ' The check is case-insensitive. For example, HUN "[Measures]" against measuresHUn
                ' "[measures]" matches, so the "ReplaceFilterMeasure" command is sent instead of
                ' "ReplaceFilter".
                If HUN.ToUpper.Contains(measuresHUn.ToUpper) Then
                    DesignerCommandClick(aCollection, Nothing, "ReplaceFilterMeasure", False, HUN, Nothing, "201", "", Nothing, Nothing)
                Else
                    DesignerCommandClick(aCollection, Nothing, "ReplaceFilter", False, HUN, Nothing, "201", "", Nothing, Nothing)
                End If
            Catch ex As Exception
                E(ex)
            End Try


            ' The designer path always ends here, so nothing below runs in designer mode.
            Exit Sub
        End If


        Dim MyFilter As String = ""

        ' A filter-axis choice builds the whole MDX statement by hand. It needs at least one
        ' parser object.
        If TableAxisIndex = TableAxisIndexEnum.FilterAxis Then
            If FilterAxisParserObjects Is Nothing Then Exit Sub
            If FilterAxisParserObjects.Count <= 0 Then Exit Sub

            Dim aHeirarchyString As String = ""
            Dim parser As New ParserDesigner(True, True)
            parser.measuresHUN = measuresHUn
            ' MyFilter holds the slicer text generated from the chosen members. It is reused later
            ' as the history entry's short name.
            MyFilter = parser.WhereClause(FilterAxisParserObjects, False)

            Dim filterOkFilterTupleMembers As New ParserFilterMembers
            If Not parser.ParserFilterMembers Is Nothing AndAlso parser.ParserFilterMembers.Count > 0 Then
                ' WithMembersCollection entries are three parts joined by "||€€||€€||". The first
                ' entry whose middle part equals MyUniqueName is removed, which drops the old
                ' filter's calculated member. Entries that do not have exactly three parts are
                ' skipped.
                If QueryTableResult.WithClause <> "" Then ParseWithMembers()

                For i As Integer = 0 To WithMembersCollection.StringsCount - 1
                    Dim PosArray As String() = Split(WithMembersCollection.Item(i), "||€€||€€||")
                    If PosArray.Length = 3 Then
                        If PosArray(1) = MyUniqueName Then
                            ' Exit For right after the removal, so the loop never indexes past the
                            ' shortened collection.
                            WithMembersCollection.Remove(WithMembersCollection.Item(i))
                            Exit For
                        End If
                    End If
                Next

                For Each subFilter As ParserFilterMember In parser.ParserFilterMembers
                    filterOkFilterTupleMembers.Add(subFilter)
                Next
            Else
                ' The same removal is done when the parser produced no filter members, so the old
                ' WITH member is dropped either way.
                If QueryTableResult.WithClause <> "" Then ParseWithMembers()
                For i As Integer = 0 To WithMembersCollection.StringsCount - 1
                    Dim PosArray As String() = Split(WithMembersCollection.Item(i), "||€€||€€||")
                    If PosArray.Length = 3 Then
                        If PosArray(1) = MyUniqueName Then
                            WithMembersCollection.Remove(WithMembersCollection.Item(i))
                            Exit For
                        End If
                    End If
                Next
            End If
            ' A WITH command for the filter tuple is generated only when the parser returned
            ' filter members.
            If Not filterOkFilterTupleMembers Is Nothing AndAlso filterOkFilterTupleMembers.Count > 0 Then
                aHeirarchyString = parser.GetFilterWithCommand(filterOkFilterTupleMembers)
            End If

            Dim aWithCommand As String = ""

            For i As Integer = 0 To WithMembersCollection.StringsCount - 1
                Dim PosArray As String() = Split(WithMembersCollection.Item(i), "||€€||€€||")
                If PosArray.Length = 3 Then
                    ' Each remaining entry is rebuilt as first part|second part|AS|third part|,
                    ' keeping the "|" token separator.
                    aWithCommand = aWithCommand & PosArray(0) & "|" & PosArray(1) & "|AS|" & PosArray(2) & "|"
                End If
            Next
            aWithCommand = aWithCommand & aHeirarchyString
            ' Line breaks inside generated expressions become separators, so the whole command
            ' uses one token delimiter.
            aWithCommand = aWithCommand.Replace(ControlChars.NewLine, "|")
            If aWithCommand <> "" Then
                MyWithQueryString = MyWithQueryString & "WITH" & "|" & aWithCommand & "|"
            Else
                If aHeirarchyString <> "" Then MyWithQueryString = MyWithQueryString & "WITH" & "|" & aHeirarchyString & "|"
            End If
            MyWithQueryString = MyWithQueryString & "SELECT|"

            ' Without at least one query axis, the method exits before recording history or
            ' executing.
            If QueryTableResult.QueryAxisObjects.Count <= 0 Then
                Exit Sub
            Else
                ' Only axes 0 and 1 are carried over. Any further axis clauses are not added to
                ' the rebuilt query.
                MyWithQueryString = MyWithQueryString & QueryTableResult.QueryAxisObjects(0).AxisClause & "|"
            End If

            MyWithQueryString = MyWithQueryString & "ON AXIS(0)|"

            If QueryTableResult.QueryAxisObjects.Count > 1 Then
                MyWithQueryString = MyWithQueryString & ",|"
                MyWithQueryString = MyWithQueryString & QueryTableResult.QueryAxisObjects(1).AxisClause & "|"
                MyWithQueryString = MyWithQueryString & "ON AXIS(1)|"
            End If

            ' The cube name comes from the existing query result, so the FROM target is unchanged.
            MyWithQueryString = MyWithQueryString & "FROM|" & QueryTableResult.CubeName & "|"

            'EFF 452 Put Exiting Slicers Back In

            If QueryWhereClause <> "" Then
                ' Worked example: QueryWhereClause "[A].[x]" with MyFilter "[B].[y]" gives
                ' "WHERE|(|[A].[x],|[B].[y]||)". Without existing slicers, it would be
                ' "WHERE|(|[B].[y]|)".
                MyWithQueryString = MyWithQueryString & "WHERE|(|" & QueryWhereClause
                If MyFilter <> "" Then
                    MyWithQueryString = MyWithQueryString & ",|"
                    MyWithQueryString = MyWithQueryString & MyFilter & "|"
                End If
                MyWithQueryString = MyWithQueryString & "|)"
            Else
                If MyFilter <> "" Then
                    MyWithQueryString = MyWithQueryString & "WHERE|(|" & MyFilter
                    MyWithQueryString = MyWithQueryString & "|)"
                End If
            End If

            MyWithQueryString = OptimizeMdxCommand(MyWithQueryString)
        Else
            If MyQueryString <> "" Then
                ' For other axes, the dialog's MDX and WITH expression are merged into the current
                ' query by GetAddDimensionMdx. Nothing is built when the dialog returned no
                ' command.
                MyWithQueryString = QueryTableResult.GetAddDimensionMdx(MyLevel.Heirarchy, MyQueryString, QueryWithClause, TableAxisIndex, False, 1)
                MyWithQueryString = OptimizeMdxCommand(MyWithQueryString)
            End If
        End If

        If Not String.IsNullOrEmpty(MyWithQueryString) Then
            ' Cell properties from the original query are appended after a blank line, but only
            ' when a query was actually produced.
            If QueryTableResult.CellPropertiesClause <> "" Then
                MyWithQueryString = MyWithQueryString & ControlChars.NewLine _
                                                      & ControlChars.NewLine _
                                                      & "CELL PROPERTIES" & ControlChars.NewLine _
                                                      & QueryTableResult.CellPropertiesClause
            End If
        End If

        ' A new history entry of type ReplaceFilter replaces mvarQueryInternalBase, under the same
        ' parent as the existing histories.
        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.ReplaceFilter)

        If Not CurrentHeirarchy Is Nothing Then
            ' When the hierarchy's unique name differs from its dimension's, the names join
            ' dimension and hierarchy. Otherwise the dimension alone is used. MyFilter, when
            ' present, takes precedence as the short name.
            If CurrentHeirarchy.Dimension.UniqueName <> CurrentHeirarchy.UniqueName Then
                If MyFilter <> "" Then
                    mvarQueryInternalBase.ShortName = MyFilter
                Else
                    mvarQueryInternalBase.ShortName = CurrentHeirarchy.Dimension.Name & "." & CurrentHeirarchy.Name
                End If
                mvarQueryInternalBase.ItemUniqueName = CurrentHeirarchy.Dimension.UniqueName & "." & CurrentHeirarchy.UniqueName
                ' FriendlyName is the localized replace-filter label followed by the short name in
                ' parentheses.
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0031_REPLACE_FILTER & "(" & mvarQueryInternalBase.ShortName & ")"

            Else
                If MyFilter <> "" Then
                    mvarQueryInternalBase.ShortName = MyFilter
                Else
                    mvarQueryInternalBase.ShortName = CurrentHeirarchy.Dimension.Name
                End If
                mvarQueryInternalBase.ItemUniqueName = CurrentHeirarchy.Dimension.UniqueName
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0031_REPLACE_FILTER & "(" & mvarQueryInternalBase.ShortName & ")"

            End If
        End If

        ' The query runs only when a non-empty MDX string was produced.
        If MyWithQueryString <> "" Then ExecuteInternalQuery(MyWithQueryString, False)
    End Sub

#Region " Filter New "

    ''' <summary>
    ''' Public entry point that delegates directly to OnReplaceFilter_New with the same arguments.
    ''' </summary>
    Public Sub OnReplaceFilter(ByRef MyLevel As Level, ByVal MyUniqueName As String)
        OnReplaceFilter_New(MyLevel, MyUniqueName)
    End Sub

#End Region

#End Region

#End Region


#Region " DrillOn Level "

#End Region

#End Region

End Class
End Namespace
