' Handles the context-menu commands that add measure totals to the cube results table: a total on
' the right, a total at the bottom, or both. Each handler reads the clicked menu item's Tag, which
' can be a table parser member or an ADOMD member, and goes on only when that member belongs to a
' measure level. From it the handler takes the unique name, caption, hierarchy and table axis
' index. It then picks a base query: the stored "TableOperationsBaseMDX" with a rebuilt
' QueryTableResult when operations already exist, or else the live result and its original MDX.
' Each operation is recorded as "||||"-joined text through TableOperationsList_Add and saved into
' IQueryTableStyle. The base is then expanded by AdditionalRowsAndColumnsCalculation and run
' through ExecuteInternalQuery, and any error is passed to Utility.E.
Imports GarroTix.Common.BeginForm
Imports GarroTix.Common.Tooltips
Imports System.Runtime.InteropServices
Imports GarroTix.Orion.Utility
Imports GarroTixCommonDefinitions.CubePlayerDefinitions
Imports GarroTix.Common
Imports System.Windows.Forms
Imports GarroTix.Orion
Imports GarroTix.Common.ToolbarItem
Imports GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsTableDesigner
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Report.Designer
Imports GarroTix.Report.Designer.Text
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Ext.Model
Imports GarroTix.Orion.Ext.WinForms
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Help
Imports System.Data
Imports GarroTix.Misc
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.Shared
Imports GarroTix.Orion.Ext.Xml

Namespace Controls.MSOlap80.InteropAdomd

Partial Class CubePlayerResultsTableSource
    Inherits CubePlayerTableSource


#Region "SumsAndAverages back compatibility message box functions"
        ''' <summary>
        ''' Handle old reports that was saved with special sum or average( before new version of sum and avereage , that is done without
        ''' new row/column in a table, but modifie current mdx query )
        ''' </summary>
        Protected NotOverridable Overrides Sub OnMeasureSumAll(ByVal sender As Object, ByVal e As System.EventArgs)

            ' These start empty, or at -1 for the axis, so the checks after the Select can tell
            ' whether the Tag gave a usable measure. A Tag of any other type leaves them unset and
            ' ends the handler there.
            Dim strUniqueMemberName As String = ""
            Dim strCaption As String = ""
            Dim strTableAxis As String = ""
            Dim TableAxisIndex As QueryContext.TableAxisIndexEnum = -1
            Dim H As Server.Heirarchy = Nothing

            If sender Is Nothing Then
                Return
            End If

            ' Only a click on a ToolStripMenuItem is handled. The test compares the exact runtime
            ' type, so a class derived from ToolStripMenuItem is ignored as well.
            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub


            Dim item As System.Windows.Forms.ToolStripMenuItem = DirectCast(sender, System.Windows.Forms.ToolStripMenuItem)
            If item Is Nothing Then Return
            If item.Tag Is Nothing Then Return
            Try

                ' A Select Case on a Type compares Type objects for equality, so each Case matches
                ' only that exact type. The Tag holds the member the menu was opened on.
                Select Case item.Tag.GetType
                    Case GetType(QueryContext.QueryTableParserMember)

                        Dim member As QueryContext.QueryTableParserMember = DirectCast(item.Tag, QueryContext.QueryTableParserMember)
                        If member Is Nothing Then Return
                        If member.Level Is Nothing Then Return
                        ' Totals are offered only for measures; a member of any other level
                        ' returns before any state is changed.
                        If member.Level.IsMeasureLevel = False Then Exit Sub

                        strUniqueMemberName = member.UniqueName
                        strCaption = member.Caption
                        H = member.Level.Heirarchy
                        TableAxisIndex = member.TableAxisIndex


                    Case GetType(Microsoft.AnalysisServices.AdomdClient.Member)

                        Dim member As Microsoft.AnalysisServices.AdomdClient.Member = DirectCast(item.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                        If member Is Nothing Then Return

                        Dim lvl As Server.Level = Nothing

                        ' An ADOMD member carries only its level name, so the level is looked up
                        ' in the selected cube to learn whether it is a measure level and which
                        ' hierarchy it belongs to. A name the cube doesn't know ends the handler.
                        lvl = QueryTableResult.SelectedCube.LevelFromUniqueName(member.LevelName)
                        If lvl Is Nothing Then Return

                        If lvl.IsMeasureLevel = False Then Exit Sub

                        strUniqueMemberName = member.UniqueName
                        strCaption = member.Caption
                        H = lvl.Heirarchy
                        ' The parser member already stores its axis, but for an ADOMD member
                        ' GetTableAxisIndex has to derive it.
                        TableAxisIndex = GetTableAxisIndex(member)


                End Select
                ' All four values go into the operation text built later. A missing hierarchy, a
                ' blank name or caption, or an axis still at -1 stops here, before any flag, style
                ' value or query is touched.
                If H Is Nothing Then Return
                If strUniqueMemberName = "" Then Return
                If strCaption = "" Then Return
                If TableAxisIndex = -1 Then Exit Sub

                ' CheckForDesigner refreshes IsItDesigner, and that flag decides whether the
                ' command goes to the designer or runs a query here.
                Call CheckForDesigner()

                If Me.IsItDesigner = True Then

                    Try

                        Dim msg As String = "||??||" & TableAxisIndex.ToString & "||||SumRight||||" & strUniqueMemberName & "||||" & H.UniqueName & "||||" & strCaption

                        IsItDesigner = False

                        ' In designer mode the designer receives the member payload, once for the
                        ' bottom total and once for the right one, and no query is run here. The
                        ' flag was cleared just before these calls and is not set back in this
                        ' handler.
                        Me.DesignerCommandClick(sender, Nothing, "SumBottom", False, _
                                                strUniqueMemberName & "||||" & strCaption & "||||" & H.UniqueName, _
                                                Nothing, strCaption, TableAxisIndex.ToString, Nothing, Nothing)
                        Me.DesignerCommandClick(sender, Nothing, "SumRight", False, _
                                                strUniqueMemberName & "||||" & strCaption & "||||" & H.UniqueName, _
                                                Nothing, strCaption, TableAxisIndex.ToString, Nothing, Nothing)

                    Catch ex As Exception
                        ' A designer error is reported through Utility.E, and the handler still
                        ' leaves through the Exit Sub below without running a query.
                        Global.GarroTix.Orion.Utility.E(ex)
                    End Try

                    Exit Sub
                End If

                ' Setting this flag is what lets the block further down record both operations and
                ' run the query. OnSumAll only reads this flag, so it relies on a handler like
                ' this one having set it.
                TestingMod_SumAndAverage = True

                'Required QueryTableResult cannot be used for measure sellected with SumAll, SumRight, SumBottom since
                'orginal mdx_ do not contain info about used PR_ROW/COLUMN... etc. tags
                Dim ComplexMdx As String
                ' localQtr is the result whose operations list gets saved into the style: either a
                ' rebuilt result or the live QueryTableResult itself.
                Dim localQtr As AdomdInterop.QueryContext.QueryTableResult

                ' Once operations have been applied, the stored base MDX is used instead of the
                ' live query, and a fresh result is built from it with the live row and column
                ' hierarchies. With no operations, or no stored base, the live result is used
                ' directly.
                If Me.QueryTableResult.TableOperationsList.Count > 0 AndAlso _
                    String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) = False Then
                    ComplexMdx = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                    localQtr = New AdomdInterop.QueryContext.QueryTableResult(Me.QueryTableResult.SelectedCube, ComplexMdx, Me.QueryTableResult.CPRowQueryHierarchies, _
                                 Me.QueryTableResult.CPColumnQueryHierarchies, False)
                    localQtr.DisplayMode = Me.QueryTableResult.DisplayMode
                    ' The display mode and the operations list are carried over from the live
                    ' result, so the rebuilt result keeps the earlier operations and the new ones
                    ' are added on top.
                    localQtr.TableOperationsList = Me.QueryTableResult.TableOperationsList

                    Try
                        ' Measures whose captions contain SUMA_STRING or AVG_STRING are skipped,
                        ' so total and average measures from earlier operations are not copied
                        ' into the rebuilt result as source measures. An exception while copying
                        ' is swallowed, and whatever measures were added by then are kept.
                        For Each QueryMeasure As QueryContext.QueryMeasure In Me.QueryTableResult.QueryMeasures
                            If Not (QueryMeasure.MeasureCaption.Contains(SUMA_STRING)) AndAlso _
                                Not QueryMeasure.MeasureCaption.Contains(AVG_STRING) Then
                                localQtr.QueryMeasures.Add(QueryMeasure)
                            End If

                        Next

                    Catch ex As Exception

                    End Try

                Else
                    ' Without earlier operations, the live result and its OrginalMdx are the base,
                    ' so the new totals are laid onto the query as it was first written.
                    localQtr = QueryTableResult
                    ComplexMdx = QueryTableResult.OrginalMdx
                End If

                If TestingMod_SumAndAverage Then
                    If TestingMod_SumAndAverage Then
                        ' Each operation text is the operation name followed by the unique name,
                        ' caption, hierarchy name and axis text, joined by "||||". For example,
                        ' measure "[Measures].[Sales]" with caption "Sales" in hierarchy
                        ' "[Measures]" gives
                        ' "SumBottom||||[Measures].[Sales]||||Sales||||[Measures]||||", followed
                        ' by the enum text of TableAxisIndex.
                        Dim strUpText As String = "SumBottom"
                        strUpText = strUpText & "||||" & strUniqueMemberName
                        strUpText = strUpText & "||||" & strCaption
                        strUpText = strUpText & "||||" & H.UniqueName
                        strUpText = strUpText & "||||" & TableAxisIndex.ToString
                        Dim strRightText As String = "SumRight"
                        strRightText = strRightText & "||||" & strUniqueMemberName
                        strRightText = strRightText & "||||" & strCaption
                        strRightText = strRightText & "||||" & H.UniqueName
                        strRightText = strRightText & "||||" & TableAxisIndex.ToString

                        ' Both operations are added through TableOperationsList_Add with qtr, and
                        ' localQtr's list is what the next line writes into the style.
                        TableOperationsList_Add("SumBottom", strUpText, qtr)
                        TableOperationsList_Add("SumRight", strRightText, qtr)
                        ' The list and the unexpanded MDX are stored under style keys, so a later
                        ' total can start again from "TableOperationsBaseMDX" instead of stacking
                        ' on an already expanded query.
                        Me.IQueryTableStyle.SetValue("TableOperationsList", localQtr.TableOperationsList)
                        Me.IQueryTableStyle.SetValue("TableOperationsMDX", ComplexMdx)
                        SetTableOperationsFromDesigner(localQtr.TableOperationsList, ComplexMdx)
                        Me.IQueryTableStyle.SetValue("TableOperationsBaseMDX", ComplexMdx)
                        ' The TableOperationsBaseMDX property is kept equal to the style value
                        ' written just above.
                        TableOperationsBaseMDX = ComplexMdx

                        ' AdditionalRowsAndColumnsCalculation turns the base MDX into the query
                        ' that carries the extra total rows and columns. Only this expanded text
                        ' is run, while the style keeps the base.
                        ComplexMdx = AdditionalRowsAndColumnsCalculation(sender, e, localQtr, ComplexMdx)
                        ExecuteInternalQuery(ComplexMdx, False)
                    End If
                End If


            Catch ex As Exception
                ' Any error in the steps above, including the query run, is reported through
                ' Utility.E instead of being raised to the menu click.
                Global.GarroTix.Orion.Utility.E(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Records only a SumRight operation for the clicked measure and reruns the query. Unlike
        ''' the other handlers, it first requires the live result to hold at least one measure, and
        ''' it has no designer branch.
        ''' </summary>
        Protected NotOverridable Overrides Sub OnSumRight(ByVal sender As Object, ByVal e As System.EventArgs)

            Dim strUniqueMemberName As String = ""
            Dim strCaption As String = ""
            Dim strTableAxis As String = ""
            Dim TableAxisIndex As QueryContext.TableAxisIndexEnum = -1

            ' A missing or empty measure list returns before the sender is even looked at.
            If QueryTableResult.QueryMeasures Is Nothing Then Exit Sub
            If QueryTableResult.QueryMeasures.Count <= 0 Then Exit Sub

            Dim H As Server.Heirarchy = Nothing

            If sender Is Nothing Then Exit Sub

            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub

            Dim item As System.Windows.Forms.ToolStripMenuItem = DirectCast(sender, System.Windows.Forms.ToolStripMenuItem)

            If item Is Nothing Then Return
            If item.Tag Is Nothing Then Return
            Try


                ' The Tag is handled the same way as in OnMeasureSumAll: for a parser member its
                ' own level and axis are used, and for an ADOMD member both are looked up.
                Select Case item.Tag.GetType
                    Case GetType(QueryContext.QueryTableParserMember)

                        Dim member As QueryContext.QueryTableParserMember = DirectCast(item.Tag, QueryContext.QueryTableParserMember)
                        If member Is Nothing Then Return
                        If member.Level Is Nothing Then Return
                        If member.Level.IsMeasureLevel = False Then Exit Sub

                        strUniqueMemberName = member.UniqueName
                        strCaption = member.Caption
                        H = member.Level.Heirarchy
                        TableAxisIndex = member.TableAxisIndex

                    Case GetType(Microsoft.AnalysisServices.AdomdClient.Member)

                        Dim member As Microsoft.AnalysisServices.AdomdClient.Member = DirectCast(item.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                        If member Is Nothing Then Return

                        Dim lvl As Server.Level = Nothing

                        lvl = QueryTableResult.SelectedCube.LevelFromUniqueName(member.LevelName)
                        If lvl Is Nothing Then Return

                        If lvl.IsMeasureLevel = False Then Exit Sub

                        strUniqueMemberName = member.UniqueName
                        strCaption = member.Caption
                        H = lvl.Heirarchy
                        TableAxisIndex = GetTableAxisIndex(member)

                End Select
                ' A missing hierarchy, a blank name or caption, or an unresolved axis ends the
                ' handler before any state is changed.
                If H Is Nothing Then Return
                If strUniqueMemberName = "" Then Return
                If strCaption = "" Then Return
                If TableAxisIndex = -1 Then Exit Sub

                Dim strDimensionObjectsString As String = ""
                Dim strColumnDimensionObjectsString As String = ""
                Dim strRowDimensionObjectsString As String = ""
                Dim strAllDimensionsString As String = ""

                If QueryTableResult.QueryAxisObjects.Count > 0 Then
                    strDimensionObjectsString = QueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
                    strAllDimensionsString = strAllDimensionsString & QueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(True)
                End If

                If QueryTableResult.QueryAxisObjects.Count > 1 Then
                    strColumnDimensionObjectsString = QueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
                    strRowDimensionObjectsString = strRowDimensionObjectsString & QueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(True)

                End If

                ' The flag is set unconditionally, so the recording block below always runs once
                ' the guards have passed.
                TestingMod_SumAndAverage = True

                Dim strComplexMDX As String
                Dim localQtr As AdomdInterop.QueryContext.QueryTableResult
                ' The choice of base query follows the same rule as the other handlers: the stored
                ' base MDX with a rebuilt result once operations exist, or else the live result
                ' and its OrginalMdx.
                If Me.QueryTableResult.TableOperationsList.Count > 0 AndAlso _
                       String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) = False Then
                    strComplexMDX = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                    localQtr = New AdomdInterop.QueryContext.QueryTableResult(Me.QueryTableResult.SelectedCube, strComplexMDX, Me.QueryTableResult.CPRowQueryHierarchies, _
                                Me.QueryTableResult.CPColumnQueryHierarchies, False)

                    localQtr.DisplayMode = QueryTableResult.DisplayMode
                    localQtr.TableOperationsList = Me.QueryTableResult.TableOperationsList

                    Try
                        Dim strMeasures As String = IQueryTableStyle.GetValue(Of String)("TableOperationsQueryMeasures")
                        ' Total and average measures, found by SUMA_STRING or AVG_STRING in the
                        ' caption, are left out of the rebuilt result. A failure while copying is
                        ' swallowed.
                        For Each QueryMeasure As QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                            If Not (QueryMeasure.MeasureCaption.Contains(SUMA_STRING)) AndAlso _
                                Not QueryMeasure.MeasureCaption.Contains(AVG_STRING) Then
                                localQtr.QueryMeasures.Add(QueryMeasure)

                            End If
                        Next

                    Catch ex As Exception

                    End Try

                Else

                    localQtr = QueryTableResult
                    strComplexMDX = QueryTableResult.OrginalMdx
                End If

                If TestingMod_SumAndAverage Then

                    ' "TableOperations" is set to the name of the operation about to be recorded.
                    Me.IQueryTableStyle.SetValue("TableOperations", "SumRight")

                    Dim strRightText As String = "SumRight"
                    strRightText = strRightText & "||||" & strUniqueMemberName
                    strRightText = strRightText & "||||" & strCaption
                    strRightText = strRightText & "||||" & H.UniqueName
                    ' For example, measure "[Measures].[Sales]" with caption "Sales" in hierarchy
                    ' "[Measures]" gives
                    ' "SumRight||||[Measures].[Sales]||||Sales||||[Measures]||||", followed by the
                    ' axis enum text.
                    strRightText = strRightText & "||||" & TableAxisIndex.ToString

                    ' Only the right-hand operation is added here; bottom totals already in the
                    ' carried-over list stay where they are.
                    TableOperationsList_Add("SumRight", strRightText, qtr)

                    Me.IQueryTableStyle.SetValue("TableOperationsList", localQtr.TableOperationsList)
                    Me.IQueryTableStyle.SetValue("TableOperationsMDX", strComplexMDX)
                    ' The base MDX is written both before and after
                    ' SetTableOperationsFromDesigner, so the stored key ends as strComplexMDX
                    ' whatever that call writes in between.
                    Me.IQueryTableStyle.SetValue("TableOperationsBaseMDX", strComplexMDX)
                    SetTableOperationsFromDesigner(localQtr.TableOperationsList, strComplexMDX)
                    Me.IQueryTableStyle.SetValue("TableOperationsBaseMDX", strComplexMDX)

                    ' The expanded query with the extra columns is run, while the style keeps the
                    ' unexpanded base for the next operation.
                    strComplexMDX = AdditionalRowsAndColumnsCalculation(sender, e, localQtr, strComplexMDX)
                    ExecuteInternalQuery(strComplexMDX, False)

                End If

            Catch ex As Exception
                ' Errors, including those from the query, are reported through Utility.E.
                Global.GarroTix.Orion.Utility.E(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Records only a SumBottom operation for the clicked measure and reruns the query. It has
        ''' no designer branch and no check on the measure count.
        ''' </summary>
        Protected NotOverridable Overrides Sub OnSumBottom(ByVal sender As Object, ByVal e As System.EventArgs)

            Dim strUniqueMemberName As String = ""
            Dim strCaption As String = ""
            Dim strTableAxis As String = ""
            Dim TableAxisIndex As QueryContext.TableAxisIndexEnum = -1

            Dim H As Server.Heirarchy = Nothing

            If sender Is Nothing Then Exit Sub

            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub

            Dim item As System.Windows.Forms.ToolStripMenuItem = DirectCast(sender, System.Windows.Forms.ToolStripMenuItem)

            If item Is Nothing Then Return
            If item.Tag Is Nothing Then Return
            Try


                Select Case item.Tag.GetType
                    Case GetType(QueryContext.QueryTableParserMember)

                        Dim member As QueryContext.QueryTableParserMember = DirectCast(item.Tag, QueryContext.QueryTableParserMember)
                        ' A parser member that is Nothing or has no level ends the handler,
                        ' because the measure test and the hierarchy both come from that level.
                        If member Is Nothing Then Return
                        If member.Level Is Nothing Then Return
                        If member.Level.IsMeasureLevel = False Then Exit Sub

                        strUniqueMemberName = member.UniqueName
                        strCaption = member.Caption
                        H = member.Level.Heirarchy
                        TableAxisIndex = member.TableAxisIndex

                    Case GetType(Microsoft.AnalysisServices.AdomdClient.Member)

                        Dim member As Microsoft.AnalysisServices.AdomdClient.Member = DirectCast(item.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                        If member Is Nothing Then Return

                        Dim lvl As Server.Level = Nothing

                        ' The ADOMD member's level is looked up by name in the selected cube; a
                        ' name that isn't found returns without changes.
                        lvl = QueryTableResult.SelectedCube.LevelFromUniqueName(member.LevelName)
                        If lvl Is Nothing Then Return

                        If lvl.IsMeasureLevel = False Then Exit Sub

                        strUniqueMemberName = member.UniqueName
                        strCaption = member.Caption
                        H = lvl.Heirarchy
                        TableAxisIndex = GetTableAxisIndex(member)

                End Select
                ' Any value left empty or at -1 by the Select stops the handler here.
                If H Is Nothing Then Return
                If strUniqueMemberName = "" Then Return
                If strCaption = "" Then Return
                If TableAxisIndex = -1 Then Exit Sub

                ' Setting the flag is what enables the recording and query block below.
                TestingMod_SumAndAverage = True

                'Required QueryTableResult cannot be used for measure sellected with SumAll, SumRight, SumBottom since
                'orginal mdx_ do not contain info about used PR_ROW/COLUMN... etc. tags
                Dim ComplexMdx As String
                Dim localQtr As AdomdInterop.QueryContext.QueryTableResult

                ' Earlier operations make the stored base MDX the starting point, with a rebuilt
                ' result; otherwise the live result and OrginalMdx are used.
                If Me.QueryTableResult.TableOperationsList.Count > 0 AndAlso _
                    String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) = False Then
                    ComplexMdx = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                    localQtr = New AdomdInterop.QueryContext.QueryTableResult(Me.QueryTableResult.SelectedCube, ComplexMdx, Me.QueryTableResult.CPRowQueryHierarchies, _
                                 Me.QueryTableResult.CPColumnQueryHierarchies, False)
                    localQtr.DisplayMode = Me.QueryTableResult.DisplayMode
                    localQtr.TableOperationsList = Me.QueryTableResult.TableOperationsList

                    Try
                        ' Captions containing SUMA_STRING or AVG_STRING mark measures produced by
                        ' earlier totals or averages, and these are not copied. Copy errors are
                        ' swallowed.
                        For Each QueryMeasure As QueryContext.QueryMeasure In Me.QueryTableResult.QueryMeasures
                            If Not (QueryMeasure.MeasureCaption.Contains(SUMA_STRING)) AndAlso _
                                Not QueryMeasure.MeasureCaption.Contains(AVG_STRING) Then
                                localQtr.QueryMeasures.Add(QueryMeasure)
                            End If
                        Next

                    Catch ex As Exception

                    End Try


                Else
                    localQtr = QueryTableResult
                    ComplexMdx = QueryTableResult.OrginalMdx

                End If
                ' Unlike the right-hand and both-totals handlers, this one doesn't set
                ' "TableOperations" in the style before recording.
                If TestingMod_SumAndAverage Then
                    Dim strUpText As String = "SumBottom"
                    strUpText = strUpText & "||||" & strUniqueMemberName
                    strUpText = strUpText & "||||" & strCaption
                    strUpText = strUpText & "||||" & H.UniqueName
                    strUpText = strUpText & "||||" & TableAxisIndex.ToString
                    ' The bottom operation text has the same "||||"-joined layout as the
                    ' right-hand one, starting with "SumBottom".
                    TableOperationsList_Add("SumBottom", strUpText, qtr)
                    Me.IQueryTableStyle.SetValue("TableOperationsList", localQtr.TableOperationsList)
                    Me.IQueryTableStyle.SetValue("TableOperationsMDX", ComplexMdx)
                    ' SetTableOperationsFromDesigner gets the list and the unexpanded MDX. The
                    ' base MDX is stored only after that call, so this value is the one that
                    ' remains under the key.
                    SetTableOperationsFromDesigner(localQtr.TableOperationsList, ComplexMdx)
                    Me.IQueryTableStyle.SetValue("TableOperationsBaseMDX", ComplexMdx)
                    ' The base is expanded into the query with the extra total rows, and only that
                    ' expanded text is executed.
                    ComplexMdx = AdditionalRowsAndColumnsCalculation(sender, e, localQtr, ComplexMdx)

                    ExecuteInternalQuery(ComplexMdx, False)
                End If

            Catch ex As Exception
                ' Errors from any step are reported through Utility.E.
                Global.GarroTix.Orion.Utility.E(ex)
            End Try

        End Sub
        ''' <summary>
        ''' Records both SumBottom and SumRight, like OnMeasureSumAll, but it has no designer branch
        ''' and never sets TestingMod_SumAndAverage itself.
        ''' </summary>
        Protected NotOverridable Overrides Sub OnSumAll(ByVal sender As Object, ByVal e As System.EventArgs)

            Dim strUniqueMemberName As String = ""
            Dim strCaption As String = ""
            Dim strTableAxis As String = ""
            Dim TableAxisIndex As QueryContext.TableAxisIndexEnum = -1
            Dim H As Server.Heirarchy = Nothing

            If sender Is Nothing Then
                Exit Sub
            End If
            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then
                Exit Sub
            End If

            Dim item As System.Windows.Forms.ToolStripMenuItem = DirectCast(sender, System.Windows.Forms.ToolStripMenuItem)
            ' A sender that isn't a menu item, or a menu item without a Tag, leaves the table
            ' untouched.
            If item Is Nothing Then
                Exit Sub
            End If
            If item.Tag Is Nothing Then
                Exit Sub
            End If

            Try

                Select Case item.Tag.GetType
                    Case GetType(QueryContext.QueryTableParserMember)
                        ' A parser member must have a level, and that level must be a measure
                        ' level; otherwise the handler returns.
                        Dim member As QueryContext.QueryTableParserMember = DirectCast(item.Tag, QueryContext.QueryTableParserMember)
                        If member Is Nothing Then Return
                        If member.Level Is Nothing Then Return
                        If member.Level.IsMeasureLevel = False Then Exit Sub
                        strUniqueMemberName = member.UniqueName
                        strCaption = member.Caption
                        H = member.Level.Heirarchy
                        TableAxisIndex = member.TableAxisIndex

                    Case GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        Dim member As Microsoft.AnalysisServices.AdomdClient.Member = DirectCast(item.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                        If member Is Nothing Then Exit Sub
                        Dim lvl As Server.Level = Nothing
                        ' The ADOMD member's level name is looked up in the selected cube to get
                        ' its measure status and hierarchy.
                        lvl = QueryTableResult.SelectedCube.LevelFromUniqueName(member.LevelName)

                        If lvl Is Nothing Then Return

                        If lvl.IsMeasureLevel = False Then Exit Sub

                        strUniqueMemberName = member.UniqueName
                        strCaption = member.Caption
                        H = lvl.Heirarchy
                        TableAxisIndex = GetTableAxisIndex(member)

                End Select

                ' The same four guards as in the other handlers; any one of them failing returns
                ' before the style is touched.
                If H Is Nothing Then Return
                If strUniqueMemberName = "" Then Return
                If strCaption = "" Then Return
                If TableAxisIndex = -1 Then Exit Sub

                Dim ComplexMdx As String
                Dim localQtr As AdomdInterop.QueryContext.QueryTableResult
                ' The base query is picked by the same rule: the stored base MDX with a rebuilt
                ' result when operations exist, or else the live result.
                If Me.QueryTableResult.TableOperationsList.Count > 0 AndAlso _
                    String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) = False Then
                    ComplexMdx = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                    localQtr = New AdomdInterop.QueryContext.QueryTableResult(Me.QueryTableResult.SelectedCube, ComplexMdx, Me.QueryTableResult.CPRowQueryHierarchies, _
                                Me.QueryTableResult.CPColumnQueryHierarchies, False)
                    localQtr.DisplayMode = QueryTableResult.DisplayMode
                    localQtr.TableOperationsList = Me.QueryTableResult.TableOperationsList

                    Try
                        ' Measures whose captions contain SUMA_STRING or AVG_STRING are kept out
                        ' of the rebuilt result, and copy errors are swallowed.
                        For Each QueryMeasure As QueryContext.QueryMeasure In Me.QueryTableResult.QueryMeasures
                            If Not (QueryMeasure.MeasureCaption.Contains(SUMA_STRING)) AndAlso _
                                Not QueryMeasure.MeasureCaption.Contains(AVG_STRING) Then
                                localQtr.QueryMeasures.Add(QueryMeasure)
                            End If
                        Next

                    Catch ex As Exception

                    End Try


                Else
                    localQtr = QueryTableResult
                    ComplexMdx = QueryTableResult.OrginalMdx
                End If

                ' All recording and querying here depends on TestingMod_SumAndAverage, which this
                ' handler reads but never assigns. The other three handlers in this document set
                ' it to True.
                If TestingMod_SumAndAverage Then
                    'this part of code is used for backward compatibility with old reports (before this algorithm is added to core)
                    If TestingMod_SumAndAverage Then
                        ' "TableOperations" is set to "SumBottom" even though both the bottom and
                        ' the right operations are recorded below.
                        Me.IQueryTableStyle.SetValue("TableOperations", "SumBottom")

                        Dim strUpText As String = "SumBottom"
                        strUpText = strUpText & "||||" & strUniqueMemberName
                        strUpText = strUpText & "||||" & strCaption
                        strUpText = strUpText & "||||" & H.UniqueName
                        strUpText = strUpText & "||||" & TableAxisIndex.ToString
                        Dim strRightText As String = "SumRight"
                        strRightText = strRightText & "||||" & strUniqueMemberName
                        strRightText = strRightText & "||||" & strCaption
                        strRightText = strRightText & "||||" & H.UniqueName
                        strRightText = strRightText & "||||" & TableAxisIndex.ToString

                        ' Both texts are added through TableOperationsList_Add with qtr, in the
                        ' order bottom, then right.
                        TableOperationsList_Add("SumBottom", strUpText, qtr)
                        TableOperationsList_Add("SumRight", strRightText, qtr)
                        Me.IQueryTableStyle.SetValue("TableOperationsList", localQtr.TableOperationsList)
                        Me.IQueryTableStyle.SetValue("TableOperationsMDX", ComplexMdx)

                        If TestingMod_SumAndAverage = True Then
                            ' In this handler the base MDX is stored only inside this check, and
                            ' SetTableOperationsFromDesigner is not called.
                            Me.IQueryTableStyle.SetValue("TableOperationsBaseMDX", ComplexMdx)
                            ComplexMdx = AdditionalRowsAndColumnsCalculation(sender, e, localQtr, ComplexMdx)
                        End If
                        ' The query runs inside the outer Try, and any error from it is reported
                        ' there.
                        ExecuteInternalQuery(ComplexMdx, False)
                    End If
                End If
            Catch ex As Exception
                ' Errors from building the operations or running the query are reported through
                ' Utility.E.
                Global.GarroTix.Orion.Utility.E(ex)
            End Try

        End Sub

#End Region

End Class

End Namespace
