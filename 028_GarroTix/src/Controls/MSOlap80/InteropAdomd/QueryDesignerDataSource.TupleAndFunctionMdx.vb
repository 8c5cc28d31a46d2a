' Turns the items selected in this list view into MDX text for the query designer and keeps the
' list ordered by hierarchy. GetTupleCommand_UseTuple reads the selected members, measures or time
' members, records them in TupleHierarchies, TupleMembers and TupleC, and joins their MDX with
' "|€CP|". GetFunctionMdx wraps a given MDX string in the non-local row or column functions chosen
' on the designer form. GetCPHierarchyFunctionMdx hands the MDX to the matching hierarchy's inner
' functions instead. SortElements regroups the items by hierarchy with measures last, raising
' BlocCheckedChange while it clears and refills the list.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Forms.MSOlap80.InteropAdomd

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits BaseToolBarListView

#Region "MEMBERS"

    '-------- PRIVATE MEMBERS


#End Region

#Region "PROPERTIES"

    ''' <summary>
    ''' Gets or sets BlocCheckedChange
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <returns>Boolean</returns>
    ''' <remarks>Property can be read, written</remarks>
    Public Property BlocCheckedChange() As Boolean
        Get
            ' SortElements sets this to True just before it clears and refills the list, and back
            ' to False afterwards, also after a caught error.
            Return mvarBlocCheckedChange
        End Get
        Set(ByVal value As Boolean)
            mvarBlocCheckedChange = value
        End Set
    End Property

#End Region

#Region "FUNCTIONS"

    ''' <summary>
    ''' Builds the tuple text for MyHierarchy from the selected items. It returns Nothing after
    ''' showing a message when a selected item cannot be part of a tuple. It returns "" when nothing
    ''' matches, a second measure is selected or an exception is caught. Otherwise it returns the
    ''' MDX entries joined by "|€CP|".
    ''' </summary>
    Private Function GetTupleCommand_UseTuple(ByRef MySource As FormQueryDesignerSource,
                                              ByRef MyHierarchy As Heirarchy) As String

        Try
            Dim ListIndex As Integer
            Dim tempList As New ArrayList

            Dim LVItem As ListViewItem

            Dim tempMdx As String = ""


            ' An empty list gives "", so no tuple collections are touched.
            If ListViewControl.Items.Count <= 0 Then Return tempMdx

            ' Non-measure hierarchies read this control's own items. The measure hierarchy reads
            ' the measure list on the designer form instead.
            If MyHierarchy.IsMeasureHierarchy = False Then
                'ZA SVE HIJERARHIJE OSIM ZA MEASURE HIJERARHIJU
                Dim totalSelected As Integer = 0
                For Each LVItem In ListViewControl.Items
                    ' Only selected items count; unselected ones are skipped whatever their type.
                    If LVItem.Selected = False Then Continue For
                    totalSelected += 1

                    Select Case True
                        ' GetType() Is GetType(...) matches the exact runtime type only, so a
                        ' subclass of a listed type falls through every case. A Nothing Tag
                        ' throws, which the Catch turns into "".
                        Case LVItem.Tag.GetType() Is GetType(Level)
                            'Level
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0023_TUPLE_MEMBERS_ONLY & ".",
                                            "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return Nothing

                        Case LVItem.Tag.GetType() Is GetType(Member)
                            'Member
                            If DirectCast(LVItem.Tag, Member).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) = True Then
                                tempList.Add(DirectCast(LVItem.Tag, Member).UniqueName)

                                TupleHierarchies.Add(DirectCast(LVItem.Tag, Member).HierarchyUniqueName)
                                TupleMembers.Add(DirectCast(LVItem.Tag, Member).UniqueName)
                                TupleC &= CType(LVItem.Tag, Member).Caption & ","
                            End If
                        Case LVItem.Tag.GetType() Is GetType(CPMember)
                            ' A CPMember's hierarchy is tested through its Parent's level, while
                            ' the recorded hierarchy name comes from its own Heirarchy.
                            If DirectCast(LVItem.Tag, CPMember).Parent.Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) = True Then
                                tempList.Add(DirectCast(LVItem.Tag, CPMember).UniqueName)

                                TupleHierarchies.Add(DirectCast(LVItem.Tag, CPMember).Heirarchy.UniqueName)
                                TupleMembers.Add(DirectCast(LVItem.Tag, CPMember).UniqueName)
                                TupleC &= CType(LVItem.Tag, CPMember).Caption & ","
                            End If
                        Case LVItem.Tag.GetType() Is GetType(CPLevel)
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0023_TUPLE_MEMBERS_ONLY & ".",
                                            "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return Nothing
                        Case LVItem.Tag.GetType() Is GetType(RangeMember)
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0023_TUPLE_MEMBERS_ONLY & ".",
                                            "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return Nothing
                        Case LVItem.Tag.GetType() Is GetType(TimeMember)
                            If DirectCast(LVItem.Tag, TimeMember).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) = True Then
                                Dim mar As TimeMember = DirectCast(LVItem.Tag, TimeMember)
                                ' Time members add MDX text only, never entries in the three tuple
                                ' collections. With both parallel periods and periods-to-date
                                ' present, one combined entry is produced.
                                If mar.CPParallelPeriods.Count > 0 AndAlso mar.CPPeriodsToDates.Count > 0 Then
                                    'True
                                    Dim CloneCPPP As CPParallelPeriods = mar.CPParallelPeriods.Clone()
                                    ' The MemberExpression1Only option takes the stored expression
                                    ' instead of generating MDX.
                                    If mar.CPParallelPeriodOption = CPParallelPeriod.CPOption.MemberExpression1Only Then
                                        tempList.Add(mar.PPWithMemberExpression1Only)
                                    Else
                                        tempList.Add(mar.GetMdx(False, True))
                                    End If

                                    ' The snapshot taken before generation replaces the collection
                                    ' only when the count is unchanged. If the count changed, the
                                    ' collection left by the call is kept.
                                    If mar.CPParallelPeriods.Count = CloneCPPP.Count Then
                                        mar.CPParallelPeriods = CloneCPPP
                                    End If

                                Else

                                    ' With only one kind of period set, this path adds up to two
                                    ' separate entries: the parallel-periods MDX first, then the
                                    ' periods-to-date MDX.
                                    If mar.CPParallelPeriods.Count > 0 Then
                                        'False
                                        Dim CloneCPPP As CPParallelPeriods = mar.CPParallelPeriods.Clone()
                                        If mar.CPParallelPeriodOption = CPParallelPeriod.CPOption.MemberExpression1Only Then
                                            tempList.Add(mar.PPWithMemberExpression1Only)
                                        Else
                                            tempList.Add(mar.GetParallelPeriodsMdx(True, True))
                                        End If

                                        If mar.CPParallelPeriods.Count = CloneCPPP.Count Then
                                            mar.CPParallelPeriods = CloneCPPP
                                        End If
                                    End If

                                    If mar.CPPeriodsToDates.Count > 0 Then
                                        ' This choice is made from DefaultAction, compared against
                                        ' the parallel-period option value, not from
                                        ' CPParallelPeriodOption.
                                        If mar.DefaultAction = CPParallelPeriod.CPOption.MemberExpression1Only Then
                                            tempList.Add(mar.PTDWithMemberExpressionOnly)
                                        Else
                                            tempList.Add(mar.GetPeriodsToDateMdx(False))
                                        End If
                                    End If

                                End If
                            End If

                        Case LVItem.Tag.GetType() Is GetType(LocalCalculatedMember)
                            ' This message is a fixed English text rather than the localized
                            ' resource used by the other cases.
                            MessageBox.Show("To create tuple you have to use ONLY members",
                                            "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return Nothing

                        Case LVItem.Tag.GetType() Is GetType(LocalCalculatedSet)
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0023_TUPLE_MEMBERS_ONLY & ".",
                                            "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return Nothing

                        Case LVItem.Tag.GetType() Is GetType(NamedSet)
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0023_TUPLE_MEMBERS_ONLY & ".",
                                           "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return Nothing

                    End Select

                Next
            Else
                Dim totalSelected As Integer = 0
                ' Only one measure may be selected. Measures from another hierarchy are ignored
                ' like members.
                For Each LVItem In MySource.MeasureDataSource.ListViewControl.Items
                    If LVItem.Selected = False Then Continue For

                    totalSelected += 1
                    ' A second selected measure shows TupleError and returns "", not Nothing.
                    ' Entries already added for the first measure stay in the tuple collections.
                    If totalSelected > 1 Then
                        TupleError("Više 1 selektiran po hijerarhiji")
                        Return ""
                    End If

                    Select Case True
                        Case LVItem.Tag.GetType() Is GetType(Level)
                            'Level
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0023_TUPLE_MEMBERS_ONLY & ".",
                                            "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return Nothing

                        Case LVItem.Tag.GetType() Is GetType(Measure)
                            'Measure
                            If DirectCast(LVItem.Tag, Measure).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) = True Then
                                tempList.Add(DirectCast(LVItem.Tag, Measure).UniqueName)

                                TupleHierarchies.Add(DirectCast(LVItem.Tag, Measure).HierarchyUniqueName)
                                TupleMembers.Add(DirectCast(LVItem.Tag, Measure).UniqueName)
                                TupleC &= CType(LVItem.Tag, Measure).Caption & ","
                            End If
                        ' Selected CPMember items in the measure list add nothing.
                        Case LVItem.Tag.GetType() Is GetType(CPMember)

                    End Select

                Next
            End If

            ' No matching item at all gives "", even if items were selected.
            If tempList.Count <= 0 Then Return ""



            ' Entries are joined in list order. For example, "[A]" and "[B]" give "[A]|€CP|[B]",
            ' with no separator before the first or after the last.
            For ListIndex = 0 To tempList.Count - 1
                If tempMdx <> "" Then tempMdx += "|€CP|"
                tempMdx += CStr(tempList(ListIndex))
            Next

            Dim myMDX As String = ""
            myMDX = tempMdx
            If myMDX <> "" Then
                tempMdx = myMDX
            End If

            Return tempMdx

        Catch ex As Exception

        End Try


        ' Reached only after an exception; the error is swallowed and callers get "".
        Return ""

    End Function

    ''' <summary>
    ''' Looks up the CPHeirarchy whose UniqueName equals MyHeirarchy's and which has at least one
    ''' inner function, then returns its GetFunctionMdx of MyMdx. It returns "" when none matches or
    ''' on any exception.
    ''' </summary>
    Private Function GetCPHierarchyFunctionMdx(ByRef MyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy,
                                               ByVal MyMdx As String) As String

        Dim str As String = ""
        Try

            ' The guard reads the backing field, while the loop below walks the CPHeirarchies
            ' property.
            If mvarCPHeirarchies Is Nothing Then
                Return str
            Else
                If mvarCPHeirarchies.Count <= 0 Then Return str
            End If

            For Each CPH As CPHeirarchy In CPHeirarchies
                ' The first match wins; later hierarchies with the same name are not consulted.
                If CPH.CPInnerFunctions.Count > 0 AndAlso CPH.UniqueName.Equals(MyHeirarchy.UniqueName) = True Then
                    str = CPH.GetFunctionMdx(MyMdx)
                    Exit For
                End If
            Next

        Catch ex As Exception

        End Try

        Return str

    End Function

    ''' <summary>
    ''' Wraps MyMdx in every non-local parser function picked on the form's column or row selector,
    ''' depending on DataType. Unlike the other two functions, it has no Try, so exceptions reach
    ''' the caller.
    ''' </summary>
    Private Function GetFunctionMdx(ByRef MySource As FormQueryDesignerSource,
                                    ByVal MyMdx As String) As String

        Dim str As String = ""

        Dim PF As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunction
        Dim PFs As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctions = Nothing

        ' Any DataType other than Column or Row leaves PFs as Nothing, so the result is "".
        Select Case DataType
            Case DataTypeEnum.Column
                PFs = MySource.QueryColumnFunctionSelector.ParserFunctions
            Case DataTypeEnum.Row
                PFs = MySource.QueryRowFunctionSelector.ParserFunctions
        End Select

        If PFs Is Nothing Then Return str

        If PFs.Count <= 0 Then Return str


        ' Each non-local function writes its opening part "Name|(|" before MyMdx. Local functions
        ' contribute nothing in either loop.
        For Each PF In PFs
            If PF.FunctionIsLocal = False Then
                str &= PF.FunctionName & "|(|"
            End If
        Next

        str &= MyMdx

        'Kako glasi jedan rowcount|€CP|(|€CP|Unit Price|€CP||€CP|,|€CP|3|€CP|)|€CP|

        For Each PF In PFs
            ' Closing parts follow MyMdx in the same list order as the openings. Each one is the
            ' function's parameters from the Select, then "|)|".
            If PF.FunctionIsLocal = False Then
                Select Case PF.FunctionName
                    ' Only the first parameter is used. Example: TopCount with numeric value 10,
                    ' empty value expression and tuple "[Measures].[Sales]" turns MyMdx X into
                    ' "TopCount|(|X,|10, |[Measures].[Sales]||)|".
                    Case "TopCount", "TopPercent", "TopSum", "BottomCount", "BottomPercent", "BottomSum"
                        If PF.FunctionParameters IsNot Nothing AndAlso PF.FunctionParameters.Count > 0 Then
                            str &= ",|"
                            ' An empty value expression falls back to the numeric value, and the
                            ' same rule holds for Head, Tail, Filter and Remove.
                            If PF.FunctionParameters.Item(0).ParameterValueExpression = "" Then
                                str &= PF.FunctionParameters.Item(0).ParameterValueNumeric
                            Else
                                str &= PF.FunctionParameters.Item(0).ParameterValueExpression
                            End If
                            str &= ", |"
                            str &= PF.FunctionParameters.Item(0).ParameterTupleExpression & "|"
                        End If

                    Case "NonEmpty"
                        If PF.FunctionParameters IsNot Nothing AndAlso PF.FunctionParameters.Count > 0 Then
                            str &= ",|"
                            ' NonEmpty adds only its dedicated NonEmpty tuple expression.
                            str &= PF.FunctionParameters.Item(0).ParameterTupleExpression_NonEmpty & "|"
                        End If

                    ' Head and Tail add a single count or expression after a comma.
                    Case "Head", "Tail"
                        If PF.FunctionParameters IsNot Nothing AndAlso PF.FunctionParameters.Count > 0 Then
                            str &= ",|"
                            If PF.FunctionParameters.Item(0).ParameterValueExpression = "" Then
                                str &= PF.FunctionParameters.Item(0).ParameterValueNumeric
                            Else
                                str &= PF.FunctionParameters.Item(0).ParameterValueExpression
                            End If
                            str &= "|"
                        End If

                    Case "Hierarchize"
                        If PF.FunctionParameters IsNot Nothing AndAlso PF.FunctionParameters.Count > 0 Then
                            ' Only lists of one or two parameters are checked, using the last one.
                            ' A "DESC" value adds the POST flag; anything else, or three or more
                            ' parameters, adds nothing.
                            Select Case PF.FunctionParameters.Count - 1
                                Case 0
                                    If PF.FunctionParameters.Item(0).ParameterValueExpression = "DESC" Then str &= "|, POST|"
                                Case 1
                                    If PF.FunctionParameters.Item(1).ParameterValueExpression = "DESC" Then str &= "|, POST|"
                            End Select
                        End If

                    Case "Order"
                        If PF.FunctionParameters IsNot Nothing AndAlso PF.FunctionParameters.Count > 0 Then
                            If PF.FunctionParameters.Count > 0 Then
                                ' The sort key is the first parameter's tuple expression. The
                                ' direction is the value expression of the last parameter when
                                ' there are one or two, and is omitted for longer lists.
                                str &= ", "
                                str &= PF.FunctionParameters.Item(0).ParameterTupleExpression & "|"
                                Select Case PF.FunctionParameters.Count - 1
                                    Case 0
                                        str &= "|, " & PF.FunctionParameters.Item(0).ParameterValueExpression
                                    Case 1
                                        str &= "|, " & PF.FunctionParameters.Item(1).ParameterValueExpression
                                End Select
                            End If
                        End If

                    ' Both functions build "set, condition" from the first parameter only: left
                    ' side, operator, then value.
                    Case "Filter", "Remove"
                        If PF.FunctionParameters IsNot Nothing Then
                            If PF.FunctionParameters.Count > 0 Then
                                str &= "|, "
                                ' A search condition writes its members expression plus a line
                                ' break and gets no operator or value appended below.
                                If PF.FunctionParameters.Item(0).ParameterOperator = Parser.ParserParameterOperator.SEARCH_CONDITION Then
                                    str &= PF.FunctionParameters.Item(0).ParameterMembersExpression & vbNewLine
                                    str &= "|"
                                Else
                                    str &= PF.FunctionParameters.Item(0).ParameterTupleExpression
                                End If
                                Select Case PF.FunctionParameters.Item(0).ParameterOperator
                                    Case ParserParameterOperator.NOT_EQUAL
                                        str &= " <> "
                                    Case ParserParameterOperator.EQUAL
                                        str &= " = "
                                    Case ParserParameterOperator.LESS
                                        str &= " < "
                                    Case ParserParameterOperator.LESS_OR_EQUAL
                                        str &= " <= "
                                    Case ParserParameterOperator.GREATER
                                        str &= " > "
                                    Case ParserParameterOperator.GREATER_OR_EQUAL
                                        str &= " >= "
                                    Case ParserParameterOperator.NONE
                                        ' NONE writes the literal word " none " between the two
                                        ' sides.
                                        str &= " none "
                                End Select

                                If PF.FunctionParameters.Item(0).ParameterOperator <> ParserParameterOperator.SEARCH_CONDITION Then
                                    If PF.FunctionParameters.Item(0).ParameterValueExpression = "" Then
                                        str &= PF.FunctionParameters.Item(0).ParameterValueNumeric
                                    Else
                                        str &= PF.FunctionParameters.Item(0).ParameterValueExpression
                                    End If
                                End If
                            End If
                        End If
                End Select
                ' Every non-local function is closed here, including names with no case above,
                ' which get no parameters at all.
                str &= "|)|"
            End If
        Next

        Return str

    End Function

    ''' <summary>
    ''' Regroups the list items so those of one hierarchy are contiguous: in sortedList order when
    ''' given, otherwise in order of first appearance. Measure items go last. The list is rebuilt
    ''' only when every item is placed exactly once.
    ''' </summary>
    Public Sub SortElements(Optional ByVal sortedList As Strings.CPStrings = Nothing)

        Dim updateBegun As Boolean = False
        Try
            Dim mvarHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing
            ' Skipped entirely while a checked-state change is in progress. The exit happens
            ' before any flag or BeginUpdate is touched.
            If IsListViewItemCheckedChamged = True Then Exit Sub
            Dim SortedH As Strings.CPStrings

            ' A supplied list is used as is. The built list holds each hierarchy name once, so no
            ' hierarchy is grouped twice.
            If sortedList IsNot Nothing Then
                SortedH = sortedList
            Else
                SortedH = New Strings.CPStrings
                For Each LBLVI As ListViewItem In ListViewControl.Items
                    ' Every Tag must implement IHierarchy. Otherwise the cast throws and the
                    ' caught error leaves the list unchanged.
                    mvarHeirarchy = CType(LBLVI.Tag, IHierarchy).Heirarchy
                    If SortedH.Contains(mvarHeirarchy.UniqueName) = False Then SortedH.Add(mvarHeirarchy.UniqueName)
                Next
            End If

            Dim tempArray As New ArrayList

            ListViewControl.BeginUpdate()
            updateBegun = True

            'SORTED LIST VEĆ SADRŽI SAMO JEDAN PUT UniqueName KORIŠTENE HIJERARHIJE, NASUPROT TOME,
            ' NA LISTVIEWCONTROL-U IMA REDUNDANTNO RAZMJEŠTENIH ITEMA PO HIJERARHIJAMA. ONAJ TKO NAĐE ELEGANTNIJE
            ' RJEŠENJE KUGLA NEKA! AL BUDALE, NE BAŠ! :)))

            'TO JEST DAKLE SVEDENO NA TO DA SE U GORNJEM UVJETU UŠLO JEDNOM TE ZATO NIJE DOŠLO DO PONOVNOG PUNJENJA
            ' TEMPARRAY, STO JE IMALO ZA POSLJEDICU BRISANJE ITEMA

            Dim tempListViewItem As ListViewItem
            ' Measures are excluded here even when their hierarchy is listed, so they are added
            ' only once in the loop below. Example: items H2a, H1b, Measure m, H2c become H2a,
            ' H2c, H1b, m.
            For Each HEIRARCHYABBR As String In SortedH
                For Each LBLVI As ListViewItem In ListViewControl.Items
                    Dim tempType As System.Type = LBLVI.Tag.GetType
                    Dim tempLBLVI As ListViewItem = LBLVI
                    Dim ih As IHierarchy = CType(LBLVI.Tag, IHierarchy)
                    If ih.Heirarchy.UniqueName = HEIRARCHYABBR AndAlso tempType IsNot GetType(Measure) Then
                        tempArray.Add(tempLBLVI)
                    End If
                Next
            Next

            ' Measure items keep their relative order at the end of the new sequence.
            For Each tempListViewItem In ListViewControl.Items
                If CType(tempListViewItem.Tag, Object).GetType Is GetType(Measure) Then tempArray.Add(tempListViewItem)
            Next

            BlocCheckedChange = True

            ' A hierarchy missing from sortedList, or listed twice, makes the counts differ. The
            ' list is then left as it was rather than losing or duplicating items.
            If ListViewControl.Items.Count = tempArray.Count Then
                ListViewControl.Items.Clear()
                Dim tempEnumerator As IEnumerator = tempArray.GetEnumerator()
                ' Selection marking is switched off while AddListItem refills the list and
                ' switched back on afterwards.
                MarkSelectedIndex = False
                While tempEnumerator.MoveNext()
                    AddListItem(CType(tempEnumerator.Current, ListViewItem), CType(tempEnumerator.Current, ListViewItem).Tag)
                End While
                MarkSelectedIndex = True
            End If

        Catch ex As Exception
            Dim s As String = ""
        End Try

        ' EndUpdate runs only if BeginUpdate was reached, so an early cast failure does not
        ' unbalance the pair.
        If updateBegun = True Then ListViewControl.EndUpdate()


        MarkSelectedIndex = True
        ' These resets run after the Try, so they also follow a caught exception.
        BlocCheckedChange = False


    End Sub

#End Region

End Class
End Namespace
