' Handles a click on a level item of the add-dimension menu by working out the MDX set for a new
' hierarchy, having the query result build a new MDX command from it, and executing that command.
' The MDX comes either from the user picking members of the clicked level in one or two dialogs,
' or from a pasted hierarchy and MDX in clipboard-paste mode. The target axis comes from the
' object stored in menuAddDimension.Tag, which must be set before the menu item fires, and measure
' levels are handed off to OnMeasureLevelClicked. A history entry is written to
' mvarQueryInternalBase along the way. When sum/average table operations are active, the new
' command is rebased on the stored TableOperationsBaseMDX value and the extra rows and columns are
' recomputed.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Linear
Imports GarroTix.Collections.MSOlap80.AdomdInterop.Server
Imports System.Drawing.Printing
Imports GarroTix.Collections.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Forms.FormBase
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

    ''' <summary>
    ''' The sender must be exactly a ToolStripMenuItem, since a derived type fails the GetType
    ''' check, and its Tag must be non-null even in paste mode; outside paste mode that Tag must be
    ''' exactly a Level. Every early exit leaves the current query unchanged, though
    ''' mvarQueryInternalBase may already have been replaced.
    ''' </summary>
    Private Sub OnLevelClicked(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        Dim MySelectedLevel As Level
        Dim AddHierarchy As Heirarchy
        Dim AddDimMDX As String = ""
        Dim NewMdx As String = ""
        Dim FoundDim As Heirarchy
        Dim MyAxisIndex As TableAxisIndexEnum
        Dim DoMeasures As Boolean = False
        Dim TmpCmdd As String = ""

        ' menuAddDimension.Tag holds the target (a parser member, an ADOMD member, the cube or a
        ' query measure) and decides the axis further down, so nothing can be done without it.
        If menuAddDimension.Tag Is Nothing Then Exit Sub
        If MySender Is Nothing Then Exit Sub
        If Not MySender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub

        If DirectCast(MySender, ToolStripMenuItem).Tag Is Nothing Then Exit Sub
        If Not DoPasteFromClipboard Then
            If Not DirectCast(MySender, ToolStripMenuItem).Tag.GetType Is GetType(Level) Then
                Exit Sub
            End If
        Else
            ' With no clicked level, the history entry is labelled with the localized
            ' paste-from-clipboard text; the later rebuild of the entry is skipped because
            ' MySelectedLevel stays Nothing.
            mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.AddDimension)
            mvarQueryInternalBase.ShortName = My.Resources.CubePlayerLocalization.Z0067_PASTE_FROM_EXTERNAL_CLIPBOARD
            mvarQueryInternalBase.ItemUniqueName = My.Resources.CubePlayerLocalization.Z0067_PASTE_FROM_EXTERNAL_CLIPBOARD
            mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0029_ADD_DIMENSION & "(" & My.Resources.CubePlayerLocalization.Z0067_PASTE_FROM_EXTERNAL_CLIPBOARD & ")"

        End If


        If Not DoPasteFromClipboard Then
            MySelectedLevel = CType(DirectCast(MySender, ToolStripMenuItem).Tag, Level)

            ' Provisional entry named after the level; it is replaced further down once the MDX
            ' has been built.
            mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.AddDimension)
            mvarQueryInternalBase.ShortName = MySelectedLevel.Caption
            mvarQueryInternalBase.ItemUniqueName = MySelectedLevel.UniqueName
            mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0029_ADD_DIMENSION & "(" & MySelectedLevel.Caption & ")"

            ' Measure levels take a separate path where only the axis is worked out: a parser
            ' member gives its own axis, an ADOMD member goes through GetTableAxisIndex, the cube
            ' means rows and a query measure means columns. Any other Tag type leaves MyAxisIndex
            ' at its default value.
            If MySelectedLevel.IsMeasureLevel Then
                Select Case True
                    Case menuAddDimension.Tag.GetType Is GetType(QueryTableParserMember)
                        MyAxisIndex = CType(menuAddDimension.Tag, QueryTableParserMember).TableAxisIndex
                    Case menuAddDimension.Tag.GetType Is GetType(Cube)
                        MyAxisIndex = TableAxisIndexEnum.TARGET_ROWS_INDEX
                    Case menuAddDimension.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        MyAxisIndex = Me.GetTableAxisIndex(CType(menuAddDimension.Tag, Microsoft.AnalysisServices.AdomdClient.Member))
                    Case menuAddDimension.Tag.GetType Is GetType(QueryMeasure)
                        MyAxisIndex = TableAxisIndexEnum.TARGET_COLUMNS_INDEX
                End Select

                ' DoMeasures is still False here, so the measure handler never gets the non-empty
                ' choice that is asked later for the cube target.
                OnMeasureLevelClicked(MySelectedLevel, MyAxisIndex, DoMeasures)

                Exit Sub
            End If

            ' The loop repeats only when the organize dialog below is cancelled, which reopens the
            ' member-selection dialog; every other outcome leaves through Exit Do.
            Do
                Dim MyMembers As Members = Nothing
                Dim blnSelected As Boolean = False

                ' The dialog is seeded with the search settings kept from the previous run, so the
                ' user's last filter reappears.
                Dim frmt As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembersWarning(MySelectedLevel, "TableSource")

                frmt.LastStartsWith = Me.LastStartsWith
                frmt.LastContains = Me.LastContains
                frmt.LastEndsWith = Me.LastEndsWith
                frmt.LastRestriction = Me.LastSearchText
                frmt.LastRadioButton = Me.LastRadioButton
                frmt.LastReturnedMembersNumber = LastReturnedMemberNumber
                frmt.LastChkMatchCase = LastChkMatchCase
                frmt.ImageList16 = ImageList16
                frmt.ImageList16Olap = ImageList16Olap
                frmt.AllMembers = True
                frmt.SelectedLanguage = Me.SelectedLanguage
                frmt.ResetLocalization()
                frmt.InitializeDialog()
                frmt.SetButtonIcons()
                frmt.ShowDialog(Me)
                ' After the modal dialog closes, the hosting form is brought forward again; any
                ' exception from BringToFront is swallowed.
                frmt.SendToBack()
                If Not Me.ParentForm Is Nothing Then
                    Try
                        Me.ParentForm.BringToFront()
                    Catch ex As Exception

                    End Try
                End If

                ' The search settings are copied back whether or not OK was pressed, so a
                ' cancelled search is still remembered next time.
                LastStartsWith = frmt.LastStartsWith
                LastContains = frmt.LastContains
                LastEndsWith = frmt.LastEndsWith

                If frmt.DialogOk Then

                    MDXSearchCommandCPTS = frmt.MdxSearch

                    blnSelected = True

                    ' All-members gives the level's unique name plus .AllMembers, e.g.
                    ' [Date].[Calendar].[Year] becomes [Date].[Calendar].[Year].AllMembers. For a
                    ' restriction or complex search, zero or one member takes the dialog's
                    ' MdxCommand directly. More than one member leaves AddDimMDX empty so the
                    ' members go to the organize dialog below. A Nothing result also leaves it
                    ' empty and ends the handler at the empty check.
                    Select Case True
                        Case frmt.IsAllSelected
                            AddDimMDX = MySelectedLevel.UniqueName & ".AllMembers"
                        Case frmt.IsRestrictionSelected
                            MyMembers = frmt.Members
                            If MyMembers Is Nothing OrElse MyMembers.Count() > 1 Then Exit Select
                            AddDimMDX = frmt.MdxCommand
                        Case frmt.IsComplexSelected
                            MyMembers = frmt.Members
                            If MyMembers Is Nothing OrElse MyMembers.Count() > 1 Then Exit Select
                            AddDimMDX = frmt.MdxCommand
                    End Select

                End If

                LastSearchText = frmt.LastRestriction
                LastRadioButton = frmt.LastRadioButton
                LastReturnedMemberNumber = frmt.LastReturnedMembersNumber
                LastChkMatchCase = frmt.LastChkMatchCase

                frmt.Close()
                frmt.Dispose()
                frmt = Nothing

                ' Reached when the user confirmed but no MDX came out yet. OK in the organize
                ' dialog takes its MDXSearchCommand when UseMDX is set, else its MdxCommand.
                ' Cancel sets MustContinue, so the search dialog opens again.
                If blnSelected AndAlso AddDimMDX = "" Then

                    If Not MyMembers Is Nothing AndAlso MyMembers.Count() > -1 Then
                        Dim dlg As New DialogOrganizeSearchMembers(MySelectedLevel.Heirarchy, MyMembers, False)
                        dlg.ImageList16 = ImageList16
                        dlg.ImageList16Olap = ImageList16Olap
                        dlg.SetButtonIcons()

                        ' The last search MDX from the first dialog is handed over, with Nothing
                        ' turned into an empty string.
                        If String.IsNullOrEmpty(MDXSearchCommandCPTS) Then
                            dlg.MDXSearchCommand = ""
                        Else
                            dlg.MDXSearchCommand = MDXSearchCommandCPTS
                        End If
                        dlg.EnableUseMDXCheckBox = False
                        dlg.ShouldIuseMDX = False
                        dlg.CheckMDXCheckBox = False

                        dlg.ShowDialog(Me)
                        dlg.SendToBack()

                        If Not Me.ParentForm Is Nothing Then


                            Try
                                Me.ParentForm.BringToFront()
                            Catch ex As Exception

                            End Try

                        End If

                        Dim MustContinue As Boolean = False
                        If dlg.DialogOk Then
                            If dlg.UseMDX Then AddDimMDX = dlg.MDXSearchCommand Else AddDimMDX = dlg.MdxCommand
                        Else
                            MustContinue = True
                        End If

                        dlg.Close()
                        dlg.Dispose()
                        dlg = Nothing
                        If MustContinue Then Continue Do
                    End If
                End If

                ' If the first dialog was cancelled, blnSelected stays False and AddDimMDX stays
                ' empty, so the handler ends at the empty check below.
                Exit Do
            Loop

        End If


        ' FoundDim is the hierarchy already on the target axis that decides where the new one
        ' goes. It defaults to the pasted hierarchy and is taken from the Tag when not pasting;
        ' the axis is chosen again here for the non-measure path.
        FoundDim = PasteExternalHierarchy
        Select Case True
            Case menuAddDimension.Tag.GetType Is GetType(QueryTableParserMember)
                MyAxisIndex = CType(menuAddDimension.Tag, QueryTableParserMember).TableAxisIndex
                If Not DoPasteFromClipboard Then _
                    FoundDim = CType(menuAddDimension.Tag, QueryTableParserMember).Level.Heirarchy


            Case menuAddDimension.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                MyAxisIndex = Me.GetTableAxisIndex(CType(menuAddDimension.Tag, Microsoft.AnalysisServices.AdomdClient.Member))
                If Not DoPasteFromClipboard Then _
                   FoundDim = mvarCurrentCube.HeirarchyFromUniqueName(mvarCurrentCube.GetParentHeirarchyUniqueName(CType(menuAddDimension.Tag, Microsoft.AnalysisServices.AdomdClient.Member)))


            Case menuAddDimension.Tag.GetType Is GetType(Cube)
                MyAxisIndex = TableAxisIndexEnum.TARGET_ROWS_INDEX
                ' Only for the cube target is the user asked whether to apply non-empty on rows,
                ' and Yes sets DoMeasures for GetAddDimensionMdx. In paste mode AddDimMDX is still
                ' empty at this point, so PasteExternalMDX is what gets checked.
                If (AddDimMDX <> "" OrElse (DoPasteFromClipboard AndAlso PasteExternalMDX <> "")) AndAlso MessageBox.Show(My.Resources.CubePlayerLocalization.Z00003_APPLY_NONEMPTY_IN_ROWS, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then DoMeasures = True

            Case menuAddDimension.Tag.GetType Is GetType(QueryMeasure)
                MyAxisIndex = TableAxisIndexEnum.TARGET_COLUMNS_INDEX
        End Select

        ' Paste mode overrides any MDX and hierarchy from the dialogs with the pasted values.
        If DoPasteFromClipboard Then
            AddDimMDX = PasteExternalMDX
            AddHierarchy = PasteExternalHierarchy
        Else
            AddHierarchy = MySelectedLevel.Heirarchy
        End If


        ' Empty MDX means the user cancelled or nothing usable was pasted, so the query stays as
        ' it is.
        If AddDimMDX = "" Then
            Exit Sub
        End If

        Dim MySourceQueryResult As QueryTableResult

        ' With table operations present and a base MDX stored, the dimension is added to a result
        ' rebuilt from that stored base rather than to the displayed one. The rebuilt result keeps
        ' the same axis hierarchies, display mode and operations list. Measures whose caption
        ' contains SUMA_STRING or AVG_STRING are not copied, and an exception while copying stops
        ' the loop silently, leaving a partial measure list.
        If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not [String].IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then

            Dim MyNewMdx As String = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
            MySourceQueryResult = New QueryTableResult(QueryTableResult.SelectedCube, MyNewMdx, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
            MySourceQueryResult.DisplayMode = QueryTableResult.DisplayMode
            MySourceQueryResult.TableOperationsList = QueryTableResult.TableOperationsList
            Try

                For Each MyQueryMeasure As QueryMeasure In Me.QueryTableResult.QueryMeasures
                    If Not (MyQueryMeasure.MeasureCaption.Contains(SUMA_STRING) OrElse MyQueryMeasure.MeasureCaption.Contains(AVG_STRING)) Then MySourceQueryResult.QueryMeasures.Add(MyQueryMeasure)
                Next
            Catch ex As Exception

            End Try

        Else
            MySourceQueryResult = QueryTableResult
        End If

        If AddDimMDX <> "" Then

            ' Element is the insert position passed to GetAddDimensionMdx and starts at 1. With
            ' more than one hierarchy on the target axis, it becomes 0 only when FoundDim is the
            ' first of them. With exactly one, the user picks between two options: the first gives
            ' 0, and closing without OK abandons the whole add. The cube target and a missing
            ' FoundDim keep 1.
            Dim Element As Integer = 1
            If menuAddDimension.Tag.GetType IsNot GetType(Cube) AndAlso Not FoundDim Is Nothing Then

                Select Case MyAxisIndex
                    Case TableAxisIndexEnum.TARGET_ROWS_INDEX
                        If MySourceQueryResult.CPRowQueryHierarchies.Count > 1 Then
                            If MySourceQueryResult.CPRowQueryHierarchies(0).UniqueName.Equals(FoundDim.UniqueName) Then Element = 0
                        ElseIf MySourceQueryResult.CPRowQueryHierarchies.Count = 1 Then
                            Using frm As New FrmSelectOption("CubePlayer", "R", My.Resources.AddToRowsLeft, My.Resources.AddRowsRight)
                                If frm.ShowDialog <> Windows.Forms.DialogResult.OK Then
                                    Exit Sub
                                End If
                                If frm.FirstSelected Then Element = 0
                            End Using
                        End If

                    Case TableAxisIndexEnum.TARGET_COLUMNS_INDEX

                        If MySourceQueryResult.CPColumnQueryHierarchies.Count > 1 Then
                            If MySourceQueryResult.CPColumnQueryHierarchies(0).UniqueName.Equals(FoundDim.UniqueName) Then Element = 0
                        ElseIf MySourceQueryResult.CPColumnQueryHierarchies.Count = 1 Then
                            Using frm As New FrmSelectOption("CubePlayer", "C", My.Resources.AddToColumnsTop, My.Resources.AddToColumnsBottom)
                                If frm.ShowDialog <> Windows.Forms.DialogResult.OK Then
                                    Exit Sub
                                End If
                                If frm.FirstSelected Then Element = 0
                            End Using

                        End If
                End Select


            End If


            ' The query result builds the full command from the hierarchy, its member set, the
            ' axis, the non-empty choice and the position; the command is then passed through
            ' OptimizeMdxCommand.
            NewMdx = MySourceQueryResult.GetAddDimensionMdx(AddHierarchy, AddDimMDX, PasteExternalWithMDX, MyAxisIndex, DoMeasures, Element)
            NewMdx = CommonRoutines.OptimizeMdxCommand(NewMdx)
        End If


        ' A new history entry replaces the one made earlier. Its names come from the level's
        ' dimension, plus the hierarchy when that differs from the dimension. In paste mode the
        ' earlier entry is kept.

        If Not MySelectedLevel Is Nothing Then
            mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.AddDimension)
            ' E.g. a level whose hierarchy Calendar differs from its dimension Date gets the
            ' ShortName Date.Calendar; when both unique names match, only Date is used.
            If Not MySelectedLevel.DimensionUniqueName = MySelectedLevel.HierarchyUniqueName Then

                mvarQueryInternalBase.ShortName = MySelectedLevel.Dimension.Name & "." & MySelectedLevel.Heirarchy.Name
                mvarQueryInternalBase.ItemUniqueName = MySelectedLevel.Dimension.UniqueName & "." & MySelectedLevel.Heirarchy.UniqueName
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0029_ADD_DIMENSION & "(" & MySelectedLevel.Caption & " from " & mvarQueryInternalBase.ShortName & " )"
            Else
                mvarQueryInternalBase.ShortName = MySelectedLevel.Dimension.Name
                mvarQueryInternalBase.ItemUniqueName = MySelectedLevel.Dimension.UniqueName
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0029_ADD_DIMENSION & "(" & MySelectedLevel.Caption & " from " & mvarQueryInternalBase.ShortName & " )"
            End If
        End If

        ' With TestingMod_SumAndAverage on and operations active, the new MDX becomes the stored
        ' base, and the sum and average rows and columns are rebuilt on top of it. In paste mode
        ' the pasted hierarchy is used in place of the clicked level's hierarchy.
        If Me.TestingMod_SumAndAverage Then
            If QueryTableResult.TableOperationsList.Count > 0 Then


                ' The stored base is overwritten before it is read back, so the rebuilt result and
                ' TableOperationsBaseMDX both start from the command just generated.
                Me.IQueryTableStyle.SetValue("TableOperationsBaseMDX", CObj(NewMdx))
                Dim MyNewMdx As String = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                MySourceQueryResult = New QueryTableResult(QueryTableResult.SelectedCube, MyNewMdx, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                MySourceQueryResult.DisplayMode = QueryTableResult.DisplayMode
                MySourceQueryResult.TableOperationsList = QueryTableResult.TableOperationsList
                Try

                    For Each MyQueryMeasure As QueryMeasure In Me.QueryTableResult.QueryMeasures
                        If Not (MyQueryMeasure.MeasureCaption.Contains(SUMA_STRING) OrElse MyQueryMeasure.MeasureCaption.Contains(AVG_STRING)) Then MySourceQueryResult.QueryMeasures.Add(MyQueryMeasure)
                    Next
                Catch ex As Exception

                End Try

                ' The added hierarchy is appended to the rebuilt result's axis list before the
                ' extra rows and columns are calculated. With neither a level nor a pasted
                ' hierarchy, the handler ends without executing anything.
                Dim ClickedHierarchy As Heirarchy
                If Not MySelectedLevel Is Nothing Then
                    ClickedHierarchy = MySelectedLevel.Heirarchy
                ElseIf Not AddHierarchy Is Nothing Then
                    ClickedHierarchy = AddHierarchy
                Else
                    Exit Sub
                End If


                Select Case MyAxisIndex
                    Case TableAxisIndexEnum.TARGET_COLUMNS_INDEX
                        MySourceQueryResult.CPColumnQueryHierarchies.Add(ClickedHierarchy)
                    Case TableAxisIndexEnum.TARGET_ROWS_INDEX
                        MySourceQueryResult.CPRowQueryHierarchies.Add(ClickedHierarchy)
                End Select

                Me.TableOperationsBaseMDX = MyNewMdx
                ' The calculation returns the final command, which replaces NewMdx.
                NewMdx = Me.AdditionalRowsAndColumnsCalculation(MySender, e, MySourceQueryResult, MyNewMdx)

            End If
        End If

        ' Nothing runs if the command ended up empty.
        If NewMdx <> "" Then LetsExecute(NewMdx)


    End Sub

End Class
End Namespace
