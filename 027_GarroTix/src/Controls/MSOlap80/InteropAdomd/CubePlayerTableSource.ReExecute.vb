' Re-runs MDX queries for a cube grid and accepts finished ADOMD cell sets for display. Assigning
' CellSet stores the cell set on the shared result object, copies exception formatting from
' matching supplied measures, and then displays it. The three re-execute routines share one
' command rule: a non-empty argument wins, otherwise the current result's SourceMdx is used, and
' an empty outcome does nothing. Each one discards the current mvarQueryInternalBase entry and
' calls ExecuteInternalQuery. OnReExecuteMeasures and OnReExecuteMeasures1 can also replace the
' result's measures and build a new QueryHistory entry first, so that entry reflects the replaced
' measures.
Option Strict Off
Option Explicit On

Imports GarroTix.Common

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
	Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerBaseSource
	Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


    ''' <summary>
    ''' The plain properties below only read and write backing fields declared elsewhere in the
    ''' class. None of them validates or transforms its value.
    ''' </summary>
    Public Property MiniGraph As GarroTix.MiniGraph.MiniGraphEngine
        Get
            Return varMiniGraph
        End Get
        Set(value As GarroTix.MiniGraph.MiniGraphEngine)
            varMiniGraph = value
        End Set
    End Property

    Public Property CPIsMaster As Boolean
        Get
            Return bIsMaster
        End Get
        Set(value As Boolean)
            bIsMaster = value
        End Set
    End Property

    Public Property CPEditionSet As String
        Get
            Return CPEdition1
        End Get
        Set(value As String)
            CPEdition1 = value
        End Set
    End Property

    Public Property IsItFreeSet As Boolean
        Get
            Return IsItFree
        End Get
        Set(value As Boolean)
            IsItFree = value
        End Set
    End Property

    Public Property CPVersionSet As String
        Get
            Return CPVersion1
        End Get
        Set(value As String)
            CPVersion1 = value
        End Set
    End Property

    Public Property CPUseNonFormatedValues As Boolean
        Get
            Return CPUseNonFormatedValues1
        End Get
        Set(value As Boolean)
            CPUseNonFormatedValues1 = value
        End Set
    End Property

    ''' <summary>
    ''' The getter ignores all three optional parameters and returns the stored cell set. Only the
    ''' setter uses them. Assigning Nothing leaves every field unchanged and displays nothing.
    ''' </summary>
    Public Overrides Property CellSet(Optional ByVal IsInternalQuery As Boolean = False, Optional ByVal MyQueryMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures = Nothing, Optional ByVal MyExecutionTime As Double = -1) As Microsoft.AnalysisServices.AdomdClient.CellSet
        Get
            Return mvarCellSet
        End Get
        Set(ByVal Value As Microsoft.AnalysisServices.AdomdClient.CellSet)
            If Value Is Nothing Then
            Else
                ' Execution time comes from the current cube unless the caller passes something
                ' other than -1. For example, MyExecutionTime 2.5 records 2.5, while the default
                ' -1 keeps the cube's value.
                mvarQueryExecutionTime = mvarCurrentCube.QueryExecutionTime
                If MyExecutionTime <> -1 Then mvarQueryExecutionTime = MyExecutionTime
                mvarCellSet = Value
                ' The result object gets the same cell set so the display step reads the new data.
                mvarQueryTableResult.CellSet = mvarCellSet
                ' A display mode of none becomes grid so a fresh cell set has a view. Any other
                ' mode is kept.
                If mvarDisplayMode = Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.ecdsmNONE Then
                    mvarDisplayMode = Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.ecdsmGrid
                End If
                ' Exception settings are copied only when both collections exist, are non-empty
                ' and have equal counts. For example, 3 stored measures and 2 supplied copy
                ' nothing. Matching uses case-sensitive String.Equals on MeasureName.
                If Not MyQueryMeasures Is Nothing AndAlso Not mvarQueryTableResult.QueryMeasures Is Nothing Then
                    If mvarQueryTableResult.QueryMeasures.Count > 0 AndAlso MyQueryMeasures.Count > 0 AndAlso mvarQueryTableResult.QueryMeasures.Count = MyQueryMeasures.Count Then
                        For Each varQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In MyQueryMeasures
                            For intPom As Integer = 0 To mvarQueryTableResult.QueryMeasures.Count - 1
                                If varQueryMeasure.MeasureName.Equals(mvarQueryTableResult.QueryMeasures(intPom).MeasureName) Then
                                    ' Supplied measures without an exception never clear settings
                                    ' already on the stored measure.
                                    If varQueryMeasure.IsExceptionDefined Then
                                        mvarQueryTableResult.QueryMeasures(intPom).IsExceptionDefined = varQueryMeasure.IsExceptionDefined
                                        mvarQueryTableResult.QueryMeasures(intPom).MaximumBackColor = varQueryMeasure.MaximumBackColor
                                        mvarQueryTableResult.QueryMeasures(intPom).MaximumForeColor = varQueryMeasure.MaximumForeColor
                                        mvarQueryTableResult.QueryMeasures(intPom).MaximumValue = varQueryMeasure.MaximumValue
                                        mvarQueryTableResult.QueryMeasures(intPom).MinimumBackColor = varQueryMeasure.MinimumBackColor
                                        mvarQueryTableResult.QueryMeasures(intPom).MinimumForeColor = varQueryMeasure.MinimumForeColor
                                        mvarQueryTableResult.QueryMeasures(intPom).MinimumValue = varQueryMeasure.MinimumValue
                                        mvarQueryTableResult.QueryMeasures(intPom).ExcludeEmptyCells = varQueryMeasure.ExcludeEmptyCells
                                    End If
                                End If
                            Next
                        Next
                    End If
                End If
                ' Display runs after the merge so the copied exception colours and limits are in
                ' place. IsInternalQuery is passed through unchanged.
                DisplayCellSet(IsInternalQuery)
            End If
        End Set
    End Property

    Public Overridable ReadOnly Property ResultsMode() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum
        Get
            Return mvarResultsMode
        End Get
    End Property

    Public ReadOnly Property IsDeignerQuery() As Boolean
        Get
            Return mvarIsDesignerQuery
        End Get
    End Property

    Public Property IsNewWindow As Boolean
        Get
            Return mvarIsNewWindow
        End Get
        Set(value As Boolean)
            mvarIsNewWindow = Value
        End Set
    End Property

    ''' <summary>
    ''' The command argument takes priority and SourceMdx is the fallback. With no current result
    ''' and no argument, the method returns without executing.
    ''' </summary>
    Public Overrides Sub OnReExecute(Optional ByVal MyMdxCommand As String = "")

        Dim MyMdxCommandInner As String = ""
        If Not MyMdxCommand Is Nothing Then
            If Not MyMdxCommand = "" Then
                MyMdxCommandInner = MyMdxCommand
            End If
        End If
        If MyMdxCommandInner = "" Then
            If Not QueryTableResult Is Nothing Then
                MyMdxCommandInner = QueryTableResult.SourceMdx
            End If
        End If

        If MyMdxCommandInner <> "" Then
            ' The internal history entry is cleared so the re-execution starts with none set.
            If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
            ExecuteInternalQuery(MyMdxCommandInner, True)
        End If
    End Sub

    ''' <summary>
    ''' IDT is tagged onto the new history entry, and its default is the enum value that follows
    ''' idtFlushDown. Measures are replaced only when IsRexecute is True and ReExeMeasures is
    ''' supplied.
    ''' </summary>
    Public Sub OnReExecuteMeasures(Optional ByVal MyMdxCommand As String = "", Optional ByVal IsRexecute As Boolean = False, Optional ByVal ReExeMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures = Nothing, Optional ByVal IDT As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.idtFlushDown + 1)
        Dim MyMdxCommandInner As String = ""
        If Not MyMdxCommand Is Nothing Then
            If Not MyMdxCommand = "" Then
                MyMdxCommandInner = MyMdxCommand
            End If
        End If
        If MyMdxCommandInner = "" Then
            If Not QueryTableResult Is Nothing Then
                MyMdxCommandInner = QueryTableResult.SourceMdx
            End If
        End If

        If MyMdxCommandInner <> "" Then
            Try
                If IsRexecute AndAlso Not ReExeMeasures Is Nothing Then
                    If Not QueryTableResult.QueryMeasures Is Nothing Then
                        ' Replacement happens only if the current collection already holds
                        ' measures. An existing but empty collection stays empty even when
                        ' ReExeMeasures has items.
                        If QueryTableResult.QueryMeasures.Count > 0 Then
                            Dim intPom As Integer = 0
                            ' Removal runs from the last index down so RemoveAt never shifts an
                            ' item that is still to be removed.
                            For intPom = QueryTableResult.QueryMeasures.Count - 1 To 0 Step -1
                                QueryTableResult.QueryMeasures.RemoveAt(intPom)
                            Next
                            For Each varQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In ReExeMeasures
                                QueryTableResult.QueryMeasures.Add(varQueryMeasure)
                            Next
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any exception during replacement is caught here. Execution continues with
                ' whatever measures the collection holds at that point.
                Dim stmp As String = ""
            End Try

            If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing

            'Inicijalizacija objekta
            If True Then
                Dim QuerySad As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory = Nothing
                ' The entry is created under the parent of the shared history collection. Only the
                ' four navigation drill types get names here; any other IDT keeps the names set by
                ' the constructor.
                QuerySad = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, IDT)
                If IDT = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.idtGoToNext Then
                    QuerySad.ShortName = "XX"
                    QuerySad.ItemUniqueName = "XX"
                    QuerySad.FriendlyName = "Next"
                ElseIf IDT = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.idtGoToPrevious Then
                    QuerySad.ShortName = "1XX"
                    QuerySad.ItemUniqueName = "1XX"
                    QuerySad.FriendlyName = "Previous"
                ElseIf IDT = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.idtGoToBeginning Then
                    QuerySad.ShortName = "XX"
                    QuerySad.ItemUniqueName = "XX"
                    QuerySad.FriendlyName = "First"
                ElseIf IDT = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.idtGoToEnd Then
                    QuerySad.ShortName = "XX"
                    QuerySad.ItemUniqueName = "XX"
                    QuerySad.FriendlyName = "Last"
                End If
                Try
                    mvarQueryInternalBase = QuerySad
                Catch ex As Exception
                End Try
                ' The XML node is built from the resolved MDX before any exception members are
                ' added to the entry.
                mvarQueryInternalBase.CreateXMLNode(MyMdxCommandInner)

                'Dodati ExceptionMembers
                Dim intPom As Integer

                ' Each measure flagged with an exception gets two temporary grid styles copied
                ' from the data style. They are coloured with the measure's minimum and maximum
                ' colours, turned into strings with BuildString, and recorded on the history
                ' entry.
                For intPom = 0 To mvarQueryTableResult.QueryMeasures.Count - 1
                    If mvarQueryTableResult.QueryMeasures.Item(intPom).IsExceptionDefined Then

                        ' An earlier temporary style is removed first so each measure starts from
                        ' a fresh copy of the data style rather than the previous measure's
                        ' colours.
                        If GridQueryResults.Styles.Contains("TMP_EXCEPTION_MIN") Then GridQueryResults.Styles.Remove("TMP_EXCEPTION_MIN")
                        Dim myMinStyle As C1.Win.C1FlexGrid.CellStyle
                        myMinStyle = GridQueryResults.Styles.Add("TMP_EXCEPTION_MIN", mvarQueryTableDataStyle)
                        myMinStyle.BackColor = mvarQueryTableResult.QueryMeasures.Item(intPom).MinimumBackColor
                        myMinStyle.ForeColor = mvarQueryTableResult.QueryMeasures.Item(intPom).MinimumForeColor
                        If GridQueryResults.Styles.Contains("TMP_EXCEPTION_MAX") Then GridQueryResults.Styles.Remove("TMP_EXCEPTION_MAX")
                        Dim myMaxStyle As C1.Win.C1FlexGrid.CellStyle
                        myMaxStyle = GridQueryResults.Styles.Add("TMP_EXCEPTION_MAX", mvarQueryTableDataStyle)
                        myMaxStyle.BackColor = mvarQueryTableResult.QueryMeasures.Item(intPom).MaximumBackColor
                        myMaxStyle.ForeColor = mvarQueryTableResult.QueryMeasures.Item(intPom).MaximumForeColor

                        Dim varException As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryException
                        varException = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryException
                        varException.ItemName = mvarQueryTableResult.QueryMeasures.Item(intPom).MeasureCaption
                        varException.ItemUniqueName = mvarQueryTableResult.QueryMeasures.Item(intPom).MeasureName

                        varException.ExcludeEmptyCells = mvarQueryTableResult.QueryMeasures.Item(intPom).ExcludeEmptyCells
                        varException.MinValue = mvarQueryTableResult.QueryMeasures.Item(intPom).MinimumValue
                        varException.MinStyle = myMinStyle.BuildString
                        varException.MaxValue = mvarQueryTableResult.QueryMeasures.Item(intPom).MaximumValue
                        varException.MaxStyle = myMaxStyle.BuildString

                        ' The fourth argument is True only for the measure at index 0. If measures
                        ' 0 and 2 are flagged, the first call passes True and the second False. If
                        ' measure 0 is not flagged, every call passes False.
                        mvarQueryInternalBase.AddExceptionMember(mvarQueryTableResult.QueryMeasures.Item(intPom), varException.MaxStyle, varException.MinStyle, intPom = 0, True, "")

                    End If
                Next

                ' Both temporary styles are removed after the loop, so only their serialized
                ' strings on the history entry remain.
                If GridQueryResults.Styles.Contains("TMP_EXCEPTION_MIN") Then GridQueryResults.Styles.Remove("TMP_EXCEPTION_MIN")
                If GridQueryResults.Styles.Contains("TMP_EXCEPTION_MAX") Then GridQueryResults.Styles.Remove("TMP_EXCEPTION_MAX")

                If mvarQueryInternalBase.IsExceptionDefined Then
                End If
                ' Listeners receive the new history entry before the query is executed.
                OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.ecpQueryHistory, mvarQueryInternalBase)
            End If
            ExecuteInternalQuery(MyMdxCommandInner, True)
        End If
    End Sub

    ''' <summary>
    ''' Unlike OnReExecuteMeasures, this variant restores table operations from packed text and a
    ''' base MDX. It parents the new history entry on HistriSad when given and names that entry
    ''' after HistriSad's ItemName.
    ''' </summary>
    Public Sub OnReExecuteMeasures1(Optional ByVal MyMdxCommand As String = "", Optional ByVal IsRexecute As Boolean = False, Optional ByVal ReExeMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures = Nothing, Optional ByVal IDT As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.idtFlushDown + 1, Optional ByVal HistriSad As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory = Nothing, Optional ByVal TableOperationsListPacked As String = "", Optional ByVal TableOperationsBaseMDX As String = "")

        Dim MyMdxCommandInner As String = ""

        If Not MyMdxCommand Is Nothing Then
            If Not MyMdxCommand = "" Then
                MyMdxCommandInner = MyMdxCommand
            End If
        End If

        If MyMdxCommandInner = "" Then
            If Not QueryTableResult Is Nothing Then
                MyMdxCommandInner = QueryTableResult.SourceMdx
            End If
        End If

        If MyMdxCommandInner <> "" Then
            Try
                ' The base MDX is set first, then the unpacked list is stored on the result. That
                ' stored list is what SetTableOperationsFromDesigner receives.
                If IsRexecute Then

                    TableOperationsMDX_Set(TableOperationsBaseMDX)
                    QueryTableResult.TableOperationsList = TableOperationsList_UnPack(TableOperationsListPacked)
                    SetTableOperationsFromDesigner(QueryTableResult.TableOperationsList, TableOperationsBaseMDX)

                    If Not QueryTableResult.QueryMeasures Is Nothing Then
                        If QueryTableResult.QueryMeasures.Count > 0 Then
                            Dim intPom As Integer = 0
                            For intPom = QueryTableResult.QueryMeasures.Count - 1 To 0 Step -1
                                QueryTableResult.QueryMeasures.RemoveAt(intPom)
                            Next
                            ' When the current collection is non-empty, it is cleared even if
                            ' ReExeMeasures is Nothing. In that case the result has no measures
                            ' for the run.
                            If Not ReExeMeasures Is Nothing Then
                                For Each varQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In ReExeMeasures
                                    QueryTableResult.QueryMeasures.Add(varQueryMeasure)
                                Next
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ' A failure anywhere in the block, including the table-operation steps, skips the
                ' rest of it. Execution still proceeds.
                Dim stmp As String = ""
            End Try

            ' The name is empty when no history is supplied. For example, an ItemName of Sales
            ' gives an ItemUniqueName of [Got3(Sales)], and the friendly name is the localized
            ' resource text followed by (Sales).
            Dim OldidemUniqueName As String = ""
            If Not HistriSad Is Nothing Then
                OldidemUniqueName = HistriSad.ItemName
            End If

            If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
            ' The parent is taken from HistriSad when one is passed, otherwise from the shared
            ' history collection, and the entry is tagged with IDT.
            mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(If(HistriSad Is Nothing, mvarQueryHistories.Parent, HistriSad.Parent), IDT)

            mvarQueryInternalBase.ItemName = ""
            mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0032_GOTO & "(" & OldidemUniqueName & ")"
            mvarQueryInternalBase.ItemUniqueName = "[Got3(" & OldidemUniqueName & ")]"

            ' Leftover temporary exception styles are cleared. This variant adds no exception
            ' members and raises no property change before executing.
            If GridQueryResults.Styles.Contains("TMP_EXCEPTION_MIN") Then GridQueryResults.Styles.Remove("TMP_EXCEPTION_MIN")
            If GridQueryResults.Styles.Contains("TMP_EXCEPTION_MAX") Then GridQueryResults.Styles.Remove("TMP_EXCEPTION_MAX")
            ExecuteInternalQuery(MyMdxCommandInner, True)
        End If

    End Sub

End Class
End Namespace
