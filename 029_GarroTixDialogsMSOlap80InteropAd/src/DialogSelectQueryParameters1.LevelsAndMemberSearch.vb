' Turns a query parameter's current MDX value into a Level of the parameter's cube, lets the user
' pick members of that level through dialogs, and gathers levels or members for the element finder
' search. ExtractLevel is the shared resolver: GetAvailableMemberNames and GetLevelsFromParameter
' both start from it, and GetLevelMdxCommand then builds an MDX expression from the chosen level.
' The parameter-based FindMembers works from levels (from lastSelectedLevel or ExtractLevel) or,
' for Member item types, from the members that GetMembersFromParameter returns. It hands each of
' them to a per-element FindMembers overload, and the level overload either returns every member
' or runs a filtered search. GetLevelsFromParameter also writes the resolved hierarchy and level
' back onto the parameter, so later code can read them from it.
#Region " Imports "

Imports System
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports GarroTix.UI
Imports GarroTix.UI.Forms
Imports GarroTix.Utility
Imports GarroTix.Forms.FormBase
Imports GarroTix.Connectors
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Dimensions
Imports GarroTix.WinForms
Imports GarroTix.Orion
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd.My.Resources
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd.ParameterCommonRoutines
Imports GarroTix.Dialogs.MSOlap80.Commons.SelectQueryParametersCommonRoutines

#End Region

Partial Public Class DialogSelectQueryParameters1 : Inherits DialogPopupBaseNoTab

    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

    ''' <summary>
    ''' Works through a chain of lookups, most direct first: the whole value as a member or level
    ''' unique name, then prefix matching against the cube's name lists, then the cube's string
    ''' helpers. A missing parameter, parent or cube returns Nothing without a message; each later
    ''' failure calls ErrorMessage and returns Nothing, so callers only need to test for Nothing.
    ''' </summary>
    Private Function ExtractLevel(ByRef MyQueryParameter As QueryParameter) As Level

        If MyQueryParameter Is Nothing Then Return Nothing
        If MyQueryParameter.Parent Is Nothing Then Return Nothing
        If MyQueryParameter.Parent.Cube Is Nothing Then Return Nothing

        'vars
        Dim iDim As Integer

        Dim dimensionName As String = ""
        Dim hierarchyName As String = ""
        Dim levelName As String = ""
        Dim nonLevelMdxString As String = ""
        Dim localizedString As String = ""
        Dim foundTheDimension As Boolean = False
        Dim newDimension As Dimension = Nothing
        Dim newHierarchy As Heirarchy = Nothing
        Dim curLevel As Level = Nothing

        ' The value is reduced to nonLevelMdxString with any trailing set function removed, so it
        ' can be prefix-matched against unique names. Example: "[Time].[Year].Members" is 21
        ' characters, less the 8 of ".Members", which leaves "[Time].[Year]".
        Dim mdxString As String = MyQueryParameter.MdxParameterCurrentValue
        ' The suffix test runs on the trimmed, upper-cased value, so "[Time].[Year].allmembers  "
        ' is also recognised.
        If Microsoft.VisualBasic.Strings.Right(mdxString.ToUpper.Trim, Len(".ALLMEMBERS")) = UCase(".ALLMEMBERS") Then
            nonLevelMdxString = Microsoft.VisualBasic.Strings.Left(mdxString, Len(mdxString.Trim) - Len(".ALLMEMBERS"))
        ElseIf Microsoft.VisualBasic.Strings.Right(mdxString.ToUpper.Trim, Len(".MEMBERS")) = UCase(".MEMBERS") Then
            nonLevelMdxString = Microsoft.VisualBasic.Strings.Left(mdxString, Len(mdxString.Trim) - Len(".MEMBERS"))
        Else


            ' The suffix is not at the end here, so the value is searched for it anywhere past its
            ' first character.
            nonLevelMdxString = mdxString.Trim

            ' The value is cut at ".MEMBERS" only when the split gives exactly two pieces and the
            ' second is empty. With text after it, such as "{[Time].[Year].Members}" where the
            ' rest is "}", or with several occurrences, the whole value is kept.
            iDim = nonLevelMdxString.ToUpper.IndexOf(".MEMBERS")
            If iDim > 0 Then
                Dim strArr() As String = Split(mdxString.ToUpper, ".MEMBERS")
                If strArr.Length = 2 Then
                    Dim restStr As String = strArr(1)
                    If String.IsNullOrEmpty(restStr) Then
                        nonLevelMdxString = mdxString.Substring(0, iDim)
                    Else
                        nonLevelMdxString = mdxString
                    End If
                ElseIf strArr.Length = 0 Then
                    nonLevelMdxString = mdxString
                ElseIf strArr.Length = 1 Then
                    nonLevelMdxString = mdxString
                ElseIf strArr.Length > 2 Then
                    nonLevelMdxString = mdxString
                End If
            Else
                ' The same handling applies to ".ALLMEMBERS" when ".MEMBERS" was not found.
                iDim = nonLevelMdxString.ToUpper.IndexOf(".ALLMEMBERS")
                If iDim > 0 Then
                    Dim arrStr() As String = Split(mdxString.ToUpper, ".ALLMEMBERS")
                    If arrStr.Length = 2 Then
                        Dim restStr As String = arrStr(1)
                        If String.IsNullOrEmpty(restStr) Then
                            nonLevelMdxString = mdxString.Substring(0, iDim)
                        Else
                            nonLevelMdxString = mdxString
                        End If
                    ElseIf arrStr.Length = 0 Then
                        nonLevelMdxString = mdxString
                    ElseIf arrStr.Length = 1 Then
                        nonLevelMdxString = mdxString
                    ElseIf arrStr.Length > 2 Then
                        nonLevelMdxString = mdxString
                    End If
                End If
            End If
        End If
        ' Fast path: when the full value names a member, that member's level is returned. When it
        ' names no member, the value is tried as a level unique name. If the member is found but
        ' has no Level, its dimension, hierarchy and level names stay filled in as defaults for
        ' the matching below.
        Dim cML As Member = MyQueryParameter.Parent.Cube.MemberFromUniqueName(mdxString)
        If Not cML Is Nothing Then
            dimensionName = cML.DimensionUniqueName
            hierarchyName = cML.HierarchyUniqueName
            levelName = cML.LevelUniqueName
            curLevel = cML.Level
            If Not curLevel Is Nothing Then
                Return curLevel
            End If
        Else
            curLevel = MyQueryParameter.Parent.Cube.LevelFromUniqueName(mdxString.Trim)
            If Not curLevel Is Nothing Then
                Return curLevel
            End If
        End If

        Dim cubeAllDimensionsArray As String()
        ' CubeAllDimensions holds unique names joined by " || ". The first entry that is a
        ' case-insensitive prefix of the reduced value wins, so the order of that list settles
        ' overlaps. Example: "[Time].[Year]" starts with "[Time]".
        cubeAllDimensionsArray = Split(MyQueryParameter.Parent.Cube.CubeAllDimensions, " || ")
        Dim cubeDimensionName As String
        For Each cubeDimensionName In cubeAllDimensionsArray
            If nonLevelMdxString.ToUpper.StartsWith(cubeDimensionName.ToUpper) Then
                dimensionName = cubeDimensionName
                Exit For
            End If
        Next


        ' The prefix match is followed by two fallbacks in turn: GetMemberDimensionName on the
        ' reduced value, and afterwards the cube's helper on the full value.
        If dimensionName = "" Then
            dimensionName = GetMemberDimensionName(MyQueryParameter.Parent.Cube, nonLevelMdxString, 0)
        End If

        ' Keeps only the first bracketed part of the name. InStr is 1-based, so for
        ' "[Time].[Year]" it returns 6, and Left(…, 6) gives "[Time]". The cube helper below is
        ' applied only when this still leaves an empty name.
        iDim = InStr(1, dimensionName, "].[")
        If iDim > 0 Then
            dimensionName = Microsoft.VisualBasic.Strings.Left(dimensionName, iDim)
        End If

        If dimensionName = "" Then
            dimensionName = MyQueryParameter.Parent.Cube.GetDimensionUniqueNameFromString(mdxString)
        End If

        If dimensionName = "" Then
            localizedString = CubePlayerLocalization.Z00049_COULD_NOT_FIND_DIMENSION & vbCrLf
            ErrorMessage(localizedString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
            Return Nothing
        End If

        ' Hierarchies are resolved the same way as dimensions: the first case-insensitive prefix
        ' from CubeAllHierarchies, then GetMemberHierarchyName, then the cube's string helper.
        Dim cubeAllHierarchiesArray As String() = Split(MyQueryParameter.Parent.Cube.CubeAllHierarchies, " || ")
        Dim cubeHierarchyName As String
        For Each cubeHierarchyName In cubeAllHierarchiesArray
            If nonLevelMdxString.ToUpper.StartsWith(cubeHierarchyName.ToUpper) Then
                hierarchyName = cubeHierarchyName
                Exit For
            End If
        Next


        If hierarchyName = "" Then
            hierarchyName = GetMemberHierarchyName(MyQueryParameter.Parent.Cube, nonLevelMdxString, 0)
        End If

        If hierarchyName = "" Then
            hierarchyName = MyQueryParameter.Parent.Cube.GetHeirarchyUniqueNameFromString(mdxString)
        End If

        If hierarchyName = "" Then
            localizedString = CubePlayerLocalization.Z00049_COULD_NOT_FIND_HIERARCHY & vbCrLf
            ErrorMessage(localizedString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
            Return Nothing
        End If

        ' For GeminiType servers the CubeAllLevels prefix match is skipped and GetMemberLevelName
        ' is used directly; for every other server type the list is tried first.
        If MyQueryParameter.Parent.Cube.ServerType <> OlapServerType.GeminiType Then

            Dim cubeAllLevelsArray As String() = Split(MyQueryParameter.Parent.Cube.CubeAllLevels, " || ")
            Dim cubeLevelName As String
            For Each cubeLevelName In cubeAllLevelsArray
                If nonLevelMdxString.ToUpper.StartsWith(cubeLevelName.ToUpper) Then
                    levelName = cubeLevelName
                    Exit For
                End If
            Next
            If levelName = "" Then
                levelName = GetMemberLevelName(MyQueryParameter.Parent.Cube, nonLevelMdxString, 0)
            End If

        Else
            levelName = GetMemberLevelName(MyQueryParameter.Parent.Cube, nonLevelMdxString, 0)
        End If
        If levelName = "" Then
            levelName = MyQueryParameter.Parent.Cube.GetLevelUniqueNameFromString(mdxString)
        End If

        ' For the MeasureLevel item type, whatever name was matched is replaced by the cube's
        ' measure level unique name.
        If MyQueryParameter.MdxParameterItemType = QueryParameterItemTypeEnumeration.MeasureLevel Then
            levelName = MyQueryParameter.Parent.Cube.MeasureLevel.UniqueName
        End If
        If levelName = "" Then
            localizedString = CubePlayerLocalization.Z00049_COULD_NOT_FIND_LEVEL & vbCrLf
            ErrorMessage(localizedString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
            Return Nothing
        End If

        'step1 get the dimension
        If Not MyQueryParameter.Parent.Cube Is Nothing Then
            Dim Dims As Dimensions = MyQueryParameter.Parent.Cube.Dimensions
            If Dims Is Nothing Then
                localizedString = CubePlayerLocalization.Z00049_COULD_NOT_FIND_DIMENSION & vbCrLf
                ErrorMessage(localizedString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
                Return Nothing
            Else
                If Dims.Count <= 0 Then
                    localizedString = CubePlayerLocalization.Z00049_COULD_NOT_FIND_DIMENSION & vbCrLf
                    ErrorMessage(localizedString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
                    Return Nothing
                Else
                    ' Unlike the prefix tests above, this comparison uses Equals, so the unique
                    ' name must match exactly, including case.
                    For Each newDimension In Dims
                        'check the right dimension
                        If (newDimension.UniqueName).Equals(dimensionName) Then
                            foundTheDimension = True
                            Exit For
                        End If
                    Next
                End If
            End If
        End If
        ' The fallback lookup uses the full original value. newDimension is cleared first so that
        ' only this call's result is used.
        If Not foundTheDimension Then
            newDimension = Nothing
            newDimension = MyQueryParameter.Parent.Cube.GetDimensionFromString(mdxString)
            If Not newDimension Is Nothing Then
                foundTheDimension = True
            End If
        End If
        If Not foundTheDimension Then
            localizedString = CubePlayerLocalization.Z00049_COULD_NOT_FIND_DIMENSION & vbCrLf
            ErrorMessage(localizedString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
            Return Nothing
        End If

        'get the hierarchy
        If newDimension Is Nothing Then
            localizedString = CubePlayerLocalization.Z00049_COULD_NOT_FIND_DIMENSION & vbCrLf
            ErrorMessage(localizedString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
            Return Nothing
        End If
        ' foundTheDimension is reused below as the found flag for the hierarchy search and then
        ' for the level search.
        foundTheDimension = False

        ' A dimension without true hierarchies is checked only against its first hierarchy, at
        ' index 0.
        If newDimension.HasTrueHierarchies Then

            For Each newHierarchy In newDimension.Heirarchies
                'check the right hierarchy
                If (newHierarchy.UniqueName).Equals(hierarchyName) Then
                    foundTheDimension = True
                    Exit For
                End If
            Next
        Else
            If Not newDimension.Heirarchies(0) Is Nothing Then
                newHierarchy = newDimension.Heirarchies(0)
                If (newHierarchy.UniqueName).Equals(hierarchyName) Then
                    foundTheDimension = True
                End If
            End If
        End If

        ' The fallback asks the cube for a hierarchy from the full value; it is not checked
        ' against newDimension.
        If Not foundTheDimension Then
            newHierarchy = Nothing
            newHierarchy = MyQueryParameter.Parent.Cube.GetHeirarchyFromString(mdxString)
            If Not newHierarchy Is Nothing Then
                foundTheDimension = True
            End If
        End If

        If Not foundTheDimension Then
            localizedString = CubePlayerLocalization.Z00049_COULD_NOT_FIND_HIERARCHY_FOR_DIMENSION & vbCrLf
            ErrorMessage(localizedString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
            Return Nothing
        End If

        ' A hierarchy whose Levels collection is Nothing or empty is reported as a missing level
        ' before the search starts.
        If newHierarchy.Levels Is Nothing Then
            localizedString = CubePlayerLocalization.Z00049_COULD_NOT_FIND_LEVEL & vbCrLf
            ErrorMessage(localizedString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
            Return Nothing
        End If
        If newHierarchy.Levels.Count <= 0 Then
            localizedString = CubePlayerLocalization.Z00049_COULD_NOT_FIND_LEVEL & vbCrLf
            ErrorMessage(localizedString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
            Return Nothing
        End If

        foundTheDimension = False

        ' A level must match levelName exactly. If none does, the cube's GetLevelFromString result
        ' is accepted even though it is not tested against newHierarchy.
        For Each curLevel In newHierarchy.Levels
            'check the right level
            If (curLevel.UniqueName).Equals(levelName) Then
                foundTheDimension = True
                Exit For
            End If
        Next

        If Not foundTheDimension Then
            curLevel = Nothing
            curLevel = MyQueryParameter.Parent.Cube.GetLevelFromString(mdxString)
            If Not curLevel Is Nothing Then
                foundTheDimension = True
            End If
        End If

        If Not foundTheDimension Then
            localizedString = CubePlayerLocalization.Z00048_COULD_NOT_FIND_LEVEL & vbCrLf
            ErrorMessage(localizedString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
            Return Nothing
        End If
        Return curLevel

    End Function

#Region "Routines usable for multiple item types"

    ''' <summary>
    ''' Returns "" when no level can be resolved or the user cancels; otherwise returns the MDX that
    ''' GetLevelMdxCommand builds with members included.
    ''' </summary>
    Private Function GetAvailableMemberNames(ByRef qp As QueryParameter) As String
        Dim MyLevel As Level = ExtractLevel(qp)
        If MyLevel Is Nothing Then Return ""
        Dim mdxString As String = GetLevelMdxCommand(MyLevel)

        Return mdxString
    End Function

    ''' <summary>
    ''' Works in two steps: a member-selection dialog on MyLevel and, when that yields several
    ''' members but no command, an organising dialog. The item type tested here comes from the
    ''' form's QueryParameter, not from an argument. The result is "" when either dialog is
    ''' cancelled.
    ''' </summary>
    Private Function GetLevelMdxCommand(ByRef MyLevel As Level, Optional MyIncludeMembers As Boolean = True) As String

        Dim resultCommand As String = ""
        Dim selectedMembers As Members
        Dim finished As Boolean = False
        selectedMembers = Nothing

        ' Images, language and localization are set before ShowDialog so the modal dialog opens
        ' already configured; ResetLocalization follows SelectedLanguage so it uses the new
        ' language.
        With New DialogSelectMembersWarning(MyLevel, "")
            .ImageList16 = Me.ImageList16
            .ImageList16Olap = Me.ImageList16Olap
            .AllMembers = True
            .SelectedLanguage = Me.SelectedLanguage
            .ResetLocalization()
            .SetButtonIcons()

            .AllowOptions(QueryParameter.MdxParameterItemType)

            .ShowDialog(Me)

            If .DialogOk Then    '(this is treated as the OK to proceed)
                finished = True
                ' With "all" selected, item types strictly between Level and KPI in the
                ' enumeration's order yield no command, only the member list, which sends them to
                ' the organising dialog. Other types get the level's unique name, with
                ' ".AllMembers" appended when MyIncludeMembers is True.
                Select Case .IsAllSelected
                    Case True
                        If (QueryParameter.MdxParameterItemType > QueryParameterItemTypeEnumeration.Level) And (QueryParameter.MdxParameterItemType < QueryParameterItemTypeEnumeration.KPI) Then
                            resultCommand = ""
                            selectedMembers = .Members()
                        Else
                            If MyIncludeMembers Then
                                resultCommand = MyLevel.UniqueName + ".AllMembers"
                            Else
                                resultCommand = MyLevel.UniqueName
                            End If
                        End If
                    Case False
                        ' For restriction and complex selections the dialog's MDXCommand is used
                        ' only when the members list exists and holds at most one member; with
                        ' more, the command stays "" for the second step.
                        If .IsRestrictionSelected Then
                            selectedMembers = .Members
                            If (selectedMembers Is Nothing) OrElse (selectedMembers.Count > 1) Then
                                'nothing
                            Else
                                resultCommand = .MDXCommand
                            End If
                        ElseIf .IsComplexSelected Then
                            selectedMembers = .Members
                            If (selectedMembers Is Nothing) OrElse (selectedMembers.Count > 1) Then
                                'nothing
                            Else
                                resultCommand = .MDXCommand
                            End If
                        End If
                End Select
            Else
                'nothing
            End If
            ' The results are read into local variables before Close and Dispose, because the
            ' dialog cannot be used after disposal.
            .Close()
            .Dispose()
        End With

        ' The organising dialog opens only when the first dialog was confirmed, gave no command
        ' and returned more than one member. A single member in that case leaves the result as "".
        If finished AndAlso (resultCommand = "") Then
            If (Not selectedMembers Is Nothing) AndAlso (selectedMembers.Count > 1) Then

                Dim arrange As ArrayList = Nothing

                Dim m1 As Heirarchy = MyLevel.Heirarchy

                ' The organising dialog receives the level's hierarchy together with the chosen
                ' members, and its MdxCommand becomes the result only when the user confirms.
                Dim FormOrganizeSearchMembers As New DialogOrganizeSearchMembers(m1, selectedMembers, False)
                With FormOrganizeSearchMembers
                    .ImageList16 = Me.ImageList16
                    .ImageList16Olap = Me.ImageList16Olap
                    .SetButtonIcons()
                    .ShowDialog(Me)
                    If .DialogOk Then
                        resultCommand = .MdxCommand
                    End If
                    .Close()
                    .Dispose()
                End With
            End If
        End If

        Return resultCommand

    End Function

    ''' <summary>
    ''' Returns Nothing rather than an empty list when no level resolves, which is what FindMembers
    ''' tests for. On success it stores the level and its hierarchy on qp.
    ''' </summary>
    Private Function GetLevelsFromParameter(qp As QueryParameter) As List(Of IBaseOlapElement)

        Dim MyLevel As Level
        Dim levelList As List(Of IBaseOlapElement) = Nothing

        MyLevel = ExtractLevel(qp)
        If Not MyLevel Is Nothing Then
            levelList = New List(Of IBaseOlapElement)
            levelList.Add(MyLevel)
            qp.ParameterHierarchy = MyLevel.Heirarchy
            qp.ParameterLevel = MyLevel
        End If

        Return levelList
    End Function
    ''' <summary>
    ''' The current value is wrapped in a set on axis 0 of the parameter's cube; doubled braces in
    ''' the format string are literal braces. Example: value "[Time].[Year].Members" on cube "Sales"
    ''' gives "select {[Time].[Year].Members} on axis(0) from [Sales]".
    ''' </summary>
    Public Function GetMembersFromParameter(qp As QueryParameter, Optional children As Boolean = False) As List(Of IBaseOlapElement)

        Dim sqlText As String = String.Format("select {{{0}}} on axis(0) from [{1}]", qp.MdxParameterCurrentValue, qp.Parent.Cube.Name)

        Dim foundMembers As List(Of IBaseOlapElement) = qp.Parent.Cube.GetMembers(sqlText, 0)


        ' With children set, every found member is replaced by its AdomdChildren in one flat list,
        ' and the found members themselves are left out.
        If children Then
            Dim outMembers As New List(Of IBaseOlapElement)

            For Each m As Member In foundMembers
                outMembers.AddRange(m.AdomdChildren)
            Next

            Return outMembers
        Else
            Return foundMembers
        End If
    End Function

    ''' <summary>
    ''' Get the child members of a qp
    ''' </summary>
    ''' <param name="qp"></param>
    ''' <param name="func">The type of query (startWith, like e.c.t.)</param>
    ''' <param name="maxItems">The maximum items that must be searched</param>
    ''' <param name="criteria"></param>
    ''' <returns>Reference to the children</returns>
    ''' <remarks></remarks>
    Private Function FindMembers(qp As QueryParameter, func As ElementFinderFunction, maxItems As Integer, criteria As String) As List(Of IBaseOlapElement)

        Dim warning As Boolean
        Dim allow_insertion_of_levels As Boolean
        Dim items As List(Of IBaseOlapElement) = Nothing

        warning = False
        allow_insertion_of_levels = True

        ' Member item types never search under levels; they search under the members that the
        ' current value returns.
        If qp.MdxParameterItemType = QueryParameterItemTypeEnumeration.Member Then
            warning = True
            allow_insertion_of_levels = False
        End If

        items = New List(Of IBaseOlapElement)

        If allow_insertion_of_levels = True Then
            Dim MyLevels As List(Of IBaseOlapElement) = Nothing
            ' When extended levels are allowed and a level name was stored, that level replaces
            ' the one from the parameter's value; if the cube cannot resolve it, ExtractLevel is
            ' used instead.
            If qp.MdxParameterAllowExtendedLevelMember And (lastSelectedLevel <> String.Empty) Then  'if allowed and this is set then check level selection using shift key
                Dim extendedLevel As Level = qp.Parent.Cube.GetLevelFromString(lastSelectedLevel)
                If Not extendedLevel Is Nothing Then
                    MyLevels = New List(Of IBaseOlapElement)
                    MyLevels.Add(extendedLevel)
                End If
            End If

            If MyLevels Is Nothing Then
                MyLevels = GetLevelsFromParameter(qp)
            End If
            If Not MyLevels Is Nothing Then
                For Each MyLevel As Level In MyLevels
                    ' In list view the level itself is added, and its members are not fetched.
                    If elementFinder.View = ElementFinderView.list Then
                        items.Add(MyLevel)
                    Else
                        items.AddRange(FindMembers(MyLevel, func, maxItems, criteria, False))
                    End If
                Next
            End If
        Else
            Dim MyMembers As List(Of IBaseOlapElement) = GetMembersFromParameter(qp, False)
            For Each MyMember As Member In MyMembers
                items.AddRange(FindMembers(MyMember, func, maxItems, criteria, False))
            Next
        End If

        Return items

    End Function

    ''' <summary>
    ''' Get the child members of a Level
    ''' </summary>
    ''' <param name="initialLevel">The Level to request its children</param>                                             
    ''' <param name="maxItems">The maximum items that must be searched</param>
    ''' <param name="criteria"></param>
    ''' <returns>Reference to the children</returns>
    ''' <remarks></remarks>
    Private Function FindMembers(ByVal initialLevel As Level, ByVal func As ElementFinderFunction, ByVal maxItems As Integer, ByVal criteria As String, ByVal includeMemberProperties As Boolean) As IList(Of IBaseOlapElement)

        Dim levelMembers As IList(Of IBaseOlapElement) = Nothing

        If func = ElementFinderFunction.GetAll Then
            levelMembers = initialLevel.AdomdMembers
        Else

            ' The conversion assumes that each finder function other than GetAll is one greater
            ' than the matching search condition value.
            Dim searchCondition As SearchConditionTypeEnum = func - 1

            Dim conditions As New LevelSearchConditions()
            Dim condition As LevelSearchCondition
            condition = New LevelSearchCondition(initialLevel, 0, searchCondition, criteria)
            condition.MaxCount = maxItems
            conditions.Add(condition)

            Dim levelSearch As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelSearch()

            ' An empty HasAnyCharacter search whose cap exceeds 2147000000 or the level's
            ' MemberCount would match everything, so all members are read directly. Example: a cap
            ' of 500 on a level of 120 members returns all 120 without the filter.
            If Not conditions Is Nothing AndAlso Not conditions(0) Is Nothing AndAlso conditions(0).ConditionType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.SearchConditionTypeEnum.HasAnyCharacter AndAlso String.IsNullOrEmpty(conditions(0).SearchValue) AndAlso (conditions(0).MaxCount > 2147000000 Or conditions(0).MaxCount > initialLevel.MemberCount) Then
                levelMembers = initialLevel.AdomdMembers
            Else
                levelMembers = initialLevel.GetMembersByFilter(conditions, includeMemberProperties, False, False)
            End If

        End If

        Return levelMembers

    End Function
#End Region

End Class
