' Holds the save and rule-editing logic of a table settings dialog for a static query result.
' Pressing OK copies each group of control values (restrictions, blanks, frozen rows, subtotals
' and more) into varTableStyle under fixed string keys. The row and column color buttons open a
' member-color dialog on varTableResult and load the accepted rules into dtRowColors or
' dtColumnColors. The move and delete handlers then edit dtRowColors through gridColors, whose
' grid row r is table row r - 1, and redraw the grid with InitColors_Grid.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports Microsoft.AnalysisServices
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd.CubePlayerDragDropDataClasses
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Controls.MSOlap80.InteropAdomd

' The class joins its other pieces in the project's root namespace (README: DialogTableSettingsExtendedStatic).
Partial Public Class DialogTableSettingsExtendedStatic
    Inherits C1.Win.C1Ribbon.C1RibbonForm



    ''' <summary>
    ''' Both color-rule buttons pass this result to the member-color dialog; while it is Nothing
    ''' they do nothing.
    ''' </summary>
    Private varTableResult As QueryStaticResult


    '//Enable to track any changes to existing Color Rules (Edit, Delete, Move...)
    Private IsIzmjena As Boolean
    '//Original Row Data table
    '//Original Column Data Table
    '//Used for measuring hierarchy unique name
    Private Huname As String


    ''' <summary>
    ''' Set by SetRestrictions to "1" when at least one action checkbox is cleared and to "0"
    ''' otherwise, then stored as a string under the same key.
    ''' </summary>
    Private sDoWeHaveRestrictions As String


    ''' <summary>
    ''' Every action is allowed until stored restrictions are loaded: a table without restrictions
    ''' allows everything.
    ''' </summary>
    Private bAddDimension As Boolean = True
    Private bRemoveDimension As Boolean = True
    Private bRemove As Boolean = True
    Private bIsolate As Boolean = True
    Private bDrillDown As Boolean = True
    Private bDrillUp As Boolean = True
    Private bFilter As Boolean = True
    Private bMoveToAxis As Boolean = True
    Private bPushToFilter As Boolean = True
    Private bPushAndReplace As Boolean = True
    Private bReplaceDimension As Boolean = True
    Private bDrillThrough As Boolean = True
    Private bOrganizeMembers As Boolean = True
    Private bCreateMeasure As Boolean = True
    Private bAddRemoveMembers As Boolean = True
    Private bAddFunction As Boolean = True
    Private bShowMe As Boolean = True
    Private bHowMany As Boolean = True


    '//Tooltip && Additional Info (for Dimension Functions)

    Private bOverrideBlanks As Boolean
    Private bOverrideHierarchyName As Boolean
    ''' <summary>
    ''' SetToolTips copies this and sMPselected into the style unchanged.
    ''' </summary>
    Private sToolTipHierarchiesString As String
    Private sMPselected As String

    '//FROZEN ROWS

    Private bDoWeHaveFrozenRows As Boolean
    Private iFrozenRowNumber As Integer

    '// SUBTOTALS
    Private sSubTotalsAtTheTopString As String
    ''' <summary>
    ''' Holds "TRUE" or "FALSE" from the override checkbox, and sSubTotalsAtTheTopString holds "TOP"
    ''' or "BOTTOM"; SetSubTotals writes both to the style.
    ''' </summary>
    Private sSubTotalsSelected As String

    ''' <summary>
    ''' Both image lists are handed to the member-color dialog before its SetButtonIcons call.
    ''' </summary>
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Shows the row color rules bound to dtRowColors: row 0 is the header and the last row is an
    ''' empty entry row, so the move and delete handlers subtract 1 to reach a table index.
    ''' </summary>
    Friend WithEvents gridColors As C1.Win.C1FlexGrid.C1FlexGridPrintable
    Friend WithEvents ChkbAddDimension As System.Windows.Forms.CheckBox
    Friend WithEvents ChkbPushToFilter As System.Windows.Forms.CheckBox
    Friend WithEvents ChkbFilter As System.Windows.Forms.CheckBox
    Friend WithEvents ChkbDrillUp As System.Windows.Forms.CheckBox
    Friend WithEvents ChkbDrillDown As System.Windows.Forms.CheckBox
    Friend WithEvents ChkbIsolate As System.Windows.Forms.CheckBox
    Friend WithEvents ChkbRemove As System.Windows.Forms.CheckBox
    Friend WithEvents ChkbRemoveDimension As System.Windows.Forms.CheckBox
    Friend WithEvents ChkbMoveToAxis As System.Windows.Forms.CheckBox
    Friend WithEvents ChkbPushAndReplace As System.Windows.Forms.CheckBox
    Friend WithEvents ChkbCreateMeasure As System.Windows.Forms.CheckBox
    Friend WithEvents ChkbOrganizeMembers As System.Windows.Forms.CheckBox
    Friend WithEvents ChkbDrillThrough As System.Windows.Forms.CheckBox
    Friend WithEvents ChkbAddRemoveMembers As System.Windows.Forms.CheckBox
    Friend WithEvents ChkbReplaceDimension As System.Windows.Forms.CheckBox
    Friend WithEvents ChkbShowMe As System.Windows.Forms.CheckBox
    Friend WithEvents ChkbHowMany As System.Windows.Forms.CheckBox

#Region "Set Band Properties"


#Region "Column Color"
    ''' <summary>
    ''' Serialises every rule row of GridColorsColumns except the header and the trailing row into
    ''' one string. Each rule has eight fields joined by "||" and ends with "||||", and the final
    ''' terminator is cut off.
    ''' </summary>
    Private Sub SetColumnColors()
        Dim strHu As String = ""
        Dim strColorStringColumn As String = ""
        Dim dxColor As System.Drawing.Color = Drawing.Color.Blue
        Dim ColBackColumn As System.Drawing.Color = Drawing.Color.White
        Dim strBC As String = "BC:" & dxColor.ToArgb.ToString()
        Dim strFC As String = "FC:" & ColBackColumn.ToArgb.ToString()
        Dim iIndex As Integer = 0
        Dim ColorFontString As String = ""
        Try
            For Each row As C1.Win.C1FlexGrid.Row In GridColorsColumns.Rows
                If row.Index > 0 AndAlso row.Index < Me.GridColorsColumns.Rows.Count - 1 Then
                    ' A condition text starting with "5" is the level option of the condition
                    ' list, whose eighth field is the member caption instead of the condition
                    ' string.
                    If Not Me.GridColorsColumns.GetData(row.Index, "conditions") Is Nothing AndAlso Me.GridColorsColumns.GetData(row.Index, "conditions").ToString.StartsWith("5") Then
                        Dim member As String = ""
                        Dim MCaption As String = ""
                        ' The member cell may hold "key|<>|caption"; with no separator, the whole
                        ' text serves as both key and caption.
                        Dim aparts() As String = Split(GridColorsColumns.GetData(row.Index, "member"), "|<>|")
                        If aparts.Length > 1 Then
                            member = aparts(0)
                            MCaption = aparts(1)
                        Else
                            member = aparts(0)
                            MCaption = aparts(0)
                        End If
                        ' An empty fore or back cell becomes New Color, whose ToArgb is 0. For
                        ' example, hierarchy H, member "M|<>|Cap" and condition "5 - levelUN" give
                        ' "H||M||<mcaption>||<fore>||<back>||<font>||5 - levelUN||Cap||||".
                        ColorFontString = ColorFontString & String.Format("{0}||{1}||{2}||{3}||{4}||{5}||{6}||{7}||||", Me.GridColorsColumns.GetData(row.Index, "hierarchy"), member, Me.GridColorsColumns.GetData(row.Index, "mcaption"), CType(If(Me.GridColorsColumns.GetData(row.Index, "fore") Is Nothing, New System.Drawing.Color, Me.GridColorsColumns.GetData(row.Index, "fore")), System.Drawing.Color).ToArgb.ToString(), CType(If(Me.GridColorsColumns.GetData(row.Index, "back") Is Nothing, New System.Drawing.Color, Me.GridColorsColumns.GetData(row.Index, "back")), System.Drawing.Color).ToArgb.ToString(), Me.GridColorsColumns.GetData(row.Index, "font"), Me.GridColorsColumns.GetData(row.Index, "conditions"), MCaption)
                    Else
                        Dim member As String = ""
                        Dim MCaption As String = ""
                        Dim aparts() As String = Split(GridColorsColumns.GetData(row.Index, "member"), "|<>|")
                        If aparts.Length > 1 Then
                            member = aparts(0)
                            MCaption = aparts(1)
                        Else
                            member = aparts(0)
                            MCaption = aparts(0)
                        End If
                        ' Any other condition stores the row's conditions_string text as the
                        ' eighth field.
                        ColorFontString = ColorFontString & String.Format("{0}||{1}||{2}||{3}||{4}||{5}||{6}||{7}||||", Me.GridColorsColumns.GetData(row.Index, "hierarchy"), member, Me.GridColorsColumns.GetData(row.Index, "mcaption"), CType(If(Me.GridColorsColumns.GetData(row.Index, "fore") Is Nothing, New System.Drawing.Color, Me.GridColorsColumns.GetData(row.Index, "fore")), System.Drawing.Color).ToArgb.ToString(), CType(If(Me.GridColorsColumns.GetData(row.Index, "back") Is Nothing, New System.Drawing.Color, Me.GridColorsColumns.GetData(row.Index, "back")), System.Drawing.Color).ToArgb.ToString(), Me.GridColorsColumns.GetData(row.Index, "font"), Me.GridColorsColumns.GetData(row.Index, "conditions"), Me.GridColorsColumns.GetData(row.Index, "conditions_string"))
                    End If
                End If
            Next
            ' With no rule rows the string stays empty and the style records that there are no
            ' column colors.
            If String.IsNullOrEmpty(ColorFontString) Then
                ColorFontString = ""
                varTableStyle.SetValue("DoIHaveColumnColors", False)
            Else
                ' Removes the last four characters, the "||||" after the final rule, so two rules
                ' give "rule1||||rule2".
                ColorFontString = ColorFontString.Substring(0, ColorFontString.Length - 4)
                varTableStyle.SetValue("DoIHaveColumnColors", True)
            End If
            varTableStyle.SetValue("ColumnColors", ColorFontString)
            varTableStyle.SetValue("HunameColumnColors", strHu)
        Catch ex As Exception
            ' Any failure only shows the method name; style values already written before the
            ' failure stay in place.
            MessageBox.Show("SetColumnColors", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region "Set Ribbon Restrictions"
    ''' <summary>
    ''' Stores whether any action is restricted, the sPswd value, and one flag per action checkbox,
    ''' then clears the active source's first-pass restriction flag.
    ''' </summary>
    Private Sub SetRestrictions()

        Dim sRestrictions As String = ""

        ' There are 18 checkboxes here; clearing any one of them makes the table count as
        ' restricted.
        If Not Me.ChkbAddDimension.Checked Or Not ChkbRemoveDimension.Checked Or Not ChkbRemove.Checked Or Not ChkbIsolate.Checked Or Not ChkbDrillDown.Checked Or Not ChkbDrillUp.Checked Or Not ChkbPushToFilter.Checked Or Not ChkbMoveToAxis.Checked Or Not ChkbFilter.Checked Or Not ChkbPushAndReplace.Checked Or Not ChkbAddFunction.Checked Or Not ChkbShowMe.Checked Or Not ChkbHowMany.Checked Or Not ChkbReplaceDimension.Checked Or Not ChkbDrillThrough.Checked Or Not ChkbOrganizeMembers.Checked Or Not ChkbAddRemoveMembers.Checked Or Not ChkbCreateMeasure.Checked Then
            sDoWeHaveRestrictions = "1"
        Else
            sDoWeHaveRestrictions = "0"
        End If


        '//
        varTableStyle.SetValue("sDoWeHaveRestrictions", sDoWeHaveRestrictions)
        varTableStyle.SetValue("sPswd", sPswd)

        '//
        varTableStyle.SetValue("bAddDimension", Me.ChkbAddDimension.Checked)
        varTableStyle.SetValue("bRemoveDimension", Me.ChkbRemoveDimension.Checked)
        varTableStyle.SetValue("bRemove", Me.ChkbRemove.Checked)
        varTableStyle.SetValue("bIsolate", Me.ChkbIsolate.Checked)
        varTableStyle.SetValue("bDrillDown", Me.ChkbDrillDown.Checked)
        varTableStyle.SetValue("bDrillUp", Me.ChkbDrillUp.Checked)
        varTableStyle.SetValue("bPushToFilter", Me.ChkbPushToFilter.Checked)
        varTableStyle.SetValue("bMoveToAxis", Me.ChkbMoveToAxis.Checked)
        varTableStyle.SetValue("bPushAndReplace", Me.ChkbPushAndReplace.Checked)
        varTableStyle.SetValue("bReplaceDimension", Me.ChkbReplaceDimension.Checked)
        varTableStyle.SetValue("bFilter", Me.ChkbFilter.Checked)
        varTableStyle.SetValue("bDrillThrough", Me.ChkbDrillThrough.Checked)
        varTableStyle.SetValue("bOrganizeMembers", Me.ChkbOrganizeMembers.Checked)
        varTableStyle.SetValue("bCreateMeasure", Me.ChkbCreateMeasure.Checked)
        varTableStyle.SetValue("bAddRemoveMembers", Me.ChkbAddRemoveMembers.Checked)
        varTableStyle.SetValue("bAddFunction", Me.ChkbAddFunction.Checked)
        varTableStyle.SetValue("bShowMe", Me.ChkbShowMe.Checked)
        varTableStyle.SetValue("bHowMany", Me.ChkbHowMany.Checked)

        ' Runs after every restriction value has been written.
        ActiveCPSource.bRestrictionsFirstPass = False


    End Sub


#End Region

#Region "Set ToolTips for Grid"

    ''' <summary>
    ''' Copies the two tooltip fields to the style without reading any control.
    ''' </summary>
    Private Sub SetToolTips()
        varTableStyle.SetValue("ToolTipHierarchiesString", sToolTipHierarchiesString)
        varTableStyle.SetValue("MPselected", sMPselected)
    End Sub


#End Region

#Region "SetSubTotals"

    ''' <summary>
    ''' Turns the two subtotal checkboxes into the text flags stored in the style.
    ''' </summary>
    Private Sub SetSubTotals()

        ' This local shares the checkbox's name, so Me. is needed to reach the control itself.
        Dim ChkOverrideCPSubTotals As Boolean = Me.ChkOverrideCPSubTotals.Checked
        If ChkOverrideCPSubTotals Then
            sSubTotalsSelected = "TRUE"
        Else
            sSubTotalsSelected = "FALSE"
        End If

        Dim ChkSubTotalsAtTheTop As Boolean = Me.ChkSubTotalsAtTheTop.Checked
        If ChkSubTotalsAtTheTop Then
            sSubTotalsAtTheTopString = "TOP"
        Else
            sSubTotalsAtTheTopString = "BOTTOM"
        End If

        varTableStyle.SetValue("SubTotalsAtTheTopString", sSubTotalsAtTheTopString)
        varTableStyle.SetValue("SubTotalsSelected", sSubTotalsSelected)

    End Sub

#End Region

#Region "Blanks"
    ''' <summary>
    ''' Each blank and hierarchy-name option is stored exactly as the controls show it, including
    ''' the replacement text for blanks.
    ''' </summary>
    Private Sub SetBlanks()

        varTableStyle.SetValue("bIsBlanksRows", Me.CheckBoxDoubleBlanksRows.Checked)
        varTableStyle.SetValue("bIsBlanksColumns", Me.CheckBoxDoubleBlanksColumns.Checked)
        varTableStyle.SetValue("bIsShortHierarchyName", Me.CheckBoxUseHierarchyCaption.Checked)
        varTableStyle.SetValue("bOverrideHierarchyName", Me.ChkOverrideCPHierarchyName.Checked)
        varTableStyle.SetValue("bOverrideBlanks", Me.ChkOverrideCPBlanks.Checked)
        varTableStyle.SetValue("sNewStringBlanks", Me.BlanksString.Text)
    End Sub
#End Region

#Region "FROZEN ROWS"
    ''' <summary>
    ''' Stores the frozen-rows switch and a row count. When the switch is off, the count written is
    ''' the result's FixedColumnCount rather than the spinner value.
    ''' </summary>
    Private Sub SetFrozenRows()

        varTableStyle.SetValue("bDoWeHaveFrozenRows", Me.ChkFrozenRows.Checked)
        If Me.ChkFrozenRows.Checked Then
            ' The spinner's Decimal value is converted to Integer before storing.
            varTableStyle.SetValue("iFrozenRowNumber", CType(Me.NUDFrozenRowsIndex.Value, Integer))
        Else
            varTableStyle.SetValue("iFrozenRowNumber", ActiveCPSource.QueryStaticResult.FixedColumnCount)
        End If

    End Sub
#End Region


#Region "OK, Cancel, Help Buttons"
    ''' <summary>
    ''' Runs the setters in a fixed order. If one throws, the rest are skipped, but the dialog still
    ''' closes with OK; for example, a failure in SetColors leaves ranges, restrictions, column
    ''' colors, frozen rows and subtotals unsaved.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Try
            SetSettings()
            SetFormats()
            SetView()
            SetBlanks()
            SetColors()
            SetRanges()
            SetRestrictions()
            SetColColors()
            SetFrozenRows()
            SetSubTotals()
        Catch ex As Exception

        End Try
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' Picks the help language from the resource culture name. A null culture, an empty name or any
    ''' culture not listed falls through to English.
    ''' </summary>
    Private Sub btnHELP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnHELP.Click
        Try
            If My.Resources.CubePlayerLocalization.Culture IsNot Nothing Then
                Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString()
                    Case Is = "hr-HR"
                        Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Constants.HTMLHelp.Mappings.AdomdInteropDialogTableSettings, Constants.LanguageEnum.Croatian)
                        Return
                    Case Is = "de-DE"
                        Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Constants.HTMLHelp.Mappings.AdomdInteropDialogTableSettings, Constants.LanguageEnum.German)
                        Return
                    Case Is = "es-ES"
                        Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Constants.HTMLHelp.Mappings.AdomdInteropDialogTableSettings, Constants.LanguageEnum.Spanish)
                        Return
                    Case Is = "fr-FR"
                        Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Constants.HTMLHelp.Mappings.AdomdInteropDialogTableSettings, Constants.LanguageEnum.French)
                        Return
                    Case Is = ""
                        Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Constants.HTMLHelp.Mappings.AdomdInteropDialogTableSettings, Constants.LanguageEnum.English)
                        Return
                End Select
            End If
            ' Reached when no case matched or the culture is Nothing.
            Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Constants.HTMLHelp.Mappings.AdomdInteropDialogTableSettings, Constants.LanguageEnum.English)
        Catch ex As Exception

        End Try
    End Sub
#End Region

#End Region

#Region "Organize Row Members - Display Rules"
    ''' <summary>
    ''' Opens the member-color dialog for rows (the False argument; the column handler passes True).
    ''' When the user accepts, it loads the chosen rules into dtRowColors and keeps gridColors bound
    ''' to that table.
    ''' </summary>
    Private Sub ButtonColors_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonColors.Click
        Dim strMDXresult As String = ""

        If varTableResult Is Nothing Then
        Else


            Dim dlg As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogOrganizeAllDimensionMembersColorsStatic(varTableResult, False, ActiveCPSource)
            dlg.ImageList16 = ImageList16
            dlg.ImageList16Olap = ImageList16Olap
            dlg.SetButtonIcons()

            ' The wait cursor covers only the child dialog's initialisation, not the time it is
            ' open.
            If Not Me.TopLevelControl Is Nothing Then Me.TopLevelControl.Cursor = Cursors.WaitCursor

            dlg.IntialiseControlState()


            If Not Me.TopLevelControl Is Nothing Then Me.TopLevelControl.Cursor = Cursors.Default

            dlg.ShowDialog()
            If dlg.DialogOk Then
                strMDXresult = dlg.MdxCommand

                ' Fills dtRowColors from the rows the dialog returns.
                InitColors(dlg.RowArrayListSet, dtRowColors)
                ' Compares the bound table's hash code with dtRowColors'; when they differ, the
                ' grid is rebound and its color and condition editors are set up again.
                If Not DirectCast(gridColors.DataSource, Data.DataTable).GetHashCode() = dtRowColors.GetHashCode Then 'If the datasource is another table then link the grid to it
                    gridColors.DataSource = dtRowColors
                    gridColors.AllowDelete = True
                    ' Columns 4 and 5 hold Color values, and the "..." combo makes the grid offer
                    ' a color picker for them.
                    gridColors.Cols(4).DataType = GetType(System.Drawing.Color)
                    gridColors.Cols(4).ComboList = "..." 'Populates the fore color cell in the grid and posts the color pick event
                    gridColors.Cols(5).DataType = GetType(System.Drawing.Color)
                    gridColors.Cols(5).ComboList = "..." 'Populates the back color cell in the grid and posts the color pick event
                    gridColors.Cols(7).DataType = GetType(String)
                    ' The leading digit of each entry is the condition code kept in the cell;
                    ' SetColumnColors tests for "5" the same way.
                    gridColors.Cols(7).ComboList = "1 - none|2 - starts with|3 - ends with|4 - contains|5 - levelUN|6 - stripesD|7 - stripesH|8 - stripes" 'Populates the predefined conditions stuff
                    Dim sCom As String = "1 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_NONE & " ...|2 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_STARTS & " ...|3 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_ENDS & " ...|4 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_CONTAINS & " ...|5 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_LEVEL & " ...|6 - " & My.Resources.CubePlayerLocalization.Z00135_STRIPES_DATA & " ...|7 - " & My.Resources.CubePlayerLocalization.Z00135_STRIPES_HIERARCHY & " ...|8 - " & My.Resources.CubePlayerLocalization.Z00135_STRIPES & " ..." 'Populates the predefined conditions stuff defined in multilanguage dll
                    ' Replaces the list just set with localized captions that keep the same
                    ' numeric prefixes.
                    gridColors.Cols(7).ComboList = sCom
                End If
                ' Runs after a possible rebind, so syncing always works against the grid's current
                ' data source.
                SyncGridAndDT()
                IsIzmjena = True


                Huname = dlg.Huname
            End If


            ' The child dialog is hidden and disposed whether or not it was accepted.
            dlg.Hide()

            dlg.Dispose()
            dlg = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Column version of the row handler: it asks for column rules and loads them into
    ''' dtColumnColors, with no rebinding step.
    ''' </summary>
    Private Sub ButtonColorsColumn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonColorsColumn.Click
        Dim strMDXresult As String = ""

        If varTableResult Is Nothing Then
        Else


            Dim dlg As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogOrganizeAllDimensionMembersColorsStatic(varTableResult, True, ActiveCPSource)
            dlg.ImageList16 = ImageList16
            dlg.ImageList16Olap = ImageList16Olap
            dlg.SetButtonIcons()

            If Not Me.TopLevelControl Is Nothing Then Me.TopLevelControl.Cursor = Cursors.WaitCursor

            dlg.IntialiseControlState()


            If Not Me.TopLevelControl Is Nothing Then Me.TopLevelControl.Cursor = Cursors.Default

            dlg.ShowDialog()
            If dlg.DialogOk Then
                strMDXresult = dlg.MdxCommand

                ' Column rules come from ColArrayListSet rather than RowArrayListSet.
                InitColColors(dlg.ColArrayListSet, dtColumnColors)
                SyncGridAndDTColumns()
                IsIzmjena = True


                Huname = dlg.Huname
            End If


            dlg.Hide()

            dlg.Dispose()
            dlg = Nothing
        End If
    End Sub

#End Region

#Region "MoveUp"
    ''' <summary>
    ''' Swaps the single selected rule with the one above it in dtRowColors and keeps the selection
    ''' on the moved rule.
    ''' </summary>
    Private Sub MoveUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonMoveUp.Click

        Try
            ' Grid row r is table row r - 1. Requiring r1 > 1 keeps the first data row from moving
            ' above the header; the trailing entry row holds no rule to move.
            If ((Me.gridColors.Selection.r1 = Me.gridColors.Selection.r2) AndAlso (Me.gridColors.Selection.r1 > 1) AndAlso (Me.gridColors.Selection.r1 < Me.gridColors.Rows.Count - 1) AndAlso (Me.gridColors.Rows.Count > 2)) Then
                ' For example, a selection on grid row 3 gives table row 2, which moves to table
                ' index 1.
                Dim selrow As Integer = Me.gridColors.Selection.r1 - 1
                Dim destrow As Integer = (selrow - 1)
                Me.gridColors.Redraw = False
                ' Reads the table back from the grid so the move acts on whatever table is
                ' currently bound.
                dtRowColors = DirectCast(Me.gridColors.DataSource, Data.DataTable)

                Dim dr As Data.DataRow = dtRowColors.Rows(selrow)

                'The actual move: Create a new row that will be moved to the new destination and copy the values from the row being moved
                Dim newrow As Data.DataRow = dtRowColors.NewRow()
                ' The values are copied into a new row before RemoveAt, so they are captured while
                ' the original row is still in the table.
                newrow.ItemArray = dr.ItemArray

                dtRowColors.Rows.RemoveAt(selrow)
                dtRowColors.Rows.InsertAt(newrow, destrow)
                ' selrow is the grid row of the new table index destrow (destrow + 1), so the
                ' highlight follows the rule; in the example it moves from grid row 3 to 2.
                Me.gridColors.Row = selrow
                ' The grid is redrawn only after both table edits, with Redraw off in between.
                InitColors_Grid()

                Me.gridColors.Redraw = True

            Else
                Exit Sub
            End If


        Catch ex As Exception
        End Try

    End Sub
#End Region

#Region "MoveDown"
    ''' <summary>
    ''' Swaps the selected rule with the one below it. r1 &lt; Count - 2 stops the last real rule
    ''' from moving into the entry row.
    ''' </summary>
    Private Sub MoveDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonMoveDown.Click


        Try
            ' For example, with 5 grid rows (header, three rules, entry row) only grid rows 1 and
            ' 2 can move down.
            If ((Me.gridColors.Selection.r1 = Me.gridColors.Selection.r2) AndAlso (Me.gridColors.Selection.r1 > 0) AndAlso (Me.gridColors.Selection.r1 < Me.gridColors.Rows.Count - 2)) Then
                Dim selrow As Integer = (Me.gridColors.Selection.r1 - 1)
                Dim destrow As Integer = (selrow + 1)
                Me.gridColors.Redraw = False
                dtRowColors = DirectCast(Me.gridColors.DataSource, Data.DataTable)

                Dim dr As Data.DataRow = dtRowColors.Rows(selrow)

                'The actual move: Create a new row that will be moved to the new destination and copy the values from the row being moved
                Dim newrow As Data.DataRow = dtRowColors.NewRow()
                newrow.ItemArray = dr.ItemArray

                dtRowColors.Rows.RemoveAt(selrow)
                dtRowColors.Rows.InsertAt(newrow, destrow)
                ' For example, grid row 2 gives selrow 1 and destrow 2, and the highlight moves to
                ' grid row 3, where the rule now sits.
                Me.gridColors.Row = destrow + 1
                InitColors_Grid()

                Me.gridColors.Redraw = True

            Else
                Exit Sub
            End If


        Catch ex As Exception
        End Try

    End Sub
#End Region

#Region "Delete Color Rules"
    ''' <summary>
    ''' Deletes the rules covered by the grid selection and redraws the grid; the header and the
    ''' trailing entry row are never removed.
    ''' </summary>
    Private Sub Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonClear.Click

        '//Deletes the selected row color rules

        Dim rNewIndex, rOldIndex As Integer
        Dim iStartIndex = 0
        ' Index of the trailing entry row, which holds no rule.
        Dim iTheBigBoss As Integer = Me.gridColors.Rows.Count - 1

        dtRowColors = DirectCast(Me.gridColors.DataSource, Data.DataTable)

        '///r1 = Start, r2 = End
        rOldIndex = Me.gridColors.Selection.r1
        rNewIndex = Me.gridColors.Selection.r2


        ' A selection that starts on the entry row deletes nothing.
        If rOldIndex = iTheBigBoss Then
            '//Do Nothing
        Else
            '//Is r2 the last row ?
            If rNewIndex = iTheBigBoss Then
                ' A selection that runs into the entry row is trimmed so it ends on the last real
                ' rule.
                rNewIndex = rNewIndex - 1
            End If

            ' A selection that starts on the header returns without redrawing.
            If rOldIndex > 0 Then
                If rOldIndex > 0 Then
                    '//Do Actual Deletion here
                    Try
                        ' Rows are removed from the bottom up so the lower indices stay valid. For
                        ' example, selecting grid rows 2 to 4 removes table rows 3, 2 and 1 in
                        ' that order.
                        For rowIndex As Integer = rNewIndex To rOldIndex Step -1
                            ' If a removal fails, the rows already removed stay deleted and the
                            ' grid is still redrawn.
                            dtRowColors.Rows.RemoveAt(rowIndex - 1)
                        Next
                    Catch ex As Exception

                    End Try
                End If
            Else
                '//Do Nothing
                Return
            End If

            InitColors_Grid()
        End If
    End Sub
#End Region


End Class
