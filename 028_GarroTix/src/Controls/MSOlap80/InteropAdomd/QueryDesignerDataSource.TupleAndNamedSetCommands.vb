' Turns the hierarchies arranged in this data-source list view into MDX set text, and two of the
' three commands then hand that text to the named-set dialogs. Each command walks
' mvarOrganizeDimensions in order and resolves every unique name through
' Me.Cube.HeirarchyFromUniqueName. It then asks a helper for one fragment per hierarchy:
' GetTupleCommand for tuple sets, GetSetCommand for cross products. Fragments are joined with "|"
' as a token separator, cleaned by the same Replace sequence and passed to
' CommonRoutines.OptimizeMdxCommand. CreateTupleSetCommand and CreateNamedSetCommand then show
' DialogSelectNamedSetGroup and then DialogNamedSetEditor, owned by CPParentForm when it is set,
' while CreateTupleSetCommand_Parser_Tuple returns the text instead.
Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Windows.Forms

Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class QueryDesignerDataSource : Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView

#Region "GLOBAL VARIABLES"

#End Region

#Region "Named Sets Stuff"

    ''' <summary>
    ''' Builds a set of tuples from the arranged hierarchies, asks for a named-set group, then opens
    ''' the named-set editor with that text. Any exception ends the command, and
    ''' nothing is returned to the caller.
    ''' </summary>
    Friend Sub CreateTupleSetCommand(ByRef MySource As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource)
        'Possible Commands
        '((Bracket.Dim, Bracket.Dim & .CurrentMember))

        Dim I As Integer
        ' Fragment from GetTupleCommand for the current hierarchy; when it holds several positions
        ' they are separated by the |€CP| marker.
        Dim strTupleCommand As String

        ' Comma-separated unique names of the hierarchies that produced a fragment, in arrangement
        ' order; passed to the named-set editor with the set text.
        Dim strTupleDim As String
        Dim strTupleSet As String

        ' One fragment per contributing hierarchy, in the same order as the names in strTupleDim.
        Dim myArray As ArrayList

        Dim tmpHeirarchy As Heirarchy

        Try
            ' Nothing is built without rows in the list view and at least one arranged hierarchy;
            ' both guards return without a message.
            If ListViewControl.Items.Count <= 0 Then Return
            If mvarOrganizeDimensions.Count <= 0 Then Return

            strTupleDim = ""
            strTupleSet = ""
            myArray = New ArrayList
            strTupleCommand = ""

            ' The order of mvarOrganizeDimensions fixes the coordinate order inside every tuple
            ' and the order of names in strTupleDim.
            For I = 0 To mvarOrganizeDimensions.Count - 1
                tmpHeirarchy = Nothing
                ' A name that does not resolve to a hierarchy of the cube is skipped without
                ' error, so it adds neither a fragment nor a name.
                tmpHeirarchy = Me.Cube.HeirarchyFromUniqueName(mvarOrganizeDimensions(I))
                If tmpHeirarchy IsNot Nothing Then
                    strTupleCommand = ""
                    strTupleCommand = Me.GetTupleCommand(MySource, tmpHeirarchy)
                    If strTupleCommand <> "" Then
                        myArray.Add(strTupleCommand)
                        If strTupleDim <> "" Then strTupleDim += ","
                        strTupleDim += mvarOrganizeDimensions(I)
                    Else
                        ' An empty fragment from any resolved hierarchy abandons the whole command
                        ' with no message, unlike CreateNamedSetCommand, which only skips that
                        ' hierarchy.
                        Return
                    End If
                End If
            Next

            If mvarQueryDesigner.DataParserObjects.Count > 0 AndAlso mvarQueryDesigner.IsMeasureInColumn = False Then

            End If

            ' The list is empty here only when no arranged name resolved to a hierarchy.
            If myArray.Count = 0 Then Return

            strTupleSet = ""

            Dim strMyCommand As String = ""

            With myArray
                Select Case .Count
                    Case 1
                        ' A single hierarchy needs no zipping: its fragment is wrapped in braces
                        ' as it stands, e.g. X becomes {|X}|.
                        strTupleSet += "{|" & myArray.Item(0) & "}|"
                    Case Is > 1
                        'New Tuple Command
                        strMyCommand = ""
                        strMyCommand += "{|"

                        Dim strPart As String = ""
                        Dim K As Integer = myArray.Count - 1
                        Dim tmpArray() As String
                        ' Several fragments are zipped position by position: the |€CP| parts of
                        ' item 0 are paired with the matching parts of each later item. Example:
                        ' A1|€CP|A2 and B1|€CP|B2 give A1|,B1|€CP|A2|,B2, and a third item
                        ' C1|€CP|C2 extends this to A1|,B1|,C1|€CP|A2|,B2|,C2.
                        Dim tmpArrayWhole() As String = Split(myArray(0).ToString, "|€CP|")
                        Dim strBuilt As String = ""
                        ' Each pass folds item H into strBuilt, so after the loop strBuilt holds
                        ' one comma list per position across all items.
                        For H As Integer = 1 To K
                            'Extract the pararetwers
                            If String.IsNullOrEmpty(strBuilt) Then
                                ' The first pass starts from item 0; later passes start from the
                                ' accumulated strBuilt, which keeps the part count of item 0.
                                tmpArrayWhole = Split(myArray(0).ToString, "|€CP|")
                            Else
                                tmpArrayWhole = Split(strBuilt, "|€CP|")
                            End If

                            tmpArray = Split(myArray(H).ToString, "|€CP|")

                            ' Every item must split into as many parts as item 0, because parts
                            ' are paired index for index. A mismatch shows the localized error and
                            ' ends the command without opening any dialog.
                            If tmpArrayWhole.Length <> tmpArray.Length Then
                                Dim strErrorMessage As String = ""
                                strErrorMessage = "" : strErrorMessage += My.Resources.CubePlayerLocalization.Z0023_TUPLE_1 & "."
                                strErrorMessage += vbNewLine
                                strErrorMessage += My.Resources.CubePlayerLocalization.Z0023_TUPLE_2 & "."
                                strErrorMessage += vbNewLine

                                MessageBox.Show(strErrorMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return
                            End If

                            ' Cleared before rebuilding, since its previous content has already
                            ' been split into tmpArrayWhole.
                            strBuilt = ""
                            For J As Integer = 0 To tmpArrayWhole.Length - 1
                                ' The |, separator keeps the comma as its own token. The |€CP|
                                ' marker is put back between positions but not after the last one,
                                ' so the next pass splits into the same count.
                                strBuilt += tmpArrayWhole(J) & "|," & tmpArray(J)
                                If J <> tmpArrayWhole.Length - 1 Then
                                    strBuilt += "|€CP|"
                                End If
                            Next
                        Next

                        ' Each position becomes one parenthesised tuple. Replacing |€CP| with
                        ' |)|,|(| and wrapping the result in |(| and |)| turns A1|,B1|€CP|A2|,B2
                        ' into |(|A1|,B1|)|,|(|A2|,B2|)|.
                        strPart = strBuilt
                        'Now break this for an OLD parser

                        strPart = Replace(strPart, "|€CP|", "|)|,|(|")
                        strPart = "|(|" & strPart & "|)|"

                        ' Joined to the opening {| this gives a doubled bar, {||(|..., which the
                        ' cleanup below collapses.
                        strMyCommand += strPart
                        strMyCommand += "}|"
                        strTupleSet = strMyCommand
                End Select
            End With

            If strTupleSet = "" Then Return

            ' Line breaks inside fragments become token separators, so the following replacements
            ' can match the brace pairs.
            strTupleSet = Replace(strTupleSet, vbNewLine, "|")
            ' Replace makes one left-to-right pass, so a run of three bars only shrinks to two
            ' here. The repeat at the end catches those, along with doubled bars left by the brace
            ' merges.
            strTupleSet = Replace(strTupleSet, "||", "|")
            ' Collapses a brace opened around a fragment that already starts with one, e.g.
            ' {|{x}|} becomes {x}, so the set is not wrapped twice.
            strTupleSet = Replace(strTupleSet, "{|{", "{")
            strTupleSet = Replace(strTupleSet, "}|}", "}")
            strTupleSet = Replace(strTupleSet, "{{", "{")
            strTupleSet = Replace(strTupleSet, "}}", "}")
            strTupleSet = Replace(strTupleSet, "||", "|")

            ' Both dialogs receive the optimized text; an empty result ends the command.
            strTupleSet = CommonRoutines.OptimizeMdxCommand(strTupleSet)
            If strTupleSet = "" Then Return

            Dim frmNamedSetGroup As DialogSelectNamedSetGroup
            Dim myResultNamedSetGroup As NamedSetGroup = Nothing
            ' Failures while choosing a group are swallowed here. They leave myResultNamedSetGroup
            ' as Nothing, which ends the command at the check after this block.
            Try
                Dim myCubeName As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = MySource.QueryDesigner.Cube
                frmNamedSetGroup = New DialogSelectNamedSetGroup(myCubeName)
                frmNamedSetGroup.ImageList16 = Me.ImageList16
                frmNamedSetGroup.ImageList16Olap = Me.ImageList16Olap
                frmNamedSetGroup.InitailiseControlState()
                frmNamedSetGroup.SetButtonIcons()

                ' The dialog is modal over CPParentForm when one is set and over this control
                ' otherwise; afterwards that owner is brought back to the front.
                If Me.CPParentForm IsNot Nothing Then
                    frmNamedSetGroup.ShowDialog(Me.CPParentForm)
                    frmNamedSetGroup.SendToBack()
                    Me.CPParentForm.BringToFront()
                Else
                    frmNamedSetGroup.ShowDialog(Me)
                    frmNamedSetGroup.SendToBack()
                    Me.BringToFront()
                End If

                ' Only an OK confirmation yields a group; cancelling leaves it Nothing.
                If frmNamedSetGroup.DialogOk = True Then
                    myResultNamedSetGroup = frmNamedSetGroup.NamedSetGroup
                End If

                frmNamedSetGroup.Close()
                frmNamedSetGroup.Dispose()
                frmNamedSetGroup = Nothing
            Catch ex As Exception

            End Try
            If myResultNamedSetGroup Is Nothing Then Return

            Dim frmTuple As DialogNamedSetEditor = Nothing
            Dim myResultTuple As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet = Nothing
            Try
                ' The editor receives the chosen group, a default name built from the designer
                ' item name plus .NamedSet, the comma list of hierarchy names and the optimized
                ' set text.
                frmTuple = New DialogNamedSetEditor(myResultNamedSetGroup, MySource.QueryDesigner.ItemName & ".NamedSet", strTupleDim, strTupleSet)
                frmTuple.ImageList16 = Me.ImageList16
                frmTuple.ImageList16Olap = Me.ImageList16Olap
                frmTuple.InitialiseControlState()

                'Ensure call is designated as a designer call
                frmTuple.IsItDesignerCall = True
                'CALL SOURCE MUST BE DESIGNER CALL

                If Me.CPParentForm IsNot Nothing Then
                    frmTuple.ShowDialog(Me.CPParentForm)
                    frmTuple.SendToBack()
                    Me.CPParentForm.BringToFront()
                Else
                    frmTuple.ShowDialog(Me)
                    frmTuple.SendToBack()
                    Me.BringToFront()
                End If

                If frmTuple IsNot Nothing AndAlso frmTuple.DialogOk = True Then
                    myResultTuple = frmTuple.NamedSet
                End If

                ' The form is closed and disposed whichever way the dialog ended; if an exception
                ' interrupts this block, the Catch below disposes it instead.
                frmTuple.Close()
                frmTuple.Dispose()
                frmTuple = Nothing
            Catch ex As Exception
                ' The editor is disposed only if it was created before the failure; the error is
                ' then reported.
                If frmTuple IsNot Nothing Then frmTuple.Dispose()
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        Catch ex As Exception
            ' Any failure while building the text is shown in a message box instead of propagating
            ' to the caller.
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the same tuple-set text as CreateTupleSetCommand but returns it with a trailing line
    ''' break instead of opening the dialogs. Early exits leave the function result unassigned, so
    ''' they return Nothing, while an exception returns an empty string; both mean no text was
    ''' built.
    ''' </summary>
    Public Function CreateTupleSetCommand_Parser_Tuple(ByRef MySource As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource) As String
        'Possible Commands
        '((Bracket.Dim, Bracket.Dim & .CurrentMember))
        Try
            ' An empty list view or no arranged hierarchies returns Nothing, not an empty string.
            If ListViewControl.Items.Count <= 0 Then Exit Function
            If mvarOrganizeDimensions.Count <= 0 Then Exit Function

            Dim strMdx As String
            Dim strTupleDim As String
            Dim strTupleSet As String
            Dim strTupleCommand As String

            strTupleDim = ""
            strTupleSet = ""
            Dim myArray As ArrayList
            myArray = New ArrayList
            strTupleCommand = ""

            For I As Integer = 0 To mvarOrganizeDimensions.Count - 1
                Dim tmpHeirarchy As Heirarchy = Nothing
                tmpHeirarchy = Me.Cube.HeirarchyFromUniqueName(mvarOrganizeDimensions(I))
                If tmpHeirarchy IsNot Nothing Then
                    strTupleCommand = ""
                    strTupleCommand = Me.GetTupleCommand(MySource, tmpHeirarchy)
                    If strTupleCommand <> "" Then
                        myArray.Add(strTupleCommand)
                        If strTupleDim <> "" Then strTupleDim += ","
                        strTupleDim += mvarOrganizeDimensions(I)
                    Else
                        ' A resolved hierarchy whose GetTupleCommand result is empty makes the
                        ' whole function return Nothing.
                        Exit Function
                    End If
                End If
            Next

            If mvarQueryDesigner.DataParserObjects.Count > 0 AndAlso mvarQueryDesigner.IsMeasureInColumn = False Then

            End If

            If myArray.Count = 0 Then Exit Function

            strTupleSet = ""

            Dim strMyCommand As String = ""

            With myArray
                Select Case .Count
                    Case 1
                        strTupleSet += "{|" & myArray.Item(0) & "}|"
                    Case Is > 1
                        'New Tuple Command
                        strMyCommand = ""
                        strMyCommand += "{|"

                        Dim strPart As String = ""
                        Dim K As Integer = myArray.Count - 1
                        Dim tmpArray() As String
                        Dim tmpArrayWhole() As String = Split(myArray(0).ToString, "|€CP|")
                        Dim strBuilt As String = ""
                        For H As Integer = 1 To K
                            'Extract the pararetwers
                            If String.IsNullOrEmpty(strBuilt) Then
                                tmpArrayWhole = Split(myArray(0).ToString, "|€CP|")
                            Else
                                tmpArrayWhole = Split(strBuilt, "|€CP|")
                            End If

                            tmpArray = Split(myArray(H).ToString, "|€CP|")

                            ' A part-count mismatch still shows the localized message box, even
                            ' though this function otherwise only returns text, and then returns
                            ' Nothing.
                            If tmpArrayWhole.Length <> tmpArray.Length Then
                                Dim strErrorMessage As String = ""
                                strErrorMessage = "" : strErrorMessage += My.Resources.CubePlayerLocalization.Z0023_TUPLE_1 & "."
                                strErrorMessage += vbNewLine
                                strErrorMessage += My.Resources.CubePlayerLocalization.Z0023_TUPLE_2 & "."
                                strErrorMessage += vbNewLine

                                MessageBox.Show(strErrorMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Function
                            End If

                            strBuilt = ""
                            For J As Integer = 0 To tmpArrayWhole.Length - 1
                                strBuilt += tmpArrayWhole(J) & "|," & tmpArray(J)
                                If J <> tmpArrayWhole.Length - 1 Then
                                    strBuilt += "|€CP|"
                                End If
                            Next
                        Next

                        strPart = strBuilt
                        'Now break this for an OLD parser

                        strPart = Replace(strPart, "|€CP|", "|)|,|(|")
                        strPart = "|(|" & strPart & "|)|"

                        strMyCommand += strPart
                        strMyCommand += "}|"
                        strTupleSet = strMyCommand
                End Select
            End With

            If strTupleSet = "" Then Exit Function

            strTupleSet = Replace(strTupleSet, vbNewLine, "|")
            strTupleSet = Replace(strTupleSet, "||", "|")
            strTupleSet = Replace(strTupleSet, "{|{", "{")
            strTupleSet = Replace(strTupleSet, "}|}", "}")
            strTupleSet = Replace(strTupleSet, "{{", "{")
            strTupleSet = Replace(strTupleSet, "}}", "}")
            strTupleSet = Replace(strTupleSet, "||", "|")

            strTupleSet = CommonRoutines.OptimizeMdxCommand(strTupleSet)
            If strTupleSet = "" Then Exit Function


            ' The trailing vbNewLine is part of the returned value.
            strMdx = strTupleSet & vbNewLine
            CreateTupleSetCommand_Parser_Tuple = strMdx

        Catch ex As Exception
            ' Any exception during building becomes an empty-string result through the KNothing
            ' label, with no message.
            GoTo KNothing
        End Try
        ' Skips the KNothing label so that a built result is not overwritten with an empty string.
        Exit Function
KNothing:
        CreateTupleSetCommand_Parser_Tuple = ""
    End Function

    ''' <summary>
    ''' Builds a cross product of the member sets of every arranged non-measure hierarchy by nesting
    ''' Generate or CrossJoin calls, as UseGenerateFunction selects. It then runs the same
    ''' group-selection and named-set editor dialogs as CreateTupleSetCommand.
    ''' </summary>
    Friend Sub CreateNamedSetCommand(ByRef MySource As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource)
        'Possible Commands
        '((Bracket.Dim, Bracket.Dim & .CurrentMember))

        Dim mdxStr001 As String

        Dim I As Integer
        Dim strNamedSetCommand As String

        Dim strTupleDim As String
        Dim strTupleSet As String

        Dim myArray As ArrayList

        Dim tmpHeirarchy As Heirarchy

        Try
            If ListViewControl.Items.Count <= 0 Then Return
            If mvarOrganizeDimensions.Count <= 0 Then Return

            strTupleDim = ""
            strTupleSet = ""
            myArray = New ArrayList
            strNamedSetCommand = ""

            For I = 0 To mvarOrganizeDimensions.Count - 1
                tmpHeirarchy = Nothing
                tmpHeirarchy = Me.Cube.HeirarchyFromUniqueName(mvarOrganizeDimensions(I))
                ' Measure hierarchies are left out, and so are names that do not resolve.
                If tmpHeirarchy IsNot Nothing AndAlso tmpHeirarchy.IsMeasureHierarchy = False Then
                    strNamedSetCommand = ""
                    strNamedSetCommand = Me.GetSetCommand(MySource, tmpHeirarchy)
                    ' Unlike the tuple commands, an empty fragment from GetSetCommand only skips
                    ' that hierarchy; the other sets are still combined.
                    If strNamedSetCommand <> "" Then
                        myArray.Add(strNamedSetCommand)
                        If strTupleDim <> "" Then strTupleDim += ","
                        strTupleDim += mvarOrganizeDimensions(I)
                    End If
                End If
            Next

            ' If no hierarchy contributed a set, the command ends without a message.
            If myArray.Count = 0 Then Return

            strTupleSet = ""

            ' UseGenerateFunction selects Generate nesting. Otherwise CrossJoin nesting is built,
            ' and GetFunctionMdx may rewrite it further down.
            If Me.UseGenerateFunction = True Then
                'Use Generate
                With myArray
                    Select Case .Count
                        Case 1
                            strTupleSet += "{|" & myArray.Item(0) & "}|"
                        ' Two sets are combined directly: Generate|(|{|A}|,|{|B}|)|.
                        Case 2
                            strTupleSet += "Generate|"
                            strTupleSet += "(|"
                            strTupleSet += "{|" & myArray.Item(0) & "}|"
                            strTupleSet += ",|"
                            strTupleSet += "{|" & myArray.Item(1) & "}|"
                            strTupleSet += ")|"
                        ' Three or more sets nest to the left: the inner call combines items 0 and
                        ' 1, and each further item wraps it in one more Generate. With A, B, C, D
                        ' the result is Generate(Generate(Generate({A},{B}),{C}),{D}), with |
                        ' between tokens.
                        Case Is > 2
                            mdxStr001 = ""

                            mdxStr001 += "Generate|"
                            mdxStr001 += "(|"
                            mdxStr001 += "{|" & myArray.Item(0) & "}|"
                            mdxStr001 += ",|"
                            mdxStr001 += "{|" & myArray.Item(1) & "}|"
                            mdxStr001 += ")|"

                            If myArray.Count - 3 >= 0 Then
                                ' Opens one Generate( for each item from index 2 on, matching the
                                ' closing ) that the second loop appends for each of those items.
                                For J As Integer = 2 To myArray.Count - 1
                                    strTupleSet += "Generate|"
                                    strTupleSet += "(|"
                                Next
                                ' The innermost pair goes after all the opening calls.
                                strTupleSet += mdxStr001
                                For J As Integer = 2 To myArray.Count - 1
                                    strTupleSet += ",|"
                                    strTupleSet += "{|" & myArray.Item(J) & "}|"
                                    strTupleSet += ")|"
                                Next
                            End If
                    End Select
                End With
            Else
                'Use Cross Join

                'Using Crossjoin
                With myArray
                    ' Same shape as the Generate branch but with CrossJoin, e.g. A, B, C gives
                    ' CrossJoin(CrossJoin({A},{B}),{C}).
                    Select Case .Count
                        Case 1
                            strTupleSet += "{|" & myArray.Item(0) & "}|"
                        Case 2
                            strTupleSet += "CrossJoin|"
                            strTupleSet += "(|"
                            strTupleSet += "{|" & myArray.Item(0) & "}|"
                            strTupleSet += ",|"
                            strTupleSet += "{|" & myArray.Item(1) & "}|"
                            strTupleSet += ")|"
                        Case Is > 2
                            mdxStr001 = ""

                            mdxStr001 += "CrossJoin|"
                            mdxStr001 += "(|"
                            mdxStr001 += "{|" & myArray.Item(0) & "}|"
                            mdxStr001 += ",|"
                            mdxStr001 += "{|" & myArray.Item(1) & "}|"
                            mdxStr001 += ")|"

                            If myArray.Count - 3 >= 0 Then
                                For J As Integer = 2 To myArray.Count - 1
                                    strTupleSet += "CrossJoin|"
                                    strTupleSet += "(|"
                                Next
                                strTupleSet += mdxStr001
                                For J As Integer = 2 To myArray.Count - 1
                                    strTupleSet += ",|"
                                    strTupleSet += "{|" & myArray.Item(J) & "}|"
                                    strTupleSet += ")|"
                                Next
                            End If
                    End Select
                End With

            End If

            If strTupleSet = "" Then Return

            ' Only the CrossJoin text goes through GetFunctionMdx; an empty return keeps the
            ' CrossJoin text unchanged.
            If Me.UseGenerateFunction = False Then
                Dim strReturn As String = ""
                strReturn = Me.GetFunctionMdx(MySource, strTupleSet)
                If strReturn <> "" Then strTupleSet = strReturn
            End If

            ' Same cleanup sequence as in the tuple commands, so a fragment that already brings
            ' its own braces ends up inside one pair.
            strTupleSet = Replace(strTupleSet, vbNewLine, "|")
            strTupleSet = Replace(strTupleSet, "||", "|")
            strTupleSet = Replace(strTupleSet, "{|{", "{")
            strTupleSet = Replace(strTupleSet, "}|}", "}")
            strTupleSet = Replace(strTupleSet, "{{", "{")
            strTupleSet = Replace(strTupleSet, "}}", "}")
            strTupleSet = Replace(strTupleSet, "||", "|")

            strTupleSet = CommonRoutines.OptimizeMdxCommand(strTupleSet)
            If strTupleSet = "" Then Return

            Dim frmNamedSetGroup As DialogSelectNamedSetGroup
            Dim myResultNamedSetGroup As NamedSetGroup = Nothing
            Try
                Dim myCubeName As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = MySource.QueryDesigner.Cube
                frmNamedSetGroup = New DialogSelectNamedSetGroup(myCubeName)
                frmNamedSetGroup.ImageList16 = Me.ImageList16
                frmNamedSetGroup.ImageList16Olap = Me.ImageList16Olap
                frmNamedSetGroup.InitailiseControlState()
                frmNamedSetGroup.SetButtonIcons()

                If Me.CPParentForm IsNot Nothing Then
                    frmNamedSetGroup.ShowDialog(Me.CPParentForm)
                    frmNamedSetGroup.SendToBack()
                    Me.CPParentForm.BringToFront()
                Else
                    frmNamedSetGroup.ShowDialog(Me)
                    frmNamedSetGroup.SendToBack()
                    Me.BringToFront()
                End If

                ' Only an OK confirmation yields a group. An exception in this block is swallowed
                ' and leaves the group Nothing, which ends the command at the next check.
                If frmNamedSetGroup IsNot Nothing AndAlso frmNamedSetGroup.DialogOk = True Then
                    myResultNamedSetGroup = frmNamedSetGroup.NamedSetGroup
                End If

                frmNamedSetGroup.Close()
                frmNamedSetGroup.Dispose()
                frmNamedSetGroup = Nothing
            Catch ex As Exception

            End Try
            ' Cancelling or failing group selection ends the command before the editor opens.
            If myResultNamedSetGroup Is Nothing Then Return

            Dim frmTuple As DialogNamedSetEditor = Nothing
            Dim myResultTuple As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet = Nothing
            Try
                ' Unlike the tuple command, the set text goes through FormatMdxSyntax before the
                ' editor receives it. This happens inside the Try, so a formatting failure is
                ' shown in a message box.
                strTupleSet = CommonRoutines.FormatMdxSyntax(strTupleSet)

                ' The editor arguments mirror CreateTupleSetCommand: the chosen group, a default
                ' name from ItemName plus .NamedSet, the comma list of contributing hierarchy
                ' names and the set text.
                frmTuple = New DialogNamedSetEditor(myResultNamedSetGroup, MySource.QueryDesigner.ItemName & ".NamedSet", strTupleDim, strTupleSet)
                frmTuple.ImageList16 = Me.ImageList16
                frmTuple.ImageList16Olap = Me.ImageList16Olap
                frmTuple.InitialiseControlState()

                'Ensure call is designated as a designer call
                frmTuple.IsItDesignerCall = True
                'CALL SOURCE MUST BE DESIGNER CALL

                If Me.CPParentForm IsNot Nothing Then
                    frmTuple.ShowDialog(Me.CPParentForm)
                    frmTuple.SendToBack()
                    Me.CPParentForm.BringToFront()
                Else
                    frmTuple.ShowDialog(Me)
                    frmTuple.SendToBack()
                    Me.BringToFront()
                End If

                If frmTuple IsNot Nothing AndAlso frmTuple.DialogOk = True Then
                    myResultTuple = frmTuple.NamedSet
                End If

                frmTuple.Close()
                frmTuple.Dispose()
                frmTuple = Nothing
            Catch ex As Exception
                ' The editor is disposed only if it was created before the failure; the error is
                ' then reported.
                If frmTuple IsNot Nothing Then frmTuple.Dispose()
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        Catch ex As Exception
            ' Failures while building the set text are shown in a message box; nothing is returned
            ' to the caller.
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

End Class
End Namespace
