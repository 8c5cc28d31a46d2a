' Draws the range bar chart and handles the ribbon events of the static distribution view.
' PrepareRangeGraph reads StaticDistributionMeasure.StaticRanges and plots one bar per range,
' whose height is that range's StaticCells count. The measure picker, the low and high segment
' toggles, the balance parameter toggles and the three colour pickers each compare the ribbon's
' new choice with the value held by the current measure. Each calls InitialiseDistribution only
' when the two differ, or when no measure exists yet. All of them are silenced while mvarFirstPass
' is set, and the form's first activation runs InitialiseControlState once through the mvarPrepare
' flag.
#Region " Imports "
Imports CubePlayer
Imports CubePlayer.MdxHelper
Imports CubePlayer.Analysis
Imports CubePlayer.BIBase
Imports CubePlayer.Common.Definitions
Imports CubePlayer.BIAnalysis.Common
Imports CubePlayer.BIAnalysis.Common.Definitions
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Strings
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.CubePlayer.Common.Definitions
Imports GarroTix.CubePlayer.Common.Context
Imports GarroTix.CubePlayer.Interop.Adomd.Source.Parser
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Imports C1.Win.C1Chart
#End Region

Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
    Partial Public Class StaticFormDistributionAnalysisView
        Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region " GUI Members "

#End Region

#Region " Private methods "

        ''' <summary>
        ''' Rebuilds the range chart from scratch. Chart group 0 receives one series with X = range
        ''' position and Y = cell count. Group 1 is only emptied. Any exception, in either the reset
        ''' or the build, is swallowed, so on failure the chart is left cleared or partly
        ''' configured.
        ''' </summary>
        Private Sub PrepareRangeGraph()

            ' Reset runs before the guards below, so a missing or empty measure leaves an empty
            ' chart rather than the previous measure's bars.
            Try
                Me.Graph2DRange.ChartGroups(0).ChartData.SeriesList.Clear()
                Me.Graph2DRange.ChartGroups(1).ChartData.SeriesList.Clear()
                Me.Graph2DRange.Header.Text = ""
                Me.Graph2DRange.Header.Visible = False

            Catch ex As Exception
            End Try

            Try

                Dim rnCounter As Integer
                Dim colCounter As Integer
                Dim rnCount As Integer
                Dim mvarRange As StaticDistributionRange
                Dim mvarTitle As String
                Dim mvarCaptions As StringCollection
                Dim mvarMaxValue As Double
                Dim mvarMinValue As Double
                Dim mvarValueIndex As Integer

                ' Any of these four guard failures exits with the chart already cleared.
                ' IsRangeAvailable is checked last, after the collection is known to hold at least
                ' one range.
                If Me.StaticDistributionMeasure Is Nothing Then
                    Exit Sub
                End If

                If Me.StaticDistributionMeasure.StaticRanges Is Nothing Then
                    Exit Sub
                End If

                If Me.StaticDistributionMeasure.StaticRanges.Count <= 0 Then
                    Exit Sub
                End If

                If Not Me.StaticDistributionMeasure.IsRangeAvailable Then
                    Exit Sub
                End If

                mvarCaptions = New StringCollection
                mvarTitle = ""
                mvarValueIndex = 1
                rnCount = Me.StaticDistributionMeasure.StaticRanges.Count
                If rnCount = 0 Then
                    Exit Sub
                End If

                'X-Axis
                Dim mvarXAxisValues() As Double

                'Y-Axis
                Dim mvarYAxisValues() As Double
                Dim mvarDistributionSeries As ChartDataSeries

                mvarDistributionSeries = Me.Graph2DRange.ChartGroups(0).ChartData.SeriesList.AddNewSeries

                Dim mvarLabel As ValueLabel
                Dim mvarSum As Double

                ' Both arrays are sized to the range count and indexed 0..rnCount-1, in the same
                ' order in which the For Each below visits StaticRanges.
                ReDim mvarXAxisValues(rnCount - 1)
                ReDim mvarYAxisValues(rnCount - 1)

                ' Min and max start at opposite extremes so that the first range's count replaces
                ' both.
                mvarMinValue = Double.MaxValue
                mvarMaxValue = Double.MinValue

                mvarSum = 0

                ' X positions are plain indices 0, 1, 2, and so on. The visible text for each bar
                ' comes from the value labels added on the X axis, not from these numbers.
                For rnCounter = 0 To rnCount - 1
                    mvarXAxisValues(rnCounter) = rnCounter
                Next

                For rnCounter = 0 To rnCount - 1
                    mvarYAxisValues(rnCounter) = 0
                Next

                rnCounter = 0

                ' Worked example: three ranges holding 4, 0 and 7 cells give Y = {4, 0, 7}, min 0,
                ' max 7, sum 11. Captions become "1", "2", "3", because rnCounter is incremented
                ' before its caption is added. So the bar at X = 0 is labelled "1".
                For Each mvarRange In Me.StaticDistributionMeasure.StaticRanges

                    mvarYAxisValues(rnCounter) = mvarRange.StaticCells.Count

                    mvarMinValue = Math.Min(mvarMinValue, mvarYAxisValues(rnCounter))
                    mvarMaxValue = Math.Max(mvarMaxValue, mvarYAxisValues(rnCounter))

                    mvarSum += mvarYAxisValues(rnCounter)

                    rnCounter += 1


                    'Populate titles
                    mvarCaptions.Add(rnCounter.ToString)
                Next

                ' CopyDataIn loads the prepared arrays into the series in one step, so the X and Y
                ' lengths match by construction.
                mvarDistributionSeries.X.CopyDataIn(mvarXAxisValues)
                mvarDistributionSeries.Y.CopyDataIn(mvarYAxisValues)

                'X-Axis
                With Me.Graph2DRange.ChartArea.AxisX
                    .AnnoMethod = AnnotationMethodEnum.ValueLabels
                    .AutoOrigin = True
                    .AutoMajor = True
                    .AutoMinor = True
                    .AutoMin = True
                    .AutoMax = True
                    .Thickness = 1
                    .TickMajor = C1.Win.C1Chart.TickMarksEnum.Outside
                    .TickMinor = C1.Win.C1Chart.TickMarksEnum.None
                    .OnTop = False
                    ' Old labels are cleared first. Otherwise labels from a previous measure with
                    ' more ranges would remain at positions past the new bars.
                    .ValueLabels.Clear()

                    ' Captions are attached at the numeric X value equal to their index. The
                    ' colCounter < Count check keeps the loop within the caption list if it ever
                    ' holds fewer entries than there are ranges.
                    If mvarCaptions IsNot Nothing AndAlso mvarCaptions.Count > 0 Then
                        For colCounter = 0 To rnCount - 1
                            If colCounter < mvarCaptions.Count Then
                                mvarLabel = .ValueLabels.AddNewLabel()
                                mvarLabel.NumericValue = colCounter
                                mvarLabel.Text = mvarCaptions(colCounter)
                            End If
                        Next
                        .AnnotationRotation = 0
                    End If
                End With

                With Me.Graph2DRange.ChartArea.AxisY
                    .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.Values
                    .AnnoFormat = C1.Win.C1Chart.FormatEnum.NumericGeneral
                    .AutoOrigin = True
                    .AutoMajor = True
                    .AutoMinor = True
                    .AutoMin = True
                    ' AutoMax is off, so the top of the axis is pinned to the largest count rather
                    ' than rounded up by the chart. In the example above the axis would end
                    ' exactly at 7.
                    .AutoMax = False
                    .Origin = 0
                    ' East places the Y axis on the right-hand side of the plot area.
                    .Compass = C1.Win.C1Chart.CompassEnum.East
                    .OnTop = False

                    ' Cell counts are not negative, so in practice the Else branch runs and the
                    ' axis starts at 0. A negative minimum would also turn off AutoOrigin so that
                    ' the chart's origin does not override Min.
                    If mvarMinValue < 0 Then
                        .Min = mvarMinValue
                        .AutoOrigin = False
                    Else
                        .Min = 0
                    End If

                    .Max = mvarMaxValue
                    ' The label format string is chosen from the final Max and Min just set, so it
                    ' must stay after both assignments.
                    .AnnoFormatString = ReturnFormatStringOptimised(.Max, .Min)
                    .Thickness = 1
                    .TickMajor = C1.Win.C1Chart.TickMarksEnum.Outside
                    .TickMinor = C1.Win.C1Chart.TickMarksEnum.Outside
                    .GridMajor.Visible = True
                    .GridMinor.Visible = False
                End With

            Catch ex As Exception
            End Try
        End Sub

#End Region

#Region " GUI Events "

        ''' <summary>
        ''' Handler for the measure menu buttons. It has no Handles clause, so it takes effect only
        ''' for buttons whose click is attached to it elsewhere in the class. The sender must be
        ''' exactly a RibbonButton whose Tag is exactly a StaticDistributionMeasure. The type tests
        ''' use GetType Is, so derived types are rejected.
        ''' </summary>
        Private Sub OnSelectedMeasure(ByVal MySender As Object, ByVal MyEvent As EventArgs)

            Dim mvarMenuItem As C1.Win.C1Ribbon.RibbonButton

            If MySender Is Nothing Then
                Exit Sub
            End If

            If Not MySender.GetType Is GetType(C1.Win.C1Ribbon.RibbonButton) Then
                Exit Sub
            End If

            mvarMenuItem = DirectCast(MySender, C1.Win.C1Ribbon.RibbonButton)

            If mvarMenuItem.Tag Is Nothing Then
                Exit Sub
            End If

            If Not mvarMenuItem.Tag.GetType Is GetType(StaticDistributionMeasure) Then
                Exit Sub
            End If

            ' When a measure is already selected, the two are compared by UniqueName. Picking the
            ' same measure again neither rewrites the ribbon nor reinitialises the view.
            If Me.RMSelectedMeasure.Tag IsNot Nothing AndAlso Me.RMSelectedMeasure.Tag.GetType Is GetType(StaticDistributionMeasure) Then
                If Not DirectCast(mvarMenuItem.Tag, StaticDistributionMeasure).UniqueName.Equals(DirectCast(Me.RMSelectedMeasure.Tag, StaticDistributionMeasure).UniqueName) Then
                    Me.RMSelectedMeasure.Tag = DirectCast(mvarMenuItem.Tag, StaticDistributionMeasure)
                    Me.RMSelectedMeasure.Text = DirectCast(mvarMenuItem.Tag, StaticDistributionMeasure).Caption
                    InitialiseDistribution()
                End If
            Else
                Me.RMSelectedMeasure.Tag = DirectCast(mvarMenuItem.Tag, StaticDistributionMeasure)
                Me.RMSelectedMeasure.Text = DirectCast(mvarMenuItem.Tag, StaticDistributionMeasure).Caption
                InitialiseDistribution()
            End If
        End Sub

        ''' <summary>
        ''' PressedChanged fires both for the button being pressed and for the one being released.
        ''' The first pressed button found, in the order 5, 10, 15, 20, 25, decides the value. If
        ''' none is pressed at that moment, bolValueChanged stays False and nothing happens.
        ''' </summary>
        Private Sub OnLowSegmentsPressedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RTBLASegments_5.PressedChanged, RTBLASegments_10.PressedChanged, RTBLASegments_15.PressedChanged, RTBLASegments_20.PressedChanged, RTBLASegments_25.PressedChanged

            ' Set while the form is still being populated, so that programmatic toggling of the
            ' buttons does not trigger a rebuild.
            If mvarFirstPass Then
                Exit Sub
            End If

            Dim bolValueChanged As Boolean
            Dim intSegments As Integer

            bolValueChanged = False
            ' Default only. It is never acted on unless a Case below matches and sets
            ' bolValueChanged.
            intSegments = 5

            Select Case True
                Case Me.RTBLASegments_5.Pressed
                    bolValueChanged = True
                    intSegments = 5
                Case Me.RTBLASegments_10.Pressed
                    bolValueChanged = True
                    intSegments = 10
                Case Me.RTBLASegments_15.Pressed
                    bolValueChanged = True
                    intSegments = 15
                Case Me.RTBLASegments_20.Pressed
                    bolValueChanged = True
                    intSegments = 20
                Case Me.RTBLASegments_25.Pressed
                    bolValueChanged = True
                    intSegments = 25
            End Select

            ' Reinitialises only when the chosen count differs from the measure's LowSegments,
            ' e.g. pressing 10 while LowSegments = 10 does nothing. With no measure, it always
            ' initialises.
            If bolValueChanged Then
                If Not Me.StaticDistributionMeasure Is Nothing Then
                    If Not Me.StaticDistributionMeasure.LowSegments = intSegments Then
                        'Initialise
                        InitialiseDistribution()
                    Else
                        'No change
                    End If
                Else
                    'Initialise
                    InitialiseDistribution()
                End If


            End If
        End Sub

        ''' <summary>
        ''' Mirror of OnLowSegmentsPressedChanged for the high-side buttons, compared against
        ''' HighSegments instead of LowSegments.
        ''' </summary>
        Private Sub OnHighSegmentsPressedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RTBHASegments_5.PressedChanged, RTBHASegments_10.PressedChanged, RTBHASegments_15.PressedChanged, RTBHASegments_20.PressedChanged, RTBHASegments_25.PressedChanged

            If mvarFirstPass Then
                Exit Sub
            End If

            Dim bolValueChanged As Boolean
            Dim intSegments As Integer

            bolValueChanged = False
            intSegments = 5

            ' Same first-match rule: order 5 to 25, and no action when every button reads as
            ' released.
            Select Case True
                Case Me.RTBHASegments_5.Pressed
                    bolValueChanged = True
                    intSegments = 5
                Case Me.RTBHASegments_10.Pressed
                    bolValueChanged = True
                    intSegments = 10
                Case Me.RTBHASegments_15.Pressed
                    bolValueChanged = True
                    intSegments = 15
                Case Me.RTBHASegments_20.Pressed
                    bolValueChanged = True
                    intSegments = 20
                Case Me.RTBHASegments_25.Pressed
                    bolValueChanged = True
                    intSegments = 25
            End Select

            If bolValueChanged Then

                If Not Me.StaticDistributionMeasure Is Nothing Then
                    If Not Me.StaticDistributionMeasure.HighSegments = intSegments Then
                        'Initialise
                        InitialiseDistribution()
                    Else
                        'No change
                    End If
                Else
                    'Initialise
                    InitialiseDistribution()
                End If

            End If
        End Sub

        ''' <summary>
        ''' Maps whichever balance parameter button is pressed to a StaticBalanceValueTypeEnum
        ''' member. The Select Case True picks the first pressed button in the listed order. Each
        ''' button maps to exactly one enum value, e.g. RBParameters_0315_Average to Average_68_LOW
        ''' and RBParameters_20_Maximum to Max_20.
        ''' </summary>
        Private Sub OnParametersChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RBParameters_Mean.PressedChanged, RBParameters_Median.PressedChanged, RBParameters_0315_Average.PressedChanged, RBParameters_1685_Average.PressedChanged, RBParameters_005_Average.PressedChanged, RBParameters_195Average.PressedChanged, RBParameters_Average_STdDev.PressedChanged, RBParameters_Average_And_StdDev.PressedChanged, RBParameters_Average_3_StdDev.PressedChanged, RBParameters_Average_And_3_StdDev.PressedChanged, RBParameters_20_Maximum.PressedChanged, RBParameters_40_Maximum.PressedChanged, RBParameters_60_Maximum.PressedChanged, RBParameters_80_Maximum.PressedChanged
            If mvarFirstPass Then
                Exit Sub
            End If

            Dim bolValueChanged As Boolean
            Dim enuBalanceType As StaticDistributionMeasure.StaticBalanceValueTypeEnum

            bolValueChanged = False
            ' Mean is only the starting value. It matters only if a Case below sets
            ' bolValueChanged.
            enuBalanceType = StaticDistributionMeasure.StaticBalanceValueTypeEnum.Mean

            Select Case True
                Case Me.RBParameters_Mean.Pressed
                    enuBalanceType = CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.StaticDistributionMeasure.StaticBalanceValueTypeEnum.Mean
                    bolValueChanged = True
                Case Me.RBParameters_Median.Pressed
                    enuBalanceType = CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.StaticDistributionMeasure.StaticBalanceValueTypeEnum.Median
                    bolValueChanged = True
                Case Me.RBParameters_0315_Average.Pressed
                    enuBalanceType = CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.StaticDistributionMeasure.StaticBalanceValueTypeEnum.Average_68_LOW
                    bolValueChanged = True
                Case Me.RBParameters_1685_Average.Pressed
                    enuBalanceType = CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.StaticDistributionMeasure.StaticBalanceValueTypeEnum.Average_68_HIGH
                    bolValueChanged = True
                Case Me.RBParameters_005_Average.Pressed
                    enuBalanceType = CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.StaticDistributionMeasure.StaticBalanceValueTypeEnum.Average_95_LOW
                    bolValueChanged = True
                Case Me.RBParameters_195Average.Pressed
                    enuBalanceType = CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.StaticDistributionMeasure.StaticBalanceValueTypeEnum.Average_95_HIGH
                    bolValueChanged = True
                Case Me.RBParameters_Average_STdDev.Pressed
                    enuBalanceType = CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.StaticDistributionMeasure.StaticBalanceValueTypeEnum.StdDev_1_LOW
                    bolValueChanged = True
                Case Me.RBParameters_Average_And_StdDev.Pressed
                    enuBalanceType = CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.StaticDistributionMeasure.StaticBalanceValueTypeEnum.StdDev_1_HIGH
                    bolValueChanged = True
                Case Me.RBParameters_Average_3_StdDev.Pressed
                    enuBalanceType = CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.StaticDistributionMeasure.StaticBalanceValueTypeEnum.StdDev_3_LOW
                    bolValueChanged = True
                Case Me.RBParameters_Average_And_3_StdDev.Pressed
                    enuBalanceType = CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.StaticDistributionMeasure.StaticBalanceValueTypeEnum.StdDev_3_HIGH
                    bolValueChanged = True
                Case Me.RBParameters_20_Maximum.Pressed
                    enuBalanceType = CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.StaticDistributionMeasure.StaticBalanceValueTypeEnum.Max_20
                    bolValueChanged = True
                Case Me.RBParameters_40_Maximum.Pressed
                    enuBalanceType = CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.StaticDistributionMeasure.StaticBalanceValueTypeEnum.Max_40
                    bolValueChanged = True
                Case Me.RBParameters_60_Maximum.Pressed
                    enuBalanceType = CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.StaticDistributionMeasure.StaticBalanceValueTypeEnum.Max_60
                    bolValueChanged = True
                Case Me.RBParameters_80_Maximum.Pressed
                    enuBalanceType = CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.StaticDistributionMeasure.StaticBalanceValueTypeEnum.Max_80
                    bolValueChanged = True
            End Select

            ' Rebuild happens only when the selected type differs from the measure's
            ' StaticBalanceValueType, or when there is no measure yet.
            If bolValueChanged Then
                If Not Me.StaticDistributionMeasure Is Nothing Then
                    If Not Me.StaticDistributionMeasure.StaticBalanceValueType = enuBalanceType Then
                        'Initialise
                        InitialiseDistribution()
                    Else
                        'No change
                    End If
                Else
                    'Initialise
                    InitialiseDistribution()

                End If
            End If

        End Sub

        ''' <summary>
        ''' Activated fires every time the form regains focus. mvarPrepare limits the heavy setup to
        ''' the first activation. The flag is cleared before InitialiseControlState, so an
        ''' activation raised during that call does not start it again.
        ''' </summary>
        Private Sub OnMeActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
            If mvarPrepare Then
                FormMain.MainForm.Cursor = Cursors.WaitCursor
                FormMain.MainForm.SetPanelStatus("Preparing the Distibution Analysis view, please wait...")
                mvarPrepare = False
                ' Copies the main window's visual style so the ribbon form matches it before the
                ' controls are initialised.
                Me.VisualStyle = FormMain.MainForm.VisualStyle
                InitialiseControlState()
                FormMain.MainForm.SetPanelStatus("")
                FormMain.MainForm.Cursor = Cursors.Default
            End If
        End Sub

        Private Sub OnMeKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        End Sub

        ''' <summary>
        ''' Fills MyColors with a ramp from MyStartColor towards MyEndColor using whole-number steps
        ''' of (end - start) / Length. The Double quotient is rounded on assignment to Integer. Each
        ''' entry adds a step before it is stored, so the first entry is already one step past the
        ''' start colour. Example: red from 0 to 255 over 10 entries gives step 26 and entries 26,
        ''' 52, and so on up to 234. The tenth entry would be 260, which is clamped to 255.
        ''' </summary>
        Private Sub CreateGradientColors(ByRef MyColors() As System.Drawing.Color, ByVal MyStartColor As System.Drawing.Color, ByVal MyEndColor As System.Drawing.Color)

            Dim intColour As Integer
            Dim intRedInc As Integer
            Dim intGreenInc As Integer
            Dim intBlueInc As Integer
            Dim intStartRed As Integer
            Dim intEndRed As Integer
            Dim intStartGreen As Integer
            Dim intEndGreen As Integer
            Dim intStartBlue As Integer
            Dim intEndBlue As Integer

            intStartRed = MyStartColor.R
            intStartGreen = MyStartColor.G
            intStartBlue = MyStartColor.B
            intEndRed = MyEndColor.R
            intEndGreen = MyEndColor.G
            intEndBlue = MyEndColor.B

            ' With an empty array Length is 0, and the infinite or NaN quotient cannot be
            ' converted to Integer.
            intRedInc = (intEndRed - intStartRed) / MyColors.Length
            intGreenInc = (intEndGreen - intStartGreen) / MyColors.Length
            intBlueInc = (intEndBlue - intStartBlue) / MyColors.Length

            For intColour = MyColors.GetLowerBound(0) To MyColors.GetUpperBound(0)

                intStartRed = intStartRed + intRedInc
                intStartGreen = intStartGreen + intGreenInc
                intStartBlue = intStartBlue + intBlueInc

                ' Clamping keeps each channel within the 0 to 255 range that Color.FromArgb
                ' accepts. Without it, rounding overshoot would make FromArgb throw.
                If intStartRed > 255 Then intStartRed = 255
                If intStartGreen > 255 Then intStartGreen = 255
                If intStartBlue > 255 Then intStartBlue = 255

                If intStartRed < 0 Then intStartRed = 0
                If intStartGreen < 0 Then intStartGreen = 0
                If intStartBlue < 0 Then intStartBlue = 0

                MyColors(intColour) = Color.FromArgb(intStartRed, intStartGreen, intStartBlue)

            Next intColour

        End Sub

        ''' <summary>
        ''' Same ramp as CreateGradientColors but with Double accumulators, so no rounding builds up
        ''' between steps. The divisor is the upper bound (Length - 1). Example: five entries, red 0
        ''' to 200, give step 50 and entries 50, 100, 150, 200, 250, as each entry still steps
        ''' before storing.
        ''' </summary>
        Private Sub CreateGradientColors2(ByRef MyColors() As System.Drawing.Color, ByVal MyStartColor As System.Drawing.Color, ByVal MyEndColor As System.Drawing.Color)
            Dim intColour As Integer
            Dim intRedInc As Double
            Dim intGreenInc As Double
            Dim intBlueInc As Double
            Dim intStartRed As Double
            Dim intEndRed As Double
            Dim intStartGreen As Double
            Dim intEndGreen As Double
            Dim intStartBlue As Double
            Dim intEndBlue As Double

            intStartRed = MyStartColor.R
            intStartGreen = MyStartColor.G
            intStartBlue = MyStartColor.B

            intEndRed = MyEndColor.R
            intEndGreen = MyEndColor.G
            intEndBlue = MyEndColor.B

            ' With a single-element array the divisor is 0. Increments then become infinite, which
            ' is clamped to 0 or 255, or NaN when start and end channels are equal. CInt cannot
            ' convert NaN.
            intRedInc = (intEndRed - intStartRed) / MyColors.GetUpperBound(0)
            intGreenInc = (intEndGreen - intStartGreen) / MyColors.GetUpperBound(0)
            intBlueInc = (intEndBlue - intStartBlue) / MyColors.GetUpperBound(0)

            For intColour = MyColors.GetLowerBound(0) To MyColors.GetUpperBound(0)

                intStartRed = intStartRed + intRedInc
                intStartGreen = intStartGreen + intGreenInc
                intStartBlue = intStartBlue + intBlueInc

                If intStartRed > 255 Then intStartRed = 255
                If intStartGreen > 255 Then intStartGreen = 255
                If intStartBlue > 255 Then intStartBlue = 255

                If intStartRed < 0 Then intStartRed = 0
                If intStartGreen < 0 Then intStartGreen = 0
                If intStartBlue < 0 Then intStartBlue = 0

                ' CInt rounds each Double channel to the nearest integer, with halves going to the
                ' even neighbour, after clamping.
                MyColors(intColour) = Color.FromArgb(CInt(intStartRed), CInt(intStartGreen), CInt(intStartBlue))

            Next intColour

        End Sub


        ''' <summary>
        ''' Integer variant dividing by UBound (Length - 1), with the step rounded to a whole number
        ''' once. Example: four entries, green 0 to 100: step 33.33 rounds to 33, giving 33, 66, 99,
        ''' 132.
        ''' </summary>
        Private Sub CreateGradientColors1(ByRef MyColors() As System.Drawing.Color, ByVal MyStartColor As System.Drawing.Color, ByVal MyEndColor As System.Drawing.Color)
            Dim intColour As Integer
            Dim intRedInc As Integer
            Dim intGreenInc As Integer
            Dim intBlueInc As Integer
            Dim intStartRed As Integer
            Dim intEndRed As Integer
            Dim intStartGreen As Integer
            Dim intEndGreen As Integer
            Dim intStartBlue As Integer
            Dim intEndBlue As Integer

            ' R is a Byte, so masking with &HFF leaves the value unchanged.
            intStartRed = MyStartColor.R And &HFF
            intStartGreen = MyStartColor.G
            intStartBlue = MyStartColor.B

            intEndRed = MyEndColor.R And &HFF
            intEndGreen = MyEndColor.G
            intEndBlue = MyEndColor.B

            ' UBound of a one-element array is 0, so the quotient is infinite or NaN and assigning
            ' it to Integer fails. An empty array gives a negative divisor, but the loop then does
            ' not run.
            intRedInc = (intEndRed - intStartRed) / UBound(MyColors)
            intGreenInc = (intEndGreen - intStartGreen) / UBound(MyColors)
            intBlueInc = (intEndBlue - intStartBlue) / UBound(MyColors)

            For intColour = MyColors.GetLowerBound(0) To MyColors.GetUpperBound(0)

                intStartRed = intStartRed + intRedInc
                intStartGreen = intStartGreen + intGreenInc
                intStartBlue = intStartBlue + intBlueInc

                If intStartRed > 255 Then intStartRed = 255
                If intStartGreen > 255 Then intStartGreen = 255
                If intStartBlue > 255 Then intStartBlue = 255

                If intStartRed < 0 Then intStartRed = 0
                If intStartGreen < 0 Then intStartGreen = 0
                If intStartBlue < 0 Then intStartBlue = 0

                MyColors(intColour) = Color.FromArgb(intStartRed, intStartGreen, intStartBlue)

            Next intColour

        End Sub

        ''' <summary>
        ''' Rebuilds when the low-side picker's colour differs from the measure's LowColor.
        ''' Color.Equals also compares how a colour was defined. A named colour and the same ARGB
        ''' built from numbers are not equal and so would trigger a rebuild.
        ''' </summary>
        Private Sub RCPLAColor_SelectedColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RCPLAColor.SelectedColorChanged
            If mvarFirstPass Then
                Exit Sub
            End If

            If Not Me.StaticDistributionMeasure Is Nothing Then
                If Not Me.StaticDistributionMeasure.LowColor.Equals(Me.RCPLAColor.Color) Then
                    'Initialise
                    InitialiseDistribution()
                Else
                    'No change
                End If
            Else
                'Initialise
                InitialiseDistribution()
            End If

        End Sub

        ''' <summary>
        ''' Same test as the low-side picker, against HighColor.
        ''' </summary>
        Private Sub RCPHAColor_SelectedColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RCPHAColor.SelectedColorChanged
            If mvarFirstPass Then
                Exit Sub
            End If

            If Not Me.StaticDistributionMeasure Is Nothing Then
                If Not Me.StaticDistributionMeasure.HighColor.Equals(Me.RCPHAColor.Color) Then
                    'Initialise
                    InitialiseDistribution()
                Else
                    'No change
                End If
            Else
                'Initialise
                InitialiseDistribution()
            End If
        End Sub

        ''' <summary>
        ''' Same test as the low-side picker, against ReferenceColor.
        ''' </summary>
        Private Sub RCPReferenceColor_SelectedColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RCPReferenceColor.SelectedColorChanged
            If mvarFirstPass Then
                Exit Sub
            End If

            If Not Me.StaticDistributionMeasure Is Nothing Then
                If Not Me.StaticDistributionMeasure.ReferenceColor.Equals(Me.RCPReferenceColor.Color) Then
                    'Initialise
                    InitialiseDistribution()
                Else
                    'No change
                End If
            Else
                'Initialise
                InitialiseDistribution()
            End If
        End Sub

        ''' <summary>
        ''' Ticks column 2 on every row from 1 downward, leaving row 0 untouched. Errors during the
        ''' writes are swallowed, and any rows already set remain ticked.
        ''' </summary>
        Private Sub OnRBCheckAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBCheckAll.Click
            ' The flag is true only for the duration of the writes. It is reset before CheckValues
            ' runs, even if a write throws, because the Try catches everything.
            mvarIsPreparingRangeGrid = True
            Try
                For rnCounter As Integer = 1 To Me.GridRange.Rows.Count - 1
                    Me.GridRange(rnCounter, 2) = True
                Next rnCounter
            Catch ex As Exception
            End Try
            mvarIsPreparingRangeGrid = False
            CheckValues()
        End Sub

        ''' <summary>
        ''' Same as OnRBCheckAll but clears column 2, again from row 1, and then calls CheckValues
        ''' once after all the writes.
        ''' </summary>
        Private Sub OnRBUncheckAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBUncheckAll.Click
            mvarIsPreparingRangeGrid = True
            Try
                For rnCounter As Integer = 1 To Me.GridRange.Rows.Count - 1
                    Me.GridRange(rnCounter, 2) = False
                Next rnCounter
            Catch ex As Exception
            End Try
            mvarIsPreparingRangeGrid = False
            CheckValues()
        End Sub

#End Region
    End Class
End Namespace
