' Reads the mini-graph dialog's controls into an IMiniGraphConfiguration, draws a live preview,
' and keeps the trend-line, Stacked and graph-type options consistent with one another.
' SetConfiguration is the one path from controls to configuration. Preview calls it on the sample
' renderer's configuration, the graph-type handler does the same, and OK calls it on cfg_orig.
' Checkbox and button handlers adjust related controls and then call Preview, which builds a fresh
' bitmap and swaps it into picPreview. The settings and schema strings travel in btnSettings.Tag
' and btnSchema.Tag. Per-measure default files are recorded through MGDefinition, keyed by server,
' database and cube.
Imports GarroTix.MiniGraph
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Common.Licensing
Imports GarroTix.Orion

' Joins the rest of the dialog in GarroTix/CubePlayer/Viewer (README: FrmMiniGraphConfiguration).
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FrmMiniGraphConfiguration
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Gives each colour combo a selection when it has none (SelectedIndex -1), so later reads of
    ''' its Text see a chosen entry. The single-series combo falls back to index 1, while the other
    ''' four fall back to 0.
    ''' </summary>
    Private Sub SetComboIndexes()
        If ComboMaksimumColor.SelectedIndex < 0 Then ComboMaksimumColor.SelectedIndex = 0
        If ComboMinimumColor.SelectedIndex < 0 Then ComboMinimumColor.SelectedIndex = 0
        If ComboAverageColor.SelectedIndex < 0 Then ComboAverageColor.SelectedIndex = 0
        If ComboTrendColor.SelectedIndex < 0 Then ComboTrendColor.SelectedIndex = 0
        If ComboSingleSerieColor.SelectedIndex < 0 Then ComboSingleSerieColor.SelectedIndex = 1
    End Sub

    ''' <summary>
    ''' Maps a colour name to a fixed position, ignoring case and spaces, so "Light Blue" and
    ''' "lightblue" both give 10. Any name not listed leaves i at its start value 0, the same index
    ''' "red" gets.
    ''' </summary>
    Private Function IndexOfColor(ByVal Cname As String) As Integer
        Dim i As Integer = 0


        Select Case Replace(Cname.ToLower, " ", "")
            Case "red"
                i = 0
            Case "blue"
                i = 1
            Case "yellow"
                i = 2
            Case "black"
                i = 3
            Case "brown"
                i = 4
            Case "green"
                i = 5
            Case "white"
                i = 6
            Case "gray"
                i = 7
            Case "mistyrose"
                i = 8
            Case "darkred"
                i = 9
            Case "lightblue"
                i = 10
            Case "darkblue"
                i = 11
            Case "lightgreen"
                i = 12
            Case "darkgreen"
                i = 13
            Case "lightgray"
                i = 14
            Case "darkgray"
                i = 15
            Case "lightyellow"
                i = 16
            Case "orange"
                i = 17
            Case "goldenrod"
                i = 18
            Case "darkgoldenrod"
                i = 19
            Case "palegoldenrod"
                i = 20
            Case "coral"
                i = 21
            Case "lightcoral"
                i = 22
            Case "indianred"
                i = 23
            Case "salmon"
                i = 24
            Case "lightsalmon"
                i = 25
            Case "darksalmon"
                i = 26
            Case "steelblue"
                i = 27
            Case "lightsteelblue"
                i = 28
            Case "khaki"
                i = 29
        End Select
        Return i
    End Function


    ''' <summary>
    ''' Converts a colour name into an integer with red in the low byte, green in the middle byte
    ''' and blue in the high byte. An empty name returns 0 at once.
    ''' </summary>
    Private Function returnColor(ByVal ColorName As String) As Integer
        If ColorName = String.Empty Then Return 0

        Dim clr As Color
        Dim retValue As Integer = 0
        Try
            ' Spaces are stripped so display names such as "Light Blue" match the known name
            ' LightBlue. A name FromName does not know yields a colour whose components are all
            ' zero, so the result is 0 and no exception is raised.
            clr = Color.FromName(Replace(ColorName, " ", ""))
            ' Packs B*65536 + G*256 + R. For example, Red (255,0,0) gives 255 and Blue (0,0,255)
            ' gives 16711680. Alpha is dropped.
            retValue = clr.B * 256 * 256 + clr.G * 256 + clr.R
        Catch ex As Exception
            ' On any failure the error is shown and retValue stays 0, so the caller still receives
            ' a number.
            MessageBox.Show("Show Configuration - returncolor" + vbCrLf + ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return retValue
    End Function

    ''' <summary>
    ''' Copies every dialog option into dstCfg: the graph family, typed properties such as MergeRows
    ''' and Stacked, many string-keyed values, and last one encoded trend string. The method only
    ''' writes to dstCfg and never reads it.
    ''' </summary>
    Private Sub SetConfiguration(ByVal dstCfg As IMiniGraphConfiguration)
        Dim ch As CheckBox
        Dim trend_name As String
        Dim trend_color As Integer

        Dim s As String
        Dim t As MiniGraphType = Nothing
        Dim c As Integer = Color.Red.ToArgb

        ' Several dialog types share one MiniGraphType. The three bar variants all become Bar,
        ' "pin" becomes Line, and both data-bar variants become DataBar. A string that matches no
        ' Case leaves t at the enum's default value.
        Select Case SelectedGraphType
            Case "numeric"
                t = MiniGraphType.Numeric
            Case "bar"
                t = MiniGraphType.Bar
            Case "bar_stacked"
                t = MiniGraphType.Bar
            Case "bar_horizontal"
                t = MiniGraphType.Bar
            Case "line", "pin"
                t = MiniGraphType.Line
            Case "area"
                t = MiniGraphType.Area
            Case "data_bar", "data_bar_percent"
                t = MiniGraphType.DataBar
        End Select

        ' "cp_graph_type" keeps the exact dialog string, which the bar and pin variants would
        ' otherwise lose. MiniGraph_SetMGforMeasure later reads it from cfg_orig to choose its
        ' folder.
        dstCfg.SetValue("cp_graph_type", SelectedGraphType)
        dstCfg.MiniGraphType = t
        'SET GARROTIX.MINIGRAPH CONFIGURATION

        If btnSettings.Tag IsNot Nothing Then dstCfg.SavedGraph = btnSettings.Tag.ToString

        dstCfg.SetValue("use_databar_numeric_nkm", ChkDataBarNumericNKM.Checked)
        dstCfg.SetValue("use_databar_numeric_nkm_nodecimal", ChkNMKNoDecimal.Checked)
        dstCfg.SetValue("min_max_y", chkMaxY.Checked)
        dstCfg.MergeRows = chkMergeRows.Checked
        dstCfg.MergeColumns = chkMergeColumns.Checked
        dstCfg.Spread = chkSpread.Checked

        dstCfg.Stacked = chkStacked.Checked
        dstCfg.Inverted = chkInverted.Checked
        dstCfg.Grayscale = chkGrayscale.Checked

        dstCfg.SetValue("single_serie_negative_points_in_red", chkRedish.Checked)
        dstCfg.SetValue("exception_use", chkExceptions.Checked)

        If btnSchema.Tag IsNot Nothing Then
            dstCfg.SetValue("color_schema", btnSchema.Tag.ToString)
        End If


        dstCfg.SetValue("minmax_dots", chkMinMaxDots.Checked)
        ' Width and height are stored as "manual" flags, the inverse of the Auto checkboxes. The
        ' numeric values are written as well, even when the Auto box is ticked.
        dstCfg.SetValue("manual_width", Not chkWidthAuto.Checked)
        dstCfg.SetValue("width", numWidth.Value)
        dstCfg.SetValue("manual_hight", Not chkHightAuto.Checked)
        dstCfg.SetValue("hight", NumenumHight.Value)
        dstCfg.SetValue("Xaxis", chkXaxis.Checked)
        dstCfg.SetValue("Yaxis", chkYaxis.Checked)
        dstCfg.SetValue("legend", chKLegend.Checked)
        dstCfg.SetValue("outline", chkOutline.Checked)
        dstCfg.SetValue("overlap", NumOverlap.Value)
        dstCfg.SetValue("barwidth", NumBarSize.Value)
        ' The colour is stored as the packed integer from returnColor, not as the combo text.
        dstCfg.SetValue("singleseriecolor", returnColor(ComboSingleSerieColor.Text))
        dstCfg.SetValue("single_serie_color", ChkSingleSerieColor.Checked)
        dstCfg.SetValue("Ynumbers", ChkYnumbers.Checked)
        dstCfg.SetValue("Yfontsize", NumFontSize.Value)
        dstCfg.SetValue("manual_background", ChkBackground.Checked)
        dstCfg.SetValue("MeasureFormat", MeasureFormat)
        dstCfg.SetValue("LegendWidth", NumLegendWidth.Value)
        dstCfg.SetValue("LegendFontSize", NumLegendFontSize.Value)
        dstCfg.SetValue("Srafure", ChkSrafure.Checked)
        dstCfg.SetValue("Srafure1", ChkSrafure1.Checked)
        dstCfg.SetValue("Srafure2", ChkSrafure2.Checked)
        dstCfg.SetValue("Srafure3", ChkSrafure3.Checked)
        dstCfg.SetValue("XFontSize", NumFontSizeX.Value)
        dstCfg.SetValue("Xlabels", ChkXLabels.Checked)
        dstCfg.SetValue("Xrotation", NumXrotation.Value)
        dstCfg.SetValue("Yrotation", NumYrotation.Value)
        dstCfg.SetValue("pin_relative", ChkPinRelativeSize.Checked)

        dstCfg.SetValue("NumericValuesFontSize", numFontSizeNumbersValues.Value)
        dstCfg.SetValue("min_max_values", ChkMMValues.Checked)
        dstCfg.SetValue("avg_values", ChkAvg.Checked)
        dstCfg.SetValue("first_last_values", ChkFirstLast.Checked)
        dstCfg.SetValue("NumericVSF", ChkNumericValuesShortFormat.Checked)

        dstCfg.SetValue("data_bar_value_and_percent", CheckBoxDataBarPercentAndValue.Checked)
        dstCfg.SetValue("show_first", CheckBoxNumeric_First.Checked)
        dstCfg.SetValue("show_last", CheckBoxNumeric_Last.Checked)
        ' At least one of sum, first and last is always on. With both First and Last unticked,
        ' "show_sum" is forced to True whatever CheckBoxNumeric_Sum says.
        If (CheckBoxNumeric_First.Checked = False AndAlso CheckBoxNumeric_Last.Checked = False) Then
            dstCfg.SetValue("show_sum", True)
        Else
            dstCfg.SetValue("show_sum", CheckBoxNumeric_Sum.Checked)
        End If

        'SET TRENDS
        s = ""
        ' Builds the trend string from every ticked CheckBox in Panel2, in the panel's control
        ' order. Each entry is a set of semicolon-separated key=value pairs ended by a pipe. With
        ' nothing ticked, "trend" is written as an empty string.
        For i As Integer = 0 To Panel2.Controls.Count - 1
            If TypeOf Panel2.Controls(i) Is CheckBox Then
                ch = DirectCast(Panel2.Controls(i), CheckBox)
                If Not ch.Checked Then Continue For
                ' The trend type is the control name minus its first three characters, so
                ' chkPolynom gives "Polynom". Every checkbox in Panel2 is therefore expected to
                ' carry a three-character prefix before the type name.
                trend_name = ch.Name.Substring(3)
                ' Minimum, Maximum and Average each have their own colour combo and line pattern.
                ' Every other trend shares ComboTrendColor and a solid line.
                Select Case trend_name
                    Case "Minimum"
                        trend_color = returnColor(ComboMinimumColor.Text)
                        s &= String.Format("TrendLineTypeEnum={0};Color={2};LinePatternEnum=Dash;TrendLineForecast={1}|", ch.Name.Substring(3), NumForecast.Value.ToString, trend_color.ToString)
                    Case "Maximum"
                        trend_color = returnColor(ComboMaksimumColor.Text)
                        s &= String.Format("TrendLineTypeEnum={0};Color={2};LinePatternEnum=DashDot;TrendLineForecast={1}|", ch.Name.Substring(3), NumForecast.Value.ToString, trend_color.ToString)
                    Case "Average"
                        trend_color = returnColor(ComboAverageColor.Text)
                        s &= String.Format("TrendLineTypeEnum={0};Color={2};LinePatternEnum=Dot;TrendLineForecast={1}|", ch.Name.Substring(3), NumForecast.Value.ToString, trend_color.ToString)
                    Case Else
                        trend_color = returnColor(ComboTrendColor.Text)
                        ' Example: with chkPolynom ticked, Red in ComboTrendColor and forecast 0,
                        ' this appends
                        ' "TrendLineTypeEnum=Polynom;Color=255;LinePatternEnum=Solid;TrendLineForecast=0|".
                        s &= String.Format("TrendLineTypeEnum={0};Color={2};LinePatternEnum=Solid;TrendLineForecast={1}|", ch.Name.Substring(3), NumForecast.Value.ToString, trend_color.ToString)
                End Select
            End If
        Next

        dstCfg.SetValue("trend", s)

    End Sub

    ''' <summary>
    ''' Called when a trend checkbox becomes ticked, because trends and Stacked are kept mutually
    ''' exclusive. Clearing Stacked raises chkStacked_Click, which skips its own clean-up because
    ''' Stacked is then unticked.
    ''' </summary>
    Private Sub CoordinateTrendAndStackedSettings()
        If chkStacked.Checked = True Then
            MessageBox.Show("Checking any of trend lines will uncheck settings for Stacked", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            chkStacked.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Redraws picPreview from the current dialog state. Without a sample renderer, it draws the C1
    ''' chart in graph from the settings string or from cfg_orig. With a renderer, it pushes the
    ''' dialog options into the renderer's configuration, loads data and renders. Handlers often
    ''' call it more than once per click, and each call builds a new bitmap.
    ''' </summary>
    Private Sub Preview()
        ' Control changes made while the form is hidden draw nothing.
        If Visible = False Then Exit Sub

        ' The bitmap matches picPreview's size, so the drawn graph fills the box.
        Dim bmp As New Bitmap(picPreview.Width, picPreview.Height)
        Dim g As Graphics = Graphics.FromImage(bmp)


        If sampleRenderer Is Nothing Then
            MiniGraphConfigurator.InitializeC1GraphSettingsForMinigraph_BASE(graph)
            If btnSettings.Tag IsNot Nothing Then
                graph.LoadChartFromString(btnSettings.Tag.ToString)
            Else
                ' With neither a settings string nor cfg_orig there is nothing to load. The new
                ' bitmap and graphics are released, and the previous preview image stays.
                If cfg_orig Is Nothing Then g.Dispose() : bmp.Dispose() : Exit Sub
                graph.LoadChartFromString(cfg_orig.SavedGraph)
            End If

            graph.Draw(g, New Rectangle(0, 0, bmp.Width, bmp.Height))
        Else
            'set renderer configuration from dialog options
            SetConfiguration(sampleRenderer.Configuration)

            'ticket#999: C1 collection error when changing graph type to stacked
            If sampleRenderer.Configuration.MiniGraphType <> MiniGraphType.Numeric Then
                ' The saved graph is loaded into a temporary C1Chart only to apply the Stacked and
                ' Inverted checkboxes, then handed back to the renderer as a string. A Numeric
                ' configuration skips this whole block, so its preview is the blank bitmap.
                Dim c1c As New C1.Win.C1Chart.C1Chart
                c1c.LoadChartFromString(sampleRenderer.Configuration.SavedGraph)
                c1c.ChartGroups(0).Stacked = chkStacked.Checked
                c1c.ChartArea.Inverted = chkInverted.Checked
                sampleRenderer.LoadGraphFromString(c1c.SaveChartToString)
                c1c.Dispose()

                ' When btnSettings carries a settings string, it is loaded after, and in place of,
                ' the adjusted chart above.
                If btnSettings.Tag IsNot Nothing Then sampleRenderer.LoadGraphFromString(btnSettings.Tag.ToString)

                'Draw the graph
                Dim lstrend As IList(Of IGraphRenderer) = New List(Of IGraphRenderer)
                lstrend.Add(sampleRenderer)
                ' The min and max graph values are read before the data load and written back
                ' after it. Whatever the load leaves in these two keys is replaced by the earlier
                ' values before rendering.
                Dim dob As Double = sampleRenderer.Configuration.GetValue(Of Double)("min_graf_value")
                Dim dgor As Double = sampleRenderer.Configuration.GetValue(Of Double)("max_graf_value")

                ' tbl, when set, must be a CubePlayerTableSource; otherwise tblstatic supplies the
                ' data.
                If tbl Is Nothing = False Then
                    DirectCast(tbl, CubePlayerTableSource).MiniGraph_DataLoad(lstrend)
                Else
                    tblstatic.MiniGraph_DataLoad(lstrend)
                End If

                sampleRenderer.Configuration.SetValue("min_graf_value", dob)
                sampleRenderer.Configuration.SetValue("max_graf_value", dgor)
                ' Clearing the buffered image makes Render draw afresh. If Render leaves a new
                ' buffered image, a copy of it replaces the drawn bitmap, and the old bitmap and
                ' graphics are released first.
                sampleRenderer.BufferedImage = Nothing
                sampleRenderer.Render(g, New Rectangle(0, 0, bmp.Width, bmp.Height))

                If sampleRenderer.BufferedImage IsNot Nothing Then
                    g.Dispose()
                    bmp.Dispose()
                    bmp = New Bitmap(sampleRenderer.BufferedImage)
                End If
            End If
        End If
        g.Dispose()
        ' The new image is assigned before the old one is disposed, so picPreview never shows a
        ' disposed image.
        Dim oldImage As Image = picPreview.Image
        picPreview.Image = bmp
        If oldImage IsNot Nothing Then oldImage.Dispose()
    End Sub

    ''' <summary>
    ''' Lets MiniGraphConfigurator supply a settings string and keeps it in btnSettings.Tag, where
    ''' both Preview and SetConfiguration read it. The preview is then redrawn.
    ''' </summary>
    Private Sub MiniGraph_LoadSettings()
        Dim s As String = MiniGraphConfigurator.LoadSettings(Me)
        btnSettings.Tag = s
        Preview()
    End Sub

    ''' <summary>
    ''' Works like the settings loader, but for the colour schema kept in btnSchema.Tag, which
    ''' SetConfiguration writes as "color_schema".
    ''' </summary>
    Private Sub MiniGraph_LoadSchema()
        Dim s As String = MiniGraphConfigurator.LoadSchema(Me)
        btnSchema.Tag = s
        Preview()
    End Sub

    ''' <summary>
    ''' Lets the user pick a .mgc file for the graph type stored in cfg_orig and shows it in the
    ''' dialog. The file name is then recorded as this measure's default in the cube's MGDefinition.
    ''' </summary>
    Private Sub MiniGraph_SetMGforMeasure()
        'first check is here is mg configuration file for selected type
        Dim graph_type As String = cfg_orig.GetValue(Of String)("cp_graph_type")
        Dim path_to_dir As String
        Dim filename As String

        Try
            ' Per-type folder under My Documents\GarroTix.CubePlayer\MG. It is created first so the
            ' file dialog can open in it.
            path_to_dir = String.Format("{0}\GarroTix.CubePlayer\MG\{1}", Environment.GetFolderPath(Environment.SpecialFolder.Personal), graph_type)
            If IO.Directory.Exists(path_to_dir) = False Then
                IO.Directory.CreateDirectory(path_to_dir)
            End If

            ' The dialog offers only .mgc files and opens in the per-type folder created above.
            Dim dlg As New OpenFileDialog
            dlg.Filter = "MiniGraph Configuration|*.mgc"
            dlg.DefaultExt = "mgc"
            dlg.InitialDirectory = path_to_dir

            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                filename = dlg.FileName
                'now load configuration from xml
                btnSettings.Tag = Nothing

                ' Poly.Load reads the chosen file into a configuration. The settings string was
                ' cleared just before, so Preview no longer loads an earlier one.
                Dim dst_cfg As IMiniGraphConfiguration = Poly.Load(Of IMiniGraphConfiguration)(filename)

                dst_cfg.SetValue("measure", MeasureName)
                If sampleRenderer IsNot Nothing Then
                    sampleRenderer.BufferedImage = Nothing
                    ' When a sample renderer exists, its current values are passed to the loaded
                    ' configuration through CopyValues. Its buffered image is cleared so the next
                    ' render starts fresh.
                    dst_cfg.CopyValues(DirectCast(sampleRenderer.Configuration.ConfigurationValues, Dictionary(Of String, Object)))
                End If

                ' The stored name is made relative to the per-type folder, so
                ' "...\MG\bar\sales.mgc" becomes "sales.mgc". A file chosen outside that folder
                ' keeps its full path, because Replace finds nothing to remove.
                filename = filename.Replace(path_to_dir & "\", "")
                ShowConfiguration(dst_cfg, cfg_orig.GetValue(Of String)("cp_graph_type"))
                Preview()

                ' new_mgdef only carries the server, database and cube names into
                ' MGDefinition.Load. The loaded definition is the one that gets the new format and
                ' is saved.
                Dim new_mgdef As New MGDefinition
                new_mgdef.Cube = CubeName
                new_mgdef.Database = DataBaseName
                new_mgdef.Server = ServerName
                Dim mgdef As MGDefinition = MGDefinition.Load(new_mgdef.Server, new_mgdef.Database, new_mgdef.Cube)
                mgdef.AddFormat(MeasureName, graph_type, filename)
                mgdef.Save()
            End If

        Catch ex As Exception
            ' Any failure, from creating the folder to saving the definition, is passed to
            ' Utility.E instead of propagating.
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes this measure's default mini-graph entry from the cube's MGDefinition, but only after
    ''' the user confirms.
    ''' </summary>
    Private Sub MiniGraph_RemoveMGforMeasure()
        Dim graph_type As String = cfg_orig.GetValue(Of String)("cp_graph_type")
        Dim path_to_dir As String

        Try
            path_to_dir = String.Format("{0}\GarroTix.CubePlayer\MG\{1}", Environment.GetFolderPath(Environment.SpecialFolder.Personal), graph_type)
            If IO.Directory.Exists(path_to_dir) = False Then
                IO.Directory.CreateDirectory(path_to_dir)
            End If

            ' The settings string is cleared only after the user confirms the removal.
            If MessageBox.Show("You are about to remove MG default definition for measure" + vbNewLine + vbNewLine + MeasureName + vbNewLine + vbNewLine + "Do you want to continue?", "CubePlayer", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Return
            btnSettings.Tag = Nothing

            Dim new_mgdef As New MGDefinition
            new_mgdef.Cube = CubeName
            new_mgdef.Database = DataBaseName
            new_mgdef.Server = ServerName
            Dim mgdef As MGDefinition = MGDefinition.Load(new_mgdef.Server, new_mgdef.Database, new_mgdef.Cube)
            mgdef.RemoveFormat(MeasureName)
            mgdef.Save()

            ' When the dialog was opened for a measure default, the change is flagged and Cancel
            ' is disabled, leaving OK as the button that closes the dialog.
            If bMG_IsIt_MG_Default = True Then
                MGDefaultsSettings_Chganged = True
                btnCancel.Enabled = False
                btnOk.Enabled = True
            End If
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Set by the removal above. It is public so code outside the form can read it after the dialog
    ''' closes.
    ''' </summary>
    Public Property MGDefaultsSettings_Chganged() As Boolean
        Get
            Return bMGDefaultsSettings_Chganged
        End Get
        Set(ByVal value As Boolean)
            bMGDefaultsSettings_Chganged = value
        End Set
    End Property

    ''' <summary>
    ''' Enables the trend colour and forecast controls only while one of the six fitted trends is
    ''' ticked. Minimum, Maximum and Average do not count, because their colours come from their own
    ''' combos. With none ticked, the forecast resets to 0, so SetConfiguration writes
    ''' TrendLineForecast=0.
    ''' </summary>
    Private Sub CheckStateTrend()
        If (chkExponent.Checked Or chkFourier.Checked Or chkLogarithmic.Checked Or chkPolynom.Checked Or chkMovingAverage.Checked Or chkPower.Checked) Then
            ComboTrendColor.Enabled = True
            NumForecast.Enabled = True
        Else
            NumForecast.Value = Decimal.Zero
            NumForecast.Enabled = False
            ComboTrendColor.Enabled = False
        End If
        Preview()
    End Sub

    ''' <summary>
    ''' Each trend handler follows the same order: update the dependent controls, clear Stacked if
    ''' this trend was just ticked, then redraw. Unticking also raises CheckedChanged, so the
    ''' Stacked check runs only on ticking.
    ''' </summary>
    Private Sub chkPolinom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPolynom.CheckedChanged
        CheckStateTrend()
        If chkPolynom.Checked = True Then
            CoordinateTrendAndStackedSettings()
        End If
        Preview()
    End Sub

    Private Sub chkPower_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPower.CheckedChanged
        CheckStateTrend()
        If chkPower.Checked = True Then
            CoordinateTrendAndStackedSettings()
        End If
        Preview()
    End Sub

    Private Sub chkFourie_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFourier.CheckedChanged
        CheckStateTrend()
        If chkFourier.Checked = True Then
            CoordinateTrendAndStackedSettings()
        End If
        Preview()
    End Sub

    Private Sub chkLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLogarithmic.CheckedChanged
        CheckStateTrend()
        If chkLogarithmic.Checked = True Then
            CoordinateTrendAndStackedSettings()
        End If
        Preview()
    End Sub

    ''' <summary>
    ''' Ticking Stacked clears all nine trend checkboxes after a notice. Each cleared box raises its
    ''' own handler, which sees it unticked, so Stacked is not cleared again. Each of those handlers
    ''' also redraws the preview.
    ''' </summary>
    Private Sub chkStacked_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStacked.CheckedChanged
        If chkStacked.Checked = True Then
            If (chkExponent.Checked Or chkFourier.Checked Or chkLogarithmic.Checked Or chkPolynom.Checked Or chkMovingAverage.Checked Or chkMaximum.Checked Or chkMinimum.Checked Or chkAverage.Checked Or chkPower.Checked) = True Then
                MessageBox.Show("Option Stacked will uncheck all Trend line checkboxes", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                chkExponent.Checked = False
                chkFourier.Checked = False
                chkLogarithmic.Checked = False
                chkPolynom.Checked = False
                chkMovingAverage.Checked = False
                chkPower.Checked = False
                chkMinimum.Checked = False
                chkMaximum.Checked = False
                chkAverage.Checked = False
            End If
        End If
        Preview()
    End Sub

    Private Sub chkExponent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkExponent.CheckedChanged
        CheckStateTrend()
        If chkExponent.Checked = True Then
            CoordinateTrendAndStackedSettings()
        End If
        Preview()
    End Sub

    Private Sub chkMoving_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMovingAverage.CheckedChanged
        CheckStateTrend()
        If chkMovingAverage.Checked = True Then
            CoordinateTrendAndStackedSettings()
        End If
        Preview()
    End Sub

    Private Sub chkMax_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMaximum.CheckedChanged
        CheckStateTrend()
        If chkMaximum.Checked = True Then
            CoordinateTrendAndStackedSettings()
        End If
        Preview()
    End Sub

    Private Sub chkMin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMinimum.CheckedChanged
        CheckStateTrend()
        If chkMinimum.Checked = True Then
            CoordinateTrendAndStackedSettings()
        End If
        Preview()
    End Sub

    Private Sub chkAvg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAverage.CheckedChanged
        CheckStateTrend()
        If chkAverage.Checked = True Then
            CoordinateTrendAndStackedSettings()
        End If
        Preview()
    End Sub

    ''' <summary>
    ''' Adjusts which options apply to the new graph type, then resets the dialog to that type's
    ''' defaults and rebuilds the sample renderer.
    ''' </summary>
    Private Sub cmbType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbType.SelectedIndexChanged
        ' Data bars and pins force min/max Y on and lock it, disable Stacked and apply the
        ' negative trend rules. Other types unlock it, enable Stacked and apply the positive
        ' rules.
        If (SelectedGraphType = "data_bar" Or SelectedGraphType = "data_bar_percent" Or SelectedGraphType = "pin") Then
            chkMaxY.Checked = True
            chkMaxY.Enabled = False
            chkExceptions.Enabled = True
            ApplyRules_Trends_Negative()
            chkStacked.Enabled = False
        Else
            chkMaxY.Enabled = True
            chkExceptions.Enabled = False
            chkStacked.Enabled = True
            ApplyRules_Trends_Positive()
        End If

        ' The NKM options apply only to the plain "data_bar" type.
        If SelectedGraphType = "data_bar" Then
            ChkDataBarNumericNKM.Enabled = True
            ChkNMKNoDecimal.Enabled = True
        Else
            ChkDataBarNumericNKM.Enabled = False
            ChkNMKNoDecimal.Enabled = False
        End If

        ' Pins disable the four Srafure options, Spread and Stacked, and enable relative pin size.
        ' Every other type turns the Srafure options and Spread back on and disables relative pin
        ' size.
        If SelectedGraphType = "pin" Then
            ChkSrafure.Enabled = False
            ChkSrafure1.Enabled = False
            ChkSrafure2.Enabled = False
            ChkSrafure3.Enabled = False
            chkExceptions.Enabled = True
            ChkPinRelativeSize.Enabled = True
            chkSpread.Enabled = False
            chkStacked.Enabled = False
        Else
            ChkSrafure.Enabled = True
            ChkSrafure1.Enabled = True
            ChkSrafure2.Enabled = True
            ChkSrafure3.Enabled = True
            ' Exceptions stay available for every type: MiniGraphConfigurator's defaults turn them
            ' on for bar, line and area as well as for the data bar and pin types.
            chkExceptions.Enabled = True
            ChkPinRelativeSize.Enabled = False
            chkSpread.Enabled = True
        End If

        '29102009
        ShowConfiguration(MiniGraphConfigurator.CreateDefault_Only(cfg_orig, MeasureName, SelectedGraphType, MeasureMax, MeasureMin, Nothing), "")

        ' After the defaults are shown, they are pushed into the current renderer's configuration.
        ' The table source then creates a renderer from that configuration, so the preview
        ' reflects the new type.
        If sampleRenderer IsNot Nothing Then
            SetConfiguration(sampleRenderer.Configuration)
            If tbl IsNot Nothing Then
                sampleRenderer = DirectCast(tbl, CubePlayerTableSource).MiniGraph.CreateRenderer(sampleRenderer.Configuration)
            Else
                sampleRenderer = tblstatic.MiniGraph.CreateRenderer(sampleRenderer.Configuration)
            End If
            Preview()
        End If
        FirstPass = True
        LblGraphType.Text = cmbType.SelectedItem.ToString

    End Sub

    ''' <summary>
    ''' MiniGraph_LoadSettings already redraws, so this click renders the preview twice.
    ''' </summary>
    Private Sub btnSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSettings.Click
        MiniGraph_LoadSettings()
        Preview()
    End Sub

    Private Sub btnSchema_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSchema.Click
        MiniGraph_LoadSchema()
        Preview()
    End Sub

    ''' <summary>
    ''' Reset calls CreateDefault with GraphType, whereas a type change calls CreateDefault_Only
    ''' with cfg_orig and SelectedGraphType.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ShowConfiguration(MiniGraphConfigurator.CreateDefault(MeasureName, GraphType, MeasureMax, MeasureMin), "")
        Preview()
    End Sub


    Private Property ColorBackgroundPrevious() As Boolean
        Get
            Return bColorBackgroundPrevious
        End Get
        Set(ByVal value As Boolean)
            bColorBackgroundPrevious = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes MMG, which btnOk_Click uses to decide whether the dialog writes its options back
    ''' into cfg_orig.
    ''' </summary>
    Public Property MeasureMGDefault() As Boolean
        Get
            Return MMG
        End Get
        Set(ByVal value As Boolean)
            MMG = value
        End Set
    End Property


    ''' <summary>
    ''' In measure-default mode the dialog closes with OK without writing to cfg_orig. Otherwise
    ''' every option is copied into cfg_orig before closing.
    ''' </summary>
    Public Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        If MMG = True Then
            Me.DialogResult = DialogResult.OK
            SamoRenderiraj = False
            Me.Close()
        Else

            SetConfiguration(cfg_orig)
            Me.DialogResult = DialogResult.OK
            ' SamoRenderiraj becomes True only when merge rows and merge columns both equal
            ' MRowsPrevious and MColsPrevious, bDaLiSmoLoadali is False and ChkBackground is
            ' ticked. Any other combination sets it False.
            Dim BL_bez_SMO_Load As Boolean = False
            If MRowsPrevious <> Me.chkMergeRows.Checked Or MColsPrevious <> Me.chkMergeColumns.Checked Or _
            bDaLiSmoLoadali = True _
           Or Not ChkBackground.Checked Then
                SamoRenderiraj = False
            Else
                SamoRenderiraj = True
            End If
            Me.Close()
        End If
    End Sub
End Class
End Namespace
