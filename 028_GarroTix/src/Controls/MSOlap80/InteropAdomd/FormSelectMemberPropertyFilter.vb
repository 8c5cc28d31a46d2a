' Builds a filter on one member property out of grid rows, each holding a connector, a comparison
' operator and a value. It shows the filter as text and, on OK, writes the rows back into the
' ParserMemberProperty given to the constructor. The constructor sets captions, builds the
' four-column grid and replays any FilterConditions already on the property as rows. After that,
' the Add, Remove and Clear labels, grid edits and the Excel load button change the rows, and each
' change rebuilds txtExpression through PrepareFilterExpression and sets OK through CheckValues,
' unless blockChecking is set. The caller may set a pipe-joined list of values to choose from,
' then read mvarDialogOk and FilterExpression once the form hides.
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace Controls.MSOlap80.InteropAdomd
Public Class FormSelectMemberPropertyFilter
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region " Members "

    ''' <summary>
    ''' Limit on data rows for the Add Filter label only: with the header plus three rows,
    ''' Rows.Count - 1 is 3, and 3 &lt; 3 disables the label.
    ''' </summary>
    Private Const MAX_FILTER_CONDITIONS As Integer = 3
    ''' <summary>
    ''' Grid column indices. Column 0 is the fixed column holding the row number. Row 0 is the fixed
    ''' header, so condition N sits in grid row N.
    ''' </summary>
    Private Const COLUMN_NUMBER As Integer = 0
    Private Const COLUMN_LOGICAL_CONNECTOR As Integer = 1
    Private Const COLUMN_LOGICAL_CONDITION As Integer = 2
    Private Const COLUMN_PROPERTY_VALUE As Integer = 3

    ''' <summary>
    ''' Connector text for the first data row, which has no preceding condition to join to.
    ''' </summary>
    Private Const VALUE_UNDEFINED As String = ""
    ''' <summary>
    ''' Property being filtered. The constructor stores it, and PrepareMemberProperty replaces its
    ''' FilterConditions on OK.
    ''' </summary>
    Private mvarParserMemberProperty As Parser.ParserMemberProperty
    ''' <summary>
    ''' Choices offered in the value column's drop-down, held as one string with the items separated
    ''' by "|". BeforeEdit hands it to the grid as the ComboList.
    ''' </summary>
    Private mvarMemberPropertyList As String
    ''' <summary>
    ''' Stays True until a setter gets a non-empty MemberPropertyList or LoadFile runs. While True,
    ''' SetParameters suppresses grid events, and LoadFile skips its confirmation prompt.
    ''' </summary>
    Private firstPass As Boolean = True
    ''' <summary>
    ''' While True, adding rows and cell events do not rebuild the expression or recheck OK. It
    ''' starts True so that the grid's events while InitializeComponent builds it, before the
    ''' member property is set, do nothing.
    ''' </summary>
    Private blockChecking As Boolean = True

#End Region

#Region " Construction / Destruction "

    ''' <summary>
    ''' InitailiseControlState depends on mvarParserMemberProperty, so the field must be set before
    ''' that call. blockChecking is cleared before the call, so SetParameters decides for itself
    ''' whether to suppress checks while it replays conditions.
    ''' </summary>
    Public Sub New(ByRef MyParserMemberProperty As Parser.ParserMemberProperty)
        MyBase.New()
        InitializeComponent()
        blockChecking = False
        mvarMemberPropertyList = ""
        mvarParserMemberProperty = MyParserMemberProperty
        InitailiseControlState()
        ' Lets the form see Enter and Escape in OnFormKeyDown before the focused control handles
        ' them.
        Me.KeyPreview = True
        LabelAddFilter.Select()
    End Sub

#End Region

#Region " Overridden Panel Button Methods "

    ''' <summary>
    ''' User has pressed the Cancel button. Close the window.
    ''' </summary>
    ''' <param name="MySender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        ' Hide rather than Close keeps the form and its controls in place, so the caller can still
        ' read mvarDialogOk and FilterExpression.
        mvarDialogOk = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Display window-specific help.
    ''' </summary>
    ''' <param name="MySender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        ' Help exceptions are swallowed, so a missing help file or topic does not stop the dialog.
        Try
            If My.Resources.CubePlayerLocalization.Culture IsNot Nothing Then

                ' Only the exact culture names listed pick a translated help. An empty name, any
                ' other culture, or no culture at all falls back to English.
                Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString

                    Case "hr-HR" : HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.HTML_ID_CHOOSE_MEMBER_PROPERTY_FILTER, LanguageEnum.LanguageCroatian)
                    Case "de-DE" : HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.HTML_ID_CHOOSE_MEMBER_PROPERTY_FILTER, LanguageEnum.LanguageGerman)
                    Case "es-ES" : HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.HTML_ID_CHOOSE_MEMBER_PROPERTY_FILTER, LanguageEnum.LanguageSpanish)
                    Case "fr-FR" : HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.HTML_ID_CHOOSE_MEMBER_PROPERTY_FILTER, LanguageEnum.LanguageFrench)
                    Case "" : HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.HTML_ID_CHOOSE_MEMBER_PROPERTY_FILTER, LanguageEnum.LanguageEnglish)

                    Case Else : HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.HTML_ID_CHOOSE_MEMBER_PROPERTY_FILTER, LanguageEnum.LanguageEnglish)

                End Select
            Else : HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.HTML_ID_CHOOSE_MEMBER_PROPERTY_FILTER, LanguageEnum.LanguageEnglish)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' User has pressed the Ok button. Close the window.
    ''' </summary>
    ''' <param name="MySender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        ' Copies the grid rows into the property's FilterConditions before the dialog reports
        ' success.
        PrepareMemberProperty()
        mvarDialogOk = True
        Me.Hide()
    End Sub

#End Region

#Region " Substitution Control Event Hanling "
    ''' <summary>
    ''' Also called directly by SetParameters with Nothing as sender, which is why the expression
    ''' rebuild at the end is gated on blockChecking.
    ''' </summary>
    Private Sub OnLabelAddFilter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelAddFilter.Click
        With C1FlexMemberFilter
            .Redraw = False
            ' The new row's index is Rows.Count - 1 after the increment. For example, with only
            ' the header (Count 1) it becomes row 1 and is numbered 1.
            .Rows.Count += 1
            .Item(.Rows.Count - 1, COLUMN_NUMBER) = .Rows.Count - 1

            Dim MyRow As Integer = .Rows.Count - 1
            ' Row 1 is the first condition and gets no connector. BeforeEdit also stops that cell
            ' from being edited. Later rows default to AND.
            If MyRow = 1 Then
                .Item(MyRow, COLUMN_LOGICAL_CONNECTOR) = VALUE_UNDEFINED
            Else
                .Item(MyRow, COLUMN_LOGICAL_CONNECTOR) = "AND"
            End If

            .Item(MyRow, COLUMN_LOGICAL_CONDITION) = "="
            ' The empty value keeps OK disabled through CheckValues until the user types or picks
            ' a value.
            .Item(MyRow, COLUMN_PROPERTY_VALUE) = ""
            .Row = MyRow
            .Refresh()
            .Redraw = True
        End With

        LabelAddFilter.Enabled = Me.C1FlexMemberFilter.Rows.Count - 1 < MAX_FILTER_CONDITIONS
        LabelRemoveFilter.Enabled = True
        LabelClearAllFilters.Enabled = True
        If blockChecking = False Then
            PrepareFilterExpression()
            CheckValues()
        End If
    End Sub

    Private Sub OnLabelClearAllFilters(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelClearAllFilters.Click
        ' Leaving one row keeps only the header and drops every condition.
        C1FlexMemberFilter.Rows.Count = 1
        LabelAddFilter.Enabled = True
        LabelRemoveFilter.Enabled = False
        LabelClearAllFilters.Enabled = False
        PrepareFilterExpression()
        CheckValues()
    End Sub

    Private Sub OnLabelRemoveFilter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelRemoveFilter.Click
        With C1FlexMemberFilter
            ' Row 0 is the header, so nothing is removed when the cursor is on it.
            If .Row > 0 Then
                .RemoveItem(.Row)
                .Refresh()
                ' After the removal the cursor moves back to the first condition's connector cell,
                ' as long as a data row is still selected.
                If .Row > 0 Then
                    .Row = 1
                    .Col = 1
                End If
            End If
            ' Renumbers the remaining rows 1..n. A row that moves up to row 1 keeps its connector
            ' text in the cell, but PrepareFilterExpression never reads row 1's connector.
            For Ctr As Integer = 1 To .Rows.Count - 1
                .Item(Ctr, COLUMN_NUMBER) = CStr(Ctr)
            Next Ctr
        End With

        LabelAddFilter.Enabled = Me.C1FlexMemberFilter.Rows.Count - 1 < MAX_FILTER_CONDITIONS
        LabelRemoveFilter.Enabled = Me.C1FlexMemberFilter.Rows.Count > 1
        LabelClearAllFilters.Enabled = Me.C1FlexMemberFilter.Rows.Count > 1

        PrepareFilterExpression()
        CheckValues()
    End Sub

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Turns the collection into the pipe-separated choice list. A non-empty collection also clears
    ''' firstPass, which makes a later LoadFile ask before clearing rows.
    ''' </summary>
    Public WriteOnly Property MemberPropertyList() As GarroTix.Strings.StringCollection
        Set(ByVal value As GarroTix.Strings.StringCollection)
            Dim ArrayPrepearationValue() As String
            mvarMemberPropertyList = ""
            If value Is Nothing Then
            ElseIf value.Count < 0 Then
            Else
                ' For Count 0 this gives an empty array, so the joined list is empty and firstPass
                ' is left unchanged.
                ReDim ArrayPrepearationValue(value.Count - 1)
                If value.Count > 0 Then firstPass = False
                For Ctr As Integer = 0 To value.Count - 1
                    ArrayPrepearationValue(Ctr) = value(Ctr)
                Next
                mvarMemberPropertyList = Join(ArrayPrepearationValue, "|")
                mvarMemberPropertyList = Microsoft.VisualBasic.Strings.Left(mvarMemberPropertyList, Len(mvarMemberPropertyList))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Fills the same choice list as MemberPropertyList but leaves firstPass alone, so whether
    ''' LoadFile prompts is unaffected.
    ''' </summary>
    Public WriteOnly Property MemberPropertyListFromFile() As GarroTix.Strings.StringCollection
        Set(ByVal value As GarroTix.Strings.StringCollection)
            Dim ArrayPrepearationValue() As String
            mvarMemberPropertyList = ""

            If value Is Nothing Then
            ElseIf value.Count <= 0 Then
            Else
                ReDim ArrayPrepearationValue(value.Count - 1)
                For Ctr As Integer = 0 To value.Count - 1
                    ArrayPrepearationValue(Ctr) = value(Ctr)
                Next
                mvarMemberPropertyList = Join(ArrayPrepearationValue, "|")
                mvarMemberPropertyList = Microsoft.VisualBasic.Strings.Left(mvarMemberPropertyList, Len(mvarMemberPropertyList))
            End If
        End Set
    End Property

    ''' <summary>
    ''' txtExpression holds line breaks around each connector. Replacing each one with a space gives
    ''' one line, e.g. `P = "A"`, CR LF, "OR", CR LF, ` P &lt;&gt; "B"` becomes `P = "A" OR  P
    ''' &lt;&gt; "B"`.
    ''' </summary>
    Public ReadOnly Property FilterExpression() As String
        Get
            Return Replace(txtExpression.Text, vbCrLf, " ")
        End Get
    End Property


#End Region

#Region " Private Processing "

    ''' <summary>
    ''' Initialise the state of various controls
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitailiseControlState()
        ' Captions come from localized resources. A failure there is swallowed, so the grid setup
        ' below still runs.
        Try
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_SELECT_MP_FILTER_CAPTION
            PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_SELECT_MP_FILTER_TITLE

            Me.LabelAddFilter.Text = My.Resources.CubePlayerLocalization.ELEMENT_ADD_FILTER
            Me.LabelClearAllFilters.Text = My.Resources.CubePlayerLocalization.ELEMENT_CLEAR_ALL_FILTERS
            Me.LabelFilterConditions.Text = My.Resources.CubePlayerLocalization.ELEMENT_FILTER_CONDITIONS
            Me.LabelFilterExpression.Text = My.Resources.CubePlayerLocalization.ELEMENT_FILTER_EXPRESSION
            Me.LabelMemberPropertyName.Text = My.Resources.CubePlayerLocalization.ELEMENT_MEMBER_PROPERTY_NAME
            Me.LabelRemoveFilter.Text = My.Resources.CubePlayerLocalization.ELEMENT_REMOVE_FILTER

            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
        Catch ex As Exception
        End Try

        ' If no member property has been supplied, don't do anything
        If mvarParserMemberProperty Is Nothing Then
            ' With no property there is nothing to name or filter, so the grid is not built and
            ' the conditions are not replayed.
            Exit Sub
        End If

        ' Setup the standard controls
        txtMemberProperty.Text = mvarParserMemberProperty.DisplayName

        ' Setup the substitution controls
        InitSubstitutionGrid()
        ' Must follow InitSubstitutionGrid, because replaying conditions adds rows to the
        ' header-only grid built there.
        SetParameters()
        ButtonLoad.Text = "MS Excel"

        ButtonOk.Enabled = True
    End Sub

    ''' <summary>
    ''' Resets the grid to a header row and the fixed number column, with no conditions. Only Add
    ''' Filter starts enabled, since there is nothing to remove or clear.
    ''' </summary>
    Private Sub InitSubstitutionGrid()
        Me.LabelAddFilter.Enabled = True
        Me.LabelRemoveFilter.Enabled = False
        Me.LabelClearAllFilters.Enabled = False

        ' prepare the tabel of substitutions
        Dim RowStyle As C1.Win.C1FlexGrid.CellStyle = Me.C1FlexMemberFilter.Styles.Add("FixedRow")
        Dim TempBackColor As Color
        RowStyle.Font = New Font(Me.C1FlexMemberFilter.Font, FontStyle.Regular)
        RowStyle.BackColor = Color.DarkBlue
        RowStyle.ForeColor = Color.White
        RowStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

        Dim ColumnStyle As C1.Win.C1FlexGrid.CellStyle = Me.C1FlexMemberFilter.Styles.Add("FixedCol")
        ColumnStyle.Font = New Font(Me.C1FlexMemberFilter.Font, FontStyle.Regular)
        ColumnStyle.BackColor = Color.DarkBlue
        ColumnStyle.ForeColor = Color.White
        ColumnStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

        With C1FlexMemberFilter            ' start of With

            .Redraw = False                           ' Turn off Grid redrawing until all cells are updated
            .Rows.Count = 0                       ' Set to 0 so Cols property can be changed
            .Rows.Fixed = 0
            .Cols.Count = 0                           ' Set to 0 so Rows property can be changed
            .Cols.Fixed = 0

            ' First we clear the grid. We do this so that if we already have a set of columns
            ' showing and then we have been asked to show a new set of columns in a 
            ' different place on the screen then the old columns do not remain in the grid.
            .Clear()  ' clears contents of cells
            .Styles.Clear()  ' Clear styles for C1FlexGridBase

            TempBackColor = System.Drawing.Color.LightBlue
            .Styles.EmptyArea.BackColor = TempBackColor

            ' Rows.Fixed = 1 makes row 0 the header and Cols.Fixed = 1 makes column 0 the number
            ' column. RowColChange relies on both to keep them from being edited.
            .Rows.Count = 1 ' initially just show the header row
            .Cols.Count = 4
            .Rows.Fixed = 1
            .Cols.Fixed = 1

            .Cols(0).Width = 30
            .Cols(1).Width = 100
            .Cols(2).Width = 95
            .Cols(3).Width = 300

            .Rows(0).Style = RowStyle
            .Cols(0).Style = ColumnStyle

            .Item(0, COLUMN_NUMBER) = My.Resources.CubePlayerLocalization.Z0008_NO
            .Item(0, COLUMN_LOGICAL_CONNECTOR) = My.Resources.CubePlayerLocalization.Z0008_CONDITION
            .Item(0, COLUMN_LOGICAL_CONDITION) = My.Resources.CubePlayerLocalization.Z0008_OPERATOR
            .Item(0, COLUMN_PROPERTY_VALUE) = My.Resources.CubePlayerLocalization.Z0008_EXPRESSION

            ' These texts must match the strings that PrepareMemberProperty parses and
            ' SetParameters writes, or a picked choice would not map to a connector or operator.
            .Cols(COLUMN_LOGICAL_CONNECTOR).ComboList = "AND|OR|AND NOT|OR NOT"
            .Cols(COLUMN_LOGICAL_CONDITION).ComboList = "<|<=|=|>=|>|<>"

            .Refresh()                       ' redraw the grid
            .Redraw = True                      ' Turn grid redrawing on, data has been updated

        End With                          ' end of With

    End Sub

    ''' <summary>
    ''' OK is enabled only when every condition row has a non-empty value. With no rows it stays
    ''' enabled, which lets the user accept an empty filter. A cell never filled converts to
    ''' Nothing, which VB compares equal to "", so it also counts as empty.
    ''' </summary>
    Private Sub CheckValues()
        Dim IsOk As Boolean = True
        If C1FlexMemberFilter.Rows.Count > 1 Then
            For Ctr As Integer = 1 To C1FlexMemberFilter.Rows.Count - 1
                IsOk = IsOk And Not (CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_PROPERTY_VALUE)) = "")
            Next Ctr
        End If
        ButtonOk.Enabled = IsOk
    End Sub

    ''' <summary>
    ''' Rebuilds the filter text from every grid row and shows it in txtExpression. The first row
    ''' gives `&lt;name&gt; &lt;op&gt; "&lt;value&gt;"`. Each later row adds a line break, its
    ''' connector, another line break, then ` &lt;name&gt; &lt;op&gt; "&lt;value&gt;"`. With no rows
    ''' it shows the localized no-filter text instead.
    ''' </summary>
    Private Sub PrepareFilterExpression()
        Dim HierarchyName As String = "", Logic As String = ""

        If C1FlexMemberFilter.Rows.Count > 1 Then

            ' Parent-child hierarchies name the property as the hierarchy plus the bracketed
            ' property name. For example, a HierarchyUniqueName of [Employees] and a Name of Title
            ' give [Employees].[Title]. Other hierarchies use PropertyUniqueName as it stands.
            If mvarParserMemberProperty.Level.Heirarchy.IsParentChildHierarchy Then
                HierarchyName = mvarParserMemberProperty.HierarchyUniqueName & ".[" & mvarParserMemberProperty.Name & "]"

                For Ctr As Integer = 1 To C1FlexMemberFilter.Rows.Count - 1
                    If Ctr = 1 Then
                        ' In the first case, we only have the name of the member property plus
                        ' the condition followed by the value
                        Logic = HierarchyName
                        Logic &= " " & CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_LOGICAL_CONDITION))
                        Logic &= " """ & CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_PROPERTY_VALUE)) & """"
                    Else
                        ' Row 1's connector is never read here, so whatever it holds after a
                        ' removal does not reach the text.
                        Logic &= vbCrLf & CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_LOGICAL_CONNECTOR)) & vbCrLf
                        Logic &= " " & HierarchyName
                        Logic &= " " & CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_LOGICAL_CONDITION))
                        Logic &= " """ & CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_PROPERTY_VALUE)) & """"
                    End If
                Next Ctr
            Else
                For Ctr As Integer = 1 To C1FlexMemberFilter.Rows.Count - 1
                    If Ctr = 1 Then
                        ' In the first case, we only have the name of the member property plus
                        ' the condition followed by the value
                        Logic = mvarParserMemberProperty.PropertyUniqueName
                        Logic &= " " & CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_LOGICAL_CONDITION))
                        Logic &= " """ & CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_PROPERTY_VALUE)) & """"
                    Else
                        Logic &= vbCrLf & CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_LOGICAL_CONNECTOR)) & vbCrLf
                        Logic &= " " & mvarParserMemberProperty.PropertyUniqueName
                        Logic &= " " & CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_LOGICAL_CONDITION))
                        Logic &= " """ & CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_PROPERTY_VALUE)) & """"
                    End If
                Next Ctr
            End If
        Else
            Logic = My.Resources.CubePlayerLocalization.Z0008_NO_FILTER_DEFINED
        End If
        ' Trim removes only leading and trailing whitespace. The inner line breaks stay, and
        ' FilterExpression later turns them into spaces.
        Me.txtExpression.Text = Logic.Trim

    End Sub

    ''' <summary>
    ''' Produces exactly the same text as PrepareFilterExpression from the same grid rows.
    ''' </summary>
    Private Sub PrepareFilterExpressionFromList()
        Dim HierarchyName As String = "", Logic As String = ""

        If C1FlexMemberFilter.Rows.Count > 1 Then

            If mvarParserMemberProperty.Level.Heirarchy.IsParentChildHierarchy Then
                HierarchyName = mvarParserMemberProperty.HierarchyUniqueName & ".[" & mvarParserMemberProperty.Name & "]"

                For Ctr As Integer = 1 To C1FlexMemberFilter.Rows.Count - 1
                    If Ctr = 1 Then
                        ' In the first case, we only have the name of the member property plus
                        ' the condition followed by the value
                        Logic = HierarchyName
                        Logic &= " " & CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_LOGICAL_CONDITION))
                        Logic &= " """ & CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_PROPERTY_VALUE)) & """"
                    Else
                        Logic &= vbCrLf & CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_LOGICAL_CONNECTOR)) & vbCrLf
                        Logic &= " " & HierarchyName
                        Logic &= " " & CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_LOGICAL_CONDITION))
                        Logic &= " """ & CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_PROPERTY_VALUE)) & """"
                    End If
                Next Ctr
            Else
                For Ctr As Integer = 1 To C1FlexMemberFilter.Rows.Count - 1
                    If Ctr = 1 Then
                        ' In the first case, we only have the name of the member property plus
                        ' the condition followed by the value
                        Logic = mvarParserMemberProperty.PropertyUniqueName
                        Logic &= " " & CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_LOGICAL_CONDITION))
                        Logic &= " """ & CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_PROPERTY_VALUE)) & """"
                    Else
                        Logic &= vbCrLf & CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_LOGICAL_CONNECTOR)) & vbCrLf
                        Logic &= " " & mvarParserMemberProperty.PropertyUniqueName
                        Logic &= " " & CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_LOGICAL_CONDITION))
                        Logic &= " """ & CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_PROPERTY_VALUE)) & """"
                    End If
                Next Ctr
            End If
        Else
            Logic = My.Resources.CubePlayerLocalization.Z0008_NO_FILTER_DEFINED
        End If
        Me.txtExpression.Text = Logic.Trim

    End Sub

    ''' <summary>
    ''' Replays the property's existing FilterConditions as grid rows, turning each enum back into
    ''' the text PrepareMemberProperty parses. A round trip through OK and reopening therefore gives
    ''' the same rows.
    ''' </summary>
    Private Sub SetParameters()

        ' Check if we have anything to do first
        If mvarParserMemberProperty Is Nothing Then Exit Sub
        If mvarParserMemberProperty.FilterConditions Is Nothing Then Exit Sub
        If mvarParserMemberProperty.FilterConditions.Count <= 0 Then Exit Sub
        ' When called from the constructor, firstPass is still True, so the per-row rebuilds
        ' inside OnLabelAddFilter are suppressed. The expression and OK state are then built once
        ' after the loop.
        If firstPass Then blockChecking = True

        For Each Condition As Parser.ParserFilterCondition In mvarParserMemberProperty.FilterConditions
            ' Adds the row with its default AND and "=" values, which the two Select Case blocks
            ' below then overwrite with the stored connector and operator.
            OnLabelAddFilter(Nothing, EventArgs.Empty)
            Dim MyRow As Integer = C1FlexMemberFilter.Rows.Count - 1
            ' An enum value not listed here keeps the default just written by OnLabelAddFilter.
            Select Case Condition.FilterExpressionConnector
                Case Parser.ParserParameterExpressionConnector.Null
                    C1FlexMemberFilter.Item(MyRow, COLUMN_LOGICAL_CONNECTOR) = ""
                Case Parser.ParserParameterExpressionConnector.E_AND
                    C1FlexMemberFilter.Item(MyRow, COLUMN_LOGICAL_CONNECTOR) = "AND"
                Case Parser.ParserParameterExpressionConnector.E_OR
                    C1FlexMemberFilter.Item(MyRow, COLUMN_LOGICAL_CONNECTOR) = "OR"
                Case Parser.ParserParameterExpressionConnector.E_ANDNOT
                    C1FlexMemberFilter.Item(MyRow, COLUMN_LOGICAL_CONNECTOR) = "AND NOT"
                Case Parser.ParserParameterExpressionConnector.E_ORNOT
                    C1FlexMemberFilter.Item(MyRow, COLUMN_LOGICAL_CONNECTOR) = "OR NOT"
            End Select
            Select Case Condition.FilterOperator
                Case Parser.ParserParameterOperator.E_LesserThen
                    C1FlexMemberFilter.Item(MyRow, COLUMN_LOGICAL_CONDITION) = "<"
                Case Parser.ParserParameterOperator.E_LesserEqual
                    C1FlexMemberFilter.Item(MyRow, COLUMN_LOGICAL_CONDITION) = "<="
                Case Parser.ParserParameterOperator.E_Equal
                    C1FlexMemberFilter.Item(MyRow, COLUMN_LOGICAL_CONDITION) = "="
                Case Parser.ParserParameterOperator.E_GreaterEqual
                    C1FlexMemberFilter.Item(MyRow, COLUMN_LOGICAL_CONDITION) = ">="
                Case Parser.ParserParameterOperator.E_GreaterThen
                    C1FlexMemberFilter.Item(MyRow, COLUMN_LOGICAL_CONDITION) = ">"
                Case Parser.ParserParameterOperator.E_NotEqual
                    C1FlexMemberFilter.Item(MyRow, COLUMN_LOGICAL_CONDITION) = "<>"
            End Select
            C1FlexMemberFilter.Item(MyRow, COLUMN_PROPERTY_VALUE) = Condition.FilterExpression
        Next Condition
        If firstPass Then
            PrepareFilterExpression()
            CheckValues()
        End If
        ' Always ends with checks enabled, so later user edits rebuild the expression.
        blockChecking = False

    End Sub

    ''' <summary>
    ''' Replaces the property's FilterConditions with one condition per grid row, in row order. With
    ''' no rows the list is left empty. Each condition stores the same property name that
    ''' PrepareFilterExpression uses, plus the trimmed connector, operator and value.
    ''' </summary>
    Private Sub PrepareMemberProperty()

        If mvarParserMemberProperty.FilterConditions.Count > 0 Then mvarParserMemberProperty.FilterConditions.Clear()
        Dim MemberPropertyText As String = ""
        If C1FlexMemberFilter.Rows.Count > 1 Then

            If mvarParserMemberProperty.Level.Heirarchy.IsParentChildHierarchy Then
                MemberPropertyText = mvarParserMemberProperty.HierarchyUniqueName & ".[" & mvarParserMemberProperty.Name & "]"
            Else : MemberPropertyText = mvarParserMemberProperty.PropertyUniqueName
            End If

            For Ctr As Integer = 1 To C1FlexMemberFilter.Rows.Count - 1
                Dim FilterCondition As New Parser.ParserFilterCondition
                Dim Condition As String
                Condition = CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_LOGICAL_CONNECTOR)).Trim
                ' Row 1's connector cell is normally empty, and empty maps to Null. Text matching
                ' none of the four connectors leaves the connector as the new
                ' ParserFilterCondition set it.
                If Condition = "" Then
                    FilterCondition.FilterExpressionConnector = Parser.ParserParameterExpressionConnector.Null
                ElseIf Condition = "AND" Then
                    FilterCondition.FilterExpressionConnector = Parser.ParserParameterExpressionConnector.E_AND
                ElseIf Condition = "OR" Then
                    FilterCondition.FilterExpressionConnector = Parser.ParserParameterExpressionConnector.E_OR
                ElseIf Condition = "AND NOT" Then
                    FilterCondition.FilterExpressionConnector = Parser.ParserParameterExpressionConnector.E_ANDNOT
                ElseIf Condition = "OR NOT" Then
                    FilterCondition.FilterExpressionConnector = Parser.ParserParameterExpressionConnector.E_ORNOT
                End If

                FilterCondition.FilterItemName = MemberPropertyText

                Dim FilterOperator As String = CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_LOGICAL_CONDITION)).Trim
                If FilterOperator = "<" Then
                    FilterCondition.FilterOperator = Parser.ParserParameterOperator.E_LesserThen
                ElseIf FilterOperator = "<=" Then
                    FilterCondition.FilterOperator = Parser.ParserParameterOperator.E_LesserEqual
                ElseIf FilterOperator = "=" Then
                    FilterCondition.FilterOperator = Parser.ParserParameterOperator.E_Equal
                ElseIf FilterOperator = ">=" Then
                    FilterCondition.FilterOperator = Parser.ParserParameterOperator.E_GreaterEqual
                ElseIf FilterOperator = ">" Then
                    FilterCondition.FilterOperator = Parser.ParserParameterOperator.E_GreaterThen
                ElseIf FilterOperator = "<>" Then
                    FilterCondition.FilterOperator = Parser.ParserParameterOperator.E_NotEqual
                End If

                ' Values are trimmed here, while PrepareFilterExpression quotes them untrimmed.
                FilterCondition.FilterExpression = CStr(C1FlexMemberFilter.Item(Ctr, COLUMN_PROPERTY_VALUE)).Trim
                mvarParserMemberProperty.FilterConditions.Add(FilterCondition)
            Next Ctr
        End If
    End Sub


#End Region

#Region " Grid Event Handling "

    ''' <summary>
    ''' Decides per column whether the clicked cell may be edited, and which choices its drop-down
    ''' lists.
    ''' </summary>
    Private Sub C1FlexMemberFilter_BeforeEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles C1FlexMemberFilter.BeforeEdit
        Select Case e.Col
            Case COLUMN_NUMBER : e.Cancel = True
            Case COLUMN_LOGICAL_CONNECTOR
                ' Row 1's connector is locked because the first condition has nothing before it to
                ' join to.
                If e.Row = 1 Then
                    e.Cancel = True
                Else : C1FlexMemberFilter.Cols(COLUMN_LOGICAL_CONNECTOR).ComboList = "AND|OR|AND NOT|OR NOT"
                End If
            Case COLUMN_LOGICAL_CONDITION
                C1FlexMemberFilter.Cols(COLUMN_LOGICAL_CONDITION).ComboList = "<|<=|=|>=|>|<>"
            Case COLUMN_PROPERTY_VALUE
                ' The value column offers the choices set by the caller or loaded from Excel.
                ' Before any list is set, mvarMemberPropertyList is an empty string.
                C1FlexMemberFilter.Cols(COLUMN_PROPERTY_VALUE).ComboList = mvarMemberPropertyList
        End Select
    End Sub

    ''' <summary>
    ''' CellChanged, ComboCloseUp and LeaveCell each rebuild the text and recheck OK, so the preview
    ''' follows edits whichever way the user commits them.
    ''' </summary>
    Private Sub C1FlexMemberFilter_CellChanged(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles C1FlexMemberFilter.CellChanged
        If blockChecking Then ' do nothing
        Else
            PrepareFilterExpression()
            CheckValues()
        End If
    End Sub

    Private Sub C1FlexMemberFilter_ComboCloseUp(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles C1FlexMemberFilter.ComboCloseUp
        If blockChecking Then ' do nothing
        Else
            e.Cancel = True
            PrepareFilterExpression()
            CheckValues()
        End If
    End Sub

    Private Sub C1FlexMemberFilter_LeaveCell(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1FlexMemberFilter.LeaveCell
        If blockChecking Then ' do nothing
        Else
            PrepareFilterExpression()
            CheckValues()
        End If
    End Sub

    Private Sub C1FlexMemberFilter_RowColChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1FlexMemberFilter.RowColChange

        ' Editing is allowed only away from the fixed header row and the fixed number column.
        C1FlexMemberFilter.AllowEditing = False
        If C1FlexMemberFilter.Row > 0 Then
            If C1FlexMemberFilter.Col > 0 Then
                C1FlexMemberFilter.AllowEditing = True
            End If
        End If

    End Sub

#End Region

#Region " Keyboard Handling "

    Private Sub OnFormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            ' Enter accepts only when CheckValues has enabled OK, so the keyboard cannot accept a
            ' row with an empty value.
            Case Keys.Enter, Keys.Return : If Me.ButtonOk.Enabled Then Me.OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Keys.Escape : OnButtonCancelClick(Nothing, EventArgs.Empty)
        End Select
    End Sub

#End Region

#Region "  File Load "

    ''' <summary>
    ''' Loads values from an Excel sheet through FrmLoadFromFileExcel. It appends one row per sheet
    ''' row, each with "=" and, after the first, joined by OR. The same values become the value
    ''' column's choices.
    ''' </summary>
    Public Sub LoadFile(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonLoad.Click
        Dim arrExcelValues() As String, n As Integer, strExcelValues As String = ""
        ' Asks before clearing only when there is a real filter to lose: OK is enabled, a list was
        ' set earlier, and the text is not the no-filter message, compared ignoring case.
        ' Answering No returns without loading.
        If ButtonOk.Enabled AndAlso Not firstPass AndAlso Not txtExpression.Text.ToUpper = My.Resources.CubePlayerLocalization.Z0008_NO_FILTER_DEFINED.ToUpper Then
            If MessageBox.Show("This will clear your Filters" & vbCrLf & _
                                  "Do you want to continue?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                OnLabelClearAllFilters(Me, EventArgs.Empty)
            Else : Return
            End If
        End If
        ' From here on a later load will ask before clearing, and SetParameters no longer
        ' suppresses checks.
        firstPass = False
        Try
            Dim frmLoad As New Global.CubesPlayer.FrmLoadFromFileExcel

            frmLoad.StartPosition = FormStartPosition.CenterParent

            If frmLoad.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim gfgLoad As C1.Win.C1FlexGrid.C1FlexGrid = frmLoad.Grid
                ' Row 0 of the loaded grid is its header, so the array holds Rows.Count - 1
                ' values. For example, 4 loaded rows give indices 0..2 for rows 1..3.
                ReDim arrExcelValues(gfgLoad.Rows.Count - 2)
                Try
                    C1FlexMemberFilter.Redraw = False
                    ' Stops each added row from triggering a rebuild through grid events. The
                    ' expression and OK state are built once after the loop.
                    blockChecking = True
                    ' The loop's text names the property as PrepareFilterExpression does.
                    Dim MyPropertyName As String = If(mvarParserMemberProperty.Level.Heirarchy.IsParentChildHierarchy, mvarParserMemberProperty.HierarchyUniqueName & ".[" & mvarParserMemberProperty.Name & "]", mvarParserMemberProperty.PropertyUniqueName)
                    For n = 1 To gfgLoad.Rows.Count - 1
                        ' Only column 1 of each loaded row is read.
                        arrExcelValues(n - 1) = CStr(gfgLoad.Item(n, 1))      'Populate the string array with the Excel members

                        With C1FlexMemberFilter
                            .Rows.Count += 1
                            .Item(.Rows.Count - 1, COLUMN_NUMBER) = .Rows.Count - 1

                            Dim MyRow As Integer = .Rows.Count - 1
                            ' MyRow is 1 only when the grid was empty before this load.
                            If MyRow = 1 Then
                                .Item(MyRow, COLUMN_LOGICAL_CONNECTOR) = ""
                            Else
                                .Item(MyRow, COLUMN_LOGICAL_CONNECTOR) = "OR"
                            End If

                            .Item(MyRow, COLUMN_LOGICAL_CONDITION) = "="

                            .Item(MyRow, COLUMN_PROPERTY_VALUE) = CStr(gfgLoad.Item(n, 1))
                            .Row = MyRow
                            .Refresh()
                        End With
                        If n = 1 Then
                            ' Builds the same text PrepareFilterExpression would, except for an
                            ' extra space and line break after the first value.
                            strExcelValues = MyPropertyName       'Populate the string with the first member property
                            strExcelValues &= " = """ & CStr(gfgLoad.Item(n, 1)) & """"
                            strExcelValues &= " " & vbCrLf
                        Else
                            strExcelValues &= vbCrLf & "OR" & vbCrLf
                            strExcelValues &= " " & MyPropertyName
                            strExcelValues &= " ="
                            strExcelValues &= " """ & CStr(gfgLoad.Item(n, 1)) & """"
                        End If
                    Next
                    PrepareFilterExpression()
                    CheckValues()

                    C1FlexMemberFilter.Redraw = True
                    Me.LabelRemoveFilter.Enabled = True
                    Me.LabelClearAllFilters.Enabled = True
                    ' This replaces the text PrepareFilterExpression just produced with the form
                    ' built in the loop, which names the property and quotes the values as it does.
                    txtExpression.Text = strExcelValues.Trim
                    ' The loaded values become the drop-down choices for the value column.
                    mvarMemberPropertyList = Join(arrExcelValues, "|")
                    mvarMemberPropertyList = Microsoft.VisualBasic.Strings.Left(mvarMemberPropertyList, Len(mvarMemberPropertyList))
                Catch ex As Exception

                End Try
                ' These sit outside the inner Try, so an exception while copying rows, which is
                ' swallowed there, does not leave the grid events suppressed or its redraw off.
                blockChecking = False
                C1FlexMemberFilter.Redraw = True
            End If
        Catch ex As Exception

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Sets the button images and the window icon. An exception at any step is swallowed and leaves
    ''' the remaining images unset.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            ButtonHelp.Image = ImageList16.Images(167)
            ButtonOk.Image = ImageList16.Images(168)
            ButtonCancel.Image = ImageList16.Images(169)

            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
        Catch ex As Exception
        End Try
    End Sub


End Class
End Namespace
