' Drives the panel beside the parameter grid, where the value of the selected query parameter is
' picked either in an element finder or in an element editor. A change of grid row looks up the
' QueryParameter by the bound DocumentParameter's name and shows one control or the other.
' ShowElementFinder configures the finder from the QueryParameter: its allowed views, default
' view, search settings, and a criteria string that DoCriteria may compute from a relative date.
' Finder and editor events write the choice into both dp.Value and the QueryParameter's MDX value
' and caption, then call InitialiseCurrentMdx and resize the grid row. These handlers share
' CurrentQueryParameter, CurrentParameter and lastSelectedLevel.
Imports GarroTix.WinForms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Dialogs.Constants
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Utility

Partial Public Class DialogSelectQueryParameters1
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

#Region "Search Members"

    ''' <summary>
    ''' Searches the children of initialMember with one filter condition that compares by equality
    ''' against criteria, and returns at most maxItems members.
    ''' </summary>
    Private Function FindMembers(ByVal initialMember As Member, ByVal func As ElementFinderFunction, ByVal maxItems As Integer, ByVal criteria As String, ByVal includeMemberProperties As Boolean) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members
        Dim returnMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members = Nothing

        ' The two enums are offset by one, so a finder function with value n becomes search
        ' condition type n - 1; a finder value of 0 would give -1.
        Dim searchFunction As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.SearchConditionTypeEnum = CType(func - 1, SearchConditionTypeEnum)
        Dim searchConditions As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberSearchConditions

        Dim searchCondition As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberSearchCondition(initialMember, SearchOperatorTypeEnum.Equal,
                                                                                                                            searchFunction, criteria)
        ' MaxCount on the single condition is the only limit on the result size.
        searchCondition.MaxCount = maxItems
        searchConditions.Add(searchCondition)
        Dim mSearch As New MemberSearch
        ' The filter runs against initialMember's children only; includeMemberProperties is passed
        ' through unchanged.
        returnMembers = initialMember.GetChildrenByFilter(searchConditions, includeMemberProperties, False)

        Return returnMembers

    End Function ' FindMembers(...)
#End Region ' Search Members

#Region "Caching"

#End Region ' Caching




#Region "Functions"

#End Region ' Functions

    Private Sub grid_AfterSelChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs)
        txtDescription.Text = CurrentQueryParameter.MdxParameterDescription.ToString

        ' The description follows every selection change, but the finder or editor is swapped
        ' only when the row changes; the level chosen in the finder belongs to the row left.
        If e.OldRange.r1 <> e.NewRange.r1 Then
            lastSelectedLevel = String.Empty
            ' binder.Current holds the DocumentParameter of the row just entered, and its Name is
            ' the key into mvarQueryParameters; the cast throws if the current item is of another
            ' type.
            Dim dp As GarroTix.Utility.Documents.Parameters.DocumentParameter = CType(binder.Current, GarroTix.Utility.Documents.Parameters.DocumentParameter)

            Dim qp As QueryParameter = Me.mvarQueryParameters(dp.Name)
            ' Only Inline and Dimension items can get the editor, and only when their mode is not
            ' UserSelection_NO_ROLLUP; every other item type always gets the finder.
            Select Case qp.MdxParameterItemType
                Case QueryParameterItemTypeEnumeration.Inline, _
                     QueryParameterItemTypeEnumeration.Dimension
                    If qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.UserSelection_NO_ROLLUP Then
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
    ''' Swaps the finder for the replacement-dialog button; the element editor's visibility is left
    ''' as it was.
    ''' </summary>
    Private Sub ShowRepalcementControl(ByVal dp As GarroTix.Utility.Documents.Parameters.DocumentParameter, ByVal qp As QueryParameter)
        elementFinder.Visible = False
        btnReplacementDialog.Visible = True
    End Sub
    ''' <summary>
    ''' Sets the finder's Criteria from qp.Criteria, passing plain text through unchanged but
    ''' turning a "format@TIME@offsets" definition into the current date, shifted by the offsets and
    ''' formatted with that format.
    ''' </summary>
    Public Sub DoCriteria(ByVal qp As QueryParameter)
        Try
            ' With no criteria the finder's Criteria is not written here at all.
            If String.IsNullOrEmpty(qp.Criteria) Then
                Return
            End If

            Dim Razdvojeno() As String = Nothing
            Dim executeDate As Date = Date.Now

            Dim humanMessage As String = "y"

            Dim humanMessageH As String = "H" 'hours

            Dim humanMessageQ As String = "Q" 'quarter

            Dim humaiMessageM As String = "M" 'month

            Dim humanMessageW As String = "W" 'week

            Dim humanMessageD As String = "d" 'day

            Dim datFormat As String = ""
            Dim datum As String = ""
            Dim messages As String() = Nothing
            Dim todayDefinition As String = ""
            Dim podjela As Integer = 0
            Dim messageLoop As String = ""
            Dim messagePlus As Double = 0.0

            Dim today As Date = Date.Now
            executeDate = today

            ' A time criterion looks like yyyy-MM-dd@TIME@(-1M)(+2d): a .NET date format, the
            ' marker, then bracketed offsets applied to the current date in order.
            If qp.Criteria.Contains("@TIME@") Then
                Razdvojeno = Split(qp.Criteria, "@TIME@")


                If Razdvojeno.Length > 0 Then
                    datFormat = Razdvojeno(0)
                    ' Reached when the criteria begins with the marker, so the first piece is
                    ' empty; the error is shown and Criteria is left untouched.
                    If String.IsNullOrEmpty(datFormat) Then
                        MessageBox.Show("Date Search have been requestedbut Data Format have not been suplyedParameter definition have to corrected in a senseto add Date Format Definition to parameter", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return
                    End If

                    ' Offsets are read only when the marker appears exactly once; with two or more
                    ' markers executeDate stays at the current time.
                    If Razdvojeno.Length = 2 Then
                        todayDefinition = Razdvojeno(1)
                        todayDefinition = Replace(todayDefinition, "(", "")

                        ' Tracing (-1M)(+2d): removing "(" gives -1M)+2d), and splitting on ")"
                        ' gives "-1M", "+2d" and a trailing "".
                        messages = Split(todayDefinition, ")")


                        ' The loop stops before the last piece, the text after the final ")", so
                        ' an offset without a closing bracket is ignored.
                        podjela = messages.Length - 1
                        For i As Integer = 0 To podjela - 1
                            messageLoop = messages(i)

                            ' Each piece starts from zero, so a unit letter with no number, such
                            ' as "(d)", shifts by nothing.
                            messagePlus = 0

                            'go Year
                            If messageLoop.ToLower.Contains(humanMessage.ToLower) Then
                                messageLoop = Replace(messageLoop, humanMessage.ToString, "", 1, -1, CompareMethod.Text)

                                ' A number that fails to parse is swallowed and messagePlus keeps
                                ' its current value, which is zero unless an earlier unit in the
                                ' same piece set it.
                                Try
                                    If Not [String].IsNullOrEmpty(messageLoop) Then
                                        messagePlus = Double.Parse(messageLoop)

                                    End If
                                Catch ex As Exception
                                End Try

                                executeDate = DateAdd(DateInterval.Year, messagePlus, executeDate)
                            End If

                            ' go Quarter
                            If messageLoop.Contains(humanMessageQ) Then
                                messageLoop = Replace(messageLoop, humanMessageQ, "")

                                Try
                                    If Not [String].IsNullOrEmpty(messageLoop) Then
                                        messagePlus = Double.Parse(messageLoop)

                                    End If
                                Catch ex As Exception
                                End Try


                                executeDate = DateAdd(DateInterval.Quarter, messagePlus, executeDate)
                            End If

                            ' go Month
                            If messageLoop.Contains(humaiMessageM) Then
                                messageLoop = Replace(messageLoop, humaiMessageM, "")

                                Try
                                    If Not [String].IsNullOrEmpty(messageLoop) Then
                                        messagePlus = Double.Parse(messageLoop)

                                    End If

                                Catch ex As Exception
                                End Try


                                executeDate = DateAdd(DateInterval.Month, messagePlus, executeDate)
                            End If

                            'go Week
                            If messageLoop.Contains(humanMessageW) Then
                                messageLoop = Replace(messageLoop, humanMessageW, "")

                                Try
                                    If Not [String].IsNullOrEmpty(messageLoop) Then
                                        messagePlus = Double.Parse(messageLoop)

                                    End If
                                Catch ex As Exception
                                End Try


                                executeDate = DateAdd(DateInterval.WeekOfYear, messagePlus, executeDate)
                            End If


                            ' go Day
                            If messageLoop.ToLower.Contains(humanMessageD.ToLower) Then
                                messageLoop = Replace(messageLoop, humanMessageD, "", 1, -1, CompareMethod.Text)

                                Try
                                    If Not [String].IsNullOrEmpty(messageLoop) Then
                                        messagePlus = Double.Parse(messageLoop)

                                    End If
                                Catch ex As Exception
                                End Try


                                executeDate = DateAdd(DateInterval.Day, messagePlus, executeDate)
                            End If

                        Next i
                    End If

                    'Pokusaj replace paterna
                    Try
                        ' The quarter (1 to 4) and the week number are taken from the shifted date
                        ' with DatePart's default first day of week and first week of year.
                        Dim friscalIntervalQ As Integer = 0
                        Dim friscalIntervalWW As Integer = 0
                        friscalIntervalQ = DatePart(DateInterval.Quarter, executeDate)
                        friscalIntervalWW = DatePart(DateInterval.WeekOfYear, executeDate)

                        Dim definitions() As String = Nothing
                        Dim accJoinedDefinition As String = ""
                        Dim text As Boolean = False
                        Dim textIndex As Boolean = False
                        ' Double-quoted literals are marked so they survive the split on "|":
                        ' yyyy"-Q"q becomes yyyy|€-Q€|q, and splitting gives "yyyy", "€-Q€" and
                        ' "q".
                        For fi As Integer = 0 To datFormat.Length - 1
                            If datFormat(fi) = """" Then
                                If Not text Then
                                    accJoinedDefinition += "|€"
                                    text = True
                                    textIndex = False
                                Else
                                    accJoinedDefinition += "€|"
                                    textIndex = True
                                    text = False
                                End If
                            Else
                                accJoinedDefinition += datFormat(fi)

                            End If

                        Next fi


                        definitions = Split(accJoinedDefinition, "|")

                        For nm As Integer = 0 To definitions.Length - 1
                            ' Only whole unquoted tokens are replaced, so a token must be exactly
                            ' w, ww, q or qq, separated from other format text by quoted literals;
                            ' "yyyy" or a "q" inside a longer token is left as format text.
                            If Not String.IsNullOrEmpty(definitions(nm)) AndAlso Not definitions(nm).StartsWith("€") Then


                                If definitions(nm).ToLower = "w" Then
                                    definitions(nm) = friscalIntervalWW

                                ElseIf definitions(nm).ToLower = "ww" Then
                                    ' ww is padded to two digits, so week 5 becomes "05" and week
                                    ' 12 stays "12".
                                    If friscalIntervalWW > 9 Then
                                        definitions(nm) = friscalIntervalWW
                                    Else
                                        definitions(nm) = "0" & friscalIntervalWW
                                    End If

                                End If

                                If definitions(nm).ToLower = "q" Then
                                    definitions(nm) = friscalIntervalQ
                                ElseIf definitions(nm).ToLower = "qq" Then
                                    ' The quarter is always a single digit, so qq always becomes
                                    ' "0" followed by that digit.
                                    definitions(nm) = "0" & friscalIntervalQ
                                End If

                            End If ' check for nothing or empty
                        Next nm 'for loop

                        ' Rejoining turns every € back into a double quote, so yyyy"-Q"q becomes
                        ' yyyy"-Q"3 for a date in the third quarter; any € already in the format
                        ' is turned into a quote as well.
                        datFormat = ""

                        For srj As Integer = 0 To definitions.Length - 1
                            datFormat += Replace(definitions(srj), "€", """")
                        Next srj

                    Catch ex As Exception

                    End Try
                    'End pokusaj replace paterna

                    datum = executeDate.ToString(datFormat)

                    Dim tacno As Integer = 0

                    tacno = tacno + 1
                    ' datum was formatted from executeDate with the rebuilt format; a format that
                    ' ToString rejects throws outside the inner Try, skips this assignment and
                    ' ends in the outer catch.
                    Me.elementFinder.Criteria = datum
                End If

            Else
                ' Criteria without the marker reach the finder verbatim.
                Me.elementFinder.Criteria = qp.Criteria
            End If

        Catch err As Exception
            GarroTix.Utility.Ostalo.E(err)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the finder for a parameter and rebuilds its state: cached element lists, search
    ''' settings, criteria, auto flags, allowed views and default view, all derived from qp's item
    ''' type, substitution mode and selection settings.
    ''' </summary>
    Public Sub ShowElementFinder(ByVal dp As GarroTix.Utility.Documents.Parameters.DocumentParameter, ByVal qp As QueryParameter)
        ' Defaults for any item type not named below: elements and hierarchies in the generic
        ' parent view, opening on Dimensions.
        Dim filter As GarroTix.WinForms.ElementFinderAllowedViews = ElementFinderAllowedViews.Elements Or ElementFinderAllowedViews.Hierarchies
        Dim parent As GarroTix.WinForms.ElementFinderAllowedViews = ElementFinderAllowedViews.Generic

        Dim type As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration
        Dim defaultView As WinForms.ElementFinderView = ElementFinderView.Dimensions


        type = qp.MdxParameterItemType

        Try
            elementEditor.Visible = False
            elementFinder.Visible = True
            btnReplacementDialog.Visible = False

            ' A new empty dictionary replaces the per-view element lists, so nothing loaded for
            ' the previous parameter is shown.
            elementFinder.AllElements = New System.Collections.Generic.Dictionary(Of GarroTix.WinForms.ElementFinderView, System.Collections.IList)

            elementFinder.ResetSearchSettings()

            ' DoCriteria runs after ResetSearchSettings, so its criteria is the last value written
            ' before AutoSearch is set.
            DoCriteria(qp)

            elementFinder.AutoSearch = qp.AutoSearch

            ' AutoSelect is applied only while the parameter still holds its default value;
            ' otherwise the finder's AutoSelect is not written here.
            If qp.MdxParameterCurrentValue = qp.MdxParameterDefaultValue Then
                elementFinder.AutoSelect = qp.AutoSelect
            End If


            If Not String.IsNullOrEmpty(qp.SearchFunction) Then
                elementFinder.SearchFunction = qp.SearchFunction
            End If

            ' Limit is written only when the parameter defines one.
            If Not String.IsNullOrEmpty(qp.Limit) Then
                elementFinder.Limit = qp.Limit
            End If

            ' Both user-selection modes override the item type, so these parameters always take
            ' the Level branch below with the Users parent view.
            Select Case qp.MdxParameterSubstitutionMode
                Case QueryParameterSubstitutionModeEnumeration.UserSelection_NO_ROLLUP, QueryParameterSubstitutionModeEnumeration.UserSelection_WITH_ROLLUP
                    type = QueryParameterItemTypeEnumeration.Level
                    parent = ElementFinderAllowedViews.Users
            End Select

            Select Case type
                Case QueryParameterItemTypeEnumeration.Hierarchy
                    If Not qp.MdxParameterAllowExtendedLevelMember Then
                        filter = ElementFinderAllowedViews.Hierarchies
                    Else
                        ' AllowedSelection is compared to "single" exactly, so any other text,
                        ' including another casing, counts as multiple selection.
                        If qp.AllowedSelection = "single" Then
                            filter = filter Or ElementFinderAllowedViews.Levels
                        End If

                    End If
                    defaultView = ElementFinderView.Hierarchies
                Case QueryParameterItemTypeEnumeration.Level, _
                     QueryParameterItemTypeEnumeration.LowestLevel, _
                     QueryParameterItemTypeEnumeration.HighestLevel
                    ' Because of the override above, a user-selection parameter always enters this
                    ' branch and gets Levels for single selection or Elements otherwise.
                    If Not qp.MdxParameterAllowExtendedLevelMember _
                        Or qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.UserSelection_NO_ROLLUP _
                        Or qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.UserSelection_WITH_ROLLUP Then


                        If qp.AllowedSelection = "single" Then
                            filter = ElementFinderAllowedViews.Levels
                        Else
                            filter = ElementFinderAllowedViews.Elements
                        End If

                    Else
                        ' For extended level members with multiple selection, the default Elements
                        ' or Hierarchies filter is kept.
                        If qp.AllowedSelection = "single" Then
                            filter = ElementFinderAllowedViews.Members
                        End If
                    End If
                Case QueryParameterItemTypeEnumeration.LevelMember, _
                    QueryParameterItemTypeEnumeration.Logic, _
                    QueryParameterItemTypeEnumeration.ManagedCubes, _
                    QueryParameterItemTypeEnumeration.Member, _
                    QueryParameterItemTypeEnumeration.TimeDimension, _
                    QueryParameterItemTypeEnumeration.Unknown, _
                    QueryParameterItemTypeEnumeration.UserSelection
                    filter = ElementFinderAllowedViews.Levels
                    parent = ElementFinderAllowedViews.Users
                Case QueryParameterItemTypeEnumeration.Measure
                    filter = ElementFinderAllowedViews.Measures
                    defaultView = ElementFinderView.Measures
                    parent = ElementFinderAllowedViews.Users
            End Select
            ' The parent view is added to the filter, so a Measure parameter allows Measures or
            ' Users and a single-selection user-selection parameter allows Levels or Users.
            If parent <> ElementFinderAllowedViews.Generic Then
                filter = filter Or parent
            End If
            elementFinder.AllowedViews = filter

            ' A failing SetView gets its own message but leaves the views already assigned in
            ' place.
            Try
                elementFinder.SetView(defaultView)
            Catch ex As Exception
                MessageBox.Show("ElementFinder SetView" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try


    End Sub

    ''' <summary>
    ''' Shows the editor in place of the finder and binds it to dp; the replacement button keeps its
    ''' visibility.
    ''' </summary>
    Private Sub ShowElementEditor(ByRef dp As GarroTix.Utility.Documents.Parameters.DocumentParameter, ByRef qp As QueryParameter)
        Me.elementFinder.Visible = False
        Me.elementEditor.Visible = True

        ' For inline parameters the flag is set on dp before UseParameter, so the editor receives
        ' it together with the parameter.
        If qp.MdxParameterItemType = Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.Inline Then
            dp.CopyDisplayValueIntoCurrentValue = True
        End If
        elementEditor.UseParameter(dp)
    End Sub

    ''' <summary>
    ''' Commits the finder's selection: it builds the caption, stores elements and captions in
    ''' dp.Value, writes the MDX list into qp, then refreshes the MDX and the row height.
    ''' </summary>
    Private Sub ef_OnAccept() Handles elementFinder.OnAccept
        Dim qp As QueryParameter = Me.CurrentQueryParameter
        Dim dp As GarroTix.Utility.Documents.Parameters.DocumentParameter = Me.CurrentParameter
        Dim elements As List(Of String) = Me.elementFinder.SelectedElements
        Dim captions As List(Of String) = Me.elementFinder.SelectedCaptions

        Try
            ' Captions are joined with line breaks and no break after the last one.
            If Me.elementFinder.SelectedCaptions IsNot Nothing AndAlso Me.elementFinder.SelectedCaptions.Count > 0 Then
                qp.CurrentCaption = ""

                Dim i As Integer = 0
                For Each caption As String In Me.elementFinder.SelectedCaptions
                    qp.CurrentCaption = qp.CurrentCaption & Me.elementFinder.SelectedCaptions(i)
                    If i < Me.elementFinder.SelectedCaptions.Count - 1 Then qp.CurrentCaption = qp.CurrentCaption & vbCrLf
                    i = i + 1
                Next
            End If

            ' A caption equal to the default is kept as joined; any other is rebuilt with a line
            ' break after every caption, including the last.
            If qp.CurrentCaption = qp.DefaultCaption Then
                ' No action needed
            ElseIf captions.Count > 0 Then
                qp.CurrentCaption = ""

                For Each item In captions
                    qp.CurrentCaption = qp.CurrentCaption & item
                    qp.CurrentCaption = qp.CurrentCaption + vbCrLf
                Next

            End If

            ' With nothing selected, the MDX is refreshed but dp and qp keep their previous
            ' values.
            If elements.Count < 1 Then
                Me.InitialiseCurrentMdx(Nothing)
                Exit Sub
            End If

            Dim hasMembers As Boolean = False
            Dim hasAllMembers As Boolean = False
            ' Suffixes are added only in the Hierarchies view: hierarchy parameters follow the
            ' ending of their default MDX, and level parameters always get .Members.
            If Me.elementFinder.View = ElementFinderView.Hierarchies Then
                If qp.MdxParameterItemType = QueryParameterItemTypeEnumeration.Hierarchy Then
                    ' .MEMBERS and .ALLMEMBERS cannot both match, because .ALLMEMBERS has no dot
                    ' directly before MEMBERS.
                    If qp.MdxParameterDefaultValue.Trim.ToUpper.EndsWith(".MEMBERS") Then
                        hasMembers = True
                    End If
                    If qp.MdxParameterDefaultValue.Trim.ToUpper.EndsWith(".ALLMEMBERS") Then
                        hasAllMembers = True
                    End If
                End If
                If qp.MdxParameterItemType = QueryParameterItemTypeEnumeration.Level Then
                    hasMembers = True
                End If
            End If

            dp.Value.CurrentValue = elements
            dp.Value.DisplayValue = Me.elementFinder.SelectedCaptions

            qp.MdxParameterCurrentValue = String.Empty
            qp.MdxParameterIsIncluded = dp.Enabled

            ' For [Date].[Year] and [Date].[Month] with hasMembers, this builds
            ' "[Date].[Year].Members," CRLF "[Date].[Month].Members," CRLF; an item that already
            ' ends in the suffix is added as it is.
            For Each item In elements
                If hasMembers And Not item.ToUpper.EndsWith(".MEMBERS") Then
                    qp.MdxParameterCurrentValue += String.Format("{0}{1},{2}", item, ".Members", vbCrLf)
                ElseIf (hasAllMembers And Not item.ToUpper.EndsWith(".ALLMEMBERS")) Then
                    qp.MdxParameterCurrentValue += String.Format("{0}{1},{2}", item, ".AllMembers", vbCrLf)
                Else
                    qp.MdxParameterCurrentValue += String.Format("{0},{1}", item, vbCrLf)
                End If
            Next item

            If Not qp.MdxParameterCurrentValue = String.Empty Then
                ' Drops the final comma and CRLF (three characters), giving
                ' "[Date].[Year].Members," CRLF "[Date].[Month].Members".
                qp.MdxParameterCurrentValue = qp.MdxParameterCurrentValue.Substring(0, qp.MdxParameterCurrentValue.Length - 3)
            End If

            ' The MDX is refreshed before the row is resized to fit the caption, which may now
            ' span several lines.
            Me.InitialiseCurrentMdx(Nothing)
            Me.grid.AutoSizeRow(Me.grid.Row)

        Catch ex As Exception
            ' Any failure while committing ends here with a fixed message, and the values written
            ' so far stay in place.
            MessageBox.Show("ef_onAccept", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Keeps the parameter in step with the finder on every selection change instead of waiting for
    ''' an explicit accept.
    ''' </summary>
    Private Sub ef_OnSelectionChanged() Handles elementFinder.OnSelectionChanged

        Try
            ' In the Hierarchies view the first selected element becomes lastSelectedLevel, or the
            ' empty string when nothing is selected.
            If elementFinder.View = ElementFinderView.Hierarchies Then
                Dim levelElements As List(Of String) = Me.elementFinder.SelectedElements
                Dim selectedElement As String = String.Empty

                If levelElements.Count > 0 Then
                    selectedElement = levelElements(0)
                End If
                lastSelectedLevel = selectedElement
            End If
            Dim qp As QueryParameter = CurrentQueryParameter
            Dim dp As GarroTix.Utility.Documents.Parameters.DocumentParameter = CurrentParameter
            Dim elements As List(Of String) = elementFinder.SelectedElements
            ' A selection of more than one element is written straight into dp and qp as a
            ' comma-and-CRLF list without suffixes.
            If elements.Count > 1 Then
                dp.Value.DisplayValue = elementFinder.SelectedCaptions
                dp.Value.CurrentValue = elements

                qp.MdxParameterCurrentValue = String.Empty
                qp.MdxParameterIsIncluded = dp.Enabled

                For Each item In elements
                    qp.MdxParameterCurrentValue += String.Format("{0},{1}", item, vbCrLf)
                Next item

                If Not qp.MdxParameterCurrentValue = String.Empty Then
                    qp.MdxParameterCurrentValue = qp.MdxParameterCurrentValue.Substring(0, qp.MdxParameterCurrentValue.Length - 3)
                End If
                grid.AutoSizeRow(grid.Row)

            End If
            ' ef_OnAccept runs for every change, so when elements are selected its output, with
            ' suffixes, is what remains in dp and qp.
            ef_OnAccept()
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the editor's result from dp into qp: the current value as text, the enabled flag and
    ''' the display value as caption, and then refreshes the MDX.
    ''' </summary>
    Private Sub ee_OnAccept() Handles elementEditor.OnAccept
        Try
            Dim index As Integer = 0
            Dim qp As QueryParameter = Me.CurrentQueryParameter
            Dim dp As GarroTix.Utility.Documents.Parameters.DocumentParameter = Me.CurrentParameter

            qp.MdxParameterCurrentValue = dp.Value.CurrentValue.ToString()
            qp.MdxParameterIsIncluded = dp.Enabled
            Dim caption As String = ""
            ' A missing display value becomes an empty caption rather than an error.
            If dp.Value.DisplayValue Is Nothing Then
                caption = ""

            Else
                caption = dp.Value.DisplayValue.ToString()
            End If

            qp.CurrentCaption = caption


            Me.InitialiseCurrentMdx(Nothing)

        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Restores the current parameter's default value and caption, then refreshes the MDX and the
    ''' grid row.
    ''' </summary>
    Private Sub ef_OnReset() Handles elementFinder.OnReset
        Dim dp As GarroTix.Utility.Documents.Parameters.DocumentParameter = CurrentParameter
        ' When both AutoSelect and AutoSearch are on, reset restores the default value and then
        ' re-runs the finder setup, which applies the criteria and AutoSelect again.
        If Me.CurrentQueryParameter.AutoSelect And Me.CurrentQueryParameter.AutoSearch Then
            Me.CurrentQueryParameter.MdxParameterCurrentValue = Me.CurrentQueryParameter.MdxParameterDefaultValue
            dp.Value.CurrentValue = dp.Value.InitialValue
            ShowElementFinder(dp, Me.CurrentQueryParameter)
            Exit Sub
        End If

        ' A non-empty DefaultDisplayName takes precedence over DefaultCaption.
        If Not String.IsNullOrEmpty(Me.CurrentQueryParameter.DefaultDisplayName) Then
            Me.CurrentQueryParameter.CurrentCaption = Me.CurrentQueryParameter.DefaultDisplayName
        Else
            Me.CurrentQueryParameter.CurrentCaption = Me.CurrentQueryParameter.DefaultCaption

        End If
        Me.CurrentQueryParameter.MdxParameterCurrentValue = Me.CurrentQueryParameter.MdxParameterDefaultValue
        Me.CurrentQueryParameter.MdxParameterIsIncluded = dp.Enabled


        ' The document value returns to its initial value, matching the default MDX written to qp
        ' just above.
        dp.Value.CurrentValue = dp.Value.InitialValue

        ' The value has just been set to the default, so the display value comes from Caption when
        ' that is non-empty and from GetCaptions otherwise.
        If Me.CurrentQueryParameter.MdxParameterCurrentValue = Me.CurrentQueryParameter.MdxParameterDefaultValue AndAlso _
                Not String.IsNullOrEmpty(Me.CurrentQueryParameter.Caption) Then
            dp.Value.DisplayValue = Me.CurrentQueryParameter.Caption
        Else
            dp.Value.DisplayValue = GetCaptions(Me.CurrentQueryParameter)
        End If
        ' zadnjiProcesiraniParametar is cleared only when the finder is in the Hierarchies view.
        If Me.elementFinder.View = ElementFinderView.Hierarchies Then
            zadnjiProcesiraniParametar = ""
        End If
        Me.InitialiseCurrentMdx(Nothing)
        Me.grid.AutoSizeRow(Me.grid.Row)

    End Sub
    ''' <summary>
    ''' Forwards the finder's search request to Search, passing Nothing as the last argument.
    ''' </summary>
    Private Sub ef_OnSearch(ByVal func As ElementFinderFunction, ByVal maxItems As Integer, ByVal criteria As String) Handles elementFinder.OnSearch
        Me.Search(func, maxItems, criteria, Nothing)
    End Sub
End Class
