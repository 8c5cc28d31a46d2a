' Fills a C1Chart with ABC analysis data taken from a StaticABCAnalysisMeasure and shades the A, B
' and C segments as alarm zones. There are three entry points. PrepareGraphData draws the running
' total of the cell values with A/B/C axis labels. PrepareGraphData2 draws the raw values against
' the left axis and the running total in a second chart group against the right axis.
' PrepareGraphData1 routes the running totals through the 1-based array exposed as Data and
' numbers the points from 1. Each entry point first stores the measure's summary, because
' SetAlarmZones, called last, reads the segment bounds from it, while the axis ranges come from
' the minimum, maximum and total gathered as the cells are read.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.ComponentModel

Imports C1.Win.C1Chart
Imports GarroTix.Utility.GlobalFunctions
Imports GarroTix.Common.Tooltips
Imports GarroTix.BIAnalysis.ABC

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis

  Public Class StaticABCAnalysisGraph2DSegments

    ''' <summary>
    ''' The chart every method draws into; the constructor keeps the caller's reference, so all
    ''' changes land on that control.
    ''' </summary>
    Private mvarChartControl As C1.Win.C1Chart.C1Chart
    ''' <summary>
    ''' Two-dimensional Double array with lower bounds of 1, one row per series and one column per
    ''' point; only PrepareGraphData1 fills it, so it stays Nothing until that runs.
    ''' </summary>
    Private mvarData As System.Array
    ''' <summary>
    ''' Row count of mvarData, set by PrepareGraphData1; it is 1 there because the array is built
    ''' with a single row.
    ''' </summary>
    Private mvarDataSeries As Integer
    ''' <summary>
    ''' Column count of mvarData, equal to the number of cells; SetAxisXForGraph picks its label
    ''' step from it, so it must be set before that method runs.
    ''' </summary>
    Private mvarDataPoints As Integer
    ''' <summary>
    ''' Summary of the last measure drawn; SetAlarmZones and the Y axis maximum in PrepareGraphData
    ''' read the segment values and RunningSum from it.
    ''' </summary>
    Private mvarABCAnalysisSummary As StaticABCAnalysisSummary

    ''' <summary>
    ''' Keeps the given chart, which needs a chart group at index 0 and, for PrepareGraphData2, also
    ''' one at index 1. The counters start at 0 and stay there until PrepareGraphData1 runs.
    ''' </summary>
    Public Sub New(ByRef MyChartControl As C1.Win.C1Chart.C1Chart)
      MyBase.New()
      mvarChartControl = MyChartControl
      mvarDataSeries = 0
      mvarDataPoints = 0
    End Sub

    Public ReadOnly Property Chart2DControl() As C1.Win.C1Chart.C1Chart
      Get
        Chart2DControl = mvarChartControl
      End Get
    End Property

    Public ReadOnly Property StaticABCAnalysisSummary() As StaticABCAnalysisSummary
      Get
        StaticABCAnalysisSummary = mvarABCAnalysisSummary
      End Get
    End Property

    Public ReadOnly Property Data() As System.Array
      Get
        Data = mvarData
      End Get
    End Property

    Private Sub PrepareDataArray(ByVal MyRows As Integer, ByVal MyColumns As Integer)
      ' The old array is dropped rather than cleared, so every call starts from a fresh array
      ' whose cells are all 0.
      If Not mvarData Is Nothing Then mvarData = Nothing

      ' Lower bounds of 1 in both dimensions mean rows run 1..MyRows and columns 1..MyColumns; one
      ' row of 3 cells spans indices (1,1) to (1,3).
      mvarData = System.Array.CreateInstance(GetType(Double), New Integer() {MyRows, MyColumns}, New Integer() {1, 1})
    End Sub

    ''' <summary>
    ''' Draws the running total of the cell values as one series in chart group 0, labels each X
    ''' position with the cell's segment letter and sizes the Y axis to hold both single values and
    ''' running totals, then shades the segments.
    ''' </summary>
    Public Sub PrepareGraphData(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure)
      ' A missing measure, an empty cell list or a missing simulation leaves the chart and the
      ' stored summary untouched.
      If MyABCAnalysisMeasure Is Nothing Then
        Exit Sub
      ElseIf MyABCAnalysisMeasure.StaticABCAnalysisCells.Count <= 0 Then
        Exit Sub
      ElseIf MyABCAnalysisMeasure.StaticABCAnalysisSimulation Is Nothing Then
        Exit Sub
      End If

      '
      'Set the Summary
      mvarABCAnalysisSummary = MyABCAnalysisMeasure.StaticABCAnalysisSummary

      Dim i As Integer             'Track some values
      Dim myCell As StaticABCAnalysisCell
      Dim mySeries As Integer, myPoints As Integer
      Dim myMin As Double = System.Double.MaxValue            'Hold the minimum values
      Dim myMax As Double = System.Double.MinValue            'Hold the maximum values
      Dim mySum As Double = 0         'Hold the sum of all values for the bottom axis

      Dim myDataSeries As ChartDataSeries
      'Prepare data
      mySeries = 0
      myPoints = 0
      mySeries += 1
      myPoints = MyABCAnalysisMeasure.StaticABCAnalysisCells.Count
      ' The series is added before any data is read; series already in group 0 are not removed, so
      ' each call adds one more, and the styling loop below covers them all.
      myDataSeries = Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()

      ' The guard above ensures at least one cell, so each array has one slot per cell, indexed
      ' from 0.
      Dim myArrayDataX(0 To (myPoints - 1)) As Double
      Dim myArrayDataY(0 To (myPoints - 1)) As Double
      Dim myArrayIndex(0 To (myPoints - 1)) As Double
      Dim myArrayRunningSum(0 To (myPoints - 1)) As Double

      For i = 0 To myPoints - 1
        myArrayDataX(i) = i
      Next i

      For i = 0 To myPoints - 1
        myArrayDataY(i) = 0
      Next i

      For i = 0 To myPoints - 1
        myArrayIndex(i) = i
      Next i

      For i = 0 To myPoints - 1
        myArrayRunningSum(i) = 0
      Next i

      i = 0
      For Each myCell In MyABCAnalysisMeasure.StaticABCAnalysisCells
        ' Values below -1.0E+308, such as negative infinity, count as 0, and values above 1.0E+308
        ' are capped there, so each single value stays finite.
        If myCell.Value < -1.0E+308 Then
          myArrayDataY(i) = 0
        Else
          If myCell.Value > 1.0E+308 Then
            myArrayDataY(i) = 1.0E+308
          Else
            myArrayDataY(i) = myCell.Value
          End If
        End If

        ' Min and max track both the single values and the running sums, so the Y axis fits both.
        ' Example: values 5, -3, 2 give running sums 5, 2, 4, so myMin is -3, myMax is 5 and mySum
        ' is 4.
        myMin = Math.Min(myMin, myArrayDataY(i))
        myMax = Math.Max(myMax, myArrayDataY(i))

        mySum += myArrayDataY(i)
        myArrayRunningSum(i) = mySum
        myMin = Math.Min(myMin, mySum)
        myMax = Math.Max(myMax, mySum)

        i += 1
      Next


      '
      'Set the data points for the primary X and Y.
      myDataSeries.X.CopyDataIn(myArrayIndex)
      ' Y gets the running sums against the 0-based indices copied into X just above, so point i
      ' shows the total of cells 0 to i.
      myDataSeries.Y.CopyDataIn(myArrayRunningSum)

      '
      'Clear existing graph
      If Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0 Then Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
      ' Both axes lose their value labels before new ones are added below, so labels from an
      ' earlier call do not remain.
      If Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0 Then Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()

      ' Restyles every series in group 0, older ones included, as a solid red line of thickness 2
      ' without symbols.
      If Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count > 0 Then
        For Each myDataSeries In Chart2DControl.ChartGroups(0).ChartData.SeriesList
          myDataSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
          myDataSeries.LineStyle.Thickness = 2
          myDataSeries.LineStyle.Color = System.Drawing.Color.Red
          myDataSeries.SymbolStyle.Color = System.Drawing.Color.Blue
          myDataSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
          myDataSeries.FillStyle.Color1 = System.Drawing.Color.Red
        Next
      End If

      With Chart2DControl
        With .ChartArea.AxisX
          .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.ValueLabels
          .AutoOrigin = True
          .AutoMajor = True
          .AutoMinor = True
          .AutoMin = True
          .AutoMax = True

          .Thickness = 1
          .TickMajor = TickMarksEnum.Cross
          .TickMinor = TickMarksEnum.None

          .OnTop = False

          .ValueLabels.Clear()

          ' One label per cell at the same 0-based position as its point. The caption is written
          ' first and stays only when the segment type is none of A, B or C; otherwise the letter
          ' replaces it.
          If MyABCAnalysisMeasure.StaticABCAnalysisCells.Count > 0 Then
            Dim myIndex As Integer = 0
            For Each myCell In MyABCAnalysisMeasure.StaticABCAnalysisCells

              Dim myValueLabel As C1.Win.C1Chart.ValueLabel = .ValueLabels.AddNewLabel
              myValueLabel.NumericValue = myIndex
              myValueLabel.Text = myCell.Caption

              Select Case myCell.SegmentType
                Case ABCSegmentTypeEnum.A
                  myValueLabel.Text = "A"
                Case ABCSegmentTypeEnum.B
                  myValueLabel.Text = "B"
                Case ABCSegmentTypeEnum.C
                  myValueLabel.Text = "C"
              End Select
              myIndex += 1
            Next
            .AnnotationRotation = 0
          End If
        End With

        '-- Set the Left Chart with specific properties.
        With .ChartArea.AxisY
          .AnnoMethod = AnnotationMethodEnum.Values
          .AnnoFormat = FormatEnum.General
          .AutoOrigin = True
          .AutoMajor = True
          .AutoMinor = True
          .AutoMin = True
          .AutoMax = False
          .Origin = 0
          .Compass = CompassEnum.East

          .OnTop = False

          ' AutoMax is off so the maximum set here holds. A negative minimum becomes the axis
          ' minimum and turns AutoOrigin off; otherwise the axis starts at 0. In the example above
          ' Min is -3, and Max is the larger of mySum 4 and myMax 5, so 5.
          If myMin < 0 Then
            .Min = myMin
            .AutoOrigin = False
          Else
            .Min = 0
          End If
          If mySum > myMax Then
            .Max = mySum
          Else
            .Max = myMax
          End If

          ' RunningSum from the summary can raise the maximum further, so the axis reaches at
          ' least the upper extent of Zone C.
          If StaticABCAnalysisSummary.RunningSum > .Max Then .Max = StaticABCAnalysisSummary.RunningSum
          ' The format follows whichever end has the larger magnitude; for Max 5 and Min -3 it is
          ' "#,#0.00".
          .AnnoFormatString = ReturnFormatStringOptimised(.Max, .Min)

          .Thickness = 1
          .TickMajor = TickMarksEnum.Cross
          .TickMinor = TickMarksEnum.Cross

          .GridMajor.Visible = False
          .GridMinor.Visible = False
        End With
      End With

      ' Runs last because it reads the summary stored at the start of this method.
      SetAlarmZones(MyABCAnalysisMeasure)
    End Sub

    ''' <summary>
    ''' Draws the raw cell values in group 0 against the left axis and their running total in group
    ''' 1 against the right axis, with captions as X labels, then shades the segments.
    ''' </summary>
    Public Sub PrepareGraphData2(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure)
      If MyABCAnalysisMeasure Is Nothing Then
        Exit Sub
      ElseIf MyABCAnalysisMeasure.StaticABCAnalysisCells.Count <= 0 Then
        Exit Sub
      ElseIf MyABCAnalysisMeasure.StaticABCAnalysisSimulation Is Nothing Then
        Exit Sub
      End If

      '
      'Set the Summary
      mvarABCAnalysisSummary = MyABCAnalysisMeasure.StaticABCAnalysisSummary

      Dim i As Integer             'Track some values
      Dim myCell As StaticABCAnalysisCell
      Dim mySeries As Integer, myPoints As Integer
      Dim myMin As Double = System.Double.MaxValue            'Hold the minimum values
      Dim myMax As Double = System.Double.MinValue            'Hold the maximum values
      Dim mySum As Double = 0         'Hold the sum of all values for the bottom axis

      Dim myDataSeries As ChartDataSeries
      'Prepare data
      mySeries = 0
      myPoints = 0
      mySeries += 1
      myPoints = MyABCAnalysisMeasure.StaticABCAnalysisCells.Count
      myDataSeries = Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
      ' Unlike PrepareGraphData, the running totals are tracked apart from the single values, so
      ' the left axis fits only the values and the right axis fits the totals.
      Dim myRunMax As Double = System.Double.MinValue            'Hold the maximum running total
      Dim myRunMin As Double = System.Double.MaxValue            'Hold the minimum running total

      Dim myArrayDataX(0 To (myPoints - 1)) As Double
      Dim myArrayDataY(0 To (myPoints - 1)) As Double
      Dim myArrayIndex(0 To (myPoints - 1)) As Double
      Dim myArrayRunningSum(0 To (myPoints - 1)) As Double

      For i = 0 To myPoints - 1
        myArrayDataX(i) = i
      Next i

      For i = 0 To myPoints - 1
        myArrayDataY(i) = 0
      Next i

      For i = 0 To myPoints - 1
        myArrayIndex(i) = i
      Next i

      For i = 0 To myPoints - 1
        myArrayRunningSum(i) = 0
      Next i

      i = 0
      For Each myCell In MyABCAnalysisMeasure.StaticABCAnalysisCells
        If myCell.Value < -1.0E+308 Then
          myArrayDataY(i) = 0
        Else
          If myCell.Value > 1.0E+308 Then
            myArrayDataY(i) = 1.0E+308
          Else
            myArrayDataY(i) = myCell.Value
          End If
        End If

        myMin = Math.Min(myMin, myArrayDataY(i))
        myMax = Math.Max(myMax, myArrayDataY(i))

        mySum += myArrayDataY(i)
        myArrayRunningSum(i) = mySum
        myRunMax = Math.Max(myRunMax, mySum)
        myRunMin = Math.Min(myRunMin, mySum)

        i += 1
      Next


      '
      'Set the data points for the primary X and Y.
      myDataSeries.X.CopyDataIn(myArrayDataX)
      ' Group 0 gets X = 0..n-1 and Y = the clamped single values, not the running totals.
      myDataSeries.Y.CopyDataIn(myArrayDataY)

      '
      'Clear existing graph
      If Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0 Then Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
      If Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0 Then Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()

      With Chart2DControl
        With .ChartArea.AxisX
          .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.ValueLabels
          .AutoOrigin = True
          .AutoMajor = True
          .AutoMinor = True
          .AutoMin = True
          .AutoMax = True

          .Thickness = 1
          .TickMajor = TickMarksEnum.Cross
          .TickMinor = TickMarksEnum.None

          .OnTop = False

          .ValueLabels.Clear()

          If MyABCAnalysisMeasure.StaticABCAnalysisCells.Count > 0 Then
            Dim myIndex As Integer = 0
            For Each myCell In MyABCAnalysisMeasure.StaticABCAnalysisCells
              ' Each label carries the cell caption at its 0-based position; no segment letter is
              ' applied here.
              Dim myValueLabel As C1.Win.C1Chart.ValueLabel = .ValueLabels.AddNewLabel
              myValueLabel.NumericValue = myIndex
              myValueLabel.Text = myCell.Caption
              myIndex += 1
            Next
            .AnnotationRotation = 0
          End If
        End With

        '-- Set the Left Chart with specific properties.
        With .ChartArea.AxisY
          .AnnoMethod = AnnotationMethodEnum.Values
          .AnnoFormat = FormatEnum.General
          .AutoOrigin = True
          .AutoMajor = True
          .AutoMinor = True
          .AutoMin = True
          .AutoMax = False
          .Origin = 0
          ' West puts this axis on the left, leaving the east side to AxisY2.
          .Compass = CompassEnum.West

          .OnTop = False

          ' Here the range comes from the single values alone: values 5, -3, 2 give Min -3 and Max
          ' 5.
          If myMin < 0 Then
            .Min = myMin
            .AutoOrigin = False
          Else
            .Min = 0
          End If
          .Max = myMax
          .AnnoFormatString = ReturnFormatStringOptimised(.Max, .Min)

          .Thickness = 1
          .TickMajor = TickMarksEnum.Cross
          .TickMinor = TickMarksEnum.Cross

          .GridMajor.Visible = False
          .GridMinor.Visible = False
        End With

        ' Group 1 becomes a visible XY plot for the running total; its existing series are not
        ' removed, so each call adds one more.
        .ChartGroups(1).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
        .ChartGroups(1).Visible = True

        Dim myDataSeries2 As C1.Win.C1Chart.ChartDataSeries = .ChartGroups(1).ChartData.SeriesList.AddNewSeries()

        ' Uses the same 0-based positions as group 0, so each total lines up with its cell.
        myDataSeries2.X.CopyDataIn(myArrayIndex)
        myDataSeries2.Y.CopyDataIn(myArrayRunningSum)

        'Figure out values to set running sums Right Axis
        .ChartArea.AxisY2.Visible = True
        With .ChartArea.AxisY2
          .AnnoMethod = AnnotationMethodEnum.Values
          .AnnoFormat = FormatEnum.General
          .AutoOrigin = True
          .AutoMajor = True
          .AutoMinor = True
          .AutoMin = True
          .AutoMax = False
          .Origin = 0
          .Compass = CompassEnum.East

          .OnTop = False

          ' The running total falls below 0 only where some cell is negative, and then it may
          ' fall below the smallest cell.
          If myMin < 0 Then
            .Min = Math.Min(myMin, myRunMin)
            .AutoOrigin = False
          Else
            .Min = 0
          End If
          ' The maximum is the largest of the final total, the largest value and the largest
          ' running total. Example: values 4, -6 give running sums 4, -2, so Min is the smaller of
          ' -6 and -2, that is -6, and Max is 4.
          If mySum > myMax Then
            .Max = mySum
          Else
            .Max = myMax
          End If
          If myRunMax > .Max Then .Max = myRunMax

          .AnnoFormatString = ReturnFormatStringOptimised(.Max, .Min)

          .Thickness = 1
          .TickMajor = TickMarksEnum.Cross
          .TickMinor = TickMarksEnum.Cross

        End With
      End With

      SetAlarmZones(MyABCAnalysisMeasure)
    End Sub

    ''' <summary>
    ''' The label format for a value of this size: plain under 1000, thousands under 1000000,
    ''' millions above.
    ''' </summary>
    Private Function ReturnFormatString(ByVal MyValue As Double) As String
        ' Only the size is tested, so a negative value would always fall into the first case;
        ' ReturnFormatStringOptimised passes magnitudes only. Each comma just before the point
        ' divides by 1000, so 25000 shows as "25.00 K" and 2500000 as "2.50 M".
        Select Case True
            Case MyValue < 1000 : Return "#,#0.00"
            Case MyValue < 1000000 : Return "#,#0,.00 K"
            Case Else : Return "#,#0,,.00 M"
        End Select
    End Function

    ''' <summary>
    ''' Chooses the format by whichever end of the range has the larger magnitude. Max 500 with Min
    ''' -2000000 takes the third branch and passes 2000000 for the millions format; Max -10 with Min
    ''' -5000 passes 5000 for thousands; Max 500 with Min -200 falls to the last branch and uses
    ''' 500.
    ''' </summary>
    Public Function ReturnFormatStringOptimised(ByVal Max As Double, ByVal Min As Double) As String
      If Max >= 0 AndAlso Min >= 0 Then
        ReturnFormatStringOptimised = ReturnFormatString(Max)
      ElseIf Min < 0 AndAlso Max < 0 Then
        ReturnFormatStringOptimised = ReturnFormatString(Min * -1)
      ElseIf Min < 0 AndAlso Max >= 0 AndAlso (Min * -1) > Max Then
        ReturnFormatStringOptimised = ReturnFormatString(Min * -1)
      Else
        ReturnFormatStringOptimised = ReturnFormatString(Max)
      End If
    End Function

    ''' <summary>
    ''' Builds a one-row array of running totals in mvarData, draws each row as a series in group 0
    ''' with X running from 1, and numbers the X axis through SetAxisXForGraph.
    ''' </summary>
    Public Sub PrepareGraphData1(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure)
      If MyABCAnalysisMeasure Is Nothing Then
        Exit Sub
      ElseIf MyABCAnalysisMeasure.StaticABCAnalysisCells.Count <= 0 Then
        Exit Sub
      ElseIf MyABCAnalysisMeasure.StaticABCAnalysisSimulation Is Nothing Then
        Exit Sub
      End If

      '
      'Set the Summary
      mvarABCAnalysisSummary = MyABCAnalysisMeasure.StaticABCAnalysisSummary

      Dim y As Integer, x As Integer    'Track some values
      Dim myCell As StaticABCAnalysisCell
      Dim myIndex As Integer, myMeasures As Integer
      Dim mySum As Double = 0         'Hold the sum of all values

      'Prepare data
      myMeasures = 0
      myIndex = 0
      myMeasures += 1
      myIndex = MyABCAnalysisMeasure.StaticABCAnalysisCells.Count

      ' myMeasures is 1 here, so the array has a single row with one column per cell; myIndex is
      ' reused below as a 0-based position.
      PrepareDataArray(myMeasures, myIndex)
      mySum = 0
      For Each myCell In MyABCAnalysisMeasure.StaticABCAnalysisCells
        myMeasures = 1
        ' x starts at 0 and is raised before each write, so cells land in columns 1 to Count, with
        ' the same clamping as the other methods. Values 5, -3, 2 store 5, 2, 4.
        x += 1
        If myCell.Value < -1.0E+308 Then
          mySum += 0
        Else
          If myCell.Value > 1.0E+308 Then
            mySum += 1.0E+308
          Else
            mySum += myCell.Value
          End If
        End If
        mvarData.SetValue(mySum, myMeasures, x)
      Next

      '
      'Check where to end the loop?
      If Data Is Nothing Then
        Exit Sub
      Else
        If Not Data.Rank = 2 Then Exit Sub
      End If

      ' The counts come from the array bounds: one series and Count points. They must be set
      ' before SetAxisXForGraph runs below.
      mvarDataSeries = Data.GetUpperBound(0) - Data.GetLowerBound(0) + 1
      mvarDataPoints = Data.GetUpperBound(1) - Data.GetLowerBound(1) + 1

      Dim myDataSeries As ChartDataSeries

      'Clear existing graph
      If Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0 Then Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
      If Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0 Then Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()

      'Set the chart type
      Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot

      Dim DataX() As Double
      Dim DataY() As Double
      ' One series per array row. X runs 1..n here, unlike the 0-based X of the other methods,
      ' which matches the labels SetAxisXForGraph places at 1..n.
      For y = 1 To mvarDataSeries
        myDataSeries = Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
        ReDim DataX(0 To mvarDataPoints - 1)
        ReDim DataY(0 To mvarDataPoints - 1)
        For x = 1 To mvarDataPoints
          DataX(x - 1) = x
        Next x
        myIndex = 0
        ' Data keeps lower bounds of 1, so its columns are walked by their own bounds while
        ' myIndex fills the 0-based DataY.
        For x = Data.GetLowerBound(1) To Data.GetUpperBound(1)
          DataY(myIndex) = CDbl(Data.GetValue(y, x))
          myIndex += 1
        Next x
        '
        'Set the data points.
        myDataSeries.X.CopyDataIn(DataX)
        myDataSeries.Y.CopyDataIn(DataY)
      Next y

      If Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count > 0 Then
        For Each myDataSeries In Chart2DControl.ChartGroups(0).ChartData.SeriesList
          myDataSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
          myDataSeries.LineStyle.Thickness = 2
          myDataSeries.LineStyle.Color = System.Drawing.Color.Red
          myDataSeries.SymbolStyle.Color = System.Drawing.Color.Blue
          myDataSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
          myDataSeries.FillStyle.Color1 = System.Drawing.Color.Red
        Next
      End If

      ' The axes are set after the series exist, and the X labels depend on mvarDataPoints
      ' computed above.
      SetAxisXForGraph()
      SetAxisYForGraph()

      SetAlarmZones(MyABCAnalysisMeasure)
    End Sub

    ''' <summary>
    ''' Rebuilds the X axis labels for positions 1 to mvarDataPoints, leaving most of them blank
    ''' when there are many points.
    ''' </summary>
    Private Sub SetAxisXForGraph()
      With Chart2DControl.ChartArea.AxisX
        .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.ValueLabels
        .AutoOrigin = True
        .AutoMajor = True
        .AutoMinor = True
        .AutoMin = True
        .AutoMax = True

        .Thickness = 1
        .TickMajor = TickMarksEnum.Cross
        .TickMinor = TickMarksEnum.None

        .OnTop = False

        .ValueLabels.Clear()
        .Min = 0

        Dim i As Integer
        Dim myValueLabel As C1.Win.C1Chart.ValueLabel
        ' A label is still added for every point, but only one per step gets text, so the axis
        ' stays readable. The step is 10000 above 100000 points, 1000 above 10000, 100 above 1000,
        ' 50 above 500 and 10 above 30. For example, 200 points use step 10 and show 20 labels,
        ' "10" to "200".
        If mvarDataPoints > 100000 Then
          Dim myRecords As Integer = 0
          Dim myRowNumber As Integer = 0
          For i = 0 To mvarDataPoints - 1
            myRecords += 1
            myValueLabel = .ValueLabels.AddNewLabel
            myValueLabel.NumericValue = i + 1
            myValueLabel.Text = (i + 1).ToString

            ' myRecords counts labels since the last shown one. When it reaches the step, that
            ' label shows the step times the number of steps so far, and counting starts again.
            If myRecords >= 10000 Then
              myRecords = 0
              myRowNumber += 1
              myValueLabel.Text = (myRowNumber * 10000).ToString
            Else
              myValueLabel.Text = ""
            End If
          Next i
        ElseIf mvarDataPoints > 10000 Then
          Dim myRecords As Integer = 0
          Dim myRowNumber As Integer = 0
          For i = 0 To mvarDataPoints - 1
            myRecords += 1
            myValueLabel = .ValueLabels.AddNewLabel
            myValueLabel.NumericValue = i + 1
            myValueLabel.Text = (i + 1).ToString

            If myRecords >= 1000 Then
              myRecords = 0
              myRowNumber += 1
              myValueLabel.Text = (myRowNumber * 1000).ToString
            Else
              myValueLabel.Text = ""
            End If
          Next i
        ElseIf mvarDataPoints > 1000 Then
          Dim myRecords As Integer = 0
          Dim myRowNumber As Integer = 0
          For i = 0 To mvarDataPoints - 1
            myRecords += 1
            myValueLabel = .ValueLabels.AddNewLabel
            myValueLabel.NumericValue = i + 1
            myValueLabel.Text = (i + 1).ToString

            If myRecords >= 100 Then
              myRecords = 0
              myRowNumber += 1
              myValueLabel.Text = (myRowNumber * 100).ToString
            Else
              myValueLabel.Text = ""
            End If
          Next i
        ElseIf mvarDataPoints > 500 Then
          Dim myRecords As Integer = 0
          Dim myRowNumber As Integer = 0
          For i = 0 To mvarDataPoints - 1
            myRecords += 1
            myValueLabel = .ValueLabels.AddNewLabel
            myValueLabel.NumericValue = i + 1
            myValueLabel.Text = (i + 1).ToString

            If myRecords >= 50 Then
              myRecords = 0
              myRowNumber += 1
              myValueLabel.Text = (myRowNumber * 50).ToString
            Else
              myValueLabel.Text = ""
            End If
          Next i
        ElseIf mvarDataPoints > 30 Then
          Dim myRecords As Integer = 0
          Dim myRowNumber As Integer = 0
          For i = 0 To mvarDataPoints - 1
            myRecords += 1
            myValueLabel = .ValueLabels.AddNewLabel
            myValueLabel.NumericValue = i + 1
            myValueLabel.Text = (i + 1).ToString

            If myRecords >= 10 Then
              myRecords = 0
              myRowNumber += 1
              myValueLabel.Text = (myRowNumber * 10).ToString
            Else
              myValueLabel.Text = ""
            End If
          Next i
        Else
          ' With 30 points or fewer, every label shows its own number.
          For i = 0 To mvarDataPoints - 1
            myValueLabel = .ValueLabels.AddNewLabel
            myValueLabel.NumericValue = i + 1
            myValueLabel.Text = (i + 1).ToString
          Next
        End If
        .AnnotationRotation = 0
      End With
    End Sub

    ''' <summary>
    ''' Puts the Y axis on the right with its minimum set to 0 and an automatic top, and shows
    ''' values in the .NET "n" number format with group separators.
    ''' </summary>
    Private Sub SetAxisYForGraph()
      With Chart2DControl.ChartArea.AxisY
        .AnnoMethod = AnnotationMethodEnum.Values
        .AnnoFormat = FormatEnum.General
        .AutoOrigin = True
        .AutoMajor = True
        .AutoMinor = True
        .AutoMin = True
        .AutoMax = True
        .Origin = 0
        .Compass = CompassEnum.East

        .Min = 0
        .AnnoFormatString = "n"

        .Thickness = 1
        .TickMajor = TickMarksEnum.Cross
        .TickMinor = TickMarksEnum.Cross
      End With
    End Sub

    ''' <summary>
    ''' Reads the summary through StaticABCAnalysisSummary, so each caller must set
    ''' mvarABCAnalysisSummary first. Zone A is always drawn, while B and C are drawn only when
    ''' their segment has members. Each zone starts where the previous one ends. For example,
    ''' A = 70, B = 20 and RunningSum = 100 give A 0–70, B 70–90 and C 90–100.
    ''' </summary>
    Private Sub SetAlarmZones(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure)
      With Chart2DControl
        'Remove previous Zones
        If Not .ChartArea.PlotArea.AlarmZones Is Nothing AndAlso .ChartArea.PlotArea.AlarmZones.Count > 0 Then
          .ChartArea.PlotArea.AlarmZones.Clear()
        End If

        Dim z As C1.Win.C1Chart.AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
        z.Name = "Zone A"
        z.Visible = True
        z.PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
        z.ForeColor = System.Drawing.Color.White
        z.BackColor = MyABCAnalysisMeasure.BackColorA
        z.LowerExtent = 0
        z.UpperExtent = StaticABCAnalysisSummary.SegmentValue_A

        ' SegmentNumber_B decides whether B is drawn, while its extent comes from SegmentValue_B.
        If StaticABCAnalysisSummary.SegmentNumber_B > 0 Then
          z = .ChartArea.PlotArea.AlarmZones.AddNewZone()
          z.Name = "Zone B"
          z.Visible = True
          z.PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
          z.ForeColor = System.Drawing.Color.White
          z.BackColor = MyABCAnalysisMeasure.BackColorB
          z.LowerExtent = StaticABCAnalysisSummary.SegmentValue_A
          z.UpperExtent = StaticABCAnalysisSummary.SegmentValue_A + StaticABCAnalysisSummary.SegmentValue_B
        End If

        If StaticABCAnalysisSummary.SegmentNumber_C > 0 Then
          z = .ChartArea.PlotArea.AlarmZones.AddNewZone()
          z.Name = "Zone C"
          z.Visible = True
          z.PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
          z.ForeColor = System.Drawing.Color.White
          z.BackColor = MyABCAnalysisMeasure.BackColorC
          ' C starts at A plus B taken from the summary values, so it begins there even when Zone
          ' B was skipped.
          z.LowerExtent = StaticABCAnalysisSummary.SegmentValue_A + StaticABCAnalysisSummary.SegmentValue_B
          z.UpperExtent = StaticABCAnalysisSummary.RunningSum
        End If
      End With
    End Sub

  End Class

End Namespace
