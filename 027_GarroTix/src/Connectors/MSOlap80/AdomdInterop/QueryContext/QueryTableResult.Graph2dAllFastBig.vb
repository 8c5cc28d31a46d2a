' Turns the values of one measure shown in a C1FlexGrid into the data series of a two-dimensional
' chart member. The grid's data area is scanned column by column. In each column, the numeric
' ADOMD cells of the chosen measure are summed, and the total is recorded in a GroupSetter keyed
' by that column's drill-down members. The setters' unique names become the chart groups, and the
' member's data array is sized and filled from them. The groups, setters and array are then stored
' back on the member. The fixed and sum row and column counts held by the partial class mark where
' the data area begins and ends.
Imports System.Array

Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1FlexGrid

Imports GarroTix.Strings

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

#Region " Class Level Declarations "

#End Region

#Region " Friend Methods "

        ''' <summary>
        ''' Does nothing when the row axis, the measure list or the measure name is missing or
        ''' empty. The chart member is passed ByRef, so a member created here for a Nothing argument
        ''' is handed back to the caller. This happens even when no group is found later and the
        ''' member is left without data.
        ''' </summary>
        Friend Sub PrepareGraph2dAllFastBig(ByRef MyGridControl As C1FlexGrid, ByRef MyQueryGraph2DAllMember As QueryGraph2DAllMember, ByVal MyMeasureName As String, ByVal MyMeasureCaption As String)
            If (mvarRowAxis Is Nothing) Then
                Exit Sub
            End If
            If (QueryMeasures Is Nothing) Then
                Return
            End If
            If (QueryMeasures.Count <= 0) Then
                Return
            End If
            If (MyMeasureName Is Nothing) Then
                Return
            End If
            If (MyMeasureName = "") Then
                Return
            End If
            ' A new member takes the measure caption as its name and has CheckAllName set; an
            ' existing member is reused as given.
            If (MyQueryGraph2DAllMember Is Nothing) Then
                MyQueryGraph2DAllMember = New QueryGraph2DAllMember(MyMeasureCaption)
                MyQueryGraph2DAllMember.CheckAllName = True
            End If
            ' Only the Rows and Columns positions are handled; any other value leaves the member
            ' untouched. Both branches run the same steps: each sums down grid columns and tags
            ' its setters with TableAxisIndexEnum.Rows.
            Select Case MeasuresAxisPosition
                Case TableAxisIndexEnum.Rows
                    Dim MyGrid As C1FlexGrid

                    MyGrid = MyGridControl

                    'Find measures...
                    Dim MyGroupSetters As New GroupSetters
                    Dim MyGrpSetter As GroupSetter
                    For mi As Int32 = 0 To QueryMeasures.Count - 1
                        ' Name matching uses String.Equals, so it is case-sensitive and ordinal.
                        If (QueryMeasures(mi).MeasureName.Equals(MyMeasureName)) Then
                            Dim mymeasureSum As Double
                            Dim myIsMeasure As Boolean
                            Dim myCell As Microsoft.AnalysisServices.AdomdClient.Cell
                            Dim myMeasure As QueryMeasure
                            Dim myFirstRow As Int32
                            myFirstRow = mvarFixedRowCount
                            ' The column range skips the fixed columns at the left and the sum
                            ' columns at the right. For example, with 2 fixed columns, 1 sum
                            ' column and 8 columns in all, columns 2 to 6 are scanned.
                            For measureColumn As Int32 = mvarFixedColumnCount To MyGrid.Cols.Count - mvarSumColumnCount - 1
                                mymeasureSum = 0
                                myIsMeasure = False
                                myCell = Nothing
                                MyGrpSetter = Nothing
                                ' The row range likewise excludes fixed and sum rows. With 1 fixed
                                ' row, 2 sum rows and 10 rows, rows 1 to 7 are read.
                                For measureRow As Int32 = myFirstRow To MyGrid.Rows.Count - mvarSumRowCount - 1
                                    myCell = Nothing
                                    myMeasure = Nothing
                                    If (Not MyGrid.GetUserData(measureRow, measureColumn) Is Nothing) Then
                                        ' The exact-type test accepts only user data whose runtime
                                        ' type is Cell itself; any other object attached to a grid
                                        ' cell is ignored.
                                        If (MyGrid.GetUserData(measureRow, measureColumn).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)) Then
                                            myCell = CType(MyGrid.GetUserData(measureRow, measureColumn), Microsoft.AnalysisServices.AdomdClient.Cell)
                                        End If
                                    End If
                                    If (Not myCell Is Nothing) Then
                                        ' The measure is resolved only for cells that carry an
                                        ' ADOMD Cell; cells without one contribute nothing.
                                        myMeasure = GetFastQueryMeasure(MyGridControl, measureRow, measureColumn)
                                    End If
                                    If (Not myMeasure Is Nothing) Then
                                        If (myMeasure.MeasureName.Equals(QueryMeasures(mi).MeasureName)) Then
                                            If (myMeasure.IsNumeric) Then
                                                ' Any matching numeric cell marks the column, even
                                                ' one with a Nothing value. A column whose matching
                                                ' cells are all empty therefore still yields a
                                                ' setter with a sum of 0. Example: values 10,
                                                ' Nothing and 5.5 give a total of 15.5.
                                                myIsMeasure = True
                                                If (myMeasure.IsNumeric AndAlso Not (myCell.Value Is Nothing)) Then
                                                    ' CDbl throws if a cell value cannot be converted to
                                                    ' Double.
                                                    mymeasureSum += CDbl(myCell.Value)
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                                If (myIsMeasure = True) Then
                                    Dim MyGroupSet As QueryAdomdCellMembers
                                    ' The column's drill-down members become the setter's group
                                    ' set, and the setter's UniqueName later names the chart
                                    ' group.
                                    MyGroupSet = GetFastDrillDownColumnElements(MyGridControl, measureColumn)
                                    MyGrpSetter = New GroupSetter(MyGroupSet, QueryMeasures(mi).MeasureName, TableAxisIndexEnum.Rows)
                                    MyGrpSetter.Value = mymeasureSum
                                    MyGrpSetter.MeasureCaption = QueryMeasures(mi).MeasureCaption
                                End If
                                If (Not MyGrpSetter Is Nothing) Then
                                    ' Columns with no matching numeric cell leave MyGrpSetter as
                                    ' Nothing and add nothing.
                                    MyGroupSetters.Add(MyGrpSetter)
                                End If

                            Next

                        End If
                    Next

                    'Prepare Grp...
                    Dim MyGrps As New CPStrings
                    If (MyGroupSetters.Count > 0) Then
                        Dim myGroupSetter As GroupSetter
                        For Each myGroupSetter In MyGroupSetters
                            ' Each setter contributes its UniqueName as one group label. The
                            ' length of this list sets the second dimension of the data array.
                            MyGrps.Add(myGroupSetter.UniqueName)
                        Next
                    End If

                    ' With no group, the method leaves before touching the member's data array,
                    ' groups or setters.
                    If (MyGrps.Count <= 0) Then
                        Exit Select
                    End If

                    'Prepare Measures + Groups...
                    Dim MySumMeasureCount As Int32
                    MySumMeasureCount = 0
                    Dim MyGrpCount As Int32
                    MyGrpCount = 0
                    For Each MyQueryMeasure As QueryMeasure In QueryMeasures
                        ' The count is 1 when any numeric measure carries the requested name and 0
                        ' otherwise, because the loop stops at the first match.
                        If (MyQueryMeasure.IsNumeric = True) Then
                            If (MyQueryMeasure.MeasureName.Equals(MyMeasureName)) Then
                                MySumMeasureCount += 1
                                Exit For
                            End If
                        End If
                    Next
                    MyGrpCount = MyGrps.Count

                    ' Sizes the data array for one series per summed measure and one point per
                    ' group. Data is fetched after this call, and the filled array is written back
                    ' by UpdateDataArray at the end.
                    MyQueryGraph2DAllMember.PrepareDataArray(MySumMeasureCount, MyGrpCount)

                    Dim myData As Array
                    myData = MyQueryGraph2DAllMember.Data

                    Dim MyMeasureCount As Int32
                    MyMeasureCount = 0
                    Dim MyGrpIndex As Int32
                    MyGrpIndex = 0
                    For mi As Int32 = 0 To QueryMeasures.Count - 1
                        If (QueryMeasures(mi).IsNumeric = True AndAlso QueryMeasures(mi).MeasureName.Equals(MyMeasureName)) Then
                            ' Both counters are incremented before use, so series and group
                            ' indexes start at 1: the first group of the first series is written
                            ' at (1, 1).
                            MyMeasureCount += 1
                            MyGrpIndex = 0
                            'Fill-in series...
                            For mg As Int32 = 0 To MyGrps.Count - 1
                                MyGrpIndex += 1
                                'Init Value...
                                myData.SetValue(0, MyMeasureCount, MyGrpIndex)
                                ' Each point is first set to 0, so a group with no setter for this
                                ' measure plots as zero. The lookup by group name and measure name
                                ' overwrites that 0 when a setter is found.
                                MyGrpSetter = Nothing
                                If (MyGroupSetters.Item(MyGrps(mg), QueryMeasures(mi).MeasureName) IsNot Nothing) Then
                                    MyGrpSetter = MyGroupSetters.Item(MyGrps(mg), QueryMeasures(mi).MeasureName)
                                End If

                                If (Not MyGrpSetter Is Nothing) Then
                                    myData.SetValue(MyGrpSetter.Value, MyMeasureCount, MyGrpIndex)
                                End If
                                ' Labels are prepared once per group, passing the setter found
                                ' here, or Nothing when the lookup failed.
                                MyQueryGraph2DAllMember.PrepareGraphLabels(MyGrpSetter, 0, "")
                            Next
                        End If
                    Next

                    ' Groups, setters and the filled array are stored on the member only after
                    ' every point is written.
                    MyQueryGraph2DAllMember.Groups = MyGrps
                    MyQueryGraph2DAllMember.GroupSetters = MyGroupSetters
                    MyQueryGraph2DAllMember.UpdateDataArray(myData)
                    MyGrid = Nothing

                ' Repeats the Rows scan unchanged: this branch also walks grid columns top to
                ' bottom and builds setters tagged TableAxisIndexEnum.Rows.
                Case TableAxisIndexEnum.Columns
                    Dim MyGrid As C1FlexGrid

                    MyGrid = MyGridControl

                    'Find measures...
                    Dim MyGroupSetters As New GroupSetters
                    Dim MyGrpSetter As GroupSetter
                    For mi As Int32 = 0 To QueryMeasures.Count - 1
                        If (QueryMeasures(mi).MeasureName.Equals(MyMeasureName)) Then
                            Dim mymeasureSum As Double
                            Dim myIsMeasure As Boolean
                            Dim myCell As Microsoft.AnalysisServices.AdomdClient.Cell
                            Dim myMeasure As QueryMeasure
                            Dim myFirstRow As Int32
                            myFirstRow = mvarFixedRowCount
                            For measureColumn As Int32 = mvarFixedColumnCount To MyGrid.Cols.Count - mvarSumColumnCount - 1
                                ' Each column restarts its sum, flag and setter, so totals never
                                ' carry over from one column to the next.
                                mymeasureSum = 0
                                myIsMeasure = False
                                myCell = Nothing
                                MyGrpSetter = Nothing
                                For measureRow As Int32 = myFirstRow To MyGrid.Rows.Count - mvarSumRowCount - 1
                                    myCell = Nothing
                                    myMeasure = Nothing
                                    If (Not MyGrid.GetUserData(measureRow, measureColumn) Is Nothing) Then
                                        If (MyGrid.GetUserData(measureRow, measureColumn).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)) Then
                                            myCell = CType(MyGrid.GetUserData(measureRow, measureColumn), Microsoft.AnalysisServices.AdomdClient.Cell)
                                        End If
                                    End If
                                    If (Not myCell Is Nothing) Then
                                        myMeasure = GetFastQueryMeasure(MyGridControl, measureRow, measureColumn)
                                    End If
                                    If (Not myMeasure Is Nothing) Then
                                        ' A cell whose measure has a different name, or is not
                                        ' numeric, neither marks the column nor adds to its sum.
                                        If (myMeasure.MeasureName.Equals(QueryMeasures(mi).MeasureName)) Then
                                            If (myMeasure.IsNumeric) Then
                                                myIsMeasure = True
                                                If (myMeasure.IsNumeric AndAlso Not (myCell.Value Is Nothing)) Then
                                                    mymeasureSum += CDbl(myCell.Value)
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                                If (myIsMeasure = True) Then
                                    Dim MyGroupSet As QueryAdomdCellMembers
                                    MyGroupSet = GetFastDrillDownColumnElements(MyGridControl, measureColumn)
                                    MyGrpSetter = New GroupSetter(MyGroupSet, QueryMeasures(mi).MeasureName, TableAxisIndexEnum.Rows)
                                    MyGrpSetter.Value = mymeasureSum
                                    MyGrpSetter.MeasureCaption = QueryMeasures(mi).MeasureCaption
                                End If
                                If (Not MyGrpSetter Is Nothing) Then
                                    MyGroupSetters.Add(MyGrpSetter)
                                End If

                            Next

                        End If
                    Next

                    'Prepare Grp...
                    Dim MyGrps As New CPStrings
                    If (MyGroupSetters.Count > 0) Then
                        Dim myGroupSetter As GroupSetter
                        For Each myGroupSetter In MyGroupSetters
                            MyGrps.Add(myGroupSetter.UniqueName)
                        Next
                    End If

                    ' An empty group list here also leaves a newly created member without a
                    ' prepared data array.
                    If (MyGrps.Count <= 0) Then
                        Exit Select
                    End If

                    'Prepare Measures + Groups...
                    Dim MySumMeasureCount As Int32
                    MySumMeasureCount = 0
                    Dim MyGrpCount As Int32
                    MyGrpCount = 0
                    For Each MyQueryMeasure As QueryMeasure In QueryMeasures
                        If (MyQueryMeasure.IsNumeric = True) Then
                            If (MyQueryMeasure.MeasureName.Equals(MyMeasureName)) Then
                                MySumMeasureCount += 1
                                Exit For
                            End If
                        End If
                    Next
                    MyGrpCount = MyGrps.Count

                    MyQueryGraph2DAllMember.PrepareDataArray(MySumMeasureCount, MyGrpCount)

                    Dim myData As Array
                    myData = MyQueryGraph2DAllMember.Data

                    Dim MyMeasureCount As Int32
                    MyMeasureCount = 0
                    Dim MyGrpIndex As Int32
                    MyGrpIndex = 0
                    For mi As Int32 = 0 To QueryMeasures.Count - 1
                        ' A measure must pass both the numeric test and the name test to get a
                        ' series; a non-numeric measure with the requested name is skipped here,
                        ' as it was in the count.
                        If (QueryMeasures(mi).IsNumeric = True AndAlso QueryMeasures(mi).MeasureName.Equals(MyMeasureName)) Then
                            MyMeasureCount += 1
                            MyGrpIndex = 0
                            'Fill-in series...
                            For mg As Int32 = 0 To MyGrps.Count - 1
                                MyGrpIndex += 1
                                'Init Value...
                                myData.SetValue(0, MyMeasureCount, MyGrpIndex)
                                MyGrpSetter = Nothing
                                ' The lookup runs twice, once to test and once to fetch; a missing
                                ' group and measure pair leaves the point at its initial 0.
                                If (MyGroupSetters.Item(MyGrps(mg), QueryMeasures(mi).MeasureName) IsNot Nothing) Then
                                    MyGrpSetter = MyGroupSetters.Item(MyGrps(mg), QueryMeasures(mi).MeasureName)
                                End If

                                If (Not MyGrpSetter Is Nothing) Then
                                    myData.SetValue(MyGrpSetter.Value, MyMeasureCount, MyGrpIndex)
                                End If
                                MyQueryGraph2DAllMember.PrepareGraphLabels(MyGrpSetter, 0, "")
                            Next
                        End If
                    Next

                    MyQueryGraph2DAllMember.Groups = MyGrps
                    MyQueryGraph2DAllMember.GroupSetters = MyGroupSetters
                    ' UpdateDataArray receives the same array obtained from Data, now holding the
                    ' summed column totals.
                    MyQueryGraph2DAllMember.UpdateDataArray(myData)
                    MyGrid = Nothing

            End Select
        End Sub


#End Region


    End Class

End Namespace
