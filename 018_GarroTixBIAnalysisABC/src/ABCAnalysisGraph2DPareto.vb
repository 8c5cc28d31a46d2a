Option Strict On
Imports C1.Win.C1Chart
Imports GarroTix.Common

''' <summary>
''' Defines methods and properties for ABCAnalysisGraph2DPareto.
''' </summary>
''' <remarks></remarks>
Public Class ABCAnalysisGraph2DPareto
    ''' <summary>
    ''' Chart group 0 holds the percentage bars and chart group 1 holds the cumulative line, the
    ''' labels and the secondary Y axis.
    ''' </summary>
    Dim mvarChartControl As C1Chart
    ''' <summary>
    ''' This is a 1-based [1, N] array of each node's percentage of ParentSum, shown as bars.
    ''' </summary>
    Dim mvarData As System.Array
    ''' <summary>
    ''' This is a 1-based [1, N] array of the running cumulative percentage of ParentSum, shown as
    ''' the line and its labels.
    ''' </summary>
    Dim mvarData1 As System.Array
    ''' <summary>
    ''' This is the number of rows in the data arrays. It is always 1 after PrepareGraphData.
    ''' </summary>
    Dim mvarDataSeries As Integer
    ''' <summary>
    ''' This is the number of nodes. SetAxisXForGraph and the label loop read it, so it must be set
    ''' before they run.
    ''' </summary>
    Dim mvarDataPoints As Integer
    Dim mvarABCAnalysisSummary As ABCAnalysisSummary

    ''' <summary>
    ''' Construct an ABCAnalysisGraph2DPareto object.
    ''' </summary>
    ''' <param name="MyChartControl"> reference variable on C1Chart object, we need this object in order to draw Pareto Graph, for example this.C1Chart1 where C1Chart1 is defined in GUI design phase.</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef MyChartControl As C1Chart)
        mvarChartControl = MyChartControl
        mvarDataSeries = 0
        mvarDataPoints = 0
    End Sub

    ''' <summary>
    ''' Retrieving the C1Chart object used for showing Pareto Graph
    ''' </summary>
    ''' <value>Return C1Chart object.</value>
    ''' <remarks></remarks>
    Public ReadOnly Property Chart2DControl() As C1Chart
        Get
            Chart2DControl = mvarChartControl
        End Get
    End Property

    ''' <summary>
    ''' Defines the collection in which data can be stored for showing data on pareto graph.
    ''' </summary>
    ''' <value>System.Array type array is returned.</value>
    ''' <remarks></remarks>
    Public ReadOnly Property Data() As System.Array
        Get
            Data = mvarData
        End Get
    End Property

    ''' <summary>
    ''' Defines the collection in which data can be stored for showing data on pareto graph.
    ''' </summary>
    ''' <value>System.Array type array is returned.</value>
    ''' <remarks></remarks>
    Public ReadOnly Property Data1() As System.Array
        Get
            Data1 = mvarData1
        End Get
    End Property

    ''' <summary>
    ''' PrepareDataArray will create the Data array which will be used for storing data several selected Category.
    ''' </summary>
    ''' <param name="MyRows">Rows represent on which row data has to be stored.</param>
    ''' <param name="MyColumns">Columns represent on which column data has to be stored.</param>
    ''' <remarks></remarks>
    Private Sub PrepareDataArray(ByVal MyRows As Integer, ByVal MyColumns As Integer)
        If Not mvarData Is Nothing Then
            mvarData = Nothing
        End If

        Dim lb() As Integer
        Dim ub() As Integer
        ReDim ub(1)
        ub(0) = MyRows
        ub(1) = MyColumns
        ReDim lb(1)
        lb(0) = 1
        lb(1) = 1
        ' The array is double-typed with both lower bounds at 1. For 1 row and 3 nodes the valid
        ' cells are (1,1) to (1,3).
        mvarData = System.Array.CreateInstance(GetType(System.Double), ub, lb)

    End Sub
    ''' <summary>
    ''' PrepareDataArray will create the Data array which will be used for storing data several selected Category.
    ''' </summary>
    ''' <param name="MyRows">Rows represent on which row data has to be stored.</param>
    ''' <param name="MyColumns">Columns represent on which column data has to be stored.</param>
    ''' <remarks></remarks>
    Private Sub PrepareCumulativeDataArray(ByVal MyRows As Integer, ByVal MyColumns As Integer)
        If Not mvarData1 Is Nothing Then
            mvarData1 = Nothing
        End If

        Dim lb() As Integer
        Dim ub() As Integer
        ReDim ub(1)
        ub(0) = MyRows
        ub(1) = MyColumns
        ReDim lb(1)
        lb(0) = 1
        lb(1) = 1
        ' This has the same shape as mvarData, so both series can be walked with the same column
        ' indexes.
        mvarData1 = System.Array.CreateInstance(GetType(System.Double), ub, lb)

    End Sub
    ''' <summary>
    ''' PrepareGraphData will prepare the graph data for showing collection of categories on Pareto graph.
    ''' </summary>
    ''' <param name="MyABCAnalysisLevel">ABC analysis data rows.</param>
    ''' <param name="MyABCAnalysisSummary">ABC analysis summary values.</param>
    ''' <remarks></remarks>
    Public Sub PrepareGraphData(ByRef MyABCAnalysisLevel As ABCAnalysisLevel, ByRef MyABCAnalysisSummary As ABCAnalysisSummary)
        Dim ColumnCounter As Integer
        Dim MyABCAnalysisRow As ABCAnalysisNode
        Dim RowCounter As Integer
        Dim Col As Integer
        Dim MyRows As Integer
        Dim MyColumns As Integer
        Dim MyTotal As Double
        'If the MyABCAnalysisLevel is Nothing...
        If MyABCAnalysisLevel Is Nothing Then Exit Sub
        'If the ABCAnalysisNodes of the passed level is Nothing...
        If MyABCAnalysisLevel.ABCAnalysisNodes Is Nothing Then Exit Sub
        'If the Count of ABCAnalysisNodes of the passed level is equals to 0...
        If MyABCAnalysisLevel.ABCAnalysisNodes.Count <= 0 Then Exit Sub
        'define the mySummaryBalance for the graph
        mvarABCAnalysisSummary = MyABCAnalysisSummary
        'There is a single data row, so the row count will be incremented by 1
        MyRows = 0
        'The total of columns is the number of rows within the ABCAnalysisLevel
        MyColumns = 0
        ' There is always exactly one data row. Each node becomes one column.
        MyRows = MyRows + 1
        MyColumns = MyABCAnalysisLevel.ABCAnalysisNodes.Count
        'Creating a data array for holding the data to be charted
        ' the data arrays are 1 based - not zero
        PrepareDataArray(MyRows, MyColumns)
        PrepareCumulativeDataArray(MyRows, MyColumns)

        ' MyTotal is the running sum of the node values in collection order. The cumulative line
        ' is only a Pareto curve if the nodes are already sorted by descending value.
        MyTotal = 0

        For Each MyABCAnalysisRow In MyABCAnalysisLevel.ABCAnalysisNodes
            'This is actually row number 1

            RowCounter = 1
            ' ColumnCounter starts at 0 as a VB local, so the first node lands in column 1.
            ColumnCounter = ColumnCounter + 1
            'set a default value of zero for the Data Array Value
            mvarData.SetValue(0.0R, RowCounter, ColumnCounter)
            ' Every cell starts at 0 so that skipped cases below still leave a plottable value.
            mvarData1.SetValue(0.0R, RowCounter, ColumnCounter)

            If Not MyABCAnalysisRow.Value = 0 Then
                ' Values below -1.0E+308 add nothing, and values above 1.0E+308 add exactly
                ' 1.0E+308. A single huge node therefore cannot push the sum to infinity.
                If MyABCAnalysisRow.Value < -1.0E+308 Then
                    MyTotal = MyTotal + 0
                ElseIf MyABCAnalysisRow.Value > 1.0E+308 Then
                    MyTotal = MyTotal + 1.0E+308
                Else
                    MyTotal = MyTotal + MyABCAnalysisRow.Value
                End If
            Else
                MyTotal = MyTotal + 0
            End If

            ' The bar stays 0 when the node value or ParentSum is 0, which avoids a division by
            ' zero. For example, ParentSum 200 and values 100, 60, 40 give bars of 50, 30 and 20.
            If MyABCAnalysisRow.Value = 0 OrElse mvarABCAnalysisSummary.ParentSum = 0 Then
            Else
                mvarData.SetValue(100 * (MyABCAnalysisRow.Value / mvarABCAnalysisSummary.ParentSum), RowCounter, ColumnCounter)
            End If

            ' With the same example, the cumulative line is 50, 80 and 100. It stays 0 while the
            ' running total is 0 or when ParentSum is 0.
            If MyTotal = 0 OrElse mvarABCAnalysisSummary.ParentSum = 0 Then
            Else
                mvarData1.SetValue(100 * (MyTotal / mvarABCAnalysisSummary.ParentSum), RowCounter, ColumnCounter)
            End If


        Next
        If Data Is Nothing Then Exit Sub
        If Not Data.Rank = 2 Then Exit Sub

        ' Because of the arrays built above, this gives 1 series and one point per node.
        mvarDataSeries = Data.GetUpperBound(0) - Data.GetLowerBound(0) + 1
        mvarDataPoints = Data.GetUpperBound(1) - Data.GetLowerBound(1) + 1

        ' Value labels left over from an earlier call are cleared before new ones are added.
        If Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0 Then _
        Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()

        If Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0 Then _
        Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()

        ' Series from an earlier call are removed from group 0 before the new ones are appended.
        ' The styling loop below styles all of them.
        Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Bar
        Chart2DControl.ChartGroups(0).ChartData.SeriesList.Clear()
        For RowCounter = 1 To mvarDataSeries

            'Create a new chart series to add the associated dataseries data to
            'build a datapoint array and dataseries array to assign all the points to the series
            Dim myChartDataSeries As ChartDataSeries = Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries
            'create a data point array for the x values
            Dim _X() As Double
            'create a data point array for the appropriate Y value array,
            Dim _Y() As Double
            'the new dimension is sized at  - 1 as arrays are 0 based
            ReDim _X(mvarDataPoints - 1)
            ' The X values are the column numbers 1 to N, which match the value labels on the X
            ' axis.
            ReDim _Y(mvarDataPoints - 1)

            'we need this to build up our series of X values which represent colum number
            For ColumnCounter = 1 To mvarDataPoints
                'loop through the total available columns and assign them to the X array
                'as the X array is zero based - minus 1
                _X(ColumnCounter - 1) = ColumnCounter
            Next

            'build the Y array from the mvardata array to assign to the current dataseries
            Col = 0
            ' get the Ubound from the second dimension of the mvardata array with the number of columns for that array
            For ColumnCounter = mvarData.GetLowerBound(1) To mvarData.GetUpperBound(1)
                ' Col maps the 1-based array columns onto the 0-based _Y array.
                _Y(Col) = CDbl(mvarData.GetValue(RowCounter, ColumnCounter))
                Col = Col + 1

            Next
            'assign the data points to the current series of data
            myChartDataSeries.X.CopyDataIn(_X)
            myChartDataSeries.Y.CopyDataIn(_Y)
        Next
        If Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count > 0 Then
            For Each crs As ChartDataSeries In Chart2DControl.ChartGroups(0).ChartData.SeriesList
                'default properties applied to the bar series
                With crs
                    .FillStyle.FillType = FillTypeEnum.Gradient
                    .FillStyle.GradientStyle = GradientStyleEnum.VerticalCenter
                    .FillStyle.Color1 = Color.LightSteelBlue
                    .FillStyle.Color2 = Color.WhiteSmoke
                    .LineStyle.Color = Color.SteelBlue
                    .SymbolStyle.Color = Color.SteelBlue

                End With
            Next
        End If

        ' This must run after mvarDataPoints has been set from Data, because it creates one label
        ' for each point.
        Call SetAxisXForGraph(MyABCAnalysisLevel)
        Call SetAxisYForGraph()

        If Data1 Is Nothing Then Exit Sub
        If Not Data1.Rank = 2 Then Exit Sub

        ' This is recomputed from Data1. It has the same size as Data because both were prepared
        ' with the same rows and columns.
        mvarDataSeries = Data1.GetUpperBound(0) - Data1.GetLowerBound(0) + 1
        mvarDataPoints = Data1.GetUpperBound(1) - Data1.GetLowerBound(1) + 1

        ' Group 1 is made visible here. It draws the cumulative percentages over the bars.
        Chart2DControl.ChartGroups(1).ChartType = Chart2DTypeEnum.XYPlot
        Chart2DControl.ChartGroups(1).Visible = True
        Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()

        If Chart2DControl.ChartArea.AxisY2.ValueLabels.Count > 0 Then _
        Chart2DControl.ChartArea.AxisY2.ValueLabels.Clear()

        For RowCounter = 1 To mvarDataSeries

            'Create a new chart series to add the associated dataseries data to
            'build a datapoint array and dataseries array to assign all the points to the series
            Dim myChartDataSeries As ChartDataSeries = Chart2DControl.ChartGroups(1).ChartData.SeriesList.AddNewSeries
            'create a data point array for the x values
            Dim _X() As Double
            'create a data point array for the appropriate Y value array,
            Dim _Y() As Double
            'the new dimension is sized at  - 1 as arrays are 0 based
            ReDim _X(mvarDataPoints - 1)
            ReDim _Y(mvarDataPoints - 1)

            'we need this to build up our series of X values which represent colum number
            For ColumnCounter = 1 To mvarDataPoints
                'loop through the total available columns and assign them to the X array
                'as the X array is zero based - minus 1
                _X(ColumnCounter - 1) = ColumnCounter
            Next

            'build the Y array from the Data1 array to assign to the current dataseries
            Col = 0
            ' get the Ubound from the second dimension of the Data1 array with the number of columns for that array
            For ColumnCounter = Data1.GetLowerBound(1) To Data1.GetUpperBound(1)
                ' Data1 is read through the property, which returns the same array as mvarData1.
                _Y(Col) = CDbl(Data1.GetValue(RowCounter, ColumnCounter))
                Col = Col + 1

            Next
            'assign the data points to the current series of data
            myChartDataSeries.X.CopyDataIn(_X)
            myChartDataSeries.Y.CopyDataIn(_Y)
        Next

        If Chart2DControl.ChartGroups(1).ChartData.SeriesList.Count > 0 Then
            For Each crs As ChartDataSeries In Chart2DControl.ChartGroups(1).ChartData.SeriesList
                With crs
                    .LineStyle.Pattern = LinePatternEnum.Solid ' Line pattern.
                    .LineStyle.Thickness = 1                 ' Line thickness.
                    .LineStyle.Color = Color.LightGray               ' Line color.
                    .SymbolStyle.Color = Color.Gold          ' Symbol color.
                    .SymbolStyle.Shape = SymbolShapeEnum.Diamond ' Symbol shape.
                    .FillStyle.Color1 = Color.SkyBlue
                End With
            Next
        End If

        ' This configures AxisY2, the axis for the cumulative line. No maximum is fixed here,
        ' unlike the bar axis.
        Call SetAxisY1ForGraph()

        ' Any exception while building the labels is caught and ignored. The bars and line are
        ' already drawn, so only the labels are lost.
        Try

            If Not Chart2DControl.ChartLabels Is Nothing Then
                If Not Chart2DControl.ChartLabels.LabelsCollection Is Nothing Then
                    ' Old labels are cleared so that repeated calls do not stack them.
                    Chart2DControl.ChartLabels.LabelsCollection.Clear()
                End If
            End If

            If Not Data1 Is Nothing Then
                ' This creates one label for each point, counted from 0 for PointIndex.
                For RowCounter = 0 To mvarDataPoints - 1
                    If RowCounter < Data1.Length Then
                        Dim Label As Label = Chart2DControl.ChartLabels.LabelsCollection.AddNewLabel
                        ' The 0-based point index is shifted to the 1-based column of Data1. A
                        ' value of 80 shows as "80.00%".
                        Label.Text = FormatNumber(Data1.GetValue(1, RowCounter + 1), 2, TriState.True, TriState.False, TriState.True) & "%"
                        Label.Compass = LabelCompassEnum.South
                        Label.AttachMethod = AttachMethodEnum.DataIndex
                        ' Group 1, series 0 attaches each label to the cumulative line rather than
                        ' to the bars.
                        Label.AttachMethodData.GroupIndex = 1
                        Label.AttachMethodData.PointIndex = RowCounter
                        Label.AttachMethodData.SeriesIndex = 0
                        Label.Offset = 0
                        Label.Connected = False
                        Label.Style.Font = New System.Drawing.Font("Tahoma", 8, System.Drawing.FontStyle.Regular)
                        Label.Style.ForeColor = System.Drawing.Color.Green
                        Label.Visible = True
                    End If

                Next
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' SetAxisXForGraph will set all the properties for x axis label on the chart.
    ''' </summary>
    ''' <param name="MyABCAnalysisLevel"></param>
    ''' <remarks></remarks>
    Private Sub SetAxisXForGraph(ByRef MyABCAnalysisLevel As ABCAnalysisLevel)
        With Chart2DControl.ChartArea.AxisX
            .AnnoMethod = AnnotationMethodEnum.ValueLabels
            .AutoOrigin = True            ' Automatically compute the origin.
            .AutoMajor = True             ' Automatically compute grid spacing.
            .AutoMinor = True             ' Automatically compute tick spacing.
            .AutoMin = True               ' Automatically compute minimum.
            .AutoMax = True               ' Automatically compute maximum.
            .Thickness = 1                ' Axis line thickness.
            .TickMajor = TickMarksEnum.Outside
            .TickMinor = TickMarksEnum.None
            .OnTop = False
            ' Labels from an earlier call are cleared so that the axis only lists the current
            ' nodes.
            .ValueLabels.Clear() ' just to make sure nothing is left in here

            .Min = 0.0#                     ' Minimum value.

            'go through the datapoints and label the items as numbers
            For ColumnCounter As Integer = 0 To mvarDataPoints - 1
                Dim myvaluelabel As ValueLabel = .ValueLabels.AddNewLabel
                ' NumericValue must match the X values 1 to N given to the series, or the labels
                ' will not line up with the bars.
                myvaluelabel.NumericValue = ColumnCounter + 1
                myvaluelabel.Text = "Node " & (ColumnCounter + 1).ToString
            Next

            .AnnotationRotation = 0

        End With

    End Sub
    ''' <summary>
    ''' SetAxisYForGraph will set all the properties for y axis label on the chart.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetAxisYForGraph()
        With Chart2DControl.ChartArea.AxisY
            .AnnoMethod = AnnotationMethodEnum.Values
            .AnnoFormat = FormatEnum.NumericGeneral
            .AutoOrigin = True            ' Automatically compute the origin.
            .AutoMajor = True             ' Automatically compute grid spacing.
            .AutoMinor = True             ' Automatically compute tick spacing.
            .AutoMin = True               ' Automatically compute minimum.
            .AutoMax = True               ' Automatically compute maximum.
            .Origin = 0.0#                  ' Origin position.
            .Compass = CompassEnum.West    ' Compass position.
            .Min = 0.0#                     ' Minimum value.
            ' The bars are percentages of ParentSum, so the primary axis is fixed at 0 to 100.
            .Max = 100.0#                   ' Maximum value.
            .AnnoFormatString = "n"
            .Thickness = 1                ' Axis line thickness.
            .TickMajor = TickMarksEnum.Outside
            .TickMinor = TickMarksEnum.Outside
        End With

    End Sub
    ''' <summary>
    ''' SetAxisY1ForGraph will set all the properties for y1 axis label on the chart.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetAxisY1ForGraph()
        With Chart2DControl.ChartArea.AxisY2
            .AnnoMethod = AnnotationMethodEnum.Values
            .AnnoFormat = FormatEnum.NumericGeneral
            .AutoOrigin = True            ' Automatically compute the origin.
            .AutoMajor = True             ' Automatically compute grid spacing.
            .AutoMinor = True             ' Automatically compute tick spacing.
            .AutoMin = True               ' Automatically compute minimum.
            .AutoMax = True               ' Automatically compute maximum.
            .Origin = 0.0#                  ' Origin position.
            .Compass = CompassEnum.East    ' Compass position.
            .Min = 0.0#                     ' Minimum value.
            .AnnoFormatString = "n"
            .Thickness = 1                ' Axis line thickness.
            .TickMajor = TickMarksEnum.Outside
            .TickMinor = TickMarksEnum.Outside
        End With

    End Sub
End Class
