' Builds MDX text from the rows selected in the list view and appends it to the shared strings
' MyMDXx, the set expression, and WithMDXx, the calculated-member definitions. For each row, the
' exact runtime type of its Tag picks the text to append. Levels and hierarchies get a member-set
' suffix chosen by IsAllMember. Plain and custom members are appended by unique name, and some are
' wrapped in braces depending on OperatorMDX. Range, time, local calculated and set objects are
' first turned into a CPMember by a factory, and its tuple text is used instead. OperatorMDX
' follows every fragment, and " |" follows every WITH expression added.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server


Namespace Controls.MSOlap80.InteropAdomd
    
    Partial Public Class QueryDesignerDataSource
        Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView
        
        Private Sub ReturnMDXset()
            
            Dim Item As System.Windows.Forms.ListViewItem
            ' MDXItem is read only by the Level and Hierarchy cases: True for IsAllMember gives
            ' ".AllMembers", otherwise ".Members".
            Dim MDXItem As String = ""
            ' MyCPM holds the factory result for the current row only; each factory Case reassigns
            ' it before reading it, so no value carries over between rows.
            Dim MyCPM As CPMember = Nothing
            If (IsAllMember = True) Then
                MDXItem = ".AllMembers"
            Else
                MDXItem = ".Members"
            End If
            ' An exception (such as an item whose Tag is Nothing or a failed cast) ends the loop,
            ' puts MyMDXx and WithMDXx back to their values before the loop and is thrown again.
            Dim StartMDXx As String = MyMDXx
            Dim StartWithMDXx As String = WithMDXx
            Try
                ' Fragments are appended in SelectedItems order, so the expression follows the
                ' selection order, and an empty selection leaves both strings as they were.
                ' Because OperatorMDX is added after every fragment, including the last, the
                ' result ends with the operator.
                For Each Item In Me.ListViewControl.SelectedItems
                    ' Select Case True runs the first Case whose test is True. The tests compare
                    ' exact types, so a Tag of a derived type matches only a Case for its own
                    ' type, and a Tag of an unlisted type adds nothing.
                    Select Case True
                        Case (Item.Tag.GetType Is GetType(Member))
                            ' Both Contains calls run, because Or does not short-circuit. For
                            ' example, with OperatorMDX "+" and UniqueName "[A].[B]" this appends
                            ' "{|[A].[B]|}+", and with "*" it appends "[A].[B]*".
                            If OperatorMDX.Contains("+") Or OperatorMDX.Contains("-") Then
                                MyMDXx = MyMDXx _
                                            + "{|" + DirectCast(Item.Tag, Member).UniqueName + "|}" + OperatorMDX
                            Else
                                MyMDXx = MyMDXx + DirectCast(Item.Tag, Member).UniqueName + OperatorMDX
                            End If
                        Case (Item.Tag.GetType Is GetType(Level))
                            ' For example, a level "[Time].[Year]" with IsAllMember False and
                            ' OperatorMDX "," appends "[Time].[Year].Members,".
                            MyMDXx = MyMDXx + DirectCast(Item.Tag, Level).UniqueName + MDXItem + OperatorMDX
                        Case (Item.Tag.GetType Is GetType(Heirarchy))
                            MyMDXx = MyMDXx + DirectCast(Item.Tag, Heirarchy).UniqueName + MDXItem + OperatorMDX
                        Case (Item.Tag.GetType Is GetType(CPLevel))
                            ' A CPLevel gets no member-set suffix, and its WITH expression is
                            ' added only when it is not empty.
                            MyMDXx = MyMDXx + DirectCast(Item.Tag, CPLevel).UniqueName + OperatorMDX
                            If (DirectCast(Item.Tag, CPLevel).WithMemberExpression <> "") Then
                                WithMDXx = WithMDXx + DirectCast(Item.Tag, CPLevel).WithMemberExpression + " |"
                            End If
                        Case (Item.Tag.GetType Is GetType(CPMember))
                            'ide raboljen pesonalizirani member (negativen, obraten, +-obraten, fakturan i sl.)
                            If OperatorMDX.Contains("+ |") _
                                    AndAlso Not (DirectCast(Item.Tag, CPMember).CPMemberOption = CPMember.CPOption.IncomeIfNegative _
                                    Or DirectCast(Item.Tag, CPMember).CPMemberOption = CPMember.CPOption.DueIfPositive _
                                    Or DirectCast(Item.Tag, CPMember).CPMemberOption = CPMember.CPOption.IncomeIfNegativePlusDueIfPositive _
                                    Or DirectCast(Item.Tag, CPMember).CPMemberOption = CPMember.CPOption.DueIfPositivePlusIncomeIfNegative _
                                    Or DirectCast(Item.Tag, CPMember).CPMemberOption = CPMember.CPOption.DueIfPositivePlusIncomeIfNegativeInPercentPstNx _
                                    Or DirectCast(Item.Tag, CPMember).CPMemberOption = CPMember.CPOption.Correlation _
                                    Or DirectCast(Item.Tag, CPMember).CPMemberOption = CPMember.CPOption.Min _
                                    Or DirectCast(Item.Tag, CPMember).CPMemberOption = CPMember.CPOption.Max _
                                    Or DirectCast(Item.Tag, CPMember).CPMemberOption = CPMember.CPOption.Avg _
                                    Or DirectCast(Item.Tag, CPMember).CPMemberOption = CPMember.CPOption.Sum _
                                    Or DirectCast(Item.Tag, CPMember).CPMemberOption = CPMember.CPOption.ThreePeriodMovingAverage) Then
                                ' Braces are added only when the operator contains "+ |" and the
                                ' option is none of those listed. For example, UniqueName
                                ' "[M].[X]" with OperatorMDX "+ |" gives "{[M].[X]}|+ |".
                                MyMDXx = MyMDXx + "{" + DirectCast(Item.Tag, CPMember).UniqueName + "}|" + OperatorMDX
                            Else
                                MyMDXx = MyMDXx + DirectCast(Item.Tag, CPMember).UniqueName + OperatorMDX
                            End If
                            If (DirectCast(Item.Tag, CPMember).WithMemberExpression <> "") Then
                                WithMDXx = WithMDXx + DirectCast(Item.Tag, CPMember).WithMemberExpression + " |"
                            End If
                        Case (Item.Tag.GetType Is GetType(RangeMember))
                            ' The emptiness test reads the Tag's own WithMemberExpression, but the
                            ' text appended comes from the factory result's
                            ' TupleWithMemberExpression.
                            MyCPM = CPMember.CreateCPRangeMember(DirectCast(Item.Tag, IHierarchy))
                            MyMDXx = MyMDXx + MyCPM.TupleMembersUN + OperatorMDX
                            If (DirectCast(Item.Tag, RangeMember).WithMemberExpression <> "") Then
                                WithMDXx = WithMDXx + MyCPM.TupleWithMemberExpression + " |"
                            End If
                        Case (Item.Tag.GetType Is GetType(TimeMember))
                            ' Same pattern as RangeMember, with the WITH test reached through a
                            ' BaseObject cast of the Tag.
                            MyCPM = CPMember.CreateCPTimeMember(DirectCast(Item.Tag, IHierarchy))
                            MyMDXx = MyMDXx + MyCPM.TupleMembersUN + OperatorMDX
                            If (DirectCast(Item.Tag, BaseObject).WithMemberExpression <> "") Then
                                WithMDXx = WithMDXx + MyCPM.TupleWithMemberExpression + " |"
                            End If
                        Case (Item.Tag.GetType Is GetType(LocalCalculatedMember))
                            MyCPM = CPMember.CreateCPMemberLCM(DirectCast(Item.Tag, IHierarchy))
                            MyMDXx = MyMDXx + MyCPM.TupleMembersUN + OperatorMDX
                            If (DirectCast(Item.Tag, LocalCalculatedMember).WithMemberExpression <> "") Then
                                WithMDXx = WithMDXx + MyCPM.TupleWithMemberExpression + " |"
                            End If
                        Case (Item.Tag.GetType Is GetType(LocalCalculatedSet))
                            ' LocalCalculatedSet and NamedSet both go through CreateCPSet, which
                            ' is passed the current IsAllMember and Nothing as its third argument.
                            MyCPM = CPMember.CreateCPSet(DirectCast(Item.Tag, IHierarchy), IsAllMember, Nothing)
                            MyMDXx = MyMDXx + MyCPM.TupleMembersUN + OperatorMDX
                            If (DirectCast(Item.Tag, LocalCalculatedSet).WithMemberExpression <> "") Then
                                WithMDXx = WithMDXx + MyCPM.TupleWithMemberExpression + " |"
                            End If
                        Case (Item.Tag.GetType Is GetType(NamedSet))
                            MyCPM = CPMember.CreateCPSet(DirectCast(Item.Tag, IHierarchy), IsAllMember, Nothing)
                            MyMDXx = MyMDXx + MyCPM.TupleMembersUN + OperatorMDX
                            If (DirectCast(Item.Tag, NamedSet).WithMemberExpression <> "") Then
                                WithMDXx = WithMDXx + MyCPM.TupleWithMemberExpression + " |"
                            End If
                    End Select
                Next
            Catch ex As Exception
                MyMDXx = StartMDXx
                WithMDXx = StartWithMDXx
                Throw
            End Try
        End Sub
        
    End Class
    
End Namespace
