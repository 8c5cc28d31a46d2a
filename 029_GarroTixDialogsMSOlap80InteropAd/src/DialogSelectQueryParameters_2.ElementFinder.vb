' Drives the element finder and element editor that set the values of MDX query parameters in this
' dialog. A row change in the grid pairs the bound DocumentParameter with the QueryParameter of
' the same name and shows either the editor or the finder. The finder is set up by
' ShowElementFinder, which first turns any @TIME@ criteria into a date search text through
' DoCriteria. Accept and selection-change events write the chosen elements and captions into
' dp.Value and the QueryParameter, then rebuild the MDX through InitialiseCurrentMdx; reset
' restores the defaults. The handlers reach the pair through CurrentQueryParameter and
' CurrentParameter and share lastSelectedLevel.
Imports System.Collections
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Forms.FormBase
Imports GarroTix.Utility
Imports GarroTix.WinForms
Imports GarroTix.Utility.Documents
Imports GarroTix.Utility.Documents.Parameters

Partial Public Class DialogSelectQueryParameters_2
    Inherits DialogPopupBaseNoTab
    Implements ILocalization

    ''' <summary>
    ''' Grid selection handler; on a row change it pairs the row's DocumentParameter from the binder
    ''' with the QueryParameter of the same name in mvarQueryParameters and hands both to the finder
    ''' or the editor.
    ''' </summary>
    Private Sub grid_AfterSelChange(sender As System.Object, e As C1.Win.C1FlexGrid.RangeEventArgs)
        Me.txtDescription.Text = CurrentQueryParameter.MdxParameterDescription.ToString
        ' The description follows every selection change. The finder or editor is rebuilt only
        ' when the row changes, so moving between columns of one row does not reset it; the level
        ' chosen in the finder belongs to the row left.
        If e.OldRange.r1 <> e.NewRange.r1 Then
            ' Clearing lastSelectedLevel means the new row starts with no level recorded until
            ' ef_OnSelectionChanged sees a pick in the ListOfLevels view.
            lastSelectedLevel = String.Empty
            Dim dp As DocumentParameter = DirectCast(Me.binder.Current, DocumentParameter)
            Dim qp As QueryParameter = mvarQueryParameters.Item(dp.Name)
            ' AutoDetect and Value parameters get the free-form element editor unless they
            ' substitute descendants at a level, which needs a level picked from the cube, so they
            ' get the finder; all other item types use the finder.
            Select Case qp.MdxParameterItemType
                Case QueryParameterItemTypeEnumeration.AutoDetect, QueryParameterItemTypeEnumeration.Value

                    If qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.DescendantsAtLevel Then
                        ShowElementFinder(dp, qp)
                    Else
                        ShowElementEditor(dp, qp)
                    End If
                Case Else
                    ShowElementFinder(dp, qp)
            End Select
        End If
    End Sub


    ''' <summary>
    ''' Hides the finder and shows the button that opens the replacement dialog instead.
    ''' </summary>
    Private Sub ShowRepalcementControl(ByVal dp As DocumentParameter, ByVal qp As QueryParameter)
        Me.elementFinder.Visible = False
        Me.btnReplacementDialog.Visible = True
    End Sub

    Public Sub DoCriteria(ByVal qp As QueryParameter)


        Try
            If String.IsNullOrEmpty(qp.Criteria) OrElse qp.MdxParameterDefaultValue <> qp.MdxParameterCurrentValue Then Exit Sub
            Dim params As String() = Nothing
            Dim myValue As DateTime = Date.Now
            Dim yearSym As String = "y"
            Dim hourSym As String = "H"
            Dim quarterSym As String = "Q"
            Dim monthSym As String
            monthSym = "M"
            Dim weekSym As String = "W"
            Dim daySym As String
            daySym = "d"
            Dim paramTimeValue As String
            paramTimeValue = ""
            Dim formatString As String
            formatString = ""
            Dim stringArrayArray As String()
            stringArrayArray = Nothing
            Dim paramDate As String
            paramDate = ""
            Dim uBCount As Integer
            uBCount = 0
            Dim tmpOffset As String
            tmpOffset = ""
            Dim tmbOffsetValue As Double = 0
            Dim now As DateTime = Date.Now
            myValue = now

            ' Example: yyyy"Q"Q@TIME@(-1Q) splits into the format yyyy"Q"Q and the offset text
            ' (-1Q); the offset moves now back one quarter, and the format then renders the year,
            ' a literal Q and that quarter's number.
            If qp.Criteria.Contains("@TIME@") Then
                params = Split(qp.Criteria, "@TIME@")
                If params.Length > 0 Then
                    paramTimeValue = params(0)
                    If String.IsNullOrEmpty(paramTimeValue) Then
                        MessageBox.Show("Date Search have been requestedbut Data Format have not been suplyed" &
                                        "Parameter definition have to corrected in a sense" &
                                        "to add Date Format Definition to parameter",
                                        "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' Exits after the message without assigning Criteria.
                        Exit Sub
                    End If
                    ' Offsets are read only when the marker occurs once; with more markers this
                    ' block is skipped and the format is applied to the unshifted current time.
                    If params.Length = 2 Then

                        paramDate = params(1)

                        ' Each offset is written as (nU) with a signed number n and a unit letter
                        ' U; removing the opening brackets and splitting on the closing ones turns
                        ' (-1M)(2d) into -1M, 2d and a trailing empty piece.
                        paramDate = Replace(paramDate, "(", "")

                        stringArrayArray = Split(paramDate, ")")
                        uBCount = stringArrayArray.Length - 1
                        ' The loop stops one short of the array's end, so it skips the piece after
                        ' the last closing bracket; text not closed by ) is ignored.
                        For i = 0 To uBCount - 1
                            tmpOffset = stringArrayArray(i)

                            ' The amount is reset per piece; for a piece holding one unit, a
                            ' number that fails to parse is swallowed and zero of that unit is
                            ' added.
                            tmbOffsetValue = 0

                            ' Year and day letters match in either case, while quarter Q, month M
                            ' and week W must be upper case, so a lower-case m or w in a piece is
                            ' not read as a unit.
                            If tmpOffset.ToLower.Contains(yearSym.ToLower) Then
                                tmpOffset = Replace(tmpOffset, yearSym.ToString, "", 1, -1, CompareMethod.Text)
                                Try
                                    If Not String.IsNullOrEmpty(tmpOffset) Then tmbOffsetValue = Double.Parse(tmpOffset)
                                Catch ex As Exception
                                End Try
                                myValue = DateAdd(DateInterval.Year, tmbOffsetValue, myValue)
                            End If
                            ' Each unit test runs on the text left by the previous one; for
                            ' example -1M passes the year and quarter tests untouched, becomes -1
                            ' here and moves the date back one month.
                            If tmpOffset.Contains(quarterSym) Then
                                tmpOffset = Replace(tmpOffset, quarterSym, "")
                                Try
                                    If Not String.IsNullOrEmpty(tmpOffset) Then tmbOffsetValue = Double.Parse(tmpOffset)
                                Catch ex As Exception
                                End Try
                                myValue = DateAdd(DateInterval.Quarter, tmbOffsetValue, myValue)
                            End If

                            If tmpOffset.Contains(monthSym) Then
                                tmpOffset = Replace(tmpOffset, monthSym, "")
                                Try
                                    If Not String.IsNullOrEmpty(tmpOffset) Then tmbOffsetValue = Double.Parse(tmpOffset)
                                Catch ex As Exception
                                End Try
                                myValue = DateAdd(DateInterval.Month, tmbOffsetValue, myValue)
                            End If

                            If tmpOffset.Contains(weekSym) Then
                                tmpOffset = Replace(tmpOffset, weekSym, "")
                                Try
                                    If Not String.IsNullOrEmpty(tmpOffset) Then tmbOffsetValue = Double.Parse(tmpOffset)
                                Catch ex As Exception
                                End Try
                                ' The WeekOfYear interval adds whole weeks, seven days per unit.
                                myValue = DateAdd(DateInterval.WeekOfYear, tmbOffsetValue, myValue)
                            End If

                            If tmpOffset.ToLower.Contains(daySym.ToLower) Then
                                tmpOffset = Replace(tmpOffset, daySym, "", 1, -1, CompareMethod.Text)
                                Try
                                    If Not String.IsNullOrEmpty(tmpOffset) Then tmbOffsetValue = Double.Parse(tmpOffset)
                                Catch ex As Exception
                                End Try
                                myValue = DateAdd(DateInterval.Day, tmbOffsetValue, myValue)
                            End If
                        Next
                    End If

                    ' A .NET date format has no quarter or week-of-year specifier, so Q and W
                    ' tokens are replaced by numbers taken from the shifted date, with weeks
                    ' starting on Sunday and week 1 being the week that holds the first day of the
                    ' year.
                    Try
                        Dim tQtr As Integer = 0
                        Dim tWeek As Integer = 0
                        tQtr = DatePart(DateInterval.Quarter, myValue, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                        tWeek = DatePart(DateInterval.WeekOfYear, myValue, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                        Dim tempArray As String() = Nothing

                        Dim tempValue As String = ""
                        Dim trimSearch As Boolean = False
                        Dim lastCharIsQuote As Boolean = False
                        ' Each double quote toggles a literal section: the opening quote becomes
                        ' |€ and the closing one €|, so after splitting on | every quoted literal
                        ' is its own piece beginning with €, and the unquoted text between
                        ' literals forms separate pieces.
                        For i = 0 To paramTimeValue.Length - 1
                            Dim TempChar As String = paramTimeValue(i)
                            If TempChar = ControlChars.Quote Then
                                If trimSearch = False Then
                                    tempValue += "|€"
                                    trimSearch = True
                                    lastCharIsQuote = False
                                Else
                                    tempValue += "€|"
                                    lastCharIsQuote = True
                                    trimSearch = False
                                End If
                            Else
                                tempValue += TempChar
                            End If
                        Next

                        tempArray = Split(tempValue, "|")
                        For i = 0 To tempArray.Length - 1
                            ' Only an unquoted piece that is exactly W, WW, Q or QQ, in any case,
                            ' is replaced, so these tokens must be set apart by quoted literals;
                            ' yyyy"Q"Q gives the pieces yyyy, €Q€ and Q, and only the last becomes
                            ' the quarter number.
                            If String.IsNullOrEmpty(tempArray(i)) OrElse tempArray(i).StartsWith("€") Then Continue For
                            If tempArray(i).ToLower = weekSym.ToLower Then
                                tempArray(i) = tWeek
                            ElseIf tempArray(i).ToLower = weekSym.ToLower & weekSym.ToLower Then
                                If tWeek > 9 Then
                                    tempArray(i) = tWeek
                                Else
                                    tempArray(i) = "0" & tWeek
                                End If
                            End If
                            If tempArray(i).ToLower = quarterSym.ToLower Then
                                tempArray(i) = tQtr
                            ElseIf tempArray(i).ToLower = quarterSym.ToLower & quarterSym.ToLower Then
                                tempArray(i) = "0" & tQtr
                            End If
                        Next

                        paramTimeValue = ""
                        For i = 0 To tempArray.Length - 1
                            ' Rejoining and turning € back into quotes restores the literals,
                            ' giving for example yyyy"Q"2; a digit outside quotes is not a date
                            ' specifier, so ToString copies it as it stands.
                            paramTimeValue += Replace(tempArray(i), "€", ControlChars.Quote)
                        Next

                    Catch ex As Exception
                    End Try
                    ' If the token rewrite above throws, the exception is swallowed and ToString
                    ' uses whatever paramTimeValue holds at that point.
                    formatString = myValue.ToString(paramTimeValue)
                    Dim tempInt As Integer = 0
                    tempInt = tempInt + 1
                    Me.elementFinder.Criteria = formatString
                End If
            Else
                Me.elementFinder.Criteria = qp.Criteria
            End If


        Catch ex As Exception
            Ostalo.E(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Prepares and shows the finder for a parameter: clears its element lists and search settings,
    ''' applies the criteria and search options, works out the views allowed for the parameter's
    ''' item type, then switches to the starting view.
    ''' </summary>
    Public Sub ShowElementFinder(ByVal dp As DocumentParameter, ByVal qp As QueryParameter)

        Dim allowedSelection As ElementFinderAllowedViews = ElementFinderAllowedViews.ListOfMembers Or ElementFinderAllowedViews.ListOfLevels
        Dim allowedView As ElementFinderAllowedViews = ElementFinderAllowedViews.None
        Dim qpType As QueryParameterItemTypeEnumeration

        Dim envView As ElementFinderView = ElementFinderView.Browser
        qpType = qp.MdxParameterItemType

        Try

            Me.elementEditor.Visible = False
            Me.elementFinder.Visible = True
            btnReplacementDialog.Visible = False
            Me.elementFinder.AllElements = New Dictionary(Of ElementFinderView, IList)
            Me.elementFinder.ResetSearchSettings()
            ' DoCriteria runs after ResetSearchSettings, so the criteria it assigns are not
            ' followed by a reset in this method.
            DoCriteria(qp)
            Me.elementFinder.AutoSearch = qp.AutoSearch


            ' AutoSelect is passed on only while the value is still the default, so reopening a
            ' row the user already changed does not reselect; otherwise the finder keeps the
            ' AutoSelect it had.
            If qp.MdxParameterCurrentValue = qp.MdxParameterDefaultValue Then
                Me.elementFinder.AutoSelect = qp.AutoSelect
            End If

            ' An empty SearchFunction or Limit leaves the finder's existing setting untouched
            ' rather than clearing it.
            If String.IsNullOrEmpty(qp.SearchFunction) Then
            Else
                Me.elementFinder.SearchFunction = qp.SearchFunction
            End If

            If String.IsNullOrEmpty(qp.Limit) Then
            Else
                Me.elementFinder.Limit = qp.Limit
            End If

            ' Descendants-at-level and ascendant substitution need a level, so the item type is
            ' treated as Level from here on and the LevelMember view is added to the allowed set.
            If qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.DescendantsAtLevel Or qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.Ascendant Then
                qpType = QueryParameterItemTypeEnumeration.Level
                allowedView = ElementFinderAllowedViews.LevelMember
            End If

            ' allowedSelection starts as ListOfMembers plus ListOfLevels and envView as Browser;
            ' each case narrows or replaces them, and item types not listed keep those starting
            ' values.
            Select Case qpType
                Case QueryParameterItemTypeEnumeration.Members
                    ' Without extended level members a Members parameter may only pick levels;
                    ' with them, single adds SingleSelection to both lists. Both cases open on the
                    ' ListOfLevels view.
                    If Not qp.MdxParameterAllowExtendedLevelMember Then
                        allowedSelection = ElementFinderAllowedViews.ListOfLevels
                    ElseIf qp.AllowedSelection = "single" Then
                        allowedSelection = allowedSelection Or ElementFinderAllowedViews.SingleSelection
                    End If
                    envView = ElementFinderView.ListOfLevels
                Case QueryParameterItemTypeEnumeration.Level, QueryParameterItemTypeEnumeration.Member, QueryParameterItemTypeEnumeration.Sets
                    ' When extended members are not allowed or a level is required, selection is
                    ' limited to a single member or a list of members; otherwise single switches
                    ' to Sets and any other setting keeps the starting pair.
                    If (Not qp.MdxParameterAllowExtendedLevelMember) Or qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.DescendantsAtLevel Or qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.Ascendant Then
                        If qp.AllowedSelection = "single" Then
                            allowedSelection = ElementFinderAllowedViews.SingleSelection
                        Else
                            allowedSelection = ElementFinderAllowedViews.ListOfMembers
                        End If
                    Else

                        If qp.AllowedSelection = "single" Then allowedSelection = ElementFinderAllowedViews.Sets
                    End If
                ' Time item types pick exactly one member and also allow the LevelMember view.
                Case QueryParameterItemTypeEnumeration.Period, QueryParameterItemTypeEnumeration.DateTime, QueryParameterItemTypeEnumeration.Year, QueryParameterItemTypeEnumeration.Month, QueryParameterItemTypeEnumeration.Day, QueryParameterItemTypeEnumeration.Quarter, QueryParameterItemTypeEnumeration.Week
                    allowedSelection = ElementFinderAllowedViews.SingleSelection
                    allowedView = ElementFinderAllowedViews.LevelMember
                Case QueryParameterItemTypeEnumeration.FixedList
                    allowedSelection = ElementFinderAllowedViews.Lists
                    envView = ElementFinderView.Lists
                    allowedView = ElementFinderAllowedViews.LevelMember
            End Select


            ' LevelMember is added last so that the cases above, which assign allowedSelection
            ' outright, cannot drop it.
            If allowedView <> ElementFinderAllowedViews.None Then allowedSelection = allowedSelection Or allowedView


            ' The allowed views are assigned before SetView, so the starting view is set once the
            ' allowed flags are in place.
            Me.elementFinder.AllowedViews = allowedSelection
            ' A SetView failure is reported on its own. Any other failure in this method goes to
            ' Ostalo.E.
            Try
                Me.elementFinder.SetView(envView)
            Catch ex As Exception
                MessageBox.Show("ElementFinder SetView" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        Catch ex As Exception
            Ostalo.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the free-form editor; for AutoDetect parameters CopyDisplayValueIntoCurrentValue is
    ''' set before UseParameter, so the flag is already on when the editor receives the parameter.
    ''' </summary>
    Private Sub ShowElementEditor(ByRef dp As DocumentParameter, ByRef qp As QueryParameter)
        Me.elementFinder.Visible = False
        Me.elementEditor.Visible = True

        If qp.MdxParameterItemType = QueryParameterItemTypeEnumeration.AutoDetect Then dp.CopyDisplayValueIntoCurrentValue = True
        Me.elementEditor.UseParameter(dp)
    End Sub

    ''' <summary>
    ''' Writes the finder's selection back into the current parameter pair and rebuilds the MDX.
    ''' Captions go to qp.CurrentCaption, element names to dp.Value and a comma-separated list to
    ''' qp.MdxParameterCurrentValue. Any exception only shows a fixed message box.
    ''' </summary>
    Private Sub ef_OnAccept() Handles elementFinder.OnAccept
        Dim qp As QueryParameter = Me.CurrentQueryParameter
        Dim dp As DocumentParameter = Me.CurrentParameter
        Dim selectedElements As List(Of String) = Me.elementFinder.SelectedElements
        Dim selectedDisplayValues As List(Of String) = Me.elementFinder.SelectedCaptions
        Try
            ' Captions are first joined with line breaks and no trailing break; unless the result
            ' equals DefaultCaption, the next block rebuilds it with a line break after every
            ' caption, including the last.
            If Me.elementFinder.SelectedCaptions IsNot Nothing AndAlso Me.elementFinder.SelectedCaptions.Count > 0 Then
                qp.CurrentCaption = ""
                Dim tmpCount As Integer = 0
                For Each dv As String In Me.elementFinder.SelectedCaptions
                    qp.CurrentCaption += Me.elementFinder.SelectedCaptions(tmpCount)
                    If tmpCount < Me.elementFinder.SelectedCaptions.Count - 1 Then qp.CurrentCaption += ControlChars.NewLine
                    tmpCount = tmpCount + 1
                Next
            End If
            If qp.CurrentCaption = qp.DefaultCaption Then
            ElseIf selectedDisplayValues.Count > 0 Then
                qp.CurrentCaption = ""
                For Each dv As String In selectedDisplayValues
                    qp.CurrentCaption += dv
                    qp.CurrentCaption += vbNewLine
                Next
            End If

            ' With nothing selected the stored values stay as they were and only the MDX is
            ' rebuilt.
            If selectedElements.Count < 1 Then
                InitialiseCurrentMdx(Nothing)

            Else
                Dim setAllMembersAtDefaultLevel As Boolean = False
                Dim selectAllMemmbers As Boolean = False
                ' In the levels view a selected element names a level, so it is turned into a
                ' member set: .Members for Level parameters or when the default ends in .Members,
                ' .AllMembers when the default ends in .AllMembers, compared without regard to
                ' case.
                If Me.elementFinder.View = ElementFinderView.ListOfLevels Then
                    If qp.MdxParameterItemType = QueryParameterItemTypeEnumeration.Members Then
                        If qp.MdxParameterDefaultValue.Trim.ToUpper.EndsWith(".MEMBERS") Then
                            setAllMembersAtDefaultLevel = True
                        End If
                        If qp.MdxParameterDefaultValue.Trim.ToUpper.EndsWith(".ALLMEMBERS") Then
                            selectAllMemmbers = True
                        End If
                    End If
                    If qp.MdxParameterItemType = QueryParameterItemTypeEnumeration.Level Then setAllMembersAtDefaultLevel = True
                End If


                dp.Value.CurrentValue = selectedElements
                dp.Value.DisplayValue = Me.elementFinder.SelectedCaptions
                qp.MdxParameterCurrentValue = String.Empty
                qp.MdxParameterIsIncluded = dp.Enabled
                For Each el As String In selectedElements
                    ' An element already ending in the suffix is not extended again; for example
                    ' [Time].[Year] becomes [Time].[Year].Members followed by a comma and a line
                    ' break.
                    If setAllMembersAtDefaultLevel = True And Not el.ToUpper.EndsWith(".MEMBERS") Then
                        qp.MdxParameterCurrentValue += String.Format("{0}{1},{2}", el, ".Members", vbNewLine)
                    ElseIf selectAllMemmbers = True And Not el.ToUpper.EndsWith(".ALLMEMBERS") Then
                        qp.MdxParameterCurrentValue += String.Format("{0}{1},{2}", el, ".AllMembers", vbNewLine)
                    Else
                        qp.MdxParameterCurrentValue += String.Format("{0},{1}", el, vbNewLine)
                    End If
                Next
                ' Each entry ends with a comma plus vbNewLine, a carriage return and line feed, so
                ' cutting three characters removes only the last separator: A and B give A, then a
                ' break, then B.
                If qp.MdxParameterCurrentValue <> String.Empty Then qp.MdxParameterCurrentValue = qp.MdxParameterCurrentValue.Substring(0, qp.MdxParameterCurrentValue.Length - 3)

                InitialiseCurrentMdx(Nothing)
                ' The row is resized to fit the value, which now spans one line per selected
                ' element.
                Me.grid.AutoSizeRow(Me.grid.Row)
            End If

        Catch ex As Exception
            MessageBox.Show("ef_onAccept", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Keeps lastSelectedLevel in step with the levels view and applies each selection change at
    ''' once by calling ef_OnAccept.
    ''' </summary>
    Private Sub ef_OnSelectionChanged() Handles elementFinder.OnSelectionChanged
        Try

            If Me.elementFinder.View = ElementFinderView.ListOfLevels Then
                Dim selectedElements As List(Of String) = Me.elementFinder.SelectedElements
                Dim selectedElement As String = String.Empty
                If selectedElements.Count > 0 Then selectedElement = selectedElements.Item(0)
                ' With nothing selected lastSelectedLevel becomes empty.
                lastSelectedLevel = selectedElement
            End If

            Dim qp As QueryParameter = Me.CurrentQueryParameter
            Dim dp As DocumentParameter = Me.CurrentParameter


            Dim el As List(Of String) = Me.elementFinder.SelectedElements
            ' For several elements a plain list without level suffixes is written first;
            ' ef_OnAccept below rebuilds MdxParameterCurrentValue from the same selection, so its
            ' result is the one that remains.
            If el.Count > 1 Then
                dp.Value.DisplayValue = Me.elementFinder.SelectedCaptions
                dp.Value.CurrentValue = el
                qp.MdxParameterCurrentValue = String.Empty
                qp.MdxParameterIsIncluded = dp.Enabled
                For Each e In el
                    qp.MdxParameterCurrentValue += String.Format("{0},{1}", e, vbNewLine)
                Next
                If qp.MdxParameterCurrentValue <> String.Empty Then qp.MdxParameterCurrentValue = qp.MdxParameterCurrentValue.Substring(0, qp.MdxParameterCurrentValue.Length - 3)
                Me.grid.AutoSizeRow(Me.grid.Row)
            End If

            ef_OnAccept()
        Catch ex As Exception
            Ostalo.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the value the editor left in dp into qp as text, uses the display value as caption,
    ''' or an empty string when there is none, and rebuilds the MDX.
    ''' </summary>
    Private Sub ee_OnAccept() Handles elementEditor.OnAccept
        Try
            Dim tmpIndex As Integer = 0

            Dim qp As QueryParameter = Me.CurrentQueryParameter
            Dim dp As DocumentParameter = Me.CurrentParameter
            qp.MdxParameterCurrentValue = dp.Value.CurrentValue.ToString()
            qp.MdxParameterIsIncluded = dp.Enabled
            Dim tmpDisplayValue As String = ""

            If dp.Value.DisplayValue Is Nothing Then
                tmpDisplayValue = ""
            Else
                tmpDisplayValue = dp.Value.DisplayValue.ToString
            End If
            qp.CurrentCaption = tmpDisplayValue
            InitialiseCurrentMdx(Nothing)
        Catch ex As Exception
            Ostalo.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the current parameter's value to its default; only the second branch also resets
    ''' captions and inclusion and rebuilds the MDX here.
    ''' </summary>
    Private Sub ef_OnReset() Handles elementFinder.OnReset
        Dim dp As DocumentParameter = Me.CurrentParameter
        ' When both AutoSelect and AutoSearch are set, reset restores the default value and then
        ' reruns the finder setup, which applies the criteria and AutoSelect again.
        If Me.CurrentQueryParameter.AutoSelect And Me.CurrentQueryParameter.AutoSearch Then
            Me.CurrentQueryParameter.MdxParameterCurrentValue = Me.CurrentQueryParameter.MdxParameterDefaultValue
            dp.Value.CurrentValue = dp.Value.InitialValue
            ShowElementFinder(dp, Me.CurrentQueryParameter)
        Else
            ' The caption prefers DefaultDisplayName and falls back to DefaultCaption.
            If Not String.IsNullOrEmpty(Me.CurrentQueryParameter.DefaultDisplayName) Then
                Me.CurrentQueryParameter.CurrentCaption = Me.CurrentQueryParameter.DefaultDisplayName
            Else
                Me.CurrentQueryParameter.CurrentCaption = Me.CurrentQueryParameter.DefaultCaption
            End If
            Me.CurrentQueryParameter.MdxParameterCurrentValue = Me.CurrentQueryParameter.MdxParameterDefaultValue
            Me.CurrentQueryParameter.MdxParameterIsIncluded = dp.Enabled
            dp.Value.CurrentValue = dp.Value.InitialValue
            ' The current value was set to the default just above, so this test reduces to whether
            ' Caption is non-empty; when it is empty the display value comes from GetCaptions.
            If Me.CurrentQueryParameter.MdxParameterCurrentValue = Me.CurrentQueryParameter.MdxParameterDefaultValue AndAlso Not String.IsNullOrEmpty(Me.CurrentQueryParameter.Caption) Then
                dp.Value.DisplayValue = Me.CurrentQueryParameter.Caption
            Else
                dp.Value.DisplayValue = GetCaptions(Me.CurrentQueryParameter)
            End If
            ' Only in the levels view is zadnjiProcesiraniParametar cleared as well.
            If Me.elementFinder.View = ElementFinderView.ListOfLevels Then zadnjiProcesiraniParametar = ""
            InitialiseCurrentMdx(Nothing)
            Me.grid.AutoSizeRow(Me.grid.Row)
        End If
    End Sub

    ''' <summary>
    ''' Forwards the finder's search request to Search, passing Nothing as its fourth argument.
    ''' </summary>
    Private Sub ef_OnSearch(ByVal func As GarroTix.WinForms.ElementFinderFunction, ByVal maxItems As Integer, ByVal criteria As String) Handles elementFinder.OnSearch
        Search(func, maxItems, criteria, Nothing)
    End Sub

End Class
