Imports System.Collections.Generic
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports AdomdClient = Microsoft.AnalysisServices.AdomdClient
Imports System.Linq
Imports GarroTix.Strings
Imports System.Drawing

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult


#Region "Memeber variables"


#End Region

#Region "Methods"

        ''' <summary>
        ''' creates the grouped 2d data array of the current query Result
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub PrepareGraph2dSomeMeasuresFast(ByRef MyGridControl As C1FlexGrid,
                                              ByRef MyQueryGraph2DAllMember As QueryGraph2DAllMember,
                                              ByVal NewQMS As QueryMeasures
                                              )
            ' Without a row axis or any query measures there is nothing to chart, and the member
            ' is left untouched.
            If Me.mvarRowAxis Is Nothing Then
                Return
            ElseIf Me.QueryMeasures Is Nothing Then
                Return
            ElseIf Me.QueryMeasures.Count <= 0 Then
                Return
            End If

            Dim lstrMeasureCaption As String = ""

            ' The caption joins the captions of the numeric measures only, separated by commas,
            ' for example "Sales,Cost".
            If Not NewQMS Is Nothing AndAlso NewQMS.Count > 0 Then
                For Each MyQueryMeasure As QueryMeasure In NewQMS

                    If MyQueryMeasure.IsNumeric Then
                        If lstrMeasureCaption <> "" Then
                            lstrMeasureCaption &= ","
                        End If

                        lstrMeasureCaption &= MyQueryMeasure.MeasureCaption
                    End If

                Next
            End If

            ' This also returns when NewQMS is Nothing or empty, so from here on NewQMS holds at
            ' least one numeric measure and the loops below can index it.
            If lstrMeasureCaption = "" Then
                'no acceptible measure in the result:
                Return
            End If

            ' The member is created here only when the caller passed Nothing, and because it is
            ' ByRef the caller receives it. An existing member keeps its own caption.
            If MyQueryGraph2DAllMember Is Nothing Then
                MyQueryGraph2DAllMember = New QueryGraph2DAllMember(lstrMeasureCaption)
            End If

            ' Any exception below ends the method silently, for example a cell value CDbl cannot
            ' convert. Whatever was already set on the chart member before the failure is kept.
            Try
                '--------------------------------- LOOP ON EXTRA MEASURES,ROW & COLUMN CAPTIONS TO PREPARE THE GROUP SETTERS LIST -----------



                Select Case MeasuresAxisPosition
                    ' For each measure in NewQMS, this sums every data cell of each grid column
                    ' whose measure has the same name and is numeric.
                    Case AdomdInterop.QueryContext.TableAxisIndexEnum.Columns

                        Dim MyGroupSetters As GroupSetters
                        Dim MySumGroupSetter As GroupSetter

                        Dim xRowCounter As Integer
                        Dim xColumnCounter As Integer
                        Dim RowCount As Integer
                        Dim ColumnCount As Integer

                        Dim mySumValue As Double
                        Dim RowsHaveData As Boolean
                        Dim MyFastQo As Adomdclient.Cell
                        Dim MyFastQm As QueryMeasure

                        With MyGridControl
                            MyGroupSetters = New GroupSetters


                            'COLUMNS
                            For xMeasureCounter As Integer = 0 To NewQMS.Count - 1

                                'COLUMN LOOP
                                For xColumnCounter = Me.mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                    'ROW LOOP
                                    mySumValue = 0
                                    ' The loops skip the fixed header columns and rows and the
                                    ' trailing sum columns and rows, so grid totals are not added
                                    ' in twice. Example: 10 columns with 2 fixed and 1 sum column
                                    ' give data columns 2 to 8.
                                    RowsHaveData = False
                                    MyFastQo = Nothing
                                    MySumGroupSetter = Nothing

                                    For xRowCounter = Me.mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1

                                        'proto:
                                        MyFastQo = Nothing
                                        MyFastQm = Nothing


                                        ' Only user data whose exact type is AdomdClient.Cell is
                                        ' read; any other object, or none, leaves MyFastQo Nothing
                                        ' and the row is skipped.
                                        If .GetUserData(xRowCounter, xColumnCounter) IsNot Nothing AndAlso .GetUserData(xRowCounter, xColumnCounter).GetType Is GetType(AdomdClient.Cell) Then
                                            MyFastQo = CType(.GetUserData(xRowCounter, xColumnCounter), Adomdclient.Cell)
                                        End If


                                        If Not MyFastQo Is Nothing Then
                                            MyFastQm = GetFastQueryMeasure(MyGridControl,
                                                                           xRowCounter,
                                                                           xColumnCounter)
                                        End If


                                        ' RowsHaveData is set even when the cell Value is Nothing.
                                        ' A column whose matching cells are all empty still gets a
                                        ' setter, with Value 0.
                                        If Not MyFastQm Is Nothing AndAlso MyFastQm.MeasureName.Equals(NewQMS(xMeasureCounter).MeasureName) AndAlso MyFastQm.IsNumeric Then
                                            'we got the member with the numeric measure of desired measurename:
                                            RowsHaveData = True
                                            If MyFastQm.IsNumeric AndAlso Not MyFastQo.Value Is Nothing Then
                                                mySumValue = mySumValue + CDbl(MyFastQo.Value)
                                            End If
                                        End If

                                    Next


                                    'sets the sum value:
                                    If RowsHaveData Then
                                        Dim myColQueryAdomdCellMembers As QueryAdomdCellMembers
                                        ' A setter is built only when at least one cell matched
                                        ' the measure. Its group members come from the drill-down
                                        ' elements of this grid column.
                                        myColQueryAdomdCellMembers = Me.GetFastDrillDownColumnElements(MyGridControl, xColumnCounter)
                                        MySumGroupSetter = New GroupSetter(myColQueryAdomdCellMembers, NewQMS(xMeasureCounter).MeasureName, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.Columns)
                                        MySumGroupSetter.Value = mySumValue
                                        MySumGroupSetter.MeasureCaption = NewQMS(xMeasureCounter).MeasureCaption

                                    End If


                                    'adds the group setter after processing each measure 
                                    '(up to the existing property can be byRefed):
                                    If Not MySumGroupSetter Is Nothing Then
                                        ' Setters are appended measure by measure, then column by
                                        ' column. This order fixes the order of MyGroups and of
                                        ' the array columns.
                                        MyGroupSetters.Add(MySumGroupSetter)
                                    End If

                                Next

                            Next

                            'new:
                            'PREPARE THE GROUPS LIST 
                            '(in the order of the group setters list):
                            Dim MyGroups As New GarroTix.Strings.CPStrings

                            ' One group per grid column's members, however many measures have a
                            ' setter there: the setters are looked up by group and measure name.
                            ' Example: two numeric measures, each with data in three grid columns,
                            ' give six setters, three groups and a 2 x 3 array. A measure's row
                            ' gets a value only where the lookup finds a setter with that group and
                            ' its measure name; other cells keep 0.
                            If MyGroupSetters.Count > 0 Then
                                For Each MySumGroupSetter In MyGroupSetters
                                    If Not MyGroups.Contains(MySumGroupSetter.UniqueName) Then MyGroups.Add(MySumGroupSetter.UniqueName)
                                Next
                            End If


                            '--------------------------------- FILL THE DATA ARRAY -----------------

                            'the row headers shall be the group:
                            Dim CurrentRowCount As Integer
                            Dim CurrentColCount As Integer = 0

                            'cheks if we have some dates for the current measure:
                            'if We do not have any data then we do not process next
                            If MyGroups.Count <= 0 Then Exit Sub

                            CurrentRowCount = 0
                            ' Only numeric measures are counted, the same filter that advances
                            ' ChartRowCounter below. Each numeric measure therefore gets exactly
                            ' one array row, and a measure with no setter gets a row of zeros.
                            For Each MyQueryMeasure As QueryMeasure In NewQMS
                                If MyQueryMeasure.IsNumeric Then
                                    CurrentRowCount = CurrentRowCount + 1
                                End If
                            Next
                            CurrentColCount = MyGroups.Count

                            ' Reached only when at least one group exists. With no groups the
                            ' method has already returned, and the member keeps its earlier
                            ' Groups, GroupSetters and data.
                            MyQueryGraph2DAllMember.PrepareDataArray(CurrentRowCount, CurrentColCount)
                            Dim lmyArray As System.Array = MyQueryGraph2DAllMember.Data

                            'if the data array has been created then we shall add it to the chart...

                            Dim ChartRowCounter As Integer = 0
                            Dim ChartColCounter As Integer = 0


                            'ROW LOOP(MEASURE NAMES)
                            For xMeasureCounter As Integer = 0 To NewQMS.Count - 1
                                If NewQMS(xMeasureCounter).IsNumeric Then
                                    ' Both counters are incremented before use, so array indices
                                    ' start at 1. Rows run from 1 to CurrentRowCount and columns
                                    ' from 1 to CurrentColCount, and the array from
                                    ' PrepareDataArray must accept those bounds.
                                    ChartRowCounter = ChartRowCounter + 1

                                    ChartColCounter = 0
                                    'COLUMN LOOP
                                    For xColumnCounter = 0 To MyGroups.Count - 1
                                        ChartColCounter = ChartColCounter + 1

                                        'fix for c1Chart pb...
                                        lmyArray.SetValue(0, ChartRowCounter, ChartColCounter)

                                        'searches the group setter for the existing group and measure:
                                        MySumGroupSetter = Nothing
                                        ' Zero was written to this cell just before, so a group
                                        ' and measure pair with no setter stays 0 in the array.
                                        If Not MyGroupSetters(MyGroups(xColumnCounter), NewQMS(xMeasureCounter).MeasureName) Is Nothing Then
                                            MySumGroupSetter = MyGroupSetters(MyGroups(xColumnCounter), NewQMS(xMeasureCounter).MeasureName)
                                        End If

                                        'ADDS THE VALUE
                                        If Not MySumGroupSetter Is Nothing Then
                                            lmyArray.SetValue(MySumGroupSetter.Value, ChartRowCounter, ChartColCounter)
                                        End If

                                        'writes the series label already:
                                        MyQueryGraph2DAllMember.PrepareGraphLabels(CObj(MySumGroupSetter), 0, "")


                                    Next
                                End If
                            Next

                            'we have the data array ready, it shall be returned to the chart control:
                            MyQueryGraph2DAllMember.Groups = MyGroups
                            ' Groups and GroupSetters are replaced together before the filled
                            ' array is handed over. The array columns follow the order of
                            ' MyGroups.
                            MyQueryGraph2DAllMember.GroupSetters = MyGroupSetters

                            ' The array passed in is the member's own Data, filled in place above.
                            MyQueryGraph2DAllMember.UpdateDataArray(lmyArray)


                        End With
                    ' Same steps as the Columns branch, walking the measures of
                    ' NewQMS as well.
                    Case AdomdInterop.QueryContext.TableAxisIndexEnum.Rows
                        '+++++++++++++++++++++++++++++++++++++++++++++++++++
                        'proto fast-----------------------------------------------------------------------
                        Dim MyGroupSetters As GroupSetters
                        Dim MySumGroupSetter As GroupSetter

                        Dim xRowCounter As Integer
                        Dim xColumnCounter As Integer
                        Dim RowCount As Integer
                        Dim ColumnCount As Integer

                        Dim mySumValue As Double
                        Dim RowsHaveData As Boolean
                        Dim MyFastQo As Adomdclient.Cell
                        Dim MyFastQm As QueryMeasure
                        With MyGridControl
                            MyGroupSetters = New GroupSetters


                            'COLUMNS
                            For xMeasureCounter As Integer = 0 To NewQMS.Count - 1

                                'COLUMN LOOP
                                For xColumnCounter = Me.mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                    'ROW LOOP
                                    mySumValue = 0
                                    RowsHaveData = False
                                    MyFastQo = Nothing
                                    MySumGroupSetter = Nothing

                                    For xRowCounter = Me.mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1

                                        'proto:
                                        MyFastQo = Nothing
                                        MyFastQm = Nothing


                                        If .GetUserData(xRowCounter, xColumnCounter) IsNot Nothing AndAlso .GetUserData(xRowCounter, xColumnCounter).GetType Is GetType(AdomdClient.Cell) Then
                                            MyFastQo = CType(.GetUserData(xRowCounter, xColumnCounter), Adomdclient.Cell)
                                        End If


                                        If Not MyFastQo Is Nothing Then
                                            MyFastQm = GetFastQueryMeasure(MyGridControl,
                                                                           xRowCounter,
                                                                           xColumnCounter)
                                        End If


                                        ' Each cell is matched against the measure of this pass by
                                        ' name and by being numeric, so one column can add to
                                        ' several measures' sums across passes.
                                        If Not MyFastQm Is Nothing AndAlso MyFastQm.MeasureName.Equals(NewQMS(xMeasureCounter).MeasureName) AndAlso MyFastQm.IsNumeric Then
                                            'we got the member with the numeric measure of desired measurename:
                                            RowsHaveData = True
                                            If MyFastQm.IsNumeric AndAlso Not MyFastQo.Value Is Nothing Then
                                                mySumValue = mySumValue + CDbl(MyFastQo.Value)
                                            End If
                                        End If

                                    Next


                                    'sets the sum value:
                                    If RowsHaveData Then
                                        Dim myColQueryAdomdCellMembers As QueryAdomdCellMembers
                                        myColQueryAdomdCellMembers = Me.GetFastDrillDownColumnElements(MyGridControl, xColumnCounter)
                                        MySumGroupSetter = New GroupSetter(myColQueryAdomdCellMembers, NewQMS(xMeasureCounter).MeasureName, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.Columns)
                                        MySumGroupSetter.Value = mySumValue
                                        MySumGroupSetter.MeasureCaption = NewQMS(xMeasureCounter).MeasureCaption

                                    End If


                                    'adds the group setter after processing each measure 
                                    '(up to the existing property can be byRefed):
                                    If Not MySumGroupSetter Is Nothing Then
                                        MyGroupSetters.Add(MySumGroupSetter)
                                    End If

                                Next

                            Next

                            'new:
                            'PREPARE THE GROUPS LIST 
                            '(in the order of the group setters list):
                            Dim MyGroups As New GarroTix.Strings.CPStrings

                            ' Same one-group-per-column rule as in the Columns branch.
                            If MyGroupSetters.Count > 0 Then
                                For Each MySumGroupSetter In MyGroupSetters
                                    If Not MyGroups.Contains(MySumGroupSetter.UniqueName) Then MyGroups.Add(MySumGroupSetter.UniqueName)
                                Next
                            End If


                            '--------------------------------- FILL THE DATA ARRAY -----------------

                            'the row headers shall be the group:
                            Dim CurrentRowCount As Integer
                            Dim CurrentColCount As Integer = 0

                            'cheks if we have some dates for the current measure:
                            'if We do not have any data then we do not process next
                            If MyGroups.Count <= 0 Then Exit Sub

                            CurrentRowCount = 0
                            For Each MyQueryMeasure As QueryMeasure In NewQMS
                                If MyQueryMeasure.IsNumeric Then
                                    CurrentRowCount = CurrentRowCount + 1
                                End If
                            Next
                            CurrentColCount = MyGroups.Count

                            ' The row count again counts only the numeric entries of
                            ' NewQMS, matching the counter in the fill loop.
                            MyQueryGraph2DAllMember.PrepareDataArray(CurrentRowCount, CurrentColCount)
                            Dim lmyArray As System.Array = MyQueryGraph2DAllMember.Data

                            'if the data array has been created then we shall add it to the chart...

                            Dim ChartRowCounter As Integer = 0
                            Dim ChartColCounter As Integer = 0


                            'ROW LOOP(MEASURE NAMES)
                            For xMeasureCounter As Integer = 0 To NewQMS.Count - 1
                                If NewQMS(xMeasureCounter).IsNumeric Then
                                    ChartRowCounter = ChartRowCounter + 1

                                    ChartColCounter = 0
                                    'COLUMN LOOP
                                    For xColumnCounter = 0 To MyGroups.Count - 1
                                        ChartColCounter = ChartColCounter + 1

                                        'fix for c1Chart pb...
                                        lmyArray.SetValue(0, ChartRowCounter, ChartColCounter)

                                        'searches the group setter for the existing group and measure:
                                        MySumGroupSetter = Nothing
                                        If Not MyGroupSetters(MyGroups(xColumnCounter), NewQMS(xMeasureCounter).MeasureName) Is Nothing Then
                                            MySumGroupSetter = MyGroupSetters(MyGroups(xColumnCounter), NewQMS(xMeasureCounter).MeasureName)
                                        End If

                                        'ADDS THE VALUE
                                        If Not MySumGroupSetter Is Nothing Then
                                            lmyArray.SetValue(MySumGroupSetter.Value, ChartRowCounter, ChartColCounter)
                                        End If

                                        'writes the series label already:
                                        MyQueryGraph2DAllMember.PrepareGraphLabels(CObj(MySumGroupSetter), 0, "")


                                    Next
                                End If
                            Next

                            'we have the data array ready, it shall be returned to the chart control:
                            MyQueryGraph2DAllMember.Groups = MyGroups
                            MyQueryGraph2DAllMember.GroupSetters = MyGroupSetters

                            MyQueryGraph2DAllMember.UpdateDataArray(lmyArray)


                        End With



                End Select

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' creates the grouped 2d data array of the current query Result
        ''' </summary>
        ''' <remarks></remarks>
        Friend Sub PrepareGraph2dAllFast(ByRef MyGridControl As C1FlexGrid,
                                              ByRef MyQueryGraph2DAllMember As QueryGraph2DAllMember
                                              )
            ' No row-axis check and no outer Try here. An exception outside the per-cell Try
            ' blocks reaches the caller.
            If Me.QueryMeasures Is Nothing Then
                Return
            ElseIf Me.QueryMeasures.Count <= 0 Then
                Return
            End If

            Dim lstrMeasureCaption As String = ""

            If Not Me.QueryMeasures Is Nothing AndAlso Me.QueryMeasures.Count > 0 Then
                For Each MyQueryMeasure As QueryMeasure In Me.QueryMeasures

                    If MyQueryMeasure.IsNumeric Then
                        If lstrMeasureCaption <> "" Then
                            lstrMeasureCaption &= ","
                        End If

                        lstrMeasureCaption &= MyQueryMeasure.MeasureCaption
                    End If

                Next
            End If

            If lstrMeasureCaption = "" Then
                'no acceptible measure in the result:
                Return
            End If

            If MyQueryGraph2DAllMember Is Nothing Then
                MyQueryGraph2DAllMember = New QueryGraph2DAllMember(lstrMeasureCaption)
            End If


            ' Any MeasuresAxisPosition other than Columns or Rows leaves the member without new
            ' data, though it may have just been created.
            Select Case MeasuresAxisPosition
                ' Sums whole grid columns, choosing them by the measure found in their first data
                ' row.
                Case AdomdInterop.QueryContext.TableAxisIndexEnum.Columns
                    Dim MyGroupSetters As GroupSetters
                    Dim MySumGroupSetter As GroupSetter

                    Dim xRowCounter As Integer
                    Dim xColumnCounter As Integer
                    Dim RowCount As Integer
                    Dim ColumnCount As Integer

                    Dim mySumValue As Double
                    Dim RowsHaveData As Boolean
                    Dim MyFastQo As Adomdclient.Cell
                    Dim MyFastQm As QueryMeasure
                    With MyGridControl
                        MyGroupSetters = New GroupSetters


                        'COLUMNS
                        For xMeasureCounter As Integer = 0 To Me.QueryMeasures.Count - 1

                            'COLUMN LOOP
                            For xColumnCounter = Me.mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                'ROW LOOP
                                mySumValue = 0
                                RowsHaveData = False
                                MyFastQo = Nothing
                                MySumGroupSetter = Nothing


                                '18-12-2014
                                MyFastQm = GetFastQueryMeasure(MyGridControl, Me.mvarFixedRowCount, xColumnCounter)

                                If Not MyFastQm Is Nothing AndAlso MyFastQm.MeasureName.Equals(Me.QueryMeasures(xMeasureCounter).MeasureName) AndAlso MyFastQm.IsNumeric Then
                                    'we got the member with the numeric measure of desired measurename:
                                    RowsHaveData = True

                                    For xRowCounter = Me.mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1

                                        'proto:
                                        MyFastQo = Nothing
                                        MyFastQm = Nothing


                                        If .GetUserData(xRowCounter, xColumnCounter) IsNot Nothing AndAlso .GetUserData(xRowCounter, xColumnCounter).GetType Is GetType(AdomdClient.Cell) Then
                                            MyFastQo = CType(.GetUserData(xRowCounter, xColumnCounter), Adomdclient.Cell)
                                        End If


                                        ' A row whose user data is not an AdomdClient.Cell leaves
                                        ' MyFastQo Nothing, so reading its Value throws. That
                                        ' exception, and any value CDbl cannot convert, is
                                        ' swallowed here. Such a row adds nothing, and the column
                                        ' still gets a setter.
                                        Try
                                            If Not MyFastQo.Value Is Nothing Then
                                                mySumValue = mySumValue + CDbl(MyFastQo.Value)
                                            End If
                                        Catch ex As Exception
                                        End Try
                                    Next
                                End If

                                'sets the sum value:
                                If RowsHaveData Then
                                    Dim myColQueryAdomdCellMembers As QueryAdomdCellMembers
                                    myColQueryAdomdCellMembers = Me.GetFastDrillDownColumnElements(MyGridControl, xColumnCounter)
                                    MySumGroupSetter = New GroupSetter(myColQueryAdomdCellMembers, Me.QueryMeasures(xMeasureCounter).MeasureName, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.Columns)
                                    ' Value is 0 when every row of the column was empty or failed
                                    ' to convert.
                                    MySumGroupSetter.Value = mySumValue
                                    '20110712_start
                                    MySumGroupSetter.MeasureCaption = Me.QueryMeasures(xMeasureCounter).MeasureCaption
                                    '20110712_end

                                End If


                                'adds the group setter after processing each measure 
                                '(up to the existing property can be byRefed):
                                If Not MySumGroupSetter Is Nothing Then
                                    MyGroupSetters.Add(MySumGroupSetter)
                                End If

                            Next

                        Next

                        'new:
                        'PREPARE THE GROUPS LIST 
                        '(in the order of the group setters list):
                        Dim MyGroups As New GarroTix.Strings.CPStrings

                        ' Same one-group-per-column rule as in the other branches.
                        If MyGroupSetters.Count > 0 Then
                            For Each MySumGroupSetter In MyGroupSetters
                                If Not MyGroups.Contains(MySumGroupSetter.UniqueName) Then MyGroups.Add(MySumGroupSetter.UniqueName)
                            Next
                        End If


                        '--------------------------------- FILL THE DATA ARRAY -----------------

                        'the row headers shall be the group:
                        Dim CurrentRowCount As Integer
                        Dim CurrentColCount As Integer = 0

                        'cheks if we have some dates for the current measure:
                        'if We do not have any data then we do not process next
                        If MyGroups.Count <= 0 Then Exit Sub

                        CurrentRowCount = 0
                        For Each MyQueryMeasure As QueryMeasure In Me.QueryMeasures
                            If MyQueryMeasure.IsNumeric Then
                                CurrentRowCount = CurrentRowCount + 1
                            End If
                        Next
                        CurrentColCount = MyGroups.Count

                        MyQueryGraph2DAllMember.PrepareDataArray(CurrentRowCount, CurrentColCount)
                        Dim lmyArray As System.Array = MyQueryGraph2DAllMember.Data

                        'if the data array has been created then we shall add it to the chart...

                        Dim ChartRowCounter As Integer = 0
                        Dim ChartColCounter As Integer = 0


                        'ROW LOOP(MEASURE NAMES)
                        For xMeasureCounter As Integer = 0 To Me.QueryMeasures.Count - 1
                            If Me.QueryMeasures(xMeasureCounter).IsNumeric Then
                                ChartRowCounter = ChartRowCounter + 1

                                ChartColCounter = 0
                                'COLUMN LOOP
                                For xColumnCounter = 0 To MyGroups.Count - 1
                                    ChartColCounter = ChartColCounter + 1

                                    'fix for c1Chart pb...
                                    lmyArray.SetValue(0, ChartRowCounter, ChartColCounter)

                                    'searches the group setter for the existing group and measure:
                                    MySumGroupSetter = Nothing
                                    ' The fallback below runs only in this branch, so only here
                                    ' can MyGroupSetters grow while the array is filled.
                                    If Not MyGroupSetters(MyGroups(xColumnCounter), Me.QueryMeasures(xMeasureCounter).MeasureName) Is Nothing Then
                                        MySumGroupSetter = MyGroupSetters(MyGroups(xColumnCounter), Me.QueryMeasures(xMeasureCounter).MeasureName)
                                    Else
                                        ' No setter holds this measure for this group, so the
                                        ' first measure that has one lends its UniqueNames,
                                        ' Captions and AxisIndex to a dummy setter with Value 0
                                        ' and IsItDummy set. The dummy goes into MyGroupSetters
                                        ' only. MyGroups and the array size stay as they are, and
                                        ' MySumGroupSetter stays Nothing, so this cell keeps the 0
                                        ' written above and the label call gets Nothing.
                                        Dim MyCurrentGroupSetter As GroupSetter
                                        For xMeasureCounter2 As Integer = 0 To Me.QueryMeasures.Count - 1
                                            If Not MyGroupSetters(MyGroups(xColumnCounter), Me.QueryMeasures(xMeasureCounter2).MeasureName) Is Nothing Then
                                                MyCurrentGroupSetter = MyGroupSetters(MyGroups(xColumnCounter), Me.QueryMeasures(xMeasureCounter2).MeasureName)
                                                'Some next groups may have more levels than current one and a new (dummy) group setter shall be added to the existing groupsetters property
                                                Exit For
                                            End If
                                        Next

                                        If Not MyCurrentGroupSetter Is Nothing Then
                                            Dim MygrpStr1 As New GroupSetter(MyCurrentGroupSetter.UniqueNames,
                                                                        MyCurrentGroupSetter.Captions,
                                                                        Me.QueryMeasures(xMeasureCounter).MeasureName,
                                                                        MyCurrentGroupSetter.AxisIndex)

                                            MygrpStr1.Value = 0
                                            MygrpStr1.MeasureCaption = Me.QueryMeasures(xMeasureCounter).MeasureCaption
                                            MygrpStr1.MeasureName = Me.QueryMeasures(xMeasureCounter).MeasureName
                                            MygrpStr1.IsItDummy = True

                                            ' A later lookup of the same group and measure name
                                            ' finds this dummy, with Value 0, instead of coming
                                            ' back empty.
                                            MyGroupSetters.Add(MygrpStr1)
                                        End If
                                    End If

                                    'ADDS THE VALUE
                                    If Not MySumGroupSetter Is Nothing Then
                                        lmyArray.SetValue(MySumGroupSetter.Value, ChartRowCounter, ChartColCounter)
                                    End If

                                    'writes the series label already:
                                    MyQueryGraph2DAllMember.PrepareGraphLabels(CObj(MySumGroupSetter), 0, "")


                                Next
                            End If
                        Next

                        'we have the data array ready, it shall be returned to the chart control:
                        MyQueryGraph2DAllMember.Groups = MyGroups
                        ' The setters handed over include any dummies added in the fill loop, so
                        ' there can be more setters than groups.
                        MyQueryGraph2DAllMember.GroupSetters = MyGroupSetters

                        MyQueryGraph2DAllMember.UpdateDataArray(lmyArray)


                    End With
                ' Same as the Rows branch of PrepareGraph2dSomeMeasuresFast, over all query measures,
                ' except that a failing cell is skipped instead of ending the method.
                Case AdomdInterop.QueryContext.TableAxisIndexEnum.Rows
                    '+++++++++++++++++++++++++++++++++++++++++++++++++++
                    'proto fast-----------------------------------------------------------------------
                    Dim MyGroupSetters As GroupSetters
                    Dim MySumGroupSetter As GroupSetter

                    Dim xRowCounter As Integer
                    Dim xColumnCounter As Integer
                    Dim RowCount As Integer
                    Dim ColumnCount As Integer

                    Dim mySumValue As Double
                    Dim RowsHaveData As Boolean
                    Dim MyFastQo As Adomdclient.Cell
                    Dim MyFastQm As QueryMeasure
                    With MyGridControl
                        MyGroupSetters = New GroupSetters


                        'COLUMNS
                        For xMeasureCounter As Integer = 0 To Me.QueryMeasures.Count - 1

                            'COLUMN LOOP
                            For xColumnCounter = Me.mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                'ROW LOOP
                                mySumValue = 0
                                RowsHaveData = False
                                MyFastQo = Nothing
                                MySumGroupSetter = Nothing

                                For xRowCounter = Me.mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1

                                    'proto:
                                    MyFastQo = Nothing
                                    MyFastQm = Nothing


                                    If .GetUserData(xRowCounter, xColumnCounter) IsNot Nothing AndAlso .GetUserData(xRowCounter, xColumnCounter).GetType Is GetType(AdomdClient.Cell) Then
                                        MyFastQo = CType(.GetUserData(xRowCounter, xColumnCounter), Adomdclient.Cell)
                                    End If


                                    If Not MyFastQo Is Nothing Then
                                        MyFastQm = GetFastQueryMeasure(MyGridControl,
                                                                       xRowCounter,
                                                                       xColumnCounter)
                                    End If


                                    If Not MyFastQm Is Nothing AndAlso MyFastQm.MeasureName.Equals(Me.QueryMeasures(xMeasureCounter).MeasureName) AndAlso MyFastQm.IsNumeric Then
                                        'we got the member with the numeric measure of desired measurename:
                                        RowsHaveData = True
                                        ' A value CDbl cannot convert is skipped here.
                                        ' RowsHaveData is already set, so the column still gets a
                                        ' setter.
                                        Try
                                            If MyFastQm.IsNumeric AndAlso Not MyFastQo.Value Is Nothing Then
                                                mySumValue = mySumValue + CDbl(MyFastQo.Value)
                                            End If
                                        Catch ex As Exception
                                        End Try
                                    End If

                                Next


                                'sets the sum value:
                                If RowsHaveData Then
                                    Dim myColQueryAdomdCellMembers As QueryAdomdCellMembers
                                    myColQueryAdomdCellMembers = Me.GetFastDrillDownColumnElements(MyGridControl, xColumnCounter)
                                    MySumGroupSetter = New GroupSetter(myColQueryAdomdCellMembers, Me.QueryMeasures(xMeasureCounter).MeasureName, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.Columns)
                                    MySumGroupSetter.Value = mySumValue
                                    MySumGroupSetter.MeasureCaption = Me.QueryMeasures(xMeasureCounter).MeasureCaption

                                End If


                                'adds the group setter after processing each measure 
                                '(up to the existing property can be byRefed):
                                If Not MySumGroupSetter Is Nothing Then
                                    MyGroupSetters.Add(MySumGroupSetter)
                                End If

                            Next

                        Next

                        'new:
                        'PREPARE THE GROUPS LIST 
                        '(in the order of the group setters list):
                        Dim MyGroups As New GarroTix.Strings.CPStrings

                        ' Same one-group-per-column rule as in the Columns branch.
                        If MyGroupSetters.Count > 0 Then
                            For Each MySumGroupSetter In MyGroupSetters
                                If Not MyGroups.Contains(MySumGroupSetter.UniqueName) Then MyGroups.Add(MySumGroupSetter.UniqueName)
                            Next
                        End If


                        '--------------------------------- FILL THE DATA ARRAY -----------------

                        'the row headers shall be the group:
                        Dim CurrentRowCount As Integer
                        Dim CurrentColCount As Integer = 0

                        'cheks if we have some dates for the current measure:
                        'if We do not have any data then we do not process next
                        If MyGroups.Count <= 0 Then Exit Sub

                        CurrentRowCount = 0
                        For Each MyQueryMeasure As QueryMeasure In Me.QueryMeasures
                            If MyQueryMeasure.IsNumeric Then
                                CurrentRowCount = CurrentRowCount + 1
                            End If
                        Next
                        CurrentColCount = MyGroups.Count

                        ' The data array is prepared only once at least one group exists; an
                        ' earlier member's data is otherwise left as it was.
                        MyQueryGraph2DAllMember.PrepareDataArray(CurrentRowCount, CurrentColCount)
                        Dim lmyArray As System.Array = MyQueryGraph2DAllMember.Data

                        'if the data array has been created then we shall add it to the chart...

                        Dim ChartRowCounter As Integer = 0
                        Dim ChartColCounter As Integer = 0


                        'ROW LOOP(MEASURE NAMES)
                        For xMeasureCounter As Integer = 0 To Me.QueryMeasures.Count - 1
                            If Me.QueryMeasures(xMeasureCounter).IsNumeric Then
                                ChartRowCounter = ChartRowCounter + 1

                                ChartColCounter = 0
                                'COLUMN LOOP
                                For xColumnCounter = 0 To MyGroups.Count - 1
                                    ChartColCounter = ChartColCounter + 1

                                    'fix for c1Chart pb...
                                    lmyArray.SetValue(0, ChartRowCounter, ChartColCounter)

                                    'searches the group setter for the existing group and measure:
                                    MySumGroupSetter = Nothing
                                    ' A pair with no setter keeps the 0 just written; this branch
                                    ' adds no dummy setters.
                                    If Not MyGroupSetters(MyGroups(xColumnCounter), Me.QueryMeasures(xMeasureCounter).MeasureName) Is Nothing Then
                                        MySumGroupSetter = MyGroupSetters(MyGroups(xColumnCounter), Me.QueryMeasures(xMeasureCounter).MeasureName)
                                    End If

                                    'ADDS THE VALUE
                                    If Not MySumGroupSetter Is Nothing Then
                                        lmyArray.SetValue(MySumGroupSetter.Value, ChartRowCounter, ChartColCounter)
                                    End If

                                    'writes the series label already:
                                    MyQueryGraph2DAllMember.PrepareGraphLabels(CObj(MySumGroupSetter), 0, "")


                                Next
                            End If
                        Next

                        'we have the data array ready, it shall be returned to the chart control:
                        MyQueryGraph2DAllMember.Groups = MyGroups
                        MyQueryGraph2DAllMember.GroupSetters = MyGroupSetters

                        MyQueryGraph2DAllMember.UpdateDataArray(lmyArray)


                    End With



            End Select


        End Sub
#End Region

    End Class

End Namespace
