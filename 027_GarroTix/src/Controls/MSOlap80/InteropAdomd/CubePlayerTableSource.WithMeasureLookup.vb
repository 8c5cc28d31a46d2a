' Turns a measure unique name plus an MDX command into a Measure description, returning either
' that Measure or just its format string, and separately tears down the grid's cached style
' objects. Both measure methods follow the same path: derive a bare caption from the unique name,
' wrap name, caption, MDX, measure level and the current query's WITH members into a
' QueryClipBoardMember, ask ExtractWithExpression for the member's expression, then overlay the
' class fields extracted_WITH_MEMBER_STRING and WITH_RELATED_STRING. They need QueryTableResult
' and mvarCurrentCube to be set already. They read solve order and format string from class-level
' extracted_* fields rather than from local results, so whatever those fields hold when the method
' runs decides the outcome.
Option Strict Off
Option Explicit On 


Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements QueryContext.IQueryGridSyle

#Region " Display Variable "
#Region " Table Selected Area Styles "
#End Region
#Region " Table Summary Area Styles "
#End Region
#End Region
#Region " WITH_MEMBER String Extract "



#End Region
#Region " QueryGrid Designer "

    ''' <summary>
    ''' Returns the format string that the measure named by mName would carry, built by the same
    ''' steps GetWithMeasure uses. The result is an empty string when there is no query result or
    ''' cube, but Nothing when the cube has no measure level, when the member is not on the measure
    ''' hierarchy, or after a reported exception, so callers should test it with
    ''' String.IsNullOrEmpty.
    ''' </summary>
    Public Function GetWithMeasure_FormatString(ByVal mName As String, ByVal newMdx As String) As String

        ' Both guards run before the Try, because everything below dereferences these two objects.
        If Me.QueryTableResult Is Nothing Then Return ""
        If Me.mvarCurrentCube Is Nothing Then Return ""
        Dim cloneCommand As String
        Try
            Dim mCaption As String
            mCaption = mName
            ' The caption is derived by stripping the measure hierarchy prefix and then one pair
            ' of brackets; if measuresHUn held [Measures], the name [Measures].[Sales] becomes
            ' [Sales] and then Sales. Replace removes every occurrence of the prefix followed by a
            ' dot, so a name containing the prefix without a following dot is unchanged here.
            If mCaption.Contains(Me.measuresHUn) Then
                mCaption = mCaption.Replace(Me.measuresHUn & ".", "")
            End If
            ' The closing bracket is removed only when the name also opened with one, so Sales]
            ' keeps its bracket, and a lone [ becomes an empty caption.
            If mCaption.StartsWith("[") = True Then
                mCaption = mCaption.Substring(1, mCaption.Length - 1)
                If mCaption.EndsWith("]") = True Then
                    mCaption = mCaption.Substring(0, mCaption.Length - 1)
                End If
            End If

            Dim cpClipBoardMember As QueryContext.QueryClipBoardMember = Nothing
            Dim dlg As New ListView
            Dim mvarClipBoardItemUniqueName As String = ""
            ' Without a measure level no Member can be built, so the method ends with Nothing
            ' rather than an empty string.
            Dim pLevel As Level = Me.mvarCurrentCube.MeasureLevel
            If pLevel Is Nothing Then
                GetWithMeasure_FormatString = Nothing
                Exit Function
            Else
                cloneCommand = newMdx
                cpClipBoardMember = New QueryContext.QueryClipBoardMember()
                mvarClipBoardItemUniqueName = mName
                ' The clipboard member and the Member below both keep the full unique name as
                ' UniqueName but use the stripped caption as Caption.
                cpClipBoardMember.UniqueName = mName
                cpClipBoardMember.Caption = mCaption
                cpClipBoardMember.MdxCommand = cloneCommand
                cpClipBoardMember.Level = pLevel
                ' WITH members are copied only when the current query has a non-empty WITH clause;
                ' otherwise WithMembers keeps the value a new QueryClipBoardMember starts with.
                If Me.QueryTableResult.WithClause <> "" Then
                    cpClipBoardMember.WithMembers = Me.QueryTableResult.GetQueryWithMembers
                End If
                Dim cpMeasure As New Member(pLevel)
                cpMeasure.Caption = mCaption
                cpMeasure.UniqueName = mName
                cpMeasure.MemberCaption = mCaption

                ' The expression from ExtractWithExpression is only a first value; it is replaced
                ' below whenever extracted_WITH_MEMBER_STRING is non-empty.
                cpMeasure.MemberExpression = Me.ExtractWithExpression(cpClipBoardMember, cpMeasure)
                Dim withMemberString As String
                ' After this call the method reads extracted_WITH_MEMBER_STRING,
                ' extracted_SOLVE_ORDER and extracted_FORMAT_STRING from instance state, not from
                ' withMemberString, so those fields must hold the values meant for this measure by
                ' this point.
                withMemberString = Me.ExtractWithMemberExpression_Expression(cpMeasure.UniqueName)
                If Not String.IsNullOrEmpty(Me.extracted_WITH_MEMBER_STRING) Then
                    cpMeasure.MemberExpression = Me.extracted_WITH_MEMBER_STRING
                End If
                ' Related text is appended after a pipe separator, so expression A with related
                ' string B becomes A|B; an empty expression becomes |B, which still counts as
                ' non-empty in the scope test below.
                If Not String.IsNullOrEmpty(Me.WITH_RELATED_STRING) Then
                    cpMeasure.MemberExpression &= "|" & Me.WITH_RELATED_STRING
                End If
                ' Only members on the measure hierarchy produce a result; for any other hierarchy
                ' both branches are skipped and the function returns its default value, Nothing.
                If cpMeasure.Heirarchy.IsMeasureHierarchy Then
                    If Not String.IsNullOrEmpty(cpMeasure.MemberExpression) Then
                        ' A non-empty expression gives WITH_MEMBER scope, and the Else branch
                        ' builds the same object with BUILT_IN scope. Both branches use the
                        ' caption as Name and take solve order and format string from the
                        ' extracted_* fields.
                        Dim cpMeasureObj As New Measure(Me.mvarCurrentCube.Measures.CPMeasureGroup, MeasureScopeEnum.WITH_MEMBER)
                        cpMeasureObj.Caption = mCaption
                        cpMeasureObj.UniqueName = mName
                        cpMeasureObj.MemberCaption = mCaption
                        cpMeasureObj.Name = mCaption
                        cpMeasureObj.SolveOrder = Me.extracted_SOLVE_ORDER
                        cpMeasureObj.FormatString = Me.extracted_FORMAT_STRING
                        Return cpMeasureObj.FormatString()
                    Else
                        Dim cpMeasureObj As New Measure(Me.mvarCurrentCube.Measures.CPMeasureGroup, MeasureScopeEnum.BUILT_IN)
                        cpMeasureObj.Caption = mCaption
                        cpMeasureObj.UniqueName = mName
                        cpMeasureObj.MemberCaption = mCaption
                        cpMeasureObj.Name = mCaption
                        cpMeasureObj.SolveOrder = Me.extracted_SOLVE_ORDER
                        cpMeasureObj.FormatString = Me.extracted_FORMAT_STRING
                        Return cpMeasureObj.FormatString()
                    End If

                End If

            End If
        Catch ex As Exception
            ' The error is shown to the user instead of being rethrown, and the function then
            ' returns Nothing. Callers therefore cannot tell a failure from a non-measure member
            ' by the return value.
            MessageBox.Show("Copy Special" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function
    ''' <summary>
    ''' Builds a Measure for mName by the same steps as GetWithMeasure_FormatString and returns the
    ''' whole object, so a change to one method has to be made in both to keep them consistent. It
    ''' returns Nothing when there is no query result, cube or measure level, when the member is not
    ''' on the measure hierarchy, and after a reported exception.
    ''' </summary>
    Public Function GetWithMeasure(ByVal mName As String, ByVal newMdx As String) As Measure

        If Me.QueryTableResult Is Nothing Then Return Nothing
        If Me.mvarCurrentCube Is Nothing Then Return Nothing
        Dim cloneCommand As String
        Try
            Dim mCaption As String
            mCaption = mName
            If mCaption.Contains(Me.measuresHUn) Then
                mCaption = mCaption.Replace(Me.measuresHUn & ".", "")
            End If
            If mCaption.StartsWith("[") = True Then
                mCaption = mCaption.Substring(1, mCaption.Length - 1)
                If mCaption.EndsWith("]") = True Then
                    mCaption = mCaption.Substring(0, mCaption.Length - 1)
                End If
            End If

            Dim cpClipBoardMember As QueryContext.QueryClipBoardMember = Nothing
            Dim dlg As New ListView
            Dim mvarClipBoardItemUniqueName As String = ""
            Dim pLevel As Level = Me.mvarCurrentCube.MeasureLevel
            If pLevel Is Nothing Then
                Return Nothing
            Else
                cloneCommand = newMdx
                cpClipBoardMember = New QueryContext.QueryClipBoardMember()
                mvarClipBoardItemUniqueName = mName
                cpClipBoardMember.UniqueName = mName
                cpClipBoardMember.Caption = mCaption
                cpClipBoardMember.MdxCommand = cloneCommand
                cpClipBoardMember.Level = pLevel
                If Me.QueryTableResult.WithClause <> "" Then
                    cpClipBoardMember.WithMembers = Me.QueryTableResult.GetQueryWithMembers
                End If
                Dim cpMeasure As New Member(pLevel)
                cpMeasure.Caption = mCaption
                cpMeasure.UniqueName = mName
                cpMeasure.MemberCaption = mCaption

                cpMeasure.MemberExpression = Me.ExtractWithExpression(cpClipBoardMember, cpMeasure)
                Dim withMemberString As String
                withMemberString = Me.ExtractWithMemberExpression_Expression(cpMeasure.UniqueName)
                If Not String.IsNullOrEmpty(Me.extracted_WITH_MEMBER_STRING) Then
                    cpMeasure.MemberExpression = Me.extracted_WITH_MEMBER_STRING
                End If
                If Not String.IsNullOrEmpty(Me.WITH_RELATED_STRING) Then
                    cpMeasure.MemberExpression &= "|" & Me.WITH_RELATED_STRING
                End If
                ' The scope passed to the Measure constructor is WITH_MEMBER when any expression
                ' text survived the overlays above, and BUILT_IN otherwise. Every other property
                ' is set the same way in both branches.
                If cpMeasure.Heirarchy.IsMeasureHierarchy Then
                    If Not String.IsNullOrEmpty(cpMeasure.MemberExpression) Then
                        Dim cpMeasureObj As New Measure(Me.mvarCurrentCube.Measures.CPMeasureGroup, MeasureScopeEnum.WITH_MEMBER)
                        cpMeasureObj.Caption = mCaption
                        cpMeasureObj.UniqueName = mName
                        cpMeasureObj.MemberCaption = mCaption
                        cpMeasureObj.Name = mCaption
                        cpMeasureObj.SolveOrder = Me.extracted_SOLVE_ORDER
                        cpMeasureObj.FormatString = Me.extracted_FORMAT_STRING
                        Return cpMeasureObj
                    Else
                        Dim cpMeasureObj As New Measure(Me.mvarCurrentCube.Measures.CPMeasureGroup, MeasureScopeEnum.BUILT_IN)
                        cpMeasureObj.Caption = mCaption
                        cpMeasureObj.UniqueName = mName
                        cpMeasureObj.MemberCaption = mCaption
                        cpMeasureObj.Name = mCaption
                        cpMeasureObj.SolveOrder = Me.extracted_SOLVE_ORDER
                        cpMeasureObj.FormatString = Me.extracted_FORMAT_STRING
                        Return cpMeasureObj
                    End If

                End If

            End If
        Catch ex As Exception
            ' As in GetWithMeasure_FormatString, the message box takes the place of the exception
            ' and the caller receives Nothing.
            MessageBox.Show("Copy Special" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function
    ''' <summary>
    ''' Releases each cached grid style by calling Clear on it and then dropping the reference.
    ''' Fields that are already Nothing are skipped, so repeated calls meet no null fields.
    ''' </summary>
    Private Sub ClearTableStyles()
        ' The whole sweep shares one Try, so an exception from any Clear stops the sweep at that
        ' field, leaves the later fields as they were, and is discarded without notice.
        Try
            ' The header, data and empty-area styles are cleared first, followed by the summary
            ' styles grouped by kind.
            If Not Me.mvarQueryTableRowHeaderStyle Is Nothing Then
                Me.mvarQueryTableRowHeaderStyle.Clear()
                Me.mvarQueryTableRowHeaderStyle = Nothing
            End If
            If Not Me.mvarQueryTableColumnHeaderStyle Is Nothing Then
                Me.mvarQueryTableColumnHeaderStyle.Clear()
                Me.mvarQueryTableColumnHeaderStyle = Nothing
            End If

            If Not Me.mvarQueryTableExtraRowHeaderStyle Is Nothing Then
                Me.mvarQueryTableExtraRowHeaderStyle.Clear()
                Me.mvarQueryTableExtraRowHeaderStyle = Nothing
            End If
            If Not Me.mvarQueryTableExtraColumnHeaderStyle Is Nothing Then
                Me.mvarQueryTableExtraColumnHeaderStyle.Clear()
                Me.mvarQueryTableExtraColumnHeaderStyle = Nothing
            End If
            If Not Me.mvarQueryTableDataStyle Is Nothing Then
                Me.mvarQueryTableDataStyle.Clear()
                Me.mvarQueryTableDataStyle = Nothing
            End If
            If Not Me.mvarQueryTableEmptyAreaStyle Is Nothing Then
                Me.mvarQueryTableEmptyAreaStyle.Clear()
                Me.mvarQueryTableEmptyAreaStyle = Nothing
            End If


            ' Sums, percent in set, percent in series, average, rank and difference each have
            ' right, bottom and right-bottom styles; max, min and subtotal have one style each.
            If Not Me.mvarQuerySumsRightStyle Is Nothing Then
                Me.mvarQuerySumsRightStyle.Clear()
                Me.mvarQuerySumsRightStyle = Nothing
            End If
            If Not Me.mvarQuerySumsBottomStyle Is Nothing Then
                Me.mvarQuerySumsBottomStyle.Clear()
                Me.mvarQuerySumsBottomStyle = Nothing
            End If
            If Not Me.mvarQuerySumsRightBottomStyle Is Nothing Then
                Me.mvarQuerySumsRightBottomStyle.Clear()
                Me.mvarQuerySumsRightBottomStyle = Nothing
            End If


            If Not Me.mvarQueryPercentInSetRightStyle Is Nothing Then
                Me.mvarQueryPercentInSetRightStyle.Clear()
                Me.mvarQueryPercentInSetRightStyle = Nothing
            End If
            If Not Me.mvarQueryPercentInSetBottomStyle Is Nothing Then
                Me.mvarQueryPercentInSetBottomStyle.Clear()
                Me.mvarQueryPercentInSetBottomStyle = Nothing
            End If
            If Not Me.mvarQueryPercentInSetRightBottomStyle Is Nothing Then
                Me.mvarQueryPercentInSetRightBottomStyle.Clear()
                Me.mvarQueryPercentInSetRightBottomStyle = Nothing
            End If

            If Not Me.mvarQueryPercentInSeriesRightStyle Is Nothing Then
                Me.mvarQueryPercentInSeriesRightStyle.Clear()
                Me.mvarQueryPercentInSeriesRightStyle = Nothing
            End If
            If Not Me.mvarQueryPercentInSeriesBottomStyle Is Nothing Then
                Me.mvarQueryPercentInSeriesBottomStyle.Clear()
                Me.mvarQueryPercentInSeriesBottomStyle = Nothing
            End If
            If Not Me.mvarQueryPercentInSeriesRightBottomStyle Is Nothing Then
                Me.mvarQueryPercentInSeriesRightBottomStyle.Clear()
                Me.mvarQueryPercentInSeriesRightBottomStyle = Nothing
            End If

            If Not Me.mvarQueryMaxStyle Is Nothing Then
                Me.mvarQueryMaxStyle.Clear()
                Me.mvarQueryMaxStyle = Nothing
            End If
            If Not Me.mvarQueryMinStyle Is Nothing Then
                Me.mvarQueryMinStyle.Clear()
                Me.mvarQueryMinStyle = Nothing
            End If
            If Not Me.mvarQueryAverageRightStyle Is Nothing Then
                Me.mvarQueryAverageRightStyle.Clear()
                Me.mvarQueryAverageRightStyle = Nothing
            End If
            If Not Me.mvarQueryAverageBottomStyle Is Nothing Then
                Me.mvarQueryAverageBottomStyle.Clear()
                Me.mvarQueryAverageBottomStyle = Nothing
            End If
            If Not Me.mvarQueryAverageRightBottomStyle Is Nothing Then
                Me.mvarQueryAverageRightBottomStyle.Clear()
                Me.mvarQueryAverageRightBottomStyle = Nothing
            End If

            If Not Me.mvarQueryRankRightStyle Is Nothing Then
                Me.mvarQueryRankRightStyle.Clear()
                Me.mvarQueryRankRightStyle = Nothing
            End If
            If Not Me.mvarQueryRankBottomStyle Is Nothing Then
                Me.mvarQueryRankBottomStyle.Clear()
                Me.mvarQueryRankBottomStyle = Nothing
            End If
            If Not Me.mvarQueryRankRightBottomStyle Is Nothing Then
                Me.mvarQueryRankRightBottomStyle.Clear()
                Me.mvarQueryRankRightBottomStyle = Nothing
            End If
            If Not Me.mvarQueryDifferenceRightStyle Is Nothing Then
                Me.mvarQueryDifferenceRightStyle.Clear()
                Me.mvarQueryDifferenceRightStyle = Nothing
            End If
            If Not Me.mvarQueryDifferenceBottomStyle Is Nothing Then
                Me.mvarQueryDifferenceBottomStyle.Clear()
                Me.mvarQueryDifferenceBottomStyle = Nothing
            End If
            If Not Me.mvarQueryDifferenceRightBottomStyle Is Nothing Then
                Me.mvarQueryDifferenceRightBottomStyle.Clear()
                Me.mvarQueryDifferenceRightBottomStyle = Nothing
            End If
            ' The subtotal style is cleared last; after it, each listed style field is Nothing
            ' unless an exception ended the sweep early.
            If Not Me.mvarQuerySubTotalStyle Is Nothing Then
                Me.mvarQuerySubTotalStyle.Clear()
                Me.mvarQuerySubTotalStyle = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

End Class
End Namespace
