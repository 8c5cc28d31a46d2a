' Builds MDX text from the items in the query designer's data-source list for one hierarchy, and
' adds context-menu entries for members. Each list item's Tag holds a server object; every routine
' here picks items by the exact runtime type of that Tag and keeps only those whose hierarchy
' unique name matches the given hierarchy. GetTupleCommand joins member names into one tuple
' string and rejects anything that is not a plain member. CreateMemberCommand turns the matching
' items into an AGGREGATE expression and opens the calculated-member editor with it. Time and
' range members with parallel periods have their parallel-period collection snapshotted before MDX
' is generated and reassigned afterwards.
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits BaseToolBarListView
#Region "Variables"
#End Region

#Region "Internal Functions & Subs"
    ''' <summary>
    ''' Returns the tuple text for MyHierarchy, with each member's MDX joined by "|€CP|". An empty
    ''' list or no matching members gives "". Nothing means the list held a non-member item and an
    ''' error box was already shown. Any exception also gives "", so a caller cannot tell a failure
    ''' from an empty result. MySource is not read here.
    ''' </summary>
    Private Function GetTupleCommand(ByRef MySource As FormQueryDesignerSource, ByRef MyHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) As String
        Try
            Dim mystr As String
            Dim mycounter As Integer
            Dim mymembers As New System.Collections.ArrayList
            Dim mystringassistant As String
            '************************************************************
            mystr = ""
            ' An empty list returns "" rather than Nothing, so it is not treated as a rejected
            ' selection.
            If Me.ListViewControl.Items.Count <= 0 Then Return mystr
            ' For a measure hierarchy the list view is ignored and the designer's parser objects
            ' are read instead.
            If MyHierarchy.IsMeasureHierarchy = False Then
                For Each item As System.Windows.Forms.ListViewItem In Me.ListViewControl.Items
                    ' The first true case wins. "GetType Is" matches the exact type only, so a Tag
                    ' whose type derives from one of these classes matches no case and is skipped
                    ' silently. A Nothing Tag raises an exception, which ends in the catch and
                    ' returns "".
                    Select Case True
                        Case item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
                            ' Any level-like or set-like item aborts the whole tuple, even when it
                            ' belongs to another hierarchy, because the hierarchy is not checked
                            ' before rejecting it.
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0023_TUPLE_MEMBERS_ONLY & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return Nothing
                        Case item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                            ' Members from other hierarchies are skipped without error. The
                            ' comparison of unique names is case-sensitive.
                            If (CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) = True Then
                                mymembers.Add(CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).UniqueName)
                            End If
                        Case item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)
                            ' A CPMember has no level of its own here, so its hierarchy is read
                            ' through its parent member's level.
                            If (CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)).Parent.Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) = True Then
                                mymembers.Add(CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).UniqueName)
                            End If
                        Case item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0023_TUPLE_MEMBERS_ONLY & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return Nothing
                        Case item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0023_TUPLE_MEMBERS_ONLY & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return Nothing
                        Case item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
                            If (CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) = True Then
                                Dim myTimeMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember
                                myTimeMember = CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
                                ' Both lists must be non-empty to take the combined branch. The
                                ' plain And evaluates both counts.
                                If myTimeMember.CPParallelPeriods.Count > 0 And myTimeMember.CPPeriodsToDates.Count > 0 Then
                                    'Parallel Periods - Periods To Date
                                    Dim myparallelcopy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriods
                                    ' Snapshot of the parallel-period collection, taken before any
                                    ' MDX is generated from the member.
                                    myparallelcopy = myTimeMember.CPParallelPeriods.Clone
                                    ' The member's parallel-period option decides between the
                                    ' with-member expression and the full MDX from GetMdx(False,
                                    ' True).
                                    If myTimeMember.CPParallelPeriodOption = CPParallelPeriod.CPOption.Member_Caption_1_Name Then
                                        mymembers.Add(myTimeMember.PPWithMemberExpression1Only)
                                    Else
                                        mymembers.Add(myTimeMember.GetMdx(False, True))
                                    End If
                                    ' After generation the snapshot is assigned back, but only if
                                    ' the count still matches. If the count changed, the
                                    ' collection left by the call is kept.
                                    If myTimeMember.CPParallelPeriods.Count = myparallelcopy.Count Then myTimeMember.CPParallelPeriods = myparallelcopy
                                Else
                                    'Parallel Periods Only
                                    If myTimeMember.CPParallelPeriods.Count > 0 Then
                                        ' This is reached only when the two lists are not both
                                        ' non-empty, so at most one of this block and the
                                        ' periods-to-date block below adds text. A time member
                                        ' with neither list adds nothing, not even its unique
                                        ' name.
                                        Dim myparallelcopy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriods
                                        myparallelcopy = myTimeMember.CPParallelPeriods.Clone
                                        If myTimeMember.CPParallelPeriodOption = CPParallelPeriod.CPOption.Member_Caption_1_Name Then
                                            mymembers.Add(myTimeMember.PPWithMemberExpression1Only)
                                        Else
                                            mymembers.Add(myTimeMember.GetParallelPeriodsMdx(True, True))
                                        End If
                                        If myTimeMember.CPParallelPeriods.Count = myparallelcopy.Count Then myTimeMember.CPParallelPeriods = myparallelcopy
                                    End If

                                    'Periods To Date Only
                                    If myTimeMember.CPPeriodsToDates.Count > 0 Then
                                        ' Periods-to-date output is chosen by DefaultAction, not
                                        ' by CPParallelPeriodOption, which is used for the
                                        ' parallel-period branches.
                                        If myTimeMember.DefaultAction = CPParallelPeriod.CPOption.Member_Caption_1_Name Then
                                            mymembers.Add(myTimeMember.PTDWithMemberExpressionOnly)
                                        Else
                                            mymembers.Add(myTimeMember.GetPeriodsToDateMdx(False))
                                        End If
                                    End If
                                End If
                            End If
                        Case item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
                            ' This case uses a literal English message, while the other rejections
                            ' use the localized resource text.
                            MessageBox.Show("To create tuple you have to use ONLY members", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return Nothing
                        Case item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0023_TUPLE_MEMBERS_ONLY & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return Nothing
                        Case item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0023_TUPLE_MEMBERS_ONLY & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return Nothing
                    End Select
                Next
            Else
                ' Measures are not list items. They come from the designer's parser objects, and a
                ' matching Measure server object contributes its unique name.
                For Each item As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In Me.mvarQueryDesigner.DataParserObjects
                    Select Case True
                        ' This case tests the parser object's own type, while the next case tests
                        ' the type of its ServerObject.
                        Case item.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0023_TUPLE_MEMBERS_ONLY & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return Nothing
                        ' A measure is kept only when its level's hierarchy unique name equals
                        ' MyHierarchy's, compared case-sensitively.
                        Case item.ServerObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                            If CType(item.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) = True Then
                                mymembers.Add(CType(item.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).UniqueName)
                            End If
                        Case item.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)
                    End Select
                Next
            End If
            '************************************************************
            If mymembers.Count <= 0 Then Return ""
            ' The separator goes only between entries. For example, "[A].[x]" and "[A].[y]" give
            ' "[A].[x]|€CP|[A].[y]", and a single member gives just its name.
            For mycounter = 0 To mymembers.Count - 1
                If mystr <> "" Then
                    mystr = mystr + "|€CP|"
                End If
                mystr = mystr + CStr(mymembers(mycounter))
            Next
            '************************************************************
            mystringassistant = ""
            mystringassistant = mystr
            If mystringassistant <> "" Then
                mystr = mystringassistant
            End If
            '************************************************************
            Return mystr
        Catch ex As Exception
            ' Exceptions produce "", the same value as an empty selection.
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Builds an AGGREGATE MDX expression from the list items of MyHierarchy and opens the
    ''' calculated-member editor prefilled with it. Items of every handled kind are accepted here,
    ''' unlike in GetTupleCommand. The routine exits without a dialog when the list is empty,
    ''' nothing matches, or the formatted text is empty. All exceptions are swallowed. MySource is
    ''' not read.
    ''' </summary>
    Friend Sub CreateMemberCommand(ByRef MySource As FormQueryDesignerSource, ByRef MyHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy, Optional ByVal MyIncludeFunctionMdx As Boolean = True)
        Try
            Dim mycounter As Integer
            Dim mymembers As System.Collections.ArrayList
            '**********************************************
            If Me.ListViewControl.Items.Count <= 0 Then Exit Sub
            mymembers = New System.Collections.ArrayList
            '**********************************************
            Dim mystring As String = ""
            '**********************************************
            For Each item As System.Windows.Forms.ListViewItem In Me.ListViewControl.Items
                Select Case True
                    ' A level stands for all of its members. For example, a level "[Date].[Year]"
                    ' contributes "[Date].[Year].AllMembers".
                    Case item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
                        If (CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)).HierarchyUniqueName.Equals(MyHierarchy.UniqueName) = True Then
                            mymembers.Add((CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)).UniqueName + ".AllMembers")
                        End If
                    Case item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                        If (CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) = True Then
                            mymembers.Add(CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).UniqueName)
                        End If
                    Case item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)
                        ' As in GetTupleCommand, a CPMember's hierarchy is found through its
                        ' parent member's level.
                        If (CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)).Parent.Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) = True Then
                            mymembers.Add((CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)).UniqueName)
                        End If
                    Case item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)
                        ' A CPLevel is matched through the hierarchy of the level it wraps, and
                        ' contributes its own unique name.
                        If (CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) = True Then
                            mymembers.Add((CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)).UniqueName)
                        End If
                    Case item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
                        If (CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) = True Then
                            Dim myRangeMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember = CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
                            ' A range member with parallel periods is handled like a time member:
                            ' snapshot the collection, pick the text by the parallel-period
                            ' option, then reassign the snapshot.
                            If myRangeMember.CPParallelPeriods.Count > 0 Then
                                Dim myparallelcopy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriods
                                myparallelcopy = myRangeMember.CPParallelPeriods.Clone
                                If myRangeMember.CPParallelPeriodOption = CPParallelPeriod.CPOption.Member_Caption_1_Name Then
                                    mymembers.Add(myRangeMember.PPWithMemberExpression1Only)
                                Else
                                    mymembers.Add(myRangeMember.GetParallelPeriodsMdx(True, True))
                                End If
                                ' The snapshot is restored only when the count is unchanged after
                                ' generation.
                                If myRangeMember.CPParallelPeriods.Count = myparallelcopy.Count Then myRangeMember.CPParallelPeriods = myparallelcopy
                            Else
                                ' Without parallel periods, DefaultAction picks between the
                                ' with-member expression and the plain unique name.
                                If myRangeMember.DefaultAction = CPParallelPeriod.CPOption.Member_Caption_1_Name Then
                                    mymembers.Add(myRangeMember.WithMemberExpressionOnly)
                                Else
                                    mymembers.Add(myRangeMember.UniqueName)
                                End If
                            End If
                        End If
                    Case item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
                        If (CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) = True Then
                            Dim myTimeMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember
                            myTimeMember = CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
                            ' Time members follow the same branches as in GetTupleCommand. A
                            ' member with neither parallel periods nor periods-to-date adds
                            ' nothing.
                            If myTimeMember.CPParallelPeriods.Count > 0 And myTimeMember.CPPeriodsToDates.Count > 0 Then
                                'Parallel Periods - Periods To Date
                                Dim myparallelcopy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriods
                                myparallelcopy = myTimeMember.CPParallelPeriods.Clone
                                If myTimeMember.CPParallelPeriodOption = CPParallelPeriod.CPOption.Member_Caption_1_Name Then
                                    mymembers.Add(myTimeMember.PPWithMemberExpression1Only)
                                Else
                                    mymembers.Add(myTimeMember.GetMdx(False, True))
                                End If
                                If myTimeMember.CPParallelPeriods.Count = myparallelcopy.Count Then myTimeMember.CPParallelPeriods = myparallelcopy
                            Else
                                'Parallel Periods Only
                                If myTimeMember.CPParallelPeriods.Count > 0 Then
                                    Dim myparallelcopy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriods
                                    myparallelcopy = myTimeMember.CPParallelPeriods.Clone
                                    If myTimeMember.CPParallelPeriodOption = CPParallelPeriod.CPOption.Member_Caption_1_Name Then
                                        mymembers.Add(myTimeMember.PPWithMemberExpression1Only)
                                    Else
                                        mymembers.Add(myTimeMember.GetParallelPeriodsMdx(True, True))
                                    End If
                                    If myTimeMember.CPParallelPeriods.Count = myparallelcopy.Count Then myTimeMember.CPParallelPeriods = myparallelcopy
                                End If

                                'Periods To Date Only
                                If myTimeMember.CPPeriodsToDates.Count > 0 Then
                                    If myTimeMember.DefaultAction = CPParallelPeriod.CPOption.Member_Caption_1_Name Then
                                        mymembers.Add(myTimeMember.PTDWithMemberExpressionOnly)
                                    Else
                                        mymembers.Add(myTimeMember.GetPeriodsToDateMdx(False))
                                    End If
                                End If
                            End If
                        End If
                    Case item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
                        If (CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) = True Then
                            Dim cm As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember = CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
                            ' A local calculated member contributes its expression text, and an
                            ' empty expression is skipped.
                            If cm.Expression <> "" Then
                                mymembers.Add(cm.Expression)
                            End If
                        End If
                    Case item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
                        ' A local calculated set is matched through its Heirarchy property rather
                        ' than through a level.
                        If (CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)).Heirarchy.UniqueName.Equals(MyHierarchy.UniqueName) = True Then
                            Dim ns As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet = CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
                            If ns.Expression <> "" Then
                                mymembers.Add(ns.Expression)
                            End If
                        End If
                    Case item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
                        Dim myNamedSet As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet
                        myNamedSet = CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
                        Dim myFound As Boolean = False
                        Dim myExtractMdx As String = ""
                        ' A named set can span several hierarchies. It matches if any of them has
                        ' MyHierarchy's unique name, compared case-insensitively, unlike the
                        ' case-sensitive checks on the other items.
                        If myNamedSet.Heirarchies.Count > 0 Then
                            For Each mydim As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In myNamedSet.Heirarchies
                                If mydim.UniqueName.ToUpper.Equals(MyHierarchy.UniqueName.ToUpper) = True Then myFound = True
                            Next
                        End If
                        ' A named set not on this hierarchy leaves the Select without adding
                        ' anything.
                        If myFound = False Then Exit Select
                        Dim mycount As Integer = myNamedSet.Heirarchies.Count
                        ' A set on a single hierarchy is used as is, after
                        ' NoDimensionPropertiesString processes its expression.
                        If mycount = 1 Then
                            myExtractMdx = NoDimensionPropertiesString(myNamedSet.SetExpression)
                        ElseIf mycount > 1 Then
                            ' A set on several hierarchies is narrowed with Extract. For example,
                            ' with MyHierarchy "[Product].[Category]" the text is
                            ' "Extract|(|<set>|,|[Product].[Category]|)|".
                            myExtractMdx = myExtractMdx + "Extract" + "|"
                            myExtractMdx = myExtractMdx + "(" + "|"
                            myExtractMdx = myExtractMdx + NoDimensionPropertiesString(myNamedSet.SetExpression) + "|"
                            myExtractMdx = myExtractMdx + "," + "|"
                            myExtractMdx = myExtractMdx + MyHierarchy.UniqueName + "|"
                            myExtractMdx = myExtractMdx + ")" + "|"
                        End If
                        ' mycount can't be 0 here, because a match requires at least one
                        ' hierarchy, so the text is never empty at this point.
                        If myExtractMdx <> "" Then mymembers.Add(myExtractMdx)
                End Select
            Next
            '**********************************************
            If mymembers.Count <= 0 Then Exit Sub
            ' Items are joined with ",|". For example, "[a]" and "[b]" give "[a],|[b]".
            For mycounter = 0 To mymembers.Count - 1
                If mystring <> "" Then mystring = mystring + ",|"
                mystring = mystring + CStr(mymembers(mycounter))
            Next
            '**********************************************
            Dim myFunctionString As String
            myFunctionString = ""
            ' With MyIncludeFunctionMdx False, the hierarchy function step is skipped and the
            ' items are always wrapped in braces, unless a single item already starts with one.
            If MyIncludeFunctionMdx = True Then
                ' The hierarchy function text, when not empty, replaces the item list entirely,
                ' including the brace wrapping below.
                myFunctionString = GetCPHierarchyFunctionMdx(MyHierarchy, mystring)
            End If
            ' Braces are added only when no hierarchy function string was produced and the text
            ' has several items or does not already begin with "{". InStr returns 1 only for a
            ' leading brace and 0 when there is none.
            If (InStr(mystring.Trim, "{") <> 1 Or mymembers.Count > 1) And myFunctionString = "" Then mystring = "{" + "|" + mystring + "|" + "}"
            If myFunctionString <> "" Then mystring = myFunctionString
            '**********************************************
            Dim myAggregate As String
            ' The text is wrapped in AGGREGATE. For example, "{|[a],|[b]|}" becomes
            ' "AGGREGATE|(|{|[a],|[b]|}|)|".
            myAggregate = ""
            If mystring <> "" Then
                myAggregate = myAggregate + "AGGREGATE" + "|"
                myAggregate = myAggregate + "(" + "|"
                myAggregate = myAggregate + mystring + "|"
                myAggregate = myAggregate + ")" + "|"
            End If
            If myAggregate <> "" Then mystring = myAggregate
            ' The pipe-separated text goes through OptimizeMdxCommand and then FormatMdxSyntax. An
            ' empty result ends the routine without opening the editor.
            mystring = CommonRoutines.OptimizeMdxCommand(mystring)
            mystring = CommonRoutines.FormatMdxSyntax(mystring)
            If mystring = "" Then Exit Sub
            Dim myMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember = Nothing
            ' The editor receives the hierarchy, a default member name built from the hierarchy
            ' name (for "Product" this is "Product.Member"), and the formatted expression.
            Dim myEditor As GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCalculatedMemberEditor = New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCalculatedMemberEditor(MyHierarchy, MyHierarchy.Name & ".Member", mystring)
            myEditor.ImageList16 = Me.ImageList16
            myEditor.ImageList16Olap = Me.ImageList16Olap
            myEditor.InitialiseControlState()
            myEditor.IsItDesignerCall = True
            ' The dialog is owned by CPParentForm when one is set, otherwise by this control. The
            ' owner is brought back to the front afterwards.
            If Me.CPParentForm Is Nothing = False Then
                myEditor.ShowDialog(Me.CPParentForm)
                myEditor.SendToBack()
                Me.CPParentForm.BringToFront()
            Else
                myEditor.ShowDialog(Me)
                myEditor.SendToBack()
                Me.BringToFront()
            End If
            If myEditor Is Nothing = False Then
                ' The edited member is read only when the dialog reports DialogOk.
                If myEditor.DialogOk = True Then
                    myMember = myEditor.LocalCalculatedMember
                End If
            End If
            Me.BringToFront()
            ' The editor is closed and disposed on every path that reaches this point, whether or
            ' not the dialog was confirmed.
            myEditor.Close()
            myEditor.Dispose()
            myEditor = Nothing
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds the start/end menu entries for a CPMember. It uses the member's caption and an icon
    ''' chosen by hierarchy kind, and leaves out placeholder cells. Exceptions are swallowed, so no
    ''' entry is added on failure.
    ''' </summary>
    Private Sub FromStart_Or_ToEnd_Menu(ByVal myMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember, ByRef mymenu As System.Windows.Forms.ToolStripMenuItem)
        Try
            Dim myContext As String
            myContext = myMember.Caption
            ' Long captions are cut for the menu. A 60-character caption becomes its first 50
            ' characters followed by " ...", and 50 characters or fewer stay unchanged.
            If myContext.Length > 50 Then myContext = myContext.Substring(0, 50) & " ..."
            Dim myImage As System.Drawing.Image
            If myMember.Heirarchy.IsTimeHierarchy = True Then
                ' Image 54 of ImageList16Olap is used for time hierarchies, and image 35 for all
                ' others.
                myImage = ImageList16Olap.Images(54)
            Else
                myImage = ImageList16Olap.Images(35)
            End If
            ' A tag of a class derived from CPMember always gets the entries. An exact CPMember
            ' gets them only when its option is neither Empty_Cell nor Nothing_to_Write_Here. The
            ' Or evaluates both sides.
            If myMember.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember) Or _
                (myMember.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember) AndAlso _
                myMember.CPMemberOption <> GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.Empty_Cell AndAlso _
                myMember.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember) AndAlso _
                myMember.CPMemberOption <> GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.Nothing_to_Write_Here) Then
                createMenuFromStartUpToEnd(myMember, mymenu, myContext, myImage)
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' The overload for Member has no option filter, so every member reaching it gets the entries.
    ''' Which overload runs depends on the declared type of the argument at the call.
    ''' </summary>
    Private Sub FromStart_Or_ToEnd_Menu(ByVal myMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member, ByRef mymenu As System.Windows.Forms.ToolStripMenuItem)
        Try
            Dim myContext As String
            ' The caption is read through the BaseOlapElement view of the member, then cut to 50
            ' characters as in the CPMember overload.
            myContext = CType(myMember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseOlapElement).Caption()
            If myContext.Length > 50 Then myContext = myContext.Substring(0, 50) & " ..."
            Dim myImage As System.Drawing.Image
            If myMember.Heirarchy.IsTimeHierarchy = True Then
                myImage = ImageList16Olap.Images(54)
            Else
                myImage = ImageList16Olap.Images(35)
            End If
            createMenuFromStartUpToEnd(myMember, mymenu, myContext, myImage)
        Catch ex As System.Exception
        End Try
    End Sub
#End Region

End Class
End Namespace
