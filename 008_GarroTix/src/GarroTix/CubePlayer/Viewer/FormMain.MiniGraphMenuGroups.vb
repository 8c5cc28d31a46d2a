Imports C1.Win.C1Ribbon
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.MiniGraph

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Implements GarroTix.Orion.Applications.IAppDoc

    ''' <summary>
    ''' A drill-through asked for from a query editor's results runs as RunDrillThrough.
    ''' </summary>
    Friend Sub RunActionAsDrillThrough(ByRef MyAction As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action, ByVal QEditor As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor, Optional ByVal IsItFromOutside As Boolean = False)
        RunDrillThrough(MyAction, QEditor, IsItFromOutside)
    End Sub

    ''' <summary>
    ''' A drill-through with no query document behind it (a table outside a form).
    ''' </summary>
    Friend Sub RunActionAsDrillThrough(ByRef MyAction As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action)
        RunActionAsDrillThrough(MyAction, CType(Nothing, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner), False)
    End Sub

End Class
End Namespace

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain

    ''' <summary>
    ''' True while the language kept in the configuration is not the one the form shows, so the
    ''' first activation applies it through the language menu handlers.
    ''' </summary>
    Private ReadOnly Property IsFirstTime() As Boolean
        Get
            Return mvarCPConfiguration IsNot Nothing AndAlso mvarCPConfiguration.SelectedLanguage <> mvarSelectedLanguage
        End Get
    End Property

#Region "Mini graph menu"

    ''' <summary>
    ''' The chart types a measure's gallery offers, in gallery order (item 1 is "bar", as
    ''' MiniGraph_LoadSettings expects). Each item's Tag is the type name the configurators read.
    ''' </summary>
    Private Shared ReadOnly MiniGraph_GraphTypes As String() = {"numeric", "bar", "bar_stacked", "bar_horizontal", "line", "area", "data_bar", "data_bar_percent", "pin"}

    ''' <summary>
    ''' Adds one group for a measure to the measures tab, tagged with the measure's unique name and
    ''' laid out as MiniGraph_SetMenuState and the FromMenu builders read it: 0 the chart type
    ''' gallery, 1 a separator, 2 to 7 the toggles (min/max Y, merge rows, merge columns, stack,
    ''' invert, grayscale), 8 to 10 the settings, schema and defaults buttons.
    ''' </summary>
    Public Sub MiniGraph_CreateMenuGroup(ByVal measureCaption As String, ByVal measureName As String)
        Dim group As New RibbonGroup(measureCaption)
        group.Tag = measureName
        Dim gallery As New RibbonGallery()
        gallery.Text = My.Resources.CubePlayerLocalization.Z00069_MG_Type
        For Each graphType As String In MiniGraph_GraphTypes
            gallery.Items.Add(New RibbonButton(graphType) With {.Tag = graphType})
        Next
        AddHandler gallery.SelectedIndexChanged, AddressOf MiniGraph_MenuGaleryIndexChanged
        group.Items.Add(gallery)
        group.Items.Add(New RibbonSeparator())
        For Each toggle As String() In New String()() {New String() {"Min / max Y", "min_max_y"}, New String() {"Merge rows", "rows"}, New String() {"Merge columns", "columns"}, New String() {"Stack", "stacked"}, New String() {"Invert", "inverted"}, New String() {"Grayscale", "grayscale"}}
            Dim button As New RibbonToggleButton() With {.Text = toggle(0), .Tag = toggle(1)}
            AddHandler button.PressedChanged, AddressOf MiniGraph_PressedChanged
            group.Items.Add(button)
        Next
        For Each action As String() In New String()() {New String() {"Settings", "load_settings"}, New String() {"Schema", "load_schema"}, New String() {"Defaults", "defaults"}}
            Dim button As New RibbonButton(action(0)) With {.Tag = action(1)}
            AddHandler button.Click, AddressOf MiniGraph_ButtonClick
            group.Items.Add(button)
        Next
        RTMeasures.Groups.Add(group)
    End Sub

    ''' <summary>
    ''' Static reports use the same group: its handlers send them on to the _Static methods.
    ''' </summary>
    Public Sub MiniGraph_CreateMenuGroup_Static(ByVal measureCaption As String, ByVal measureName As String)
        MiniGraph_CreateMenuGroup(measureCaption, measureName)
    End Sub

    ''' <summary>
    ''' The table source of the active static report (single or multi source); Nothing otherwise.
    ''' </summary>
    Private Function MiniGraph_ActiveStaticSource() As CubePlayerStaticReportTableSource
        If TypeOf ActiveDocument Is FormQueryStaticReportSingleSource Then
            Return DirectCast(ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource
        ElseIf TypeOf ActiveDocument Is FormQueryStaticReportMultiSource Then
            Return DirectCast(ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The settings button of a measure group: opens the chart settings dialog for that measure of
    ''' the active result and applies the result to all measures. Static reports take the _Static
    ''' path.
    ''' </summary>
    Private Sub MiniGraph_DialogLauncherClick1(ByVal sender As System.Object, ByVal e As System.EventArgs, ByVal tipoperacije As String)
        If IsItStatic Then
            MiniGraph_DialogLauncherClick1_Static(sender, e, tipoperacije)
            Return
        End If
        Dim source As CubePlayerResultsTableSource = ActiveCubePlayerResultsTableSource
        If source Is Nothing Then Return
        Dim mesurename As String = DirectCast(sender, RibbonItem).Group.Tag.ToString
        Dim querymes As QueryMeasure = DirectCast(source.QueryTableResult, QueryResult).QueryMeasures(mesurename)
        Dim measureDisplay As IMiniGraphConfiguration = querymes.Display
        Dim renderer As IGraphRenderer = Nothing
        For Each [const] As IGraphRenderer In source.MiniGraph.Renderers
            If [const].Configuration.GetValue(Of String)("measure") = querymes.MeasureName Then
                renderer = source.MiniGraph.CreateRenderer([const].Configuration)
                Exit For
            End If
        Next
        Try
            Dim frm As New FrmMiniGraphConfiguration(source, Nothing, renderer, measureDisplay, querymes.FormatString, "", MainForm)
            Dim rr As System.Windows.Forms.DialogResult = frm.ShowDialog(Me)
            If frm.MGDefaultsSettings_Chganged Then
                RefreshActiveDocument()
                Exit Sub
            End If
            If rr = Windows.Forms.DialogResult.OK Then
                bSamoRendaj = frm.bSamoRenderiraj
                querymes.Display = measureDisplay
                ' Every charted measure takes the edited measure's height when that is manual, 0
                ' otherwise, as in the static report path.
                Dim manualcngs As Boolean = measureDisplay.GetValue(Of Boolean)("manual_hight")
                Dim heightchange As Decimal = If(manualcngs, measureDisplay.GetValue(Of Decimal)("hight"), 0D)
                Dim clist As New Generic.List(Of IMiniGraphConfiguration)
                clist.Add(measureDisplay)
                MiniGraph_SetMenuState(mesurename, measureDisplay)
                For Each measur As QueryMeasure In DirectCast(source.QueryTableResult, QueryResult).QueryMeasures
                    If measur.Display IsNot Nothing Then
                        If measur.MeasureName <> mesurename Then clist.Add(measur.Display)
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

    ''' <summary>
    ''' Builds a measure's chart configuration again (from the defaults when bJustReconfigure is
    ''' False, from its menu group otherwise) and applies it with the other measures' charts.
    ''' Static reports and results that chart members take their own paths.
    ''' </summary>
    Private Sub MiniGraph_Reconfigure(ByVal measureToReconfigure As String, Optional ByVal bJustReconfigure As Boolean = True, Optional ByVal SelectedGraphType As String = "")
        If IsItStatic Then
            MiniGraph_Reconfigure_Static(measureToReconfigure, bJustReconfigure, SelectedGraphType)
        ElseIf MG_Use_Members Then
            MiniGraph_Reconfigure_USE_MEMBERS(measureToReconfigure, bJustReconfigure, SelectedGraphType)
        ElseIf ActiveCubePlayerResultsTableSource IsNot Nothing Then
            MiniGraph_Reconfigure_Measure(measureToReconfigure, bJustReconfigure, SelectedGraphType, DirectCast(ActiveCubePlayerResultsTableSource.QueryTableResult, QueryResult).QueryMeasures, False)
        End If
    End Sub

    Private Sub MiniGraph_Reconfigure_Static(ByVal measureToReconfigure As String, Optional ByVal bJustReconfigure As Boolean = True, Optional ByVal SelectedGraphType As String = "")
        Dim rs As CubePlayerStaticReportTableSource = MiniGraph_ActiveStaticSource()
        If rs Is Nothing OrElse rs.QueryStaticResult Is Nothing Then Return
        MiniGraph_Reconfigure_Measure(measureToReconfigure, bJustReconfigure, SelectedGraphType, rs.QueryStaticResult.QueryMeasures, True)
    End Sub

    ''' <summary>
    ''' The steps of MiniGraph_Reconfigure_USE_MEMBERS for the named measure of the given measures:
    ''' the chart type is the gallery's selection, else SelectedGraphType, else "bar"; saved .mgc
    ''' files of that type may be loaded when the configuration is rebuilt from the defaults.
    ''' </summary>
    Private Sub MiniGraph_Reconfigure_Measure(ByVal measureToReconfigure As String, ByVal bJustReconfigure As Boolean, ByVal SelectedGraphType As String, ByVal measures As QueryMeasures, ByVal isStatic As Boolean)
        Dim group As RibbonGroup = MiniGraph_FindGroup(measureToReconfigure)
        Dim measure As QueryMeasure = measures(measureToReconfigure)
        If group Is Nothing OrElse measure Is Nothing Then Return
        Dim graphType As String = If(String.IsNullOrEmpty(SelectedGraphType), "bar", SelectedGraphType)
        Dim gallery As RibbonGallery = TryCast(group.Items(0), RibbonGallery)
        If gallery IsNot Nothing AndAlso gallery.SelectedItem IsNot Nothing AndAlso gallery.SelectedItem.Tag IsNot Nothing Then
            graphType = gallery.SelectedItem.Tag.ToString
        End If

        Dim gsavedConf As String = Nothing
        If measure.Display IsNot Nothing Then gsavedConf = measure.Display.SavedGraph
        Dim cfg As IMiniGraphConfiguration
        If Not bJustReconfigure Then
            If measure.Display IsNot Nothing Then
                cfg = MiniGraph_CreateMiniGraphConfiguration_Default_Only(measure.Display, measureToReconfigure, graphType, measure.MeasureMaxValue, measure.MeasureMinValue, gsavedConf)
            Else
                cfg = MiniGraph_CreateMiniGraphConfiguration_Default(measureToReconfigure, graphType, measure.MeasureMaxValue, measure.MeasureMinValue)
            End If
        ElseIf measure.Display IsNot Nothing Then
            cfg = MiniGraph_CreateMiniGraphConfiguration_FromMenu_Only(measure.Display, measureToReconfigure, graphType, measure.MeasureMaxValue, measure.MeasureMinValue, gsavedConf)
        Else
            cfg = MiniGraph_CreateMiniGraphConfiguration_FromMenu(measureToReconfigure, graphType, measure.MeasureMaxValue, measure.MeasureMinValue, gsavedConf)
        End If

        Dim metadataPath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "GarroTix.CubePlayer", "MG", cfg.GetValue(Of String)("cp_graph_type"))
        If Not bJustReconfigure AndAlso System.IO.Directory.Exists(metadataPath) AndAlso System.IO.Directory.GetFiles(metadataPath, "*.mgc").Length > 0 Then
            If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00105_MG_LOAD + "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Using ofd As New OpenFileDialog()
                    ofd.Filter = "MiniGraph Configuration|*.mgc"
                    ofd.DefaultExt = "mgc"
                    ofd.InitialDirectory = metadataPath
                    If ofd.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return
                    cfg = GarroTix.Orion.Poly.Load(Of IMiniGraphConfiguration)(ofd.FileName)
                    cfg.SetValue("measure", measureToReconfigure)
                End Using
            End If
            ' Every charted measure takes the largest height, with the manual flag cfg had.
            Dim maxHeight As Decimal = cfg.GetValue(Of Decimal)("hight")
            Dim manualHeight As Boolean = cfg.GetValue(Of Boolean)("manual_hight")
            For Each qm As QueryMeasure In measures
                If qm.Display IsNot Nothing AndAlso qm.Display.GetValue(Of Decimal)("hight") > maxHeight Then
                    maxHeight = qm.Display.GetValue(Of Decimal)("hight")
                    cfg.SetValue("hight", maxHeight)
                    If maxHeight > 0 Then cfg.SetValue("manual_hight", True)
                End If
            Next
            For Each qm As QueryMeasure In measures
                If qm.Display IsNot Nothing Then
                    qm.Display.SetValue("manual_hight", manualHeight)
                    qm.Display.SetValue("hight", maxHeight)
                End If
            Next
        End If

        Dim graphSettings As New List(Of IMiniGraphConfiguration)
        graphSettings.Add(cfg)
        If isStatic Then
            MiniGraph_SetMenuState_Static(measureToReconfigure, cfg)
        Else
            MiniGraph_SetMenuState(measureToReconfigure, cfg)
        End If
        For Each qm As QueryMeasure In measures
            If qm.MeasureName <> measureToReconfigure AndAlso qm.Display IsNot Nothing Then graphSettings.Add(qm.Display)
        Next
        MiniGraph_Set(graphSettings)
    End Sub

    ''' <summary>
    ''' MiniGraph_Set for the active static report: the measures named in configs get their charts
    ''' (the others lose theirs), all take the largest height, and the grid is drawn again.
    ''' </summary>
    Private Sub MiniGraph_Set_Static(ByVal configs As Generic.List(Of IMiniGraphConfiguration))
        Dim rs As CubePlayerStaticReportTableSource = MiniGraph_ActiveStaticSource()
        If rs Is Nothing OrElse rs.QueryStaticResult Is Nothing Then Return
        Dim measures As QueryMeasures = rs.QueryStaticResult.QueryMeasures
        For Each qm As QueryMeasure In measures
            qm.Display = Nothing
        Next
        Dim maxa As Decimal = 0
        Dim heightchange As Boolean = False
        For Each z As IMiniGraphConfiguration In configs
            Dim mesqm As QueryMeasure = measures(z.GetValue(Of String)("measure"))
            If mesqm Is Nothing Then Continue For
            mesqm.Display = z
            If z.GetValue(Of Decimal)("hight") > maxa Then
                maxa = z.GetValue(Of Decimal)("hight")
                heightchange = True
            End If
        Next
        For Each qm As QueryMeasure In measures
            If qm.Display IsNot Nothing Then
                qm.Display.SetValue("hight", maxa)
                qm.Display.SetValue("manual_hight", heightchange)
            End If
        Next
        Dim cnt_F_Cols As Integer = rs.GridQueryControl.Cols.Frozen
        rs.SetMiniGraph(configs, bSamoRendaj)
        bSamoRendaj = False
        rs.GridQueryControl.Cols.Frozen = cnt_F_Cols
    End Sub

#End Region

End Class
End Namespace
