' Handles the isolate-members menu command on the cube table. It turns the clicked member into a
' hierarchy and a member list, shows a modal selection dialog, and builds a new MDX query from the
' filter expression the dialog returns. In designer mode the expression goes to
' DesignerCommandClick and the method stops there. Otherwise the current axis sets are wrapped in
' Filter(...) on the axis the member came from, keeping the WITH, WHERE and CELL PROPERTIES
' clauses, and the query runs through ExecuteInternalQuery under a new QueryHistory entry. When
' table operations are active, the query starts from the stored base MDX without the summary
' measures.
Imports GarroTix.Common
Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Client
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Imports GarroTix.Orion
Imports GarroTix.Orion.Core

Imports GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerOtherHelpfullForms

Imports GarroTix.Dialogs
Imports GarroTix.Dialogs.MSOlap80
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

Imports GarroTix.Common.MSOlap80

Imports Microsoft.AnalysisServices.AdomdClient

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource

#Region "   Properties   "

#End Region ' Properties

#Region "   Routines - Isolate Members   "

        ''' <summary>
        ''' Expects a ToolStripMenuItem whose Tag is either a QueryTableParserMember or an ADOMD
        ''' Member. Any other sender or tag makes the method return without a message, though the
        ''' large-table prompt below can still appear first.
        ''' </summary>
        Protected Sub OnMenuIsolateMembers(ByVal sender As Object, ByVal e As EventArgs)
            Dim dialog As DialogIsolateDimensionMembers
            Dim hie As Heirarchy
            Dim theUn As String
            Dim newMdxCommand As String
            Dim newWithMemberExpression As String

            'validation
            theUn = ""
            ' An empty newMdxCommand later means no filter was produced, and then no query is
            ' built or executed.
            newMdxCommand = ""
            newWithMemberExpression = ""
            ' Stays NO_AXIS when the Tag matches neither case below, which leads to the early
            ' return after the size prompt.
            Dim ax As TableAxisIndexEnum = TableAxisIndexEnum.NO_AXIS

            'do we have a table...?
            If (QueryTableResult Is Nothing) Then Return
            If (QueryTableResult.CellSet Is Nothing) Then Return

            If (mvarCurrentCube Is Nothing) Then Return

            If (sender Is Nothing) Then Return
            ' The exact type comparison rejects subclasses of ToolStripMenuItem as well as other
            ' senders.
            If (sender.GetType IsNot GetType(ToolStripMenuItem)) Then Return
            Dim item As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

            If (item Is Nothing) Then Return
            If (item.Tag Is Nothing) Then Return

            Dim pMembers As QueryTableParserMembers = Nothing
            Dim dMembers As QueryAdomdCellMembers = Nothing

            Dim pMember As QueryTableParserMember = Nothing
            Dim member As Microsoft.AnalysisServices.AdomdClient.Member = Nothing

            ' Select Case True runs the first branch whose condition is True. A tag of any other
            ' type leaves theUn empty, both member lists Nothing and ax at NO_AXIS.
            Select Case True
                Case item.Tag.GetType Is GetType(QueryTableParserMember)
                    pMember = CType(item.Tag, QueryTableParserMember)
                    theUn = pMember.HierarchyUniqueName
                    ' A parser member carries its own hierarchy unique name and axis, so the cube
                    ' is not consulted here.
                    pMembers = QueryTableResult.GetDimensionMembers(pMember, True)
                    ax = pMember.TableAxisIndex
                Case item.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    member = CType(item.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                    ' An ADOMD member has its hierarchy resolved through the current cube, and its
                    ' axis is computed by GetTableAxisIndex.
                    theUn = mvarCurrentCube.GetParentHeirarchyUniqueName(member)
                    dMembers = QueryTableResult.GetDimensionMembers(member, GetTableAxisIndex(member))
                    ax = GetTableAxisIndex(member)
            End Select

            ' OLAP Doesn't support more than 1000 members in filter
            If ax = TableAxisIndexEnum.RowIndex Then
                ' This check runs before the theUn and axis checks, so a NO_AXIS item falls into
                ' the Else branch. For example, a table with 1500 columns still prompts first, and
                ' answering Yes then reaches the NO_AXIS return. The threshold compares against
                ' more than 1000, so exactly 1000 rows does not prompt.
                If If(QueryTableResult Is Nothing, 0, QueryTableResult.RowCount) > 1000 Then
                    If MessageBox.Show("Table has " & QueryTableResult.RowCount.ToString & " rows to load into dialog box." & vbNewLine & vbNewLine & "This operation can take lots of time." & vbNewLine & "Reconsider to do operation one member by time." & vbNewLine & vbNewLine & "Do you want to proceed with loading elements to dialog box?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                        Return
                    End If
                End If
            Else
                If If(QueryTableResult Is Nothing, 0, QueryTableResult.ColumnCount) > 1000 Then
                    If MessageBox.Show("Table has " & QueryTableResult.ColumnCount.ToString & " columns to load into dialog box." & vbNewLine & vbNewLine & "This operation can take lots of time." & vbNewLine & "Reconsider to do operation one member by time." & vbNewLine & vbNewLine & "Do you want to proceed with loading elements to dialog box?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                        Return
                    End If
                End If
            End If

            If (theUn = "") Then Return
            ' it is a design object!
            If ax = TableAxisIndexEnum.NO_AXIS Then Return


            'create ConditionTypeEnum dialog object
            hie = mvarCurrentCube.HeirarchyFromUniqueName(theUn)
            ' The hierarchy must exist in the current cube, or the dialog cannot be built.
            If (hie Is Nothing) Then Return


            dialog = New DialogIsolateDimensionMembers(hie, False)
            dialog.ImageList16 = ImageList16
            dialog.ImageList16Olap = ImageList16Olap

            dialog.SetButtonIcons()

            ' Select Case on True again picks the first non-Nothing list, so parser members win.
            ' Only one list is set by the branch above anyway.
            Dim select2case = True

            Select Case select2case
                Case pMembers IsNot Nothing
                    dialog.Members = pMembers
                Case dMembers IsNot Nothing
                    dialog.Members = dMembers
            End Select

            ' The dialog receives the current WITH clause along with the hierarchy's members.
            dialog.WithMemberExpression = QueryTableResult.WithClause


            'show dialog - modal
            dialog.ShowDialog(Me)

            ' The dialog results are copied into locals before the dialog is closed and disposed,
            ' so later code never touches the disposed form.
            Dim okP = False
            If dialog.DialogOk Then
                newMdxCommand = dialog.MdxCommand
                newWithMemberExpression = dialog.WithMemberExpression
                okP = True
            End If
            dialog.Close()
            dialog.Dispose()
            dialog = Nothing
            Me.BringToFront()


            If okP Then

                ' CheckForDesigner refreshes IsItDesigner. The flag is cleared before dispatch,
                ' and the method returns on this path whether or not DesignerCommandClick throws;
                ' any exception is handed to Utility.E.
                CheckForDesigner()
                If IsItDesigner Then

                    Try
                        IsItDesigner = False
                        ' The case-insensitive prefix test against measuresHUn sends measure
                        ' hierarchies to "IsolateMoreMeasures" and all others to "Isolate" with
                        ' the "99" argument.
                        If hie.UniqueName.ToUpper.StartsWith(measuresHUn.ToUpper) Then
                            DesignerCommandClick(sender, Nothing, "IsolateMoreMeasures",
                                True, newMdxCommand, Nothing, "", "", Nothing, Nothing)
                        Else
                            DesignerCommandClick(sender, Nothing, "Isolate",
                                True, newMdxCommand, Nothing, "99", "", Nothing, Nothing)
                        End If

                    Catch ex As Exception
                        GarroTix.Orion.Utility.E(ex)
                    End Try
                    Return
                End If

            End If


            ' To rekao da nema isolate dijalog!!!
            ' Zato prije njega uzmi osnovnu MDX i napravi sumu ili avg pa to ubrizgaj kao početnu!!!
            Dim tableOperationsMDX As String
            ' When table operations exist and a base MDX is stored under TableOperationsBaseMDX, a
            ' fresh result is built from that base so the filter applies to the query before its
            ' added rows and columns. Measures whose caption contains SUMA_STRING or AVG_STRING
            ' are not copied into it.
            Dim newSUMAQueryTableResult As QueryTableResult
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso
                Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                tableOperationsMDX = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                newSUMAQueryTableResult = New QueryTableResult(QueryTableResult.SelectedCube, tableOperationsMDX, QueryTableResult.CPRowQueryHierarchies,
                        QueryTableResult.CPColumnQueryHierarchies, False)
                newSUMAQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                newSUMAQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList
                Try
                    For Each qmeasure As QueryMeasure In QueryTableResult.QueryMeasures
                        If Not qmeasure.MeasureCaption.Contains(SUMA_STRING) AndAlso
                                Not qmeasure.MeasureCaption.Contains(AVG_STRING) Then
                            newSUMAQueryTableResult.QueryMeasures.Add(qmeasure)
                        End If
                    Next
                Catch ex As Exception
                End Try
            Else
                ' Without table operations the live result object itself is used, so the rewritten
                ' query reads its axes and clauses directly.
                newSUMAQueryTableResult = QueryTableResult
            End If

            ' Stays empty when the dialog gave no expression or the needed axis sets are missing.
            ' In that case nothing runs at the end.
            Dim mdxCommand As String = ""

            If (newMdxCommand <> "") Then 'Isolate...


                Dim mdxRowsNEDP As String = ""
                Dim mdxColsNEDP As String = ""
                Dim mdxRowsDP As String = ""
                Dim mdxColsDP As String = ""

                ' QueryAxisObjects(0) is the column axis and (1) the row axis. Each yields its set
                ' without dimension properties and, separately, its DIMENSION PROPERTIES list.
                If newSUMAQueryTableResult.QueryAxisObjects.Count > 0 Then
                    mdxColsNEDP = newSUMAQueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
                    mdxColsDP = mdxColsDP & newSUMAQueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(True)
                End If
                If newSUMAQueryTableResult.QueryAxisObjects.Count > 1 Then
                    mdxRowsNEDP = newSUMAQueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
                    mdxRowsDP = mdxRowsDP & newSUMAQueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(True)
                End If

                ' The column case needs only a column set, and the row axis is added when present.
                ' The row case needs both, because the column axis is always written as AXIS(0).
                Select Case ax
                    Case TableAxisIndexEnum.ColumnIndex
                        If mdxColsNEDP <> "" Then

                            ' Pieces are joined with "|" markers, and the string is passed on only
                            ' after CommonRoutines.OptimizeMdxCommand. For a column set S, filter
                            ' expression F and cube C, with no other clauses, the text before
                            ' optimization is "SELECT|Filter|(|S, |F|)|ON AXIS(0)|FROM|C|".
                            If newSUMAQueryTableResult.WithClause <> "" Then mdxCommand = mdxCommand & "WITH|" & newSUMAQueryTableResult.WithClause & "|"
                            mdxCommand = mdxCommand & "SELECT|"
                            If newSUMAQueryTableResult.IsNonEmptyDefinedOnColumn Then mdxCommand = mdxCommand & "NON EMPTY|"
                            mdxCommand = mdxCommand & "Filter|"
                            mdxCommand = mdxCommand & "(|"
                            ' No marker follows the set because the next piece starts with ", |".
                            mdxCommand = mdxCommand & mdxColsNEDP
                            mdxCommand = mdxCommand & ", |"
                            mdxCommand = mdxCommand & newMdxCommand & "|"
                            mdxCommand = mdxCommand & ")|"
                            If mdxColsDP <> "" Then
                                mdxCommand = mdxCommand & "DIMENSION PROPERTIES|"
                                mdxCommand = mdxCommand & mdxColsDP & "|"
                            End If
                            mdxCommand = mdxCommand & "ON AXIS(0)|"
                            If mdxRowsNEDP <> "" Then
                                mdxCommand = mdxCommand & ",|"
                                If newSUMAQueryTableResult.IsNonEmptyDefinedOnRow Then mdxCommand = mdxCommand & "NON EMPTY|"
                                mdxCommand = mdxCommand & mdxRowsNEDP & "|"
                                If mdxRowsDP <> "" Then
                                    mdxCommand = mdxCommand & "DIMENSION PROPERTIES|"
                                    mdxCommand = mdxCommand & mdxRowsDP & "|"
                                End If
                                mdxCommand = mdxCommand & "ON AXIS(1)|"
                            End If
                            mdxCommand = mdxCommand & "FROM|"
                            mdxCommand = mdxCommand & newSUMAQueryTableResult.CubeName & "|"
                            ' WHERE gets no trailing marker, and CELL PROPERTIES is separated from
                            ' it by two line breaks rather than a marker.
                            If newSUMAQueryTableResult.WhereClause <> "" Then mdxCommand = mdxCommand & "WHERE|" & newSUMAQueryTableResult.WhereClause
                            If newSUMAQueryTableResult.CellPropertiesClause <> "" Then mdxCommand = mdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES|" & newSUMAQueryTableResult.CellPropertiesClause
                            mdxCommand = CommonRoutines.OptimizeMdxCommand(mdxCommand)
                        End If
                    Case TableAxisIndexEnum.RowIndex
                        ' Same layout as the column case, but here the row set is the one wrapped
                        ' in Filter while the column set is copied unchanged.
                        If mdxColsNEDP <> "" AndAlso mdxRowsNEDP <> "" Then

                            If newSUMAQueryTableResult.WithClause <> "" Then mdxCommand = mdxCommand & "WITH|" & newSUMAQueryTableResult.WithClause & "|"
                            mdxCommand = mdxCommand & "SELECT|"
                            If newSUMAQueryTableResult.IsNonEmptyDefinedOnColumn Then mdxCommand = mdxCommand & "NON EMPTY|"
                            mdxCommand = mdxCommand & mdxColsNEDP & "|"
                            If mdxColsDP <> "" Then
                                mdxCommand = mdxCommand & "DIMENSION PROPERTIES|"
                                mdxCommand = mdxCommand & mdxColsDP & "|"
                            End If
                            mdxCommand = mdxCommand & "ON AXIS(0)|"
                            mdxCommand = mdxCommand & ",|"
                            If newSUMAQueryTableResult.IsNonEmptyDefinedOnRow Then mdxCommand = mdxCommand & "NON EMPTY|"
                            mdxCommand = mdxCommand & "Filter|"
                            mdxCommand = mdxCommand & "(|"
                            mdxCommand = mdxCommand & mdxRowsNEDP
                            mdxCommand = mdxCommand & ", |"
                            mdxCommand = mdxCommand & newMdxCommand & "|"
                            mdxCommand = mdxCommand & ")|"
                            If mdxRowsDP <> "" Then
                                mdxCommand = mdxCommand & "DIMENSION PROPERTIES|"
                                mdxCommand = mdxCommand & mdxRowsDP & "|"
                            End If
                            mdxCommand = mdxCommand & "ON AXIS(1)|"
                            mdxCommand = mdxCommand & "FROM|"
                            mdxCommand = mdxCommand & newSUMAQueryTableResult.CubeName & "|"
                            If newSUMAQueryTableResult.WhereClause <> "" Then mdxCommand = mdxCommand & "WHERE|" & newSUMAQueryTableResult.WhereClause
                            If newSUMAQueryTableResult.CellPropertiesClause <> "" Then mdxCommand = mdxCommand & vbCrLf & vbCrLf & "CELL PROPERTIES|" & newSUMAQueryTableResult.CellPropertiesClause
                            mdxCommand = CommonRoutines.OptimizeMdxCommand(mdxCommand)
                        End If

                End Select

            End If

            ' A new history entry of the internal isolate-member type is created under the parent
            ' of the current history collection.
            mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent,
                InternalDrillTypeEnum.InternalIsolateMember)

            ' Names are set only when the hierarchy's unique name differs from its dimension's.
            ' Otherwise the entry keeps whatever its constructor gives it.
            If Not hie.Dimension.UniqueName = hie.UniqueName Then

                mvarQueryInternalBase.ShortName = hie.Dimension.Name & "." & hie.Name
                mvarQueryInternalBase.ItemUniqueName = hie.Dimension.UniqueName & "." & hie.UniqueName
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0013_ISOLATE_MEMBER & "(" & mvarQueryInternalBase.ShortName & ")"

            End If

            ''''' TESTING ONLY !!

            If TestingMod_SumAndAverage Then

                ' The finished query is stored as the new base MDX before
                ' AdditionalRowsAndColumnsCalculation extends it. A later isolate then starts from
                ' the query without the added sum and average parts.
                If QueryTableResult.TableOperationsList.Count > 0 AndAlso mdxCommand <> "" Then
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", mdxCommand)
                    mdxCommand = AdditionalRowsAndColumnsCalculation(sender, e, newSUMAQueryTableResult, mdxCommand)
                End If
            End If

            ' An empty command, for example after a cancelled dialog or a missing axis set, leaves
            ' the displayed table unchanged.
            If mdxCommand <> "" Then
                ExecuteInternalQuery(mdxCommand, False)
            End If

        End Sub 'OnMenuIsolateMembers

#End Region ' Routines - Isolate Members

    End Class

End Namespace 'GarroTix.Controls.MSOlap80.InteropAdomd
