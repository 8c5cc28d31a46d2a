' Builds one calculated measure for an OLAP query as a pipe-delimited MDX member definition, from
' one or two source measures and an operator picked in CboOperator. Four constructors prepare the
' dialog for a query table result, a designer list, an edit of a stored measure or CPMember
' objects, and switch between arithmetic and logical operators, relative calculations and a free
' math expression. OnButtonOkClick validates input, then routes to the designer builder, the
' member builder or the query builder, which resolves unique names and WITH member expressions. On
' success mvarDialogOk is set and the form is only hidden, so the caller reads MdxCommand,
' mvarMdxCommand_NoFormat, withexpression, caption, myFormatString, mySolverOrder and formula
' afterwards.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Strings
Imports GarroTix.MathBitwiseFunctions
Imports GarroTix.Connectors.MSOlap80.Constants.HTMLHelp
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Orion
Imports C1.Win.C1Input
Imports GarroTix.My.Resources

Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogMeasureCalculateSimple
	Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
#Region "Dialog scenarios"
	''' <summary>
	''' Values 0 to 5 line up with the CboOperator indexes the constructors select and the OK
	''' builders switch on; Relative and Math are tested before that Select and switch the dialog
	''' into its other modes instead of choosing an index.
	''' </summary>
	Public Enum OperatorEnum
		Sum
		Difference
		DifferenceInPercent
		Ratio
		Markup
		Product
		Relative
		Math
		' The other names the query designer uses for the same operators.
		Add = Sum
		diff = Difference
		CalculationRelative = Relative
		MathCalculation = Math
		' The designer's own kinds of calculation, with no operator above.
		None = 8
		CalculatedMeasure = 9
		Param = 10
		Choice = 11
		Template = 12
	End Enum
	''' <summary>
	''' Turns the free-expression editor on or off against the operator formula label; the label
	''' text is cleared and LabelRelation gets the math expression text whichever way OK goes.
	''' </summary>
	Private Sub EnableMathOperationDialogParts(ByVal OK As Boolean)
		ButtonTestExpression.Visible = OK
		ButtonTestExpression.Enabled = OK
		TextBoxMathExpression.Visible = OK
		TextBoxMathExpression.Enabled = OK
		LabelOperationFormula.Visible = Not OK
		LabelOperationFormula.Text = ""
		LabelRelation.Text = CubePlayerLocalization.Z0077_MATH_EXPRESSION + ControlChars.NewLine + CubePlayerLocalization.Z0077_MATH_EXPRESSION_1
	End Sub
	''' <summary>
	''' Query-table variant: keeps the query result and, in DesignerMeasureData, the optional
	''' designer measures that OnButtonOkClick uses for its duplicate-name test.
	''' </summary>
	Public Sub New(ByRef MyQueryTableResult As QueryTableResult, Optional ByVal MyOperatorEnum As OperatorEnum = OperatorEnum.Sum, Optional ByVal DeisgnerMeasures As ListView = Nothing, Optional ByVal Source As String = "rowdatasource")
		MyBase.New()

		Me.InitializeComponent()
		Me.ResetLocalization()
		' The stored result decides routing later: when it is Nothing, OnButtonOkClick hands off
		' to OnButtonOkClickMember and the selectors fill from DesignerMemberData.
		mvarQueryTableResult = MyQueryTableResult
		Me.DesignerMeasureData = DeisgnerMeasures
		' In math mode the operator combo is emptied and hidden, so its SelectedIndex stays -1;
		' the OK builders then match no Select Case and the expression travels in the formula
		' field instead of mvarMdxCommand.
		If MyOperatorEnum = OperatorEnum.Math Then
			CboOperator.Items.Clear()
			CboOperator.Visible = False
			CboOperator.Enabled = False
			IsItRelativeOperations = False
			EnableMathOperationDialogParts(True)
			EnableSecondCalculationsFields(False)
			IsMath = True
		Else
			' Setting SelectedIndex raises CboOperator_SelectedIndexChanged, which fills the
			' formula label and the threshold layout, and TextBoxName gets a default caption such
			' as "(M1+M2)" that CheckName may then suffix.
			Select Case MyOperatorEnum
				Case OperatorEnum.Sum
					TextBoxName.Text = "(M1+M2)"
					CboOperator.SelectedIndex = 0
				Case OperatorEnum.Difference
					TextBoxName.Text = "(M1-M2)"
					CboOperator.SelectedIndex = 1
				Case OperatorEnum.DifferenceInPercent
					TextBoxName.Text = "(M1-M2)/M1"
					CboOperator.SelectedIndex = 2
				Case OperatorEnum.Ratio
					TextBoxName.Text = "(M1/M2)"
					CboOperator.SelectedIndex = 3
				Case OperatorEnum.Markup
					TextBoxName.Text = "(M1-M2)/M2"
					CboOperator.SelectedIndex = 4
				Case OperatorEnum.Product
					TextBoxName.Text = "(M1*M2)"
					CboOperator.SelectedIndex = 5
			End Select
			' When the combo already holds the six arithmetic entries reached by indexes 0 to 5,
			' the seven logical entries become indexes 6 to 12, which OnButtonOkClick cases 6 to
			' 12 and IsLogicalTemplate treat as logical.
			AddLogicalOperations()
		End If
		' Renames TextBoxName away from captions already in the query: if "(M1+M2)" exists it
		' becomes "(M1+M2) 1", and if that exists too the recursive call makes it "(M1+M2) 1 2".
		CheckName(MyQueryTableResult, MyOperatorEnum)
		mvarMdxCommand = ""
		mvarWithMemberExpression = ""

		InitColors()
		If IsItRelativeOperations = True Then
			RelativeCalculationnsInit()
		End If
		If IsMath = True Then
			UpdateButtonStatus()
		End If
		' ResetLocalization runs a second time here because the first run came before IsMath was
		' set; this run picks the panel title from the final mode flags.
		ResetLocalization()
	End Sub
	''' <summary>
	''' Designer-list variant: M1 and M2 come from the first two selected items of ListViewMembers,
	''' and DataSourceType "measuredata", in any letter case, adds the logical operators.
	''' </summary>
	Public Sub New(ByVal ListViewMembers As ListView, ByVal DataSourceType As String, Optional ByVal MyOperatorEnum As OperatorEnum = OperatorEnum.Sum)
		MyBase.New()
		' This call is required by the designer.
		InitializeComponent()
		DesignerMemberData = ListViewMembers
		' Relative mode replaces the operator list with the twelve relative entries; no index is
		' selected here, so UpdateButtonStatus keeps OK disabled until the user picks one.
		If MyOperatorEnum = OperatorEnum.Relative Then
			CboOperator.Items.Clear()
			AddRelativeOperations()
			LabelOperationFormula.Text = ""
			LabelRelation.Text = CubePlayerLocalization.Z0078_RELATIONS
			IsItRelativeOperations = True
		ElseIf MyOperatorEnum = OperatorEnum.Math Then
			CboOperator.Items.Clear()
			CboOperator.Visible = False
			CboOperator.Enabled = False
			IsItRelativeOperations = False
			LabelOperationFormula.Text = ""
			LabelOperationFormula.Visible = False
			EnableMathOperationDialogParts(True)
			IsMath = True
		Else
			Select Case MyOperatorEnum
				Case OperatorEnum.Sum
					TextBoxName.Text = "(M1+M2)"
					CboOperator.SelectedIndex = 0
				Case OperatorEnum.Difference
					TextBoxName.Text = "(M1-M2)"
					CboOperator.SelectedIndex = 1
				Case OperatorEnum.DifferenceInPercent
					TextBoxName.Text = "(M1-M2)/M1"
					CboOperator.SelectedIndex = 2
				Case OperatorEnum.Ratio
					TextBoxName.Text = "(M1/M2)"
					CboOperator.SelectedIndex = 3
				Case OperatorEnum.Markup
					TextBoxName.Text = "(M1-M2)/M2"
					CboOperator.SelectedIndex = 4
				Case OperatorEnum.Product
					TextBoxName.Text = "(M1*M2)"
					CboOperator.SelectedIndex = 5
			End Select
			LabelRelation.Text = CubePlayerLocalization.Z0004_RELATION
			If DataSourceType.ToLower = "measuredata" Then
				Me.AddLogicalOperations()
			End If
		End If
		' Starts with the threshold fields hidden and the M2 inputs shown; relative mode hides M2
		' again through RelativeCalculationnsInit below.
		EnableSecondCalculations(False)

		mvarMdxCommand = ""
		mvarWithMemberExpression = ""
		' With no selected item SelectedItems(0) throws and the empty catch leaves both measures
		' unset; the second item becomes M2 only when its Tag is set. mvarM1 holds the
		' ListViewItem itself, not its Tag.
		Try
			TextBoxM1.Text = DesignerMemberData.SelectedItems(0).Text
			mvarM1 = DesignerMemberData.SelectedItems(0)
			If DesignerMemberData IsNot Nothing AndAlso DesignerMemberData.SelectedItems.Count > 1 Then
				If DesignerMemberData.SelectedItems(1).Tag IsNot Nothing Then
					TextBoxM2.Text = DesignerMemberData.SelectedItems(1).Text
					mvarM2 = DesignerMemberData.SelectedItems(1)
				End If
			End If
		Catch ex As Exception

		End Try
		Me.InitColors()
		If Me.IsItRelativeOperations = True Then
			Me.RelativeCalculationnsInit()
		End If
		If IsMath = True Then
			Me.UpdateButtonStatus()
		End If
		ResetLocalization()
	End Sub
	' INIT by CALLER
	Public Sub New(ByVal ListViewMembers As ListView, _
			 ByVal m1 As Measure, ByVal m2 As Measure, _
			 Optional ByVal MyOperatorEnum As OperatorEnum = OperatorEnum.Sum, _
			 Optional ByVal myMeasuretemplate As String = "", _
			 Optional ByVal myFormat As String = "#,#0.00", _
			 Optional ByVal MYSolveOrder As String = "0", _
			 Optional ByVal V1 As Double = 0.0, _
			 Optional ByVal V2 As Double = 0.0, _
			 Optional ByVal MathExpression As String = "", _
			 Optional ByVal M1name As String = "", _
			 Optional ByVal M2name As String = "", _
			 Optional ByVal ccube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = Nothing)
		' Edit variant: restores a stored measure from its two source measures, template code,
		' format, solve order, the two thresholds and a math expression. Most steps that parse or
		' index input sit in their own Try, so a bad value skips just that step.
		MyBase.New()
		' This call is required by the designer.
		InitializeComponent()
		DesignerMemberData = ListViewMembers
		' Cube must be assigned before the caption cutting below, which reads its measure
		' dimension unique name, and before the selectors, which use it in designer mode.
		Cube = ccube
		If MyOperatorEnum = OperatorEnum.Relative Then
			CboOperator.Items.Clear()
			AddRelativeOperations()
			IsItRelativeOperations = True
			LabelOperationFormula.Text = ""
		ElseIf MyOperatorEnum = OperatorEnum.Math Then
			CboOperator.Items.Clear()
			CboOperator.Visible = False
			CboOperator.Enabled = False
			IsItRelativeOperations = False
			LabelOperationFormula.Text = ""
			LabelOperationFormula.Visible = False
			EnableMathOperationDialogParts(True)
			TextBoxMathExpression.Text = MathExpression
			IsMath = True
		Else

			Select Case MyOperatorEnum
				Case OperatorEnum.Sum
					TextBoxName.Text = "(M1+M2)"
					CboOperator.SelectedIndex = 0
				Case OperatorEnum.Difference
					TextBoxName.Text = "(M1-M2)"
					CboOperator.SelectedIndex = 1
				Case OperatorEnum.DifferenceInPercent
					TextBoxName.Text = "(M1-M2)/M1"
					CboOperator.SelectedIndex = 2
				Case OperatorEnum.Ratio
					TextBoxName.Text = "(M1/M2)"
					CboOperator.SelectedIndex = 3
				Case OperatorEnum.Markup
					TextBoxName.Text = "(M1-M2)/M2"
					CboOperator.SelectedIndex = 4
				Case OperatorEnum.Product
					TextBoxName.Text = "(M1*M2)"
					CboOperator.SelectedIndex = 5
			End Select
			' IsLogicalTemplate admits the logical entries when the template code maps into 6 to
			' 12, so the SelectedIndex set from the template further down can reach them.
			If DataSourceType.ToLower = "measuredata" OrElse IsLogicalTemplate(myMeasuretemplate) Then
				Me.AddLogicalOperations()
			End If
		End If
		mvarMdxCommand = ""
		mvarWithMemberExpression = ""
		EnableSecondCalculations(False)
		Try
			Dim mn1 As String = ""
			' The display name for M1 is its caption when set, else its unique name cut down; M1
			' is stored afterwards even when it is Nothing.
			If m1 IsNot Nothing Then
				If m1.MemberCaption = "" Then
					' The caption is cut out of the unique name. For "[Measures].[Sales]" with
					' dimension "[Measures]", removing the prefix leaves ".[Sales]", and
					' Substring(2, Len - 3) gives "Sales". If Cube is Nothing, the bracketed
					' name branch below is used instead.
					If Cube IsNot Nothing AndAlso m1.UniqueName.StartsWith(Cube.MeasureLevel.Dimension.UniqueName) Then
						mn1 = Replace(m1.UniqueName, Cube.MeasureLevel.Dimension.UniqueName, "")
						mn1 = mn1.Substring(2, mn1.Length - 3)
						TextBoxM1.Text = mn1
					Else
						' For "[Sales]", Substring(1, 7 - 2) drops the outer brackets and leaves
						' "Sales"; names without a leading bracket are shown unchanged.
						If m1.UniqueName.StartsWith("[") Then
							mn1 = m1.UniqueName.Substring(1, m1.UniqueName.Length - 2)
							TextBoxM1.Text = mn1
						Else
							TextBoxM1.Text = m1.UniqueName
						End If
					End If

				Else
					TextBoxM1.Text = m1.MemberCaption
				End If
			End If
			mvarM1 = m1
			' M2 follows the same rules, reusing mn1 as scratch.
			If m2 IsNot Nothing Then
				If m2.MemberCaption = "" Then
					If Cube IsNot Nothing AndAlso m2.UniqueName.StartsWith(Cube.MeasureLevel.Dimension.UniqueName) Then
						mn1 = Replace(m2.UniqueName, Cube.MeasureLevel.Dimension.UniqueName, "")
						mn1 = mn1.Substring(2, mn1.Length - 3)
						TextBoxM2.Text = mn1
					Else
						If m2.UniqueName.StartsWith("[") Then
							mn1 = m2.UniqueName.Substring(1, m2.UniqueName.Length - 2)
							TextBoxM2.Text = mn1
						Else
							TextBoxM2.Text = m2.UniqueName
						End If
					End If
				Else
					TextBoxM2.Text = m2.MemberCaption
				End If
			End If
			mvarM2 = m2
			' The measure caption is the first selected item's text; with nothing selected this
			' throws after M1 and M2 are already stored, and the catch keeps them.
			TextBoxName.Text = ListViewMembers.SelectedItems(0).Text
		Catch ex As Exception
		End Try
		InitColors()
		Dim CalculationIndex As Integer = 0
		' Template code to index: "3" gives 3, "205" gives 5, "312" gives 12. Negative codes, 13
		' to 199 and exactly 299 change nothing; a non-number or an index past the item count
		' throws and is caught, keeping the index chosen by the operator switch.
		If myMeasuretemplate <> "" Then
			Try
				CalculationIndex = CInt(myMeasuretemplate)
				If CalculationIndex > -1 AndAlso CalculationIndex < 13 Then
					CboOperator.SelectedIndex = CalculationIndex
				ElseIf CalculationIndex >= 200 AndAlso CalculationIndex < 299 Then
					CboOperator.SelectedIndex = CalculationIndex - 200
				ElseIf CalculationIndex >= 300 Then
					CboOperator.SelectedIndex = CalculationIndex - 300
				End If
			Catch ex As Exception
			End Try
		End If
		' Setting Value raises ValueChanged, which copies the numbers into v1 and v2; a value
		' outside the spinner's Minimum and Maximum throws, and because V2 is set first a failure
		' there skips V1 too.
		Try
			NumericUpDownHigh.Value = V2
			NumericUpDownLow.Value = V1
		Catch ex As Exception
		End Try
		cboFormatString.Text = myFormat
		Try
			' A non-numeric solve order throws in CInt and leaves NUDSolveOrder unchanged.
			NUDSolveOrder.Value = CInt(MYSolveOrder)
		Catch ex As Exception
		End Try
		' IsEdit skips the duplicate-name check in OnButtonOkClickDesigner and the " ????" name
		' proposal in InitialiseControlStateDesigner.
		IsEdit = True
		If IsItRelativeOperations = True Then
			RelativeCalculationnsInit()
		End If
		If IsMath = True Then
			UpdateButtonStatus()
		End If
		ResetLocalization()
	End Sub
	' with objects
	Public Sub New(ByVal ListViewMembers As ListView, ByVal m1 As Object, ByVal m2 As Object, _
			 ByVal mojaformula As String, ByVal mojSolveOrder As String, ByVal mojFormat As String, ByVal DataSourceType As String, Optional ByVal MyOperatorEnum As OperatorEnum = OperatorEnum.Sum)
		' Variant for CPMember objects with a stored formula, solve order and format; both
		' selector buttons stay disabled so the measures cannot be swapped.
		MyBase.New()
		' This call is required by the designer.
		InitializeComponent()
		DesignerMemberData = ListViewMembers
		myFormatString = mojFormat
		mySolverOrder = mojSolveOrder
		formula = mojaformula
		TextBoxMathExpression.Text = mojaformula
		cboFormatString.Text = mojFormat
		' mojSolveOrder must convert to an Integer within NUDSolveOrder's range; this conversion
		' is not inside a Try, so bad text fails the constructor.
		NUDSolveOrder.Value = CType(mojSolveOrder, Integer)

		' This is VARIABLES init
		ButtonSelectM1.Enabled = False
		ButtonSelectM2.Enabled = False
		If MyOperatorEnum = OperatorEnum.Relative Then
			CboOperator.Items.Clear()
			AddRelativeOperations()
			LabelOperationFormula.Text = ""
			LabelRelation.Text = CubePlayerLocalization.Z0078_RELATIONS
			IsItRelativeOperations = True
		ElseIf MyOperatorEnum = OperatorEnum.Math Then
			CboOperator.Items.Clear()
			CboOperator.Visible = False
			CboOperator.Enabled = False
			IsItRelativeOperations = False
			LabelOperationFormula.Text = ""
			LabelOperationFormula.Visible = False
			EnableMathOperationDialogParts(True)
			IsMath = True
		Else

			Select Case MyOperatorEnum
				Case OperatorEnum.Sum
					TextBoxName.Text = "(M1+M2)"
					CboOperator.SelectedIndex = 0
				Case OperatorEnum.Difference
					TextBoxName.Text = "(M1-M2)"
					CboOperator.SelectedIndex = 1
				Case OperatorEnum.DifferenceInPercent
					TextBoxName.Text = "(M1-M2)/M1"
					CboOperator.SelectedIndex = 2
				Case OperatorEnum.Ratio
					TextBoxName.Text = "(M1/M2)"
					CboOperator.SelectedIndex = 3
				Case OperatorEnum.Markup
					TextBoxName.Text = "(M1-M2)/M2"
					CboOperator.SelectedIndex = 4
				Case OperatorEnum.Product
					TextBoxName.Text = "(M1*M2)"
					CboOperator.SelectedIndex = 5
			End Select
			LabelRelation.Text = CubePlayerLocalization.Z0004_RELATION
			If DataSourceType.ToLower = "measuredata" Then
				Me.AddLogicalOperations()
			End If
		End If
		EnableSecondCalculations(False)

		mvarMdxCommand = ""
		mvarWithMemberExpression = ""
		' init measures m1 and m2
		Try
			' Only objects whose exact runtime type is CPMember are taken; anything else leaves
			' that measure and its text box empty.
			If m1 IsNot Nothing AndAlso m1.GetType Is GetType(CPMember) Then
				TextBoxM1.Text = DirectCast(m1, CPMember).Caption
				mvarM1 = m1
			End If
			If m2 IsNot Nothing AndAlso m2.GetType Is GetType(CPMember) Then
				TextBoxM2.Text = DirectCast(m2, CPMember).Caption
				mvarM2 = m2
			End If
		Catch ex As Exception
		End Try
		' Disabled a second time because EnableSecondCalculations(False) above re-enables
		' ButtonSelectM2.
		ButtonSelectM1.Enabled = False
		ButtonSelectM2.Enabled = False
		If ListViewMembers.SelectedItems.Count > 0 Then
			TextBoxName.Text = ListViewMembers.SelectedItems(0).Text
		End If
		InitColors()
		If IsItRelativeOperations = True Then
			RelativeCalculationnsInit()
		End If
		If IsMath = True Then
			UpdateButtonStatus()
		End If
		ResetLocalization()
	End Sub
	''' <summary>
	''' The panel title depends on the mode flags, so this must run after they are set; it also
	''' overwrites LabelRelation with the relation caption, replacing text the constructors set.
	''' </summary>
	Private Sub ResetLocalization()
		Try
			Me.Text = CubePlayerLocalization.POPUP_MENU_CREATE_MEASURE
			If IsItRelativeOperations = True Then
				PanelTop.PanelText = "Relative calculations"
				Label2.Visible = False
			ElseIf IsMath = True Then
				PanelTop.PanelText = "Math calculations"
			Else
				PanelTop.PanelText = CubePlayerLocalization.MEASURE_SIMPLE_CALCULATIONS
			End If

			LabelMeasureName.Text = CubePlayerLocalization.Z0004_NAME
			LabelRelation.Text = CubePlayerLocalization.Z0004_RELATION
			LabelFormatString.Text = CubePlayerLocalization.Z0004_FORMAT_STRING
			LabelSolveOrder.Text = CubePlayerLocalization.Z0004_SOLVE_ORDER
			LabelMeasure1.Text = "M1      " + CubePlayerLocalization.ELEMENT_MEASURE + " 1"
			LabelMeasure2.Text = "M2      " + CubePlayerLocalization.ELEMENT_MEASURE + " 2"
			ButtonSelectM1.Text = CubePlayerLocalization.ELEMENT_SELECT
			ButtonSelectM2.Text = CubePlayerLocalization.ELEMENT_SELECT

			ButtonOk.Text = CubePlayerLocalization.ELEMENT_ACCEPT
			ButtonCancel.Text = CubePlayerLocalization.ELEMENT_CANCEL
			ButtonHelp.Text = CubePlayerLocalization.ELEMENT_HELP
			' Item 0 of the format list becomes the write-own-format entry; the OK builders take
			' SelectedItem only for indexes above 0, and typed text only when the index is not 0.
			cboFormatString.Items(0) = CubePlayerLocalization.Z0078_WRITE_OWN_FORMAT
			ButtonTestExpression.Text = CubePlayerLocalization.Z0083_TEST_MATH_EXPRESSION
		Catch ex As Exception
		End Try
	End Sub
	''' <summary>
	''' Seven threshold tests on M1: the first five compare with one bound and the last two with a
	''' range, and CboOperator_SelectedIndexChanged shows one or both spinners to match.
	''' </summary>
	Private Sub AddLogicalOperations()
		CboOperator.Items.Add("M >")
		CboOperator.Items.Add("M >=")
		CboOperator.Items.Add("M <")
		CboOperator.Items.Add("M <=")
		CboOperator.Items.Add("M =")
		CboOperator.Items.Add("> M <")
		CboOperator.Items.Add("< M ... M >")
	End Sub
	''' <summary>
	''' Applies the same 200 and 300 offsets as the edit constructor's template mapping and reports
	''' whether the result is a logical index: "206" gives 6 and True, "305" gives 5 and False,
	''' while "299" stays 299 and "abc" fails TryParse, both False.
	''' </summary>
	Private Function IsLogicalTemplate(ByVal template As String) As Boolean
		Dim code As Integer
		If Not Integer.TryParse(template, code) Then Return False
		If code >= 200 AndAlso code < 299 Then
			code -= 200
		ElseIf code >= 300 Then
			code -= 300
		End If
		Return code >= 6 AndAlso code <= 12
	End Function
	''' <summary>
	''' Designer sources reach here as a ListViewItem, a Measure or a QueryMeasure; the item is
	''' unwrapped to its Tag first, and Nothing or any other type gives "".
	''' </summary>
	Private Function DesignerUniqueName(ByVal m As Object) As String
		If TypeOf m Is ListViewItem Then m = DirectCast(m, ListViewItem).Tag
		If TypeOf m Is Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure Then Return DirectCast(m, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).UniqueName
		If TypeOf m Is QueryMeasure Then Return DirectCast(m, QueryMeasure).MeasureName
		Return ""
	End Function
	''' <summary>
	''' Twelve relative entries at indexes 0 to 11, each label numbered one above its index;
	''' CboOperator_SelectedIndexChanged groups them by kind of result to pick the format string.
	''' </summary>
	Private Sub AddRelativeOperations()
		' RELATIVE CALCULATIONS with measures
		CboOperator.Items.Add("1 - Diff %")
		CboOperator.Items.Add("2 - Diff index")
		CboOperator.Items.Add("3 - Diff B-A")
		CboOperator.Items.Add("4 - Rank")
		CboOperator.Items.Add("5 - Percentage in series")
		CboOperator.Items.Add("6 - Percentage in set")
		CboOperator.Items.Add("7 - Diff % <> M")
		CboOperator.Items.Add("8 - Diff index  <> M")
		CboOperator.Items.Add("9 - Diff B-A  <> M")
		CboOperator.Items.Add("10 - Diff of pairs %")
		CboOperator.Items.Add("11 - Diff of pairs index")
		CboOperator.Items.Add("12 - Diff of pairs B-A")
	End Sub
	''' <summary>
	''' Set True only by the constructors taking OperatorEnum.Relative; it selects the relative
	''' branch in the change handler and UpdateButtonStatus and the title in ResetLocalization.
	''' </summary>
	Private IsItRelativeOperations As Boolean = False
	''' <summary>
	''' Relative calculations use M1 alone, so the M2 inputs are hidden and the OK button is
	''' re-evaluated; the change handler calls this after EnableSecondCalculations(False), which
	''' would otherwise show M2 again.
	''' </summary>
	Private Sub RelativeCalculationnsInit()
		ButtonSelectM2.Visible = False
		ButtonSelectM2.Enabled = False
		TextBoxM2.Enabled = False
		TextBoxM2.Visible = False
		LabelMeasure2.Visible = False
		UpdateButtonStatus()
	End Sub
#End Region
#Region "Read only Properties for DialogCalculateDialog"
	''' <summary>
	''' Swaps between two layouts: True shows both threshold spinners and the second formula label
	''' for the range operators and hides the M2 inputs and first formula label; False does the
	''' reverse.
	''' </summary>
	Private Sub EnableSecondCalculations(ByVal enable As Boolean)
		LabelOperationFormula2.Enabled = enable
		LabelOperationFormula2.Visible = enable
		NumericUpDownHigh.Enabled = enable
		NumericUpDownLow.Enabled = enable
		LabelOperationFormula2.Visible = enable
		NumericUpDownHigh.Visible = enable
		NumericUpDownLow.Visible = enable
		LabelOperationFormula.Enabled = Not enable
		LabelOperationFormula.Visible = Not enable
		TextBoxM2.Enabled = Not enable
		TextBoxM2.Visible = Not enable
		ButtonSelectM2.Enabled = Not enable
		ButtonSelectM2.Visible = Not enable
		LabelMeasure2.Visible = Not enable
	End Sub
	''' <summary>
	''' Touches only the threshold controls, leaving M2 and the first formula label as they were,
	''' which the math setup relies on.
	''' </summary>
	Private Sub EnableSecondCalculationsFields(ByVal enable As Boolean)
		LabelOperationFormula2.Enabled = enable
		LabelOperationFormula2.Visible = enable
		NumericUpDownHigh.Enabled = enable
		NumericUpDownLow.Enabled = enable
		LabelOperationFormula2.Visible = enable
		NumericUpDownHigh.Visible = enable
		NumericUpDownLow.Visible = enable
	End Sub
	''' <summary>
	''' Like EnableSecondCalculations but with the high spinner inverted, so True shows only the low
	''' bound.
	''' </summary>
	Private Sub EnableSecondCalculationsLeft(ByVal enable As Boolean)
		LabelOperationFormula2.Enabled = enable
		LabelOperationFormula2.Visible = enable
		NumericUpDownHigh.Enabled = Not enable
		NumericUpDownLow.Enabled = enable
		LabelOperationFormula2.Visible = enable
		NumericUpDownHigh.Visible = Not enable
		NumericUpDownLow.Visible = enable
		LabelOperationFormula.Enabled = Not enable
		LabelOperationFormula.Visible = Not enable
		TextBoxM2.Enabled = Not enable
		TextBoxM2.Visible = Not enable
		ButtonSelectM2.Enabled = Not enable
		ButtonSelectM2.Visible = Not enable
		LabelMeasure2.Visible = Not enable
	End Sub
	''' <summary>
	''' True shows only the high spinner; the single-bound operators 6 to 10 use it because their
	''' MDX compares M1 with v2, which mirrors NumericUpDownHigh.
	''' </summary>
	Private Sub EnableSecondCalculationsRight(ByVal enable As Boolean)
		LabelOperationFormula2.Enabled = enable
		LabelOperationFormula2.Visible = enable
		NumericUpDownHigh.Enabled = enable
		NumericUpDownLow.Enabled = Not enable
		LabelOperationFormula2.Visible = enable
		NumericUpDownHigh.Visible = enable
		NumericUpDownLow.Visible = Not enable
		LabelOperationFormula.Enabled = Not enable
		LabelOperationFormula.Visible = Not enable
		TextBoxM2.Enabled = Not enable
		TextBoxM2.Visible = Not enable
		ButtonSelectM2.Enabled = Not enable
		ButtonSelectM2.Visible = Not enable
		LabelMeasure2.Visible = Not enable
	End Sub

	''' <summary>
	''' Source of captions for CheckName and of WITH members and the selected cube in the query
	''' builder; Nothing routes OK to the member builder.
	''' </summary>
	Private mvarQueryTableResult As QueryTableResult
	''' <summary>
	''' Holds whatever the current source gave: a Measure, QueryMeasure, ListViewItem or CPMember,
	''' and its readers branch on the runtime type.
	''' </summary>
	Private mvarM1 As Object
	Private mvarM2 As Object
	''' <summary>
	''' Pipe-delimited tokens of the member definition, built by the OK builders; empty until a
	''' builder in an operator mode succeeds.
	''' </summary>
	Private mvarMdxCommand As String
	Private mvarWithMemberExpression As String
	''' <summary>
	''' Starts as an empty ListView; the query-table constructor replaces it with its argument,
	''' which may be Nothing, and the query builder checks names against the Measure in each item's
	''' Tag.
	''' </summary>
	Private DesignerMeasureData As New ListView
	''' <summary>
	''' List taken by the designer and member constructors, used to fill the measure selectors when
	''' there is no query result and for the duplicate-name check in designer mode.
	''' </summary>
	Private DesignerMemberData As New ListView
	Public CalculatedMember As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
	''' <summary>
	''' Picks the visual style from the exact type of the global tool strip renderer; the dark and
	''' light renderers also recolor the top and bottom panels, and the form background ends up
	''' white in every branch and after any exception.
	''' </summary>
	Public Sub InitColors()
		Try
			If ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer) Then
				Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
			ElseIf ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer) Then
				Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
				PanelTop.BackColor = Color.FromArgb(142, 142, 142)
				PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
				PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)
				PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
			ElseIf ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer) Then
				Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
				PanelTop.BackColor = Color.FromArgb(232, 232, 232)
				PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
				PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
				PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)
				PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
			ElseIf ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer) Then
				Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
				Me.BackColor = System.Drawing.Color.White

			ElseIf ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer) Then
				Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
			Else
				Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
			End If
			Me.BackColor = System.Drawing.Color.White
		Catch ex As Exception
			Me.BackColor = System.Drawing.Color.White
		End Try
	End Sub
	Public Sub CheckName(ByVal MyQueryTableResult As QueryTableResult, ByVal MyOperatorEnum As OperatorEnum, Optional ByVal mycounter As Integer = 0)
		Dim counter As Integer = 0
		counter = mycounter
		' The loop keeps going after a rename, so later captions are compared with the new text as
		' well.
		For Each tmpQueryMeasure As QueryMeasure In MyQueryTableResult.QueryMeasures
			If tmpQueryMeasure.MeasureCaption = TextBoxName.Text Then
				counter += 1
				TextBoxName.Text = TextBoxName.Text + " " + counter.ToString
				CheckName(MyQueryTableResult, MyOperatorEnum, counter)
			End If
		Next
	End Sub
	Public ReadOnly Property QueryTableResult() As QueryTableResult
		Get
			Return mvarQueryTableResult
		End Get
	End Property
	Public ReadOnly Property M1() As Object
		Get
			Return mvarM1
		End Get
	End Property

	Public ReadOnly Property M2() As Object
		Get
			Return mvarM2
		End Get
	End Property

	Public ReadOnly Property MdxCommand() As String
		Get
			Return mvarMdxCommand
		End Get
	End Property
	''' <summary>
	''' Rebuilt on every read: M1 and M2, when they are Measure objects and an arithmetic operator
	''' is chosen, seed a list of unique names; measures they reference by name are added, the names
	''' are mapped back to cube measures that carry a WITH member expression, and those expressions
	''' are joined, each followed by "|".
	''' </summary>
	Public ReadOnly Property WithMemberExpression() As String
		Get
			mvarWithMemberExpression = ""
			mvarInternalMeasures = New InternalMeasures
			Dim MyInternalMeasure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
			Try
				Select Case CboOperator.SelectedIndex
					Case 0, 1, 2, 3, 4, 5
						' If M1 or M2 is Nothing, GetType throws; the catch keeps whatever was
						' added before, so M1 alone still counts when M2 is missing.
						If mvarM1.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) Then
							mvarInternalMeasures.Add(DirectCast(mvarM1, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure))
						End If
						If mvarM2.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) Then
							mvarInternalMeasures.Add(DirectCast(mvarM2, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure))
						End If
				End Select
			Catch ex As Exception
			End Try
			If mvarInternalMeasures.Count > 0 Then
				Dim MyStrings As New CPStrings
				' Trace: M1 "[Measures].[Margin]" whose expression mentions "[Measures].[Sales]",
				' a measure in the same group, gives the names Margin then Sales; if both have
				' expressions in the selected cube the result is Margin's expression, "|", Sales'
				' expression, "|".
				For Each MyInternalMeasure In mvarInternalMeasures
					MyStrings.Add(MyInternalMeasure.UniqueName)
				Next
				' Only the seed measures are scanned, so a measure referenced by Sales itself is
				' not pulled in.
				For Each MyInternalMeasure In mvarInternalMeasures
					ExtractAdditionMeasures(MyStrings, MyInternalMeasure)
				Next
				If MyStrings.Count > 0 Then
					' The seeds are dropped here and replaced from the cube, so a name without a
					' WITH expression in the cube does not appear; repeated names are absorbed by
					' InternalMeasures.Add.
					mvarInternalMeasures.Clear()
					Dim mycounter As Integer
					For mycounter = 0 To MyStrings.Count - 1
						ExtractWithMeasures(MyStrings(mycounter))
					Next
				End If
			End If
			If mvarInternalMeasures.Count > 0 Then
				For Each MyInternalMeasure In mvarInternalMeasures
					If MyInternalMeasure.WithMemberExpression <> "" Then
						mvarWithMemberExpression += MyInternalMeasure.WithMemberExpression + "|"
					End If
				Next
			End If
			Return mvarWithMemberExpression
		End Get
	End Property
	Private mvarInternalMeasures As InternalMeasures
	''' <summary>
	''' Adds to MyStrings each measure of MyMeasure's level groups, other than MyMeasure itself,
	''' whose unique name appears in MyMeasure's WITH expression, compared without letter case; a
	''' missing level or an empty group list adds nothing. ByRef lets it create the list when handed
	''' Nothing.
	''' </summary>
	Private Sub ExtractAdditionMeasures(ByRef MyStrings As CPStrings, ByRef MyMeasure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
		Try
			If MyStrings Is Nothing Then
				MyStrings = New CPStrings
			End If
			If MyMeasure.Level Is Nothing Then
				Exit Sub
			End If
			If MyMeasure.Level.UserMeasureGroups Is Nothing Then
				Exit Sub
			End If
			If MyMeasure.Level.UserMeasureGroups.Count <= 0 Then
				Exit Sub
			End If
			For Each MyMeasureGroup As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup In MyMeasure.Level.UserMeasureGroups
				If MyMeasureGroup.Measures.Count > 0 Then
					For Each Measure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure In MyMeasureGroup.Measures
						If Not Measure.UniqueName.Equals(MyMeasure.UniqueName) Then
							If MyMeasure.WithMemberExpression.ToUpper.Contains(Measure.UniqueName.ToUpper) Then
								MyStrings.Add(Measure.UniqueName)
							End If
						End If
					Next
				End If
			Next
		Catch ex As Exception

		End Try
	End Sub
	''' <summary>
	''' Finds the measure with exactly this unique name, letter case included, among the selected
	''' cube's measure groups and keeps it only if it has a WITH expression; a missing query result
	''' or cube throws into the empty catch and adds nothing.
	''' </summary>
	Private Sub ExtractWithMeasures(ByRef MyUniqueName As String)
		Try
			If QueryTableResult.SelectedCube.MeasureLevel Is Nothing Then
				Exit Sub
			End If
			Dim MyLevel As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
			MyLevel = QueryTableResult.SelectedCube.MeasureLevel
			If MyLevel.UserMeasureGroups Is Nothing Then
				Exit Sub
			End If
			If MyLevel.UserMeasureGroups.Count <= 0 Then
				Exit Sub
			End If
			For Each MyMeasureGroup As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup In MyLevel.UserMeasureGroups
				If MyMeasureGroup.Measures.Count > 0 Then
					For Each Measure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure In MyMeasureGroup.Measures
						If Measure.UniqueName.Equals(MyUniqueName) AndAlso Not Measure.WithMemberExpression = "" Then
							mvarInternalMeasures.Add(Measure)
						End If
					Next
				End If
			Next
		Catch ex As Exception

		End Try
	End Sub
	''' <summary>
	''' Ordered list of Measure objects in which Add keeps at most one entry per UniqueName;
	''' WithMemberExpression builds a new one on every read.
	''' </summary>
	Private Class InternalMeasures
		Inherits CollectionBase
		Public Sub New()
			MyBase.New()
		End Sub
		''' <summary>
		''' Appends when the unique name is new and returns its index; for a name already present
		''' nothing is inserted and the result comes from IndexOf of the object passed in.
		''' </summary>
		Public Function Add(ByVal [MyCategory] As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) As Integer
			If Not CheckingExistingItem([MyCategory].UniqueName) Then
				Insert(List.Count, [MyCategory])
				Return List.Count - 1
			End If
			Return Me.IndexOf(MyCategory)
		End Function
		Public Sub Insert(ByVal MyIndex As Integer, ByVal [MyCategory] As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
			List.Insert(MyIndex, [MyCategory])
		End Sub

		Default ReadOnly Property Item(ByVal Index As Integer) As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
			Get
				Return CType(List.Item(Index), Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
			End Get
		End Property

		''' <summary>
		''' Linear search by exact, case-sensitive unique name; Nothing when absent or when the list
		''' is empty.
		''' </summary>
		Default ReadOnly Property Item(ByVal Mykey As String) As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
			Get
				If Count <= 0 Then Return Nothing

				Dim MyIndex As Integer
				For MyIndex = 0 To Count - 1
					If Me.Item(MyIndex).UniqueName.Equals(Mykey) Then
						Return Me.Item(MyIndex)
					End If
				Next
				Return Nothing
			End Get
		End Property

		Public Sub Remove(ByVal [Category] As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
			List.Remove([Category])
		End Sub
		Public Function Contains(ByVal [Category] As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) As Boolean
			Return List.Contains([Category])
		End Function
		Public Function IndexOf(ByVal [Category] As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) As Integer
			Return List.IndexOf([Category])
		End Function
		''' <summary>
		''' Uses the same exact comparison as the string indexer.
		''' </summary>
		Private Function CheckingExistingItem(ByVal Key As String) As Boolean
			If Count <= 0 Then Return False
			Dim MyIndex As Integer
			For MyIndex = 0 To Count - 1
				If Me.Item(MyIndex).UniqueName.Equals(Key) Then
					Return True
				End If
			Next
			Return False
		End Function
	End Class
	' returns UniqueName with Measures dimension prefix
	Public ReadOnly Property UniqueName() As String
		Get
			' "  Profit " gives "[Measures].[Profit]", the same bracketed form the builders write
			' as the member name.
			Return "[Measures].[" + TextBoxName.Text.Trim() + "]"
		End Get
	End Property
	Public ReadOnly Property MeasureName() As String
		Get
			Return TextBoxName.Text.Trim
		End Get
	End Property
#End Region

#Region "New initialisation state for DialogCalculateDialog"
	''' <summary>
	''' The picker reads from the query result normally and from Cube once
	''' InitialiseControlStateDesigner has set IsItDesigner; with no query result it is filled from
	''' DesignerMemberData. The chosen object becomes M1 whatever its type, though a ListViewItem
	''' only updates the text when there is no query result.
	''' </summary>
	Private Sub OnButtonSelectM1(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSelectM1.Click

		Dim SelectMeasure As DialogPopupSelectMeasure
		If IsItDesigner = False Then
			SelectMeasure = New DialogPopupSelectMeasure(QueryTableResult)
		Else
			SelectMeasure = New DialogPopupSelectMeasure(Cube)
		End If
		SelectMeasure.ImageList16 = ImageList16
		SelectMeasure.ImageList16Olap = ImageList16Olap
		If QueryTableResult Is Nothing Then
			SelectMeasure.InitialiseControlStateListView(DesignerMemberData)
		Else
			SelectMeasure.InitialiseControlState(False)
		End If
		SelectMeasure.SetButtonIcons()
		SelectMeasure.ShowDialog(Me)
		If SelectMeasure.DialogOk Then
			If SelectMeasure.Measure IsNot Nothing Then
				Select Case SelectMeasure.Measure.GetType()
					Case GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
						TextBoxM1.Text = DirectCast(SelectMeasure.Measure, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).MemberCaption
					Case GetType(QueryMeasure)
						TextBoxM1.Text = DirectCast(SelectMeasure.Measure, QueryMeasure).MeasureCaption
					Case GetType(ListViewItem)
						If QueryTableResult Is Nothing Then
							TextBoxM1.Text = DirectCast(SelectMeasure.Measure, ListViewItem).Text
						End If
				End Select
				mvarM1 = SelectMeasure.Measure
			End If
		End If
		' The picker is detached, closed and disposed here, so each click builds a new one.
		RemoveOwnedForm(SelectMeasure)
		SelectMeasure.Close()
		SelectMeasure.Dispose()
		SelectMeasure = Nothing
	End Sub

	''' <summary>
	''' Same flow as OnButtonSelectM1, writing M2 and TextBoxM2.
	''' </summary>
	Private Sub OnButtonSelectM2(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSelectM2.Click

		Dim SelectMeasure As DialogPopupSelectMeasure
		If IsItDesigner = False Then
			SelectMeasure = New DialogPopupSelectMeasure(QueryTableResult)
		Else
			SelectMeasure = New DialogPopupSelectMeasure(Cube)
		End If
		SelectMeasure.ImageList16 = ImageList16
		SelectMeasure.ImageList16Olap = ImageList16Olap
		If QueryTableResult Is Nothing Then
			SelectMeasure.InitialiseControlStateListView(DesignerMemberData)
		Else
			SelectMeasure.InitialiseControlState(False)
		End If
		SelectMeasure.SetButtonIcons()
		SelectMeasure.ShowDialog(Me)
		If SelectMeasure.DialogOk Then
			If SelectMeasure.Measure IsNot Nothing Then
				Select Case SelectMeasure.Measure.GetType()
					Case GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
						TextBoxM2.Text = DirectCast(SelectMeasure.Measure, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).MemberCaption
					Case GetType(QueryMeasure)
						TextBoxM2.Text = DirectCast(SelectMeasure.Measure, QueryMeasure).MeasureCaption
					Case GetType(ListViewItem)
						If QueryTableResult Is Nothing Then
							TextBoxM2.Text = DirectCast(SelectMeasure.Measure, ListViewItem).Text
						End If
				End Select
				mvarM2 = SelectMeasure.Measure
			End If
		End If
		RemoveOwnedForm(SelectMeasure)
		SelectMeasure.Close()
		SelectMeasure.Dispose()
		SelectMeasure = Nothing
	End Sub
	''' <summary>
	''' Hides rather than closes, so the caller still owns the form and reads mvarDialogOk as False.
	''' </summary>
	Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
		mvarDialogOk = False
		Me.Hide()
	End Sub
	''' <summary>
	''' Croatian help for the "hr-HR" culture, English for any other culture or when none is set;
	''' errors from the help call are swallowed.
	''' </summary>
	Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
		Try
			If CubePlayerLocalization.Culture IsNot Nothing Then
				Dim ISOCode As String = CubePlayerLocalization.Culture.Name.ToString
				If ISOCode = "hr-HR" Then
					HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.DialogMeasureCalculateSimple, LanguageEnum.Croatia)
					Exit Sub
				ElseIf ISOCode = "" Then
					HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.DialogMeasureCalculateSimple, LanguageEnum.English)
					Exit Sub
				End If
			End If
			HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.DialogMeasureCalculateSimple, LanguageEnum.English)
		Catch ex As Exception

		End Try
	End Sub
	''' <summary>
	''' The index means different things by mode: arithmetic then logical entries normally, the
	''' twelve relative entries in relative mode, and -1 in math mode.
	''' </summary>
	Public ReadOnly Property Operation() As Integer
		Get
			Return CboOperator.SelectedIndex
		End Get
	End Property

	''' <summary>
	''' Outputs read by the caller after OK: format and solve order as text, and
	''' mvarMdxCommand_NoFormat, the bare quoted expression, filled for arithmetic operators only.
	''' </summary>
	Public myFormatString As String = ""
	Public mySolverOrder As String = ""
	Public mvarMdxCommand_NoFormat As String = ""


	Public caption As String = ""
	''' <summary>
	''' Mirror NumericUpDownLow and NumericUpDownHigh through their ValueChanged handlers; the
	''' logical MDX reads these fields, not the controls.
	''' </summary>
	Public v1 As Double = 0.0
	Public v2 As Double = 0.0
	''' <summary>
	''' The math expression, copied from TextBoxMathExpression when OK is pressed in math mode.
	''' </summary>
	Public formula As String = ""

	Private IsEdit As Boolean = False
	''' <summary>
	''' Extra WITH text for the caller, each part led by " |".
	''' </summary>
	Public withexpression As String = ""
	Public DataSourceType As String = ""



	''' <summary>
	''' Checks run in order: a "?" in the name, then math mode's M2 and name tests, then routing to
	''' the designer builder, then to the member builder when there is no query result; only the
	''' query builder continues below. Any exception in it is swallowed and the dialog stays open.
	''' </summary>
	Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
		Try
			Dim MdxFormuleCombined As String = ""
			Dim MdxWith As String = ""
			Dim formula1 As String = ""
			Dim formula2 As String = ""
			Dim MyResult As String
			Dim TupleMemberExpression1 As String = ""
			Dim TupleMemberExpression2 As String = ""

			' InitialiseControlStateDesigner can propose names ending in " ????", so this check
			' forces the user to replace the placeholder.
			If TextBoxName.Text.Contains("?") Then
				MessageBox.Show(CubePlayerLocalization.Z0079_MEASURE_NAME_COTAINS + " > ? <", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
				Exit Sub
			End If

			If IsMath = True Then
				' A math expression that mentions M2 in any letter case needs a chosen M2; M1 is
				' required earlier through UpdateButtonStatus, which keeps OK disabled without it.
				If TextBoxMathExpression.Text.ToUpper.Contains("M2") AndAlso mvarM2 Is Nothing Then
					MessageBox.Show(CubePlayerLocalization.Z0081_MEASURE_M2_NOT_DEFINED, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
					Exit Sub
				End If
				If String.IsNullOrEmpty(TextBoxName.Text) Then
					MessageBox.Show(CubePlayerLocalization.Z0081_MEASURE_NAME_EMPTY, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
					TextBoxName.Focus()
					Exit Sub
				End If
				formula = TextBoxMathExpression.Text
			End If

			If IsItDesigner = True Then
				OnButtonOkClickDesigner(MySender, e)
				Exit Sub
			End If
			If (QueryTableResult Is Nothing) Then
				OnButtonOkClickMember(MySender, e)
				Exit Sub
			End If

			Dim MyWithMemberQueries As Integer
			MyWithMemberQueries = QueryTableResult.QueryWithMembers.Count
			Dim MyMeasure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
			' Case-insensitive compare of the new name against Measure.Name in each designer item;
			' each Tag must be a Measure or the cast throws into the outer catch.
			If DesignerMeasureData IsNot Nothing Then
				For Each MyItem As ListViewItem In DesignerMeasureData.Items
					MyMeasure = DirectCast(MyItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
					If MyMeasure.Name.ToLower = TextBoxName.Text.ToLower Then
						MessageBox.Show(CubePlayerLocalization.Z0078_ALREADY_EXISTS_MEASURE + " " + MyMeasure.Name + " " + CubePlayerLocalization.Z0078_ALREADY_EXISTS_MEASURE_1 + ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						Exit Sub
					End If
				Next
			End If

			' A Measure gives its unique name; a QueryMeasure gives its MeasureName and, when the
			' matching designer measure is a tuple, its tuple WITH expression. Any other type
			' leaves formula1 empty, and the check further down then ends OK without closing.
			If mvarM1.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) Then
				formula1 = DirectCast(mvarM1, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).UniqueName
			ElseIf mvarM1.GetType Is GetType(QueryMeasure) Then
				formula1 = DirectCast(mvarM1, QueryMeasure).MeasureName
				If DesignerMeasureData IsNot Nothing Then
					For Each MyItem As ListViewItem In DesignerMeasureData.Items
						If DirectCast(MyItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).UniqueName = formula1 Then
							MyMeasure = DirectCast(MyItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
							If MyMeasure.IsItTuple = True Then
								TupleMemberExpression1 = MyMeasure.TupleWithMemberExpressionMDX
							End If
							Exit For
						End If
					Next
				End If
			End If

			' The first WITH member added to the query whose unique name equals formula1, ignoring
			' letter case, contributes its expression, joined to a tuple expression with " | "
			' when both exist.
			For Each MyQueryWithMember As QueryWithMember In QueryTableResult.QueryWithMembers
				If MyQueryWithMember.QueryWithType = QueryWithTypeEnum.AddingQueryWithMember AndAlso _
				 formula1.ToUpper = MyQueryWithMember.UniqueName.ToUpper Then
					If Not TupleMemberExpression1 = "" Then
						TupleMemberExpression1 += " | " + MyQueryWithMember.Expression
					Else
						TupleMemberExpression1 = MyQueryWithMember.Expression
					End If
					Exit For
				End If
			Next

			' M2 is resolved only for the arithmetic operators outside math mode; logical
			' operators and math expressions use M1 alone.
			If Not (CboOperator.SelectedIndex > 5 Or IsMath = True) Then
				If mvarM2.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) Then
					formula2 = DirectCast(mvarM2, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).UniqueName
				ElseIf mvarM2.GetType Is GetType(QueryMeasure) Then
					formula2 = DirectCast(mvarM2, QueryMeasure).MeasureName
					If DesignerMeasureData IsNot Nothing Then
						For Each MyItem As ListViewItem In DesignerMeasureData.Items
							If DirectCast(MyItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).UniqueName = formula2 Then
								MyMeasure = DirectCast(MyItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
								If MyMeasure.IsItTuple = True Then
									TupleMemberExpression2 = MyMeasure.TupleWithMemberExpressionMDX
								End If
								Exit For
							End If
						Next
					End If
				End If
				For Each MyQueryWithMember As QueryWithMember In QueryTableResult.QueryWithMembers
					If MyQueryWithMember.QueryWithType = QueryWithTypeEnum.AddingQueryWithMember AndAlso _
					 formula2.ToUpper = MyQueryWithMember.UniqueName.ToUpper Then
						If Not TupleMemberExpression2 = "" Then
							TupleMemberExpression2 += " | " + MyQueryWithMember.Expression
						Else
							TupleMemberExpression2 = MyQueryWithMember.Expression
						End If
						Exit For
					End If
				Next
				' look out for null
				If formula2 = "" Then
					Exit Sub
				End If
			End If
			If formula1 = "" Then
				Exit Sub
			End If
			mvarMdxCommand = ""
			Dim mvarMdxCommand_NF As String = ""
			' In math mode the index is -1 and no case matches, so mvarMdxCommand stays empty, no
			' FORMAT_STRING or SOLVE_ORDER is appended, and the dialog still closes with formula
			' holding the expression.
			Select Case CboOperator.SelectedIndex
				Case 0
					' SUM
					If mvarM1 Is Nothing Then
						Exit Sub
					End If
					If mvarM2 Is Nothing Then
						Exit Sub
					End If
					' For the name "Profit" with "[Measures].[Sales]" and "[Measures].[Cost]" the
					' tokens are
					' "MEMBER|[Measures].[Profit]|AS|'[Measures].[Sales]+[Measures].[Cost]'||",
					' ending with an empty token before any properties.
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'" + formula1 + "+" + formula2 + "'|"
					mvarMdxCommand_NF = "'" + formula1 + "+" + formula2 + "'|"
					mvarMdxCommand += "|"
				Case 1
					' DIFF
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'" + formula1 + "-" + formula2 + "'|"
					mvarMdxCommand_NF = "'" + formula1 + "-" + formula2 + "'|"
					mvarMdxCommand += "|"
				Case 2
					' PERCENT
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					' Percent divides the change by M1: with M1 200 and M2 150 the value is
					' (200-150)/200 = 0.25.
					mvarMdxCommand += "'(" + formula1 + "-" + formula2 + ")/" + formula1 + "'|"
					mvarMdxCommand_NF = "'(" + formula1 + "-" + formula2 + ")/" + formula1 + "'|"
					mvarMdxCommand += "|"
				Case 3
					' RATIO
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'" + formula1 + "/" + formula2 + "'|"
					mvarMdxCommand_NF = "'" + formula1 + "/" + formula2 + "'|"
					mvarMdxCommand += "|"
				Case 4
					' MARKUP
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					' Markup divides by M2 instead: with M1 200 and M2 150 it is (200-150)/150,
					' about 0.333.
					mvarMdxCommand += "'(" + formula1 + "-" + formula2 + ")/" + formula2 + "'|"
					mvarMdxCommand_NF = "'(" + formula1 + "-" + formula2 + ")/" + formula2 + "'|"
					mvarMdxCommand += "|"
				Case 5
					' PRODUCT
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'" + formula1 + "*" + formula2 + "'|"
					mvarMdxCommand_NF = "'" + formula1 + "*" + formula2 + "'|"
					mvarMdxCommand += "|"
				' The single-bound tests keep M1 where the test holds and return null elsewhere;
				' with v2 1000.5 the expression is "IIf([Measures].[Sales] > 1000.5,
				' [Measures].[Sales], null)", the invariant culture keeping "." as decimal
				' separator under any UI culture.
				Case 6
					' RELATIVE LOGICAL OPERATIONS

					' M>
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "IIf(" + formula1 + " > " + v2.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + formula1 + ", null)|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "|"
				Case 7
					' M>=
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "IIf(" + formula1 + " >= " + v2.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + formula1 + ", null)|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "|"
				Case 8
					' M<
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "IIf(" + formula1 + " < " + v2.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + formula1 + ", null)|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "|"
				Case 9
					' M<=
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "IIf(" + formula1 + " <= " + v2.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + formula1 + ", null)|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "|"
				Case 10
					' M=
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "IIf(" + formula1 + " = " + v2.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + formula1 + ", null)|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "|"
				' Range test with v1 as low and v2 as high bound: with v1 10 and v2 20, M1 15 is
				' kept and 10, 20 or 25 give null. This builder spreads the IIf over
				' CrLf-separated lines.
				Case 11
					' > M <
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'|"

					mvarMdxCommand += "'" + ControlChars.CrLf
					mvarMdxCommand += "iif" + ControlChars.CrLf
					mvarMdxCommand += "(" + ControlChars.CrLf
					mvarMdxCommand += formula1 + " > " + v1.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + ControlChars.CrLf
					mvarMdxCommand += "iif" + ControlChars.CrLf
					mvarMdxCommand += "(" + ControlChars.CrLf
					mvarMdxCommand += formula1 + " < " + v2.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + formula1 + ", null" + ControlChars.CrLf
					mvarMdxCommand += ") , null" + ControlChars.CrLf
					mvarMdxCommand += ") " + ControlChars.CrLf
					mvarMdxCommand += "'"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "|"
				' Outside-range test: M1 is kept when below v1 or above v2; with v1 10 and v2 20,
				' M1 5 and 25 are kept and 15 gives null.
				Case 12
					' < M >
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'|"

					mvarMdxCommand += "'" + ControlChars.CrLf
					mvarMdxCommand += "iif" + ControlChars.CrLf
					mvarMdxCommand += "(" + ControlChars.CrLf
					mvarMdxCommand += formula1 + " < " + v1.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + formula1 + ", " + ControlChars.CrLf
					mvarMdxCommand += "iif" + ControlChars.CrLf
					mvarMdxCommand += "(" + ControlChars.CrLf
					mvarMdxCommand += formula1 + " > " + v2.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + formula1 + ", null" + ControlChars.CrLf
					mvarMdxCommand += ") " + ControlChars.CrLf
					mvarMdxCommand += ") " + ControlChars.CrLf
					mvarMdxCommand += "'"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "|"
			End Select
			' Only the arithmetic cases fill the bare expression, so for logical operators this
			' becomes "".
			mvarMdxCommand_NoFormat = mvarMdxCommand_NF
			' With index 0 selected myFormatString keeps its earlier value; otherwise a listed
			' entry or the typed text is used. The property follows the last token as
			' ",FORMAT_STRING = 'Percent'|", and only when a definition was built.
			If (cboFormatString.SelectedIndex > 0 Or Not String.IsNullOrEmpty(cboFormatString.Text)) Then
				If cboFormatString.SelectedIndex > 0 Then
					myFormatString = cboFormatString.SelectedItem.ToString
				ElseIf cboFormatString.Text <> "" AndAlso Not cboFormatString.SelectedIndex = 0 Then
					myFormatString = cboFormatString.Text
				End If
				If Not mvarMdxCommand = "" Then
					mvarMdxCommand += ","
					mvarMdxCommand += "FORMAT_STRING = '" + myFormatString + "'|"
				End If
			End If
			' Solve order 0 adds nothing; 2 gives mySolverOrder "2" and ",SOLVE_ORDER = 2|".
			If NUDSolveOrder.Value > 0 Then
				mySolverOrder = Convert.ToInt32(NUDSolveOrder.Value).ToString
				If Not mvarMdxCommand = "" Then
					mvarMdxCommand += ","
					mvarMdxCommand += "SOLVE_ORDER = " + mySolverOrder + "|"
				End If
			End If
			' The first tuple expression replaces withexpression and the second is appended, each
			' led by " |".
			If Not TupleMemberExpression1 = "" Then
				withexpression = " |" + TupleMemberExpression1
			End If
			If Not TupleMemberExpression2 = "" Then
				withexpression += " |" + TupleMemberExpression2
			End If
			' caption keeps the trimmed name, and mvarDialogOk is set only after every step above
			' succeeded.
			caption = TextBoxName.Text.Trim
			mvarDialogOk = True
			Me.Hide()
		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' Designer builder: operands come from DesignerUniqueName, so a missing measure becomes "";
	''' the name check runs only for new measures, and the range operators are written on one line.
	''' </summary>
	Private Sub OnButtonOkClickDesigner(ByVal MySender As Object, ByVal e As System.EventArgs)
		Try
			Dim MdxFormuleCombined As String = ""
			Dim MdxWith As String = ""
			Dim formula1 As String = DesignerUniqueName(mvarM1)
			Dim formula2 As String = DesignerUniqueName(mvarM2)


			' Names clash without regard to letter case; TextBoxName is reselected so the user can
			' edit it.
			If Not DesignerMemberData Is Nothing AndAlso Not IsEdit Then
				Dim MyMeasure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
				For Each MyItem As ListViewItem In DesignerMemberData.Items
					MyMeasure = DirectCast(MyItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
					If MyMeasure.Name.ToLower = TextBoxName.Text.ToLower Then
						MessageBox.Show(CubePlayerLocalization.Z0078_ALREADY_EXISTS_MEASURE + " " + MyMeasure.Name + " " + CubePlayerLocalization.Z0078_ALREADY_EXISTS_MEASURE_1 + ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						TextBoxName.Select()
						Exit Sub
					End If
				Next
			End If

			Dim formulaX As String = ""
			mvarMdxCommand = ""
			Dim mvarMdxCommand_NF As String = ""
			Select Case CboOperator.SelectedIndex
				Case 0
					' SUM
					If mvarM1 Is Nothing Then
						Exit Sub
					End If
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'" + formula1 + "+" + formula2 + "'|"
					mvarMdxCommand_NF = "'" + formula1 + "+" + formula2 + "'|"
					mvarMdxCommand += "|"
				Case 1
					' DIFF
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'" + formula1 + "-" + formula2 + "'|"
					mvarMdxCommand_NF = "'" + formula1 + "-" + formula2 + "'|"
					mvarMdxCommand += "|"
				Case 2
					' PERCENT
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'(" + formula1 + "-" + formula2 + ")/" + formula1 + "'|"
					mvarMdxCommand_NF = "'(" + formula1 + "-" + formula2 + ")/" + formula1 + "'|"
					mvarMdxCommand += "|"
				Case 3
					' RATIO
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'" + formula1 + "/" + formula2 + "'|"
					mvarMdxCommand_NF = "'" + formula1 + "/" + formula2 + "'|"
					mvarMdxCommand += "|"
				Case 4
					' MARKUP
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'(" + formula1 + "-" + formula2 + ")/" + formula2 + "'|"
					mvarMdxCommand_NF = "'(" + formula1 + "-" + formula2 + ")/" + formula2 + "'|"
					mvarMdxCommand += "|"
				Case 5
					' PRODUCT
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'" + formula1 + "*" + formula2 + "'|"
					mvarMdxCommand_NF = "'" + formula1 + "*" + formula2 + "'|"
					mvarMdxCommand += "|"
				Case 6
					' RELATIVE LOGICAL OPERATIONS

					' M>
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "IIf(" + formula1 + " > " + v2.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + formula1 + ", null)|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "|"
				Case 7
					' M>=
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "IIf(" + formula1 + " >= " + v2.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + formula1 + ", null)|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "|"
				Case 8
					' M<
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "IIf(" + formula1 + " < " + v2.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + formula1 + ", null)|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "|"
				Case 9
					' M<=
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "IIf(" + formula1 + " <= " + v2.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + formula1 + ", null)|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "|"
				Case 10
					' M=
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "IIf(" + formula1 + " = " + v2.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + formula1 + ", null)|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "|"
				Case 11
					' > M <
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "IIf(" + formula1 + " > " + v1.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", IIf(" + formula1 + " < " + v2.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + formula1 + ", null), null)|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "|"
				Case 12
					' < M >
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'|"
					' With v1 10 and v2 20 the nested IIf returns M1 for 5 and 25 and null for 15.
					mvarMdxCommand += "IIf(" + formula1 + " < " + v1.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + formula1 + ", IIf(" + formula1 + " > " + v2.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + formula1 + ", null))|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "|"
				Case 13
					' two sets
					mvarMdxCommand += "MEMBER|"
					mvarMdxCommand += "[Measures].[" + TextBoxName.Text.Trim + "]|"
					mvarMdxCommand += "AS|"
					mvarMdxCommand += "'|"
					' Keeps M1 when it is not above v2 and returns null above it.
					mvarMdxCommand += "IIf(" + formula1 + " > " + v2.ToString() + ", null, " + formula1 + ")|"
					mvarMdxCommand += "'|"
					mvarMdxCommand += "|"
			End Select
			mvarMdxCommand_NoFormat = mvarMdxCommand_NF

			' Same format and solve order rules as the query builder.
			If (cboFormatString.SelectedIndex > 0 Or Not String.IsNullOrEmpty(cboFormatString.Text)) Then
				If cboFormatString.SelectedIndex > 0 Then
					myFormatString = cboFormatString.SelectedItem.ToString
				ElseIf cboFormatString.Text <> "" AndAlso Not cboFormatString.SelectedIndex = 0 Then
					myFormatString = cboFormatString.Text
				End If
				If Not mvarMdxCommand = "" Then
					mvarMdxCommand += ","
					mvarMdxCommand += "FORMAT_STRING = '" + myFormatString + "'|"
				End If
			End If
			If NUDSolveOrder.Value > 0 Then
				mySolverOrder = Convert.ToInt32(NUDSolveOrder.Value).ToString
				If Not mvarMdxCommand = "" Then
					mvarMdxCommand += ","
					mvarMdxCommand += "SOLVE_ORDER = " + mySolverOrder + "|"
				End If
			End If

			If Not MdxWith = "" Then
				withexpression = " |" + MdxWith
			End If
			' In designer mode withexpression gains " |" plus M1's unique name, such as "
			' |[Measures].[Sales]".
			If Not formula1 = "" Then
				withexpression += " |" + formula1
			End If
			caption = TextBoxName.Text.Trim
			mvarDialogOk = True
			Me.Hide()
		Catch ex As Exception

		End Try
	End Sub
	''' <summary>
	''' Member builder: needs only M1, builds no MDX and passes back the typed format text and the
	''' solve order as text, such as "3".
	''' </summary>
	Private Sub OnButtonOkClickMember(ByVal MySender As Object, ByVal e As System.EventArgs)
		Try
			Dim MyCurrentPosPath As Integer = 0
			Dim MdxFormuleCombined As String = ""
			Dim MdxWith As String = ""
			Dim formula As String = ""
			Dim formula1 As String = ""
			Dim formula2 As String = ""
			Dim MyResult As String
			If mvarM1 Is Nothing Then
				Exit Sub
			End If
			myFormatString = Me.cboFormatString.Text
			mySolverOrder = Me.NUDSolveOrder.Value.ToString
			mvarDialogOk = True
			Me.Hide()
		Catch ex As Exception

		End Try
	End Sub
#End Region

	' This for QueryMeasures
	Public Sub InitialiseControlState(ByRef MyMeasure As QueryMeasure)
		' Seeds M1 from a query measure and selects format entry 0, the write-own-format entry.
		If Not MyMeasure Is Nothing Then
			TextBoxM1.Text = MyMeasure.MeasureCaption
			mvarM1 = MyMeasure
			cboFormatString.SelectedIndex = 0
		End If
	End Sub
	' This for Common Measures [Measures].[Measure]
	Public Sub InitialiseControlState(ByRef MyMeasure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
		' Same for a cube measure, shown by its Caption.
		If Not MyMeasure Is Nothing Then
			TextBoxM1.Text = MyMeasure.Caption
			mvarM1 = MyMeasure
			cboFormatString.SelectedIndex = 0
		End If
	End Sub
	Public Sub InitialiseControlStateDesigner(ByRef MyMeasure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
		' IsItDesigner sends the selectors to Cube and OK to OnButtonOkClickDesigner; for a new
		' relative measure the name becomes the caption plus " ????", which OK rejects until the
		' user renames it.
		IsItDesigner = True
		If Not MyMeasure Is Nothing Then
			TextBoxM1.Text = MyMeasure.Caption
			mvarM1 = MyMeasure
			cboFormatString.SelectedIndex = 0
			If IsItRelativeOperations AndAlso Not IsEdit Then
				TextBoxName.Text = TextBoxM1.Text + " ????"
			End If
		End If
	End Sub
	Public Sub InitialiseControlStateDesignerEditMeasure(ByRef MyMeasure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
		' Only switches to designer routing and leaves the fields as the constructor set them.
		IsItDesigner = True
	End Sub
	Dim mvarCube As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
	Private IsItDesigner As Boolean = False
	''' <summary>
	''' Read by the caption cutting in the edit constructor and by the selectors once IsItDesigner
	''' is set.
	''' </summary>
	Public Property Cube() As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
		Get
			Return mvarCube
		End Get
		Set(ByVal value As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube)
			mvarCube = value
		End Set
	End Property

	Private IsMath As Boolean = False
	''' <summary>
	''' Math mode needs an expression and M1 and ignores the name; operator mode needs the name and
	''' M1, plus M2 below index 6; relative mode, or no operator chosen yet, needs a selected index
	''' and M1 only. Sum with a name and M1 but an empty M2 leaves OK disabled.
	''' </summary>
	Private Sub UpdateButtonStatus()
		Dim enable As Boolean = TextBoxName.Text.Trim.Length > 0
		If IsMath Then
			enable = (TextBoxMathExpression.Text.Trim.Length > 0 AndAlso TextBoxM1.Text.Trim.Length > 0)
		ElseIf CboOperator.SelectedIndex >= 0 AndAlso Not IsItRelativeOperations Then
			' NOT RELATIONS
			enable = enable AndAlso TextBoxM1.Text.Trim.Length > 0
			If CboOperator.SelectedIndex < 6 Then
				enable = enable AndAlso TextBoxM2.Text.Trim.Length > 0
			End If
		Else
			' RELATIONS ONLY
			enable = CboOperator.SelectedIndex >= 0 AndAlso TextBoxM1.Text.Trim.Length > 0
		End If
		ButtonOk.Enabled = enable
	End Sub
	''' <summary>
	''' Each text edit re-evaluates the OK button.
	''' </summary>
	Private Sub TextBoxMathExpression_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxMathExpression.TextChanged
		UpdateButtonStatus()
	End Sub
	Private Sub TextBoxM1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxM1.TextChanged
		UpdateButtonStatus()
	End Sub
	Private Sub TextBoxM2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxM2.TextChanged
		UpdateButtonStatus()
	End Sub
	Private Sub TextBoxName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxName.TextChanged
		UpdateButtonStatus()
	End Sub
	''' <summary>
	''' Icons come from ImageList16; if it is unset or lacks an index the catch leaves the buttons
	''' as they are.
	''' </summary>
	Public Sub SetButtonIcons()
		Try
			ButtonHelp.Image = ImageList16.Images(ImageIndex.Help16)
			ButtonOk.Image = ImageList16.Images(ImageIndex.IconOk)
			ButtonCancel.Image = ImageList16.Images(ImageIndex.IconCancel)
			Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
		Catch ex As Exception
		End Try
	End Sub
	Private Sub Label1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelOperationFormula.Click

	End Sub
	''' <summary>
	''' Also runs when the constructors set SelectedIndex, so it establishes the initial layout.
	''' Outside relative mode it shows the formula text and picks the layout: no thresholds for 0 to
	''' 5, the high bound for 6 to 10, both bounds for 11 and 12. In relative mode it picks a format
	''' by kind of result and ends with RelativeCalculationnsInit to hide M2 again.
	''' </summary>
	Private Sub CboOperator_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CboOperator.SelectedIndexChanged
		Dim FormulaString As String = ""
		Dim intx As Integer = Me.CboOperator.SelectedIndex
		If Not IsItRelativeOperations Then
			If intx = 0 Then
				FormulaString = "M1 + M2"
				EnableSecondCalculations(False)
			ElseIf intx = 1 Then
				FormulaString = "M1 - M2"
				EnableSecondCalculations(False)
			ElseIf intx = 2 Then
				FormulaString = "(M2 - M1)/(M2)"
				EnableSecondCalculations(False)
			ElseIf intx = 3 Then
				FormulaString = "M1 / M2"
				EnableSecondCalculations(False)
			ElseIf intx = 4 Then
				FormulaString = "(M2 - M1)/(M1)"
				EnableSecondCalculations(False)
			ElseIf intx = 5 Then
				FormulaString = "M1 * M2"
				EnableSecondCalculations(False)

				' RELATIVE LOGICAL OPERATIONS
			ElseIf intx = 6 Then
				' M>
				FormulaString = "M1 >"
				EnableSecondCalculationsRight(True)
			ElseIf intx = 7 Then
				' M>=
				FormulaString = "M1 >="
				EnableSecondCalculationsRight(True)
			ElseIf intx = 8 Then
				' M<
				FormulaString = "M1 <"
				EnableSecondCalculationsRight(True)
			ElseIf intx = 9 Then
				' M<=
				FormulaString = "M1 <="
				EnableSecondCalculationsRight(True)
			ElseIf intx = 10 Then
				' M=
				FormulaString = "M ="
				EnableSecondCalculationsRight(True)
			ElseIf intx = 11 Then
				' > M <
				FormulaString = "> M <"
				EnableSecondCalculations(True)
			ElseIf intx = 12 Then
				' < M >
				FormulaString = "< M ... M >"
				EnableSecondCalculations(True)
			End If
			LabelOperationFormula.Text = FormulaString
			LabelOperationFormula2.Text = FormulaString
		Else
			' Percent results (0, 6, 9) select the "Percent" entry and index results (1, 7, 10)
			' the "#,#0.00" entry.
			If intx = 0 Then
				FormulaString = CubePlayerLocalization.Z0078_DIFF_AS_PERCENT + ControlChars.NewLine + CubePlayerLocalization.Z0078_DIFF_PERCENT_1
				EnableSecondCalculations(False)
				cboFormatString.SelectedItem = "Percent"
			ElseIf intx = 6 Then
				FormulaString = CubePlayerLocalization.Z0078_DIFF_AS_PERCENT + ControlChars.NewLine + CubePlayerLocalization.Z0078_DIFF_PERCENT_1
				EnableSecondCalculations(False)
				cboFormatString.SelectedItem = "Percent"
			ElseIf intx = 9 Then
				FormulaString = CubePlayerLocalization.Z0089_Difference_Pair + " (%)"
				EnableSecondCalculations(False)
				cboFormatString.SelectedItem = "Percent"
			ElseIf intx = 1 Then
				FormulaString = CubePlayerLocalization.Z0078_DIFF_AS_INDEX + ControlChars.NewLine + CubePlayerLocalization.Z0078_DIFF_PERCENT_1
				EnableSecondCalculations(False)
				cboFormatString.SelectedItem = "#,#0.00"
			ElseIf intx = 7 Then
				FormulaString = CubePlayerLocalization.Z0078_DIFF_AS_INDEX + ControlChars.NewLine + CubePlayerLocalization.Z0078_DIFF_PERCENT_1
				EnableSecondCalculations(False)
				cboFormatString.SelectedItem = "#,#0.00"
			ElseIf intx = 10 Then
				FormulaString = CubePlayerLocalization.Z0089_Difference_Pair + " (Index)"
				EnableSecondCalculations(False)
				cboFormatString.SelectedItem = "#,#0.00"
			ElseIf intx = 2 Then
				' Value results (2, 8, 11) copy M1's own format string, so M1 must be a Measure
				' here; the cast is not inside a Try. Rank (3) uses "#,##0" and the share results
				' (4, 5) the text "Percent".
				FormulaString = CubePlayerLocalization.Z0078_DIFF_AS_VALUE + ControlChars.NewLine + CubePlayerLocalization.Z0078_DIFF_PERCENT_1
				EnableSecondCalculations(False)
				cboFormatString.Text = DirectCast(M1, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).FormatString
			ElseIf intx = 8 Then
				FormulaString = CubePlayerLocalization.Z0078_DIFF_AS_VALUE + ControlChars.NewLine + CubePlayerLocalization.Z0078_DIFF_PERCENT_1
				EnableSecondCalculations(False)
				cboFormatString.Text = DirectCast(M1, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).FormatString
			ElseIf intx = 11 Then
				FormulaString = CubePlayerLocalization.Z0089_Difference_Pair + " (A-B)"
				EnableSecondCalculations(False)
				cboFormatString.Text = DirectCast(M1, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).FormatString
			ElseIf intx = 3 Then
				FormulaString = CubePlayerLocalization.Z0078_RANK
				EnableSecondCalculations(False)
				cboFormatString.Text = "#,##0"
			ElseIf intx = 4 Then
				FormulaString = CubePlayerLocalization.Z0078_SERIES + ControlChars.NewLine + CubePlayerLocalization.Z0078_SERIES_1
				EnableSecondCalculations(False)
				cboFormatString.Text = "Percent"
			ElseIf intx = 5 Then
				FormulaString = CubePlayerLocalization.Z0078_SERIES + ControlChars.NewLine + CubePlayerLocalization.Z0078_SET_1
				EnableSecondCalculations(False)
				cboFormatString.Text = "Percent"
				EnableSecondCalculations(False)
			End If
			LabelOperationFormula.Text = FormulaString
			RelativeCalculationnsInit()
		End If
		UpdateButtonStatus()
	End Sub
	''' <summary>
	''' Decimal spinner values become the Double fields read by the logical MDX; NumericUpDownLow
	''' feeds v1, the low bound, and NumericUpDownHigh feeds v2.
	''' </summary>
	Private Sub NumericUpDownLow_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDownLow.ValueChanged
		v1 = NumericUpDownLow.Value
	End Sub

	Private Sub NumericUpDownHigh_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDownHigh.ValueChanged
		v2 = NumericUpDownHigh.Value
	End Sub

	''' <summary>
	''' Checks a math expression by arithmetic only: "m1*2+M2" is upper-cased, M1 and M2 become
	''' marker strings and then "(5)" and "(7)", giving "(5)*2+(7)" for SimpleMathEvaluator. Text
	''' with IIF, "&lt;" or "&gt;" is refused with a notice, an evaluator exception is shown
	''' upper-cased, and success shows "OK".
	''' </summary>
	Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonTestExpression.Click
		Dim FormulaString As String = ""
		Dim MyTest As String = ""
		Dim msm As New SimpleMathEvaluator

		If String.IsNullOrEmpty(TextBoxMathExpression.Text) Then
			Exit Sub
		End If

		MyTest = TextBoxMathExpression.Text
		MyTest = Replace(MyTest.ToUpper, "M1", "|_|§|_|")
		MyTest = Replace(MyTest.ToUpper, "M2", "|_|§@|_|")
		' MAPPING
		Dim MyTest2 As String = MyTest
		MyTest2 = Replace(MyTest2, "|_|§|_|", "(5)")
		MyTest2 = Replace(MyTest2, "|_|§@|_|", "(7)")
		If MyTest2.ToUpper.Contains("IIF") OrElse MyTest2.ToUpper.Contains("<") OrElse MyTest2.ToUpper.Contains(">") Then
			MessageBox.Show(CubePlayerLocalization.Z0083_CANNOT_TEST_LOGICAL_EXPRESSIONS + ", " + ControlChars.NewLine + ControlChars.NewLine + CubePlayerLocalization.Z0083_CANNOT_TEST_LOGICAL_EXPRESSIONS_1 + ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
			Exit Sub
		Else
			Try
				msm.EvaluateExpression(MyTest2)
			Catch ex As Exception
				MessageBox.Show(CubePlayerLocalization.Z0079_FORMULA_ERRORS + ":" + ControlChars.NewLine + ControlChars.NewLine + "          " + ex.Message.ToUpper, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
				Exit Sub
			End Try
		End If
		MessageBox.Show("OK", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
	End Sub

	Private Sub OnFormKeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
		Dim s As String = ""
	End Sub

	''' <summary>
	''' Enter runs the OK handler only while ButtonOk is enabled, so the UpdateButtonStatus rules
	''' still apply; Escape cancels.
	''' </summary>
	Private Sub OnFormKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

		Select Case e.KeyCode
			Case Keys.Enter
				If ButtonOk.Enabled Then OnButtonOkClick(Nothing, EventArgs.Empty)
			Case Keys.Escape
				OnButtonCancelClick(Nothing, EventArgs.Empty)
		End Select
	End Sub

	Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

	End Sub

	Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

	End Sub
End Class
End Namespace
