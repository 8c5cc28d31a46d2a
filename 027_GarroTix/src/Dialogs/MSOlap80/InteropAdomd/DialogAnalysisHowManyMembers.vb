' Shows a two-page popup that gathers the criteria for counting members: a reference hierarchy, a
' measure, a comparison operator with a threshold, a second operator and threshold pair, and
' summary and null-handling options. The caller builds it with a query result and a hierarchy,
' shows it, and once OK or Cancel hides it, reads the choices through the read-only properties. On
' first activation the form fills the dimension and default measure and selects >= in both
' operator groups. Until that is done, mvarFirstPass keeps the change handlers idle. After it,
' each operator, value or measure change reruns UpdateButtonStatus to refresh the preview labels
' and navigation buttons.
Imports GarroTix.Forms.FormBase
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Common.AlphaImagelist
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogAnalysisHowManyMembers
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseTab

    ''' <summary>
    ''' Supplies the text for TextBoxDimension on first activation: Caption is shown when it is
    ''' non-empty and differs from Name, otherwise Name.
    ''' </summary>
    Private mvarHeirarchy As Server.Heirarchy
    ''' <summary>
    ''' True from construction until OnMeActivated finishes its one-time setup. Every change handler
    ''' exits early while it is set, so the defaults set in code do not each trigger a refresh.
    ''' </summary>
    Private mvarFirstPass As Boolean
    ''' <summary>
    ''' Makes the setup in OnMeActivated run once. Activated fires again whenever the form regains
    ''' focus, for example after the nested measure dialog closes.
    ''' </summary>
    Private mvarPrepare As Boolean
    Private mvarQueryTableResult As QueryContext.QueryTableResult
    ''' <summary>
    ''' Holds either a Server.Measure or a QueryContext.QueryMeasure. MeasureUniqueName and
    ''' MeasureCaption test its exact runtime type to decide which member to read. It starts as
    ''' Nothing, so both properties return "" until a measure is defaulted or chosen.
    ''' </summary>
    Private mvarMeasure As Object
    Private mvarMdxCommand As String
    Private mvarWithMemberExpression As String

    ''' <summary>
    ''' Only stores the two references here. Dimension and measure texts are filled later, on first
    ''' activation, once the form is visible.
    ''' </summary>
    Public Sub New(ByRef MyQueryTableResult As QueryContext.QueryTableResult, ByRef MyHeirarchy As Server.Heirarchy)
        InitializeComponent()

        Me.KeyPreview = True


        mvarMdxCommand = ""
        mvarFirstPass = True
        mvarWithMemberExpression = ""
        mvarPrepare = True
        mvarQueryTableResult = MyQueryTableResult
        mvarHeirarchy = MyHeirarchy
        mvarMeasure = Nothing


        ' Localized captions and the header icon are set inside an empty Catch. An exception stops
        ' the remaining captions in this block but still lets the tab and colour setup below run.
        Try
            Me.Text = My.Resources.CubePlayerLocalization.ELEMENT_ANALYSIS
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.ELEMENT_HOW_MANY

            GBReferenceDimension.Text = My.Resources.CubePlayerLocalization.ELEMENT_REFERENCE_DIMENSION
            GBMeasure.Text = My.Resources.CubePlayerLocalization.ELEMENT_MEASURE
            GBOperator.Text = My.Resources.CubePlayerLocalization.ELEMENT_OPERATOR_MEASURE
            GBValue.Text = My.Resources.CubePlayerLocalization.ELEMENT_VALUE

            Me.ChkSummary.Text = My.Resources.CubePlayerLocalization.ELEMENT_SUMMARY_ONLY

            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            Me.ButtonSelectMeasure.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT

            LabelRows.Text = My.Resources.CubePlayerLocalization.ELEMENT_HOW_MANY_MEMBERS_ROWS
            LabelColumns.Text = My.Resources.CubePlayerLocalization.ELEMENT_MEMBERS_COLUMNS
            LabelthroughMeasure.Text = My.Resources.CubePlayerLocalization.ELEMENT_THROUGH_MEASURE

            PrepareHeaderIcons()

        Catch ex As Exception

        End Try

        ' With the tab headers hidden, the Back and Next buttons are the only way to move between
        ' page 0 and page 1.
        Me.TabControlMain.HideTabs = True
        Me.TabControlMain.SelectedPageIndex = 0
        InitColors()

    End Sub

    ''' <summary>
    ''' Sets the form and panel styling to match whichever ToolStrip renderer is installed
    ''' application-wide. Unknown renderers get the blue style.
    ''' </summary>
    Public Sub InitColors()
        Try
            Dim selectedRenderer As Boolean = True
            ' Comparing True with a GetType Is test means each branch matches only that exact
            ' renderer type. A renderer subclass falls through to the Else branch.
            If selectedRenderer = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)) Then
                VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
            ElseIf selectedRenderer = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)) Then
                VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black

                PanelTop.BackColor = Color.FromArgb(142, 142, 142)
                PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
                PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)

                PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
                Panel1.BackColor = Color.FromArgb(222, 222, 222)
                Panel3.BackColor = Color.FromArgb(222, 222, 222)

            ElseIf selectedRenderer = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)) Then
                VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver

                PanelTop.BackColor = Color.FromArgb(232, 232, 232)
                PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
                PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
                PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)

                PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
                Panel1.BackColor = Color.FromArgb(242, 242, 242)
                Panel3.BackColor = Color.FromArgb(242, 242, 242)

            ElseIf selectedRenderer = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)) Then
                VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
                BackColor = Color.White

            ElseIf selectedRenderer = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)) Then
                VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
            Else
                VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue

            End If

            ' Runs after every branch, so the form's own BackColor always ends up White. Only the
            ' panel colours and VisualStyle differ between renderers. The Catch applies the same
            ' White if a lookup throws.
            Me.BackColor = Color.White

        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub

    ''' <summary>
    ''' Gets the query table result attached to this dialog
    ''' </summary>
    Public ReadOnly Property QueryTableResult() As QueryContext.QueryTableResult
        Get
            Return mvarQueryTableResult
        End Get
    End Property

    Public Property WithMemberExpression() As String
        Get
            Return mvarWithMemberExpression
        End Get
        Set(ByVal value As String)
            mvarWithMemberExpression = value
        End Set
    End Property


    Public ReadOnly Property MdxCommand() As String
        Get
            Return mvarMdxCommand
        End Get
    End Property
    ''' <summary>
    ''' Returns 0 when the text is Nothing, not numeric or outside the Integer range. CInt rounds
    ''' to the nearest integer, so "3.7" gives 4.
    ''' </summary>
    Public ReadOnly Property HowMany() As Integer
        Get
            ' IsNumericVariant has already shown that the text converts to Double. Only the
            ' narrowing to Integer can still fail here, for example "3000000000", which is caught
            ' and returns 0.
            If C1Value.Text IsNot Nothing AndAlso IsNumericVariant(C1Value.Text) = True Then
                Try
                    Return CInt(C1Value.Text)
                Catch ex As OverflowException
                    Return 0
                End Try
            End If
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Unlike HowMany, the fractional part is kept, so "2.5" returns 2.5. The CDbl cannot fail
    ''' after IsNumericVariant returned True, because that check runs the same conversion on the
    ''' same text.
    ''' </summary>
    Public ReadOnly Property HowMany2() As Double
        Get
            If C1Value2.Text IsNot Nothing AndAlso IsNumericVariant(C1Value2.Text) = True Then
                Return CDbl(C1Value2.Text)
            End If
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Select Case True returns the first radio button in RBEqual to RBNotEqual order that is
    ''' checked. If none is checked it falls back to GreaterEqual, the same default OnMeActivated
    ''' selects.
    ''' </summary>
    Public ReadOnly Property ExpressionOperator() As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum
        Get
            Select Case True
                Case RBEqual.Checked = True
                    Return Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.Equal

                Case RBGreater.Checked = True
                    Return Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.Greater

                Case RBGreaterEqual.Checked = True
                    Return Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.GreaterEqual

                Case RBLess.Checked = True
                    Return Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.Less

                Case RBLessEqual.Checked = True
                    Return Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.LessEqual

                Case RBNotEqual.Checked = True
                    Return Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.NotEqual
                Case Else
                    Return Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.GreaterEqual

            End Select

        End Get
    End Property
    ''' <summary>
    ''' Same mapping as ExpressionOperator, applied to the second group of operator radio buttons
    ''' that goes with C1Value2.
    ''' </summary>
    Public ReadOnly Property ExpressionOperator2() As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum
        Get
            Select Case True
                Case RBEqual2.Checked = True
                    Return Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.Equal

                Case RBGreater2.Checked = True
                    Return Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.Greater

                Case RBGreaterEqual2.Checked = True
                    Return Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.GreaterEqual

                Case RBLess2.Checked = True
                    Return Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.Less

                Case RBLessEqual2.Checked = True
                    Return Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.LessEqual

                Case RBNotEqual2.Checked = True
                    Return Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.NotEqual
                Case Else
                    Return Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.GreaterEqual

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Server.Measure yields its UniqueName and QueryContext.QueryMeasure yields its MeasureName.
    ''' Any other runtime type, including subclasses of either, falls out of the Select and returns
    ''' "".
    ''' </summary>
    Public ReadOnly Property MeasureUniqueName() As String
        Get
            If mvarMeasure IsNot Nothing Then
                Select Case True
                    Case mvarMeasure.GetType Is GetType(Server.Measure)
                        Return CType(mvarMeasure, Server.Measure).UniqueName
                    Case mvarMeasure.GetType Is GetType(QueryContext.QueryMeasure)
                        Return CType(mvarMeasure, QueryContext.QueryMeasure).MeasureName
                End Select

            End If
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' Mirrors MeasureUniqueName's type dispatch but returns the display caption. It is the same
    ''' text that OnButtonSelectMeasure and OnMeActivated put into the measure text boxes.
    ''' </summary>
    Public ReadOnly Property MeasureCaption() As String
        Get
            If mvarMeasure IsNot Nothing Then
                Select Case True
                    Case mvarMeasure.GetType Is GetType(Server.Measure)
                        Return CType(mvarMeasure, Server.Measure).MemberCaption
                    Case mvarMeasure.GetType Is GetType(QueryContext.QueryMeasure)
                        Return CType(mvarMeasure, QueryContext.QueryMeasure).MeasureCaption
                End Select
            End If
            Return ""
        End Get
    End Property

    Public ReadOnly Property IsSummaryOnly() As Boolean
        Get
            Return ChkSummary.Checked
        End Get
    End Property

    ''' <summary>
    ''' The four null-handling radio buttons are read independently here.
    ''' RBCheckNullsOnly_CheckedChanged is what ties the two check-only modes to disabling the
    ''' second operator and value group.
    ''' </summary>
    Public ReadOnly Property IsCheckNonNullsOnly() As Boolean
        Get
            Return RBCheckNonNullsOnly.Checked
        End Get
    End Property

    Public ReadOnly Property IsCheckNullsOnly() As Boolean
        Get
            Return RBCheckNullsOnly.Checked
        End Get
    End Property
    Public ReadOnly Property IsNullAs0() As Boolean
        Get
            Return RBNullAs0.Checked
        End Get
    End Property

    Public ReadOnly Property IsNullAsNUll() As Boolean
        Get
            Return RBNullasNull.Checked
        End Get
    End Property


    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' mvarDialogOk is the result flag the caller inspects. Hide rather than Close ends the
        ' modal ShowDialog while keeping the controls alive, so the properties can still be read
        ' afterwards.
        mvarDialogOk = False
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' Picks a help language from the resource culture name. Only "hr-HR" uses the
        ' CPHelpHowManyMembers topic; every other path uses CP3HelpHowManyMembers. Any exception
        ' from the help viewer is swallowed.
        Try
            Dim Code As String = " "
            Dim nLanguage As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum = GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.None


            ' When Culture is Nothing, or its name is not one of the cases below (for example
            ' "en-US"), control reaches the final call with LanguageEnum.None.
            If My.Resources.CubePlayerLocalization.Culture IsNot Nothing Then
                Code = My.Resources.CubePlayerLocalization.Culture.Name.ToString
                Select Case Code
                    Case "hr-HR"
                        nLanguage = GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.hr
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.CPHelpHowManyMembers, nLanguage)
                        Exit Sub
                    Case "de-DE"
                        nLanguage = GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.de
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.CP3HelpHowManyMembers, nLanguage)
                        Exit Sub
                    Case "es-ES"
                        nLanguage = GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.es
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.CP3HelpHowManyMembers, nLanguage)
                        Exit Sub
                    Case "fr-FR"
                        nLanguage = GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.fr
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.CP3HelpHowManyMembers, nLanguage)
                        Exit Sub
                    Case ""
                        nLanguage = GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.None
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.CP3HelpHowManyMembers, nLanguage)
                        Exit Sub
                End Select
            End If

            GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.CP3HelpHowManyMembers, nLanguage)

        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' Sets the flag the caller reads and hides the form, keeping the entered criteria
        ' readable, the same way as the Cancel handler.
        mvarDialogOk = True
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Opens the measure picker as a child modal dialog over this form's query result, sharing this
    ''' form's image lists. InitialiseControlState and SetButtonIcons are called before ShowDialog
    ''' so the picker is ready when shown.
    ''' </summary>
    Private Sub OnButtonSelectMeasure(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectMeasure.Click
        Dim MyDialog As DialogPopupSelectMeasure
        MyDialog = New DialogPopupSelectMeasure(QueryTableResult)
        MyDialog.ImageList16 = ImageList16
        MyDialog.ImageList16Olap = ImageList16Olap
        MyDialog.InitialiseControlState(True)
        MyDialog.SetButtonIcons()

        MyDialog.ShowDialog(Me)
        ' Only an accepted dialog with a non-null measure changes anything. Cancelling keeps the
        ' previous mvarMeasure and text. Setting TextBoxMeasure.Text raises TextChanged, which
        ' reruns UpdateButtonStatus once first-pass setup is done.
        If MyDialog.DialogOk AndAlso MyDialog.Measure IsNot Nothing Then
            Select Case True
                Case MyDialog.Measure.GetType Is GetType(Server.Measure)
                    TextBoxMeasure.Text = CType(MyDialog.Measure, Server.Measure).MemberCaption
                    TextBoxMeasure2.Text = CType(MyDialog.Measure, Server.Measure).MemberCaption
                Case MyDialog.Measure.GetType Is GetType(QueryContext.QueryMeasure)
                    TextBoxMeasure.Text = CType(MyDialog.Measure, QueryContext.QueryMeasure).MeasureCaption
                    TextBoxMeasure2.Text = CType(MyDialog.Measure, QueryContext.QueryMeasure).MeasureCaption
            End Select
            mvarMeasure = MyDialog.Measure
        End If


        ' The picker is detached, closed and disposed on every path, whether or not a measure was
        ' accepted.
        Me.RemoveOwnedForm(MyDialog)
        MyDialog.Close()
        MyDialog.Dispose()
        MyDialog = Nothing
    End Sub


    Private Sub OnButtonBack(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBack.Click
        ' Moving between pages changes which navigation button may be enabled, so the status is
        ' recomputed right after the page switch.
        Me.TabControlMain.SelectedPageIndex = 0
        UpdateButtonStatus()
    End Sub

    Private Sub OnButtonNext(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNext.Click
        Me.TabControlMain.SelectedPageIndex = 1
        UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Loads the 32-pixel header icon from the embedded resource "AnalysisShow32.ico" and shows it
    ''' on the top panel. It runs inside the constructor's Try, so an exception here is swallowed.
    ''' </summary>
    Private Sub PrepareHeaderIcons()

        ' Clearing first makes the loaded icon the only image, which is why Images(0) below is the
        ' header picture.
        ImageList32.Images.Clear()

        ImageList32.ColorDepth = ColorDepth.Depth32Bit
        ImageList32.ImageSize = New Size(32, 32)
        Dim execasm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim stream As System.IO.Stream = execasm.GetManifestResourceStream("AnalysisShow32.ico")
        Dim objIcon As New Icon(stream)

        AddFromImage(objIcon, ImageList32)

        objIcon.Dispose()
        stream.Dispose()

        PanelTop.Image = ImageList32.Images(0)

    End Sub

    ''' <summary>
    ''' Rebuilds the preview labels and recomputes Next, Back and OK. Everything is disabled first,
    ''' then re-enabled from the current page and the measure text. OK ends up enabled on either
    ''' page exactly when TextBoxMeasure has non-blank text.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        ButtonOk.Enabled = False
        Dim nValue1 As Boolean = False

        ButtonNext.Enabled = False
        ButtonBack.Enabled = False
        nValue1 = (TextBoxDimension.Text.Trim.Length > 0)
        ' This assignment replaces the value from the line above, so nValue1 depends only on the
        ' measure text.
        nValue1 = (TextBoxMeasure.Text.Trim.Length > 0)
        ' Each preview label is built as operator symbol plus rounded threshold. For example, >=
        ' with "3.7" gives " >= 4".
        Me.LabelOperator.Text = ""
        Select Case True
            Case RBEqual.Checked = True
                LabelOperator.Text = " = "
            Case RBGreater.Checked = True
                LabelOperator.Text = " > "
            Case RBGreaterEqual.Checked = True
                LabelOperator.Text = " >= "
            Case RBLess.Checked = True
                LabelOperator.Text = " < "
            Case RBLessEqual.Checked = True
                LabelOperator.Text = " <= "
            Case RBNotEqual.Checked = True
                LabelOperator.Text = " <> "
        End Select

        Select Case True
            Case RBEqual2.Checked = True
                LabelOperator2.Text = " = "
            Case RBGreater2.Checked = True
                LabelOperator2.Text = " > "
            Case RBGreaterEqual2.Checked = True
                LabelOperator2.Text = " >= "
            Case RBLess2.Checked = True
                LabelOperator2.Text = " < "
            Case RBLessEqual2.Checked = True
                LabelOperator2.Text = " <= "
            Case RBNotEqual2.Checked = True
                LabelOperator2.Text = " <> "
        End Select

        ' CInt applies banker's rounding to the parsed string, so "2.5" previews as 2 even though
        ' HowMany2 returns 2.5. A value beyond the Integer range, such as "3000000000", throws
        ' OverflowException. The Catch then replaces both labels with "0", dropping their operator
        ' symbols.
        Try
            If C1Value.Text IsNot Nothing AndAlso IsNumericVariant(C1Value.Text) = True Then
                LabelOperator.Text &= CInt(C1Value.Text).ToString()
            End If
            If C1Value2.Text IsNot Nothing AndAlso IsNumericVariant(C1Value2.Text) = True Then
                LabelOperator2.Text &= CInt(C1Value2.Text).ToString()
            End If
        Catch ex As Exception

            LabelOperator.Text = "0"
            LabelOperator2.Text = "0"
        End Try
        LabelMeasure.Text = TextBoxMeasure.Text
        LabelMeasure2.Text = TextBoxMeasure.Text


        ' Next is offered only on page 0 and only when a measure is present. Back is offered only
        ' on page 1, regardless of input.
        Select Case TabControlMain.SelectedPageIndex
            Case 0
                ButtonNext.Enabled = nValue1
            Case 1
                ButtonBack.Enabled = True
        End Select


        ButtonOk.Enabled = nValue1

    End Sub

    ''' <summary>
    ''' CheckedChanged fires for the button being unchecked as well as for the one being checked.
    ''' Both events find the same checked button, so a single switch usually refreshes twice.
    ''' </summary>
    Private Sub OnRBCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBEqual.CheckedChanged, RBGreater.CheckedChanged, RBGreaterEqual.CheckedChanged, RBLess.CheckedChanged, RBLessEqual.CheckedChanged, RBNotEqual.CheckedChanged
        If mvarFirstPass = True Then
            Exit Sub
        End If
        Select Case True
            Case RBEqual.Checked = True
                UpdateButtonStatus()
            Case RBGreater.Checked = True
                UpdateButtonStatus()
            Case RBGreaterEqual.Checked = True
                UpdateButtonStatus()
            Case RBLess.Checked = True
                UpdateButtonStatus()
            Case RBLessEqual.Checked = True
                UpdateButtonStatus()
            Case RBNotEqual.Checked = True
                UpdateButtonStatus()
        End Select
    End Sub
    ''' <summary>
    ''' Same pattern as OnRBCheckedChanged for the second operator group. It reacts only when one of
    ''' its buttons is currently checked.
    ''' </summary>
    Private Sub OnRB2CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBEqual2.CheckedChanged, RBGreater2.CheckedChanged, RBGreaterEqual2.CheckedChanged, RBLess2.CheckedChanged, RBLessEqual2.CheckedChanged, RBNotEqual2.CheckedChanged

        If mvarFirstPass = True Then
            Exit Sub
        End If
        Select Case True
            Case RBEqual2.Checked = True
                UpdateButtonStatus()
            Case RBGreater2.Checked = True
                UpdateButtonStatus()
            Case RBGreaterEqual2.Checked = True
                UpdateButtonStatus()
            Case RBLess2.Checked = True
                UpdateButtonStatus()
            Case RBLessEqual2.Checked = True
                UpdateButtonStatus()
            Case RBNotEqual2.Checked = True
                UpdateButtonStatus()
        End Select
    End Sub

    ''' <summary>
    ''' During first-pass setup nothing here runs, so GBOperator2 and GBValue2 keep their
    ''' designer-set Enabled state until the user changes a null-handling option. The nulls-only and
    ''' non-nulls-only modes disable the second comparison; the two null-as modes enable it.
    ''' </summary>
    Private Sub RBCheckNullsOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBCheckNonNullsOnly.CheckedChanged, RBCheckNullsOnly.CheckedChanged, RBNullAs0.CheckedChanged, RBNullasNull.CheckedChanged
        If mvarFirstPass = True Then
            Exit Sub
        End If
        Select Case True
            Case RBCheckNonNullsOnly.Checked = True
                GBOperator2.Enabled = False
                GBValue2.Enabled = False
            Case RBCheckNullsOnly.Checked = True
                GBOperator2.Enabled = False
                GBValue2.Enabled = False
            Case RBNullAs0.Checked = True
                GBOperator2.Enabled = True
                GBValue2.Enabled = True
            Case RBNullasNull.Checked = True
                GBOperator2.Enabled = True
                GBValue2.Enabled = True
        End Select
    End Sub

    ''' <summary>
    ''' Returns True exactly when the value converts without an exception. For example, "3.7" passes
    ''' through CDbl and returns True, while "abc" or "" throws and returns False. IsNumeric on an
    ''' already converted Double is always True, so the conversion itself is the real test.
    ''' </summary>
    Private Function IsNumericVariant(ByVal VariantValue As Object) As Boolean
        Try
            Dim dblValue As Double
            Select Case VarType(VariantValue)
                ' Callers pass control Text, so only the String branch is reached here. For
                ' numeric variants, the CInt would reject values outside the Integer range by
                ' throwing.
                Case VariantType.Integer, VariantType.Single, VariantType.Double, VariantType.Currency, VariantType.Decimal, VariantType.Long
                    dblValue = CInt(VariantValue)
                    If IsNumeric(dblValue) = True Then
                        Return True
                    End If
                Case VariantType.String
                    dblValue = CDbl(VariantValue)
                    If IsNumeric(dblValue) = True Then
                        Return True
                    End If
            End Select
        Catch ex As Exception
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Only refreshes the preview and buttons. HowMany reads C1Value.Text directly when the caller
    ''' asks, so nothing is cached here.
    ''' </summary>
    Private Sub OnC1ValueTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1Value.TextChanged
        If mvarFirstPass = True Then
            Exit Sub
        End If

        UpdateButtonStatus()
    End Sub

    Private Sub OnC1Value2TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1Value2.TextChanged
        If mvarFirstPass = True Then
            Exit Sub
        End If

        UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Only TextBoxMeasure is watched, because it alone feeds the enablement in UpdateButtonStatus.
    ''' TextBoxMeasure2 is always written together with it.
    ''' </summary>
    Private Sub TextBoxMeasure_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxMeasure.TextChanged
        If mvarFirstPass = True Then
            Exit Sub
        End If

        UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Performs the one-time setup when the form is first activated. It defaults the measure to the
    ''' query's first measure, fills the dimension text and selects &gt;= in both operator groups.
    ''' </summary>
    Private Sub OnMeActivated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        If mvarPrepare = True Then
            mvarPrepare = False
            ' An empty or missing QueryMeasures leaves the measure unset. In that case mvarMeasure
            ' stays Nothing and, with the measure text blank, Next and OK stay disabled.
            If Me.QueryTableResult IsNot Nothing AndAlso Me.QueryTableResult.QueryMeasures IsNot Nothing AndAlso Me.QueryTableResult.QueryMeasures.Count > 0 Then
                mvarMeasure = Me.QueryTableResult.QueryMeasures.Item(0)
                TextBoxMeasure.Text = Me.QueryTableResult.QueryMeasures.Item(0).MeasureCaption
                TextBoxMeasure2.Text = Me.QueryTableResult.QueryMeasures.Item(0).MeasureCaption
            End If

            If mvarHeirarchy IsNot Nothing Then
                TextBoxDimension.Text = mvarHeirarchy.Name
                ' An empty Caption, or one equal to Name, keeps Name. For example, Name "Product"
                ' with Caption "Products" shows "Products".
                If mvarHeirarchy.Caption = "" OrElse mvarHeirarchy.Caption.Equals(mvarHeirarchy.Name) = True Then
                Else
                    TextBoxDimension.Text = mvarHeirarchy.Caption
                End If

            End If
            ' These assignments happen while mvarFirstPass is still True, so their CheckedChanged
            ' events return early. The single explicit call below then does the refresh.
            RBGreaterEqual.Checked = True
            RBGreaterEqual2.Checked = True
            UpdateButtonStatus()
            ' Clearing the flag last arms all change handlers only after the defaults are in
            ' place.
            mvarFirstPass = False
        End If
    End Sub

    ''' <summary>
    ''' Sets the images of the dialog buttons and the form icon.
    ''' </summary>
    Public Sub SetButtonIcons()
        ' ImageList16 has to be assigned before this is called, as OnButtonSelectMeasure does for
        ' the picker. If it is missing or lacks an index, the exception is swallowed and the
        ' buttons keep their previous images.
        Try
            Me.ButtonHelp.Image = ImageList16.Images(ImageIndex.Help16)
            Me.ButtonOk.Image = ImageList16.Images(ImageIndex.IconOk)
            Me.ButtonCancel.Image = ImageList16.Images(ImageIndex.IconCancel)

            'Set the form icon
            Me.Icon = CubePlayerIcon.GetCubePlayerIcon32()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The OK button's dialog result is handled by the OnButtonOkClick override, which sets
    ''' mvarDialogOk and hides the form. This Click handler adds nothing to that.
    ''' </summary>
    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
    End Sub

End Class
End Namespace
