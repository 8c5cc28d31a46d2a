' Turns parsed function calls from two parser models (CPInnerFunction and ParserFunction) into
' short argument strings such as "10, Sales" or "Sales, DESC", and adds the list view's behaviour
' for the Delete key, checkbox changes and a "Parallel Member" menu entry. Each
' GetFunctionTemplate overload switches on the function name, reads mostly the first parameter,
' and returns "" for names it does not handle. Only the ParserFunction overload strips square
' brackets and the "[Measures]." prefix from its result. The menu helpers find the entry by its
' Name, "Parallel_Member", so at most one such entry is added per menu.
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Imports Xml = System.Xml


Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class QueryDesignerDataSource
        Inherits BaseToolBarListView


        ''' <summary>
        ''' Reads only parameter 0, plus parameter 1 for Order, and keeps brackets as they are. A
        ''' Nothing or empty parameter list, or a name not listed below, leaves the result as "".
        ''' </summary>
        Private Function GetFunctionTemplate(ByRef MyParserFunction As CPInnerFunction) As String
            Dim mystr As String = ""

            Select Case MyParserFunction.FunctionName
                Case "TopCount", "TopPercent", "TopSum", "BottomCount", "BottomPercent", "BottomSum"
                    If Not (MyParserFunction.FunctionParameters Is Nothing) Then
                        If MyParserFunction.FunctionParameters.Count > 0 Then

                            ' An empty value expression means the count came in as a number, so
                            ' its text form is used. Example: numeric 10 and tuple
                            ' "[Measures].[Sales]" give "10, [Measures].[Sales]".
                            If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                                mystr &= MyParserFunction.FunctionParameters(0).ParameterValueNumeric
                            Else
                                mystr &= MyParserFunction.FunctionParameters(0).ParameterValueExpression
                            End If
                            mystr &= ", "
                            mystr &= MyParserFunction.FunctionParameters(0).ParameterTupleExpression
                        End If
                    End If

                ' The result starts with ", " and holds only the NonEmpty tuple text, so it has no
                ' leading value, unlike the Top/Bottom case.
                Case "NonEmpty"
                    If Not (MyParserFunction.FunctionParameters Is Nothing) Then
                        If MyParserFunction.FunctionParameters.Count > 0 Then
                            mystr &= ", "
                            mystr &= MyParserFunction.FunctionParameters(0).ParameterTupleExpression_NonEmpty

                        End If
                    End If

                ' Head and Tail show only the count, taken from the value expression or else from
                ' the numeric value, with no tuple.
                Case "Head", "Tail"
                    If Not (MyParserFunction.FunctionParameters Is Nothing) Then
                        If MyParserFunction.FunctionParameters.Count > 0 Then

                            If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                                mystr &= MyParserFunction.FunctionParameters(0).ParameterValueNumeric
                            Else
                                mystr &= MyParserFunction.FunctionParameters(0).ParameterValueExpression
                            End If
                        End If
                    End If

                Case "Order"
                    If Not (MyParserFunction.FunctionParameters Is Nothing) Then
                        If MyParserFunction.FunctionParameters.Count > 0 Then
                            ' The branch is gated on ParameterExpression being non-empty, but the
                            ' text it appends is ParameterValueExpression, followed by a direction
                            ' keyword.
                            If Not MyParserFunction.FunctionParameters(0).ParameterExpression = "" Then

                                mystr &= MyParserFunction.FunctionParameters(0).ParameterValueExpression
                                ' The direction depends on how many parameters there are. With one
                                ' parameter it is always BDESC. With two it is BDESC only when the
                                ' second value is exactly "BDESC", and BASC otherwise. With three
                                ' or more no keyword is appended.
                                Select Case MyParserFunction.FunctionParameters.Count - 1
                                    Case 0
                                        mystr &= "BDESC"
                                    Case 1
                                        If MyParserFunction.FunctionParameters(1).ParameterValueExpression = "BDESC" Then
                                            mystr &= "BDESC"
                                        Else
                                            mystr &= "BASC"
                                        End If
                                End Select
                            End If
                        End If
                    End If

                Case "Filter"
                    If Not (MyParserFunction.FunctionParameters Is Nothing) Then
                        If MyParserFunction.FunctionParameters.Count > 0 Then
                            mystr &= MyParserFunction.FunctionParameters(0).ParameterTupleExpression

                            ' Maps the operator enum to padded comparison text. An operator value
                            ' not listed here adds no text, so the tuple and the value then run
                            ' together.
                            Select Case MyParserFunction.FunctionParameters(0).ParameterOperator
                                Case CPInnerFunction.CPInnerFunctionOperator.ParserParameterOperatorIsNot
                                    mystr &= " <> "
                                Case CPInnerFunction.CPInnerFunctionOperator.ParserParameterOperatorIs
                                    mystr &= " = "
                                Case CPInnerFunction.CPInnerFunctionOperator.ParserParameterOperatorLessThan
                                    mystr &= " < "
                                Case CPInnerFunction.CPInnerFunctionOperator.ParserParameterOperatorLessOrEqualThan
                                    mystr &= " <= "
                                Case CPInnerFunction.CPInnerFunctionOperator.ParserParameterOperatorMoreThan
                                    mystr &= " > "
                                Case CPInnerFunction.CPInnerFunctionOperator.ParserParameterOperatorMoreOrEqualThan
                                    mystr &= " >= "
                                Case CPInnerFunction.CPInnerFunctionOperator.ParserParameterOperatorNone
                                    mystr &= " none "
                            End Select

                            ' The same rule as the Top/Bottom case applies: the numeric value is
                            ' used only when the value expression is empty.
                            If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                                mystr &= MyParserFunction.FunctionParameters(0).ParameterValueNumeric
                            Else
                                mystr &= MyParserFunction.FunctionParameters(0).ParameterValueExpression
                            End If
                        End If
                    End If
            End Select
            Return mystr
        End Function

        ''' <summary>
        ''' Covers more functions than the CPInnerFunction overload (Hierarchize, the user-parameter
        ''' Filter, and full Order directions). It ends by removing brackets and the "[Measures]."
        ''' prefix from any non-empty result.
        ''' </summary>
        Private Function GetFunctionTemplate(ByRef MyParserFunction As ParserFunction) As String
            Dim mystr As String = ""

            Select Case MyParserFunction.FunctionName
                Case "TopCount", "TopPercent", "TopSum", "BottomCount", "BottomPercent", "BottomSum"
                    If Not (MyParserFunction.FunctionParameters Is Nothing) Then
                        If MyParserFunction.FunctionParameters.Count > 0 Then

                            If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                                mystr &= MyParserFunction.FunctionParameters(0).ParameterValueNumeric
                            Else
                                mystr &= MyParserFunction.FunctionParameters(0).ParameterValueExpression
                            End If
                            mystr &= ", "
                            mystr &= MyParserFunction.FunctionParameters(0).ParameterTupleExpression
                        End If
                    End If
                Case "Head", "Tail"
                    If Not (MyParserFunction.FunctionParameters Is Nothing) Then
                        If MyParserFunction.FunctionParameters.Count > 0 Then

                            If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                                mystr &= MyParserFunction.FunctionParameters(0).ParameterValueNumeric
                            Else
                                mystr &= MyParserFunction.FunctionParameters(0).ParameterValueExpression
                            End If
                        End If
                    End If
                ' Hierarchize yields "POST" only when the direction value is exactly "DESC", and
                ' "" otherwise. The guard here tests ParameterExpression against Nothing rather
                ' than against "".
                Case "Hierarchize"
                    If Not (MyParserFunction.FunctionParameters Is Nothing) Then
                        If MyParserFunction.FunctionParameters.Count > 0 Then
                            If Not MyParserFunction.FunctionParameters(0).ParameterExpression Is Nothing Then
                                ' With one parameter its own value expression holds the direction,
                                ' and with two the second parameter's does. Three or more
                                ' parameters give "".
                                Select Case MyParserFunction.FunctionParameters.Count - 1
                                    Case 0
                                        If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "DESC" Then
                                            mystr &= "POST"
                                        End If
                                    Case 1
                                        If MyParserFunction.FunctionParameters(1).ParameterValueExpression = "DESC" Then
                                            mystr &= "POST"
                                        End If
                                End Select
                            End If
                        End If
                    End If

                Case "Order"
                    If Not (MyParserFunction.FunctionParameters Is Nothing) Then
                        If MyParserFunction.FunctionParameters.Count > 0 Then
                            If Not MyParserFunction.FunctionParameters(0).ParameterExpression = "" Then

                                ' The sort expression comes first, then ", " and a direction. Any
                                ' value other than BDESC, DESC or ASC, including "", falls back to
                                ' BASC. Example: "[Measures].[Sales]" with a second value of
                                ' "DESC" gives "[Measures].[Sales], DESC", which the final
                                ' stripping turns into "Sales, DESC".
                                mystr &= MyParserFunction.FunctionParameters(0).ParameterExpression
                                Select Case MyParserFunction.FunctionParameters.Count - 1
                                    Case 0
                                        If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "BDESC" Then
                                            mystr &= ", BDESC"
                                        ElseIf MyParserFunction.FunctionParameters(0).ParameterValueExpression = "DESC" Then
                                            mystr &= ", DESC"
                                        ElseIf MyParserFunction.FunctionParameters(0).ParameterValueExpression = "ASC" Then

                                            mystr &= ", ASC"

                                        Else
                                            mystr &= ", BASC"
                                        End If
                                    Case 1
                                        If MyParserFunction.FunctionParameters(1).ParameterValueExpression = "BDESC" Then
                                            mystr &= ", BDESC"
                                        ElseIf MyParserFunction.FunctionParameters(1).ParameterValueExpression = "DESC" Then
                                            mystr &= ", DESC"
                                        ElseIf MyParserFunction.FunctionParameters(1).ParameterValueExpression = "ASC" Then
                                            mystr &= ", ASC"
                                        Else
                                            mystr &= ", BASC"
                                        End If
                                End Select
                            End If
                        End If
                    End If

                Case "Filter"
                    If Not (MyParserFunction.FunctionParameters Is Nothing) Then
                        If MyParserFunction.FunctionParameters.Count > 0 Then
                            mystr &= ", "
                            ' In the user-parameter filter the ", " already written is thrown
                            ' away, because mystr is reassigned below.
                            If MyParserFunction.FunctionParameters(0).ParameterOperator = ParserParameterOperator.ParserParameterOperator_UserParam Then
                                Dim separator As String = MyParserFunction.FunctionParameters(0).ParameterMembersExpression, tempFilter As String = ""
                                ' Split cuts the text at each "CAPTIONS". Element 1 is the text
                                ' between the first and second occurrence, and it stays "" when
                                ' the marker is absent. Example: "xCAPTIONSa|b" gives "a|b".
                                Dim values() As String = Split(MyParserFunction.FunctionParameters(0).ParameterExpression, "CAPTIONS")
                                If values.Length > 1 Then
                                    tempFilter = values(1)
                                End If
                                ' Above this numeric threshold the member expression is shown in
                                ' parentheses as it is. Otherwise the caption list is negated with
                                ' "|" read as OR, so "a|b" becomes "NOT (a OR b)".
                                If MyParserFunction.FunctionParameters(0).ParameterValueNumeric > 77777770 Then
                                    tempFilter = "(" & MyParserFunction.FunctionParameters(0).ParameterMembersExpression & ")"
                                Else
                                    tempFilter = "NOT (" & Replace(tempFilter, "|", " OR ") & ")"
                                End If
                                ' This result starts with a line break and returns before the
                                ' stripping at the end of the function, so brackets in the member
                                ' expression are kept.
                                mystr = vbNewLine & tempFilter
                                Return mystr
                            End If
                            ' The ordinary filter is the tuple, then the operator, then the value.
                            ' Because of the ", " added above, the result reads as ", tuple op
                            ' value".
                            mystr &= MyParserFunction.FunctionParameters(0).ParameterTupleExpression

                            Select Case MyParserFunction.FunctionParameters(0).ParameterOperator
                                Case ParserParameterOperator.ParserParameterOperatorIsNot
                                    mystr &= " <> "
                                Case ParserParameterOperator.ParserParameterOperatorIs
                                    mystr &= " = "
                                Case ParserParameterOperator.ParserParameterOperatorLessThan
                                    mystr &= " < "
                                Case ParserParameterOperator.ParserParameterOperatorLessOrEqualThan
                                    mystr &= " <= "
                                Case ParserParameterOperator.ParserParameterOperatorMoreThan
                                    mystr &= " > "
                                Case ParserParameterOperator.ParserParameterOperatorMoreOrEqualThan
                                    mystr &= " >= "
                                Case ParserParameterOperator.ParserParameterOperatorNone
                                    mystr &= " none "
                            End Select

                            If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                                mystr &= MyParserFunction.FunctionParameters(0).ParameterValueNumeric
                            Else
                                mystr &= MyParserFunction.FunctionParameters(0).ParameterValueExpression
                            End If
                        End If
                    End If
                ' NonEmpty works as in the other overload. The leading ", " survives the final
                ' stripping, since only brackets and the measures prefix are removed.
                Case "NonEmpty"
                    If Not (MyParserFunction.FunctionParameters Is Nothing) Then
                        If MyParserFunction.FunctionParameters.Count > 0 Then
                            mystr &= ", "
                            mystr &= MyParserFunction.FunctionParameters(0).ParameterTupleExpression_NonEmpty

                        End If
                    End If

            End Select
            ' The "[Measures]." prefix must be removed before the brackets. Once the brackets are
            ' gone the prefix text no longer matches. Example: ", [Measures].[Sales] > 100"
            ' becomes ", Sales > 100".
            If Not mystr = "" Then
                mystr = Replace(mystr, "[Measures].", "")
                mystr = Replace(mystr, "[", "")
                mystr = Replace(mystr, "]", "")
            End If
            Return mystr
        End Function

        ''' <summary>
        ''' The Delete key runs the same delete routine with Nothing as its argument. Other keys are
        ''' ignored here.
        ''' </summary>
        Protected Overrides Sub OnListViewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
            If e.KeyCode = Keys.Delete Then
                _do_delete(Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Makes the menu carry one enabled "Parallel Member" entry whose Tag is the given member,
        ''' so its click handler can read the member from the Tag. An existing entry is reused: only
        ''' its Enabled and Tag change, and no second separator is added.
        ''' </summary>
        Private Sub PrepareParallelMemberMenu(ByRef menutimefunction As System.Windows.Forms.ToolStripMenuItem, ByVal mymember As Object)
            Try
                Dim isparallelmenu As Boolean = False
                If Not (menutimefunction Is Nothing) Then
                    For i As Integer = 0 To menutimefunction.DropDownItems.Count - 1
                        ' The type test uses Is, so it matches items whose type is exactly
                        ' ToolStripMenuItem and skips derived item types.
                        If menutimefunction.DropDownItems(i).GetType Is GetType(ToolStripMenuItem) Then
                            If menutimefunction.DropDownItems(i).Name = "Parallel_Member" Then
                                isparallelmenu = True
                                menutimefunction.DropDownItems(i).Enabled = True
                                menutimefunction.DropDownItems(i).Tag = mymember
                                Exit For
                            End If
                        End If

                    Next

                End If

                ' When the menu is Nothing the flag stays False and the Add call below throws. The
                ' empty Catch swallows that, so the call does nothing.
                If Not (isparallelmenu) Then
                    menutimefunction.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
                    Dim MenuPreviousValue As System.Windows.Forms.ToolStripMenuItem
                    ' The new entry takes icon 49 from ImageList16Olap and wires
                    ' ParallelMenuClicked as its click handler. A separator is added just before
                    ' it.
                    MenuPreviousValue = New System.Windows.Forms.ToolStripMenuItem("Parallel Member", ImageList16Olap.Images(49), AddressOf ParallelMenuClicked)
                    MenuPreviousValue.Tag = mymember
                    MenuPreviousValue.Name = "Parallel_Member"
                    MenuPreviousValue.Enabled = True
                    menutimefunction.DropDownItems.Add(MenuPreviousValue)
                End If
            Catch ex As Exception

            End Try



        End Sub

        ''' <summary>
        ''' Only disables an existing entry. It adds nothing when the entry is absent, leaves the
        ''' Tag unchanged, and swallows any exception.
        ''' </summary>
        Private Sub ParallelMemberMenuDisable(ByRef menutimefunction As System.Windows.Forms.ToolStripMenuItem)
            Try
                Dim isparallelmenu As Boolean = False
                If Not (menutimefunction Is Nothing) Then
                    For i As Integer = 0 To menutimefunction.DropDownItems.Count - 1
                        If menutimefunction.DropDownItems(i).GetType Is GetType(ToolStripMenuItem) Then
                            If menutimefunction.DropDownItems(i).Name = "Parallel_Member" Then

                                menutimefunction.DropDownItems(i).Enabled = False

                                Exit For
                            End If
                        End If

                    Next

                End If
            Catch ex As Exception

            End Try



        End Sub

        ''' <summary>
        ''' Reports whether a tree or list object is flagged as included by reading its IsIncluded
        ''' property. Nothing gives False. A type not listed, including subclasses of listed types
        ''' since the match is by exact type, gives True.
        ''' </summary>
        Private Function ListViewItemIncluded(ByVal oo As Object) As Boolean


            If Not (oo Is Nothing) Then
                ' Select Case True tries each Case in order and runs the first whose exact-type
                ' test holds.
                Select Case True
                    Case oo.GetType Is GetType(Member)

                        Return CType(oo, Member).IsIncluded
                    Case oo.GetType Is GetType(CPMember)

                        Return CType(oo, CPMember).IsIncluded

                    Case oo.GetType Is GetType(CPLevel)

                        Return CType(oo, CPLevel).IsIncluded

                    Case oo.GetType Is GetType(TimeMember)

                        Return CType(oo, TimeMember).IsIncluded

                    Case oo.GetType Is GetType(RangeMember)

                        Return CType(oo, RangeMember).IsIncluded

                    Case oo.GetType Is GetType(Level)

                        Return CType(oo, Level).IsIncluded

                    Case oo.GetType Is GetType(Measure)

                        Return CType(oo, Measure).IsIncluded

                    Case oo.GetType Is GetType(Heirarchy)

                        Return CType(oo, Heirarchy).IsIncluded

                    Case oo.GetType Is GetType(LocalCalculatedMember)

                        Return CType(oo, LocalCalculatedMember).IsIncluded

                    Case oo.GetType Is GetType(LocalCalculatedSet)

                        Return CType(oo, LocalCalculatedSet).IsIncluded

                    Case oo.GetType Is GetType(CPMeasureGroup)

                        Return CType(oo, CPMeasureGroup).IsIncluded
                    Case oo.GetType Is GetType(NamedSet)

                        Return CType(oo, NamedSet).IsIncluded

                End Select

                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Lets a check state change only when the mouse went down on the checkbox, and records
        ''' that in CheckListItem. Other changes have NewValue reset to CurrentValue, which undoes
        ''' them, unless BlocCheckedChange is set. The handler takes EventArgs, so it casts e to
        ''' reach the new and current values.
        ''' </summary>
        Private Sub ListViewItemCheck(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.ItemCheck
            If IsMouseDown And IsMouseOnCheckBoxDown Then
                CheckListItem = True
            Else
                CheckListItem = False
                If Not BlocCheckedChange Then
                    CType(e, ItemCheckEventArgs).NewValue = CType(e, ItemCheckEventArgs).CurrentValue
                End If
            End If

        End Sub

    End Class

End Namespace
