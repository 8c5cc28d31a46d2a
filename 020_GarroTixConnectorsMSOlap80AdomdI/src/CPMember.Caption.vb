' Partial piece of CPMember that builds the read-only display caption for a member, plus a plain
' stored tuple-expression string. The Caption getter starts from the underlying member's caption
' and applies the member's CPOption, either replacing the text (math, tuple, set, range, level,
' date-offset captions) or adding a suffix or wrapper. When the member sits under other CPMembers,
' each option from GetParentMembers is applied first, and then the member's own option. The result
' loses "[Measures]." and all square brackets, is written to CPmemberCaption_New and is returned.
' Any exception is shown in a message box and never leaves the getter.
Option Strict Off
Option Explicit On
Imports ADOMD = Microsoft.AnalysisServices.AdomdClient
Imports AMO = Microsoft.AnalysisServices
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.cpcommon

Partial Public Class CPMember
    Inherits CPFunctionMember
    Implements ILocalization

#Region "Private Properties"


#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Computed on every read and never stored as the property value. The setter always throws, so
    ''' callers must change the underlying options or captions instead of assigning text.
    ''' </summary>
    Public Overrides Property Caption() As String
        Get

            ' Starts empty, so an early exit or an exception before any assignment yields "".
            Dim retValue As String = ""
            Try
                ' This Return leaves before the assignment to CPmemberCaption_New at the end, so
                ' that field keeps its previous value when there is no parent.
                If mvarParent Is Nothing Then Return retValue

                ' Top-level member: only this member's own option is applied to the base caption,
                ' with "." used as the joining separator.
                If ParentCPMember Is Nothing Then
                    retValue = mvarParent.MemberCaption
                    ' Options fall into two groups. Math, Tuple, Set, CPSet, CPRangeMember, Level
                    ' and Ascendants replace or wrap the base caption, while the navigation
                    ' options append a suffix to it. CPOption_None leaves MemberCaption as it is.
                    Select Case mvarCPOption
                        Case CPOption.CPOption_None

                        Case CPOption.CPOption_Math
                            retValue = MathCaptionByUser

                        Case CPOption.CPOption_Tuple, CPOption.CPOption_CPTimeMember, CPOption.CPOption_Parallel_Member
                            ' TupleCaption separates its parts with "||"; here they become ", ",
                            ' so "A||B" is shown as "A, B".
                            retValue = Replace(TupleCaption, "||", ", ")

                        Case CPOption.CPOption_Set
                            ' For sets the "||" separators are removed outright rather than turned
                            ' into commas, so "A||B" becomes "Set{AB}".
                            retValue = "Set{" & Replace(TupleCaption, "||", "") & "}"

                        Case CPOption.CPOption_CPSet
                            retValue = "Set{" & Replace(TupleCaption, "||", "") & "}"

                        Case CPOption.CPOption_CPRangeMember
                            ' Same as the set form but without the "Set" prefix.
                            retValue = "{" & Replace(TupleCaption, "||", "") & "}"

                        Case CPOption.CPOption_Level
                            ' Reads mvarDescendantLevel with no Nothing check; a missing level
                            ' ends up in the Catch block.
                            retValue = "Level(" + mvarDescendantLevel.Caption + ")"

                        Case CPOption.CPOption_Children
                            retValue = retValue & ".Children"

                        Case CPOption.CPOption_Descendants
                            retValue = retValue & ".Descendants(" & mvarDescendantLevel.Caption & ")"

                        Case CPOption.CPOption_Filter
                            retValue = retValue & ", Filter"

                        Case CPOption.CPOption_NextMember
                            retValue = retValue & ".NextMember"

                        Case CPOption.CPOption_PrevMember
                            retValue = retValue & ".PrevMember"

                        Case CPOption.CPOption_FirstChild
                            retValue = retValue & ".FirstChild"

                        Case CPOption.CPOption_FirstSibling
                            retValue = retValue & ".FirstSibling"

                        Case CPOption.CPOption_LastChild
                            retValue = retValue & ".LastChild"

                        Case CPOption.CPOption_LastSibling
                            retValue = retValue & ".LastSibling"

                        Case CPOption.CPOption_Aggregate
                            retValue = retValue & "." + My.Resources.CubePlayerLocalization.Z00001_AGGREGATE

                        Case CPOption.CPOption_Aggregate_New
                            ' The tuple caption is appended straight after the base caption, with
                            ' no separator between them.
                            retValue = retValue & TupleCaption

                        Case CPOption.CPOption_Ascendants
                            ' Ascendants wraps the caption instead of adding a suffix, for example
                            ' "X" becomes "Ascendants(X)".
                            retValue = "Ascendants(" & retValue & ")"

                        Case CPOption.CPOption_LastPeriods
                            ' Lag -2 gives (-2-1)*-1 = 3, so the text is "(1+3 " followed by the
                            ' localized AFTER text. Lag 3 gives 3-1 = 2, so the text is "(1+2 "
                            ' followed by BEFORE. Lag 0 is not negative, so it takes the BEFORE
                            ' branch and shows "1+-1".
                            If Lag < 0 Then
                                retValue = retValue & "." + My.Resources.CubePlayerLocalization.Z00002_LAST_PERIOD + " (1+" + CStr((Lag - 1) * -1) + " " + My.Resources.CubePlayerLocalization.Z00002_AFTER + ")"
                            Else
                                retValue = retValue & "." + My.Resources.CubePlayerLocalization.Z00002_LAST_PERIOD + " (1+" & (Lag - 1).ToString & " " + My.Resources.CubePlayerLocalization.Z00002_BEFORE + ")"
                            End If

                        Case CPOption.CPOption_PreviousYMD
                            Dim DateDimName As String = ""

                            ' Uses the cached caption once it is non-empty. A later change to
                            ' MojPomak therefore does not change this caption unless CPYMDcaption
                            ' is cleared.
                            If CPYMDcaption <> "" Then
                                retValue = CPYMDcaption
                            Else

                                ' The label for the date part is chosen in order: the level
                                ' caption, then a name taken from the unique names, then the
                                ' localized DATE text.
                                If mvarParent IsNot Nothing AndAlso mvarParent.Level IsNot Nothing AndAlso mvarParent.Level.Caption <> "" Then
                                    DateDimName = mvarParent.Level.Caption
                                ElseIf mvarParent IsNot Nothing AndAlso Not String.IsNullOrEmpty(mvarParent.LevelUniqueName) AndAlso Not String.IsNullOrEmpty(mvarParent.HierarchyUniqueName) Then
                                    ' Example: LevelUniqueName "[Date].[Calendar].[Month]" minus
                                    ' HierarchyUniqueName "[Date].[Calendar]" leaves ".[Month]".
                                    ' Removing ".[" and then "]" leaves "Month".
                                    DateDimName = Replace(mvarParent.LevelUniqueName, mvarParent.HierarchyUniqueName, "")
                                    DateDimName = Replace(DateDimName, ".[", "")
                                    DateDimName = Replace(DateDimName, "]", "")
                                Else
                                    DateDimName = My.Resources.CubePlayerLocalization.Z00002_DATE
                                End If

                                ' MojPomak is upper-cased and split on "|". The checks below read
                                ' indexes 0 through 4, so a value with fewer than five parts
                                ' raises an exception that the Catch block handles. Because of the
                                ' upper-casing, a lowercase "w" or "q" still matches.
                                Dim OffsetParts = Split(MojPomak.ToUpper, "|")

                                ' All five parts "+0" are shown as TODAY.
                                If OffsetParts(0) = "+0" AndAlso OffsetParts(1) = "+0" AndAlso OffsetParts(2) = "+0" AndAlso OffsetParts(3) = "+0" AndAlso OffsetParts(4) = "+0" Then
                                    retValue = DateDimName + "(" + My.Resources.CubePlayerLocalization.Z00002_TODAY + ")"

                                ElseIf OffsetParts(0) = "+0" AndAlso OffsetParts(1) = "+0" AndAlso OffsetParts(2) = "+0" AndAlso OffsetParts(3) = "+0" AndAlso OffsetParts(4) = "-1" Then
                                    ' Only the last part is "-1", with the others "+0", which is
                                    ' shown as YESTERDAY.
                                    retValue = DateDimName + "(" + My.Resources.CubePlayerLocalization.Z00002_YESTERDAY + ")"

                                ElseIf OffsetParts(0) = "W" AndAlso OffsetParts(1) = "+0" AndAlso OffsetParts(2) = "+0" AndAlso OffsetParts(3) = "-1" AndAlso OffsetParts(4) = "+0" Then
                                    ' A "W" marker in part 0 together with "-1" in part 3 is shown
                                    ' as PREVIOUS_WEEK.
                                    retValue = DateDimName + "(" + My.Resources.CubePlayerLocalization.Z00002_PREVIOUS_WEEK + ")"

                                ElseIf OffsetParts(0) = "+0" AndAlso OffsetParts(1) = "+0" AndAlso OffsetParts(2) = "-1" AndAlso OffsetParts(3) = "+0" AndAlso OffsetParts(4) = "+0" Then
                                    ' "-1" in part 2 alone is shown as PREVIOUS_MONTH.
                                    retValue = DateDimName + "(" + My.Resources.CubePlayerLocalization.Z00002_PREVIOUS_MONTH + ")"

                                ElseIf OffsetParts(0) = "Q" AndAlso OffsetParts(1) = "-1" AndAlso OffsetParts(2) = "+0" AndAlso OffsetParts(3) = "+0" AndAlso OffsetParts(4) = "+0" Then
                                    ' A "Q" marker in part 0 together with "-1" in part 1 is shown
                                    ' as PREVIOUS_QUARTER.
                                    retValue = DateDimName + "(" + My.Resources.CubePlayerLocalization.Z00002_PREVIOUS_QUARTER + ")"

                                ElseIf OffsetParts(0) = "-1" AndAlso OffsetParts(1) = "+0" AndAlso OffsetParts(2) = "+0" AndAlso OffsetParts(3) = "+0" AndAlso OffsetParts(4) = "+0" Then
                                    retValue = DateDimName + "(" + My.Resources.CubePlayerLocalization.Z00002_PREVIOUS_YEAR + ")"

                                ElseIf OffsetParts(0) = "W" AndAlso OffsetParts(1) = "+0" AndAlso OffsetParts(2) = "+0" AndAlso OffsetParts(3) = "+0" AndAlso OffsetParts(4) = "+0" Then
                                    retValue = DateDimName + "(" + My.Resources.CubePlayerLocalization.Z00002_THIS_WEEK + ")"

                                ElseIf OffsetParts(0) = "+0" AndAlso OffsetParts(1) = "+0" AndAlso OffsetParts(2) = "-0" AndAlso OffsetParts(3) = "+0" AndAlso OffsetParts(4) = "+0" Then
                                    ' This check depends on "-0" being a different string from
                                    ' "+0". "-0" in part 2 is shown as THIS_MONTH, while all "+0"
                                    ' is TODAY.
                                    retValue = DateDimName + "(" + My.Resources.CubePlayerLocalization.Z00002_THIS_MONTH + ")"

                                ElseIf OffsetParts(0) = "Q" AndAlso OffsetParts(1) = "+0" AndAlso OffsetParts(2) = "+0" AndAlso OffsetParts(3) = "+0" AndAlso OffsetParts(4) = "+0" Then
                                    retValue = DateDimName + "(" + My.Resources.CubePlayerLocalization.Z00002_THIS_QUARTER + ")"

                                ElseIf OffsetParts(0) = "-0" AndAlso OffsetParts(1) = "+0" AndAlso OffsetParts(2) = "+0" AndAlso OffsetParts(3) = "+0" AndAlso OffsetParts(4) = "+0" Then
                                    ' In the same way, "-0" in part 0 is shown as THIS_YEAR.
                                    retValue = DateDimName + "(" + My.Resources.CubePlayerLocalization.Z00002_THIS_YEAR + ")"

                                Else
                                    ' Any other combination shows the raw parts 0, 2 and 4 under
                                    ' the localized YEAR, MONTH and DAY labels; parts 1 and 3 are
                                    ' left out.
                                    retValue = DateDimName + "(" + My.Resources.CubePlayerLocalization.Z00002_YEAR + " " + OffsetParts(0) + ", " + My.Resources.CubePlayerLocalization.Z00002_MONTH + " " + OffsetParts(2) + ", " + My.Resources.CubePlayerLocalization.Z00002_DAY + " " + OffsetParts(4) + ")"
                                End If

                                ' Caches the result so that the next read returns it straight from
                                ' the check above.
                                CPYMDcaption = retValue
                            End If

                        Case CPOption.CPOption_InnerFunction
                            If CPInnerFunction IsNot Nothing Then
                                ' "Item" is handled separately: its first parameter's numeric
                                ' value becomes the index, as in ".Item(3)", and the function
                                ' template is not used.
                                If CPInnerFunction.FunctionName = "Item" Then
                                    retValue = retValue + ".Item(" + CPInnerFunction.FunctionParameters(0).ParameterValueNumeric.ToString + ")"
                                Else
                                    ' Any other inner function is appended as ".Name(args)", with
                                    ' the argument text coming from GetFunctionTemplate.
                                    retValue = retValue + "." + CPInnerFunction.FunctionName & "(" & GetFunctionTemplate(CPInnerFunction) & ")"
                                End If
                            End If
                    End Select
                Else
                    ' Nested member: the options from GetParentMembers are applied in turn, and
                    ' then this member's own option.
                    Dim tmpParentMembers As CPMembers
                    tmpParentMembers = Me.GetParentMembers
                    ' The base caption comes from MemberDef when it exists, otherwise from
                    ' MemberCaption.
                    If mvarParent.MemberDef IsNot Nothing Then
                        retValue = mvarParent.MemberDef.Caption
                    Else
                        retValue = mvarParent.MemberCaption
                    End If


                    If Not tmpParentMembers Is Nothing AndAlso tmpParentMembers.Count > 0 Then
                        Dim k As Integer
                        ' Runs from the highest index down to 0, and each step works on the
                        ' caption left by the step before. A replacing option such as Math or
                        ' Tuple throws away everything built so far.
                        For k = tmpParentMembers.Count - 1 To 0 Step -1
                            Dim tmpCPM = tmpParentMembers.Item(k)

                            Select Case tmpCPM.CPMemberOption
                                Case CPOption.CPOption_None

                                Case CPOption.CPOption_Math
                                    retValue = tmpCPM.MathCaptionByUser

                                Case CPOption.CPOption_Tuple, CPOption.CPOption_CPTimeMember, CPOption.CPOption_Parallel_Member
                                    retValue = Replace(tmpCPM.TupleCaption, "||", ", ")

                                Case CPOption.CPOption_Set
                                    retValue = "Set{" & Replace(tmpCPM.TupleCaption, "||", "") & "}"

                                Case CPOption.CPOption_CPSet
                                    retValue = "Set{" & Replace(tmpCPM.TupleCaption, "||", "") & "}"

                                Case CPOption.CPOption_CPRangeMember
                                    retValue = "{" & Replace(tmpCPM.TupleCaption, "||", "") & "}"

                                Case CPOption.CPOption_Level
                                    ' Unlike the top-level branch, this reads the collection
                                    ' item's DescendantLevel and strips "||" from its caption.
                                    retValue = "Level(" + Replace(tmpCPM.DescendantLevel.Caption, "||", "") + ")"

                                Case CPOption.CPOption_Children
                                    retValue = retValue & ".Children"

                                Case CPOption.CPOption_Descendants
                                    ' Descendants is skipped without a change when the item has no
                                    ' DescendantLevel.
                                    If Not tmpCPM.DescendantLevel Is Nothing Then
                                        retValue = retValue & ".Descendants(" & tmpCPM.DescendantLevel.Caption & ")"
                                    End If

                                Case CPOption.CPOption_Filter
                                    retValue = retValue & ", Filter"

                                Case CPOption.CPOption_NextMember
                                    retValue = retValue & ".NextMember"

                                Case CPOption.CPOption_PrevMember
                                    retValue = retValue & ".PrevMember"

                                Case CPOption.CPOption_FirstChild
                                    retValue = retValue & ".FirstChild"

                                Case CPOption.CPOption_FirstSibling
                                    retValue = retValue & ".FirstSibling"

                                Case CPOption.CPOption_LastChild
                                    retValue = retValue & ".LastChild"

                                Case CPOption.CPOption_LastSibling
                                    retValue = retValue & ".LastSibling"

                                Case CPOption.CPOption_Aggregate
                                    retValue = retValue & "." + My.Resources.CubePlayerLocalization.Z00001_AGGREGATE

                                Case CPOption.CPOption_Aggregate_New
                                    retValue = retValue & tmpCPM.TupleCaption

                                Case CPOption.CPOption_Ascendants
                                    retValue = "Ascendants(" & retValue & ")"

                                Case CPOption.CPOption_LastPeriods
                                    If tmpCPM.Lag < 0 Then
                                        ' The same Lag arithmetic as the top-level branch, but
                                        ' with no space before "(1+".
                                        retValue = retValue & "." + My.Resources.CubePlayerLocalization.Z00002_LAST_PERIOD + "(1+" + CStr((tmpCPM.Lag - 1) * -1) + " " + My.Resources.CubePlayerLocalization.Z00002_AFTER + ")"
                                    Else
                                        retValue = retValue & "." + My.Resources.CubePlayerLocalization.Z00002_LAST_PERIOD + "(1+" & (tmpCPM.Lag - 1).ToString & " " + My.Resources.CubePlayerLocalization.Z00002_BEFORE + ")"
                                    End If

                                Case CPOption.CPOption_PreviousYMD
                                    Dim MyMojPomak() As String

                                    ' The offset comes from this member's MojPomak, not from the
                                    ' collection item. When it is Nothing, the code looks up to
                                    ' four ParentCPMember steps above this member.
                                    If MojPomak IsNot Nothing Then
                                        MyMojPomak = Split(MojPomak.ToUpper, "|")
                                        retValue = YMDCaption(MyMojPomak)
                                    Else

                                        ' Each step up the chain dereferences the next
                                        ' ParentCPMember without a Nothing check, so a shorter
                                        ' chain ends in the Catch block.
                                        If ParentCPMember.MojPomak IsNot Nothing Then
                                            MyMojPomak = Split(ParentCPMember.MojPomak.ToUpper, "|")
                                            retValue = YMDCaption(MyMojPomak)
                                        Else

                                            If ParentCPMember.ParentCPMember.MojPomak IsNot Nothing Then
                                                MyMojPomak = Split(ParentCPMember.ParentCPMember.MojPomak.ToUpper, "|")
                                                retValue = YMDCaption(MyMojPomak)
                                            Else

                                                If ParentCPMember.ParentCPMember.ParentCPMember.MojPomak IsNot Nothing Then
                                                    MyMojPomak = Split(ParentCPMember.ParentCPMember.ParentCPMember.MojPomak.ToUpper, "|")
                                                    retValue = YMDCaption(MyMojPomak)
                                                Else

                                                    If ParentCPMember.ParentCPMember.ParentCPMember.ParentCPMember.MojPomak IsNot Nothing Then
                                                        MyMojPomak = Split(ParentCPMember.ParentCPMember.ParentCPMember.ParentCPMember.MojPomak.ToUpper, "|")
                                                        retValue = YMDCaption(MyMojPomak)
                                                    Else
                                                        ' When none of the checked members has an offset, a
                                                        ' generic caption is built from the localized DATE
                                                        ' and YMD texts.
                                                        retValue = My.Resources.CubePlayerLocalization.Z00002_DATE + "(" + My.Resources.CubePlayerLocalization.Z00002_YMD + ")"
                                                    End If

                                                End If

                                            End If
                                        End If
                                    End If


                                Case CPOption.CPOption_InnerFunction
                                    If tmpCPM.CPInnerFunction IsNot Nothing Then
                                        If tmpCPM.CPInnerFunction.FunctionName = "Item" Then
                                            ' For "Item", the caption built so far is wrapped in
                                            ' parentheses before ".Item(n)" is added.
                                            retValue = "(" & retValue + ").Item(" + tmpCPM.CPInnerFunction.FunctionParameters(0).ParameterValueNumeric.ToString + ")"
                                        Else
                                            ' Other inner functions are added after ", " rather
                                            ' than with ".".
                                            retValue = retValue & ", " & tmpCPM.CPInnerFunction.FunctionName & "(" & GetFunctionTemplate(tmpCPM.CPInnerFunction) & ")"
                                        End If
                                    End If

                            End Select
                        Next
                    End If

                    ' This member's own option is applied last. Several results differ from the
                    ' top-level branch, as noted on the affected cases.
                    Select Case mvarCPOption
                        Case CPOption.CPOption_None

                        Case CPOption.CPOption_Math
                            retValue = MathCaptionByUser

                        Case CPOption.CPOption_Tuple, CPOption.CPOption_CPTimeMember, CPOption.CPOption_Parallel_Member
                            retValue = Replace(TupleCaption, "||", ", ")

                        Case CPOption.CPOption_Set
                            retValue = "Set{" & Replace(TupleCaption, "||", "") & "}"

                        Case CPOption.CPOption_CPSet
                            retValue = "Set{" & Replace(TupleCaption, "||", "") & "}"

                        Case CPOption.CPOption_CPRangeMember
                            retValue = "{" & Replace(TupleCaption, "||", "") & "}"

                        Case CPOption.CPOption_Level
                            ' Here Level uses this member's TupleCaption, not its descendant
                            ' level.
                            retValue = "Level(" + Replace(TupleCaption, "||", "") + ")"

                        Case CPOption.CPOption_Children
                            ' Children and Descendants are joined with ", " in this branch, but
                            ' with "." at top level.
                            retValue = retValue & ", Children"

                        Case CPOption.CPOption_Descendants
                            retValue = retValue & ", Descendants(" & mvarDescendantLevel.Caption & ")"

                        Case CPOption.CPOption_Filter
                            retValue = retValue & ", Filter"

                        Case CPOption.CPOption_NextMember
                            retValue = retValue & ".NextMember"

                        Case CPOption.CPOption_PrevMember
                            retValue = retValue & ".PrevMember"

                        Case CPOption.CPOption_FirstChild
                            retValue = retValue & ".FirstChild"

                        Case CPOption.CPOption_FirstSibling
                            retValue = retValue & ".FirstSibling"

                        Case CPOption.CPOption_LastChild
                            retValue = retValue & ".LastChild"

                        Case CPOption.CPOption_LastSibling
                            retValue = retValue & ".LastSibling"

                        Case CPOption.CPOption_Aggregate
                            retValue = retValue & "." + My.Resources.CubePlayerLocalization.Z00001_AGGREGATE

                        Case CPOption.CPOption_Aggregate_New
                            ' Aggregate_New replaces the caption with the tuple caption here,
                            ' whereas at top level it appends it.
                            retValue = TupleCaption

                        Case CPOption.CPOption_Ascendants
                            retValue = "Ascendants(" & retValue & ")"

                        Case CPOption.CPOption_LastPeriods
                            If Lag < 0 Then
                                ' The "1+" prefix is absent in this branch, so Lag 3 gives "(2 "
                                ' followed by BEFORE, and Lag -2 gives "(3 " followed by AFTER.
                                retValue = retValue & "." + My.Resources.CubePlayerLocalization.Z00002_LAST_PERIOD + "(" + CStr((Lag - 1) * -1) + " " + My.Resources.CubePlayerLocalization.Z00002_AFTER + ")"
                            Else
                                retValue = retValue & "." + My.Resources.CubePlayerLocalization.Z00002_LAST_PERIOD + "(" + (Lag - 1).ToString + " " + My.Resources.CubePlayerLocalization.Z00002_BEFORE + ")"
                            End If

                        Case CPOption.CPOption_PreviousYMD
                            Dim MyMojPomak() As String

                            ' MojPomak is read without a Nothing check; if it is Nothing, the
                            ' resulting exception goes to the Catch block.
                            MyMojPomak = Split(MojPomak.ToUpper, "|")

                            retValue = YMDCaption(MyMojPomak)

                        Case CPOption.CPOption_InnerFunction
                            If Not Me.CPInnerFunction Is Nothing Then
                                If Me.CPInnerFunction.FunctionName = "Item" Then
                                    ' "Item" wraps the caption, for example "X" with index 2
                                    ' becomes "(X).Item(2)".
                                    retValue = "(" + retValue + ").Item(" + Me.CPInnerFunction.FunctionParameters(0).ParameterValueNumeric.ToString + ")"
                                Else
                                    ' Other functions take the caption as their first argument, as
                                    ' in "Name(X, args)".
                                    retValue = Me.CPInnerFunction.FunctionName & "(" + retValue + ", " & GetFunctionTemplate(Me.CPInnerFunction) & ")"
                                End If
                            End If

                    End Select

                End If

                ' Cleanup applies to every branch and runs before the CPMCaption override below.
                If retValue <> "" Then
                    ' Removing the measures prefix first means "[Measures].[Sales]" becomes
                    ' "Sales" and not "Measures.Sales".
                    retValue = Replace(retValue, "[Measures].", "")

                    ' All square brackets are removed, so "[Product].[Bikes]" becomes
                    ' "Product.Bikes".
                    retValue = Replace(retValue, "[", "")
                    retValue = Replace(retValue, "]", "")

                End If

                ' For a nested LastPeriods member, a non-empty CPMCaption replaces everything
                ' built above and is not bracket-stripped.
                If Not Me.ParentCPMember Is Nothing Then

                    If Me.CPMemberOption = CPOption.CPOption_LastPeriods Then
                        If CPMCaption <> "" Then
                            retValue = CPMCaption
                        End If
                    End If

                End If

            Catch ex As Exception
                ' The error is reported to the user and not rethrown, so the getter returns
                ' whatever text was built before the failure.
                MessageBox.Show("SetCaption CPmember" & vbCrLf & vbCrLf & ex.Message.ToString, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            ' Records the last computed caption in CPmemberCaption_New; this also happens after a
            ' caught exception.
            CPmemberCaption_New = retValue

            Return retValue

        End Get
        Set(ByVal Value As String)

            ' Every assignment fails, because the caption can only be derived.
            Throw New System.Exception("Can't set Caption on CPMember.")

        End Set
    End Property

    ''' <summary>
    ''' Plain stored string with no checks; the Caption getter does not read it.
    ''' </summary>
    Public Property TupleWithMemberExpression() As String
        Get

            Return mvarTupleWithMemberExpression

        End Get
        Set(ByVal Value As String)
            mvarTupleWithMemberExpression = Value
        End Set
    End Property

#End Region

#Region "Public Methods"


#End Region

#Region "Private Methods"

#End Region
End Class
