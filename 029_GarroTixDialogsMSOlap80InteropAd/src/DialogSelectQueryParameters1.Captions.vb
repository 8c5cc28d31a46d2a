' Computes a display value and a caption for a query parameter by resolving its current MDX value
' against the parameter's cube. GetCaptions picks a path from the parameter's item type. Member
' properties are looked up on a named level. The final fallback branch runs small MDX queries
' through the cube and uses GetCaptionStringByCellSet to fetch one member name per query. The
' result is returned, and when the parameter has no caption yet, one is derived from that result
' and stored back on the parameter. ErrorMessage shows a localized message box describing a
' parameter and its default value.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Forms.FormBase
Imports GarroTix.Utility.Ostalo

Imports CP = GarroTix.Dialogs.MSOlap80.InteropAdomd.My.Resources.CubePlayerLocalization

Partial Public Class DialogSelectQueryParameters1
    Inherits DialogPopupBaseNoTab
    Implements ILocalization

#Region "Consts"

#End Region 'Consts

#Region "Methods"

    ''' <summary>
    ''' Returns Nothing when the cube cannot be reached. Otherwise it returns the best object found:
    ''' a level property caption, a dimension, a hierarchy, the result of GetLevelsFromParameter, or
    ''' a newline-joined caption string. It falls back to the raw current value string and fills
    ''' qp.CurrentCaption when that is empty.
    ''' </summary>
    Public Function GetCaptions(ByVal qp As Solutions.QueryParameter) As Object
        Dim cube As Server.Cube = Nothing
        ' Reading the cube through Parent may throw; the exception is handed to E and cube stays
        ' Nothing, which makes the method return Nothing below.
        Try
            cube = qp.Parent.Cube
        Catch ex As Exception
            E(ex)
        End Try
        Dim MdxParameterCurrentValue As String = qp.MdxParameterCurrentValue
        ' newValue starts as the raw MDX text, so any path that finds nothing better still returns
        ' the parameter's own value.
        Dim newValue As Object = MdxParameterCurrentValue

        If cube Is Nothing Then Return Nothing
        If qp.MdxParameterItemType = Solutions.QueryParameterItemTypeEnumeration.MemberProperty Then
            ' The level comes from the stored level name, and the property is matched by comparing
            ' each property's UniqueName with the parameter's default value, not its current
            ' value.
            Dim qpLevel As Server.Level = cube.GetLevelFromString(qp.MdxParameterMemberPropertyLevelName)
            Dim qpMemberProperty As Server.LevelProperty = Nothing
            If qpLevel Is Nothing Then Return newValue
            For Each mp As Server.LevelProperty In qpLevel.LevelProperties
                If mp.UniqueName = qp.MdxParameterDefaultValue Then
                    qpMemberProperty = mp
                    Exit For
                End If
            Next

            If qpMemberProperty Is Nothing Then Return newValue

            ' Only an empty caption is overwritten, so a caption that is already set survives.
            If String.IsNullOrEmpty(qp.CurrentCaption) Then qp.CurrentCaption = qpMemberProperty.Caption.ToString

            Return qpMemberProperty.Caption
        ElseIf qp.MdxParameterItemType = Solutions.QueryParameterItemTypeEnumeration.Measure Then


        ElseIf (qp.MdxParameterItemType = Solutions.QueryParameterItemTypeEnumeration.Member) _
            OrElse (qp.MdxParameterItemType = Solutions.QueryParameterItemTypeEnumeration.SetOfMembers) Then

        Else

            Dim myHierarchyMdx As String = ""

            ' The query takes the first element of the current value set and puts its UniqueName
            ' in a single cell. That unique name then replaces MdxParameterCurrentValue for the
            ' dimension and hierarchy lookups below.
            myHierarchyMdx = String.Format("" + _
                                  "with member [Measures].[ElementX] as 'head( {{ {0} }}, 1).Item(0).UniqueName' " + _
                                  "select {{ [Measures].[ElementX] }} on axis(0) from [{1}]", _
                                  MdxParameterCurrentValue, cube.Name)

            Try
                Dim myCellset As Microsoft.AnalysisServices.AdomdClient.CellSet = cube.ExecuteCellSet(myHierarchyMdx, Nothing)

                If myCellset IsNot Nothing _
                AndAlso myCellset.Axes IsNot Nothing _
                AndAlso myCellset.Axes.Count >= 0 _
                AndAlso myCellset.Axes(0).Positions IsNot Nothing _
                AndAlso myCellset.Axes(0).Positions(0).Members(0) IsNot Nothing Then

                    Try
                        If myCellset.Cells(0).Value IsNot Nothing Then
                            MdxParameterCurrentValue = myCellset.Cells(0).Value.ToString
                        Else
                        End If

                    Catch ame As Microsoft.AnalysisServices.AdomdClient.AdomdErrorResponseException

                        ' Only this one error code makes the method return at once, which skips
                        ' the caption fill and the collection at the end. Any other ADOMD error
                        ' goes to E, and processing continues with the unchanged value.
                        If ame.ErrorCode = &HC10A0006 Then
                            Return MdxParameterCurrentValue
                        Else
                            E(ame)
                        End If

                    End Try

                    myCellset = Nothing

                End If

            Catch ex As Exception
                E(ex)

            End Try

            Dim oLvl2 As Object
            ' The resolved name is tried first as a dimension and then as a hierarchy; a hierarchy
            ' match replaces a dimension match because it is assigned later.
            oLvl2 = cube.GetDimensionFromString(MdxParameterCurrentValue)

            If oLvl2 IsNot Nothing Then newValue = oLvl2

            Dim x As Server.IBaseOlapElement = Nothing
            Dim hie As String

            oLvl2 = cube.HeirarchyFromUniqueName(MdxParameterCurrentValue)
            If oLvl2 IsNot Nothing Then
                x = CType(oLvl2, Server.IBaseOlapElement)
                hie = x.UniqueName
            End If

            If oLvl2 IsNot Nothing Then
                newValue = oLvl2
            Else
                ' With no hierarchy match, a non-null result from GetLevelsFromParameter becomes
                ' the return value, though the count branch below can still replace it with a
                ' string.
                oLvl2 = GetLevelsFromParameter(qp)

                If oLvl2 IsNot Nothing Then newValue = oLvl2

                Dim myCountMdx As String
                Dim XXX As String = MdxParameterCurrentValue
                ' The resolved unique name is parked in XXX and the original expression is
                ' restored, so the count and caption queries run over the whole set rather than
                ' its first element.
                MdxParameterCurrentValue = qp.MdxParameterCurrentValue

                If (qp.MdxParameterItemType = Solutions.QueryParameterItemTypeEnumeration.MemberValues) _
                    Or (qp.MdxParameterItemType = Solutions.QueryParameterItemTypeEnumeration.MemberMultiProperty) _
                    Or (qp.MdxParameterItemType = Solutions.QueryParameterItemTypeEnumeration.MemberValuesAndProperty) _
                    Then

                    ' Only the three value and property item types reach this counting query,
                    ' which returns the number of elements in the set as one cell.
                    myCountMdx = String.Format("" + _
                                          "with  " + _
                                          "member [Measures].[ElementCount] as 'count( {{ {0} }} )' " + _
                                          "select {{ [Measures].[ElementCount] }} on axis(0) from [{1}]", _
                                          MdxParameterCurrentValue, cube.Name)

                    Try
                        Dim qr As Microsoft.AnalysisServices.AdomdClient.CellSet = cube.ExecuteCellSet(myCountMdx, Nothing)

                        If qr IsNot Nothing Then
                            If qr.Axes IsNot Nothing Then
                                If qr.Axes.Count >= 0 Then
                                    If qr.Axes(0).Positions IsNot Nothing Then
                                        If qr.Axes(0).Positions(0).Members(0) IsNot Nothing Then
                                            Dim j As Integer = Convert.ToInt32(qr.Cells(0).Value)
                                            Dim caption As String = ""

                                            ' Example: j = 3 within MaxCaptions runs three caption
                                            ' queries for indexes 1 to 3 and joins them as name1,
                                            ' newline, name2, newline, name3. If every caption
                                            ' comes back empty, the original expression is used
                                            ' instead.
                                            If j <= MaxCaptions Then

                                                Dim i As Integer = 0
                                                Dim cap As String = ""
                                                For i = 0 To j - 1

                                                    caption = GetCaptionStringByCellSet(qp, i + 1)
                                                    cap += caption

                                                    If i < j - 1 Then cap += vbNewLine

                                                Next

                                                newValue = cap

                                                If newValue.ToString = String.Empty Then newValue = MdxParameterCurrentValue

                                            Else

                                                Dim i As Integer = 0
                                                Dim cap As String = ""

                                                ' Above the limit, exactly twenty captions are
                                                ' queried, then a final line with j minus
                                                ' MaxCaptions and the localized more-elements text
                                                ' is appended. With MaxCaptions 20 and j = 25, that
                                                ' line reads "... 5" followed by the text.
                                                For i = 0 To 19

                                                    caption = GetCaptionStringByCellSet(qp, i + 1)
                                                    cap += caption
                                                    If i < 19 Then cap += vbNewLine

                                                Next
                                                Dim cnt As Integer = j - MaxCaptions
                                                cap = cap & vbNewLine & "... " & cnt.ToString & " " & _
                                                CP.Z00049_MORE_ELEMENTS
                                                newValue = cap

                                            End If

                                            qr = Nothing

                                        End If

                                    End If

                                End If
                            End If

                        End If

                    Catch ex As Exception
                        E(ex)
                    End Try

                End If

            End If

        End If

        ' Reached on every path except the early returns; it forces a full collection and blocks
        ' until pending finalizers finish.
        GC.Collect()
        GC.WaitForPendingFinalizers()

        If String.IsNullOrEmpty(qp.CurrentCaption) Then
            ' For lists, one item gives its text, and more than four give the first item plus the
            ' count of the rest, so six items give "A and 5 more elements". Two to four items are
            ' joined with CRLF, and an empty list leaves an empty caption.
            If TypeOf newValue Is IList Then
                Dim ll As IList = CType(newValue, IList)
                If ll.Count = 1 Then
                    qp.CurrentCaption = ll(0).ToString

                ElseIf ll.Count > 4 Then
                    qp.CurrentCaption = ll(0).ToString & " and " & (ll.Count - 1).ToString & _
                    " more elements"

                Else
                    Dim ci As Integer = 0
                    qp.CurrentCaption = ""

                    For Each co As Object In ll
                        qp.CurrentCaption &= co.ToString
                        If ci < ll.Count - 1 Then qp.CurrentCaption &= vbCrLf
                        ci += 1
                    Next

                End If
            Else
                ' Non-list results use their own ToString, so a dimension, hierarchy or caption
                ' string supplies the caption text directly.
                qp.CurrentCaption = newValue.ToString
            End If

        End If

        Return newValue

    End Function


    Private Function GetFirstMemberByCellset() As String


        Return ""


    End Function

    ''' <summary>
    ''' The query's member reads the Name property of the element at a 1-based position in the set,
    ''' so index 3 takes head(set, 3) and reads Item(2). It returns an empty string when the cell is
    ''' missing, empty or unreadable, and also when the query fails after the exception goes to E.
    ''' </summary>
    Private Function GetCaptionStringByCellSet(ByVal qp As Solutions.QueryParameter, Optional ByVal index As Integer = 1) As String
        Dim ResultString As String = ""

        ' The set comes from qp.MdxParameterCurrentValue itself, not from the resolved unique name
        ' held by GetCaptions, so positions count over the parameter's full expression.
        ResultString = String.Format("" + _
              "with member [Measures].[ElementCaption] as 'head( {{ {0} }}, {2}).Item({3}).properties(""Name"")' " + _
              "select {{ [Measures].[ElementCaption] }} on axis(0) from [{1}]", _
              qp.MdxParameterCurrentValue, qp.Parent.Cube.Name, index, index - 1)

        Dim Caption As String = ""

        Try
            Dim myCellset As Microsoft.AnalysisServices.AdomdClient.CellSet = qp.Parent.Cube.ExecuteCellSet(ResultString, Nothing)
            If myCellset IsNot Nothing Then
                If myCellset.Axes IsNot Nothing Then
                    If Not myCellset.Axes.Count < 0 Then
                        If myCellset.Axes(0).Positions IsNot Nothing Then
                            ' Any exception while reading the first cell is swallowed here and
                            ' yields an empty caption instead of reaching the outer handler.
                            Try
                                If myCellset.Cells(0) Is Nothing Or myCellset.Cells(0).Value Is Nothing Then
                                    Caption = ""
                                Else
                                    Caption = myCellset.Cells(0).Value.ToString
                                End If

                            Catch ex As Exception
                                Caption = ""

                            End Try
                        End If

                    End If

                End If

                myCellset = Nothing
                ' A collection runs after each successful query, so a listing of twenty names
                ' triggers twenty collections before GetCaptions runs its own.
                GC.Collect()

            End If
        Catch ex As Exception
            E(ex)

        End Try

        Return Caption

    End Function

    ''' <summary>
    ''' Appends the parameter name and default value to the given text, each on its own line
    ''' indented with spaces, followed by two blank lines. CanContinue decides whether the continue
    ''' hint is added and whether the box shows an information or an error icon.
    ''' </summary>
    Public Sub ErrorMessage(ByVal ErrorString As String, Optional ByVal ParameterName As String = "", Optional ByVal ParameterDefaultValue As String = "", Optional ByVal MySender As String = "", Optional ByVal CanContinue As Boolean = True)

        ErrorString += CP.Z00048_PARAMETER_NAME
        ErrorString += vbNewLine

        ErrorString += "               " & ParameterName & vbNewLine
        ErrorString += CP.Z00048_PARAMETER_DEFAULT_VALUE
        ErrorString += vbNewLine
        ErrorString += "               " & ParameterDefaultValue
        ErrorString += vbNewLine
        ErrorString += vbNewLine

        If CanContinue Then
            ErrorString += CP.Z00048_YOU_MAY_CONTINUE

            ' The box is owned by this dialog, so it is shown modally in front of it until OK is
            ' pressed.
            MessageBox.Show(Me, ErrorString, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show(Me, ErrorString, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End If

    End Sub

#End Region 'Methods

End Class
