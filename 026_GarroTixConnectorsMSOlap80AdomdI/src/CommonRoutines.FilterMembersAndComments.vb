' Reads an ADOMD cell set's axes to rebuild a query's filter list and measure list, and strips
' comments from MDX command text. ExtractFilterMembers turns each filter-axis member into a
' QueryTableFilter on the QueryResult and marks members that differ from their hierarchy's
' default; for the 2005 server type it also fetches MEMBER_KEY over the query connection and
' checks the WHERE clause. FindMeasureNames looks for [Measures] members on columns, then rows,
' then the filter axis, falls back to the cube's default measure, and flags the matching axis
' object. The three comment strippers share one pass order: block comments, then // and -- line
' comments, then collapsing runs of line breaks. They differ in where searching starts, whether
' IsValidComment is consulted, and whether a marker string replaces each comment.
Imports GarroTix.MiniGraph
Imports System.Windows.Forms
Imports Microsoft.AnalysisServices
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Properties
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server


Partial Public Class CommonRoutines


    ''' <summary>
    ''' Rebuilds MyQueryResult.QueryTableFilters from the cell set's filter axis. The list is
    ''' cleared before the cube, cell set and filter axis are checked, so a QueryResult missing any
    ''' of them ends with an empty list when the list exists. Any exception inside either server
    ''' branch is swallowed, which leaves only the filters added before the failure. Server types
    ''' other than the two handled add nothing.
    ''' </summary>
    Public Shared Sub ExtractFilterMembers(ByRef MyQueryResult As QueryResult)

        Dim MemberLevelConstraint As String = ""

        If MyQueryResult Is Nothing Then Return
        If MyQueryResult.QueryTableFilters IsNot Nothing Then MyQueryResult.QueryTableFilters.Clear()
        'Clear the object for reuse
        If MyQueryResult.SelectedCube Is Nothing Then Return
        If MyQueryResult.CellSet Is Nothing Then Return
        If MyQueryResult.CellSet.FilterAxis Is Nothing Then Exit Sub
        Select Case MyQueryResult.SelectedCube.ServerType
            Case OlapServerType.MSOLAPServer_2000
                Try
                    Dim MyLevel As Level
                    For Each MyPosition As ADOMDClient.Position In MyQueryResult.CellSet.FilterAxis.Positions
                        For Each MyMember As ADOMDClient.Member In MyPosition.Members
                            MyLevel = Nothing
                            ' Members whose level name does not resolve to a Level of SelectedCube
                            ' are skipped, and no filter is added for them.
                            MyLevel = MyQueryResult.SelectedCube.LevelFromUniqueName(MyMember.LevelName)
                            If MyLevel Is Nothing = False Then
                                Dim MyQueryTableFilter As New QueryTableFilter(MyMember.UniqueName, MyMember.Caption, MyLevel)
                                MemberLevelConstraint = ""
                                MemberLevelConstraint = MyLevel.Heirarchy.DefaultMember
                                ' A member counts as user-chosen only when its hierarchy has a
                                ' non-empty default member and the member's unique name differs
                                ' from it, compared case-sensitively by String.Equals. For
                                ' example, with default [Time].[All], the member [Time].[2004]
                                ' gets IsUserDefined = True, while [Time].[All] itself stays
                                ' unset.
                                If MemberLevelConstraint = "" OrElse MyMember.UniqueName.Equals(MemberLevelConstraint) Then
                                    'Dont do anything since by default all members will be selected
                                Else
                                    MyQueryTableFilter.IsUserDefined = True
                                End If
                                ' The 2000 branch adds every resolved member through Add with
                                ' True, user-chosen or not, and never reads member properties or
                                ' the WHERE clause.
                                MyQueryResult.QueryTableFilters.Add(MyQueryTableFilter, True)
                            End If
                        Next
                    Next
                Catch Ex As Exception

                End Try
            ' The 2005 branch repeats the level lookup and default-member test, then fetches the
            ' member key for user-chosen members and classifies each filter against
            ' MyQueryResult.WhereClause before adding it.
            Case OlapServerType.MSOLAPServer_2005
                Try
                    Dim MyLevel As Level
                    For Each MyPosition As ADOMDClient.Position In MyQueryResult.CellSet.FilterAxis.Positions
                        For Each MyMember As ADOMDClient.Member In MyPosition.Members
                            MyLevel = Nothing
                            MyLevel = MyQueryResult.SelectedCube.LevelFromUniqueName(MyMember.LevelName)
                            If MyLevel Is Nothing = False Then
                                Dim MyQueryTableFilter As New QueryTableFilter(MyMember.UniqueName, MyMember.Caption, MyLevel)
                                MemberLevelConstraint = ""
                                MemberLevelConstraint = MyLevel.Heirarchy.DefaultMember
                                If MemberLevelConstraint = "" OrElse MyMember.UniqueName.Equals(MemberLevelConstraint) Then
                                    'Dont do anything since by default all members will be selected
                                Else
                                    MyQueryTableFilter.IsUserDefined = True
                                    Try
                                        ' The connection is CPAsynQuery's own Connection when
                                        ' CPAsynQuery exists, otherwise the cube's
                                        ' QueryConnection; the same choice is made again when
                                        ' closing. It is reopened only if Closed or Broken, before
                                        ' FetchAllProperties goes back to the server.
                                        If MyQueryResult.CPAsynQuery IsNot Nothing Then
                                            If MyQueryResult.CPAsynQuery.Connection IsNot Nothing AndAlso (MyQueryResult.CPAsynQuery.Connection.State = ConnectionState.Closed OrElse _
                                             MyQueryResult.CPAsynQuery.Connection.State = ConnectionState.Broken) Then MyQueryResult.CPAsynQuery.Connection.Open()
                                        Else
                                            If MyQueryResult.SelectedCube.QueryConnection IsNot Nothing AndAlso (MyQueryResult.SelectedCube.QueryConnection.State = ConnectionState.Closed OrElse _
                                             MyQueryResult.SelectedCube.QueryConnection.State = ConnectionState.Broken) Then MyQueryResult.SelectedCube.QueryConnection.Open()
                                        End If
                                        MyMember.FetchAllProperties()
                                        ' Scans the fetched properties for MEMBER_KEY by exact,
                                        ' case-sensitive name and stops at the first match. The
                                        ' key is stored only when the value is a non-empty String,
                                        ' so a numeric or DBNull value leaves MemberKey as it was.
                                        If MyMember.Properties.Count > 0 Then
                                            For Each MyProperty As ADOMDClient.Property In MyMember.Properties
                                                If MyProperty.Name.Equals("MEMBER_KEY") Then
                                                    If MyProperty.Value IsNot Nothing AndAlso IsDBNull(MyProperty.Value) = False Then
                                                        If MyProperty.Value.GetType Is GetType(String) AndAlso CType(MyProperty.Value, String) <> "" Then
                                                            MyQueryTableFilter.MemberKey = CType(MyProperty.Value, String)
                                                        End If
                                                    End If
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                        ' The chosen connection is closed after the fetch whether
                                        ' or not it was open before this routine ran.
                                        If MyQueryResult.CPAsynQuery IsNot Nothing Then
                                            If MyQueryResult.CPAsynQuery.Connection IsNot Nothing Then MyQueryResult.CPAsynQuery.Connection.Close()
                                        Else
                                            If MyQueryResult.SelectedCube.QueryConnection IsNot Nothing Then MyQueryResult.SelectedCube.QueryConnection.Close()
                                        End If
                                    Catch exP As Exception
                                        ' If opening, fetching or closing failed, the caption
                                        ' stands in as the member key, but only when the query has
                                        ' a non-empty WithClause; otherwise MemberKey is not set
                                        ' here.
                                        If MyQueryResult.WithClause <> "" Then
                                            MyQueryTableFilter.MemberKey = MyMember.Caption
                                        End If
                                        ' Close is attempted again here. This Try has no Catch, so
                                        ' an exception from Close reaches the outer handler, and
                                        ' that ends processing of all remaining filter members.
                                        Try
                                            If MyQueryResult.CPAsynQuery IsNot Nothing Then
                                                If MyQueryResult.CPAsynQuery.Connection IsNot Nothing Then MyQueryResult.CPAsynQuery.Connection.Close()
                                            Else
                                                If MyQueryResult.SelectedCube.QueryConnection IsNot Nothing Then MyQueryResult.SelectedCube.QueryConnection.Close()
                                            End If
                                        Finally
                                        End Try
                                    End Try
                                End If
                                ' A user-chosen member named in the WHERE clause, by its own
                                ' unique name or by its hierarchy's unique name, is added by
                                ' member key and stays user-defined. Both tests are
                                ' case-insensitive substring checks, and Or evaluates both.
                                ' Example: filter [Time].[2004] with WhereClause WHERE
                                ' ([Time].[2004]) matches and goes to AddbyMemberKey.
                                If MyQueryTableFilter.IsUserDefined = True AndAlso (MyQueryResult.WhereClause.ToUpper.Contains(MyQueryTableFilter.UniqueName.ToUpper) Or _
                                    MyQueryResult.WhereClause.ToUpper.Contains(MyQueryTableFilter.Heirarchy.UniqueName.ToUpper)) Then
                                    MyQueryResult.QueryTableFilters.AddbyMemberKey(MyQueryTableFilter)
                                Else
                                    ' A user-chosen member that the WHERE clause does not mention
                                    ' is still kept. It is flagged IsNotRecognizedInMDX, demoted
                                    ' to not user-defined, and added by member key.
                                    If MyQueryTableFilter.IsUserDefined = True Then
                                        MyQueryTableFilter.IsNotRecognizedInMDX = True
                                        MyQueryTableFilter.IsUserDefined = False
                                        MyQueryResult.QueryTableFilters.AddbyMemberKey(MyQueryTableFilter)
                                    Else
                                        ' A default member becomes user-defined only when its own
                                        ' unique name appears in the WHERE clause; the hierarchy
                                        ' name alone is not enough here. It is added through Add
                                        ' rather than AddbyMemberKey.
                                        MyQueryTableFilter.IsUserDefined = False
                                        If MyQueryResult.WhereClause.ToUpper.Contains(MyQueryTableFilter.UniqueName.ToUpper) Then
                                            MyQueryTableFilter.IsUserDefined = True
                                        End If
                                        MyQueryResult.QueryTableFilters.Add(MyQueryTableFilter, True)
                                    End If
                                End If
                            End If
                        Next
                    Next
                Catch Ex As Exception

                End Try
        End Select
    End Sub

    ''' <summary>
    ''' Collects distinct [Measures] members from the first axis that holds any, checking columns,
    ''' then rows, then filter. It returns as soon as one axis yields measures, so measures on rows
    ''' are ignored when columns already have some. The matching QueryAxisObjects entry is flagged
    ''' AxisWithMeasures, and filter-axis measures flag the column entry. With no measures anywhere,
    ''' the cube's default measure is used. The ByRef axis parameters are only read.
    ''' </summary>
    Public Shared Function FindMeasureNames(ByRef AxisColumns As ADOMDClient.Axis, ByRef AxisRows As ADOMDClient.Axis, ByRef AxisFilter As ADOMDClient.Axis, ByRef MyQueryResult As QueryResult) As QueryMeasures
        Dim MyQueryMeasures As QueryMeasures = Nothing

        Try
            MyQueryMeasures = New QueryMeasures(MyQueryResult)
            If AxisColumns Is Nothing = False Then
                For Each MyPosition As ADOMDClient.Position In AxisColumns.Positions
                    For Each MyMember As ADOMDClient.Member In MyPosition.Members
                        ' The prefix test takes Left of length 10, the length of [Measures]. Here
                        ' both sides are upper-cased, so [MEASURES].[Sales] also matches, whereas
                        ' the row and filter scans compare case-sensitively. Example:
                        ' [Measures].[Sales] has prefix [Measures] and is collected.
                        If Left(MyMember.UniqueName.ToUpper, Len("[Measures]")) = "[Measures]".ToUpper Then
                            If MyQueryMeasures.Count = 0 Then
                                Dim MyQueryMeasure As New QueryMeasure
                                MyQueryMeasure.MeasureName = MyMember.UniqueName
                                MyQueryMeasure.MeasureCaption = MyMember.Caption
                                MyQueryMeasures.Add(MyQueryMeasure)
                            Else
                                ' The code treats Nothing from Item(UniqueName) as not yet
                                ' collected. A measure repeated across positions is therefore
                                ' added once: three column positions all showing
                                ' [Measures].[Sales] yield one QueryMeasure.
                                Dim MyQueryMeasure As QueryMeasure = MyQueryMeasures.Item(MyMember.UniqueName)
                                If MyQueryMeasure Is Nothing Then
                                    MyQueryMeasure = New QueryMeasure
                                    MyQueryMeasure.MeasureName = MyMember.UniqueName
                                    MyQueryMeasure.MeasureCaption = MyMember.Caption
                                    MyQueryMeasures.Add(MyQueryMeasure)
                                End If
                            End If
                        End If
                    Next
                Next
                If MyQueryMeasures.Count > 0 Then
                    ' Measures are in columns
                    If MyQueryResult.QueryAxisObjects.Count > 0 Then MyQueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).AxisWithMeasures = True
                    Return MyQueryMeasures
                End If
            End If
            If AxisRows Is Nothing = False Then
                For Each MyPosition As ADOMDClient.Position In AxisRows.Positions
                    For Each MyMember As ADOMDClient.Member In MyPosition.Members
                        ' Unlike the column scan, this prefix comparison is case-sensitive;
                        ' duplicates are filtered the same way.
                        If Left(MyMember.UniqueName, Len("[Measures]")) = "[Measures]" Then
                            If MyQueryMeasures.Count = 0 Then
                                Dim MyQueryMeasure As New QueryMeasure
                                MyQueryMeasure.MeasureName = MyMember.UniqueName
                                MyQueryMeasure.MeasureCaption = MyMember.Caption
                                MyQueryMeasures.Add(MyQueryMeasure)
                            Else
                                Dim MyQueryMeasure As QueryMeasure = MyQueryMeasures.Item(MyMember.UniqueName)
                                If MyQueryMeasure Is Nothing Then
                                    MyQueryMeasure = New QueryMeasure
                                    MyQueryMeasure.MeasureName = MyMember.UniqueName
                                    MyQueryMeasure.MeasureCaption = MyMember.Caption
                                    MyQueryMeasures.Add(MyQueryMeasure)
                                End If
                            End If
                        End If
                    Next
                Next
                If MyQueryMeasures.Count > 0 Then
                    ' Measures are in Rows
                    If MyQueryResult.QueryAxisObjects.Count > 0 Then MyQueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexRow).AxisWithMeasures = True
                    Return MyQueryMeasures
                End If

            End If
            If AxisFilter Is Nothing = False Then
                For Each MyPosition As ADOMDClient.Position In AxisFilter.Positions
                    For Each MyMember As ADOMDClient.Member In MyPosition.Members
                        ' Filter-axis scan, reached only when neither columns nor rows produced a
                        ' measure; the prefix test is case-sensitive.
                        If Left(MyMember.UniqueName, Len("[Measures]")) = "[Measures]" Then
                            If MyQueryMeasures.Count = 0 Then
                                Dim MyQueryMeasure As New QueryMeasure
                                MyQueryMeasure.MeasureName = MyMember.UniqueName
                                MyQueryMeasure.MeasureCaption = MyMember.Caption
                                MyQueryMeasures.Add(MyQueryMeasure)
                            Else
                                Dim MyQueryMeasure As QueryMeasure = MyQueryMeasures.Item(MyMember.UniqueName)
                                If MyQueryMeasure Is Nothing Then
                                    MyQueryMeasure = New QueryMeasure
                                    MyQueryMeasure.MeasureName = MyMember.UniqueName
                                    MyQueryMeasure.MeasureCaption = MyMember.Caption
                                    MyQueryMeasures.Add(MyQueryMeasure)
                                End If
                            End If
                            ' Exit For leaves only the member loop, so at most one measure is
                            ' taken from each filter-axis position, and the next position is still
                            ' scanned.
                            Exit For
                        End If
                    Next
                Next
                ' Measures found only on the filter axis mark the column entry as the measure axis
                ' and set MeasureNotSpecified and MeasureInFilter. All three are set only when
                ' QueryAxisObjects is non-empty, but the measures are returned either way.
                If MyQueryMeasures.Count > 0 Then
                    If MyQueryResult.QueryAxisObjects.Count > 0 Then
                        MyQueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).AxisWithMeasures = True
                        MyQueryResult.MeasureNotSpecified = True
                        MyQueryResult.MeasureInFilter = True
                    End If
                    Return MyQueryMeasures
                End If
            End If

            ' Fallback when no axis held a measure. The cube's DefaultMeasure is wrapped in a
            ' QueryMeasure with its format string once and cached on DefaultQueryMeasure, so later
            ' calls reuse that same object instead of reading the cube again.
            If MyQueryMeasures.Count = 0 Then
                MyQueryResult.MeasureNotSpecified = True
                'flag measure axis as Columns
                MyQueryResult.QueryAxisObjects(TableAxisIndexEnum.AxisIndexColumn).AxisWithMeasures = True
                If MyQueryResult.DefaultQueryMeasure Is Nothing Then
                    Dim MyMeasure As Measure = MyQueryResult.SelectedCube.DefaultMeasure
                    Dim tMeasure As New QueryMeasure
                    tMeasure.MeasureName = MyMeasure.UniqueName
                    tMeasure.MeasureCaption = MyMeasure.Caption
                    tMeasure.FormatString = MyMeasure.FormatString
                    MyQueryResult.DefaultQueryMeasure = tMeasure
                End If
                MyQueryMeasures.Add(MyQueryResult.DefaultQueryMeasure)
            End If
            Return MyQueryMeasures
        Catch ex As Exception
            ' Throw rethrows with the original stack, so callers see the same exception they would
            ' see with no handler.
            Throw
        End Try
    End Function

    Public Shared Function RemoveMDXComments(ByVal MDXCommand As String) As String
        Dim intIndexBegin, intIndexEnd As Integer
        Dim intStart As Integer = 0
        Dim strPossiblyComment As String = MDXCommand
        intStart = 1
        intIndexEnd = 1

        While intIndexEnd > 0
            intIndexBegin = 0
            intIndexEnd = 1
            intIndexBegin = InStr(intStart, strPossiblyComment, "/*")
            If intIndexBegin > 0 Then
                intIndexEnd = InStr(intIndexBegin + Len("/*") - 1, strPossiblyComment, "*/")
                If intIndexEnd > 0 Then
                    strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1) & Mid(strPossiblyComment, intIndexEnd + Len("*/"))
                Else
                    strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1)
                End If
            Else
                intIndexEnd = 0
            End If
        End While
        intStart = 1
        intIndexEnd = 1
        While intIndexEnd > 0
            intIndexBegin = 0
            intIndexEnd = 1
            intIndexBegin = InStr(intStart, strPossiblyComment, "//")
            If intIndexBegin > 0 Then
                ' The first CRLF after the marker ends the comment; a bare LF is searched only
                ' when no CRLF follows anywhere. Removal takes the line break with it and appends
                ' one space to the end of the whole string, not where the comment was. Example:
                ' SELECT x // c, CRLF, FROM y becomes SELECT x FROM y followed by a space.
                intIndexEnd = InStr(intIndexBegin + Len("//") - 1, strPossiblyComment, vbCrLf)
                If intIndexEnd > 0 Then
                    If IsValidComment(strPossiblyComment, intIndexBegin, intIndexEnd, "//") Then
                        strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1) & Mid(strPossiblyComment, intIndexEnd + Len(vbCrLf)) & " "
                    Else
                        ' intIndexEnd is still positive, so the loop continues from the rejected
                        ' marker's line break. It stops once intStart reaches the end of the text.
                        intStart = intIndexEnd
                        If intStart >= strPossiblyComment.Length Then Exit While
                    End If
                Else
                    intIndexEnd = InStr(intIndexBegin + Len("//") - 1, strPossiblyComment, vbLf)
                    If intIndexEnd > 0 Then
                        If IsValidComment(strPossiblyComment, intIndexBegin, intIndexEnd, "//") Then
                            strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1) & Mid(strPossiblyComment, intIndexEnd + Len(vbLf)) & " "
                        Else
                            intStart = intIndexEnd
                            If intStart >= strPossiblyComment.Length Then Exit While
                        End If
                    Else
                        ' With no line break after the marker, everything from the marker on is
                        ' dropped without consulting IsValidComment, and the zero intIndexEnd ends
                        ' the loop.
                        strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1)
                    End If
                End If
            Else
                intIndexEnd = 0

            End If
        End While
        intIndexEnd = 1
        intStart = 1

        While intIndexEnd > 0
            intIndexBegin = 0
            intIndexEnd = 1
            ' The -- pass mirrors the // pass, with the same line-break search, validation,
            ' truncation and trailing-space rules.
            intIndexBegin = InStr(intStart, strPossiblyComment, "--")
            If intIndexBegin > 0 Then
                intIndexEnd = InStr(intIndexBegin + Len("--") - 1, strPossiblyComment, vbCrLf)
                If intIndexEnd > 0 Then
                    If IsValidComment(strPossiblyComment, intIndexBegin, intIndexEnd, "--") Then
                        strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1) & Mid(strPossiblyComment, intIndexEnd + Len(vbCrLf)) & " "
                    Else
                        intStart = intIndexEnd
                        If intStart >= strPossiblyComment.Length Then Exit While
                    End If
                Else
                    intIndexEnd = InStr(intIndexBegin + Len("--") - 1, strPossiblyComment, vbLf)
                    If intIndexEnd > 0 Then
                        If IsValidComment(strPossiblyComment, intIndexBegin, intIndexEnd, "--") Then
                            strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1) & Mid(strPossiblyComment, intIndexEnd + Len(vbLf)) & " "
                        Else
                            intStart = intIndexEnd
                            If intStart >= strPossiblyComment.Length Then Exit While
                        End If
                    Else
                        strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1)
                    End If
                End If
            Else
                intIndexEnd = 0
            End If
        End While
        'MUST BE LAST - Remove extra vbCRLFs after MDX Comment removal
        Dim intIndex As Integer = 1
        While intIndex > 0
            ' Replace works on non-overlapping triples, so one call can leave a run that is still
            ' too long; the loop repeats until none remains. Five CRLFs in a row become four, then
            ' three, then two.
            intIndex = InStr(strPossiblyComment, vbCrLf & vbCrLf & vbCrLf)
            If intIndex > 0 Then
                strPossiblyComment = Replace(strPossiblyComment, vbCrLf & vbCrLf & vbCrLf, vbCrLf & vbCrLf)
            Else
                intIndex = 0
            End If
        End While
        Return strPossiblyComment
    End Function

    ''' <summary>
    ''' Same three passes and line-break collapse as RemoveMDXComments, but IsValidComment is never
    ''' consulted. Every // or -- therefore starts a comment that runs to the next line break or to
    ''' the end of the text.
    ''' </summary>
    Public Shared Function RemoveMDXComments2000(ByVal MDXCommand As String) As String
        Dim intIndexBegin, intIndexEnd As Integer
        Dim strPossiblyComment As String = MDXCommand
        intIndexEnd = 1

        While intIndexEnd > 0
            intIndexBegin = 0
            intIndexEnd = 1
            ' Searching from 1 each time terminates because each iteration either removes the
            ' found comment, shrinking the string, or truncates at it and ends the loop.
            intIndexBegin = InStr(1, strPossiblyComment, "/*")
            If intIndexBegin > 0 Then
                intIndexEnd = InStr(intIndexBegin + Len("/*") - 1, strPossiblyComment, "*/")
                If intIndexEnd > 0 Then
                    strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1) & Mid(strPossiblyComment, intIndexEnd + Len("*/"))
                Else
                    strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1)
                End If
            Else
                intIndexEnd = 0
            End If
        End While
        intIndexEnd = 1
        While intIndexEnd > 0
            intIndexBegin = 0
            intIndexEnd = 1
            intIndexBegin = InStr(1, strPossiblyComment, "//")
            If intIndexBegin > 0 Then
                ' As in RemoveMDXComments, CRLF is preferred to a bare LF, the line break is
                ' removed with the comment, and a space is appended at the end of the string for
                ' each removal.
                intIndexEnd = InStr(intIndexBegin + Len("//") - 1, strPossiblyComment, vbCrLf)
                If intIndexEnd > 0 Then
                    strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1) & Mid(strPossiblyComment, intIndexEnd + Len(vbCrLf)) & " "
                Else
                    intIndexEnd = InStr(intIndexBegin + Len("//") - 1, strPossiblyComment, vbLf)
                    If intIndexEnd > 0 Then
                        strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1) & Mid(strPossiblyComment, intIndexEnd + Len(vbLf)) & " "
                    Else
                        strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1)
                    End If
                End If
            Else
                intIndexEnd = 0

            End If
        End While
        intIndexEnd = 1

        While intIndexEnd > 0
            intIndexBegin = 0
            intIndexEnd = 1
            intIndexBegin = InStr(1, strPossiblyComment, "--")
            If intIndexBegin > 0 Then
                intIndexEnd = InStr(intIndexBegin + Len("--") - 1, strPossiblyComment, vbCrLf)
                If intIndexEnd > 0 Then
                    strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1) & Mid(strPossiblyComment, intIndexEnd + Len(vbCrLf)) & " "
                Else
                    intIndexEnd = InStr(intIndexBegin + Len("--") - 1, strPossiblyComment, vbLf)
                    If intIndexEnd > 0 Then
                        strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1) & Mid(strPossiblyComment, intIndexEnd + Len(vbLf)) & " "
                    Else
                        strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1)
                    End If
                End If
            Else
                intIndexEnd = 0
            End If
        End While
        Dim intIndex As Integer = 1
        While intIndex > 0
            intIndex = InStr(strPossiblyComment, vbCrLf & vbCrLf & vbCrLf)
            If intIndex > 0 Then
                strPossiblyComment = Replace(strPossiblyComment, vbCrLf & vbCrLf & vbCrLf, vbCrLf & vbCrLf)
            Else
                intIndex = 0
            End If
        End While
        Return strPossiblyComment
    End Function

    Public Shared Function RemoveMDXComments1(ByVal MDXCommand As String) As String
        Dim intIndexBegin, intIndexEnd As Integer
        ' One value from GuidHelper.GetGUID is taken per call and reused for every replacement, so
        ' all markers in one result are identical.
        Dim strGStart As String = GarroTix.Strings.GuidHelper.GetGUID(False, True)
        Dim strPossiblyComment As String = MDXCommand
        intIndexEnd = 1


        While intIndexEnd > 0
            intIndexBegin = 0
            intIndexEnd = 1
            intIndexBegin = InStr(1, strPossiblyComment, "/*")
            If intIndexBegin > 0 Then
                intIndexEnd = InStr(intIndexBegin + Len("/*") - 1, strPossiblyComment, "*/")
                If intIndexEnd > 0 Then
                    strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1) & strGStart & vbCrLf & Mid(strPossiblyComment, intIndexEnd + Len("*/"))
                Else
                    strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1)
                End If
            Else
                intIndexEnd = 0
            End If
        End While
        intIndexEnd = 1
        While intIndexEnd > 0
            intIndexBegin = 0
            intIndexEnd = 1
            intIndexBegin = InStr(1, strPossiblyComment, "//")
            If intIndexBegin > 0 Then
                intIndexEnd = InStr(intIndexBegin + Len("//") - 1, strPossiblyComment, vbCrLf)
                If intIndexEnd > 0 Then
                    ' The line break that ended the comment is replaced by the marker and one
                    ' CRLF, whether it was CRLF or a bare LF, and a space is still appended to the
                    ' end of the string.
                    strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1) & strGStart & vbCrLf & Mid(strPossiblyComment, intIndexEnd + Len(vbCrLf)) & " "
                Else
                    intIndexEnd = InStr(intIndexBegin + Len("//") - 1, strPossiblyComment, vbLf)
                    If intIndexEnd > 0 Then
                        strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1) & strGStart & vbCrLf & Mid(strPossiblyComment, intIndexEnd + Len(vbLf)) & " "
                    Else
                        strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1)
                    End If
                End If
            Else
                intIndexEnd = 0

            End If
        End While
        intIndexEnd = 1

        While intIndexEnd > 0
            intIndexBegin = 0
            intIndexEnd = 1
            intIndexBegin = InStr(1, strPossiblyComment, "--")
            If intIndexBegin > 0 Then
                intIndexEnd = InStr(intIndexBegin + Len("--") - 1, strPossiblyComment, vbCrLf)
                If intIndexEnd > 0 Then
                    strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1) & strGStart & vbCrLf & Mid(strPossiblyComment, intIndexEnd + Len(vbCrLf)) & " "
                Else
                    intIndexEnd = InStr(intIndexBegin + Len("--") - 1, strPossiblyComment, vbLf)
                    If intIndexEnd > 0 Then
                        strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1) & strGStart & vbCrLf & Mid(strPossiblyComment, intIndexEnd + Len(vbLf)) & " "
                    Else
                        strPossiblyComment = Left(strPossiblyComment, intIndexBegin - 1)
                    End If
                End If
            Else
                intIndexEnd = 0
            End If
        End While
        ' The collapse runs after the markers are inserted, so the CRLF added after each marker
        ' counts toward any run of line breaks that gets shortened.
        Dim intIndex As Integer = 1
        While intIndex > 0
            intIndex = InStr(strPossiblyComment, vbCrLf & vbCrLf & vbCrLf)
            If intIndex > 0 Then
                strPossiblyComment = Replace(strPossiblyComment, vbCrLf & vbCrLf & vbCrLf, vbCrLf & vbCrLf)
            Else
                intIndex = 0
            End If
        End While
        Return strPossiblyComment
    End Function
End Class
