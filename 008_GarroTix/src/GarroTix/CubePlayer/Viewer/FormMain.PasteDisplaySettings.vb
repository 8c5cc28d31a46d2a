' Copies the display configuration of one QueryDesigner onto the form's qedd designer: table and
' header styles, total and statistic styles, header lengths, chart options, query exceptions, item
' comments, measure and chart style XML, and panel layout. The settings are applied in groups. The
' chart group, the comment and style XML group, and the panel group each sit in their own Try. A
' failure inside one of those groups drops the rest of that group without stopping the copy.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization, GarroTix.Orion.Applications.IApplication, GarroTix.Orion.Core.IParticle

#Region "Private Methods"

#Region "DDDesigner Methods"
    ''' <summary>
    ''' Overwrites qedd's settings with values read from MySource, one property at a time. Anything
    ''' not listed here keeps the value qedd already had. IncludeExceptions defaults to True, so a
    ''' caller must pass False to keep qedd's own exception set.
    ''' </summary>
    Private Sub Paste(ByRef MySource As QueryDesigner, Optional ByVal MyIncludeDef As Boolean = False, Optional ByVal IncludeExceptions As Boolean = True)
        ' These mode and style assignments run outside any Try. An exception here reaches the
        ' caller and leaves qedd partly updated, with the earlier properties already copied.
        qedd.QueryDisplayMode = MySource.QueryDisplayMode
        qedd.QueryTableResultsMode = MySource.QueryTableResultsMode
        qedd.QueryTableRowHeaderStyle = MySource.QueryTableRowHeaderStyle
        qedd.QueryTableColumnHeaderStyle = MySource.QueryTableColumnHeaderStyle
        qedd.QueryTableExtraRowHeaderStyle = MySource.QueryTableExtraRowHeaderStyle
        qedd.QueryTableExtraColumnHeaderStyle = MySource.QueryTableExtraColumnHeaderStyle
        qedd.QueryTableDataStyle = MySource.QueryTableDataStyle
        qedd.QueryTableEmptyAreaStyle = MySource.QueryTableEmptyAreaStyle
        qedd.QuerySumsRightStyle = MySource.QuerySumsRightStyle
        qedd.QuerySumsBottomStyle = MySource.QuerySumsBottomStyle
        qedd.QuerySumsRightBottomStyle = MySource.QuerySumsRightBottomStyle
        qedd.QueryPercentInSetRightStyle = MySource.QueryPercentInSetRightStyle
        qedd.QueryPercentInSetBottomStyle = MySource.QueryPercentInSetBottomStyle
        qedd.QueryPercentInSetRightBottomStyle = MySource.QueryPercentInSetRightBottomStyle
        qedd.QueryPercentInSeriesRightStyle = MySource.QueryPercentInSeriesRightStyle
        qedd.QueryPercentInSeriesBottomStyle = MySource.QueryPercentInSeriesBottomStyle
        qedd.QueryPercentInSeriesRightBottomStyle = MySource.QueryPercentInSeriesRightBottomStyle
        qedd.QueryMaxStyle = MySource.QueryMaxStyle
        qedd.QueryMinStyle = MySource.QueryMinStyle
        qedd.QueryAverageRightStyle = MySource.QueryAverageRightStyle
        qedd.QueryAverageBottomStyle = MySource.QueryAverageBottomStyle
        qedd.QueryAverageRightBottomStyle = MySource.QueryAverageRightBottomStyle
        qedd.QueryRankRightStyle = MySource.QueryRankRightStyle
        qedd.QueryRankBottomStyle = MySource.QueryRankBottomStyle
        qedd.QueryRankRightBottomStyle = MySource.QueryRankRightBottomStyle
        qedd.QueryDifferenceRightStyle = MySource.QueryDifferenceRightStyle
        qedd.QueryDifferenceBottomStyle = MySource.QueryDifferenceBottomStyle
        qedd.QueryDifferenceRightBottomStyle = MySource.QueryDifferenceRightBottomStyle
        qedd.QuerySubtotalStyle = MySource.QuerySubtotalStyle

        ' Header lengths are copied after the styles and are also unguarded.
        qedd.QueryTableRowHeaderLength = MySource.QueryTableRowHeaderLength
        qedd.QueryTableColumnHeaderLength = MySource.QueryTableColumnHeaderLength

        ' Chart settings share one guarded block whose Catch discards the exception. Assignments
        ' after the failing one are skipped: if ShowLegend throws, ShowLabels through ShowLabelsY
        ' keep qedd's old values.
        Try
            qedd.QueryGraph2DType = MySource.QueryGraph2DType
            qedd.ShowLegend = MySource.ShowLegend
            qedd.ShowLabels = MySource.ShowLabels
            qedd.ShowInverted = MySource.ShowInverted
            qedd.ShowOutline = MySource.ShowOutline
            qedd.ShowStacked = MySource.ShowStacked
            qedd.DrawGradient = MySource.DrawGradient
            qedd.DrawHatched = MySource.DrawHatched
            qedd.GridLinesAxisX = MySource.GridLinesAxisX
            qedd.GridLinesAxisY = MySource.GridLinesAxisY
            qedd.AxisXReversed = MySource.AxisXReversed
            qedd.AxisXVisible = MySource.AxisXVisible
            qedd.AxisYReversed = MySource.AxisYReversed
            qedd.AxisYVisible = MySource.AxisYVisible
            qedd.Show3D = MySource.Show3D
            qedd.Show3DDepth = MySource.Show3DDepth
            qedd.Show3DElevation = MySource.Show3DElevation
            qedd.Show3DRotation = MySource.Show3DRotation
            qedd.Show3DShading = MySource.Show3DShading
            qedd.ClusterOverlap = MySource.ClusterOverlap
            qedd.ClusterWidth = MySource.ClusterWidth
            qedd.Offset = MySource.Offset
            qedd.LastMeasure = MySource.LastMeasure
            qedd.SchemaName = MySource.SchemaName
            qedd.ShowLabelsX = MySource.ShowLabelsX
            qedd.ShowLabelsY = MySource.ShowLabelsY
        Catch ex As Exception
        End Try

        ' Exception definitions are transferred as inner XML text. This call is outside any Try,
        ' so a failure here is not swallowed. It ends the copy before comments, style XML and
        ' panel settings are applied.
        If IncludeExceptions Then qedd.SetQueryExceptionsInnerXML(MySource.GetQueryExceptionsInnerXML)
        ' Comments and both style XML copies share one guard, so a failure on ItemComments also
        ' skips the measure and chart style XML.
        Try
            qedd.ItemComments = MySource.ItemComments
            qedd.SetMeasuresStyleInnerXML(MySource.GetMeasuresStyleInnerXML)
            qedd.SetGraph2DStyleInnerXML(MySource.GetGraph2DStyleInnerXML)
        Catch ex As Exception
        End Try


        Try
        Catch ex As Exception
        End Try

        ' Panel direction and lag have their own guard, so they are still copied when the chart or
        ' style blocks fail.
        Try
            qedd.PanelDirection = MySource.PanelDirection
            qedd.PanelLag = MySource.PanelLag
        Catch ex As Exception
        End Try

    End Sub
#End Region

#End Region

End Class
End Namespace
