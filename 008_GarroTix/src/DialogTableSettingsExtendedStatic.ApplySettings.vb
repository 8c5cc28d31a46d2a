' Writes the table settings dialog's state back into the table style and the active source, and
' keeps the color grids and their DataTables in step. The two Sync methods read every data row of
' a color grid into a staging copy, overwrite the matching DataTable rows by position and then
' rebuild and relocalize that grid. SetSettings, SetFormats, SetView and SetRowColors each store
' keyed values through SetValue on varTableStyle, so that field must be assigned before any of
' them runs. SetRanges and ClearRanges keep the range fields on ActiveCPSource.QueryStaticResult
' and the range keys of its table style in agreement. UpdateProtectionControls enables the protect
' or the unprotect controls depending on whether sPswd is empty.
Imports GarroTix.CommonDefinitions
Imports GarroTix.ReportingServices
Imports GarroTix.ReportingServices.Common
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Interfaces
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Partial Public Class DialogTableSettingsExtendedStatic
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region "    Dichiarazioni"

    ''' <summary>
    ''' Style object that receives every SetValue call in this part of the form; SetSettings has no
    ''' error handler, so an unassigned value here makes it throw to its caller.
    ''' </summary>
    Private varTableStyle As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryTableStyle
    ''' <summary>
    ''' Backing tables for the row and column color grids; the Sync methods overwrite their rows by
    ''' index, so each needs at least as many rows as its grid has data rows.
    ''' </summary>
    Private dtRowColors, dtColumnColors As DataTable

    Private RangeDescription As String
    ''' <summary>
    ''' An empty value means the table is unprotected; UpdateProtectionControls uses it to choose
    ''' between the protect and the unprotect controls.
    ''' </summary>
    Private sPswd As String

#End Region

#Region "    Sincronizzazione con DataTable e UI"

    Private Sub SyncGridAndDT()

        Dim col As Color
        Dim oCD As New System.Windows.Forms.ColorDialog
        Dim dtTempRowColor As DataTable
        Dim drTempRowColor As DataRow

        Dim strColors As String = ""

        ' Clone copies only the schema, so the staging table starts empty but has the same columns
        ' and types as dtRowColors.
        dtTempRowColor = dtRowColors.Clone


        Dim rowX As C1.Win.C1FlexGrid.Row
        Dim drS As DataRow
        Try

            'memorizzo le posizioni raggiunte nella grid
            For i As Integer = 1 To gridColors.Rows.Count - 2
                rowX = gridColors.Rows(i)
                drTempRowColor = dtTempRowColor.NewRow
                drTempRowColor.Item("hierarchy") = gridColors.GetData(rowX.Index, "hierarchy")
                drTempRowColor.Item("member") = gridColors.GetData(rowX.Index, "member")
                drTempRowColor.Item("mcaption") = gridColors.GetData(rowX.Index, "mcaption")
                ' CType throws if the cell does not hold a Color, and the handler below catches
                ' it; rebuilding from ToArgb keeps only the ARGB value, not any named-color
                ' identity.
                drTempRowColor.Item("fore") = Color.FromArgb(CType(gridColors.GetData(rowX.Index, "fore"), System.Drawing.Color).ToArgb)
                drTempRowColor.Item("back") = Color.FromArgb(CType(gridColors.GetData(rowX.Index, "back"), System.Drawing.Color).ToArgb)
                drTempRowColor.Item("font") = gridColors.GetData(rowX.Index, "font")
                dtTempRowColor.Rows.Add(drTempRowColor)
            Next


            ' All grid reads finish before any write, so the grid refresh cannot see a
            ' half-updated table; if dtRowColors is shorter than the staged rows, Rows(j) throws
            ' and only the earlier rows are updated.
            For j As Integer = 0 To dtTempRowColor.Rows.Count - 1
                drS = dtTempRowColor.Rows(j)
                drTempRowColor = dtRowColors.Rows(j)

                drTempRowColor.Item("hierarchy") = drS.Item("hierarchy")
                drTempRowColor.Item("member") = drS.Item("member")
                drTempRowColor.Item("mcaption") = drS.Item("mcaption")
                drTempRowColor.Item("fore") = drS.Item("fore")
                drTempRowColor.Item("back") = drS.Item("back")
                drTempRowColor.Item("font") = drS.Item("font")
            Next
            ' The grid is rebuilt only after dtRowColors holds the edited values, and localization
            ' is applied after the rebuild.
            InitColors_Grid()
            LocalizeGridRow()

        Catch ex As Exception
            ' Any failure ends the sync early, and rows already copied into dtRowColors stay
            ' changed.
            GarroTix.Orion.Utility.E(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Column-color counterpart of SyncGridAndDT: it stages GridColorsColumns into a clone of
    ''' dtColumnColors, writes back by position, then calls InitColColors_Grid and
    ''' LocalizeGridColumns.
    ''' </summary>
    Private Sub SyncGridAndDTColumns()


        Dim col As Color
        Dim oCD As New System.Windows.Forms.ColorDialog
        Dim dtTempColColor As DataTable
        Dim drTempColColor As DataRow

        Dim strColors As String = ""

        dtTempColColor = dtColumnColors.Clone


        Dim rowX As C1.Win.C1FlexGrid.Row
        Dim drS As DataRow

        Try

            'memorizzo le posizioni raggiunte nella grid
            For i As Integer = 1 To GridColorsColumns.Rows.Count - 2
                rowX = GridColorsColumns.Rows(i)
                drTempColColor = dtTempColColor.NewRow
                drTempColColor.Item("hierarchy") = GridColorsColumns.GetData(rowX.Index, "hierarchy")
                drTempColColor.Item("member") = GridColorsColumns.GetData(rowX.Index, "member")
                drTempColColor.Item("mcaption") = GridColorsColumns.GetData(rowX.Index, "mcaption")
                drTempColColor.Item("fore") = Color.FromArgb(CType(GridColorsColumns.GetData(rowX.Index, "fore"), System.Drawing.Color).ToArgb)
                drTempColColor.Item("back") = Color.FromArgb(CType(GridColorsColumns.GetData(rowX.Index, "back"), System.Drawing.Color).ToArgb)
                drTempColColor.Item("font") = GridColorsColumns.GetData(rowX.Index, "font")
                dtTempColColor.Rows.Add(drTempColColor)
            Next


            ' Writes back by row index, so the row order in dtColumnColors must match the grid
            ' order.
            For j As Integer = 0 To dtTempColColor.Rows.Count - 1
                drS = dtTempColColor.Rows(j)
                drTempColColor = dtColumnColors.Rows(j)

                drTempColColor.Item("hierarchy") = drS.Item("hierarchy")
                drTempColColor.Item("member") = drS.Item("member")
                drTempColColor.Item("mcaption") = drS.Item("mcaption")
                drTempColColor.Item("fore") = drS.Item("fore")
                drTempColColor.Item("back") = drS.Item("back")
                drTempColColor.Item("font") = drS.Item("font")
            Next
            InitColColors_Grid()
            LocalizeGridColumns()

        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Click handler that removes all stored range analysis; answering No leaves the style and the
    ''' result untouched.
    ''' </summary>
    Private Sub ClearRanges(ByVal sender As System.Object, ByVal e As EventArgs) Handles ButtonRangeAnalysisClear.Click
        Dim RangesNumber As Integer = 0
        Dim RangeMeasure As String = ""
        If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00079_DO_YOU_WANT, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub

        If ActiveCPSource.QueryStaticResult.DoIHaveRanges Then
            RangesNumber = ActiveCPSource.QueryStaticResult.RangeNumber
            RangeMeasure = ActiveCPSource.QueryStaticResult.RangeMeasure
            ' Removes the back key for each range index 0 to RangeNumber-1; with measure "Sales"
            ' and 3 ranges the keys are range_Sales_0_back_ to range_Sales_2_back_.
            For kx As Integer = 0 To RangesNumber - 1
                ActiveCPSource.IQueryTableStyle.RemoveValue("range_" & RangeMeasure & "_" & kx.ToString & "_back_")
                ActiveCPSource.IQueryTableStyle.RemoveValue("range_" & RangeMeasure & "_" & kx.ToString & "_back_")
                ActiveCPSource.IQueryTableStyle.RemoveValue("range_" & RangeMeasure & "_" & kx.ToString & "_back_")
                ActiveCPSource.IQueryTableStyle.RemoveValue("range_" & RangeMeasure & "_" & kx.ToString & "_back_")
            Next
            ActiveCPSource.IQueryTableStyle.RemoveValue("range_" & RangeMeasure & "_" & "description_")
            ActiveCPSource.IQueryTableStyle.RemoveValue("range_" & "number_")
            ActiveCPSource.IQueryTableStyle.RemoveValue("range_" & "measure_")
            ActiveCPSource.IQueryTableStyle.RemoveValue("range_" & "measure_direction_")

            ' The flag is stored as an explicit False instead of being removed, unlike the other
            ' range keys.
            ActiveCPSource.IQueryTableStyle.SetValue("range_" & "do_I_have_ranges_", False)

            ' Mirrors the cleared style in the in-memory result so that both sources report no
            ' ranges.
            ActiveCPSource.QueryStaticResult.DoIHaveRanges = False
            ActiveCPSource.QueryStaticResult.RangeNumber = Nothing
            ActiveCPSource.QueryStaticResult.RangeDescription = ""
            ActiveCPSource.QueryStaticResult.RangeDirection = Nothing

        End If
        ' These controls are disabled even when there were no ranges to clear, because these lines
        ' run outside the If.
        LabelRangeAnalysisClear.Enabled = False
        ButtonRangeAnalysisClear.Enabled = False
        btnCancel.Enabled = False
        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00079_RANGE_DATA_CLEARED & "        ", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub
    ''' <summary>
    ''' Masks all three password boxes, then enables the controls for the current protection state.
    ''' </summary>
    Private Sub UpdateProtectionControls()


        TextBoxP.PasswordChar = "*"
        TextBoxNewP.PasswordChar = "*"
        TextBoxConfirmP.PasswordChar = "*"


        ' No password means new-password entry and the action checkboxes are enabled; with a
        ' password set, only the current-password box and Unprotect are enabled.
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
    ''' Sets Enabled on each action checkbox to X; UpdateProtectionControls passes True only when no
    ''' password is set.
    ''' </summary>
    Private Sub SetActionCheckBoxesEnabled(ByVal X As Boolean)
        'Riabilita i pulsanti 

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

        ChkbAddFunction.enabled = X
        ChkbShowMe.enabled = X
        ChkbHowMany.Enabled = X

    End Sub


#End Region

#Region "Settings"

    ''' <summary>
    ''' Stores one size entry per row of each size grid's data source; both data sources are used as
    ''' DataTables.
    ''' </summary>
    Private Sub SetSettings()

        Dim dtR As DataTable = gvRowSizes.DataSource
        Dim dtC As DataTable = gvColumnSizes.DataSource

        Dim Width As Integer
        Dim strN As String

        For Each Row As DataRow In dtR.Rows

            Width = 0
            ' DBNull and values that do not convert both store 0; anything below -1 is clamped, so
            ' -5 becomes -1 while -1 and 30 are kept.
            If Not Row("Width") Is DBNull.Value Then
                Try
                    Width = Convert.ToInt32(Row("Width"))
                Catch ex As Exception
                    Width = 0
                End Try
                If Width < -1 Then Width = -1
            End If

            ' The key is "row_height_" followed by the Hierarchy cell text, so duplicate hierarchy
            ' names overwrite each other.
            strN = "row_height_" & Row("Hierarchy").ToString
            varTableStyle.SetValue(strN, Width)

        Next

        For Each Row As DataRow In dtC.Rows

            Width = 0
            ' The column table is read from its "Height" column with the same 0 and -1 rules as
            ' the rows.
            If Not Row("Height") Is DBNull.Value Then
                Try
                    Width = Convert.ToInt32(Row("Height"))
                Catch ex As Exception
                    Width = 0
                End Try
                If Width < -1 Then Width = -1

            End If

            ' Stored under the exact prefix "colum_width_", which any reader of this key has to
            ' match.
            strN = "colum_width_" & Row("Hierarchy").ToString
            varTableStyle.SetValue(strN, Width)

        Next

    End Sub

    ''' <summary>
    ''' Copies the form's range values into the query result only when ranges exist; when the flag
    ''' is False the result keeps its previous range data.
    ''' </summary>
    Private Sub SetRanges()

        Try

            If DoIHaveRanges = True Then
                ActiveCPSource.QueryStaticResult.DoIHaveRanges = DoIHaveRanges
                ActiveCPSource.QueryStaticResult.RangeMeasure = RangeMeasure
                ActiveCPSource.QueryStaticResult.RangeNumber = RangesNumber
                ActiveCPSource.QueryStaticResult.RangeDirection = RangeDirection
                ActiveCPSource.QueryStaticResult.RangeDescription = RangeDescription
                ActiveCPSource.QueryStaticResult.RangeBackColor = RangeBackColor
                ActiveCPSource.QueryStaticResult.RangeForeColor = RangeForeColor
                ActiveCPSource.QueryStaticResult.RangeMaximum = RangeMaximum
                ActiveCPSource.QueryStaticResult.RangeMinimum = RangeMinimum
            End If

        Catch ex As Exception
            ' Errors show a fixed message and leave any fields already assigned in place.
            MessageBox.Show("Set Table Extended Properties - Set ranges", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub

    ''' <summary>
    ''' Stores the short-format flags, then a three-state string: TRUE when non-formatted values are
    ''' checked, FALSE when they are not but override is checked, NONE when override is unchecked.
    ''' </summary>
    Private Sub SetFormats()

        varTableStyle.SetValue("bIsFormaShort", ChkUseShortFormat.Checked)
        varTableStyle.SetValue("bIsFormatShortNoZeros", ChkUseShortFormatNoZeros.Checked)
        varTableStyle.SetValue("bIsOverrideCPSettings", ChkOverrideCpSettings.Checked)
        ' This branch wins whatever the override box says; with both boxes unchecked the result is
        ' NONE.
        If ChkUseNonFormatedValues.Checked Then
            varTableStyle.SetValue("sIsNonFormatedValuet", "TRUE")

        ElseIf ChkUseNonFormatedValues.Checked = False AndAlso ChkOverrideCpSettings.Checked = True Then
            varTableStyle.SetValue("sIsNonFormatedValuet", "FALSE")
        ElseIf ChkOverrideCpSettings.Checked = False Then
            varTableStyle.SetValue("sIsNonFormatedValuet", "NONE")
        End If
    End Sub

    Private Sub SetView()

        varTableStyle.SetValue("bIsNormalPlusSubTotal", ChkNOrmalPlusSubTotal.checked)

    End Sub

#End Region

#Region "COLORS"

    ''' <summary>
    ''' Applies only the row colors, through SetRowColors.
    ''' </summary>
    Private Sub SetColors()
        SetRowColors()
    End Sub

    ''' <summary>
    ''' Applies the column colors, through SetColumnColors.
    ''' </summary>
    Private Sub SetColColors()
        SetColumnColors()
    End Sub

    ''' <summary>
    ''' Serializes every data row of the color grid into a single RowColors string and records
    ''' whether any exist.
    ''' </summary>
    Private Sub SetRowColors()
        Dim hunameColors As String = ""
        Dim colorsString As String = ""
        Dim backColor As Color = Color.Blue
        Dim foreColor As Color = Color.White
        Dim signature As String
        Dim bc As String = "BC:" & backColor.ToArgb().ToString
        Dim fc As String = "FC:" & foreColor.ToArgb().ToString

        Dim j As Integer = 0
        Dim bHierarchyPresent As Boolean
        Dim strFilter As String = ""


        Dim strHierarchyUniqueName, strMemberUniqueName As String

        Dim arTmp() As String
        Dim strMemberUniqueNameCaption, strHierarchyUniqueNameCaption As String
        Dim arTmpCaption() As String

        Try

            For Each gridRow As C1.Win.C1FlexGrid.Row In gridColors.Rows
                ' Same bounds as the sync methods: the header row and the last row are excluded.
                If gridRow.Index > 0 AndAlso gridRow.Index < gridColors.Rows.Count - 1 Then
                    ' For conditions starting with "5", the eighth field is the member part of the
                    ' member cell; for all other rows it is the conditions_string cell.
                    If Not gridColors.GetData(gridRow.Index, "conditions") Is Nothing AndAlso gridColors.GetData(gridRow.Index, "conditions").ToString.StartsWith("5") Then
                        strHierarchyUniqueName = ""
                        strMemberUniqueName = ""
                        ' A member value of "H|<>|M" gives hierarchy H and member M; a value
                        ' without the separator uses the whole text for both.
                        arTmp = Split(gridColors.GetData(gridRow.Index, "member"), "|<>|")
                        If arTmp.Length > 1 Then
                            strHierarchyUniqueName = arTmp(0)
                            strMemberUniqueName = arTmp(1)
                        Else
                            strHierarchyUniqueName = arTmp(0)
                            strMemberUniqueName = arTmp(0)
                        End If

                        ' Each record holds eight fields joined by "||" and ends with "||||", and
                        ' the colors are stored as ARGB integers.
                        strFilter = strFilter & String.Format("{0}||{1}||{2}||{3}||{4}||{5}||{6}||{7}||||", gridColors.GetData(gridRow.Index, "hierarchy"), strHierarchyUniqueName, gridColors.GetData(gridRow.Index, "mcaption"), CType(gridColors.GetData(gridRow.Index, "fore"), Drawing.Color).ToArgb().ToString, (CType(gridColors.GetData(gridRow.Index, "back"), Drawing.Color).ToArgb()).ToString, gridColors.GetData(gridRow.Index, "font"), gridColors.GetData(gridRow.Index, "conditions"), strMemberUniqueName)
                    Else
                        strHierarchyUniqueName = ""
                        strMemberUniqueName = ""
                        arTmp = Split(gridColors.GetData(gridRow.Index, "member"), "|<>|")
                        If arTmp.Length > 1 Then
                            strHierarchyUniqueName = arTmp(0)
                            strMemberUniqueName = arTmp(1)
                        Else
                            strHierarchyUniqueName = arTmp(0)
                            strMemberUniqueName = arTmp(0)
                        End If

                        strFilter = strFilter & String.Format("{0}||{1}||{2}||{3}||{4}||{5}||{6}||{7}||||", gridColors.GetData(gridRow.Index, "hierarchy"), strHierarchyUniqueName, gridColors.GetData(gridRow.Index, "mcaption"), CType(gridColors.GetData(gridRow.Index, "fore"), Drawing.Color).ToArgb().ToString, (CType(gridColors.GetData(gridRow.Index, "back"), Drawing.Color).ToArgb()).ToString, gridColors.GetData(gridRow.Index, "font"), gridColors.GetData(gridRow.Index, "conditions"), gridColors.GetData(gridRow.Index, "conditions_string"))

                    End If
                End If
            Next
            ' With no data rows, RowColors is stored as an empty string and DoIHaveRowColors as
            ' False.
            If String.IsNullOrEmpty(strFilter) = True Then
                strFilter = ""
                varTableStyle.SetValue("DoIHaveRowColors", False)
            Else
                ' Drops the final "||||", so records are separated by "||||" with no trailing one;
                ' two rows give "r1 fields||||r2 fields".
                strFilter = strFilter.Substring(0, strFilter.Length - 4)

                varTableStyle.SetValue("DoIHaveRowColors", True)
            End If
            varTableStyle.SetValue("RowColors", strFilter)
            varTableStyle.SetValue("HunameColors", hunameColors)
        Catch ex As Exception
            ' Any failure skips all three SetValue calls, so the previously stored row colors stay
            ' in place.
            MessageBox.Show("SetRowColors", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Action checkbox that SetActionCheckBoxesEnabled toggles along with the others.
    ''' </summary>
    Friend WithEvents ChkbAddFunction As System.Windows.Forms.CheckBox

#Region "    Form"

#End Region

End Class
