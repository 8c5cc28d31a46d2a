' Reacts to ribbon and grid events on the distribution analysis form and turns them into work on
' the form's shared DistributionMeasure, its grids and its 3D chart. The measure picker, segment
' toggles, balance-value buttons and color pickers each work out the newly chosen value and
' compare it with what the current DistributionMeasure already holds. They call
' InitialiseDistribution only when that value differs or no measure exists yet, and they do
' nothing at all while mvarFirstPass is True. The range analysis part keeps the checkbox column of
' GridRange in step with each DistributionRange.IsSelected through CheckValues. The Run button
' restyles GridQueryResults, refreshes the range counts and the chart, then calls the three
' Prepare methods. Three gradient helpers fill a caller-supplied Color array between two end
' colors.
#Region "Imports"

Imports System.Drawing.Drawing2D
Imports C1.Win
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart3D
Imports GarroTix.Common.Licensing
Imports GarroTix.Common.Tooltips
Imports GarroTix.Common.TooltipsConst
Imports GarroTix.Orion.Core
Imports GarroTix.Controls.ControlBase
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.CubePlayer
Imports GarroTix.CP3.Expressions
Imports GarroTix.Queries.AdomdClient
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Data
Imports GarroTix.Orion
Imports GarroTix.WinForms

#End Region

Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
    Partial Public Class FormDistributionAnalysisView
        Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region "Implements Selected Measure"

        ''' <summary>
        ''' Acts only when the sender is exactly a RibbonButton, checked with GetType so derived
        ''' button types are ignored, and its Tag is exactly a DistributionMeasure; a Nothing
        ''' sender, another control or another Tag type falls through the empty branches with no
        ''' effect.
        ''' </summary>
        Private Sub OnSelectedMeasure(ByVal MySender As System.Object, ByVal MyEvent As System.EventArgs)

            If MySender Is Nothing Then

            ElseIf MySender.GetType IsNot GetType(C1Ribbon.RibbonButton) Then

            Else

                Dim RCButton As C1Ribbon.RibbonButton = DirectCast(MySender, C1Ribbon.RibbonButton)

                If RCButton.Tag Is Nothing Then

                ElseIf RCButton.Tag.GetType IsNot GetType(DistributionMeasure) Then

                Else

                    ' When RMSelectedMeasure already holds a DistributionMeasure, the new one is
                    ' applied only if its UniqueName differs, compared with String.Equals, which
                    ' is case sensitive; picking the measure already shown does not call
                    ' InitialiseDistribution again. Otherwise the button's measure is taken
                    ' unconditionally.
                    If RMSelectedMeasure.Tag IsNot Nothing AndAlso RMSelectedMeasure.Tag.GetType Is GetType(DistributionMeasure) Then
                        If DirectCast(RCButton.Tag, DistributionMeasure).UniqueName.Equals _
                            (DirectCast(RMSelectedMeasure.Tag, DistributionMeasure).UniqueName) = False Then
                            ' The button's own DistributionMeasure instance becomes the menu's
                            ' Tag, so the next selection is compared against this instance's
                            ' UniqueName.
                            RMSelectedMeasure.Tag = DirectCast(RCButton.Tag, DistributionMeasure)
                            RMSelectedMeasure.Text = DirectCast(RCButton.Tag, DistributionMeasure).Caption
                            Me.InitialiseDistribution()
                        End If
                    Else
                        RMSelectedMeasure.Tag = DirectCast(RCButton.Tag, DistributionMeasure)
                        RMSelectedMeasure.Text = DirectCast(RCButton.Tag, DistributionMeasure).Caption
                        Me.InitialiseDistribution()
                    End If

                End If

            End If

        End Sub

#End Region

#Region "GUI Controls"

        ''' <summary>
        ''' Shared handler for the five low-segment toggles. Because it compares with
        ''' DistributionMeasure.LowSegments, a press that yields the count already held, for example
        ''' 15 while LowSegments is 15, does nothing.
        ''' </summary>
        Private Sub OnLowSegmentsPressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
            RTBLASegments_5.PressedChanged, _
            RTBLASegments_10.PressedChanged, _
            RTBLASegments_15.PressedChanged, _
            RTBLASegments_20.PressedChanged, _
            RTBLASegments_25.PressedChanged

            ' While mvarFirstPass is True the event is ignored entirely, so changing these buttons
            ' before the flag is cleared never calls InitialiseDistribution.
            If mvarFirstPass = True Then

            Else

                Dim Match As Boolean = False
                Dim Segments As Integer = 5

                ' Select Case True takes the first pressed button in the listed order, so if more
                ' than one reports Pressed the smallest count wins; if none is pressed Match stays
                ' False and the default of 5 is never used.
                Select Case True
                    Case RTBLASegments_5.Pressed = True
                        Match = True
                        Segments = 5
                    Case RTBLASegments_10.Pressed = True
                        Match = True
                        Segments = 10
                    Case RTBLASegments_15.Pressed = True
                        Match = True
                        Segments = 15
                    Case RTBLASegments_20.Pressed = True
                        Match = True
                        Segments = 20
                    Case RTBLASegments_25.Pressed = True
                        Match = True
                        Segments = 25
                End Select

                If Match = True Then
                    ' With no DistributionMeasure yet there is nothing to compare against, so any
                    ' recognised press calls InitialiseDistribution.
                    If Me.DistributionMeasure IsNot Nothing Then
                        If Me.DistributionMeasure.LowSegments <> Segments Then
                            Me.InitialiseDistribution()
                        End If
                    Else
                        Me.InitialiseDistribution()
                    End If
                End If

            End If

        End Sub

        ''' <summary>
        ''' Mirror of the low-segment handler for the high-segment toggles, compared against
        ''' DistributionMeasure.HighSegments, with the same first-pressed-wins order and the same
        ''' no-op when no button is pressed.
        ''' </summary>
        Private Sub OnHighSegmentsPressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
            RTBHASegments_5.PressedChanged, _
            RTBHASegments_10.PressedChanged, _
            RTBHASegments_15.PressedChanged, _
            RTBHASegments_20.PressedChanged, _
            RTBHASegments_25.PressedChanged

            If mvarFirstPass = True Then

            Else

                Dim Match As Boolean = False
                Dim Segments As Integer = 5

                Select Case True
                    Case RTBHASegments_5.Pressed = True
                        Match = True
                        Segments = 5
                    Case RTBHASegments_10.Pressed = True
                        Match = True
                        Segments = 10
                    Case RTBHASegments_15.Pressed = True
                        Match = True
                        Segments = 15
                    Case RTBHASegments_20.Pressed = True
                        Match = True
                        Segments = 20
                    Case RTBHASegments_25.Pressed = True
                        Match = True
                        Segments = 25
                End Select

                If Match = True Then
                    If Me.DistributionMeasure IsNot Nothing Then
                        If Me.DistributionMeasure.HighSegments <> Segments Then
                            Me.InitialiseDistribution()
                        End If
                    Else
                        Me.InitialiseDistribution()
                    End If
                End If

            End If

        End Sub

        ''' <summary>
        ''' Maps each of the fourteen balance-value buttons to one BalanceValueTypeEnum member and
        ''' calls InitialiseDistribution only when that member differs from
        ''' DistributionMeasure.BalanceValueType or no measure exists.
        ''' </summary>
        Private Sub OnParametersChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
            RBParameters_Mean.PressedChanged, _
            RBParameters_Median.PressedChanged, _
            RBParameters_0315_Average.PressedChanged, _
            RBParameters_1685_Average.PressedChanged, _
            RBParameters_005_Average.PressedChanged, _
            RBParameters_195Average.PressedChanged, _
            RBParameters_Average_STdDev.PressedChanged, _
            RBParameters_Average_And_StdDev.PressedChanged, _
            RBParameters_Average_3_StdDev.PressedChanged, _
            RBParameters_Average_And_3_StdDev.PressedChanged, _
            RBParameters_20_Maximum.PressedChanged, _
            RBParameters_40_Maximum.PressedChanged, _
            RBParameters_60_Maximum.PressedChanged, _
            RBParameters_80_Maximum.PressedChanged

            If mvarFirstPass = True Then

            Else

                Dim Match As Boolean = False
                Dim BalanceValueType As DistributionMeasure.BalanceValueTypeEnum = DistributionMeasure.BalanceValueTypeEnum.Mean

                ' The first pressed button in this list decides the type, so Mean pressed together
                ' with Max_80 yields Mean; if none is pressed Match stays False and the Mean
                ' default is discarded.
                Select Case True
                    Case RBParameters_Mean.Pressed = True
                        BalanceValueType = DistributionMeasure.BalanceValueTypeEnum.Mean
                        Match = True
                    Case RBParameters_Median.Pressed = True
                        BalanceValueType = DistributionMeasure.BalanceValueTypeEnum.Median
                        Match = True
                    Case RBParameters_0315_Average.Pressed = True
                        BalanceValueType = DistributionMeasure.BalanceValueTypeEnum.Average_68_LOW
                        Match = True
                    Case RBParameters_1685_Average.Pressed = True
                        BalanceValueType = DistributionMeasure.BalanceValueTypeEnum.Average_68_HIGH
                        Match = True
                    Case RBParameters_005_Average.Pressed = True
                        BalanceValueType = DistributionMeasure.BalanceValueTypeEnum.Average_95_LOW
                        Match = True
                    Case RBParameters_195Average.Pressed = True
                        BalanceValueType = DistributionMeasure.BalanceValueTypeEnum.Average_95_HIGH
                        Match = True
                    Case RBParameters_Average_STdDev.Pressed = True
                        BalanceValueType = DistributionMeasure.BalanceValueTypeEnum.StdDev_1_LOW
                        Match = True
                    Case RBParameters_Average_And_StdDev.Pressed = True
                        BalanceValueType = DistributionMeasure.BalanceValueTypeEnum.StdDev_1_HIGH
                        Match = True
                    Case RBParameters_Average_3_StdDev.Pressed = True
                        BalanceValueType = DistributionMeasure.BalanceValueTypeEnum.StdDev_3_LOW
                        Match = True
                    Case RBParameters_Average_And_3_StdDev.Pressed = True
                        BalanceValueType = DistributionMeasure.BalanceValueTypeEnum.StdDev_3_HIGH
                        Match = True
                    Case RBParameters_20_Maximum.Pressed = True
                        BalanceValueType = DistributionMeasure.BalanceValueTypeEnum.Max_20
                        Match = True
                    Case RBParameters_40_Maximum.Pressed = True
                        BalanceValueType = DistributionMeasure.BalanceValueTypeEnum.Max_40
                        Match = True
                    Case RBParameters_60_Maximum.Pressed = True
                        BalanceValueType = DistributionMeasure.BalanceValueTypeEnum.Max_60
                        Match = True
                    Case RBParameters_80_Maximum.Pressed = True
                        BalanceValueType = DistributionMeasure.BalanceValueTypeEnum.Max_80
                        Match = True
                End Select

                If Match = True Then
                    If Me.DistributionMeasure IsNot Nothing Then
                        If Me.DistributionMeasure.BalanceValueType <> BalanceValueType Then
                            Me.InitialiseDistribution()
                        End If
                    Else
                        Me.InitialiseDistribution()
                    End If
                End If

            End If

        End Sub

        ''' <summary>
        ''' Activated is raised every time the form is activated; mvarPrepare makes the preparation
        ''' a one-off, being cleared before InitialiseControlState so later activations skip it. The
        ''' main form's cursor and status panel show progress, and its visual style is copied onto
        ''' this form first.
        ''' </summary>
        Private Sub OnMeActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

            If mvarPrepare = True Then
                FormMain.MainForm.Cursor = Cursors.WaitCursor
                FormMain.MainForm.SetPanelStatus("Preparing the Distibution Analysis view, please wait...")
                mvarPrepare = False
                Me.VisualStyle = FormMain.MainForm.VisualStyle
                InitialiseControlState()
                FormMain.MainForm.SetPanelStatus("")
                FormMain.MainForm.Cursor = Cursors.Default
            End If

        End Sub

        Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        End Sub

#End Region

#Region "Colors"

        ''' <summary>
        ''' Fills every slot of MyColors, stepping each channel by (end - start) / Length rounded
        ''' once with CInt. The step is added before each assignment, so slot 0 is already one step
        ''' past the start color, and the clamps keep each channel within 0..255. Example: three
        ''' slots from red 0 to red 200 give a step of CInt(66.67) = 67 and reds 67, 134, 201. An
        ''' empty array makes the division infinite and CInt throws an OverflowException.
        ''' </summary>
        Private Sub CreateGradientColors(ByRef MyColors() As Color, ByVal MyStartColor As Color, ByVal MyEndColor As Color)

            'Get The Start and End Colors.
            Dim r As Integer = MyStartColor.R
            Dim g As Integer = MyStartColor.G
            Dim b As Integer = MyStartColor.B

            Dim ei As Integer = MyEndColor.R
            Dim eg As Integer = MyEndColor.G
            Dim eb As Integer = MyEndColor.B

            'Work Out The Difference Between The Two Colors.
            Dim r_diff = CInt((ei - r) / MyColors.Length)
            Dim g_diff = CInt((eg - g) / MyColors.Length)
            Dim b_diff = CInt((eb - b) / MyColors.Length)

            'Create The Gradient.
            For i = MyColors.GetLowerBound(0) To MyColors.GetUpperBound(0)

                'Increase The Colors By The Difference.
                r += r_diff
                g += g_diff
                b += b_diff

                If r > 255 Then r = 255
                If g > 255 Then g = 255
                If b > 255 Then b = 255

                If r < 0 Then r = 0
                If g < 0 Then g = 0
                If b < 0 Then b = 0

                'Set The Colors.
                MyColors(i) = Color.FromArgb(r, g, b)

            Next i

        End Sub

        ''' <summary>
        ''' Works on ToArgb bits instead of the Color properties: the low byte, blue, goes into r
        ''' and the third byte, red, into b, and the final FromArgb(b, g, r) puts each back in its
        ''' own channel. The green and red parts are divided by 255 and &amp;HFF00, which lands
        ''' slightly above the channel value, for example green 128 gives 32768 / 255, about 128.5.
        ''' </summary>
        Private Sub CreateGradientColors2(ByRef MyColors() As Color, ByVal MyStartColor As Color, ByVal MyEndColor As Color)

            Dim r As Double = MyStartColor.ToArgb() And &HFF           'blue
            Dim g As Double = (MyStartColor.ToArgb() And &HFF00) / 255   'green
            Dim b As Double = (MyStartColor.ToArgb() And &HFF0000) / &HFF00 'red

            'end color
            Dim rEnd As Double = MyEndColor.ToArgb() And &HFF
            Dim gEnd As Double = (MyEndColor.ToArgb() And &HFF00) / 255
            Dim bEnd As Double = (MyEndColor.ToArgb() And &HFF0000) / &HFF00

            'Work Out The Difference Between The Two Colors.
            Dim r_diff As Double = (rEnd - r) / MyColors.GetUpperBound(0)
            Dim g_diff As Double = (gEnd - g) / MyColors.GetUpperBound(0)
            Dim b_diff As Double = (bEnd - b) / MyColors.GetUpperBound(0)

            'Create The Gradient.
            For x As Integer = MyColors.GetLowerBound(0) To MyColors.GetUpperBound(0)
                'Increase The Colors By The Difference.
                r += r_diff
                g += g_diff
                b += b_diff

                If r > 255 Then r = 255
                If g > 255 Then g = 255
                If b > 255 Then b = 255

                If r < 0 Then r = 0
                If g < 0 Then g = 0
                If b < 0 Then b = 0

                'Set The Colors.
                MyColors(x) = Color.FromArgb(CInt(b), CInt(g), CInt(r))
            Next x

        End Sub

        ''' <summary>
        ''' Same stepping as CreateGradientColors, but the divisor is UBound(MyColors), that is
        ''' Length - 1, and "And 255" leaves the Byte red value unchanged. Example: five slots from
        ''' green 0 to green 100 give a step of 25 and greens 25, 50, 75, 100, 125.
        ''' </summary>
        Private Sub CreateGradientColors1(ByRef MyColors() As Color, ByVal MyStartColor As Color, ByVal MyEndColor As Color)

            'Get The Start and End Colors.
            Dim r As Integer = CInt(MyStartColor.R And 255)
            Dim g As Integer = CInt(MyStartColor.G)
            Dim b As Integer = CInt(MyStartColor.B)

            Dim ei As Integer = CInt(MyEndColor.R And 255)
            Dim eg As Integer = CInt(MyEndColor.G)
            Dim eb As Integer = CInt(MyEndColor.B)

            Dim r_diff% = CInt((ei - r) / UBound(MyColors))
            Dim g_diff% = CInt((eg - g) / UBound(MyColors))
            Dim b_diff% = CInt((eb - b) / UBound(MyColors))

            'Create The Gradient.
            For i = MyColors.GetLowerBound(0) To MyColors.GetUpperBound(0)

                r = r + r_diff%
                g = g + g_diff%
                b = b + b_diff%

                If r > 255 Then r = 255
                If g > 255 Then g = 255
                If b > 255 Then b = 255

                If r < 0 Then r = 0
                If g < 0 Then g = 0
                If b < 0 Then b = 0

                MyColors(i) = Color.FromArgb(CInt(r), CInt(g), CInt(b))

            Next i

        End Sub

        ''' <summary>
        ''' Color.Equals compares the name and known-color state as well as the ARGB value, so a
        ''' named color such as Color.Red differs from an unnamed color with the same ARGB value and
        ''' still triggers InitialiseDistribution.
        ''' </summary>
        Private Sub RCPLAColor_SelectedColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RCPLAColor.SelectedColorChanged

            If mvarFirstPass = True Then
            Else

                If Me.DistributionMeasure IsNot Nothing Then
                    Dim MyColor As Color = Me.DistributionMeasure.LowColor
                    If MyColor.Equals(RCPLAColor.Color) = False Then
                        Me.InitialiseDistribution()
                    End If
                Else
                    Me.InitialiseDistribution()
                End If

            End If

        End Sub

        ''' <summary>
        ''' Same pattern as the low color picker, comparing DistributionMeasure.HighColor with
        ''' RCPHAColor.
        ''' </summary>
        Private Sub RCPHAColor_SelectedColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RCPHAColor.SelectedColorChanged

            If mvarFirstPass = True Then
            Else

                If Me.DistributionMeasure IsNot Nothing Then
                    Dim MyColor As Color = Me.DistributionMeasure.HighColor
                    If MyColor.Equals(RCPHAColor.Color) = False Then
                        Me.InitialiseDistribution()
                    End If
                Else
                    Me.InitialiseDistribution()
                End If

            End If

        End Sub

        ''' <summary>
        ''' Same pattern again, comparing DistributionMeasure.ReferenceColor with RCPReferenceColor.
        ''' </summary>
        Private Sub RCPReferenceColor_SelectedColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RCPReferenceColor.SelectedColorChanged

            If mvarFirstPass = True Then
            Else

                If Me.DistributionMeasure IsNot Nothing Then
                    Dim MyColor As Color = Me.DistributionMeasure.ReferenceColor
                    If MyColor.Equals(RCPReferenceColor.Color) = False Then
                        Me.InitialiseDistribution()
                    End If
                Else
                    Me.InitialiseDistribution()
                End If

            End If

        End Sub

#End Region

#Region "Range Analysis Functions"

        ''' <summary>
        ''' Sets column 2 of every data row, row 0 being the header, to True with
        ''' mvarIsPreparingRangeGrid raised during the bulk edit, then CheckValues copies the new
        ''' states into each row's DistributionRange. Errors while writing cells are swallowed, and
        ''' the flag is still reset and CheckValues still runs.
        ''' </summary>
        Private Sub OnRBCheckAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBCheckAll.Click
            mvarIsPreparingRangeGrid = True
            Try
                For Row As Integer = 1 To GridRange.Rows.Count - 1
                    GridRange(Row, 2) = True
                Next Row
            Catch ex As Exception
            End Try
            mvarIsPreparingRangeGrid = False
            CheckValues()
        End Sub

        ''' <summary>
        ''' Same as OnRBCheckAll, writing False into every checkbox.
        ''' </summary>
        Private Sub OnRBUncheckAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBUncheckAll.Click
            mvarIsPreparingRangeGrid = True
            Try
                For Row As Integer = 1 To GridRange.Rows.Count - 1
                    GridRange(Row, 2) = False
                Next Row
            Catch ex As Exception
            End Try
            mvarIsPreparingRangeGrid = False
            CheckValues()
        End Sub

        ''' <summary>
        ''' Runs four separate Try blocks so a failure in one stage does not stop the later ones;
        ''' each catch turns Redraw or Repaint back on so the grid or chart is not left frozen. The
        ''' wait cursor and status text are reset only at the very end.
        ''' </summary>
        Private Sub OnRBRun(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBRun.Click
            Me.Cursor = Cursors.WaitCursor
            SetPanelStatus("Preparing the Range Analysis view, please wait...")

            Try

                ' The optional "DataStyle" grid style supplies text alignment and font for every
                ' range style and is also applied to each data cell before
                ' DistributionMeasure.SetStyle runs on it.
                Dim MyStyle As CellStyle = Nothing
                With GridQueryResults
                    If Not .Styles.Item("DataStyle") Is Nothing Then
                        MyStyle = .Styles.Item("DataStyle")
                    End If

                    ''''''' Begin Update
                    .Redraw = False
                    If Not Me.DistributionMeasure Is Nothing Then
                        If Not Me.DistributionMeasure.RangeData Is Nothing Then
                            ' Every old range style is removed and each range's IsFound and Cells
                            ' are reset before any new style is added, so the Cells count later
                            ' written to GridRange column 4 reflects only what happens after this
                            ' reset.
                            If Me.DistributionMeasure.Ranges.Count > 0 Then
                                'Reinitialise styles
                                For Each Range As DistributionRange In Me.DistributionMeasure.Ranges
                                    'Remove linkages between ranges and grid
                                    If Not .Styles.Item(Range.Style.Name) Is Nothing Then
                                        .Styles.Remove(Range.Style.Name)
                                    End If
                                    Range.IsFound = False
                                    Range.Cells.Clear()
                                Next

                                For Each Range As DistributionRange In Me.DistributionMeasure.Ranges
                                    'Add the style
                                    Dim Style As CellStyle = .Styles.Add(Range.Style.Name)
                                    Style.Font = New Font(.Font, FontStyle.Regular)
                                    Style.BackColor = Range.Style.BackColor
                                    Style.ForeColor = Range.Style.ForeColor
                                    Style.TextAlign = TextAlignEnum.RightCenter
                                    Style.Format = Me.DistributionMeasure.QueryMeasure.FormatString
                                    If Not MyStyle Is Nothing Then
                                        Style.TextAlign = MyStyle.TextAlign
                                        Style.Font = MyStyle.Font
                                        MyStyle.Format = Me.DistributionMeasure.QueryMeasure.FormatString
                                    End If
                                Next

                            End If
                        End If
                    End If

                    'Perform styling
                    Dim Row, Col As Integer
                    ' Visits every cell, fixed rows and columns included; only cells whose
                    ' UserData is exactly an ADOMD Cell or a QueryTableCell are styled, and other
                    ' UserData types or empty cells are left as they are.
                    For Row = 0 To .Rows.Count - 1
                        For Col = 0 To .Cols.Count - 1

                            'If the cell contains UserData then set format string
                            If Not .GetUserData(Row, Col) Is Nothing Then

                                'If object is a AdomdClient.Cell
                                Select Case .GetUserData(Row, Col).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)
                                    Case True

                                        'Apply basic style if exists
                                        If Not MyStyle Is Nothing Then
                                            .SetCellStyle(Row, Col, MyStyle)
                                        End If
                                        Me.DistributionMeasure.SetStyle(GridQueryResults, Row, Col, .GetUserData(Row, Col))

                                    Case Else

                                        If .GetUserData(Row, Col).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell) Then
                                            'Apply basic style if exists
                                            If Not MyStyle Is Nothing Then
                                                .SetCellStyle(Row, Col, MyStyle)
                                            End If
                                            Me.DistributionMeasure.SetStyle(GridQueryResults, Row, Col, .GetUserData(Row, Col))
                                        End If

                                End Select

                            End If

                        Next
                    Next
                    .Redraw = True
                End With

            Catch ex As Exception
                GridQueryResults.Redraw = True
            End Try

            Try

                ''''''' Update Range Grid
                ' 1) Properties found
                With GridRange
                    ' Column 4 is zeroed first so rows without a DistributionRange show 0 instead
                    ' of an old count; each range row then shows how many entries its Range.Cells
                    ' holds, and the column is resized to fit.
                    .Redraw = False
                    For Row As Integer = 1 To .Rows.Count - 1
                        .Item(Row, 4) = 0
                        If Not .Rows(Row).UserData Is Nothing AndAlso .Rows(Row).UserData.GetType Is GetType(DistributionRange) Then
                            Dim Range As DistributionRange = DirectCast(.Rows(Row).UserData, DistributionRange)
                            .Item(Row, 4) = Range.Cells.Count
                        End If
                    Next
                    .AutoSizeCol(4)
                    .Redraw = True
                End With

            Catch ex As Exception
                GridRange.Redraw = True
            End Try

            Try

                ''''''' Update Range data
                ' 1) Properties found
                With ChartControl3D
                    ' Bar colors are cleared and both bar formats set to the BarFormatEnum member
                    ' with value 0 before SetStyle is called for each point of the chart's grid
                    ' data with its row, column and value.
                    .Repaint = False
                    With .ChartGroups.Group0.Bar
                        .Colors.Clear()
                        .RowFormat = CType(0, C1.Win.C1Chart3D.BarFormatEnum)
                        .ColumnFormat = CType(0, C1.Win.C1Chart3D.BarFormatEnum)
                    End With
                    ' DirectCast requires the chart's data set to be a Chart3DDataSetGrid;
                    ' anything else throws into the catch, which restores Repaint.
                    Dim MySet As Chart3DDataSetGrid = DirectCast(.ChartGroups.Group0.ChartData.Set, Chart3DDataSetGrid)
                    Dim NewData(,) As Double = MySet.GridData
                    For Row As Integer = NewData.GetLowerBound(0) To NewData.GetUpperBound(0)
                        For Col As Integer = NewData.GetLowerBound(1) To NewData.GetUpperBound(1)
                            Me.DistributionMeasure.SetStyle(Me.ChartControl3D, Row, Col, NewData(Row, Col))
                        Next
                    Next
                    .Repaint = True
                End With

            Catch ex As Exception
                ChartControl3D.Repaint = True
            End Try

            ' The three Prepare calls share one Try, so if one throws the remaining ones are
            ' skipped and the error is swallowed.
            Try
                PrepareRangeGraph()
                PrepareRangeAnalysisGrid()
                PrepareRangeAnalysisGraph()
            Catch ex As Exception
            End Try

            SetPanelStatus("")
            Me.Cursor = Cursors.Default
        End Sub

        ''' <summary>
        ''' MouseRow and MouseCol give the cell under the pointer. Row 0 or less and column 0 or
        ''' less only sync the checks; a click in column 2 selects that cell and flips its Boolean
        ''' by hand, then CheckValues copies the new state into the row's DistributionRange, and
        ''' other columns just call CheckValues.
        ''' </summary>
        Private Sub OnGridRangeMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridRange.MouseUp
            Dim Row As Integer = GridRange.MouseRow
            Dim Col As Integer = GridRange.MouseCol

            ' CheckValues runs before any branch, so the check states are copied into the ranges
            ' even when the pointer is outside the data rows.
            CheckValues()

            If Row <= 0 Then

            ElseIf Col <= 0 Then

            ElseIf Col = 2 Then

                GridRange.Select(Row, Col)
                Dim IsChecked As Boolean = CBool(GridRange.Item(Row, 2))
                GridRange.Item(Row, 2) = Not (IsChecked)
                CheckValues()

            Else
                CheckValues()
            End If

        End Sub

        ''' <summary>
        ''' Copies each data row's column 2 value into its DistributionRange.IsSelected; rows whose
        ''' UserData is not a DistributionRange are skipped, and CBool turns an empty cell into
        ''' False. Any exception ends the loop silently, but mvarIsPreparingRangeGrid is cleared
        ''' afterwards either way.
        ''' </summary>
        Private Sub CheckValues()

            mvarIsPreparingRangeGrid = True
            Try
                For Row As Integer = 1 To GridRange.Rows.Count - 1
                    If Not GridRange.Rows(Row).UserData Is Nothing AndAlso GridRange.Rows(Row).UserData.GetType Is GetType(DistributionRange) Then
                        Dim Range As DistributionRange = DirectCast(GridRange.Rows(Row).UserData, DistributionRange)
                        Range.IsSelected = CBool(GridRange.Item(Row, 2))
                    End If
                Next
            Catch ex As Exception
            End Try
            mvarIsPreparingRangeGrid = False

        End Sub

#End Region


    End Class
End Namespace
