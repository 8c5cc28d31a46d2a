' Turns a validated static report panel into grid data, per-measure exception styles and a map of
' where each measure sits in the grid. ParseQuery rebuilds the QueryStaticResult field and raises
' property-change notifications between the stages. It then copies maximum and minimum colour
' thresholds from the panel's exceptions onto the matching measures. EnumerateMeasures walks the
' grid and maps each measure unique name to the column names or row indices that show it,
' depending on which axis carries the measures. GetMeasures and SetMiniGraphFromOutside read
' measures through the QueryStaticResult property, so they need a parsed result to work on.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports C1.Win.C1FlexGrid
Imports System.Drawing
Imports System.ComponentModel.Design
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.MiniGraph
Imports GarroTix.Orion
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerStaticReportTableSource
    Inherits CubePlayerStaticReportBaseSource

#Region "                                  Variable declarations                                     "

#End Region

#Region "                               Function Declarations                    "

    ''' <summary>
    ''' An invalid panel only reports a QueryErrors notification carrying the error object; the
    ''' previous result, styles and menu state are left untouched in that branch.
    ''' </summary>
    Protected Overrides Sub ParseQuery(ByRef MyItem As QueryStaticReportPanel)
        If MyItem.IsValidDocument = False Then
            Dim ValError As VirtualErrorInfoBase = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(ErrorTypeEnum.InternalError, ErrorSeverityEnum.Critical, 65535, "The current report/Document is not valid.", "GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportTableSource", "Class:  GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportTableSource" & vbCrLf & _
                                                 "Function: ParseQuery()")
            OnPropertyChanged(PropertyEnum.QueryErrors, ValError)
        Else
            ' The old result is released before a new one is built, so listeners notified below
            ' never see a stale result paired with the new panel.
            If Not mvarQueryStaticResult Is Nothing Then
                mvarQueryStaticResult = Nothing
            End If
            ' Notification order matters to listeners: GridMode1 fires before the result exists,
            ' and ParseCellSet fires after construction but before PrepareDataArray fills the
            ' data.
            OnPropertyChanged(PropertyEnum.GridMode1, Nothing)
            mvarQueryStaticResult = New QueryStaticResult(MyItem)
            OnPropertyChanged(PropertyEnum.ParseCellSet, Nothing)
            mvarQueryStaticResult.PrepareDataArray(MyItem)
            ' Measure styles are prepared before the exception loop below, which adds further
            ' named styles to the same grid style collection.
            PrepareMeasureStyles()
            ' The full-table display menu is disabled every time a new query is parsed; nothing in
            ' this method turns it back on.
            If Not menuTableDisplayFull Is Nothing Then
                menuTableDisplayFull.Enabled = False
            End If
            Try
                ' Each guard ends the method quietly. Exceptions are applied only when the panel
                ' flags them, the new result has measures and the panel's exception list is
                ' non-empty.
                If MyItem Is Nothing Then Exit Sub
                If MyItem.IsExceptionDefined = False Then Exit Sub
                If ((mvarQueryStaticResult.QueryMeasures.Count) = 0) Then Exit Sub
                If MyItem.QueryExceptions Is Nothing Then Exit Sub
                If MyItem.QueryExceptions.Count = 0 Then Exit Sub
                Dim ExcpStyleMax As CellStyle = Nothing
                Dim ExcpStyleMin As CellStyle = Nothing
                ' An exception applies to a measure when its ItemUniqueName equals the measure's
                ' MeasureName exactly (case-sensitive String.Equals). For example, a measure
                ' captioned Sales gets grid styles named "Sales_MAXIMUM" and "Sales_MINIMUM".
                For Each QueryExcp As QueryException In MyItem.QueryExceptions
                    If QueryExcp.IsValidDocument = True Then
                        For Each Measure As QueryMeasure In mvarQueryStaticResult.QueryMeasures
                            If Measure.MeasureName.Equals(QueryExcp.ItemUniqueName) Then
                                ' If adding or parsing the style throws, the half-created style is
                                ' removed and the whole method ends, so later exceptions and
                                ' measures are not processed.
                                Try
                                    ExcpStyleMax = Nothing
                                    ExcpStyleMax = GridQueryResults.Styles.Add(Measure.MeasureCaption & "_MAXIMUM")
                                    ' A style string that does not parse skips this measure; the
                                    ' exceptions after it are still applied.
                                    If ExcpStyleMax.ParseString(QueryExcp.MaxStyle) = False Then
                                        GridQueryResults.Styles.Remove(ExcpStyleMax)
                                        Continue For
                                    End If
                                Catch ex As Exception
                                    If Not ExcpStyleMax Is Nothing Then
                                        GridQueryResults.Styles.Remove(ExcpStyleMax)
                                    End If
                                    Exit Sub
                                End Try
                                Try
                                    ExcpStyleMin = Nothing
                                    ' If the minimum style fails to parse, the maximum style added
                                    ' above stays in the grid's collection, but the measure is not
                                    ' flagged because the assignments below are skipped.
                                    ExcpStyleMin = GridQueryResults.Styles.Add(Measure.MeasureCaption & "_MINIMUM")
                                    If ExcpStyleMin.ParseString(QueryExcp.MinStyle) = False Then
                                        GridQueryResults.Styles.Remove(ExcpStyleMin)
                                        Continue For
                                    End If
                                Catch ex As Exception
                                    If Not ExcpStyleMin Is Nothing Then
                                        GridQueryResults.Styles.Remove(ExcpStyleMin)
                                    End If
                                    Exit Sub
                                End Try
                                ' Only the colours are taken from the parsed styles. The threshold
                                ' values come straight from the exception object.
                                If Not ExcpStyleMax Is Nothing AndAlso Not ExcpStyleMin Is Nothing Then
                                    Measure.IsExceptionDefined = True
                                    Measure.MaximumBackColor = ExcpStyleMax.BackColor
                                    Measure.MaximumForeColor = ExcpStyleMax.ForeColor
                                    Measure.MaximumValue = QueryExcp.MaxValue

                                    Measure.MinimumBackColor = ExcpStyleMin.BackColor
                                    Measure.MinimumForeColor = ExcpStyleMin.ForeColor
                                    Measure.MinimumValue = QueryExcp.MinValue
                                End If
                            End If
                        Next
                    End If
                Next
            Catch ex As Exception
                ' Any other failure in the loop is passed to GarroTix.Utility.Ostalo.E and ends
                ' the method; measures already flagged keep their settings.
                GarroTix.Utility.Ostalo.E(ex)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' MyData is passed on ByRef to the event, so handlers receive the same reference the caller
    ''' passed.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal MyProperty As PropertyEnum, ByRef MyData As Object)
        RaiseEvent PropertyChanged(Me, MyProperty, MyData)
    End Sub

    ''' <summary>
    ''' The caption is a fixed literal, independent of the parsed result.
    ''' </summary>
    Friend Sub SetCaption()
        Me.Caption = "Table"
    End Sub


    ''' <summary>
    ''' Returns MeasureName to MeasureCaption for numeric measures only. When no result or measure
    ''' list exists, it returns an empty dictionary rather than Nothing.
    ''' </summary>
    Public Function GetMeasures() As Dictionary(Of String, String)
        Dim DicMeasures As New Dictionary(Of String, String)
        If Not QueryStaticResult Is Nothing Then
            If Not QueryStaticResult.QueryMeasures Is Nothing Then
                For Each Measure As QueryMeasure In QueryStaticResult.QueryMeasures
                    If Measure.IsNumeric = False Then Continue For
                    DicMeasures.Add(Measure.MeasureName, Measure.MeasureCaption)
                Next
            End If
        End If
        Return DicMeasures
    End Function
    ''' <summary>
    ''' With bJustCreateMeasureMap set to True, only MeasureMap is rebuilt; styles are not prepared
    ''' again and the mini graph is not cleared.
    ''' </summary>
    Public Sub EnumerateMeasures(Optional ByVal bJustCreateMeasureMap As Boolean = False)
        If bJustCreateMeasureMap = False Then
            PrepareMeasureStyles()
            Me.MiniGraph.Clear()
        End If
        MeasureMap.Clear()
        Dim rowcounter, columncounter As Integer
        ' rowcounter and columncounter are the last indices before the trailing sum rows and
        ' columns. For example, 10 columns with 2 sum columns gives 10 - 1 - 2 = 7.
        rowcounter = GridQueryControl.Rows.Count - 1 - QueryStaticResult.SumRowCount
        columncounter = GridQueryControl.Cols.Count - 1 - QueryStaticResult.SumColumnCount

        Dim Index As Integer, MeasureIndex As Integer
        Dim MeasureName As String
        Dim ColName As String
        Dim ValueTag As Object
        Dim uniquename As String
        Try
            MeasureIndex = 0
            MeasuresRow = -1
            Try
                ' Unnamed data columns get a fallback name so they can be stored in MeasureMap.
                ' Here the offset uses this class's FixedColumnCount. For example, with an offset
                ' of 2, unnamed column 5 becomes "SafeIndex_3". Errors while naming are ignored.
                For Fixedindexer As Integer = QueryStaticResult.FixedColumnCount To GridQueryControl.Cols.Count - 1
                    MeasureIndex = Fixedindexer - FixedColumnCount
                    If String.IsNullOrEmpty(GridQueryControl.Cols(Fixedindexer).Name) = True Then
                        GridQueryControl.Cols(Fixedindexer).Name = "SafeIndex_" & MeasureIndex.ToString
                    End If
                Next Fixedindexer
            Catch ex As Exception

            End Try

            ' Without measures, MeasureMap stays empty and MeasuresRow stays -1.
            If QueryStaticResult.QueryMeasures.Count <= 0 Then Exit Sub

            ' Position 0 means the measures lie on the column axis. When the measure sits in the
            ' filter, one measure owns every data column up to columncounter.
            If QueryStaticResult.MeasureAxisPosition = 0 Then
                If QueryStaticResult.MeasureInFilter <> False Then
                    ' The count check above has already passed, so every branch here resolves to
                    ' the first query measure.
                    If Not QueryStaticResult.DefaultQueryMeasure Is Nothing Then
                        If Not QueryStaticResult.DefaultQueryMeasure Is Nothing Then
                            If Not QueryStaticResult.QueryMeasures Is Nothing AndAlso QueryStaticResult.QueryMeasures.Count > 0 Then
                                MeasureName = QueryStaticResult.QueryMeasures(0).MeasureName
                            Else
                                MeasureName = QueryStaticResult.DefaultQueryMeasure.MeasureName
                            End If
                        Else
                            MeasureName = QueryStaticResult.QueryMeasures(0).MeasureName
                        End If
                    Else
                        MeasureName = QueryStaticResult.QueryMeasures(0).MeasureName
                    End If
                    MeasureMap.Add(MeasureName, New List(Of String))
                    For Index = QueryStaticResult.FixedColumnCount To columncounter
                        ColName = GridQueryControl.Cols(Index).Name
                        If Not MeasureMap.ContainsKey(MeasureName) Then MeasureMap.Add(MeasureName, New List(Of String))
                        MeasureMap(MeasureName).Add(ColName)
                    Next
                Else
                    ' Otherwise, the fixed header rows are searched in the last non-sum column for
                    ' a tag whose unique name starts with "[measures].[" (compared in lower case).
                    ' The first such row becomes MeasuresRow.
                    If GridQueryControl.Rows.Fixed > 0 Then
                        For Index = 0 To GridQueryControl.Rows.Fixed - 1
                            ValueTag = GridQueryControl.GetUserData(Index, GridQueryControl.Cols.Count - 1 - QueryStaticResult.SumColumnCount)
                            uniquename = Nothing
                            If TypeOf ValueTag Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                uniquename = DirectCast(ValueTag, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                            ElseIf TypeOf ValueTag Is QueryTableParserLevel Then
                                uniquename = DirectCast(ValueTag, QueryTableParserLevel).UniqueName
                            ElseIf TypeOf ValueTag Is QueryTableParserMember Then
                                uniquename = DirectCast(ValueTag, QueryTableParserMember).UniqueName
                            ElseIf TypeOf valuetag Is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy Then
                                uniquename = DirectCast(ValueTag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName
                            ElseIf TypeOf ValueTag Is QueryStaticReportMember Then
                                uniquename = DirectCast(ValueTag, QueryStaticReportMember).MemberUniqueName
                            End If
                            If uniquename Is Nothing = False Then
                                ''[Measures]
                                If uniquename.ToLower.StartsWith("[measures].[") Then
                                    MeasuresRow = Index
                                    ' Each data column whose header tag is a measure member is
                                    ' listed under that measure. Several columns can therefore
                                    ' share one key, for example the same measure repeated under
                                    ' each year.
                                    For cIndex = QueryStaticResult.FixedColumnCount To columncounter
                                        ValueTag = GridQueryControl.GetUserData(MeasuresRow, cIndex)
                                        If TypeOf ValueTag Is QueryStaticReportMember Then
                                            If DirectCast(ValueTag, QueryStaticReportMember).MemberUniqueName.ToLower.StartsWith("[measures].[") Then
                                                MeasureName = DirectCast(ValueTag, QueryStaticReportMember).MemberUniqueName
                                                ColName = GridQueryControl.Cols(cIndex).Name
                                                If Not MeasureMap.ContainsKey(MeasureName) Then MeasureMap.Add(MeasureName, New List(Of String))
                                                MeasureMap(MeasureName).Add(ColName)
                                            End If
                                        End If
                                    Next cIndex
                                    ' Only the first measures header row is used.
                                    Exit For
                                End If
                            End If
                        Next Index
                    End If
                End If
            ElseIf QueryStaticResult.MeasureAxisPosition = 1 Then
                ' In Total mode, the measure comes from the QueryTableCell tag in the first data
                ' column. Rows with any other tag are left out of the map.
                If DisplayMode = DisplayModeEnum.Total Then
                    For rIndex = QueryStaticResult.FixedRowCount To rowcounter
                        ValueTag = GridQueryControl.GetUserData(rIndex, QueryStaticResult.FixedColumnCount)
                        If TypeOf ValueTag Is QueryTableCell Then
                            Dim CellResult As QueryTableCell = DirectCast(ValueTag, QueryTableCell)
                            Dim MyQueryMeasure As QueryMeasure = CellResult.QueryMeasure
                            MeasureName = MyQueryMeasure.MeasureName
                            If Not MeasureMap.ContainsKey(MeasureName) Then MeasureMap.Add(MeasureName, New List(Of String))
                            DirectCast(GridQueryControl.Rows(rIndex), C1.Win.C1FlexGrid.RowCol).UserData = MeasureName
                            MeasureMap(MeasureName).Add(rIndex.ToString)
                        End If
                    Next
                Else
                    For rIndex = QueryStaticResult.FixedRowCount To rowcounter
                        ' Rows where no measure can be resolved are skipped, so their UserData is
                        ' not set.
                        Dim MyQueryMeasure As QueryMeasure = QueryStaticResult.GetFastQueryMeasure(GridQueryControl, rIndex, QueryStaticResult.FixedColumnCount)
                        If MyQueryMeasure Is Nothing Then
                            Continue For
                        End If

                        MeasureName = MyQueryMeasure.MeasureName
                        If Not MeasureMap.ContainsKey(MeasureName) Then MeasureMap.Add(MeasureName, New List(Of String))
                        DirectCast(GridQueryControl.Rows(rIndex), C1.Win.C1FlexGrid.RowCol).UserData = MeasureName
                        MeasureMap(MeasureName).Add(rIndex.ToString)
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors after the column naming step are passed to Ostalo.E, leaving MeasureMap
            ' filled only up to the failure.
            GarroTix.Utility.Ostalo.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Collects the Display configuration of each measure that has one and passes the list to
    ''' SetMiniGraph with False. Any failure, including in decoding the panel's extended
    ''' configuration text, is swallowed without notice.
    ''' </summary>
    Public Sub SetMiniGraphFromOutside()
        Try
            Dim Cfg As Orion.Configuration.IGenericConfiguration = Orion.Poly.ObjectFromBase64(Me.QueryStaticResult.QueryStaticReportPanel.ExtendedConfigurationElement.InnerText)
            Dim IDisplayMode As Integer = 1
            Dim mcfgs As New List(Of IMiniGraphConfiguration)
            For Each qm As QueryMeasure In Me.QueryStaticResult.QueryMeasures
                If qm.Display Is Nothing = False Then
                    mcfgs.Add(qm.Display)
                End If
            Next
            Me.SetMiniGraph(mcfgs, False)
        Catch
        End Try
    End Sub
#End Region


End Class

End Namespace
