' Adds a filter to the cube table on display. It opens a dimension-selection dialog for a level,
' builds a new MDX statement from the user's choice, records a history entry and runs the
' statement. OnAddFilter first picks a working result: a result rebuilt from a stored base query
' when table operations are active, or else the live result. A choice on the filter axis is
' assembled by hand into a pipe-separated SELECT…FROM…WHERE and passed through OptimizeMdxCommand,
' while other axes are delegated to GetAddDimensionMdx. Two helpers report whether a hierarchy is
' absent from the row or column panel hierarchies.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Controls
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports System.Windows.Forms
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Common.Localization
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Objects

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements QueryContext.IQueryGridSyle

        ''' <summary>
        ''' Returns at once, with no dialog, unless there is a current result with a cell set and a
        ''' current cube. MyLevel is only read: it seeds the dialog, and its hierarchy feeds the
        ''' WHERE check and GetAddDimensionMdx.
        ''' </summary>
        Public Sub OnAddFilter(ByRef MyLevel As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)

            If (QueryTableResult Is Nothing) Then Exit Sub
            If (mvarCurrentCube Is Nothing) Then Exit Sub
            If (QueryTableResult.CellSet Is Nothing) Then Exit Sub

            Dim MyQueryStrings As QueryContext.QueryStrings = Nothing
            Dim MyCPQueryStrings As QueryContext.QueryStrings = Nothing
            Dim MyParserObjects As Parser.ParserObjects = Nothing
            Dim MyDialogSelectDimension As DialogSelectDimension
            Dim MyAddDimensionMdx As String = ""
            Dim MyWhereClauseMdx As String = ""
            Dim WithClause As String = ""
            Dim _Heirarchy As Heirarchy = Nothing
            Dim MdxSet As String = ""
            Dim FilterAxisIndex As QueryContext.TableAxisIndexEnum
            Dim trr As QueryTableResult
            Dim MyCopySource As String
            Dim qmsura As QueryMeasure

            ' With table operations active and a base MDX stored in the style settings, the dialog
            ' works on a result rebuilt from that stored text. The rebuilt result shares the
            ' display mode and operation list. Measures whose caption contains SUMA_STRING or
            ' AVG_STRING are left out.
            If ((QueryTableResult.TableOperationsList.Count > 0) AndAlso (Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")))) Then
                MyCopySource = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                trr = New QueryTableResult(QueryTableResult.SelectedCube, MyCopySource, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                trr.DisplayMode = QueryTableResult.DisplayMode
                trr.TableOperationsList = QueryTableResult.TableOperationsList
                ' An exception while copying ends the loop, and trr keeps whatever measures were
                ' added before it.
                Try
                    For Each qmsura In QueryTableResult.QueryMeasures
                        If (Not (qmsura.MeasureCaption.Contains(SUMA_STRING) OrElse qmsura.MeasureCaption.Contains(AVG_STRING))) Then
                            trr.QueryMeasures.Add(qmsura)
                        End If
                    Next
                Catch ex As Exception

                End Try

            Else
                ' Here trr is the same object as QueryTableResult, so anything below that changes
                ' trr changes the live result.
                trr = QueryTableResult
            End If
            ' Both query-string lists start as Nothing and are filled ByRef from trr, then handed
            ' to the dialog to set its initial state.
            trr.GetDimensions(MyQueryStrings, MyCPQueryStrings)

            MyDialogSelectDimension = New DialogSelectDimension(mvarCurrentCube, True)

            MyDialogSelectDimension.TreeViewDimensions.ImageList = ImageList16Olap
            MyDialogSelectDimension.TreeViewControl.ImageList = ImageList16Olap
            MyDialogSelectDimension.TreeViewLevel.ImageList = ImageList16Olap
            MyDialogSelectDimension.ImageList16 = Me.ImageList16
            MyDialogSelectDimension.ImageList16Olap = Me.ImageList16Olap


            MyDialogSelectDimension.InitialiseControlState(MyQueryStrings, MyCPQueryStrings)

            ' A non-empty WHERE clause means filters already exist, and the dialog preloads them
            ' from the cell set's filter axis.
            If (Not (trr.WhereClause = "")) Then
                MyDialogSelectDimension.InitialiseFilterMembers(trr.CellSet.FilterAxis)
            End If

            ' check if we have already a WhereClause defined but
            ' there is no Filter Axis
            If ((Not (trr.WhereClause = "")) AndAlso (trr.FilterAxis Is Nothing)) Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z0032_FILTER_AXIS_NO_DEF & "," & vbCrLf & My.Resources.CubePlayerLocalization.Z0032_FILTER_AXIS_NO_DEF_1 & ":" & vbCrLf & vbCrLf & trr.WhereClause, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' After the message, a False result from this check disposes the dialog and stops
                ' before any MDX is built.
                If (Not trr.CheckWHEREwhenFilterAxisDoesNotExist(MyLevel.Heirarchy, trr.WhereClause)) Then
                    MyDialogSelectDimension.Dispose()
                    Exit Sub
                End If
            End If
            MyDialogSelectDimension.AddFilter(MyLevel)
            MyDialogSelectDimension.ShowDialog(Me)

            ' On cancel, MdxSet and MyParserObjects stay empty, so neither branch below builds MDX
            ' and nothing is executed.
            If (MyDialogSelectDimension.DialogOk) Then
                MdxSet = MyDialogSelectDimension.MdxCommand

                FilterAxisIndex = MyDialogSelectDimension.TableAxisIndex

                ' The existing WHERE is derived again through the dialog from trr, so it can be
                ' merged with the new filter further down.
                If (Not (trr.WhereClause = "")) Then
                    MyWhereClauseMdx = MyDialogSelectDimension.GetWhereClause2005(trr)
                End If

                If (FilterAxisIndex = QueryContext.TableAxisIndexEnum.Filter) Then
                    MyParserObjects = MyDialogSelectDimension.FilterParserObjects
                End If

                WithClause = MyDialogSelectDimension.WithMemberExpression
                _Heirarchy = MyDialogSelectDimension.Heirarchy
            End If

            MyDialogSelectDimension.Close()
            MyDialogSelectDimension.Dispose()
            MyDialogSelectDimension = Nothing

            Dim MdxAdditionalFilter As String = ""
            ' On the filter axis, the SELECT is rebuilt from trr's axes so that the new filter
            ' joins the WHERE tuple instead of becoming an axis.
            If (FilterAxisIndex = QueryContext.TableAxisIndexEnum.Filter) Then
                If (MyParserObjects Is Nothing) Then
                    Exit Sub
                End If
                If (MyParserObjects.Count <= 0) Then
                    Exit Sub
                End If

                Dim FilterAxisWithMdx As String = ""
                Dim MyParserDesigner As ParserDesigner
                MyParserDesigner = New ParserDesigner(True, True)
                MyParserDesigner.measuresHUN = measuresHUn

                ' ParserFilterMembers is read from the designer only after this call.
                MdxAdditionalFilter = MyParserDesigner.WhereClause(MyParserObjects, False)

                'handle there case where FilterParserObjects have non-member filter(s) 
                Dim filteredParserFilterMember As Parser.ParserFilterMember
                Dim fullpfm As Parser.ParserFilterMembers = New ParserFilterMembers
                If ((Not MyParserDesigner.ParserFilterMembers Is Nothing) AndAlso (MyParserDesigner.ParserFilterMembers.Count > 0)) Then
                    For Each filteredParserFilterMember In MyParserDesigner.ParserFilterMembers
                        fullpfm.Add(filteredParserFilterMember)
                    Next
                End If
                ' fullpfm is never Nothing here, so only its count decides whether WITH text for
                ' the non-member filters is requested.
                If ((Not fullpfm Is Nothing) AndAlso (fullpfm.Count > 0)) Then
                    FilterAxisWithMdx = MyParserDesigner.GetFilterWithCommand(fullpfm)
                End If

                ' A single WITH keyword is kept, with the existing members first and the filter's
                ' members after them. For example, "A" and "B" give "WITH|A|B|".
                If (Not (trr.WithClause = "")) Then
                    MyAddDimensionMdx = MyAddDimensionMdx & "WITH|" & trr.WithClause & "|"
                    If (Not (FilterAxisWithMdx = "")) Then
                        MyAddDimensionMdx = MyAddDimensionMdx & FilterAxisWithMdx & "|"
                    End If
                Else
                    If (Not (FilterAxisWithMdx = "")) Then
                        MyAddDimensionMdx = MyAddDimensionMdx & "WITH|" & FilterAxisWithMdx & "|"
                    End If
                End If

                'SELECT MdxSet ON AXIS(0),
                MyAddDimensionMdx = MyAddDimensionMdx & "SELECT|"

                ' Add QueryAxisObjects 1..n
                If (trr.QueryAxisObjects.Count <= 0) Then
                    ' With no axis objects there is nothing to select, so the method stops without
                    ' running a query or creating a history entry.
                    Exit Sub
                End If
                ' Only the first two axis objects are used, as AXIS(0) and AXIS(1); any others are
                ' not carried into the new statement.
                MyAddDimensionMdx = MyAddDimensionMdx & trr.QueryAxisObjects(0).AxisClause & "|"
                MyAddDimensionMdx = MyAddDimensionMdx & "ON AXIS(0)|"
                If (trr.QueryAxisObjects.Count > 1) Then
                    MyAddDimensionMdx = MyAddDimensionMdx & ",|"
                    MyAddDimensionMdx = MyAddDimensionMdx & trr.QueryAxisObjects(1).AxisClause & "|"
                    MyAddDimensionMdx = MyAddDimensionMdx & "ON AXIS(1)|"
                End If

                ' add FROM Sales
                MyAddDimensionMdx = MyAddDimensionMdx & "FROM|"
                MyAddDimensionMdx = MyAddDimensionMdx & trr.CubeName & "|"

                ' add WHERE ( [Measures].[xxx] )
                If (Not (MyWhereClauseMdx = "")) Then
                    ' The existing WHERE text comes first, then the new filter after a comma. For
                    ' example, W and F give "WHERE|(|W,|F||)". With no existing WHERE, only the
                    ' new filter is wrapped.
                    MyAddDimensionMdx = MyAddDimensionMdx & "WHERE|(|" & MyWhereClauseMdx
                    If (Not (MdxAdditionalFilter = "")) Then
                        MyAddDimensionMdx = MyAddDimensionMdx & ",|"
                        MyAddDimensionMdx = MyAddDimensionMdx & MdxAdditionalFilter & "|"
                    End If
                    MyAddDimensionMdx = MyAddDimensionMdx & "|)"
                Else
                    If (Not (MdxAdditionalFilter = "")) Then
                        MyAddDimensionMdx = MyAddDimensionMdx & "WHERE|(|" & MdxAdditionalFilter
                        MyAddDimensionMdx = MyAddDimensionMdx & "|)"
                    End If
                End If

                ' Both branches hand OptimizeMdxCommand their text before CELL PROPERTIES is
                ' added.
                MyAddDimensionMdx = QueryContext.CommonRoutines.OptimizeMdxCommand(MyAddDimensionMdx)

            Else

                'handle rest of filters
                If (Not (MdxSet = "")) Then
                    ' For non-filter axes, trr builds the whole statement from the chosen
                    ' hierarchy, set and WITH text. An empty MdxSet leaves the command empty, so
                    ' nothing runs.
                    MyAddDimensionMdx = trr.GetAddDimensionMdx(MyLevel.Heirarchy, MdxSet, WithClause, FilterAxisIndex, False, 1)
                    MyAddDimensionMdx = QueryContext.CommonRoutines.OptimizeMdxCommand(MyAddDimensionMdx)
                End If

            End If

            ' add CELL PROPERTIES ...
            If ((Not (trr.CellPropertiesClause = "")) AndAlso (Not (MyAddDimensionMdx = ""))) Then
                ' CELL PROPERTIES is added after optimisation, only to a non-empty command, and
                ' separated by blank lines.
                MyAddDimensionMdx = MyAddDimensionMdx & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & trr.CellPropertiesClause
            End If

            'create dummy History Object
            mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.RemoveFilter)
            ' The history entry with drill type RemoveFilter has already replaced the previous
            ' one, even when no hierarchy came back; names are filled only when one did.
            If (Not (_Heirarchy Is Nothing)) Then
                ' When the hierarchy's unique name differs from its dimension's, the entry is
                ' labelled Dimension.Hierarchy and keyed by both unique names; otherwise the
                ' dimension alone is used. In both cases, filter MDX text, when present, becomes
                ' the short name.
                If (Not (_Heirarchy.Dimension.UniqueName = _Heirarchy.UniqueName)) Then
                    If (Not (MdxAdditionalFilter = "")) Then
                        mvarQueryInternalBase.ShortName = MdxAdditionalFilter
                    Else
                        mvarQueryInternalBase.ShortName = _Heirarchy.Dimension.Name & "." & _Heirarchy.Name
                    End If
                    mvarQueryInternalBase.ItemUniqueName = _Heirarchy.Dimension.UniqueName & "." & _Heirarchy.UniqueName
                    mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MENU_ADD_FILTER & "(" & mvarQueryInternalBase.ShortName & ")"
                Else
                    If (Not (MdxAdditionalFilter = "")) Then
                        mvarQueryInternalBase.ShortName = MdxAdditionalFilter
                    Else
                        mvarQueryInternalBase.ShortName = _Heirarchy.Dimension.Name
                    End If
                    mvarQueryInternalBase.ItemUniqueName = _Heirarchy.Dimension.UniqueName
                    mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MENU_ADD_FILTER & "(" & mvarQueryInternalBase.ShortName & ")"
                End If

            End If


            ' The plain filtered query is stored as the new base MDX, in both the style settings
            ' and the field, before AdditionalRowsAndColumnsCalculation extends it. The next
            ' OnAddFilter rebuilds its working result from this stored text.
            If (TestingMod_SumAndAverage) Then
                If (trr.TableOperationsList.Count > 0) Then
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", MyAddDimensionMdx)
                    TableOperationsBaseMDX = MyAddDimensionMdx
                    MyAddDimensionMdx = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, trr, MyAddDimensionMdx)

                End If
            End If
            ' The query runs only when one of the branches produced MDX.
            If (Not (MyAddDimensionMdx = "")) Then
                ExecuteInternalQuery(MyAddDimensionMdx, False)
            End If
        End Sub

        ''' <summary>
        ''' Returns False as soon as InputH's unique name matches a row panel hierarchy, and True
        ''' otherwise, including for an empty list. With QDS Nothing, this table's own result is
        ''' searched; otherwise the dashboard source's result is searched.
        ''' </summary>
        Private Function CheckPanelHierarchiesRows(ByVal QDS As CubePlayerDashboardDataSource, ByVal InputH As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) As Boolean
            Dim h As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
            If QDS Is Nothing Then

                For Each h In Me.QueryTableResult.CPRowQueryHierarchies
                    If InputH.UniqueName = h.UniqueName Then
                        Return False
                    End If
                Next
            Else

                For Each h In QDS.QueryTableResult.CPRowQueryHierarchies
                    If InputH.UniqueName = h.UniqueName Then
                        Return False
                    End If
                Next
            End If
            Return True
        End Function

        ''' <summary>
        ''' Applies the same test as CheckPanelHierarchiesRows to the column panel hierarchies:
        ''' False on the first unique-name match, True when there is none.
        ''' </summary>
        Private Function CheckPanelHierarchiesCols(ByVal QDS As CubePlayerDashboardDataSource, ByVal InputH As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) As Boolean
            Dim h As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
            If QDS Is Nothing Then

                For Each h In Me.QueryTableResult.CPColumnQueryHierarchies
                    If InputH.UniqueName = h.UniqueName Then
                        Return False
                    End If
                Next
            Else

                For Each h In QDS.QueryTableResult.CPColumnQueryHierarchies
                    If InputH.UniqueName = h.UniqueName Then
                        Return False
                    End If
                Next
            End If
            Return True
        End Function


    End Class
End Namespace
