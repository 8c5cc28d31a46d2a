' Edits a chart Style through a panel of colour swatches, a font box, combo boxes and a numeric
' border width. Each change is copied into a CPGraph2DStyle object when one has been supplied. The
' constructor fills every combo with enum member names, and InitialiseControlState then stores the
' Style and CPGraph2DStyle references and loads their current values into the controls. After
' that, each button or change handler writes the user's choice to the Style first and then copies
' the resulting Style value to CPGraph2DStyle. The shared mvarFirstPass flag is raised while code
' sets the controls itself, so the change handlers ignore those selections; until a non-Nothing
' Style arrives, every handler does nothing.
Imports C1.Win.C1Chart
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.Controls.MSOlap80.InteropAdomd
''' <summary>
''' The class creates neither edited object: both references come from InitialiseControlState and
''' are kept until that method is called again.
''' </summary>
Public Class QueryContextGraph2DStyle
    ''' <summary>
    ''' While True, every SelectedIndexChanged and ValueChanged handler returns at once, so
    ''' selections made by code are not written back into the Style or CPGraph2DStyle.
    ''' </summary>
    Dim mvarFirstPass As Boolean
    ''' <summary>
    ''' The Style being edited; Nothing from construction until InitialiseControlState receives a
    ''' real style, and every handler checks it before touching anything.
    ''' </summary>
    Private mvarStyle As Style
    ''' <summary>
    ''' Optional second target that receives a copy of each value written to mvarStyle; handlers
    ''' skip it when it is Nothing.
    ''' </summary>
    Private mvarCPGraph2DStyle As CPGraph2DStyle
    ''' <summary>
    ''' Builds the item lists that the handlers decode by position or by name, so the order of
    ''' Items.Add calls here is part of the mapping in the handlers below.
    ''' </summary>
    Public Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Leaves the control inert until InitialiseControlState supplies a style, because every
        ' handler exits on a Nothing mvarStyle.
        mvarStyle = Nothing

        ' Setting SelectedIndex below raises SelectedIndexChanged, so the flag is raised first to
        ' keep those events from reaching the handlers.
        Try
            mvarFirstPass = True


            ' The eleven entries occupy indices 0 to 10, and OnComboGradient maps each index back
            ' to the member with the same position, so adding or reordering entries here needs the
            ' same change in its Select Case.
            CboGradient.Items.Clear()
            CboGradient.Items.Add(GradientStyleEnum.None.ToString)
            CboGradient.Items.Add(GradientStyleEnum.Linear.ToString)
            CboGradient.Items.Add(GradientStyleEnum.Sigma.ToString)
            CboGradient.Items.Add(GradientStyleEnum.Reflex.ToString)
            CboGradient.Items.Add(GradientStyleEnum.Radial.ToString)
            CboGradient.Items.Add(GradientStyleEnum.Rectangular.ToString)
            CboGradient.Items.Add(GradientStyleEnum.FirstHorizontal.ToString)
            CboGradient.Items.Add(GradientStyleEnum.FirstDiagonal.ToString)
            ' Position 8 holds the text of enum value 8 cast directly, and Case 8 in
            ' OnComboGradient casts the same number back, so this entry and that case must stay
            ' paired.
            CboGradient.Items.Add(CType(8, GradientStyleEnum).ToString)
            CboGradient.Items.Add(GradientStyleEnum.SecondDiagonal.ToString)
            CboGradient.Items.Add(GradientStyleEnum.SecondHorizontal.ToString)

            ' Selecting the first entry gives each combo a visible starting value before any style
            ' is loaded.
            CboGradient.SelectedIndex = 0

            ' The hatch list is decoded by its item text in OnComboHatch, not by position, so its
            ' order can change without touching that handler as long as the texts stay the enum
            ' names.
            CboHatch.Items.Clear()
            CboHatch.Items.Add(HatchStyleEnum.None.ToString)
            CboHatch.Items.Add(HatchStyleEnum.BackwardDiagonal.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Cross.ToString)
            CboHatch.Items.Add(HatchStyleEnum.DarkDownwardDiagonal.ToString)
            CboHatch.Items.Add(HatchStyleEnum.DarkHorizontal.ToString)
            CboHatch.Items.Add(HatchStyleEnum.DarkUpwardDiagonal.ToString)
            CboHatch.Items.Add(HatchStyleEnum.DarkVertical.ToString)
            CboHatch.Items.Add(HatchStyleEnum.DashedDownwardDiagonal.ToString)
            CboHatch.Items.Add(HatchStyleEnum.DashedHorizontal.ToString)
            CboHatch.Items.Add(HatchStyleEnum.DashedUpwardDiagonal.ToString)
            CboHatch.Items.Add(HatchStyleEnum.DashedVertical.ToString)
            CboHatch.Items.Add(HatchStyleEnum.DiagonalBrick.ToString)
            CboHatch.Items.Add(HatchStyleEnum.DiagonalCross.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Divot.ToString)
            CboHatch.Items.Add(HatchStyleEnum.DottedDiamond.ToString)
            CboHatch.Items.Add(HatchStyleEnum.DottedGrid.ToString)
            CboHatch.Items.Add(HatchStyleEnum.ForwardDiagonal.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Horizontal.ToString)
            CboHatch.Items.Add(HatchStyleEnum.HorizontalBrick.ToString)
            CboHatch.Items.Add(HatchStyleEnum.LargeCheckerBoard.ToString)
            CboHatch.Items.Add(HatchStyleEnum.LargeConfetti.ToString)
            CboHatch.Items.Add(HatchStyleEnum.LightDownwardDiagonal.ToString)
            CboHatch.Items.Add(HatchStyleEnum.LightHorizontal.ToString)
            CboHatch.Items.Add(HatchStyleEnum.LightUpwardDiagonal.ToString)
            CboHatch.Items.Add(HatchStyleEnum.LightVertical.ToString)
            CboHatch.Items.Add(HatchStyleEnum.NarrowHorizontal.ToString)
            CboHatch.Items.Add(HatchStyleEnum.NarrowVertical.ToString)
            CboHatch.Items.Add(HatchStyleEnum.OutlinedDiamond.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Percent05.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Percent10.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Percent20.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Percent25.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Percent30.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Percent40.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Percent50.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Percent60.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Percent70.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Percent75.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Percent80.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Percent90.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Plaid.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Shingle.ToString)
            CboHatch.Items.Add(HatchStyleEnum.SmallCheckerBoard.ToString)
            CboHatch.Items.Add(HatchStyleEnum.SmallConfetti.ToString)
            CboHatch.Items.Add(HatchStyleEnum.SmallGrid.ToString)
            CboHatch.Items.Add(HatchStyleEnum.SolidDiamond.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Sphere.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Trellis.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Vertical.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Wave.ToString)
            CboHatch.Items.Add(HatchStyleEnum.Weave.ToString)
            CboHatch.Items.Add(HatchStyleEnum.WideDownwardDiagonal.ToString)
            CboHatch.Items.Add(HatchStyleEnum.WideUpwardDiagonal.ToString)
            CboHatch.Items.Add(HatchStyleEnum.ZigZag.ToString)

            CboHatch.SelectedIndex = 0

            ' Five horizontal entries (indices 0 to 4) and, below, three vertical and four
            ' rotation entries, each decoded by position in its own handler's Select Case.
            CboHorizontal.Items.Clear()
            CboHorizontal.Items.Add(AlignHorzEnum.Center.ToString)
            CboHorizontal.Items.Add(AlignHorzEnum.Near.ToString)
            CboHorizontal.Items.Add(AlignHorzEnum.Far.ToString)
            CboHorizontal.Items.Add(AlignHorzEnum.TopLeft.ToString)
            CboHorizontal.Items.Add(AlignHorzEnum.BottomRight.ToString)

            CboHorizontal.SelectedIndex = 0

            CboVertical.Items.Clear()
            CboVertical.Items.Add(AlignVertEnum.Center.ToString)
            CboVertical.Items.Add(AlignVertEnum.Near.ToString)
            CboVertical.Items.Add(AlignVertEnum.Far.ToString)
            CboVertical.SelectedIndex = 0

            CboRotation.Items.Clear()
            CboRotation.Items.Add(RotationEnum.Rotation0.ToString)
            CboRotation.Items.Add(RotationEnum.Rotation90.ToString)
            CboRotation.Items.Add(RotationEnum.Rotation180.ToString)
            CboRotation.Items.Add(RotationEnum.Rotation270.ToString)
            CboRotation.SelectedIndex = 0

            CboBorderStyle.Items.Clear()

            ' Twelve border entries, indices 0 to 11, matched one for one by the cases in
            ' OnComboBorderStyle.
            CboBorderStyle.Items.Add(BorderStyleEnum.BottomLine.ToString)
            CboBorderStyle.Items.Add(BorderStyleEnum.BottomTopLine.ToString)
            CboBorderStyle.Items.Add(BorderStyleEnum.DoubleLine.ToString)
            CboBorderStyle.Items.Add(BorderStyleEnum.InsetDotted.ToString)
            CboBorderStyle.Items.Add(BorderStyleEnum.InsetDoubleLine.ToString)
            CboBorderStyle.Items.Add(BorderStyleEnum.InsetLine.ToString)
            CboBorderStyle.Items.Add(BorderStyleEnum.InsetTopLine.ToString)
            CboBorderStyle.Items.Add(BorderStyleEnum.NoBorder.ToString)
            CboBorderStyle.Items.Add(BorderStyleEnum.OutsetDotted.ToString)
            CboBorderStyle.Items.Add(BorderStyleEnum.OutsetTopLine.ToString)
            CboBorderStyle.Items.Add(BorderStyleEnum.RectangleLine.ToString)
            CboBorderStyle.Items.Add(BorderStyleEnum.SolidLine.ToString)

            CboBorderStyle.SelectedIndex = 0 '''inizializza aggiungendo il primo della combosource


            ' Only reached when every line above ran without an exception; from here on, user
            ' selections reach the handlers.
            mvarFirstPass = False
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Call this after construction and before the user edits anything: it stores both references,
    ''' then copies the Style's colours, font, gradient, alignments, rotation, border style and
    ''' hatch into the controls. Any exception is discarded, so the remaining assignments are
    ''' skipped and those controls keep their earlier values.
    ''' </summary>
    Public Sub InitialiseControlState(ByRef MyStyle As Style, ByRef MyCPGraph2DStyle As CPGraph2DStyle)
        Try
            mvarStyle = MyStyle
            mvarCPGraph2DStyle = MyCPGraph2DStyle
            ' With no Style, the CPGraph2DStyle reference is still kept but nothing is loaded, and
            ' the handlers stay inert; the flag is still False here, so the early exit leaves it
            ' unchanged.
            If mvarStyle Is Nothing Then Exit Sub

            ' Raised so the combo assignments below do not trigger the handlers, which would
            ' otherwise write the same values straight back into the Style and CPGraph2DStyle.
            mvarFirstPass = True

            ' The colour text boxes act as swatches, showing each colour as their own BackColor,
            ' which the colour buttons later read back as the dialog's starting colour.
            TBBackColor1.BackColor = mvarStyle.BackColor
            TBBackColor2.BackColor = mvarStyle.BackColor2
            TBFont.Font = mvarStyle.Font
            TBForecolor.BackColor = mvarStyle.ForeColor
            TBBorderColor.BackColor = mvarStyle.Border.Color
            ' These assignments use each enum's numeric value as the combo position. For example,
            ' a Rotation that converts to 2 shows the third rotation entry. The constructor's
            ' lists and the handlers' Select Case tables must therefore keep the same order, and a
            ' value beyond a list's last index makes SelectedIndex throw, which ends the loading
            ' here.
            CboGradient.SelectedIndex = mvarStyle.GradientStyle
            CboHorizontal.SelectedIndex = mvarStyle.HorizontalAlignment
            CboVertical.SelectedIndex = mvarStyle.VerticalAlignment
            CboRotation.SelectedIndex = mvarStyle.Rotation
            CboBorderStyle.SelectedIndex = mvarStyle.Border.BorderStyle
            ' Hatch is chosen by its name rather than by number, matching how OnComboHatch reads
            ' the list.
            CboHatch.SelectedItem = mvarStyle.HatchStyle.ToString

            mvarFirstPass = False
        Catch ex As Exception
        End Try

        ' Clears the flag even when an assignment above threw and jumped past the line inside the
        ' Try, so the control never stays stuck ignoring user input after loading.
        mvarFirstPass = False
    End Sub

    ''' <summary>
    ''' The handlers go through this property rather than the field, and each tests it for Nothing
    ''' before copying a value across.
    ''' </summary>
    Public ReadOnly Property CPGraph2DStyle As CPGraph2DStyle
        Get
            Return mvarCPGraph2DStyle
        End Get
    End Property

    ''' <summary>
    ''' Opens the colour dialog on the first background colour. Only an OK result updates the
    ''' swatch, the Style's BackColor and CPGraph2DStyle.BackColor1; cancelling changes nothing.
    ''' </summary>
    Private Sub ButtonLegendBackcolor1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLegendBackcolor1.Click
        If mvarStyle Is Nothing Then Exit Sub

        DialogSelectColor.ShowHelp = True
        ' Starting the dialog from the swatch shows the colour currently in use, not the last
        ' colour picked in the shared dialog.
        DialogSelectColor.Color = TBBackColor1.BackColor

        If DialogSelectColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TBBackColor1.BackColor = DialogSelectColor.Color
            mvarStyle.BackColor = DialogSelectColor.Color
            ' The Style is always updated first; the mirror copy happens only when a
            ' CPGraph2DStyle was passed in.
            If Not CPGraph2DStyle Is Nothing Then
                CPGraph2DStyle.BackColor1 = DialogSelectColor.Color
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow as the first background button, but for the Style's BackColor2 and
    ''' CPGraph2DStyle.BackColor2, using the second swatch as the starting colour.
    ''' </summary>
    Private Sub ButtonLegendBackColor2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLegendBackColor2.Click
        If mvarStyle Is Nothing Then Exit Sub

        DialogSelectColor.ShowHelp = True
        DialogSelectColor.Color = TBBackColor2.BackColor

        If DialogSelectColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TBBackColor2.BackColor = DialogSelectColor.Color
            mvarStyle.BackColor2 = DialogSelectColor.Color
            If Not CPGraph2DStyle Is Nothing Then
                CPGraph2DStyle.BackColor2 = DialogSelectColor.Color
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the font dialog on the font shown in TBFont and, unless the dialog is cancelled,
    ''' applies the chosen font to the text box, the Style and CPGraph2DStyle.
    ''' </summary>
    Private Sub ButtonLegendFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLegendFont.Click
        If mvarStyle Is Nothing Then Exit Sub

        DialogSelectFont.Font = TBFont.Font

        Dim result As System.Windows.Forms.DialogResult
        result = DialogSelectFont.ShowDialog()
        ' This tests for anything other than Cancel rather than for OK, so any other dialog result
        ' also applies the font.
        If Not result = System.Windows.Forms.DialogResult.Cancel Then
            ' The box shows the family name as its text, drawn in the chosen font itself.
            TBFont.Text = DialogSelectFont.Font.FontFamily.Name
            TBFont.Font = DialogSelectFont.Font
            mvarStyle.Font = DialogSelectFont.Font
            If Not CPGraph2DStyle Is Nothing Then
                CPGraph2DStyle.Font = DialogSelectFont.Font
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the background buttons, for the text colour: swatch, Style.ForeColor, then
    ''' CPGraph2DStyle.ForeColor.
    ''' </summary>
    Private Sub ButtonLegendForeColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLegendForeColor.Click
        If mvarStyle Is Nothing Then Exit Sub
        DialogSelectColor.ShowHelp = True
        DialogSelectColor.Color = TBForecolor.BackColor

        If DialogSelectColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TBForecolor.BackColor = DialogSelectColor.Color
            mvarStyle.ForeColor = DialogSelectColor.Color
            If Not CPGraph2DStyle Is Nothing Then
                CPGraph2DStyle.ForeColor = DialogSelectColor.Color
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow for the border colour, which lives on the Style's Border object rather than on the
    ''' Style itself.
    ''' </summary>
    Private Sub ButtonBorderColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBorderColor.Click
        If mvarStyle Is Nothing Then Exit Sub
        DialogSelectColor.ShowHelp = True
        DialogSelectColor.Color = TBBorderColor.BackColor

        If DialogSelectColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TBBorderColor.BackColor = DialogSelectColor.Color
            mvarStyle.Border.Color = DialogSelectColor.Color
            If Not CPGraph2DStyle Is Nothing Then
                CPGraph2DStyle.BorderColor = DialogSelectColor.Color
            End If
        End If

    End Sub


    ''' <summary>
    ''' Maps the selected position back to a gradient member and writes it to the Style; for
    ''' example, choosing index 4 ("Radial") sets GradientStyleEnum.Radial, which is then copied to
    ''' CPGraph2DStyle.Gradient.
    ''' </summary>
    Private Sub OnComboGradient(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CboGradient.SelectedIndexChanged
        If mvarFirstPass Then Exit Sub

        If mvarStyle Is Nothing Then Exit Sub

        ' SelectedIndex is -1 when nothing is selected, and that case writes nothing.
        If CboGradient.SelectedIndex >= 0 Then
            Select Case CboGradient.SelectedIndex
                Case 0 : mvarStyle.GradientStyle = GradientStyleEnum.None
                Case 1 : mvarStyle.GradientStyle = GradientStyleEnum.Linear
                Case 2 : mvarStyle.GradientStyle = GradientStyleEnum.Sigma
                Case 3 : mvarStyle.GradientStyle = GradientStyleEnum.Reflex
                Case 4 : mvarStyle.GradientStyle = GradientStyleEnum.Radial
                Case 5 : mvarStyle.GradientStyle = GradientStyleEnum.Rectangular
                Case 6 : mvarStyle.GradientStyle = GradientStyleEnum.FirstHorizontal
                Case 7 : mvarStyle.GradientStyle = GradientStyleEnum.FirstDiagonal
                ' Matches the entry built from the bare value 8 in the constructor.
                Case 8 : mvarStyle.GradientStyle = CType(8, GradientStyleEnum)
                Case 9 : mvarStyle.GradientStyle = GradientStyleEnum.SecondDiagonal
                Case 10 : mvarStyle.GradientStyle = GradientStyleEnum.SecondHorizontal
            End Select

            ' The value copied across is read back from the Style, so CPGraph2DStyle receives
            ' exactly what the Style now holds.
            If Not CPGraph2DStyle Is Nothing Then
                CPGraph2DStyle.Gradient = mvarStyle.GradientStyle
            End If
        End If
    End Sub


    ''' <summary>
    ''' Decodes the hatch by comparing the selected item text with each member name. For example,
    ''' choosing "Percent25" sets HatchStyleEnum.Percent25, which is then copied to
    ''' CPGraph2DStyle.Hatch.
    ''' </summary>
    Private Sub OnComboHatch(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CboHatch.SelectedIndexChanged
        If mvarFirstPass Then Exit Sub

        If mvarStyle Is Nothing Then Exit Sub

        If CboHatch.SelectedIndex >= 0 Then
            ' The items were added as enum ToString texts, so each one equals one of the names
            ' compared below.
            Dim hatchName As String = CboHatch.Items(CboHatch.SelectedIndex)

            ' A text that matches no branch leaves the Style's hatch unchanged, but the current
            ' value is still copied to CPGraph2DStyle below.
            If hatchName = "None" Then
                mvarStyle.HatchStyle = HatchStyleEnum.None
            ElseIf hatchName = "BackwardDiagonal" Then
                mvarStyle.HatchStyle = HatchStyleEnum.BackwardDiagonal
            ElseIf hatchName = "Cross" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Cross
            ElseIf hatchName = "DarkDownwardDiagonal" Then
                mvarStyle.HatchStyle = HatchStyleEnum.DarkDownwardDiagonal
            ElseIf hatchName = "DarkHorizontal" Then
                mvarStyle.HatchStyle = HatchStyleEnum.DarkHorizontal
            ElseIf hatchName = "DarkUpwardDiagonal" Then
                mvarStyle.HatchStyle = HatchStyleEnum.DarkUpwardDiagonal
            ElseIf hatchName = "DarkVertical" Then
                mvarStyle.HatchStyle = HatchStyleEnum.DarkVertical
            ElseIf hatchName = "DashedDownwardDiagonal" Then
                mvarStyle.HatchStyle = HatchStyleEnum.DashedDownwardDiagonal
            ElseIf hatchName = "DashedHorizontal" Then
                mvarStyle.HatchStyle = HatchStyleEnum.DashedHorizontal
            ElseIf hatchName = "DashedUpwardDiagonal" Then
                mvarStyle.HatchStyle = HatchStyleEnum.DashedUpwardDiagonal
            ElseIf hatchName = "DashedVertical" Then
                mvarStyle.HatchStyle = HatchStyleEnum.DashedVertical
            ElseIf hatchName = "DiagonalBrick" Then
                mvarStyle.HatchStyle = HatchStyleEnum.DiagonalBrick
            ElseIf hatchName = "DiagonalCross" Then
                mvarStyle.HatchStyle = HatchStyleEnum.DiagonalCross
            ElseIf hatchName = "Divot" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Divot
            ElseIf hatchName = "DottedDiamond" Then
                mvarStyle.HatchStyle = HatchStyleEnum.DottedDiamond
            ElseIf hatchName = "DottedGrid" Then
                mvarStyle.HatchStyle = HatchStyleEnum.DottedGrid
            ElseIf hatchName = "ForwardDiagonal" Then
                mvarStyle.HatchStyle = HatchStyleEnum.ForwardDiagonal
            ElseIf hatchName = "Horizontal" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Horizontal
            ElseIf hatchName = "HorizontalBrick" Then
                mvarStyle.HatchStyle = HatchStyleEnum.HorizontalBrick
            ElseIf hatchName = "LargeCheckerBoard" Then
                mvarStyle.HatchStyle = HatchStyleEnum.LargeCheckerBoard
            ElseIf hatchName = "LargeConfetti" Then
                mvarStyle.HatchStyle = HatchStyleEnum.LargeConfetti
            ElseIf hatchName = "LightDownwardDiagonal" Then
                mvarStyle.HatchStyle = HatchStyleEnum.LightDownwardDiagonal
            ElseIf hatchName = "LightHorizontal" Then
                mvarStyle.HatchStyle = HatchStyleEnum.LightHorizontal
            ElseIf hatchName = "LightUpwardDiagonal" Then
                mvarStyle.HatchStyle = HatchStyleEnum.LightUpwardDiagonal
            ElseIf hatchName = "LightVertical" Then
                mvarStyle.HatchStyle = HatchStyleEnum.LightVertical
            ElseIf hatchName = "NarrowHorizontal" Then
                mvarStyle.HatchStyle = HatchStyleEnum.NarrowHorizontal
            ElseIf hatchName = "NarrowVertical" Then
                mvarStyle.HatchStyle = HatchStyleEnum.NarrowVertical
            ElseIf hatchName = "OutlinedDiamond" Then
                mvarStyle.HatchStyle = HatchStyleEnum.OutlinedDiamond
            ElseIf hatchName = "Percent05" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Percent05
            ElseIf hatchName = "Percent10" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Percent10
            ElseIf hatchName = "Percent20" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Percent20
            ElseIf hatchName = "Percent25" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Percent25
            ElseIf hatchName = "Percent30" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Percent30
            ElseIf hatchName = "Percent40" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Percent40
            ElseIf hatchName = "Percent50" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Percent50
            ElseIf hatchName = "Percent60" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Percent60
            ElseIf hatchName = "Percent70" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Percent70
            ElseIf hatchName = "Percent75" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Percent75
            ElseIf hatchName = "Percent80" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Percent80
            ElseIf hatchName = "Percent90" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Percent90
            ElseIf hatchName = "Plaid" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Plaid
            ElseIf hatchName = "Shingle" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Shingle
            ElseIf hatchName = "SmallCheckerBoard" Then
                mvarStyle.HatchStyle = HatchStyleEnum.SmallCheckerBoard
            ElseIf hatchName = "SmallConfetti" Then
                mvarStyle.HatchStyle = HatchStyleEnum.SmallConfetti
            ElseIf hatchName = "SmallGrid" Then
                mvarStyle.HatchStyle = HatchStyleEnum.SmallGrid
            ElseIf hatchName = "SolidDiamond" Then
                mvarStyle.HatchStyle = HatchStyleEnum.SolidDiamond
            ElseIf hatchName = "Sphere" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Sphere
            ElseIf hatchName = "Trellis" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Trellis
            ElseIf hatchName = "Vertical" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Vertical
            ElseIf hatchName = "Wave" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Wave
            ElseIf hatchName = "Weave" Then
                mvarStyle.HatchStyle = HatchStyleEnum.Weave
            ElseIf hatchName = "WideDownwardDiagonal" Then
                mvarStyle.HatchStyle = HatchStyleEnum.WideDownwardDiagonal
            ElseIf hatchName = "WideUpwardDiagonal" Then
                mvarStyle.HatchStyle = HatchStyleEnum.WideUpwardDiagonal
            ElseIf hatchName = "ZigZag" Then
                mvarStyle.HatchStyle = HatchStyleEnum.ZigZag
            End If

            If Not CPGraph2DStyle Is Nothing Then
                CPGraph2DStyle.Hatch = mvarStyle.HatchStyle
            End If
        End If

    End Sub


    ''' <summary>
    ''' Positions 0 to 4 follow the constructor's order: Center, Near, Far, TopLeft, BottomRight.
    ''' The chosen member goes to the Style and then to CPGraph2DStyle.Horizontal.
    ''' </summary>
    Private Sub OnComboHorizontal(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CboHorizontal.SelectedIndexChanged
        If mvarFirstPass Then Exit Sub

        If mvarStyle Is Nothing Then Exit Sub

        If CboHorizontal.SelectedIndex >= 0 Then
            Select Case CboHorizontal.SelectedIndex
                Case 0 : mvarStyle.HorizontalAlignment = AlignHorzEnum.Center
                Case 1 : mvarStyle.HorizontalAlignment = AlignHorzEnum.Near
                Case 2 : mvarStyle.HorizontalAlignment = AlignHorzEnum.Far
                Case 3 : mvarStyle.HorizontalAlignment = AlignHorzEnum.TopLeft
                Case 4 : mvarStyle.HorizontalAlignment = AlignHorzEnum.BottomRight
            End Select

            If Not CPGraph2DStyle Is Nothing Then
                CPGraph2DStyle.Horizontal = mvarStyle.HorizontalAlignment
            End If
        End If
    End Sub

    ''' <summary>
    ''' Positions 0 to 2 map to Center, Near and Far, and the result is copied to
    ''' CPGraph2DStyle.Vertical.
    ''' </summary>
    Private Sub OnComboVertical(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CboVertical.SelectedIndexChanged
        If mvarFirstPass Then Exit Sub

        If mvarStyle Is Nothing Then Exit Sub

        If CboVertical.SelectedIndex >= 0 Then
            Select Case CboVertical.SelectedIndex
                Case 0 : mvarStyle.VerticalAlignment = AlignVertEnum.Center
                Case 1 : mvarStyle.VerticalAlignment = AlignVertEnum.Near
                Case 2 : mvarStyle.VerticalAlignment = AlignVertEnum.Far
            End Select

            If Not CPGraph2DStyle Is Nothing Then
                CPGraph2DStyle.Vertical = mvarStyle.VerticalAlignment
            End If
        End If
    End Sub


    ''' <summary>
    ''' Positions 0 to 3 map to the 0, 90, 180 and 270 rotations, and the result is copied to
    ''' CPGraph2DStyle.Rotation.
    ''' </summary>
    Private Sub OnComboRotation(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CboRotation.SelectedIndexChanged
        If mvarFirstPass Then Exit Sub

        If mvarStyle Is Nothing Then Exit Sub

        If CboRotation.SelectedIndex >= 0 Then
            Select Case CboRotation.SelectedIndex
                Case 0 : mvarStyle.Rotation = RotationEnum.Rotation0
                Case 1 : mvarStyle.Rotation = RotationEnum.Rotation90
                Case 2 : mvarStyle.Rotation = RotationEnum.Rotation180
                Case 3 : mvarStyle.Rotation = RotationEnum.Rotation270
            End Select

            If Not CPGraph2DStyle Is Nothing Then
                CPGraph2DStyle.Rotation = mvarStyle.Rotation
            End If
        End If
    End Sub


    ''' <summary>
    ''' Positions 0 to 11 follow the constructor's border list. For example, index 7 selects
    ''' NoBorder on the Style's Border, and that value is copied to CPGraph2DStyle.BorderStyle.
    ''' </summary>
    Private Sub OnComboBorderStyle(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CboBorderStyle.SelectedIndexChanged
        If mvarFirstPass Then Exit Sub

        If mvarStyle Is Nothing Then Exit Sub

        If CboBorderStyle.SelectedIndex >= 0 Then
            Select Case CboBorderStyle.SelectedIndex
                Case 0 : mvarStyle.Border.BorderStyle = BorderStyleEnum.BottomLine
                Case 1 : mvarStyle.Border.BorderStyle = BorderStyleEnum.BottomTopLine
                Case 2 : mvarStyle.Border.BorderStyle = BorderStyleEnum.DoubleLine
                Case 3 : mvarStyle.Border.BorderStyle = BorderStyleEnum.InsetDotted
                Case 4 : mvarStyle.Border.BorderStyle = BorderStyleEnum.InsetDoubleLine
                Case 5 : mvarStyle.Border.BorderStyle = BorderStyleEnum.InsetLine
                Case 6 : mvarStyle.Border.BorderStyle = BorderStyleEnum.InsetTopLine
                Case 7 : mvarStyle.Border.BorderStyle = BorderStyleEnum.NoBorder
                Case 8 : mvarStyle.Border.BorderStyle = BorderStyleEnum.OutsetDotted
                Case 9 : mvarStyle.Border.BorderStyle = BorderStyleEnum.OutsetTopLine
                Case 10 : mvarStyle.Border.BorderStyle = BorderStyleEnum.RectangleLine
                Case 11 : mvarStyle.Border.BorderStyle = BorderStyleEnum.SolidLine
            End Select

            If Not CPGraph2DStyle Is Nothing Then
                CPGraph2DStyle.BorderStyle = mvarStyle.Border.BorderStyle
            End If
        End If
    End Sub


    ''' <summary>
    ''' Writes the spinner's value as the Style border thickness on every change, then copies the
    ''' thickness read back from the Style to CPGraph2DStyle.BorderWidth.
    ''' </summary>
    Private Sub NUDBorderWidth_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUDBorderWidth.ValueChanged
        If mvarFirstPass Then Exit Sub

        If mvarStyle Is Nothing Then Exit Sub

        ' The flag and Nothing checks above mean changes made before a style is loaded are not
        ' stored anywhere.
        mvarStyle.Border.Thickness = NUDBorderWidth.Value

        If Not CPGraph2DStyle Is Nothing Then
            CPGraph2DStyle.BorderWidth = mvarStyle.Border.Thickness
        End If
    End Sub

    ''' <summary>
    ''' Sets the caption of each label and button from the localisation resources. Any exception is
    ''' discarded, and the captions after the failing line keep their previous text.
    ''' </summary>
    Friend Sub ResetLocalization()
        Try

            Me.Label7.Text = My.Resources.CubePlayerLocalization.Z00037_BORDERWIDTH
            Me.Label6.Text = My.Resources.CubePlayerLocalization.Z00037_BORDERSTYLE
            ' Rotation, Hatch and Gradient use fixed English text rather than a resource entry, so
            ' they do not change with the language.
            Me.Label5.Text = "Rotation"
            Me.Label4.Text = My.Resources.CubePlayerLocalization.ELEMENT_VERTICAL
            Me.Label3.Text = My.Resources.CubePlayerLocalization.ELEMENT_HORIZONTAL

            Me.ButtonBorderColor.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            Me.Label2.Text = My.Resources.CubePlayerLocalization.Z00037_BORDERCOLOR
            Me.Label1.Text = "Hatch"

            Me.ButtonLegendForeColor.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            Me.LabelForeColor.Text = My.Resources.CubePlayerLocalization.Z00037_FORECOLOR

            Me.ButtonLegendFont.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            Me.LabelFont.Text = My.Resources.CubePlayerLocalization.Z00037_FONT

            Me.Label29.Text = "Gradient"

            Me.ButtonLegendBackColor2.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            Me.ButtonLegendBackcolor1.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            ' Both background labels share one resource text and are told apart only by the
            ' appended " 1" or " 2".
            Me.Label30.Text = My.Resources.CubePlayerLocalization.Z00037_BACKCOLOR + " 2"
            Me.Label31.Text = My.Resources.CubePlayerLocalization.Z00037_BACKCOLOR + " 1"

        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
