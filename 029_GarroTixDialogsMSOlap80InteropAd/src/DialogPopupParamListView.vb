' Lets the user edit the value of one query parameter in a dialog and hands the result back
' through MdxCommand and DialogOk. The constructor stores the parameter. InitialiseControlState
' then fills the operator list and shows only the editor that matches the parameter's type. Each
' editor's change handler copies the edit into the shared mvarMdxCommand and enables OK only for
' usable input, while mvarFirstPass makes the selection handlers ignore programmatic setup. OK and
' Cancel hide the form rather than close it, so the caller reads the two properties afterwards;
' Enter, Escape and F1 are routed to the three buttons.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.Resources
Imports System
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.Constants.Errors
Imports GarroTix.Connectors.MSOlap80.Constants.HTMLHelp
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Public Class DialogPopupParamListView

    ''' <summary>
    ''' Set to True only by the OK handler; read by the caller through DialogOk after the form
    ''' hides.
    ''' </summary>
    Private mvarDialogOk As Boolean
    ''' <summary>
    ''' The value being edited, written by whichever editor handler fired last and returned by
    ''' MdxCommand.
    ''' </summary>
    Private mvarMdxCommand As String
    Private mvarQueryParameter As QueryParameter

    ' Flag to mark the first pass, when the window has not been initialised.
    Private mvarFirstPass As Boolean

    ''' <summary>
    ''' Keeps a reference to the parameter but does not call InitialiseControlState, so the caller
    ''' must call it before showing the form.
    ''' </summary>
    Public Sub New(ByRef MyQueryParameter As QueryParameter)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        mvarQueryParameter = MyQueryParameter
        mvarMdxCommand = String.Empty

        ' Déclaration du flag du pré-traitement des touches de raccourci
        Me.KeyPreview = True

    End Sub

    Public Sub InitialiseControlState()
        ' Any failure while loading the button images, texts or icon is swallowed, so the
        ' parameter setup below still runs.
        Try
            Me.ButtonHelp.Image = Me.ImageList16.Images(167)
            Me.ButtonOk.Image = Me.ImageList16.Images(168)
            Me.ButtonCancel.Image = Me.ImageList16.Images(169)
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()
        Catch ex As Exception

        End Try
        ' Without a parameter, the editors are left as the designer created them.
        If mvarQueryParameter Is Nothing Then Exit Sub

        Me.txtStringValue.Visible = False
        Me.chkBooleanValue.Visible = False
        Me.cmbLogicalOperatorValue.Visible = False

        Me.LabelCreateGUID.Visible = False

        ' While this flag is set, the operator combo's SelectedIndexChanged handler returns early,
        ' so the index assignments below do not write mvarMdxCommand.
        mvarFirstPass = True
        ' Initialise the combo select of operators
        cmbLogicalOperatorValue.Items.Add("<      (less than referenced value)")
        cmbLogicalOperatorValue.Items.Add("<=    (less than or equal to referenced value)")
        cmbLogicalOperatorValue.Items.Add("=      (equal to referenced value)")
        cmbLogicalOperatorValue.Items.Add(">=    (equal to or more than referenced value)")
        cmbLogicalOperatorValue.Items.Add(">      (more than referenced value)")
        cmbLogicalOperatorValue.Items.Add("<>    (different than referenced value)")
        cmbLogicalOperatorValue.Items.Add("AND")
        cmbLogicalOperatorValue.Items.Add("OR")
        cmbLogicalOperatorValue.Items.Add("NOT")
        cmbLogicalOperatorValue.Items.Add("AND NOT")
        cmbLogicalOperatorValue.Items.Add("OR NOT")
        ' This default applies to every parameter. The combo stays hidden unless the parameter is
        ' a logical operator.
        cmbLogicalOperatorValue.SelectedIndex = 1
        ' Only value-type parameters load their current value; any other item type leaves every
        ' editor hidden.
        If mvarQueryParameter.MdxParameterItemType = QueryParameterItemTypeEnumeration.ParameterIsaValue Then
            ' Load the Old Value and the Control Containers inside the Dialog
            Me.txtOldValue.Text = mvarQueryParameter.MdxParameterCurrentValue
            Select Case mvarQueryParameter.MdxParameterType
                Case QueryParameterTypeEnumeration.ParameterIsaString
                    Me.txtStringValue.Visible = True
                    ' Assigning the text raises TextChanged, which is not guarded by
                    ' mvarFirstPass, so mvarMdxCommand starts as the trimmed current value
                    ' whenever that value is non-empty.
                    Me.txtStringValue.Text = mvarQueryParameter.MdxParameterCurrentValue
                Case QueryParameterTypeEnumeration.ParameterIsaLogicalOperator
                    Me.cmbLogicalOperatorValue.Visible = True
                    ' Maps the stored operator to its combo position; an unknown value selects
                    ' index 0 ("<"). Because mvarFirstPass is still set, mvarMdxCommand stays
                    ' empty here, and OK later falls back to the default value unless the user
                    ' changes the selection.
                    Select Case mvarQueryParameter.MdxParameterCurrentValue
                        Case "<"
                            Me.cmbLogicalOperatorValue.SelectedIndex = 0
                        Case "<="
                            Me.cmbLogicalOperatorValue.SelectedIndex = 1
                        Case "="
                            Me.cmbLogicalOperatorValue.SelectedIndex = 2
                        Case ">="
                            Me.cmbLogicalOperatorValue.SelectedIndex = 3
                        Case ">"
                            Me.cmbLogicalOperatorValue.SelectedIndex = 4
                        Case "<>"
                            Me.cmbLogicalOperatorValue.SelectedIndex = 5
                        Case "AND"
                            Me.cmbLogicalOperatorValue.SelectedIndex = 6
                        Case "OR"
                            Me.cmbLogicalOperatorValue.SelectedIndex = 7
                        Case "NOT"
                            Me.cmbLogicalOperatorValue.SelectedIndex = 8
                        Case "AND NOT"
                            Me.cmbLogicalOperatorValue.SelectedIndex = 9
                        Case "OR NOT"
                            Me.cmbLogicalOperatorValue.SelectedIndex = 10
                        Case Else
                            Me.cmbLogicalOperatorValue.SelectedIndex = 0
                    End Select
                Case QueryParameterTypeEnumeration.ParameterIsaDate
                    txtStringValue.Visible = True
                    txtStringValue.Text = mvarQueryParameter.MdxParameterCurrentValue
                    ' Gives the text box focus so the date can be typed straight away.
                    txtStringValue.Select()
                Case QueryParameterTypeEnumeration.ParameterIsaBoolean
                    ' Boolean values are edited as text, like strings and dates.
                    txtStringValue.Visible = True
                    txtStringValue.Text = mvarQueryParameter.MdxParameterCurrentValue
            End Select
        End If
        ' Cleared only after all programmatic selections are made, so later user choices reach the
        ' handlers.
        mvarFirstPass = False
    End Sub

    ''' <summary>
    ''' A string that CDbl cannot convert throws, and the Catch turns that into False. For example,
    ''' "12.5" gives True under a culture that uses "." as the decimal separator, while "abc" gives
    ''' False. Any other VarType leaves the result at its default of False.
    ''' </summary>
    Private Function IsNumericVariant(ByVal VariantValue As Object) As Boolean
        Try
            Select Case VarType(VariantValue)
                Case VariantType.Integer, VariantType.Single, VariantType.Double, VariantType.Currency, VariantType.Decimal, VariantType.Long
                    If IsNumeric(CDbl(VariantValue)) Then
                        IsNumericVariant = True
                    End If
                Case VariantType.String
                    If IsNumeric(CDbl(VariantValue)) Then
                        IsNumericVariant = True
                    End If
            End Select
        Catch ex As Exception
            IsNumericVariant = False
        End Try
    End Function

    ''' <summary>
    ''' Binding the data source and picking the default entry both raise SelectedIndexChanged, so
    ''' the flag keeps the culture handler from pushing a culture to the editors during setup.
    ''' </summary>
    Private Sub InitialiseCultures()
        Dim myIndex As Integer = -1
        mvarFirstPass = True
        Try
            cmbCultureInfo.DataSource = CultureInfo.GetCultures(CultureTypes.AllCultures)
            cmbCultureInfo.DisplayMember = "DisplayName"
            If cmbCultureInfo.Items.Count > 0 Then
                ' Looks for the current culture by display name; if it is not found, the first
                ' culture in the list is used.
                myIndex = cmbCultureInfo.FindStringExact(CultureInfo.CurrentCulture.DisplayName)
            End If
            If myIndex >= 0 Then
                cmbCultureInfo.SelectedIndex = myIndex
            Else
                cmbCultureInfo.SelectedIndex = 0
            End If
        Catch ex As Exception
        End Try
        mvarFirstPass = False
    End Sub

    Private Sub txtStringValue_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStringValue.TextChanged
        mvarMdxCommand = Trim(txtStringValue.Text)
        ' OK stays disabled for blank or whitespace-only text.
        ButtonOk.Enabled = Len(Trim(txtStringValue.Text)) > 0
    End Sub

    Private Sub C1DateEditMonth_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1DateEditMonth.TextChanged
        Dim IsOK As Boolean
        ' Empty text disables OK. Text with a null value stands for today's date, and either way
        ' the stored value is a short date string in the current culture.
        If C1DateEditMonth.Text.Length > 0 Then
            If C1DateEditMonth.ValueIsDbNull Then
                mvarMdxCommand = Now.ToShortDateString
                IsOK = True
            Else
                mvarMdxCommand = CDate(C1DateEditMonth.Value).ToShortDateString
                IsOK = True
            End If
        End If
        ButtonOk.Enabled = IsOK
    End Sub

    Private Sub C1DateEditTime_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1DateEditTime.TextChanged
        Dim IsOK As Boolean
        If C1DateEditTime.Text.Length > 0 Then
            ' Same rule as the month editor, but the stored value is a short time string, with the
            ' current time used for a null value.
            If C1DateEditTime.ValueIsDbNull Then
                mvarMdxCommand = Now.ToShortTimeString
                IsOK = True
            Else
                mvarMdxCommand = CDate(C1DateEditTime.Value).ToShortTimeString
                IsOK = True
            End If
        End If
        ButtonOk.Enabled = IsOK
    End Sub

    Private Sub C1NumericEditDouble_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1NumericEditDouble.TextChanged
        Dim IsOK As Boolean
        ' Keeps the raw text, not a parsed number, once IsNumericVariant accepts it.
        If C1NumericEditDouble.Text IsNot Nothing Then
            If IsNumericVariant(C1NumericEditDouble.Text) Then
                mvarMdxCommand = C1NumericEditDouble.Text
                IsOK = True
            End If
        End If
        ButtonOk.Enabled = IsOK
    End Sub

    Private Sub C1NumericEditLong_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1NumericEditLong.TextChanged
        Dim IsOK As Boolean
        If C1NumericEditLong.Text IsNot Nothing Then
            If IsNumericVariant(C1NumericEditLong.Text) Then
                mvarMdxCommand = C1NumericEditLong.Text
                IsOK = True
            End If
        End If
        ButtonOk.Enabled = IsOK
    End Sub

    Private Sub cmbLogicalOperatorValue_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLogicalOperatorValue.SelectedIndexChanged
        If mvarFirstPass Then Exit Sub
        Dim myPos As Integer
        Dim myOperator As String
        If cmbLogicalOperatorValue.SelectedIndex >= 0 Then
            ' Strips the explanation from the entry. For "<      (less than referenced value)",
            ' the "(" is at position 8, so Left takes 7 characters and Trim leaves "<". Entries
            ' without "(", such as "AND NOT", are only trimmed.
            myPos = InStr(1, cmbLogicalOperatorValue.Text, "(")
            If myPos > 0 Then
                myOperator = Trim(Microsoft.VisualBasic.Strings.Left(cmbLogicalOperatorValue.Text, myPos - 1))
            Else
                myOperator = Trim(cmbLogicalOperatorValue.Text)
            End If
            mvarMdxCommand = myOperator
            ButtonOk.Enabled = True
        End If
    End Sub

    Private Sub cmbCultureInfo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCultureInfo.SelectedIndexChanged
        If mvarFirstPass Then Exit Sub
        Try
            If cmbCultureInfo.SelectedIndex >= 0 Then
                ' Gives the two numeric editors and the two date editors the LCID of the chosen
                ' culture, which affects how they show and read values.
                Me.C1NumericEditDouble.Culture = CType(cmbCultureInfo.SelectedItem, Globalization.CultureInfo).LCID
                Me.C1NumericEditLong.Culture = CType(cmbCultureInfo.SelectedItem, Globalization.CultureInfo).LCID
                Me.C1DateEditMonth.Culture = CType(cmbCultureInfo.SelectedItem, Globalization.CultureInfo).LCID
                Me.C1DateEditTime.Culture = CType(cmbCultureInfo.SelectedItem, Globalization.CultureInfo).LCID
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Meaningful only after the form hides; check DialogOk first to tell OK from Cancel.
    ''' </summary>
    Public ReadOnly Property MdxCommand() As String
        Get
            Return mvarMdxCommand
        End Get
    End Property

    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        ' An empty command, for example an untouched operator or a blank text value accepted with
        ' Enter, is replaced by the parameter's default value.
        If MdxCommand = "" Then
            mvarMdxCommand = mvarQueryParameter.MdxParameterDefaultValue
        End If
        mvarDialogOk = True
        ' Hiding instead of closing keeps the fields readable by the caller.
        Me.Hide()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        mvarDialogOk = False
        Me.Hide()
    End Sub


    Private Sub ButtonHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        Try
            If My.Resources.CubePlayerLocalization.Culture IsNot Nothing Then
                ' The invariant culture has an empty name, so it shares the English topic with
                ' every culture other than hr-HR.
                Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString
                    Case "hr-HR"
                        HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.PARAMETER_LIST, LanguageEnum.Croatian)
                        Exit Sub
                    Case ""
                        HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.PARAMETER_LIST, LanguageEnum.English)
                        Exit Sub
                End Select
            End If
            HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.PARAMETER_LIST, LanguageEnum.English)
        Catch ex As Exception
        End Try
    End Sub

    ' Traitement des touches Return (OK/Accept)
    '                      Escape (Cancel)
    '                      F1     (Help)
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Calls the click handlers directly, so Enter runs the OK logic even while ButtonOk is
        ' disabled.
        If e.KeyCode = Keys.Enter Then
            ButtonOk_Click(Nothing, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.Escape Then
            ButtonCancel_Click(Nothing, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.F1 Then
            ButtonHelp_Click(Nothing, EventArgs.Empty)
        End If
    End Sub


End Class
