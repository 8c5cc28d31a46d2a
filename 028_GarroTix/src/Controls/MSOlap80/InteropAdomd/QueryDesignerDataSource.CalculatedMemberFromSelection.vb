' Builds MDX text for a calculated member from the items selected in the list view. ReturnCPmember
' walks ListViewControl.SelectedItems and picks a branch by the exact runtime type of each item's
' Tag. It writes into two shared strings: MyMDXx gets the operand list between myfunctionStart and
' myFunctionEnd, and WithMDXx collects the MEMBER definitions those operands rely on.
' CheckAndReturnWithName supplies the helper member names, and each Member operand extends a chain
' of CPMember objects through the ByRef argument.
#Region "Imports"

Imports System.Xml.XPath
Imports GarroTix.Connectors.MSOlap80.GarroTixMdxEditor
Imports GarroTix.Connectors.MSOlap80.GarroTixEditorControlBase
Imports GarroTix.CommonDefinitions
Imports GarroTix.MiniGraph
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

#End Region

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class QueryDesignerDataSource
        Inherits BaseToolBarListView

        ''' <summary>
        ''' Joins every selected item except the first into MyMDXx with myOperator, and adds any
        ''' helper definitions it needs to WithMDXx. Returns the CPMember made for the last
        ''' Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member item, or Nothing when no such item was handled.
        ''' </summary>
        Private Function ReturnCPmember(ByRef myCPmember As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember, ByVal myfunctionStart As String, ByVal myFunctionEnd As String, ByVal myOperator As String) As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember
            Dim myReturnCPmember As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember = Nothing
            ' Stays Nothing unless the Member branch runs, so the function returns Nothing when
            ' the selection holds no plain Member items.
            Dim myNewCPmember As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember = Nothing
            Dim myMemberStringHierarchy As String = ".Members"
            If IsAllMember Then
                myMemberStringHierarchy = ".AllMembers"
            End If

            Dim myOption As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption
            ' Only these two exact strings, a line break followed by "+ |" or "- |", choose an
            ' option; myOption is applied only to members made in the Member branch.
            If myOperator = vbCrLf & "+ |" Then
                myOption = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.rsDimensionsTreeOperatorPlus
            ElseIf myOperator = vbCrLf & "- |" Then
                myOption = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.rsDimensionsTreeOperatorMinus
            End If
            ' On an exception, MyMDXx and WithMDXx are put back as they were and the exception is
            ' passed on to the caller.
            Dim myOldMDXx As String = MyMDXx
            Dim myOldWithMDXx As String = WithMDXx
            Try
                ' Anything already in MyMDXx is replaced, not appended to, while WithMDXx keeps
                ' its current text and only grows.
                MyMDXx = myfunctionStart
                ' Starts at -1 so the first pass raises it to 0; with three selected items, only
                ' the second and third become operands.
                Dim myItemIndex As Integer = -1
                For Each myItem As ListViewItem In ListViewControl.SelectedItems
                    myItemIndex += 1
                    If myItemIndex = 0 Then
                        Continue For
                    End If
                    ' Each test compares the Tag's exact type, so a subclass of one of these types
                    ' matches no branch and adds nothing. A Tag of Nothing throws on GetType and
                    ' goes to the Catch block.
                    Select Case True
                        Case GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Is myItem.Tag.GetType
                            ' Every operand is followed by myOperator; the surplus operator after
                            ' the last operand is trimmed once the loop ends.
                            MyMDXx += (CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)).UniqueName & myOperator
                            ' The new member takes the current myCPmember as its base. Because of
                            ' the assignment below, a second Member item builds on the member made
                            ' for the first, and the caller's variable ends on the last link.
                            myNewCPmember = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(myCPmember.Parent, myCPmember, myCPmember.IsAllMember, myCPmember.IsShortName)
                            myNewCPmember.CPMemberOption = myOption
                            ' Called before MathCaption and MathFormat are read, so each new
                            ' member gets their values as they stand after this call.
                            Me.ReturnNameFormatScope()
                            myNewCPmember.MathCaptionByUser = MathCaption
                            myNewCPmember.MathFormatStringByUser = MathFormat
                            myNewCPmember.MathBaseMemberCaption = myCPmember.Caption
                            myNewCPmember.MathBaseMemberUniqueName = myCPmember.UniqueName
                            myNewCPmember.MathBaseMemberWithExpression = myCPmember.WithMemberExpression
                            myNewCPmember.MathAddedMemberCaption = (CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)).Caption
                            myNewCPmember.MathAddedMemberUniqueName = (CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)).UniqueName
                            myNewCPmember.MathAddedMemberWithExpression = (CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)).WithMemberExpression
                            myCPmember = myNewCPmember
                        Case GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) Is myItem.Tag.GetType
                            ' One name serves both the WITH definition and the operand, so MyMDXx
                            ' only refers to it in brackets.
                            Dim newName As String = Me.CheckAndReturnWithName("")
                            ' Defines a helper member on the level's hierarchy that aggregates the
                            ' whole level. The pieces are separated by "|", and each addition to
                            ' WithMDXx ends in " |".
                            Dim newString As String = "| MEMBER | " & CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level).Heirarchy.UniqueName & ".[" & newName & "]| AS | '|Aggregate" & vbCrLf & "(" & vbCrLf & CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level).UniqueName & vbCrLf & ")'| |"
                            WithMDXx += newString & " |"
                            MyMDXx += "[" & newName & "]" & myOperator

                        Case GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel) Is myItem.Tag.GetType
                            Dim newName As String = Me.CheckAndReturnWithName("")
                            Dim newString As String = "| MEMBER | " & CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel).Heirarchy.UniqueName & ".[" & newName & "]| AS | '|Aggregate" & vbCrLf & "(" & vbCrLf & (CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)).UniqueName & vbCrLf & ")'| |"
                            WithMDXx += newString & " |"
                            MyMDXx += "[" & newName & "]" & myOperator
                            ' The level's own WITH text, if it has any, is added after the
                            ' aggregate that refers to the level.
                            If CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel).WithMemberExpression <> "" Then
                                WithMDXx += CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel).WithMemberExpression & " |"
                            End If
                        Case GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember) Is myItem.Tag.GetType
                            myReturnCPmember = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPRangeMember(CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember))
                            ' A parallel-period range is always used through its
                            ' AggregateUniqueName. Only with a "+ |" or "- |" operator is its WITH
                            ' text added too.
                            If (CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)).DefaultAction = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriod.CPOption.rsParalellPeriod Then
                                ' Contains matches the operator anywhere in the string, so a
                                ' leading line break, as in the strings tested above, does not
                                ' matter.
                                If myOperator.Contains("+ |") Or myOperator.Contains("- |") Then
                                    Dim newName As String = Me.CheckAndReturnWithName("")

                                    WithMDXx += (CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)).WithMemberExpression & " |"
                                    MyMDXx += (CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)).AggregateUniqueName & myOperator
                                Else
                                    MyMDXx += (CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)).AggregateUniqueName & myOperator
                                End If

                            Else
                                ' With a plus or minus operator, the range is wrapped in a new
                                ' Aggregate helper member; with any other operator, it is used
                                ' through the tuple names of its converted member.
                                If myOperator.Contains("+ |") Or myOperator.Contains("- |") Then
                                    Dim newName As String = Me.CheckAndReturnWithName("")
                                    Dim newString As String = "| MEMBER | " & CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember).Heirarchy.UniqueName & ".[" & newName & "]| AS | '|Aggregate" & vbCrLf & "(" & vbCrLf & CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember).UniqueName & vbCrLf & ")'| |"
                                    WithMDXx += newString & " |"
                                    MyMDXx += "[" & newName & "]" & myOperator
                                Else
                                    MyMDXx += myReturnCPmember.TupleMembersUN & myOperator
                                End If

                                ' Runs for both paths above, so the converted member's tuple WITH
                                ' text is added whether or not a helper was made.
                                If myReturnCPmember.WithMemberExpression <> "" Then
                                    WithMDXx += myReturnCPmember.TupleWithMemberExpression & " |"
                                End If
                            End If
                        Case GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember) Is myItem.Tag.GetType
                            myReturnCPmember = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPTimeMember(CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember))
                            MyMDXx += myReturnCPmember.TupleMembersUN & myOperator
                            If myReturnCPmember.WithMemberExpression <> "" Then
                                WithMDXx += myReturnCPmember.TupleWithMemberExpression & " |"
                            End If
                        Case GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember) Is myItem.Tag.GetType
                            myReturnCPmember = CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)
                            ' For these option values the member is wrapped in a named Aggregate
                            ' helper; any other value uses the member's UniqueName directly.
                            If (myReturnCPmember.CPMemberOption = 1 Or myReturnCPmember.CPMemberOption = 1 Or _
                                myReturnCPmember.CPMemberOption = 23 Or myReturnCPmember.CPMemberOption = 28 Or _
                                myReturnCPmember.CPMemberOption = 2 Or myReturnCPmember.CPMemberOption = 11 Or _
                                myReturnCPmember.CPMemberOption = 6 Or myReturnCPmember.CPMemberOption = 22 Or myReturnCPmember.CPMemberOption = 25 Or _
                                myReturnCPmember.CPMemberOption = 32 Or myReturnCPmember.CPMemberOption = 17 Or myReturnCPmember.CPMemberOption = 26) Then

                                Dim newName As String = Me.CheckAndReturnWithName("")
                                Dim newString As String = "| MEMBER | " & myReturnCPmember.UniqueName & ".[" & newName & "]| AS | '|Aggregate" & vbCrLf & "(" & vbCrLf & myReturnCPmember.UniqueName & vbCrLf & ")'| |"
                                WithMDXx += newString & " |"
                                MyMDXx += "[" & newName & "]" & myOperator

                            Else
                                MyMDXx += myReturnCPmember.UniqueName & myOperator
                            End If

                            ' Adds the member's own WithMemberExpression, not its tuple form,
                            ' whichever path was taken above.
                            If myReturnCPmember.WithMemberExpression <> "" Then
                                WithMDXx += myReturnCPmember.WithMemberExpression & " |"
                            End If
                        Case GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember) Is myItem.Tag.GetType
                            myReturnCPmember = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPMemberLCM(CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember))
                            MyMDXx += myReturnCPmember.TupleMembersUN & myOperator
                            If myReturnCPmember.WithMemberExpression <> "" Then
                                WithMDXx += myReturnCPmember.TupleWithMemberExpression & " |"
                            End If

                        Case GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet) Is myItem.Tag.GetType
                            ' A local calculated set always becomes a named Aggregate helper,
                            ' placed under the set's tuple names, whatever the operator.
                            myReturnCPmember = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPSet(CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet), Me.IsAllMember, Nothing)
                            Dim newName As String = Me.CheckAndReturnWithName("")
                            Dim newString As String = "| MEMBER | " & myReturnCPmember.TupleMembersUN & ".[" & newName & "]| AS | '|Aggregate" & vbCrLf & "(" & vbCrLf & myReturnCPmember.TupleMembersUN & vbCrLf & ")'| |"
                            WithMDXx += newString & " |"
                            MyMDXx += "[" & newName & "]" & myOperator
                            If myReturnCPmember.WithMemberExpression <> "" Then
                                WithMDXx += myReturnCPmember.TupleWithMemberExpression & " |"
                            End If
                        Case GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet) Is myItem.Tag.GetType
                            ' Named sets are handled the same way as local calculated sets above.
                            myReturnCPmember = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPSet(CType(myItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet), Me.IsAllMember, Nothing)
                            Dim newName As String = Me.CheckAndReturnWithName("")
                            Dim newString As String = "| MEMBER | " & myReturnCPmember.TupleMembersUN & ".[" & newName & "]| AS | '|Aggregate" & vbCrLf & "(" & vbCrLf & myReturnCPmember.TupleMembersUN & vbCrLf & ")'| |"
                            WithMDXx += newString & " |"
                            MyMDXx += "[" & newName & "]" & myOperator
                            If myReturnCPmember.WithMemberExpression <> "" Then
                                WithMDXx += myReturnCPmember.TupleWithMemberExpression & " |"
                            End If

                    End Select
                Next
                ' Cuts exactly three characters, the "+ |" or "- |" that ends each operator. For
                ' example, "Sum(" + "[A]" + CRLF + "+ |" becomes "Sum([A]" + CRLF before
                ' myFunctionEnd is added. If nothing was appended and myfunctionStart is shorter
                ' than three characters, Substring throws and the Catch block restores both
                ' strings.
                MyMDXx = MyMDXx.Substring(0, MyMDXx.Length - 3)
                MyMDXx += myFunctionEnd
                ' Removes the trailing " |" left by the last addition. WithMDXx is left as it is
                ' when it has three characters or fewer.
                If WithMDXx <> "" AndAlso WithMDXx.Length > 3 Then
                    WithMDXx = WithMDXx.Substring(0, WithMDXx.Length - 2)
                End If
            Catch ex As Exception
                MyMDXx = myOldMDXx
                WithMDXx = myOldWithMDXx
                Throw
            End Try

            ' When a Member item was handled, the ByRef myCPmember already points to this same
            ' object.
            Return myNewCPmember
        End Function

    End Class

End Namespace
