' Menu handlers for the MDX query editor form: flattening selected text onto one line, jumping to
' a line, changing the editor font, and creating calculated members, measures, sets and named sets
' through modal dialogs. The creation handlers follow a two-step flow: a picker dialog chooses a
' hierarchy or named set group from QueryEditor.Cube, then an editor dialog is opened on that
' choice and seeded with the editor's selected text. After each modal dialog the handler sends it
' back, refocuses the main form through FormMain.MainForm.FocusEnsure, then closes and disposes
' it. The measure path refills the shared kalkuliraneMjere and mjere dictionaries and hands them
' to the IntelliSense form. The Control_N named set path can also write a SET definition into the
' query's WITH part.
#Region "Project Imports"

Imports GarroTix.CP3.Expressions
Imports GarroTix.DockingManager
Imports GarroTix.Utility.Documents
Imports AdomdServer = GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports AdomdDialogs = GarroTix.Dialogs.MSOlap80.InteropAdomd

#End Region

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMDXQuerySource
    Inherits DockContent
    Implements ISavableDocument

#Region "MenuEvents"

    ''' <summary>
    ''' Trims the selection, turns every CRLF pair into a space and writes the result back through
    ''' ReplacePartOftext. For example "A" CRLF "B" becomes "A B". Because prefixJel and sufixJel
    ''' stay empty, novi is just the flattened selection.
    ''' </summary>
    Friend Sub OnRemoveNewLine(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim novi As String = ""
        Dim repl As String = ""
        If Not String.IsNullOrEmpty(Me.MdxQueryEditor.SelectedText) Then
            repl = Me.MdxQueryEditor.SelectedText
            Dim prefixJel As String = ""
            Dim sufixJel As String = ""

            ' VB Trim strips only surrounding spaces, so a line break at either end of the
            ' selection survives it and is turned into a space by the next line.
            repl = Trim(repl)
            repl = repl.Replace(vbCrLf, " ")

            novi = prefixJel + repl + sufixJel

            ReplacePartOftext(novi, 0, "", False)
        Else
            ' With nothing selected the handler warns and exits, so CheckSyntax below runs only
            ' after a replacement.
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00137_REMOVE_CRLF & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        CheckSyntax(False)

    End Sub

    ''' <summary>
    ''' Shows FormGotoLine modally with this form as owner, then detaches it from the owned forms
    ''' and disposes it, so each menu click builds a fresh dialog.
    ''' </summary>
    Friend Sub OnMenuGoto(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuGoto.Click
        Dim dialogGoToLine As FormGotoLine = Nothing

        dialogGoToLine = New FormGotoLine(Me)
        dialogGoToLine.ShowDialog(Me)
        dialogGoToLine.SendToBack()
        FormMain.MainForm.FocusEnsure()
        Me.RemoveOwnedForm(dialogGoToLine)

        dialogGoToLine.Dispose()
        dialogGoToLine = Nothing
    End Sub

    Friend Sub OnMenuFont(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFont.Click
        Try
            ' Seeding the dialog with the current editor font makes it open on what the user
            ' already has.
            DialogSelectFont.Font = Me.MdxQueryEditor.Font
            ' Any result other than Cancel counts as acceptance. The chosen font goes both to the
            ' editor and to CPConfiguration.EditorFont. An exception anywhere in the Try is caught
            ' and ignored.
            If Not DialogSelectFont.ShowDialog() = DialogResult.Cancel Then
                FormMain.MainForm.FocusEnsure()
                Me.MdxQueryEditor.Font = DialogSelectFont.Font
                FormMain.MainForm.CPConfiguration.EditorFont = Me.MdxQueryEditor.Font
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Asks for a hierarchy first. A measure hierarchy leads to a measure group picker and the
    ''' calculated measure editor, then a rebuild of the measure lists for IntelliSense. Any other
    ''' hierarchy opens the calculated member editor. The handler does nothing without a
    ''' QueryEditor, a cube or a chosen hierarchy.
    ''' </summary>
    Private Sub MenuCreateMember_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCreateMember.Click
        If QueryEditor Is Nothing Then Exit Sub
        If QueryEditor.Cube Is Nothing Then
            Exit Sub
        End If

        Dim heirarchy As AdomdServer.Heirarchy = Nothing

        Dim dialogSelectHeirarchy As New AdomdDialogs.DialogPopupCubeDimensions(QueryEditor.Cube)
        dialogSelectHeirarchy.ImageList16 = FormMain.MainForm.ImageList16
        dialogSelectHeirarchy.ImageList16Olap = FormMain.MainForm.ImageList16Olap
        dialogSelectHeirarchy.InitialiseControlState()
        ' The picker is shown with the main form as owner, which is why it is removed from
        ' FormMain.MainForm's owned forms below rather than from Me.
        dialogSelectHeirarchy.ShowDialog(FormMain.MainForm)
        dialogSelectHeirarchy.SendToBack()
        FormMain.MainForm.FocusEnsure()
        If dialogSelectHeirarchy.DialogOk = True Then
            heirarchy = dialogSelectHeirarchy.Heirarchy
        End If
        FormMain.MainForm.RemoveOwnedForm(dialogSelectHeirarchy)
        dialogSelectHeirarchy.Dispose()

        ' Cancelling the picker leaves heirarchy as Nothing, which ends the handler here.
        If heirarchy Is Nothing Then Exit Sub

        Try
            ' The measure branch ends with Return, so the member editor in the second Try runs for
            ' non-measure hierarchies. It also runs when an exception inside this branch is caught
            ' below and control falls through.
            If heirarchy.IsMeasureHierarchy Then
                Dim parentLevel As AdomdServer.Level = Nothing
                parentLevel = Me.QueryEditor.Cube.MeasureLevel

                Dim dialogSelectMeasureGroup As AdomdDialogs.DialogSelectMeasureGroup
                dialogSelectMeasureGroup = New AdomdDialogs.DialogSelectMeasureGroup(parentLevel, "M")
                dialogSelectMeasureGroup.ImageList16 = FormMain.MainForm.ImageList16
                dialogSelectMeasureGroup.ImageList16Olap = FormMain.MainForm.ImageList16Olap
                dialogSelectMeasureGroup.InitailiseControlState()
                dialogSelectMeasureGroup.SetButtonIcons()
                dialogSelectMeasureGroup.ShowDialog(Me)
                dialogSelectMeasureGroup.SendToBack()
                FormMain.MainForm.FocusEnsure()
                Dim measureGroup As AdomdServer.CPMeasureGroup = Nothing
                ' Three outcomes: OK with a group continues, while OK without a group or a cancel
                ' closes and disposes the picker and returns.
                If dialogSelectMeasureGroup.DialogOk Then
                    measureGroup = dialogSelectMeasureGroup.MeasureGroup
                    If measureGroup Is Nothing Then
                        dialogSelectMeasureGroup.Close()
                        dialogSelectMeasureGroup.Dispose()
                        Return
                    End If
                Else
                    dialogSelectMeasureGroup.Close()
                    dialogSelectMeasureGroup.Dispose()
                    dialogSelectMeasureGroup = Nothing
                    Return
                End If
                dialogSelectMeasureGroup.Close()
                dialogSelectMeasureGroup.Dispose()
                dialogSelectMeasureGroup = Nothing

                Dim measure As AdomdServer.Measure = Nothing
                Dim dialogMeasureEditor As AdomdDialogs.DialogCalculatedMeasureEditor
                ' The editor gets the chosen measure group, the default name "New Measure" and the
                ' current selection as its starting text.
                dialogMeasureEditor = New AdomdDialogs.DialogCalculatedMeasureEditor(measureGroup, "New Measure", Me.MdxQueryEditor.SelectedText)
                dialogMeasureEditor.ImageList16 = FormMain.MainForm.ImageList16
                dialogMeasureEditor.ImageList16Olap = FormMain.MainForm.ImageList16Olap
                dialogMeasureEditor.InitialiseControlState()
                dialogMeasureEditor.ShowDialog(Me)
                dialogMeasureEditor.SendToBack()
                FormMain.MainForm.FocusEnsure()
                ' A cancelled editor is closed, disposed and the handler returns before the
                ' measure lists are touched.
                If dialogMeasureEditor IsNot Nothing Then
                    If dialogMeasureEditor.DialogOk Then
                        measure = dialogMeasureEditor.Measure
                    Else
                        dialogMeasureEditor.Close()
                        dialogMeasureEditor.Dispose()
                        dialogMeasureEditor = Nothing
                        Return
                    End If
                End If
                dialogMeasureEditor.Close()
                dialogMeasureEditor.Dispose()
                dialogMeasureEditor = Nothing


                ' Both dictionaries are class fields keyed by measure Name with UniqueName as
                ' value. Calculated measures go into kalkuliraneMjere and all others into mjere.
                ' They are cleared first so the refill reflects only the current cube.
                kalkuliraneMjere.Clear()
                mjere.Clear()

                ' For the Msas80W2k server type the lists come straight from Cube.Measures, using
                ' Add with no ContainsKey check.
                If Me.QueryEditor.Server.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Msas80W2k Then
                    For Each mjera As AdomdServer.Measure In Me.QueryEditor.Cube.Measures
                        If mjera.IsCalculatedMember = True Then
                            kalkuliraneMjere.Add(mjera.Name, mjera.UniqueName)
                        Else
                            mjere.Add(mjera.Name, mjera.UniqueName)
                        End If
                    Next
                End If

                ' For every other server type the code walks each measure dimension down through
                ' its hierarchies and levels to both default and user measure groups. The
                ' ContainsKey checks keep the first UniqueName seen, so a measure "Sales" found in
                ' a default group and again in a user group is stored once.
                If Not Me.QueryEditor.Server.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Msas80W2k Then
                    Dim cube As AdomdServer.Cube = Me.QueryEditor.Cube
                    Dim dimenzija As AdomdServer.Dimension
                    For Each dimenzija In cube.Dimensions
                        If dimenzija.IsMeasureDimension Then
                            Dim heirarh As AdomdServer.Heirarchy
                            For Each heirarh In dimenzija.Heirarchies
                                Dim level As AdomdServer.Level
                                For Each level In heirarh.Levels
                                    Dim grupaMjera As AdomdServer.CPMeasureGroup
                                    For Each grupaMjera In level.DefaultMeasureGroups
                                        Dim mjera As AdomdServer.Measure
                                        For Each mjera In grupaMjera.Measures
                                            If mjera.IsCalculatedMember Then
                                                If Not kalkuliraneMjere.ContainsKey(mjera.Name) Then
                                                    kalkuliraneMjere.Add(mjera.Name, mjera.UniqueName)
                                                End If
                                            Else
                                                If Not mjere.ContainsKey(mjera.Name) Then
                                                    mjere.Add(mjera.Name, mjera.UniqueName)
                                                End If
                                            End If
                                        Next
                                    Next
                                    For Each grupaMjera In level.UserMeasureGroups
                                        Dim mjera As AdomdServer.Measure
                                        For Each mjera In grupaMjera.Measures
                                            If mjera.IsCalculatedMember Then
                                                If Not kalkuliraneMjere.ContainsKey(mjera.Name) Then
                                                    kalkuliraneMjere.Add(mjera.Name, mjera.UniqueName)
                                                End If
                                            Else
                                                If Not mjere.ContainsKey(mjera.Name) Then
                                                    mjere.Add(mjera.Name, mjera.UniqueName)
                                                End If
                                            End If
                                        Next
                                    Next
                                Next
                            Next
                        End If
                    Next
                End If

                ' The IntelliSense form receives the rebuilt lists, so its completion offers the
                ' cube's current measures, including any added by the editor.
                Me.mvarIntelliSenseForm.calculatedMeasures = kalkuliraneMjere
                Me.mvarIntelliSenseForm.measures = mjere
                Return

            End If
        Catch ex As Exception

        End Try

        ' Non-measure hierarchies get the calculated member editor, with a default name built from
        ' the hierarchy name. For example, hierarchy "Product" gives "Product.Member".
        Try
            Dim measure As AdomdServer.LocalCalculatedMember = Nothing
            Dim dialogMemberEditor As AdomdDialogs.DialogCalculatedMemberEditor
            dialogMemberEditor = New AdomdDialogs.DialogCalculatedMemberEditor(heirarchy, heirarchy.Name & ".Member", Me.MdxQueryEditor.SelectedText)
            dialogMemberEditor.ImageList16 = FormMain.MainForm.ImageList16
            dialogMemberEditor.ImageList16Olap = FormMain.MainForm.ImageList16Olap
            dialogMemberEditor.InitialiseControlState()
            dialogMemberEditor.ShowDialog(Me)
            dialogMemberEditor.SendToBack()
            FormMain.MainForm.FocusEnsure()
            ' The editor's LocalCalculatedMember is read only when the dialog reports OK. The
            ' dialog is closed and disposed either way.
            If dialogMemberEditor IsNot Nothing AndAlso dialogMemberEditor.DialogOk = True Then
                measure = dialogMemberEditor.LocalCalculatedMember
            End If
            dialogMemberEditor.Close()
            dialogMemberEditor.Dispose()
            dialogMemberEditor = Nothing
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Menu version of named set creation: pick a named set group of the cube, then open the named
    ''' set editor on the raw selected text. An exception while building or showing the picker is
    ''' swallowed and leaves namedSetGroup as Nothing.
    ''' </summary>
    Private Sub MenuCreateNamedSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCreateNamedSet.Click

        Dim namedSetGroup As AdomdServer.NamedSetGroup = Nothing

        Try
            Dim dialogSelectNamedSetGroup As New AdomdDialogs.DialogSelectNamedSetGroup(QueryEditor.Cube)
            dialogSelectNamedSetGroup.ImageList16 = FormMain.MainForm.ImageList16
            dialogSelectNamedSetGroup.ImageList16Olap = FormMain.MainForm.ImageList16Olap
            dialogSelectNamedSetGroup.InitailiseControlState()
            dialogSelectNamedSetGroup.SetButtonIcons()
            dialogSelectNamedSetGroup.ShowDialog(Me)
            dialogSelectNamedSetGroup.SendToBack()
            FormMain.MainForm.FocusEnsure()
            If dialogSelectNamedSetGroup.DialogOk Then
                namedSetGroup = dialogSelectNamedSetGroup.NamedSetGroup
            End If
            dialogSelectNamedSetGroup.Close()
            dialogSelectNamedSetGroup.Dispose()
            dialogSelectNamedSetGroup = Nothing
        Catch ex1 As Exception

        End Try

        ' A cancelled or failed group selection ends the handler before the editor is created.
        If namedSetGroup Is Nothing Then Exit Sub

        Try
            Dim namedSet As AdomdServer.NamedSet = Nothing
            Dim dialogNamedSetEditor As AdomdDialogs.DialogNamedSetEditor
            ' Unlike the Control_N handler, the selection is passed unchanged, with no braces
            ' added and no WITH text written.
            dialogNamedSetEditor = New AdomdDialogs.DialogNamedSetEditor(namedSetGroup, Me.MdxQueryEditor.SelectedText)
            dialogNamedSetEditor.ImageList16 = FormMain.MainForm.ImageList16
            dialogNamedSetEditor.ImageList16Olap = FormMain.MainForm.ImageList16Olap
            dialogNamedSetEditor.InitialiseControlState()
            dialogNamedSetEditor.ShowDialog(Me)
            dialogNamedSetEditor.SendToBack()
            FormMain.MainForm.FocusEnsure()
            If dialogNamedSetEditor IsNot Nothing AndAlso dialogNamedSetEditor.DialogOk = True Then
                namedSet = dialogNamedSetEditor.NamedSet
            End If
            dialogNamedSetEditor.Close()
            dialogNamedSetEditor.Dispose()
            dialogNamedSetEditor = Nothing
        Catch ex1 As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same hierarchy-picking step as MenuCreateMember_Click, followed by the calculated set
    ''' editor. There is no measure-specific branch.
    ''' </summary>
    Private Sub MenuCreateSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCreateSet.Click

        If QueryEditor Is Nothing Then Exit Sub
        If QueryEditor.Cube Is Nothing Then
            Exit Sub
        End If

        Dim heirarchy As AdomdServer.Heirarchy = Nothing

        Dim dialogSelectHeirarchy As New AdomdDialogs.DialogPopupCubeDimensions(QueryEditor.Cube)
        dialogSelectHeirarchy.ImageList16 = FormMain.MainForm.ImageList16
        dialogSelectHeirarchy.ImageList16Olap = FormMain.MainForm.ImageList16Olap
        dialogSelectHeirarchy.InitialiseControlState()
        dialogSelectHeirarchy.ShowDialog(FormMain.MainForm)
        dialogSelectHeirarchy.SendToBack()
        FormMain.MainForm.FocusEnsure()
        If dialogSelectHeirarchy.DialogOk = True Then
            heirarchy = dialogSelectHeirarchy.Heirarchy
        End If
        FormMain.MainForm.RemoveOwnedForm(dialogSelectHeirarchy)
        dialogSelectHeirarchy.Dispose()
        If heirarchy Is Nothing Then Exit Sub

        Try
            Dim setSet As AdomdServer.LocalCalculatedSet = Nothing
            Dim dialogSetEditor As AdomdDialogs.DialogCalculatedSetEditor
            ' Default set name is the hierarchy name plus ".Set", so hierarchy "Time" gives
            ' "Time.Set".
            dialogSetEditor = New AdomdDialogs.DialogCalculatedSetEditor(heirarchy, heirarchy.Name & ".Set", Me.MdxQueryEditor.SelectedText)
            dialogSetEditor.ImageList16 = FormMain.MainForm.ImageList16
            dialogSetEditor.ImageList16Olap = FormMain.MainForm.ImageList16Olap
            dialogSetEditor.InitialiseControlState()
            dialogSetEditor.ShowDialog(Me)
            dialogSetEditor.SendToBack()
            FormMain.MainForm.FocusEnsure()
            If dialogSetEditor IsNot Nothing AndAlso dialogSetEditor.DialogOk = True Then
                setSet = dialogSetEditor.LocalCalculatedSet
            End If
            dialogSetEditor.Close()
            dialogSetEditor.Dispose()
            dialogSetEditor = Nothing
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Keyboard variant of named set creation with no Handles clause. It brace-wraps the selection
    ''' before seeding the editor. When IntelliSenseForm.ControlNamedSet is True and a set comes
    ''' back, it also places the set's unique name in the query and adds a SET definition to the
    ''' WITH part.
    ''' </summary>
    Private Sub MenuCreateNamedSet_Control_N(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim namedSetGroup As AdomdServer.NamedSetGroup = Nothing

        Try
            Dim dialogSelectNamedSetGroup As New AdomdDialogs.DialogSelectNamedSetGroup(Me.QueryEditor.Cube)
            dialogSelectNamedSetGroup.ImageList16 = FormMain.MainForm.ImageList16
            dialogSelectNamedSetGroup.ImageList16Olap = FormMain.MainForm.ImageList16Olap
            dialogSelectNamedSetGroup.InitailiseControlState()
            dialogSelectNamedSetGroup.SetButtonIcons()
            dialogSelectNamedSetGroup.ShowDialog(Me)
            dialogSelectNamedSetGroup.SendToBack()
            FormMain.MainForm.FocusEnsure()
            If dialogSelectNamedSetGroup.DialogOk Then
                namedSetGroup = dialogSelectNamedSetGroup.NamedSetGroup
            End If
            dialogSelectNamedSetGroup.Close()
            dialogSelectNamedSetGroup.Dispose()
            dialogSelectNamedSetGroup = Nothing
        Catch ex1 As Exception

        End Try

        If namedSetGroup Is Nothing Then Exit Sub

        Try
            Dim namedSet As AdomdServer.NamedSet = Nothing
            Dim setExpresion As String = ""
            ' A selection made only of spaces counts as empty, so setExpresion stays "" and the
            ' editor opens blank.
            If Not String.IsNullOrEmpty(Trim(Me.MdxQueryEditor.SelectedText)) Then
                setExpresion = Me.MdxQueryEditor.SelectedText
                Dim prefixLeft As String = ""
                Dim sufixRight As String = ""
                setExpresion = Trim(setExpresion)
                ' A selection that Trim would empty skips this block, so the trimmed text has at
                ' least one character here.
                prefixLeft = setExpresion.Substring(0, 1)
                sufixRight = setExpresion.Substring(setExpresion.Length - 1, 1)
                ' Adds whichever curly brace is missing. "[A],[B]" becomes "{" CRLF "[A],[B]" CRLF
                ' "}". "[A]}" gets only the opening brace, "{[A]" only the closing one, and text
                ' with both braces is left unchanged.
                If Not (prefixLeft = "{" OrElse sufixRight = "}") Then
                    setExpresion = "{" + vbCrLf + setExpresion + vbCrLf + "}"
                    ' The single pass turns each CRLF CRLF into one CRLF anywhere in the text.
                    ' This removes the blank line produced when the selection already began or
                    ' ended with a line break, and it also collapses blank lines inside the
                    ' selection.
                    setExpresion = setExpresion.Replace(vbCrLf & vbCrLf, vbCrLf)
                ElseIf prefixLeft <> "{" AndAlso sufixRight = "}" Then
                    setExpresion = "{" + vbCrLf + setExpresion
                    setExpresion = setExpresion.Replace(vbCrLf & vbCrLf, vbCrLf)
                ElseIf sufixRight <> "}" AndAlso prefixLeft = "{" Then
                    setExpresion = setExpresion + vbCrLf + "}"
                    setExpresion = setExpresion.Replace(vbCrLf & vbCrLf, vbCrLf)
                End If
            End If
            Dim dialogNamedSetEditor As AdomdDialogs.DialogNamedSetEditor
            dialogNamedSetEditor = New AdomdDialogs.DialogNamedSetEditor(namedSetGroup, setExpresion)
            dialogNamedSetEditor.ImageList16 = FormMain.MainForm.ImageList16
            dialogNamedSetEditor.ImageList16Olap = FormMain.MainForm.ImageList16Olap
            dialogNamedSetEditor.InitialiseControlState()
            dialogNamedSetEditor.ShowDialog(Me)
            dialogNamedSetEditor.SendToBack()
            FormMain.MainForm.FocusEnsure()
            If dialogNamedSetEditor IsNot Nothing AndAlso dialogNamedSetEditor.DialogOk = True Then
                namedSet = dialogNamedSetEditor.NamedSet
            End If
            ' Requires both the ControlNamedSet flag and a returned set, so a cancelled editor
            ' adds nothing to the query.
            If Me.IntelliSenseForm.ControlNamedSet AndAlso namedSet IsNot Nothing Then
                ' dodaj ga
                Dim izvor As String = Me.MdxQueryEditor.Text
                ' When the editor was cancelled, namedSet is Nothing and this block is skipped.
                PutItDown(namedSet.UniqueName, 0, "", False)
                ' The syntax check runs after the unique name has been placed and before the SET
                ' text is built and merged.
                CheckSyntax(False)
                ' Builds the definition text. A set "[Top]" with expression "{[A]}" yields CRLF,
                ' "SET", "   [Top]", "AS", "'", "{[A]}", "'", each followed by CRLF.
                Dim novi As String = ""
                novi += vbCrLf
                novi += "SET" & vbCrLf
                novi = novi & "   " & namedSet.UniqueName & vbCrLf
                novi += "AS" & vbCrLf
                novi += "'" & vbCrLf
                novi = novi & namedSet.SetExpression & vbCrLf
                novi += "'" & vbCrLf

                Dim kraj As String = ""
                ' Two merge routes: VratiMDX_CPGO_Set signals failure by returning "", while
                ' AddWithSet on MDXdio signals it by throwing. Either failure shows the same
                ' warning and falls back to izvor, the editor text saved before PutItDown.
                If DoWeHaveCPGOSeparator Then
                    kraj = Me.VratiMDX_CPGO_Set(kraj, novi)
                    If kraj = "" Then
                        MessageBox.Show("Selected part of MDX is incorrect.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        kraj = izvor
                    End If
                Else
                    Try
                        kraj = Me.AddWithSet(Me.MDXdio, novi)
                    Catch ex As Exception
                        MessageBox.Show("Selected part of MDX is incorrect.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        kraj = izvor
                    End Try
                End If
                ' UmetniWITHelement receives either the merged text or, after a failure, the saved
                ' original text.
                Me.UmetniWITHelement(kraj)
            End If
            ' The editor is closed and disposed whether or not a set was inserted.
            dialogNamedSetEditor.Close()
            dialogNamedSetEditor.Dispose()
            dialogNamedSetEditor = Nothing
        Catch ex1 As Exception

        End Try
    End Sub

#End Region


End Class
End Namespace
