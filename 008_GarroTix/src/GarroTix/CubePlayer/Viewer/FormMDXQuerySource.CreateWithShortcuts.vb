' Editor commands of the MDX query form that rewrite the query text. One inserts user-chosen text
' between every adjacent pair of two delimiters. Two others let the user define a calculated set
' or a calculated member or measure in dialogs, place its unique name in the query and add a
' matching WITH SET or WITH MEMBER block. Each command first requires QueryEditor and its Cube,
' runs its dialogs modally and calls FormMain.MainForm.FocusEnsure after each one. The set and
' member commands build the WITH block with either the CPGO helpers or AddWithSet/AddWithMember on
' MDXdio, chosen by DoWeHaveCPGOSeparator, and pass the result to UmetniWITHelement, which swaps
' it in for the whole editor content.
Imports GarroTix.Utility
Imports GarroTix.Controls.MSOlap80.InteropAdomd.CodeCompletion
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports System.IO.Path
Imports GarroTix.CubePlayer.Common
Imports GarroTix.CubePlayer.Common.Common
Imports GarroTix.CubePlayer.Common.VBAParser

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMDXQuerySource
    Inherits GarroTix.DockingManager.DockContent

    ' - pointer IntelliSenseForms

    ' 04.02.2015
    ' dodano za W-only
    ' 18.06.2020. Mjere elaborationa

    'dodatne globalne varijable za napredniji rad Find&Replace

#Region " menu opcije za WITH objekte "

    ''' <summary>
    ''' Handles the insert-between-delimiters command. On OK, every occurrence of TextStart directly
    ''' followed by TextEnd gets TextToInsert placed between them. For example, with start "]", end
    ''' ",[" and a line break as the insert, "[A],[B]" becomes "[A]", newline, ",[B]". It works on
    ''' the selection if there is one, else on the whole query, then runs the optimize command and a
    ''' silent syntax check. Any exception is swallowed, leaving whatever edits were already made.
    ''' </summary>
    Private Sub OnMenuNewLine(ByVal sender As Object, ByVal e As System.EventArgs)
        If QueryEditor Is Nothing Then Exit Sub
        If QueryEditor.Cube Is Nothing Then
            Exit Sub
        End If

        'Bool zastavica je li bilo greski tijekom provjere dijaloga
        Dim bError As Boolean = False
        ' These defaults are only placeholders: an accepted dialog overwrites all three and a
        ' cancelled one exits, so they never reach the Replace.
        Dim rtekst1 As String = "],["
        Dim rtekst2 As String = "]"
        Dim rtekst3 As String = ",["
        Dim konacnoMDX As String = ""

        'otvaranje dijaloga 
        Dim dialogNewMemberSet As New DialogMDXReplaceNewLine(Me)
        With dialogNewMemberSet

            ' Preloads the dialog with the values remembered from the last accepted run, so a
            ' repeated split needs no retyping.
            .TextToInsert = LastTextToInsert
            .T1 = LastTextLeftT1
            .T2 = LastTextRightT2
            .LastRB = LastRB

            .InitDialog()
            .ShowDialog(Me)
            .SendToBack()
            FormMain.MainForm.FocusEnsure()
            If .DialogOk = True Then
                ' The search text is the two delimiters joined. The replacement keeps the left
                ' delimiter, then the insert, then the right delimiter, so the delimiters
                ' themselves survive.
                rtekst1 = .TextStart & .TextEnd
                rtekst3 = .TextEnd
                rtekst2 = .TextStart
                LastTextToInsert = .TextToInsert
                LastTextLeftT1 = .TextStart
                LastTextRightT2 = .TextEnd
                LastRB = .LastRB
            Else
                bError = True
            End If

            Me.RemoveOwnedForm(dialogNewMemberSet)
            .Dispose()
        End With
        dialogNewMemberSet = Nothing ' setting the object reference to nothing marks it for collection by the garbage collector

        If bError Then Exit Sub
        ' String.Replace rejects an empty search text, so an empty start-plus-end pair ends the
        ' command here.
        If rtekst1 = "" Then Exit Sub

        Try

            konacnoMDX = ""

            If Not String.IsNullOrEmpty(MdxQueryEditor.SelectedText) Then
                konacnoMDX = MdxQueryEditor.SelectedText
            Else
                konacnoMDX = MdxQueryEditor.Text
            End If

            ' VB Trim strips only spaces, while TrimStart and TrimEnd also strip tabs and line
            ' breaks, so together they remove all surrounding whitespace.
            konacnoMDX = Trim(konacnoMDX)
            konacnoMDX = konacnoMDX.TrimStart
            konacnoMDX = konacnoMDX.TrimEnd
            konacnoMDX = konacnoMDX.Replace(rtekst1, rtekst2 & LastTextToInsert & rtekst3)

            ' The SelectedText test is repeated on the unchanged editor, so this branch matches
            ' the source chosen above. A selection goes back through PutItDown; otherwise the
            ' whole text is replaced.
            If Not String.IsNullOrEmpty(MdxQueryEditor.SelectedText) Then
                Dim sTmp As String = MdxQueryEditor.Text
                PutItDown(konacnoMDX, 0, "", False)
            Else
                MdxQueryEditor.Text = konacnoMDX
            End If

            ' Runs after the text change so that the optimize command and the syntax check both
            ' see the rewritten query.
            MenuOptimize_Click(Me, EventArgs.Empty)
            Me.CheckSyntax(False)

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Creates a calculated set. The user picks a hierarchy and then edits the set in an editor
    ''' seeded with the selected MDX wrapped in braces. On success the set's unique name is put into
    ''' the query and a WITH SET definition is merged in. Cancelling either dialog ends the command
    ''' without changes.
    ''' </summary>
    Private Sub MenuCreateSet_Control_S(ByVal sender As Object, ByVal e As System.EventArgs)
        If QueryEditor Is Nothing Then Exit Sub
        If QueryEditor.Cube Is Nothing Then Exit Sub

        Dim Hr As Server.Heirarchy = Nothing
        ' The picker is shown with the main form as owner, so its cleanup removes it from the main
        ' form's owned forms to match.
        Dim Dlg2 As DialogPopupCubeDimensions = New DialogPopupCubeDimensions(Me.QueryEditor.Cube)
        Dlg2.ImageList16 = FormMain.MainForm.ImageList16
        Dlg2.ImageList16Olap = FormMain.MainForm.ImageList16Olap
        Dlg2.InitialiseControlState()
        Dlg2.ShowDialog(FormMain.MainForm)
        Dlg2.SendToBack()
        FormMain.MainForm.FocusEnsure()
        If Dlg2.DialogOk Then
            Hr = Dlg2.Heirarchy
        End If
        FormMain.MainForm.RemoveOwnedForm(Dlg2)
        Dlg2.Dispose()
        ' Nothing here means the picker was cancelled or returned no hierarchy.
        If Hr Is Nothing Then Exit Sub

        Try

            Dim calcSet As Server.LocalCalculatedSet = Nothing

            Dim SelectedMDX As String = ""
            ' Wraps the selection as a set literal before it seeds the set editor. With no
            ' selection, or one made only of spaces, the editor gets an empty string.
            If Not String.IsNullOrEmpty(Trim(MdxQueryEditor.SelectedText)) Then
                SelectedMDX = MdxQueryEditor.SelectedText
                Dim SelectedMDX_S1 As String = ""
                Dim SelectedMDX_Sk As String = ""

                SelectedMDX = Trim(SelectedMDX)
                ' A selection of only spaces is treated as no selection, so the trimmed text here
                ' always has at least one character for Substring.
                SelectedMDX_S1 = SelectedMDX.Substring(0, 1)
                SelectedMDX_Sk = SelectedMDX.Substring(SelectedMDX.Length - 1, 1)

                ' Adds only the braces that are missing. "[A].[B]" becomes "{", newline,
                ' "[A].[B]", newline, "}"; "[A]}" gets only the opening brace; text that already
                ' starts with "{" and ends with "}" is left alone.
                If SelectedMDX_S1 <> "{" And SelectedMDX_Sk <> "}" Then
                    SelectedMDX = "{" & vbCrLf & SelectedMDX & vbCrLf & "}"
                    ' Collapses the empty line produced when the selection already began or ended
                    ' with a line break, since Trim leaves line breaks in place. Blank lines
                    ' inside the selection are collapsed too.
                    SelectedMDX = SelectedMDX.Replace(vbCrLf & vbCrLf, vbCrLf)
                ElseIf SelectedMDX_S1 <> "{" And SelectedMDX_Sk = "}" Then
                    SelectedMDX = "{" & vbCrLf & SelectedMDX
                    SelectedMDX = SelectedMDX.Replace(vbCrLf & vbCrLf, vbCrLf)
                ElseIf SelectedMDX_S1 = "{" And SelectedMDX_Sk <> "}" Then
                    SelectedMDX = SelectedMDX & vbCrLf & "}"
                    SelectedMDX = SelectedMDX.Replace(vbCrLf & vbCrLf, vbCrLf)
                End If
            End If

            ' The set name is seeded as the hierarchy name plus ".Set".
            Dim getSet As DialogCalculatedSetEditor = New DialogCalculatedSetEditor(Hr, Hr.Name & ".Set", SelectedMDX)

            getSet.ImageList16 = FormMain.MainForm.ImageList16
            getSet.ImageList16Olap = FormMain.MainForm.ImageList16Olap
            getSet.InitialiseControlState()
            getSet.ShowDialog(Me)
            getSet.SendToBack()
            FormMain.MainForm.FocusEnsure()
            If Not getSet Is Nothing AndAlso getSet.DialogOk Then
                calcSet = getSet.LocalCalculatedSet
            End If

            ' The accepted set is written into the query only when the IntelliSense form's
            ' ControlSet flag is on; otherwise the dialog result is dropped.
            If IntelliSenseForm.ControlSet = True AndAlso calcSet IsNot Nothing Then
                ' Captured before the name is inserted, so a failed WITH merge falls back to the
                ' query as it was before this command, without the inserted name.
                Dim OldMDX As String = MdxQueryEditor.Text
                Dim NewMDX As String = ""
                Dim NewWithFields As String = ""

                ' The unique name goes in through PutItDown first, before the WITH block is built.
                PutItDown(calcSet.UniqueName, 0, "", False)
                Me.CheckSyntax(False)

                ' Builds the set definition with the expression between single-quote lines, in the
                ' quoted form SET name AS '...'.
                NewWithFields = ""
                NewWithFields &= vbCrLf
                NewWithFields &= "SET" & vbCrLf
                NewWithFields &= "   " & calcSet.UniqueName & vbCrLf
                NewWithFields &= "AS" & vbCrLf
                NewWithFields &= "'" & vbCrLf
                NewWithFields &= calcSet.Expression & vbCrLf
                NewWithFields &= "'" & vbCrLf

                NewMDX = ""

                ' DoWeHaveCPGOSeparator selects the merge strategy. The CPGO helper signals
                ' failure with an empty string, while AddWithSet signals it by throwing. Both show
                ' the same warning and fall back to OldMDX.
                If DoWeHaveCPGOSeparator Then
                    'dodavanje WITH clause-a sada ovisi o CPGO
                    NewMDX = VratiMDX_CPGO_Set(NewMDX, NewWithFields)
                    If NewMDX = "" Then
                        System.Windows.Forms.MessageBox.Show("Selected part of MDX is incorrect.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        NewMDX = OldMDX
                    End If
                Else
                    Try
                        NewMDX = AddWithSet(MDXdio, NewWithFields)
                    Catch ex As Exception
                        System.Windows.Forms.MessageBox.Show("Selected part of MDX is incorrect.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        NewMDX = OldMDX
                    End Try
                End If

                ' Replaces the entire editor content with the merged query, including in the
                ' fallback case.
                UmetniWITHelement(NewMDX)
            End If

            ' The editor is closed and disposed whether or not the set was accepted or written.
            getSet.Close()
            getSet.Dispose()
            getSet = Nothing

        Catch exc As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Creates a calculated member. For a measure hierarchy, the user chooses a measure group and
    ''' edits the measure; the command adds WITH MEMBER with optional FORMAT_STRING and SOLVE_ORDER,
    ''' then refreshes the IntelliSense measure lists. Any other hierarchy goes through the member
    ''' editor further down. Both paths seed their editor with the raw selected text, not the
    ''' brace-wrapped form used for sets.
    ''' </summary>
    Private Sub MenuCreateMember_Control_M(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim NewMDX As String = ""
        Dim SelectedMDX As String = ""

        If QueryEditor Is Nothing Then Exit Sub
        If QueryEditor.Cube Is Nothing Then Exit Sub

        Dim Hr As Server.Heirarchy = Nothing
        Dim Dlg2 As DialogPopupCubeDimensions = New DialogPopupCubeDimensions(Me.QueryEditor.Cube)
        Dlg2.ImageList16 = FormMain.MainForm.ImageList16
        Dlg2.ImageList16Olap = FormMain.MainForm.ImageList16Olap
        Dlg2.InitialiseControlState()
        Dlg2.ShowDialog(FormMain.MainForm)
        Dlg2.SendToBack()
        FormMain.MainForm.FocusEnsure()
        If Dlg2.DialogOk Then
            Hr = Dlg2.Heirarchy
        End If
        FormMain.MainForm.RemoveOwnedForm(Dlg2)
        Dlg2.Dispose()
        If Hr Is Nothing Then Exit Sub

        Try
            ' ************************************************************************************************************
            ' solution description: if the hierarchy is a measure hierarcy, then we need to find out what the parent cube of selected calculated measures
            ' ************************************************************************************************************
            If Hr.IsMeasureHierarchy = True Then
                Dim Lev As Server.Level = Nothing
                Dim MeasureGroup As Server.CPMeasureGroup

                ' The measure-group dialog lists the groups of the cube's measure level.
                Lev = QueryEditor.Cube.MeasureLevel

                Dim dialogMeasureGroup As New DialogSelectMeasureGroup(Lev, "M")
                dialogMeasureGroup.ImageList16 = FormMain.MainForm.ImageList16
                dialogMeasureGroup.ImageList16Olap = FormMain.MainForm.ImageList16Olap
                dialogMeasureGroup.InitailiseControlState()
                dialogMeasureGroup.SetButtonIcons()
                dialogMeasureGroup.ShowDialog(Me)
                dialogMeasureGroup.SendToBack()
                FormMain.MainForm.FocusEnsure()
                If dialogMeasureGroup.DialogOk Then
                    MeasureGroup = dialogMeasureGroup.MeasureGroup
                    ' An OK with no group selected is treated like a cancel.
                    If MeasureGroup Is Nothing Then
                        dialogMeasureGroup.Close()
                        dialogMeasureGroup.Dispose()
                        Exit Sub
                    End If
                Else
                    dialogMeasureGroup.Close()
                    dialogMeasureGroup.Dispose()
                    dialogMeasureGroup = Nothing
                    Exit Sub
                End If
                dialogMeasureGroup.Close()
                dialogMeasureGroup.Dispose()
                dialogMeasureGroup = Nothing


                Dim newMeasure As Server.Measure = Nothing

                ' The new measure is named "New Measure" by default and tied to the chosen measure
                ' group.
                Dim getMeas As DialogCalculatedMeasureEditor = New DialogCalculatedMeasureEditor(MeasureGroup, "New Measure", MdxQueryEditor.SelectedText)

                getMeas.ImageList16 = FormMain.MainForm.ImageList16
                getMeas.ImageList16Olap = FormMain.MainForm.ImageList16Olap
                getMeas.InitialiseControlState()
                getMeas.ShowDialog(Me)
                getMeas.SendToBack()
                FormMain.MainForm.FocusEnsure()

                If Not getMeas Is Nothing Then

                    If getMeas.DialogOk Then
                        newMeasure = getMeas.Measure

                        ' With ControlMember off, an accepted measure is not written to the query,
                        ' but the measure lists below are still rebuilt.
                        If IntelliSenseForm.ControlMember = True Then
                            Dim OldMDX As String = MdxQueryEditor.Text

                            PutItDown(newMeasure.UniqueName, 0, "", False)
                            Me.CheckSyntax(False)

                            SelectedMDX &= vbCrLf
                            SelectedMDX &= "MEMBER" & vbCrLf
                            SelectedMDX &= "   " & newMeasure.UniqueName & vbCrLf
                            SelectedMDX &= "AS" & vbCrLf
                            SelectedMDX &= "'" & vbCrLf
                            SelectedMDX &= newMeasure.MemberExpression & vbCrLf
                            SelectedMDX &= "'" & vbCrLf
                            ' FORMAT_STRING and SOLVE_ORDER are appended only when non-empty, each
                            ' as a comma-prefixed property after the closing quote. SolveOrder is
                            ' compared as text and inserted unquoted.
                            If Not newMeasure.FormatString = "" Then
                                SelectedMDX &= ", FORMAT_STRING = '" & newMeasure.FormatString & "'" & vbCrLf
                            End If
                            If Not newMeasure.SolveOrder = "" Then
                                SelectedMDX &= ", SOLVE_ORDER = " & newMeasure.SolveOrder & vbCrLf
                            End If

                            'dodavanje WITH clause-a sada ovisi o CPGO
                            If DoWeHaveCPGOSeparator Then
                                ' The first argument is the still-empty NewMDX; an empty result
                                ' means the CPGO merge failed.
                                NewMDX = VratiMDX_CPGO(NewMDX, SelectedMDX)
                                If NewMDX = "" Then
                                    System.Windows.Forms.MessageBox.Show("Selected part of MDX is incorrect.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    NewMDX = OldMDX
                                End If
                            Else
                                Try
                                    NewMDX = AddWithMember(MDXdio, SelectedMDX)
                                Catch ex As Exception
                                    ' Unlike the other merge failures, this message also carries
                                    ' the exception text.
                                    System.Windows.Forms.MessageBox.Show("Selected part of MDX is incorrect." & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    NewMDX = OldMDX
                                End Try
                            End If
                            UmetniWITHelement(NewMDX)
                        End If
                    Else
                        getMeas.Close()
                        getMeas.Dispose()
                        getMeas = Nothing
                        ' A cancelled measure editor ends the command before the measure lists are
                        ' rebuilt.
                        Exit Sub
                    End If
                End If
                getMeas.Close()
                getMeas.Dispose()
                getMeas = Nothing
                ' Both lists are emptied and refilled from the server model, so IntelliSense
                ' offers the new measure; each maps a measure name to its unique name.
                kalkuliraneMjere.Clear()
                mjere.Clear()

                'smjestanje svih mjera zbog intellisense-a
                If QueryEditor.Server.ServerType = Server.OlapServerType.Essbase Then
                    Dim elab As Server.Measure
                    ' For Essbase the flat Cube.Measures list is used, and Dictionary.Add throws
                    ' on a repeated name. The outer Catch then absorbs the error, which skips the
                    ' hand-over to the IntelliSense form and the Exit Sub below.
                    For Each elab In QueryEditor.Cube.Measures
                        If elab.IsCalculatedMember Then
                            kalkuliraneMjere.Add(elab.Name, elab.UniqueName)
                        Else
                            mjere.Add(elab.Name, elab.UniqueName)
                        End If
                    Next elab
                End If

                If Not QueryEditor.Server.ServerType = Server.OlapServerType.Essbase Then
                    Dim Cub As Server.Cube = QueryEditor.Cube
                    Dim Dimens As Server.Dimension
                    ' Other servers are walked dimension by hierarchy by level, covering both
                    ' default and user measure groups. ContainsKey keeps the first unique name
                    ' seen for each name, so a measure that appears in several groups is listed
                    ' once.
                    For Each Dimens In Cub.Dimensions
                        If Dimens.IsMeasureDimension = True Then
                            Dim Hier As Server.Heirarchy
                            For Each Hier In Dimens.Heirarchies
                                Dim Lvl As Server.Level
                                For Each Lvl In Hier.Levels
                                    Dim MGroup As Server.CPMeasureGroup
                                    For Each MGroup In Lvl.DefaultMeasureGroups
                                        Dim Meas As Server.Measure
                                        For Each Meas In MGroup.Measures
                                            If Meas.IsCalculatedMember = True Then
                                                If Not kalkuliraneMjere.ContainsKey(Meas.Name) Then kalkuliraneMjere.Add(Meas.Name, Meas.UniqueName)
                                            Else
                                                If Not mjere.ContainsKey(Meas.Name) Then mjere.Add(Meas.Name, Meas.UniqueName)
                                            End If
                                        Next Meas
                                    Next MGroup
                                    For Each MGroup In Lvl.UserMeasureGroups
                                        Dim Meas As Server.Measure
                                        For Each Meas In MGroup.Measures
                                            If Meas.IsCalculatedMember = True Then
                                                If Not kalkuliraneMjere.ContainsKey(Meas.Name) Then kalkuliraneMjere.Add(Meas.Name, Meas.UniqueName)
                                            Else
                                                If Not mjere.ContainsKey(Meas.Name) Then mjere.Add(Meas.Name, Meas.UniqueName)
                                            End If
                                        Next Meas
                                    Next MGroup
                                Next Lvl
                            Next Hier
                        End If
                    Next Dimens
                End If

                ' Hands the refilled dictionaries to the IntelliSense form.
                mvarIntelliSenseForm.calculatedMeasures = kalkuliraneMjere
                mvarIntelliSenseForm.measures = mjere

                ' Keeps the measure path from falling into the dimension member path. An exception
                ' earlier in this block skips this line, so control then continues into the member
                ' editor below.
                Exit Sub
            End If
        Catch ex As Exception
        End Try

        ' ************************************************************************************************************
        ' solution description: no changes on the other part because we have a dimension heirarchy here
        ' ************************************************************************************************************
        Try
            Dim newMbr As Server.LocalCalculatedMember = Nothing

            ' Dimension hierarchies use the member editor, with the name seeded as the hierarchy
            ' name plus ".Member". The WITH MEMBER block built below has no FORMAT_STRING or
            ' SOLVE_ORDER.
            Dim getMbr As DialogCalculatedMemberEditor = New DialogCalculatedMemberEditor(Hr, Hr.Name & ".Member", MdxQueryEditor.SelectedText)

            getMbr.ImageList16 = FormMain.MainForm.ImageList16
            getMbr.ImageList16Olap = FormMain.MainForm.ImageList16Olap
            getMbr.InitialiseControlState()
            getMbr.ShowDialog(Me)
            getMbr.SendToBack()
            FormMain.MainForm.FocusEnsure()

            If Not getMbr Is Nothing AndAlso getMbr.DialogOk Then
                newMbr = getMbr.LocalCalculatedMember
            End If

            ' Uses the same gating as for sets: the member is written only when ControlMember is
            ' on and a member was accepted.
            If IntelliSenseForm.ControlMember = True AndAlso newMbr IsNot Nothing Then
                Dim OldMDX As String = MdxQueryEditor.Text

                PutItDown(newMbr.UniqueName, 0, "", False)
                Me.CheckSyntax(False)

                SelectedMDX &= vbCrLf
                SelectedMDX &= "MEMBER" & vbCrLf
                SelectedMDX &= "   " & newMbr.UniqueName & vbCrLf
                SelectedMDX &= "AS" & vbCrLf
                SelectedMDX &= "'" & vbCrLf
                SelectedMDX &= newMbr.Expression & vbCrLf
                SelectedMDX &= "'" & vbCrLf

                If DoWeHaveCPGOSeparator Then
                    'dodavanje WITH clause-a sada ovisi o CPGO
                    NewMDX = VratiMDX_CPGO(NewMDX, SelectedMDX)
                    If NewMDX = "" Then
                        System.Windows.Forms.MessageBox.Show("Selected part of MDX is incorrect.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        NewMDX = OldMDX
                    End If
                Else
                    Try
                        NewMDX = AddWithMember(MDXdio, SelectedMDX)
                    Catch ex As Exception
                        System.Windows.Forms.MessageBox.Show("Selected part of MDX is incorrect.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        NewMDX = OldMDX
                    End Try
                End If
                UmetniWITHelement(NewMDX)
            End If

            getMbr.Close()
            getMbr.Dispose()
            getMbr = Nothing
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UmetniWITHelement(ByVal MDX As String)
        Try

            Dim dummy As Integer = 0
            Dim segafter1 As New System.Drawing.Point
            Dim segafter2 As New System.Drawing.Point          '01.09.2010. izbrisan slog gdje je brisan with clause, sad izbrisana baš selektirana količina

            dummy = MdxQueryEditor.Text.Length

            ' OffsetToPosition returns X as the column and Y as the line, and JumpTo takes them in
            ' line, column order.
            Dim NumLoc As System.Drawing.Point = MdxQueryEditor.Document.OffsetToPosition(dummy)
            MdxQueryEditor.ActiveTextAreaControl.JumpTo(NumLoc.Y, NumLoc.X)

            ' The caret, now at the end of the text, marks the end of the selection.
            segafter2 = MdxQueryEditor.ActiveTextAreaControl.TextArea.Caret.Position
            MdxQueryEditor.ActiveTextAreaControl.TextArea.SelectionManager.SetSelection(segafter1, segafter2)
            MdxQueryEditor.ActiveTextAreaControl.TextArea.SelectionManager.RemoveSelectedText()

            PutItDown(MDX, 0, "", False)

            ' MDXstart is read as an offset into the new text, and the caret lands there after the
            ' replacement.
            NumLoc = MdxQueryEditor.Document.OffsetToPosition(MDXstart)
            MdxQueryEditor.ActiveTextAreaControl.JumpTo(NumLoc.Y, NumLoc.X)
        Catch ex As Exception
        End Try
    End Sub


#End Region

End Class
End Namespace
