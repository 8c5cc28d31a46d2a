' Collects a target folder and file name for exporting to Excel or PDF, along with export options
' such as borders, row and column spanning, and an optional GIS column. The constructor fills in
' localized captions and the configured default folder. Text-change events then keep a preview
' label and the OK button's enabled state up to date. OK validates the name, builds the full path
' through ItemFile, offers to delete an existing file, then sets mvarDialogOk and hides the form.
' Because the form is hidden rather than closed, callers can still read ItemFile, OpenDocument,
' the span and border flags, ExportForGis and GisColumn afterwards.
Imports GarroTix.Connectors, GarroTix.Forms.FormBase
Imports System.IO


Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DialogFileLocation
    Inherits DialogPopupBaseNoTab

    ''' <summary>
    ''' The enum value chooses the extension in ItemFile and UpdateButtonStatus: Excel gives ".xls"
    ''' or ".xlsx" depending on the 2003 checkbox, and PDF gives ".pdf".
    ''' </summary>
    Public Enum FileTypeEnum
        Excel = 0
        PDF = 1
    End Enum

    Private mvarFiletype As FileTypeEnum
    Private mvarItemName As String
    Private mvarItemLocation As String
    ''' <summary>
    ''' Despite the name, this holds the localized "item created" caption plus a newline. It is used
    ''' only as a prefix for the preview label, never as a path.
    ''' </summary>
    Private mvarFileLocation As String
    Private mvarOpenDocument As Boolean
    ''' <summary>
    ''' The constructor sets this to True. OK sets it to False when no file exists, so after a
    ''' successful OK it is True only if an existing file was replaced or the check was skipped.
    ''' </summary>
    Private mvarAllowReplacing As Boolean = False
    ''' <summary>
    ''' The OK handler fills these three flags from the checkboxes. The two span flags are the
    ''' inverse of their "do not span" boxes.
    ''' </summary>
    Public ExcelBorderi As Boolean = False
    Public SpanRows As Boolean = True
    Public SpanColumns As Boolean = True
    ''' <summary>
    ''' Maps each GIS column key to its values. When this is Nothing, the GIS group box stays hidden
    ''' and ComboBox1 gets no keys from it.
    ''' </summary>
    Private varExposedColumns As Dictionary(Of String, List(Of String)) = Nothing

    Public Sub New(Optional ByVal MyFiltetype As FileTypeEnum = FileTypeEnum.Excel, Optional ByVal cols As Dictionary(Of String, List(Of String)) = Nothing)
        InitializeComponent()
        varExposedColumns = cols
        If varExposedColumns IsNot Nothing Then
            GroupBox1.Visible = True
            ' Index 0 of ComboBox2 means no GIS export. ExportForGis is True only for indexes
            ' above 0.
            ComboBox2.SelectedIndex = 0
            For Each item As KeyValuePair(Of String, List(Of String)) In varExposedColumns
                ComboBox1.Items.Add(item.Key)
            Next
        End If

        mvarFiletype = MyFiltetype
        mvarItemName = ""
        mvarItemLocation = FormMain.MainForm.CPConfiguration.ExcelFilePath
        mvarFileLocation = ""
        mvarAllowReplacing = True

        ' Any failure while loading resources or images is swallowed, and the affected controls
        ' keep their designer text. If the first resource fails, mvarFileLocation stays "".
        Try
            mvarFileLocation = My.Resources.CubePlayerLocalization.ELEMENT_ITEM_CREATED & vbNewLine
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_FILE_LOCATION_CAPTION
            PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_FILE_LOCATION_TITLE
            Labelname.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME
            LabelLocation.Text = My.Resources.CubePlayerLocalization.ELEMENT_LOCATION
            CheckBoxOpen.Text = My.Resources.CubePlayerLocalization.ELEMENT_OPEN_DOCUMENT_CREATED
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
            ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)
            Me.Icon = FormMain.MainForm.Icon
            CheckBoxBorderStyle.Text = My.Resources.CubePlayerLocalization.Z00063_EXCEL_BORDERS
            CheckBox1.Text = My.Resources.CubePlayerLocalization.Z00065_DO_NOT_SPAN_ROWS
            CheckBox2.Text = My.Resources.CubePlayerLocalization.Z00065_DO_NOT_SPAN_COLUMNS
            CheckBoxExportToExcel2003.Text = My.Resources.CubePlayerLocalization.Z00094_EXCEL_VERSION
        Catch ex As Exception

        End Try

        mvarOpenDocument = True

        txtItemLocation.Text = mvarItemLocation
        ' The name is still empty here, so the preview shows only the caption and the folder
        ' followed by a trailing backslash.
        lblItemLocation.Text = mvarFileLocation & mvarItemLocation & "\"
        txtItemName.Select()

        ' KeyPreview lets OnMeKeyDown see Enter, Escape and F1 before the focused child control
        ' handles them.
        Me.KeyPreview = True
    End Sub

    Private mvarLocation As String = ""
    ''' <summary>
    ''' The getter returns the last assigned value, not the text box's current content. A null or
    ''' empty value is stored but does not clear the text box.
    ''' </summary>
    Public Property Location() As String
        Get
            Location = mvarLocation
        End Get
        Set(ByVal Value As String)
            mvarLocation = Value
            If Not String.IsNullOrEmpty(Value) Then
                Me.txtItemLocation.Text = Value
            End If
        End Set
    End Property

    Private Sub OnButtonBrowseLocation(ByVal MySender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowse.Click

        Dim mvarDialogReturn As DialogResult
        ' If the folder dialog is cancelled, the current location text is left unchanged.
        mvarDialogReturn = BrowserSolution.ShowDialog
        If mvarDialogReturn = DialogResult.OK Then
            txtItemLocation.Text = BrowserSolution.SelectedPath
        End If
    End Sub

    '   Back to main screen
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        ' The form is hidden rather than closed, so its state stays readable by the caller.
        mvarDialogOk = False
        Me.Hide()
    End Sub

    '   Help
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        Try
            GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.DIALOG_ITEM_PROPERTIES, FormMain.MainForm.SelectedLanguage)
        Catch ex As Exception

        End Try

    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        Dim T As String = ""

        ' A blank name or path returns without any message, leaving the dialog open. ItemFile is
        ' blank only for an enum value outside Excel and PDF.
        If Me.ItemName = "" Then
            Exit Sub
        End If
        If Me.ItemFile = "" Then
            Exit Sub
        End If

        If Not Me.CheckItemName() Then
            Exit Sub
        End If

        If CheckBoxBorderStyle.Checked Then
            ExcelBorderi = True
        Else
            ExcelBorderi = False
        End If

        ' CheckBox1 and CheckBox2 mean "do not span", so a checked box turns spanning off.
        If CheckBox1.Checked Then
            SpanRows = False
        Else
            SpanRows = True
        End If

        If CheckBox2.Checked Then
            SpanColumns = False
        Else
            SpanColumns = True
        End If

        ' An existing file is only replaced after a Yes answer, and it is deleted here before the
        ' dialog closes. Answering No, or replacing being disallowed, keeps the dialog open.
        If File.Exists(Me.ItemFile) Then
            If mvarAllowReplacing Then
                T = My.Resources.CubePlayerLocalization.Z00061_OBJECT_EXISTS & vbNewLine
                T += My.Resources.CubePlayerLocalization.Z00032_WANT_TO_REPLACE_OBJECT
                If MessageBox.Show(T, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                    mvarAllowReplacing = True

                    'delete the file 
                    Try
                        ' The existence check is repeated just before deleting, because the file
                        ' may have disappeared while the question was on screen.
                        If File.Exists(Me.ItemFile) Then
                            File.Delete(Me.ItemFile)
                        End If
                    Catch ex As Exception
                        ' If the delete fails, for example because the file is open, the error is
                        ' shown and the dialog stays open.
                        MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End Try
                Else
                    Exit Sub
                End If
            Else
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_OBJECT_EXISTS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        Else
            mvarAllowReplacing = False
        End If

        mvarDialogOk = True
        Me.Hide()
    End Sub

    Private Sub OnTextBoxChanged(ByVal MySender As System.Object, ByVal e As System.EventArgs) Handles txtItemLocation.TextChanged, txtItemName.TextChanged
        Dim MyTextBox As TextBox
        Dim MyItemNameTextBox As Boolean

        ' Only a sender whose exact type is TextBox is handled. Subclasses of TextBox fail this
        ' type comparison.
        If Not MySender.GetType Is GetType(TextBox) Then
            Exit Sub
        End If
        MyTextBox = MySender
        MyItemNameTextBox = True

        ' MyItemNameTextBox is always True, so each branch is just an identity check against one
        ' box. The name is stored trimmed, but the location is stored as typed.
        If MyItemNameTextBox = (MyTextBox Is txtItemName) Then
            mvarItemName = txtItemName.Text.Trim
        ElseIf MyItemNameTextBox = (MyTextBox Is txtItemLocation) Then
            mvarItemLocation = txtItemLocation.Text
        Else
            Exit Sub
        End If

        'Updates the edit value 
        UpdateButtonStatus()
    End Sub

    '   Checks item name
    Private Function CheckItemName() As Boolean
        Dim MyItemName As String = txtItemName.Text.Trim
        ' These are the characters Windows forbids in file names. A name such as "Q1/Q2" contains
        ' '/', so the error is shown and False is returned.
        Dim InvalidCharacters() As Char = {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}

        If MyItemName.IndexOfAny(InvalidCharacters) = -1 Then
            Return True
        Else
            FormMain.MainForm.ErrorInvalidItemName()
            Return False
        End If
    End Function

    Private Sub UpdateButtonStatus()
        Dim enableOkButton As Boolean

        ' OK is enabled only when both the name and the location are non-blank after trimming. The
        ' preview is rebuilt on every call.
        enableOkButton = txtItemName.Text.Trim.Length > 0
        enableOkButton = enableOkButton And txtItemLocation.Text.Trim.Length > 0

        If mvarFiletype = FileTypeEnum.PDF Then
            lblItemLocation.Text = mvarFileLocation & txtItemLocation.Text & "\" & txtItemName.Text.Trim & ".pdf"
        ElseIf CheckBoxExportToExcel2003.Checked Then
            ' For Excel, the preview path follows the 2003 checkbox. For example, name "Sales" with the box
            ' checked ends in "\Sales.xls".
            lblItemLocation.Text = mvarFileLocation & txtItemLocation.Text & "\" & txtItemName.Text.Trim & ".xls"
        Else
            lblItemLocation.Text = mvarFileLocation & txtItemLocation.Text & "\" & txtItemName.Text.Trim & ".xlsx"
        End If

        ButtonOk.Enabled = enableOkButton
    End Sub

    Public ReadOnly Property ItemName() As String
        Get
            Return txtItemName.Text.Trim
        End Get
    End Property

    Public ReadOnly Property ItemLocation() As String
        Get
            Return txtItemLocation.Text.Trim
        End Get
    End Property

    ''' <summary>
    ''' The result is the trimmed location, a backslash, the trimmed name and an extension. For
    ''' example, location "C:\Out " with name " Sales " and the 2003 box unchecked gives
    ''' "C:\Out\Sales.xlsx".
    ''' </summary>
    Public ReadOnly Property ItemFile() As String
        Get
            Select Case mvarFiletype
                Case FileTypeEnum.Excel
                    If CheckBoxExportToExcel2003.Checked Then
                        Return ItemLocation & "\" & txtItemName.Text.Trim & ".xls"
                    Else
                        Return ItemLocation & "\" & txtItemName.Text.Trim & ".xlsx"
                    End If
                Case FileTypeEnum.PDF
                    Return ItemLocation & "\" & txtItemName.Text.Trim & ".pdf"
                Case Else
                    Return String.Empty
            End Select
        End Get
    End Property

    Public ReadOnly Property OpenDocument() As Boolean
        Get
            Return mvarOpenDocument
        End Get
    End Property

    Public Property AllowReplacing() As Boolean
        Get
            Return mvarAllowReplacing
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowReplacing = Value
        End Set
    End Property

    Public ReadOnly Property ExportForGis() As Boolean
        Get
            If ComboBox2.SelectedIndex > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property


    ''' <summary>
    ''' Returns a new dictionary holding at most one entry: the selected ComboBox1 key and its list.
    ''' It requires a ComboBox1 index above 0, and any exception yields the empty dictionary.
    ''' </summary>
    Public ReadOnly Property GisColumn() As Dictionary(Of String, List(Of String))
        Get
            Dim dic As Dictionary(Of String, List(Of String)) = Nothing
            Try
                dic = New Dictionary(Of String, List(Of String))
                If ComboBox2.SelectedIndex > -1 AndAlso ComboBox1.SelectedIndex > 0 Then
                    If varExposedColumns.ContainsKey(ComboBox1.SelectedItem.ToString) Then
                        dic.Add(ComboBox1.SelectedItem.ToString, varExposedColumns.Item(ComboBox1.SelectedItem.ToString))
                    End If
                End If
            Catch ex As Exception

            End Try
            Return dic
        End Get
    End Property

    Private Sub OnCheckBoxOpenCheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxOpen.CheckStateChanged
        ' OpenDocument follows this checkbox. Its value at construction is True, whatever the box
        ' initially shows.
        mvarOpenDocument = CheckBoxOpen.Checked
    End Sub

    Private Sub OnCheckBoxExportToExcel2003_Change(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxExportToExcel2003.CheckStateChanged
        ' Toggling the 2003 box refreshes the preview so that it shows the matching extension.
        UpdateButtonStatus()
    End Sub

    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter respects the OK button's enabled state, so the keyboard cannot submit a
                ' blank name or location.
                If Not ButtonOk.Enabled Then Exit Sub
                OnButtonOkClick(Nothing, EventArgs.Empty)

            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)

            Case Keys.F1
                OnButtonHelpClick(Nothing, EventArgs.Empty)
        End Select
    End Sub

    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged
        ' Choosing GIS export forces both "do not span" boxes on and locks them, so SpanRows and
        ' SpanColumns become False on OK. Switching back unlocks the boxes but leaves them
        ' checked.
        If ComboBox2.SelectedIndex > 0 Then
            CheckBox1.Checked = True
            CheckBox2.Checked = True
            CheckBox1.Enabled = False
            CheckBox2.Enabled = False
        Else
            CheckBox1.Enabled = True
            CheckBox2.Enabled = True
        End If
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click

    End Sub

    Private Sub ButtonDefaultLocation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDefaultLocation.Click
        ' Resetting the text raises TextChanged, which updates mvarItemLocation and the preview
        ' through OnTextBoxChanged.
        Me.txtItemLocation.Text = FormMain.MainForm.CPConfiguration.ExcelFilePath
    End Sub


End Class
End Namespace
