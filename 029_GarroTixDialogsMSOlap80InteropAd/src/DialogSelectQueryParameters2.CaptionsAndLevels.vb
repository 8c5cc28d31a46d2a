' Builds display captions for a dialog's query parameters by running small MDX queries against the
' parameter's cube, and resolves a parameter's MDX value to a cube Level. GetCaptions branches on
' the parameter item type. It returns a level property's caption, a dimension, hierarchy or level
' object, or a newline-joined list of member names fetched one by one through
' GetCaptionStringByCellSet. It then fills qp.CurrentCaption only when that is still empty.
' ExtractLevel first matches the value against the cube's " || "-separated name lists, then finds
' the matching Dimension, Heirarchy and Level objects, and falls back to the cube's string
' lookups. At each failing step it shows ErrorMessage and returns Nothing. GetAvailableMemberNames
' chains ExtractLevel with GetLevelMdxCommand.
Imports GarroTix.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server


Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.BotAdomdInterop
Imports GarroTix.Forms.FormBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Partial Public Class DialogSelectQueryParameters2
    Inherits DialogPopupBaseNoTab
    Implements Constants.ILocalization

    Public Function GetCaptions(ByVal qp As QueryParameter) As Object

        Dim c As Cube = Nothing
        ' Reading the cube inside Try means a parameter without a usable parent is logged rather
        ' than thrown, leaving c as Nothing so the method returns Nothing; that is the only path
        ' that returns Nothing.
        Try
            c = qp.Parent.Cube
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
        Dim parameterCurrentValue As String = qp.MdxParameterCurrentValue
        Dim result As Object = parameterCurrentValue
        If c Is Nothing Then
            Return Nothing
        Else
            ' Member parameters search the level named by MdxParameterMemberPropertyLevelName for
            ' a property whose UniqueName equals the parameter's default value, not its current
            ' value. With no match the raw current value string is returned and CurrentCaption is
            ' left untouched.
            If qp.MdxParameterItemType = QueryParameterItemTypeEnumeration.ItemType_Member Then
                Dim lvl As Level = c.GetLevelFromString(qp.MdxParameterMemberPropertyLevelName)
                Dim lp As LevelProperty = Nothing

                If Not lvl Is Nothing Then
                    For Each n As LevelProperty In lvl.LevelProperties
                        If n.UniqueName = qp.MdxParameterDefaultValue Then
                            lp = n
                            Exit For
                        End If
                    Next
                End If
                If lp Is Nothing Then Return result

                ' An already set caption is kept; the property caption is still returned either
                ' way.
                If String.IsNullOrEmpty(qp.CurrentCaption) Then qp.CurrentCaption = lp.Caption.ToString
                Return lp.Caption
            End If

            ' Member name, dimension and hierarchy types skip every query and lookup, so result
            ' stays the raw current value string and becomes the caption if none is set.
            If qp.MdxParameterItemType = QueryParameterItemTypeEnumeration.ItemType_Member_Name Then
                GoTo LBL_Skip_member
            End If
            If qp.MdxParameterItemType = QueryParameterItemTypeEnumeration.ItemType_Dimension Then
                GoTo LBL_Skip_member
            End If
            If qp.MdxParameterItemType = QueryParameterItemTypeEnumeration.ItemType_Hierarchy Then
                GoTo LBL_Skip_member
            End If
            Dim query As String = ""
            Dim cs As Microsoft.AnalysisServices.AdomdClient.CellSet = Nothing
            ' Doubled braces in the format string become literal braces. With value
            ' "[Date].[Year].Members" and cube "Sales", the calculated measure evaluates head( {
            ' [Date].[Year].Members }, 1).Item(0).UniqueName, the unique name of the first element
            ' of the set.
            query = String.Format("with member [Measures].[ElementX] as 'head( {{ {0} }}, 1).Item(0).UniqueName' select {{ [Measures].[ElementX] }} on axis(0) from [{1}]", _
                parameterCurrentValue, c.Name)

            Try
                cs = c.ExecuteCellSet(query, Nothing)
                If Not cs Is Nothing Then
                    If Not cs.Axes Is Nothing Then
                        If cs.Axes.Count >= 0 Then
                            If Not cs.Axes(0).Positions Is Nothing Then
                                If Not cs.Axes(0).Positions(0).Members(0) Is Nothing Then
                                    Try
                                        ' On success parameterCurrentValue becomes that single
                                        ' unique name, so the dimension and hierarchy lookups
                                        ' below work on one member instead of a set expression.
                                        If (Not cs.Cells(0).Value Is Nothing) Then
                                            parameterCurrentValue = cs.Cells(0).Value.ToString
                                        Else

                                        End If
                                    Catch ex As Microsoft.AnalysisServices.AdomdClient.AdomdErrorResponseException
                                        ' An error response with this specific code returns the
                                        ' current value at once, bypassing the caption assignment;
                                        ' any other code is logged and processing continues.
                                        If ex.ErrorCode = &HC10A0006 Then
                                            Return parameterCurrentValue
                                        Else
                                            GarroTix.Utility.Ostalo.E(ex)
                                        End If
                                    End Try
                                    cs = Nothing
                                End If
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any other failure leaves parameterCurrentValue as the original expression, which
                ' is then used for the lookups below.
                GarroTix.Utility.Ostalo.E(ex)
            End Try
            ' Later matches overwrite earlier ones: a dimension is replaced by a hierarchy.
            ' Without a hierarchy, a non-Nothing GetLevelsFromParameter result replaces it, and
            ' for sets, tuples and string parameters the caption text replaces everything.
            Dim dim_object = c.GetDimensionFromString(parameterCurrentValue)
            If Not dim_object Is Nothing Then result = dim_object
            Dim hierarchy_object As IBaseOlapElement = Nothing
            Dim heirarchyResult = c.HeirarchyFromUniqueName(parameterCurrentValue)
            If Not heirarchyResult Is Nothing Then
                hierarchy_object = heirarchyResult
                Dim hName = hierarchy_object.UniqueName
            End If

            If Not heirarchyResult Is Nothing Then
                result = heirarchyResult
            Else
                Dim level_object = GetLevelsFromParameter(qp)
                If Not level_object Is Nothing Then
                    result = level_object
                End If
                Dim nTag = parameterCurrentValue
                ' The original expression is restored because the count and the per-element
                ' captions must cover the whole set, not the first member found above.
                parameterCurrentValue = qp.MdxParameterCurrentValue
                If qp.MdxParameterItemType = QueryParameterItemTypeEnumeration.ItemType_Set Or qp.MdxParameterItemType = QueryParameterItemTypeEnumeration.ItemType_Tuple Or qp.MdxParameterItemType = QueryParameterItemTypeEnumeration.ItemType_String_Parameter Then
                    Dim countString As String = String.Format("with  member [Measures].[ElementCount] as 'count( {{ {0} }} )' select {{ [Measures].[ElementCount] }} on axis(0) from [{1}]", _
                parameterCurrentValue, c.Name)
                    Try
                        Dim cs_count As Microsoft.AnalysisServices.AdomdClient.CellSet = c.ExecuteCellSet(countString, Nothing)
                        If Not cs_count Is Nothing Then
                            If Not cs_count.Axes Is Nothing Then
                                If cs_count.Axes.Count >= 0 Then
                                    If Not cs_count.Axes(0).Positions Is Nothing Then
                                        If Not cs_count.Axes(0).Positions(0).Members(0) Is Nothing Then
                                            Dim cellValue As Object = cs_count.Cells(0).Value
                                            ' Convert.ToInt32 turns a Nothing cell into 0. The
                                            ' loop below then runs no iterations, leaves an empty
                                            ' string, and result falls back to the raw expression.
                                            Dim m As Integer = Convert.ToInt32(cellValue)
                                            Dim captionString As String = ""
                                            ' Within the limit, one query per element is joined
                                            ' with newlines and no trailing newline. Three
                                            ' elements named A, B and C give "A", newline, "B",
                                            ' newline, "C".
                                            If m <= MaxCaptions Then
                                                Dim sc As String
                                                Dim i As Integer = 0
                                                sc = ""
                                                For i = 0 To m - 1
                                                    captionString = GetCaptionStringByCellSet(qp, i + 1)
                                                    sc = sc + captionString
                                                    If i < m - 1 Then sc = sc + vbNewLine
                                                Next
                                                result = sc
                                                If result.ToString = String.Empty Then result = parameterCurrentValue
                                            Else
                                                Dim rest As Integer
                                                Dim sc As String
                                                Dim i As Integer = 0
                                                sc = ""
                                                ' Over the limit, exactly the first twenty names are
                                                ' fetched. Then a line follows with "... ", the
                                                ' count m - MaxCaptions and the localized text. For
                                                ' m = 25 and MaxCaptions = 20 the last line reads
                                                ' "... 5" followed by that text.
                                                For i = 0 To 19
                                                    captionString = GetCaptionStringByCellSet(qp, i + 1)
                                                    sc = sc + captionString
                                                    If i < 19 Then sc = sc + vbNewLine
                                                Next
                                                rest = m - MaxCaptions
                                                sc = sc + vbNewLine + "... " + rest.ToString + " " + My.Resources.CubePlayerLocalization.Z00049_MORE_ELEMENTS
                                                result = sc
                                            End If
                                            cs_count = Nothing
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        GarroTix.Utility.Ostalo.E(ex)
                    End Try
                End If
            End If

LBL_Skip_member:

            ' Every path that reaches the label forces a full collection and waits for finalizers,
            ' which adds a blocking pause to each caption request.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            ' Only an empty caption is filled. A list of one item gives that item, and more than
            ' four give the first item plus " and N more elements", e.g. six items give "A and 5
            ' more elements". Two to four, or zero, items are newline-joined. Anything else uses
            ' ToString.
            If String.IsNullOrEmpty(qp.CurrentCaption) Then
                If TypeOf result Is IList Then
                    Dim l As IList = result
                    If l.Count = 1 Then
                        qp.CurrentCaption = l(0).ToString
                    Else
                        If l.Count > 4 Then
                            qp.CurrentCaption = l(0).ToString + " and " + (l.Count - 1).ToString + " more elements"
                        Else
                            Dim k As Integer = 0
                            qp.CurrentCaption = ""
                            For Each o As Object In l
                                qp.CurrentCaption = qp.CurrentCaption + o.ToString
                                If k < l.Count - 1 Then qp.CurrentCaption = qp.CurrentCaption + vbNewLine
                                k = k + 1
                            Next
                        End If
                    End If
                Else
                    qp.CurrentCaption = result.ToString
                End If
            End If
            Return result
        End If
    End Function

    Private Function GetFirstMemberByCellset() As String
        Return ""
    End Function

    ''' <summary>
    ''' Fetches the Name property of the element at 1-based position index of the parameter's set.
    ''' head(set, index).Item(index - 1) is the last of the first index elements, e.g. index 3 gives
    ''' head({...}, 3).Item(2). Each call is a separate server query, so GetCaptions issues one per
    ''' listed element.
    ''' </summary>
    Private Function GetCaptionStringByCellSet(ByVal qp As QueryParameter, Optional ByVal index As Integer = 1) As String
        Dim query As String = ""
        Dim cs As Microsoft.AnalysisServices.AdomdClient.CellSet
        Dim result As String = ""

        query = String.Format("with member [Measures].[ElementCaption] as 'head( {{ {0} }}, {2}).Item({3}).properties(""Name"")' select {{ [Measures].[ElementCaption] }} on axis(0) from [{1}]", _
            qp.MdxParameterCurrentValue, qp.Parent.Cube.Name, index, index - 1)
        result = ""
        Try
            cs = qp.Parent.Cube.ExecuteCellSet(query, Nothing)
            If Not cs Is Nothing Then
                If Not cs.Axes Is Nothing Then
                    If cs.Axes.Count >= 0 Then
                        If Not cs.Axes(0).Positions Is Nothing Then
                            Try
                                ' Or evaluates both operands, so a Nothing Cells(0) throws on the
                                ' Value access, and the inner Catch turns that into an empty
                                ' string just like a Nothing value.
                                If cs.Cells(0) Is Nothing Or cs.Cells(0).Value Is Nothing Then
                                    result = ""
                                Else
                                    result = cs.Cells(0).Value.ToString
                                End If
                            Catch ex As Exception
                                result = ""
                            End Try
                        End If
                    End If
                End If
                cs = Nothing
                GC.Collect()
            End If
        Catch ex As Exception
            ' Errors from the query or from a missing parent or cube are logged, and the empty
            ' result is returned.
            GarroTix.Utility.Ostalo.E(ex)

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Appends to the caller's text the localized parameter name heading, the name indented fifteen
    ''' spaces, the default value heading and value, and a blank line. CanContinue adds the
    ''' localized continue text with an Information icon; otherwise the box shows an Error icon. The
    ''' box is modal and owned by the dialog.
    ''' </summary>
    Public Sub ErrorMessage(ByVal ErrorString As String, Optional ByVal ParameterName As String = "", Optional ByVal ParameterDefaultValue As String = "", Optional ByVal MySender As String = "", Optional ByVal CanContinue As Boolean = True)
        ErrorString = ErrorString + My.Resources.CubePlayerLocalization.Z00048_PARAMETER_NAME
        ErrorString = ErrorString + vbNewLine
        ErrorString = ErrorString + "               " + ParameterName + vbNewLine
        ErrorString = ErrorString + My.Resources.CubePlayerLocalization.Z00048_PARAMETER_DEFAULT_VALUE
        ErrorString = ErrorString + vbNewLine
        ErrorString = ErrorString + "               " + ParameterDefaultValue
        ErrorString = ErrorString + vbNewLine
        ErrorString = ErrorString + vbNewLine
        If CanContinue Then
            ErrorString = ErrorString + My.Resources.CubePlayerLocalization.Z00048_YOU_MAY_CONTINUE
            MessageBox.Show(Me, ErrorString, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show(Me, ErrorString, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Works in two phases: first find dimension, hierarchy and level names as strings, then find
    ''' the matching objects in the cube's collections. Each phase falls back to the cube's string
    ''' lookups on the raw value. Any unresolved step shows ErrorMessage and returns Nothing.
    ''' </summary>
    Private Function ExtractLevel(ByRef MyQueryParameter As QueryParameter) As Level
        If MyQueryParameter Is Nothing Then Return Nothing
        If MyQueryParameter.Parent Is Nothing Then Return Nothing
        If MyQueryParameter.Parent.Cube Is Nothing Then Return Nothing

        Dim DimensionName As String = ""
        Dim HeirarchyName As String = ""
        Dim LevelName As String = ""
        Dim s_Level As String = ""
        Dim s As String = ""
        Dim ErrorString As String = ""
        Dim Ok As Boolean = False
        Dim MyDimension As Dimension = Nothing
        Dim MyHeirarchy As Heirarchy = Nothing
        Dim MyLevel As Level = Nothing


        s_Level = MyQueryParameter.MdxParameterCurrentValue
        ' Right compares case-sensitively, so only an uppercase ".MEMBERS" suffix is stripped
        ' here. "[Date].[Year].Members" goes to the other branch, which finds the suffix by
        ' uppercasing and keeps the text before it.
        If Microsoft.VisualBasic.Right(s_Level, Len(".MEMBERS")) = UCase(".MEMBERS") Then
            'extract [a].[b].[c] from '[a].[b].[c].MEMBERS'
            s = Microsoft.VisualBasic.Left(s_Level, Len(s_Level) - Len(".MEMBERS"))
        Else
            s = s_Level.Trim
            Dim ind As Integer = s.ToUpper.IndexOf(".MEMBERS")
            ' Text after ".MEMBERS", such as a trailing function call, or more than one
            ' occurrence, leaves the whole untrimmed value in s. A value starting with ".MEMBERS"
            ' (index 0) is also left as trimmed.
            If ind > 0 Then
                Dim aux() As String = Split(s_Level.ToUpper, ".MEMBERS")
                If aux.Length = 2 Then
                    Dim str2 As String = aux(1)
                    If String.IsNullOrEmpty(str2) Then
                        s = Microsoft.VisualBasic.Strings.Left(s_Level, ind)
                    Else
                        s = s_Level
                    End If
                Else
                    If aux.Length = 0 Then
                        s = s_Level
                    Else
                        If aux.Length = 1 Then
                            s = s_Level
                        Else
                            If aux.Length > 2 Then
                                s = s_Level
                            End If
                        End If
                    End If

                End If
            End If
        End If

        ' The first listed dimension name that is a case-insensitive prefix of s wins, so list
        ' order decides when one name is a prefix of another.
        Dim aDimensions() As String = Split(MyQueryParameter.Parent.Cube.CubeAllDimensions, " || ", -1, CompareMethod.Binary)

        For Each dn As String In aDimensions
            If s.ToUpper.StartsWith(dn.ToUpper) = True Then
                DimensionName = dn
                Exit For
            End If
        Next

        If DimensionName = "" Then DimensionName = ParameterCommonRoutines.GetMemberDimensionName(MyQueryParameter.Parent.Cube, s, 0)
        ' Only the leading "[Dim]" part is kept. For "[Date].[Calendar]", InStr finds "].[" at
        ' position 6 and Left keeps "[Date]" including its closing bracket.
        Dim i As Integer = InStr(1, DimensionName, "].[", CompareMethod.Binary)
        If i > 0 Then DimensionName = Microsoft.VisualBasic.Left(DimensionName, i)
        '.. check for dimension simple name
        If DimensionName = "" Then DimensionName = MyQueryParameter.Parent.Cube.GetDimensionUniqueNameFromString(s_Level)
        If DimensionName = "" Then
            ErrorString = My.Resources.CubePlayerLocalization.Z00049_COULD_NOT_FIND_DIMENSION + vbNewLine
            ErrorMessage(ErrorString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue)
            Return Nothing
        End If

        '.. at this point we have the dimension and now try extracting the heirarchy
        Dim aHeriarchies() As String = Split(MyQueryParameter.Parent.Cube.CubeAllHierarchies, " || ", -1, CompareMethod.Binary)

        ' Hierarchy names use the same first-prefix match, with no truncation, then the two
        ' fallbacks.
        For Each hn As String In aHeriarchies
            If s.ToUpper.StartsWith(hn.ToUpper) = True Then
                HeirarchyName = hn
                Exit For
            End If
        Next
        If HeirarchyName = "" Then HeirarchyName = ParameterCommonRoutines.GetMemberHierarchyName(MyQueryParameter.Parent.Cube, s, 0)
        If HeirarchyName = "" Then HeirarchyName = MyQueryParameter.Parent.Cube.GetHeirarchyUniqueNameFromString(s_Level)
        If HeirarchyName = "" Then
            ErrorString = My.Resources.CubePlayerLocalization.Z00049_COULD_NOT_FIND_HIERARCHY + vbNewLine
            ErrorMessage(ErrorString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue)
            Return Nothing
        End If

        ' Only multidimensional servers try the cube's level name list first; other server types
        ' go straight to GetMemberLevelName.
        If MyQueryParameter.Parent.Cube.ServerType = OlapServerType.MultidimensionalServer Then
            Dim aLevelNames() As String = Split(MyQueryParameter.Parent.Cube.CubeAllLevels, " || ", -1, CompareMethod.Binary)

            For Each ln As String In aLevelNames
                If s.ToUpper.StartsWith(ln.ToUpper) = True Then
                    LevelName = ln
                    Exit For
                End If
            Next
            If LevelName = "" Then LevelName = ParameterCommonRoutines.GetMemberLevelName(MyQueryParameter.Parent.Cube, s, 0)
        Else
            LevelName = ParameterCommonRoutines.GetMemberLevelName(MyQueryParameter.Parent.Cube, s, 0)
        End If
        If LevelName = "" Then LevelName = MyQueryParameter.Parent.Cube.GetLevelUniqueNameFromString(s_Level)
        If LevelName = "" Then
            ErrorString = My.Resources.CubePlayerLocalization.Z00049_COULD_NOT_FIND_LEVEL + vbNewLine
            ErrorMessage(ErrorString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue)
            Return Nothing
        End If


        ' Object matching uses exact, case-sensitive Equals on the names found above, unlike the
        ' case-insensitive prefix matching.
        If Not MyQueryParameter.Parent.Cube Is Nothing Then
            Dim MyDimensions As Dimensions = MyQueryParameter.Parent.Cube.Dimensions

            If MyDimensions Is Nothing Then
                ErrorString = My.Resources.CubePlayerLocalization.Z00049_COULD_NOT_FIND_DIMENSION + vbNewLine
                ErrorMessage(ErrorString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue)
                Return Nothing
            End If

            If MyDimensions.Count <= 0 Then
                ErrorString = My.Resources.CubePlayerLocalization.Z00049_COULD_NOT_FIND_DIMENSION + vbNewLine
                ErrorMessage(ErrorString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue)
                Return Nothing
            End If
            ' MyDimension is the loop variable declared outside the loop, so it still holds the
            ' last dimension after an unmatched loop. The Ok flag records the match, and the
            ' variable is cleared before the string fallback.
            For Each MyDimension In MyDimensions
                If MyDimension.UniqueName.Equals(DimensionName) = True Then
                    Ok = True
                    Exit For
                End If
            Next
        End If
        If Ok = False Then
            MyDimension = Nothing
            MyDimension = MyQueryParameter.Parent.Cube.GetDimensionFromString(s_Level)
            If Not MyDimension Is Nothing Then Ok = True
        End If

        If Ok = False Then
            ErrorString = My.Resources.CubePlayerLocalization.Z00049_COULD_NOT_FIND_DIMENSION + vbNewLine
            ErrorMessage(ErrorString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue)
            Return Nothing
        End If

        If MyDimension Is Nothing Then
            ErrorString = My.Resources.CubePlayerLocalization.Z00049_COULD_NOT_FIND_DIMENSION + vbNewLine
            ErrorMessage(ErrorString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue)
            Return Nothing
        End If

        Ok = False
        ' Dimensions with true hierarchies search all of them. Otherwise only Heirarchies(0) is
        ' compared, and a non-match falls back to GetHeirarchyFromString on the raw value.
        If MyDimension.HasTrueHierarchies Then
            For Each MyHeirarchy In MyDimension.Heirarchies
                If MyHeirarchy.UniqueName.Equals(HeirarchyName) = True Then
                    Ok = True
                    Exit For
                End If
            Next
        Else
            If Not MyDimension.Heirarchies(0) Is Nothing Then
                MyHeirarchy = MyDimension.Heirarchies(0)
                If MyHeirarchy.UniqueName.Equals(HeirarchyName) = True Then Ok = True
            End If

        End If

        If Ok = False Then
            MyHeirarchy = Nothing
            MyHeirarchy = MyQueryParameter.Parent.Cube.GetHeirarchyFromString(s_Level)
            If Not MyHeirarchy Is Nothing Then Ok = True
        End If

        If Ok = False Then
            ErrorString = My.Resources.CubePlayerLocalization.Z00049_COULD_NOT_FIND_HIERARCHY_FOR_DIMENSION + vbNewLine
            ErrorMessage(ErrorString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue)
            Return Nothing
        End If

        If MyHeirarchy.Levels Is Nothing Then
            ErrorString = My.Resources.CubePlayerLocalization.Z00049_COULD_NOT_FIND_LEVEL + vbNewLine
            ErrorMessage(ErrorString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue)
            Return Nothing
        End If

        If MyHeirarchy.Levels.Count <= 0 Then
            ErrorString = My.Resources.CubePlayerLocalization.Z00049_COULD_NOT_FIND_LEVEL + vbNewLine
            ErrorMessage(ErrorString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue)
            Return Nothing
        End If

        Ok = False

        ' The same exact-name search then fallback applies to levels. As above, MyLevel keeps the
        ' last level after an unmatched loop until it is cleared.
        For Each MyLevel In MyHeirarchy.Levels
            If MyLevel.UniqueName.Equals(LevelName) = True Then
                Ok = True
                Exit For
            End If
        Next

        If Ok = False Then
            MyLevel = Nothing
            MyLevel = MyQueryParameter.Parent.Cube.GetLevelFromString(s_Level)
            If Not MyLevel Is Nothing Then Ok = True
        End If

        If Ok = False Then
            ErrorString = My.Resources.CubePlayerLocalization.Z00048_COULD_NOT_FIND_LEVEL + vbNewLine
            ErrorMessage(ErrorString, MyQueryParameter.MdxParameterName, MyQueryParameter.MdxParameterDefaultValue)
            Return Nothing
        Else
            Return MyLevel

        End If
    End Function

    ''' <summary>
    ''' ExtractLevel shows its own messages on failure. When it returns Nothing the result is empty,
    ''' which callers treat as no selection.
    ''' </summary>
    Private Function GetAvailableMemberNames(ByRef qp As QueryParameter) As String
        Dim MyLevel As Level = ExtractLevel(qp)
        If MyLevel Is Nothing Then Return ""
        ' Only ExtractLevel's failure is turned into an empty string here; the returned MDX text
        ' comes directly from GetLevelMdxCommand for the resolved level.
        Dim mdxCommand As String = GetLevelMdxCommand(MyLevel, True)
        Return mdxCommand
    End Function

End Class
