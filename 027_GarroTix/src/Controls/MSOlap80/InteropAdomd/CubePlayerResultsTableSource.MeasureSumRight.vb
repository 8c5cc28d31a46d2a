' Handles the sum-to-the-right command for a measure picked from a table context menu. The clicked
' menu item's Tag supplies the measure, either as a QueryTableParserMember or as an ADOMD Member.
' From it the handler takes the measure's unique name, caption, parent hierarchy and table axis,
' and ends quietly if any of these is missing. In designer mode the request goes to
' DesignerCommandClick. Otherwise, while TestingMod_SumAndAverage reads True, a "SumRight" entry
' is toggled in the table operations list and the base MDX is rebuilt and run through
' ExecuteInternalQuery. The remaining path composes a pipe-delimited MDX statement by hand, with a
' named set for axis 0 and one calculated member per axis-0 dimension, then records a QueryHistory
' entry and executes the statement.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Expressions.CP3.Contexts
Imports GarroTix.Expressions.CP3.QueryContext
Imports GarroTix.Expressions.CP3.Utility
Imports GarroTix.Global
Imports GarroTix.Orion
Imports GarroTix.Orion.Data
Imports GarroTix.Strings

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsTableSource
    Inherits CubePlayerTableSource

#Region " OnSumMenuClicked "

    ''' <summary>
    ''' Menu click handler for the sum-right command. The sender must be a ToolStripMenuItem with a
    ''' non-null Tag, and every early return before the Try leaves the table, its operations list
    ''' and the query history as they were.
    ''' </summary>
    Protected NotOverridable Overrides Sub OnMeasureSumRight(ByVal sender As Object, ByVal e As System.EventArgs)

        If sender Is Nothing Then
            Exit Sub
        End If

        ' The comparison is on the exact runtime type, so an instance of a class derived from
        ' ToolStripMenuItem is turned away as well.
        If sender.GetType Is GetType(ToolStripMenuItem) = False Then
            Exit Sub
        End If

        Dim mnuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

        If mnuItem Is Nothing Then
            Exit Sub
        End If

        If mnuItem.Tag Is Nothing = True Then
            Exit Sub
        End If

        ' Any exception from here on is logged, and a failure ends the click with no query run.
        ' State already changed by then stays changed, such as the testing flag or
        ' an added table operation.
        Try
            ' The four values below are filled by exactly one branch of the Select Case that
            ' follows. They start empty or undefined so that the checks after it can tell when the
            ' Tag was of neither accepted type.
            Dim strSelected As String = ""
            Dim pstrCaption As String = ""
            Dim pstrCubePlayerOperationsString As String = ""
            Dim pTableAxisIndex As TableAxisIndexEnum = TableAxisIndexEnum.AxisIndexUndefined

            Dim pParentHeirarchy As Heirarchy = Nothing

            ' Select Case True runs the first Case whose condition is True. Both conditions
            ' compare exact runtime types, so a Tag of any other type matches no branch, and the
            ' handler then ends at the hierarchy check because pParentHeirarchy is still Nothing.
            Select Case True
                Case mnuItem.Tag.GetType Is GetType(QueryTableParserMember)
                    Dim selMember As QueryTableParserMember = CType(mnuItem.Tag, QueryTableParserMember)

                    If selMember Is Nothing Then
                        Exit Sub
                    End If

                    ' A parser member without a Level cannot be tested for being a measure, so the
                    ' click ends there.
                    If selMember.Level Is Nothing Then
                        Exit Sub
                    End If

                    ' Only members of a measure level are accepted. A member of an ordinary
                    ' dimension level ends the click.
                    If selMember.Level.IsMeasureLevel = False Then
                        Exit Sub
                    End If

                    strSelected = selMember.UniqueName
                    pstrCaption = selMember.Caption
                    pParentHeirarchy = selMember.Level.Heirarchy
                    pTableAxisIndex = selMember.TableAxisIndex

                Case mnuItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    Dim selMember As Microsoft.AnalysisServices.AdomdClient.Member = CType(mnuItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)

                    If selMember Is Nothing Then
                        Exit Sub
                    End If

                    Dim pLevel As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                    ' For a raw ADOMD member, the level comes from a lookup in the selected cube
                    ' by the member's LevelName. When the cube returns no level for that name, the
                    ' click ends.
                    pLevel = QueryTableResult.SelectedCube.LevelFromUniqueName(selMember.LevelName)

                    If pLevel Is Nothing Then
                        Exit Sub
                    End If

                    If pLevel.IsMeasureLevel = False Then
                        Exit Sub
                    End If

                    strSelected = selMember.UniqueName
                    pstrCaption = selMember.Caption
                    pParentHeirarchy = pLevel.Heirarchy
                    ' The axis is worked out by GetTableAxisIndex from the member itself, where
                    ' the parser-member branch reads it from a property.
                    pTableAxisIndex = GetTableAxisIndex(selMember)

            End Select

            ' All four values must be set before the designer check runs and before the operations
            ' list is changed. These checks are the last point at which a bad Tag leaves every
            ' piece of state untouched.
            If pParentHeirarchy Is Nothing Then
                Exit Sub

            End If

            If strSelected = "" Then
                Exit Sub

            End If

            If pstrCaption = "" Then
                Exit Sub

            End If

            ' An undefined axis would match neither axis branch of the hand-built query further
            ' down.
            If pTableAxisIndex = TableAxisIndexEnum.AxisIndexUndefined Then
                Exit Sub

            End If

            CheckForDesigner()

            ' In designer mode the command is handed off instead of being run. pSelected reports
            ' whether SumRight is already active, and the payload joins unique name, caption and
            ' hierarchy unique name with '||||', for example
            ' '[Measures].[Sales]||||Sales||||[Measures]'. IsItDesigner is reset to False before
            ' the call. An exception from the hand-off is logged here and the click ends, so it
            ' never reaches the outer handler.
            If IsItDesigner = True Then
                Try
                    Dim pSelected As Boolean = False

                    If hasSumRight = True Then
                        pSelected = True
                    End If

                    IsItDesigner = False

                    DesignerCommandClick(sender, Nothing, "SumRight", pSelected, strSelected & "||||" & pstrCaption & "||||" & pParentHeirarchy.UniqueName, Nothing, pstrCaption, pTableAxisIndex.ToString, Nothing, Nothing)
                Catch ex As Exception
                    GarroTix.Orion.Utility.E(ex)
                End Try

                Exit Sub

            End If

            Dim strCategoryBaseDimension As String = ""
            Dim strBaseDimensionPropertiesMdx As String = ""
            Dim strAdditionalColumnMemberDimensionPropertiesMdx As String = ""
            Dim strOperationWithClauseMdx As String = ""

            ' Axis 0 and axis 1 of the current query each give two pieces reused below: the set
            ' text without DIMENSION PROPERTIES, and the DIMENSION PROPERTIES list. When the query
            ' has fewer axes, the missing strings stay empty and the matching parts of the new
            ' statement are left out.
            If QueryTableResult.QueryAxisObjects.Count > 0 Then
                Dim queryAxisInfo As QueryAxisObject = QueryTableResult.QueryAxisObjects(0)
                strBaseDimensionPropertiesMdx = queryAxisInfo.NoDimensionPropertiesString
                strOperationWithClauseMdx = strOperationWithClauseMdx & queryAxisInfo.DimensionPropertiesString(True)

            End If

            If QueryTableResult.QueryAxisObjects.Count > 1 Then
                Dim queryAxisInfo As QueryAxisObject = QueryTableResult.QueryAxisObjects(1)
                strCategoryBaseDimension = queryAxisInfo.NoDimensionPropertiesString
                strAdditionalColumnMemberDimensionPropertiesMdx = strAdditionalColumnMemberDimensionPropertiesMdx & queryAxisInfo.DimensionPropertiesString(True)

            End If

            Dim strNewRowsMDX As String = ""
            Dim strNewColumnsMDX As String = ""
            Dim strNewMembersMDX As String = ""
            Dim strWithClause As String = ""

            ' The flag is set here and tested just below. The table operations path returns on its
            ' own, so the hand-built MDX further down runs only if the flag reads False at that
            ' test.
            TestingMod_SumAndAverage = True

            Dim pQueryTableResult As QueryTableResult
            Dim pOrginalMdx As String

            ' When operations already exist and a base MDX was saved in the table style under
            ' "TableOperationsBaseMDX", work starts from a new QueryTableResult built over that
            ' saved MDX with the current cube, hierarchies, display mode and operations list. The
            ' operations are then applied to the saved base query and not to the current text.
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                pOrginalMdx = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                pQueryTableResult = New QueryTableResult(QueryTableResult.SelectedCube, pOrginalMdx, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                pQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                pQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList

                Try
                    ' Measures whose caption contains SUMA_STRING or AVG_STRING are not carried
                    ' over, so sum and average measures already present are left out of the new
                    ' result. An exception while copying is swallowed, and the measures added up
                    ' to that point are kept.
                    For Each pMeasure As QueryMeasure In QueryTableResult.QueryMeasures
                        If pMeasure.MeasureCaption.Contains(SUMA_STRING) = False AndAlso pMeasure.MeasureCaption.Contains(AVG_STRING) = False Then
                            pQueryTableResult.QueryMeasures.Add(pMeasure)
                        End If
                    Next
                Catch ex As Exception

                End Try
            Else
                ' With no operations, or with no saved base MDX, the current result and its
                ' original MDX are used directly.
                pQueryTableResult = QueryTableResult
                pOrginalMdx = QueryTableResult.OrginalMdx

            End If

            ' The operation string joins the kind and the four values with '||||'. For example:
            ' 'SumRight||||[Measures].[Sales]||||Sales||||[Measures]||||On_Rows'.
            ' pTableAxisIndex.ToString gives the enum member's name, not its number.
            If TestingMod_SumAndAverage = True Then
                Dim pstrProperty As String = "SumRight"
                pstrProperty = pstrProperty & "||||" & strSelected
                pstrProperty = pstrProperty & "||||" & pstrCaption
                pstrProperty = pstrProperty & "||||" & pParentHeirarchy.UniqueName
                pstrProperty = pstrProperty & "||||" & pTableAxisIndex.ToString

                ' hasSumRight makes the command a toggle: a click while SumRight is active removes
                ' the entry instead of adding a second one.
                If hasSumRight = True Then
                    TableOperationsList_Remove("SumRight", pQueryTableResult)
                Else
                    TableOperationsList_Add("SumRight", pstrProperty, pQueryTableResult)
                End If

                With QueryTableResult
                    TableOperationsList_Pack(.TableOperationsList)
                End With

                ' Order matters here. The operations are handed over together with the base MDX,
                ' and the base MDX is stored. AdditionalRowsAndColumnsCalculation then returns new
                ' text, and only that returned text is executed.
                SetTableOperationsFromDesigner(pQueryTableResult.TableOperationsList, pOrginalMdx)
                TableOperationsMDX_Set(pOrginalMdx)
                pOrginalMdx = AdditionalRowsAndColumnsCalculation(sender, e, pQueryTableResult, pOrginalMdx)
                ExecuteInternalQuery(pOrginalMdx, False)
                Exit Sub

            End If

            ' From here the statement is built by hand, with '|' marking the breaks between
            ' keywords and clauses. The row and column branches produce the same text except for
            ' the Oracle formula of the total members on dimensions other than the measure's.
            Select Case pTableAxisIndex
                Case TableAxisIndexEnum.On_Rows
                    ' Axis 1 of the current query is reused as the new axis 1. NON EMPTY is kept
                    ' when IsNonEmptyDefinedOnRow is set, and so is its DIMENSION PROPERTIES list
                    ' when it has one.
                    If strCategoryBaseDimension <> "" Then
                        strNewColumnsMDX = ""

                        If QueryTableResult.IsNonEmptyDefinedOnRow = True Then
                            strNewColumnsMDX = strNewColumnsMDX & "NON EMPTY|"

                        End If

                        strNewColumnsMDX = strNewColumnsMDX & strCategoryBaseDimension & "|"

                        If strAdditionalColumnMemberDimensionPropertiesMdx <> "" Then
                            strNewColumnsMDX = strNewColumnsMDX & "DIMENSION PROPERTIES|"
                            strNewColumnsMDX = strNewColumnsMDX & strAdditionalColumnMemberDimensionPropertiesMdx & "|"
                        End If
                    End If

                    ' Totals are built only when the current query has an axis 0. Its dimensions
                    ' are the names that ExtractColumnDimensions puts into
                    ' cpstringsBaseDimensionValues, and these are compared below with the measure
                    ' hierarchy's unique name.
                    If strBaseDimensionPropertiesMdx <> "" Then
                        Dim cpstringsBaseDimensionValues As CPStrings = New CPStrings()

                        Dim strSumWithClauseMemberUniqueName As String = ""
                        Dim strBaseCPSetName As String = ""

                        Dim sumMembersCPStrings As CPStrings = New CPStrings()

                        Dim strBasePropertyName As String = ""

                        Dim strSumAMemberUniqueName As String
                        Dim strSumMemberSumMdx As String
                        Dim pMeasureOject As QueryMeasure

                        QueryTableResult.ExtractColumnDimensions(cpstringsBaseDimensionValues, True)

                        If cpstringsBaseDimensionValues Is Nothing = False AndAlso cpstringsBaseDimensionValues.Count > 0 Then
                            strBaseCPSetName = strBaseCPSetName & "CubePlayerColumnSet"

                            ' The set is named from "CubePlayerColumnSet" through
                            ' GetSetUniqueName. An empty name ends the click with no query run.
                            strBaseCPSetName = GetSetUniqueName(strBaseCPSetName, pQueryTableResult)

                            If strBaseCPSetName = "" Then
                                Exit Sub
                            End If

                            ' This becomes the WITH definition of the set, wrapping axis 0's set
                            ' text in quotes. For example: 'SET|CubePlayerColumnSet|AS|'|<axis 0
                            ' set>|'|'.
                            strBasePropertyName = strBasePropertyName & "SET" & "|"
                            strBasePropertyName = strBasePropertyName & strBaseCPSetName & "|"
                            strBasePropertyName = strBasePropertyName & "AS" & "|"
                            strBasePropertyName = strBasePropertyName & "'" & "|"
                            strBasePropertyName = strBasePropertyName & strBaseDimensionPropertiesMdx & "|"
                            strBasePropertyName = strBasePropertyName & "'" & "|"

                            ' Each dimension on axis 0 gets one calculated member, and the member
                            ' names collected in sumMembersCPStrings later form the tuple appended
                            ' to the set. The dimension equal to the measure's hierarchy gets a
                            ' member that sums the chosen measure over the set. Every other
                            ' dimension gets a member named from "Total". An empty name from
                            ' either naming helper ends the click.
                            For i As Integer = 0 To cpstringsBaseDimensionValues.Count - 1
                                strSumWithClauseMemberUniqueName = ""

                                If pParentHeirarchy.UniqueName.Equals(cpstringsBaseDimensionValues.Item(i)) Then

                                    strSumWithClauseMemberUniqueName = GetSumMemberUniqueName(cpstringsBaseDimensionValues.Item(i), pstrCaption, SUMA_STRING, pQueryTableResult)

                                    If strSumWithClauseMemberUniqueName = "" Then
                                        Exit Sub
                                    End If

                                    sumMembersCPStrings.Add(strSumWithClauseMemberUniqueName)

                                    strSumMemberSumMdx = ""
                                    strSumMemberSumMdx = strSumMemberSumMdx & "'" & "|"
                                    ' Worked example: for set CubePlayerColumnSet and measure
                                    ' [Measures].[Sales], the formula becomes
                                    ' ''|Sum(Generate(CubePlayerColumnSet,{[Measures].[Sales]}))'|'.
                                    strSumMemberSumMdx = strSumMemberSumMdx & "Sum(Generate(SET_|,{MEASURE_|}))"
                                    strSumMemberSumMdx = strSumMemberSumMdx & "'" & "|"
                                    strSumMemberSumMdx = Replace(strSumMemberSumMdx, "MEASURE_|", strSelected)
                                    strSumMemberSumMdx = Replace(strSumMemberSumMdx, "SET_|", strBaseCPSetName)

                                    ' Definitions are appended back to back, each as
                                    ' 'MEMBER|name|AS|formula', with no separator between them.
                                    strNewMembersMDX = strNewMembersMDX & "MEMBER" & "|" & strSumWithClauseMemberUniqueName & "|AS|" & strSumMemberSumMdx

                                    ' Only on Oracle servers does the sum member get the measure's
                                    ' FORMAT_STRING, looked up in QueryMeasures by unique name. No
                                    ' format is added when the lookup gives Nothing or the format
                                    ' is empty.
                                    If QueryTableResult.SelectedCube.ServerType = OlapServerType.Oracle Then
                                        pMeasureOject = Nothing
                                        pMeasureOject = QueryTableResult.QueryMeasures.Item(strSelected)

                                        If pMeasureOject Is Nothing = False AndAlso pMeasureOject.FormatString <> "" Then
                                            strNewMembersMDX = strNewMembersMDX & ",FORMAT_STRING= '" & pMeasureOject.FormatString & "'"
                                        End If

                                    End If
                                Else
                                    strSumWithClauseMemberUniqueName = GetMemberUniqueName(cpstringsBaseDimensionValues.Item(i), "Total", pQueryTableResult)

                                    If strSumWithClauseMemberUniqueName = "" Then
                                        Exit Sub
                                    End If

                                    sumMembersCPStrings.Add(strSumWithClauseMemberUniqueName)

                                    strSumAMemberUniqueName = ""

                                    ' On SQL Server, the total sums the dimension's current member
                                    ' over the set; for [Time] that is
                                    ' ''|Sum(Generate(CubePlayerColumnSet,{[Time].CurrentMember}))'|'.
                                    ' On Oracle it aggregates the whole set. For any other server
                                    ' type no formula text follows AS.
                                    Select Case QueryTableResult.SelectedCube.ServerType
                                        Case OlapServerType.SQLServer
                                            strSumAMemberUniqueName = strSumAMemberUniqueName & "'" & "|"
                                            strSumAMemberUniqueName = strSumAMemberUniqueName & "Sum(Generate(SET_|,{DIMENSION_|.CurrentMember}))"
                                            strSumAMemberUniqueName = strSumAMemberUniqueName & "'" & "|"
                                            strSumAMemberUniqueName = Replace(strSumAMemberUniqueName, "DIMENSION_|", cpstringsBaseDimensionValues.Item(i))
                                            strSumAMemberUniqueName = Replace(strSumAMemberUniqueName, "SET_|", strBaseCPSetName)

                                        Case OlapServerType.Oracle
                                            strSumAMemberUniqueName = strSumAMemberUniqueName & "'" & "|"
                                            strSumAMemberUniqueName = strSumAMemberUniqueName & "Aggregate(SET_|)"
                                            strSumAMemberUniqueName = strSumAMemberUniqueName & "'" & "|"
                                            strSumAMemberUniqueName = Replace(strSumAMemberUniqueName, "SET_|", strBaseCPSetName)

                                    End Select

                                    strNewMembersMDX = strNewMembersMDX & "MEMBER" & "|" & strSumWithClauseMemberUniqueName & "|AS|" & strSumAMemberUniqueName

                                End If
                            Next

                            If strBasePropertyName <> "" Then
                                strWithClause = strWithClause & strBasePropertyName
                            End If

                            ' Axis 0 becomes the named set followed by the tuple of new members.
                            ' One member gives Union(set,{m0}) and two give
                            ' Union(set,CrossJoin({m0},{m1})). With more members, one 'CrossJoin('
                            ' is opened per extra member before the first pair, and each extra
                            ' member closes one of them.
                            If sumMembersCPStrings.Count > 0 Then
                                strNewRowsMDX = ""

                                If QueryTableResult.IsNonEmptyDefinedOnColumn = True Then
                                    strNewRowsMDX = strNewRowsMDX & "NON EMPTY|"
                                End If

                                strNewRowsMDX = strNewRowsMDX & "Union(" & strBaseCPSetName & ","

                                Select Case sumMembersCPStrings.Count
                                    Case 1
                                        strNewRowsMDX = strNewRowsMDX & "{"
                                        strNewRowsMDX = strNewRowsMDX & sumMembersCPStrings.Item(0)
                                        strNewRowsMDX = strNewRowsMDX & "}"

                                    Case 2
                                        strNewRowsMDX = strNewRowsMDX & "CrossJoin"
                                        strNewRowsMDX = strNewRowsMDX & "("
                                        strNewRowsMDX = strNewRowsMDX & "{"
                                        strNewRowsMDX = strNewRowsMDX & sumMembersCPStrings.Item(0)
                                        strNewRowsMDX = strNewRowsMDX & "}"
                                        strNewRowsMDX = strNewRowsMDX & ","
                                        strNewRowsMDX = strNewRowsMDX & "{"
                                        strNewRowsMDX = strNewRowsMDX & sumMembersCPStrings.Item(1)
                                        strNewRowsMDX = strNewRowsMDX & "}"
                                        strNewRowsMDX = strNewRowsMDX & ")"

                                    Case Is > 2
                                        Dim sTemp As String = ""
                                        sTemp = sTemp & "CrossJoin"
                                        sTemp = sTemp & "("
                                        sTemp = sTemp & "{"
                                        sTemp = sTemp & sumMembersCPStrings.Item(0)
                                        sTemp = sTemp & "}"
                                        sTemp = sTemp & ","
                                        sTemp = sTemp & "{"
                                        sTemp = sTemp & sumMembersCPStrings.Item(1)
                                        sTemp = sTemp & "}"
                                        sTemp = sTemp & ")"

                                        ' Worked example with four members m0 to m3: two
                                        ' 'CrossJoin(' prefixes are written, then
                                        ' CrossJoin({m0},{m1}), then ',{m2})' and ',{m3})'. The
                                        ' result is
                                        ' CrossJoin(CrossJoin(CrossJoin({m0},{m1}),{m2}),{m3}).
                                        Dim iAdditionalCount As Integer = sumMembersCPStrings.Count - 3

                                        If iAdditionalCount >= 0 Then
                                            For ix As Integer = 2 To sumMembersCPStrings.Count - 1
                                                strNewRowsMDX = strNewRowsMDX & "CrossJoin"
                                                strNewRowsMDX = strNewRowsMDX & "("
                                            Next

                                            strNewRowsMDX = strNewRowsMDX & sTemp

                                            For ix As Integer = 2 To sumMembersCPStrings.Count - 1
                                                strNewRowsMDX = strNewRowsMDX & ","
                                                strNewRowsMDX = strNewRowsMDX & "{"
                                                strNewRowsMDX = strNewRowsMDX & sumMembersCPStrings.Item(ix)
                                                strNewRowsMDX = strNewRowsMDX & "}"
                                                strNewRowsMDX = strNewRowsMDX & ")"
                                            Next
                                        End If
                                End Select

                                ' Closes the Union opened above. Axis 0's own DIMENSION PROPERTIES
                                ' list is kept on the new axis 0.
                                strNewRowsMDX = strNewRowsMDX & ")|"

                                If strOperationWithClauseMdx <> "" Then
                                    strNewRowsMDX = strNewRowsMDX & "DIMENSION PROPERTIES|"
                                    strNewRowsMDX = strNewRowsMDX & strOperationWithClauseMdx & "|"
                                End If
                            End If
                        End If
                    End If
                ' Built in the same way as the rows case. The only difference is the Oracle total
                ' for a dimension other than the measure's: it aggregates Extract of the set on
                ' that dimension, not the whole set.
                Case TableAxisIndexEnum.On_Columns
                    If strCategoryBaseDimension <> "" Then
                        strNewColumnsMDX = ""

                        If QueryTableResult.IsNonEmptyDefinedOnRow = True Then
                            strNewColumnsMDX = strNewColumnsMDX & "NON EMPTY|"

                        End If

                        strNewColumnsMDX = strNewColumnsMDX & strCategoryBaseDimension & "|"

                        If strAdditionalColumnMemberDimensionPropertiesMdx <> "" Then
                            strNewColumnsMDX = strNewColumnsMDX & "DIMENSION PROPERTIES|"
                            strNewColumnsMDX = strNewColumnsMDX & strAdditionalColumnMemberDimensionPropertiesMdx & "|"
                        End If
                    End If

                    If strBaseDimensionPropertiesMdx <> "" Then
                        Dim cpstringsBaseDimensionValues As CPStrings = New CPStrings()

                        Dim strSumWithClauseMemberUniqueName As String = ""
                        Dim strBaseCPSetName As String = ""
                        Dim sumMembersCPStrings As CPStrings = New CPStrings()
                        Dim strBasePropertyName As String = ""

                        Dim strSumAMemberUniqueName As String
                        Dim strSumMemberSumMdx As String
                        Dim pMeasureOject As QueryMeasure

                        QueryTableResult.ExtractColumnDimensions(cpstringsBaseDimensionValues, True)

                        If cpstringsBaseDimensionValues Is Nothing = False AndAlso cpstringsBaseDimensionValues.Count > 0 Then
                            strBaseCPSetName = strBaseCPSetName & "CubePlayerColumnSet"

                            strBaseCPSetName = GetSetUniqueName(strBaseCPSetName, pQueryTableResult)

                            If strBaseCPSetName = "" Then
                                Exit Sub
                            End If

                            strBasePropertyName = strBasePropertyName & "SET" & "|"
                            strBasePropertyName = strBasePropertyName & strBaseCPSetName & "|"
                            strBasePropertyName = strBasePropertyName & "AS" & "|"
                            strBasePropertyName = strBasePropertyName & "'" & "|"
                            strBasePropertyName = strBasePropertyName & strBaseDimensionPropertiesMdx & "|"
                            strBasePropertyName = strBasePropertyName & "'" & "|"

                            For i As Integer = 0 To cpstringsBaseDimensionValues.Count - 1

                                strSumWithClauseMemberUniqueName = ""

                                If pParentHeirarchy.UniqueName.Equals(cpstringsBaseDimensionValues.Item(i)) Then
                                    strSumWithClauseMemberUniqueName = GetSumMemberUniqueName(cpstringsBaseDimensionValues.Item(i), pstrCaption, SUMA_STRING, pQueryTableResult)

                                    If strSumWithClauseMemberUniqueName = "" Then
                                        Exit Sub
                                    End If

                                    sumMembersCPStrings.Add(strSumWithClauseMemberUniqueName)
                                    strSumMemberSumMdx = ""
                                    strSumMemberSumMdx = strSumMemberSumMdx & "'" & "|"
                                    strSumMemberSumMdx = strSumMemberSumMdx & "Sum(Generate(SET_|,{MEASURE_|}))"
                                    strSumMemberSumMdx = strSumMemberSumMdx & "'" & "|"
                                    strSumMemberSumMdx = Replace(strSumMemberSumMdx, "MEASURE_|", strSelected)
                                    strSumMemberSumMdx = Replace(strSumMemberSumMdx, "SET_|", strBaseCPSetName)
                                    strNewMembersMDX = strNewMembersMDX & "MEMBER" & "|" & strSumWithClauseMemberUniqueName & "|AS|" & strSumMemberSumMdx

                                    If QueryTableResult.SelectedCube.ServerType = OlapServerType.Oracle Then
                                        pMeasureOject = Nothing
                                        pMeasureOject = QueryTableResult.QueryMeasures.Item(strSelected)

                                        If pMeasureOject Is Nothing = False AndAlso pMeasureOject.FormatString <> "" Then
                                            strNewMembersMDX = strNewMembersMDX & ",FORMAT_STRING= '" & pMeasureOject.FormatString & "'"
                                        End If

                                    End If
                                Else
                                    strSumWithClauseMemberUniqueName = GetMemberUniqueName(cpstringsBaseDimensionValues.Item(i), "Total", pQueryTableResult)

                                    If strSumWithClauseMemberUniqueName = "" Then
                                        Exit Sub
                                    End If

                                    sumMembersCPStrings.Add(strSumWithClauseMemberUniqueName)
                                    strSumAMemberUniqueName = ""
                                    Select Case QueryTableResult.SelectedCube.ServerType
                                        Case OlapServerType.SQLServer
                                            strSumAMemberUniqueName = strSumAMemberUniqueName & "'" & "|"
                                            strSumAMemberUniqueName = strSumAMemberUniqueName & "Sum(Generate(SET_|,{DIMENSION_|.CurrentMember}))"
                                            strSumAMemberUniqueName = strSumAMemberUniqueName & "'" & "|"
                                            strSumAMemberUniqueName = Replace(strSumAMemberUniqueName, "DIMENSION_|", cpstringsBaseDimensionValues.Item(i))
                                            strSumAMemberUniqueName = Replace(strSumAMemberUniqueName, "SET_|", strBaseCPSetName)

                                        Case OlapServerType.Oracle
                                            strSumAMemberUniqueName = strSumAMemberUniqueName & "'" & "|"
                                            ' For example, for [Time]:
                                            ' ''|Aggregate(Extract(CubePlayerColumnSet,[Time]))'|'.
                                            strSumAMemberUniqueName = strSumAMemberUniqueName & "Aggregate(Extract(SET_|,DIMENSION_|))"
                                            strSumAMemberUniqueName = strSumAMemberUniqueName & "'" & "|"
                                            strSumAMemberUniqueName = Replace(strSumAMemberUniqueName, "DIMENSION_|", cpstringsBaseDimensionValues.Item(i))
                                            strSumAMemberUniqueName = Replace(strSumAMemberUniqueName, "SET_|", strBaseCPSetName)

                                    End Select

                                    strNewMembersMDX = strNewMembersMDX & "MEMBER" & "|" & strSumWithClauseMemberUniqueName & "|AS|" & strSumAMemberUniqueName

                                End If
                            Next

                            If strBasePropertyName <> "" Then
                                strWithClause = strWithClause & strBasePropertyName
                            End If

                            If sumMembersCPStrings.Count > 0 Then
                                strNewRowsMDX = ""

                                If QueryTableResult.IsNonEmptyDefinedOnColumn = True Then
                                    strNewRowsMDX = strNewRowsMDX & "NON EMPTY|"

                                End If

                                strNewRowsMDX = strNewRowsMDX & "Union(" & strBaseCPSetName & ","

                                Select Case sumMembersCPStrings.Count
                                    Case 1
                                        strNewRowsMDX = strNewRowsMDX & "{"
                                        strNewRowsMDX = strNewRowsMDX & sumMembersCPStrings.Item(0)
                                        strNewRowsMDX = strNewRowsMDX & "}"

                                    Case 2
                                        strNewRowsMDX = strNewRowsMDX & "CrossJoin"
                                        strNewRowsMDX = strNewRowsMDX & "("
                                        strNewRowsMDX = strNewRowsMDX & "{"
                                        strNewRowsMDX = strNewRowsMDX & sumMembersCPStrings.Item(0)
                                        strNewRowsMDX = strNewRowsMDX & "}"
                                        strNewRowsMDX = strNewRowsMDX & ","
                                        strNewRowsMDX = strNewRowsMDX & "{"
                                        strNewRowsMDX = strNewRowsMDX & sumMembersCPStrings.Item(1)
                                        strNewRowsMDX = strNewRowsMDX & "}"
                                        strNewRowsMDX = strNewRowsMDX & ")"

                                    Case Is > 2
                                        Dim sTemp As String = ""
                                        sTemp = sTemp & "CrossJoin"
                                        sTemp = sTemp & "("
                                        sTemp = sTemp & "{"
                                        sTemp = sTemp & sumMembersCPStrings.Item(0)
                                        sTemp = sTemp & "}"
                                        sTemp = sTemp & ","
                                        sTemp = sTemp & "{"
                                        sTemp = sTemp & sumMembersCPStrings.Item(1)
                                        sTemp = sTemp & "}"
                                        sTemp = sTemp & ")"

                                        Dim iAdditionalCount As Integer = sumMembersCPStrings.Count - 3

                                        If iAdditionalCount >= 0 Then
                                            For ix As Integer = 2 To sumMembersCPStrings.Count - 1
                                                strNewRowsMDX = strNewRowsMDX & "CrossJoin"
                                                strNewRowsMDX = strNewRowsMDX & "("
                                            Next

                                            strNewRowsMDX = strNewRowsMDX & sTemp

                                            For ix As Integer = 2 To sumMembersCPStrings.Count - 1
                                                strNewRowsMDX = strNewRowsMDX & ","
                                                strNewRowsMDX = strNewRowsMDX & "{"
                                                strNewRowsMDX = strNewRowsMDX & sumMembersCPStrings.Item(ix)
                                                strNewRowsMDX = strNewRowsMDX & "}"
                                                strNewRowsMDX = strNewRowsMDX & ")"
                                            Next
                                        End If
                                End Select

                                strNewRowsMDX = strNewRowsMDX & ")|"

                                If strOperationWithClauseMdx <> "" Then
                                    strNewRowsMDX = strNewRowsMDX & "DIMENSION PROPERTIES|"
                                    strNewRowsMDX = strNewRowsMDX & strOperationWithClauseMdx & "|"
                                End If
                            End If
                        End If
                    End If
            End Select

            ' Without axis 0 text, nothing is run. That happens when the current query has no axis
            ' 0, when no axis-0 dimensions were found, or when the axis is neither rows nor
            ' columns.
            If strNewRowsMDX = "" Then
                Exit Sub

            End If

            Dim strQueryBase As String = ""

            ' The WITH part collects, in this order: the current query's WITH clause, the named
            ' set, the new members and any operations string. 'WITH|' is written once, before
            ' whichever part comes first, and GetWithMdx runs only when something was collected.
            If QueryTableResult.WithClause <> "" Then
                strQueryBase = strQueryBase & "WITH|" & QueryTableResult.WithClause & "|"

            End If

            If strWithClause <> "" Then
                If strQueryBase = "" Then
                    strQueryBase = strQueryBase & "WITH|"

                End If

                strQueryBase = strQueryBase & strWithClause & "|"

            End If

            If strNewMembersMDX <> "" Then
                If strQueryBase = "" Then
                    strQueryBase = strQueryBase & "WITH|"

                End If

                strQueryBase = strQueryBase & strNewMembersMDX & "|"

            End If

            If pstrCubePlayerOperationsString <> "" Then
                If strQueryBase = "" Then
                    strQueryBase = strQueryBase & "WITH|"

                End If

                strQueryBase = strQueryBase & pstrCubePlayerOperationsString & "|"

            End If

            If strQueryBase <> "" Then
                strQueryBase = GetWithMdx(strQueryBase)

            End If

            ' The new set goes ON AXIS(0), and the reused axis 1, when present, goes ON AXIS(1).
            ' The cube name and the WHERE clause come from the current query.
            strQueryBase = strQueryBase & "SELECT|"
            strQueryBase = strQueryBase & strNewRowsMDX & "|"
            strQueryBase = strQueryBase & "ON AXIS(0)|"

            If strNewColumnsMDX <> "" Then
                strQueryBase = strQueryBase & ",|" & strNewColumnsMDX & "|"
                strQueryBase = strQueryBase & "ON AXIS(1)|"
            End If

            strQueryBase = strQueryBase & "FROM|"
            strQueryBase = strQueryBase & QueryTableResult.CubeName & "|"

            If QueryTableResult.WhereClause <> "" Then
                strQueryBase = strQueryBase & "WHERE|" & QueryTableResult.WhereClause

            End If

            ' CELL PROPERTIES is appended only after OptimizeMdxCommand has run, using line breaks
            ' instead of '|', so that call never receives it.
            strQueryBase = CommonRoutines.OptimizeMdxCommand(strQueryBase)

            If QueryTableResult.CellPropertiesClause <> "" Then
                strQueryBase = strQueryBase & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & QueryTableResult.CellPropertiesClause

            End If

            ' The previous internal history entry is dropped and replaced by a new
            ' OlapTableSumRight entry with the same parent as mvarQueryHistories.
            If mvarQueryInternalBase Is Nothing = False Then
                mvarQueryInternalBase = Nothing
            End If

            mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.OlapTableSumRight)
            ' ShortName strips '[Measures]', dots and brackets from the unique name, so
            ' '[Measures].[Sales Amount]' becomes 'Sales Amount'; dots inside the name are removed
            ' too. The friendly name wraps the short name in the localized sum-right caption.
            mvarQueryInternalBase.ShortName = Replace(strSelected, "[Measures]", "")
            mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, ".", "")
            mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "[", "")
            mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "]", "")
            mvarQueryInternalBase.ItemUniqueName = strSelected
            mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MEASURE_SUM_CALCULATIONS_RIGHT & "(" & mvarQueryInternalBase.ShortName & ")"

            If strQueryBase <> "" Then
                ExecuteInternalQuery(strQueryBase, False)

            End If
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

#End Region

End Class
End Namespace
