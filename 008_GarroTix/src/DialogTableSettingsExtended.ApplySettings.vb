' Pushes the extended table settings dialog's choices into the table style store and the active
' source's query result, and keeps the row and column colour grids in step with their backing
' tables. The Set methods read form controls or form fields and write keyed values through
' varTableStyle.SetValue or onto ActiveCPSource.QueryTableResult; SetColors and SetColColors only
' delegate. ClearRanges removes the range keys and resets the result's range properties after the
' user confirms. UpdateProtectionControls switches the password and action controls on whether
' sPswd is empty. The two sync methods copy grid rows back by position and then rebuild their
' grid, so the backing table must already hold at least as many rows as the grid shows between its
' first and last rows.
Option Strict On
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Orion
Imports isr = My.Resources.CubePlayerLocalization


Partial Public Class DialogTableSettingsExtended
    Inherits C1.Win.C1Ribbon.C1RibbonForm


#Region "Cube Player - General "

    ''' <summary>
    ''' Copies the row colour grid back into the row colour table
    ''' and rebuilds the grid.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SyncGridAndDT()
        Dim dr As DataRow
        Dim r As Row

        Dim dlgColor As New ColorDialog()
        Dim cellColor As Color
        Dim strHierarchy As String

        Dim tmpTable As DataTable
        Dim tmpRow As DataRow
        Dim i As Integer

        strHierarchy = ""
        ' Clone copies only the schema of dtRowColors, so the grid rows are staged in an empty
        ' table with the same columns before being written back.
        tmpTable = dtRowColors.Clone
        Try
            ' Index 0 is the grid's header row and the last row is also left out, so a grid of 5
            ' rows copies rows 1 to 3.
            For i = 1 To gridColors.Rows.Count - 2
                r = gridColors.Rows(i)


                tmpRow = tmpTable.NewRow
                tmpRow("hierarchy") = gridColors.GetData(r.Index, "hierarchy")
                tmpRow("member") = gridColors.GetData(r.Index, "member")
                tmpRow("mcaption") = gridColors.GetData(r.Index, "mcaption")
                ' Round-tripping through ToArgb stores a plain ARGB colour rather than a named
                ' colour; the cast throws if the cell does not hold a Color, and the Catch reports
                ' it.
                tmpRow("fore") = Color.FromArgb(CType(gridColors.GetData(r.Index, "fore"), Color).ToArgb)
                tmpRow("back") = Color.FromArgb(CType(gridColors.GetData(r.Index, "back"), Color).ToArgb)
                tmpRow("font") = gridColors.GetData(r.Index, "font")

                tmpTable.Rows.Add(tmpRow)
            Next

            ' Values are written onto existing rows by position, so data row i of the grid maps to
            ' row i of dtRowColors; if dtRowColors has fewer rows, Rows(i) throws and the Catch
            ' reports it, while extra rows keep their old values.
            For i = 0 To tmpTable.Rows.Count - 1
                dr = tmpTable.Rows(i)
                tmpRow = dtRowColors.Rows(i)
                tmpRow("hierarchy") = dr("hierarchy")
                tmpRow("member") = dr("member")
                tmpRow("mcaption") = dr("mcaption")
                tmpRow("fore") = dr("fore")
                tmpRow("back") = dr("back")
                tmpRow("font") = dr("font")
            Next

            ' The grid is rebuilt from dtRowColors only after every staged row has been written
            ' back.
            InitColors_Grid()
            LocalizeGridRow()


        Catch ex As Exception
            Utility.E(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Same staging and positional write-back as SyncGridAndDT, applied to GridColorsColumns and
    ''' dtColumnColors, after which the column colour grid is rebuilt and localized.
    ''' </summary>
    Private Sub SyncGridAndDTColumns()
        Dim dr As DataRow
        Dim r As Row

        Dim dlgColor As New ColorDialog()
        Dim cellColor As Color
        Dim strHierarchy As String

        Dim tmpTable As DataTable
        Dim tmpRow As DataRow
        Dim i As Integer

        strHierarchy = ""
        tmpTable = dtColumnColors.Clone
        Try
            For i = 1 To GridColorsColumns.Rows.Count - 2
                r = GridColorsColumns.Rows(i)


                tmpRow = tmpTable.NewRow
                tmpRow("hierarchy") = GridColorsColumns.GetData(r.Index, "hierarchy")
                tmpRow("member") = GridColorsColumns.GetData(r.Index, "member")
                tmpRow("mcaption") = GridColorsColumns.GetData(r.Index, "mcaption")
                tmpRow("fore") = Color.FromArgb(CType(GridColorsColumns.GetData(r.Index, "fore"), Color).ToArgb)
                tmpRow("back") = Color.FromArgb(CType(GridColorsColumns.GetData(r.Index, "back"), Color).ToArgb)
                tmpRow("font") = GridColorsColumns.GetData(r.Index, "font")

                tmpTable.Rows.Add(tmpRow)
            Next

            For i = 0 To tmpTable.Rows.Count - 1
                dr = tmpTable.Rows(i)
                tmpRow = dtColumnColors.Rows(i)
                tmpRow("hierarchy") = dr("hierarchy")
                tmpRow("member") = dr("member")
                tmpRow("mcaption") = dr("mcaption")
                tmpRow("fore") = dr("fore")
                tmpRow("back") = dr("back")
                tmpRow("font") = dr("font")
            Next

            InitColColors_Grid()
            LocalizeGridColumns()


        Catch ex As Exception
            Utility.E(ex)
        End Try

    End Sub

    Private Sub ClearRanges(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRangeAnalysisClear.Click
        Dim count As Integer = 0
        Dim i As Integer = 0
        Dim rmeasure As String = ""

        ' Answering No leaves every stored range untouched.
        If (MessageBox.Show(isr.Z00079_DO_YOU_WANT, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No) Then
            Exit Sub
        End If


        ' When no ranges are flagged nothing is removed, but the controls below are still disabled
        ' and the confirmation is still shown.
        If ActiveCPSource.QueryTableResult.DoIHaveRanges = True Then
            count = ActiveCPSource.QueryTableResult.RangeNumber
            rmeasure = ActiveCPSource.QueryTableResult.RangeMeasure
            ' Keys are built from the measure and a zero-based index; with measure M and
            ' RangeNumber 3 the loop removes range_M_0_back_, range_M_1_back_ and range_M_2_back_.
            For i = 0 To count - 1

                ActiveCPSource.IQueryTableStyle.RemoveValue("range_" & rmeasure & "_" & i.ToString & "_back_")
                ActiveCPSource.IQueryTableStyle.RemoveValue("range_" & rmeasure & "_" & i.ToString & "_back_")
                ActiveCPSource.IQueryTableStyle.RemoveValue("range_" & rmeasure & "_" & i.ToString & "_back_")
                ActiveCPSource.IQueryTableStyle.RemoveValue("range_" & rmeasure & "_" & i.ToString & "_back_")
            Next
            ActiveCPSource.IQueryTableStyle.RemoveValue("range_" & rmeasure & "_" & "description_")
            ActiveCPSource.IQueryTableStyle.RemoveValue("range_number_")
            ActiveCPSource.IQueryTableStyle.RemoveValue("range_measure_")
            ActiveCPSource.IQueryTableStyle.RemoveValue("range_measure_direction_")
            ' The flag key is kept and set to False while the other range keys are removed.
            ActiveCPSource.IQueryTableStyle.SetValue("range_do_I_have_ranges_", False)

            ' The in-memory query result is reset to match the cleared style keys.
            ActiveCPSource.QueryTableResult.DoIHaveRanges = False
            ActiveCPSource.QueryTableResult.RangeNumber = 0
            ActiveCPSource.QueryTableResult.RangeDescription = ""
            ActiveCPSource.QueryTableResult.RangeDirection = False
        End If
        ' Cancel is disabled along with the clear controls, so the dialog can no longer be
        ' cancelled once the clear has run.
        LabelRangeAnalysisClear.Enabled = False
        ButtonRangeAnalysisClear.Enabled = False
        btnCancel.Enabled = False
        MessageBox.Show(isr.Z00079_RANGE_DATA_CLEARED + "        " _
        , "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' An empty sPswd is treated as unprotected: the new and confirm boxes, Protect and the action
    ''' check boxes are usable. Otherwise only the current-password box and Unprotect are enabled
    ''' and the action check boxes are locked.
    ''' </summary>
    Private Sub UpdateProtectionControls()
        ' All three password boxes are masked on every call.
        TextBoxP.PasswordChar = "*"c
        TextBoxNewP.PasswordChar = "*"c
        TextBoxConfirmP.PasswordChar = "*"c
        If sPswd = "" Then
            ButtonProtect.Enabled = True
            ButtonUnprotect.Enabled = False
            TextBoxP.Enabled = False
            TextBoxNewP.Enabled = True
            TextBoxConfirmP.Enabled = True
            SetActionCheckBoxesEnabled(True)
        Else
            ButtonProtect.Enabled = False
            ButtonUnprotect.Enabled = True
            TextBoxP.Enabled = True
            TextBoxNewP.Enabled = False
            TextBoxConfirmP.Enabled = False
            SetActionCheckBoxesEnabled(False)
        End If
    End Sub
    ''' <summary>
    ''' Turns every action-permission check box on or off together; X comes from the protection
    ''' state.
    ''' </summary>
    Private Sub SetActionCheckBoxesEnabled(ByVal X As Boolean)
        ChkbAddDimension.Enabled = X
        ChkbRemoveDimension.Enabled = X
        ChkbRemove.Enabled = X
        ChkbIsolate.Enabled = X
        ChkbDrillDown.Enabled = X
        ChkbDrillUp.Enabled = X
        ChkbPushToFilter.Enabled = X
        ChkbMoveToAxis.Enabled = X
        ChkbFilter.Enabled = X
        ChkbPushAndReplace.Enabled = X
        ChkbDrillThrough.Enabled = X
        ChkbOrganizeMembers.Enabled = X
        ChkbCreateMeasure.Enabled = X
        ChkbAddRemoveMembers.Enabled = X
        ChkbReplaceDimension.Enabled = X
        ChkbAddFunction.Enabled = X
        ChkbShowMe.Enabled = X
        ChkbHowMany.Enabled = X
    End Sub


    ''' <summary>
    ''' Writes one size entry per row of the two size grids; both DataSources must be DataTables or
    ''' the CType throws.
    ''' </summary>
    Private Sub SetSettings()
        Dim grRow As DataTable = CType(Me.gvRowSizes.DataSource, DataTable)
        Dim grCol As DataTable = CType(Me.gvColumnSizes.DataSource, DataTable)

        Dim strkey As String
        Dim iSize As Integer

        For Each dr As DataRow In grRow.Rows
            ' Size rules: null stays 0, a value Convert.ToInt32 cannot handle becomes 0, and
            ' anything below -1 is clamped to -1; for example 30 stays 30, -7 becomes -1 and text
            ' such as abc becomes 0.
            iSize = 0
            If dr("Width") IsNot DBNull.Value Then
                Try
                    iSize = Convert.ToInt32(dr("Width"))
                Catch ex As Exception
                    iSize = 0
                End Try
                If iSize < -1 Then iSize = -1
            End If

            ' The row grid's Width column is stored under row_height_ plus the hierarchy name.
            strkey = "row_height_" + dr("Hierarchy").ToString
            varTableStyle.SetValue(strkey, iSize)
        Next


        For Each dr As DataRow In grCol.Rows
            iSize = 0
            If dr("Height") IsNot DBNull.Value Then
                Try
                    iSize = Convert.ToInt32(dr("Height"))
                Catch ex As Exception
                    iSize = 0
                End Try
                If iSize < -1 Then iSize = -1
            End If

            ' The column grid's Height column is stored under colum_width_ plus the hierarchy
            ' name; readers of this setting must use the key exactly as spelled here.
            strkey = "colum_width_" + dr("Hierarchy").ToString
            varTableStyle.SetValue(strkey, iSize)
        Next
    End Sub


    ''' <summary>
    ''' Copies the form's range fields onto the active query result only when DoIHaveRanges is True;
    ''' when it is False the result keeps whatever ranges it already had, and clearing is left to
    ''' ClearRanges.
    ''' </summary>
    Private Sub SetRanges()
        Try

            If DoIHaveRanges = True Then
                ActiveCPSource.QueryTableResult.DoIHaveRanges = DoIHaveRanges
                ActiveCPSource.QueryTableResult.RangeMeasure = RangeMeasure
                ActiveCPSource.QueryTableResult.RangeNumber = RangesNumber
                ActiveCPSource.QueryTableResult.RangeDirection = RangeDirection
                ActiveCPSource.QueryTableResult.RangeDescription = RangeDescription

                ActiveCPSource.QueryTableResult.RangeBackColor = RangeBackColor
                ActiveCPSource.QueryTableResult.RangeForeColor = RangeForeColor
                ActiveCPSource.QueryTableResult.RangeMaximum = RangeMaximum
                ActiveCPSource.QueryTableResult.RangeMinimum = RangeMinimum
            End If

        Catch ex As Exception
            ' Any failure is reported with a fixed message and the remaining assignments are
            ' skipped.
            MessageBox.Show("Set Table Extended Properties - Set ranges", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub SetFormats()
        ' Short-format and override flags are stored as Booleans.
        varTableStyle.SetValue("bIsFormaShort", ChkUseShortFormat.Checked)
        varTableStyle.SetValue("bIsFormatShortNoZeros", ChkUseShortFormatNoZeros.Checked)
        varTableStyle.SetValue("bIsOverrideCPSettings", ChkOverrideCpSettings.Checked)
        ' The non-formatted setting is a three-way string: TRUE whenever its box is checked, FALSE
        ' when unchecked but overriding, NONE when not overriding; the three branches cover every
        ' combination.
        If ChkUseNonFormatedValues.Checked Then
            varTableStyle.SetValue("sIsNonFormatedValuet", "TRUE")
        ElseIf Not ChkUseNonFormatedValues.Checked AndAlso ChkOverrideCpSettings.Checked Then
            varTableStyle.SetValue("sIsNonFormatedValuet", "FALSE")
        ElseIf Not ChkOverrideCpSettings.Checked Then
            varTableStyle.SetValue("sIsNonFormatedValuet", "NONE")
        End If
    End Sub

    Private Sub SetView()
        varTableStyle.SetValue("bIsNormalPlusSubTotal", ChkNOrmalPlusSubTotal.Checked)
    End Sub

    ''' <summary>
    ''' Row colours go through SetRowColors; SetColColors does the same for columns through
    ''' SetColumnColors.
    ''' </summary>
    Private Sub SetColors()
        SetRowColors()
    End Sub

    Private Sub SetPerformance()
        varTableStyle.SetValue("bSkipRowsAutosize", ChkSkipAutoSizeRows.Checked)
        varTableStyle.SetValue("bSkipColsAutosize", ChkSkipAutoSizeColumns.Checked)
        varTableStyle.SetValue("bDoWeHaveTreshold", ChkOverrideCPTresholds.Checked)
        ' Convert.ToInt32 on the Decimal values rounds to the nearest integer with halves going to
        ' the even one, so 2.5 becomes 2 and 3.5 becomes 4.
        varTableStyle.SetValue("iAutosizeRowsTreshold", Convert.ToInt32(NumericRowTreshold.Value))
        varTableStyle.SetValue("iAutosizeColsTreshold", Convert.ToInt32(NumericColumnTreshold.Value))
    End Sub
    Private Sub SetColColors()
        SetColumnColors()
    End Sub


    ''' <summary>
    ''' Serializes the data rows of gridColors into one string stored under the RowColors key, with
    ''' DoIHaveRowColors recording whether any row was written.
    ''' </summary>
    Private Sub SetRowColors()
        Dim row As C1.Win.C1FlexGrid.Row
        Dim member As Server.BaseMember
        Dim sLevelName As String
        Dim cellBackColor As Color
        Dim cellForeColor As Color
        Dim sHunamecolors As String = ""
        Dim sColors As String = ""

        Dim sFore As String
        Dim sBack As String

        cellBackColor = Color.Blue
        cellForeColor = Color.White
        sBack = "BC:" & cellBackColor.ToArgb.ToString
        sFore = "FC:" & cellForeColor.ToArgb.ToString
        Dim iToken As Integer
        iToken = 0
        Dim sRowColors As String = ""
        Try

            For Each row In gridColors.Rows
                ' Skips the header row and the last row, the same range that SyncGridAndDT copies.
                If row.Index > 0 AndAlso row.Index < gridColors.Rows.Count - 1 Then
                    ' For conditions beginning with 5 the eighth field is the level unique name of
                    ' the row's member, looked up through the selected cube; other rows store
                    ' their conditions_string there instead. The cast throws if the lookup does
                    ' not yield a BaseMember.
                    If gridColors.GetData(row.Index, "conditions") IsNot Nothing AndAlso gridColors.GetData(row.Index, "conditions").ToString.StartsWith("5") Then
                        sLevelName = CType(ActiveCPSource.QueryTableResult.SelectedCube.MemberFromUniqueName(gridColors.GetData(row.Index, "member").ToString), Server.BaseMember).LevelUniqueName
                        ' Each row becomes eight fields joined by || and closed by ||||, so two
                        ' rows produce row1fields||||row2fields|||| before trimming.
                        sRowColors &= String.Format("{0}||{1}||{2}||{3}||{4}||{5}||{6}||{7}||||" _
                                                    , gridColors.GetData(row.Index, "hierarchy") _
                                                    , gridColors.GetData(row.Index, "member") _
                                                    , gridColors.GetData(row.Index, "mcaption") _
                                                    , CType(gridColors.GetData(row.Index, "fore"), Color).ToArgb.ToString _
                                                    , CType(gridColors.GetData(row.Index, "back"), Color).ToArgb.ToString _
                                                    , gridColors.GetData(row.Index, "font") _
                                                    , gridColors.GetData(row.Index, "conditions") _
                                                    , sLevelName _
                                                    )
                    Else
                        sRowColors &= String.Format("{0}||{1}||{2}||{3}||{4}||{5}||{6}||{7}||||" _
                                                    , gridColors.GetData(row.Index, "hierarchy") _
                                                    , gridColors.GetData(row.Index, "member") _
                                                    , gridColors.GetData(row.Index, "mcaption") _
                                                    , CType(gridColors.GetData(row.Index, "fore"), Color).ToArgb.ToString _
                                                    , CType(gridColors.GetData(row.Index, "back"), Color).ToArgb.ToString _
                                                    , gridColors.GetData(row.Index, "font") _
                                                    , gridColors.GetData(row.Index, "conditions") _
                                                    , gridColors.GetData(row.Index, "conditions_string") _
                                                    )
                    End If
                End If

            Next

            ' An empty result means no rows were serialized, and the flag records that.
            If String.IsNullOrEmpty(sRowColors) Then
                sRowColors = ""
                varTableStyle.SetValue("DoIHaveRowColors", False)
            Else
                ' Dropping the last four characters removes the |||| after the final row, so the
                ' stored string ends on that row's eighth field.
                sRowColors = sRowColors.Substring(0, sRowColors.Length - 4)
                varTableStyle.SetValue("DoIHaveRowColors", True)
            End If

            varTableStyle.SetValue("RowColors", sRowColors)
            varTableStyle.SetValue("HunameColors", sHunamecolors)

        Catch ex As Exception
            ' A failure while building the string happens before any key is set, so the stored row
            ' colours stay as they were.
            MessageBox.Show("SetRowColors", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

End Class
