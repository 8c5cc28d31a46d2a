' Manages highlighting of measure cells in a C1FlexGrid cube table through paired per-measure cell
' styles named "<caption>_MAXIMUM" and "<caption>_MINIMUM". ResetExceptions reads the exception
' definitions held by mvarIQueryTableStyle, builds those grid styles and copies their colours and
' thresholds onto the matching QueryMeasure objects. AddExceptions goes the other way: it rebuilds
' the style interface's exception list from the grid styles through BuildString. Its ByRef
' overloads first copy exception settings from another measure collection, matched by MeasureName.
' The removal methods clear measure flags and drop entries from the exception lists of
' mvarQueryInternalBase and mvarIQueryTableStyle, then call DisplayExceptions to redraw
' GridQueryResults.
Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "Variables"
#End Region
#Region "Methods"


        ''' <summary>
        ''' Exits at once when there is no style interface or it defines no exceptions. The work
        ''' runs only when the result has measures, the result does not already report
        ''' IsExceptionDefined, and the style interface holds at least one exception. Any exception
        ''' raised anywhere in the body is caught at the end and discarded, so the method ends
        ''' silently with whatever styles it had built so far.
        ''' </summary>
        Public Sub ResetExceptions()
            Try
                Dim i As Integer
                Dim MaxStyleSplits(), MinStyleSplits() As String
                Dim Exception As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryException
                Dim MaximumStyle, MinimumStyle As C1.Win.C1FlexGrid.CellStyle
                Dim Measure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
                Dim strHugo As String
                Dim strUzmi As String
                Dim ex As System.Exception
                Dim SearchMaxForeColor As Boolean
                Dim SearchMaxBackColor As Boolean
                Dim SearchMinBackColor As Boolean
                Dim nCounter As Integer
                Dim MaxStyleExtraSplits() As String
                Dim nCounterMin As Integer
                Dim MinStyleExtraSplits() As String
                Dim exMin As System.Exception
                Dim strStyle As String
                Dim exx As System.Exception

                ' Both strings start empty so the colour tests after the Try blocks have a value
                ' even when the inner parsing branch does not run.
                strHugo = ""
                strUzmi = ""

                If mvarIQueryTableStyle Is Nothing Then
                    Exit Sub
                End If
                If mvarIQueryTableStyle.IsExceptionDefined = False Then Exit Sub

                If Not (mvarQueryTableResult.QueryMeasures.Count = 0) Then
                    If Not mvarQueryTableResult.IsExceptionDefined Then
                        If Not mvarIQueryTableStyle.QueryExceptions Is Nothing Then
                            If Not (mvarIQueryTableStyle.QueryExceptions.Count = 0) Then
                                MaximumStyle = Nothing
                                MinimumStyle = Nothing
                                ' Removes the maximum and minimum styles of every measure, not
                                ' only those with an exception, so the Add calls below start with
                                ' no style of that name.
                                For i = 0 To mvarQueryTableResult.QueryMeasures.Count - 1
                                    If Not (Me.GridQueryResults.Styles.Item(mvarQueryTableResult.QueryMeasures.Item(i).MeasureCaption & "_MAXIMUM") Is Nothing) Then
                                        Me.GridQueryResults.Styles.Remove(mvarQueryTableResult.QueryMeasures.Item(i).MeasureCaption & "_MAXIMUM")
                                    End If
                                    If Not (Me.GridQueryResults.Styles.Item(mvarQueryTableResult.QueryMeasures.Item(i).MeasureCaption & "_MINIMUM") Is Nothing) Then
                                        Me.GridQueryResults.Styles.Remove(mvarQueryTableResult.QueryMeasures.Item(i).MeasureCaption & "_MINIMUM")
                                    End If
                                Next
                                ' Each valid exception is matched to a measure by MeasureName
                                ' against ItemUniqueName. The Exit For at the end stops after the
                                ' first match, so if two measures share a name only the first one
                                ' receives the exception.
                                For Each Exception In mvarIQueryTableStyle.QueryExceptions
                                    If Exception.IsValidDocument Then
                                        For Each Measure In mvarQueryTableResult.QueryMeasures
                                            If Measure.MeasureName.Equals(Exception.ItemUniqueName) Then
                                                Measure.ExcludeEmptyCells = Exception.ExcludeEmptyCells

                                                Try
                                                    ' If ParseString rejects the stored style string,
                                                    ' the method returns at once. The style just added
                                                    ' stays in the collection and the remaining
                                                    ' exceptions are not processed.
                                                    MaximumStyle = GridQueryResults.Styles.Add(Measure.MeasureCaption & "_MAXIMUM")
                                                    If Not MaximumStyle.ParseString(Exception.MaxStyle) Then Exit Sub
                                                Catch ex
                                                    If Not MaximumStyle Is Nothing Then
                                                        GridQueryResults.Styles.Remove(MaximumStyle)
                                                    End If
                                                    Exit Sub
                                                End Try
                                                Try
                                                    MinimumStyle = GridQueryResults.Styles.Add(Measure.MeasureCaption & "_MINIMUM")
                                                    If Not MinimumStyle.ParseString(Exception.MinStyle) Then Exit Sub
                                                    If True Then
                                                        strHugo = Exception.MaxStyle
                                                        strUzmi = Exception.MinStyle
                                                        ' Style strings are split on ";" into entries. For
                                                        ' example, "Format:N2;BackColor:Red;ForeColor:Black"
                                                        ' gives three entries, with the BackColor entry at
                                                        ' index 1.
                                                        MaxStyleSplits = Split(strHugo, ";")
                                                        MinStyleSplits = Split(strUzmi, ";")
                                                        SearchMaxForeColor = False
                                                        SearchMinBackColor = False
                                                        SearchMaxBackColor = False

                                                        ' A leading Format entry shifts the colour entry one
                                                        ' place, so the fallback below reads index 2 instead
                                                        ' of 1. The minimum string is checked the same way
                                                        ' on its own first entry.
                                                        If MaxStyleSplits(0).Contains("Format") Then SearchMaxForeColor = True
                                                        ' Only strings with more than two entries are
                                                        ' examined. With two or fewer, strHugo stays the
                                                        ' whole MaxStyle string, and that passes the
                                                        ' known-colour test below only if it is itself a
                                                        ' bare colour name such as "Red".
                                                        If MaxStyleSplits.Length > 2 Then
                                                            ' Takes the first entry containing "BackColor". In
                                                            ' the example above this is index 1, so strHugo
                                                            ' becomes "BackColor:Red".
                                                            For nCounter = 0 To MaxStyleSplits.Length - 1
                                                                If MaxStyleSplits(nCounter).Contains("BackColor") Then
                                                                    strHugo = CType(MaxStyleSplits(nCounter), String)
                                                                    SearchMaxBackColor = True
                                                                    Exit For
                                                                End If
                                                            Next
                                                            If SearchMaxBackColor Then
                                                                ' A value written as three comma-separated numbers,
                                                                ' such as "BackColor:10,20,30", splits into three
                                                                ' parts and keeps its prefix, so the StartsWith test
                                                                ' below leaves the colour ParseString set.
                                                                ' "BackColor:Red" splits into one part and is cut
                                                                ' down to "Red".
                                                                MaxStyleExtraSplits = Split(strHugo, ",")
                                                                If MaxStyleExtraSplits.Length < 3 Then
                                                                    strHugo = Replace(strHugo, "BackColor:", "")
                                                                End If
                                                            Else
                                                                ' With no BackColor entry, the raw entry at index 1
                                                                ' is taken, or at index 2 when entry 0 contains
                                                                ' Format. Here SearchMaxForeColor only records that
                                                                ' Format test. The entry is used as it stands, so it
                                                                ' changes the back colour below only if it is
                                                                ' exactly a known colour name.
                                                                If SearchMaxForeColor Then
                                                                    strHugo = MaxStyleSplits(2)
                                                                Else
                                                                    strHugo = MaxStyleSplits(1)
                                                                End If
                                                            End If
                                                        End If
                                                        ' Same extraction for the minimum string. Here the
                                                        ' Format check on entry 0 is made inline instead of
                                                        ' through a flag.
                                                        If MinStyleSplits.Length > 2 Then
                                                            For nCounterMin = 0 To MinStyleSplits.Length - 1
                                                                If MinStyleSplits(nCounterMin).Contains("BackColor") Then
                                                                    strUzmi = CType(MinStyleSplits(nCounterMin), String)
                                                                    SearchMinBackColor = True
                                                                    Exit For
                                                                End If
                                                            Next
                                                            If SearchMinBackColor Then
                                                                MinStyleExtraSplits = Split(strUzmi, ",")
                                                                If MinStyleExtraSplits.Length < 3 Then
                                                                    strUzmi = Replace(strUzmi, "BackColor:", "")
                                                                End If
                                                            Else
                                                                If MinStyleSplits(0).Contains("Format") Then
                                                                    strUzmi = MinStyleSplits(2)
                                                                Else
                                                                    strUzmi = MinStyleSplits(1)
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                Catch exMin
                                                    ' Removes the minimum style when its Add or parse
                                                    ' throws. The maximum style built for the same
                                                    ' measure stays in the grid.
                                                    If Not MinimumStyle Is Nothing Then
                                                        GridQueryResults.Styles.Remove(MinimumStyle)
                                                    End If
                                                    Exit Sub
                                                End Try
                                                ' Both styles exist here, so the measure is flagged
                                                ' and given both sets of colours together.
                                                If (Not MaximumStyle Is Nothing) AndAlso (Not MinimumStyle Is Nothing) Then
                                                    If Not strHugo.StartsWith("BackColor") AndAlso Color.FromName(strHugo).IsKnownColor Then
                                                        ' For a name it does not know, Color.FromName gives
                                                        ' a colour whose ARGB components are all 0, so only
                                                        ' a known colour replaces the back colour ParseString set.
                                                        Dim apply_color As Color = Color.FromName(strHugo)
                                                        MaximumStyle.BackColor = apply_color
                                                    End If
                                                    ' Same override for the minimum style, using the
                                                    ' name extracted from MinStyle. For example, "Blue"
                                                    ' replaces the parsed back colour, while
                                                    ' "BackColor:10,20,30" leaves it as parsed.
                                                    If Not strUzmi.StartsWith("BackColor") AndAlso Color.FromName(strUzmi).IsKnownColor Then
                                                        Dim apply_color_1 As Color = Color.FromName(strUzmi)
                                                        strStyle = apply_color_1.R.ToString & apply_color_1.G.ToString & apply_color_1.B.ToString
                                                        MinimumStyle.BackColor = apply_color_1
                                                    End If
                                                    ' These measure fields are the values that the ByRef
                                                    ' AddExceptions overloads copy from one measure
                                                    ' collection to another. MaxValue and MinValue are
                                                    ' stored as strings.
                                                    Measure.IsExceptionDefined = True
                                                    Measure.MaximumBackColor = MaximumStyle.BackColor
                                                    Measure.MaximumForeColor = MaximumStyle.ForeColor
                                                    Measure.MaximumValue = CType(Exception.MaxValue, String)
                                                    Measure.MinimumBackColor = MinimumStyle.BackColor
                                                    Measure.MinimumForeColor = MinimumStyle.ForeColor
                                                    Measure.MinimumValue = CType(Exception.MinValue, String)
                                                    ' Text alignment comes from the measure's own
                                                    ' "<caption>_MeasureStyle" style in GridQueryControl
                                                    ' if it exists, otherwise from "DataStyle". If
                                                    ' neither exists, both styles keep the alignment
                                                    ' ParseString gave them.
                                                    If Not GridQueryControl.Styles.Item(Measure.MeasureCaption & "_MeasureStyle") Is Nothing Then
                                                        MinimumStyle.TextAlign = GridQueryControl.Styles.Item(Measure.MeasureCaption & "_MeasureStyle").TextAlign
                                                        MaximumStyle.TextAlign = GridQueryControl.Styles.Item(Measure.MeasureCaption & "_MeasureStyle").TextAlign
                                                    Else
                                                        If Not Me.GridQueryControl.Styles.Item("DataStyle") Is Nothing Then
                                                            MinimumStyle.TextAlign = Me.GridQueryControl.Styles.Item("DataStyle").TextAlign
                                                            MaximumStyle.TextAlign = Me.GridQueryControl.Styles.Item("DataStyle").TextAlign
                                                        End If
                                                    End If
                                                End If
                                                Exit For
                                            End If
                                        Next
                                    End If

                                Next
                            End If
                        End If
                    End If
                End If
            Catch exx As System.Exception
            End Try
        End Sub
        ''' <summary>
        ''' Overridable hook that only delegates to ResetExceptions, so a derived source can change
        ''' how exceptions are prepared.
        ''' </summary>
        Protected Overridable Sub PrepareExceptions()
            Call ResetExceptions()
        End Sub

        ''' <summary>
        ''' Rebuilds mvarIQueryTableStyle.QueryExceptions from the grid. The list is cleared first,
        ''' so if no measure qualifies it ends up empty. UzmiM is passed through unchanged to
        ''' AddExceptionMember: it is empty by default, and AddExceptionsAki passes "Uzmi".
        ''' </summary>
        Public Overridable Sub AddExceptions(Optional ByVal UzmiM As String = "")
            If mvarQueryTableResult Is Nothing Then
                Exit Sub
            End If

            If mvarIQueryTableStyle Is Nothing Then
                Exit Sub
            End If

            If mvarQueryTableResult.QueryMeasures Is Nothing Then Exit Sub

            Dim i As Integer
            With mvarIQueryTableStyle.QueryExceptions
                .Clear()
            End With
            With GridQueryControl
                ' A measure is re-added only when it is flagged IsExceptionDefined and both its
                ' maximum and minimum styles exist in GridQueryControl. Each style is serialised
                ' back to a string with BuildString.
                For i = 0 To mvarQueryTableResult.QueryMeasures.Count - 1
                    If mvarQueryTableResult.QueryMeasures.Item(i).IsExceptionDefined Then
                        If (Not .Styles.Item(mvarQueryTableResult.QueryMeasures.Item(i).MeasureCaption & "_MAXIMUM") Is Nothing) AndAlso (Not .Styles.Item(mvarQueryTableResult.QueryMeasures.Item(i).MeasureCaption & "_MINIMUM") Is Nothing) Then
                            ' The fourth argument is True only for measure index 0. If measure 0
                            ' has no exception, no call receives True.
                            mvarIQueryTableStyle.AddExceptionMember(mvarQueryTableResult.QueryMeasures.Item(i), .Styles.Item(mvarQueryTableResult.QueryMeasures.Item(i).MeasureCaption & "_MAXIMUM").BuildString, .Styles.Item(mvarQueryTableResult.QueryMeasures.Item(i).MeasureCaption & "_MINIMUM").BuildString, (i = 0), True, UzmiM)
                        End If
                    End If
                Next
            End With
        End Sub
        ''' <summary>
        ''' Copies exception settings from MyQueryMeasures onto this result's measures, then
        ''' rebuilds and redraws. It returns at once if the result already reports
        ''' IsExceptionDefined.
        ''' </summary>
        Public Overridable Sub AddExceptions(ByRef MyQueryMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures)
            If Me.QueryTableResult.IsExceptionDefined Then Exit Sub
            If (Not MyQueryMeasures Is Nothing) AndAlso (Not mvarQueryTableResult.QueryMeasures Is Nothing) Then
                ' Copying needs both collections to be non-empty and of equal size; for example, 3
                ' measures against 4 copies nothing. Source measures without IsExceptionDefined
                ' are skipped, so the target keeps its own settings for them.
                If mvarQueryTableResult.QueryMeasures.Count > 0 AndAlso MyQueryMeasures.Count > 0 AndAlso mvarQueryTableResult.QueryMeasures.Count = MyQueryMeasures.Count Then
                    For Each measure In MyQueryMeasures

                        For i As Integer = 0 To mvarQueryTableResult.QueryMeasures.Count - 1

                            If measure.MeasureName.Equals(mvarQueryTableResult.QueryMeasures(i).MeasureName) AndAlso measure.IsExceptionDefined Then
                                mvarQueryTableResult.QueryMeasures(i).IsExceptionDefined = measure.IsExceptionDefined
                                mvarQueryTableResult.QueryMeasures(i).MaximumBackColor = measure.MaximumBackColor
                                mvarQueryTableResult.QueryMeasures(i).MaximumForeColor = measure.MaximumForeColor
                                mvarQueryTableResult.QueryMeasures(i).MaximumValue = measure.MaximumValue
                                mvarQueryTableResult.QueryMeasures(i).MinimumBackColor = measure.MinimumBackColor
                                mvarQueryTableResult.QueryMeasures(i).MinimumForeColor = measure.MinimumForeColor
                                mvarQueryTableResult.QueryMeasures(i).MinimumValue = measure.MinimumValue
                                mvarQueryTableResult.QueryMeasures(i).ExcludeEmptyCells = measure.ExcludeEmptyCells
                            End If
                        Next
                    Next
                End If
            End If
            ' Because of the early exit above, this point is reached with the flag False on entry.
            ' The rebuild and redraw happen only if the flag is True by now.
            If Me.mvarQueryTableResult.IsExceptionDefined Then
                AddExceptions()
                mvarQueryTableResult.DisplayExceptions(GridQueryResults, False)
            End If
        End Sub
        ''' <summary>
        ''' Same copying as the ByRef AddExceptions, but without the early exit when the result
        ''' already reports exceptions. The inner search stops at the first name match, and the
        ''' rebuild passes "Uzmi" as UzmiM.
        ''' </summary>
        Public Overridable Sub AddExceptionsAki(ByRef MyQueryMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures)
            If (Not MyQueryMeasures Is Nothing) AndAlso (Not mvarQueryTableResult.QueryMeasures Is Nothing) Then
                If mvarQueryTableResult.QueryMeasures.Count > 0 AndAlso MyQueryMeasures.Count > 0 AndAlso mvarQueryTableResult.QueryMeasures.Count = MyQueryMeasures.Count Then
                    For Each measure In MyQueryMeasures

                        For i As Integer = 0 To mvarQueryTableResult.QueryMeasures.Count - 1

                            If measure.MeasureName.Equals(mvarQueryTableResult.QueryMeasures(i).MeasureName) AndAlso measure.IsExceptionDefined Then
                                mvarQueryTableResult.QueryMeasures(i).IsExceptionDefined = measure.IsExceptionDefined
                                mvarQueryTableResult.QueryMeasures(i).MaximumBackColor = measure.MaximumBackColor
                                mvarQueryTableResult.QueryMeasures(i).MaximumForeColor = measure.MaximumForeColor
                                mvarQueryTableResult.QueryMeasures(i).MaximumValue = measure.MaximumValue
                                mvarQueryTableResult.QueryMeasures(i).MinimumBackColor = measure.MinimumBackColor
                                mvarQueryTableResult.QueryMeasures(i).MinimumForeColor = measure.MinimumForeColor
                                mvarQueryTableResult.QueryMeasures(i).MinimumValue = measure.MinimumValue
                                mvarQueryTableResult.QueryMeasures(i).ExcludeEmptyCells = measure.ExcludeEmptyCells
                                Exit For
                            End If
                        Next
                    Next
                End If
            End If

            ' The rebuild and redraw run only when the result reports exceptions after copying,
            ' whether the flag was already set or was turned on by the copy.
            If Me.mvarQueryTableResult.IsExceptionDefined Then
                AddExceptions("Uzmi")
                mvarQueryTableResult.DisplayExceptions(GridQueryResults, False)
            End If
        End Sub
        ''' <summary>
        ''' Does nothing unless the result currently reports exceptions. It then clears the style
        ''' interface's exceptions and unflags every measure, leaving each measure's stored colours
        ''' and values in place, and redraws.
        ''' </summary>
        Public Overridable Sub RemoveExceptions()
            If Not Me.mvarQueryTableResult.IsExceptionDefined Then Exit Sub
            If Not mvarIQueryTableStyle Is Nothing Then
                mvarIQueryTableStyle.RemoveExceptions(True)
            End If
            If Not mvarQueryTableResult.QueryMeasures Is Nothing Then
                If mvarQueryTableResult.QueryMeasures.Count > 0 Then
                    For Each measure In mvarQueryTableResult.QueryMeasures
                        measure.IsExceptionDefined = False
                    Next
                End If
            End If
            mvarQueryTableResult.DisplayExceptions(GridQueryResults, False)
        End Sub
        ''' <summary>
        ''' Clears only the style interface's exception list. Measures keep their flags and the grid
        ''' is not redrawn, so a later AddExceptions call rebuilds the list from the still-flagged
        ''' measures.
        ''' </summary>
        Public Overridable Sub RemoveExceptionsOnMvarIQueryTableStyles()
            If Not Me.mvarQueryTableResult.IsExceptionDefined Then
                Exit Sub
            End If
            If Not mvarIQueryTableStyle Is Nothing Then
                mvarIQueryTableStyle.RemoveExceptions(True)
            End If
        End Sub
        ''' <summary>
        ''' Removes the exception of one measure and then redraws. It does nothing unless the result
        ''' currently reports exceptions. The measure is found by MeasureCaption in the result, but
        ''' by MeasureName in both exception lists, matching how ResetExceptions keys styles and
        ''' exceptions.
        ''' </summary>
        Public Sub RemoveException(ByRef MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
            Dim i As Integer
            If Not Me.mvarQueryTableResult.IsExceptionDefined Then Exit Sub
            If Not mvarQueryTableResult.QueryMeasures Is Nothing Then
                For Each Measure In mvarQueryTableResult.QueryMeasures
                    If MyMeasure.MeasureCaption = Measure.MeasureCaption Then
                        Measure.ResetExceptions()
                        Exit For
                    End If
                Next
            End If

            ' Scans from the end and stops at the first hit, so only the last entry with that name
            ' is removed from the internal base list. An earlier duplicate stays.
            If Not mvarQueryInternalBase Is Nothing Then
                For i = mvarQueryInternalBase.QueryExceptions.Count - 1 To 0 Step -1
                    If mvarQueryInternalBase.QueryExceptions.Item(i).ItemUniqueName = MyMeasure.MeasureName Then
                        mvarQueryInternalBase.QueryExceptions.RemoveAt(i)
                        Exit For
                    End If
                Next
            End If

            ' Same single removal from the style interface list, which is the list ResetExceptions
            ' and AddExceptions read and rebuild.
            If Not mvarIQueryTableStyle Is Nothing Then
                For i = mvarIQueryTableStyle.QueryExceptions.Count - 1 To 0 Step -1
                    If mvarIQueryTableStyle.QueryExceptions.Item(i).ItemUniqueName = MyMeasure.MeasureName Then
                        mvarIQueryTableStyle.QueryExceptions.RemoveAt(i)
                        Exit For
                    End If
                Next
            End If

            ' Redraws after both lists and the measure are updated, so the grid reflects the
            ' removal.
            mvarQueryTableResult.DisplayExceptions(GridQueryResults, False)
        End Sub
        ''' <summary>
        ''' Same steps as RemoveException but without the IsExceptionDefined guard, so it removes
        ''' the entries and redraws even when the result reports no exceptions.
        ''' </summary>
        Private Sub RemoveExceptionSpecialCase(ByRef MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
            Dim i As Integer
            If Me.mvarQueryTableResult.QueryMeasures IsNot Nothing Then
                For Each Measure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In Me.mvarQueryTableResult.QueryMeasures
                    If MyMeasure.MeasureCaption = Measure.MeasureCaption Then
                        Measure.ResetExceptions()
                        Exit For
                    End If
                Next
            End If

            ' Removes only the last internal-base exception whose ItemUniqueName equals the
            ' measure's MeasureName.
            If Not mvarQueryInternalBase Is Nothing Then
                For i = mvarQueryInternalBase.QueryExceptions.Count - 1 To 0 Step -1
                    If mvarQueryInternalBase.QueryExceptions.Item(i).ItemUniqueName = MyMeasure.MeasureName Then
                        mvarQueryInternalBase.QueryExceptions.RemoveAt(i)
                        Exit For
                    End If
                Next
            End If

            If Not mvarIQueryTableStyle Is Nothing Then
                For i = mvarIQueryTableStyle.QueryExceptions.Count - 1 To 0 Step -1
                    If mvarIQueryTableStyle.QueryExceptions.Item(i).ItemUniqueName = MyMeasure.MeasureName Then
                        mvarIQueryTableStyle.QueryExceptions.RemoveAt(i)
                        Exit For
                    End If
                Next
            End If

            ' Redraws GridQueryResults after the removals, matching the end of RemoveException.
            mvarQueryTableResult.DisplayExceptions(GridQueryResults, False)
        End Sub
#End Region

    End Class
End Namespace
