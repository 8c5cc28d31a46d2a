' Renders a query result into the report's flex grid and keeps each measure's mini-graph settings
' in step between the result, the table style and the live graph renderers. The two MiniGraph
' setters write a value onto the measure's Display, make sure the table style has an entry for
' that measure, hand the same Display to it, update every renderer bound to the measure, then
' refresh the grid. The three DisplayCellset methods share one sequence: record the display mode
' in the fields and on the result, raise change notifications, let the result fill the grid, then
' apply the results mode. CheckForNotes sets or clears the title image from the style's
' "DoWeHaveNotes" value.
Option Strict Off
Option Explicit On
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Windows
Imports System.Windows.Forms

Imports c1.Win.C1FlexGrid
Imports c1.win.c1chart

Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Core.Utils.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueueMultiRows

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports GarroTix.Common.Tooltips

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Controls
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Containers
Imports System.ComponentModel
Imports System.Drawing

Imports C1.Win.C1FlexGridPrintable
Imports C1.C1Preview

Imports GarroTix.Controls.ControlBase

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CubePlayerStaticSupplement
Imports GarroTix.Common.Forms
Imports GarroTix.Orion

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerStaticReportTableSource
        Inherits CubePlayerStaticReportBaseSource

#Region "Grid and Features controls"

#Region "Minigraph helper functions"

        ''' <summary>
        ''' Stores cfg under "color_schema" on the measure's Display and pushes it to the matching
        ''' renderers. Any exception, including one from a measure lookup, is passed to Utility.E
        ''' and not rethrown, so the steps after it, including the refresh, are skipped.
        ''' </summary>
        Public Sub MiniGraph_SetSchema(ByVal measureName As String, ByVal cfg As String)
            Try

                Dim graph As GarroTix.MiniGraph.IGraphRenderer = Nothing

                Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = Me.GridQueryControl
                Dim schemaStyles As List(Of String) = Nothing

                Dim style As New QueryMeasureStyle
                Dim m = Me.QueryStaticResult.QueryMeasures(measureName)
                m.Display.SetValue("color_schema", cfg)
                ' copy configuration in 

                If Me.IQueryTableStyle.QueryMeasureStyles(measureName) Is Nothing Then
                    ' A style entry is created only when the table style has none for this
                    ' measure, with caption and unique name taken from the query measure.
                    style = New QueryMeasureStyle
                    style.Caption = m.MeasureCaption
                    style.UniqueName = m.MeasureName
                    style.Display = m.Display
                    Me.IQueryTableStyle.QueryMeasureStyles.Add(style)
                End If

                ' Runs for new and existing entries alike, so an existing style entry also
                ' receives the measure's current Display.
                Me.IQueryTableStyle.QueryMeasureStyles(measureName).Display = m.Display
                Me.IQueryTableStyle.SetMeasureDisplayType(m)
                ' search for visible graphs
                For Each graph In Me.varMiniGraph.Renderers
                    ' Renderers are matched by their "measure" configuration value; renderers for
                    ' other measures keep their schema.
                    If graph.Configuration.GetValue(Of String)("measure") = measureName Then
                        graph.Configuration.SetValue("color_schema", cfg)
                        ' Clearing BufferedImage drops the image held by the renderer, so it does
                        ' not keep showing the picture built with the old schema.
                        graph.BufferedImage = Nothing
                    End If
                Next
                ' The grid is repainted once, after all matching renderers are updated.
                Me.GridQueryControl.Refresh()


            Catch ex As Exception
                GarroTix.Orion.Utility.E(ex)
            End Try

        End Sub



        ''' <summary>
        ''' Same flow as MiniGraph_SetSchema, but cfg is a whole saved graph definition: it goes to
        ''' Display.SavedGraph and each matching renderer reloads itself from the string instead of
        ''' changing one key.
        ''' </summary>
        Public Sub MiniGraph_SetStyle(ByVal measureName As String, ByVal cfg As String)
            Try

                Dim graph As GarroTix.MiniGraph.IGraphRenderer = Nothing

                Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = Me.GridQueryControl
                Dim schemaStyles As List(Of String) = Nothing

                Dim style As New QueryMeasureStyle
                Dim m = Me.QueryStaticResult.QueryMeasures(measureName)

                m.Display.SavedGraph = cfg

                If Me.IQueryTableStyle.QueryMeasureStyles(measureName) Is Nothing Then
                    style = New QueryMeasureStyle
                    style.Caption = m.MeasureCaption
                    style.UniqueName = m.MeasureName
                    style.Display = m.Display
                    Me.IQueryTableStyle.QueryMeasureStyles.Add(style)
                End If

                Me.IQueryTableStyle.QueryMeasureStyles(measureName).Display = m.Display
                Me.IQueryTableStyle.SetMeasureDisplayType(m)

                For Each graph In Me.varMiniGraph.Renderers
                    If graph.Configuration.GetValue(Of String)("measure") = measureName Then
                        ' Unlike the schema setter, BufferedImage is not cleared here; only
                        ' LoadGraphFromString is called.
                        graph.LoadGraphFromString(cfg)
                    End If
                Next
                Me.GridQueryControl.Refresh()

            Catch ex As Exception
                GarroTix.Orion.Utility.E(ex)
            End Try


        End Sub

        ''' <summary>
        ''' Returns the MemberUniqueName of the member stored as user data in the given grid cell,
        ''' or String.Empty when the cell has no user data. DirectCast throws InvalidCastException
        ''' if the user data is of any other type.
        ''' </summary>
        Private Function MiniGraph_SafeGetUserData_MemberUniqueName(ByVal row As Integer, ByVal col As Integer) As String
            Dim obj = Me.GridQueryControl.GetUserData(row, col)
            Dim strRes As String = String.Empty

            If Not obj Is Nothing Then
                strRes = DirectCast(obj, QueryStaticReportMember).MemberUniqueName
            End If

            Return strRes
        End Function

        ''' <summary>
        ''' Exposes the engine whose Renderers both MiniGraph setters loop over; if it is Nothing
        ''' those loops throw and the handler logs the error.
        ''' </summary>
        Public Property MiniGraph() As GarroTix.MiniGraph.MiniGraphEngine
            Get
                Return Me.varMiniGraph
            End Get
            Set(ByVal Value As GarroTix.MiniGraph.MiniGraphEngine)
                Me.varMiniGraph = Value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Falls back to 0 when no query result is loaded, so callers need no null check.
        ''' </summary>
        Public ReadOnly Property FixedColumnCount() As Integer
            Get
                If (Me.QueryStaticResult IsNot Nothing) Then
                    Return Me.QueryStaticResult.FixedColumnCount
                Else
                    Return 0
                End If

            End Get
        End Property

#End Region

#Region "Main display function"

        ''' <summary>
        ''' Full display: grid filled with the 16-pixel OLAP images, then the results mode is
        ''' applied, then the grid is repainted.
        ''' </summary>
        Friend Overrides Sub DisplayCellsetFull()

            'Set display mode
            mvarDisplayMode = DisplayModeEnum.Full
            '(skk) saving display mode for IQueryDisplayMode
            mvarIQueryDisplayMode.QueryDisplayMode = DisplayModeEnum.Full
            ' DisplayMode is raised after the fields change but before the result's own
            ' DisplayMode is set.
            OnPropertyChanged(PropertyEnum.DisplayMode, Nothing)
            mvarQueryStaticResult.DisplayMode = DisplayModeEnum.Full
            OnPropertyChanged(PropertyEnum.GridResultsMode, Nothing)

            ' The result fills the grid itself; the notifications after this point follow the
            ' filled grid.
            mvarQueryStaticResult.DisplayCellset(Me.GridQueryResults, Me.ImageList16Olap)


            OnPropertyChanged(PropertyEnum.GridControl, Nothing)

            OnPropertyChanged(PropertyEnum.ZoomActual, Nothing)

            'Set Results mode
            If Me.mvarResultsMode = GridResultsModeEnum.KPIvalue AndAlso mvarQueryStaticResult.IsKPIdefined Then
                '(skk) saving results mode for IQueryDisplayMode
                mvarQueryStaticResult.SetTableResultsMode(Me.GridQueryResults, GridResultsModeEnum.General, Me.ImageList16KPI, Me.ImageList32KPI)
                ' KPI mode with KPIs defined: the grid is first switched to General and then to
                ' KPIvalue. The If below then takes its Else branch as well.
                mvarQueryStaticResult.SetTableResultsMode(Me.GridQueryResults, Me.mvarResultsMode, Me.ImageList16KPI, Me.ImageList32KPI)
            End If

            If Me.mvarResultsMode <> GridResultsModeEnum.KPIvalue Then
                ' Any non-KPI mode goes through General first; for a mode X the calls are General,
                ' then X.
                mvarQueryStaticResult.SetTableResultsMode(Me.GridQueryResults, GridResultsModeEnum.General, Me.ImageList16KPI, Me.ImageList32KPI)
                mvarQueryStaticResult.SetTableResultsMode(Me.GridQueryResults, Me.mvarResultsMode, Me.ImageList16KPI, Me.ImageList32KPI)
            Else
                ' Reached for KPIvalue whether or not KPIs are defined; exceptions are drawn only
                ' when the result reports them.
                Me.mvarQueryStaticResult.ResultsMode = GridResultsModeEnum.KPIvalue
                If Me.mvarQueryStaticResult.IsExceptionDefined Then
                    Me.mvarQueryStaticResult.DisplayExceptions(Me.GridQueryResults, False)
                End If

            End If
            ' Repaint runs last, after the results mode and exceptions are applied.
            mvarQueryStaticResult.RepaintGrid(Me.GridQueryResults, "")


            OnPropertyChanged(PropertyEnum.DisplayNuance, Nothing)

            Return

        End Sub

        ''' <summary>
        ''' Partial display: same start as the full display, but it ends with fixed column widths
        ''' and a zoom-dependent table style instead of a repaint.
        ''' </summary>
        Friend Overrides Sub DisplayCellsetPartial()

            Dim booResult As Boolean

            'regular
            Try
                booResult = Me.IQueryTableStyle.GetValue(Of Boolean)("bIsOverrideCPSettings")
            Catch ex As Exception
                Dim i As Integer
                i = 438948
            End Try


            'Set display mode
            mvarDisplayMode = DisplayModeEnum.Partial
            '(skk) saving display mode for IQueryDisplayMode
            mvarIQueryDisplayMode.QueryDisplayMode = DisplayModeEnum.Partial
            OnPropertyChanged(PropertyEnum.DisplayMode, Nothing)
            mvarQueryStaticResult.DisplayMode = DisplayModeEnum.Partial
            OnPropertyChanged(PropertyEnum.GridResultsMode, Nothing)
            mvarQueryStaticResult.DisplayCellset(Me.GridQueryResults, Me.ImageList16Olap)

            OnPropertyChanged(PropertyEnum.GridControl, Nothing)

            OnPropertyChanged(PropertyEnum.ZoomActual, Nothing)

            'Set Results mode
            If Me.mvarResultsMode = GridResultsModeEnum.KPIvalue AndAlso mvarQueryStaticResult.IsKPIdefined Then
                '(skk) saving results mode for IQueryDisplayMode

                mvarQueryStaticResult.SetTableResultsMode(Me.GridQueryResults, GridResultsModeEnum.General, Me.ImageList16KPI, Me.ImageList32KPI)
                mvarQueryStaticResult.SetTableResultsMode(Me.GridQueryResults, Me.mvarResultsMode, Me.ImageList16KPI, Me.ImageList32KPI)
            End If
            If Me.mvarResultsMode <> GridResultsModeEnum.KPIvalue Then
                mvarQueryStaticResult.SetTableResultsMode(Me.GridQueryResults, GridResultsModeEnum.General, Me.ImageList16KPI, Me.ImageList32KPI)
                mvarQueryStaticResult.SetTableResultsMode(Me.GridQueryResults, Me.mvarResultsMode, Me.ImageList16KPI, Me.ImageList32KPI)
            Else
                ' Unlike DisplayCellsetFull, KPI mode here applies the General-then-KPIvalue pair
                ' in this branch too and draws no exceptions; with KPIs defined the pair therefore
                ' runs twice.
                Me.mvarQueryStaticResult.ResultsMode = GridResultsModeEnum.KPIvalue
                mvarQueryStaticResult.SetTableResultsMode(Me.GridQueryResults, GridResultsModeEnum.General, Me.ImageList16KPI, Me.ImageList32KPI)
                mvarQueryStaticResult.SetTableResultsMode(Me.GridQueryResults, Me.mvarResultsMode, Me.ImageList16KPI, Me.ImageList32KPI)
            End If
            OnPropertyChanged(PropertyEnum.DisplayNuance, Nothing)

            ' Column widths are fixed only after the results mode has been applied.
            SetTableExtendedTableProperties_SetFixColumnWidth(True)

            ' The table style is applied only when a result exists and ZoomActual is above 0 and
            ' not 1; for example 1.5 calls SetTableStyle_A, while 1, 0 or a missing result leave
            ' the style as it is.
            If Me.QueryStaticResult Is Nothing OrElse Not (Me.QueryStaticResult.ZoomActual > 0) OrElse Me.QueryStaticResult.ZoomActual = 1 Then
            Else
                Me.SetTableStyle_A(Nothing, False)
            End If

        End Sub

        ''' <summary>
        ''' Shows image 119 of ImageList16 on the title when "DoWeHaveNotes" is "YES" in any letter
        ''' case, and clears it when the value is empty or anything else. Any exception is swallowed
        ''' and leaves the title as it was.
        ''' </summary>
        Private Sub CheckForNotes()

            Try
                ' This is an exact type match, so a subclass of
                ' CubePlayerStaticReportMultiDataSource takes the Else branch.
                If Me.Tag IsNot Nothing AndAlso Me.Tag.GetType() Is GetType(CubePlayerStaticReportMultiDataSource) Then
                    Dim source As CubePlayerStaticReportMultiDataSource = DirectCast(Me.Tag, CubePlayerStaticReportMultiDataSource)

                    If Not String.IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("DoWeHaveNotes")) AndAlso Me.IQueryTableStyle.GetValue(Of String)("DoWeHaveNotes").ToUpper() = "YES" Then
                        Me.SHTitle.ImageList = Me.ImageList16
                        Me.SHTitle.Image = Me.ImageList16.Images(119)
                        Me.SHTitle.ImagePositionLeft = True
                    Else
                        Me.SHTitle.Image = Nothing
                        Me.SHTitle.ImageList = Nothing
                        Me.SHTitle.ImagePositionLeft = False
                    End If

                    ' The title is updated first, then the multi-data source runs its own
                    ' CheckForNotes.
                    source.CheckForNotes()
                Else

                    If Not String.IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("DoWeHaveNotes")) AndAlso Me.IQueryTableStyle.GetValue(Of String)("DoWeHaveNotes").ToUpper() = "YES" Then
                        Me.SHTitle.ImageList = Me.ImageList16
                        Me.SHTitle.Image = Me.ImageList16.Images(119)
                        Me.SHTitle.ImagePositionLeft = True
                    Else
                        Me.SHTitle.Image = Nothing
                        Me.SHTitle.ImageList = Nothing
                        Me.SHTitle.ImagePositionLeft = False
                    End If
                End If
            Catch ex As Exception
            End Try

        End Sub
        ''' <summary>
        ''' Simple display: the same sequence as the partial display, but the grid is filled without
        ''' an image list and is repainted at the end.
        ''' </summary>
        Friend Overrides Sub DisplayCellsetSimple()

            'Set display mode
            mvarDisplayMode = DisplayModeEnum.Simple
            '(skk) saving display mode for IQueryDisplayMode
            mvarIQueryDisplayMode.QueryDisplayMode = DisplayModeEnum.Simple
            OnPropertyChanged(PropertyEnum.DisplayMode, Nothing)
            mvarQueryStaticResult.DisplayMode = DisplayModeEnum.Simple
            OnPropertyChanged(PropertyEnum.GridResultsMode, Nothing)
            ' Nothing is passed as the image list, so the grid is filled without the OLAP images
            ' the other modes pass.
            mvarQueryStaticResult.DisplayCellset(Me.GridQueryResults, Nothing)

            OnPropertyChanged(PropertyEnum.GridControl, Nothing)

            OnPropertyChanged(PropertyEnum.ZoomActual, Nothing)

            'Set Results mode
            If Me.mvarResultsMode = GridResultsModeEnum.KPIvalue AndAlso mvarQueryStaticResult.IsKPIdefined Then
                '(skk) saving results mode for IQueryDisplayMode

                mvarQueryStaticResult.SetTableResultsMode(Me.GridQueryResults, GridResultsModeEnum.General, Me.ImageList16KPI, Me.ImageList32KPI)
                mvarQueryStaticResult.SetTableResultsMode(Me.GridQueryResults, Me.mvarResultsMode, Me.ImageList16KPI, Me.ImageList32KPI)
            End If
            If Me.mvarResultsMode <> GridResultsModeEnum.KPIvalue Then
                mvarQueryStaticResult.SetTableResultsMode(Me.GridQueryResults, GridResultsModeEnum.General, Me.ImageList16KPI, Me.ImageList32KPI)
                mvarQueryStaticResult.SetTableResultsMode(Me.GridQueryResults, Me.mvarResultsMode, Me.ImageList16KPI, Me.ImageList32KPI)
            Else
                Me.mvarQueryStaticResult.ResultsMode = GridResultsModeEnum.KPIvalue
                mvarQueryStaticResult.SetTableResultsMode(Me.GridQueryResults, GridResultsModeEnum.General, Me.ImageList16KPI, Me.ImageList32KPI)
                mvarQueryStaticResult.SetTableResultsMode(Me.GridQueryResults, Me.mvarResultsMode, Me.ImageList16KPI, Me.ImageList32KPI)
            End If

            ' Here the zoom style is applied before the repaint, so the repaint shows the zoomed
            ' style.
            If Me.QueryStaticResult Is Nothing OrElse Not (Me.QueryStaticResult.ZoomActual > 0) OrElse Me.QueryStaticResult.ZoomActual = 1 Then
            Else
                Me.SetTableStyle_A(Nothing, False)
            End If

            mvarQueryStaticResult.RepaintGrid(Me.GridQueryResults, "")


            OnPropertyChanged(PropertyEnum.DisplayNuance, Nothing)

            ' Column widths are fixed last, after the repaint and the DisplayNuance notification.
            Me.SetTableExtendedTableProperties_SetFixColumnWidth(True)
        End Sub

#End Region

    End Class

End Namespace
