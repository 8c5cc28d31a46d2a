' Builds the dialog that creates or edits a query parameter. A private constructor sets up the
' controls, combo defaults, drag handlers on the substitution MDX editor, and colors. Each public
' constructor chains to it, then stores the parent (or the edited parameter), the edit mode, and
' calls the matching InitialiseControlState overload. OK checks the trimmed name against the
' parent's QueryParameters, requires criteria text when the time function is checked, then runs
' CheckValues; on success it sets mvarDialogOk and hides the form instead of closing it. The list
' buttons edit the substitution grid, keep row numbers in column 0 and re-evaluate OK through
' GetStatus.
#Region "Imports"

Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Interfaces
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Objects
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Forms.FormBase
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants
Imports GarroTix.Connectors.MSOlap80.Common.Definitions
Imports GarroTix.Common.Dialogs
Imports GarroTix.Controls
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80.Constants.HTMLHelp
Imports CubesPlayerResizeBar
Imports GarroTix.Forms

#End Region 'Imports

Partial Public Class DialogCreateQueryParameter
    Inherits FormBase.DialogPopupBaseNoTab
    Implements ILocalization

#Region "Control Declarations"

#End Region 'Control Declarations

#Region "Constants"

    Private TIME_SEPARATOR As String = "@TIME@"

#End Region

    ''' <summary>
    ''' Cleared by cmdReset together with the starting position and default value boxes.
    ''' </summary>
    Public selectedMdxFragmend As String = ""
    Public MDXcommandWithParameters As String = ""
    Public MDXcommandORiginal As String = ""
    Public pureMDX As String = ""
    Public tempMDX As String = ""
#Region "Private"

    ' Members.
    Private mvarSelectedLanguage As LanguageEnum = LanguageEnum.LanguageEnumDefault

#End Region 'Private 

#Region "Public Constructor"

    ''' <summary>New query dialog</summary>
    ''' <remarks>Callers must set parent</remarks>
    Private Sub New(Optional ByVal MySelectedLanguage As LanguageEnum = LanguageEnum.LanguageEnumDefault)
        MyBase.New()

        InitializeComponent()
        ' The flag is True only around the parameterless InitialiseControlState call and is
        ' lowered right after it.
        mvarFirstPass = True
        Me.SelectedLanguage = MySelectedLanguage

        mvarServerName = String.Empty

        'add any initialization after the InitializeComponent() call
        Me.InitialiseControlState()

        mvarFirstPass = False

        ' Both public constructors overwrite these references after chaining here, so Nothing
        ' stays only until they run.
        mvarParent = Nothing
        mvarQueryParameter = Nothing

        mvarSelectedServer = Nothing
        mvarSelectedCube = Nothing

        ' Add is the default; each public constructor replaces it with the caller's mode.
        mvarEditMode = EditModeEnum.EditModeAdd

        'Multiline editors dont trap return property of the dialog !!!
        Me.KeyPreview = True

        txtMdxCommand.IsReadOnly = True

        ButtonCreateLinkedParameter.Enabled = True

        ComboBoxAllow.Items.Add(My.Resources.CubePlayerLocalization.Z00045_SINGLE_ELEMENT_SELECTION)
        ComboBoxAllow.Items.Add(My.Resources.CubePlayerLocalization.Z00045_MULTIPLE_ELEMENT_SELECTION)
        ' Index 0 is the single element selection entry, since it is added first.
        ComboBoxAllow.SelectedIndex = 0

        cmbParameterDatatype.Enabled = True
        ' Setting index 0 needs each combo to already hold at least one item, or the assignment
        ' throws.
        ComboBoxFunction.SelectedIndex = 0
        ComboBoxLimit.SelectedIndex = 0

        btnImportList.Enabled = True

        'self initialization for dynamic move of OK and Cancel button
        ButtonOk.Left = 490
        ' The fixed positions leave the Cancel button 100 pixels to the right of OK.
        ButtonCancel.Left = 590
        ' The handlers are attached to the editor's active text area, not to the editor control
        ' itself.
        AddHandler txtParameterSubstitutionMDX.ActiveTextAreaControl.TextArea.DragOver, AddressOf txtParameterSubstitutionMDX_DragOver
        AddHandler txtParameterSubstitutionMDX.ActiveTextAreaControl.TextArea.DragDrop, AddressOf txtParameterSubstitutionMDX_DragDrop
        Me.ControlBox = True
        Me.MaximizeBox = True
        Me.MinimizeBox = True
        Me.ShowIcon = True
        ' Colors are applied here and again by each public constructor after its
        ' InitialiseControlState call, so the last call's settings are what show.
        InitColors()
    End Sub 'New

    ''' <summary>Used when creating a new query parameter</summary>
    Public Sub New(ByVal MyParent As QueryBase, ByVal MyEditMode As EditModeEnum, Optional ByVal MySelectedLanguage As LanguageEnum = LanguageEnum.LanguageEnumDefault)
        ' Chaining runs all of the private setup before the parent and mode are stored.
        Me.New(MySelectedLanguage)

        mvarParent = MyParent
        mvarEditMode = MyEditMode

        Me.InitialiseControlState(MyParent)

        cmdSelect.Enabled = True

        InitColors()

    End Sub 'New

    ''' <summary>Used when editing a queryparameter</summary>
    Public Sub New(ByVal MyQueryParameter As QueryParameter, ByVal MyEditMode As EditModeEnum, Optional ByVal MySelectedLanguage As LanguageEnum = LanguageEnum.LanguageEnumDefault)
        Me.New(MySelectedLanguage)

        mvarQueryParameter = MyQueryParameter
        ' The parent comes from the edited parameter, so the OK duplicate check searches the
        ' collection that holds it.
        mvarParent = mvarQueryParameter.Parent
        mvarEditMode = MyEditMode

        Me.InitialiseControlState(MyQueryParameter)

        cmdSelect.Enabled = True
        InitColors()
    End Sub 'New


#End Region 'Public Constructor

    ''' <summary>
    ''' Chooses a visual style from the exact runtime type of ToolStripManager.Renderer. Because the
    ''' test uses Is on types, a subclass of any listed renderer falls to Case Else. Any exception
    ''' only leaves a white background.
    ''' </summary>
    Private Sub InitColors()
        Try

            ' Cases are tested in order and the first True one wins.
            Select Case True

                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = VisualStyle.Office2007Black

                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)
                    Me.VisualStyle = VisualStyle.Office2007Black
                    ' The dark renderer keeps the Office2007Black style but greys the panels and
                    ' tab header so that white inactive tab text stays readable.
                    PanelTop.BackColor = Color.FromArgb(142, 142, 142)
                    PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
                    PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)
                    PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
                    tabMain.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.ElipticProfessionalBlue
                    tabMain.TextInactiveColor = Color.White
                    tabMain.BackColor = Color.FromArgb(142, 142, 142)

                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)
                    Me.VisualStyle = VisualStyle.Office2010Blue

                    PanelTop.BackColor = Color.FromArgb(232, 232, 232)
                    PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
                    PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
                    PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)
                    PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
                    tabMain.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.ElipticProfessionalCream
                    tabMain.TextInactiveColor = Color.Black
                    tabMain.BackColor = Color.FromArgb(232, 232, 232)

                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = VisualStyle.Windows7
                    Me.BackColor = Color.White

                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = VisualStyle.Office2010Blue

                Case Else
                    Me.VisualStyle = VisualStyle.Windows7
            End Select

            ' Runs after every branch, overriding any form back color a case set.
            Me.BackColor = Color.White

        Catch ex As Exception
            Me.BackColor = Color.White
        End Try

    End Sub


#Region "Event Handlers"
    ''' <summary>
    ''' Cancel only hides the form; mvarDialogOk False tells the caller nothing was accepted.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = False
        Me.Hide()
    End Sub 'OnButtonCancelClick


    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Try

            ' With no culture set, or with a culture other than the two tested, the
            ' default-language topic below is shown.
            If My.Resources.CubePlayerLocalization.Culture IsNot Nothing Then

                Dim running As String = My.Resources.CubePlayerLocalization.Culture.Name.ToString()
                Select Case True

                    ' Only the exact name hr-HR gets the Croatian topic; a neutral hr culture
                    ' falls through to the default.
                    Case (running = "hr-HR")
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.DialogQueryCreateParameterBounds, LanguageEnum.Croatian)
                        Exit Sub

                    Case (running = "")
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.DialogQueryCreateParameterBounds, LanguageEnum.LanguageEnumDefault)
                        Exit Sub

                End Select
            End If

            GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.DialogQueryCreateParameterBounds, LanguageEnum.LanguageEnumDefault)


        Catch ex As Exception


        End Try
    End Sub 'OnButtonHelpClick

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' With no parent or no parameter collection, OK does nothing and the dialog stays open.
        If mvarParent Is Nothing Then Exit Sub
        If mvarParent.QueryParameters Is Nothing Then Exit Sub

        Select Case mvarEditMode

            Case EditModeEnum.EditModeAdd
                ' In add mode any existing parameter with the trimmed name blocks the save.
                If mvarParent.QueryParameters.CheckingExistingItem(txtParameterName.Text.Trim) Then
                    MsgBox(My.Resources.CubePlayerLocalization.Z00001_NAME_EXIST)
                    Exit Sub
                End If

            Case EditModeEnum.EditModeEdit
                ' With zero or one parameter the check is skipped; otherwise the edited parameter
                ' is passed along with the trimmed name.
                If mvarParent.QueryParameters.Count >= 2 Then
                    Dim success As Boolean = mvarParent.QueryParameters.CheckingExistingItem(mvarQueryParameter, txtParameterName.Text.Trim)
                    If success = True Then
                        MsgBox(My.Resources.CubePlayerLocalization.Z00001_NAME_EXIST)
                        Exit Sub
                    End If
                End If
        End Select

        ' An empty criteria box blocks OK when the time function is checked; whitespace counts as
        ' text and passes.
        Dim time As Boolean = ((CheckBoxTimeFunction.Checked) AndAlso String.IsNullOrEmpty(TextBoxCriteria.Text))
        If time = True Then
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00052_DATE_FORMAT_MUST, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If


        ' If CheckValues fails, the form stays visible and mvarDialogOk keeps its previous value.
        Dim success1 As Boolean = CheckValues()
        If success1 = True Then
            mvarDialogOk = True
            Me.Hide()
        End If

        ' These members are reached through type names, so they are shared values. They revert to
        ' their defaults after every OK that passes the name and time checks, whether or not
        ' CheckValues succeeded.
        QueryEditParameter.CurrentCaption = QueryEditParameter.DefaultCaption
        QueryEditParameter.MdxParameterCurrentValue = QueryEditParameter.MdxParameterDefaultValue

        QueryParameter.CurrentCaption = QueryParameter.DefaultCaption
        QueryParameter.MdxParameterCurrentValue = QueryParameter.MdxParameterDefaultValue
    End Sub 'OnButtonOkClick

#End Region 'Event Handlers

    ''' <summary>
    ''' Redraw is turned off while the row is appended. The new row gets its own index in column 0:
    ''' with one fixed row and two data rows, Count goes from 3 to 4 and the new row is numbered 3.
    ''' </summary>
    Private Sub cmdListItemAdd_Click(ByVal MySender As Object, ByVal e As System.EventArgs) Handles cmdListItemAdd.Click
        With C1FlexSubstitutionList
            .Redraw = False
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
            .Refresh()
            .Redraw = True
        End With
        ' Re-evaluated so the OK button reflects the grid's new contents.
        ButtonOk.Enabled = GetStatus()
    End Sub 'cmdListItemAdd_Click

    Private Sub btnImportList_Click(ByVal MySender As Object, ByVal e As System.EventArgs) Handles btnImportList.Click
        Using MyImport As New FrmImportIntoList
            If MyImport.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then AddListItems(MyImport.Grid)
        End Using
    End Sub 'btnImportList_Click

    ''' <summary>
    ''' Appends each row of an imported sheet to the substitution list, numbered as
    ''' cmdListItemAdd numbers them: its first column is the displayed value and its second, or
    ''' the first again when the sheet has one column, the substitution value.
    ''' </summary>
    Friend Sub AddListItems(ByVal MySheet As C1.Win.C1FlexGrid.C1FlexGrid)
        ' The value column is the one after the first data column, capped at the last column. With
        ' one fixed column and three columns it is 2; with one fixed column and two columns,
        ' Min(2, 1) gives 1, the display column itself.
        Dim MyValueCol As Integer = System.Math.Min(MySheet.Cols.Fixed + 1, MySheet.Cols.Count - 1)
        With C1FlexSubstitutionList
            .Redraw = False
            For MyRow As Integer = MySheet.Rows.Fixed To MySheet.Rows.Count - 1
                ' Blank rows, such as the empty grid's own rows when nothing was imported, are skipped.
                If MySheet.Item(MyRow, MySheet.Cols.Fixed) Is Nothing Then Continue For
                .Rows.Count = .Rows.Count + 1
                .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                .Item(.Rows.Count - 1, 1) = MySheet.Item(MyRow, MySheet.Cols.Fixed)
                .Item(.Rows.Count - 1, 2) = MySheet.Item(MyRow, MyValueCol)
            Next
            .Refresh()
            .Redraw = True
        End With
        ButtonOk.Enabled = GetStatus()
    End Sub 'AddListItems

    Private Sub cmdListItemDelete_Click(ByVal MySender As Object, ByVal e As System.EventArgs) Handles cmdListItemDelete.Click
        With C1FlexSubstitutionList
            ' Row 0 is treated as the header, so nothing is removed unless a data row is selected.
            ' If the cursor is still on a data row afterwards, it moves to row 1, column 1.
            If .Row > 0 Then
                .RemoveItem(.Row)
                .Refresh()
                If .Row > 0 Then
                    .Row = 1
                    .Col = 1
                End If
            End If
            ' Renumbering keeps column 0 contiguous: deleting row 2 of rows 1, 2 and 3 leaves 1
            ' and 2.
            For curRow As Integer = 1 To .Rows.Count - 1
                .Item(curRow, 0) = CStr(curRow)
            Next curRow
            ButtonOk.Enabled = GetStatus()
        End With
    End Sub 'cmdListItemDelete_Click

    ''' <summary>
    ''' Clears the starting position, the default value and the stored fragment together, then
    ''' re-evaluates OK.
    ''' </summary>
    Private Sub cmdReset_Click(ByVal MySender As Object, ByVal e As System.EventArgs) Handles cmdReset.Click
        txtParameterStartingPosition.Text = ""
        txtParameterDefaultValue.Text = ""
        selectedMdxFragmend = ""
        ButtonOk.Enabled = GetStatus()
    End Sub 'cmdReset_Click

End Class 'DialogCreateQueryParameter
