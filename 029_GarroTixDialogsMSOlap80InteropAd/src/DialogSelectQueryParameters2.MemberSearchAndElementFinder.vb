' Connects the parameter grid to an element finder that searches OLAP levels and members, and
' builds MDX text for level selections. When a new grid row is selected, grid_AfterSelChange
' clears lastSelectedLevel and calls ShowElementFinder or ShowElementEditor. ShowElementFinder
' resets the finder, calls DoCriteria to fill in the search text, and picks the allowed views from
' the parameter's item type and substitution mode. The FindMembers overloads then either search
' each level or search the children of the members in the parameter's current value.
' GetLevelMdxCommand chains two modal dialogs to turn a level choice into an MDX string.
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Utility.Documents.Parameters
Imports GarroTix.WinForms

Partial Public Class DialogSelectQueryParameters2
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

#Region "Private Members Declarations"


#End Region

#Region "Instance declarations"

#End Region


#Region "Properties"


#Region "Thread Control"

#End Region

#End Region

#Region "Methods"


    ''' <summary>
    ''' Method for selecting mdx command for level 
    ''' </summary>
    Private Function GetLevelMdxCommand(ByRef MyLevel As Level, Optional ByVal MyIncludeMembers As Boolean = True) As String
        ' The result is an MDX string, or an empty string when either dialog is cancelled or no
        ' command could be built. An empty MdxQueryType together with BlOk is what triggers the
        ' second dialog below.
        Dim MdxQueryType As String = ""
        Dim theMembers As Members = Nothing
        Dim frmSelect As DialogSelectMembersWarning
        Dim BlOk As Boolean = False
        ' The language is assigned before ResetLocalization so the warning dialog's texts use it.
        ' AllowOptions gets the parameter's item type, so the dialog's choices depend on the
        ' parameter type.
        frmSelect = New DialogSelectMembersWarning(MyLevel, "")
        frmSelect.ImageList16 = ImageList16
        frmSelect.ImageList16Olap = ImageList16Olap
        frmSelect.AllMembers = True
        frmSelect.SelectedLanguage = SelectedLanguage
        frmSelect.ResetLocalization()
        frmSelect.SetButtonIcons()
        frmSelect.AllowOptions(QueryParameter.MdxParameterItemType)
        frmSelect.ShowDialog(Me)
        ' BlOk records the confirmation separately, because MdxQueryType is also empty after a
        ' cancel and the second stage must not run then.
        If frmSelect.DialogOk = True Then
            BlOk = True
            Select Case frmSelect.IsAllSelected
                Case True
                    ' This relies on the numeric order of the enumeration: only item types
                    ' strictly between Level and MemberProperty take this branch. It leaves the
                    ' command empty (String.Format("") is just an empty string) and keeps the
                    ' members so the organize dialog can decide.
                    If QueryParameter.MdxParameterItemType > QueryParameterItemTypeEnumeration.Level And QueryParameter.MdxParameterItemType < QueryParameterItemTypeEnumeration.MemberProperty Then
                        MdxQueryType = String.Format("")
                        theMembers = frmSelect.Members()
                    Else
                        If MyIncludeMembers Then
                            ' For a level whose unique name is "[Product].[Category]", this yields
                            ' "[Product].[Category].AllMembers". Without MyIncludeMembers, it
                            ' yields only the bare level name.
                            MdxQueryType = MyLevel.UniqueName & ".AllMembers"
                        Else
                            MdxQueryType = MyLevel.UniqueName
                        End If
                    End If
                Case False
                    If frmSelect.IsRestrictionSelected Then
                        theMembers = frmSelect.Members
                        ' With no members, or with more than one, the dialog's command is not
                        ' used. More than one member is handled by the organize dialog below, and
                        ' Nothing ends with an empty result.
                        If theMembers Is Nothing OrElse theMembers.Count > 1 Then
                            'Do nothing
                        Else
                            MdxQueryType = frmSelect.MDXCommand
                        End If

                    ElseIf frmSelect.IsComplexSelected Then
                        theMembers = frmSelect.Members()
                        If theMembers Is Nothing OrElse theMembers.Count > 1 Then
                            'Do nothing
                        Else
                            MdxQueryType = frmSelect.MDXCommand
                        End If

                    End If
            End Select
        End If
        ' The warning dialog is closed and disposed before the second dialog opens. The members
        ' taken from it are still held in theMembers.
        frmSelect.Close()
        frmSelect.Dispose()
        frmSelect = Nothing
        ' The organize dialog runs only when the user confirmed, no command was produced and more
        ' than one member came back. Its MdxCommand becomes the result only if it is also
        ' confirmed.
        If BlOk AndAlso MdxQueryType = "" Then
            If Not theMembers Is Nothing AndAlso theMembers.Count > 1 Then
                Dim mySearch As List(Of IBaseOlapElement) = Nothing
                Dim frmSearchMenage As DialogOrganizeSearchMembers = New DialogOrganizeSearchMembers(MyLevel.Heirarchy, theMembers, False)
                frmSearchMenage.ImageList16 = ImageList16
                frmSearchMenage.ImageList16Olap = ImageList16Olap
                frmSearchMenage.SetButtonIcons()
                frmSearchMenage.ShowDialog(Me)
                If frmSearchMenage.DialogOk Then
                    MdxQueryType = frmSearchMenage.MdxCommand
                End If

                frmSearchMenage.Close()
                frmSearchMenage.Dispose()
                frmSearchMenage = Nothing
            End If
        End If
        Return MdxQueryType
    End Function

    ''' <summary>
    ''' Returns Nothing, not an empty list, when ExtractLevel finds no level. FindMembers tests for
    ''' Nothing before looping.
    ''' </summary>
    Private Function GetLevelsFromParameter(ByVal qp As QueryParameter) As List(Of IBaseOlapElement)
        Dim theLevel As Level = Nothing
        Dim res As List(Of IBaseOlapElement) = Nothing
        theLevel = ExtractLevel(qp)
        If theLevel IsNot Nothing Then
            res = New List(Of IBaseOlapElement)
            res.Add(theLevel)

        End If
        Return res
    End Function

    Public Function GetMembersFromParameter(ByVal qp As QueryParameter, Optional ByVal children As Boolean = False) As List(Of IBaseOlapElement)

        ' The doubled braces in the format string are literal braces, so a current value
        ' "[Product].[Bikes]" on cube "Sales" gives "select {[Product].[Bikes]} on axis(0) from
        ' [Sales]". The members come from axis 0 of that query.
        Dim strMDX As String = String.Format("select {{{0}}} on axis(0) from [{1}]", qp.MdxParameterCurrentValue, qp.Parent.Cube.Name)
        Dim prevMembers As List(Of IBaseOlapElement) = qp.Parent.Cube.GetMembers(strMDX, 0)
        ' With children set, only the direct AdomdChildren of each returned member are collected,
        ' one level down. The For Each cast requires every returned element to be a Member.
        If children Then
            Dim result As New List(Of IBaseOlapElement)
            For Each m As Member In prevMembers
                result.AddRange(m.AdomdChildren)
            Next
            Return result
        Else
            Return prevMembers
        End If

    End Function

    ''' <summary>
    ''' For SingleMember parameters this searches the children of the members in the current value.
    ''' For every other type it works from a level. The result is always a new list, possibly empty,
    ''' never Nothing.
    ''' </summary>
    Private Function FindMembers(ByVal qp As QueryParameter, ByVal func As ElementFinderFunction, ByVal maxItems As Integer, ByVal criteria As String) As List(Of IBaseOlapElement)

        Dim bSingleMember As Boolean = False
        Dim bParsePrevious As Boolean = True

        Dim result As List(Of IBaseOlapElement) = Nothing
        If qp.MdxParameterItemType = QueryParameterItemTypeEnumeration.SingleMember Then
            bSingleMember = True
            bParsePrevious = False
        End If
        result = New List(Of IBaseOlapElement)
        If bParsePrevious Then

            'gettin parentts
            Dim prevLevels As List(Of IBaseOlapElement) = Nothing
            ' A level picked in the finder (lastSelectedLevel, cleared on each row change) takes
            ' precedence over the parameter's own level. This applies only when extended level
            ' members are allowed. If the string does not resolve to a level, prevLevels stays
            ' Nothing and the parameter's level is used.
            If qp.MdxParameterAllowExtendedLevelMember And Not lastSelectedLevel = [String].Empty Then
                Dim extendedLevel As Level = qp.Parent.Cube.GetLevelFromString(lastSelectedLevel)
                If Not extendedLevel Is Nothing Then
                    prevLevels = New List(Of IBaseOlapElement)
                    prevLevels.Add(extendedLevel)
                End If
            End If
            If prevLevels Is Nothing Then

                prevLevels = GetLevelsFromParameter(qp)
            End If
            If Not prevLevels Is Nothing Then

                For Each prevLevel As Level In prevLevels
                    ' In the levels view the level itself is listed instead of being searched for
                    ' members.
                    If elementFinder.View = ElementFinderView.LevelsItem Then
                        result.Add(prevLevel)
                    Else

                        result.AddRange(FindMembers(prevLevel, func, maxItems, criteria, False))
                    End If


                Next
            End If

        Else
            ' Each current-value member is searched with the same function, limit and criteria,
            ' and the matching children are appended.
            Dim pMembers As List(Of IBaseOlapElement) = GetMembersFromParameter(qp)
            For Each pMember As Member In pMembers

                result.AddRange(FindMembers(pMember, func, maxItems, criteria, False))
            Next
        End If

        Return result

    End Function
    ''' <summary>
    ''' AllChildren returns every member of the level unfiltered. Any other function becomes a
    ''' single level condition whose type is func - 1, so each ElementFinderFunction value maps to
    ''' the SearchConditionTypeEnum value one below it (for example 3 becomes 2).
    ''' </summary>
    Private Function FindMembers(ByVal initialLevel As Level, ByVal func As ElementFinderFunction, ByVal maxItems As Integer, ByVal criteria As String, ByVal includeMemberProperties As Boolean) As System.Collections.Generic.IList(Of IBaseOlapElement)

        Dim members As System.Collections.Generic.IList(Of IBaseOlapElement) = Nothing
        If func = ElementFinderFunction.AllChildren Then
            members = initialLevel.AdomdMembers
        Else
            Dim opType As SearchConditionTypeEnum = func - 1
            Dim searchConditions As New LevelSearchConditions
            Dim condition As New LevelSearchCondition(initialLevel, SearchOperatorTypeEnum.Is, opType, criteria)
            condition.MaxCount = maxItems
            searchConditions.Add(condition)
            Dim search As New LevelSearch

            ' A MemberKeyClass condition with an empty search value matches everything. When
            ' MaxCount is also above 2147000000 or above the level's MemberCount, the limit cannot
            ' cut the result, so the full member collection is returned without a filtered query.
            If searchConditions IsNot Nothing AndAlso searchConditions(0) IsNot Nothing AndAlso searchConditions(0).ConditionType = SearchConditionTypeEnum.MemberKeyClass AndAlso [String].IsNullOrEmpty(searchConditions(0).SearchValue) AndAlso (searchConditions(0).MaxCount > 2147000000 Or searchConditions(0).MaxCount > initialLevel.MemberCount) Then
                members = initialLevel.AdomdMembers
            Else

                ' All other conditions go through the level's filter query, passing whether member
                ' properties should be loaded.
                members = initialLevel.GetMembersByFilter(searchConditions, includeMemberProperties, False, False)

            End If
        End If
        Return members

    End Function

    ''' <summary>
    ''' Unlike the level overload, there is no AllChildren shortcut: the member's children are
    ''' always filtered through one condition, using the same func - 1 mapping and MaxCount limit.
    ''' </summary>
    Private Function FindMembers(ByVal initialMember As Member, ByVal func As ElementFinderFunction, ByVal maxItems As Integer, ByVal criteria As String, ByVal includeMemberProperties As Boolean) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members

        Dim members As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members = Nothing
        Dim opType As SearchConditionTypeEnum = func - 1
        Dim searchConditions As New MemberSearchConditions
        Dim condition As New MemberSearchCondition(initialMember, SearchOperatorTypeEnum.Is, opType, criteria)

        condition.MaxCount = maxItems
        searchConditions.Add(condition)
        Dim search As New MemberSearch

        members = initialMember.GetChildrenByFilter(searchConditions, includeMemberProperties, False)

        Return members
    End Function

#End Region

#Region "Control Methods"


#End Region

#Region "Control Events"


    Private Sub grid_AfterSelChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs)

        ' The description is refreshed on every selection change, including moves between columns
        ' of the same row.
        txtDescription.Text = CurrentQueryParameter.MdxParameterDescription.ToString


        ' The finder is rebuilt only when the row changes; moving between columns of the same row
        ' keeps the current search. The level chosen in the finder belongs to the row left.
        If Not e.OldRange.r1 = e.NewRange.r1 Then
            lastSelectedLevel = String.Empty
            Dim dp As DocumentParameter = CType(binder.Current, DocumentParameter)
            ' The bound DocumentParameter's Name is the key into mvarQueryParameters, so grid rows
            ' and query parameters must share names.
            Dim qp As QueryParameter = mvarQueryParameters.Item(dp.Name)

            Select Case qp.MdxParameterItemType

                ' Custom value parameters use the finder only when the user selects values;
                ' otherwise they get the editor. All other item types always get the finder.
                Case QueryParameterItemTypeEnumeration.SingleCustomValue, QueryParameterItemTypeEnumeration.MultipleCustomValue

                    If qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.UserSelect Then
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
    ''' procedura koja prikazuje kontrole koje rade collection replacement 
    ''' </summary>
    Private Sub ShowRepalcementControl(ByVal dp As DocumentParameter, ByVal qp As QueryParameter)


        ' The finder is swapped for the replacement dialog button. elementEditor's visibility is
        ' not changed here.
        elementFinder.Visible = False

        btnReplacementDialog.Visible = True

    End Sub




#End Region

#Region "ILocalization"

#End Region

    Public Sub DoCriteria(ByVal qp As QueryParameter)

        Try
            If Not String.IsNullOrEmpty(qp.Criteria) Then
                Dim values() As String = Nothing

                Dim datumTime As Date = Date.Now
                Dim strYear As String = "Y"
                Dim strHalfYear As String = "H"
                Dim strQuartal As String = "Q"
                Dim strMonth As String = "M"
                Dim strWeek As String = "W"
                Dim strDay As String = "D"
                Dim DateFormat As String = ""
                Dim Formated As String = ""

                Dim ParsedDate() As String = Nothing
                Dim massage As String = ""
                Dim lMassage As Integer = 0
                Dim mDateType As String = ""
                Dim value As Double = 0
                Dim dt As DateTime = Date.Now
                Dim aProjectDate As Date = dt

                If qp.Criteria.Contains("@TIME@") Then
                    ' values(0) is the date format. Offsets are applied only when there are
                    ' exactly two parts; otherwise the current date is formatted unshifted.
                    values = Split(qp.Criteria, "@TIME@")
                    If values.Length > 0 Then

                        DateFormat = values(0)
                        ' An empty format shows an error and returns, leaving whatever criteria
                        ' the finder had after ShowElementFinder reset it.
                        If String.IsNullOrEmpty(DateFormat) Then
                            MessageBox.Show("Date Search have been requestedbut Data Format have not been suplyedParameter definition have to corrected in a senseto add Date Format Definition to parameter", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

                            Exit Sub
                        End If
                        If values.Length = 2 Then


                            Formated = values(1)
                            ' Removing "(" and splitting on ")" turns "(Y-1)(M2)" into "Y-1", "M2"
                            ' and an empty last piece. The loop stops before the last piece, so
                            ' text after the final ")" is ignored.
                            Formated = Replace(Formated, "(", "")
                            ParsedDate = Split(Formated, ")")
                            lMassage = (ParsedDate.Length - 1)
                            For t As Integer = 0 To (lMassage - 1)
                                mDateType = ParsedDate(t)
                                ' value is reset once per token. A parse failure is silently
                                ' ignored and leaves value unchanged, so the adjustment uses the
                                ' value already held (0 unless an earlier part of the same token
                                ' set it).
                                value = 0
                                If mDateType.Contains(strYear) Then
                                    mDateType = Replace(mDateType, strYear.ToString, "")

                                    Try
                                        If Not String.IsNullOrEmpty(mDateType) Then
                                            value = Double.Parse(mDateType)
                                        End If

                                    Catch ex As Exception

                                    End Try
                                    ' Each letter found is removed and the rest is parsed as the
                                    ' amount. For "Y-1" this moves the date back one year, and for
                                    ' "M2" it moves it forward two months.
                                    aProjectDate = DateAdd(DateInterval.Year, value, aProjectDate)
                                End If

                                If mDateType.Contains(strQuartal) Then
                                    mDateType = Replace(mDateType, strQuartal, "")



                                    Try
                                        If Not String.IsNullOrEmpty(mDateType) Then
                                            value = Double.Parse(mDateType)
                                        End If


                                    Catch ex As Exception

                                    End Try
                                    aProjectDate = DateAdd(DateInterval.Quarter, value, aProjectDate)
                                End If

                                If mDateType.Contains(strMonth) Then
                                    mDateType = Replace(mDateType, strMonth, "")

                                    Try
                                        If Not String.IsNullOrEmpty(mDateType) Then
                                            value = Double.Parse(mDateType)
                                        End If

                                    Catch ex As Exception

                                    End Try
                                    aProjectDate = DateAdd(DateInterval.Month, value, aProjectDate)
                                End If

                                If mDateType.Contains(strWeek) Then
                                    mDateType = Replace(mDateType, strWeek, "")


                                    Try
                                        If Not String.IsNullOrEmpty(mDateType) Then
                                            value = Double.Parse(mDateType)
                                        End If

                                    Catch ex As Exception

                                    End Try
                                    ' WeekOfYear in DateAdd moves the date by whole weeks of seven
                                    ' days.
                                    aProjectDate = DateAdd(DateInterval.WeekOfYear, value, aProjectDate)
                                End If

                                If mDateType.Contains(strDay) Then
                                    mDateType = Replace(mDateType, strDay, "")

                                    Try
                                        If Not String.IsNullOrEmpty(mDateType) Then
                                            value = Double.Parse(mDateType)
                                        End If

                                    Catch ex As Exception

                                    End Try
                                    aProjectDate = DateAdd(DateInterval.Day, value, aProjectDate)
                                End If

                            Next
                        End If

                        Try
                            Dim quarter As Integer = 0
                            Dim week As Integer = 0
                            ' Quarter and week are taken from the shifted date using DatePart's
                            ' default week rules. They are needed because .NET custom date formats
                            ' have no quarter or week specifiers.
                            quarter = DatePart(DateInterval.Quarter, aProjectDate)
                            week = DatePart(DateInterval.WeekOfYear, aProjectDate)
                            Dim edited() As String = Nothing
                            Dim Par As String = ""
                            Dim quoted As Boolean = False
                            Dim hasQoute As Boolean = False

                            ' Each double quote toggles a quoted run. An opening quote becomes
                            ' "|€" and a closing one "€|", so splitting on "|" isolates quoted
                            ' literals (marked by a leading €). For example, yyyy"-W"ww becomes
                            ' the pieces "yyyy", "€-W€" and "ww".
                            For jj As Integer = 0 To (DateFormat.Length - 1)
                                If DateFormat(jj) = """" Then
                                    If Not quoted Then
                                        Par &= "|€"
                                        quoted = True
                                        hasQoute = False
                                    Else
                                        Par &= "€|"
                                        hasQoute = True
                                        quoted = False
                                    End If
                                Else
                                    Par &= DateFormat(jj)
                                End If

                            Next


                            edited = Split(Par, "|")
                            For ii As Integer = 0 To (edited.Length - 1)
                                ' Only an unquoted piece that is exactly w, ww, q or qq (in any
                                ' case) is replaced. "ww" is zero-padded below 10 (week 7 becomes
                                ' "07"), and "qq" always gets a leading 0. A piece like "yyyy-ww"
                                ' is left untouched because the whole piece must match.
                                If Not String.IsNullOrEmpty(edited(ii)) AndAlso Not edited(ii).StartsWith("€") Then
                                    If edited(ii).ToLower = "w" Then

                                        edited(ii) = week
                                    ElseIf edited(ii).ToLower = "ww" Then

                                        If week > 9 Then
                                            edited(ii) = week
                                        Else
                                            edited(ii) = "0" & week

                                        End If

                                    End If

                                    If edited(ii).ToLower = "q" Then
                                        edited(ii) = quarter
                                    ElseIf edited(ii).ToLower = "qq" Then
                                        edited(ii) = "0" & quarter
                                    End If

                                End If

                            Next

                            DateFormat = ""
                            For ii As Integer = 0 To (edited.Length - 1)

                                ' The € markers turn back into quotes, so quoted literals stay
                                ' literal. The inserted digits are not date specifiers, so
                                ' ToString copies them through, and yyyy"-W"ww prints the year
                                ' followed by -W07.
                                DateFormat &= Replace(edited(ii), "€", """")

                            Next
                        Catch ex As Exception

                        End Try


                        Dim z As Integer
                        ' The shifted date, formatted with the rewritten format, becomes the
                        ' search criteria.
                        Formated = aProjectDate.ToString(DateFormat)
                        z = 0
                        z = (z + 1)

                        elementFinder.Criteria = Formated
                    End If
                Else
                    ' Criteria without the "@TIME@" marker are used unchanged.
                    elementFinder.Criteria = qp.Criteria
                End If
            End If
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Shows the finder in place of the editor and the replacement button. The finder is reset
    ''' first (new AllElements, ResetSearchSettings), so nothing from the previous row survives, and
    ''' only then are criteria, auto flags, search function and limit applied. By default both the
    ''' member and level views are allowed, opening on members.
    ''' </summary>
    Sub ShowElementFinder(ByVal dp As DocumentParameter, ByVal qp As QueryParameter)
        Dim allowedViews As ElementFinderAllowedViews = ElementFinderAllowedViews.MemberItem Or ElementFinderAllowedViews.LevelsItem
        Dim allowedSelection As ElementFinderAllowedViews = ElementFinderAllowedViews.None
        Dim mdpit As QueryParameterItemTypeEnumeration = qp.MdxParameterItemType
        Dim view As ElementFinderView = ElementFinderView.MembersItem
        Try
            elementEditor.Visible = False
            elementFinder.Visible = True
            btnReplacementDialog.Visible = False
            elementFinder.AllElements = New Dictionary(Of ElementFinderView, System.Collections.IList)()
            elementFinder.ResetSearchSettings()
            DoCriteria(qp)
            elementFinder.AutoSearch = qp.AutoSearch
            elementFinder.AutoSelect = qp.AutoSelect
            If Not String.IsNullOrEmpty(qp.SearchFunction) Then elementFinder.SearchFunction = qp.SearchFunction

            If Not String.IsNullOrEmpty(qp.Limit) Then elementFinder.Limit = qp.Limit

            ' In both user-select modes the parameter is treated as MultipleMember when choosing
            ' views, and CustomValue is added so typed values are also allowed.
            If qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.UserSelect Or qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.UserSelectOrValue Then
                mdpit = QueryParameterItemTypeEnumeration.MultipleMember
                allowedSelection = ElementFinderAllowedViews.CustomValue
            End If

            Select Case mdpit
                Case QueryParameterItemTypeEnumeration.Level
                    ' Without extended level members only the levels view is offered. With them, a
                    ' "single" selection also gets SelectionItem. In every case the finder opens
                    ' on the levels view.
                    If Not qp.MdxParameterAllowExtendedLevelMember Then
                        allowedViews = ElementFinderAllowedViews.LevelsItem
                    ElseIf qp.AllowedSelection = "single" Then

                        allowedViews = allowedViews Or ElementFinderAllowedViews.SelectionItem

                    End If
                    view = ElementFinderView.LevelsItem
                Case QueryParameterItemTypeEnumeration.MultipleMember, QueryParameterItemTypeEnumeration.SingleMember, QueryParameterItemTypeEnumeration.LevelMember

                    ' When extended level members are off, or in a user-select mode, "single"
                    ' offers only SelectionItem and anything else only MemberItem. Otherwise
                    ' "single" uses MemberSelectionItem, and other selections keep the default
                    ' member and level views.
                    If Not qp.MdxParameterAllowExtendedLevelMember Or (qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.UserSelect Or qp.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.UserSelectOrValue) Then
                        If qp.AllowedSelection = "single" Then
                            allowedViews = ElementFinderAllowedViews.SelectionItem

                        Else
                            allowedViews = ElementFinderAllowedViews.MemberItem
                        End If
                    Else


                        If qp.AllowedSelection = "single" Then allowedViews = ElementFinderAllowedViews.MemberSelectionItem

                    End If

                ' Custom and property-style types offer only the selection view, plus custom
                ' values. Item types not listed in this Select keep the defaults.
                Case QueryParameterItemTypeEnumeration.CustomRange, QueryParameterItemTypeEnumeration.Calls, QueryParameterItemTypeEnumeration.RDCalls, QueryParameterItemTypeEnumeration.ExcludeMembers, QueryParameterItemTypeEnumeration.MemberProperty, QueryParameterItemTypeEnumeration.MemberName, QueryParameterItemTypeEnumeration.MemberValue
                    allowedSelection = ElementFinderAllowedViews.CustomValue
                    allowedViews = ElementFinderAllowedViews.SelectionItem
                Case QueryParameterItemTypeEnumeration.Measure
                    allowedSelection = ElementFinderAllowedViews.CustomValue
                    view = ElementFinderView.MeasuresItem
                    allowedViews = ElementFinderAllowedViews.MeasureItem
            End Select

            ' CustomValue is added after the case choice, so a user-select single member ends up
            ' with SelectionItem or CustomValue.
            If allowedSelection <> ElementFinderAllowedViews.None Then

                allowedViews = allowedViews Or allowedSelection
            End If

            elementFinder.AllowedViews = allowedViews
            ' A SetView failure gets its own message box, and the AllowedViews already assigned
            ' stay in place. Other errors go to Ostalo.E through the outer handler.
            Try
                elementFinder.SetView(view)
            Catch ex As Exception
                MessageBox.Show("ElementFinder SetView" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
    End Sub

End Class
