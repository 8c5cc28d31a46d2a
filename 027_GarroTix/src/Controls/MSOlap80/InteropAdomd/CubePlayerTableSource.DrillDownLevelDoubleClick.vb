Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseAdomdClass
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Orion
Imports GarroTix.Strings
Imports GarroTix.Strings.CopyCitizen
Imports Microsoft.AnalysisServices.Adomdclient

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle
#Region "PROPS"

#End Region

#Region "CubePlayer Events"
#Region "Table Control Standars"
        ''' <summary>
        ''' Handles  DrillDownLevel functionality
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Friend Overridable Sub DrillDownLevelDblClick(ByVal sender As Object, ByVal e As EventArgs)
            '''''''''''''''''''''''''''''''''
            'now we are entering the Designer's zone
            'artifial code prevails :)
            CheckForDesigner()
            ' IsItDesigner is cleared before the hand-off, so the next call takes the normal drill
            ' path unless CheckForDesigner sets it again. An exception from DesignerCommandClick
            ' is logged, and the method still returns here.
            If IsItDesigner Then
                Try
                    'shoo the demons away
                    IsItDesigner = False
                    ' The fourth argument is False here and True in DrillDownLevelDblClickExt.
                    ' Apart from that the designer call is the same.
                    DesignerCommandClick(sender, Nothing, _
                               "DDLevel", False, "", Nothing, "", "", Nothing, Nothing)
                Catch ex As Exception
                    GarroTix.Orion.Utility.E(ex)
                End Try
                Exit Sub
            End If
            '''''''''''''''''''''''''''''''''
            Dim levelUniqueName As String = ""
            Dim aNewInsertMDX As String = ""
            If sender Is Nothing Then Exit Sub
            ' The exact type is compared, so a class derived from ToolStripMenuItem is rejected as
            ' well.
            If Not sender.GetType() Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
                Exit Sub
            End If
            Dim item As ToolStripMenuItem = sender
            If item Is Nothing Then Exit Sub
            ' The Tag holds the clicked member, either a QueryTableParserMember or an ADOMD
            ' Member. Without it there is nothing to drill.
            If item.Tag Is Nothing Then Exit Sub

            'SO: Ok, now the code will pipe a MDX string, for further processin.
            Dim NextLevel As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
            Dim calculatededMeasureMDX As String
            Dim _CloneQTR As QueryTableResult
            ' A separate QueryTableResult is built from the stored base MDX only when table
            ' operations exist and that base query is set. Otherwise the live QueryTableResult
            ' itself is used, so the Extract and Get calls below work on the displayed result and
            ' not on a fresh instance.
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(Me.TableOperationsBaseMDX) Then
                'This is the base MDX _WITHOUT_ the calculated measures!!
                calculatededMeasureMDX = Me.TableOperationsBaseMDX

                Dim thisCube = QueryTableResult.SelectedCube

                'Create this working instance of QueryTableResult 
                'Make sure that Parsing WON't happen
                _CloneQTR = New QueryTableResult(thisCube, calculatededMeasureMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                ' Table operations and display mode are carried over so the checks further down
                ' read the same state as the displayed result.
                _CloneQTR.TableOperationsList = QueryTableResult.TableOperationsList
                _CloneQTR.DisplayMode = QueryTableResult.DisplayMode
                'Copy the QueryMeasures - naturally the other KPI/ "Sum" and "Average"
                'have to be deleted/not included
                Try
                    Dim measureString As String = Me.TableOperationsQueryMeasures
                    For Each measure As QueryMeasure In QueryTableResult.QueryMeasures
                        ' Measures whose caption contains SUMA_STRING or AVG_STRING are left out
                        ' of the working copy because the base query holds no sum or average. If
                        ' either string is Nothing, Contains throws and the empty Catch swallows
                        ' it. The copy then keeps only the measures added before that point.
                        If Not (measure.MeasureCaption.Contains(SUMA_STRING) OrElse measure.MeasureCaption.Contains(AVG_STRING)) Then
                            _CloneQTR.QueryMeasures.Add(measure)
                        End If
                    Next
                Catch ex As Exception

                End Try
            Else
                _CloneQTR = Me.QueryTableResult
            End If

            Select Case True
                Case item.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                    Dim tag As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember = item.Tag
                    NextLevel = tag.Level
                    ' A level without a NextLevel cannot be drilled, so NextLevel becomes Nothing
                    ' and the method ends at the check below.
                    If Not NextLevel.NextLevel Is Nothing Then NextLevel = NextLevel.NextLevel Else NextLevel = Nothing
                Case item.Tag.GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    Dim tag As Microsoft.AnalysisServices.AdomdClient.Member = item.Tag
                    ' An ADOMD member is resolved to a Level of the current cube through its
                    ' LevelName.
                    NextLevel = mvarCurrentCube.LevelFromUniqueName(tag.LevelName)
                    If Not NextLevel.NextLevel Is Nothing Then NextLevel = NextLevel.NextLevel Else NextLevel = Nothing
            End Select

            ' NextLevel is Nothing here on the lowest level, or for any Tag type other than the
            ' two handled above. In that case no history entry is made and no query runs.
            If NextLevel Is Nothing Then Exit Sub


            'Going to check for tag/type first
            Select Case True
                Case (item.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember))
                    'Paqnetsum za NEXTHISTORYITEMIN tuka
                    Dim tag As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember = item.Tag
                    'ok, now that history item has to know on which axe did the member do his magic
                    'and add the previous level definition with the string from the drilldown member!
                    If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
                    ' Each drill-down replaces the pending history entry. It is named after the
                    ' target level, not the clicked member. With a level caption of "Month" the
                    ' friendly name reads "DD " & MENU_LEVEL & "(Month)".
                    mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DrillDownLevel)
                    mvarQueryInternalBase.ShortName = NextLevel.Caption
                    mvarQueryInternalBase.ItemUniqueName = NextLevel.UniqueName
                    mvarQueryInternalBase.FriendlyName = "DD " & My.Resources.CubePlayerLocalization.MENU_LEVEL & "(" & NextLevel.Caption & ")"
                    ' A parser member carries its own axis and hierarchy name. The ADOMD member
                    ' branch below has to look up both.
                    Select Case tag.TableAxisIndex
                        Case TableAxisIndexEnum.RowTableAxis
                            Dim rowDimListFromUniqueNames As New CPStrings
                            _CloneQTR.ExtractRowDimensions(rowDimListFromUniqueNames, True)
                            ' The level string is built against the axis the member sits on, using
                            ' the number of hierarchies found on that axis.
                            levelUniqueName = _CloneQTR.QueryAxisObjects(AxisEnum.Rows).GetDescendantLevelString(tag.HierarchyUniqueName, NextLevel.UniqueName, tag.UniqueName, rowDimListFromUniqueNames.Count)
                            aNewInsertMDX = _CloneQTR.GetInsertDimensionMdx(tag.Level.Heirarchy, rowDimListFromUniqueNames, levelUniqueName, , TableAxisIndexEnum.RowTableAxis, True)
                        Case TableAxisIndexEnum.ColumnTableAxis
                            Dim colDimListFromUniqueNames As New CPStrings
                            _CloneQTR.ExtractColumnDimensions(colDimListFromUniqueNames, True)
                            levelUniqueName = _CloneQTR.QueryAxisObjects(AxisEnum.Columns).GetDescendantLevelString(tag.HierarchyUniqueName, NextLevel.UniqueName, tag.UniqueName, colDimListFromUniqueNames.Count)
                            aNewInsertMDX = _CloneQTR.GetInsertDimensionMdx(tag.Level.Heirarchy, colDimListFromUniqueNames, levelUniqueName, , TableAxisIndexEnum.ColumnTableAxis, True)
                    End Select

                Case (item.Tag.GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member))
                    '''''''''''   IF YOU TOUCH ANYTHING IN THE SECTION BELOW - GO AND SHOOT YOURSELF !!!
                    Dim tag As Microsoft.AnalysisServices.AdomdClient.Member = item.Tag
                    'ok, now that history item has to know on which axe did the member do his magic
                    'and add the previous level definition with the string from the drilldown member!
                    If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
                    mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DrillDownLevel)
                    mvarQueryInternalBase.ShortName = NextLevel.Caption
                    mvarQueryInternalBase.ItemUniqueName = NextLevel.UniqueName
                    mvarQueryInternalBase.FriendlyName = "DD " & My.Resources.CubePlayerLocalization.MENU_LEVEL & "(" & NextLevel.Caption & ")"
                    ' If the axis is neither rows nor columns, or the axis holds no hierarchies,
                    ' Exit Select leaves only this inner Select. aNewInsertMDX then stays empty,
                    ' and that empty string is still passed on to LetsExecute.
                    Select Case GetTableAxisIndex(tag)
                        Case TableAxisIndexEnum.RowTableAxis
                            'listak su unique names-ove na wsichki dimensions -> row dimensions -> BAD coding, duuh!
                            If _CloneQTR.CPRowQueryHierarchies Is Nothing Then Exit Select
                            If _CloneQTR.CPRowQueryHierarchies.Count <= 0 Then Exit Select
                            Dim rowDimList As New CPStrings
                            ' Here the list comes straight from CPRowQueryHierarchies, in their
                            ' order, not through ExtractRowDimensions as in the parser-member
                            ' branch.
                            For Each _QueryHier As Heirarchy In _CloneQTR.CPRowQueryHierarchies
                                rowDimList.Add(_QueryHier.UniqueName)
                            Next

                            levelUniqueName = _CloneQTR.QueryAxisObjects(AxisEnum.Rows).GetDescendantLevelString(mvarCurrentCube.GetParentHeirarchyUniqueName(tag), NextLevel.UniqueName, tag.UniqueName, rowDimList.Count)
                            'Observe that the Dimension-PARENT 
                            aNewInsertMDX = _CloneQTR.GetInsertDimensionMdx(_CloneQTR.CPRowQueryHierarchies(mvarCurrentCube.GetParentHeirarchyUniqueName(tag)), rowDimList, levelUniqueName, , TableAxisIndexEnum.RowTableAxis, True)
                        Case TableAxisIndexEnum.ColumnTableAxis
                            If _CloneQTR.CPColumnQueryHierarchies Is Nothing Then Exit Select
                            If _CloneQTR.CPColumnQueryHierarchies.Count <= 0 Then Exit Select
                            Dim colDimList As New CPStrings
                            For Each _QueryHier As Heirarchy In _CloneQTR.CPColumnQueryHierarchies
                                colDimList.Add(_QueryHier.UniqueName)
                            Next
                            levelUniqueName = _CloneQTR.QueryAxisObjects(AxisEnum.Columns).GetDescendantLevelString(mvarCurrentCube.GetParentHeirarchyUniqueName(tag), NextLevel.UniqueName, tag.UniqueName, colDimList.Count)
                            'Observe that the Dimension-PARENT 
                            aNewInsertMDX = _CloneQTR.GetInsertDimensionMdx(_CloneQTR.CPColumnQueryHierarchies(mvarCurrentCube.GetParentHeirarchyUniqueName(tag)), colDimList, levelUniqueName, , TableAxisIndexEnum.ColumnTableAxis, True)
                    End Select

            End Select


            'To calculate the sumultion or the average, since the "aNewInsertMDX" is in its final state
            If TestingMod_SumAndAverage Then
                ' The new insert MDX is stored as TableOperationsBaseMDX before the sum and
                ' average part is added, so the next drill-down builds its working copy from a
                ' query without those rows. It is stored both through IQueryTableStyle and on Me.
                If _CloneQTR.TableOperationsList.Count > 0 Then
                    'Build a new MDX string from the building cache of tableoperations
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", aNewInsertMDX)
                    Me.TableOperationsBaseMDX = aNewInsertMDX
                    aNewInsertMDX = AdditionalRowsAndColumnsCalculation(sender, e, _CloneQTR, aNewInsertMDX)
                End If
            End If

            ' Runs the query with sum and average added when table operations exist and
            ' TestingMod_SumAndAverage is set. Otherwise it runs the plain insert MDX.
            LetsExecute(aNewInsertMDX)
        End Sub

        ''' <summary>
        ''' Same flow as DrillDownLevelDblClick. It passes True to the designer and uses
        ''' GetDescendantLevelExtendedString for the row axis and for ADOMD members. A parser member
        ''' on the column axis still goes through GetDescendantLevelString.
        ''' </summary>
        Protected Friend Overridable Sub DrillDownLevelDblClickExt(ByVal sender As Object, ByVal e As EventArgs)
            '''''''''''''''''''''''''''''''''
            'now we are entering the Designer's zone
            'artifial code prevails :)
            CheckForDesigner()
            If IsItDesigner Then
                Try
                    'shoo the demons away
                    IsItDesigner = False
                    DesignerCommandClick(sender, Nothing, _
                               "DDLevel", True, "", Nothing, "", "", Nothing, Nothing)
                Catch ex As Exception
                    GarroTix.Orion.Utility.E(ex)
                End Try
                Exit Sub
            End If
            '''''''''''''''''''''''''''''''''
            Dim levelUniqueName As String = ""
            Dim aNewInsertMDX As String = ""
            If sender Is Nothing Then Exit Sub
            If Not sender.GetType() Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
                Exit Sub
            End If
            Dim item As ToolStripMenuItem = sender
            If item Is Nothing Then Exit Sub
            If item.Tag Is Nothing Then Exit Sub

            'SO: Ok, now the code will pipe a MDX string, for further processin.
            Dim NextLevel As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
            Dim calculatededMeasureMDX As String
            Dim _CloneQTR As QueryTableResult
            ' The working copy is built the same way as in DrillDownLevelDblClick, from the base
            ' MDX without sum and average.
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(Me.TableOperationsBaseMDX) Then
                'This is the base MDX _WITHOUT_ the calculated measures!!
                calculatededMeasureMDX = Me.TableOperationsBaseMDX

                Dim thisCube = QueryTableResult.SelectedCube

                'Create this working instance of QueryTableResult 
                'Make sure that Parsing WON't happen
                _CloneQTR = New QueryTableResult(thisCube, calculatededMeasureMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                _CloneQTR.TableOperationsList = QueryTableResult.TableOperationsList
                _CloneQTR.DisplayMode = QueryTableResult.DisplayMode
                'Copy the QueryMeasures - naturally the other KPI/ "Sum" and "Average"
                'have to be deleted/not included
                Try
                    Dim measureString As String = Me.TableOperationsQueryMeasures
                    For Each measure As QueryMeasure In QueryTableResult.QueryMeasures
                        If Not (measure.MeasureCaption.Contains(SUMA_STRING) OrElse measure.MeasureCaption.Contains(AVG_STRING)) Then
                            _CloneQTR.QueryMeasures.Add(measure)
                        End If
                    Next
                Catch ex As Exception

                End Try
            Else
                _CloneQTR = Me.QueryTableResult
            End If

            Select Case True
                Case item.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                    Dim tag As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember = item.Tag
                    NextLevel = tag.Level
                    If Not NextLevel.NextLevel Is Nothing Then NextLevel = NextLevel.NextLevel Else NextLevel = Nothing
                Case item.Tag.GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    Dim tag As Microsoft.AnalysisServices.AdomdClient.Member = item.Tag
                    NextLevel = mvarCurrentCube.LevelFromUniqueName(tag.LevelName)
                    If Not NextLevel.NextLevel Is Nothing Then NextLevel = NextLevel.NextLevel Else NextLevel = Nothing
            End Select

            If NextLevel Is Nothing Then Exit Sub


            'Going to check for tag/type first
            Select Case True
                Case (item.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember))
                    'Paqnetsum za NEXTHISTORYITEMIN tuka
                    Dim tag As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember = item.Tag
                    'ok, now that history item has to know on which axe did the member do his magic
                    'and add the previous level definition with the string from the drilldown member!
                    If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
                    mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DrillDownLevel)
                    mvarQueryInternalBase.ShortName = NextLevel.Caption
                    mvarQueryInternalBase.ItemUniqueName = NextLevel.UniqueName
                    mvarQueryInternalBase.FriendlyName = "DD " & My.Resources.CubePlayerLocalization.MENU_LEVEL & "(" & NextLevel.Caption & ")"
                    Select Case tag.TableAxisIndex
                        Case TableAxisIndexEnum.RowTableAxis
                            Dim rowDimListFromUniqueNames As New CPStrings
                            _CloneQTR.ExtractRowDimensions(rowDimListFromUniqueNames, True)
                            ' The extended form is used for rows only. The column case just below
                            ' keeps GetDescendantLevelString.
                            levelUniqueName = _CloneQTR.QueryAxisObjects(AxisEnum.Rows).GetDescendantLevelExtendedString(tag.HierarchyUniqueName, NextLevel.UniqueName, tag.UniqueName, rowDimListFromUniqueNames.Count)
                            aNewInsertMDX = _CloneQTR.GetInsertDimensionMdx(tag.Level.Heirarchy, rowDimListFromUniqueNames, levelUniqueName, , TableAxisIndexEnum.RowTableAxis, True)
                        Case TableAxisIndexEnum.ColumnTableAxis
                            Dim colDimListFromUniqueNames As New CPStrings
                            _CloneQTR.ExtractColumnDimensions(colDimListFromUniqueNames, True)
                            levelUniqueName = _CloneQTR.QueryAxisObjects(AxisEnum.Columns).GetDescendantLevelString(tag.HierarchyUniqueName, NextLevel.UniqueName, tag.UniqueName, colDimListFromUniqueNames.Count)
                            aNewInsertMDX = _CloneQTR.GetInsertDimensionMdx(tag.Level.Heirarchy, colDimListFromUniqueNames, levelUniqueName, , TableAxisIndexEnum.ColumnTableAxis, True)
                    End Select

                Case (item.Tag.GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member))
                    '''''''''''   IF YOU TOUCH ANYTHING IN THE SECTION BELOW - GO AND SHOOT YOURSELF !!!
                    Dim tag As Microsoft.AnalysisServices.AdomdClient.Member = item.Tag
                    'ok, now that history item has to know on which axe did the member do his magic
                    'and add the previous level definition with the string from the drilldown member!
                    If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
                    mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DrillDownLevel)
                    mvarQueryInternalBase.ShortName = NextLevel.Caption
                    mvarQueryInternalBase.ItemUniqueName = NextLevel.UniqueName
                    mvarQueryInternalBase.FriendlyName = "DD " & My.Resources.CubePlayerLocalization.MENU_LEVEL & "(" & NextLevel.Caption & ")"
                    Select Case GetTableAxisIndex(tag)
                        Case TableAxisIndexEnum.RowTableAxis
                            'listak su unique names-ove na wsichki dimensions -> row dimensions -> BAD coding, duuh!
                            If _CloneQTR.CPRowQueryHierarchies Is Nothing Then Exit Select
                            ' An empty or missing row hierarchy list leaves aNewInsertMDX empty,
                            ' and it is still executed.
                            If _CloneQTR.CPRowQueryHierarchies.Count <= 0 Then Exit Select
                            Dim rowDimList As New CPStrings
                            For Each _QueryHier As Heirarchy In _CloneQTR.CPRowQueryHierarchies
                                rowDimList.Add(_QueryHier.UniqueName)
                            Next

                            levelUniqueName = _CloneQTR.QueryAxisObjects(AxisEnum.Rows).GetDescendantLevelExtendedString(mvarCurrentCube.GetParentHeirarchyUniqueName(tag), NextLevel.UniqueName, tag.UniqueName, rowDimList.Count)
                            'Observe that the Dimension-PARENT 
                            aNewInsertMDX = _CloneQTR.GetInsertDimensionMdx(_CloneQTR.CPRowQueryHierarchies(mvarCurrentCube.GetParentHeirarchyUniqueName(tag)), rowDimList, levelUniqueName, , TableAxisIndexEnum.RowTableAxis, True)
                        Case TableAxisIndexEnum.ColumnTableAxis
                            If _CloneQTR.CPColumnQueryHierarchies Is Nothing Then Exit Select
                            If _CloneQTR.CPColumnQueryHierarchies.Count <= 0 Then Exit Select
                            Dim colDimList As New CPStrings
                            For Each _QueryHier As Heirarchy In _CloneQTR.CPColumnQueryHierarchies
                                colDimList.Add(_QueryHier.UniqueName)
                            Next
                            levelUniqueName = _CloneQTR.QueryAxisObjects(AxisEnum.Columns).GetDescendantLevelExtendedString(mvarCurrentCube.GetParentHeirarchyUniqueName(tag), NextLevel.UniqueName, tag.UniqueName, colDimList.Count)
                            'Observe that the Dimension-PARENT 
                            aNewInsertMDX = _CloneQTR.GetInsertDimensionMdx(_CloneQTR.CPColumnQueryHierarchies(mvarCurrentCube.GetParentHeirarchyUniqueName(tag)), colDimList, levelUniqueName, , TableAxisIndexEnum.ColumnTableAxis, True)
                    End Select

            End Select


            'To calculate the sumultion or the average, since the "aNewInsertMDX" is in its final state
            If TestingMod_SumAndAverage Then
                ' As above, the base MDX is stored before the sum and average part is added, so
                ' later drills start without it.
                If _CloneQTR.TableOperationsList.Count > 0 Then
                    'Build a new MDX string from the building cache of tableoperations
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", aNewInsertMDX)
                    Me.TableOperationsBaseMDX = aNewInsertMDX
                    aNewInsertMDX = AdditionalRowsAndColumnsCalculation(sender, e, _CloneQTR, aNewInsertMDX)
                End If
            End If

            LetsExecute(aNewInsertMDX)
        End Sub

#End Region

#End Region

    End Class
End Namespace
