' Two selection-changed handlers copy a combo box choice onto the chart's plot area and then
' record the result in the chart's saved style. Both follow the same path. Each leaves at once
' while mvarFirstPass is True, then walks the chain from mvarIQueryGraph2DStyle down to PlotArea
' and stops at the first Nothing. It then maps the selected item to a value, writes that value to
' the plot area, and reads it back into CPGraph2DPlotArea.CPGraph2DStyle when that object exists.
' The gradient handler maps by list position and the hatch handler by item text. Both read the
' class fields mvarFirstPass and mvarIQueryGraph2DStyle.
Imports GarroTix.DockingManager
Imports CubesPlayerResizeBar
Imports GarroTixAdomdView
Imports GarroTix.Common.Tooltips
Imports C1.Win.C1Chart
Imports GarroTix.CubePlayer
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DockContentGraph2DStyle
    Inherits GarroTix.DockingManager.DockContent

#Region "OnCombo"

    ''' <summary>
    ''' Applies the chosen gradient to the plot area, then stores the plot area's resulting gradient
    ''' in the chart's style settings.
    ''' </summary>
    Private Sub OnComboGradient(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
    CboGradient.SelectedIndexChanged
        ' While mvarFirstPass is True, every selection change is ignored. The chart keeps its
        ' gradient and the saved style keeps its value, so index changes made while the flag is
        ' set leave no trace on either.
        If mvarFirstPass = True Then Exit Sub
        ' Each link of the chain to the plot area is checked in turn. A missing link ends the
        ' handler before anything is applied or saved.
        If mvarIQueryGraph2DStyle Is Nothing Then Exit Sub
        ' The checks must stay in this order because each one reads a member of the object the
        ' line before proved non-Nothing. Testing ChartArea before Chart2DControl would throw a
        ' NullReferenceException whenever the control is absent.
        If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Exit Sub
        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then Exit Sub
        ' Once PlotArea is known to exist, the cases below can write GradientStyle without any
        ' guard of their own.
        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea Is Nothing Then Exit Sub

        ' A negative index means nothing is selected. In that case neither the chart nor the
        ' settings change.
        If Me.CboGradient.SelectedIndex >= 0 Then
            ' The list index is cast straight to GradientStyleEnum, so the combo items must stay
            ' in the same order as the enum's numeric values. For example, the fourth item (index
            ' 3) becomes CType(3, GradientStyleEnum). Indexes above 10 match no case and leave the
            ' gradient unchanged.
            Select Case CboGradient.SelectedIndex
                ' Eleven cases cover indexes 0 through 10 and differ only in the constant passed
                ' to CType. Index 0 becomes CType(0, GradientStyleEnum) and index 10 becomes
                ' CType(10, GradientStyleEnum), so adding a combo item also means adding a
                ' matching case here before it can change the chart.
                Case 0
                    ' Each assignment writes straight to the live plot area, so the chart takes
                    ' the new gradient before the settings are updated below.
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.GradientStyle = _
                        CType(0, C1.Win.C1Chart.GradientStyleEnum)
                Case 1
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.GradientStyle = _
                        CType(1, C1.Win.C1Chart.GradientStyleEnum)
                Case 2
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.GradientStyle = _
                        CType(2, C1.Win.C1Chart.GradientStyleEnum)
                Case 3
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.GradientStyle = _
                        CType(3, C1.Win.C1Chart.GradientStyleEnum)
                Case 4
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.GradientStyle = _
                        CType(4, C1.Win.C1Chart.GradientStyleEnum)
                Case 5
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.GradientStyle = _
                        CType(5, C1.Win.C1Chart.GradientStyleEnum)
                Case 6
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.GradientStyle = _
                        CType(6, C1.Win.C1Chart.GradientStyleEnum)
                Case 7
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.GradientStyle = _
                        CType(7, C1.Win.C1Chart.GradientStyleEnum)
                Case 8
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.GradientStyle = _
                        CType(8, C1.Win.C1Chart.GradientStyleEnum)
                Case 9
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.GradientStyle = _
                        CType(9, C1.Win.C1Chart.GradientStyleEnum)
                ' CType from an Integer to an enum does not check that the number names a defined
                ' member. The value 10 is passed through as is, and how the chart treats it is up
                ' to the library.
                Case 10
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.GradientStyle = _
                        CType(10, C1.Win.C1Chart.GradientStyleEnum)
            End Select

            ' The saved value is read back from the plot area rather than taken from the list
            ' index. Settings therefore always mirror what the chart holds, even when no case
            ' matched and the current gradient is stored again.
            If Not Me.CPGraph2DPlotArea Is Nothing AndAlso _
                Not Me.CPGraph2DPlotArea.CPGraph2DStyle Is Nothing Then
                ' Saving is guarded separately from the chart update. If CPGraph2DPlotArea or its
                ' CPGraph2DStyle is Nothing, the plot area already shows the new gradient but
                ' nothing records it, so chart and settings disagree until a later selection made
                ' while the style object exists.
                Me.CPGraph2DPlotArea.CPGraph2DStyle.Gradient = _
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.GradientStyle
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the chosen hatch pattern to the plot area by matching the selected item's text, then
    ''' stores the plot area's resulting hatch in the chart's style settings.
    ''' </summary>
    Private Sub OnComboHatch(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
    CboHatch.SelectedIndexChanged
        ' The hatch handler repeats the gradient handler's guards in the same order. mvarFirstPass
        ' is tested first, so while it is set the chain of objects below is never read.
        If mvarFirstPass = True Then Exit Sub
        ' mvarIQueryGraph2DStyle is the only route to the chart in both handlers. When it is
        ' Nothing, neither the plot area nor the saved Hatch value is touched.
        If mvarIQueryGraph2DStyle Is Nothing Then Exit Sub
        If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Exit Sub
        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then Exit Sub
        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea Is Nothing Then Exit Sub

        ' A negative index means nothing is selected. In that case neither the chart nor the
        ' settings change.
        If Me.CboHatch.SelectedIndex >= 0 Then
            ' Matching is done on the item text, not its position, so item order is free. The text
            ' of each item must equal one of the strings below, and renaming or translating an
            ' item stops it from matching.
            Dim buffer As String = Me.CboHatch.Items(Me.CboHatch.SelectedIndex)
            ' "None" writes -1 rather than a named HatchStyleEnum member, and that -1 is what gets
            ' saved below.
            If buffer = "None" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = -1
            ElseIf buffer = "BackwardDiagonal" Then
                ' From here each branch tests one exact string and assigns the HatchStyleEnum
                ' member of the same name. The first match ends the chain, and text that matches
                ' no branch leaves HatchStyle as it was.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.BackwardDiagonal
            ElseIf buffer = "Cross" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.Cross
            ElseIf buffer = "DarkDownwardDiagonal" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.DarkDownwardDiagonal
            ElseIf buffer = "DarkHorizontal" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.DarkHorizontal
            ElseIf buffer = "DarkUpwardDiagonal" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.DarkUpwardDiagonal
            ElseIf buffer = "DarkVertical" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.DarkVertical
            ElseIf buffer = "DashedDownwardDiagonal" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.DashedDownwardDiagonal
            ElseIf buffer = "DashedHorizontal" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.DashedHorizontal
            ElseIf buffer = "DashedUpwardDiagonal" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.DashedUpwardDiagonal
            ElseIf buffer = "DashedVertical" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.DashedVertical
            ElseIf buffer = "DiagonalBrick" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.DiagonalBrick
            ElseIf buffer = "Divot" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.Divot
            ElseIf buffer = "DottedDiamond" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.DottedDiamond
            ElseIf buffer = "DottedGrid" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.DottedGrid
            ElseIf buffer = "ForwardDiagonal" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.ForwardDiagonal
            ElseIf buffer = "Horizontal" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.Horizontal
            ElseIf buffer = "Horizontal" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.Horizontal
            ElseIf buffer = "LargeCheckerBoard" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.LargeCheckerBoard
            ElseIf buffer = "LargeConfetti" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.LargeConfetti
            ElseIf buffer = "LightDownwardDiagonal" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.LightDownwardDiagonal
            ElseIf buffer = "LightHorizontal" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.LightHorizontal
            ElseIf buffer = "LightUpwardDiagonal" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.LightUpwardDiagonal
            ElseIf buffer = "LightVertical" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.LightVertical
            ElseIf buffer = "NarrowHorizontal" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.NarrowHorizontal
            ElseIf buffer = "NarrowVertical" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.NarrowVertical
            ElseIf buffer = "OutlinedDiamond" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.OutlinedDiamond
            ElseIf buffer = "Percent05" Then
                ' The Percent branches keep the same rule. Item text "Percent05" sets
                ' HatchStyleEnum.Percent05, and so on up to "Percent90", so the leading zero in
                ' "Percent05" has to appear in the item text as well.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.Percent05
            ElseIf buffer = "Percent10" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.Percent10
            ElseIf buffer = "Percent20" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.Percent20
            ElseIf buffer = "Percent25" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.Percent25
            ElseIf buffer = "Percent30" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.Percent30
            ElseIf buffer = "Percent40" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.Percent40
            ElseIf buffer = "Percent50" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.Percent50
            ElseIf buffer = "Percent60" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.Percent60
            ElseIf buffer = "Percent70" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.Percent70
            ElseIf buffer = "Percent75" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.Percent75
            ElseIf buffer = "Percent80" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.Percent80
            ElseIf buffer = "Percent90" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.Percent90
            ElseIf buffer = "Plaid" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.Plaid
            ElseIf buffer = "Shingle" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.Shingle
            ElseIf buffer = "SmallCheckerBoard" Then
                ' Each branch sets only HatchStyle. Gradient and every other plot area property
                ' keep whatever the other handler or earlier code last wrote.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.SmallCheckerBoard
            ElseIf buffer = "SmallConfetti" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.SmallConfetti
            ElseIf buffer = "SmallGrid" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.SmallGrid
            ElseIf buffer = "SolidDiamond" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.SolidDiamond
            ElseIf buffer = "Sphere" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.Sphere
            ElseIf buffer = "Trellis" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.Trellis
            ElseIf buffer = "Vertical" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.Vertical
            ElseIf buffer = "Wave" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.Wave
            ElseIf buffer = "Weave" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.Weave
            ElseIf buffer = "WideDownwardDiagonal" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.WideDownwardDiagonal
            ElseIf buffer = "WideUpwardDiagonal" Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = _
                    HatchStyleEnum.WideUpwardDiagonal
            ElseIf buffer = "ZigZag" Then
                ' ZigZag is the last branch tested. An item whose text differs from every string
                ' above, for example by a trailing space, falls through with HatchStyle unchanged,
                ' and the read-back below then saves that unchanged value.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle = HatchStyleEnum.ZigZag
            End If

            ' The saved value is read back from the plot area. An unmatched item therefore stores
            ' the hatch already in place, and "None" stores -1.
            If Not Me.CPGraph2DPlotArea Is Nothing AndAlso _
                Not Me.CPGraph2DPlotArea.CPGraph2DStyle Is Nothing Then
                ' As with the gradient, the chart change stands even when CPGraph2DPlotArea or its
                ' style is Nothing. Only the Hatch setting goes unrecorded in that case.
                Me.CPGraph2DPlotArea.CPGraph2DStyle.Hatch = _
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
