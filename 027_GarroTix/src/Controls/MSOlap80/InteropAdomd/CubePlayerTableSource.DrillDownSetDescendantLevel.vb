' Handles a context-menu click that drills a row or column member down to a chosen level, or
' re-hierarchises it, and then runs the resulting MDX. It first picks the result to build on:
' either a fresh QueryTableResult made from the stored table-operations base query, or the live
' QueryTableResult. It then checks the clicked menu item, reads the mode from the item's text
' prefix, and finds the owning member on the owner item or on that item's own owner. In designer
' mode the click is handed to DesignerCommandClick. Otherwise it records a new DrillDownSet
' QueryHistory, builds a descendant set and the full MDX, appends cell properties, may store the
' base and add extra rows and columns, and calls LetsExecute.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Strings

Namespace Controls.MSOlap80.InteropAdomd


    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

        '// 31-05-2013

        Friend Sub DrillDownSetDescendantLevel(ByVal sender As Object, ByVal e As EventArgs)

            '// 09-01-2013
            Dim sValueLevel As String = ""
            ' Stays empty unless a branch of the second Select builds it; while it is empty the
            ' CELL PROPERTIES append below is skipped.
            Dim innerTableOperationsBaseMDX As String = ""

            ' Set to 1 only when table operations exist and a non-empty TableOperationsBaseMDX is
            ' stored in the style; otherwise set to 0, so the live result is used.
            Dim TableExecutedfromTableOperations As Integer
            If QueryTableResult.TableOperationsList.Count > 0 Then
                If Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                    TableExecutedfromTableOperations = 1
                Else
                    TableExecutedfromTableOperations = 0
                End If
            Else
                TableExecutedfromTableOperations = 0
            End If
            Dim InnerTableResult As QueryTableResult = Nothing

            ' The Integer flag is converted to Boolean here, so 1 takes this branch and 0 takes
            ' the Else.
            If TableExecutedfromTableOperations Then
                Dim mvarTableOperationsBaseMDX = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                ' The inner result re-parses the stored base query against the same cube and the
                ' same row and column hierarchies. It is then given the live result's display mode
                ' and operations list.
                InnerTableResult = New QueryTableResult(QueryTableResult.SelectedCube, mvarTableOperationsBaseMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                InnerTableResult.DisplayMode = QueryTableResult.DisplayMode
                InnerTableResult.TableOperationsList = QueryTableResult.TableOperationsList

                '// 08-01-2013
                Try
                    ' Only measures whose caption contains neither SUMA_STRING nor AVG_STRING are
                    ' added. Any exception ends the loop silently, so the inner result keeps
                    ' whatever measures were added before it.
                    For Each iQMeasure As QueryMeasure In QueryTableResult.QueryMeasures
                        '// QueryMeasures (Atentie spre QueryMeasures)
                        '// 03-10-2013 Front
                        If Not iQMeasure.MeasureCaption.Contains(SUMA_STRING) AndAlso Not iQMeasure.MeasureCaption.Contains(AVG_STRING) Then
                            InnerTableResult.QueryMeasures.Add(iQMeasure)
                        End If
                    Next
                Catch ex As Exception

                End Try

            Else
                ' With no stored base query, the later Extract and GetInsertDimensionMdx calls
                ' work directly on the live result.
                InnerTableResult = QueryTableResult
            End If

            ' Each guard exits with nothing executed. The GetType comparisons are exact, so a
            ' subclass of ToolStripMenuItem or of Level fails the check. Note that the inner
            ' result above has already been built by the time these guards run.
            If sender Is Nothing Then Exit Sub
            If Not sender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub

            Dim aTmi As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

            If aTmi Is Nothing Then Exit Sub
            If aTmi.Tag Is Nothing Then Exit Sub
            If Not aTmi.Tag.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Level) Then Exit Sub
            If aTmi.OwnerItem Is Nothing Then Exit Sub
            If aTmi.OwnerItem.Tag Is Nothing Then Exit Sub

            ' This is the level the user chose. Its UniqueName feeds the descendant set and the
            ' history entry, and its Caption feeds the history names.
            Dim aTagLevel As Connectors.MSOlap80.AdomdInterop.Server.Level = CType(aTmi.Tag, Connectors.MSOlap80.AdomdInterop.Server.Level)

            Dim bRemoveLevel As Boolean = False
            Dim bHierarchise As Boolean = False

            Dim sDescrPrefix As String = "(-) " '//"Remove Level "
            ' Mode comes from the item text. For example, "(+) Year" sets bRemoveLevel True and
            ' bHierarchise False, while "(H) Month" sets bRemoveLevel False and bHierarchise True.
            ' Any other text leaves both False. Both flags go to GetDescendantSetString and to the
            ' designer call.
            If aTmi.Text.StartsWith("(+)") Then
                bRemoveLevel = True
                sDescrPrefix = "(+) " '//"Add Level "
            ElseIf aTmi.Text.StartsWith("(H)") Then
                bRemoveLevel = False
                sDescrPrefix = "(H) " '//"Hierarchise "
                bHierarchise = True
            End If

            Dim sTableAxis As String = ""
            Dim sDimIndex As String = ""

            ' Select Case on True picks the first Case whose Boolean expression is True, so the
            ' order matters. The owner item's tag is tried first, then the tag of the owner item's
            ' own owner.
            Dim TestingDirectCaption As Boolean = True

            Select Case TestingDirectCaption

                '// test new
                Case aTmi.OwnerItem.Tag.GetType = GetType(QueryTableParserMember)
                    Dim aOwnerTableParserMember As QueryTableParserMember = CType(aTmi.OwnerItem.Tag, QueryTableParserMember)
                    ' sDimIndex gets the member's unique name. sTableAxis becomes "Row" or "Col";
                    ' any other axis value leaves it empty.
                    sDimIndex = aOwnerTableParserMember.UniqueName
                    Select Case aOwnerTableParserMember.TableAxisIndex
                        Case TableAxisIndexEnum.Row
                            sTableAxis = "Row"
                        Case TableAxisIndexEnum.Column
                            sTableAxis = "Col"
                    End Select
                Case aTmi.OwnerItem.Tag.GetType = GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    Dim aOwnerMember As Microsoft.AnalysisServices.AdomdClient.Member = CType(aTmi.OwnerItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                    sDimIndex = aOwnerMember.UniqueName
                    ' For an ADOMD member the axis is not stored on the object, so it is obtained
                    ' by asking GetTableAxisIndex.
                    Select Case GetTableAxisIndex(aOwnerMember)
                        Case TableAxisIndexEnum.Row
                            sTableAxis = "Row"
                        Case TableAxisIndexEnum.Column
                            sTableAxis = "Col"
                    End Select

                ' This empty case matches when there is no second-level owner, leaving sDimIndex
                ' and sTableAxis empty. It also keeps the two cases below from reading the Tag of
                ' a null OwnerItem.OwnerItem.
                Case aTmi.OwnerItem Is Nothing OrElse aTmi.OwnerItem.OwnerItem Is Nothing
                Case aTmi.OwnerItem.OwnerItem.Tag.GetType = GetType(QueryTableParserMember)
                    ' Here the menu is nested one level deeper, so the member sits on the owner
                    ' item's own owner.
                    Dim aOwnerTableParserMember As QueryTableParserMember = CType(aTmi.OwnerItem.OwnerItem.Tag, QueryTableParserMember)
                    sDimIndex = aOwnerTableParserMember.UniqueName
                    Select Case aOwnerTableParserMember.TableAxisIndex
                        Case TableAxisIndexEnum.Row
                            sTableAxis = "Row"
                        Case TableAxisIndexEnum.Column
                            sTableAxis = "Col"
                    End Select
                Case aTmi.OwnerItem.OwnerItem.Tag.GetType = GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    Dim aOwnerMember As Microsoft.AnalysisServices.AdomdClient.Member = CType(aTmi.OwnerItem.OwnerItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                    sDimIndex = aOwnerMember.UniqueName
                    Select Case GetTableAxisIndex(aOwnerMember)
                        Case TableAxisIndexEnum.Row
                            sTableAxis = "Row"
                        Case TableAxisIndexEnum.Column
                            sTableAxis = "Col"
                    End Select
            End Select

            ' If CheckForDesigner leaves IsItDesigner True, the flag is cleared before forwarding,
            ' so it stays False even if the call throws. The click goes to DesignerCommandClick
            ' with "DDSet", the mode flags, member name, level and axis. The mode string is "10",
            ' with "H" appended when hierarchising. No MDX is built or run on this path.
            CheckForDesigner()
            If IsItDesigner Then
                Try
                    IsItDesigner = False
                    DesignerCommandClick(sender, Nothing, "DDSet", bRemoveLevel, sDimIndex, aTagLevel, "10" & If(bHierarchise, "H", ""), sTableAxis, Nothing, Nothing)
                Catch ex As Exception
                    ' Errors are passed to Orion.Utility.E, and the method exits either way.
                    Orion.Utility.E(ex)
                End Try
                Exit Sub

            End If

            ' Repeats the same owner lookup order as the first Select. This time it builds the
            ' history entry and the MDX rather than just the names.
            Select Case True

                '// test old
                Case aTmi.OwnerItem.Tag.GetType = GetType(QueryTableParserMember)
                    Dim aOwnerTableParserMember As QueryTableParserMember = CType(aTmi.OwnerItem.Tag, QueryTableParserMember)

                    ' Any earlier internal history is dropped and replaced with a new DrillDownSet
                    ' entry under mvarQueryHistories.Parent.
                    If Not mvarQueryInternalBase Is Nothing Then
                        mvarQueryInternalBase = Nothing
                    End If

                    ' Example: owner caption "Europe" with level caption "Country" gives ShortName
                    ' "Europe, Country". FriendlyName then becomes "DD " plus the Z0007_SET
                    ' resource plus "(Europe, Country)".
                    mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DrillDownSet)

                    '// 17-12-2012
                    '///Internal
                    mvarQueryInternalBase.ShortName = aOwnerTableParserMember.Caption & ", " & aTagLevel.Caption
                    '///Internal
                    mvarQueryInternalBase.ItemUniqueName = aTagLevel.UniqueName

                    '// 06-02-2013
                    mvarQueryInternalBase.FriendlyName = "DD " & My.Resources.CubePlayerLocalization.Z0007_SET + "(" & mvarQueryInternalBase.ShortName & ")"

                    Select Case aOwnerTableParserMember.TableAxisIndex
                        Case TableAxisIndexEnum.Row
                            ' ExtractRowDimensions fills the list with the row dimensions already
                            ' on the result. Its count tells GetDescendantSetString how many
                            ' dimensions are nested, and the list itself goes to
                            ' GetInsertDimensionMdx.
                            Dim aExistentDimsBehindTopRows As New CPStrings

                            InnerTableResult.ExtractRowDimensions(aExistentDimsBehindTopRows, True)

                            ' The row branch reads QueryAxisObjects(1) and the column branch reads
                            ' QueryAxisObjects(0). The result is the descendant set text for this
                            ' member down to the chosen level.
                            sValueLevel = InnerTableResult.QueryAxisObjects(1).GetDescendantSetString(aOwnerTableParserMember.HierarchyUniqueName, aTagLevel.UniqueName, aOwnerTableParserMember.UniqueName, aExistentDimsBehindTopRows.Count, bRemoveLevel, bHierarchise)

                            '// 09-01-2013
                            innerTableOperationsBaseMDX = InnerTableResult.GetInsertDimensionMdx(aOwnerTableParserMember.Level.Heirarchy, aExistentDimsBehindTopRows, sValueLevel, "", TableAxisIndexEnum.Row, True, True)

                        Case TableAxisIndexEnum.Column

                            Dim aExistentDimsBehindTopColumns As New CPStrings

                            ' Same steps as the row branch, but using the column dimensions and
                            ' column axis objects.
                            InnerTableResult.ExtractColumnDimensions(aExistentDimsBehindTopColumns, True)

                            sValueLevel = InnerTableResult.QueryAxisObjects(0).GetDescendantSetString(aOwnerTableParserMember.HierarchyUniqueName, aTagLevel.UniqueName, aOwnerTableParserMember.UniqueName, aExistentDimsBehindTopColumns.Count, bRemoveLevel, bHierarchise)

                            '// 09-01-2013
                            innerTableOperationsBaseMDX = InnerTableResult.GetInsertDimensionMdx(aOwnerTableParserMember.Level.Heirarchy, aExistentDimsBehindTopColumns, sValueLevel, "", TableAxisIndexEnum.Column, True, True)
                        Case Else
                    End Select

                Case aTmi.OwnerItem.Tag.GetType = GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    Dim aOwnerMember As Microsoft.AnalysisServices.AdomdClient.Member = CType(aTmi.OwnerItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                    If Not mvarQueryInternalBase Is Nothing Then
                        mvarQueryInternalBase = Nothing
                    End If
                    mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DrillDownSet)

                    '// 17-12-2012
                    '///Internal
                    mvarQueryInternalBase.ShortName = aOwnerMember.Caption & ", " & aTagLevel.Caption
                    '///Internal
                    mvarQueryInternalBase.ItemUniqueName = aTagLevel.UniqueName

                    '// 06-02-2013
                    mvarQueryInternalBase.FriendlyName = "DD " & My.Resources.CubePlayerLocalization.Z0007_SET + "(" & mvarQueryInternalBase.ShortName & ")"

                    ' The ADOMD member branch gets its hierarchy from mvarCurrentCube rather than
                    ' from a parser member.
                    Select Case GetTableAxisIndex(aOwnerMember)
                        Case TableAxisIndexEnum.Row
                            ' With no row hierarchies, Exit Select leaves
                            ' innerTableOperationsBaseMDX empty, so LetsExecute receives an empty
                            ' string.
                            If InnerTableResult.CPRowQueryHierarchies Is Nothing Then Exit Select
                            If InnerTableResult.CPRowQueryHierarchies.Count <= 0 Then Exit Select

                            ' Hierarchy unique names are collected in collection order. The
                            ' hierarchy passed to GetInsertDimensionMdx is looked up in the same
                            ' collection by the member's parent hierarchy unique name.
                            Dim aRowQueryHierarchies As New CPStrings
                            For Each aHeirarchy As Heirarchy In InnerTableResult.CPRowQueryHierarchies
                                aRowQueryHierarchies.Add(aHeirarchy.UniqueName)
                            Next

                            sValueLevel = InnerTableResult.QueryAxisObjects(TableAxisIndexEnum.Row).GetDescendantSetString(mvarCurrentCube.GetParentHeirarchyUniqueName(aOwnerMember), aTagLevel.UniqueName, aOwnerMember.UniqueName, aRowQueryHierarchies.Count, bRemoveLevel, bHierarchise)

                            '// 09-01-2013
                            innerTableOperationsBaseMDX = InnerTableResult.GetInsertDimensionMdx(InnerTableResult.CPRowQueryHierarchies(mvarCurrentCube.GetParentHeirarchyUniqueName(aOwnerMember)), aRowQueryHierarchies, sValueLevel, "", TableAxisIndexEnum.Row, True, True)

                        Case TableAxisIndexEnum.Column
                            ' Same guards as the row branch: a missing or empty column hierarchy
                            ' collection leaves the MDX empty.
                            If InnerTableResult.CPColumnQueryHierarchies Is Nothing Then Exit Select
                            If InnerTableResult.CPColumnQueryHierarchies.Count <= 0 Then Exit Select

                            Dim aColQueryHierarchies As New CPStrings
                            For Each aHeirarchy As Heirarchy In InnerTableResult.CPColumnQueryHierarchies
                                aColQueryHierarchies.Add(aHeirarchy.UniqueName)
                            Next

                            sValueLevel = InnerTableResult.QueryAxisObjects(TableAxisIndexEnum.Column).GetDescendantSetString(mvarCurrentCube.GetParentHeirarchyUniqueName(aOwnerMember), aTagLevel.UniqueName, aOwnerMember.UniqueName, aColQueryHierarchies.Count, bRemoveLevel, bHierarchise)

                            '// 09-01-2013
                            innerTableOperationsBaseMDX = InnerTableResult.GetInsertDimensionMdx(InnerTableResult.CPColumnQueryHierarchies(mvarCurrentCube.GetParentHeirarchyUniqueName(aOwnerMember)), aColQueryHierarchies, sValueLevel, "", TableAxisIndexEnum.Column, True, True)

                        Case Else

                    End Select

                ' This empty case stops evaluation when there is no second-level owner, so the
                ' next two cases never read a null Tag.
                Case aTmi.OwnerItem.OwnerItem Is Nothing '//i think this isnot possible
                Case aTmi.OwnerItem.OwnerItem.Tag.GetType = GetType(QueryTableParserMember)
                    ' Same history and MDX steps as the first parser-member case, but taken from
                    ' the owner's own owner.
                    Dim aOwnerTableParserMember As QueryTableParserMember = CType(aTmi.OwnerItem.OwnerItem.Tag, QueryTableParserMember)

                    If Not mvarQueryInternalBase Is Nothing Then
                        mvarQueryInternalBase = Nothing
                    End If

                    mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DrillDownSet)

                    '// 17-12-2012
                    '///Internal
                    mvarQueryInternalBase.ShortName = aOwnerTableParserMember.Caption & ", " & aTagLevel.Caption
                    '///Internal
                    mvarQueryInternalBase.ItemUniqueName = aTagLevel.UniqueName

                    '// 06-02-2013
                    mvarQueryInternalBase.FriendlyName = "DD " & My.Resources.CubePlayerLocalization.Z0007_SET + "(" & mvarQueryInternalBase.ShortName & ")"

                    Select Case aOwnerTableParserMember.TableAxisIndex
                        Case TableAxisIndexEnum.Row
                            Dim aExistentDimsBehindTopRows As New CPStrings

                            InnerTableResult.ExtractRowDimensions(aExistentDimsBehindTopRows, True)

                            sValueLevel = InnerTableResult.QueryAxisObjects(1).GetDescendantSetString(aOwnerTableParserMember.HierarchyUniqueName, aTagLevel.UniqueName, aOwnerTableParserMember.UniqueName, aExistentDimsBehindTopRows.Count, bRemoveLevel, bHierarchise)

                            '// 09-01-2013
                            innerTableOperationsBaseMDX = InnerTableResult.GetInsertDimensionMdx(aOwnerTableParserMember.Level.Heirarchy, aExistentDimsBehindTopRows, sValueLevel, "", TableAxisIndexEnum.Row, True, True)

                        Case TableAxisIndexEnum.Column
                            Dim aExistentDimsBehindTopColumns As New CPStrings

                            InnerTableResult.ExtractColumnDimensions(aExistentDimsBehindTopColumns, True)

                            sValueLevel = InnerTableResult.QueryAxisObjects(0).GetDescendantSetString(aOwnerTableParserMember.HierarchyUniqueName, aTagLevel.UniqueName, aOwnerTableParserMember.UniqueName, aExistentDimsBehindTopColumns.Count, bRemoveLevel, bHierarchise)

                            '// 09-01-2013
                            innerTableOperationsBaseMDX = InnerTableResult.GetInsertDimensionMdx(aOwnerTableParserMember.Level.Heirarchy, aExistentDimsBehindTopColumns, sValueLevel, "", TableAxisIndexEnum.Column, True, True)

                        Case Else

                    End Select

                Case aTmi.OwnerItem.OwnerItem.Tag.GetType = GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    ' Same steps as the direct ADOMD member case, but for a member found one menu
                    ' level up.
                    Dim aOwnerMember As Microsoft.AnalysisServices.AdomdClient.Member = CType(aTmi.OwnerItem.OwnerItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)

                    If Not mvarQueryInternalBase Is Nothing Then
                        mvarQueryInternalBase = Nothing
                    End If

                    mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DrillDownSet)

                    '// 17-12-2012
                    '///Internal
                    mvarQueryInternalBase.ShortName = aOwnerMember.Caption & ", " & aTagLevel.Caption
                    '///Internal
                    mvarQueryInternalBase.ItemUniqueName = aTagLevel.UniqueName

                    '// 06-02-2013
                    mvarQueryInternalBase.FriendlyName = "DD " & My.Resources.CubePlayerLocalization.Z0007_SET + "(" & mvarQueryInternalBase.ShortName & ")"

                    Select Case GetTableAxisIndex(aOwnerMember)
                        Case TableAxisIndexEnum.Row
                            If InnerTableResult.CPRowQueryHierarchies Is Nothing Then Exit Select
                            If InnerTableResult.CPRowQueryHierarchies.Count <= 0 Then Exit Select

                            Dim aRowQueryHierarchies As New CPStrings
                            For Each aHeirarchy As Heirarchy In InnerTableResult.CPRowQueryHierarchies
                                aRowQueryHierarchies.Add(aHeirarchy.UniqueName)
                            Next

                            sValueLevel = InnerTableResult.QueryAxisObjects(TableAxisIndexEnum.Row).GetDescendantSetString(mvarCurrentCube.GetParentHeirarchyUniqueName(aOwnerMember), aTagLevel.UniqueName, aOwnerMember.UniqueName, aRowQueryHierarchies.Count, bRemoveLevel, bHierarchise)

                            '// 09-01-2013
                            innerTableOperationsBaseMDX = InnerTableResult.GetInsertDimensionMdx(InnerTableResult.CPRowQueryHierarchies(mvarCurrentCube.GetParentHeirarchyUniqueName(aOwnerMember)), aRowQueryHierarchies, sValueLevel, "", TableAxisIndexEnum.Row, True, True)

                        Case TableAxisIndexEnum.Column
                            If InnerTableResult.CPColumnQueryHierarchies Is Nothing Then Exit Select
                            If InnerTableResult.CPColumnQueryHierarchies.Count <= 0 Then Exit Select

                            Dim aColQueryHierarchies As New CPStrings
                            For Each aHeirarchy As Heirarchy In InnerTableResult.CPColumnQueryHierarchies
                                aColQueryHierarchies.Add(aHeirarchy.UniqueName)
                            Next

                            sValueLevel = InnerTableResult.QueryAxisObjects(TableAxisIndexEnum.Column).GetDescendantSetString(mvarCurrentCube.GetParentHeirarchyUniqueName(aOwnerMember), aTagLevel.UniqueName, aOwnerMember.UniqueName, aColQueryHierarchies.Count, bRemoveLevel, bHierarchise)

                            '// 09-01-2013
                            innerTableOperationsBaseMDX = InnerTableResult.GetInsertDimensionMdx(InnerTableResult.CPColumnQueryHierarchies(mvarCurrentCube.GetParentHeirarchyUniqueName(aOwnerMember)), aColQueryHierarchies, sValueLevel, "", TableAxisIndexEnum.Column, True, True)

                        Case Else

                    End Select

            End Select

            ' Cell properties are added only to a non-empty query and only when the result has a
            ' clause. For example, "SELECT ... FROM [C]" becomes that text followed by two CR LF
            ' pairs, "CELL PROPERTIES", one CR LF and the clause.
            If Not String.IsNullOrEmpty(innerTableOperationsBaseMDX) Then
                '// 23-01-2013
                If InnerTableResult.CellPropertiesClause <> "" Then
                    innerTableOperationsBaseMDX &= Chr(13) & Chr(10) & Chr(13) & Chr(10) & "CELL PROPERTIES" & Chr(13) & Chr(10) & InnerTableResult.CellPropertiesClause
                End If
            End If

            '//'//04-02-2013
            If TestingMod_SumAndAverage Then
                ' The new MDX is saved both under the style key and in TableOperationsBaseMDX
                ' before the extra calculation runs. The next drill then reads this saved version
                ' at the top of this method as its base, without the added rows and columns.
                If InnerTableResult.TableOperationsList.Count > 0 Then
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", innerTableOperationsBaseMDX)
                    Me.TableOperationsBaseMDX = innerTableOperationsBaseMDX

                    '// 31-05-2013
                    innerTableOperationsBaseMDX = AdditionalRowsAndColumnsCalculation(sender, e, InnerTableResult, innerTableOperationsBaseMDX)

                End If
            End If

            ' Runs whichever text resulted: the calculated query, the plain drill MDX, or an empty
            ' string when no branch built one.
            LetsExecute(innerTableOperationsBaseMDX)

        End Sub


    End Class


End Namespace
