' Lets the table look up drill levels and hierarchies, and pastes members copied in an external
' designer into the table. Both the clipboard check and the paste find an ancestor form at a fixed
' nesting depth and call its DesignerClipboardDispatcher method by reflection, passing a fresh
' ListView and a command string. OnMenuExternal_ResultTableClipboardPaste reads a filled ListView
' and either records whether it is empty or turns its items into MDX and WITH fragments. It stores
' these in the shared fields PasteExternalMDX, PasteExternalWithMDX, PasteExternalHierarchy and
' AbortPasteExternal. OnPasteFromClipboard sets DoPasteFromClipboard, requests the paste, hands
' the result to the level-click handlers unless aborted, and then clears all that shared state.
Imports System.ComponentModel
Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports C1.Win.C1Preview
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Core
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports GarroTix.Data
Imports GarroTix.Orion
Imports GarroTix.Extensions
Imports Microsoft.AnalysisServices.AdomdClient

Namespace Controls.MSOlap80.InteropAdomd
	Partial Public Class CubePlayerTableSource
		Inherits CubePlayerBaseSource

		'Drill Down\Up Work
#Region "Drilling Down and Up"

#Region "Get Level Procedures"
        'get the level object using unique name
        Private Function LevelFromUniqueName(ByVal LevelUniqueName As String) As Server.Level
            'if named set do not check
            If Me.Name.StartsWith("*") Then
                ' A name starting with "*" marks a named set, which has no searchable levels, so
                ' callers must expect Nothing here.
                Return Nothing
            End If
            ' The drill flags pick which axis to search. Rows are searched when myDrillOnRows is
            ' set, columns when only myDrillOnColumns is set, and both axes when neither is set.
            If myDrillOnRows Then
                For Each Heirarchy As Server.Heirarchy In QueryTableResult.CPRowQueryHierarchies
                    For Each Level As Server.Level In Heirarchy.Levels
                        If Level.UniqueName = LevelUniqueName Then
                            Return Level
                        End If
                    Next
                Next
            ElseIf myDrillOnColumns Then
                For Each Heirarchy As Server.Heirarchy In QueryTableResult.CPColumnQueryHierarchies
                    For Each Level As Server.Level In Heirarchy.Levels
                        If Level.UniqueName = LevelUniqueName Then
                            Return Level
                        End If
                    Next
                Next
            Else
                ' With no drill direction set, rows are searched before columns, so a level unique
                ' name found on both axes returns the row level.
                For Each Heirarchy As Server.Heirarchy In QueryTableResult.CPRowQueryHierarchies
                    For Each Level As Server.Level In Heirarchy.Levels
                        If Level.UniqueName = LevelUniqueName Then
                            Return Level
                        End If
                    Next
                Next
                For Each Heirarchy As Server.Heirarchy In QueryTableResult.CPColumnQueryHierarchies
                    For Each Level As Server.Level In Heirarchy.Levels
                        If Level.UniqueName = LevelUniqueName Then
                            Return Level
                        End If
                    Next
                Next
            End If
            ' No hierarchy on the searched axes holds a level with this unique name.
            Return Nothing
        End Function
        'get the heirarchy from the Level Unique Name
        Private Function HeirarchyFromLevelUniqueName(ByVal LevelUniqueName As String) As Server.Heirarchy
            'if named set do not check
            If Me.Name.StartsWith("*") Then
                Return Nothing
            End If
            ' Unlike LevelFromUniqueName there is no fallback search of both axes. When neither
            ' drill flag is set, this always returns Nothing.
            If myDrillOnRows Then
                For Each Heirarchy As Server.Heirarchy In QueryTableResult.CPRowQueryHierarchies
                    For Each Level As Server.Level In Heirarchy.Levels
                        If Level.UniqueName = LevelUniqueName Then
                            Return Heirarchy
                        End If
                    Next
                Next
            ElseIf myDrillOnColumns Then
                For Each Heirarchy As Server.Heirarchy In QueryTableResult.CPColumnQueryHierarchies
                    For Each Level As Server.Level In Heirarchy.Levels
                        If Level.UniqueName = LevelUniqueName Then
                            Return Heirarchy
                        End If
                    Next
                Next
            End If
            Return Nothing
        End Function
#End Region


#End Region


        'copy and paste 
#Region "Copy/Paste from outside"

#Region "Copy Routines"

        ''' <summary>
        ''' Asks the hosting designer form to check its clipboard by sending the "CHECKCLIPBOARD"
        ''' command. Any failure is swallowed by the Catch below, so the call then simply does
        ''' nothing. Such failures include a missing ancestor, an ancestor that is not a Form, or a
        ''' form without the dispatcher method.
        ''' </summary>
        Private Sub OnMenuCheckClipboard_External(ByVal sender As Object, ByVal e As MouseEventArgs)
            Dim ExternalClipboardListView As ListView
            Try

                'handle Designer clipboard calls
                Dim MainForm As Form = Me.FindForm

                Dim ExternalCallForm As Form
                If IsItDashboard = True Then
                    ' The host form is reached by a fixed count of Parent steps: twelve inside a
                    ' dashboard and seven otherwise. Changing the control nesting means changing
                    ' these counts.
                    ExternalCallForm = Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent
                Else
                    ExternalCallForm = Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent
                End If

                If ExternalCallForm Is Nothing Then Exit Sub 'if form not found may be inside packaged Excel form 
                ' The method is found by name on the form's runtime type. If it is absent, Meth is
                ' Nothing and the Invoke below throws, which the Catch absorbs.
                Dim Meth As Reflection.MethodInfo = ExternalCallForm.GetType.GetMethod("DesignerClipboardDispatcher")
                Dim MDX As String = ""
                Dim WithMDX As String = ""
                Dim item As String = ""
                Dim listTag As String = ""
                ExternalClipboardListView = New ListView
                item = "CHECKCLIPBOARD"
                ' The dispatcher receives, in order, the original sender, empty event args, the
                ' new ListView and the command string.
                Meth.Invoke(ExternalCallForm, New Object() {sender, EventArgs.Empty, ExternalClipboardListView, item})

            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Two modes share this entry point. MySource "CHECK" only records whether
        ''' DesignerItemsListView holds any items. Any other value builds the paste MDX from the
        ''' items' Tag objects.
        ''' </summary>
        Public Sub OnMenuExternal_ResultTableClipboardPaste(ByVal MySender As Object, ByVal e As System.EventArgs, ByVal DesignerItemsListView As ListView, Optional ByVal MySource As String = "")
            Dim ResType As String = ""
            Dim MemberObj As ListViewItem
            Dim ItemType As String = ""
            Dim MenuTitle As String = ""

            Dim i As Integer
            Try
                'handle check only Routines
                If MySource = "CHECK" Then

                    ' ExternalClipboardEmpty reflects only the item count, not whether the items
                    ' could be pasted.
                    If DesignerItemsListView.Items.Count > 0 Then
                        ExternalClipboardEmpty = False
                    Else
                        ExternalClipboardEmpty = True
                    End If
                Else


                    ' In paste mode an empty list leaves the paste fields and AbortPasteExternal
                    ' as they were.
                    If DesignerItemsListView.Items.Count > 0 Then

                        Dim MDX As String = ""
                        Dim WithMDX As String = ""
                        Dim CheckCount As Integer = 0
                        Dim CurrentHeirarchyCount As Integer = 0
                        Dim CurrentHeirarchy As Server.IHierarchy
                        Dim PasteCPQueryHe As Server.Heirarchy

                        ' Each item's Tag must convert to Server.IHierarchy. An item whose cast or
                        ' MDX building throws is skipped by the inner Try, and the loop continues.
                        For Each MemberObj In DesignerItemsListView.Items
                            Try
                                CurrentHeirarchy = CType(MemberObj.Tag, Server.IHierarchy)
                                ' Only the first item sets the paste hierarchy and is checked
                                ' against the hierarchies already on columns and rows. A match
                                ' shows an error, sets AbortPasteExternal and leaves the method.
                                If CheckCount = 0 Then
                                    'check for existing
                                    PasteCPQueryHe = CurrentHeirarchy.Heirarchy

                                    'strip out any existing heirarchies
                                    'check for existing 
                                    For Each MyC As Server.Heirarchy In QueryTableResult.CPColumnQueryHierarchies
                                        'check the hierarchy that would be added
                                        If PasteCPQueryHe.UniqueName = MyC.UniqueName Then
                                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00003_HIERARCHY + ":" + vbCrLf + vbCrLf + "                   " + PasteCPQueryHe.Caption + vbCrLf + vbCrLf + My.Resources.CubePlayerLocalization.Z0068_ALREADY_EXISTS_COLS + ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                            AbortPasteExternal = True
                                            Exit Sub
                                        End If
                                    Next

                                    For Each MyC As Server.Heirarchy In QueryTableResult.CPRowQueryHierarchies
                                        'check the hierarchy that would be added
                                        If PasteCPQueryHe.UniqueName = MyC.UniqueName Then
                                            MessageBox.Show(Replace(My.Resources.CubePlayerLocalization.Z00003_HIERARCHY, ":", "").Trim + ":" + vbCrLf + vbCrLf + "                   " + PasteCPQueryHe.Caption + vbCrLf + vbCrLf + My.Resources.CubePlayerLocalization.Z0068_ALREADY_EXISTS + ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                            AbortPasteExternal = True
                                            Exit Sub
                                        End If
                                    Next
                                End If
                                'only allow 1 cube per table
                                CheckCount = CheckCount + 1
                                ' This is reassigned on every pass but always holds the first
                                ' item's hierarchy.
                                PasteExternalHierarchy = PasteCPQueryHe
                                ' A later item from another hierarchy prompts the user. No aborts
                                ' the whole paste; Yes stops the loop, keeping only what was
                                ' gathered so far. For example, with items A1, A2 from hierarchy A
                                ' and then B1, answering Yes keeps "A1,|A2,|" and drops B1 and
                                ' anything after it.
                                If PasteCPQueryHe IsNot Nothing AndAlso CurrentHeirarchy IsNot Nothing AndAlso Not PasteCPQueryHe.UniqueName = CurrentHeirarchy.Heirarchy.UniqueName Then
                                    If MessageBox.Show(My.Resources.CubePlayerLocalization.Z0069_CLPBOARD_CONTAINS + "." + vbCrLf + My.Resources.CubePlayerLocalization.Z0069_CLPBOARD_CONTAINS_1 + "." + vbCrLf + vbCrLf + My.Resources.CubePlayerLocalization.Z0069_CLPBOARD_CONTAINS_2 + "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                                        AbortPasteExternal = True
                                        Exit Sub
                                    End If
                                    Exit For
                                End If

                                Dim CheckExists As Boolean = True

                                Select Case CheckExists


                                    Case True  'if not exist
                                        'find if member is a CPMember
                                        If MemberObj.Tag.GetType Is GetType(Server.Member) Then
                                            MDX &= CType(MemberObj.Tag, Server.Member).UniqueName & ",|"
                                        ElseIf MemberObj.Tag.GetType Is GetType(Server.TimeMember) Then
                                            Dim TempPPMDX As String = ""
                                            Dim TempPPWithMDX As String = ""
                                            Dim myTimeMember As Server.TimeMember = MemberObj.Tag
                                            ' A time member with both parallel periods and
                                            ' periods-to-date uses GetMdx(False, True). With the
                                            ' Aggregate option, it uses the aggregate unique name
                                            ' and its WITH expression instead.
                                            If myTimeMember.CPParallelPeriods.Count > 0 AndAlso myTimeMember.CPPeriodsToDates.Count > 0 Then
                                                ' The parallel-period collection is cloned before
                                                ' the MDX calls and put back afterward if the count
                                                ' still matches. This restores the member's periods
                                                ' to the state before the paste.
                                                Dim myCPParallelPeriods As Server.CPParallelPeriods = myTimeMember.CPParallelPeriods.Clone
                                                TempPPMDX = myTimeMember.GetMdx(False, True)
                                                If myTimeMember.CPParallelPeriodOption = Server.CPParallelPeriod.CPOption.Aggregate Then

                                                    TempPPMDX = myTimeMember.PPAggregateUniqueName1(True)
                                                    TempPPWithMDX = myTimeMember.PPWithMemberExpression1
                                                End If
                                                'count protection
                                                If myTimeMember.CPParallelPeriods.Count = myCPParallelPeriods.Count Then myTimeMember.CPParallelPeriods = myCPParallelPeriods
                                            Else
                                                ' With only one of the two collections filled, the
                                                ' matching generator is used. Parallel periods use
                                                ' GetParallelPeriodsMdx, or the aggregate name when
                                                ' the option is Aggregate.
                                                If myTimeMember.CPParallelPeriods.Count > 0 Then
                                                    Dim myCPParallelPeriods As Server.CPParallelPeriods = myTimeMember.CPParallelPeriods.Clone
                                                    TempPPMDX = myTimeMember.GetParallelPeriodsMdx(True, True)

                                                    If myTimeMember.CPParallelPeriodOption = Server.CPParallelPeriod.CPOption.Aggregate Then

                                                        TempPPMDX = myTimeMember.PPAggregateName1(True)
                                                        TempPPWithMDX = myTimeMember.PPWithMemberExpression1
                                                    End If
                                                    'count protection
                                                    If myTimeMember.CPParallelPeriods.Count = myCPParallelPeriods.Count Then myTimeMember.CPParallelPeriods = myCPParallelPeriods
                                                End If
                                                If myTimeMember.CPPeriodsToDates.Count > 0 Then

                                                    ' For periods-to-date, an Aggregate default action
                                                    ' yields the PTD aggregate name plus its WITH
                                                    ' expression. Otherwise the plain periods-to-date
                                                    ' MDX is used, with no WITH part.
                                                    If myTimeMember.DefaultAction = Server.CPParallelPeriod.CPOption.Aggregate Then
                                                        TempPPMDX = myTimeMember.PTDAggregateName
                                                        TempPPWithMDX = myTimeMember.PTDWithMemberExpression
                                                    Else
                                                        TempPPMDX = myTimeMember.GetPeriodsToDateMdx(False)

                                                    End If
                                                End If
                                            End If

                                            MDX &= TempPPMDX & ",|"
                                            If Not TempPPWithMDX = "" Then WithMDX &= TempPPWithMDX & " |"
                                        ElseIf MemberObj.Tag.GetType Is GetType(Server.RangeMember) Then
                                            Dim myRangeMember As Server.RangeMember = MemberObj.Tag
                                            Dim TempWithMDX As String = ""
                                            Dim TempMDX As String = myRangeMember.PPAggregateName1(True)
                                            ' A range member is emitted three ways. With parallel
                                            ' periods and Aggregate it uses the parallel-period
                                            ' aggregate name. With Aggregate alone it uses the
                                            ' aggregate unique name. Otherwise it uses its plain
                                            ' unique name.
                                            If myRangeMember.CPParallelPeriods.Count > 0 AndAlso myRangeMember.DefaultAction = Server.CPParallelPeriod.CPOption.Aggregate Then
                                                MDX &= myRangeMember.PPAggregateName1(True) & ",|"
                                                If Not CType(MemberObj.Tag, Server.RangeMember).PPWithMemberExpression1 = "" Then WithMDX &= CType(MemberObj.Tag, Server.RangeMember).PPWithMemberExpression1 & " |"
                                            ElseIf myRangeMember.DefaultAction = Server.CPParallelPeriod.CPOption.Aggregate Then
                                                MDX &= CType(MemberObj.Tag, Server.RangeMember).AggregateUniqueName & ",|"
                                                If Not CType(MemberObj.Tag, Server.RangeMember).WithMemberExpression = "" Then WithMDX &= CType(MemberObj.Tag, Server.RangeMember).WithMemberExpression & " |"
                                            Else
                                                MDX &= CType(MemberObj.Tag, Server.RangeMember).UniqueName & ",|"
                                                If Not CType(MemberObj.Tag, Server.RangeMember).WithMemberExpression = "" Then WithMDX &= CType(MemberObj.Tag, Server.RangeMember).WithMemberExpression & " |"
                                            End If
                                        ElseIf MemberObj.Tag.GetType Is GetType(Server.Level) Then
                                            ' A level stands for all its members, so ".AllMembers"
                                            ' is appended to its unique name.
                                            MDX &= CType(MemberObj.Tag, Server.Level).UniqueName & ".AllMembers,|"
                                        ElseIf MemberObj.Tag.GetType Is GetType(Server.CPMember) Then
                                            Dim TempWithMDX As String = ""
                                            Dim TempMDX As String = ""
                                            TempWithMDX = CType(MemberObj.Tag, Server.CPMember).WithMemberExpression
                                            TempMDX = CType(MemberObj.Tag, Server.CPMember).UniqueName
                                            ' A date-to-date range aggregate without its own WITH
                                            ' expression falls back to its aggregate expression
                                            ' and aggregate name. This keeps the set entry and its
                                            ' definition consistent.
                                            If TempWithMDX = "" AndAlso (CType(MemberObj.Tag, Server.CPMember).CPMemberOption = Server.CPMember.CPOption.DateToDateRangeAggregate) Then
                                                TempWithMDX = CType(MemberObj.Tag, Server.CPMember).AggregateMemberExpression
                                                TempMDX = CType(MemberObj.Tag, Server.CPMember).AggregateName
                                            End If
                                            MDX &= TempMDX & ",|"
                                            If Not TempWithMDX = "" Then WithMDX &= TempWithMDX & " |"
                                        ElseIf MemberObj.Tag.GetType Is GetType(Server.Measure) Then
                                            Dim TempWithMDX As String = ""
                                            Dim TempMDX As String = ""
                                            TempWithMDX = CType(MemberObj.Tag, Server.Measure).WithMemberExpression
                                            TempMDX = CType(MemberObj.Tag, Server.Measure).UniqueName
                                            MDX &= TempMDX & ",|"
                                            If Not TempWithMDX = "" Then WithMDX &= TempWithMDX & " |"

                                        ElseIf MemberObj.Tag.GetType Is GetType(Server.CPLevel) Then
                                            'cpmember only using unique name
                                            MDX &= CType(MemberObj.Tag, Server.CPLevel).UniqueName & ",|"
                                            ' Calculated levels add their unique name and, when
                                            ' present, their WITH expression.
                                            If Not CType(MemberObj.Tag, Server.CPLevel).WithMemberExpression = "" Then WithMDX &= CType(MemberObj.Tag, Server.CPLevel).WithMemberExpression & " |"
                                        End If

                                End Select
                            Catch ex As Exception

                            End Try
                        Next


                        ' The trailing ",|" is cut off: "[A].[x],|[A].[y],|" becomes
                        ' "[A].[x],|[A].[y]". Two characters or fewer means nothing usable was
                        ' gathered, so the paste is aborted.
                        If MDX.Length > 2 Then PasteExternalMDX = MDX.Substring(0, MDX.Length - 2) Else AbortPasteExternal = True
                        ' Only the final "|" is removed, so "e1 |e2 |" becomes "e1 |e2 " with its
                        ' trailing space. With no WITH expressions the field keeps its previous
                        ' value.
                        If WithMDX.Length > 1 Then PasteExternalWithMDX = WithMDX.Substring(0, WithMDX.Length - 1)
                    End If

                End If
            Catch ex As Exception

            End Try
            i = 0


        End Sub
        ''' <summary>
        ''' Drives a complete paste. It requests the clipboard contents, hands the resulting MDX to
        ''' the click handlers, then resets every shared paste field.
        ''' </summary>
        Public Sub OnPasteFromClipboard(ByVal sender As Object, ByVal e As System.EventArgs)


            'paste called before form destroyed
            DoPasteFromClipboard = True
            ' Nothing is passed as the mouse args, since the dispatch reads only the sender.
            OnMenuPasteFromClipboard_External(sender, Nothing)

            ' The click handlers run only if no check above set AbortPasteExternal.
            If Not AbortPasteExternal Then
                ' A menu item sender goes through the normal level-click path. Any other sender,
                ' such as a key press, goes through the Ctrl+V handler.
                If sender.GetType Is GetType(ToolStripMenuItem) Then
                    OnLevelClicked(sender, e)
                Else
                    OnLevelClicked_CTRL_V(sender, e)
                End If
            End If
            ' The reset runs whether or not the paste was aborted, so a later paste never reuses
            ' stale MDX, hierarchy or abort state.
            PasteExternalMDX = ""
            PasteExternalWithMDX = ""
            PasteExternalHierarchy = Nothing
            AbortPasteExternal = False
            DoPasteFromClipboard = False
        End Sub

        ''' <summary>
        ''' Same host lookup and reflective dispatch as the clipboard check, but it sends the
        ''' "PASTECP" command.
        ''' </summary>
        Private Sub OnMenuPasteFromClipboard_External(ByVal sender As Object, ByVal e As MouseEventArgs)
            Dim ExternalClipboardListView As ListView
            Try
                'handle Designer clipboard calls
                Dim MainForm As Form = Me.FindForm

                Dim ExternalCallForm As Form
                If IsItDashboard = True Then
                    ExternalCallForm = Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent
                Else
                    ExternalCallForm = Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent
                End If
                If ExternalCallForm Is Nothing Then Exit Sub 'if form not found may be inside packaged Excel form 
                Dim Meth As Reflection.MethodInfo = ExternalCallForm.GetType.GetMethod("DesignerClipboardDispatcher")
                Dim MDX As String = ""
                Dim WithMDX As String = ""
                Dim item As String = ""
                Dim listTag As String = ""
                ExternalClipboardListView = New ListView
                item = "PASTECP"
                ' Exceptions from the lookup or the Invoke are swallowed. The caller then sees
                ' whatever the shared paste fields already held.
                Meth.Invoke(ExternalCallForm, New Object() {sender, EventArgs.Empty, ExternalClipboardListView, item})

            Catch ex As Exception

            End Try
        End Sub
#End Region

#End Region
	End Class
End Namespace
