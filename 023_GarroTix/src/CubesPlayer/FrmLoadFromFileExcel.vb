' A dialog that lets the user choose an Excel workbook and one of its sheets, preview that sheet
' in Grid, and hand the chosen file and sheet back through public fields and properties.
' btnSelect_Click runs the file dialog, remembers the format and folder, stores the path and fills
' cmbSheet from the workbook's sheet names, and btnImport_Click then loads the chosen sheet
' through Import. When built with Caller "ExportToExcel", a checkbox is shown for reloading a
' saved path and sheet. For that reload, ExcelFilePathToLoad must be set before
' ExcelSheetNameToReplace, and the checkbox must already be checked, because the sheet setter
' reads both. Several setters write a private backing field and a public Replace* field together,
' so the caller can read either one.
Imports GarroTix
Imports C1.Win.C1FlexGrid
Imports GarroTixInteropAdomdFunctionSource.Basic

Namespace Global.CubesPlayer
Public Class FrmLoadFromFileExcel
    ''' <summary>
    ''' Set to True on every cmbSheet selection change and never reset to False in this form.
    ''' </summary>
    Public ReplaceExcelSheet As Boolean = False
    Public ReplaceExcelSheetName As String = ""
    Public ReplaceExcelFullPath As String = ""
    Public ReplaceExcelFileName As String = ""
    ''' <summary>
    ''' Holds "2007" or "2003". It decides which filter is listed first in the file dialog and is
    ''' updated from the filter the user picks.
    ''' </summary>
    Public LastExcel As String = "2007"
    Public LastFolder As String = ""
    Public mvarLastFile As String = ""
    Private mvarExcelFilePathToLoad As String = ""
    Private mvarExcelSheetNameToReplace As String = ""
    ''' <summary>
    ''' Only the property setter writes this field. The property getter reads the checkbox instead.
    ''' </summary>
    Private mvarDoWeHaveExcelSheetHasToReplaceSaveData As Boolean = False

#Region "Window Border Text"
    ''' <summary>
    ''' Stays True until MyText is first assigned, so only the form's original caption is ever
    ''' captured.
    ''' </summary>
    Private TT As Boolean = True
    Private mvarText As String = ""

#End Region

    ''' <summary>
    ''' True only while the sheet list is refilled after a dialog pick, and reset once the dialog
    ''' handling ends, even after an error.
    ''' </summary>
    Private LoadFileFromDialog As Boolean = False


    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        Dim Sheets() As String
        ' The dialog is preset to LastFile first, then ExcelFilePathToLoad, and otherwise to no
        ' file.
        If Not String.IsNullOrEmpty(LastFile) Then
            of1.FileName = LastFile
        ElseIf Not String.IsNullOrEmpty(ExcelFilePathToLoad) Then
            of1.FileName = ExcelFilePathToLoad
        Else
            of1.FileName = ""
        End If

        ' FilterIndex is 1-based and its meaning depends on which filter order was used here. The
        ' check below decodes it against this same order.
        If LastExcel = "2007" Then
            of1.Filter = "Excel 2007|*.xlsx|Excel|*.xls"
        Else
            of1.Filter = "Excel|*.xls|Excel 2007|*.xlsx"
        End If
        of1.InitialDirectory = LastFolder
        If of1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            LastFile = of1.FileName
            Try

                ' Example: if the filter begins "Excel 2007" and the user picks the second entry
                ' (*.xls), FilterIndex is 2, so LastExcel becomes "2003" and .xls is listed first
                ' next time.
                If of1.Filter.StartsWith("Excel 2007") Then
                    If of1.FilterIndex = 1 Then
                        LastExcel = "2007"
                    ElseIf of1.FilterIndex = 2 Then
                        LastExcel = "2003"
                    End If
                Else
                    If of1.FilterIndex = 1 Then
                        LastExcel = "2003"
                    ElseIf of1.FilterIndex = 2 Then
                        LastExcel = "2007"
                    End If
                End If


                ' Removes the file name and its separator. For "C:\Data\Book.xlsx" (17 chars) and
                ' "Book.xlsx" (9), Substring(0, 17-9-1=7) gives "C:\Data".
                LastFolder = of1.FileName.Substring(0, of1.FileName.Length - of1.SafeFileName.Length - 1)
                txtFile.Text = of1.FileName
                ReplaceExcelFileName = of1.SafeFileName
                ExcelFileNameToReplace = of1.SafeFileName
                ReplaceExcelFullPath = of1.FileName
                ' This setter also updates LastFile and txtFile, so the sheet lookup below reads
                ' the same path.
                ExcelFilePathToLoad = of1.FileName

                ' Any failure reading the workbook jumps to the Catch, which shows the message and
                ' any inner exception.
                Sheets = Grid.LoadExcelSheetNames(txtFile.Text)
                LoadFileFromDialog = True
                cmbSheet.Items.Clear()
                cmbSheet.Items.AddRange(Sheets)
                If Sheets.Length > 0 Then
                    ' Selecting an item raises SelectedIndexChanged, and its handler also sets
                    ' ReplaceExcelSheetName and ReplaceExcelSheet.
                    cmbSheet.SelectedIndex = 0
                    ReplaceExcelSheetName = cmbSheet.SelectedItem.ToString
                End If

            Catch ex As Exception
                Dim sInnerEx As String = ""
                Dim sErrEx As String = ""
                If Not (ex.InnerException Is Nothing) Then
                    sInnerEx = ex.InnerException.ToString
                End If
                If Not (ex.Message Is Nothing) Then
                    sErrEx = ex.Message.ToString
                End If
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00021_ERROR_LOADING_EXCEL & ":" & vbCrLf & vbCrLf & sErrEx & vbCrLf & vbCrLf & sInnerEx, _
                                "CubePlayer", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
            End Try
            LoadFileFromDialog = False
        End If

    End Sub

    Public Property ExcelFilePathToLoad() As String
        Get
            Return mvarExcelFilePathToLoad
        End Get
        Set(ByVal value As String)
            mvarExcelFilePathToLoad = value
            LastFile = value
            txtFile.Text = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the public ReplaceExcelSheetName rather than the backing field, so later
    ''' combo selections show through it.
    ''' </summary>
    Public Property ExcelSheetNameToReplace() As String
        Get
            Return ReplaceExcelSheetName
        End Get
        Set(ByVal value As String)
            Dim Sheets() As String
            mvarExcelSheetNameToReplace = value
            ReplaceExcelSheetName = value

            ' The value may hold names joined by "||". For example, "Data||Summary" fills the
            ' combo with two items and selects "Data" until the block below replaces them from the
            ' file.
            If (chkSaveThisPathDefinition.Checked AndAlso Not String.IsNullOrEmpty(mvarExcelFilePathToLoad) AndAlso Not String.IsNullOrEmpty(value)) Then
                Dim sheetList As String() = Split(value, "||")
                cmbSheet.Items.Clear()
                cmbSheet.Items.AddRange(sheetList)
                cmbSheet.SelectedIndex = 0
            End If

            ' Runs only when the checkbox is checked and a path has already been set. Otherwise
            ' the checkbox is cleared.
            If (chkSaveThisPathDefinition.Checked AndAlso Not String.IsNullOrEmpty(mvarExcelFilePathToLoad)) Then
                If System.IO.File.Exists(mvarExcelFilePathToLoad) Then
                    ' The grid is loaded with the stored sheet name before the combo is rebuilt
                    ' from the workbook.
                    Import(mvarExcelFilePathToLoad, mvarExcelSheetNameToReplace)

                    ' txtFile.Text holds the same path because the ExcelFilePathToLoad setter
                    ' wrote it there.
                    Sheets = Grid.LoadExcelSheetNames(txtFile.Text)
                    cmbSheet.Items.Clear()
                    cmbSheet.Items.AddRange(Sheets)

                    If cmbSheet.Items.Count > 0 Then
                        Dim SetItemFinded As Boolean = False
                        Dim I As Integer
                        For I = 0 To cmbSheet.Items.Count - 1
                            ' Matches on exact text. Selecting the match raises
                            ' SelectedIndexChanged, which refreshes ReplaceExcelSheetName.
                            If TypeOf (cmbSheet.Items(I)) Is String AndAlso DirectCast(cmbSheet.Items(I), String) = mvarExcelSheetNameToReplace Then
                                cmbSheet.SelectedIndex = I
                                SetItemFinded = True
                                Exit For
                            End If
                        Next


                        ' On a miss, both sheet names are cleared and the checkbox is unchecked,
                        ' so the caller sees no saved definition.
                        If Not SetItemFinded Then
                            MessageBox.Show("Cannot find specifyed Excel sheet:" & vbCrLf & vbCrLf & "          " & mvarExcelSheetNameToReplace, _
                                            "CubePlayer", _
                                            MessageBoxButtons.OK, MessageBoxIcon.Warning)

                            ReplaceExcelSheetName = ""
                            mvarExcelSheetNameToReplace = ""
                            chkSaveThisPathDefinition.Checked = False

                        End If
                    End If
                Else
                    MessageBox.Show("Cannot find specifyed file:" & vbCrLf & vbCrLf & "          " & mvarExcelFilePathToLoad, _
                                    "CubePlayer", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    ReplaceExcelSheetName = ""
                    mvarExcelSheetNameToReplace = ""
                    chkSaveThisPathDefinition.Checked = False
                End If
            Else
                ' Unchecking raises CheckedChanged, which passes False back through
                ' DoWeHaveExcelSheetHasToReplaceSaveData. That setter only stores it.
                chkSaveThisPathDefinition.Checked = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter reflects the checkbox directly. The setter can check the box but never unchecks
    ''' it.
    ''' </summary>
    Public Property DoWeHaveExcelSheetHasToReplaceSaveData() As Boolean
        Get
            Return chkSaveThisPathDefinition.Checked
        End Get
        Set(ByVal value As Boolean)
            mvarDoWeHaveExcelSheetHasToReplaceSaveData = value
            If value Then
                chkSaveThisPathDefinition.Checked = value
            End If
        End Set
    End Property

    Public Sub New(Optional ByVal Caller As String = "")
        InitializeComponent()
        Dim RibbonStyle As String = ""

        ' Only this caller value makes the save-definition checkbox visible and enabled.
        If Caller = "ExportToExcel" Then
            chkSaveThisPathDefinition.Text = My.Resources.CubePlayerLocalization.Z00022_EXPORT_SAVE_SHEET_DEFINITION
            chkSaveThisPathDefinition.Enabled = True
            chkSaveThisPathDefinition.Visible = True
        Else
            chkSaveThisPathDefinition.Enabled = False
            chkSaveThisPathDefinition.Visible = False
        End If
        InitColors()
    End Sub

    Private Sub InitColors()
        Try
            Select True
                ' Select True runs the first Case whose comparison is True, matching the exact
                ' type of the current global ToolStrip renderer.
                Case GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer) Is Windows.Forms.ToolStripManager.Renderer.GetType
                    VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer) Is Windows.Forms.ToolStripManager.Renderer.GetType
                    VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer) Is Windows.Forms.ToolStripManager.Renderer.GetType
                    VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                Case GetType(CubesPlayer.Office2007Renderer.Office2007Renderer) Is Windows.Forms.ToolStripManager.Renderer.GetType
                    VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                    Me.BackColor = Drawing.Color.White
                Case GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer) Is Windows.Forms.ToolStripManager.Renderer.GetType
                    VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                Case Else
                    VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            End Select

            ' White is applied after every branch and again in the Catch, so a renderer lookup
            ' failure still leaves a white form.
            Me.BackColor = Drawing.Color.White
        Catch ex As Exception
            Me.BackColor = Drawing.Color.White
        End Try
    End Sub
    Public Property LastFile() As String
        Get
            Return mvarLastFile
        End Get
        Set(ByVal value As String)
            mvarLastFile = value
            txtFile.Text = value
        End Set
    End Property

    ''' <summary>
    ''' The form is disabled while loading. Load errors are shown and it is always re-enabled.
    ''' </summary>
    Private Sub Import(ByVal fileName As String, ByVal sheetName As String)
        ' Disabling the form blocks clicks while the grid reads the file.
        Me.Enabled = False
        Try
            Grid.LoadExcel(fileName, sheetName)
            ' MyText keeps only the first caption. With a caption "Load" and 11 rows, the title
            ' becomes "Load (10)". A later import with 6 rows gives "Load (5)", not "Load (10)
            ' (5)".
            MyText = Me.Text
            ' One row is subtracted for the header row, which is made fixed below.
            Me.Text = MyText & " (" & CStr(Grid.Rows.Count - 1) & ")"
            Grid.AllowSorting = AllowSortingEnum.None
            Grid.Rows.Fixed = 1
        Catch ex As Exception
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00021_ERROR_LOADING_EXCEL & ":" & vbCrLf & vbCrLf & ex.Message, _
                            "CubePlayer", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
        End Try
        Me.Enabled = True
    End Sub

    Private Property MyText() As String
        Get
            Return mvarText
        End Get
        Set(ByVal value As String)
            ' Assignments after the first are ignored, because TT is cleared on the first one.
            If TT Then
                TT = False
                mvarText = value
            End If
        End Set
    End Property

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Setting DialogResult tells the caller that the user confirmed the chosen file and sheet.
        Me.DialogResult = Windows.Forms.DialogResult.OK

        Me.Close()
    End Sub

    Private Sub cmbsheet_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSheet.SelectedIndexChanged
        Dim r As String = ""

        ' Keeps the public sheet name in step with whatever the user or code selects. It also
        ' marks that a sheet was chosen.
        ReplaceExcelSheetName = cmbSheet.SelectedItem.ToString
        ReplaceExcelSheet = True

    End Sub

    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        Try
            ' Exceptions raised here, for example when nothing is selected in cmbSheet, are caught
            ' with no message. Import reports its own load errors.
            Import(txtFile.Text, cmbSheet.SelectedItem.ToString)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub chkSaveThisPathDefinition_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSaveThisPathDefinition.CheckedChanged
        ' Passes every checkbox change into the backing field through the property setter.
        DoWeHaveExcelSheetHasToReplaceSaveData = chkSaveThisPathDefinition.Checked

    End Sub

    Private Sub txtFile_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFile.TextChanged

    End Sub

    Private mvarExcelFileNameToReplace As String = ""
    ''' <summary>
    ''' Each set also copies the value into the public ReplaceExcelFileName, just as btnSelect_Click
    ''' sets both.
    ''' </summary>
    Public Property ExcelFileNameToReplace() As String
        Get
            Return mvarExcelFileNameToReplace
        End Get
        Set(ByVal value As String)
            mvarExcelFileNameToReplace = value
            ReplaceExcelFileName = value
        End Set
    End Property
End Class
End Namespace
