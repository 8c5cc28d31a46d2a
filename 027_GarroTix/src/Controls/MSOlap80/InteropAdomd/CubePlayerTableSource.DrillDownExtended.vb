' Runs the extended drill-down commands from the cube player table's context menu and builds the
' per-measure cell styles of the result grid. Each drill handler first checks the clicked
' ToolStripMenuItem and its Tag. It then starts a new QueryHistory entry in mvarQueryInternalBase
' and chooses a QueryTableResult: a temporary one rebuilt from the saved "TableOperationsBaseMDX"
' when table operations are active, otherwise the current one. It builds MDX for the tagged member
' and passes it to LetsExecute. When TestingMod_SumAndAverage is set and operations exist, the
' generated MDX is saved as the new table-operations base and extended by
' AdditionalRowsAndColumnsCalculation before execution. PrepareMeasureStyles gives each measure a
' "<caption>_MeasureStyle" grid style seeded from "DataStyle", then overlays any style strings
' supplied through the style interface.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Preview
Imports GarroTix.Common.Definitions
Imports CP2 = GarroTix.Documents
Imports CP3 = GarroTix.Connectors
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Cube
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Session
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "Member Variables"

#End Region

    ''' <summary>
    ''' In designer mode no query runs. The designer flag is cleared and the click is forwarded to
    ''' DesignerCommandClick as a "DDMember" command, and the method then returns. Exceptions from
    ''' that call are handed to the utility E rather than rethrown.
    ''' </summary>
    Protected Overrides Sub DrillDownMemberExtendedMenuClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sMDX As String = Nothing
        CheckForDesigner()
        If Me.IsItDesigner Then
            Try
                ' The flag is reset before forwarding, so the next click takes the normal query
                ' path unless CheckForDesigner sets it again.
                Me.IsItDesigner = False
                Me.DesignerCommandClick(sender, Nothing, "DDMember", True, "", Nothing, "", "", Nothing, Nothing)
            Catch ex As Exception
                GarroTix.Orion.Utility.E(ex)
            End Try
            Return
        End If
        sMDX = String.Empty
        If sender Is Nothing Then
            Return
        End If
        ' The type test is exact, so a class derived from ToolStripMenuItem is rejected as well.
        If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Return
        Dim MenuItem_ As System.Windows.Forms.ToolStripMenuItem
        MenuItem_ = sender
        If MenuItem_ Is Nothing Then
            Return
        Else
            ' The Tag carries the member to drill on; without it there is nothing to build MDX
            ' from.
            If MenuItem_.Tag Is Nothing Then
                Return
            End If
        End If
        If Not Me.mvarQueryInternalBase Is Nothing Then
            Me.mvarQueryInternalBase = Nothing
        End If
        ' A fresh history entry, typed LevelExtendedNextHistory, replaces the previous one on
        ' every valid click. Its ShortName, ItemUniqueName and FriendlyName are filled in below
        ' from the clicked member.
        Me.mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.LevelExtendedNextHistory)
        Dim oQueryTableResultToUse As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
        ' With table operations active and a saved base MDX, the drill starts from that base query
        ' instead of the displayed one. A temporary result is built with the same cube, row and
        ' column hierarchies, display mode and operations list. If the list has entries but no
        ' base MDX was saved, the current result is used unchanged.
        If (Me.QueryTableResult.TableOperationsList.Count > 0) AndAlso (Not String.IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) Then
            Dim tableOperationsBaseMDX As String
            tableOperationsBaseMDX = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
            oQueryTableResultToUse = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult(Me.QueryTableResult.SelectedCube, tableOperationsBaseMDX, Me.QueryTableResult.CPRowQueryHierarchies, Me.QueryTableResult.CPColumnQueryHierarchies, False)
            oQueryTableResultToUse.DisplayMode = Me.QueryTableResult.DisplayMode
            oQueryTableResultToUse.TableOperationsList = Me.QueryTableResult.TableOperationsList

            Try
                ' Measures whose caption contains SUMA_STRING or AVG_STRING are left out, so only
                ' base measures are copied. An exception in this loop is swallowed and leaves the
                ' measure list only partly filled.
                For Each qMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In Me.QueryTableResult.QueryMeasures
                    If Not (qMeasures.MeasureCaption.Contains(SUMA_STRING) OrElse qMeasures.MeasureCaption.Contains(AVG_STRING)) Then
                        oQueryTableResultToUse.QueryMeasures.Add(qMeasures)
                    End If
                Next
            Catch ex As Exception
            End Try
        Else
            oQueryTableResultToUse = Me.QueryTableResult
        End If
        ' Select Case True runs the first branch whose type test holds. When neither matches, sMDX
        ' keeps String.Empty through the steps below.
        Select Case True
            ' For a parser member, the TableMember is built from the parser member alone, and its
            ' Caption names the history entry.
            Case MenuItem_.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                Dim tmpMember_ As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember
                tmpMember_ = MenuItem_.Tag
                sMDX = oQueryTableResultToUse.QueryDrillDown.GetDrillDownMemberExtendedMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(tmpMember_))
                Me.mvarQueryInternalBase.ShortName = tmpMember_.Caption
                Me.mvarQueryInternalBase.ItemUniqueName = tmpMember_.UniqueName
                Me.mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z00002_MENU_DD_MEMBER_PLUS & "(" & tmpMember_.Caption & ")"
            ' Members on the columns-and-measures axis are ignored. Otherwise the TableMember gets
            ' the member's parent level from the current cube and the member's axis index.
            Case MenuItem_.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                Dim tmpMember_ As Microsoft.AnalysisServices.AdomdClient.Member
                tmpMember_ = MenuItem_.Tag
                If Me.GetTableAxisIndex(tmpMember_) = TableAxisIndexEnum.ColumnsAndMeasures Then Return
                sMDX = oQueryTableResultToUse.QueryDrillDown.GetDrillDownMemberExtendedMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(tmpMember_, Me.mvarCurrentCube.GetParentLevel(tmpMember_), Me.GetTableAxisIndex(tmpMember_)))
                Me.mvarQueryInternalBase.ShortName = tmpMember_.Caption
                Me.mvarQueryInternalBase.ItemUniqueName = tmpMember_.UniqueName
                Me.mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z00002_MENU_DD_MEMBER_PLUS & "(" & tmpMember_.Caption & ")"
        End Select
        ' The newly built drill MDX is stored as the base, both in the style value and in the
        ' TableOperationsBaseMDX property, before the sum and average rows and columns are added.
        ' A later drill can then rebuild from it through the check at the top.
        If Me.TestingMod_SumAndAverage Then
            If oQueryTableResultToUse.TableOperationsList.Count > 0 Then
                Me.IQueryTableStyle.SetValue("TableOperationsBaseMDX", sMDX)
                Me.TableOperationsBaseMDX = sMDX
                sMDX = Me.AdditionalRowsAndColumnsCalculation(Nothing, Nothing, oQueryTableResultToUse, sMDX)
            End If
        End If
        Me.LetsExecute(sMDX)
    End Sub
    ''' <summary>
    ''' When TestingMod_SumAndAverage is on, the whole request goes to the _NewMDXengine variant,
    ''' which also appends the table-operation calculations. The rest of this method is the path
    ''' without them.
    ''' </summary>
    Protected Overrides Sub DrillDownLevelExtendedMenuClicked(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.TestingMod_SumAndAverage Then
            Me.DrillDownLevelExtendedMenuClicked_NewMDXengine(sender, e)
            Return
        End If
        Dim sMDX As String
        sMDX = String.Empty
        If sender Is Nothing Then
            Return
        End If
        If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Return
        Dim MenuItem As System.Windows.Forms.ToolStripMenuItem
        MenuItem = sender
        If MenuItem Is Nothing Then
            Return
        Else
            If MenuItem.Tag Is Nothing Then
                Return
            End If
        End If
        If Not Me.mvarQueryInternalBase Is Nothing Then
            Me.mvarQueryInternalBase = Nothing
        End If
        ' Level drills record their history as LevelExtendedPrecedingHistory, while member drills
        ' use LevelExtendedNextHistory.
        Me.mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.LevelExtendedPrecedingHistory)
        Dim oQueryTableResultToUse As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
        If (Me.QueryTableResult.TableOperationsList.Count > 0) AndAlso (Not String.IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) Then
            Dim tableOperationsBaseMDX As String
            tableOperationsBaseMDX = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
            oQueryTableResultToUse = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult(Me.QueryTableResult.SelectedCube, tableOperationsBaseMDX, Me.QueryTableResult.CPRowQueryHierarchies, Me.QueryTableResult.CPColumnQueryHierarchies, False)
            oQueryTableResultToUse.TableOperationsList = Me.QueryTableResult.TableOperationsList
            oQueryTableResultToUse.DisplayMode = Me.QueryTableResult.DisplayMode
            Try
                Dim sOldMeasureSuffixes As String = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsQueryMeasures")

                For Each qMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In Me.QueryTableResult.QueryMeasures
                    If Not (qMeasures.MeasureCaption.Contains(SUMA_STRING) OrElse qMeasures.MeasureCaption.Contains(AVG_STRING)) Then
                        oQueryTableResultToUse.QueryMeasures.Add(qMeasures)
                    End If
                Next

            Catch ex As Exception
            End Try
        Else
            oQueryTableResultToUse = Me.QueryTableResult
        End If
        Select Case True
            Case MenuItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                Dim tmpMember_ As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember
                tmpMember_ = MenuItem.Tag
                ' PrepareDrillDownLevelExtendedMDX is tried first. When it returns "", the MDX
                ' comes from the drill generator of mvarQueryTableResult, not of the temporary
                ' result chosen above.
                sMDX = PrepareDrillDownLevelExtendedMDX(tmpMember_, oQueryTableResultToUse)
                If sMDX = "" Then
                    sMDX = Me.mvarQueryTableResult.QueryDrillDown.GetDrillDownLevelExtendedMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(tmpMember_))
                End If
                Me.mvarQueryInternalBase.ShortName = tmpMember_.LevelCaption
                Me.mvarQueryInternalBase.ItemUniqueName = tmpMember_.LevelUniqueName
                Me.mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z00002_MENU_DD_LEVEL_PLUS & "(" & tmpMember_.LevelCaption & ")"
            Case MenuItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                Dim tmpMember_ As Microsoft.AnalysisServices.AdomdClient.Member
                tmpMember_ = MenuItem.Tag
                If Me.GetTableAxisIndex(tmpMember_) = TableAxisIndexEnum.ColumnsAndMeasures Then Return

                ' For ADOMD members the preparer receives Nothing instead of the chosen result,
                ' unlike the parser-member branch.
                sMDX = PrepareDrillDownLevelExtendedMDX(tmpMember_, Nothing)
                If sMDX = "" Then
                    sMDX = Me.mvarQueryTableResult.QueryDrillDown.GetDrillDownLevelExtendedMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(tmpMember_, Me.mvarCurrentCube.GetParentLevel(tmpMember_), Me.GetTableAxisIndex(tmpMember_)))
                End If

                ' ShortName and FriendlyName use the caption of the member's parent level as
                ' reported by the current cube, while ItemUniqueName takes the member's LevelName.
                Me.mvarQueryInternalBase.ShortName = Me.mvarCurrentCube.GetParentLevelCaption(tmpMember_)
                Me.mvarQueryInternalBase.ItemUniqueName = tmpMember_.LevelName
                Me.mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z00002_MENU_DD_LEVEL_PLUS & "(" & Me.mvarQueryInternalBase.ShortName & ")"
            ' A Tag of any other type ends the method without executing a query.
            Case Else
                Return
        End Select
        Me.LetsExecute(sMDX)
    End Sub

    ''' <summary>
    ''' Follows the same steps as the level handler, with three differences. Both fallbacks use the
    ''' chosen result, ADOMD members go through PrepareDrillDownLevelExtendedMDX_NewMDXengine, and
    ''' the table-operation calculations are added at the end. A Nothing sender makes the method do
    ''' nothing.
    ''' </summary>
    Private Sub DrillDownLevelExtendedMenuClicked_NewMDXengine(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sMDX As String
        sMDX = String.Empty
        If sender Is Nothing Then

        Else
            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Return
            Dim MenuItem As System.Windows.Forms.ToolStripMenuItem
            MenuItem = sender
            If MenuItem Is Nothing Then
                Return
            Else
                If MenuItem.Tag Is Nothing Then
                    Return
                End If
            End If
            If Not Me.mvarQueryInternalBase Is Nothing Then
                Me.mvarQueryInternalBase = Nothing
            End If
            Me.mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.LevelExtendedPrecedingHistory)
            Dim oQueryTableResultToUse As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
            ' This check matches the one in the member handler: a saved base MDX and a non-empty
            ' operations list are both needed before the temporary result is rebuilt.
            If (Me.QueryTableResult.TableOperationsList.Count > 0) AndAlso (Not String.IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) Then
                Dim tableOperationsBaseMDX As String
                tableOperationsBaseMDX = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                oQueryTableResultToUse = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult(Me.QueryTableResult.SelectedCube, tableOperationsBaseMDX, Me.QueryTableResult.CPRowQueryHierarchies, Me.QueryTableResult.CPColumnQueryHierarchies, False)
                oQueryTableResultToUse.TableOperationsList = Me.QueryTableResult.TableOperationsList
                oQueryTableResultToUse.DisplayMode = Me.QueryTableResult.DisplayMode
                Try
                    Dim sOldMeasureSuffixes As String = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsQueryMeasures")

                    For Each qMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In Me.QueryTableResult.QueryMeasures
                        If Not (qMeasures.MeasureCaption.Contains(SUMA_STRING) OrElse qMeasures.MeasureCaption.Contains(AVG_STRING)) Then
                            oQueryTableResultToUse.QueryMeasures.Add(qMeasures)
                        End If
                    Next

                Catch ex As Exception
                End Try
            Else
                oQueryTableResultToUse = Me.QueryTableResult
            End If
            Select Case True
                Case MenuItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                    Dim tmpMember_ As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember
                    tmpMember_ = MenuItem.Tag
                    sMDX = PrepareDrillDownLevelExtendedMDX(tmpMember_, oQueryTableResultToUse)
                    If sMDX = "" Then
                        sMDX = oQueryTableResultToUse.QueryDrillDown.GetDrillDownLevelExtendedMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(tmpMember_))
                    End If
                    Me.mvarQueryInternalBase.ShortName = tmpMember_.LevelCaption
                    Me.mvarQueryInternalBase.ItemUniqueName = tmpMember_.LevelUniqueName
                    Me.mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z00002_MENU_DD_LEVEL_PLUS & "(" & tmpMember_.LevelCaption & ")"
                Case MenuItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    Dim tmpMember_ As Microsoft.AnalysisServices.AdomdClient.Member
                    tmpMember_ = MenuItem.Tag
                    ' Columns-and-measures members are skipped before any history name is set,
                    ' although the history entry was already replaced above.
                    If Me.GetTableAxisIndex(tmpMember_) = TableAxisIndexEnum.ColumnsAndMeasures Then Return

                    sMDX = PrepareDrillDownLevelExtendedMDX_NewMDXengine(tmpMember_, oQueryTableResultToUse)
                    If sMDX = "" Then
                        sMDX = oQueryTableResultToUse.QueryDrillDown.GetDrillDownLevelExtendedMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(tmpMember_, Me.mvarCurrentCube.GetParentLevel(tmpMember_), Me.GetTableAxisIndex(tmpMember_)))
                    End If
                    Me.mvarQueryInternalBase.ShortName = Me.mvarCurrentCube.GetParentLevelCaption(tmpMember_)
                    Me.mvarQueryInternalBase.ItemUniqueName = tmpMember_.LevelName
                    Me.mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z00002_MENU_DD_LEVEL_PLUS & "(" & Me.mvarQueryInternalBase.ShortName & ")"
                Case Else
                    Return
            End Select
            ' The operations count is read from the current QueryTableResult. Here sender and e
            ' are passed on to AdditionalRowsAndColumnsCalculation, while the member handler
            ' passes Nothing for both.
            If Me.TestingMod_SumAndAverage Then
                If QueryTableResult.TableOperationsList.Count > 0 Then
                    Me.IQueryTableStyle.SetValue("TableOperationsBaseMDX", sMDX)
                    Me.TableOperationsBaseMDX = sMDX
                    sMDX = Me.AdditionalRowsAndColumnsCalculation(sender, e, oQueryTableResultToUse, sMDX)
                End If
            End If
            ' LetsExecute is reached only through the Else branch, so a Nothing sender never runs
            ' a query.
            Me.LetsExecute(sMDX)
        End If


    End Sub

    ''' <summary>
    ''' Every property change from the query table result is raised again as ErrorPreparingDataArray
    ''' with the same data, whichever property was reported.
    ''' </summary>
    Private Sub OnQueryTableResultProperty(ByRef MySender As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult, ByVal MyProperty As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult.PropertyEnum, ByRef MyData As Object) Handles mvarmvarQueryTableResult.PropertyChangeEvent
        Me.OnPropertyChanged(PropertyEnum.ErrorPreparingDataArray, MyData)
    End Sub
#Region "**************************** MDX Enumaration ****************************"
    ''' <summary>
    ''' Returns the tail of an axis clause starting at the words "DIMENSION PROPERTIES", matched
    ''' case-insensitively, or "" when they are absent. InStr is 1-based, so Mid starts exactly at
    ''' the keyword. For example, "{[A].Members} ON ROWS dimension properties MEMBER_CAPTION" yields
    ''' "dimension properties MEMBER_CAPTION".
    ''' </summary>
    Private Function GetDimensionPropertiesString(ByVal MyAxisClause As String) As String
        Dim lResult As Integer
        Dim sReturn As String = ""
        lResult = InStr(1, MyAxisClause, "DIMENSION PROPERTIES", CompareMethod.Text)
        If lResult > 0 Then
            sReturn = Mid(MyAxisClause, lResult)
        Else
            sReturn = ""
        End If
        Return sReturn
    End Function

    ''' <summary>
    ''' These four overridable hooks leave MyMembers unchanged here. A derived class has to override
    ''' them to supply members for a grid cell.
    ''' </summary>
    Protected Overridable Sub EnumRowMembersFromGrid(ByRef MyMembers As Strings.CPStrings, ByVal myRow As Integer, ByVal MyCol As Integer)

    End Sub
    Protected Overridable Sub EnumColMembersFromGrid(ByRef MyMembers As Strings.CPStrings, ByVal myRow As Integer, ByVal MyCol As Integer)

    End Sub
    Protected Overridable Sub EnumRowMembersFromGrid1(ByRef MyMembers As Strings.CPStrings, ByVal myRow As Integer, ByVal MyCol As Integer)

    End Sub
    Protected Overridable Sub EnumColMembersFromGrid1(ByRef MyMembers As Strings.CPStrings, ByVal myRow As Integer, ByVal MyCol As Integer)

    End Sub
#End Region

    ''' <summary>
    ''' Gives the grid the localized message from the CubePlayerLocalization resources to show when
    ''' the cellset is empty.
    ''' </summary>
    Public ReadOnly Property MessageEmptyCellset() As String Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle.MessageEmptyCellset
        Get
            Return My.Resources.CubePlayerLocalization.MESSAGE_EMPTY_CELLSET
        End Get
    End Property

#Region "************************** Grid styles ************************"
    ''' <summary>
    ''' Works in two passes. The first creates any missing measure style, copied from DataStyle, and
    ''' clears every measure's Style string. The second parses each non-empty Style string into its
    ''' grid style. Note that existence is checked in GridQueryControl.Styles, but new styles are
    ''' added to GridQueryResults.Styles. Any exception silently stops the remaining work.
    ''' </summary>
    Public Overridable Sub PrepareMeasureStyles() Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle.PrepareMeasureStyles

        ' Missing results, style provider or measures, or an empty measure list, leave the grid
        ' styles untouched.
        If Me.mvarQueryTableResult Is Nothing Then Return
        If Me.mvarIQueryTableStyle Is Nothing Then Return
        If Me.mvarQueryTableResult.QueryMeasures Is Nothing Then Return
        If Me.mvarQueryTableResult.QueryMeasures.Count <= 0 Then Return
        Try
            For Each MeasureItem As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In Me.mvarQueryTableResult.QueryMeasures
                ' Style names are built from the measure caption; for example, a measure captioned
                ' "Sales" uses the style "Sales_MeasureStyle".
                If Me.GridQueryControl.Styles(MeasureItem.MeasureCaption & "_MeasureStyle") Is Nothing Then
                    Dim newStyle_ As C1.Win.C1FlexGrid.CellStyle
                    newStyle_ = Me.GridQueryResults.Styles.Add(MeasureItem.MeasureCaption & "_MeasureStyle")
                    If Me.GridQueryControl.Styles("DataStyle") IsNot Nothing Then newStyle_.ParseString(Me.GridQueryControl.Styles("DataStyle").BuildString())
                Else
                    Dim glup As C1.Win.C1FlexGrid.CellStyle
                    glup = Me.GridQueryResults.Styles(MeasureItem.MeasureCaption & "_MeasureStyle")
                End If
                ' Clearing Style here means that without defined measure styles the second pass
                ' finds only empty strings and keeps the seeded DataStyle copies.
                MeasureItem.Style = ""
            Next

            ' This provider call is the only step between the two passes that can give a measure a
            ' non-empty Style string.
            If Me.mvarIQueryTableStyle.IsMeasureStyleDefined Then
                Me.mvarIQueryTableStyle.PrepareMeasureStyles(Me.mvarQueryTableResult.QueryMeasures)
            End If

            Dim newMeasureStyle_ As C1.Win.C1FlexGrid.CellStyle
            For Each MeasureItem As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In Me.mvarQueryTableResult.QueryMeasures
                newMeasureStyle_ = Nothing
                ' The existence check is repeated, because the first pass may have stopped early.
                If Me.GridQueryControl.Styles(MeasureItem.MeasureCaption & "_MeasureStyle") Is Nothing Then
                    newMeasureStyle_ = Me.GridQueryResults.Styles.Add(MeasureItem.MeasureCaption & "_MeasureStyle")
                Else
                    newMeasureStyle_ = Me.GridQueryResults.Styles(MeasureItem.MeasureCaption & "_MeasureStyle")
                End If
                If Not MeasureItem.Style = "" Then
                    If Not newMeasureStyle_ Is Nothing Then
                        ' If ParseString does not accept the measure's string, the style is reset
                        ' from DataStyle's BuildString so it never keeps a half-applied
                        ' definition.
                        If Not newMeasureStyle_.ParseString(MeasureItem.Style) Then
                            If Not Me.GridQueryControl.Styles("DataStyle") Is Nothing Then newMeasureStyle_.ParseString(Me.GridQueryControl.Styles("DataStyle").BuildString())
                        End If
                    End If
                End If
            Next
            ' This runs only when both passes finish; an exception in either pass skips it.
            MG_Check_If_Defaults_Set_On_1()
        Catch nbEx As Exception
        End Try

    End Sub

#End Region
#Region "Variables Declaration"

#End Region

End Class
End Namespace
