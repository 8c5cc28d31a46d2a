' Sets up the OLAP function selector dialog from a function text such as "TopCount - ...", then
' prepares the measure value box. InitialiseControls resets the dialog text and builds a fresh
' parser function. It then maps the function name, in English or localized form, to a fixed combo
' index and sets the name box. Next it picks the operator list and condition, with Remove handled
' apart, and rebuilds the members grid. Last it chooses a measure, applies its formats through
' SetTxtValueFormats and calls SelectedFunction.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.Base
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants
Imports System.Windows.Forms.ListBox

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class FormOlapFunctionSelector
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region "PRIVATE VARIABLES"

#End Region


    ''' <summary>
    ''' MyFunction carries the function text; only the part before " -" is used as the name. A
    ''' non-empty MyFunctionName overrides the name box and locks it.
    ''' </summary>
    Private Sub InitialiseControls(Optional ByVal MyFunction As String = "", Optional MyFunctionName As String = "")

        Try
            ResetTextOnDialog()
        Catch ex As Exception

        End Try

        ' A new ParserFunction on each call, so no name from an earlier call carries over.
        mvarParserFunction = New ParserFunction

        PrepareFunctions(MyFunction)
        ' Index 0 is a default that the name mapping below may replace.
        If ComboBoxFunction.Items.Count > 0 Then ComboBoxFunction.SelectedIndex = 0

        Dim sOriginal As String = MyFunction
        Dim MyText() As String
        Try
            ' Example: "Top Count - 10" splits to "Top Count", and removing spaces gives
            ' "TopCount". MyFunction is then replaced by that stripped name, while sOriginal keeps
            ' the input as given.
            MyText = Split(MyFunction, " -")
            mvarParserFunction.FunctionName = MyText(0)
            mvarParserFunction.FunctionName = Replace(mvarParserFunction.FunctionName, " ", "")
            MyFunction = mvarParserFunction.FunctionName
        Catch ex As Exception

        End Try

        If MyFunction <> "" Then
            ' Both sides are upper-cased, so matching ignores case. Each case accepts the English
            ' keyword or its localized resource text. The indices assume the combo lists the
            ' functions in this order.
            Select Case MyFunction.ToUpper
                Case "TopCount".ToUpper, My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPCOUNT.ToUpper
                    ComboBoxFunction.SelectedIndex = 0
                Case "TopPercent".ToUpper, My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPPERCENT.ToUpper
                    ComboBoxFunction.SelectedIndex = 1
                Case "TopSum".ToUpper, My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPSUM.ToUpper
                    ComboBoxFunction.SelectedIndex = 2
                Case "BottomCount".ToUpper, My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMCOUNT.ToUpper
                    ComboBoxFunction.SelectedIndex = 3
                Case "BottomPercent".ToUpper, My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMPERCENT.ToUpper
                    ComboBoxFunction.SelectedIndex = 4
                Case "BottomSum".ToUpper, My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMSUM.ToUpper
                    ComboBoxFunction.SelectedIndex = 5
                Case "Head".ToUpper, My.Resources.CubePlayerLocalization.Z0002_FUNCTION_HEAD.ToUpper
                    ComboBoxFunction.SelectedIndex = 6
                Case "Tail".ToUpper, My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TAIL.ToUpper
                    ComboBoxFunction.SelectedIndex = 7
                Case "Order".ToUpper, My.Resources.CubePlayerLocalization.Z0002_FUNCTION_ORDER.ToUpper
                    ComboBoxFunction.SelectedIndex = 8
                Case "Filter".ToUpper, My.Resources.CubePlayerLocalization.Z0002_FUNCTION_FILTER.ToUpper
                    ComboBoxFunction.SelectedIndex = 9
                Case "Hierarchize".ToUpper, My.Resources.CubePlayerLocalization.Z0007_FUNCTION_Hierarchize.ToUpper
                    ComboBoxFunction.SelectedIndex = 10
                Case "OrderByABC".ToUpper, My.Resources.CubePlayerLocalization.Z0007_FUNCTION_ORDER_BY_ABC.ToUpper
                    ComboBoxFunction.SelectedIndex = 11
                Case "Remove".ToUpper, My.Resources.CubePlayerLocalization.Z0007_FUNCTION_REMOVE.ToUpper
                    ComboBoxFunction.SelectedIndex = 12
                Case "Contribution".ToUpper, My.Resources.CubePlayerLocalization.Z0011_FUNCTION_CONTRIBUTION.ToUpper
                    ComboBoxFunction.SelectedIndex = 13
                Case "SubTotals".ToUpper, My.Resources.CubePlayerLocalization.Z0011_FUNCTION_SUBTOTALS.ToUpper
                    ComboBoxFunction.SelectedIndex = 14
                Case "Generate".ToUpper, My.Resources.CubePlayerLocalization.Z0011_FUNCTION_GENERATE.ToUpper
                    ComboBoxFunction.SelectedIndex = 15
                Case "NonEmpty".ToUpper, My.Resources.CubePlayerLocalization.Z0025_NONEMPTY.ToUpper
                    ComboBoxFunction.SelectedIndex = 16
                ' Any unrecognised name falls back to index 0, as TopCount does.
                Case Else
                    ComboBoxFunction.SelectedIndex = 0
            End Select

            ' The name box shows the stripped form, for example "TopCount" rather than "Top
            ' Count".
            txtName.Text = MyFunction

        Else
            ' With no function text, the name matches the index 0 default chosen above.
            txtName.Text = "TopCount"
        End If

        ' A caller-supplied display name wins over the parsed one and cannot be edited.
        If MyFunctionName <> "" Then
            txtName.Text = MyFunctionName
            txtName.ReadOnly = True
        End If

        Try
            ' Index 12 is Remove, which gets its own operator list. The list is filled before
            ' cmbCondition.SelectedIndex is set, so that index refers to the new entries.
            If ComboBoxFunction.SelectedIndex = 12 Then
                SetFunctionOperatorsComboBox_ForRemove()
            Else
                SetFunctionOperatorsComboBox_ForOthers()
            End If

            If ComboBoxFunction.SelectedIndex = 12 Then
                cmbCondition.SelectedIndex = 6  ' setovanje uslova == <>  i SelectedIndex = 6
            Else
                cmbCondition.SelectedIndex = 0
            End If

        Catch ex As Exception
            Dim sExceptionParse As String = ""
        End Try


        ' GRID LAYOUT
        Try
            ' row and col headers labels and styles
            With GridMembers

                ' razresavanje
                .Clear()
                'VERY IMPORTANT TO CLEAR STYLES RESOURCES
                .Styles.Clear()

                ' These styles are added again after Styles.Clear, so each call starts from the
                ' same header and column look.
                Dim mstyleRowHeader As C1.Win.C1FlexGrid.CellStyle = .Styles.Add("FixedRow")
                mstyleRowHeader.Font = New Font(.Font, FontStyle.Regular)

                mstyleRowHeader.BackColor = Color.DarkBlue
                mstyleRowHeader.ForeColor = Color.White
                mstyleRowHeader.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

                Dim mstyleFixedX As C1.Win.C1FlexGrid.CellStyle = .Styles.Add("FixedCol")
                mstyleFixedX.Font = New Font(.Font, FontStyle.Regular)

                mstyleFixedX.BackColor = Color.DarkBlue
                mstyleFixedX.ForeColor = Color.White
                mstyleFixedX.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

                Dim mstyleXAxis As C1.Win.C1FlexGrid.CellStyle = .Styles.Add("XAxisCol")
                mstyleXAxis.Font = New Font(.Font, FontStyle.Regular)

                mstyleXAxis.BackColor = Color.White
                mstyleXAxis.ForeColor = Color.Black
                mstyleXAxis.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

                ' Redraw stays off while rows, columns and styles change, and is switched back on
                ' once the header is written.
                .Redraw = False

                ' dimenzionisanje grida: 0 redova i 0 kolona
                .Rows.Count = 0
                ' Shrinking to zero rows and columns drops earlier content before the grid is
                ' resized.
                .Rows.Fixed = 0

                .Cols.Count = 0
                .Cols.Fixed = 0

                ' RGB: 193, 219, 255
                .Styles.EmptyArea.BackColor = Color.FromArgb(255, 193, 219, 255)

                ' dimenzionisanje po potrebi grida: 1 red i 2 kolone
                .Rows.Count = 1
                ' The final grid has one fixed header row, a fixed numbering column 0 and a member
                ' column 1.
                .Cols.Count = 2

                .Rows.Fixed = 1
                .Cols.Fixed = 1

                ' dimenzionisanje kolona
                .Cols(0).Width = 30
                .Cols(1).Width = 280

                ' naziv kolona i redova
                .Rows(0).Style = mstyleRowHeader
                .Cols(0).Style = mstyleFixedX
                .Cols(1).Style = mstyleXAxis

                ' naslovi redova
                .Item(0, 0) = "No"
                ' Header captions: "No" over the numbering column and the localized members title
                ' over column 1.
                .Item(0, 1) = My.Resources.CubePlayerLocalization.Z0003_ELEMENT_MEMBERS

                .Redraw = True

            End With

        Catch ex As Exception

        End Try


        ' With no measures the method returns here. The grid is built, but no measure is chosen
        ' and SelectedFunction is not called.
        If MeasuresByCaption Is Nothing Then
            Exit Sub
        Else
            If MeasuresByCaption.Count <= 0 Then
                Exit Sub
            End If
        End If

        ' Only on the first run does the preset MojMeasure fill the measure box. Later runs keep
        ' whatever the box already holds.
        If Not MojMeasure Is Nothing AndAlso IsFirstRun = True Then
            TextBoxMeasure.Text = MojMeasure.Caption
            TextBoxMeasure.Tag = MojMeasure
        End If

        ' An empty measure box falls back to the first query measure. Its Tag holds the Measure
        ' object that drives the value formats.
        If TextBoxMeasure.Text = "" Then
            TextBoxMeasure.Text = mvarQueryMeasures(0).MemberCaption
            TextBoxMeasure.Tag = mvarQueryMeasures(0)

            If TextBoxMeasure.Tag IsNot Nothing Then
                Dim mm As Measure = TextBoxMeasure.Tag
                SetTxtValueFormats(mm)
            End If
        Else
            ' A measure already in the box still has its formats applied again.
            If TextBoxMeasure.Tag IsNot Nothing Then
                Dim mm As Measure = TextBoxMeasure.Tag
                SetTxtValueFormats(mm)
            End If
        End If

        ' Called last, after the function index, operators, grid and measure are all in place.
        SelectedFunction()

    End Sub

    ''' <summary>
    ''' Maps a measure's format string to the display and edit formats of txtValue. The names
    ''' "Currency" and "Standard" are matched in any case; any other string is used as the display
    ''' format as it is.
    ''' </summary>
    Private Sub SetTxtValueFormats(ByVal mm As Measure)

        Const TIPKA_PO_NAZIVU = "CURRENCY"
        If mm.FormatString.ToUpper = TIPKA_PO_NAZIVU Then
            txtValue.DisplayFormat.CustomFormat = "c"
        ElseIf mm.FormatString.ToUpper = "STANDARD" Then
            ' "Standard" becomes two decimals with thousands separators; for example 1234.5
            ' displays as 1,234.50.
            txtValue.DisplayFormat.CustomFormat = "#,##0.00"
        Else
            txtValue.DisplayFormat.CustomFormat = mm.FormatString
        End If

        Const PERCENT_FORMAT = "%"
        ' A format counts as a percent format if it contains "%" or equals "p" or "percent" in any
        ' case. For example, "0.00%" selects the edit format ending in %.
        If (mm.FormatString.Contains(PERCENT_FORMAT) Or mm.FormatString.ToLower = "p" Or mm.FormatString.ToLower = "percent") Then

            txtValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.00#########%"
            ' Null values show as "0" in both branches.
            txtValue.DisplayFormat.NullText = "0"
        Else
            txtValue.EditFormat.CustomFormat = "###,###,###,###,###,###,###,###,###,##0.00#########"
            txtValue.DisplayFormat.NullText = "0"
        End If
    End Sub

End Class
End Namespace
