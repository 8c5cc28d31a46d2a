' Sets up a docked chart-style panel by filling its option combo boxes with the names of C1Chart
' enumeration members and picking a starting entry in each. The form's colours are set first, then
' each list is cleared, filled in a fixed order and given a default SelectedIndex, and finally the
' chart tab is brought forward. The mvarFirstPass field is True while these selections are made,
' so the SelectedIndexChanged events they raise can be told apart from later user choices. Each
' entry is the member's ToString text, so a selection carries the enum member name, not its
' numeric value.
Imports C1.Win.C1Chart

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DockContentGraph2DStyle
    Inherits GarroTix.DockingManager.DockContent

    ''' <summary>
    ''' The two Try blocks are separate, so a failure while filling the lists does not stop the
    ''' chart tab from being selected afterwards.
    ''' </summary>
    Public Sub New()

        ' Must run first: the designer-generated InitializeComponent creates every combo box and
        ' tab used below, and until it runs those fields are Nothing.
        Me.InitializeComponent()
        Me.BackColor = Color.FromArgb(191, 219, 255)
        ' Called after BackColor is set, with three integer components and the colour
        ' Color.FromArgb(254, 209, 94).
        SetBase(215, 227, 242, Color.FromArgb(254, 209, 94))

        Try

            ' Held True through the whole population. Setting SelectedIndex on a WinForms ComboBox
            ' raises SelectedIndexChanged, so the flag marks those events as coming from set-up.
            mvarFirstPass = True

            ' Clearing before each Add sequence keeps the list limited to the entries added here,
            ' so index positions match the Add order below even if the designer had put items in.
            Me.cbo3DShading.Items.Clear()
            Me.cbo3DShading.Items.Add(ShadingEnum.NoShading.ToString)
            Me.cbo3DShading.Items.Add(ShadingEnum.NormalLighting.ToString)
            Me.cbo3DShading.Items.Add(ShadingEnum.Glossy.ToString)
            ' Indexes count the order of the Add calls, not enum values: 2 picks the third item
            ' added, "Glossy".
            Me.cbo3DShading.SelectedIndex = 2

            Me.CboVELightGradient.Items.Clear()
            Me.CboVELightGradient.Items.Add(LightGradientEnum.NoGradient.ToString)
            Me.CboVELightGradient.Items.Add(LightGradientEnum.CornerGradient.ToString)
            Me.CboVELightGradient.Items.Add(LightGradientEnum.Gradient.ToString)
            ' Both light lists start on their first entry, "NoGradient" and "Planar".
            Me.CboVELightGradient.SelectedIndex = 0

            Me.CboVELightShape.Items.Clear()
            Me.CboVELightShape.Items.Add(LightShapeEnum.Planar.ToString)
            Me.CboVELightShape.Items.Add(LightShapeEnum.Spherical.ToString)
            Me.CboVELightShape.Items.Add(LightShapeEnum.Parallel.ToString)
            Me.CboVELightShape.SelectedIndex = 0

            Me.CboBarAppearance.Items.Clear()
            Me.CboBarAppearance.Items.Add(BarAppearanceEnum.Default.ToString)
            Me.CboBarAppearance.Items.Add(BarAppearanceEnum.Glass.ToString)
            Me.CboBarAppearance.Items.Add(BarAppearanceEnum.SemiCylindrical.ToString)
            Me.CboBarAppearance.Items.Add(BarAppearanceEnum.Cylindrical.ToString)
            Me.CboBarAppearance.SelectedIndex = 0

            Me.CboLegendCompass.Items.Clear()
            Me.CboLegendCompass.Items.Add(CompassEnum.North.ToString)
            Me.CboLegendCompass.Items.Add(CompassEnum.South.ToString)
            Me.CboLegendCompass.Items.Add(CompassEnum.East.ToString)
            Me.CboLegendCompass.Items.Add(CompassEnum.West.ToString)
            ' Index 2 selects "East" in this four-item North, South, East, West list, while the
            ' header and footer lists below start at 0, "North".
            Me.CboLegendCompass.SelectedIndex = 2

            Me.CboHeaderCompass.Items.Clear()
            Me.CboHeaderCompass.Items.Add(CompassEnum.North.ToString)
            Me.CboHeaderCompass.Items.Add(CompassEnum.South.ToString)
            Me.CboHeaderCompass.Items.Add(CompassEnum.East.ToString)
            Me.CboHeaderCompass.Items.Add(CompassEnum.West.ToString)
            Me.CboHeaderCompass.SelectedIndex = 0

            Me.CboFooterCompass.Items.Clear()
            Me.CboFooterCompass.Items.Add(CompassEnum.North.ToString)
            Me.CboFooterCompass.Items.Add(CompassEnum.South.ToString)
            Me.CboFooterCompass.Items.Add(CompassEnum.East.ToString)
            Me.CboFooterCompass.Items.Add(CompassEnum.West.ToString)
            Me.CboFooterCompass.SelectedIndex = 0

            ' The X-axis list offers only North and South, so index 1 here means "South".
            Me.CboAxisXCompass.Items.Clear()
            Me.CboAxisXCompass.Items.Add(CompassEnum.North.ToString)
            Me.CboAxisXCompass.Items.Add(CompassEnum.South.ToString)
            Me.CboAxisXCompass.SelectedIndex = 1

            ' The Y-axis list offers only East and West, so the same index 1 gives "West", not
            ' "South" as in the X list.
            Me.CboAxisYCompass.Items.Clear()
            Me.CboAxisYCompass.Items.Add(CompassEnum.East.ToString)
            Me.CboAxisYCompass.Items.Add(CompassEnum.West.ToString)
            Me.CboAxisYCompass.SelectedIndex = 1

            Me.CboLegendOrientation.Items.Clear()
            Me.CboLegendOrientation.Items.Add(LegendOrientationEnum.Left.ToString)
            Me.CboLegendOrientation.Items.Add(LegendOrientationEnum.Right.ToString)
            Me.CboLegendOrientation.Items.Add(LegendOrientationEnum.Top.ToString)
            Me.CboLegendOrientation.Items.Add(LegendOrientationEnum.Bottom.ToString)
            Me.CboLegendOrientation.Items.Add(LegendOrientationEnum.None.ToString)
            ' Index 0 gives "Left". "None" is one of the entries, so the legend orientation list
            ' can also express no placement.
            Me.CboLegendOrientation.SelectedIndex = 0

            ' Eleven entries are added in a custom order (East, North, Center, the four diagonals,
            ' South, West, Auto, Custom). A position in this list therefore does not match a
            ' position in the other compass lists; "East" is at 0 here but at 2 in the legend
            ' list.
            Me.CboDataLabelCompass.Items.Clear()
            Me.CboDataLabelCompass.Items.Add(LabelCompassEnum.East.ToString)
            Me.CboDataLabelCompass.Items.Add(LabelCompassEnum.North.ToString)
            Me.CboDataLabelCompass.Items.Add(LabelCompassEnum.Center.ToString)

            Me.CboDataLabelCompass.Items.Add(LabelCompassEnum.NorthEast.ToString)
            Me.CboDataLabelCompass.Items.Add(LabelCompassEnum.NorthWest.ToString)
            Me.CboDataLabelCompass.Items.Add(LabelCompassEnum.SouthEast.ToString)
            Me.CboDataLabelCompass.Items.Add(LabelCompassEnum.SouthWest.ToString)

            Me.CboDataLabelCompass.Items.Add(LabelCompassEnum.South.ToString)
            Me.CboDataLabelCompass.Items.Add(LabelCompassEnum.West.ToString)

            Me.CboDataLabelCompass.Items.Add(LabelCompassEnum.Auto.ToString)
            Me.CboDataLabelCompass.Items.Add(LabelCompassEnum.Custom.ToString)

            ' Index 0 is "East", the first entry added above.
            Me.CboDataLabelCompass.SelectedIndex = 0

            '******************** GRADIENTS *************************
            Me.CboGradient.Items.Clear()
            ' Eleven gradient styles are added; the selection after the last one, index 0, is
            ' "LeftRight".
            Me.CboGradient.Items.Add(GradientStyleEnum.LeftRight.ToString)
            Me.CboGradient.Items.Add(GradientStyleEnum.RightLeft.ToString)
            Me.CboGradient.Items.Add(GradientStyleEnum.TopBottom.ToString)
            Me.CboGradient.Items.Add(GradientStyleEnum.BottomTop.ToString)
            Me.CboGradient.Items.Add(GradientStyleEnum.Rectangle.ToString)
            Me.CboGradient.Items.Add(GradientStyleEnum.Radial.ToString)
            Me.CboGradient.Items.Add(GradientStyleEnum.Vertical.ToString)
            Me.CboGradient.Items.Add(GradientStyleEnum.Center.ToString)
            Me.CboGradient.Items.Add(GradientStyleEnum.Horizontal.ToString)
            Me.CboGradient.Items.Add(GradientStyleEnum.Dark.ToString)
            Me.CboGradient.Items.Add(GradientStyleEnum.Light.ToString)
            Me.CboGradient.SelectedIndex = 0
            '********************************** END GRADIENTS ********************************

            '********************************* HACH *****************************
            Me.CboHatch.Items.Clear()
            ' Fifty-four hatch styles are added, with "None" first and the rest in alphabetical
            ' order.
            Me.CboHatch.Items.Add(HatchStyleEnum.None.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.BackwardDiagonal.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Cross.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.DarkDownwardDiagonal.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.DarkHorizontal.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.DarkUpwardDiagonal.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.DarkVertical.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.DashedDownwardDiagonal.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.DashedHorizontal.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.DashedUpwardDiagonal.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.DashedVertical.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.DiagonalBrick.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.DiagonalCross.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Divot.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.DottedDiamond.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.DottedGrid.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.ForwardDiagonal.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Horizontal.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.HorizontalBrick.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.LargeCheckerBoard.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.LargeConfetti.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.LightDownwardDiagonal.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.LightHorizontal.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.LightUpwardDiagonal.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.LightVertical.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.NarrowHorizontal.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.NarrowVertical.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.OutlinedDiamond.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Percent05.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Percent10.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Percent20.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Percent25.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Percent30.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Percent40.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Percent50.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Percent60.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Percent70.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Percent75.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Percent80.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Percent90.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Plaid.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Shingle.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.SmallCheckerBoard.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.SmallConfetti.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.SmallGrid.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.SolidDiamond.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Sphere.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Trellis.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Vertical.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Wave.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.Weave.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.WideDownwardDiagonal.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.WideUpwardDiagonal.ToString)
            Me.CboHatch.Items.Add(HatchStyleEnum.ZigZag.ToString)
            ' Index 0 selects "None", the first hatch entry.
            Me.CboHatch.SelectedIndex = 0
            '******************************* END HACH ****************************

            mvarFirstPass = False

        Catch ex As Exception
        End Try

        ' The flag is raised again so that events from the tab change are also marked as set-up
        ' activity.
        Try
            mvarFirstPass = True

            ' Makes the chart tab the active tab of TabStripMain and puts its page control in
            ' front of its siblings in z-order.
            Me.TabStripMain.SelectedTab = Me.TabChart
            Me.TabStripPageChart.BringToFront()

            mvarFirstPass = False
        Catch ex As Exception
        End Try

    End Sub

End Class
End Namespace
