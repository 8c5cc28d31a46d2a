' Builds MDX expression text for a function or operator applied to the items currently selected in
' the designer's list view. One routine handles dimension-side objects and the other handles
' measures. Both write into the shared fields MyMDXx and WithMDXx. MyMDXx receives
' myfunctionStart, then each item's reference joined by myOperator, then myFunctionEnd; WithMDXx
' collects the calculated-member definitions those references depend on. WithMDXx is only appended
' to here, so whatever it held before a call is kept, and a caller wanting a fresh list must clear
' it first.
#Region "Namespaces"
Imports System.Xml.XPath
Imports GarroTix.Connectors.MSOlap80.InteropAdomd
Imports AdomdServer = GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports C1.Win.C1FlexGrid
#End Region

Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class QueryDesignerDataSource
    Inherits BaseToolBarListView

#Region "Functions"

    ''' <summary>
    ''' Dispatches on the exact runtime type of each selected item's Tag, so a subclass matches no
    ''' case and is skipped. Each item adds to MyMDXx either a unique name or the bracketed name of
    ''' a calculated member whose Aggregate definition goes into WithMDXx. A null Tag throws, ending
    ''' the loop silently through the empty Catch.
    ''' </summary>
    Private Sub ReturnMDXmember(ByVal myfunctionStart As String, ByVal myFunctionEnd As String, ByVal myOperator As String)
        Dim mymember As AdomdServer.CPMember = Nothing
        Dim tempAllMembers As String = ".Members"
        If IsAllMember Then tempAllMembers = ".AllMembers"
        Try
            MyMDXx = myfunctionStart
            ' Items are taken in the order of SelectedItems, which fixes the order of terms in
            ' MyMDXx and of definitions in WithMDXx.
            For Each item As ListViewItem In Me.ListViewControl.SelectedItems
                Select Case True
                    ' A plain member needs no definition; its unique name goes in directly,
                    ' followed by the operator.
                    Case item.Tag.GetType Is GetType(AdomdServer.Member)
                        MyMDXx += CType(item.Tag, AdomdServer.Member).UniqueName & myOperator
                    Case item.Tag.GetType Is GetType(AdomdServer.Level)
                        ' A level is wrapped in a calculated member, named by
                        ' CheckAndReturnWithName and placed under the level's hierarchy, that
                        ' aggregates the level; only that bracketed name is referenced in MyMDXx.
                        Dim MyMemberName As String = CheckAndReturnWithName("")
                        Dim MyTestMemberMDX As String = "| MEMBER | " & CType(item.Tag, AdomdServer.Level).Heirarchy.UniqueName & ".[" & MyMemberName & "]" & "| AS | '|Aggregate" & vbCrLf & "(" & vbCrLf & CType(item.Tag, AdomdServer.Level).UniqueName & vbCrLf & ")'| |"
                        WithMDXx &= MyTestMemberMDX & " |"
                        MyMDXx &= "[" & MyMemberName & "]" & myOperator
                    Case item.Tag.GetType Is GetType(AdomdServer.CPLevel)
                        Dim MyMemberName As String = CheckAndReturnWithName("")
                        Dim MyTestMemberMDX As String = "| MEMBER | " & CType(item.Tag, AdomdServer.CPLevel).Heirarchy.UniqueName & ".[" & MyMemberName & "]" & "| AS | '|Aggregate" & vbCrLf & "(" & vbCrLf & CType(item.Tag, AdomdServer.CPLevel).UniqueName & vbCrLf & ")'| |"
                        WithMDXx &= MyTestMemberMDX & " |"
                        MyMDXx &= "[" & MyMemberName & "]" & myOperator
                        ' A CPLevel may carry definitions of its own, appended after the wrapper
                        ' so both end up in WithMDXx.
                        If CType(item.Tag, AdomdServer.CPLevel).WithMemberExpression <> "" Then
                            WithMDXx &= CType(item.Tag, AdomdServer.CPLevel).WithMemberExpression & " |"
                        End If
                    Case item.Tag.GetType Is GetType(AdomdServer.RangeMember)
                        mymember = AdomdServer.CPMember.CreateCPRangeMember(CType(item.Tag, AdomdServer.RangeMember))
                        ' With ChildrenAvgGrowth the range is referenced through its
                        ' AggregateUniqueName, and its WithMemberExpression is added to WithMDXx
                        ' only when the operator contains "+ |" or "- |".
                        If CType(item.Tag, AdomdServer.RangeMember).DefaultAction = AdomdServer.CPParallelPeriod.CPOption.ChildrenAvgGrowth Then
                            If myOperator.Contains("+ |") Or myOperator.Contains("- |") Then
                                Dim MyMemberName As String = CheckAndReturnWithName("")
                                WithMDXx &= CType(item.Tag, AdomdServer.RangeMember).WithMemberExpression & " |"
                                MyMDXx &= CType(item.Tag, AdomdServer.RangeMember).AggregateUniqueName & myOperator
                            Else
                                MyMDXx &= CType(item.Tag, AdomdServer.RangeMember).AggregateUniqueName & myOperator
                            End If
                        Else
                            ' For those addition and subtraction operators the range is folded
                            ' into one named Aggregate member; for any other operator its tuple of
                            ' member unique names is used as is.
                            If myOperator.Contains("+ |") Or myOperator.Contains("- |") Then
                                Dim MyMemberName As String = CheckAndReturnWithName("")
                                Dim MyTestMemberMDX As String = "| MEMBER | " & CType(item.Tag, AdomdServer.RangeMember).Heirarchy.UniqueName & ".[" & MyMemberName & "]" & "| AS | '|Aggregate" & vbCrLf & "(" & vbCrLf & CType(item.Tag, AdomdServer.RangeMember).UniqueName & vbCrLf & ")'| |"
                                WithMDXx &= MyTestMemberMDX & " |"
                                MyMDXx &= "[" & MyMemberName & "]" & myOperator
                            Else
                                MyMDXx &= mymember.TupleMembersUN & myOperator
                            End If
                            If mymember.WithMemberExpression <> "" Then
                                WithMDXx &= mymember.TupleWithMemberExpression & " |"
                            End If
                        End If

                    Case item.Tag.GetType Is GetType(AdomdServer.TimeMember)
                        ' Time members are converted to a CPMember and referenced by their tuple
                        ' of unique names without a wrapper.
                        mymember = AdomdServer.CPMember.CreateCPTimeMember(CType(item.Tag, AdomdServer.TimeMember))
                        MyMDXx &= mymember.TupleMembersUN & myOperator
                        If mymember.WithMemberExpression <> "" Then
                            WithMDXx &= mymember.TupleWithMemberExpression & " |"
                        End If

                    Case item.Tag.GetType Is GetType(AdomdServer.CPMember)
                        mymember = CType(item.Tag, AdomdServer.CPMember)
                        ' Members whose option is one of these fourteen values are wrapped in a
                        ' named Aggregate member, while any other option is referenced by its own
                        ' unique name; in both cases the member's WithMemberExpression is appended
                        ' afterwards when non-empty.
                        If mymember.CPMemberOption = AdomdServer.CPMember.CPOption.CurrentMembers OrElse mymember.CPMemberOption = AdomdServer.CPMember.CPOption.ParallelMember OrElse mymember.CPMemberOption = AdomdServer.CPMember.CPOption.ParallelPeriod OrElse mymember.CPMemberOption = AdomdServer.CPMember.CPOption.StrToMember OrElse mymember.CPMemberOption = AdomdServer.CPMember.CPOption.ChildrenAvg OrElse mymember.CPMemberOption = AdomdServer.CPMember.CPOption.ChildrenCount OrElse mymember.CPMemberOption = AdomdServer.CPMember.CPOption.ChildrenMax OrElse mymember.CPMemberOption = AdomdServer.CPMember.CPOption.ChildrenAvgGrowth OrElse mymember.CPMemberOption = AdomdServer.CPMember.CPOption.ChildrenMaxGrowth OrElse mymember.CPMemberOption = AdomdServer.CPMember.CPOption.ChildrenMinGrowth OrElse mymember.CPMemberOption = AdomdServer.CPMember.CPOption.ChildrenMin OrElse mymember.CPMemberOption = AdomdServer.CPMember.CPOption.ChildrenSum OrElse mymember.CPMemberOption = AdomdServer.CPMember.CPOption.TimeMember OrElse mymember.CPMemberOption = AdomdServer.CPMember.CPOption.ParallelPeriodAvg Then
                            Dim MyMemberName As String = CheckAndReturnWithName("")
                            Dim MyTestMemberMDX As String = "| MEMBER | " & CType(item.Tag, AdomdServer.CPMember).Heirarchy.UniqueName & ".[" & MyMemberName & "]" & "| AS | '|Aggregate" & vbCrLf & "(" & vbCrLf & CType(item.Tag, AdomdServer.CPMember).UniqueName & vbCrLf & ")'| |"
                            WithMDXx &= MyTestMemberMDX & " |"
                            MyMDXx &= "[" & MyMemberName & "]" & myOperator
                        Else
                            MyMDXx &= CType(item.Tag, AdomdServer.CPMember).UniqueName & myOperator
                        End If
                        If CType(item.Tag, AdomdServer.CPMember).WithMemberExpression <> "" Then
                            WithMDXx &= CType(item.Tag, AdomdServer.CPMember).WithMemberExpression & " |"
                        End If

                    Case item.Tag.GetType Is GetType(AdomdServer.LocalCalculatedMember)
                        ' Local calculated members are converted like time members and referenced
                        ' by their tuple of unique names, with no Aggregate wrapper.
                        mymember = AdomdServer.CPMember.CreateCPMemberLCM(CType(item.Tag, AdomdServer.LocalCalculatedMember))
                        MyMDXx &= mymember.TupleMembersUN & myOperator
                        If mymember.WithMemberExpression <> "" Then
                            WithMDXx &= mymember.TupleWithMemberExpression & " |"
                        End If

                    Case item.Tag.GetType Is GetType(AdomdServer.LocalCalculatedSet)
                        ' Sets are always wrapped: CreateCPSet builds a CPMember honouring
                        ' IsAllMember, and the Aggregate is taken over its tuple member names so
                        ' MyMDXx gets a single bracketed name.
                        mymember = AdomdServer.CPMember.CreateCPSet(CType(item.Tag, AdomdServer.LocalCalculatedSet), IsAllMember, Nothing)
                        Dim MyMemberName As String = CheckAndReturnWithName("")
                        Dim MyTestMemberMDX As String = "| MEMBER | " & mymember.Heirarchy.UniqueName & ".[" & MyMemberName & "]" & "| AS | '|Aggregate" & vbCrLf & "(" & vbCrLf & mymember.TupleMembersUN & vbCrLf & ")'| |"
                        WithMDXx &= MyTestMemberMDX & " |"
                        MyMDXx &= "[" & MyMemberName & "]" & myOperator
                        If mymember.WithMemberExpression <> "" Then
                            WithMDXx &= mymember.TupleWithMemberExpression & " |"
                        End If

                    Case item.Tag.GetType Is GetType(AdomdServer.NamedSet)
                        ' Named sets follow exactly the same path as local calculated sets.
                        mymember = AdomdServer.CPMember.CreateCPSet(CType(item.Tag, AdomdServer.NamedSet), IsAllMember, Nothing)
                        Dim MyMemberName As String = CheckAndReturnWithName("")
                        Dim MyTestMemberMDX As String = "| MEMBER | " & mymember.Heirarchy.UniqueName & ".[" & MyMemberName & "]" & "| AS | '|Aggregate" & vbCrLf & "(" & vbCrLf & mymember.TupleMembersUN & vbCrLf & ")'| |"
                        WithMDXx &= MyTestMemberMDX & " |"
                        MyMDXx &= "[" & MyMemberName & "]" & myOperator
                        If mymember.WithMemberExpression <> "" Then
                            WithMDXx &= mymember.TupleWithMemberExpression & " |"
                        End If
                End Select
            Next
            ' Removes the trailing operator, assuming it is three characters long; the length
            ' guard leaves an empty selection as myfunctionStart followed by myFunctionEnd.
            ' Example: start "F(", items A and B, operator " , " gives "F(A , B , ", trimmed to
            ' "F(A , B", then end ")" yields "F(A , B)".
            If MyMDXx.Length > myfunctionStart.Length Then MyMDXx = MyMDXx.Substring(0, MyMDXx.Length - 3)
            MyMDXx &= myFunctionEnd
            ' Drops the final two characters, the " |" separator left after the last definition; a
            ' string of three characters or fewer is left untouched.
            If WithMDXx <> "" AndAlso WithMDXx.Length > 3 Then WithMDXx = WithMDXx.Substring(0, WithMDXx.Length - 2)

        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same contract as ReturnMDXmember, but only Measure tags are used and every other type is
    ''' skipped. Each measure contributes its tuple MDX when it is a tuple, otherwise its unique
    ''' name, followed by a space and myOperator.
    ''' </summary>
    Private Sub ReturnMDXmeasure(ByVal myfunctionStart As String, ByVal myFunctionEnd As String, ByVal myOperator As String)
        Dim mymember As AdomdServer.CPMember = Nothing
        Dim tempAllMembers As String = ".Members"
        If IsAllMember Then tempAllMembers = ".AllMembers"
        Try
            MyMDXx = myfunctionStart
            For Each item As ListViewItem In Me.ListViewControl.SelectedItems
                Select Case True
                    Case item.Tag.GetType Is GetType(AdomdServer.Measure)
                        If CType(item.Tag, AdomdServer.Measure).IsItTuple Then
                            MyMDXx &= CType(item.Tag, AdomdServer.Measure).TupleMDX & " " & myOperator
                        Else
                            MyMDXx &= CType(item.Tag, AdomdServer.Measure).UniqueName & " " & myOperator
                        End If
                        ' The definition follows the same tuple test: tuple measures supply
                        ' TupleWithMemberExpressionMDX and plain ones WithMemberExpression, each
                        ' only when non-empty.
                        If CType(item.Tag, AdomdServer.Measure).IsItTuple Then
                            If CType(item.Tag, AdomdServer.Measure).TupleWithMemberExpressionMDX <> "" Then
                                WithMDXx &= CType(item.Tag, AdomdServer.Measure).TupleWithMemberExpressionMDX & " |"
                            End If
                        Else
                            If CType(item.Tag, AdomdServer.Measure).WithMemberExpression <> "" Then
                                WithMDXx &= CType(item.Tag, AdomdServer.Measure).WithMemberExpression & " |"
                            End If
                        End If

                End Select
            Next
            ' This trim has no length guard. With no selected measures, three characters are cut
            ' from myfunctionStart itself. If myfunctionStart is shorter than three, Substring
            ' throws and the empty Catch leaves MyMDXx equal to myfunctionStart without
            ' myFunctionEnd.
            MyMDXx = MyMDXx.Substring(0, MyMDXx.Length - 3)
            MyMDXx &= myFunctionEnd
            ' Same cleanup as in the member routine, removing the trailing " |" after the last
            ' collected definition.
            If WithMDXx <> "" AndAlso WithMDXx.Length > 3 Then WithMDXx = WithMDXx.Substring(0, WithMDXx.Length - 2)

        Catch ex As System.Exception

        End Try
    End Sub

#End Region
End Class

End Namespace
