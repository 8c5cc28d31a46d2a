' Adds or removes measure averages on the right side, the bottom, or both sides of the results
' table, for the measure behind a clicked menu item. Each handler first reads the measure from the
' ToolStripMenuItem's Tag, which can be a parser member or an ADOMD member on a measure level. In
' designer mode it then hands the command to DesignerCommandClick. Otherwise it records an
' "Avg..." entry in the table operations list and runs the query again. When operations already
' exist and the style holds a TableOperationsBaseMDX value, the query is rebuilt from that stored
' base, and measures whose captions contain the sum or average markers are not copied into it. The
' order matters: the operation list is changed first, then the list and base MDX are stored, then
' AdditionalRowsAndColumnsCalculation rewrites the MDX, and only that rewritten text is executed.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ConstStrings

Imports Microsoft.AnalysisServices.AdomdClient


Namespace Controls.MSOlap80.InteropAdomd
 Partial Public Class CubePlayerResultsTableSource
    Inherits CubePlayerTableSource

 #Region "Table Operations Operations"
    ''' <summary>
    ''' Turns the "AvgRight" operation on or off for the clicked measure. If hasAvgRight is True the
    ''' operation is removed, otherwise it is added, and the query then runs again. The handler
    ''' silently does nothing when the sender, its Tag or the measure data is missing or unsuitable.
    ''' </summary>
    Protected NotOverridable Overrides Sub OnMeasureAverageRight(ByVal sender As Object, ByVal e As EventArgs)
        Dim KeyUniqueName As String = ""
        Dim KeyCaption As String = ""
        Dim AdditionalInfo As String = ""
        ' -1 means no axis was found. It is checked after the Select so that an unresolved member
        ' never produces an operation.
        Dim TableAxisIndex As QueryContext.TableAxisIndexEnum = -1
        Dim Heirarchy As Heirarchy = Nothing
        If sender Is Nothing Then Exit Sub
        ' This is an exact type test, so a class derived from ToolStripMenuItem is rejected as
        ' well.
        If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
        Dim Itm As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        If Itm Is Nothing Then Exit Sub
        If Itm.Tag Is Nothing Then Exit Sub
        Try
            ' Select Case True runs the first case whose condition is True. A Tag of any other
            ' type matches no case, the locals keep their empty defaults, and the checks after End
            ' Select leave the method.
            Select Case True
                ' A parser member already carries its level, hierarchy and table axis index, so no
                ' cube lookup is needed.
                Case Itm.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                    Dim Mem As QueryTableParserMember = TryCast(Itm.Tag, QueryTableParserMember)
                    If Mem Is Nothing Then Exit Sub
                    If Mem.Level Is Nothing Then Exit Sub
                    If Mem.Level.IsMeasureLevel = False Then Exit Sub
                    KeyUniqueName = Mem.UniqueName
                    KeyCaption = Mem.Caption
                    Heirarchy = Mem.Level.Heirarchy
                    TableAxisIndex = Mem.TableAxisIndex
                ' An ADOMD member only has a level name. The level is looked up on the selected
                ' cube, and the axis is worked out by GetTableAxisIndex, so a member from a level
                ' the cube cannot resolve ends the handler here.
                Case Itm.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    Dim Mem As Microsoft.AnalysisServices.AdomdClient.Member = TryCast(Itm.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                    If Mem Is Nothing Then Exit Sub
                    Dim Lvl As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                    Lvl = Me.QueryTableResult.SelectedCube.LevelFromUniqueName(Mem.LevelName)
                    If Lvl Is Nothing Then Exit Sub
                    If (Lvl.IsMeasureLevel = False) Then Exit Sub
                    KeyUniqueName = Mem.UniqueName
                    KeyCaption = Mem.Caption
                    Heirarchy = Lvl.Heirarchy
                    TableAxisIndex = GetTableAxisIndex(Mem)
            End Select
            ' These checks make sure Heirarchy is not Nothing before its UniqueName is read below,
            ' and that the key fields placed into the operation text are not empty.
            If Heirarchy Is Nothing Then Exit Sub
            If KeyUniqueName = "" Then Exit Sub
            If KeyCaption = "" Then Exit Sub
            If TableAxisIndex = -1 Then Exit Sub

            ' IsItDesigner is read right after this call, so CheckForDesigner must run first.
            CheckForDesigner()

            ' In designer mode no query is built or run. The flag is cleared before forwarding,
            ' and the method returns whether or not DesignerCommandClick throws.
            If IsItDesigner Then
                Try
                    Dim bTop10 As Boolean = False
                    ' bTop10 passes on whether AvgRight is already present, so the designer side
                    ' receives the current toggle state.
                    If hasAvgRight Then
                        bTop10 = True
                    End If
                    IsItDesigner = False
                    ' The designer payload has three fields, not the five used in the table
                    ' operation. For example, for "[Measures].[Sales]" with caption "Sales" in
                    ' hierarchy "[Measures]", the payload is
                    ' "[Measures].[Sales]||||Sales||||[Measures]". The axis is passed as a
                    ' separate argument.
                    DesignerCommandClick(sender, Nothing, "AvgRight", bTop10, _
                        KeyUniqueName & "||||" & _
                        KeyCaption & "||||" & _
                        Heirarchy.UniqueName & "", Nothing, KeyCaption, TableAxisIndex.ToString, Nothing, Nothing)
                Catch ex As Exception
                    GarroTix.Orion.Utility.E(ex)
                End Try
                Exit Sub
            End If
            Dim QueryAxisObjects_NamePropertiesString_Second As String = ""
            Dim QueryAxisObjects_NamePropertiesString_First As String = ""
            Dim QueryAxisObjects_NoDimensionPropertiesString_Second As String = ""
            Dim QueryAxisObjects_NoDimensionPropertiesString_First As String = ""

            If QueryTableResult.QueryAxisObjects.Count > 0 Then
                QueryAxisObjects_NoDimensionPropertiesString_First = QueryTableResult.QueryAxisObjects.Item(0).NoDimensionPropertiesString
                QueryAxisObjects_NamePropertiesString_First += QueryTableResult.QueryAxisObjects.Item(0).DimensionPropertiesString(True)
            End If
            If QueryTableResult.QueryAxisObjects.Count > 1 Then
                QueryAxisObjects_NoDimensionPropertiesString_Second = QueryTableResult.QueryAxisObjects.Item(1).NoDimensionPropertiesString
                QueryAxisObjects_NamePropertiesString_Second += QueryTableResult.QueryAxisObjects.Item(1).DimensionPropertiesString(True)
            End If

            TestingMod_SumAndAverage = True

            Dim sOriginalMDX As String
            Dim ResultTable As QueryTableResult
            ' Choosing the base query: when operations are already recorded and a base MDX is
            ' stored in the style, a fresh result is built from that base. Otherwise the current
            ' result and its OrginalMdx are used, so ResultTable is the same object as
            ' QueryTableResult.
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not System.String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of System.String)("TableOperationsBaseMDX")) Then
                sOriginalMDX = IQueryTableStyle.GetValue(Of System.String)("TableOperationsBaseMDX")
                ResultTable = New QueryTableResult(QueryTableResult.SelectedCube, sOriginalMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                ResultTable.DisplayMode = QueryTableResult.DisplayMode
                ' ResultTable takes the current operation list, so the Remove and Add calls below
                ' work on the operations already recorded.
                ResultTable.TableOperationsList = QueryTableResult.TableOperationsList
                ' A failure while copying measures is swallowed. ResultTable then keeps only the
                ' measures copied before the error.
                Try
                    For Each QueryMeasure As QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                        ' Measures whose caption contains SUMA_STRING or AVG_STRING are left out.
                        ' For example, a caption containing AVG_STRING is skipped, while a plain
                        ' "Sales" measure is copied.
                        If Not QueryMeasure.MeasureCaption.Contains(SUMA_STRING) AndAlso Not QueryMeasure.MeasureCaption.Contains(AVG_STRING) Then
                            ResultTable.QueryMeasures.Add(QueryMeasure)
                        End If
                    Next
                Catch ex As Exception
                End Try
            Else
                ResultTable = QueryTableResult
                sOriginalMDX = QueryTableResult.OrginalMdx
            End If

            If TestingMod_SumAndAverage Then
                ' The operation text has five fields joined by "||||". With the values above it
                ' becomes "AvgRight||||[Measures].[Sales]||||Sales||||[Measures]||||" followed by
                ' TableAxisIndex.ToString, which gives the enum member's name when the value is a
                ' defined member.
                Dim s As String = "AvgRight"
                s += "||||" & KeyUniqueName
                s += "||||" & KeyCaption
                s += "||||" & Heirarchy.UniqueName
                s += "||||" & TableAxisIndex.ToString

                ' This is the toggle. The text built above is only used when adding, and removal
                ' goes by the "AvgRight" key alone.
                If hasAvgRight Then
                    TableOperationsList_Remove("AvgRight", ResultTable)
                Else
                    TableOperationsList_Add("AvgRight", s, ResultTable)
                End If
                ' Pack is called on the current table's list, not on ResultTable's.
                TableOperationsList_Pack(QueryTableResult.TableOperationsList)
                ' The operations and the unexpanded base MDX are stored before
                ' AdditionalRowsAndColumnsCalculation rewrites sOriginalMDX. So the stored MDX
                ' stays the base query, and only the executed query carries the extra rows and
                ' columns.
                Me.SetTableOperationsFromDesigner(ResultTable.TableOperationsList, sOriginalMDX)
                TableOperationsMDX_Set(sOriginalMDX)
                sOriginalMDX = AdditionalRowsAndColumnsCalculation(sender, e, ResultTable, sOriginalMDX)
                ' The query runs with the rewritten MDX. The False argument is passed as-is to
                ' ExecuteInternalQuery.
                Me.ExecuteInternalQuery(sOriginalMDX, False)
                Exit Sub
            End If

        Catch ex As Exception
            ' Any failure after the Tag checks is reported through Utility.E, and no query is
            ' executed.
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as OnMeasureAverageRight, but for average rows keyed "AvgBottom" and toggled by
    ''' hasAvgBottom. Any error outside the designer branch is reported through Utility.E, and the table keeps its
    ''' last executed state.
    ''' </summary>
    Protected NotOverridable Overrides Sub OnMeasureAverageBottom(ByVal sender As Object, ByVal e As EventArgs)
        Dim KeyUniqueName As String = ""
        Dim KeyCaption As String = ""
        Dim AdditionalInfo As String = ""
        Dim TableAxisIndex As QueryContext.TableAxisIndexEnum = -1
        Dim Heirarchy As Heirarchy = Nothing
        If sender Is Nothing Then Exit Sub
        If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
        Dim Itm As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        If Itm Is Nothing Then Exit Sub
        If Itm.Tag Is Nothing Then Exit Sub
        Try
            Select Case True
                Case Itm.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                    Dim Mem As QueryTableParserMember = TryCast(Itm.Tag, QueryTableParserMember)
                    If Mem Is Nothing Then Exit Sub
                    If Mem.Level Is Nothing Then Exit Sub
                    If Mem.Level.IsMeasureLevel = False Then Exit Sub
                    KeyUniqueName = Mem.UniqueName
                    KeyCaption = Mem.Caption
                    Heirarchy = Mem.Level.Heirarchy
                    TableAxisIndex = Mem.TableAxisIndex
                Case Itm.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    Dim Mem As Microsoft.AnalysisServices.AdomdClient.Member = TryCast(Itm.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                    If Mem Is Nothing Then Exit Sub
                    Dim Lvl As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                    Lvl = Me.QueryTableResult.SelectedCube.LevelFromUniqueName(Mem.LevelName)
                    If Lvl Is Nothing Then Exit Sub
                    If (Lvl.IsMeasureLevel = False) Then Exit Sub
                    KeyUniqueName = Mem.UniqueName
                    KeyCaption = Mem.Caption
                    Heirarchy = Lvl.Heirarchy
                    TableAxisIndex = GetTableAxisIndex(Mem)
            End Select
            If Heirarchy Is Nothing Then Exit Sub
            If KeyUniqueName = "" Then Exit Sub
            If KeyCaption = "" Then Exit Sub
            ' The same guards as the right-side handler apply. An unresolved axis or missing
            ' hierarchy stops the handler before any designer or query work.
            If TableAxisIndex = -1 Then Exit Sub

            CheckForDesigner()

            If IsItDesigner Then
                Try
                    Dim bTop10 As Boolean = False
                    ' bTop10 carries the current hasAvgBottom state to the designer, so forwarding
                    ' an existing bottom average passes True.
                    If hasAvgBottom Then
                        bTop10 = True
                    End If
                    IsItDesigner = False
                    DesignerCommandClick(sender, Nothing, "AvgBottom", bTop10, _
                        KeyUniqueName & "||||" & _
                        KeyCaption & "||||" & _
                        Heirarchy.UniqueName & "", Nothing, KeyCaption, TableAxisIndex.ToString, Nothing, Nothing)
                Catch ex As Exception
                    GarroTix.Orion.Utility.E(ex)
                End Try
                Exit Sub
            End If
            Dim QueryAxisObjects_NamePropertiesString_Second As String = ""
            Dim QueryAxisObjects_NamePropertiesString_First As String = ""
            Dim QueryAxisObjects_NoDimensionPropertiesString_Second As String = ""
            Dim QueryAxisObjects_NoDimensionPropertiesString_First As String = ""

            If QueryTableResult.QueryAxisObjects.Count > 0 Then
                QueryAxisObjects_NoDimensionPropertiesString_First = QueryTableResult.QueryAxisObjects.Item(0).NoDimensionPropertiesString
                QueryAxisObjects_NamePropertiesString_First += QueryTableResult.QueryAxisObjects.Item(0).DimensionPropertiesString(True)
            End If
            If QueryTableResult.QueryAxisObjects.Count > 1 Then
                QueryAxisObjects_NoDimensionPropertiesString_Second = QueryTableResult.QueryAxisObjects.Item(1).NoDimensionPropertiesString
                QueryAxisObjects_NamePropertiesString_Second += QueryTableResult.QueryAxisObjects.Item(1).DimensionPropertiesString(True)
            End If

            TestingMod_SumAndAverage = True

            Dim sOriginalMDX As String
            Dim ResultTable As QueryTableResult
            ' This is the same base-query choice as the right-side handler. The stored
            ' TableOperationsBaseMDX is used only when the operation list is not empty.
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not System.String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of System.String)("TableOperationsBaseMDX")) Then
                sOriginalMDX = IQueryTableStyle.GetValue(Of System.String)("TableOperationsBaseMDX")
                ResultTable = New QueryTableResult(QueryTableResult.SelectedCube, sOriginalMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                ResultTable.DisplayMode = QueryTableResult.DisplayMode
                ResultTable.TableOperationsList = QueryTableResult.TableOperationsList
                Try
                    For Each QueryMeasure As QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                        If Not QueryMeasure.MeasureCaption.Contains(SUMA_STRING) AndAlso Not QueryMeasure.MeasureCaption.Contains(AVG_STRING) Then
                            ResultTable.QueryMeasures.Add(QueryMeasure)
                        End If
                    Next
                Catch ex As Exception
                End Try
            Else
                ResultTable = QueryTableResult
                sOriginalMDX = QueryTableResult.OrginalMdx
            End If
            If TestingMod_SumAndAverage Then
                ' For the measure in the earlier example, the entry becomes
                ' "AvgBottom||||[Measures].[Sales]||||Sales||||[Measures]||||" followed by the
                ' axis name.
                Dim s As String = "AvgBottom"
                s += "||||" & KeyUniqueName
                s += "||||" & KeyCaption
                s += "||||" & Heirarchy.UniqueName
                s += "||||" & TableAxisIndex.ToString

                ' This toggle is independent of AvgRight. Removing the bottom average leaves any
                ' right-side average in the list.
                If hasAvgBottom Then
                    TableOperationsList_Remove("AvgBottom", ResultTable)
                Else
                    TableOperationsList_Add("AvgBottom", s, ResultTable)
                End If
                ' The list is packed, stored together with the base MDX, then expanded and
                ' executed, in the same order as the right-side handler, so the stored MDX does
                ' not include the extra rows and columns.
                TableOperationsList_Pack(QueryTableResult.TableOperationsList)
                Me.SetTableOperationsFromDesigner(ResultTable.TableOperationsList, sOriginalMDX)
                TableOperationsMDX_Set(sOriginalMDX)
                sOriginalMDX = AdditionalRowsAndColumnsCalculation(sender, e, ResultTable, sOriginalMDX)
                Me.ExecuteInternalQuery(sOriginalMDX, False)
                Exit Sub
            End If

        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Adds both average operations for the clicked measure at once. It uses the same Tag handling
    ''' and guards as the two single handlers, but it neither checks hasAvgBottom nor hasAvgRight
    ''' nor removes anything.
    ''' </summary>
    Protected NotOverridable Overrides Sub OnMeasureAverageAll(ByVal sender As Object, ByVal e As EventArgs)
        Dim KeyUniqueName As String = ""
        Dim KeyCaption As String = ""
        Dim AdditionalInfo As String = ""
        Dim TableAxisIndex As QueryContext.TableAxisIndexEnum = -1
        Dim Heirarchy As Heirarchy = Nothing
        If sender Is Nothing Then Exit Sub
        If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
        Dim Itm As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        If Itm Is Nothing Then Exit Sub
        If Itm.Tag Is Nothing Then Exit Sub
        Try
            Select Case True
                Case Itm.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                    Dim Mem As QueryTableParserMember = TryCast(Itm.Tag, QueryTableParserMember)
                    If Mem Is Nothing Then Exit Sub
                    If Mem.Level Is Nothing Then Exit Sub
                    If Mem.Level.IsMeasureLevel = False Then Exit Sub
                    KeyUniqueName = Mem.UniqueName
                    KeyCaption = Mem.Caption
                    Heirarchy = Mem.Level.Heirarchy
                    TableAxisIndex = Mem.TableAxisIndex
                Case Itm.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    Dim Mem As Microsoft.AnalysisServices.AdomdClient.Member = TryCast(Itm.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                    If Mem Is Nothing Then Exit Sub
                    Dim Lvl As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                    Lvl = Me.QueryTableResult.SelectedCube.LevelFromUniqueName(Mem.LevelName)
                    If Lvl Is Nothing Then Exit Sub
                    If (Lvl.IsMeasureLevel = False) Then Exit Sub
                    KeyUniqueName = Mem.UniqueName
                    KeyCaption = Mem.Caption
                    Heirarchy = Lvl.Heirarchy
                    TableAxisIndex = GetTableAxisIndex(Mem)
            End Select
            If Heirarchy Is Nothing Then Exit Sub
            If KeyUniqueName = "" Then Exit Sub
            If KeyCaption = "" Then Exit Sub
            If TableAxisIndex = -1 Then Exit Sub


            CheckForDesigner()
            ' In the designer an "AvgBottom" and an "AvgRight" command with bTop10 False are
            ' forwarded, and the table is not rebuilt here.
            If IsItDesigner Then
                Try
                    Dim Message As String = "||??||" & TableAxisIndex.ToString & "||||AvgRight||||" & KeyUniqueName & "||||" & Heirarchy.UniqueName & "||||" & KeyCaption

                    IsItDesigner = False
                    DesignerCommandClick(sender, Nothing, "AvgBottom", False, _
                        KeyUniqueName & "||||" & _
                        KeyCaption & "||||" & _
                        Heirarchy.UniqueName & "", Nothing, KeyCaption, TableAxisIndex.ToString, Nothing, Nothing)
                    DesignerCommandClick(sender, Nothing, "AvgRight", False, _
                        KeyUniqueName & "||||" & _
                        KeyCaption & "||||" & _
                        Heirarchy.UniqueName & "", Nothing, KeyCaption, TableAxisIndex.ToString, Nothing, Nothing)

                Catch ex As Exception
                    GarroTix.Orion.Utility.E(ex)
                End Try
                Exit Sub
            End If

            Dim QueryAxisObjects_NamePropertiesString_Second As String = ""
            Dim QueryAxisObjects_NamePropertiesString_First As String = ""
            Dim QueryAxisObjects_NoDimensionPropertiesString_Second As String = ""
            Dim QueryAxisObjects_NoDimensionPropertiesString_First As String = ""

            If QueryTableResult.QueryAxisObjects.Count > 0 Then
                QueryAxisObjects_NoDimensionPropertiesString_First = QueryTableResult.QueryAxisObjects.Item(0).NoDimensionPropertiesString
                QueryAxisObjects_NamePropertiesString_First += QueryTableResult.QueryAxisObjects.Item(0).DimensionPropertiesString(True)
            End If
            If QueryTableResult.QueryAxisObjects.Count > 1 Then
                QueryAxisObjects_NoDimensionPropertiesString_Second = QueryTableResult.QueryAxisObjects.Item(1).NoDimensionPropertiesString
                QueryAxisObjects_NamePropertiesString_Second += QueryTableResult.QueryAxisObjects.Item(1).DimensionPropertiesString(True)
            End If

            TestingMod_SumAndAverage = True

            Dim sOriginalMDX As String
            Dim ResultTable As QueryTableResult
            ' The base query is chosen in the same way as in the single handlers. Captions
            ' containing the sum or average markers are again excluded from a rebuilt table.
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not System.String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of System.String)("TableOperationsBaseMDX")) Then
                sOriginalMDX = IQueryTableStyle.GetValue(Of System.String)("TableOperationsBaseMDX")
                ResultTable = New QueryTableResult(QueryTableResult.SelectedCube, sOriginalMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                ResultTable.DisplayMode = QueryTableResult.DisplayMode
                ResultTable.TableOperationsList = QueryTableResult.TableOperationsList
                Try
                    For Each QueryMeasure As QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                        If Not QueryMeasure.MeasureCaption.Contains(SUMA_STRING) AndAlso Not QueryMeasure.MeasureCaption.Contains(AVG_STRING) Then
                            ResultTable.QueryMeasures.Add(QueryMeasure)
                        End If
                    Next
                Catch ex As Exception
                End Try
            Else
                ResultTable = QueryTableResult
                sOriginalMDX = QueryTableResult.OrginalMdx
            End If

            If TestingMod_SumAndAverage Then
                If TestingMod_SumAndAverage Then
                    ' Both entries share the same four trailing fields and differ only in their
                    ' leading key, "AvgBottom" or "AvgRight".
                    Dim s As String = "AvgBottom"
                    s += "||||" & KeyUniqueName
                    s += "||||" & KeyCaption
                    s += "||||" & Heirarchy.UniqueName
                    s += "||||" & TableAxisIndex.ToString

                    Dim s1 As String = "AvgRight"
                    s1 += "||||" & KeyUniqueName
                    s1 += "||||" & KeyCaption
                    s1 += "||||" & Heirarchy.UniqueName
                    s1 += "||||" & TableAxisIndex.ToString

                    ' Both operations are always added, with AvgBottom before AvgRight. They are
                    ' passed qtr rather than ResultTable, and no Pack call follows.
                    TableOperationsList_Add("AvgBottom", s, qtr)
                    TableOperationsList_Add("AvgRight", s1, qtr)

                    ' The style values are written directly here, rather than through
                    ' TableOperationsMDX_Set.
                    IQueryTableStyle.SetValue("TableOperationsList", ResultTable.TableOperationsList)
                    IQueryTableStyle.SetValue("TableOperationsMDX", sOriginalMDX)

                    SetTableOperationsFromDesigner(ResultTable.TableOperationsList, sOriginalMDX)
                    ' The base MDX is stored before AdditionalRowsAndColumnsCalculation rewrites
                    ' it. A later click on any of these handlers can therefore rebuild from this
                    ' unexpanded query.
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", sOriginalMDX)
                    sOriginalMDX = AdditionalRowsAndColumnsCalculation(sender, e, ResultTable, sOriginalMDX)

                    ' Only the expanded MDX is executed. Any exception along this path reaches the
                    ' outer Catch, and nothing is run.
                    Me.ExecuteInternalQuery(sOriginalMDX, False)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub
#End Region

 End Class
End Namespace
