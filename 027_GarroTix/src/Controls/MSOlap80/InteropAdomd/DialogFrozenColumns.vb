' Dialog that asks for one whole number through the NUDIndex spinner, or for a return to the
' default through a second radio button. The same form serves frozen columns, column width and
' minigraph row merging, and the Sender string passed to the constructor picks the captions. A
' caller primes the controls through DoWeHaveFrozenColumns and FrozenColumns, shows the form, then
' reads mvarDialogOk, FrozenColumns and ResetToDefault. The two radio handlers keep one option
' checked and keep ResetToDefault, the spinner's Enabled state and the OK button in step. Theming
' follows the current ToolStripManager renderer.
Namespace Controls.MSOlap80.InteropAdomd

    Public Class DialogFrozenColumns
        Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab


        ''' <summary>
        ''' Caption selector read by InitialiseControls: "COLUMN_WIDTH",
        ''' "MINIGRAPH_ROWS_COLUMN_TO_MERGE", or anything else (including the empty default) for the
        ''' frozen-columns texts.
        ''' </summary>
        Private Sender As String
        Private MemName As String
        Private MIndeks As Integer

        Public MyMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = Nothing
        Public MojFormat As String = ""
        Public MojMemberName As String = ""
        Public MojLevelName As String = ""

        ''' <summary>
        ''' Holds the clamped value last given to FrozenColumns; the property getter reads NUDIndex
        ''' instead.
        ''' </summary>
        Private nFrozenColumns As Integer = 0
        ''' <summary>
        ''' Writing this public field directly skips the radio and button syncing that the
        ''' DoWeHaveFrozenColumns setter performs.
        ''' </summary>
        Public bDoWeHaveFrozenColumns As Boolean = False
        ''' <summary>
        ''' True while the reset radio button is checked; both CheckedChanged handlers keep it in
        ''' step.
        ''' </summary>
        Public ResetToDefault As Boolean = False

        Public Sub New(Optional ByVal TkoMeZvao As String = "", Optional ByVal memberName As String = "")
            MyBase.new()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call
            ButtonHelp.Enabled = False
            ButtonHelp.Visible = False
            ' Sender must be stored before InitialiseControls runs, because that method branches
            ' on it to choose captions.
            Sender = TkoMeZvao
            ' KeyPreview lets the form see Enter and Escape in OnFormKeyDown before the focused
            ' control handles them.
            Me.KeyPreview = True
            MemName = memberName
            ButtonOk.Enabled = True
            ' Upper bound for the FrozenColumns setter; a larger value makes NumericUpDown.Value
            ' throw ArgumentOutOfRangeException.
            NUDIndex.Maximum = 100000

            ' Any failure while localizing captions is swallowed, so the dialog still opens with
            ' designer texts.
            Try
                InitialiseControls()
            Catch ex As Exception
            End Try
            InitColors()
            ButtonOk.Enabled = True
        End Sub

        Private Sub InitColors()
            Try
                Dim Style As Boolean = True
                ' Style is always True, so each branch is just an exact type test on the active
                ' renderer; a subclass of one of these renderers matches none and falls to the
                ' last Else.
                If Style = (System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)) Then
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                ElseIf Style = (System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)) Then
                    ' The dark renderer reuses the Office2007Black style but repaints both panels
                    ' a mid grey (142,142,142).
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black

                    Me.PanelTop.BackColor = Drawing.Color.FromArgb(142, 142, 142)
                    Me.PanelTop.BackColor1 = Drawing.Color.FromArgb(142, 142, 142)
                    Me.PanelTop.BackColor2 = Drawing.Color.FromArgb(142, 142, 142)

                    Me.PanelBottom.BackColor = Drawing.Color.FromArgb(142, 142, 142)
                ElseIf Style = (System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)) Then
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                    Me.PanelTop.BackColor = Drawing.Color.FromArgb(232, 232, 232)
                    Me.PanelTop.BackColor1 = Drawing.Color.FromArgb(232, 232, 232)
                    Me.PanelTop.BackColor2 = Drawing.Color.FromArgb(232, 232, 232)
                    Me.PanelTop.PanelForeColor = Drawing.Color.FromArgb(52, 52, 52)
                    Me.PanelBottom.BackColor = Drawing.Color.FromArgb(232, 232, 232)
                ElseIf Style = (System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)) Then
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                    Me.BackColor = Drawing.Color.White

                ElseIf Style = (System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)) Then
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                End If
                ' Runs after every branch, so the form background ends up white whichever renderer
                ' is active, including after the exception path below.
                Me.BackColor = Drawing.Color.White

            Catch ex As Exception
                Me.BackColor = Drawing.Color.White
            End Try
        End Sub


        Public Property DoWeHaveFrozenColumns() As Boolean
            Get
                Return bDoWeHaveFrozenColumns
            End Get
            Set(ByVal Value As Boolean)
                bDoWeHaveFrozenColumns = Value
                ' Setting a radio's Checked raises the CheckedChanged handlers below, which then
                ' update ResetToDefault and the other radio.
                If Value = True Then
                    RadioButtonREsetToDefault.Checked = True
                    NUDIndex.Enabled = False
                Else
                    RadioButtonSetFrozen.Checked = True
                    NUDIndex.Enabled = True
                    ' OK stays disabled until NUDIndex changes value or gets a key press, since
                    ' both of those handlers re-enable it.
                    ButtonOk.Enabled = False
                End If
            End Set
        End Property

        Public Property FrozenColumns() As Integer
            Get
                ' Returns the live spinner value, not nFrozenColumns; CType rounds a fractional
                ' Decimal to the nearest integer, with halves going to the even neighbour.
                Return CType(NUDIndex.Value, Integer)
            End Get
            Set(ByVal Value As Integer)
                ' Negative input is clamped, so FrozenColumns = -3 stores 0 and sets the spinner
                ' to 0.
                If Value < 0 Then
                    Value = 0
                End If
                nFrozenColumns = Value
                NUDIndex.Value = Value
            End Set
        End Property

        Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
            mvarDialogOk = True
            ' Hide rather than Close keeps the form instance usable so the caller can still read
            ' FrozenColumns and ResetToDefault.
            Me.Hide()
        End Sub

        Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
            mvarDialogOk = False
            Me.Hide()
        End Sub


        Private Sub InitialiseControls(Optional ByRef MyCPParallelPeriods As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriods = Nothing, Optional ByRef MyLevelNames As String = "")
            Try
                ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
                ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
                ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
                If Sender = "COLUMN_WIDTH" Then
                    Me.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
                    ' For column width, the same localized string fills the title, the set radio
                    ' button and the label.
                    PanelTop.PanelText = My.Resources.CubePlayerLocalization.Z0065_SET_COLUMN_WIDTH
                    RadioButtonSetFrozen.Text = My.Resources.CubePlayerLocalization.Z0065_SET_COLUMN_WIDTH
                    RadioButtonREsetToDefault.Text = My.Resources.CubePlayerLocalization.Z0042_FROZEN_DEFAULT
                    LabelNewFrozenCols.Text = My.Resources.CubePlayerLocalization.Z0065_SET_COLUMN_WIDTH

                ElseIf Sender = "MINIGRAPH_ROWS_COLUMN_TO_MERGE" Then
                    Me.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
                    PanelTop.PanelText = My.Resources.CubePlayerLocalization.Z0094_MG_SET_COLUMN_TO_MERGE_ROWS
                    RadioButtonSetFrozen.Text = My.Resources.CubePlayerLocalization.Z0094_MG_SET_COLUMN_TO_MERGE_ROWS
                    RadioButtonREsetToDefault.Text = My.Resources.CubePlayerLocalization.Z0094_MG_SET_COLUMN_TO_MERGE_ROWS_DEFAULT
                    LabelNewFrozenCols.Text = My.Resources.CubePlayerLocalization.Z0094_MG_SET_COLUMN_TO_MERGE_ROWS
                Else
                    RadioButtonREsetToDefault.Text = My.Resources.CubePlayerLocalization.Z0042_FROZEN_DEFAULT
                    Me.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
                    PanelTop.PanelText = My.Resources.CubePlayerLocalization.Z0041_FROZEN_COLUMNS_TITLE
                    LabelNewFrozenCols.Text = My.Resources.CubePlayerLocalization.Z0041_FROZEN_COLUMNS
                End If
            Catch ex As Exception

            End Try

        End Sub

        Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
            mvarDialogOk = False
            ' Close is used here and by the OK override; the keyboard shortcuts in OnFormKeyDown
            ' route through these overrides.
            Me.Close()
        End Sub

        Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
            Try
                ' A null Culture or a culture name that none of the cases below matches falls
                ' through to the English topic at the end.
                If Not My.Resources.CubePlayerLocalization.Culture Is Nothing Then
                    Dim CultureString As String = My.Resources.CubePlayerLocalization.Culture.Name.ToString
                    If CultureString = "hr-HR" Then
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.DialogFrozenColumns, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.Croatian)
                        Return
                    ElseIf CultureString = "de-DE" Then
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.DialogFrozenColumns, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.German)
                        Return
                    ElseIf CultureString = "es-ES" Then
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.DialogFrozenColumns, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.Spanish)
                        Return
                    ElseIf CultureString = "fr-FR" Then
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.DialogFrozenColumns, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.French)
                        Return
                    ElseIf CultureString = "" Then
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.DialogFrozenColumns, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English)
                        Return
                    End If
                End If
                ' Errors from showing help are swallowed so a missing help file does not break the
                ' dialog.
                GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.DialogFrozenColumns, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English)
            Catch ex As Exception
            End Try
        End Sub

        Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
            mvarDialogOk = True
            Me.Close()
        End Sub

        Private Sub OnFormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
            Select Case e.KeyCode
                Case Keys.Enter
                    ' Enter accepts only while OK is enabled, so it respects the disabled state
                    ' set by DoWeHaveFrozenColumns = False; Escape always cancels.
                    If ButtonOk.Enabled Then
                        OnButtonOkClick(Nothing, EventArgs.Empty)
                    End If
                Case Keys.Escape
                    OnButtonCancelClick(Nothing, EventArgs.Empty)
            End Select
        End Sub

        Public Sub SetButtonIcons()
            Try
                ' Icons are looked up by GeneralIcons16 index in ImageList16.
                ButtonHelp.Image = ImageList16.Images(AdomdControlBase.GeneralIcons16.icoButtonHelp)
                ButtonOk.Image = ImageList16.Images(AdomdControlBase.GeneralIcons16.icoButtonOK)
                ButtonCancel.Image = ImageList16.Images(AdomdControlBase.GeneralIcons16.icoButtonCancel)
                Me.Icon = AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
            Catch ex As Exception
            End Try
            ' Second independent Try so the OK and Cancel images and texts are still set if any
            ' step in the first block throws.
            Try
                ButtonOk.Image = ImageList16.Images(AdomdControlBase.GeneralIcons16.icoButtonOK)
                ButtonCancel.Image = ImageList16.Images(AdomdControlBase.GeneralIcons16.icoButtonCancel)
                ButtonHelp.Image = ImageList16.Images(AdomdControlBase.GeneralIcons16.icoButtonHelp)
                Me.Icon = AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
                ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
                ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Catch ex As Exception
            End Try
        End Sub

        Private Sub FormSelectLag_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        End Sub

        Private Sub LabelMonth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        End Sub

        Private Sub NUDIndex_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUDIndex.ValueChanged
            ButtonOk.Enabled = True
        End Sub

        Private Sub NUDIndex_KeyDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUDIndex.KeyDown
            ' Any key in the spinner enables OK, even if the value does not change.
            ButtonOk.Enabled = True
        End Sub

        Private Sub RadioButtonResetToDefault_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonREsetToDefault.CheckedChanged
            ' Forces the other radio to the opposite state; setting Checked to its current value
            ' raises no CheckedChanged, so the two handlers stop after one round.
            RadioButtonSetFrozen.Checked = (RadioButtonREsetToDefault.Checked = False)
            If RadioButtonREsetToDefault.Checked = False Then
                NUDIndex.Enabled = True
                ResetToDefault = False
            Else
                NUDIndex.Enabled = False
                ResetToDefault = True
            End If
        End Sub

        ''' <summary>
        ''' Example: when the user checks the reset option, the reset handler unchecks this radio,
        ''' this handler then takes the Else branch, and OK becomes enabled even if
        ''' DoWeHaveFrozenColumns had disabled it.
        ''' </summary>
        Private Sub RadioButtonSetFrozen_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonSetFrozen.CheckedChanged
            RadioButtonREsetToDefault.Checked = (RadioButtonSetFrozen.Checked = False)
            If RadioButtonSetFrozen.Checked = True Then
                NUDIndex.Enabled = True
                ResetToDefault = False
            Else
                NUDIndex.Enabled = False
                ResetToDefault = True
                ' Only this handler enables OK when switching to reset; the reset handler leaves
                ' OK unchanged.
                ButtonOk.Enabled = True
            End If
        End Sub


    End Class

End Namespace
