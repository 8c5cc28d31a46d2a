' Drives the per-measure mini-graph groups on the RTMeasures ribbon tab. Each group's Tag holds a
' measure name, and its items (gallery at index 0, toggle buttons at 3 and 4) trigger a rebuild of
' that measure's graph. A rebuild makes a configuration for one measure, may offer to load a saved
' .mgc file, aligns heights across measures, then hands the new configuration plus every other
' measure's Display to MiniGraph_Set. Settings, schema, reset, remove and style actions branch on
' IsItStatic: the live path uses ActiveCubePlayerResultsTableSource, and the static path takes the
' table source from the active single- or multi-source static report form, returning quietly for
' any other document.
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.Constants.Classes
Imports System.Xml.Serialization
Imports System.IO
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Cube
Imports GarroTix.Connectors.MSOlap80.AnalysisServices
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Utility.Objects
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports C1.Util.Localization
Imports C1.Win.C1FlexGrid
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports C1.Phoenix.Ribbon
Imports GarroTix.Windows.Forms.Dialogs.MSOlap80
Imports GarroTix.Windows.Forms
Imports System.Windows.Forms
Imports GarroTix.Utility.WinSysInfo
Imports C1.Win.C1Preview
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.ReportingServices
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits MainFormBase
    ''' <summary>
    ''' Builds a new configuration for measureToReconfigure and reapplies the whole set of
    ''' mini-graphs. bJustReconfigure picks the FromMenu builders (True) or the Default builders
    ''' (False). The _Only variants run when the measure already has a Display and receive its
    ''' SavedGraph. The group and the measure are dereferenced without checks, so both must exist.
    ''' </summary>
    Private Sub MiniGraph_Reconfigure_USE_MEMBERS(ByVal measureToReconfigure As String, Optional ByVal bJustReconfigure As Boolean = True, Optional ByVal SelectedGraphType As String = "")
        Dim group As C1.Win.C1Ribbon.RibbonGroup = MiniGraph_FindGroup(measureToReconfigure)
        Dim graphSettings As New List(Of MiniGraph.IMiniGraphConfiguration)
        Dim measure As QueryMeasure = Nothing
        Dim measures As QueryMeasures = DirectCast(ActiveCubePlayerResultsTableSource.QueryTableResult, QueryResult).QueryMeasures
        Dim cfg As GarroTix.MiniGraph.IMiniGraphConfiguration
        Dim gsavedConf As String = Nothing
        Dim metadataPath As String = Nothing
        Dim graphType As String = Nothing
        measure = measures(measureToReconfigure)
        ' Graph type precedence: the Tag of the gallery's selected item wins, then
        ' SelectedGraphType, then "bar". For example, with no selection and SelectedGraphType ""
        ' the type becomes "bar".
        If Not (DirectCast(group.Items(0), C1.Win.C1Ribbon.RibbonGallery) Is Nothing) AndAlso Not (DirectCast(group.Items(0), C1.Win.C1Ribbon.RibbonGallery).SelectedItem Is Nothing) AndAlso Not (DirectCast(DirectCast(group.Items(0), C1.Win.C1Ribbon.RibbonGallery).SelectedItem, C1.Win.C1Ribbon.RibbonItem).Tag Is Nothing) Then
            graphType = DirectCast(DirectCast(group.Items(0), C1.Win.C1Ribbon.RibbonGallery).SelectedItem, C1.Win.C1Ribbon.RibbonItem).Tag.ToString
        Else
            If String.IsNullOrEmpty(SelectedGraphType) Then
                graphType = "bar"
            Else
                graphType = SelectedGraphType
            End If
        End If

        ' Reset and the static gallery handler pass False here, so they get the Default builders.
        ' The merge toggle passes True and gets the FromMenu builders.
        If (Not bJustReconfigure) Then
            If (Not measure.Display Is Nothing) Then
                gsavedConf = measure.Display.SavedGraph
                cfg = MiniGraph_CreateMiniGraphConfiguration_Default_Only(measure.Display, measureToReconfigure, graphType, measure.MeasureMaxValue, measure.MeasureMinValue, gsavedConf)
            Else
                cfg = MiniGraph_CreateMiniGraphConfiguration_Default(measureToReconfigure, graphType, measure.MeasureMaxValue, measure.MeasureMinValue)
            End If

        Else
            If (Not measure.Display Is Nothing) Then
                gsavedConf = measure.Display.SavedGraph
                cfg = MiniGraph_CreateMiniGraphConfiguration_FromMenu_Only(measure.Display, measureToReconfigure, graphType, measure.MeasureMaxValue, measure.MeasureMinValue, gsavedConf)
            Else
                cfg = MiniGraph_CreateMiniGraphConfiguration_FromMenu(measureToReconfigure, graphType, measure.MeasureMaxValue, measure.MeasureMinValue, gsavedConf)
            End If

        End If
        ' bJustConfigured becomes True only when the folder for cfg's own cp_graph_type already
        ' holds at least one .mgc file. A failure while probing the folder goes to Orion.Utility.E
        ' and leaves it False.
        Dim bJustConfigured As Boolean = False
        Dim cfgGraphType As String = cfg.GetValue(Of String)("cp_graph_type")
        ' The per-type folder sits under My Documents. For cp_graph_type "bar" it is
        ' "<Documents>\GarroTix.CubePlayer\MG\bar".
        metadataPath = String.Format("{0}\GarroTix.CubePlayer\MG\{1}", Environment.GetFolderPath(Environment.SpecialFolder.Personal), cfgGraphType)
        Try
            If System.IO.Directory.Exists(metadataPath) Then
                bJustConfigured = System.IO.Directory.GetFiles(metadataPath, "*.mgc").Length > 0
            End If
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
        ' The condition reduces to bJustConfigured AndAlso Not bJustReconfigure. The load prompt
        ' and the height alignment therefore run only on a Default-builder rebuild when saved .mgc
        ' files exist for this graph type.
        If Not ((Not bJustConfigured) OrElse (bJustReconfigure)) Then
            Try
                If (Not System.IO.Directory.Exists(metadataPath)) Then
                    System.IO.Directory.CreateDirectory(metadataPath)
                End If
                Dim ofd As New OpenFileDialog()
                ofd.Filter = "MiniGraph Configuration|*.mgc"
                ofd.DefaultExt = "mgc"
                ofd.InitialDirectory = metadataPath
                ' Answering No keeps the built cfg and still goes on to height alignment.
                ' Answering Yes and then cancelling the file dialog returns before anything is
                ' applied, so no graph changes at all.
                If (MessageBox.Show(My.Resources.CubePlayerLocalization.Z00105_MG_LOAD + "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes) Then
                    If (ofd.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                        Dim file As String = ofd.FileName
                        ' The loaded configuration replaces cfg entirely, so its "measure" value
                        ' is rewritten to the measure being rebuilt rather than whichever measure
                        ' it was saved from.
                        Dim poly = GarroTix.Orion.Poly.Load(Of GarroTix.MiniGraph.IMiniGraphConfiguration)(file)
                        cfg = poly
                        cfg.SetValue("measure", measureToReconfigure)
                    Else
                        Return
                    End If

                End If
                ' These are cfg's own height and manual flag, read before any alignment; the
                ' manual flag is later copied to every Display unchanged.
                Dim maxHeight As Decimal = 0.0
                Dim newbJustHeight As Boolean = 0.0
                maxHeight = cfg.GetValue(Of Decimal)("hight")
                newbJustHeight = cfg.GetValue(Of Boolean)("manual_hight")
                Dim newMaxHeight As Decimal = 0.0
                Dim tempMaxHeight As Decimal = 0.0

                ' Finds the largest "hight" among all measures that have a Display. The running
                ' maximum starts at 0, so zero or negative heights never raise it.
                For Each qm As QueryMeasure In DirectCast(ActiveCubePlayerResultsTableSource.QueryTableResult, QueryResult).QueryMeasures
                    If (Not qm.Display Is Nothing) Then
                        tempMaxHeight = qm.Display.GetValue(Of Decimal)("hight")
                        If (tempMaxHeight > newMaxHeight) Then
                            newMaxHeight = tempMaxHeight
                        End If
                    End If

                Next
                ' Example: cfg hight 40 with manual_hight False, and Displays at 30 and 60. cfg
                ' becomes 60 with manual_hight True, and both Displays get hight 60 with
                ' manual_hight False, the flag read from cfg before the raise.
                If (newMaxHeight > maxHeight) Then
                    maxHeight = newMaxHeight
                    cfg.SetValue("hight", maxHeight)
                    If (maxHeight > 0) Then
                        cfg.SetValue("manual_hight", True)

                    End If
                End If
                ' Every existing Display, including the rebuilt measure's old one, is stamped with
                ' the aligned height, so all mini-graphs share one height after this block.
                For Each qm As QueryMeasure In DirectCast(ActiveCubePlayerResultsTableSource.QueryTableResult, QueryResult).QueryMeasures
                    If (Not qm.Display Is Nothing) Then
                        qm.Display.SetValue("manual_hight", newbJustHeight)
                        qm.Display.SetValue("hight", maxHeight)

                    End If
                Next
            Catch ex As Exception
                Orion.Utility.E(ex)
            End Try
        End If

        ' cfg goes first in the list passed to MiniGraph_Set, followed by the Display of every
        ' other measure that has one. Measures without a Display are left out, and the rebuilt
        ' measure's old Display is excluded by name.
        graphSettings.Add(cfg)

        ' The ribbon group is updated from cfg before the graph set is applied.
        MiniGraph_SetMenuState(measureToReconfigure, cfg)
        For Each qm As QueryMeasure In measures
            If (qm.MeasureName <> measureToReconfigure) Then

                If (Not qm.Display Is Nothing) Then
                    graphSettings.Add(qm.Display)

                End If
            End If
        Next
        MiniGraph_Set(graphSettings)

    End Sub
    ''' <summary>
    ''' Reruns the FromMenu rebuild for the measure's group. Items 3 and 4 of the group must be
    ''' RibbonToggleButtons, or the casts throw.
    ''' </summary>
    Public Sub MiniGraph_ToggleMerge(ByVal measureName As String, ByVal command As String)
        Dim group As C1.Win.C1Ribbon.RibbonGroup = MiniGraph_FindGroup(measureName)
        Dim tgbtnMergeColumns As C1.Win.C1Ribbon.RibbonToggleButton =
       DirectCast(group.Items(3), C1.Win.C1Ribbon.RibbonToggleButton)
        Dim tgbtnMergeRows As C1.Win.C1Ribbon.RibbonToggleButton =
        DirectCast(group.Items(4), C1.Win.C1Ribbon.RibbonToggleButton)

        Dim bMergeCol As Boolean = tgbtnMergeColumns.Pressed
        Dim bMergeRow As Boolean = tgbtnMergeRows.Pressed

        ' Both toggles stay disabled while MiniGraph_Reconfigure runs, so a nested call made
        ' during that time returns at once instead of rebuilding again. An exception from
        ' MiniGraph_Reconfigure propagates with both toggles left disabled.
        If (Not tgbtnMergeColumns.Enabled OrElse Not tgbtnMergeRows.Enabled) Then

            Return
        End If

        tgbtnMergeColumns.Enabled = False
        tgbtnMergeRows.Enabled = False
        MiniGraph_Reconfigure(measureName, True, "")
        tgbtnMergeColumns.Enabled = True
        tgbtnMergeRows.Enabled = True

    End Sub
    ''' <summary>
    ''' Linear search for the first group whose Tag text equals measureName, compared with the VB =
    ''' operator so Option Compare decides case sensitivity. Groups with no Tag are skipped. Returns
    ''' Nothing when nothing matches; the callers in this class use the result without checking.
    ''' </summary>
    Public Function MiniGraph_FindGroup(ByVal measureName As String) As C1.Win.C1Ribbon.RibbonGroup
        Dim group As C1.Win.C1Ribbon.RibbonGroup = Nothing

        For Each group In RTMeasures.Groups
            If Not group.Tag Is Nothing Then
                If group.Tag.ToString = measureName Then
                    Return group
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Dispatches a ribbon button by its Tag: "load_settings", "load_schema" and "defaults" each
    ''' start their action, and any other tag does nothing. The group Tag is read before the action
    ''' is checked, so both Tags must be non-null or ToString throws.
    ''' </summary>
    Private Sub MiniGraph_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim button As C1.Win.C1Ribbon.RibbonItem = DirectCast(sender, C1.Win.C1Ribbon.RibbonItem)
        Dim group As C1.Win.C1Ribbon.RibbonGroup = button.Group
        Dim measureName As String = group.Tag.ToString
        Dim action As String = button.Tag.ToString
        If (action = "load_settings") Then
            MiniGraph_DialogLauncherClick1(sender, e, "")
        ElseIf (action = "load_schema") Then
            MiniGraph_LoadSchema(measureName)
        ElseIf (action = "defaults") Then
            MiniGraph_Reset(measureName)
        End If
    End Sub
    ''' <summary>
    ''' Applies a style XML chosen through MiniGraphConfigurator.LoadSettings to one measure.
    ''' Nothing from the loader ends the call with no change.
    ''' </summary>
    Private Sub MiniGraph_LoadSettings(ByVal measureName As String)
        If (IsItStatic) Then

            MiniGraph_LoadSettings_Static(measureName)
            Return
        End If
        Dim xml As String = MiniGraphConfigurator.LoadSettings(Me)
        If (xml Is Nothing) Then
            Return
        End If
        Dim qm As QueryMeasure = DirectCast(ActiveCubePlayerResultsTableSource.QueryTableResult, QueryResult).QueryMeasures(measureName)
        Dim bIsMiniGraph As Boolean = False
        ' A measure counts as having no graph yet when it has no Display or its MiniGraphType is
        ' None. In that case the group's gallery is moved to index 1 and a "bar" FromMenu
        ' configuration is built from the XML before the style is set.
        If (qm.Display Is Nothing) Then
            bIsMiniGraph = True
        Else
            If (qm.Display.MiniGraphType = MiniGraph.MiniGraphType.None) Then
                bIsMiniGraph = True

            End If
        End If
        If (bIsMiniGraph) Then
            Dim group As C1.Win.C1Ribbon.RibbonGroup = MiniGraph_FindGroup(measureName)
            Dim gallery As C1.Win.C1Ribbon.RibbonGallery = DirectCast(group.Items(0), C1.Win.C1Ribbon.RibbonGallery)
            gallery.SelectedIndex = 1
            MiniGraph_CreateMiniGraphConfiguration_FromMenu(measureName, "bar", qm.MeasureMaxValue, qm.MeasureMinValue, xml)

        End If
        ActiveCubePlayerResultsTableSource.MiniGraph_SetStyle(measureName, xml)
    End Sub
    ''' <summary>
    ''' Static counterpart of MiniGraph_LoadSettings, reading measures from QueryStaticResult. Any
    ''' other active document type returns before the loader is shown.
    ''' </summary>
    Private Sub MiniGraph_LoadSettings_Static(ByVal measureName As String)

        Dim rs As CubePlayerStaticReportTableSource

        If TypeOf ActiveDocument Is FormQueryStaticReportSingleSource Then
            rs = DirectCast(ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource
        ElseIf TypeOf ActiveDocument Is FormQueryStaticReportMultiSource Then
            rs = DirectCast(ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource
        Else
            Return
        End If

        Dim xml As String = MiniGraphConfigurator.LoadSettings(Me)

        If (xml Is Nothing) Then
            Return
        End If

        Dim qm As QueryMeasure = DirectCast(rs.QueryStaticResult.QueryMeasures(measureName), QueryMeasure)

        Dim bIsMiniGraph As Boolean = False
        If (qm.Display Is Nothing) Then
            bIsMiniGraph = True
        Else
            If (qm.Display.MiniGraphType = MiniGraph.MiniGraphType.None) Then
                bIsMiniGraph = True

            End If
        End If
        If (bIsMiniGraph) Then
            Dim group As C1.Win.C1Ribbon.RibbonGroup = MiniGraph_FindGroup(measureName)
            Dim gallery As C1.Win.C1Ribbon.RibbonGallery = DirectCast(group.Items(0), C1.Win.C1Ribbon.RibbonGallery)
            gallery.SelectedIndex = 1
            MiniGraph_CreateMiniGraphConfiguration_FromMenu(measureName, "bar", qm.MeasureMaxValue, qm.MeasureMinValue, xml)

        End If

        rs.MiniGraph_SetStyle(measureName, xml)
    End Sub

    ''' <summary>
    ''' Hands a schema XML from MiniGraphConfigurator.LoadSchema to the table source for one
    ''' measure. Nothing from the loader ends the call with no change.
    ''' </summary>
    Private Sub MiniGraph_LoadSchema(ByVal measureName As String)
        If (IsItStatic) Then

            MiniGraph_LoadSchema_Static(measureName)
            Return
        End If
        Dim xml As String = MiniGraphConfigurator.LoadSchema(Me)
        If (xml Is Nothing) Then
            Return
        End If
        ActiveCubePlayerResultsTableSource.MiniGraph_SetSchema(measureName, xml)

    End Sub
    ''' <summary>
    ''' Unlike MiniGraph_LoadSettings_Static, the loader runs before the active document is checked.
    ''' With any other document type, its result is dropped.
    ''' </summary>
    Private Sub MiniGraph_LoadSchema_Static(ByVal measureName As String)
        Dim xml As String = MiniGraphConfigurator.LoadSchema(Me)
        Dim rs As CubePlayerStaticReportTableSource
        If TypeOf ActiveDocument Is FormQueryStaticReportSingleSource Then
            rs = DirectCast(ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource
        ElseIf TypeOf ActiveDocument Is FormQueryStaticReportMultiSource Then
            rs = DirectCast(ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource
        Else
            Return
        End If

        If (xml Is Nothing) Then
            Return

        Else

            rs.MiniGraph_SetSchema(measureName, xml)
        End If

    End Sub
    ''' <summary>
    ''' Clears the Display of every measure in the live result, then rebuilds the ribbon menu from
    ''' that cleared state.
    ''' </summary>
    Private Sub MiniGraph_Remove()
        If (IsItStatic) Then

            MiniGraph_Remove_Static()
            Return
        End If

        Dim dsr As CubePlayerResultsTableSource = ActiveCubePlayerResultsTableSource

        For Each qm As QueryMeasure In DirectCast(dsr.QueryTableResult, QueryResult).QueryMeasures
            qm.Display = Nothing
        Next

        MiniGraph_InitializeMenu()

    End Sub
    ''' <summary>
    ''' Static counterpart of MiniGraph_Remove: it clears the QueryStaticResult measures and
    ''' rebuilds the menu with MiniGraph_InitializeMenu_Static.
    ''' </summary>
    Private Sub MiniGraph_Remove_Static()
        Dim dsr As CubePlayerStaticReportTableSource
        If TypeOf ActiveDocument Is FormQueryStaticReportSingleSource Then
            dsr = DirectCast(ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource
        ElseIf TypeOf ActiveDocument Is FormQueryStaticReportMultiSource Then
            dsr = DirectCast(ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource
        Else
            Return
        End If
        For Each qm As QueryMeasure In dsr.QueryStaticResult.QueryMeasures
            qm.Display = Nothing
        Next
        MiniGraph_InitializeMenu_Static()
    End Sub
    ''' <summary>
    ''' The Display is cleared before the rebuild call, so that call starts from a measure with no
    ''' Display and no SavedGraph. An unknown measureName throws on the Display assignment.
    ''' </summary>
    Private Sub MiniGraph_Reset(ByVal measureName As String)
        If (IsItStatic) Then
            MiniGraph_Reset_Static(measureName)
            Return

        End If
        Dim measure As QueryMeasure = DirectCast(ActiveCubePlayerResultsTableSource.QueryTableResult, QueryResult).QueryMeasures(measureName)
        measure.Display = Nothing
        MiniGraph_Reconfigure(measureName, False, "")
    End Sub
    ''' <summary>
    ''' Static counterpart of MiniGraph_Reset, routed to MiniGraph_Reconfigure_Static. It does
    ''' nothing when the active document is not a static report form.
    ''' </summary>
    Private Sub MiniGraph_Reset_Static(ByVal measureName As String)
        Dim measure As QueryMeasure
        Dim rs As CubePlayerStaticReportTableSource

        If TypeOf ActiveDocument Is FormQueryStaticReportSingleSource Then
            rs = DirectCast(ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource
        ElseIf TypeOf ActiveDocument Is FormQueryStaticReportMultiSource Then
            rs = DirectCast(ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource
        Else
            Return
        End If
        measure = rs.QueryStaticResult.QueryMeasures(measureName)
        measure.Display = Nothing
        MiniGraph_Reconfigure_Static(measureName, False, "")
    End Sub

    ''' <summary>
    ''' Style gallery handler. The selected item's Tag must be a CPGraph2DSetting; it is turned into
    ''' XML and applied as the style of the measure named by the item's group Tag.
    ''' </summary>
    Public Sub MiniGraph_MenuGaleryStyleIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If IsItStatic Then

            MiniGraph_MenuGaleryStyleIndexChanged_Static(sender, e)
            Return
        End If

        If (TypeOf sender Is C1.Win.C1Ribbon.RibbonGallery) Then

            With CType(sender, C1.Win.C1Ribbon.RibbonGallery)
                Dim ri As C1.Win.C1Ribbon.RibbonItem = .SelectedItem
                Dim dsr As CubePlayerResultsTableSource = ActiveCubePlayerResultsTableSource
                Dim type As MiniGraph.MiniGraphType = MiniGraph.MiniGraphType.None
                Dim button As C1.Win.C1Ribbon.RibbonItem = .SelectedItem
                Dim measureName As String

                Dim xml As String = Nothing

                ' A cleared selection does nothing. A bad Tag cast or a null group Tag lands in
                ' the Catch and goes to Utility.Ostalo.E without being rethrown.
                If (Not button Is Nothing) Then
                    Try

                        Dim group As C1.Win.C1Ribbon.RibbonGroup = button.Group
                        Dim gs As CPGraph2DSetting = DirectCast(button.Tag, CPGraph2DSetting)
                        measureName = group.Tag.ToString()
                        xml = InitializeC1GraphSettingsForMinigraph(gs)
                        dsr.MiniGraph_SetStyle(measureName, xml)

                    Catch ex As Exception
                        Utility.Ostalo.E(ex)

                    End Try

                End If

            End With

        End If

        Return

    End Sub

    ''' <summary>
    ''' Static counterpart of the style handler. The table source is resolved before the sender's
    ''' selection is read, and a non-static-report document returns without touching the gallery.
    ''' </summary>
    Public Sub MiniGraph_MenuGaleryStyleIndexChanged_Static(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If (TypeOf sender Is C1.Win.C1Ribbon.RibbonGallery) Then
            Dim rs As CubePlayerStaticReportTableSource
            If TypeOf ActiveDocument Is FormQueryStaticReportSingleSource Then
                rs = DirectCast(ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource
            ElseIf TypeOf ActiveDocument Is FormQueryStaticReportMultiSource Then
                rs = DirectCast(ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource
            Else
                Return
            End If

            With CType(sender, C1.Win.C1Ribbon.RibbonGallery)
                Dim ri As C1.Win.C1Ribbon.RibbonItem = .SelectedItem
                Dim type As MiniGraph.MiniGraphType = MiniGraph.MiniGraphType.None
                Dim button As C1.Win.C1Ribbon.RibbonItem = .SelectedItem
                Dim measureName As String

                Dim xml As String = Nothing

                If (Not button Is Nothing) Then
                    Try

                        Dim group As C1.Win.C1Ribbon.RibbonGroup = button.Group
                        Dim gs As CPGraph2DSetting = DirectCast(button.Tag, CPGraph2DSetting)
                        measureName = group.Tag.ToString()
                        xml = InitializeC1GraphSettingsForMinigraph(gs)
                        rs.MiniGraph_SetStyle(measureName, xml)

                    Catch ex As Exception
                        Utility.Ostalo.E(ex)

                    End Try

                End If

            End With

        End If

        Return

    End Sub
    ''' <summary>
    ''' Both style handlers build their XML through this method.
    ''' </summary>
    Public Function InitializeC1GraphSettingsForMinigraph(ByVal gs As CPGraph2DSetting) As String

        Return MiniGraphConfigurator.InitializeC1GraphSettingsForMinigraph(gs)

    End Function
    ''' <summary>
    ''' Static graph-type gallery handler, which can also be called with a measure name as sender. A
    ''' String sender reinitializes the static menu, then swaps sender for the first item of the
    ''' group tagged with that name.
    ''' </summary>
    Private Sub MiniGraph_MenuGaleryIndexChanged_Static(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            Dim gallery As C1.Win.C1Ribbon.RibbonGallery = Nothing
            Dim measureName As String = ""
            Dim rs As CubePlayerStaticReportTableSource
            If TypeOf ActiveDocument Is FormQueryStaticReportSingleSource Then
                rs = DirectCast(ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource
            ElseIf TypeOf ActiveDocument Is FormQueryStaticReportMultiSource Then
                rs = DirectCast(ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource
            Else
                Return
            End If

            ' If no group matches, sender stays a String: the rebuild below is skipped, but the
            ' results-mode switch and the document save still run.
            If (TypeOf sender Is String) Then
                MiniGraph_InitializeMenu_Static()
                For Each group As C1.Win.C1Ribbon.RibbonGroup In RTMeasures.Groups
                    If (Not group.Tag Is Nothing) Then
                        If group.Tag.ToString = sender.ToString Then
                            sender = group.Items(0)
                            Exit For
                        End If
                    End If
                Next

            ElseIf (TypeOf sender Is C1.Win.C1Ribbon.RibbonGallery) Then
                ' Gallery sender: the selected item's Tag becomes SelectedGraphType, and the
                ' measure styles are pushed to the report panel before saving. The early Return
                ' stops the code below from rebuilding a second time with an empty graph type.
                gallery = DirectCast(sender, C1.Win.C1Ribbon.RibbonGallery)
                Dim measureLabel As String = ""
                measureLabel = DirectCast(gallery.SelectedItem, C1.Win.C1Ribbon.RibbonItem).Tag.ToString
                measureName = DirectCast(gallery.Group, C1.Win.C1Ribbon.RibbonGroup).Tag.ToString
                ' The rebuild needs the QueryResult results mode; any other mode is switched by
                ' OnMenuTableResultsDisplayQueryResults first.
                If Not rs.QueryStaticResult.ResultsMode = GridResultsModeEnum.QueryResult Then
                    OnMenuTableResultsDisplayQueryResults(Me, New EventArgs)
                End If
                MiniGraph_Reconfigure_Static(measureName, False, measureLabel)

                rs.QueryStaticResult.QueryStaticReportPanel.AddMeasureStyles(rs.QueryStaticResult.QueryMeasures)
                rs.QueryStaticResult.QueryStaticReportPanel.QueryStaticReport.SaveDocument()
                Return
            End If

            If Not rs.QueryStaticResult.ResultsMode = GridResultsModeEnum.QueryResult Then
                OnMenuTableResultsDisplayQueryResults(Me, New EventArgs)
            End If
            ' This path is reached only with a gallery found from a measure name. It rebuilds with
            ' no explicit graph type and saves without calling AddMeasureStyles.
            If TypeOf sender Is C1.Win.C1Ribbon.RibbonGallery Then
                gallery = DirectCast(sender, C1.Win.C1Ribbon.RibbonGallery)
                measureName = DirectCast(gallery.Group, C1.Win.C1Ribbon.RibbonGroup).Tag.ToString

                MiniGraph_Reconfigure_Static(measureName, False, "")
            End If

            rs.QueryStaticResult.QueryStaticReportPanel.QueryStaticReport.SaveDocument()
        Catch ex As Exception
            Utility.Ostalo.E(ex)
        End Try
    End Sub

End Class

End Namespace
