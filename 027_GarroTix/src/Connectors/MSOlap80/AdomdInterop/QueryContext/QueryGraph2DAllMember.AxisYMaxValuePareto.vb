' Sets Y-axis ranges for a two-group Pareto chart by reading the maximum and minimum Y of chart
' groups 0 and 1 and padding them by twenty percent. Group 0 fills the plain range fields and
' group 1 fills the Series1 fields, each scaled on its own.
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryGraph2DAllMember
    Inherits BaseObject

    'local copy

    Private Sub FindAxisYMaxValue_Pareto()
        Dim ChartData1Y, ChartData1X, ChartData0Y, ChartData0X As Double

        'Get the MaxY Value
        Try
            ChartData0Y = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MaxY
            ChartData0X = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MinY

            ' When both values are positive, the axis floor stays at zero; for example, MaxY 50
            ' and MinY 10 give a range of 0 to 60.
            If ChartData0Y > 0 AndAlso ChartData0X > 0 Then
                mvarMinY = 0
                mvarMaxY = ChartData0Y * 1.2

                mvarStackedMaxY = ChartData0Y * 1.2
            ElseIf ChartData0Y <= 0 AndAlso ChartData0X <= 0 Then
                mvarMaxY = 0
                mvarMinY = ChartData0X * 1.2

                mvarStackedMinY = ChartData0X * 1.2
            Else
                ' With mixed signs, both ends are padded, so MaxY 50 and MinY -10 give a range of
                ' -12 to 60.
                mvarMinY = ChartData0X * 1.2
                mvarMaxY = ChartData0Y * 1.2

                mvarStackedMaxY = ChartData0Y * 1.2
                mvarStackedMinY = ChartData0X * 1.2
            End If

            ' Group 1 follows the same three cases; any exception from here on keeps the group 0
            ' values already set and skips the rest.
            ChartData1Y = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.MaxY
            ChartData1X = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.MinY

            If ChartData1Y > 0 AndAlso ChartData1X > 0 Then
                mvarMinY_Series1 = 0
                mvarMaxY_Series1 = ChartData1Y * 1.2
                mvarStackedMaxY_Series1 = ChartData1Y * 1.2
            ElseIf ChartData1Y <= 0 AndAlso ChartData1X <= 0 Then
                mvarMaxY_Series1 = 0
                mvarMinY_Series1 = ChartData1X * 1.2
                mvarStackedMinY_Series1 = ChartData1X * 1.2
            Else
                mvarMinY_Series1 = ChartData1X * 1.2
                mvarMaxY_Series1 = ChartData1Y * 1.2
                mvarStackedMaxY_Series1 = ChartData1Y * 1.2
                mvarStackedMinY_Series1 = ChartData1X * 1.2
            End If

        Catch ex As Exception
        End Try
    End Sub


End Class
End Namespace
