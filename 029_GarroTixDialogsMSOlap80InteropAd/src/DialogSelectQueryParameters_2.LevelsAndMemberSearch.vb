' Resolves a query parameter's current MDX value to an OLAP level and uses that level to drive
' member selection and member search for the parameter dialog. ExtractLevel is the hub.
' GetAvailableMemberNames passes its level to GetLevelMdxCommand, which runs the member-selection
' dialogs and returns an MDX expression. GetLevelsFromParameter wraps that level for the element
' finder and records the hierarchy and level back on the parameter. The three FindMembers
' overloads serve the finder: the parameter overload chooses levels or members as starting points
' by item type, then delegates to the level overload (filter a level's members) or the member
' overload (filter a member's children). When ExtractLevel cannot resolve a value it shows an
' error and returns Nothing, and its callers then yield Nothing, an empty string or an empty list.
Imports GarroTix.Forms.FormBase
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.DialogResources.My.Resources
Partial Public Class DialogSelectQueryParameters_2
    Inherits DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

    ''' <summary>
    ''' Works in two phases. It first tries a direct lookup of the current value as a member or
    ''' level unique name. If that fails, it derives dimension, hierarchy and level unique names
    ''' from the text, then walks the cube's object model for matching objects, falling back at each
    ''' step to the cube's string-parsing lookups. Each failure shows a localized error for the
    ''' parameter and returns Nothing.
    ''' </summary>
    Private Function ExtractLevel(ByRef MyQueryParameter As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level

        ' A parameter without a parent or cube cannot be resolved; these guards also mean the
        ' later cube check always passes.
        If (MyQueryParameter Is Nothing) Then Return Nothing
        If (MyQueryParameter.Parent Is Nothing) Then Return Nothing
        If (MyQueryParameter.Parent.Cube Is Nothing) Then Return Nothing

        Dim DimensionName As String = ""
        Dim HierarchyName As String = ""
        Dim LevelName As String = ""

        Dim MemberCurrentName As String = ""

        Dim ErrorAll As String = ""

        Dim DimensionExists As Boolean = False
        Dim MyDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension = Nothing

        Dim MyHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing

        Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing

        ' The raw value keeps its original case and whitespace. The direct lookups and
        ' string-based fallbacks use it, while the prefix scans use the stripped MemberCurrentName
        ' built next.
        Dim MyMemberCurrentValue = MyQueryParameter.MdxParameterCurrentValue

        Dim index As Integer
        Dim tempMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member

        ' Strip a trailing set function so the prefix scans compare against the object name, e.g.
        ' "[Time].[Year].AllMembers" becomes "[Time].[Year]". The two suffixes never overlap,
        ' since the character before MEMBERS in .ALLMEMBERS is L.
        If (Microsoft.VisualBasic.Right(MyMemberCurrentValue.ToUpper().Trim(), Microsoft.VisualBasic.Len(".ALLMEMBERS")) = UCase(".ALLMEMBERS")) Then
            MemberCurrentName = Microsoft.VisualBasic.Left(MyMemberCurrentValue.Trim(), Microsoft.VisualBasic.Len(MyMemberCurrentValue.Trim()) - Microsoft.VisualBasic.Len(".ALLMEMBERS"))
        ElseIf (Microsoft.VisualBasic.Right(MyMemberCurrentValue.ToUpper().Trim(), Microsoft.VisualBasic.Len(".MEMBERS")) = UCase(".MEMBERS")) Then
            MemberCurrentName = Microsoft.VisualBasic.Left(MyMemberCurrentValue.Trim(), Microsoft.VisualBasic.Len(MyMemberCurrentValue.Trim()) - Microsoft.VisualBasic.Len(".MEMBERS"))
        Else
            ' No trailing suffix, so look for the token inside the value. Only a value that splits
            ' into exactly two parts with nothing after the token is cut back to the text before
            ' it; if anything follows the token, or it occurs several times, the whole value is
            ' kept.
            MemberCurrentName = MyMemberCurrentValue.Trim()
            index = MemberCurrentName.ToUpper().IndexOf(".MEMBERS")
            ' index > 0 ignores a token at the very start, which would leave no name before it.
            If (index > 0) Then
                Dim strArr As String() = Split(MyMemberCurrentValue.ToUpper(), ".MEMBERS")

                If strArr.Length = 2 Then
                    Dim textAfterMembers As String = strArr(1)
                    If String.IsNullOrEmpty(textAfterMembers) Then
                        MemberCurrentName = Microsoft.VisualBasic.Left(MyMemberCurrentValue, index)
                    Else
                        MemberCurrentName = MyMemberCurrentValue
                    End If
                ElseIf strArr.Length = 0 Then
                    MemberCurrentName = MyMemberCurrentValue
                ElseIf strArr.Length = 1 Then
                    MemberCurrentName = MyMemberCurrentValue
                ElseIf strArr.Length > 2 Then
                    MemberCurrentName = MyMemberCurrentValue
                End If
            Else
                ' Same handling for .ALLMEMBERS inside the value; this branch is reached only when
                ' .MEMBERS was not found.
                index = MemberCurrentName.ToUpper().IndexOf(".ALLMEMBERS")
                If (index > 0) Then
                    Dim strArr As String() = Split(MyMemberCurrentValue.ToUpper(), ".ALLMEMBERS")
                    If strArr.Length = 2 Then
                        Dim textAfterMembers As String = strArr(1)
                        If String.IsNullOrEmpty(textAfterMembers) Then
                            MemberCurrentName = Microsoft.VisualBasic.Left(MyMemberCurrentValue, index)
                        Else
                            MemberCurrentName = MyMemberCurrentValue
                        End If
                    ElseIf strArr.Length = 0 Then
                        MemberCurrentName = MyMemberCurrentValue
                    ElseIf strArr.Length = 1 Then
                        MemberCurrentName = MyMemberCurrentValue
                    ElseIf strArr.Length > 2 Then
                        MemberCurrentName = MyMemberCurrentValue
                    End If
                End If
            End If
        End If

        ' Fast path: the untrimmed value, taken as a member unique name, yields its level
        ' directly; if it is not a member, it is tried as a level unique name. When a member is
        ' found but has no level, its dimension, hierarchy and level names seed the text-based
        ' search below.
        tempMember = MyQueryParameter.Parent.Cube.MemberFromUniqueName(MyMemberCurrentValue)
        If Not tempMember Is Nothing Then

            DimensionName = tempMember.DimensionUniqueName
            HierarchyName = tempMember.HierarchyUniqueName
            LevelName = tempMember.LevelUniqueName

            MyLevel = tempMember.Level
            If Not (MyLevel Is Nothing) Then
                Return MyLevel
            End If
        Else
            MyLevel = MyQueryParameter.Parent.Cube.LevelFromUniqueName(MyMemberCurrentValue.Trim())
            If Not (MyLevel Is Nothing) Then
                Return MyLevel
            End If
        End If

        ' 1. try. Find Dimension by Name
        Dim tmpDimensionName As String
        ' CubeAllDimensions is a " || "-separated list. The first name that is a case-insensitive
        ' prefix of the stripped value wins, so list order decides between names that share a
        ' prefix.
        Dim dimensionNames As String() = Split(MyQueryParameter.Parent.Cube.CubeAllDimensions, " || ")
        For Each tmpDimensionName In dimensionNames
            If (MemberCurrentName.ToUpper.StartsWith(tmpDimensionName.ToUpper())) Then
                ' This is a dimension.
                DimensionName = tmpDimensionName
                Exit For
            End If
        Next

        ' reiskia 1-os paieskos metu nerado
        If DimensionName = "" Then
            DimensionName = ParameterCommonRoutines.GetMemberDimensionName(MyQueryParameter.Parent.Cube, MemberCurrentName, 0)
        End If
        ' Keep only the first bracketed segment. InStr is 1-based and points at the closing
        ' bracket, e.g. "[Time].[Year]" gives 6 and Left returns "[Time]".
        Dim index7 As Integer = InStr(1, DimensionName, "].[")
        If (index7 > 0) Then
            DimensionName = Microsoft.VisualBasic.Left(DimensionName, index7)
        End If

        ' The last textual fallback parses the raw value; an empty result after all three attempts
        ' ends the search with an error.
        If DimensionName = "" Then
            DimensionName = MyQueryParameter.Parent.Cube.GetDimensionUniqueNameFromString(MyMemberCurrentValue)
        End If

        If DimensionName = "" Then
            ErrorAll = My.Resources.CubePlayerLocalization.Z00049_COULD_NOT_FIND_DIMENSION & ControlChars.CrLf
            Me.ErrorMessage(ErrorAll, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
            Return Nothing
        End If

        ' Hierarchy names are resolved the same way (prefix scan, then two fallbacks) but are not
        ' truncated, and are later compared whole against hierarchy unique names.
        Dim memberNamesHierarchy As String() = Split(MyQueryParameter.Parent.Cube.CubeAllHierarchies, " || ")

        For Each tmpHierarchyName In memberNamesHierarchy
            If (MemberCurrentName.ToUpper.StartsWith(tmpHierarchyName.ToUpper())) Then
                HierarchyName = tmpHierarchyName
                Exit For
            End If

        Next

        If HierarchyName = "" Then
            HierarchyName = ParameterCommonRoutines.GetMemberHierarchyName(MyQueryParameter.Parent.Cube, MemberCurrentName, 0)
        End If

        If HierarchyName = "" Then
            HierarchyName = MyQueryParameter.Parent.Cube.GetHeirarchyUniqueNameFromString(MyMemberCurrentValue)
        End If

        If HierarchyName = "" Then
            ErrorAll = My.Resources.CubePlayerLocalization.Z00049_COULD_NOT_FIND_HIERARCHY & ControlChars.CrLf
            Me.ErrorMessage(ErrorAll, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
            Return Nothing
        End If

        ' For Microsoft_SQL_Server_OLAP_Services the CubeAllLevels prefix scan is skipped and
        ' GetMemberLevelName alone is used; other server types try the scan first.
        If Not (MyQueryParameter.Parent.Cube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Microsoft_SQL_Server_OLAP_Services) Then
            Dim memberNamesLevel As String() = Split(MyQueryParameter.Parent.Cube.CubeAllLevels, " || ")
            For Each tmpLevelName In memberNamesLevel
                If (MemberCurrentName.ToUpper.StartsWith(tmpLevelName.ToUpper())) Then
                    LevelName = tmpLevelName
                    Exit For
                End If
            Next
            If LevelName = "" Then
                LevelName = ParameterCommonRoutines.GetMemberLevelName(MyQueryParameter.Parent.Cube, MemberCurrentName, 0)
            End If
        Else
            LevelName = ParameterCommonRoutines.GetMemberLevelName(MyQueryParameter.Parent.Cube, MemberCurrentName, 0)
        End If


        If LevelName = "" Then
            LevelName = MyQueryParameter.Parent.Cube.GetLevelUniqueNameFromString(MyMemberCurrentValue)
        End If

        If LevelName = "" Then
            ErrorAll = My.Resources.CubePlayerLocalization.Z00049_COULD_NOT_FIND_LEVEL & ControlChars.CrLf
            Me.ErrorMessage(ErrorAll, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
            Return Nothing
        End If


        ' Object phase: the names found above must equal unique names exactly (case-sensitive
        ' Equals), with a string-based lookup on the raw value as the fallback at each of the
        ' three steps.
        If (Not MyQueryParameter.Parent.Cube Is Nothing) Then
            ' ----------------------------------------------------------------------
            ' Step 1: find Dimension
            ' ----------------------------------------------------------------------
            Dim ParameterDimensions As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimensions = Nothing

            ParameterDimensions = MyQueryParameter.Parent.Cube.Dimensions
            If (ParameterDimensions Is Nothing) Then
                ErrorAll = My.Resources.CubePlayerLocalization.Z00049_COULD_NOT_FIND_DIMENSION & ControlChars.CrLf
                Me.ErrorMessage(ErrorAll, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
                Return Nothing
            End If

            ' An empty dimension collection is treated the same as a missing one.
            If (ParameterDimensions.Count <= 0) Then
                ErrorAll = My.Resources.CubePlayerLocalization.Z00049_COULD_NOT_FIND_DIMENSION & ControlChars.CrLf
                Me.ErrorMessage(ErrorAll, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
                Return Nothing
            End If

            ' The loop reuses MyDimension, so on a match the variable is left holding the matched
            ' dimension for step 2.
            For Each MyDimension In ParameterDimensions
                If MyDimension.UniqueName.Equals(DimensionName) Then
                    DimensionExists = True
                    Exit For
                End If
            Next
        End If

        ' Cleared first so that only the fallback result decides; the loop may have left a
        ' non-matching dimension in the variable.
        If Not DimensionExists Then
            MyDimension = Nothing
            MyDimension = MyQueryParameter.Parent.Cube.GetDimensionFromString(MyMemberCurrentValue)
            If Not (MyDimension Is Nothing) Then
                DimensionExists = True
            End If
        End If

        If Not DimensionExists Then
            ErrorAll = My.Resources.CubePlayerLocalization.Z00049_COULD_NOT_FIND_DIMENSION & ControlChars.CrLf
            Me.ErrorMessage(ErrorAll, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
            Return Nothing
        End If

        ' ----------------------------------------------------------------------
        ' Step 2: find Hierarchy in the Dimension
        ' ----------------------------------------------------------------------

        If (MyDimension Is Nothing) Then
            ErrorAll = My.Resources.CubePlayerLocalization.Z00049_COULD_NOT_FIND_DIMENSION & ControlChars.CrLf
            Me.ErrorMessage(ErrorAll, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
            Return Nothing
        End If

        ' DimensionExists is reused as a plain found flag for the hierarchy and level searches.
        ' Without true hierarchies, only the first hierarchy is compared.
        DimensionExists = False
        If MyDimension.HasTrueHierarchies Then
            For Each MyHierarchy In MyDimension.Heirarchies
                If MyHierarchy.UniqueName.Equals(HierarchyName) Then
                    DimensionExists = True
                    Exit For
                End If
            Next
        Else
            If Not (MyDimension.Heirarchies.Item(0) Is Nothing) Then
                MyHierarchy = MyDimension.Heirarchies.Item(0)
                If MyHierarchy.UniqueName.Equals(HierarchyName) Then
                    DimensionExists = True
                End If
            End If
        End If

        If Not DimensionExists Then
            MyHierarchy = Nothing
            ' The fallback takes the hierarchy parsed from the raw value, not necessarily one of
            ' MyDimension's hierarchies.
            MyHierarchy = MyQueryParameter.Parent.Cube.GetHeirarchyFromString(MyMemberCurrentValue)
            If Not (MyHierarchy Is Nothing) Then
                DimensionExists = True
            End If
        End If

        If Not DimensionExists Then
            ErrorAll = My.Resources.CubePlayerLocalization.Z00049_COULD_NOT_FIND_HIERARCHY_FOR_DIMENSION & ControlChars.CrLf
            Me.ErrorMessage(ErrorAll, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
            Return Nothing
        End If

        ' A hierarchy whose Levels is null or empty has nothing to return.
        If MyHierarchy.Levels Is Nothing Then
            ErrorAll = My.Resources.CubePlayerLocalization.Z00049_COULD_NOT_FIND_LEVEL & ControlChars.CrLf
            Me.ErrorMessage(ErrorAll, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
            Return Nothing
        End If

        If MyHierarchy.Levels.Count <= 0 Then
            ErrorAll = My.Resources.CubePlayerLocalization.Z00049_COULD_NOT_FIND_LEVEL & ControlChars.CrLf
            Me.ErrorMessage(ErrorAll, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
            Return Nothing
        End If

        ' ----------------------------------------------------------------------
        ' Step 3:  Level
        ' ----------------------------------------------------------------------

        DimensionExists = False
        ' Same pattern as the dimension step: an exact match on the derived level name, then
        ' GetLevelFromString on the raw value.
        For Each MyLevel In MyHierarchy.Levels
            If MyLevel.UniqueName.Equals(LevelName) Then
                DimensionExists = True
                Exit For
            End If
        Next

        If Not DimensionExists Then
            MyLevel = Nothing
            MyLevel = MyQueryParameter.Parent.Cube.GetLevelFromString(MyMemberCurrentValue)
            If Not (MyLevel Is Nothing) Then
                DimensionExists = True
            End If
        End If

        If Not DimensionExists Then
            ErrorAll = My.Resources.CubePlayerLocalization.Z00048_COULD_NOT_FIND_LEVEL & ControlChars.CrLf
            Me.ErrorMessage(ErrorAll, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue, "", True)
            Return Nothing
        End If

        Return MyLevel

    End Function


    ''' <summary>
    ''' Returns the MDX chosen through the member dialogs for the parameter's level. It returns an
    ''' empty string when no level resolves (ExtractLevel has then already shown an error) or when
    ''' the user cancels.
    ''' </summary>
    Private Function GetAvailableMemberNames(ByRef qp As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter) As String
        Dim myLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Me.ExtractLevel(qp)
        If myLevel Is Nothing Then Return ""
        Dim mdx As String = Me.GetLevelMdxCommand(myLevel, True)
        Return mdx
    End Function

    ''' <summary>
    ''' Shows the member-selection warning dialog modally for the level and turns its outcome into
    ''' an MDX string. A result of at most one member is taken straight from that dialog. Larger
    ''' selections go through DialogOrganizeSearchMembers, whose command is returned on OK.
    ''' Cancelling either dialog yields an empty string.
    ''' </summary>
    Private Function GetLevelMdxCommand(ByRef MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level, Optional MyIncludeMembers As Boolean = True) As String
        Dim retString As String = ""

        Dim TempMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members = Nothing

        Dim LevelNeedsDialogWarning As Boolean = False

        ' The options the dialog offers come from this form's own QueryParameter item type, not
        ' from MyLevel; its results are read only after ShowDialog returns.
        Dim NewForm As DialogSelectMembersWarning
        NewForm = New DialogSelectMembersWarning(MyLevel, "")
        NewForm.ImageList16 = ImageList16
        NewForm.ImageList16Olap = ImageList16Olap
        NewForm.AllMembers = True
        NewForm.SelectedLanguage = SelectedLanguage
        NewForm.ResetLocalization()
        NewForm.SetButtonIcons()
        NewForm.AllowOptions(QueryParameter.MdxParameterItemType)
        NewForm.ShowDialog(Me)

        Dim DidOk As Boolean = NewForm.DialogOk
        If DidOk Then
            ' Records that the user confirmed; this gates the organize step that runs after the
            ' dialog is disposed.
            LevelNeedsDialogWarning = True
            If True = NewForm.IsAllSelected Then
                ' Item types strictly between SingleMemberFromLevelAll and
                ' SingleMemberFromLevelCurrentMember get no .AllMembers expression. Instead, the
                ' dialog's members are kept and the string is left empty so the organize step can
                ' build the result.
                If QueryParameter.MdxParameterItemType > GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.SingleMemberFromLevelAll And QueryParameter.MdxParameterItemType < GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.SingleMemberFromLevelCurrentMember Then
                    retString = ""
                    TempMembers = NewForm.Members
                Else

                    ' MyIncludeMembers picks between a set expression, e.g.
                    ' "[Time].[Year].AllMembers", and the bare level unique name.
                    If MyIncludeMembers = True Then
                        retString = MyLevel.UniqueName & ".AllMembers"
                    Else
                        retString = MyLevel.UniqueName
                    End If


                End If

            ElseIf True = NewForm.IsRestrictionSelected Then
                TempMembers = NewForm.Members
                ' Only zero or one member takes the dialog's MDXCommand directly. More members
                ' leave the string empty for the organize step, and a Nothing member list gives an
                ' empty result.
                If Not (TempMembers Is Nothing) AndAlso (TempMembers.Count <= 1) Then
                    retString = NewForm.MDXCommand
                End If
            ElseIf True = NewForm.IsComplexSelected Then
                TempMembers = NewForm.Members
                If Not (TempMembers Is Nothing) AndAlso (TempMembers.Count <= 1) Then
                    retString = NewForm.MDXCommand
                End If

            End If

        End If
        ' Members were read into TempMembers before the dialog is closed and disposed, and only
        ' that variable is used afterwards.
        NewForm.Close()
        NewForm.Dispose()
        NewForm = Nothing

        ' The organize step runs only after OK, with no string yet and more than one member, e.g.
        ' a restriction that returned five members. Those members are shown with the level's
        ' hierarchy, and the result is that dialog's MdxCommand, or empty if it is cancelled.
        If (LevelNeedsDialogWarning = True AndAlso retString = "") Then
            If Not (TempMembers Is Nothing) AndAlso (TempMembers.Count > 1) Then
                Dim OrganizeSearchMembers As DialogOrganizeSearchMembers
                Dim OrganizeSearch As ArrayList = Nothing
                Dim TempHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing
                TempHierarchy = MyLevel.Heirarchy
                OrganizeSearchMembers = New DialogOrganizeSearchMembers(TempHierarchy, TempMembers, False)
                OrganizeSearchMembers.ImageList16 = ImageList16
                OrganizeSearchMembers.ImageList16Olap = ImageList16Olap
                OrganizeSearchMembers.SetButtonIcons()
                OrganizeSearchMembers.ShowDialog(Me)

                If OrganizeSearchMembers.DialogOk Then
                    retString = OrganizeSearchMembers.MdxCommand
                End If
                OrganizeSearchMembers.Close()
                OrganizeSearchMembers.Dispose()
                OrganizeSearchMembers = Nothing

            End If
        End If

        Return retString
    End Function

    ''' <summary>
    ''' Returns Nothing rather than an empty list when no level resolves. On success it also writes
    ''' the level and its hierarchy onto qp, so calling it changes the parameter.
    ''' </summary>
    Private Function GetLevelsFromParameter(qp As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter) As List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)
        Dim retVal As List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement) = Nothing

        Dim myLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Me.ExtractLevel(qp)
        If Not myLevel Is Nothing Then
            retVal = New List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)
            retVal.Add(myLevel)

            qp.ParameterHierarchy = myLevel.Heirarchy
            qp.ParameterLevel = myLevel
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Evaluates the current value as a set on the cube. The doubled braces in String.Format emit
    ''' literal braces, e.g. value "[Time].[Year].Members" on cube Sales gives "select
    ''' {[Time].[Year].Members} on axis(0) from [Sales]". The current value must therefore be a
    ''' valid set expression.
    ''' </summary>
    Public Function GetMembersFromParameter(qp As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter, Optional children As Boolean = False) As List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)
        Dim mdx = String.Format("select {{{0}}} on axis(0) from [{1}]", qp.MdxParameterCurrentValue, qp.Parent.Cube.Name)
        Dim retVal As List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement) = qp.Parent.Cube.GetMembers(mdx, 0)

        Dim rv As List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)
        ' With children set, the result is replaced by the concatenated children of each returned
        ' element, and each element is treated as a Member; the top-level members themselves are
        ' dropped.
        If children Then
            rv = New List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)
            For Each m As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member In retVal
                rv.AddRange(m.AdomdChildren)
            Next
        Else
            rv = retVal
        End If

        Return rv
    End Function

    ''' <summary>
    ''' Entry point for the element finder. It chooses starting points from the parameter and
    ''' concatenates the results for each start into a new list, which is empty rather than Nothing
    ''' when nothing resolves.
    ''' </summary>
    Private Function FindMembers(qp As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter, _
        func As GarroTix.WinForms.ElementFinderFunction, maxItems As Integer, _
        criteria As String) As List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)

        Dim includeMemberProperties As Boolean = False
        Dim lookingForLevels As Boolean = True
        Dim retVal As List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement) = Nothing


        ' Only OlapSingleMemberFromHierarchyCurrentMember searches below the members of the
        ' current value, and only it includes member properties; every other item type searches
        ' within levels without them.
        If qp.MdxParameterItemType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.OlapSingleMemberFromHierarchyCurrentMember Then
            includeMemberProperties = True
            lookingForLevels = False
        End If
        retVal = New List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)

        If lookingForLevels Then
            Dim initialLevels As List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement) = Nothing
            ' And evaluates both operands. When extended level members are allowed, the level last
            ' selected in the dialog replaces the parameter's own level as the start; if it does
            ' not resolve, the parameter's level is used.
            If qp.MdxParameterAllowExtendedLevelMember And lastSelectedLevel <> String.Empty Then
                Dim extendedLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = qp.Parent.Cube.GetLevelFromString(lastSelectedLevel)
                If Not extendedLevel Is Nothing Then
                    initialLevels = New List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)
                    initialLevels.Add(extendedLevel)
                End If
            End If
            If initialLevels Is Nothing Then
                ' This path also records the level and hierarchy on qp.
                initialLevels = Me.GetLevelsFromParameter(qp)
            End If
            If Not initialLevels Is Nothing Then
                For Each l As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level In initialLevels
                    ' In hierarchical view the levels themselves are returned for the tree;
                    ' otherwise each level is searched flat with the criteria.
                    If elementFinder.View = GarroTix.WinForms.ElementFinderView.Hierarchical Then
                        retVal.Add(l)
                    Else
                        retVal.AddRange(Me.FindMembers(l, func, maxItems, criteria, includeMemberProperties:=False))
                    End If
                Next
            End If
        Else
            Dim initialMembers = Me.GetMembersFromParameter(qp, False)
            For Each m As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member In initialMembers
                ' Each starting member contributes its filtered children, so the current members
                ' do not appear in the result themselves.
                retVal.AddRange(Me.FindMembers(m, func, maxItems, criteria, includeMemberProperties:=includeMemberProperties))
            Next
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Returns all members of the level for AllMembers; otherwise it runs a single-condition filter
    ''' on the level.
    ''' </summary>
    Private Function FindMembers(initialLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level, _
        func As GarroTix.WinForms.ElementFinderFunction, maxItems As Integer, _
        criteria As String, includeMemberProperties As Boolean) As Global.System.Collections.Generic.IList(Of Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)

        Dim retVal As Global.System.Collections.Generic.IList(Of Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement) = Nothing

        If (func = GarroTix.WinForms.ElementFinderFunction.AllMembers) Then
            retVal = initialLevel.AdomdMembers
        Else
            ' ElementFinderFunction values sit one above the matching SearchConditionTypeEnum
            ' values, so subtracting one converts them, e.g. finder value 3 becomes search type 2.
            ' The two enums must keep this alignment.
            Dim searchType As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.SearchConditionTypeEnum = CType(func - 1, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.SearchConditionTypeEnum)
            Dim conditions As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelSearchConditions
            ' One condition, combined with And, capped at maxItems results.
            Dim c As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelSearchCondition(initialLevel, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.SearchOperatorTypeEnum.[And], searchType, criteria)
            c.MaxCount = maxItems
            conditions.Add(c)
            Dim search As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelSearch
            ' An exact-name search with an empty value and a cap above 2147000000 or above the
            ' level's member count is answered with the level's full member list instead of
            ' running the filter.
            If Not conditions Is Nothing _
                AndAlso Not conditions(0) Is Nothing _
                AndAlso conditions(0).ConditionType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.SearchConditionTypeEnum.ExactMatchingByMemberName _
                AndAlso String.IsNullOrEmpty(conditions(0).SearchValue) _
                AndAlso (conditions(0).MaxCount > 2147000000 Or conditions(0).MaxCount > initialLevel.MemberCount) Then
                retVal = initialLevel.AdomdMembers
            Else
                retVal = initialLevel.GetMembersByFilter(conditions, includeMemberProperties, False, False)
            End If
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Filters the member's children with one And condition built the same way as in the level
    ''' overload, including the minus-one enum conversion and the maxItems cap. Unlike that
    ''' overload, it has no AllMembers shortcut.
    ''' </summary>
    Private Function FindMembers(initialMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member, _
        func As GarroTix.WinForms.ElementFinderFunction, maxItems As Integer, _
        criteria As String, includeMemberProperties As Boolean) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members

        Dim retVal As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members = Nothing

        Dim searchType As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.SearchConditionTypeEnum = CType(func - 1, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.SearchConditionTypeEnum)
        Dim conditions As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberSearchConditions
        Dim c As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberSearchCondition(initialMember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.SearchOperatorTypeEnum.[And], searchType, criteria)
        c.MaxCount = maxItems
        conditions.Add(c)
        Dim search As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberSearch

        retVal = initialMember.GetChildrenByFilter(conditions, includeMemberProperties, False)

        Return retVal
    End Function


End Class
