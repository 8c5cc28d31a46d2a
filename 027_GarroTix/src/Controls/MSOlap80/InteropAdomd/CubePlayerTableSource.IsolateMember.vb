' Builds and runs an "isolate member" query for a cube table. A context-menu handler reads the
' member stored in the clicked menu item's Tag and chooses which QueryTableResult to base the
' query on. It then records a new QueryHistory entry and asks one of the GetIsolateCellMemberMdx
' overloads for MDX text. Each overload takes axis object 0 and axis object 1 of a
' QueryTableResult and wraps the set on the member's own axis in Filter(set,
' hierarchy.CurrentMember IS member), so only tuples for that member remain. The overloads differ
' in where the member's axis and hierarchy come from, and in which QueryTableResult supplies the
' axes, WITH, WHERE, cube name and NON EMPTY flags. Every overload returns an empty string when
' the needed axis sets are missing or the axis is neither Rows nor Columns, and the handler then
' runs no query.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource


#Region " Isolate Member "

    ''' <summary>
    ''' Handles the Isolate Member menu command. The sender must be exactly a ToolStripMenuItem
    ''' whose Tag holds a QueryTableParserMember or an AdomdClient.Member. The base result and base
    ''' MDX are chosen before the member is read, because the MDX builder needs that result. The
    ''' sum/average step runs after that, and the built query is executed last.
    ''' </summary>
    Protected Overrides Sub OnIsolateMember(ByVal sender As Object, ByVal e As System.EventArgs)
        If sender Is Nothing Then Exit Sub
        ' GetType Is compares exact runtime types, so an instance of a class derived from
        ' ToolStripMenuItem is rejected here like any other type.
        If Not sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub
        Dim myMenu As System.Windows.Forms.ToolStripMenuItem
        Dim myMdx As String
        ' Assigning the Object sender to a typed variable relies on implicit narrowing. After the
        ' exact type check above, this conversion cannot fail.
        myMenu = sender
        If myMenu Is Nothing Then Exit Sub
        ' The Tag carries the member to isolate. Without a Tag there is nothing to filter on, so
        ' the handler exits before the query history is touched.
        If myMenu.Tag Is Nothing Then Exit Sub
        Dim myQueryTableResult As QueryTableResult

        Dim e1 As String = ""
        If Not mvarQueryInternalBase Is Nothing Then
            mvarQueryInternalBase = Nothing
        End If
        ' A fresh QueryHistory of drill type UserReport, parented to mvarQueryHistories.Parent, is
        ' created on every call that gets this far. This happens before it is known whether an MDX
        ' query can be built, and the member branches below fill in its names.
        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.UserReport)
        ' When table operations are listed and the style holds a saved base MDX, the isolate query
        ' is built from a result rebuilt on that saved base instead of from the current result. If
        ' either condition fails, the current result and its OrginalMdx are used as they are.
        If Me.QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
            myMdx = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
            ' The rebuilt result uses the same selected cube and the same row and column query
            ' hierarchies as the current one, so only the MDX differs. Display mode and table
            ' operations are carried over next.
            myQueryTableResult = New QueryTableResult(Me.QueryTableResult.SelectedCube, myMdx, Me.QueryTableResult.CPRowQueryHierarchies, Me.QueryTableResult.CPColumnQueryHierarchies, False)
            myQueryTableResult.DisplayMode = Me.QueryTableResult.DisplayMode
            myQueryTableResult.TableOperationsList = Me.QueryTableResult.TableOperationsList
            ' Any exception while copying measures is swallowed. The rebuilt result may then hold
            ' only some of the measures, and the handler carries on with it.
            Try
                Dim myTableOperationsQueryMeasures As String = IQueryTableStyle.GetValue(Of String)("TableOperationsQueryMeasures")

                For Each MyQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In Me.QueryTableResult.QueryMeasures
                    ' Measures whose caption contains SUMA_STRING or AVG_STRING are left out. The
                    ' remaining measures are added in their original order.
                    If Not MyQueryMeasure.MeasureCaption.Contains(SUMA_STRING) AndAlso Not MyQueryMeasure.MeasureCaption.Contains(AVG_STRING) Then
                        myQueryTableResult.QueryMeasures.Add(MyQueryMeasure)
                    End If
                Next

            Catch ex As Exception
            End Try
        Else
            ' Without table operations or a saved base, the live result object itself is passed
            ' on. The MDX builders then read the current axes, WITH clause and WHERE clause.
            myQueryTableResult = Me.QueryTableResult
            myMdx = Me.QueryTableResult.OrginalMdx

        End If


        ' Select Case True runs the first Case whose expression is True. Both tests compare exact
        ' runtime types. A Tag of any other type falls through with e1 still empty, so no query
        ' runs, but the new history entry stays in place with its names unset.
        Select Case True
            Case myMenu.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                Dim myMember As QueryTableParserMember = myMenu.Tag
                If myMember Is Nothing Then Exit Sub
                ' The parser member carries its own axis and hierarchy, so it goes to the overload
                ' that reads TableAxisIndex and HierarchyUniqueName from the member.
                e1 = Me.GetIsolateCellMemberMdx(myMember, myQueryTableResult)
                mvarQueryInternalBase.ShortName = myMember.Caption
                mvarQueryInternalBase.ItemUniqueName = myMember.UniqueName
                ' For a member captioned "Canada", the history entry gets ShortName "Canada" and
                ' FriendlyName "Isolate Member(Canada)". ItemUniqueName keeps the member's unique
                ' name.
                mvarQueryInternalBase.FriendlyName = "Isolate Member(" & myMember.Caption & ")"

            Case myMenu.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                Dim myMember As Microsoft.AnalysisServices.AdomdClient.Member = myMenu.Tag
                ' This overload works out the axis with GetTableAxisIndex and asks mvarCurrentCube
                ' for the hierarchy. It reads axes and clauses from the base result chosen above.
                e1 = Me.GetIsolateCellMemberMdx(myMember, myQueryTableResult)
                mvarQueryInternalBase.ShortName = myMember.Caption
                mvarQueryInternalBase.ItemUniqueName = myMember.UniqueName
                mvarQueryInternalBase.FriendlyName = "Isolate Member(" & myMember.Caption & ")"

        End Select

        ' When the sum/average mode is on, the chosen base MDX is written to both the style and
        ' TableOperationsBaseMDX before the extra rows and columns are calculated. On a later call
        ' with table operations listed, the check at the top of this handler finds this saved
        ' value and rebuilds from it.
        If Me.TestingMod_SumAndAverage Then
            IQueryTableStyle.SetValue("TableOperationsBaseMDX", myMdx)
            Me.TableOperationsBaseMDX = myMdx

            myMdx = AdditionalRowsAndColumnsCalculation(sender, e, myQueryTableResult, myMdx)
        End If

        ' An empty e1 means either the Tag type was not matched or the builder found no usable
        ' axis sets. In that case ExecuteInternalQuery is not called.
        If e1 <> "" Then
            Me.ExecuteInternalQuery(e1, False)
        End If
    End Sub

    ''' <summary>
    ''' Builds isolate MDX for a table cell member from the QueryTableResult property. The member's
    ''' TableAxisIndex chooses which axis set is filtered, and its HierarchyUniqueName is used in
    ''' the CurrentMember test. Axis object 0 (held in myRowAxisObjects) is placed on AXIS(0), and
    ''' axis object 1 (held in myColumnAxisObjects) on AXIS(1).
    ''' </summary>
    Friend Overloads Function GetIsolateCellMemberMdx(ByVal MyMdxTableCellMember As QueryTableCellMember) As String
        Dim myCustomDescribeMdx As String = ""
        Dim myRowAxisObjects As String = ""
        Dim myColumnAxisObjects As String = ""
        Dim myRowAxisObjectsProperty As String = ""
        Dim myColumnAxisObjectsProperty As String = ""
        Dim myAxisIndex As TableAxisIndexEnum

        ' The set text and its dimension-properties text are read separately. This lets DIMENSION
        ' PROPERTIES be written after the Filter's closing parenthesis when the set is filtered.
        ' With fewer than two axis objects, the missing sets stay empty strings, and any objects
        ' past index 1 are not used.
        If QueryTableResult.QueryAxisObjects.Count > 0 Then
            myRowAxisObjects = QueryTableResult.QueryAxisObjects.Item(0).NoDimensionPropertiesString
            myRowAxisObjectsProperty = myRowAxisObjectsProperty & QueryTableResult.QueryAxisObjects.Item(0).DimensionPropertiesString(True)
        End If

        If QueryTableResult.QueryAxisObjects.Count > 1 Then
            myColumnAxisObjects = QueryTableResult.QueryAxisObjects.Item(1).NoDimensionPropertiesString
            myColumnAxisObjectsProperty = myColumnAxisObjectsProperty & QueryTableResult.QueryAxisObjects.Item(1).DimensionPropertiesString(True)
        End If
        ' Columns filters axis object 0 and Rows filters axis object 1. Any other axis index
        ' leaves the result empty.
        Select Case MyMdxTableCellMember.TableAxisIndex
            Case TableAxisIndexEnum.Columns
                ' A column isolate needs only the column set (axis object 0). AXIS(1) is written
                ' only when a row set exists.
                If myRowAxisObjects <> "" Then
                    ' The WITH clause is copied whole, so calculated members and named sets used
                    ' by the axis sets still resolve in the new query.
                    If Not QueryTableResult.WithClause = "" Then
                        myCustomDescribeMdx = myCustomDescribeMdx & "WITH|" & QueryTableResult.WithClause & "|"
                    End If
                    myCustomDescribeMdx = myCustomDescribeMdx & "SELECT|"
                    ' In every branch, IsNonEmptyDefinedOnColumn governs AXIS(0) and
                    ' IsNonEmptyDefinedOnRow governs AXIS(1). This keeps the source query's NON
                    ' EMPTY choice for each axis.
                    If QueryTableResult.IsNonEmptyDefinedOnColumn Then
                        myCustomDescribeMdx = myCustomDescribeMdx & "NON EMPTY|"
                    End If
                    myCustomDescribeMdx = myCustomDescribeMdx & "Filter|"
                    myCustomDescribeMdx = myCustomDescribeMdx & "(|"
                    myCustomDescribeMdx = myCustomDescribeMdx & myRowAxisObjects
                    myCustomDescribeMdx = myCustomDescribeMdx & ", |"
                    ' With a column set {[Geo].[Country].Members} and member [Geo].[Country].&[CA],
                    ' this yields "Filter(|{[Geo].[Country].Members},
                    ' |[Geo].[Country].CurrentMember IS [Geo].[Country].&[CA]|)|". Only tuples
                    ' whose current member on that hierarchy is CA remain.
                    myCustomDescribeMdx = myCustomDescribeMdx & MyMdxTableCellMember.HierarchyUniqueName & ".CurrentMember IS " & MyMdxTableCellMember.UniqueName & "|"
                    myCustomDescribeMdx = myCustomDescribeMdx & ")|"
                    ' DIMENSION PROPERTIES is written after the Filter closes, so the properties
                    ' apply to the filtered set on AXIS(0).
                    If myRowAxisObjectsProperty <> "" Then
                        myCustomDescribeMdx = myCustomDescribeMdx & "DIMENSION PROPERTIES|"
                        myCustomDescribeMdx = myCustomDescribeMdx & myRowAxisObjectsProperty & "|"
                    End If
                    myCustomDescribeMdx = myCustomDescribeMdx & "ON AXIS(0)|"
                    ' Axis object 1 is optional in this branch. When it is empty, the query has
                    ' AXIS(0) only, which is still a complete SELECT.
                    If myColumnAxisObjects <> "" Then
                        myCustomDescribeMdx = myCustomDescribeMdx & ",|"
                        If QueryTableResult.IsNonEmptyDefinedOnRow Then
                            myCustomDescribeMdx = myCustomDescribeMdx & "NON EMPTY|"
                        End If
                        myCustomDescribeMdx = myCustomDescribeMdx & myColumnAxisObjects & "|"
                        If myColumnAxisObjectsProperty <> "" Then
                            myCustomDescribeMdx = myCustomDescribeMdx & "DIMENSION PROPERTIES|"
                            myCustomDescribeMdx = myCustomDescribeMdx & myColumnAxisObjectsProperty & "|"
                        End If
                        myCustomDescribeMdx = myCustomDescribeMdx & "ON AXIS(1)|"
                    End If
                    myCustomDescribeMdx = myCustomDescribeMdx & "FROM|"
                    myCustomDescribeMdx = myCustomDescribeMdx & QueryTableResult.CubeName & "|"

                    ' WHERE is appended last, with no trailing separator, and only when the source
                    ' query had a slicer.
                    If Not QueryTableResult.WhereClause = "" Then
                        myCustomDescribeMdx = myCustomDescribeMdx & "WHERE|" & QueryTableResult.WhereClause
                    End If

                    ' Only a fully built query reaches this call. When the axis check above fails,
                    ' the empty string is returned without passing through OptimizeMdxCommand.
                    myCustomDescribeMdx = CommonRoutines.OptimizeMdxCommand(myCustomDescribeMdx)
                End If

            ' For a row member, the column set is written unfiltered on AXIS(0) and the Filter is
            ' applied to the row set on AXIS(1).
            Case TableAxisIndexEnum.Rows
                ' Isolating a row member still needs the column axis, because an MDX query cannot
                ' name AXIS(1) without AXIS(0). If either axis set is empty, the result is an
                ' empty string and the caller runs nothing.
                If myRowAxisObjects <> "" AndAlso myColumnAxisObjects <> "" Then
                    If Not QueryTableResult.WithClause = "" Then
                        myCustomDescribeMdx = myCustomDescribeMdx & "WITH|" & QueryTableResult.WithClause & "|"
                    End If
                    myCustomDescribeMdx = myCustomDescribeMdx & "SELECT|"
                    If QueryTableResult.IsNonEmptyDefinedOnColumn Then
                        myCustomDescribeMdx = myCustomDescribeMdx & "NON EMPTY|"
                    End If
                    ' In the Rows branch, axis object 0 is written unfiltered and closed with its
                    ' own separator.
                    myCustomDescribeMdx = myCustomDescribeMdx & myRowAxisObjects & "|"

                    If myRowAxisObjectsProperty <> "" Then
                        myCustomDescribeMdx = myCustomDescribeMdx & "DIMENSION PROPERTIES|"
                        myCustomDescribeMdx = myCustomDescribeMdx & myRowAxisObjectsProperty & "|"
                    End If

                    myCustomDescribeMdx = myCustomDescribeMdx & "ON AXIS(0)|"
                    myCustomDescribeMdx = myCustomDescribeMdx & ",|"
                    If QueryTableResult.IsNonEmptyDefinedOnRow Then
                        myCustomDescribeMdx = myCustomDescribeMdx & "NON EMPTY|"
                    End If

                    myCustomDescribeMdx = myCustomDescribeMdx & "Filter|"
                    myCustomDescribeMdx = myCustomDescribeMdx & "(|"
                    myCustomDescribeMdx = myCustomDescribeMdx & myColumnAxisObjects
                    myCustomDescribeMdx = myCustomDescribeMdx & ", |"
                    ' Example with no WITH, WHERE, NON EMPTY or properties: axis object 0 is
                    ' {[Measures].[Sales]}, axis object 1 is {[Product].[Category].Members}, the
                    ' member is [Product].[Category].&[4] and the cube is [Sales]. The text before
                    ' optimizing is "SELECT|{[Measures].[Sales]}|ON
                    ' AXIS(0)|,|Filter|(|{[Product].[Category].Members},
                    ' |[Product].[Category].CurrentMember IS [Product].[Category].&[4]|)|ON
                    ' AXIS(1)|FROM|[Sales]|".
                    myCustomDescribeMdx = myCustomDescribeMdx & MyMdxTableCellMember.HierarchyUniqueName & ".CurrentMember IS " & MyMdxTableCellMember.UniqueName & "|"
                    myCustomDescribeMdx = myCustomDescribeMdx & ")|"
                    If myColumnAxisObjectsProperty <> "" Then
                        myCustomDescribeMdx = myCustomDescribeMdx & "DIMENSION PROPERTIES|"
                        myCustomDescribeMdx = myCustomDescribeMdx & myColumnAxisObjectsProperty & "|"
                    End If
                    myCustomDescribeMdx = myCustomDescribeMdx & "ON AXIS(1)|"
                    myCustomDescribeMdx = myCustomDescribeMdx & "FROM|"
                    myCustomDescribeMdx = myCustomDescribeMdx & QueryTableResult.CubeName & "|"
                    If Not QueryTableResult.WhereClause = "" Then
                        myCustomDescribeMdx = myCustomDescribeMdx & "WHERE|" & QueryTableResult.WhereClause
                    End If

                    myCustomDescribeMdx = CommonRoutines.OptimizeMdxCommand(myCustomDescribeMdx)
                End If

            ' An axis index other than Rows or Columns builds nothing.
            Case Else


        End Select


        ' The result is empty when the axis index was not handled or the required axis sets were
        ' missing. OnIsolateMember treats an empty result as nothing to run.
        Return myCustomDescribeMdx

    End Function

    ''' <summary>
    ''' Builds the same query as the QueryTableCellMember overload, but for a
    ''' QueryTableParserMember. The axes, WITH and WHERE clauses, NON EMPTY flags and cube name are
    ''' all read from the QueryTableResult property.
    ''' </summary>
    Friend Overloads Function GetIsolateCellMemberMdx(ByVal MyMember As QueryTableParserMember, ByVal qtr As QueryTableResult) As String
        Dim myCustomDescribeMdx As String = ""
        Dim myRowAxisObjects As String = ""
        Dim myColumnAxisObjects As String = ""
        Dim myRowAxisObjectsProperty As String = ""
        Dim myColumnAxisObjectsProperty As String = ""
        Dim myAxisIndex As TableAxisIndexEnum
        If qtr Is Nothing Then
            qtr = QueryTableResult
        End If
        If QueryTableResult.QueryAxisObjects.Count > 0 Then
            myRowAxisObjects = QueryTableResult.QueryAxisObjects.Item(0).NoDimensionPropertiesString
            myRowAxisObjectsProperty = myRowAxisObjectsProperty & QueryTableResult.QueryAxisObjects.Item(0).DimensionPropertiesString(True)
        End If

        If QueryTableResult.QueryAxisObjects.Count > 1 Then
            myColumnAxisObjects = QueryTableResult.QueryAxisObjects.Item(1).NoDimensionPropertiesString
            myColumnAxisObjectsProperty = myColumnAxisObjectsProperty & QueryTableResult.QueryAxisObjects.Item(1).DimensionPropertiesString(True)
        End If
        ' The member's own TableAxisIndex decides the branch. Columns needs axis object 0 and
        ' filters it; Rows needs both axis objects and filters axis object 1.
        Select Case MyMember.TableAxisIndex
            Case TableAxisIndexEnum.Columns
                If myRowAxisObjects <> "" Then
                    If Not QueryTableResult.WithClause = "" Then
                        myCustomDescribeMdx = myCustomDescribeMdx & "WITH|" & QueryTableResult.WithClause & "|"
                    End If
                    myCustomDescribeMdx = myCustomDescribeMdx & "SELECT|"
                    If QueryTableResult.IsNonEmptyDefinedOnColumn Then
                        myCustomDescribeMdx = myCustomDescribeMdx & "NON EMPTY|"
                    End If
                    myCustomDescribeMdx = myCustomDescribeMdx & "Filter|"
                    myCustomDescribeMdx = myCustomDescribeMdx & "(|"
                    myCustomDescribeMdx = myCustomDescribeMdx & myRowAxisObjects

                    myCustomDescribeMdx = myCustomDescribeMdx & ", |"
                    ' HierarchyUniqueName and UniqueName are concatenated without quoting. Both
                    ' must already be valid bracketed MDX names for the query to parse.
                    myCustomDescribeMdx = myCustomDescribeMdx & MyMember.HierarchyUniqueName & ".CurrentMember IS " & MyMember.UniqueName & "|"

                    myCustomDescribeMdx = myCustomDescribeMdx & ")|"
                    If myRowAxisObjectsProperty <> "" Then
                        myCustomDescribeMdx = myCustomDescribeMdx & "DIMENSION PROPERTIES|"
                        myCustomDescribeMdx = myCustomDescribeMdx & myRowAxisObjectsProperty & "|"
                    End If
                    myCustomDescribeMdx = myCustomDescribeMdx & "ON AXIS(0)|"
                    ' When axis object 1 exists, it goes on AXIS(1) unfiltered with its own NON
                    ' EMPTY flag and properties.
                    If myColumnAxisObjects <> "" Then
                        myCustomDescribeMdx = myCustomDescribeMdx & ",|"
                        If QueryTableResult.IsNonEmptyDefinedOnRow Then
                            myCustomDescribeMdx = myCustomDescribeMdx & "NON EMPTY|"
                        End If
                        myCustomDescribeMdx = myCustomDescribeMdx & myColumnAxisObjects & "|"
                        If myColumnAxisObjectsProperty <> "" Then
                            myCustomDescribeMdx = myCustomDescribeMdx & "DIMENSION PROPERTIES|"
                            myCustomDescribeMdx = myCustomDescribeMdx & myColumnAxisObjectsProperty & "|"
                        End If
                        myCustomDescribeMdx = myCustomDescribeMdx & "ON AXIS(1)|"
                    End If
                    myCustomDescribeMdx = myCustomDescribeMdx & "FROM|"
                    myCustomDescribeMdx = myCustomDescribeMdx & QueryTableResult.CubeName & "|"

                    If Not QueryTableResult.WhereClause = "" Then
                        myCustomDescribeMdx = myCustomDescribeMdx & "WHERE|" & QueryTableResult.WhereClause
                    End If

                    myCustomDescribeMdx = CommonRoutines.OptimizeMdxCommand(myCustomDescribeMdx)
                End If

            Case TableAxisIndexEnum.Rows
                If myRowAxisObjects <> "" AndAlso myColumnAxisObjects <> "" Then
                    If Not QueryTableResult.WithClause = "" Then
                        myCustomDescribeMdx = myCustomDescribeMdx & "WITH|" & QueryTableResult.WithClause & "|"
                    End If
                    myCustomDescribeMdx = myCustomDescribeMdx & "SELECT|"
                    If QueryTableResult.IsNonEmptyDefinedOnColumn Then
                        myCustomDescribeMdx = myCustomDescribeMdx & "NON EMPTY|"
                    End If
                    myCustomDescribeMdx = myCustomDescribeMdx & myRowAxisObjects & "|"

                    If myRowAxisObjectsProperty <> "" Then
                        myCustomDescribeMdx = myCustomDescribeMdx & "DIMENSION PROPERTIES|"
                        myCustomDescribeMdx = myCustomDescribeMdx & myRowAxisObjectsProperty & "|"
                    End If

                    myCustomDescribeMdx = myCustomDescribeMdx & "ON AXIS(0)|"
                    myCustomDescribeMdx = myCustomDescribeMdx & ",|"
                    If QueryTableResult.IsNonEmptyDefinedOnRow Then
                        myCustomDescribeMdx = myCustomDescribeMdx & "NON EMPTY|"
                    End If

                    myCustomDescribeMdx = myCustomDescribeMdx & "Filter|"
                    myCustomDescribeMdx = myCustomDescribeMdx & "(|"
                    myCustomDescribeMdx = myCustomDescribeMdx & myColumnAxisObjects
                    myCustomDescribeMdx = myCustomDescribeMdx & ", |"
                    ' Here the CurrentMember test filters axis object 1, so only the row tuples of
                    ' the isolated member remain, while AXIS(0) keeps every column.
                    myCustomDescribeMdx = myCustomDescribeMdx & MyMember.HierarchyUniqueName & ".CurrentMember IS " & MyMember.UniqueName & "|"
                    myCustomDescribeMdx = myCustomDescribeMdx & ")|"
                    If myColumnAxisObjectsProperty <> "" Then
                        myCustomDescribeMdx = myCustomDescribeMdx & "DIMENSION PROPERTIES|"
                        myCustomDescribeMdx = myCustomDescribeMdx & myColumnAxisObjectsProperty & "|"
                    End If
                    myCustomDescribeMdx = myCustomDescribeMdx & "ON AXIS(1)|"
                    myCustomDescribeMdx = myCustomDescribeMdx & "FROM|"
                    myCustomDescribeMdx = myCustomDescribeMdx & QueryTableResult.CubeName & "|"
                    If Not QueryTableResult.WhereClause = "" Then
                        myCustomDescribeMdx = myCustomDescribeMdx & "WHERE|" & QueryTableResult.WhereClause
                    End If

                    myCustomDescribeMdx = CommonRoutines.OptimizeMdxCommand(myCustomDescribeMdx)
                End If

            ' Any other axis index leaves myCustomDescribeMdx empty.
            Case Else


        End Select


        ' Returns the optimized text, or an empty string if no branch built a query.
        Return myCustomDescribeMdx

    End Function



    ''' <summary>
    ''' Builds isolate MDX for an ADOMD member from the QueryTableResult property. It works out the
    ''' axis with GetTableAxisIndex and the hierarchy with
    ''' mvarCurrentCube.GetParentHeirarchyUniqueName. It builds the text in a StringBuilder and
    ''' returns as soon as a branch completes. MyMember is ByRef but is not assigned here, so the
    ''' caller's variable keeps its member.
    ''' </summary>
    Friend Overloads Function GetIsolateCellMemberMdx(ByRef MyMember As Microsoft.AnalysisServices.AdomdClient.Member) As String
        Dim myCustomDescribeMdx As New System.Text.StringBuilder(String.Empty)
        Dim myRowAxisObjects As String = String.Empty
        Dim myColumnAxisObjects As String = String.Empty
        Dim myRowAxisObjectsProperty As String = String.Empty
        Dim myColumnAxisObjectsProperty As String = String.Empty
        Dim myAxisIndex As TableAxisIndexEnum

        If QueryTableResult.QueryAxisObjects.Count > 0 Then
            myRowAxisObjects = QueryTableResult.QueryAxisObjects.Item(0).NoDimensionPropertiesString
            myRowAxisObjectsProperty = myRowAxisObjectsProperty & QueryTableResult.QueryAxisObjects.Item(0).DimensionPropertiesString(True)
        End If

        If QueryTableResult.QueryAxisObjects.Count > 1 Then
            myColumnAxisObjects = QueryTableResult.QueryAxisObjects.Item(1).NoDimensionPropertiesString
            myColumnAxisObjectsProperty = myColumnAxisObjectsProperty & QueryTableResult.QueryAxisObjects.Item(1).DimensionPropertiesString(True)
        End If
        ' The result of GetTableAxisIndex picks the same Columns and Rows branches used by the
        ' other overloads. Any other value falls through to the final String.Empty.
        Select Case GetTableAxisIndex(MyMember)
            Case TableAxisIndexEnum.Columns
                If myRowAxisObjects <> "" Then
                    If Not QueryTableResult.WithClause = "" Then
                        myCustomDescribeMdx.Append("WITH|" & QueryTableResult.WithClause & "|")
                    End If
                    myCustomDescribeMdx.Append("SELECT|")
                    If QueryTableResult.IsNonEmptyDefinedOnColumn Then
                        myCustomDescribeMdx.Append("NON EMPTY|")
                    End If
                    myCustomDescribeMdx.Append("Filter|")
                    myCustomDescribeMdx.Append("(|")
                    myCustomDescribeMdx.Append(myRowAxisObjects)
                    ' The separator here also opens with "|", so the column set is closed off before
                    ' the comma even if its text does not end in one.
                    myCustomDescribeMdx.Append("|, |")
                    ' The hierarchy name comes from the current cube's lookup for this member, not
                    ' from the member object, so mvarCurrentCube must be set when this runs.
                    myCustomDescribeMdx.Append(mvarCurrentCube.GetParentHeirarchyUniqueName(MyMember) & ".CurrentMember IS " & MyMember.UniqueName & "|")
                    myCustomDescribeMdx.Append(")|")
                    If myRowAxisObjectsProperty <> "" Then
                        myCustomDescribeMdx.Append("DIMENSION PROPERTIES|")
                        myCustomDescribeMdx.Append(myRowAxisObjectsProperty & "|")
                    End If
                    myCustomDescribeMdx.Append("ON AXIS(0)|")
                    If myColumnAxisObjects <> "" Then
                        myCustomDescribeMdx.Append(",|")
                        If QueryTableResult.IsNonEmptyDefinedOnRow Then
                            myCustomDescribeMdx.Append("NON EMPTY|")
                        End If
                        myCustomDescribeMdx.Append(myColumnAxisObjects & "|")
                        If myColumnAxisObjectsProperty <> "" Then
                            myCustomDescribeMdx.Append("DIMENSION PROPERTIES|")
                            myCustomDescribeMdx.Append(myColumnAxisObjectsProperty & "|")
                        End If
                        myCustomDescribeMdx.Append("ON AXIS(1)|")
                    End If
                    myCustomDescribeMdx.Append("FROM|")
                    myCustomDescribeMdx.Append(QueryTableResult.CubeName & "|")
                    If Not QueryTableResult.WhereClause = "" Then
                        myCustomDescribeMdx.Append("WHERE|" & QueryTableResult.WhereClause)
                    End If
                    ' Returns at once. Reaching the end of the Select means no query was built.
                    Return CommonRoutines.OptimizeMdxCommand(myCustomDescribeMdx.ToString)
                End If

            Case TableAxisIndexEnum.Rows
                If myRowAxisObjects <> "" AndAlso myColumnAxisObjects <> "" Then
                    If Not QueryTableResult.WithClause = "" Then
                        myCustomDescribeMdx.Append("WITH|" & QueryTableResult.WithClause & "|")
                    End If
                    myCustomDescribeMdx.Append("SELECT|")
                    If QueryTableResult.IsNonEmptyDefinedOnColumn Then
                        myCustomDescribeMdx.Append("NON EMPTY|")
                    End If
                    ' In the Rows branch, axis object 0 goes on AXIS(0) unfiltered, with its own
                    ' dimension properties.
                    myCustomDescribeMdx.Append(myRowAxisObjects & "|")
                    If myRowAxisObjectsProperty <> "" Then
                        myCustomDescribeMdx.Append("DIMENSION PROPERTIES|")
                        myCustomDescribeMdx.Append(myRowAxisObjectsProperty & "|")
                    End If

                    myCustomDescribeMdx.Append("ON AXIS(0)|")
                    myCustomDescribeMdx.Append(",|")
                    If QueryTableResult.IsNonEmptyDefinedOnRow Then
                        myCustomDescribeMdx.Append("NON EMPTY|")
                    End If

                    myCustomDescribeMdx.Append("Filter|")
                    myCustomDescribeMdx.Append("(|")
                    myCustomDescribeMdx.Append(myColumnAxisObjects)
                    myCustomDescribeMdx.Append("|, |")
                    ' This uses the same cube lookup for the hierarchy as the Columns branch, so
                    ' both branches compare against the same hierarchy name for a given member.
                    myCustomDescribeMdx.Append(mvarCurrentCube.GetParentHeirarchyUniqueName(MyMember) & ".CurrentMember IS " & MyMember.UniqueName & "|")
                    myCustomDescribeMdx.Append(")|")
                    If myColumnAxisObjectsProperty <> "" Then
                        myCustomDescribeMdx.Append("DIMENSION PROPERTIES|")
                        myCustomDescribeMdx.Append(myColumnAxisObjectsProperty & "|")
                    End If
                    myCustomDescribeMdx.Append("ON AXIS(1)|")
                    myCustomDescribeMdx.Append("FROM|")
                    myCustomDescribeMdx.Append(QueryTableResult.CubeName & "|")
                    If Not QueryTableResult.WhereClause = "" Then
                        myCustomDescribeMdx.Append("WHERE|" & QueryTableResult.WhereClause)
                    End If
                    ' Returns the optimized Rows query directly. The trailing String.Empty is not
                    ' reached on this path.
                    Return CommonRoutines.OptimizeMdxCommand(myCustomDescribeMdx.ToString)
                End If

            Case Else


        End Select


        ' Reached only when the axis was neither Rows nor Columns, or when the needed axis sets
        ' were empty.
        Return String.Empty
    End Function

    ''' <summary>
    ''' Works like the ADOMD overload above, except that every axis set, clause, NON EMPTY flag and
    ''' the cube name come from qtr. OnIsolateMember passes the result it chose as the base, so the
    ''' axis sets come from that result. A qtr of Nothing falls back to the QueryTableResult
    ''' property.
    ''' </summary>
    Friend Overloads Function GetIsolateCellMemberMdx(ByRef MyMember As Microsoft.AnalysisServices.AdomdClient.Member, ByVal qtr As QueryTableResult) As String
        Dim myCustomDescribeMdx As New System.Text.StringBuilder(String.Empty)
        Dim myRowAxisObjects As String = String.Empty
        Dim myColumnAxisObjects As String = String.Empty
        Dim myRowAxisObjectsProperty As String = String.Empty
        Dim myColumnAxisObjectsProperty As String = String.Empty
        Dim myAxisIndex As TableAxisIndexEnum
        If qtr Is Nothing Then
            qtr = QueryTableResult
        End If
        ' The Count checks guard Item(0) and Item(1). A qtr with no axis objects gives empty sets,
        ' so this overload returns String.Empty.
        If qtr.QueryAxisObjects.Count > 0 Then
            myRowAxisObjects = qtr.QueryAxisObjects.Item(0).NoDimensionPropertiesString
            myRowAxisObjectsProperty = myRowAxisObjectsProperty & qtr.QueryAxisObjects.Item(0).DimensionPropertiesString(True)
        End If

        If qtr.QueryAxisObjects.Count > 1 Then
            myColumnAxisObjects = qtr.QueryAxisObjects.Item(1).NoDimensionPropertiesString
            myColumnAxisObjectsProperty = myColumnAxisObjectsProperty & qtr.QueryAxisObjects.Item(1).DimensionPropertiesString(True)
        End If
        ' The axis still comes from GetTableAxisIndex and not from qtr. Only the text pieces of
        ' the query are taken from qtr.
        Select Case GetTableAxisIndex(MyMember)
            Case TableAxisIndexEnum.Columns
                If myRowAxisObjects <> "" Then
                    If Not qtr.WithClause = "" Then
                        myCustomDescribeMdx.Append("WITH|" & qtr.WithClause & "|")
                    End If
                    myCustomDescribeMdx.Append("SELECT|")
                    If qtr.IsNonEmptyDefinedOnColumn Then
                        myCustomDescribeMdx.Append("NON EMPTY|")
                    End If
                    myCustomDescribeMdx.Append("Filter|")
                    myCustomDescribeMdx.Append("(|")
                    myCustomDescribeMdx.Append(myRowAxisObjects)
                    myCustomDescribeMdx.Append("|, |")
                    ' With axis object 0 "{[Store].[Region].Members}" and a member
                    ' [Store].[Region].&[7] whose hierarchy the cube reports as [Store].[Region],
                    ' the filter part reads "Filter|(|{[Store].[Region].Members}|,
                    ' |[Store].[Region].CurrentMember IS [Store].[Region].&[7]|)|".
                    myCustomDescribeMdx.Append(mvarCurrentCube.GetParentHeirarchyUniqueName(MyMember) & ".CurrentMember IS " & MyMember.UniqueName & "|")
                    myCustomDescribeMdx.Append(")|")
                    If myRowAxisObjectsProperty <> "" Then
                        myCustomDescribeMdx.Append("DIMENSION PROPERTIES|")
                        myCustomDescribeMdx.Append(myRowAxisObjectsProperty & "|")
                    End If
                    myCustomDescribeMdx.Append("ON AXIS(0)|")
                    ' As in the other Columns branches, axis object 1 is added on AXIS(1) only
                    ' when qtr has one.
                    If myColumnAxisObjects <> "" Then
                        myCustomDescribeMdx.Append(",|")
                        If qtr.IsNonEmptyDefinedOnRow Then
                            myCustomDescribeMdx.Append("NON EMPTY|")
                        End If
                        myCustomDescribeMdx.Append(myColumnAxisObjects & "|")
                        If myColumnAxisObjectsProperty <> "" Then
                            myCustomDescribeMdx.Append("DIMENSION PROPERTIES|")
                            myCustomDescribeMdx.Append(myColumnAxisObjectsProperty & "|")
                        End If
                        myCustomDescribeMdx.Append("ON AXIS(1)|")
                    End If
                    myCustomDescribeMdx.Append("FROM|")
                    ' The cube name is taken from qtr, so the FROM clause matches the result whose
                    ' axes were read.
                    myCustomDescribeMdx.Append(qtr.CubeName & "|")
                    If Not qtr.WhereClause = "" Then
                        myCustomDescribeMdx.Append("WHERE|" & qtr.WhereClause)
                    End If
                    Return CommonRoutines.OptimizeMdxCommand(myCustomDescribeMdx.ToString)
                End If

            Case TableAxisIndexEnum.Rows
                ' The Rows branch needs both sets from qtr. If either is empty, control falls to
                ' the final String.Empty.
                If myRowAxisObjects <> "" AndAlso myColumnAxisObjects <> "" Then
                    If Not qtr.WithClause = "" Then
                        myCustomDescribeMdx.Append("WITH|" & qtr.WithClause & "|")
                    End If
                    myCustomDescribeMdx.Append("SELECT|")
                    If qtr.IsNonEmptyDefinedOnColumn Then
                        myCustomDescribeMdx.Append("NON EMPTY|")
                    End If
                    myCustomDescribeMdx.Append(myRowAxisObjects & "|")
                    If myRowAxisObjectsProperty <> "" Then
                        myCustomDescribeMdx.Append("DIMENSION PROPERTIES|")
                        myCustomDescribeMdx.Append(myRowAxisObjectsProperty & "|")
                    End If

                    myCustomDescribeMdx.Append("ON AXIS(0)|")
                    myCustomDescribeMdx.Append(",|")
                    If qtr.IsNonEmptyDefinedOnRow Then
                        myCustomDescribeMdx.Append("NON EMPTY|")
                    End If

                    myCustomDescribeMdx.Append("Filter|")
                    myCustomDescribeMdx.Append("(|")
                    myCustomDescribeMdx.Append(myColumnAxisObjects)
                    myCustomDescribeMdx.Append("|, |")
                    ' The CurrentMember test filters axis object 1 taken from qtr, while AXIS(0)
                    ' keeps qtr's first set in full.
                    myCustomDescribeMdx.Append(mvarCurrentCube.GetParentHeirarchyUniqueName(MyMember) & ".CurrentMember IS " & MyMember.UniqueName & "|")
                    myCustomDescribeMdx.Append(")|")
                    If myColumnAxisObjectsProperty <> "" Then
                        myCustomDescribeMdx.Append("DIMENSION PROPERTIES|")
                        myCustomDescribeMdx.Append(myColumnAxisObjectsProperty & "|")
                    End If
                    myCustomDescribeMdx.Append("ON AXIS(1)|")
                    myCustomDescribeMdx.Append("FROM|")
                    myCustomDescribeMdx.Append(qtr.CubeName & "|")
                    If Not qtr.WhereClause = "" Then
                        myCustomDescribeMdx.Append("WHERE|" & qtr.WhereClause)
                    End If
                    ' Returns the optimized Rows query built from qtr.
                    Return CommonRoutines.OptimizeMdxCommand(myCustomDescribeMdx.ToString)
                End If

            Case Else


        End Select


        ' Reached only when the axis was neither Rows nor Columns, or when qtr lacked the axis
        ' sets that branch needs.
        Return String.Empty
    End Function

#End Region
End Class

End Namespace
