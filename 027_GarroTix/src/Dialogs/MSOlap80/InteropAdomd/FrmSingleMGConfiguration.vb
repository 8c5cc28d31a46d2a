' Edits the settings of a small graph (bar, pin or line) held as a semicolon-separated KEY=VALUE
' string. The caller assigns ConfigString, whose setter selects the bar type and then hands the
' string to InitConfigCheckBoxes, which sets the radio buttons, check boxes, colour swatches,
' pin-shape list and numeric boxes one entry at a time. While the dialog is open, the radio and
' check-box handlers enable, disable or clear dependent options, and the colour buttons go through
' SelectColor into the colour properties, which repaint their swatch text boxes. ButtonOk_Click
' rebuilds the string from the controls, sets DialogResult to OK and closes, so the caller reads
' ConfigString afterwards. Font sizes below 5 mean "unset", are held as -1 and are left out of the
' written string.
#Region "Namespaces"

Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Orion.Utility
#End Region

Namespace Dialogs.MSOlap80.InteropAdomd
''' <summary>
''' The chosen graph type lives in MGtype and the edited string in mvarConfigString; the colour
''' properties keep their own backing fields and mirror each value into a swatch text box.
''' </summary>
Public Class FrmSingleMGConfiguration

    ''' <summary>
    ''' Placeholder texts set here are overwritten by DajTekstove with localized resources before
    ''' the form is shown.
    ''' </summary>
    Public Sub New(title As String, caption As String)
        MyBase.New()


        Call InitializeComponent()
        Me.Text = "Set configuration for ..."
        ButtonOk.Enabled = True
        LabelMeasureCaption.TextAlign = ContentAlignment.MiddleLeft
        LabelMeasureCaption.Text = "Select new MG type"
        PanelTop.PanelText = "... selected minigraphs"

        TextBoxSelectedColor.Text = ""

        ' InitColors runs again at the end of the constructor; that later call re-applies the
        ' renderer-based style after the fixed Office2010Blue assignment below.
        Call InitColors()

        RadioButtonBar.Text = "bar"
        RadioButtonPin.Text = "pin"
        RadioButtonLine.Text = "line"


        ' These buttons start disabled explicitly, because setting an already unchecked box to
        ' False raises no CheckedChanged, so the check-box handlers would not disable them.
        ButtonNegativePointsColor.Enabled = False
        ButtonMin.Enabled = False
        ButtonMax.Enabled = False
        CheckBoxNegativePointsColor.Checked = False
        CheckBoxMinMax.Checked = False


        VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
        ' Goes through this class's BackColor property, so the selected-colour swatch also starts
        ' white, and white means no single-series colour is written on OK.
        BackColor = Color.White

        DajTekstove()
        InitColors()
    End Sub

    ''' <summary>
    ''' Fills every caption from localized resources and fills the pin-shape list; it runs once from
    ''' the constructor, so the list holds exactly eight items before any ConfigString is parsed.
    ''' </summary>
    Private Sub DajTekstove()
        ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
        ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
        chkInverted.Text = My.Resources.CubePlayerLocalization.Z0050_MENU_GRAPH_2D_INVERTED
        chkOutline.Text = My.Resources.CubePlayerLocalization.Z0050_MENU_GRAPH_2D_OUTLINE
        ChkBackground.Text = My.Resources.CubePlayerLocalization.Z00069_Backgrounf
        chkSpread.Text = My.Resources.CubePlayerLocalization.Z00069_Spred
        chkMinMaxDots.Text = My.Resources.CubePlayerLocalization.Z00069_MinMaxDots
        chkRedish.Text = My.Resources.CubePlayerLocalization.Z00069_Redish
        chkExceptions.Text = My.Resources.CubePlayerLocalization.Z00069_Exceptions
        ChkSrafure.Text = My.Resources.CubePlayerLocalization.Z00071_FORWARD_DIAGONAL
        ChkSrafure1.Text = My.Resources.CubePlayerLocalization.Z00071_BACKWARD_DIAGONAL
        ChkSrafure2.Text = My.Resources.CubePlayerLocalization.Z00071_HORIZONTAL
        ChkSrafure3.Text = My.Resources.CubePlayerLocalization.Z00071_VERTICAL
        ChkPinRelativeSize.Text = My.Resources.CubePlayerLocalization.Z00072_PIN_RELATIVE


        LabelMeasureCaption.Text = My.Resources.CubePlayerLocalization.Z0049_MGCONFIG_SELECT_TYPE
        ButtonSelectBackColor.Text = My.Resources.CubePlayerLocalization.Z0049_MGCONFIG_SELECT_BASE_COLOR
        Me.Text = My.Resources.CubePlayerLocalization.Z0049_MGCONFIG_1


        PanelTop.PanelText = My.Resources.CubePlayerLocalization.Z0049_MGCONFIG_2

        LabelPinShape.Text = My.Resources.CubePlayerLocalization.Z0052_PIN_SHAPE


        CheckBoxMinMax.Text = My.Resources.CubePlayerLocalization.Z0052_COLOR
        CheckBoxNegativePointsColor.Text = My.Resources.CubePlayerLocalization.Z0052_COLOR


        chkXaxis.Text = My.Resources.CubePlayerLocalization.Z0053_AXIS_X
        ChkXLabels.Text = My.Resources.CubePlayerLocalization.Z0053_AXIS_X_Labels
        chkYaxis.Text = My.Resources.CubePlayerLocalization.Z0053_AXIS_Y
        ChkYnumbers.Text = My.Resources.CubePlayerLocalization.Z0053_AXIS_Y_NUMBERS
        ChkMMValues.Text = My.Resources.CubePlayerLocalization.Z0053_AXIS_X_MIN_MAX
        ChkAvg.Text = My.Resources.CubePlayerLocalization.Z0053_AXIS_X_AVG




        ' Each item starts with its one-based number padded to two characters; the whole item text
        ' is written as the PinShape value and InitConfigCheckBoxes reads those two characters
        ' back to pick the item, so the prefix format and item order must stay as they are.
        ListPinShape.Items.Add("1  - " & My.Resources.CubePlayerLocalization.Z0052_PIN_SHAPE_DOT)
        ListPinShape.Items.Add("2  - " & My.Resources.CubePlayerLocalization.Z0052_PIN_SHAPE_BOX)
        ListPinShape.Items.Add("3  - " & My.Resources.CubePlayerLocalization.Z0052_PIN_SHAPE_STAR)
        ListPinShape.Items.Add("4  - " & My.Resources.CubePlayerLocalization.Z0052_PIN_SHAPE_PLUS)
        ListPinShape.Items.Add("5  - " & My.Resources.CubePlayerLocalization.Z0052_PIN_SHAPE_DIAMOND)
        ListPinShape.Items.Add("6  - " & My.Resources.CubePlayerLocalization.Z0052_PIN_SHAPE__LINE_VERTICAL)
        ListPinShape.Items.Add("7  - " & My.Resources.CubePlayerLocalization.Z0052_PIN_SHAPE_LINE_HOR)
        ListPinShape.Items.Add("8  - " & My.Resources.CubePlayerLocalization.Z0052_PIN_SHAPE_TRI)


        ' Failures while aligning the button images are swallowed so the rest of the setup still
        ' counts as done.
        Try
            ButtonOk.ImageAlign = ContentAlignment.MiddleLeft
            ButtonCancel.ImageAlign = ContentAlignment.MiddleLeft
            ButtonHelp.ImageAlign = ContentAlignment.MiddleLeft
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Assigning this property also repaints TextBoxSelectedColor, so every assignment, including
    ''' the ones in InitColors, changes the swatch the OK handler reads.
    ''' </summary>
    Public Property BackColor As Color
        Get
            Return mvarBackColor
        End Get
        Set(ByVal value As Color)
            mvarBackColor = value
            Me.TextBoxSelectedColor.BackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Minimum-point colour, blue by default; the setter mirrors it into TextBoxMin.
    ''' </summary>
    Public Property BackColorMin As Color
        Get
            Return mvarBackColorMin
        End Get
        Set(ByVal value As Color)
            mvarBackColorMin = value
            Me.TextBoxMin.BackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Maximum-point colour, red by default; the setter mirrors it into TextBoxMax.
    ''' </summary>
    Public Property BackColorMax As Color
        Get
            Return mvarBackColorMax
        End Get
        Set(ByVal value As Color)
            mvarBackColorMax = value
            Me.TextBoxMax.BackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Negative-point colour, red by default; the setter mirrors it into TextBoxNegativeColor.
    ''' </summary>
    Public Property BackColorNeg As Color
        Get
            Return mvarBackColorNeg
        End Get
        Set(ByVal value As Color)
            mvarBackColorNeg = value
            Me.TextBoxNegativeColor.BackColor = value
        End Set
    End Property

    Public Property ConditionString As String
        Get
            Return mvarConditionString
        End Get
        Set(ByVal value As String)
            mvarConditionString = value
        End Set
    End Property


    Public Property MeasureFormat As String
        Get
            Return mvarMeasureFormat
        End Get
        Set(ByVal value As String)
            mvarMeasureFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Read this after the dialog closes with OK to get the string rebuilt by ButtonOk_Click;
    ''' before that it holds whatever was assigned.
    ''' </summary>
    Public Property ConfigString As String
        Get
            Return mvarConfigString
        End Get
        Set(ByVal value As String)
            mvarConfigString = value
            ' Selecting bar first means an empty string, or one with no TYPE entry, ends with the
            ' bar type; checking it also runs the bar handler, which updates MGtype and which
            ' options are enabled.
            Me.RadioButtonBar.Checked = True
            If Not String.IsNullOrEmpty(value) Then
                InitConfigCheckBoxes(value)
            End If
        End Set
    End Property

    Public ReadOnly Property FirstSelected As Boolean
        Get
            Return varFirstSelected
        End Get
    End Property

#Region " Vars & types "

    Dim textBoxString = ""
    Private mvarBackColor As Color = Color.White
    Private mvarBackColorMin As Color = Color.Blue
    Private mvarBackColorMax As Color = Color.Red
    Private mvarBackColorNeg As Color = Color.Red
    Private mvarMeasureFormat As String = ""

    Private mvarConfigString As String = ""
    Private varFirstSelected As Boolean = False

    Private mvarConditionString As String

    ''' <summary>
    ''' Changed only by the three radio-button handlers and written as the TYPE entry on OK.
    ''' </summary>
    Private MGtype As String = "BAR" 'BAR-LINE-PIN


#End Region

#Region " Methods "

    ''' <summary>
    ''' Loads one configuration string into the controls; keys match exactly the ones written by
    ''' ButtonOk_Click, unknown keys are ignored, and a bad entry is skipped without stopping the
    ''' rest.
    ''' </summary>
    Private Sub InitConfigCheckBoxes(ByVal cfg As String)
        Try
            Dim tmpString = ""
            Dim tmpShape = ""

            If String.IsNullOrEmpty(cfg) Then
                Return
            End If



            ' For example "TYPE=PIN;outline=TRUE;" splits into "TYPE=PIN", "outline=TRUE" and a
            ' trailing empty entry, which matches no key and so does nothing.
            Dim sr() As String = Split(cfg, ";")
            If sr.Length > 0 Then
                For Each s As String In sr
                    ' An entry without "=" makes sp(1) throw, and CBool or CInt throw on text they
                    ' cannot convert; this inner catch drops only that entry.
                    Try
                        Dim sp() As String = Split(s, "=")
                        If sp.Length > 0 Then
                            If sp(0) = "TYPE" Then
                                ' Any TYPE value other than PIN, BAR or LINE falls back to the bar
                                ' type.
                                If sp(1) = "PIN" Then
                                    Me.RadioButtonPin.Checked = True
                                ElseIf sp(1) = "BAR" Then
                                    Me.RadioButtonBar.Checked = True
                                ElseIf sp(1) = "LINE" Then
                                    Me.RadioButtonLine.Checked = True
                                Else
                                    Me.RadioButtonBar.Checked = True
                                End If
                            ElseIf sp(0) = "single_serie_negative_points_in_red" Then
                                ' Values are written as TRUE or FALSE by the OK handler, and
                                ' CBool("TRUE") gives True.
                                Me.chkRedish.Checked = CBool(sp(1))
                            ElseIf sp(0) = "NegtaivePointsDefinition" Then

                                ' The key spelling here must stay identical to the one the OK
                                ' handler writes, or the setting is silently lost on reload.
                                Me.CheckBoxNegativePointsColor.Checked = CBool(sp(1))
                            ElseIf sp(0) = "singleseriecolor" Then
                                ' Sets the swatch directly rather than the BackColor property; for
                                ' example "singleseriecolor=-65536" gives Color.FromArgb(-65536),
                                ' which is opaque red.
                                Me.TextBoxSelectedColor.BackColor = Color.FromArgb(CInt(sp(1)))
                            ElseIf sp(0) = "Negative_color" Then
                                Me.TextBoxNegativeColor.BackColor = Color.FromArgb(CInt(sp(1)))
                            ElseIf sp(0) = "exception_use" Then
                                Me.chkExceptions.Checked = CBool(sp(1))
                            ElseIf sp(0) = "manual_background" Then
                                Me.ChkBackground.Checked = CBool(sp(1))
                            ElseIf sp(0) = "Srafure" Then
                                Me.ChkSrafure.Checked = CBool(sp(1))
                            ElseIf sp(0) = "Srafure1" Then
                                Me.ChkSrafure1.Checked = CBool(sp(1))
                            ElseIf sp(0) = "Srafure2" Then
                                Me.ChkSrafure2.Checked = CBool(sp(1))
                            ElseIf sp(0) = "Srafure3" Then
                                Me.ChkSrafure3.Checked = CBool(sp(1))
                            ElseIf sp(0) = "outline" Then
                                Me.chkOutline.Checked = CBool(sp(1))
                            ElseIf sp(0) = "pin_relative" Then
                                Me.ChkPinRelativeSize.Checked = CBool(sp(1))
                            ElseIf sp(0) = "stacked" Then
                                Me.chkStacked.Checked = CBool(sp(1))
                            ElseIf sp(0) = "inverted" Then
                                Me.chkInverted.Checked = CBool(sp(1))
                            ElseIf sp(0) = "MinMaxDefinition" Then
                                Me.CheckBoxMinMax.Checked = CBool(sp(1))
                            ElseIf sp(0) = "Min_color" Then
                                Me.TextBoxMin.BackColor = Color.FromArgb(CInt(sp(1)))
                            ElseIf sp(0) = "Max_color" Then
                                Me.TextBoxMax.BackColor = Color.FromArgb(CInt(sp(1)))
                            ElseIf sp(0) = "PinShape" Then
                                ' The stored value is the whole list item text, such as "3  - "
                                ' plus the localized name; the first two characters "3 " convert
                                ' with CInt to 3, which selects Items(2); a number outside 1 to 8
                                ' throws and the entry is skipped.
                                tmpShape = sp(1).Substring(0, 2)
                                Me.ListPinShape.SelectedItem = Me.ListPinShape.Items(CInt(tmpShape) - 1)
                            ElseIf sp(0) = "minmax_dots" Then
                                Me.chkMinMaxDots.Checked = CBool(sp(1))
                            ElseIf sp(0) = "Xaxis" Then
                                Me.chkXaxis.Checked = CBool(sp(1))
                            ElseIf sp(0) = "Ynumbers" Then
                                Me.ChkYnumbers.Checked = CBool(sp(1))
                            ElseIf sp(0) = "Yaxis" Then
                                Me.chkYaxis.Checked = CBool(sp(1))
                            ElseIf sp(0) = "Xlabels" Then
                                Me.ChkXLabels.Checked = CBool(sp(1))
                            ElseIf sp(0) = "avg_values" Then
                                Me.ChkAvg.Checked = CBool(sp(1))
                            ElseIf sp(0) = "min_max_values" Then
                                Me.ChkMMValues.Checked = CBool(sp(1))
                            ElseIf sp(0) = "XFontSize" Then
                                ' Minimum must drop to -1 before -1 can be assigned, or the
                                ' assignment would throw.
                                Me.NumFontSizeX.Minimum = -1
                                ' "XFontSize=3" gives -1 (unset) and "XFontSize=12" gives 12; a
                                ' value above the control's Maximum throws and the inner catch
                                ' skips the entry.
                                If 5 > CDec(sp(1)) Then
                                    Me.NumFontSizeX.Value = -1
                                Else
                                    Me.NumFontSizeX.Value = CDec(sp(1))
                                End If

                                ' Matching fore and back colours hide the -1 so an unset size
                                ' shows as a plain green box.
                                If Me.NumFontSizeX.Value = -1 Then
                                    NumFontSizeX.ForeColor = Color.LightGreen
                                    NumFontSizeX.BackColor = Color.LightGreen
                                End If
                            ElseIf sp(0) = "YfontSize" Then
                                ' The Y key is spelled "YfontSize" with a lowercase f, unlike the
                                ' X key; both spellings must match the OK handler.
                                Me.NumFontSize.Minimum = -1
                                If 5 > CDec(sp(1)) Then
                                    Me.NumFontSize.Value = -1
                                Else
                                    Me.NumFontSize.Value = CDec(sp(1))
                                End If

                                If Me.NumFontSize.Value = -1 Then
                                    NumFontSize.ForeColor = Color.LightGreen
                                    NumFontSize.BackColor = Color.LightGreen
                                End If
                            ElseIf sp(0) = "Xrotation" Then
                                ' Rotations are kept within 0 to 359 degrees; "Xrotation=400" or
                                ' "Xrotation=-10" both load as 0.
                                If 0 > CDec(sp(1)) Or CDec(sp(1)) > 359 Then
                                    Me.NumXrotation.Value = 0
                                Else
                                    Me.NumXrotation.Value = CDec(sp(1))
                                End If
                            ElseIf sp(0) = "Yrotation" Then
                                If 0 > CDec(sp(1)) Or CDec(sp(1)) > 359 Then
                                    Me.NumYrotation.Value = 0
                                Else
                                    Me.NumYrotation.Value = CDec(sp(1))
                                End If
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End If

            ' new config
            If Not cfg.Contains("XFontSize") Then
                ' A string with no XFontSize entry, such as one saved when the size was unset,
                ' gets the unset value -1; String.Contains is case-sensitive, so only the exact
                ' key spelling counts.
                Me.NumFontSizeX.Minimum = -1
                Me.NumFontSizeX.Value = -1
                NumFontSizeX.ForeColor = Color.LightGreen
                NumFontSizeX.BackColor = Color.LightGreen
            End If


            ' Same default for the Y size, checked against its lowercase-f key.
            If Not cfg.Contains("YfontSize") Then
                Me.NumFontSize.Minimum = -1
                Me.NumFontSize.Value = -1
                NumFontSize.ForeColor = Color.LightGreen
                NumFontSize.BackColor = Color.LightGreen
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Picks a visual style from the exact type of the current ToolStripManager renderer and tints
    ''' the panels for the dark and light variants. Every path, including the catch, ends by
    ''' assigning white through the BackColor property, which also whitens the selected-colour
    ''' swatch, so calling this after ConfigString was set discards a loaded single-series colour.
    ''' </summary>
    Public Sub InitColors()
        Try

            ' Is GetType compares exact types, so a renderer derived from one of these classes
            ' falls through to the final Office2010Blue branch.
            If ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
            ElseIf ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                ' The dark variant uses a uniform grey (142, 142, 142) for every panel colour so
                ' the gradient shows as a flat fill.
                PanelTop.BackColor = System.Drawing.Color.FromArgb(142, 142, 142)
                PanelTop.BackColor1 = System.Drawing.Color.FromArgb(142, 142, 142)
                PanelTop.BackColor2 = System.Drawing.Color.FromArgb(142, 142, 142)
                PanelBottom.BackColor = System.Drawing.Color.FromArgb(142, 142, 142)
            ElseIf ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                PanelTop.BackColor = System.Drawing.Color.FromArgb(232, 232, 232)
                PanelTop.BackColor1 = System.Drawing.Color.FromArgb(232, 232, 232)
                PanelTop.BackColor2 = System.Drawing.Color.FromArgb(232, 232, 232)


                ' The light variant pairs its light grey panels with dark grey text for contrast.
                PanelTop.PanelForeColor = System.Drawing.Color.FromArgb(52, 52, 52)
                PanelBottom.BackColor = System.Drawing.Color.FromArgb(232, 232, 232)
            ElseIf ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                Me.BackColor = System.Drawing.Color.White
            ElseIf ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
            Else
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            End If

            Me.BackColor = System.Drawing.Color.White
        Catch ex As Exception
            Me.BackColor = System.Drawing.Color.White
        End Try
    End Sub


    ''' <summary>
    ''' Shows a fresh colour dialog and stores the choice by tag: BACK, MIN, MAX or NEG set the
    ''' matching property, and any other tag sets BackColor; cancelling leaves every colour as it
    ''' was.
    ''' </summary>
    Private Sub SelectColor(ByVal ColorOf As String)
        Dim ColorDialog1 As New ColorDialog()

        Try
            Try
                ColorDialog1.FullOpen = True
            Catch ex As Exception

            End Try


            If ColorDialog1.ShowDialog(Me) = DialogResult.OK Then

                If ColorOf = "BACK" Then
                    ' A colour with alpha, red, green and blue all zero is replaced by white, and
                    ' a white single-series colour means nothing is written for it on OK.
                    If ColorDialog1.Color.A = 0 AndAlso ColorDialog1.Color.B = 0 AndAlso ColorDialog1.Color.G = 0 AndAlso ColorDialog1.Color.R = 0 Then
                        Me.BackColor = Color.White


                    Else
                        Me.BackColor = ColorDialog1.Color
                    End If

                    TextBoxSelectedColor.BackColor = Me.BackColor
                ElseIf ColorOf = "MIN" Then
                    If ColorDialog1.Color.A = 0 AndAlso ColorDialog1.Color.B = 0 AndAlso ColorDialog1.Color.G = 0 AndAlso ColorDialog1.Color.R = 0 Then
                        Me.BackColorMin = Color.White
                    Else
                        Me.BackColorMin = ColorDialog1.Color
                    End If
                    TextBoxMin.BackColor = Me.BackColorMin
                ElseIf ColorOf = "MAX" Then
                    If ColorDialog1.Color.A = 0 AndAlso ColorDialog1.Color.B = 0 AndAlso ColorDialog1.Color.G = 0 AndAlso ColorDialog1.Color.R = 0 Then
                        Me.BackColorMax = Color.White
                    Else
                        Me.BackColorMax = ColorDialog1.Color
                    End If
                    TextBoxMax.BackColor = Me.BackColorMax
                ElseIf ColorOf = "NEG" Then
                    If ColorDialog1.Color.A = 0 AndAlso ColorDialog1.Color.B = 0 AndAlso ColorDialog1.Color.G = 0 AndAlso ColorDialog1.Color.R = 0 Then
                        Me.BackColorNeg = Color.White
                    Else
                        Me.BackColorNeg = ColorDialog1.Color
                    End If
                    TextBoxNegativeColor.BackColor = Me.BackColorNeg
                Else
                    ' For an unknown tag the all-zero colour becomes black instead of white.
                    If ColorDialog1.Color.A = 0 AndAlso ColorDialog1.Color.B = 0 AndAlso ColorDialog1.Color.G = 0 AndAlso ColorDialog1.Color.R = 0 Then
                        Me.BackColor = Color.Black
                    Else
                        Me.BackColor = ColorDialog1.Color
                    End If
                    TextBoxSelectedColor.BackColor = Me.BackColor
                End If

            End If


        Catch ex As Exception
            E(ex)
        End Try
    End Sub

#End Region

#Region " Public methods "

    ''' <summary>
    ''' Sets the button and form icons, then normalizes both font-size boxes: any value below 5
    ''' becomes the hidden -1 with its FirstChange flag raised, and anything else gets normal
    ''' black-on-white colours.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try

            Me.ButtonHelp.Image = Me.ImageList16.Images(ImageIndex.Help16)
            Me.ButtonOk.Image = Me.ImageList16.Images(ImageIndex.IconOk)
            Me.ButtonCancel.Image = Me.ImageList16.Images(ImageIndex.IconCancel)

            Me.Icon = CubePlayerIcon.GetCubePlayerIcon32

            ' Colours and flag are set before the value, so if the box held 3 the ValueChanged
            ' handler sees -1 with the flag set, recolours it and stops, since re-assigning -1
            ' raises no further event.
            If NumFontSize.Value < 5 Then
                NumFontSize.ForeColor = Color.LightGreen
                NumFontSize.BackColor = Color.LightGreen
                FirstChange = True
                NumFontSize.Value = -1
            Else
                NumFontSize.ForeColor = Color.Black
                NumFontSize.BackColor = Color.White
            End If

            If NumFontSizeX.Value < 5 Then
                NumFontSizeX.ForeColor = Color.LightGreen
                NumFontSizeX.BackColor = Color.LightGreen
                FirstChangeX = True
                NumFontSizeX.Value = -1
            Else
                NumFontSizeX.ForeColor = Color.Black
                NumFontSizeX.BackColor = Color.White
            End If



        Catch ex As Exception
        End Try
        ' Runs outside the Try, so it happens even when the icon or font-size setup fails.
        Me.BackgroundColor = Color.White

    End Sub


    ''' <summary>
    ''' True while the matching font-size box shows the unset -1, so the next step up lands on 5
    ''' instead of 0.
    ''' </summary>
    Private FirstChangeX As Boolean = False
    Private FirstChange As Boolean = False

#End Region


    ''' <summary>
    ''' Rebuilds the whole configuration string from the current controls; mostly fixed TRUE/FALSE
    ''' entries, plus colour, pin-shape, font-size and rotation entries only when they apply.
    ''' </summary>
    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        ' DialogResult is set before the string is built, and Close only runs after the last entry
        ' is appended, so a caller reading ConfigString after the dialog returns sees the complete
        ' string.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Dim TmpString As String = ""
        ' Any previous contents, including the string assigned by the caller, are discarded; TYPE
        ' always comes first, for example "TYPE=PIN;".
        Me.mvarConfigString = "TYPE=" & Me.MGtype & ";"

        ' Compared by ARGB value because Color equality also compares names, so a white picked in
        ' the dialog and Color.White might not be equal as Color values.
        If Me.TextBoxSelectedColor.BackColor.ToArgb <> Color.White.ToArgb Then
            TmpString = Me.TextBoxSelectedColor.BackColor.ToArgb.ToString

            ' Three entries are written, but InitConfigCheckBoxes reads back only
            ' singleseriecolor; for example a red swatch gives "singleseriecolor=-65536;".
            Me.mvarConfigString += "single_serie_color=TRUE;" & "singleseriecolor=" & TmpString & ";"
            Me.mvarConfigString += "single_serie_color_EXTRA=TRUE;"

        End If


        If Me.chkRedish.Checked Then
            Me.mvarConfigString += "single_serie_negative_points_in_red=TRUE;"

            ' The negative-point colour is written only when red negative points is on and its own
            ' colour box is ticked; otherwise no colour entry appears.
            If Me.CheckBoxNegativePointsColor.Checked Then
                Me.mvarConfigString += "NegtaivePointsDefinition=TRUE;"
                TmpString = Me.TextBoxNegativeColor.BackColor.ToArgb.ToString
                Me.mvarConfigString += "Negative_color=" & TmpString & ";"
            End If
        Else
            Me.mvarConfigString += "single_serie_negative_points_in_red=FALSE;"
        End If


        If Me.chkExceptions.Checked Then
            Me.mvarConfigString += "exception_use=TRUE;"
        Else
            Me.mvarConfigString += "exception_use=FALSE;"
        End If

        If Me.ChkBackground.Checked Then
            Me.mvarConfigString += "manual_background=TRUE;"
        Else
            Me.mvarConfigString += "manual_background=FALSE;"
        End If

        If Me.ChkSrafure.Checked Then
            Me.mvarConfigString += "Srafure=TRUE;"
        Else
            Me.mvarConfigString += "Srafure=FALSE;"
        End If

        If Me.ChkSrafure1.Checked Then
            Me.mvarConfigString += "Srafure1=TRUE;"
        Else
            Me.mvarConfigString += "Srafure1=FALSE;"
        End If

        If Me.ChkSrafure2.Checked Then
            Me.mvarConfigString += "Srafure2=TRUE;"
        Else
            Me.mvarConfigString += "Srafure2=FALSE;"
        End If

        If Me.ChkSrafure3.Checked Then
            Me.mvarConfigString += "Srafure3=TRUE;"
        Else
            Me.mvarConfigString += "Srafure3=FALSE;"
        End If


        If Me.chkOutline.Checked Then
            Me.mvarConfigString += "outline=TRUE;"
        Else
            Me.mvarConfigString += "outline=FALSE;"
        End If


        If Me.ChkPinRelativeSize.Checked Then
            Me.mvarConfigString += "pin_relative=TRUE;"
        Else
            Me.mvarConfigString += "pin_relative=FALSE;"
        End If


        If Me.chkStacked.Checked Then
            Me.mvarConfigString += "stacked=TRUE;"
        Else
            Me.mvarConfigString += "stacked=FALSE;"
        End If


        If Me.chkInverted.Checked Then
            Me.mvarConfigString += "inverted=TRUE;"
        Else
            Me.mvarConfigString += "inverted=FALSE;"
        End If


        If Me.chkMinMaxDots.Checked Then
            Me.mvarConfigString += "minmax_dots=TRUE;"

            ' Min and max colours are written only with min/max dots on, the colour box ticked,
            ' and at least one swatch not white; with min blue and max white both are written, max
            ' as -1.
            If Me.CheckBoxMinMax.Checked AndAlso (Me.TextBoxMin.BackColor.ToArgb <> Color.White.ToArgb Or Me.TextBoxMax.BackColor.ToArgb <> Color.White.ToArgb) Then

                Me.mvarConfigString += "MinMaxDefinition=TRUE;"

                TmpString = Me.TextBoxMin.BackColor.ToArgb.ToString
                Me.mvarConfigString += "Min_color=" & TmpString & ";"

                TmpString = Me.TextBoxMax.BackColor.ToArgb.ToString
                Me.mvarConfigString += "Max_color=" & TmpString & ";"

            End If
        Else
            Me.mvarConfigString += "minmax_dots=FALSE;"
        End If


        ' A pin shape is written only for the pin type with an item selected, for example
        ' "PinShape=3  - " plus the localized shape name.
        If Me.RadioButtonPin.Checked Then
            If Not Me.ListPinShape.SelectedItem Is Nothing Then
                Me.mvarConfigString += "PinShape=" & Me.ListPinShape.SelectedItem.ToString & ";"
            End If
        End If

        If Me.chkXaxis.Checked Then
            Me.mvarConfigString += "Xaxis=TRUE;"
        Else
            Me.mvarConfigString += "Xaxis=FALSE;"
        End If

        If Me.chkYaxis.Checked Then
            Me.mvarConfigString += "Yaxis=TRUE;"
        Else
            Me.mvarConfigString += "Yaxis=FALSE;"
        End If

        If Me.ChkYnumbers.Checked Then
            Me.mvarConfigString += "Ynumbers=TRUE;"
        Else
            Me.mvarConfigString += "Ynumbers=FALSE;"
        End If

        If Me.ChkXLabels.Checked Then
            Me.mvarConfigString += "Xlabels=TRUE;"
        Else
            Me.mvarConfigString += "Xlabels=FALSE;"
        End If

        If Me.ChkAvg.Checked Then
            Me.mvarConfigString += "avg_values=TRUE;"
        Else
            Me.mvarConfigString += "avg_values=FALSE;"
        End If

        If Me.ChkMMValues.Checked Then
            Me.mvarConfigString += "min_max_values=TRUE;"
        Else
            Me.mvarConfigString += "min_max_values=FALSE;"
        End If

        ' Sizes below 5, including the unset -1, are left out so that loading the string sets the
        ' size back to -1.
        If Me.NumFontSizeX.Value < 5 Then

        Else
            Me.mvarConfigString += "XFontSize=" & Me.NumFontSizeX.Value.ToString & ";"
        End If

        If Me.NumFontSize.Value < 5 Then

        Else
            Me.mvarConfigString += "YfontSize=" & Me.NumFontSize.Value.ToString & ";"
        End If

        ' Same 0 to 359 guard as on load, so out-of-range rotations are saved as 0.
        If 0 > Me.NumXrotation.Value Or Me.NumXrotation.Value > 359 Then
            Me.mvarConfigString += "Xrotation=0;"
        Else
            Me.mvarConfigString += "Xrotation=" & Me.NumXrotation.Value.ToString & ";"
        End If

        If 0 > Me.NumYrotation.Value Or Me.NumYrotation.Value > 359 Then
            Me.mvarConfigString += "Yrotation=0;"
        Else
            Me.mvarConfigString += "Yrotation=" & Me.NumYrotation.Value.ToString & ";"
        End If

        Me.Close()
    End Sub

    ''' <summary>
    ''' Each colour button enables OK before opening the colour dialog.
    ''' </summary>
    Private Sub ButtonSelectBackColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSelectBackColor.Click

        ButtonOk.Enabled = True
        Call SelectColor("BACK")
    End Sub


    ''' <summary>
    ''' Unchecking the other two radios raises their handlers, which do nothing when their button is
    ''' unchecked. Bar keeps hatching and stacking available and turns off the pin-only relative
    ''' size and shape list.
    ''' </summary>
    Private Sub RadioButtonBar_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonBar.CheckedChanged
        If RadioButtonBar.Checked Then
            RadioButtonLine.Checked = False
            RadioButtonPin.Checked = False
            MGtype = "BAR"
            ChkPinRelativeSize.Checked = False
            ChkPinRelativeSize.Enabled = False
            ChkSrafure.Enabled = True
            ChkSrafure1.Enabled = True
            ChkSrafure2.Enabled = True
            ChkSrafure3.Enabled = True
            chkStacked.Enabled = True
            ListPinShape.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Line disables the hatch boxes without clearing them, so a hatch ticked earlier under bar is
    ''' still written as TRUE on OK.
    ''' </summary>
    Private Sub RadioButtonLine_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonLine.CheckedChanged
        If RadioButtonLine.Checked Then
            RadioButtonBar.Checked = False
            RadioButtonPin.Checked = False


            MGtype = "LINE"
            ChkPinRelativeSize.Checked = False
            ChkPinRelativeSize.Enabled = False
            ChkSrafure.Enabled = False
            ChkSrafure1.Enabled = False
            ChkSrafure2.Enabled = False
            ChkSrafure3.Enabled = False
            chkStacked.Enabled = True
            ListPinShape.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Pin clears and disables hatching and stacking, so they are written as FALSE, and enables
    ''' relative size and the shape list.
    ''' </summary>
    Private Sub RadioButtonPin_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonPin.CheckedChanged
        If RadioButtonPin.Checked Then
            RadioButtonBar.Checked = False
            RadioButtonLine.Checked = False


            MGtype = "PIN"
            ChkPinRelativeSize.Enabled = True
            ChkSrafure.Checked = False
            ChkSrafure1.Checked = False
            ChkSrafure2.Checked = False
            ChkSrafure3.Checked = False
            ChkSrafure.Enabled = False
            ChkSrafure1.Enabled = False
            ChkSrafure2.Enabled = False
            ChkSrafure3.Enabled = False
            chkStacked.Checked = False
            chkStacked.Enabled = False
            ListPinShape.Enabled = True
        End If
    End Sub

    Private Sub chkMinMaxDots_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMinMaxDots.CheckedChanged

    End Sub

    Private Sub chkRedish_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkRedish.CheckedChanged

    End Sub

    Private Sub chkExceptions_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkExceptions.CheckedChanged

    End Sub


    Private Sub ChkPinRelativeSize_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkPinRelativeSize.CheckedChanged

    End Sub


    Private Sub chkSpread_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSpread.CheckedChanged

    End Sub

    Private Sub chkStacked_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStacked.CheckedChanged

    End Sub

    Private Sub chkInverted_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkInverted.CheckedChanged

    End Sub

    Private Sub ChkBackground_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkBackground.CheckedChanged

    End Sub

    ''' <summary>
    ''' Hatch boxes form two groups: ticking ChkSrafure2 or ChkSrafure3 clears ChkSrafure and
    ''' ChkSrafure1, and the reverse holds too, while boxes in the same group may be ticked
    ''' together.
    ''' </summary>
    Private Sub ChkSrafure2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkSrafure2.CheckedChanged
        If Me.ChkSrafure2.Checked Then
            Me.ChkSrafure.Checked = False
            Me.ChkSrafure1.Checked = False
        End If
    End Sub

    Private Sub ChkSrafure3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkSrafure3.CheckedChanged
        If Me.ChkSrafure3.Checked Then
            Me.ChkSrafure.Checked = False
            Me.ChkSrafure1.Checked = False
        End If
    End Sub

    Private Sub chkOutline_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOutline.CheckedChanged

    End Sub

    ''' <summary>
    ''' Ticking ChkSrafure clears the second group; the cleared boxes' handlers see an unchecked box
    ''' and change nothing further.
    ''' </summary>
    Private Sub ChkSrafure_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkSrafure.CheckedChanged
        If Me.ChkSrafure.Checked Then
            Me.ChkSrafure2.Checked = False
            Me.ChkSrafure3.Checked = False
        End If
    End Sub

    Private Sub ChkSrafure1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkSrafure1.CheckedChanged
        If Me.ChkSrafure1.Checked Then
            Me.ChkSrafure2.Checked = False
            Me.ChkSrafure3.Checked = False
        End If
    End Sub


    Private Sub ButtonMin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonMin.Click

        ButtonOk.Enabled = True
        Call SelectColor("MIN")


    End Sub

    Private Sub ButtonMax_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonMax.Click

        ButtonOk.Enabled = True
        Call SelectColor("MAX")
    End Sub

    ''' <summary>
    ''' Unticking only disables the buttons; the chosen colours stay but the OK handler then writes
    ''' no min/max colour entries.
    ''' </summary>
    Private Sub CheckBoxMinMax_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxMinMax.CheckedChanged
        If CheckBoxMinMax.Checked Then
            ButtonMin.Enabled = True
            ButtonMax.Enabled = True
        Else
            ButtonMin.Enabled = False
            ButtonMax.Enabled = False
        End If
    End Sub

    Private Sub ButtonNegativePointsColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNegativePointsColor.Click
        ButtonOk.Enabled = True
        Call SelectColor("NEG")
    End Sub

    ''' <summary>
    ''' Unticking keeps the chosen negative colour, but the OK handler writes it only while this box
    ''' is ticked.
    ''' </summary>
    Private Sub CheckBoxNegativePointsColor_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxNegativePointsColor.CheckedChanged
        If CheckBoxNegativePointsColor.Checked Then
            ButtonNegativePointsColor.Enabled = True
        Else
            ButtonNegativePointsColor.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Keeps the X size either unset (-1, hidden in green) or at least 5. From -1 with the flag
    ''' raised, stepping up to 0 jumps to 5, which re-enters and takes the last branch to restore
    ''' normal colours; from 5, stepping down to 4 sets -1 with the flag raised, and the re-entry
    ''' sees -1, recolours and stops.
    ''' </summary>
    Private Sub NumFontSizeX_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumFontSizeX.ValueChanged
        If FirstChangeX AndAlso NumFontSizeX.Value > -1 AndAlso NumFontSizeX.Value < 5 Then
            FirstChangeX = False
            NumFontSizeX.Value = 5
        ElseIf NumFontSizeX.Value < 5 Then
            NumFontSizeX.ForeColor = Color.LightGreen
            NumFontSizeX.BackColor = Color.LightGreen
            FirstChangeX = True
            NumFontSizeX.Value = -1
        Else
            FirstChangeX = False
            NumFontSizeX.ForeColor = Color.Black
            NumFontSizeX.BackColor = Color.White
        End If
    End Sub

    ''' <summary>
    ''' Same two-state rule for the Y font size, using its own FirstChange flag.
    ''' </summary>
    Private Sub NumFontSize_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumFontSize.ValueChanged
        If FirstChange AndAlso NumFontSize.Value > -1 AndAlso NumFontSize.Value < 5 Then
            FirstChange = False
            NumFontSize.Value = 5
        ElseIf NumFontSize.Value < 5 Then
            NumFontSize.ForeColor = Color.LightGreen
            NumFontSize.BackColor = Color.LightGreen
            FirstChange = True
            NumFontSize.Value = -1
        Else
            FirstChange = False
            NumFontSize.ForeColor = Color.Black
            NumFontSize.BackColor = Color.White
        End If
    End Sub

End Class
End Namespace
