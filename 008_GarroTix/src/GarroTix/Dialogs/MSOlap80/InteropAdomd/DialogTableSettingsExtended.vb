' Copies the table-settings dialog's controls into the varTableStyle settings store and lets the
' user edit its row and column color rules. btnOk_Click calls every Set* method in a fixed order,
' and each one reads checkboxes, text or grids and writes named keys with varTableStyle.SetValue.
' Cancel closes without writing anything. The two color buttons open
' DialogOrganizeAllDimensionMembersColors over varTableResult and reload dtRowColors or
' dtColumnColors from its result. The move and delete buttons edit dtRowColors through the
' gridColors selection, where grid row 0 is the header and the last grid row holds no rule.
#Region " Imports "

Imports System.Data
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.QueryTypeEnum
Imports GarroTix.Connectors.MSOlap80.Constants.CommandParameterNames
Imports GarroTix.Connectors.MSOlap80.Constants.ColumnsNames
Imports GarroTix.Connectors.MSOlap80.Constants.ChartConstants
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd.Constants

Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Preview
Imports C1.Win.C1Input
Imports C1.Win.C1Ribbon
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.Adomd80Server
Imports GarroTixGlobalResourceManager80.LocalizationManager
Imports GarroTix.Connectors.MSOlap80.Utils
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
#End Region

' The class joins its other pieces in the project's root namespace (README: DialogTableSettingsExtended).

    Partial Public Class DialogTableSettingsExtended

        Inherits C1.Win.C1Ribbon.C1RibbonForm


        ''' <summary>
        ''' Joins the column color rules from GridColorsColumns into one string under the key
        ''' ColumnColors. Each rule's eight fields are separated by "||" and rules are joined by
        ''' "||||". For example, hierarchy H, member M, caption C, white fore, blue back, font F,
        ''' condition "1 - none" and text S give "H||M||C||-1||-16776961||F||1 - none||S".
        ''' </summary>
        Private Sub SetColumnColors()

            Dim sCols$ = ""
            Dim sHuname$ = ""

            Dim colorFONT As Color
            Dim colorBACK As Color


            colorBACK = Color.Blue
            colorFONT = Color.White
            Dim BCcolor$ = "BC:" + colorBACK.ToArgb.ToString
            Dim FCColor$ = "FC:" + colorFONT.ToArgb.ToString

            Dim ind As Integer = 0
            Dim columnColors$ = ""

            Try

                ' The loop skips the header row (index 0) and the last grid row, which holds no
                ' rule.
                For Each row As Row In GridColorsColumns.Rows

                    If row.Index <= 0 OrElse row.Index >= GridColorsColumns.Rows.Count - 1 Then Continue For

                    ' Condition values begin with their option number, as in the "5 - levelUN"
                    ' entry of the condition lists built below. For option 5 the eighth field is a
                    ' level unique name rather than the typed condition text.
                    If Not GridColorsColumns.GetData(row.Index, "conditions") Is Nothing AndAlso _
                       GridColorsColumns.GetData(row.Index, "conditions").ToString.StartsWith("5") Then

                        ' Looks up the rule's member in the selected cube of the active table
                        ' source's query result and takes that member's level unique name. If
                        ' either DirectCast fails, the exception goes to the Catch below.
                        Dim clevelUniqueName$ = DirectCast(DirectCast(ActiveCPSource, CubePlayerTableSource).QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).SelectedCube.MemberFromUniqueName(GridColorsColumns.GetData(row.Index, "member").ToString).LevelUniqueName

                        columnColors = columnColors & String.Format("{0}||{1}||{2}||{3}||{4}||{5}||{6}||{7}||||", _
                                        GridColorsColumns.GetData(row.Index, "hierarchy"), _
                                        GridColorsColumns.GetData(row.Index, "member"), _
                                        GridColorsColumns.GetData(row.Index, "mcaption"), _
                                        CType(GridColorsColumns.GetData(row.Index, "fore"), Color).ToArgb.ToString, _
                                        CType(GridColorsColumns.GetData(row.Index, "back"), Color).ToArgb.ToString, _
                                        GridColorsColumns.GetData(row.Index, "font"), _
                                        GridColorsColumns.GetData(row.Index, "conditions"), _
                                        clevelUniqueName)
                    Else

                        ' For every other condition, the eighth field is the user's condition text
                        ' from the conditions_string column.
                        columnColors = columnColors & String.Format("{0}||{1}||{2}||{3}||{4}||{5}||{6}||{7}||||", _
                                        GridColorsColumns.GetData(row.Index, "hierarchy"), _
                                        GridColorsColumns.GetData(row.Index, "member"), _
                                        GridColorsColumns.GetData(row.Index, "mcaption"), _
                                        CType(CType(GridColorsColumns.GetData(row.Index, "fore"), Color), Color).ToArgb.ToString, _
                                        CType(CType(GridColorsColumns.GetData(row.Index, "back"), Color), Color).ToArgb.ToString, _
                                        GridColorsColumns.GetData(row.Index, "font"), _
                                        GridColorsColumns.GetData(row.Index, "conditions"), _
                                        GridColorsColumns.GetData(row.Index, "conditions_string"))

                    End If
                Next

                ' An empty string means no rule row was found, so DoIHaveColumnColors is False.
                ' Otherwise the last four characters are cut off, which removes the "||||" after
                ' the final rule.
                If String.IsNullOrEmpty(columnColors) Then

                    columnColors = ""
                    varTableStyle.SetValue("DoIHaveColumnColors", False)
                Else
                    columnColors = columnColors.Substring(0, columnColors.Length - 4)
                    varTableStyle.SetValue("DoIHaveColumnColors", True)
                End If

                ' These keys are written only after the loop finishes. If any row throws, none of
                ' the three keys is changed.
                varTableStyle.SetValue("ColumnColors", columnColors)
                varTableStyle.SetValue("HunameColumnColors", sHuname)

            Catch ex As Exception

                ' The message box shows the method name as its text, not the exception message.
                MessageBox.Show("SetColumnColors", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try

        End Sub

        ''' <summary>
        ''' Records the user's toolbar permissions. It writes one boolean key per action checkbox,
        ''' plus a summary flag and the sPswd field.
        ''' </summary>
        Private Sub SetRestrictions()


            Dim toolBarConfigurableString As String

            toolBarConfigurableString = ""


            ' sDoWeHaveRestrictions becomes "1" as soon as any single action is unchecked. It is
            ' "0" only when all eighteen checkboxes are checked.
            If ChkbAddDimension.Checked = False Or ChkbRemoveDimension.Checked = False Or _
             ChkbRemove.Checked = False Or ChkbIsolate.Checked = False Or _
             ChkbDrillDown.Checked = False Or ChkbDrillUp.Checked = False Or _
             ChkbPushToFilter.Checked = False Or ChkbMoveToAxis.Checked = False Or _
             ChkbFilter.Checked = False Or ChkbPushAndReplace.Checked = False Or _
             ChkbAddFunction.Checked = False Or ChkbShowMe.Checked = False Or _
             ChkbHowMany.Checked = False Or ChkbReplaceDimension.Checked = False Or _
             ChkbDrillThrough.Checked = False Or ChkbOrganizeMembers.Checked = False Or _
             ChkbAddRemoveMembers.Checked = False Or ChkbCreateMeasure.Checked = False Then

                sDoWeHaveRestrictions = "1"

            Else
                sDoWeHaveRestrictions = "0"

            End If

            varTableStyle.SetValue("sDoWeHaveRestrictions", sDoWeHaveRestrictions)
            varTableStyle.SetValue("sPswd", sPswd)
            varTableStyle.SetValue("bAddDimension", ChkbAddDimension.Checked)
            varTableStyle.SetValue("bRemoveDimension", ChkbRemoveDimension.Checked)
            varTableStyle.SetValue("bRemove", ChkbRemove.Checked)
            varTableStyle.SetValue("bIsolate", ChkbIsolate.Checked)
            varTableStyle.SetValue("bDrillDown", ChkbDrillDown.Checked)
            varTableStyle.SetValue("bDrillUp", ChkbDrillUp.Checked)
            varTableStyle.SetValue("bPushToFilter", ChkbPushToFilter.Checked)
            varTableStyle.SetValue("bMoveToAxis", ChkbMoveToAxis.Checked)
            varTableStyle.SetValue("bPushAndReplace", ChkbPushAndReplace.Checked)
            varTableStyle.SetValue("bReplaceDimension", ChkbReplaceDimension.Checked)
            varTableStyle.SetValue("bFilter", ChkbFilter.Checked)
            varTableStyle.SetValue("bDrillThrough", ChkbDrillThrough.Checked)
            varTableStyle.SetValue("bOrganizeMembers", ChkbOrganizeMembers.Checked)
            varTableStyle.SetValue("bCreateMeasure", ChkbCreateMeasure.Checked)
            varTableStyle.SetValue("bAddRemoveMembers", ChkbAddRemoveMembers.Checked)
            varTableStyle.SetValue("bAddFunction", ChkbAddFunction.Checked)
            varTableStyle.SetValue("bShowMe", ChkbShowMe.Checked)
            varTableStyle.SetValue("bHowMany", ChkbHowMany.Checked)
            ' Sets bRestrictionsFirstPass to False on the table source, so the source no longer
            ' sees its restrictions as being on their first pass.
            DirectCast(ActiveCPSource, CubePlayerTableSource).bRestrictionsFirstPass = False

        End Sub


        ''' <summary>
        ''' Passes on the tooltip hierarchy string and the MPselected value held in form fields.
        ''' Nothing here reads a control.
        ''' </summary>
        Private Sub SetToolTips()

            varTableStyle.SetValue("ToolTipHierarchiesString", sToolTipHierarchiesString)
            varTableStyle.SetValue("MPselected", sMPselected)

        End Sub

        ''' <summary>
        ''' Stores the subtotal choices as the strings "TRUE"/"FALSE" and "TOP"/"BOTTOM", not as
        ''' booleans. The same values are also kept in the form fields.
        ''' </summary>
        Private Sub SetSubTotals()

            If ChkOverrideCPSubTotals.Checked = True Then
                sSubTotalsSelected = "TRUE"
            Else
                sSubTotalsSelected = "FALSE"
            End If

            If ChkSubTotalsAtTheTop.Checked = True Then
                sSubTotalsAtTheTopString = "TOP"
            Else
                sSubTotalsAtTheTopString = "BOTTOM"
            End If

            varTableStyle.SetValue("SubTotalsAtTheTopString", sSubTotalsAtTheTopString)
            varTableStyle.SetValue("SubTotalsSelected", sSubTotalsSelected)


        End Sub

        Private Sub SetDM_PlaceHolders()

            varTableStyle.SetValue("bUseDM_PlaceHolders", ChkUseDMPlaceHolders.Checked)

        End Sub


        ''' <summary>
        ''' Writes the blank-row and blank-column switches, the hierarchy-caption switches and the
        ''' replacement text for blanks. The text is stored as typed, even when it is empty.
        ''' </summary>
        Private Sub SetBlanks()
            varTableStyle.SetValue("bIsBlanksRows", CheckBoxDoubleBlanksRows.Checked)
            varTableStyle.SetValue("bIsBlanksColumns", CheckBoxDoubleBlanksColumns.Checked)
            varTableStyle.SetValue("bIsShortHierarchyName", CheckBoxUseHierarchyCaption.Checked)
            varTableStyle.SetValue("bOverrideHierarchyName", ChkOverrideCPHierarchyName.Checked)

            varTableStyle.SetValue("bOverrideBlanks", ChkOverrideCPBlanks.Checked)

            varTableStyle.SetValue("sNewStringBlanks", BlanksString.Text)


        End Sub


        ''' <summary>
        ''' bDoWeHaveFrozenRows always mirrors the checkbox. Only the value stored in
        ''' iFrozenRowNumber depends on it.
        ''' </summary>
        Private Sub SetFrozenRows()

            varTableStyle.SetValue("bDoWeHaveFrozenRows", ChkFrozenRows.Checked)

            If ChkFrozenRows.Checked = True Then

                ' Convert.ToInt32 turns the Decimal value of the numeric box into an Int32,
                ' rounding any fraction to the nearest even integer.
                varTableStyle.SetValue("iFrozenRowNumber", Convert.ToInt32(NUDFrozenRowsIndex.Value))

            Else

                ' When frozen rows are off, iFrozenRowNumber takes the FixedColumnCount of the
                ' active table source's query result.
                varTableStyle.SetValue("iFrozenRowNumber", DirectCast(DirectCast(ActiveCPSource, CubePlayerTableSource).QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).FixedColumnCount)

            End If


        End Sub

#Region "Button Handling"

        ''' <summary>
        ''' Runs every setter in this order inside one Try. If one throws, the setters after it are
        ''' skipped silently, yet the dialog still closes with OK.
        ''' </summary>
        Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
            Try
                SetSettings()
                SetFormats()
                SetView()
                SetBlanks()
                SetToolTips()
                SetSubTotals()
                SetDM_PlaceHolders()
                SetColors()
                SetColColors()
                SetRanges()
                SetPerformance()
                SetRestrictions()
                SetFrozenRows()
            Catch ex As Exception

            End Try

            ' DialogResult is set even after a caught exception, so the caller cannot tell whether
            ' every setting was written.
            DialogResult = Windows.Forms.DialogResult.OK
            Close()
        End Sub

        ''' <summary>
        ''' Cancel writes nothing to varTableStyle, because the setters run only from the OK
        ''' handler.
        ''' </summary>
        Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
            DialogResult = Windows.Forms.DialogResult.Cancel
            Close()
        End Sub

        ''' <summary>
        ''' Opens the help topic for this dialog in the language of the localization culture. Any
        ''' error while showing help is ignored.
        ''' </summary>
        Private Sub btnHELP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnHELP.Click
            Try

                If My.Resources.CubePlayerLocalization.Culture IsNot Nothing Then
                    ' Croatian, German, Spanish and French each have their own case. The invariant
                    ' culture, whose name is "", gets English.
                    Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString
                        Case "hr-HR"
                            HTMLHelp.HTMLHelp.ShowHelpTopic(Handle, HTMLHelp.Mappings.frmTableSettingsDialog, LanguageEnum.Croatian)
                            Exit Sub
                        Case "de-DE"
                            HTMLHelp.HTMLHelp.ShowHelpTopic(Handle, HTMLHelp.Mappings.frmTableSettingsDialog, LanguageEnum.German)
                            Exit Sub
                        Case "es-ES"
                            HTMLHelp.HTMLHelp.ShowHelpTopic(Handle, HTMLHelp.Mappings.frmTableSettingsDialog, LanguageEnum.Spanish)
                            Exit Sub
                        Case "fr-FR"
                            HTMLHelp.HTMLHelp.ShowHelpTopic(Handle, HTMLHelp.Mappings.frmTableSettingsDialog, LanguageEnum.French)
                            Exit Sub
                        Case ""
                            HTMLHelp.HTMLHelp.ShowHelpTopic(Handle, HTMLHelp.Mappings.frmTableSettingsDialog, LanguageEnum.English)
                            Exit Sub
                    End Select
                End If


                ' Reached when the culture is Nothing or is not one of the names above, so English
                ' is the fallback.
                HTMLHelp.HTMLHelp.ShowHelpTopic(Handle, HTMLHelp.Mappings.frmTableSettingsDialog, LanguageEnum.English)
            Catch ex As Exception

            End Try
            Exit Sub
        End Sub

        ''' <summary>
        ''' Opens the member color dialog for row rules (second argument False). On OK, the returned
        ''' rules are loaded into dtRowColors, and gridColors is rebound to it if needed.
        ''' </summary>
        Private Sub ButtonColors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonColors.Click

            Dim varNewColorsColumnsResult As String = ""


            ' When there is no query result, the button does nothing.
            If varTableResult Is Nothing Then


            Else
                ' A selected cube and a cell set are both needed before the color dialog can be
                ' built.
                If DirectCast(varTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).SelectedCube Is Nothing Then Exit Sub
                If DirectCast(varTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).CellSet Is Nothing Then Exit Sub
                Dim DLG As New DialogOrganizeAllDimensionMembersColors(varTableResult, False)
                DLG.ImageList16 = Me.ImageList16
                DLG.ImageList16Olap = Me.ImageList16Olap
                DLG.SetButtonIcons()
                ' The wait cursor covers only IntialiseControlState, which is the setup step that
                ' may take time before the dialog is shown.
                If Me.TopLevelControl IsNot Nothing Then Me.TopLevelControl.Cursor = Cursors.WaitCursor

                DLG.IntialiseControlState()
                If Me.TopLevelControl IsNot Nothing Then Me.TopLevelControl.Cursor = Cursors.Default

                DLG.ShowDialog()
                ' Any close other than OK leaves dtRowColors, IsIzmjena and Huname unchanged.
                If DLG.DialogOk = True Then

                    varNewColorsColumnsResult = DLG.MdxCommand
                    InitColors(DLG.RowArrayListSet, dtRowColors)

                    ' The grid must already be bound to a DataTable here, or this line throws. The
                    ' grid is rebound and its columns set up again only when its DataSource is not
                    ' dtRowColors.
                    If CType(gridColors.DataSource, DataTable).GetHashCode <> dtRowColors.GetHashCode Then

                        gridColors.DataSource = dtRowColors


                        gridColors.AllowDelete = True


                        ' Columns 4 and 5 hold the fore and back colors. The "..." combo list
                        ' gives them an ellipsis button in the grid cell instead of a drop-down.
                        gridColors.Cols(4).DataType = GetType(Color)
                        gridColors.Cols(4).ComboList = "..."
                        gridColors.Cols(5).DataType = GetType(Color)
                        gridColors.Cols(5).ComboList = "..."
                        gridColors.Cols(7).DataType = GetType(String)
                        ' This English list is replaced at once by the localized list below. Both
                        ' keep the "1 -" to "8 -" prefixes, which SetColumnColors reads by the
                        ' first character.
                        gridColors.Cols(7).ComboList = "1 - none|2 - starts with|3 - ends with|4 - contains|5 - levelUN|6 - stripesD|7 - stripesH|8 - stripes"
                        Dim sConditions As String = "1 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_NONE & " ...|2 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_STARTS & " ...|3 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_ENDS & " ...|4 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_CONTAINS & " ...|5 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_LEVEL & " ...|6 - " & My.Resources.CubePlayerLocalization.Z00135_STRIPES_DATA & " ...|7 - " & My.Resources.CubePlayerLocalization.Z00135_STRIPES_HIERARCHY & " ...|8 - " & My.Resources.CubePlayerLocalization.Z00135_STRIPES & " ..."

                        gridColors.Cols(7).ComboList = sConditions

                    End If

                    ' SyncGridAndDT runs after every OK, whether or not the grid was rebound.
                    SyncGridAndDT()
                    IsIzmjena = True
                    Huname = DLG.Huname

                End If

                ' The dialog is disposed on every path, whether or not the user confirmed.
                DLG.Hide()
                DLG.Dispose()
                DLG = Nothing

            End If

        End Sub

        ''' <summary>
        ''' Works the same way as ButtonColors_Click, but for column rules: the second argument is
        ''' True and the dialog's ColArrayListSet fills dtColumnColors.
        ''' </summary>
        Private Sub ButtonColorsColumn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonColorsColumn.Click

            Dim varNewColorsColumnsResult As String = ""


            If varTableResult Is Nothing Then


            Else
                If DirectCast(varTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).SelectedCube Is Nothing Then Exit Sub
                If DirectCast(varTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).CellSet Is Nothing Then Exit Sub
                Dim DLG As New DialogOrganizeAllDimensionMembersColors(varTableResult, True)
                DLG.ImageList16 = Me.ImageList16
                DLG.ImageList16Olap = Me.ImageList16Olap
                DLG.SetButtonIcons()
                If Me.TopLevelControl IsNot Nothing Then Me.TopLevelControl.Cursor = Cursors.WaitCursor

                DLG.IntialiseControlState()
                If Me.TopLevelControl IsNot Nothing Then Me.TopLevelControl.Cursor = Cursors.Default

                DLG.ShowDialog()
                If DLG.DialogOk = True Then

                    varNewColorsColumnsResult = DLG.MdxCommand
                    ' No rebinding or column setup happens here. SyncGridAndDTColumns brings the
                    ' grid in line with the new table.
                    InitColColors(DLG.ColArrayListSet, dtColumnColors)

                    SyncGridAndDTColumns()
                    IsIzmjena = True
                    Huname = DLG.Huname

                End If

                DLG.Hide()
                DLG.Dispose()
                DLG = Nothing

            End If

        End Sub

        Private Sub MoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonMoveUp.Click
            Try
                Dim r As Integer
                Dim rNew As DataRow
                ' Grid row 0 is the header, so grid row n is table row n - 1. r1 > 1 keeps the
                ' first rule from moving up, the trailing entry row holds no rule, and only a
                ' single-row selection is moved.
                If gridColors.Selection.r1 = gridColors.Selection.r2 AndAlso gridColors.Selection.r1 > 1 AndAlso gridColors.Selection.r1 < gridColors.Rows.Count - 1 AndAlso gridColors.Rows.Count > 2 Then
                    ' Example: with header, three rules and the entry row (5 grid rows), selecting
                    ' grid row 3 gives table row r = 2, which moves to index 1.
                    r = gridColors.Selection.r1 - 1
                    Dim rDestination As Integer = r - 1
                    gridColors.Redraw = False
                    dtRowColors = gridColors.DataSource
                    Dim rOriginal As DataRow = dtRowColors.Rows(r)
                    rNew = dtRowColors.NewRow
                    ' The values are copied into a fresh row before the original is removed, so
                    ' the row inserted at the destination carries the same cells.
                    rNew.ItemArray = rOriginal.ItemArray
                    dtRowColors.Rows.RemoveAt(r)
                    dtRowColors.Rows.InsertAt(rNew, rDestination)
                    ' Grid row r is the grid row of table index r - 1, so the selection follows
                    ' the rule to its new place. Redraw stays off until InitColors_Grid has run.
                    gridColors.Row = r
                    InitColors_Grid()
                    gridColors.Redraw = True
                End If

            Catch ex As Exception

            End Try
        End Sub

        Private Sub MoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonMoveDown.Click
            Try
                Dim r As Integer
                Dim rNew As DataRow
                ' The selection must be a single rule row that is not the last rule. With 5 grid
                ' rows only grid rows 1 and 2 qualify, because the last rule sits at Rows.Count -
                ' 2.
                If gridColors.Selection.r1 = gridColors.Selection.r2 AndAlso gridColors.Selection.r1 > 0 AndAlso gridColors.Selection.r1 < gridColors.Rows.Count - 2 Then
                    r = gridColors.Selection.r1 - 1
                    Dim rDestination As Integer = r + 1
                    gridColors.Redraw = False
                    dtRowColors = gridColors.DataSource
                    Dim rOriginal As DataRow = dtRowColors.Rows(r)
                    rNew = dtRowColors.NewRow
                    rNew.ItemArray = rOriginal.ItemArray
                    dtRowColors.Rows.RemoveAt(r)
                    dtRowColors.Rows.InsertAt(rNew, rDestination)
                    ' Example: grid row 2 is table row 1. It moves to index 2, and the selection
                    ' goes to grid row 3.
                    gridColors.Row = rDestination + 1
                    InitColors_Grid()
                    gridColors.Redraw = True
                End If

            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Deletes the rule rows covered by the grid selection. Grid row i maps to table row i - 1.
        ''' </summary>
        Private Sub Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClear.Click

            Dim ind As Integer = 0
            ' riMax is the trailing entry row, which holds no rule and so is never deleted.
            Dim riMax As Integer = gridColors.Rows.Count - 1

            dtRowColors = gridColors.DataSource
            Dim r1, r2 As Integer
            r1 = gridColors.Selection.r1
            r2 = gridColors.Selection.r2
            ' A selection that starts on the entry row deletes nothing. One that ends there is cut
            ' back by one row.
            If r1 = riMax Then

            Else
                If r2 = riMax Then
                    r2 = r2 - 1
                End If

                ' A selection that starts on the header row exits without deleting anything.
                If r1 > 0 Then

                    If r1 > 0 Then
                        Try

                            ' Rows are removed from the bottom up, so the lower indices still to
                            ' be removed do not shift. Example: grid rows 2 to 3 remove table rows
                            ' 2 and then 1. If one removal throws, the rows already removed stay
                            ' removed.
                            For i As Integer = r2 To r1 Step -1
                                dtRowColors.Rows.RemoveAt(i - 1)
                            Next

                        Catch ex As Exception
                        End Try
                    End If
                Else
                    Exit Sub

                End If

                InitColors_Grid()
            End If

        End Sub

#End Region

    End Class
