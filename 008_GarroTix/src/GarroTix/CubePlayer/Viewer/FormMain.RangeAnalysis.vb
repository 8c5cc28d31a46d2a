' Writes a range analysis into a results table's style store and then re-applies the grid's
' results mode; a range analysis here is a set of colour bands, each with low and high bounds, for
' one measure. Each SetRanges_RangeAnalysisResults variant first asks the user to confirm. It then
' removes the style keys and QueryTableResult lists left by an earlier range measure. Last, it
' writes one group of keys per range, plus shared keys for count, measure, direction and presence.
' Each SetRanges_DoJob variant sets the previous-view flag and then calls
' FormMain.MainForm.SetRanges. SetTableExtendedTableProperties_ApplyStatic reads that flag and
' IsNormalPlusSubTotalView, and uses them to choose between replaying the current results mode's
' menu handler and rebuilding the extended table, with or without KPI image lists.
Imports CubePlayer.BIAnalysis.Viewer
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports C1.Win.C1FlexGrid
Imports System.Drawing.Drawing2D
Imports GarroTix.Connectors.MSOlap80.Constants
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports C1.Win.C1Chart
Imports System.Resources
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer

Partial Public Class FormMain
    Inherits MainFormBase


#Region " Dll Overrides "


#Region "  newly added    "


#End Region

#End Region


#Region "  new overriden functions Percent For Every ROw needed for the Chart report loading "

    ''' <summary>
    ''' Returns True only when this is not a first run, ProductVer is not "2.0" and the user answers
    ''' Yes. Each early Return Nothing converts to False in a Boolean function. CPTRS is passed
    ''' ByRef, but only its members are changed here, never the reference itself.
    ''' </summary>
    Public Function SetRanges_RangeAnalysisResultsStatic(ByRef CPTRS As CubePlayerResultsTableSource, ByVal MrMa As RangeAnalysis.RangeMeasure, ByVal IsItFirstRun As Boolean) As Boolean
#Region "  new added "
        If IsItFirstRun Then
            ' On the first run nothing is written and no prompt is shown.
            Return Nothing
        End If
        ' for the iIsItFirstRun
        Dim oRangeMeasure As RangeAnalysis.RangeMeasure = MrMa
        Dim RFunctionReturn As Boolean = False
        If Me.ProductVer = "2.0" Then
            Return Nothing
        End If
        Dim btmpRuN As Boolean
        ' The prompt text is the localized resource Z00105_RA with a question mark appended. Any
        ' answer other than Yes returns before any style key is touched.
        btmpRuN = MessageBox.Show(My.Resources.CubePlayerLocalization.Z00105_RA _
          & "?", "CubePlayer", _
          MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes
        If btmpRuN = False Then
            Return Nothing
        End If
        Dim MSg1 As String = ""
        Dim IfirsTrun As Boolean = True
        Dim IR As Integer = 0
        Dim IRangeNumber As Integer = 0
        Dim SRangeMeasure As String = ""
        RFunctionReturn = True
        'for ginei default tote

        If CPTRS.QueryTableResult.DoIHaveRanges Then
            ' this is for the case at which the users click to add another range measure then first has to from the previous ranges reset the system values
            ' and reset in addition the 3 internal values values for ranges attached to QueryTableResults
            IRangeNumber = CPTRS.QueryTableResult.RangeNumber
            ' The old count and measure are read from QueryTableResult, not from MrMa, because the
            ' keys being removed were built from the previous measure's name. If RangeNumber is 0,
            ' the loop runs no times and only the shared keys are removed.
            SRangeMeasure = CPTRS.QueryTableResult.RangeMeasure
            ' Remove previous settings
            Dim iStartRP As Integer = 0
            For iStartRP = 0 To IRangeNumber - 1
                ' Removes the four keys for index iStartRP. For a previous measure Sales with
                ' RangeNumber 2, that is range_Sales_0_back_ through range_Sales_1_high_. The
                ' names must match those written in the loop below, or stale entries stay in the
                ' style store.
                CPTRS.IQueryTableStyle.RemoveValue("range_" & SRangeMeasure & "_" & iStartRP.ToString & "_back_")
                CPTRS.IQueryTableStyle.RemoveValue("range_" & SRangeMeasure & "_" & iStartRP.ToString & "_fore_")
                CPTRS.IQueryTableStyle.RemoveValue("range_" & SRangeMeasure & "_" & iStartRP.ToString & "_low_")
                CPTRS.IQueryTableStyle.RemoveValue("range_" & SRangeMeasure & "_" & iStartRP.ToString & "_high_")
            Next iStartRP
            'remove general styles 
            CPTRS.IQueryTableStyle.RemoveValue("range_" & SRangeMeasure & "_description_")
            ' range_do_I_have_ranges_ is not removed here; it is overwritten at the end of the
            ' method instead.
            CPTRS.IQueryTableStyle.RemoveValue("range_number_")
            CPTRS.IQueryTableStyle.RemoveValue("range_measure_")
            CPTRS.IQueryTableStyle.RemoveValue("range_measure_direction_")

            ' clean the range values kept in QueryTableResults
            If CPTRS.QueryTableResult.RangeBackColor IsNot Nothing Then
                ' Each list is cleared only when it exists, so a result that never held ranges
                ' does not raise a null reference here.
                CPTRS.QueryTableResult.RangeBackColor.Clear()
            End If
            If CPTRS.QueryTableResult.RangeForeColor IsNot Nothing Then
                CPTRS.QueryTableResult.RangeForeColor.Clear()
            End If
            If CPTRS.QueryTableResult.RangeMaximum IsNot Nothing Then
                CPTRS.QueryTableResult.RangeMaximum.Clear()
            End If
            If CPTRS.QueryTableResult.RangeMinimum IsNot Nothing Then
                CPTRS.QueryTableResult.RangeMinimum.Clear()
            End If

            ' After this reset QueryTableResult reports no ranges. The method never sets these
            ' three fields again; it only writes style keys.
            CPTRS.QueryTableResult.DoIHaveRanges = False
            CPTRS.QueryTableResult.RangeMeasure = ""
            CPTRS.QueryTableResult.RangeNumber = 0
        End If


        Dim SRN As String
#End Region
        ' for all other 
        For Each oRange As RangeAnalysis.Range In oRangeMeasure.Ranges

            ' The shared keys are written once, on the first range. A measure with no ranges
            ' therefore writes none of them, only range_do_I_have_ranges_ = False below.
            If IfirsTrun Then
                ' The description joins the measure name, the range count and the first range's
                ' caption with "||". For Sales with 3 ranges and a first caption of "x <= 10", it
                ' gives "Sales||3||x <= 10".
                SRN = oRangeMeasure.QueryMeasure.MeasureName _
                & "||" & oRangeMeasure.Ranges.Count.ToString & "||" & oRange.Caption

                CPTRS.IQueryTableStyle.SetValue("range_" & oRangeMeasure.QueryMeasure.MeasureName & "_description_", SRN)
                CPTRS.IQueryTableStyle.SetValue("range_number_", oRangeMeasure.Ranges.Count)
                CPTRS.IQueryTableStyle.SetValue("range_measure_", oRangeMeasure.QueryMeasure.MeasureName)

                ' Direction comes from the first range's caption only. The caption is split on
                ' "<=", and True is stored when there is text after a "<=" and the part before it
                ' contains "<". So "10 < x <= 20" splits into "10 < x " and " 20" and gives True,
                ' while "x <= 20" gives False. A caption with no "<=" at all also gives False.
                Dim As_RangeUsers = Split(oRange.Caption, "<=")
                If As_RangeUsers.Length() > 1 Then
                    If As_RangeUsers(0).Contains("<") = False Then
                        CPTRS.IQueryTableStyle.SetValue("range_measure_direction_", False)
                    Else
                        CPTRS.IQueryTableStyle.SetValue("range_measure_direction_", True)
                    End If
                Else
                    CPTRS.IQueryTableStyle.SetValue("range_measure_direction_", False)

                End If


            End If
            ' IR is the zero-based position in Ranges, so the keys run from _0_ to Count-1. This
            ' matches range_number_ and the removal loop's 0 To RangeNumber - 1 on a later run.
            CPTRS.IQueryTableStyle.SetValue("range_" & oRangeMeasure.QueryMeasure.MeasureName & "_" & IR.ToString & "_back_", oRange.BackColor)
            CPTRS.IQueryTableStyle.SetValue("range_" & oRangeMeasure.QueryMeasure.MeasureName & "_" & IR.ToString & "_fore_", oRange.ForeColor)
            CPTRS.IQueryTableStyle.SetValue("range_" & oRangeMeasure.QueryMeasure.MeasureName & "_" & IR.ToString & "_low_", oRange.LowValue)
            CPTRS.IQueryTableStyle.SetValue("range_" & oRangeMeasure.QueryMeasure.MeasureName & "_" & IR.ToString & "_high_", oRange.HighValue)
            IfirsTrun = False
            IR += 1
        Next

        ' Written on every confirmed run, even with zero ranges, so a measure with no bands
        ' overwrites an earlier True.
        If oRangeMeasure.Ranges.Count > 0 Then
            CPTRS.IQueryTableStyle.SetValue("range_do_I_have_ranges_", True)
        Else
            CPTRS.IQueryTableStyle.SetValue("range_do_I_have_ranges_", False)
        End If

        Return RFunctionReturn
    End Function

    ''' <summary>
    ''' The flag set here is one of the two that SetTableExtendedTableProperties_ApplyStatic checks,
    ''' and it steers that method to replay the results-mode handler instead of rebuilding the
    ''' extended table. With DoJob False nothing changes.
    ''' </summary>
    Public Sub SetRanges_DoJobStatic(ByRef CPTRS As CubePlayerResultsTableSource, ByVal DoJob As Boolean)
        If DoJob Then
            CPTRS.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = True
            FormMain.MainForm.SetRanges(Me, Nothing)
        End If
    End Sub


#End Region


    ''' <summary>
    ''' Works on ActiveCubePlayerResultsTableSource. It reads DisplayMode and ResultsMode before any
    ''' call, so the mode reapplied is the one active on entry.
    ''' </summary>
    Public Sub SetTableExtendedTableProperties_ApplyStatic()
        With ActiveCubePlayerResultsTableSource
            Dim bresult As Boolean
            Dim StariDisplawMod As DisplayModeEnum
            StariDisplawMod = .DisplayMode
            Dim StariResultMod As GridResultsModeEnum
            StariResultMod = .ResultsMode
            ' If we are in KPI alerts view to be displayed we return nothing cause at the moment if flashcard implimentation this crashes the programm!!!!
            If .QueryTableResult.RowCount > 200 OrElse .QueryTableResult.ColumnCount > 200 Then
                ' bresult is True for any table over 200 rows or over 200 columns, whatever the
                ' display mode; otherwise it is True only in DisplayResults mode. For example, 250
                ' rows in another display mode still gives True.
                bresult = True
            Else
                If StariDisplawMod <> DisplayModeEnum.DisplayResults Then
                    bresult = False
                Else
                    bresult = True
                End If
            End If
            If bresult Then
                ' When either subtotal flag is set, the stored results mode is replayed through
                ' its menu handler; otherwise the extended table is rebuilt and its column widths
                ' are fixed. Or evaluates both flags every time.
                If .QueryTableResult.IsNormalPlusSubTotalView = True Or .QueryTableResult.IsNormalPlusSubTotalView_PreviousView = True Then
                    SetTableExtendedTableProperties_ActivateResultMode(StariResultMod)
                Else
                    ' This branch passes Nothing for both image lists, so no KPI images are
                    ' supplied. The rebuild in the other branch passes ImageList16KPI and
                    ' ImageList32KPI.
                    .QueryTableResult.SetTableResultsMode_TableExtended(.GridQueryControl, StariResultMod, Nothing, Nothing)
                    ActiveCubePlayerResultsTableSource.SetTableExtendedTableProperties_SetFixColumnWidth()
                End If

            Else
                If .QueryTableResult.IsNormalPlusSubTotalView = True Or .QueryTableResult.IsNormalPlusSubTotalView_PreviousView = True Then
                    SetTableExtendedTableProperties_ActivateResultMode(StariResultMod)
                Else
                    .QueryTableResult.SetTableResultsMode_TableExtended(.GridQueryControl, StariResultMod, ImageList16KPI, ImageList32KPI)
                    ActiveCubePlayerResultsTableSource.SetTableExtendedTableProperties_SetFixColumnWidth()
                End If
            End If

        End With
  
    End Sub

    ''' <summary>
    ''' Maps each GridResultsModeEnum value to the matching menu handler on the active table source,
    ''' passing Me as sender and no event args. A mode not listed here does nothing.
    ''' </summary>
    Private Sub SetTableExtendedTableProperties_ActivateResultModeStatic(ByVal StariResultMod As GridResultsModeEnum)
        'SetTableExtendedTableProperties_ActivateResultMode
        With ActiveCubePlayerResultsTableSource
#Region " first results "
            Try
                Select Case StariResultMod

                    Case GridResultsModeEnum.Average
                        .OnMenuTableResultsDisplayAverage(Me, Nothing)
                    Case GridResultsModeEnum.Difference
                        .OnMenuTableResultsDisplayDifference(Me, Nothing)
                    Case GridResultsModeEnum.DispersionInSet
                        .OnMenuTableResultsDisplayDissipationInSet(Me, Nothing)
                    Case GridResultsModeEnum.MaxMin
                        .OnMenuTableResultsDisplayMaxMin(Me, Nothing)
                    Case GridResultsModeEnum.QueryResults
                        ' The plain results mode runs the query results handler.
                        .OnMenuTableResultsDisplayQueryResults(Me, Nothing)
                    Case GridResultsModeEnum.PercentSeries
                        .OnMenuTableResultsDisplayPercentSeries(Me, Nothing)
                    Case GridResultsModeEnum.PercentSet
                        .OnMenuTableResultsDisplayPercentSet(Me, Nothing)
                    Case GridResultsModeEnum.Rank
                        .OnMenuTableResultsDisplayRank(Me, Nothing)
                    Case GridResultsModeEnum.NormalSubTotal
                        .OnMenuTableResultsDisplayNormalSubTotal(Me, Nothing)
                    Case GridResultsModeEnum.Sums_Both
                        .OnMenuTableResultsDisplaySumsBoth(Me, Nothing)
                    Case GridResultsModeEnum.Sums_Bottom
                        .OnMenuTableResultsDisplaySumsBottom(Me, Nothing)
                    Case GridResultsModeEnum.Sums_Right
                        .OnMenuTableResultsDisplaySumsRight(Me, Nothing)
                End Select
            Catch w_ As Exception
                ' An exception from any handler is caught and reported with a fixed message naming
                ' this routine. The exception detail is not shown, and execution continues after
                ' the box closes.
                MessageBox.Show("SetTableExtendedProperties_ActivateResultMode FormMain", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
#End Region
        End With
    End Sub


    Private Function RangeMemberMeasures() As String()
    End Function


#Region "  new overriden functions without the concept of queryContexts "

    ''' <summary>
    ''' Performs the same steps, writes the same style keys and follows the same return rule as
    ''' SetRanges_RangeAnalysisResultsStatic. A change to a key name or to the direction test must
    ''' be made in both methods, and in both removal loops, or the two paths will write different
    ''' keys.
    ''' </summary>
    Public Function SetRanges_RangeAnalysisResults(ByRef CPTRS As CubePlayerResultsTableSource, ByVal MrMa As RangeAnalysis.RangeMeasure, ByVal IsItFirstRun As Boolean) As Boolean
#Region "  new added "
        If IsItFirstRun Then
            Return Nothing
        End If
        ' for the iIsItFirstRun
        Dim oRangeMeasure As RangeAnalysis.RangeMeasure = MrMa
        Dim RFunctionReturn As Boolean = False
        If Me.ProductVer = "2.0" Then
            Return Nothing
        End If
        Dim btmpRuN As Boolean
        btmpRuN = MessageBox.Show(My.Resources.CubePlayerLocalization.Z00105_RA _
          & "?", "CubePlayer", _
          MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes
        If btmpRuN = False Then
            Return Nothing
        End If
        Dim MSg1 As String = ""
        Dim IfirsTrun As Boolean = True
        Dim IR As Integer = 0
        Dim IRangeNumber As Integer = 0
        Dim SRangeMeasure As String = ""
        RFunctionReturn = True
        'for ginei default tote

        If CPTRS.QueryTableResult.DoIHaveRanges Then
            ' this is for the case at which the users click to add another range measure then first has to from the previous ranges reset the system values
            ' and reset in addition the 3 internal values values for ranges attached to QueryTabls results
            IRangeNumber = CPTRS.QueryTableResult.RangeNumber
            SRangeMeasure = CPTRS.QueryTableResult.RangeMeasure
            ' Remove previous settings
            Dim iStartRP As Integer = 0
            ' Removal uses the previous measure name and count stored on QueryTableResult, so
            ' indexes 0 to RangeNumber - 1 match the keys an earlier run wrote.
            For iStartRP = 0 To IRangeNumber - 1
                CPTRS.IQueryTableStyle.RemoveValue("range_" & SRangeMeasure & "_" & iStartRP.ToString & "_back_")
                CPTRS.IQueryTableStyle.RemoveValue("range_" & SRangeMeasure & "_" & iStartRP.ToString & "_fore_")
                CPTRS.IQueryTableStyle.RemoveValue("range_" & SRangeMeasure & "_" & iStartRP.ToString & "_low_")
                CPTRS.IQueryTableStyle.RemoveValue("range_" & SRangeMeasure & "_" & iStartRP.ToString & "_high_")
            Next iStartRP
            'remove general styles 
            CPTRS.IQueryTableStyle.RemoveValue("range_" & SRangeMeasure & "_description_")
            CPTRS.IQueryTableStyle.RemoveValue("range_number_")
            CPTRS.IQueryTableStyle.RemoveValue("range_measure_")
            CPTRS.IQueryTableStyle.RemoveValue("range_measure_direction_")

            ' clean the range values kept in QueryTabls results
            If CPTRS.QueryTableResult.RangeBackColor IsNot Nothing Then
                CPTRS.QueryTableResult.RangeBackColor.Clear()
            End If
            If CPTRS.QueryTableResult.RangeForeColor IsNot Nothing Then
                CPTRS.QueryTableResult.RangeForeColor.Clear()
            End If
            If CPTRS.QueryTableResult.RangeMaximum IsNot Nothing Then
                CPTRS.QueryTableResult.RangeMaximum.Clear()
            End If
            If CPTRS.QueryTableResult.RangeMinimum IsNot Nothing Then
                CPTRS.QueryTableResult.RangeMinimum.Clear()
            End If

            ' Resetting these fields means a following call skips this cleanup block until
            ' something sets DoIHaveRanges again.
            CPTRS.QueryTableResult.DoIHaveRanges = False
            CPTRS.QueryTableResult.RangeMeasure = ""
            CPTRS.QueryTableResult.RangeNumber = 0
        End If


        Dim SRN As String
#End Region
        ' for all other 
        For Each oRange As RangeAnalysis.Range In oRangeMeasure.Ranges

            If IfirsTrun Then
                SRN = oRangeMeasure.QueryMeasure.MeasureName _
                & "||" & oRangeMeasure.Ranges.Count.ToString & "||" & oRange.Caption

                CPTRS.IQueryTableStyle.SetValue("range_" & oRangeMeasure.QueryMeasure.MeasureName & "_description_", SRN)
                CPTRS.IQueryTableStyle.SetValue("range_number_", oRangeMeasure.Ranges.Count)
                CPTRS.IQueryTableStyle.SetValue("range_measure_", oRangeMeasure.QueryMeasure.MeasureName)

                ' The same direction test as in the static variant: only the first range's caption
                ' decides it.
                Dim As_RangeUsers = Split(oRange.Caption, "<=")
                If As_RangeUsers.Length() > 1 Then
                    If As_RangeUsers(0).Contains("<") = False Then
                        CPTRS.IQueryTableStyle.SetValue("range_measure_direction_", False)
                    Else
                        CPTRS.IQueryTableStyle.SetValue("range_measure_direction_", True)
                    End If
                Else
                    CPTRS.IQueryTableStyle.SetValue("range_measure_direction_", False)

                End If


            End If
            CPTRS.IQueryTableStyle.SetValue("range_" & oRangeMeasure.QueryMeasure.MeasureName & "_" & IR.ToString & "_back_", oRange.BackColor)
            CPTRS.IQueryTableStyle.SetValue("range_" & oRangeMeasure.QueryMeasure.MeasureName & "_" & IR.ToString & "_fore_", oRange.ForeColor)
            CPTRS.IQueryTableStyle.SetValue("range_" & oRangeMeasure.QueryMeasure.MeasureName & "_" & IR.ToString & "_low_", oRange.LowValue)
            CPTRS.IQueryTableStyle.SetValue("range_" & oRangeMeasure.QueryMeasure.MeasureName & "_" & IR.ToString & "_high_", oRange.HighValue)
            IfirsTrun = False
            IR += 1
        Next

        ' Presence is written even when Ranges is empty, replacing any earlier value.
        If oRangeMeasure.Ranges.Count > 0 Then
            CPTRS.IQueryTableStyle.SetValue("range_do_I_have_ranges_", True)
        Else
            CPTRS.IQueryTableStyle.SetValue("range_do_I_have_ranges_", False)
        End If

        Return RFunctionReturn
    End Function


    ''' <summary>
    ''' Same as SetRanges_DoJobStatic: it marks the previous view so that
    ''' SetTableExtendedTableProperties_ApplyStatic replays the results mode, then calls SetRanges
    ''' on the shared MainForm instance with Me as sender.
    ''' </summary>
    Public Sub SetRanges_DoJob(ByRef CPTRS As CubePlayerResultsTableSource, ByVal DoJob As Boolean)
        If DoJob Then
            CPTRS.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = True
            FormMain.MainForm.SetRanges(Me, Nothing)
        End If
    End Sub


#End Region


End Class

End Namespace
