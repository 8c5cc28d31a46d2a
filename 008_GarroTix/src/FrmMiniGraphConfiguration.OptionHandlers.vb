' Event handlers for the mini graph configuration dialog: nearly every option control's change
' event calls Preview, so the sample graph is drawn again after each edit. Some handlers first
' enable or disable dependent controls, or clear check boxes that cannot be on together with the
' one just changed. Clearing a box raises that box's own handler, so one click can render the
' preview more than once. Configurations are loaded from and saved to .mgc files in a
' per-graph-type folder under Documents, going in through ShowConfiguration and out through
' SetConfiguration on a clone of cfg_orig. SetControlsForNUmericGraph switches most options off at
' once.
Imports GarroTix.MiniGraph

' Joins the rest of the dialog in GarroTix/CubePlayer/Viewer (README: FrmMiniGraphConfiguration).
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FrmMiniGraphConfiguration
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    Private Sub OnButtonHelpClick(ByVal MySender As System.Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        ' Any exception while showing help is caught and dropped, so the click simply has no
        ' effect.
        Try
            Dim currentLanguage As String = ""
            ' A null culture skips the name checks and opens English help.
            If My.Resources.CubePlayerLocalization.Culture Is Nothing = False Then
                currentLanguage = My.Resources.CubePlayerLocalization.Culture.Name.ToString()
                ' The names are matched exactly, so a regional variant such as "de-AT" matches
                ' none of them and reaches the final Else, which also opens English help.
                If currentLanguage = "hr-HR" Then
                    GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.MiniGraph, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.Croatian)
                ElseIf currentLanguage = "de-DE" Then
                    GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.MiniGraph, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.German)
                ElseIf currentLanguage = "es-ES" Then
                    GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.MiniGraph, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.Spanish)
                ElseIf currentLanguage = "fr-FR" Then
                    GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.MiniGraph, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.French)
                ElseIf currentLanguage = "" Then
                    GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.MiniGraph, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English)
                Else
                    GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.MiniGraph, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English)
                End If
            Else
                GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.MiniGraph, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub chkWidthAuto_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkWidthAuto.CheckedChanged
        ' Auto width turns off manual entry: numWidth can be edited only while chkWidthAuto is
        ' unchecked. Height works the same way below.
        numWidth.Enabled = Not chkWidthAuto.Checked
        Preview()
    End Sub

    Private Sub chkHightAuto_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHightAuto.CheckedChanged
        NumenumHight.Enabled = Not chkHightAuto.Checked
        Preview()
    End Sub

    Private Sub LabelHight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelHight.Click

    End Sub

    ''' <summary>
    ''' ChkSingleSerieColor also raises CheckStateChanged, which chkSingle_Serie_Color handles with
    ''' the same two steps, so one click sets the combo's Enabled twice and renders the preview
    ''' twice.
    ''' </summary>
    Private Sub chkSingleSerieColor_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkSingleSerieColor.CheckedChanged
        ComboSingleSerieColor.Enabled = ChkSingleSerieColor.Checked
        Preview()
    End Sub

    ''' <summary>
    ''' Each of the five color combos (single series, maximum, minimum, average, trend) calls
    ''' SetExampleColors before Preview.
    ''' </summary>
    Private Sub chkColor_Single(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboSingleSerieColor.SelectedIndexChanged
        SetExampleColors()
        Preview()
    End Sub

    Private Sub chkColor_Max(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboMaksimumColor.SelectedIndexChanged
        SetExampleColors()
        Preview()
    End Sub

    Private Sub chkColorMin(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboMinimumColor.SelectedIndexChanged
        SetExampleColors()
        Preview()
    End Sub

    Private Sub chkColorAvg(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboAverageColor.SelectedIndexChanged
        SetExampleColors()
        Preview()
    End Sub

    Private Sub chkColorForecast(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboTrendColor.SelectedIndexChanged
        SetExampleColors()
        Preview()
    End Sub

    Private Sub NumBarWidthPixel_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumBarWidthPixel.ValueChanged
        Preview()
    End Sub

    Private Sub NumOverlap_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumOverlap.ValueChanged
        Preview()
    End Sub

    ''' <summary>
    ''' chkBar and chkBarWidth both handle NumBarSize.ValueChanged, so each change of bar size calls
    ''' Preview twice.
    ''' </summary>
    Private Sub chkBar(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumBarSize.ValueChanged
        Preview()
    End Sub

    Private Sub chkBarWidth(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumBarSize.ValueChanged
        Preview()
    End Sub

    ''' <summary>
    ''' Checking chkRedish while the dots are on clears chkMinMaxDots. That change raises
    ''' chkMinMaxDots1, which finds the dots off and only previews. chkRedish_CheckedChanged then
    ''' previews again for the same click.
    ''' </summary>
    Private Sub chkRedish1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRedish.CheckStateChanged
        If chkRedish.Checked = True AndAlso chkMinMaxDots.Checked = True Then
            chkMinMaxDots.Checked = False
        End If
        Preview()
    End Sub

    ''' <summary>
    ''' Min/max dots and chkRedish cannot both be on. Turning dots on clears chkRedish, and turning
    ''' chkRedish on clears the dots. chkMinMaxDots_CheckedChanged also fires for the same
    ''' click, so Preview runs twice.
    ''' </summary>
    Private Sub chkMinMaxDots1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMinMaxDots.CheckStateChanged
        If chkRedish.Checked = True AndAlso chkMinMaxDots.Checked = True Then
            chkRedish.Checked = False
        End If
        Preview()
    End Sub

    Private Sub chkSingle_Serie_Color(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkSingleSerieColor.CheckStateChanged
        ComboSingleSerieColor.Enabled = ChkSingleSerieColor.Checked
        Preview()
    End Sub

    Private Sub chkboxMax(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMaximum.CheckedChanged
        ' Each series check box (maximum, minimum, average) enables only its own color combo. The
        ' box's Checked value is not changed by this.
        ComboMaksimumColor.Enabled = chkMaximum.Checked
        Preview()
    End Sub

    Private Sub chkboxMin(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMinimum.CheckedChanged
        ComboMinimumColor.Enabled = chkMinimum.Checked
        Preview()
    End Sub

    Private Sub chkboxAvg(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAverage.CheckedChanged
        ComboAverageColor.Enabled = chkAverage.Checked
        Preview()
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Preview()
    End Sub

    Private Sub ChkBackground_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkBackground.CheckedChanged
        Preview()
    End Sub

    Private Sub chkOutline_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOutline.CheckedChanged
        Preview()
    End Sub

    Private Sub chKLegend_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chKLegend.CheckedChanged
        Preview()
    End Sub

    ''' <summary>
    ''' ChkNMKNoDecimal and ChkDataBarNumericNKM exclude each other. Checking one clears the other,
    ''' whose handler sees itself unchecked and only previews, so Preview runs twice per switch.
    ''' Unchecking either one leaves the other as it is.
    ''' </summary>
    Private Sub ChkDataBarNumericNKM_CheckedChanged_NoDecimal(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkNMKNoDecimal.CheckedChanged
        If ChkNMKNoDecimal.Checked = True Then
            ChkDataBarNumericNKM.Checked = False
        End If
        Preview()
    End Sub

    Private Sub ChkDataBarNumericNKM_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkDataBarNumericNKM.CheckedChanged
        If ChkDataBarNumericNKM.Checked = True Then
            ChkNMKNoDecimal.Checked = False
        End If
        Preview()
    End Sub

    Private Sub ChkNumericValuesFormat_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkNumericValuesShortFormat.CheckedChanged
        Preview()
    End Sub

    Private Sub numFontSizeNumbersValues_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numFontSizeNumbersValues.ValueChanged
        Preview()
    End Sub

    Private Sub ChkYnumbers_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkYnumbers.CheckedChanged
        Preview()
    End Sub

    Private Sub ChkPinRelative_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkPinRelativeSize.CheckedChanged
        Preview()
    End Sub

    Private Sub ChkXLabels_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkXLabels.CheckedChanged
        Preview()
    End Sub

    Private Sub chkYaxis_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkYaxis.CheckedChanged
        Preview()
    End Sub

    Private Sub chkXaxis_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkXaxis.CheckedChanged
        ' Updates which x-axis value options can be edited, then renders.
        SetX_MM_Avg_Values_Enabled()
        Preview()
    End Sub

    ''' <summary>
    ''' ChkMMValues, ChkAvg, ChkFirstLast and ChkNumericValuesShortFormat are enabled only while
    ''' chkXaxis is checked. Their Checked values are left alone, so turning the axis off keeps the
    ''' earlier choices for when it is turned back on.
    ''' </summary>
    Private Sub SetX_MM_Avg_Values_Enabled()
        If chkXaxis.Checked = True Then
            ChkMMValues.Enabled = True
            ChkAvg.Enabled = True
            ChkFirstLast.Enabled = True
            ChkNumericValuesShortFormat.Enabled = True
        Else
            ChkMMValues.Enabled = False
            ChkAvg.Enabled = False
            ChkFirstLast.Enabled = False
            ChkNumericValuesShortFormat.Enabled = False
        End If
    End Sub

    Private Sub NumFontSize_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumFontSize.ValueChanged
        Preview()
    End Sub

    Private Sub NumFontSizeX_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumFontSizeX.ValueChanged
        Preview()
    End Sub

    Private Sub chkMergeColumns_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMergeColumns.CheckedChanged
        Preview()
    End Sub

    Private Sub chkMergeRows_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMergeRows.CheckedChanged
        Preview()
    End Sub

    Private Sub chkMaxY_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMaxY.CheckedChanged
        Preview()
    End Sub

    Private Sub chkSpread_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSpread.CheckedChanged
        Preview()
    End Sub

    Private Sub chkInverted_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkInverted.CheckedChanged
        Preview()
    End Sub

    Private Sub chkExceptions_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkExceptions.CheckedChanged
        Preview()
    End Sub

    Private Sub chkRedish_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkRedish.CheckedChanged
        Preview()
    End Sub

    Private Sub chkMinMaxDots_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMinMaxDots.CheckedChanged
        Preview()
    End Sub

    Private Sub NumForecast_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumForecast.ValueChanged
        Preview()
    End Sub

    Private Sub NumLegendWidth_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumLegendWidth.ValueChanged
        Preview()
    End Sub

    Private Sub NumLegendFontSize_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumLegendFontSize.ValueChanged
        Preview()
    End Sub

    ''' <summary>
    ''' chKLegend has two CheckedChanged handlers, chKLegend_CheckedChanged and this one, so
    ''' toggling the legend renders twice. Only this one syncs the legend size controls.
    ''' </summary>
    Private Sub chk_Legend(ByVal sender As Object, ByVal e As System.EventArgs) Handles chKLegend.CheckedChanged
        CheckForLegendState()
        Preview()
    End Sub

    Private Sub CheckForLegendState()
        ' Legend font size and width can be edited only while chKLegend is checked.
        NumLegendFontSize.Enabled = chKLegend.Checked
        NumLegendWidth.Enabled = chKLegend.Checked
    End Sub

    Private Sub numXrotation_value(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumXrotation.ValueChanged
        Preview()
    End Sub

    Private Sub MM_value(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkMMValues.CheckedChanged
        Preview()
    End Sub

    Private Sub Avg_value(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkAvg.CheckedChanged
        Preview()
    End Sub

    Private Sub FirstLast_value(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkFirstLast.CheckedChanged
        Preview()
    End Sub

    Private Sub numYrotation_value(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumYrotation.ValueChanged
        Preview()
    End Sub

    Private Sub chkSrafure_value(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkSrafure.CheckedChanged
        ' ChkSrafure/ChkSrafure1 and ChkSrafure2/ChkSrafure3 are two pairs that cannot be on at
        ' the same time, although both boxes of one pair may be on together. The states of this
        ' pair are saved first and written back at the end; writing an unchanged Checked value
        ' raises no CheckedChanged, so the write-back does not start another round.
        Dim localsrafure As Boolean = False
        Dim enetrysrafure As Boolean = False
        localsrafure = ChkSrafure.Checked
        enetrysrafure = ChkSrafure1.Checked
        ' If either box of this pair is checked, both boxes of the other pair are cleared, and
        ' each clear runs that box's handler.
        If ChkSrafure.Checked = True Or ChkSrafure1.Checked = True Then

            ChkSrafure2.Checked = False
            ChkSrafure3.Checked = False
        End If
        ChkSrafure.Checked = localsrafure
        ChkSrafure1.Checked = enetrysrafure
        Preview()
    End Sub

    ''' <summary>
    ''' Same pair logic as chkSrafure_value, entered from ChkSrafure1.
    ''' </summary>
    Private Sub chkSrafure1_value(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkSrafure1.CheckedChanged
        Dim localsrafure As Boolean = False
        Dim enetrysrafure As Boolean = False
        localsrafure = ChkSrafure.Checked
        enetrysrafure = ChkSrafure1.Checked
        If ChkSrafure.Checked = True Or ChkSrafure1.Checked = True Then

            ChkSrafure2.Checked = False
            ChkSrafure3.Checked = False
        End If
        ChkSrafure.Checked = localsrafure
        ChkSrafure1.Checked = enetrysrafure
        Preview()
    End Sub

    ''' <summary>
    ''' Mirror of the first pair's logic: checking ChkSrafure2 or ChkSrafure3 clears ChkSrafure and
    ''' ChkSrafure1.
    ''' </summary>
    Private Sub chkSrafure2_value(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkSrafure2.CheckedChanged
        Dim localsrafure As Boolean = False
        Dim enetrysrafure As Boolean = False
        localsrafure = ChkSrafure2.Checked
        enetrysrafure = ChkSrafure3.Checked
        If ChkSrafure2.Checked = True Or ChkSrafure3.Checked = True Then
            ' Example: ChkSrafure is on and the user checks ChkSrafure2. This handler saves
            ' true/false for ChkSrafure2/3, then clears ChkSrafure. The handler for ChkSrafure
            ' saves false/false, clears nothing and previews. Back here ChkSrafure1 is already
            ' off, the pair is restored, and Preview runs a second time.
            ChkSrafure.Checked = False
            ChkSrafure1.Checked = False

        End If
        ChkSrafure2.Checked = localsrafure
        ChkSrafure3.Checked = enetrysrafure
        Preview()
    End Sub

    ''' <summary>
    ''' Same pair logic as chkSrafure2_value, entered from ChkSrafure3.
    ''' </summary>
    Private Sub chkSrafure3_value(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkSrafure3.CheckedChanged
        Dim localsrafure As Boolean = False
        Dim enetrysrafure As Boolean = False
        localsrafure = ChkSrafure2.Checked
        enetrysrafure = ChkSrafure3.Checked
        If ChkSrafure2.Checked = True Or ChkSrafure3.Checked = True Then
            ChkSrafure.Checked = False
            ChkSrafure1.Checked = False

        End If
        ChkSrafure2.Checked = localsrafure
        ChkSrafure3.Checked = enetrysrafure
        Preview()
    End Sub

    ''' <summary>
    ''' Loaded files come from a folder per graph type:
    ''' Documents\GarroTix.CubePlayer\MG\&lt;cp_graph_type of cfg_orig&gt;. The folder is created
    ''' first so the dialog always opens there.
    ''' </summary>
    Private Sub btnConfigurationLoad_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnConfigurationLoad.Click
        Dim fileName As String
        Dim dir As String = cfg_orig.GetValue(Of String)("cp_graph_type")
        Try
            dir = String.Format("{0}\GarroTix.CubePlayer\MG\{1}", System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments), dir)
            If IO.Directory.Exists(dir) = False Then
                IO.Directory.CreateDirectory(dir)
            End If
            Dim ofd As New System.Windows.Forms.OpenFileDialog
            ofd.Filter = "MiniGraph Configuration|*.mgc"
            ofd.DefaultExt = "mgc"
            ofd.InitialDirectory = dir
            ' Cancelling returns before any state changes. A Return inside the Try also skips the
            ' Preview after End Try, so a cancelled dialog draws nothing.
            If ofd.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return
            ' DaliSmoLoadali is set only after a file was chosen. This method does not reset it,
            ' even when the loading below throws.
            DaliSmoLoadali = True
            fileName = ofd.FileName
            ' btnSettings.Tag is cleared before the file is read, so it is cleared even when the
            ' chosen file fails to load.
            btnSettings.Tag = Nothing

            Dim cfg As IMiniGraphConfiguration = GarroTix.Orion.Poly.Load(Of IMiniGraphConfiguration)(fileName)
            ' The measure value stored in the file is overwritten with MeasureName, so a
            ' configuration saved for one measure is applied to the current one.
            cfg.SetValue("measure", MeasureName)
            If sampleRenderer Is Nothing = False Then
                ' When a sample renderer exists, its BufferedImage is cleared and the renderer's
                ' ConfigurationValues are passed to cfg.CopyValues before the configuration is
                ' shown.
                sampleRenderer.BufferedImage = Nothing
                cfg.CopyValues(sampleRenderer.Configuration.ConfigurationValues)
            End If
            ' The graph type passed on is cfg_orig's cp_graph_type, not a value read from the
            ' loaded file.
            ShowConfiguration(cfg, cfg_orig.GetValue(Of String)("cp_graph_type"))
            Preview()
        Catch ex As Exception
            ' On failure the error goes to Utility.E and the Preview below still runs once. On
            ' success Preview runs twice, once inside the Try and once after it.
            GarroTix.Orion.Utility.E(ex)
        End Try
        Preview()
    End Sub

    Private Sub btnConfigurationSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnConfigurationSave.Click

        Dim fileName As String
        Dim dir As String = cfg_orig.GetValue(Of String)("cp_graph_type")
        Try
            ' Save uses the same per-graph-type folder under Documents as load and creates it if
            ' needed, so both dialogs open in the same place.
            dir = String.Format("{0}\GarroTix.CubePlayer\MG\{1}", System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments), dir)
            If IO.Directory.Exists(dir) = False Then
                IO.Directory.CreateDirectory(dir)
            End If
            Dim ofd As New System.Windows.Forms.SaveFileDialog
            ofd.Filter = "MiniGraph Configuration|*.mgc"
            ' With DefaultExt set, a name typed without an extension is saved with .mgc.
            ofd.DefaultExt = "mgc"
            ofd.InitialDirectory = dir
            ' Cancelling returns without writing anything.
            If ofd.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return
            fileName = ofd.FileName

            ' The dialog's current settings are written into a Poly.Clone of cfg_orig through
            ' SetConfiguration, and that clone, not cfg_orig, is what Poly.Save writes.
            Dim cfg As IMiniGraphConfiguration = GarroTix.Orion.Poly.Clone(cfg_orig)
            SetConfiguration(cfg)
            GarroTix.Orion.Poly.Save(cfg, fileName)

        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try

    End Sub

    Private Sub btnMGAddDefaultForMeasure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAddDefaultMGforMeasure.Click
        ' Errors from setting or removing the measure's default mini graph go to Utility.E instead
        ' of leaving the handler.
        Try
            MiniGraph_SetMGforMeasure()
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

    Private Sub btnMGRemoveDefaultForMeasure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRemoveMGforMeasure.Click
        Try
            MiniGraph_RemoveMGforMeasure()
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

    Private Sub CheckBoxDataBarPercentAndValue_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxDataBarPercentAndValue.CheckedChanged
        Preview()
    End Sub

    Private Sub CheckBoxNumeric_First_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxNumeric_First.CheckedChanged
        ' CheckBoxNumeric_First, _Last and _Sum act like a radio group: checking one clears the
        ' other two, whose handlers see themselves unchecked and change nothing. Unchecking the
        ' checked one leaves all three off.
        If CheckBoxNumeric_First.Checked = True Then
            CheckBoxNumeric_Last.Checked = False
            CheckBoxNumeric_Sum.Checked = False
        End If

    End Sub

    Private Sub CheckBoxNumeric_Last_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxNumeric_Last.CheckedChanged
        If CheckBoxNumeric_Last.Checked = True Then
            CheckBoxNumeric_First.Checked = False
            CheckBoxNumeric_Sum.Checked = False
        End If

    End Sub

    Private Sub CheckBoxNumeric_Sum_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxNumeric_Sum.CheckedChanged
        If CheckBoxNumeric_Sum.Checked = True Then
            CheckBoxNumeric_First.Checked = False
            CheckBoxNumeric_Last.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Turns off most option controls in one step, including load, save, reset and the per-measure
    ''' default buttons. Setting Enabled raises no CheckedChanged or ValueChanged, so none of the
    ''' handlers above run and no preview is drawn from here. Controls not named here keep their
    ''' Enabled state, among them numWidth, NumenumHight, NumForecast,
    ''' CheckBoxDataBarPercentAndValue and the CheckBoxNumeric_First/Last/Sum group.
    ''' </summary>
    Private Sub SetControlsForNUmericGraph()
        ChkSrafure.Enabled = False
        ChkSrafure1.Enabled = False
        ChkSrafure2.Enabled = False
        ChkSrafure3.Enabled = False
        NumYrotation.Enabled = False

        ChkFirstLast.Enabled = False
        ChkAvg.Enabled = False
        ChkMMValues.Enabled = False
        NumXrotation.Enabled = False

        chkMinMaxDots.Enabled = False
        chKLegend.Enabled = False
        chkRedish.Enabled = False
        chkExceptions.Enabled = False

        chkInverted.Enabled = False

        chkSpread.Enabled = False
        chkMaxY.Enabled = False
        NumLegendFontSize.Enabled = False

        NumLegendWidth.Enabled = False

        chkMergeRows.Enabled = False
        chkMergeColumns.Enabled = False

        NumFontSizeX.Enabled = False
        NumFontSize.Enabled = False

        chkYaxis.Enabled = False
        ' chkXaxis and its dependent value options are disabled directly here.
        ' SetX_MM_Avg_Values_Enabled would enable the options again while chkXaxis is still
        ' checked.
        chkXaxis.Enabled = False
        ChkXLabels.Enabled = False
        ChkPinRelativeSize.Enabled = False
        ChkYnumbers.Enabled = False
        numFontSizeNumbersValues.Enabled = False
        ChkNumericValuesShortFormat.Enabled = False
        ChkDataBarNumericNKM.Enabled = False
        ChkNMKNoDecimal.Enabled = False
        chKLegend.Enabled = False

        chkOutline.Enabled = False
        ChkBackground.Enabled = False
        chkAverage.Enabled = False
        chkMinimum.Enabled = False

        ChkSingleSerieColor.Enabled = False
        chkMinMaxDots.Enabled = False
        chkRedish.Enabled = False
        NumBarSize.Enabled = False
        NumOverlap.Enabled = False
        NumBarWidthPixel.Enabled = False
        ComboAverageColor.Enabled = False
        ComboTrendColor.Enabled = False
        ComboMinimumColor.Enabled = False
        ComboMaksimumColor.Enabled = False
        ComboSingleSerieColor.Enabled = False
        LabelHight.Enabled = False
        chkHightAuto.Enabled = False
        ' Disabling the auto size boxes does not change numWidth or NumenumHight, which keep
        ' whatever Enabled state their auto box last gave them.
        chkWidthAuto.Enabled = False
        btnSchema.Enabled = False
        btnSettings.Enabled = False
        btnReset.Enabled = False

        chkAverage.Enabled = False
        chkMinimum.Enabled = False
        chkMaximum.Enabled = False

        chkMovingAverage.Enabled = False
        chkExponent.Enabled = False
        chkStacked.Enabled = False
        chkLogarithmic.Enabled = False
        chkFourier.Enabled = False
        chkPower.Enabled = False
        chkPolynom.Enabled = False

        ChkMMValues.Enabled = False
        ChkAvg.Enabled = False
        ChkFirstLast.Enabled = False
        btnConfigurationLoad.Enabled = False
        btnConfigurationSave.Enabled = False
        ButtonAddDefaultMGforMeasure.Enabled = False
        ButtonRemoveMGforMeasure.Enabled = False
        ChkNumericValuesShortFormat.Enabled = False

    End Sub

End Class
End Namespace
