' Fills the mini graph configuration dialog from a stored configuration, or resets it to preset
' values when none is given. ShowConfiguration reads each configuration key into a local and
' chooses the graph-type combo entry. It then writes the values into the checkboxes and numeric
' boxes, replacing out-of-range values with fixed fallbacks. It also turns the stored trend string
' into trend checkboxes and color combo selections. Afterwards it runs the helper routines in a
' fixed order: ribbon toggle operation, enable states, example colors, trends, legend, preview.
' Check_MG_IsIt_MG_Default calls BlockAll to lock the dialog when the measure has a predefined
' mini graph in the table source. The helpers share the form's controls and fields such as
' FirstPass, MColsPrevious, MRowsPrevious and bMG_IsIt_MG_Default.
Imports GarroTix.Common.Tooltips
Imports GarroTixSystemLibraries
Imports GarroTix.MiniGraph

' Joins the rest of the dialog in GarroTix/CubePlayer/Viewer (README: FrmMiniGraphConfiguration).
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FrmMiniGraphConfiguration
    Inherits C1.Win.C1Ribbon.C1RibbonForm


    ''' <summary>
    ''' MGtype is either empty, a KLIK-prefixed ribbon command, or a graph type name that overrides
    ''' the stored type when picking the combo entry. The locals start at defaults that apply
    ''' whenever a key is not read for the current branch or graph type.
    ''' </summary>
    Private Sub ShowConfiguration(ByVal cfg As IMiniGraphConfiguration, Optional ByVal MGtype As String = "")
        Dim type As String
        Dim manual_width As Boolean
        Dim graphWidth As Decimal
        Dim manual_hight As Boolean
        Dim hight As Decimal
        Dim useNumericNKm As Boolean = False
        Dim useNumericNKmNoDecimal As Boolean = False
        Dim minmaxy As Boolean
        Dim mergerows As Boolean
        Dim mergecolumns As Boolean
        Dim stacked As Boolean
        Dim Inverted As Boolean
        Dim grayscale As Boolean
        Dim minmaxdots As Boolean
        Dim trendtype As String = String.Empty
        Dim spread As Boolean
        Dim redgraph As Boolean
        Dim exceptionuse As Boolean
        Dim legend As Boolean = False
        Dim outline As Boolean = False
        Dim Xaxis As Boolean = False
        Dim Yaxis As Boolean = False
        Dim Ynumbers As Boolean = False
        Dim Xlabels As Boolean = False
        Dim fontsizex As Decimal = 5
        Dim xrotation As Decimal = -1
        Dim background As Boolean = False
        Dim singleseriecolorchk As Boolean = False
        Dim singleseriecoloractual As Integer = -1
        Dim minymax As Boolean = False
        Dim avgvalue As Boolean = False
        Dim firstlast As Boolean = False
        Dim databar As Boolean = False
        Dim pinrelative As Boolean = False
        Dim numericshortformat As Boolean = False

        ' With no configuration, the preset values are written straight into the controls, and
        ' only afterwards are the trend states and the preview refreshed.
        If cfg Is Nothing Then
            Try
#Region "Default  MG configuration \ presets"
                type = "numeric"
                manual_width = False
                graphWidth = Nothing
                manual_hight = False
                hight = Nothing
                Me.NumForecast.Value = 0
                minmaxy = True
                mergerows = False
                mergecolumns = False
                stacked = False
                Inverted = False
                grayscale = False
                redgraph = False
                exceptionuse = False
                minmaxdots = False
                trendtype = Nothing
                spread = False

                chkMaxY.Checked = True
                chkMergeRows.Checked = False
                chkMergeColumns.Checked = False
                chkStacked.Checked = False
                chkInverted.Checked = False
                chkGrayscale.Checked = False
                chkRedish.Checked = True
                chkExceptions.Checked = True
                chkSpread.Checked = False
                chkMinMaxDots.Checked = False
                chkWidthAuto.Checked = False
                numWidth.Value = 0
                background = False
                chkHightAuto.Checked = False
                NumenumHight.Value = 0
                Me.ChkSingleSerieColor.Checked = False
                ' These presets match the fallbacks used when a stored value is out of range:
                ' overlap 80, legend width and bar size -1, font sizes 5.
                NumOverlap.Value = 80
                NumBarSize.Value = -1
                NumBarWidthPixel.Value = -1
                NumFontSize.Value = 5
                ChkYnumbers.Checked = False
                ComboMinimumColor.SelectedIndex = 0
                ComboMaksimumColor.SelectedIndex = 0
                ComboAverageColor.SelectedIndex = 0
                ComboTrendColor.SelectedIndex = 0
                ComboSingleSerieColor.SelectedIndex = 1
                chKLegend.Checked = False
                chkXaxis.Checked = False
                chkYaxis.Checked = False
                chkOutline.Checked = False
                NumLegendWidth.Value = -1
                NumLegendFontSize.Value = 5
                ChkXLabels.Checked = False
                NumFontSizeX.Value = 5
                NumXrotation.Value = 0
                NumYrotation.Value = 0
                ChkSrafure.Checked = False
                ChkSrafure1.Checked = False
                ChkSrafure2.Checked = False
                ChkSrafure3.Checked = False
                ChkPinRelativeSize.Checked = True
                ChkNMKNoDecimal.Checked = False
                ' Called last, after every control has been reset, so both routines see the preset
                ' values rather than whatever the dialog showed before.
                CheckStateTrend()
                Preview()
#End Region
            Catch ex As Exception
                MessageBox.Show("Show Configuration" & vbCrLf & ex.Message & "", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Else
            ' An empty or KLIK-prefixed MGtype means the stored cp_graph_type is used. For
            ' example, "KLIK_MAXY" takes the type from cfg, while "line" is used as is and later
            ' selects combo index 2.
            If MGtype = "" Or MGtype.StartsWith("KLIK") Then
                type = cfg.GetValue(Of String)("cp_graph_type")
            Else
                type = MGtype
            End If
            ' Stays True for DataBar and Numeric graphs, because the check below reads min_max_y
            ' only for the other types.
            minmaxy = True
            ' All color combos are reset to their first entry, so a trend color that the trend
            ' string never names keeps that entry.
            SetDefaultCombos()
            background = cfg.GetValue(Of Boolean)("manual_background")
            manual_width = cfg.GetValue(Of Boolean)("manual_width")
            graphWidth = cfg.GetValue(Of Decimal)("width")
            useNumericNKm = cfg.GetValue(Of Boolean)("use_databar_numeric_nkm")
            useNumericNKmNoDecimal = cfg.GetValue(Of Boolean)("use_databar_numeric_nkm_nodecimal")
            manual_hight = cfg.GetValue(Of Boolean)("manual_hight")
            hight = cfg.GetValue(Of Decimal)("hight")
            ' DataBar and Numeric leave chkMaxY.Enabled unchanged. Pin forces the Y range on and
            ' disables the box. Every other type reads min_max_y and enables the box.
            If Not (cfg.MiniGraphType = MiniGraphType.DataBar) Then
                If Not (cfg.MiniGraphType = MiniGraphType.Numeric) Then
                    If cfg.MiniGraphType = MiniGraphType.Pin Then
                        minmaxy = True
                        chkMaxY.Enabled = False
                    Else
                        minmaxy = cfg.GetValue(Of Boolean)("min_max_y")
                        chkMaxY.Enabled = True
                    End If
                End If
            End If
            mergerows = cfg.MergeRows
            mergecolumns = cfg.MergeColumns
            stacked = cfg.Stacked
            Inverted = cfg.Inverted
            grayscale = cfg.Grayscale
            redgraph = cfg.GetValue(Of Boolean)("single_serie_negative_points_in_red")
            exceptionuse = cfg.GetValue(Of Boolean)("exception_use")
            minmaxdots = cfg.GetValue(Of Boolean)("minmax_dots")
            trendtype = cfg.GetValue(Of String)("trend")
            spread = cfg.Spread
            pinrelative = cfg.GetValue(Of Boolean)("pin_relative")

            numericshortformat = cfg.GetValue(Of Boolean)("NumericVSF")
            minymax = cfg.GetValue(Of Boolean)("min_max_values")
            avgvalue = cfg.GetValue(Of Boolean)("avg_values")
            firstlast = cfg.GetValue(Of Boolean)("first_last_values")
            databar = cfg.GetValue(Of Boolean)("data_bar_value_and_percent")

            ' These seven reads share one Try. If one key throws, an error is shown and the keys
            ' after it keep their False defaults.
            Try
                singleseriecolorchk = cfg.GetValue(Of Boolean)("single_serie_color")
                legend = cfg.GetValue(Of Boolean)("legend")
                outline = cfg.GetValue(Of Boolean)("outline")
                Xaxis = cfg.GetValue(Of Boolean)("Xaxis")
                Yaxis = cfg.GetValue(Of Boolean)("Yaxis")
                Ynumbers = cfg.GetValue(Of Boolean)("Ynumbers")
                Xlabels = cfg.GetValue(Of Boolean)("Xlabels")
            Catch ex As Exception
                MessageBox.Show("Show Configuration" & vbCrLf & ex.Message & "", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            ' Holds an OLE color integer. A negative value is treated further down as no chosen
            ' color.
            singleseriecoloractual = cfg.GetValue(Of Integer)("singleseriecolor")

            ' Called with False for every type. The numeric case below calls it again with True,
            ' just before SetControlsForNUmericGraph.
            InitNumeric(False)

#Region "Set Combo"
            ' bar and bar_stacked both map to index 1. A type string not listed here leaves the
            ' current combo selection as it was.
            Select Case type
                Case "numeric"
                    cmbType.SelectedIndex = 0
                    InitNumeric(True)
                    SetControlsForNUmericGraph()
                Case "bar"
                    cmbType.SelectedIndex = 1
                Case "bar_stacked"
                    cmbType.SelectedIndex = 1
                Case "line"
                    cmbType.SelectedIndex = 2
                Case "area"
                    cmbType.SelectedIndex = 3
                Case "bar_horizontal"
                    cmbType.SelectedIndex = 4
                Case "data_bar"
                    cmbType.SelectedIndex = 5
                Case "data_bar_percent"
                    cmbType.SelectedIndex = 6
                Case "pin"
                    cmbType.SelectedIndex = 7
            End Select
#End Region

            ' type is reloaded from cp_graph_type here. From this point on, including the data_bar
            ' test further down, it follows the stored type even when MGtype chose the combo
            ' entry.
            Try
                type = cfg.GetValue(Of String)("cp_graph_type")
                manual_width = cfg.GetValue(Of Boolean)("manual_width")
                graphWidth = cfg.GetValue(Of Decimal)("width")
                manual_hight = cfg.GetValue(Of Boolean)("manual_hight")
                hight = cfg.GetValue(Of Decimal)("hight")
                chkMaxY.Checked = minmaxy

                chkMergeRows.Checked = mergerows
                chkMergeColumns.Checked = mergecolumns
                chkStacked.Checked = stacked
                chkInverted.Checked = Inverted
                chkGrayscale.Checked = grayscale
                chkRedish.Checked = redgraph
                chkExceptions.Checked = exceptionuse
                chkSpread.Checked = spread
                chkMinMaxDots.Checked = minmaxdots
                ' The auto checkboxes show the inverse of the manual flags, so manual_width True
                ' leaves chkWidthAuto unchecked.
                chkWidthAuto.Checked = (Not manual_width)

                Me.ChkSingleSerieColor.Checked = singleseriecolorchk

                ChkDataBarNumericNKM.Checked = useNumericNKm
                ChkNMKNoDecimal.Checked = useNumericNKmNoDecimal


                ChkXLabels.Checked = Xlabels
                ChkYnumbers.Checked = Ynumbers

                CheckBoxDataBarPercentAndValue.Checked = databar

#Region "Set numeric controls"
                ' Overlap is accepted only from 1 to 100; anything else becomes 80. For example, a
                ' stored 0 shows 80 and a stored 100 shows 100.
                If cfg.GetValue(Of Decimal)("overlap") > 0 AndAlso cfg.GetValue(Of Decimal)("overlap") < 101 Then
                    NumOverlap.Value = cfg.GetValue(Of Decimal)("overlap")
                Else
                    NumOverlap.Value = 80
                End If
                ' Legend width is accepted from 1 to 499, otherwise -1.
                If cfg.GetValue(Of Decimal)("LegendWidth") > 0 AndAlso cfg.GetValue(Of Decimal)("LegendWidth") < 500 Then
                    NumLegendWidth.Value = cfg.GetValue(Of Decimal)("LegendWidth")
                Else
                    NumLegendWidth.Value = -1
                End If


                ' These font sizes must be strictly between 5 and 21, so only 6 to 20 pass. A
                ' stored 25 falls back to 5, which is also the value shown for a stored 5.
                If cfg.GetValue(Of Decimal)("LegendFontSize") > 5 AndAlso cfg.GetValue(Of Decimal)("LegendFontSize") < 21 Then
                    NumLegendFontSize.Value = cfg.GetValue(Of Decimal)("LegendFontSize")
                Else
                    NumLegendFontSize.Value = 5
                End If
                If cfg.GetValue(Of Decimal)("XFontSize") > 5 AndAlso cfg.GetValue(Of Decimal)("XFontSize") < 21 Then
                    NumFontSizeX.Value = cfg.GetValue(Of Decimal)("XFontSize")
                Else
                    NumFontSizeX.Value = 5
                End If
                ' Rotations are accepted from 0 to 359, so a stored 360 or -5 is shown as 0.
                If cfg.GetValue(Of Decimal)("Xrotation") > -1 AndAlso cfg.GetValue(Of Decimal)("Xrotation") < 360 Then
                    NumXrotation.Value = cfg.GetValue(Of Decimal)("Xrotation")
                Else
                    NumXrotation.Value = 0
                End If
                If cfg.GetValue(Of Decimal)("Yrotation") > -1 AndAlso cfg.GetValue(Of Decimal)("Yrotation") < 360 Then
                    NumYrotation.Value = cfg.GetValue(Of Decimal)("Yrotation")
                Else
                    NumYrotation.Value = 0
                End If

                ' A bar width of 1 or less is shown as -1.
                If cfg.GetValue(Of Decimal)("barwidth") > 1 Then
                    NumBarSize.Value = cfg.GetValue(Of Decimal)("barwidth")
                Else
                    NumBarSize.Value = -1
                End If
                If cfg.GetValue(Of Decimal)("NumericValuesFontSize") > 5 AndAlso cfg.GetValue(Of Decimal)("NumericValuesFontSize") < 21 Then
                    numFontSizeNumbersValues.Value = cfg.GetValue(Of Decimal)("NumericValuesFontSize")
                Else
                    numFontSizeNumbersValues.Value = 5
                End If

#End Region
                chkXaxis.Checked = Xaxis
                chkYaxis.Checked = Yaxis
                chKLegend.Checked = legend
                chkOutline.Checked = outline

                ' No range check is applied here. If the control rejects the value, the Catch
                ' below shows the error, and every assignment after this one in the Try is
                ' skipped, including the trend parsing.
                numWidth.Value = graphWidth
                ' Unlike the other font sizes, the Y font size accepts the whole range 5 to 20,
                ' including 5 itself.
                If cfg.GetValue(Of Decimal)("Yfontsize") < 5 Or cfg.GetValue(Of Decimal)("Yfontsize") > 20 Then
                    NumFontSize.Value = 5                        'SPR 4326: because of the previously allowed font size 252 (until SP 3.5.24 when this maximum value control was corrected), if it is saved from menu and font size is 252, the MG will show this FS 
                Else                                             'In this case, default values are entered and each MG customized will have FS 252 (when saved from the menu)
                    NumFontSize.Value = cfg.GetValue(Of Decimal)("Yfontsize")
                End If
                ' A negative stored color selects index 1, the same entry the preset branch uses.
                ' Otherwise the OLE value is converted to a Color and its Name is looked up with
                ' IndexOfColor.
                If singleseriecoloractual < 0 Then
                    Me.ComboSingleSerieColor.SelectedIndex = 1
                Else
                    Me.ComboSingleSerieColor.SelectedIndex = Me.IndexOfColor(Drawing.ColorTranslator.FromOle(singleseriecoloractual).Name)
                End If

                ChkSrafure.Checked = cfg.GetValue(Of Boolean)("Srafure")
                ChkSrafure1.Checked = cfg.GetValue(Of Boolean)("Srafure1")
                ChkSrafure2.Checked = cfg.GetValue(Of Boolean)("Srafure2")
                ChkSrafure3.Checked = cfg.GetValue(Of Boolean)("Srafure3")

                chkHightAuto.Checked = (Not manual_hight)
                NumenumHight.Value = hight
                ChkBackground.Checked = background


                'The default behaviour is MIN MAX on.

                ChkMMValues.Checked = minymax
                ChkAvg.Checked = avgvalue
                ChkFirstLast.Checked = firstlast
                ChkNumericValuesShortFormat.Checked = numericshortformat
                CheckCombos() 'All positive values will be shown, we check if some combo is remaining null, and then we set them.
                ChkPinRelativeSize.Checked = pinrelative
                ' The trend string holds entries separated by "|", and each entry holds
                ' ";"-separated key=value items. For example,
                ' "TrendLineTypeEnum=Maximum;Color=n|TrendLineTypeEnum=Polynom" checks chkMaximum
                ' and applies color n to ComboMaksimumColor. Its second entry checks chkPolynom if
                ' that control exists.
                If Not trendtype Is Nothing Then
                    Dim TrendsString() As String = trendtype.Split("|".ToCharArray())
                    Dim backColorTrendLine As Color = Drawing.ColorTranslator.FromOle(255)
                    Dim MinTrendEncountered As Boolean = False, MaxTrendEncountered As Boolean = False, AverageTrendEncountered As Boolean = False, ForecastTrendEncountered As Boolean = False
                    Dim indexOfColorTrendCombos As Integer = 0

                    For Each TrendString As String In TrendsString
                        Dim TrendStringItems() As String = TrendString.Split(";".ToCharArray())
                        ' The flags are reset for each entry, so a Color item colors only the
                        ' trend type named earlier in the same entry. A Color item placed before
                        ' the type item changes no combo.
                        MinTrendEncountered = False : MaxTrendEncountered = False : AverageTrendEncountered = False : ForecastTrendEncountered = False
                        For Each TrendStringItem As String In TrendStringItems
                            ' An item without "=" gives a one-element array. Reading index 1 of it
                            ' for a matched key throws, and the outer Catch then abandons the
                            ' remaining trends.
                            Dim KeyValueTrendItem() As String = TrendStringItem.Split("=".ToCharArray())
                            If KeyValueTrendItem(0) = "TrendLineTypeEnum" Then
                                Dim theControlString As String = "chk" & KeyValueTrendItem(1)
                                ' The control name is "chk" plus the type value and is searched
                                ' only among Panel2's direct children, so unknown types are
                                ' silently ignored. Any found type other than Maximum, Minimum or
                                ' Average counts as a forecast trend and colors ComboTrendColor.
                                If Panel2.Controls.ContainsKey(theControlString) Then
                                    CType(Panel2.Controls(theControlString), CheckBox).Checked = True 'check the trend from trendtype string
                                    If KeyValueTrendItem(1) = "Maximum" Then
                                        MaxTrendEncountered = True
                                    ElseIf KeyValueTrendItem(1) = "Minimum" Then
                                        MinTrendEncountered = True
                                    ElseIf KeyValueTrendItem(1) = "Average" Then
                                        AverageTrendEncountered = True
                                    Else
                                        ForecastTrendEncountered = True
                                    End If
                                End If

                            ElseIf KeyValueTrendItem(0) = "TrendLineForecast" Then
                                ' The text is converted to Decimal with the current culture. A
                                ' non-numeric value throws and ends the trend parsing through the
                                ' outer Catch.
                                NumForecast.Value = CType(KeyValueTrendItem(1), Decimal)
                            ElseIf KeyValueTrendItem(0) = "Color" Then
                                ' Color values are OLE integers, turned back into a Color whose
                                ' Name is matched against the combo entries.
                                backColorTrendLine = Drawing.ColorTranslator.FromOle(CType(KeyValueTrendItem(1), Integer))
                                Dim nameColorTrendLine As String = backColorTrendLine.Name
                                indexOfColorTrendCombos = IndexOfColor(nameColorTrendLine)
                                'Now we spread this value to the right combo

                                If MaxTrendEncountered Then
                                    ComboMaksimumColor.SelectedIndex = indexOfColorTrendCombos
                                ElseIf MinTrendEncountered Then
                                    ComboMinimumColor.SelectedIndex = indexOfColorTrendCombos
                                ElseIf AverageTrendEncountered Then
                                    ComboAverageColor.SelectedIndex = indexOfColorTrendCombos
                                ElseIf ForecastTrendEncountered Then
                                    ComboTrendColor.SelectedIndex = indexOfColorTrendCombos
                                End If
                            End If
                        Next
                    Next
                End If
            Catch ex As Exception
                MessageBox.Show("Show Configuration" & vbCrLf & ex.Message & "", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            ' MColsPrevious and MRowsPrevious capture the merge states only on the first load.
            ' They are taken before SetRibbonToggleButtonOperation, so they record the stored
            ' values, not a ribbon toggle.
            If Me.FirstPass Then
                MColsPrevious = chkMergeColumns.Checked
                MRowsPrevious = chkMergeRows.Checked
                FirstPass = False

            End If

            ' Runs after the stored values are in place, so a KLIK command overrides the matching
            ' checkbox. A plain graph type string changes nothing here.
            SetRibbonToggleButtonOperation(MGtype)
            CheckSingleSerieColor()

            SetExampleColors()
            CheckStateTrend()
            CheckColorsCombos()
            CheckForLegendState()
            SetX_MM_Avg_Values_Enabled() 'This gives the control to each of the check boxes regarding MM,AV and CronologyFL without taking care of the combo MGType

            ' The preview is drawn only after all values and enable states are final.
            Preview()

            ' Uses the reloaded stored type, so data_bar_percent and every other type disable the
            ' value-and-percent option.
            If type = "data_bar" Then
                CheckBoxDataBarPercentAndValue.Enabled = True
            Else
                CheckBoxDataBarPercentAndValue.Enabled = False
            End If
            ' The merge checkboxes are always disabled after loading, even when a ribbon command
            ' has just changed their values.
            Me.chkMergeColumns.Enabled = False
            Me.chkMergeRows.Enabled = False

            ' These three keys are read outside every Try, so a failure here is not caught in this
            ' method.
            Me.CheckBoxNumeric_First.Checked = cfg.GetValue(Of Boolean)("show_first")
            Me.CheckBoxNumeric_Last.Checked = cfg.GetValue(Of Boolean)("show_last")
            Me.CheckBoxNumeric_Sum.Checked = cfg.GetValue(Of Boolean)("show_sum")


            ' At least one of First, Last and Sum stays on: when neither First nor Last is
            ' checked, Sum is forced on. The same rule is applied again after
            ' Check_MG_IsIt_MG_Default.
            If Not (Me.CheckBoxNumeric_First.Checked) AndAlso Not (Me.CheckBoxNumeric_Last.Checked) Then
                Me.CheckBoxNumeric_Sum.Checked = True
            End If

            Check_MG_IsIt_MG_Default()

            If Not (Me.CheckBoxNumeric_First.Checked) AndAlso Not (Me.CheckBoxNumeric_Last.Checked) Then
                Me.CheckBoxNumeric_Sum.Checked = True
            End If


        End If
    End Sub

    ''' <summary>
    ''' Disables every direct child of the form first, then re-enables only Panel1, Cancel and the
    ''' remove button, so the order of these steps matters. OK stays disabled and MMG is set to
    ''' True.
    ''' </summary>
    Private Sub BlockAll()
        For Each p As Control In Me.Controls
            p.Enabled = False
        Next
        Me.Panel1.Enabled = True
        Me.btnCancel.Enabled = True
        Me.btnOk.Enabled = False
        Me.ButtonRemoveMGforMeasure.Enabled = True
        Me.MMG = True
    End Sub


    ''' <summary>
    ''' Applies only when tbl is set and its Ak is "MGPreset". If tbl is not a
    ''' CubePlayerTableSource, CType throws InvalidCastException.
    ''' </summary>
    Private Sub Check_MG_IsIt_MG_Default()


        'Determinare se e MG - Default MG sau MGp in functie de tbl.ak 

        If Not (tbl Is Nothing) Then
            If CType(tbl, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).Ak = "MGPreset" Then 'if mgpreset == true
                If Not CType(tbl, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).MGpredefinitions Is Nothing Then
                    For Each a As String In CType(tbl, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).MGpredefinitions
                        ' Each predefinition is matched by a case-insensitive prefix against the
                        ' measure name. For example, MeasureName "[Measures].[Sales]" matches
                        ' "[measures].[sales] | Profile.mgc", which gives the title "... - Sales -
                        ' Predefined MG settings < Profile >".
                        If a.ToLower.StartsWith(MeasureName.ToLower) Then 'compares MEASURE NAME to MGProfile(MEASURE NAME)
                            BlockAll() 'setez tot la dezactivat lasand doar butonul de remove MG

                            Dim shortMeasureName As String = "" : shortMeasureName = MeasureName.Replace("[Measures].[", "")
                            ' Drops the last character, which is the closing bracket of a name of
                            ' the form "[Measures].[X]".
                            shortMeasureName = shortMeasureName.Substring(0, shortMeasureName.Length - 1)
                            Dim mgName As String = ""
                            ' VB's Split treats " | " as one delimiter. An entry without it leaves
                            ' mgName empty, so the title ends in "<  >".
                            Dim s As String() = Split(a, " | ")
                            If s.Length > 1 Then mgName = s(1)
                            mgName = mgName.Replace(".mgc", "")
                            Me.Text = My.Resources.CubePlayerLocalization.Z00069_MiniGraf_Config & " - " & shortMeasureName & " - Predefined MG settings < " & mgName & " >"
                            ' Set only on a match and never reset here, so a True from an earlier
                            ' call remains.
                            MG_IsIt_MG_Default = True
                        End If
                    Next
                End If
            End If
        End If


    End Sub


    ''' <summary>
    ''' Wraps bMG_IsIt_MG_Default; Check_MG_IsIt_MG_Default is the only code shown that sets it.
    ''' </summary>
    Private Property MG_IsIt_MG_Default() As Boolean
        Get
            Return bMG_IsIt_MG_Default
        End Get
        Set(ByVal value As Boolean)
            bMG_IsIt_MG_Default = value
        End Set
    End Property

#Region "Aply rules trends for different MGP types"

    ''' <summary>
    ''' Disables the seven trend checkboxes without changing their Checked state.
    ''' ApplyRules_Trends_Positive re-enables exactly the same set.
    ''' </summary>
    Private Sub ApplyRules_Trends_Negative()

        chkExponent.Enabled = False
        chkFourier.Enabled = False
        chkPolynom.Enabled = False
        chkMovingAverage.Enabled = False
        chkMaximum.Enabled = False
        chkMinimum.Enabled = False
        chkAverage.Enabled = False

    End Sub

    Private Sub ApplyRules_Trends_Positive()

        chkExponent.Enabled = True
        chkFourier.Enabled = True
        chkPolynom.Enabled = True
        chkMovingAverage.Enabled = True
        chkMaximum.Enabled = True
        chkMinimum.Enabled = True
        chkAverage.Enabled = True

    End Sub

#End Region


    ''' <summary>
    ''' The first exact match sets one checkbox and returns. Graph type names, an empty string and
    ''' any unmatched command leave every control untouched.
    ''' </summary>
    Private Sub SetRibbonToggleButtonOperation(ByVal OperationOrMGtype As String)
        If OperationOrMGtype = "KLIK_MERGE_ROWS" Then chkMergeRows.Checked = True : Exit Sub
        If OperationOrMGtype = "KLIK_UN_MERGE_ROWS" Then chkMergeRows.Checked = False : Exit Sub
        If OperationOrMGtype = "KLIK_MERGE_COLS" Then chkMergeColumns.Checked = True : Exit Sub
        If OperationOrMGtype = "KLIK_UN_MERGE_COLS" Then chkMergeColumns.Checked = False : Exit Sub
        If OperationOrMGtype = "KLIK_MAXY" Then chkMaxY.Checked = True : Exit Sub
        If OperationOrMGtype = "KLIK_UN_MAXY" Then chkMaxY.Checked = False : Exit Sub
        If OperationOrMGtype = "KLIK_INVERTED" Then chkInverted.Checked = True : Exit Sub
        If OperationOrMGtype = "KLIK_UN_INVERTED" Then chkInverted.Checked = False : Exit Sub
        If OperationOrMGtype = "KLIK_STACKED" Then chkStacked.Checked = True : Exit Sub
        If OperationOrMGtype = "KLIK_UN_STACKED" Then chkStacked.Checked = False : Exit Sub


    End Sub


    ''' <summary>
    ''' The single-series color combo can be used only while its checkbox is checked.
    ''' </summary>
    Private Sub CheckSingleSerieColor()
        If Me.ChkSingleSerieColor.Checked Then
            Me.ComboSingleSerieColor.Enabled = True
        Else
            Me.ComboSingleSerieColor.Enabled = False
        End If
    End Sub

    'Will check the combos of the selected trends for coloring.
    Private Sub CheckColorsCombos()
        ' Only ever sets Enabled to False, for the three combos whose trend is unchecked.
        ' ComboTrendColor is not touched here.
        Try
            If Not chkMaximum.Checked Then ComboMaksimumColor.Enabled = False
            If Not chkMinimum.Checked Then ComboMinimumColor.Enabled = False

            If Not chkAverage.Checked Then ComboAverageColor.Enabled = False
        Catch ex As Exception
            MessageBox.Show("Show Configuration - CheckColorsCombos" & vbCrLf & ex.Message & "", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces an empty selection (-1) with the first entry. It runs before the trend parsing,
    ''' which can still change the selections afterwards.
    ''' </summary>
    Private Sub CheckCombos()
        Try
            If Me.ComboMaksimumColor.SelectedIndex < 0 Then ComboMaksimumColor.SelectedIndex = 0
            If Me.ComboMinimumColor.SelectedIndex < 0 Then ComboMinimumColor.SelectedIndex = 0
            If Me.ComboAverageColor.SelectedIndex < 0 Then ComboAverageColor.SelectedIndex = 0
            If Me.ComboTrendColor.SelectedIndex < 0 Then ComboTrendColor.SelectedIndex = 0
            If Me.ComboSingleSerieColor.SelectedIndex < 0 Then ComboSingleSerieColor.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show("Show Configuration - Check Combos" & vbCrLf & ex.Message & "", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Every combo goes to index 0, including the single-series combo, which the preset branch sets
    ''' to 1. An empty combo throws, and the error is shown instead.
    ''' </summary>
    Private Sub SetDefaultCombos()
        Try
            Me.ComboMaksimumColor.SelectedIndex = 0
            Me.ComboMinimumColor.SelectedIndex = 0
            Me.ComboAverageColor.SelectedIndex = 0
            Me.ComboTrendColor.SelectedIndex = 0
            Me.ComboSingleSerieColor.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show("Show Configuration - SetDefaultCombos" & vbCrLf & ex.Message & "", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Each sample label takes the color named by its combo's text with spaces removed, so "Light
    ''' Steel Blue" becomes Color.FromName("LightSteelBlue"). Empty text falls back to
    ''' LightSteelBlue for the single-series label and to Black for the others.
    ''' </summary>
    Private Sub SetExampleColors()

        Try  'We give the control to the labels an other param then the combo list
            Dim litera As String = "black"
            Dim thecolor As Color
            Dim thecode As String = ""
            thecode = Me.ComboSingleSerieColor.Text

            If String.IsNullOrEmpty(thecode) Then
                thecolor = Color.LightSteelBlue
            Else
                thecolor = Color.FromName(Replace(Me.ComboSingleSerieColor.Text, " ", ""))
            End If
            Me.LabelSingleSeriesColor.BackColor = thecolor

            thecode = Me.ComboTrendColor.Text
            If String.IsNullOrEmpty(thecode) Then
                thecolor = Color.Black
            Else
                thecolor = Color.FromName(Replace(Me.ComboTrendColor.Text, " ", ""))
            End If

            Me.LabelForecastColor.BackColor = thecolor


            thecode = Me.ComboMaksimumColor.Text
            If String.IsNullOrEmpty(thecode) Then
                thecolor = Color.Black
            Else
                thecolor = Color.FromName(Replace(Me.ComboMaksimumColor.Text, " ", ""))
            End If
            Me.LabelMaximumColor.BackColor = thecolor

            thecode = Me.ComboMinimumColor.Text
            If String.IsNullOrEmpty(thecode) Then
                thecolor = Color.Black
            Else
                thecolor = Color.FromName(Replace(Me.ComboMinimumColor.Text, " ", ""))
            End If
            Me.LabelMinimumColor.BackColor = thecolor

            thecode = Me.ComboAverageColor.Text
            If String.IsNullOrEmpty(thecode) Then
                thecolor = Color.Black
            Else
                thecolor = Color.FromName(Replace(Me.ComboAverageColor.Text, " ", ""))
            End If
            Me.LabelAverageColor.BackColor = thecolor

        Catch ex As Exception
            MessageBox.Show("Show Configuration - SetExampleColors" & vbCrLf & ex.Message & "", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub


End Class
End Namespace
