Imports System.Xml
Imports Microsoft.AnalysisServices.AdomdClient

#Region " Imports pro.Connectors.MSOlap80 "

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports SP_QueryContext = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports SQ = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor
Imports SQD = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner

#End Region

#Region " GarroTix - Forms "

Imports GarroTix.Forms.MSOlap80.InteropAdomd

#End Region

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements SP_QueryContext.IQueryGridSyle

#Region " LIST Variables "

#End Region

        ' change table extended property settings
        Public Sub SetTableExtendedTableProperties()
            Dim SIsNonFormated As String = ""

            Dim OriginalAutoSizeColTreshold As Integer = 150
            Dim OriginalAutoSizeRowTreshold As Integer = 1000

            Try

                Dim SNewStringBlanks As String = IQueryTableStyle.GetValue(Of String)("sNewStringBlanks")

                ' Returns before any host setting is read or any style value is written when there
                ' is no result table, so every later step can assume QueryTableResult exists.
                If QueryTableResult Is Nothing Then Exit Sub

                ' save settings settings in the query SQ metadata
                If TypeOf Me.ParentForm.Tag Is SQ Then
                    Dim MyParent As SQ
                    MyParent = CType(Me.ParentForm.Tag, SQ)

                    ' set the CP ValueInFormat - Short and Long format values type (TR Use long values)
                    IsCPNonFormatedValue = MyParent.Client.SetIsCubePlayerUseNonFormatedValue
                    CPUseNonFormatedValues1 = IsCPNonFormatedValue

                    If Not QueryTableResult Is Nothing Then
                        ' set the CP formula ReplacementString - what will replace c_FormatBreakLine in a cell
                        QueryTableResult.ReplacementStringColumnSet = MyParent.Client.SetCubePlayerStringForcedLineBreak
                        QueryTableResult.ReplacementStringRowSet = MyParent.Client.SetCubePlayerStringForcedLineBreak

                        ' set the CP row hierarchy shortname setting
                        QueryTableResult.bIsShortHierarchyName = MyParent.Client.SetIsCubePlayerHeirarchyShortNameValue

                        ' set the CP use the customDoubleBlanks
                        QueryTableResult.bIsBlanksRow = MyParent.Client.SetIsCubePlayerUseDoubleBlanksValue
                        QueryTableResult.bIsBlanksColumns = MyParent.Client.SetIsCubePlayerUseDoubleBlanksValue

                        ' set the CP use the subtotalsAt
                        QueryTableResult.bIsSubtotalAtTableTop = MyParent.Client.SetCubePlayerUseX5

                        ' set the CP use autoresize treshold
                        Me.AutoSizeColTreshold = MyParent.Client.AutoSizeColTreshold
                        Me.AutoSizeRowTreshold = MyParent.Client.AutoSizeRowTreshold

                    End If

                    ' set the CP toolTip criteria setting
                    IsMemberPropertyInToolTipAlways = MyParent.Client.SetCubePlayerUseX6
                    ' set the CP subtotalsUsed setting
                    IsSubTotalsAtTop = MyParent.Client.SetCubePlayerUseX5

                    ' set the connections settings
                    CPVersion1 = MyParent.Client.CPEditionVersion

                    ' save settings settings in the Designer metadata
                ElseIf TypeOf Me.ParentForm.Tag Is SQD Then
                    Dim MyParent As SQD

                    MyParent = CType(Me.ParentForm.Tag, SQD)

                    ' set the CP ValueInFormat - Short and Long format values type (TR Use long values)
                    IsCPNonFormatedValue = MyParent.Client.SetIsCubePlayerUseNonFormatedValue
                    CPUseNonFormatedValues1 = IsCPNonFormatedValue

                    If Not QueryTableResult Is Nothing Then
                        ' set the CP formula ReplacementString - what will replace c_FormatBreakLine in a cell
                        QueryTableResult.ReplacementStringColumnSet = MyParent.Client.SetCubePlayerStringForcedLineBreak
                        QueryTableResult.ReplacementStringRowSet = MyParent.Client.SetCubePlayerStringForcedLineBreak

                        ' set the CP row hierarchy shortname setting
                        QueryTableResult.bIsShortHierarchyName = MyParent.Client.SetIsCubePlayerHeirarchyShortNameValue

                        ' set the CP use the customDoubleBlanks
                        QueryTableResult.bIsBlanksRow = MyParent.Client.SetIsCubePlayerUseDoubleBlanksValue
                        QueryTableResult.bIsBlanksColumns = MyParent.Client.SetIsCubePlayerUseDoubleBlanksValue

                        ' set the CP use the subtotalsAt
                        QueryTableResult.bIsSubtotalAtTableTop = MyParent.Client.SetCubePlayerUseX5

                        ' set the CP use autoresize treshold
                        Me.AutoSizeColTreshold = MyParent.Client.AutoSizeColTreshold
                        Me.AutoSizeRowTreshold = MyParent.Client.AutoSizeRowTreshold

                    End If

                    ' set the CP toolTip criteria setting
                    IsMemberPropertyInToolTipAlways = MyParent.Client.SetCubePlayerUseX6
                    ' set the CP subtotalsUsed setting
                    IsSubTotalsAtTop = MyParent.Client.SetCubePlayerUseX5

                    ' set the connections settings
                    CPVersion1 = MyParent.Client.CPEditionVersion

                    ' save settings settings in the dashoboard XML metadata
                ElseIf TypeOf Me.ParentForm.Tag Is QueryDashBoard Then
                    Dim MyParent As QueryDashBoard

                    MyParent = CType(Me.ParentForm.Tag, QueryDashBoard)

                    ' set the CP ValueInFormat - Short and Long format values type (TR Use long values)
                    IsCPNonFormatedValue = MyParent.Client.SetIsCubePlayerUseNonFormatedValue
                    CPUseNonFormatedValues1 = IsCPNonFormatedValue

                    If Not QueryTableResult Is Nothing Then
                        ' set the CP formula ReplacementString - what will replace c_FormatBreakLine in a cell
                        QueryTableResult.ReplacementStringColumnSet = MyParent.Client.SetCubePlayerStringForcedLineBreak
                        QueryTableResult.ReplacementStringRowSet = MyParent.Client.SetCubePlayerStringForcedLineBreak

                        ' set the CP row hierarchy shortname setting
                        QueryTableResult.bIsShortHierarchyName = MyParent.Client.SetIsCubePlayerHeirarchyShortNameValue

                        ' set the CP use the customDoubleBlanks
                        QueryTableResult.bIsBlanksRow = MyParent.Client.SetIsCubePlayerUseDoubleBlanksValue
                        QueryTableResult.bIsBlanksColumns = MyParent.Client.SetIsCubePlayerUseDoubleBlanksValue

                        ' set the CP use the subtotalsAt
                        QueryTableResult.bIsSubtotalAtTableTop = MyParent.Client.SetCubePlayerUseX5

                        ' set the CP use autoresize treshold
                        Me.AutoSizeColTreshold = MyParent.Client.AutoSizeColTreshold
                        Me.AutoSizeRowTreshold = MyParent.Client.AutoSizeRowTreshold

                    End If

                    ' set the CP toolTip criteria setting
                    IsMemberPropertyInToolTipAlways = MyParent.Client.SetCubePlayerUseX6
                    ' set the CP subtotalsUsed setting
                    IsSubTotalsAtTop = MyParent.Client.SetCubePlayerUseX5

                    ' set the connections settings
                    CPVersion1 = MyParent.Client.CPEditionVersion

                    ' Dashboard only. If Me.Tag or its parent form is of another type, the cast
                    ' throws and the catch shows a message box. The remaining settings below are
                    ' still applied.
                    Try

                        IsItDAmode = IQueryTableStyle.GetValue(Of Boolean)("bIsItDAmode")

                        Dim DashboardSource As CubePlayerDashboardDataSource = CType(Me.Tag, CubePlayerDashboardDataSource)

                        Dim form As FormQueryDashBoardSource = CType(DashboardSource.ParentForm, FormQueryDashBoardSource)

                        Dim myDimeAsString As String = ""

                        form.SyncDAModeButton(IsItDAmode)

                    Catch ex As Exception

                        MessageBox.Show("Pip !!!!!")

                    End Try

                Else

                    ' With no recognised host, the last host value kept in CPUseNonFormatedValues1
                    ' is reused.
                    IsCPNonFormatedValue = CPUseNonFormatedValues1

                End If

                ' save current table autoresize tresholds
                OriginalAutoSizeColTreshold = AutoSizeColTreshold
                OriginalAutoSizeRowTreshold = AutoSizeRowTreshold

                ' try to set the autosized value from the previous table
                If Not QueryTableResult Is Nothing Then
                    QueryTableResult.AutoSizeColTreshold = AutoSizeColTreshold
                    QueryTableResult.AutoSizeRowTreshold = AutoSizeRowTreshold
                End If

                ' check whether the CPV2 is connected to the BX_CP code then set the version correctly
                Try
                    QueryTableResult.CPVersion1 = CPVersion1

                Catch ex As Exception
                End Try

                ' Exact string match. For "2.0", the trend, forecast, pairs, frozen-column and
                ' placeholder settings below are skipped and keep whatever the table already
                ' holds.
                If CPVersion1 = "2.0" Then QueryTableResult.IsItExcelTest = False

                If Not CPVersion1 = "2.0" Then
                    ' set the CP trend layer
                    QueryTableResult.DoWeHaveTrends = IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveTrends")
                    ' set the CP forecast type
                    If String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("ForecastType")) Then
                        QueryTableResult.ForecastType = ""
                    Else
                        QueryTableResult.ForecastType = IQueryTableStyle.GetValue(Of String)("ForecastType")
                    End If
                    ' set the CP forecast periods
                    Try
                        ' Convert.ToInt32 on a Decimal rounds half to even, so 2.5 gives 2 and 3.5
                        ' gives 4. An out-of-range value throws OverflowException, and the catch
                        ' leaves ForecastPeriods unchanged.
                        Dim IiForecastPeriods As Decimal = IQueryTableStyle.GetValue(Of Decimal)("ForecastPeriods")
                        QueryTableResult.ForecastPeriods = Convert.ToInt32(IiForecastPeriods)
                    Catch ex As Exception

                    End Try
                    ' set the CP average line
                    QueryTableResult.DoWeHaveAverage = IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveAverage")
                    ' set the CP max value line
                    QueryTableResult.DoWeHaveMax = IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveMax")
                    ' set the CP min value line
                    QueryTableResult.DoWeHaveMin = IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveMin")
                    ' set the CP stacking type
                    QueryTableResult.IfStacked = IQueryTableStyle.GetValue(Of Boolean)("IfStacked")
                    ' set the CP pairs
                    QueryTableResult.DoWeHavePairs = IQueryTableStyle.GetValue(Of Boolean)("DoWeHavePairs")
                    ' set the CP pairs values
                    QueryTableResult.PairsM1UN = IQueryTableStyle.GetValue(Of String)("PairsM1UN")
                    QueryTableResult.PairsM2UN = IQueryTableStyle.GetValue(Of String)("PairsM2UN")
                    ' set the CP pairs formats
                    QueryTableResult.PairsM1Format = IQueryTableStyle.GetValue(Of String)("PairsM1Format")
                    QueryTableResult.PairsM2Format = IQueryTableStyle.GetValue(Of String)("PairsM2Format")

                    ' this is for the excel office expoerts
                    ' Set the CP frozen columns
                    QueryTableResult.DoWeFrozenColumns = IQueryTableStyle.GetValue(Of Boolean)("bDoWeHaveFrozenRows")
                    ' set the number of Frozen Columns
                    QueryTableResult.NumberOfFrozenColumns = IQueryTableStyle.GetValue(Of Integer)("iFrozenRowNumber")

                    ' set the CP DM PlaceHolders - active or non active
                    QueryTableResult.bUseDM_PlaceHolders = IQueryTableStyle.GetValue(Of Boolean)("bUseDM_PlaceHolders")

                End If

                ' set the CP new column string replacing the CP formula replacement value
                If Not String.IsNullOrEmpty(QueryTableResult.ReplacementStringColumnSet) Then
                    IQueryTableStyle.GetValue(Of String)("CubePlayerReplacementString")
                    Dim sCP_replacementString As String = QueryTableResult.ReplacementStringColumnSet
                    IQueryTableStyle.SetValue("CubePlayerReplacementString", sCP_replacementString)
                End If

                ' set the CP toolTip dimensions in case they were not yet transformed in name strings for the MP design
                'TR 2.2 version
                Me.ToolTipHierarchiesString = IQueryTableStyle.GetValue(Of String)("ToolTipHierarchiesString")

                ' set teh CP ToolTip MP selected
                Me.MPselectedString = IQueryTableStyle.GetValue(Of String)("MPselected")

                ' set the CP ToolTip memberProperties
                ToolTipMPselected_Set()

                ' set the CP ToolTip Hierarchies
                ToolTipHierarchies_Set()

                ' set the CP setting for an empty cell string value NOVALUE
                SNewStringBlanks = IQueryTableStyle.GetValue(Of String)("sNewStringBlanks")

                ' set the CP replacement blanks
                If Not SNewStringBlanks = "" Then
                    ' set the CP formual replacement string
                    QueryTableResult.ReplacementStringColumnSet = SNewStringBlanks
                    QueryTableResult.ReplacementStringRowSet = SNewStringBlanks
                End If

                ' These write-backs run before the style threshold override below, so the stored
                ' autosize values are the host or current thresholds.
                IQueryTableStyle.SetValue("CubePlayer_UseNonFormattedValue", IsCPNonFormatedValue)
                IQueryTableStyle.SetValue("CubePlayer_SubTotalsAtTop", IsSubTotalsAtTop)

                IQueryTableStyle.SetValue("CubePlayer_AutosizeRows", Me.AutoSizeRowTreshold)
                IQueryTableStyle.SetValue("CubePlayer_AutosizeCols", Me.AutoSizeColTreshold)

                ' set the CP CellValue format overrides
                If IQueryTableStyle.GetValue(Of Boolean)("bIsOverrideCPSettings") Then
                    ' set the temp CP format setting
                    Me.bIsFormatShort = IQueryTableStyle.GetValue(Of Boolean)("bIsFormaShort")
                    Me.bIsFormatShortNoZeros = IQueryTableStyle.GetValue(Of Boolean)("bIsFormatShortNoZeros")
                    ' set the temp CP format setting
                    SIsNonFormated = IQueryTableStyle.GetValue(Of String)("sIsNonFormatedValuet")
                    If SIsNonFormated = "TRUE" Then
                        Me.bIsNonFormatedValue = True
                    ElseIf SIsNonFormated = "FALSE" Then
                        Me.bIsNonFormatedValue = False
                    Else
                        Me.bIsNonFormatedValue = IsCPNonFormatedValue
                    End If
                    ' perform the change in remote QT
                    If Not QueryTableResult Is Nothing Then
                        QueryTableResult.IsNonFormatedValue = Me.bIsNonFormatedValue
                        QueryTableResult.IsFormatShortNoZeros = Me.bIsFormatShortNoZeros
                        QueryTableResult.IsFormatShort = Me.bIsFormatShort
                    End If
                Else ' set teh values back to first one from CP settings
                    Me.bIsFormatShort = False
                    Me.bIsFormatShortNoZeros = False
                    Me.bIsNonFormatedValue = IsCPNonFormatedValue
                    ' perform the change in remote QT
                    If Not QueryTableResult Is Nothing Then
                        QueryTableResult.IsFormatShortNoZeros = False
                        QueryTableResult.IsFormatShort = False
                        QueryTableResult.IsNonFormatedValue = IsCPNonFormatedValue
                    End If
                End If

                ' set the CP setting stuff
                Me.SetTableExtendedTableProperties_Initialize()
                ' set range sections
                Me.SetTableExtendedProperties_SetRanges()

                If Not QueryTableResult Is Nothing Then

                    ' set the CP blanks rows and columns setting
                    If IQueryTableStyle.GetValue(Of Boolean)("bOverrideBlanks") Then
                        QueryTableResult.bIsBlanksRow = IQueryTableStyle.GetValue(Of Boolean)("bIsBlanksRows")
                        QueryTableResult.bIsBlanksColumns = IQueryTableStyle.GetValue(Of Boolean)("bIsBlanksColumns")
                    End If

                    ' set the CP overriding hierarchyName column as short or as descr+unique name
                    If IQueryTableStyle.GetValue(Of Boolean)("bOverrideHierarchyName") Then
                        QueryTableResult.bIsShortHierarchyName = IQueryTableStyle.GetValue(Of Boolean)("bIsShortHierarchyName")
                    End If

                    ' override the CP formula settings top/bottom table settings
                    If IQueryTableStyle.GetValue(Of String)("SubTotalsSelected") = "TRUE" Then
                        If IQueryTableStyle.GetValue(Of String)("SubTotalsAtTheTopString") = "TOP" Then
                            QueryTableResult.bIsSubtotalAtTableTop = True
                        Else
                            QueryTableResult.bIsSubtotalAtTableTop = False
                        End If
                    End If


                    ' set the CP if has autoresize tresholds setting
                    If IQueryTableStyle.GetValue(Of Boolean)("bDoWeHaveTreshold") Then

                        ' set the temp CP treshold setting
                        Try
                            Me.AutoSizeColTreshold = IQueryTableStyle.GetValue(Of Integer)("iAutosizeColsTreshold")
                            Me.AutoSizeRowTreshold = IQueryTableStyle.GetValue(Of Integer)("iAutosizeRowsTreshold")

                            ' perform the change in remote QT
                            QueryTableResult.AutoSizeColTreshold = AutoSizeColTreshold
                            QueryTableResult.AutoSizeRowTreshold = AutoSizeRowTreshold

                        Catch ex As Exception

                            ' set the tresholds back to original
                            Me.AutoSizeColTreshold = OriginalAutoSizeColTreshold
                            Me.AutoSizeRowTreshold = OriginalAutoSizeRowTreshold

                            ' perform the change in remote QT
                            QueryTableResult.AutoSizeColTreshold = AutoSizeColTreshold
                            QueryTableResult.AutoSizeRowTreshold = AutoSizeRowTreshold

                        End Try

                    End If


                    ' Each skip flag is written to both this control and the table, and is reset
                    ' to False when the style lacks it.
                    If IQueryTableStyle.GetValue(Of Boolean)("bSkipColsAutosize") Then
                        Me.bAutosizeColForceSkip = True
                        QueryTableResult.bAutosizeColForceSkip = True
                    Else
                        Me.bAutosizeColForceSkip = False
                        QueryTableResult.bAutosizeColForceSkip = False
                    End If

                    If IQueryTableStyle.GetValue(Of Boolean)("bSkipRowsAutosize") Then
                        Me.bAutosizeRowForceSkip = True
                        QueryTableResult.bAutosizeRowForceSkip = True
                    Else
                        Me.bAutosizeRowForceSkip = False
                        QueryTableResult.bAutosizeRowForceSkip = False
                    End If

                    ' Any failure in this block shows one message. Values assigned before the
                    ' failure stay in place.
                    Try
                        ' set the CP formula subtotalsGrouping setting
                        QueryTableResult.DoIHaveSubtotalsGrouping = IQueryTableStyle.GetValue(Of Boolean)("bDoIHaveSubtotalsGrouping")
                        QueryTableResult.SubtotalsGroupingColumn = IQueryTableStyle.GetValue(Of Integer)("iSubtotalsGroupingColumn")
                        QueryTableResult.SubtotalsGroupingColumnString = IQueryTableStyle.GetValue(Of String)("sSubtotalsGroupingColumnString")
                        ' Nothing is normalized to "" for the grouping column string.
                        If QueryTableResult.SubtotalsGroupingColumnString Is Nothing Then QueryTableResult.SubtotalsGroupingColumnString = ""

                        ' set the CP subtotalsGrouping type setting
                        QueryTableResult.DoIHaveSubtotalsColumnsType = IQueryTableStyle.GetValue(Of Boolean)("bDoIHaveSubtotalsColumnsType")
                        QueryTableResult.SubtotalsColumnsTypeNumber = IQueryTableStyle.GetValue(Of Integer)("iSubtotalsColumnsTypeNumber")

                        ' Format: entries are separated by "|_|_|", and each entry is
                        ' "key|€|€|value". "A|€|€|1|_|_|B|€|€|2" yields two entries keyed A and B.
                        ' An entry with more or fewer than two parts, such as "A|€|€|1|€|€|x", is
                        ' ignored. The whole entry is stored under its first part. A key already
                        ' present is skipped, so the first occurrence wins. Existing entries are
                        ' not cleared here, so reapplying a style adds nothing new for keys
                        ' already held.
                        Dim SSubTotalsColTypes As String = IQueryTableStyle.GetValue(Of String)("sSubTotalsColTypes")
                        Dim SSubTotalsColTypes1 As String = ""
                        If Not String.IsNullOrEmpty(SSubTotalsColTypes) Then
                            Dim arrAxF() As String
                            arrAxF = Split(SSubTotalsColTypes, "|_|_|")
                            If arrAxF.Length > 0 Then
                                For Each element As String In arrAxF
                                    If Not String.IsNullOrEmpty(element) Then
                                        Dim arrA() As String = Split(element, "|€|€|")
                                        If arrA.Length = 2 Then
                                            If (Not Me.QueryTableResult.SubTotalsColTypes.Contains(arrA(0))) Then
                                                Me.QueryTableResult.SubTotalsColTypes.Add(element, arrA(0))
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If

                    Catch ex As Exception
                        MessageBox.Show("SetExtendedTableProperties - CPTS " & vbCrLf & "SubtotalsGrouping", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End If

            Catch ex As Exception
                MessageBox.Show("SetExtendedTableProperties - CPTS", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

        ''' <summary>
        ''' Resets all range state to its defaults, including RangeDirection.
        ''' </summary>
        Private Sub SetTableExtendedProperties_ClearRanges()
            ' set the CP ranges (colors)
            QueryTableResult.RangeBackColor.Clear()
            QueryTableResult.RangeForeColor.Clear()
            QueryTableResult.RangeMaximum.Clear()
            QueryTableResult.RangeMinimum.Clear()
            QueryTableResult.DoIHaveRanges = False
            QueryTableResult.RangeMeasure = ""
            QueryTableResult.RangeNumber = 0
            QueryTableResult.RangeDirection = False
        End Sub

        ''' <summary>
        ''' Builds four parallel lists from per-measure style keys. Index i refers to the same range
        ''' in back, fore, min and max.
        ''' </summary>
        Private Sub SetTableExtendedProperties_SetRanges()

            Dim DescriptionString As String = ""
            Dim NumberOfRanges As Integer = 0

            Try

                Dim listMin As New List(Of Double)
                Dim listMax As New List(Of Double)

                Dim listBack As New List(Of Color)
                Dim listFore As New List(Of Color)

                ' set the CP if has ranges and the ranges measue
                QueryTableResult.DoIHaveRanges = IQueryTableStyle.GetValue(Of Boolean)("range_do_I_have_ranges_")
                QueryTableResult.RangeMeasure = IQueryTableStyle.GetValue(Of String)("range_measure_")
                QueryTableResult.RangeNumber = IQueryTableStyle.GetValue(Of Integer)("range_number_")
                QueryTableResult.RangeDirection = IQueryTableStyle.GetValue(Of Boolean)("range_measure_direction_")
                If QueryTableResult.DoIHaveRanges Then
                    Dim arrTable() As String
                    For Each measure As SP_QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                        ' The description must split on "||" into exactly three parts, and the
                        ' middle part is the count. "a||2||b" reads ranges 0 and 1. A count of
                        ' zero or less reads nothing. A non-numeric count makes CInt throw, and
                        ' the method's catch shows a message.
                        DescriptionString = IQueryTableStyle.GetValue(Of String)("range_" & measure.MeasureName & "_description_")
                        If Not String.IsNullOrEmpty(DescriptionString) Then
                            arrTable = Split(DescriptionString, "||")
                            If arrTable.Length = 3 Then
                                NumberOfRanges = CInt(arrTable(1))
                                ' Ranges of all measures are appended to the same lists in
                                ' QueryMeasures order. Two measures with 2 and 3 ranges give five
                                ' entries in each list.
                                For I As Integer = 0 To NumberOfRanges - 1
                                    listBack.Add(IQueryTableStyle.GetValue(Of Color)("range_" & measure.MeasureName & "_" & I.ToString & "_back_"))
                                    listFore.Add(IQueryTableStyle.GetValue(Of Color)("range_" & measure.MeasureName & "_" & I.ToString & "_fore_"))
                                    listMin.Add(IQueryTableStyle.GetValue(Of Double)("range_" & measure.MeasureName & "_" & I.ToString & "_low_"))
                                    listMax.Add(IQueryTableStyle.GetValue(Of Double)("range_" & measure.MeasureName & "_" & I.ToString & "_high_"))
                                Next
                            End If
                        End If
                    Next

                    ' set the CP ranges (colors)
                    QueryTableResult.RangeBackColor = listBack
                    QueryTableResult.RangeForeColor = listFore
                    QueryTableResult.RangeMaximum = listMax
                    QueryTableResult.RangeMinimum = listMin
                Else
                    ' The lists are cleared in place and may be Nothing. RangeDirection keeps the
                    ' value just read.
                    If Not QueryTableResult.RangeBackColor Is Nothing Then
                        QueryTableResult.RangeBackColor.Clear()
                    End If
                    If Not QueryTableResult.RangeForeColor Is Nothing Then
                        QueryTableResult.RangeForeColor.Clear()
                    End If
                    If Not QueryTableResult.RangeMaximum Is Nothing Then
                        QueryTableResult.RangeMaximum.Clear()
                    End If
                    If Not QueryTableResult.RangeMinimum Is Nothing Then
                        QueryTableResult.RangeMinimum.Clear()
                    End If
                    QueryTableResult.DoIHaveRanges = False
                    QueryTableResult.RangeMeasure = ""
                    QueryTableResult.RangeNumber = 0
                End If
            Catch ex As Exception
                MessageBox.Show("Set Table Extended Properties - Set ranges", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ' send event messages from CPcmd to the user with these
#Region " mvarCPAsynQuery Events "

        ''' <summary>
        ''' Busy is turned off first, so the indicator stops even if building a message below
        ''' throws.
        ''' </summary>
        Private Sub mvarCPAsynQuery_ExecuteError(ByRef MyCPAsynQuery As Server.CPAsynQuery) Handles mvarCPAsynQuery.ExecuteError

            ' hide the busy shish
            Me.SHTitle.ShowBusy = False

            ' A cancelled query raises the cancel notification instead of the error one.
            If MyCPAsynQuery.IsCancelled Then
                OnPropertyChanged(PropertyEnum.ExecuteQueryCancel, Nothing)
            Else
                PropertyCallChanged(PropertyEnum.ErrorQuery, Nothing)
            End If

            ' Detail is shown only when an error object exists. Otherwise a generic no-description
            ' message is used.
            If MyCPAsynQuery.HasErrors AndAlso Not MyCPAsynQuery.LastError Is Nothing Then

                Me.InfoPanel_Show(String.Format(My.Resources.CubePlayerLocalization.Z0016_ERROR_OCCURED & ":" & vbCrLf & vbCrLf & "{0}", MyCPAsynQuery.LastError.Description))

                ' The extra guidance appears only when all three hold: the last command was
                ' "PUSH_TO_FILTER", the error number is 5, and the description contains "Extract".
                ' String.Contains is case-sensitive.
                If _
                    Me.LastCommand = "PUSH_TO_FILTER" _
                    AndAlso MyCPAsynQuery.LastError.Number = 5 Then

                    If MyCPAsynQuery.LastError.Description.Contains("Extract") Then

                        Dim SBssMessage As String = ""

                        SBssMessage = _
                          vbCrLf _
                        & My.Resources.CubePlayerLocalization.Z0030_PF & ":" & My.Resources.CubePlayerLocalization.Z0030_PF_1 & vbCrLf & vbCrLf _
                        & My.Resources.CubePlayerLocalization.Z0030_PF_2 & vbCrLf _
                        & My.Resources.CubePlayerLocalization.Z0030_PF_3 & vbCrLf _
                        & My.Resources.CubePlayerLocalization.Z0030_PF_4 & "." & vbCrLf _
                        & vbCrLf & My.Resources.CubePlayerLocalization.Z0030_PF_5 & ":" & vbCrLf _
                        & My.Resources.CubePlayerLocalization.Z0030_PF_6 & "."

                        MessageBox.Show(SBssMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                        ' The info panel is shown again with the guidance appended after the error
                        ' description.
                        Me.InfoPanel_Show(String.Format(My.Resources.CubePlayerLocalization.Z0016_ERROR_OCCURED & ":" & vbCrLf & vbCrLf & "{0}" & vbCrLf & vbCrLf & "{1}", MyCPAsynQuery.LastError.Description, SBssMessage))

                    End If

                End If

            Else

                Me.InfoPanel_Show(My.Resources.CubePlayerLocalization.Z0016_ERROR_OCCURED & ": " & vbCrLf & vbCrLf & My.Resources.CubePlayerLocalization.Z0016_NO_DESCRIPTION)

            End If

            ' Cleared on every path, so a later, unrelated error cannot match a stale
            ' "PUSH_TO_FILTER".
            Me.LastCommand = ""

        End Sub

        ''' <summary>
        ''' Shows the running text with the cancel hint, turns busy on, then raises ExecuteQuery.
        ''' The error handler turns busy off again.
        ''' </summary>
        Private Sub mvarCPAsynQuery_ExecuteStart(ByRef MyCPAsynQuery As Server.CPAsynQuery) Handles mvarCPAsynQuery.ExecuteStart

            Me.InfoPanel_Show(My.Resources.CubePlayerLocalization.Z0016_EXECUTING & vbCrLf & vbCrLf & My.Resources.CubePlayerLocalization.Z0016_CANCEL)

            Me.SHTitle.ShowBusy = True

            OnPropertyChanged(PropertyEnum.ExecuteQuery, Nothing)

        End Sub

#End Region

    End Class

End Namespace
