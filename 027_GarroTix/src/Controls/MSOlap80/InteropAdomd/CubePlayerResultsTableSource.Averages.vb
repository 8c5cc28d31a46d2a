' Handles the "average right", "average bottom" and "average both" context-menu commands on a cube
' results grid. Each handler reads the Tag of the clicked ToolStripMenuItem, which is either a
' QueryTableParserMember or an ADOMD Member, and accepts it only if it sits on a measure level. It
' then builds a "||||"-separated operation descriptor and appends it to the table operations list.
' It writes the list and MDX into IQueryTableStyle under the keys "TableOperationsList",
' "TableOperationsMDX" and "TableOperationsBaseMDX", passes the MDX through
' AdditionalRowsAndColumnsCalculation and executes the result. The saved base MDX is what the next
' operation rebuilds from, and TestingMod_SumAndAverage gates the whole write-and-execute step.
' The measuresHUn property lazily caches the cube's measure-dimension unique name.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server


Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.AdomdConstants
Imports GarroTix.Connectors.MSOlap80.AdomdUIBase

Imports GarroTix.Common.Errors
Imports GarroTix.Orion
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
Imports GarroTix.CP3
Imports GarroTix.CP3.Expressions
Imports GarroTix.Utility


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsTableSource
    Inherits CubePlayerTableSource


#Region "Private Members"


#End Region
    
#Region "Function - Sub Total Right"

    ''' <summary>
    ''' Adds an average along the right of the grid for the measure on the clicked menu item. Only
    ''' this handler first requires at least one query measure, whether the list is missing or
    ''' empty.
    ''' </summary>
    Protected NotOverridable Overrides Sub OnAverageRight(ByVal sender As Object, ByVal e As System.EventArgs)
        If QueryTableResult.QueryMeasures Is Nothing Then
            Exit Sub
        End If
        If QueryTableResult.QueryMeasures.Count <= 0 Then
            Exit Sub
        End If

        Dim levelHierarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing
        If sender Is Nothing Then Exit Sub
        ' The type test is exact, so a subclass of ToolStripMenuItem is rejected here rather than
        ' cast.
        If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub

        Dim tsmi As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)

        If tsmi Is Nothing Then Exit Sub

        If tsmi.Tag Is Nothing Then Exit Sub

        Dim memberUniqueName As String = ""
        Dim memberCaption As String = ""
        Dim memberNameAndCaption As String = ""
        ' -1 marks "no axis found". Every path that does not fill it is stopped by the check after
        ' the Select.
        Dim tableAxisIndex As TableAxisIndexEnum = -1

        Try


            ' Select Case True runs the first Case whose test is True. The tag type must match
            ' exactly, so subclasses of either member type fall to Case Else.
            Select Case True
                Case tsmi.Tag.GetType Is GetType(QueryTableParserMember)
                    'Get the level unique name.
                    Dim mems As QueryTableParserMember = DirectCast(tsmi.Tag, QueryTableParserMember)

                    If mems Is Nothing Then Exit Sub

                    If mems.Level Is Nothing Then Exit Sub

                    ' Only members of a measure level can be averaged; any other member ends the
                    ' handler without a message.
                    If Not mems.Level.IsMeasureLevel Then Exit Sub

                    memberUniqueName = mems.UniqueName
                    memberCaption = mems.Caption
                    levelHierarchy = mems.Level.Heirarchy
                    tableAxisIndex = mems.TableAxisIndex

                Case tsmi.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    Dim mems As Microsoft.AnalysisServices.AdomdClient.Member = DirectCast(tsmi.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                    If mems Is Nothing Then Exit Sub

                    Dim lev As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                    ' An ADOMD member has no level object of the grid's own type, so its level is
                    ' looked up in the selected cube by name. An unknown name ends the handler.
                    lev = Me.QueryTableResult.SelectedCube.LevelFromUniqueName(mems.LevelName)
                    If lev Is Nothing Then Exit Sub
                    If Not lev.IsMeasureLevel Then Exit Sub

                    memberUniqueName = mems.UniqueName
                    memberCaption = mems.Caption
                    levelHierarchy = lev.Heirarchy
                    ' Unlike the parser member, which carries its axis, the ADOMD member's axis is
                    ' resolved through GetTableAxisIndex.
                    tableAxisIndex = GetTableAxisIndex(mems)

                ' Here Case Else does not exit. The defaults set above stay in place, so the
                ' Nothing hierarchy check below stops the handler.
                Case Else
                    'Need to handle raised in variables.
            End Select

            If levelHierarchy Is Nothing Then Exit Sub

            ' The name and caption become fields of the operation descriptor, so either one being
            ' empty ends the handler.
            If memberUniqueName = "" Then Exit Sub
            If memberCaption = "" Then Exit Sub

            If tableAxisIndex = -1 Then Exit Sub
            'Update the table: row and columns.

            Dim tableOperationsBaseMDX As String
            Dim subQTR As QueryTableResult
            ' If operations were applied before and a base MDX was saved, the result is rebuilt
            ' from that saved MDX. The base is stored before AdditionalRowsAndColumnsCalculation
            ' rewrites it, so earlier calculated rows and columns are not stacked onto the query
            ' again.
            If (Me.QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) Then
                tableOperationsBaseMDX = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                subQTR = New QueryTableResult(Me.QueryTableResult.SelectedCube, tableOperationsBaseMDX, _
                                                    Me.QueryTableResult.CPRowQueryHierarchies, Me.QueryTableResult.CPColumnQueryHierarchies, False)
                ' The rebuilt result takes the live grid's display mode and its current operation
                ' list, so the new descriptor joins the earlier ones.
                subQTR.DisplayMode = Me.QueryTableResult.DisplayMode

                subQTR.TableOperationsList = Me.QueryTableResult.TableOperationsList
                Try

                    ' Measures whose caption contains SUMA_STRING or AVG_STRING are left out, so
                    ' calculated sum and average measures from earlier operations are not carried
                    ' in as base measures. A failure while copying is swallowed, and subQTR keeps
                    ' only the measures added so far.
                    For Each qm As QueryMeasure In Me.QueryTableResult.QueryMeasures
                        If (Not qm.MeasureCaption.Contains(SUMA_STRING)) AndAlso (Not qm.MeasureCaption.Contains(AVG_STRING)) Then _
                            subQTR.QueryMeasures.Add(qm)
                    Next

                Catch ex As Exception

                End Try

            Else
                ' This is the first operation, or no base MDX was saved, so the live result and
                ' its original MDX are used directly.
                subQTR = Me.QueryTableResult
                tableOperationsBaseMDX = subQTR.OrginalMdx

            End If

            If TestingMod_SumAndAverage Then
                If TestingMod_SumAndAverage Then
                    ' The "TableOperations" key records only the kind of the latest operation.
                    ' Fields such as member and axis go into the descriptor.
                    IQueryTableStyle.SetValue("TableOperations", "AvgRight")
                    ' The descriptor has five fields in a fixed order: kind, member unique name,
                    ' caption, hierarchy unique name, axis. For example, member [Measures].[Sales]
                    ' with caption Sales in hierarchy [Measures] gives
                    ' "AvgRight||||[Measures].[Sales]||||Sales||||[Measures]||||" followed by the
                    ' axis enum's ToString text.
                    Dim TableOperationsString As String = "AvgRight"
                    TableOperationsString += "||||" & memberUniqueName
                    TableOperationsString += "||||" & memberCaption
                    TableOperationsString += "||||" & levelHierarchy.UniqueName
                    TableOperationsString += "||||" & tableAxisIndex.ToString()


                    TableOperationsList_Add("AvgRight", TableOperationsString, qtr)


                    ' The stored list comes from subQTR. In the rebuild branch that is the list
                    ' taken over from the live result, and in the other branch it is the live
                    ' result's own list.
                    IQueryTableStyle.SetValue("TableOperationsList", subQTR.TableOperationsList) 'Cuidado con esto...

                    IQueryTableStyle.SetValue("TableOperationsMDX", tableOperationsBaseMDX)

                    ' Only this handler applies the list through SetTableOperationsFromDesigner
                    ' before saving the base MDX.
                    SetTableOperationsFromDesigner(subQTR.TableOperationsList, tableOperationsBaseMDX)

                    ' The base MDX is saved before it is rewritten, which is what the rebuild
                    ' branch above reads on the next operation.
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", tableOperationsBaseMDX)

                    ' The returned MDX, with the extra average rows or columns, replaces the base
                    ' MDX and is the query that gets executed.
                    tableOperationsBaseMDX = AdditionalRowsAndColumnsCalculation(sender, e, subQTR, tableOperationsBaseMDX)

                    ' Any exception in this method is shown to the user. Settings written before the
                    ' failure stay written, and the grid keeps its old result.
                    ExecuteInternalQuery(tableOperationsBaseMDX, False)
                End If
            End If

        Catch Ex As Exception
            ' Errors are shown in a message box and not rethrown, so the menu event always returns
            ' normally.
            System.Windows.Forms.MessageBox.Show(Ex.Message)

        End Try
            
    End Sub

    ''' <summary>
    ''' Mirrors OnAverageRight with the kind "AvgBottom", but it does not check the measure list
    ''' first, and Case Else exits at once. It also does not call SetTableOperationsFromDesigner.
    ''' </summary>
    Protected NotOverridable Overrides Sub OnAverageBottom(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim levelHierarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing
        If sender Is Nothing Then Exit Sub
        If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub

        Dim tsmi As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)

        If tsmi Is Nothing Then Exit Sub

        If tsmi.Tag Is Nothing Then Exit Sub

        Dim memberUniqueName As String = ""
        Dim memberCaption As String = ""
        Dim memberNameAndCaption As String = ""
        Dim tableAxisIndex As TableAxisIndexEnum = -1
        levelHierarchy = Nothing
        Try

            Select Case True
                Case tsmi.Tag.GetType Is GetType(QueryTableParserMember)
                    'Get the level unique name.
                    Dim mems As QueryTableParserMember = DirectCast(tsmi.Tag, QueryTableParserMember)

                    If mems Is Nothing Then Exit Sub

                    If mems.Level Is Nothing Then Exit Sub

                    If Not mems.Level.IsMeasureLevel Then Exit Sub

                    memberUniqueName = mems.UniqueName
                    memberCaption = mems.Caption
                    levelHierarchy = mems.Level.Heirarchy
                    tableAxisIndex = mems.TableAxisIndex

                Case tsmi.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    Dim mems As Microsoft.AnalysisServices.AdomdClient.Member = DirectCast(tsmi.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                    If mems Is Nothing Then Exit Sub

                    Dim lev As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                    lev = Me.QueryTableResult.SelectedCube.LevelFromUniqueName(mems.LevelName)
                    If lev Is Nothing Then Exit Sub
                    If Not lev.IsMeasureLevel Then Exit Sub

                    memberUniqueName = mems.UniqueName
                    memberCaption = mems.Caption
                    levelHierarchy = lev.Heirarchy
                    tableAxisIndex = GetTableAxisIndex(mems)

                Case Else
                    'Need to handle raised in variables.
                    Exit Sub
            End Select

            If levelHierarchy Is Nothing Then Exit Sub

            If memberUniqueName = "" Then Exit Sub
            If memberCaption = "" Then Exit Sub

            If tableAxisIndex = -1 Then Exit Sub

            'Update the table: row and columns.

            Dim tableOperationsBaseMDX As String
            ' The rebuild-or-reuse choice follows the same rules as in OnAverageRight: saved base
            ' MDX plus existing operations means rebuild without calculated sum or average
            ' measures.
            Dim subQTR As QueryTableResult
            If (Me.QueryTableResult.TableOperationsList.Count > 0 AndAlso _
                   Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) Then
                tableOperationsBaseMDX = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

                subQTR = New QueryTableResult(Me.QueryTableResult.SelectedCube, tableOperationsBaseMDX, _
                                                     Me.QueryTableResult.CPRowQueryHierarchies, Me.QueryTableResult.CPColumnQueryHierarchies, False)
                subQTR.DisplayMode = Me.QueryTableResult.DisplayMode

                subQTR.TableOperationsList = Me.QueryTableResult.TableOperationsList
                Try

                    For Each qm As QueryMeasure In Me.QueryTableResult.QueryMeasures
                        If (Not qm.MeasureCaption.Contains(SUMA_STRING)) AndAlso (Not qm.MeasureCaption.Contains(AVG_STRING)) Then _
                            subQTR.QueryMeasures.Add(qm)
                    Next

                Catch ex As Exception

                End Try

            Else
                subQTR = Me.QueryTableResult
                tableOperationsBaseMDX = subQTR.OrginalMdx

            End If

            If TestingMod_SumAndAverage Then
                If TestingMod_SumAndAverage Then
                    IQueryTableStyle.SetValue("TableOperations", "AvgBottom")
                    ' The descriptor layout matches OnAverageRight, so stored operations of both
                    ' kinds can be read the same way.
                    Dim TableOperationsString As String = "AvgBottom"

                    TableOperationsString += "||||" & memberUniqueName
                    TableOperationsString += "||||" & memberCaption
                    TableOperationsString += "||||" & levelHierarchy.UniqueName
                    TableOperationsString += "||||" & tableAxisIndex.ToString()
                    TableOperationsList_Add("AvgBottom", TableOperationsString, qtr)


                    IQueryTableStyle.SetValue("TableOperationsList", subQTR.TableOperationsList) 'Cuidado con esto...

                    IQueryTableStyle.SetValue("TableOperationsMDX", tableOperationsBaseMDX)
                    ' Both MDX keys get the same base text before the calculation rewrites it.
                    ' That base is what the next operation starts from.
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", tableOperationsBaseMDX)

                    tableOperationsBaseMDX = AdditionalRowsAndColumnsCalculation(sender, e, subQTR, tableOperationsBaseMDX)

                    ExecuteInternalQuery(tableOperationsBaseMDX, False)
                End If
            End If
        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show(Ex.Message)

        End Try
            
    End Sub

    ''' <summary>
    ''' Adds both a bottom and a right average for one measure in a single query run. It does not
    ''' write the "TableOperations" kind key.
    ''' </summary>
    Protected NotOverridable Overrides Sub OnAverageAll(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim levelHierarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing
        If sender Is Nothing Then Exit Sub
        If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub

        Dim tsmi As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)

        If tsmi Is Nothing Then Exit Sub

        If tsmi.Tag Is Nothing Then Exit Sub

        Dim memberUniqueName As String = ""
        Dim memberCaption As String = ""
        Dim memberNameAndCaption As String = ""
        Dim tableAxisIndex As TableAxisIndexEnum = -1
        levelHierarchy = Nothing
        Try

            Select Case True
                Case tsmi.Tag.GetType Is GetType(QueryTableParserMember)
                    'Get the level unique name.
                    Dim mems As QueryTableParserMember = DirectCast(tsmi.Tag, QueryTableParserMember)

                    If mems Is Nothing Then Exit Sub

                    If mems.Level Is Nothing Then Exit Sub

                    If Not mems.Level.IsMeasureLevel Then Exit Sub

                    memberUniqueName = mems.UniqueName
                    memberCaption = mems.Caption
                    levelHierarchy = mems.Level.Heirarchy
                    tableAxisIndex = mems.TableAxisIndex

                Case tsmi.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    Dim mems As Microsoft.AnalysisServices.AdomdClient.Member = DirectCast(tsmi.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                    If mems Is Nothing Then Exit Sub

                    Dim lev As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                    lev = Me.QueryTableResult.SelectedCube.LevelFromUniqueName(mems.LevelName)
                    If lev Is Nothing Then Exit Sub
                    If Not lev.IsMeasureLevel Then Exit Sub

                    memberUniqueName = mems.UniqueName
                    memberCaption = mems.Caption
                    levelHierarchy = lev.Heirarchy
                    tableAxisIndex = GetTableAxisIndex(mems)

                Case Else
                    'Need to handle raised in variables.
                    Exit Sub
            End Select

            If levelHierarchy Is Nothing Then Exit Sub

            If memberUniqueName = "" Then Exit Sub
            If memberCaption = "" Then Exit Sub

            If tableAxisIndex = -1 Then Exit Sub

            'Update the table: row and columns.
            Dim calulationRowAxisWithProps As String = ""
            Dim calulateRowAxisCaption As String = ""
            Dim calculationColumnAxisMemberWithProps As String = ""
            Dim calculateColumnAxisCaption As String = ""
            If Me.QueryTableResult.QueryAxisObjects.Count > 0 Then
                calulateRowAxisCaption = Me.QueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
                calulationRowAxisWithProps += Me.QueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(True)
            End If
            If Me.QueryTableResult.QueryAxisObjects.Count > 1 Then
                calculateColumnAxisCaption = Me.QueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
                calculationColumnAxisMemberWithProps += Me.QueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(True)
            End If
            ' Setting the gating flag here means the block below is always reached from this
            ' handler.
            TestingMod_SumAndAverage = True

            Dim tableOperationsBaseMDX As String
            Dim subQTR As QueryTableResult
            If (Me.QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) Then
                tableOperationsBaseMDX = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

                subQTR = New QueryTableResult(Me.QueryTableResult.SelectedCube, tableOperationsBaseMDX, _
                                                     Me.QueryTableResult.CPRowQueryHierarchies, Me.QueryTableResult.CPColumnQueryHierarchies, False)
                subQTR.DisplayMode = Me.QueryTableResult.DisplayMode

                subQTR.TableOperationsList = Me.QueryTableResult.TableOperationsList
                Try

                    For Each qm As QueryMeasure In Me.QueryTableResult.QueryMeasures
                        If (Not qm.MeasureCaption.Contains(SUMA_STRING)) AndAlso (Not qm.MeasureCaption.Contains(AVG_STRING)) Then _
                            subQTR.QueryMeasures.Add(qm)
                    Next

                Catch ex As Exception

                End Try

            Else
                subQTR = Me.QueryTableResult
                tableOperationsBaseMDX = subQTR.OrginalMdx

            End If

            If TestingMod_SumAndAverage Then
                If TestingMod_SumAndAverage Then
                    ' The two descriptors differ only in their first field. For member
                    ' [Measures].[Sales], they begin "AvgBottom||||[Measures].[Sales]" and
                    ' "AvgRight||||[Measures].[Sales]".
                    Dim AvgAllBottom As String = "AvgBottom"
                    AvgAllBottom += "||||" & memberUniqueName
                    AvgAllBottom += "||||" & memberCaption
                    AvgAllBottom += "||||" & levelHierarchy.UniqueName
                    AvgAllBottom += "||||" & tableAxisIndex.ToString()

                    Dim AvgAllRight As String = "AvgRight"
                    AvgAllRight += "||||" & memberUniqueName
                    AvgAllRight += "||||" & memberCaption
                    AvgAllRight += "||||" & levelHierarchy.UniqueName
                    AvgAllRight += "||||" & tableAxisIndex.ToString()

                    ' The bottom average is added before the right one, so it comes first in the
                    ' operation list.
                    TableOperationsList_Add("AvgBottom", AvgAllBottom, qtr)
                    TableOperationsList_Add("AvgRight", AvgAllRight, qtr)

                    IQueryTableStyle.SetValue("TableOperationsList", subQTR.TableOperationsList) 'Cuidado con esto...
                    IQueryTableStyle.SetValue("TableOperationsMDX", tableOperationsBaseMDX)

                    ' This check is always true here because the flag was set above. The base MDX
                    ' is therefore always saved before being rewritten.
                    If TestingMod_SumAndAverage Then
                        IQueryTableStyle.SetValue("TableOperationsBaseMDX", tableOperationsBaseMDX)
                        tableOperationsBaseMDX = AdditionalRowsAndColumnsCalculation(sender, e, subQTR, tableOperationsBaseMDX)
                    End If


                    ' One query run applies both new operations together with any earlier ones in
                    ' the list.
                    ExecuteInternalQuery(tableOperationsBaseMDX, False)
                End If
            End If
            

        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show(Ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Scans the cube's dimensions in order and takes the first one whose type is MeasureDimension.
    ''' It stores that name through the measuresHUn setter and also returns it. If none is found, it
    ''' returns "" and stores nothing.
    ''' </summary>
    Private Function FindMeasureHierarchyUniqueName(ByVal c As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube) As String
        For Each d As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension In c.Dimensions
            If d.DimensionType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.MeasureDimension Then
                measuresHUn = d.UniqueName
                Return d.UniqueName
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Lazily fills mvarMeasuresHUn from the selected cube on first read. If nothing is found, or
    ''' the lookup throws, it returns "[Measures]" without caching it, so the lookup runs again on
    ''' the next read.
    ''' </summary>
    Private Property measuresHUn() As String
        'No read only
        Get
            Try
                If String.IsNullOrEmpty(mvarMeasuresHUn) Then
                    ' The return value is ignored because the method writes the cache through the
                    ' setter. The check below reads that cache.
                    FindMeasureHierarchyUniqueName(Me.QueryTableResult.SelectedCube)
                End If
                If String.IsNullOrEmpty(mvarMeasuresHUn) Then
                    Return "[Measures]"
                End If
            Catch ex As Exception
                Return "[Measures]"
            End Try
            Return mvarMeasuresHUn

        End Get
        Set(ByVal value As String)
            ' Writes the backing field directly. Assigning an empty string makes the next read
            ' search the cube again.
            mvarMeasuresHUn = value
        End Set
    End Property

#End Region

End Class
End Namespace
