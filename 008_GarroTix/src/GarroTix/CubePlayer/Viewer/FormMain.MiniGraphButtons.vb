' Ribbon handlers that configure the small per-measure graphs drawn in the cube result grid. Each
' handler takes the measure name from the ribbon group's Tag. Most of them open
' FrmMiniGraphConfiguration, then gather the Display configuration of every measure that has one,
' with the edited measure first, and pass that list to MiniGraph_Set. For static reports
' MiniGraph_Set hands the list to MiniGraph_Set_Static. Otherwise it rebuilds every measure and
' style display, gives all measures one common height and pushes the configurations to the table
' source. The field bSamoRendaj carries the dialog's bSamoRenderiraj choice forward until a
' SetMiniGraph call uses it and clears it.
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Common.ErrorInfo.ConnectorsMSOlap80
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Applications
Imports GarroTix.Orion
Imports GarroTix.Utility.Documents
Imports GarroTix.MiniGraph
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Ribbon
Imports GarroTix.Controls

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits MainFormBase
    Implements ILocalization, IApplication, IParticle

#Region "Fields"


    ''' <summary>
    ''' Set only by the static dialog handler. MiniGraph_Set and MiniGraph_Set_USE_MEMBERS pass it
    ''' to SetMiniGraph and reset it to False right after, so it affects a single render. In
    ''' DoNotShowPivot mode that reset is skipped and the value carries over to the next call.
    ''' </summary>
    Private bSamoRendaj As Boolean

#End Region

#Region "MiniGraphButtons"

#Region "Static"
    ''' <summary>
    ''' Opens the mini graph dialog for one measure of a single- or multi-source static report,
    ''' using the server, database and cube of its report panel. On OK it gives that measure's
    ''' height settings to every measure and reapplies all mini graphs.
    ''' </summary>
    Private Sub MiniGraph_DialogLauncherClick1_Static(ByVal sender As System.Object, ByVal e As System.EventArgs, ByVal tipoperacije As String)
        Dim rprt As QueryStaticReportPanel

        Dim myCubePlayerResultsTableSource As CubePlayerStaticReportTableSource
        ' The report panel comes from QueryStaticResult for single-source documents and from the
        ' table source's Tag for multi-source documents; any other active document is ignored.
        If TypeOf ActiveDocument Is FormQueryStaticReportSingleSource Then
            myCubePlayerResultsTableSource = DirectCast(ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource
            If myCubePlayerResultsTableSource.QueryStaticResult IsNot Nothing Then
                rprt = myCubePlayerResultsTableSource.QueryStaticResult.QueryStaticReportPanel
            End If
        ElseIf TypeOf ActiveDocument Is FormQueryStaticReportMultiSource Then
            myCubePlayerResultsTableSource = DirectCast(ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource
            ' When Tag is Nothing, rprt is never assigned and the Nothing check below ends the
            ' handler.
            If myCubePlayerResultsTableSource.Tag IsNot Nothing Then
                If DirectCast(myCubePlayerResultsTableSource.Tag, CubePlayerStaticReportMultiDataSource) IsNot Nothing Then
                    rprt = DirectCast(myCubePlayerResultsTableSource.Tag, CubePlayerStaticReportMultiDataSource).QueryStaticReportPanel
                Else
                    Exit Sub
                End If
            End If

        Else
            Exit Sub
        End If

        If rprt Is Nothing Then
            Exit Sub
        End If

        Dim gb As RibbonButton = DirectCast(sender, RibbonButton)
        Dim gr As RibbonGroup = DirectCast(gb.Parent, RibbonGroup)
        ' Each measure's ribbon group stores the measure name in its Tag; the name is the key into
        ' QueryMeasures below.
        Dim mesurename As String = gr.Tag.ToString
        Dim clist As New Generic.List(Of IMiniGraphConfiguration)

        Dim querymes = myCubePlayerResultsTableSource.QueryStaticResult.QueryMeasures(mesurename)
        Dim measureDisplay = querymes.Display

        Dim manualcngs As Boolean = False
        Dim renderer As IGraphRenderer = Nothing
        ' Takes the first existing renderer whose "measure" setting equals this measure and builds
        ' a fresh renderer from its configuration. If none matches, the dialog receives Nothing.
        For Each [const] As IGraphRenderer In myCubePlayerResultsTableSource.MiniGraph.Renderers
            If [const].Configuration.GetValue(Of String)("measure") = querymes.MeasureName Then
                renderer = myCubePlayerResultsTableSource.MiniGraph.CreateRenderer([const].Configuration)
                Exit For
            End If
        Next
        Try
            Dim frm As New FrmMiniGraphConfiguration(Nothing, myCubePlayerResultsTableSource, renderer, measureDisplay, querymes.FormatString, "", MainForm, rprt.ServerName, rprt.DatabaseName, rprt.CubeName)
            Dim setchanges As Boolean = False
            Dim samoRender As Boolean = False
            Dim rr As System.Windows.Forms.DialogResult = Windows.Forms.DialogResult.Cancel
            rr = frm.ShowDialog(Me)
            ' A change to the dialog's defaults reloads the whole document and skips the rest,
            ' including the status bar reset at the end.
            If frm.MGDefaultsSettings_Chganged Then
                RefreshActiveDocument()
                Exit Sub
            End If
            ' Cancel leaves setchanges False, so nothing is applied and bSamoRendaj keeps its
            ' previous value.
            If rr = Windows.Forms.DialogResult.OK AndAlso frm.bSamoRenderiraj Then
                setchanges = True
                samoRender = True
                bSamoRendaj = True
            ElseIf rr = Windows.Forms.DialogResult.OK AndAlso Not frm.bSamoRenderiraj Then
                setchanges = True
                bSamoRendaj = False
            End If
            If setchanges Then
                ' The edited measure's display is added first, so it heads the list given to
                ' MiniGraph_Set.
                querymes.Display = measureDisplay
                clist.Add(measureDisplay)
                ' Height counts only when manual_hight is set. For example, hight 40 with
                ' manual_hight True gives every measure 40/True, while manual_hight False gives
                ' every measure 0/False.
                Dim heightchange As Decimal = querymes.Display.GetValue(Of Decimal)("hight")
                manualcngs = querymes.Display.GetValue(Of Boolean)("manual_hight")
                If Not manualcngs Then
                    heightchange = 0
                End If
                MiniGraph_SetMenuState(mesurename, measureDisplay)
                ' Adds the other measures that already have a display; measures with no display
                ' get no mini graph.
                For Each measur As QueryMeasure In myCubePlayerResultsTableSource.QueryStaticResult.QueryMeasures
                    If measur.MeasureName <> mesurename Then
                        If measur.Display IsNot Nothing Then
                            clist.Add(measur.Display)
                        End If
                    End If
                Next
                ' The height pair is written to every display, the edited one included, before
                ' MiniGraph_Set receives the list.
                For Each measur As QueryMeasure In myCubePlayerResultsTableSource.QueryStaticResult.QueryMeasures
                    If measur.Display IsNot Nothing Then
                        measur.Display.SetValue("manual_hight", manualcngs)
                        measur.Display.SetValue("hight", heightchange)
                    End If
                Next
                MiniGraph_Set(clist)
            End If
            MainForm.StatusBarSetPanelStatusOFF()

        Catch ex As Exception
            Orion.Utility.E(ex)
        End Try

    End Sub
#End Region


    ''' <summary>
    ''' Reapplies the current mini graph displays of the active non-static result without opening a
    ''' dialog. samoRender is always True, so the branch always runs.
    ''' </summary>
    Private Sub MiniGraph_DefaultLauncherClick(ByVal sender As System.Object, ByVal e As System.EventArgs, ByVal tipoperacije As String)
        Dim clist As New Generic.List(Of IMiniGraphConfiguration)
        Try
            Dim setchanges As Boolean = False
            Dim heightchange As Boolean = False
            Dim samoRender As Boolean = True
            If samoRender Then
                Dim mesurename = "Nema Me"
                For Each measur As QueryMeasure In DirectCast(ActiveCubePlayerResultsTableSource, CubePlayerResultsTableSource).QueryTableResult.QueryMeasures
                    ' Skips only a measure whose name equals the fixed string above; every other
                    ' measure that has a display is collected.
                    If measur.MeasureName <> mesurename Then
                        If measur.Display IsNot Nothing Then
                            clist.Add(measur.Display)
                        End If
                    End If
                Next
                MiniGraph_Set(clist)

            End If

            MainForm.StatusBarSetPanelStatusOFF()

        Catch ex As Exception
            Orion.Utility.E(ex)
        End Try
    End Sub

    Private Property SamoRendaj As Boolean
        Get
            Return bSamoRendaj
        End Get
        Set(value As Boolean)
            bSamoRendaj = value
        End Set
    End Property

    ''' <summary>
    ''' Gallery handler: the chosen gallery item becomes the measure's graph type, and the dialog
    ''' opens with that item's Tag. Unlike the static handler, no height is copied here, because
    ''' MiniGraph_Set recomputes it.
    ''' </summary>
    Private Sub MiniGraph_GetSet_Proba(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim gb As RibbonGallery = DirectCast(sender, RibbonGallery)
        Dim mesurename As String = gb.Group.Tag.ToString
        Dim clist As New Generic.List(Of IMiniGraphConfiguration)

        ' This lookup is outside the Try, so an error here is not passed to Orion.Utility.E.
        Dim querymes = DirectCast(ActiveCubePlayerResultsTableSource, CubePlayerResultsTableSource).QueryTableResult.QueryMeasures(mesurename)
        Dim measureDisplay = querymes.Display
        Try
            ' The gallery's item order must match the MiniGraphType enum order, because the
            ' selected index is cast straight to it. The new type is set before the dialog opens,
            ' and nothing here undoes it on Cancel.
            measureDisplay.MiniGraphType = CType(gb.SelectedIndex, MiniGraphType)

            Dim renderer As IGraphRenderer = Nothing
            For Each [const] As IGraphRenderer In DirectCast(ActiveCubePlayerResultsTableSource, CubePlayerResultsTableSource).MiniGraph.Renderers
                If [const].Configuration.GetValue(Of String)("measure") = querymes.MeasureName Then
                    renderer = DirectCast(ActiveCubePlayerResultsTableSource, CubePlayerResultsTableSource).MiniGraph.CreateRenderer([const].Configuration)
                    Exit For
                End If
            Next

            Dim frm As FrmMiniGraphConfiguration
            ' The dialog receives the table source as its first argument and empty server,
            ' database and cube names, unlike the static handler, which passes the report panel's
            ' values.
            frm = New FrmMiniGraphConfiguration(ActiveCubePlayerResultsTableSource, Nothing, renderer, measureDisplay, querymes.FormatString, CStr(DirectCast(gb.SelectedItem, RibbonItem).Tag), Nothing, "", "", "")
            If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                querymes.Display = measureDisplay
                clist.Add(measureDisplay)
                MiniGraph_SetMenuState(mesurename, measureDisplay)
                For Each measur As QueryMeasure In DirectCast(ActiveCubePlayerResultsTableSource, CubePlayerResultsTableSource).QueryTableResult.QueryMeasures
                    If measur.MeasureName <> mesurename Then
                        If measur.Display IsNot Nothing Then
                            clist.Add(measur.Display)
                        End If
                    End If
                Next
                MiniGraph_Set(clist)
            End If
        Catch ex As Exception
            Orion.Utility.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Toggle handler for the merge and option buttons of a measure's ribbon group. Every toggle
    ''' needs a non-null Tag, and its group needs one too.
    ''' </summary>
    Private Sub MiniGraph_PressedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim gb As RibbonToggleButton = DirectCast(sender, RibbonToggleButton)
        Dim gr As RibbonGroup = DirectCast(gb.Parent, RibbonGroup)
        ' Toggles on a disabled button, or in a disabled group, are ignored.
        If gb.Group.Enabled = False Or gb.Enabled = False Then
            Exit Sub
        End If
        Dim MesureName As String = gb.Group.Tag.ToString
        Dim tag As String = gb.Tag.ToString
        ' The three merge tags go to MiniGraph_ToggleMerge unchanged.
        If tag = "columns" Then
            MiniGraph_ToggleMerge(MesureName, "columns")
        ElseIf tag = "rows" Then
            MiniGraph_ToggleMerge(MesureName, "rows")
        ElseIf tag = "rows and columns" Then
            MiniGraph_ToggleMerge(MesureName, "rows and columns")
        ElseIf tag = "inverted" Then
            MiniGraph_Reconfigure(MesureName, True, "")
        ElseIf tag = "stacked" Then
            MiniGraph_Reconfigure(MesureName, True, "")
        Else
            MiniGraph_Reconfigure(MesureName, True, "")
        End If
    End Sub


    ''' <summary>
    ''' Replaces all measure displays with configs, which carry measure names under the "measure"
    ''' key. A measure absent from configs ends up with no display.
    ''' </summary>
    Public Sub MiniGraph_Set(ByVal configs As Generic.List(Of IMiniGraphConfiguration))
        If MG_Use_Members Then
        End If

        ' Static reports take a separate path, and nothing below runs for them.
        If IsItStatic Then
            MiniGraph_Set_Static(configs)
            Exit Sub
        End If

        With ActiveCubePlayerResultsTableSource

            ' Clears every measure and style display first, so only measures named in configs keep
            ' a mini graph afterwards.
            For Each qm As QueryMeasure In DirectCast(.QueryTableResult, QueryResult).QueryMeasures
                qm.Display = Nothing
            Next

            For Each qm As QueryMeasureStyle In .IQueryTableStyle.QueryMeasureStyles
                qm.Display = Nothing
            Next

            Dim mesname As String
            Dim mesqm As QueryMeasure
            Dim mesqms As QueryMeasureStyle
            Dim max As Decimal = 0
            Dim maxa As Decimal = 0
            Dim heightchange As Boolean = False
            ' If configs names the same measure twice, the later entry wins, but both count toward
            ' the maximum height.
            For Each z As IMiniGraphConfiguration In configs
                mesname = z.GetValue(Of String)("measure")
                mesqm = DirectCast(.QueryTableResult, QueryResult).QueryMeasures(mesname)
                mesqms = .IQueryTableStyle.QueryMeasureStyles(mesname)
                mesqm.Display = z
                If mesqms Is Nothing Then
                    mesqms = New QueryMeasureStyle
                    mesqms.Caption = mesqm.MeasureCaption
                    mesqms.UniqueName = mesqm.MeasureName
                    mesqms.Display = z
                Else
                    mesqms.Display = z
                End If
                ' Keeps the largest "hight" and marks a manual height once any value exceeds 0.
                ' For example, heights 20, 35 and 0 give maxa 35 and heightchange True; all zeros
                ' give 0 and False.
                If z.GetValue(Of Decimal)("hight") > maxa Then
                    maxa = z.GetValue(Of Decimal)("hight")
                    heightchange = True
                End If
                .IQueryTableStyle.SetMeasureDisplayType(mesqm)

            Next

            ' Every displayed measure gets the same height, so all mini graphs share one size.
            For Each qm As QueryMeasure In DirectCast(.QueryTableResult, QueryResult).QueryMeasures
                If qm.Display IsNot Nothing Then
                    qm.Display.SetValue("hight", maxa)
                    qm.Display.SetValue("manual_hight", heightchange)
                End If
            Next

            ' With the pivot hidden, nothing is rendered, and bSamoRendaj is not cleared.
            If DirectCast(.QueryTableResult, QueryResult).DisplayMode <> DisplayModeEnum.DoNotShowPivot Then
                ' The frozen column count is saved before SetMiniGraph and written back after it.
                Dim cnt_F_Cols As Integer = DirectCast(.GridQueryControl, C1FlexGrid).Cols.Frozen
                .SetMiniGraph(configs, bSamoRendaj)
                bSamoRendaj = False
                DirectCast(.GridQueryControl, C1FlexGrid).Cols.Frozen = cnt_F_Cols
            End If

        End With
    End Sub

    ''' <summary>
    ''' Same display rebuild and height equalising as the non-static path of MiniGraph_Set, but it
    ''' has no static branch and does not restore frozen columns.
    ''' </summary>
    Private Sub MiniGraph_Set_USE_MEMBERS(ByVal configs As Generic.List(Of IMiniGraphConfiguration))
        With ActiveCubePlayerResultsTableSource

            For Each qm As QueryMeasure In DirectCast(.QueryTableResult, QueryResult).QueryMeasures
                qm.Display = Nothing
            Next

            For Each qm As QueryMeasureStyle In .IQueryTableStyle.QueryMeasureStyles
                qm.Display = Nothing
            Next

            Dim mesname As String
            Dim mesqm As QueryMeasure
            Dim mesqms As QueryMeasureStyle
            Dim max As Decimal = 0
            Dim maxa As Decimal = 0
            Dim heightchange As Boolean = False
            For Each z As IMiniGraphConfiguration In configs
                mesname = z.GetValue(Of String)("measure")
                mesqm = DirectCast(.QueryTableResult, QueryResult).QueryMeasures(mesname)
                mesqms = .IQueryTableStyle.QueryMeasureStyles(mesname)
                mesqm.Display = z
                If mesqms Is Nothing Then
                    mesqms = New QueryMeasureStyle
                    mesqms.Caption = mesqm.MeasureCaption
                    mesqms.UniqueName = mesqm.MeasureName
                    mesqms.Display = z
                Else
                    mesqms.Display = z
                End If
                If z.GetValue(Of Decimal)("hight") > maxa Then
                    maxa = z.GetValue(Of Decimal)("hight")
                    heightchange = True
                End If
                .IQueryTableStyle.SetMeasureDisplayType(mesqm)

            Next

            For Each qm As QueryMeasure In DirectCast(.QueryTableResult, QueryResult).QueryMeasures
                If qm.Display IsNot Nothing Then
                    qm.Display.SetValue("hight", maxa)
                    qm.Display.SetValue("manual_hight", heightchange)
                End If
            Next
            If DirectCast(.QueryTableResult, QueryResult).DisplayMode <> DisplayModeEnum.DoNotShowPivot Then
                .SetMiniGraph(configs, bSamoRendaj)
                bSamoRendaj = False
            End If
        End With
    End Sub



#End Region

End Class
End Namespace
