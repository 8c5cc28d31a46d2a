' Turns the timings of the latest query result into query-history entries and passes them to
' listeners through OnPropertyChanged with GoBackExec, GoBackAdd or InternalQuerySelect.
' PrepareStatistics has two paths. Internal drill queries update mvarQueryInternalBase, or build a
' substitute entry. Ordinary queries copy timings into mvarIQueryStatistics and, unless the
' display mode opts out, build a Re-run or Parent entry. Measure exception styles on
' GridQueryControl, keyed by caption plus "_MAXIMUM" and "_MINIMUM", are written into entries
' through AddExceptionMember. The members read QueryTableResult and mvarQueryExecutionTime, so
' they depend on a query result already being present.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports System.ComponentModel
Imports GarroTix.Common.Orion
Imports System.Windows.Forms
Imports GarroTix.Utility
Imports C1.Win.C1FlexGrid
Imports GarroTix.Common.Expressions
Imports GarroTix.CP3.Expressions

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

    ''' <summary>
    ''' Any exception that is not caught by an inner handler ends here and shows a fixed error box,
    ''' so callers never see a thrown exception.
    ''' </summary>
    Private Sub PrepareStatistics(Optional ByVal IsInternalQuery As Boolean = False)
        Try
            If IsInternalQuery = True Then
                ' With no internal base entry there is nothing to record, and no event is raised.
                If mvarQueryInternalBase Is Nothing Then Exit Sub
                ' For a dashboard panel, the four navigation items ([GoPrevious], [GoFirst],
                ' [GoLast], [GoNext]) produce no statistics and no event. The same items under any
                ' other display mode are processed normally.
                If Not (TypeOf (mvarIQueryDisplayMode) Is QueryDashBoardPanel AndAlso (mvarQueryInternalBase.ItemUniqueName = "[GoPrevious]" Or mvarQueryInternalBase.ItemUniqueName = "[GoFirst]" Or mvarQueryInternalBase.ItemUniqueName = "[GoLast]" Or mvarQueryInternalBase.ItemUniqueName = "[GoNext]")) Then
                    If Not mvarQueryInternalBase Is Nothing Then
                        ' When CreateXMLNode succeeds, the existing internal entry is updated in
                        ' place. When it returns False, the ElseIf branch builds a separate
                        ' substitute entry instead, as long as a history collection exists.
                        If mvarQueryInternalBase.CreateXMLNode(QueryTableResult.SourceMdx) Then
                            mvarQueryInternalBase.QueryDisplayTime = QueryTableResult.QueryDisplayTime
                            mvarQueryInternalBase.QueryExecutionTime = mvarQueryExecutionTime
                            mvarQueryInternalBase.QueryParseTime = QueryTableResult.QueryParseTime
                            mvarQueryInternalBase.QueryPrepareDataTime = QueryTableResult.QueryPrepareDataTime
                            mvarQueryInternalBase.QueryPrepareGridTime = QueryTableResult.QueryPrepareGridTime
                            If QueryTableResult.IsExceptionDefined Then
                                With Me.GridQueryControl
                                    ' Only measures whose two grid styles both exist are recorded.
                                    ' (i = 0) passes True as the fourth argument for the first
                                    ' measure only.
                                    For i = 0 To mvarQueryTableResult.QueryMeasures.Count - 1
                                        If mvarQueryTableResult.QueryMeasures(i).IsExceptionDefined Then
                                            ' Not (A Is Nothing OrElse B Is Nothing) means both
                                            ' styles exist. For a caption "Sales", both
                                            ' "Sales_MAXIMUM" and "Sales_MINIMUM" must be present,
                                            ' or BuildString would be called on Nothing.
                                            If Not (.Styles.Item(mvarQueryTableResult.QueryMeasures(i).MeasureCaption & "_MAXIMUM") Is Nothing OrElse .Styles.Item(mvarQueryTableResult.QueryMeasures(i).MeasureCaption & "_MINIMUM") Is Nothing) Then
                                                mvarQueryInternalBase.AddExceptionMember(mvarQueryTableResult.QueryMeasures(i), .Styles.Item(mvarQueryTableResult.QueryMeasures(i).MeasureCaption & "_MAXIMUM").BuildString, .Styles.Item(mvarQueryTableResult.QueryMeasures(i).MeasureCaption & "_MINIMUM").BuildString, (i = 0), True, "")
                                            End If

                                        End If
                                    Next
                                End With
                            End If
                            ' Both branches store the same table operations. They differ only in
                            ' the event raised: the four listed drill types (choose columns,
                            ' choose rows, top/flop, gain/lost) raise InternalQuerySelect, and
                            ' every other type raises GoBackExec.
                            If Not (mvarQueryInternalBase.InternalDrillType = Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.DoTableChooseColumns Or _
                                   mvarQueryInternalBase.InternalDrillType = Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.DoTableChooseRows Or _
                                   mvarQueryInternalBase.InternalDrillType = Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.DoTopFlopMemberAnalysis Or _
                                   mvarQueryInternalBase.InternalDrillType = Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.DoGainLostMemberAnalysis) Then

                                mvarQueryInternalBase.TableOperationsBaseMDX = TableOperationsBaseMDX
                                ' The packed form of the result's current table-operation list is
                                ' what the entry keeps, together with the base MDX it applies to.
                                mvarQueryInternalBase.TableOperationsListPacked = TableOperationsList_Pack(QueryTableResult.TableOperationsList)

                                OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.GoBackExec, mvarQueryInternalBase)
                            Else
                                mvarQueryInternalBase.TableOperationsBaseMDX = TableOperationsBaseMDX
                                mvarQueryInternalBase.TableOperationsListPacked = TableOperationsList_Pack(QueryTableResult.TableOperationsList)
                                OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.InternalQuerySelect, mvarQueryInternalBase)
                            End If

                        ElseIf Not mvarQueryHistories Is Nothing Then
                            ' ne mozemo kreirati drugu statistiku !!!!
                            ' pokusati ipak naci tj. kreirati zamjensku statistiku
                            Dim ihS As New Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, mvarQueryInternalBase.InternalDrillType)
                            ' The substitute copies the timings and the three names from the
                            ' internal base, but it receives no exception members and no XML node.
                            ihS.QueryDisplayTime = QueryTableResult.QueryDisplayTime
                            ihS.QueryExecutionTime = mvarQueryExecutionTime
                            ihS.QueryParseTime = QueryTableResult.QueryParseTime
                            ihS.QueryPrepareDataTime = QueryTableResult.QueryPrepareDataTime
                            ihS.QueryPrepareGridTime = QueryTableResult.QueryPrepareGridTime
                            ihS.ShortName = mvarQueryInternalBase.ShortName
                            ihS.ItemUniqueName = mvarQueryInternalBase.ItemUniqueName
                            ihS.FriendlyName = mvarQueryInternalBase.FriendlyName
                            ' TableOperationsBaseMDX is assigned before packing. If packing
                            ' throws, the entry keeps the base MDX without a packed list, and it
                            ' is still raised.
                            Try
                                ihS.TableOperationsBaseMDX = TableOperationsBaseMDX
                                ihS.TableOperationsListPacked = TableOperationsList_Pack(QueryTableResult.TableOperationsList)

                            Catch ex As Exception
                                ' Collection was modified; enumeration operation may not execute.
                            End Try

                            ' The substitute is raised as GoBackAdd, while updated internal
                            ' entries use GoBackExec or InternalQuerySelect.
                            OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.GoBackAdd, ihS)
                        End If
                    End If
                End If
            Else
                ' On the ordinary path, the timings always reach mvarIQueryStatistics, even when
                ' the history refresh below is skipped.
                mvarIQueryStatistics.QueryDisplayTime = QueryTableResult.QueryDisplayTime
                mvarIQueryStatistics.QueryExecutionTime = mvarQueryExecutionTime
                mvarIQueryStatistics.QueryParseTime = QueryTableResult.QueryParseTime
                mvarIQueryStatistics.QueryPrepareDataTime = QueryTableResult.QueryPrepareDataTime
                mvarIQueryStatistics.QueryPrepareGridTime = QueryTableResult.QueryPrepareGridTime
                ' The history refresh is skipped in three cases: a designer whose ItemFile ends in
                ' "designer-cfg", any dashboard panel, or an editor with parameters.
                Dim bSkipRefreshHistory As Boolean = False
                If Not mvarIQueryDisplayMode Is Nothing Then
                    If TypeOf (mvarIQueryDisplayMode) Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner Then
                        If Not String.IsNullOrEmpty(CType(mvarIQueryDisplayMode, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner).ItemFile) Then
                            Dim sFile As String = CType(mvarIQueryDisplayMode, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner).ItemFile
                            ' The suffix test is case-insensitive because both sides are
                            ' upper-cased. For example, "Report.Designer-Cfg" is skipped.
                            bSkipRefreshHistory = sFile.ToUpper.EndsWith("designer-cfg".ToUpper)
                        End If
                    End If
                    If TypeOf (mvarIQueryDisplayMode) Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel Then
                        bSkipRefreshHistory = True
                    End If
                    ' AndAlso guarantees the DirectCast runs only when the type test has passed.
                    If TypeOf (mvarIQueryDisplayMode) Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor AndAlso DirectCast(mvarIQueryDisplayMode, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor).HasParameters Then
                        bSkipRefreshHistory = True
                    End If

                End If
                If Not bSkipRefreshHistory Then

                    ' Failures here are swallowed by the inner handler and never reach the outer
                    ' message box.
                    Try
                        If Not mvarQueryHistories Is Nothing Then
                            Dim mh As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory
                            mh = Nothing
                            ' A non-empty history produces a Re-run entry, whose friendly name is
                            ' the last entry's ItemName. An empty history produces a Parent entry
                            ' with the localized parent caption. Both take the drill type that
                            ' matches their name.
                            If mvarQueryHistories.Count > 0 Then
                                mh = New Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.DoReRunFromParent)
                                mh.ShortName = "Re-run"
                                mh.ItemUniqueName = "Re-run"
                                mh.FriendlyName = mvarQueryHistories(mvarQueryHistories.Count - 1).ItemName
                            Else
                                mh = New Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.DoParent)
                                mh.ShortName = "Parent"
                                mh.ItemUniqueName = "Parent"
                                mh.FriendlyName = My.Resources.CubePlayerLocalization.Z0008_PARENT
                            End If
                            ' If the XML node cannot be created from the result's source MDX, the
                            ' entry is dropped and no event is raised.
                            If mh.CreateXMLNode(QueryTableResult.SourceMdx) Then
                                mh.QueryDisplayTime = QueryTableResult.QueryDisplayTime
                                mh.QueryExecutionTime = mvarQueryExecutionTime
                                mh.QueryParseTime = QueryTableResult.QueryParseTime
                                mh.QueryPrepareDataTime = QueryTableResult.QueryPrepareDataTime
                                mh.QueryPrepareGridTime = QueryTableResult.QueryPrepareGridTime
                                If QueryTableResult.IsExceptionDefined Then
                                    With Me.GridQueryControl
                                        For i = 0 To mvarQueryTableResult.QueryMeasures.Count - 1
                                            If mvarQueryTableResult.QueryMeasures(i).IsExceptionDefined Then
                                                If Not (.Styles.Item(mvarQueryTableResult.QueryMeasures(i).MeasureCaption & "_MAXIMUM") Is Nothing OrElse .Styles.Item(mvarQueryTableResult.QueryMeasures(i).MeasureCaption & "_MINIMUM") Is Nothing) Then
                                                    mh.AddExceptionMember(mvarQueryTableResult.QueryMeasures(i), .Styles.Item(mvarQueryTableResult.QueryMeasures(i).MeasureCaption & "_MAXIMUM").BuildString, .Styles.Item(mvarQueryTableResult.QueryMeasures(i).MeasureCaption & "_MINIMUM").BuildString, (i = 0), True, "")
                                                End If
                                            End If
                                        Next
                                    End With
                                End If
                                ' The entry receives the table operations and exception members in
                                ' the same way as the internal path, and is then raised as
                                ' GoBackExec.
                                mh.TableOperationsBaseMDX = TableOperationsBaseMDX
                                mh.TableOperationsListPacked = TableOperationsList_Pack(QueryTableResult.TableOperationsList)
                                OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.GoBackExec, mh)
                            End If
                        End If
                    Catch ex As Exception
                        ' Collection was modified; enumeration operation may not execute.
                    End Try

                End If
            End If
        Catch ex As Exception
            ' The message is fixed text and carries no exception detail.
            MessageBox.Show("PrepareStatistics - 19600 CPTS", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub 'PrepareStatistics

    ''' <summary>
    ''' The column and row axes are handled independently. Each axis is autosized only when its
    ''' force-skip flag is off and its count is strictly below its threshold. With a threshold of
    ''' 50, 49 columns are autosized but 50 are not.
    ''' </summary>
    Public Sub ResizeGridFromOutside()
        If Not bAutosizeColForceSkip Then
            If Me.GridQueryControl.Cols.Count < AutoSizeColTreshold Then
                Me.GridQueryControl.AutoSizeCols()
            End If
        End If
        If Not bAutosizeRowForceSkip Then
            If Me.GridQueryControl.Rows.Count < AutoSizeRowTreshold Then
                Me.GridQueryControl.AutoSizeRows()
            End If
        End If
    End Sub

    ''' <summary>
    ''' MyInternalDrillType defaults to -1, so any value other than DoParent, including the default,
    ''' takes the clone path. The method never reassigns MyQueryHistory, and it does not add the
    ''' result to mvarQueryHistories.
    ''' </summary>
    Public Function GetQueryHistory(ByRef MyQueryHistory As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory, Optional ByVal MyInternalDrillType As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum = -1) As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory
        Dim qh As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory = Nothing

        If MyInternalDrillType = Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.DoParent Then
            ' The parent entry is named after mvarQueryHistories.Parent, with the unique name in
            ' brackets, so an ItemName of "Sales" gives "[Sales]". Its XML comes from the parent's
            ' MdxCommand rather than from the current result's SourceMdx.
            qh = New Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.DoParent)
            qh.ItemName = mvarQueryHistories.Parent.ItemName
            qh.ShortName = mvarQueryHistories.Parent.ItemName
            qh.ItemUniqueName = "[" & mvarQueryHistories.Parent.ItemName & "]"
            qh.FriendlyName = My.Resources.CubePlayerLocalization.Z0008_PARENT
            ' Timings are copied only when the XML node is created. Otherwise the entry is
            ' returned without them.
            If qh.CreateXMLNode(mvarQueryHistories.Parent.MdxCommand) Then
                qh.QueryDisplayTime = QueryTableResult.QueryDisplayTime
                qh.QueryExecutionTime = mvarQueryExecutionTime
                qh.QueryParseTime = QueryTableResult.QueryParseTime
                qh.QueryPrepareDataTime = QueryTableResult.QueryPrepareDataTime
                qh.QueryPrepareGridTime = QueryTableResult.QueryPrepareGridTime
            End If
            ' Exception members are added whether or not CreateXMLNode succeeded. Unlike in
            ' PrepareStatistics, the fourth argument is True for every measure, and "Uzmi" is
            ' passed as the last argument.
            If QueryTableResult.IsExceptionDefined Then
                With Me.GridQueryControl
                    For i = 0 To mvarQueryTableResult.QueryMeasures.Count - 1
                        If mvarQueryTableResult.QueryMeasures(i).IsExceptionDefined Then
                            If Not (.Styles.Item(mvarQueryTableResult.QueryMeasures(i).MeasureCaption & "_MAXIMUM") Is Nothing OrElse .Styles.Item(mvarQueryTableResult.QueryMeasures(i).MeasureCaption & "_MINIMUM") Is Nothing) Then
                                qh.AddExceptionMember(mvarQueryTableResult.QueryMeasures(i), .Styles.Item(mvarQueryTableResult.QueryMeasures(i).MeasureCaption & "_MAXIMUM").BuildString, .Styles.Item(mvarQueryTableResult.QueryMeasures(i).MeasureCaption & "_MINIMUM").BuildString, True, True, "Uzmi")
                            End If
                        End If
                    Next
                End With
            End If
        Else
            ' Timings are written to the object returned by Clone. On this path no exception
            ' members are added and no XML node is created.
            qh = MyQueryHistory.Clone
            qh.QueryDisplayTime = QueryTableResult.QueryDisplayTime
            qh.QueryExecutionTime = mvarQueryExecutionTime
            qh.QueryParseTime = QueryTableResult.QueryParseTime
            qh.QueryPrepareDataTime = QueryTableResult.QueryPrepareDataTime
            qh.QueryPrepareGridTime = QueryTableResult.QueryPrepareGridTime
        End If


        Return qh
    End Function

    ''' <summary>
    ''' The handler has the standard event signature so it can be wired to a menu item, and it
    ''' simply runs ExecuteExceptions. Because it is Overridable, a derived class can replace this
    ''' behaviour.
    ''' </summary>
    Public Overridable Sub OnMenuTableDefineExceptions(ByVal sender As Object, ByVal e As EventArgs)
        ExecuteExceptions()
    End Sub

End Class
End Namespace
