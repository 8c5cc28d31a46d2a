' Builds hover tooltip text for the cube results grid and routes mouse releases on it by button
' and display mode. The MouseMove handler reads the user data attached to the hovered cell and
' chooses the text by that object's exact runtime type. ADOMD members go through GetToolTip, which
' assembles caption, level, member properties, measure statistics, hierarchy and dimension lines
' from mvarCurrentCube and QueryTableResult. The MouseUp handler records the released cell in
' mvarMouseRow/mvarMouseCol, sends right clicks to OnFastMouseUp or OnFullMouseUp, and classifies
' left clicks only while mvarPerFormsort is set.
Imports GarroTix.Connectors.MSOlap80.AdomdParser
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.UDFDefinitions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Orion.Core
Imports GarroTix.Orion
Imports GarroTix.Utility
Imports GarroTix.WinForms
Imports GarroTix.MiniGraph
Imports C1.Win.C1FlexGrid


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements IQueryGridSyle

#Region " Data members "
#End Region


#Region " Properties area "

#End Region

#Region " Private Methods "



    ''' <summary>
    ''' Text is appended in a fixed order: caption, then level details or measure statistics, then
    ''' hierarchy/dimension lines, and last the member-property lines gathered in mpomstr. Any
    ''' exception outside the inner Try blocks discards everything built so far and returns an empty
    ''' string, which the mouse-move handler shows as no tooltip. The ByRef member is only read
    ''' here.
    ''' </summary>
    Private Function GetToolTip(ByRef MyMember As Microsoft.AnalysisServices.AdomdClient.Member) As String
        Try
            Dim MyLevel As Server.Level
            ' The lookup result can be Nothing; it is tested here and again before the hierarchy
            ' section, so an unresolved level yields only the caption plus any measure statistics.
            MyLevel = mvarCurrentCube.LevelFromUniqueName(MyMember.LevelName)

            Dim mtstr, mStr, mpomstr As String
            mStr = My.Resources.CubePlayerLocalization.Z00003_CAPTION & MyMember.Caption & vbCrLf
            mpomstr = ""

            ' Members of the measure level skip this block and reach the ElseIf below, which
            ' reports statistics instead of level details.
            If Not MyLevel Is Nothing AndAlso Not MyLevel.IsMeasureLevel Then

                ' Depth is shown against Levels.Count - 1; for example a hierarchy with 4 levels
                ' and a member at depth 2 shows "2" and "3" around the localized separator text.
                mStr = mStr & My.Resources.CubePlayerLocalization.Z00003_LEVEL_DEPTH & MyLevel.Depth & My.Resources.CubePlayerLocalization.Z00003_LEVEL_OF & (MyLevel.Heirarchy.Levels.Count - 1).ToString & vbCrLf
                mStr = mStr & My.Resources.CubePlayerLocalization.Z00003_LEVEL_CAPTION & MyLevel.Caption & vbCrLf
                If MyLevel.Description <> "" Then
                    mStr = mStr & "-----------------" & vbCrLf
                    ' Long descriptions are cut: a 620-character description shows its first 500
                    ' characters followed by "...".
                    If MyLevel.Description.Length > 500 Then
                        mStr = mStr & MyLevel.Description.Substring(0, System.Math.Min(500, MyLevel.Description.Length)) & "..."
                    Else
                        mStr = mStr & MyLevel.Description
                    End If
                    mStr = mStr & vbCrLf & "-----------------" & vbCrLf
                End If

                ' Reading the member description sits in its own Try so a failure there is
                ' swallowed and the level lines already in mStr are kept.
                Try
                    If MyMember.Description <> "" Then
                        mStr = mStr & "----------------------" & vbCrLf
                        mStr = mStr & MyMember.Description & vbCrLf & vbCrLf
                    End If
                Catch ex As Exception

                End Try

                ' Exit Try inside this block leaves only this block, so a missing member or empty
                ' property set still lets the hierarchy and dimension lines be added afterwards.
                Try
                    Dim MyArr() As String
                    Dim MyList As New List(Of String)
                    Dim Podudaranje As Boolean = False

                    Dim myPropNames As String = ""

                    ' The returned string is split on "||"; for example "A||B" gives two property
                    ' names to request.
                    myPropNames = ToolTipMP_Vrati(MyLevel.HierarchyUniqueName, "")

                    ' When CPVersion1 equals "2.0" MyList stays empty, so no member properties are
                    ' fetched or shown.
                    If CPVersion1 <> "2.0" Then
                        If Not String.IsNullOrEmpty(myPropNames) Then
                            MyArr = Split(myPropNames, "||")
                        End If
                        ' MyArr is assigned only for a non-empty name string; otherwise it stays
                        ' Nothing and the fallback uses every property of the level, but only when
                        ' IsMemberPropertyInToolTipAlways is set.
                        If MyArr IsNot Nothing AndAlso MyArr.Length > 0 Then
                            For Each Clan As String In MyArr
                                MyList.Add(Clan)
                            Next
                        Else

                            If Me.IsMemberPropertyInToolTipAlways Then
                                For Each myprop As Server.LevelProperty In MyLevel.LevelProperties
                                    MyList.Add(myprop.UniqueName)
                                Next

                            End If
                        End If
                    End If

                    Dim MyMPervo As Server.Member = Nothing

                    ' Parent-child hierarchies use the _ParentChilde lookup and property
                    ' collection; all others use the regular ones. Both pass the requested names
                    ' in MyList.
                    If MyList.Count >= 1 Then

                        If MyLevel.Heirarchy.IsParentChildHierarchy Then
                            MyMPervo = MyLevel.MemberFromUniqueName_ParentChilde(MyMember.UniqueName, False, MyList)

                            If MyMPervo Is Nothing Then Exit Try
                            If MyMPervo.CustomMemberProperties_ParentChilde Is Nothing Then Exit Try
                            If MyMPervo.CustomMemberProperties_ParentChilde.Count <= 0 Then Exit Try

                            For Each myprop As Server.MemberProperty In MyMPervo.CustomMemberProperties_ParentChilde
                                ' Each property adds a new line "Caption:     Value"; two
                                ' properties give vbCrLf & "Color:     Red" & vbCrLf & "Size:
                                ' L". If a Value is Nothing, ToString throws into the inner Catch,
                                ' and lines added before it stay in mpomstr.
                                mtstr = mpomstr & vbCrLf & myprop.Caption & ":     " & myprop.Value.ToString
                                mpomstr = mtstr
                            Next
                        Else
                            MyMPervo = MyLevel.MemberFromUniqueName(MyMember.UniqueName, False, MyList)

                            If MyMPervo Is Nothing Then Exit Try
                            If MyMPervo.CustomMemberProperties Is Nothing Then Exit Try
                            If MyMPervo.CustomMemberProperties.Count <= 0 Then Exit Try

                            For Each myprop As Server.MemberProperty In MyMPervo.CustomMemberProperties
                                mtstr = mpomstr & vbCrLf & myprop.Caption & ":     " & myprop.Value.ToString
                                mpomstr = mtstr
                            Next
                        End If

                    End If
                Catch ex As Exception

                End Try

            ElseIf Not QueryTableResult Is Nothing AndAlso Not QueryTableResult.QueryMeasures Is Nothing AndAlso QueryTableResult.QueryMeasures.Count > 0 Then
                Dim MyMeasure As QueryMeasure = Nothing
                ' The measure is found by the hovered member's unique name in the result's
                ' QueryMeasures collection.
                MyMeasure = QueryTableResult.QueryMeasures.Item(MyMember.UniqueName)

                If Not MyMeasure Is Nothing Then
                    ' The max line is left out while MeasureMaxValue still equals -1.0E+30, the
                    ' min line while MeasureMinValue equals 1.0E+30; the average needs both plus a
                    ' non-zero MeasureTrueCellCount, which keeps the division from dividing by
                    ' zero.
                    If MyMeasure.MeasureMaxValue <> -1.0E+30 Then
                        mStr = mStr & My.Resources.CubePlayerLocalization.Z00003_MAX_VALUE & FormatNumber(MyMeasure.MeasureMaxValue, 2, TriState.True, TriState.False, TriState.True) & vbCrLf
                    End If
                    If MyMeasure.MeasureMaxValue <> -1.0E+30 AndAlso MyMeasure.MeasureMinValue <> 1.0E+30 Then
                        If MyMeasure.MeasureTrueCellCount <> 0 Then
                            ' Average is MeasureTotalSum / MeasureTrueCellCount; for example a sum
                            ' of 300 over 4 cells shows 75.00, formatted with two decimals, a
                            ' leading digit and digit grouping.
                            mStr = mStr & My.Resources.CubePlayerLocalization.Z00003_AVG_VALUE & FormatNumber(MyMeasure.MeasureTotalSum / MyMeasure.MeasureTrueCellCount, 2, TriState.True, TriState.False, TriState.True) & vbCrLf
                        End If
                    End If
                    If MyMeasure.MeasureMinValue <> 1.0E+30 Then
                        mStr = mStr & My.Resources.CubePlayerLocalization.Z00003_MIN_VALUE & FormatNumber(MyMeasure.MeasureMinValue, 2, TriState.True, TriState.False, TriState.True) & vbCrLf
                    End If


                    If MyMeasure.Description <> "" Then
                        mStr = mStr & "----------------------" & vbCrLf
                        mStr = mStr & MyMeasure.Description & vbCrLf & vbCrLf
                    End If

                End If
            End If



            ' Runs for any resolved level, including the measure level. When dimension and
            ' hierarchy unique names differ, the hierarchy name and description come before the
            ' dimension; otherwise only the dimension is named, followed by the hierarchy
            ' description.
            If Not MyLevel Is Nothing Then
                If MyLevel.Dimension.UniqueName <> MyLevel.Heirarchy.UniqueName Then
                    mStr = mStr & My.Resources.CubePlayerLocalization.Z00003_HIERARCHY & MyLevel.Heirarchy.Name & vbCrLf
                    If MyLevel.Heirarchy.Description <> "" Then
                        mStr = mStr & "-----------------" & vbCrLf
                        If MyLevel.Heirarchy.Description.Length > 500 Then
                            mStr = mStr & MyLevel.Heirarchy.Description.Substring(0, System.Math.Min(500, MyLevel.Heirarchy.Description.Length)) & "..."
                        Else
                            mStr = mStr & MyLevel.Heirarchy.Description
                        End If
                        mStr = mStr & vbCrLf & "-----------------" & vbCrLf
                    End If
                    mStr = mStr & My.Resources.CubePlayerLocalization.Z00003_DIMENSION & MyLevel.Dimension.Name
                Else
                    mStr = mStr & My.Resources.CubePlayerLocalization.Z00003_DIMENSION & MyLevel.Dimension.Name
                    If MyLevel.Heirarchy.Description <> "" Then
                        mStr = mStr & vbCrLf
                        mStr = mStr & "-----------------" & vbCrLf
                        If MyLevel.Heirarchy.Description.Length > 500 Then
                            mStr = mStr & MyLevel.Heirarchy.Description.Substring(0, System.Math.Min(500, MyLevel.Heirarchy.Description.Length)) & "..."
                        Else
                            mStr = mStr & MyLevel.Heirarchy.Description
                        End If
                        mStr = mStr & vbCrLf & "-----------------" & vbCrLf
                    End If
                End If
            End If

            ' Member-property lines go last, after their own separator, and only when at least one
            ' line was collected.
            If Not String.IsNullOrEmpty(mpomstr) AndAlso mpomstr <> "" Then
                mStr = mStr & vbCrLf & "----------------------"
                mStr = mStr & mpomstr & vbCrLf
            End If


            Return mStr
        Catch ex As Exception
            Return ""
        End Try
    End Function



    ''' <summary>
    ''' Shows the tooltip for the grid cell under the mouse.
    ''' </summary>
    Protected Overridable Sub OnGridQueryResultsMouseMove(ByVal MySender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridQueryResults_MULTI.MouseMove
        Try
            ' The tooltip is created on the first move, bound to the GridQueryResults handle, and
            ' reused; later steps change only its text and colors.
            If mvarTooltip Is Nothing Then mvarTooltip = New Common.Tooltips(GridQueryResults.Handle.ToInt32, "", True)
            ' With tooltips switched off the text is cleared on every move, so one left from
            ' earlier disappears.
            If Not ShowToolTip Then
                mvarTooltip.ToolTipText = ""
                Exit Sub
            End If
            ' GetType Is compares exact types, so only these two grid classes are handled; any
            ' other sender returns before anything is read.
            If MySender.GetType Is GetType(C1.Win.C1FlexGrid.C1FlexGrid) OrElse MySender.GetType Is GetType(MultiSelectFlexGrid) Then
                'OK
            Else
                Exit Sub
            End If

            Dim mstrtt, mt As String
            Dim myC As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell
            Dim myMember As Microsoft.AnalysisServices.AdomdClient.Member
            Dim myCell As Microsoft.AnalysisServices.AdomdClient.Cell
            Dim myGrid As C1.Win.C1FlexGrid.C1FlexGrid
            Dim myMouseRow As Integer
            Dim myMouseCol As Integer
            mstrtt = ""
            mt = ""

            myGrid = CType(MySender, C1.Win.C1FlexGrid.C1FlexGrid)
            myMouseRow = myGrid.MouseRow
            myMouseCol = myGrid.MouseCol
            ' MouseRow and MouseCol are negative when the pointer is outside the cells; clearing
            ' the text stops a stale tooltip from lingering.
            If myMouseRow < 0 Then
                mvarTooltip.ToolTipText = ""
                Exit Sub
            End If
            If myMouseCol < 0 Then
                mvarTooltip.ToolTipText = ""
                Exit Sub
            End If
            With myGrid
                ' The text comes from the object stored in the hovered cell's UserData; cells
                ' without one clear the tooltip.
                If .GetUserData(myMouseRow, myMouseCol) Is Nothing Then
                    mvarTooltip.ToolTipText = ""
                    Exit Sub
                End If

                Dim myCaseValue As Boolean = True

                ' Select Case True runs the first Case whose expression is True. Each test is an
                ' exact-type match, so subclasses of these types fall to Case Else and clear the
                ' tooltip.
                Select Case myCaseValue
                    Case GetType(QueryTableParserMember) Is .GetUserData(myMouseRow, myMouseCol).GetType
                        mt = CType(.GetUserData(myMouseRow, myMouseCol), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember).Caption
                        mstrtt = CType(.GetUserData(myMouseRow, myMouseCol), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember).ShortTooltip


                    Case GetType(QueryTableCell) Is .GetUserData(myMouseRow, myMouseCol).GetType
                        myC = CType(.GetUserData(myMouseRow, myMouseCol), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)

                        ' The measure caption is prefixed only when the cell supplies a non-empty
                        ' ShortTooltip, so empty cells give no tooltip.
                        mstrtt = myC.ShortTooltip
                        If Not myC.FormattedValueOriginal Is Nothing Then mt = myC.FormattedValueOriginal.ToString
                        If mstrtt <> "" Then
                            mstrtt = My.Resources.CubePlayerLocalization.Z00003_MEASURE & myC.CellMeasureCaption & vbCrLf & mstrtt
                        End If


                    ' Raw ADOMD members get the detailed text assembled by GetToolTip above.
                    Case GetType(Microsoft.AnalysisServices.AdomdClient.Member) Is .GetUserData(myMouseRow, myMouseCol).GetType
                        myMember = CType(.GetUserData(myMouseRow, myMouseCol), Microsoft.AnalysisServices.AdomdClient.Member)
                        mt = myMember.Caption
                        mstrtt = GetToolTip(myMember)

                    Case GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Is .GetUserData(myMouseRow, myMouseCol).GetType
                        myCell = CType(.GetUserData(myMouseRow, myMouseCol), Microsoft.AnalysisServices.AdomdClient.Cell)

                        ' If reading the formatted value or building the text throws, the Catch
                        ' rebuilds both separately and appends the exception message, after a
                        ' blank line when there is other text. A second throw from GetToolTip
                        ' reaches the outer handler.
                        Try
                            If Not myCell Is Nothing AndAlso Not myCell.Value Is Nothing AndAlso myCell.FormattedValue <> "" Then mt = myCell.FormattedValue
                            mstrtt = GetToolTip(myCell, myMouseRow, myMouseCol)
                        Catch ex As Exception
                            Try
                                mt = myCell.FormattedValue
                            Catch ex2 As Exception
                                mt = ""
                            End Try

                            mstrtt = GetToolTip(myCell, myMouseRow, myMouseCol)

                            If String.IsNullOrEmpty(mstrtt) Then
                                mstrtt = mstrtt & ex.Message.ToString
                            Else
                                mstrtt = mstrtt & vbCrLf & vbCrLf & ex.Message.ToString
                            End If

                        End Try

                    Case Else
                        mvarTooltip.ToolTipText = ""
                        Exit Sub
                End Select


                ' Tooltip colors copy the hovered cell's style, so the tooltip matches the cell it
                ' describes.
                If Not .GetCellStyle(myMouseRow, myMouseCol) Is Nothing Then
                    mvarTooltip.BackColor = .GetCellStyle(myMouseRow, myMouseCol).BackColor
                    mvarTooltip.TextColor = .GetCellStyle(myMouseRow, myMouseCol).ForeColor
                End If


            End With

            'Mini graph
            If Not Me.varMiniGraph Is Nothing Then
                ' The lookup uses the top-left cell of the merged range in GridQueryControl, so
                ' every cell of a merged block finds the same entry; where a renderer exists there
                ' the text tooltip is blanked.
                Dim myCellRelfectTopLeftCell As C1.Win.C1FlexGrid.CellRange = Me.GridQueryControl.GetMergedRange(myMouseRow, myMouseCol)
                Dim myGraph As IGraphRenderer = Me.varMiniGraph(myCellRelfectTopLeftCell.TopRow, myCellRelfectTopLeftCell.LeftCol)
                If myGraph IsNot Nothing Then
                    mstrtt = ""
                End If
            End If

            ' Assigning only on change avoids resetting the tooltip on each pixel of movement
            ' within one cell.
            If Not mstrtt = mvarTooltip.ToolTipText Then mvarTooltip.ToolTipText = mstrtt
        Catch ex As Exception
            ' Errors are passed to Orion.Utility.E and not rethrown, so the grid's event
            ' processing continues.
            Orion.Utility.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles mouse clicks on the results grid.
    ''' </summary>
    Protected Overridable Sub OnGridQueryResultsMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridQueryResults_MULTI.MouseUp
        Try
            ' The stored position is reset before validation, so a release outside the cells
            ' leaves -1/-1 for any code that reads these fields.
            mvarMouseRow = -1
            mvarMouseCol = -1

            Dim myGrid As C1.Win.C1FlexGrid.C1FlexGrid
            myGrid = CType(sender, C1.Win.C1FlexGrid.C1FlexGrid)
            ' A sender that is not a C1FlexGrid makes CType throw, which the outer Catch reports;
            ' the Nothing check covers a null sender.
            If myGrid Is Nothing Then Exit Sub

            Dim myMouseRow As Integer = myGrid.MouseRow
            Dim myMouseCol As Integer = myGrid.MouseCol
            Dim myIsColumn As Boolean
            Dim myIsFixedRow As Boolean
            Dim myIsData As Boolean
            Dim ccount As Integer
            Dim rcount As Integer
            If myMouseRow < 0 Then Exit Sub
            If myMouseCol < 0 Then Exit Sub
            mvarMouseRow = myMouseRow
            mvarMouseCol = myMouseCol

            ' Right clicks go to the handler for the current display mode with the grid and cell;
            ' fast and print modes share one. Other buttons do nothing.
            Select Case e.Button
                Case Windows.Forms.MouseButtons.Right
                    Select Case mvarDisplayMode

                        Case DisplayModeEnum.FastMode, DisplayModeEnum.PrintMode
                            OnFastMouseUp(myGrid, myMouseRow, myMouseCol, e)
                        Case DisplayModeEnum.FullMode
                            OnFullMouseUp(myGrid, myMouseRow, myMouseCol, e)
                    End Select

                Case Windows.Forms.MouseButtons.Left
                    If Not mvarPerFormsort Then
                        Exit Sub
                    End If
                    Select Case mvarDisplayMode
                        Case DisplayModeEnum.FastMode, DisplayModeEnum.PrintMode
                            myIsColumn = False
                            myIsFixedRow = False
                            myIsData = False
                            With GridQueryControl
                                ccount = mvarQueryTableResult.FixedColumnCount
                                rcount = mvarQueryTableResult.FixedRowCount
                                ' Cells are classified against the grid's fixed counts. With 2
                                ' fixed rows and 3 fixed columns, (1,5) is a header row, (4,1) a
                                ' row-label column and (4,5) data, which returns at once.
                                If mvarMouseRow < .Rows.Fixed Then
                                    myIsColumn = False
                                    myIsFixedRow = True
                                    myIsData = False
                                ElseIf mvarMouseCol < .Cols.Fixed Then
                                    myIsColumn = True
                                    myIsFixedRow = False
                                    myIsData = False
                                Else
                                    myIsData = mvarMouseRow >= .Rows.Fixed
                                    myIsData = myIsData And (mvarMouseRow < .Rows.Count)
                                    myIsData = myIsData And (mvarMouseCol >= .Cols.Fixed)
                                    myIsData = myIsData And (mvarMouseCol < .Cols.Count)
                                End If
                                If myIsData Then Exit Sub
                                If Not myIsColumn Then
                                    If Not myIsFixedRow Then
                                        If Not myIsData Then Exit Sub
                                    End If
                                End If
                                ' Only header-row cells right of the fixed columns get here; the
                                ' corner cells exit. Members of the measures level exit, and
                                ' without a member a column past FixedColumnCount + ColumnCount
                                ' exits; every path then ends at the Exit Sub below.
                                If mvarMouseRow < .Rows.Fixed Then

                                    If mvarMouseCol < .Cols.Fixed Then Exit Sub
                                    If mvarMouseCol >= .Cols.Fixed Then
                                        Dim mymem As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
                                        Try
                                            If myIsFixedRow Then
                                                If Not (.GetUserData(mvarMouseRow, mvarMouseCol) Is Nothing) AndAlso (.GetUserData(mvarMouseRow, mvarMouseCol).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)) Then
                                                    mymem = CType(.GetUserData(mvarMouseRow, mvarMouseCol), Microsoft.AnalysisServices.AdomdClient.Member)
                                                End If

                                            End If
                                            If Not (mymem Is Nothing) Then
                                                ' Both sides are upper-cased, so the measures-level
                                                ' name matches regardless of letter case.
                                                If mymem.LevelName.ToUpper.Equals("[Measures].[MeasuresLevel]".ToUpper()) Then Exit Sub
                                            Else
                                                If mvarMouseCol >= Me.QueryTableResult.FixedColumnCount + Me.QueryTableResult.ColumnCount Then Exit Sub
                                            End If

                                        Catch ex As Exception

                                        End Try

                                        Exit Sub
                                    End If

                                End If
                            End With
                        ' Full mode takes the data area to start at the result's FixedColumnCount
                        ' rather than the grid's Cols.Fixed; with FixedColumnCount 2, a body-row
                        ' click at column 2 already counts as data and returns.
                        Case DisplayModeEnum.FullMode
                            myIsColumn = False
                            myIsFixedRow = False
                            myIsData = False
                            ccount = mvarQueryTableResult.FixedColumnCount
                            rcount = mvarQueryTableResult.FixedRowCount
                            With GridQueryControl
                                myIsData = mvarMouseRow >= .Rows.Fixed
                                myIsData = myIsData And (mvarMouseRow < .Rows.Count)
                                myIsData = myIsData And (mvarMouseCol >= ccount)
                                myIsData = myIsData And (mvarMouseCol < .Cols.Count)
                                If myIsData Then Exit Sub
                                If mvarMouseRow < .Rows.Fixed Then
                                    ' Header cells above the row-label columns, except column 0,
                                    ' exit the same way in either ResultsMode.
                                    If mvarMouseCol < mvarQueryTableResult.FixedColumnCount AndAlso mvarMouseCol > 0 Then
                                        If Me.QueryTableResult.ResultsMode = GridResultsModeEnum.Rows Then
                                            Exit Sub
                                        Else
                                            Exit Sub
                                        End If
                                    ElseIf mvarMouseCol >= mvarQueryTableResult.FixedColumnCount AndAlso mvarMouseCol > 0 AndAlso mvarMouseCol < (mvarQueryTableResult.FixedColumnCount + mvarQueryTableResult.ColumnCount) Then

                                        Dim myMemberParser As QueryTableParserMember
                                        Try
                                            ' The grid column is converted to a result column by
                                            ' subtracting ccount; with ccount 2, column 5 asks for
                                            ' result column 3 in the clicked row.
                                            myMemberParser = mvarQueryTableResult.GetColumnParserMember(myMouseRow, myMouseCol - ccount)
                                            If Me.QueryTableResult.ResultsMode = GridResultsModeEnum.Rows Then
                                                Exit Sub
                                            End If

                                            If Not myMemberParser Is Nothing Then
                                                If myMemberParser.LevelName.ToUpper.Equals("[Measures].[MeasuresLevel]".ToUpper()) Then

                                                End If
                                            Else

                                            End If
                                        Catch ex As Exception

                                        End Try
                                        ' Every path through this header branch leaves the handler
                                        ' here, whatever the parser member lookup returned or
                                        ' threw.
                                        Exit Sub
                                    End If
                                End If
                            End With
                    End Select
            End Select

        Catch ex As Exception
            Orion.Utility.E(ex)
        End Try
    End Sub
#End Region


End Class
End Namespace
