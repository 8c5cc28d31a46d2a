''' <summary>
''' Lets the user pick an Excel file, lists its sheet names in cmbSheet, loads the chosen sheet into
''' Grid on Import, and closes with OK. Exceptions from loading go to GarroTix.Utility.Ostalo.E and
''' leave the form open.
''' </summary>
Public Class FrmImportIntoList
    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        ' Clearing FileName stops the dialog from reopening with the previous file already chosen.
        of1.FileName = ""
        of1.Filter = "Excel 2007|*.xlsx|Excel|*.xls"
        If of1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            txtFile.Text = of1.FileName
            Dim arr() As String = Grid.LoadExcelSheetNames(txtFile.Text)
            cmbSheet.SelectedIndex = -1
            cmbSheet.Items.Clear()
            cmbSheet.Items.AddRange(arr)
            ' With an empty workbook no sheet is selected, so a later Import click fails on
            ' SelectedItem.
            If arr.Length > 0 Then
                cmbSheet.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub Import(ByVal fileName As String, ByVal sheetName As String)
        Me.Enabled = False
        Try
            Grid.LoadExcel(fileName, sheetName)
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
        Me.Enabled = True
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' OK is returned whether or not an import ever succeeded.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        Try
            ' With no sheet selected, SelectedItem is Nothing and ToString throws, which the Catch
            ' below handles.
            Import(txtFile.Text, cmbSheet.SelectedItem.ToString)
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
    End Sub
End Class
