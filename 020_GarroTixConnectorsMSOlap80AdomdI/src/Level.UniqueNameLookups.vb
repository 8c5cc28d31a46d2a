' Resolves unique names into objects of this level's model. ExtractMembersFromUniqueName builds an
' MDX query that puts the given set on axis 0 of the level's cube and runs it through
' Cube.ExecuteCellSet. It then turns the first and last positions of the result into Member
' objects, filling in their expression, key, flags and the custom properties that the level
' defines. MeasureGroupFromUniqueName and MeasureFromMeasureGroupUniqueName search
' DefaultMeasureGroups before UserMeasureGroups and return the first match. The measure lookup
' then falls back to matching names that carry Sum or Avg period suffixes. Most failures are
' caught and discarded, so callers see Nothing or ByRef arguments that were never assigned, not
' exceptions.
Imports GarroTix.Common.Collections.Generic
Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient
Imports MSOlap80Error = GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Utility

Partial Public Class Level
    Inherits BaseOlapElement
    Implements GarroTix.Utility.Objects.IHasMemberProperties
    Implements IHierarchy
    Implements ILocalization

#Region "Methods"
    ''' <summary>
    ''' Sets MyStartMember from the first position of the result set and MyEndMember from the last.
    ''' Both stay as the caller passed them when the cellset is Nothing or has fewer than two
    ''' positions. Every exception is swallowed. A failure after the start member is assigned, such
    ''' as CInt overflowing on a ChildCount above Integer.MaxValue, ends the method with
    ''' MyStartMember partly filled and MyEndMember untouched.
    ''' </summary>
    Public Sub ExtractMembersFromUniqueName(ByVal MemberUniqueName As String, ByRef MyStartMember As Member, ByRef MyEndMember As Member)
        Try
            Dim MemberIndexCounter As Integer = 0

            ' Doubled quotes are collapsed, as a quote needs no escape inside a bracketed name.
            ' Example: both a'b and a''b become a'b.
            MemberUniqueName = Replace(MemberUniqueName, "''", "'")
            ' Replace is case-sensitive here, so only the upper-case suffix is removed. For
            ' example, "[Date].[2020].CHILDREN" becomes "[Date].[2020]", which returns one
            ' position, so neither argument is set. A range such as "[Date].[2020]:[Date].[2022]"
            ' returns three positions, giving 2020 as the start and 2022 as the end.
            MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")

            ' The query is SELECT { set } ON AXIS(0) FROM [cube]. The unique name goes in as it
            ' is, so it must already be valid MDX set syntax.
            Dim bsSQL As String = ""
            bsSQL += "SELECT" & vbCrLf
            bsSQL += "{" & vbCrLf
            bsSQL += "" & MemberUniqueName & "" & vbCrLf
            bsSQL += "}" & vbCrLf
            bsSQL += "ON AXIS(0)" & vbCrLf
            bsSQL += "FROM" & vbCrLf
            ' A closing bracket inside the cube name is doubled so the bracketed identifier stays
            ' valid. For example, a cube named Sales]X becomes [Sales]]X].
            bsSQL += "[" & Replace(Me.Cube.Name, "]", "]]") & "]"

            Dim tmpError As MSOlap80Error.VirtualErrorInfoBase = Nothing
            ' tmpError is not read afterwards. Only a Nothing cellset stops the method here,
            ' leaving both arguments unassigned.
            Dim myCellset As Microsoft.AnalysisServices.AdomdClient.CellSet = Me.Cube.ExecuteCellSet(bsSQL, tmpError)

            If Not myCellset Is Nothing Then
                ' At least two positions are required. A set that resolves to a single member
                ' produces neither output, and any positions between the first and the last are
                ' ignored.
                If myCellset.Axes(0).Positions.Count >= 2 Then
                    Dim ThisMemberPosition As Microsoft.AnalysisServices.AdomdClient.Position = myCellset.Axes(0).Positions(0)
                    If ThisMemberPosition.Members.Count > 0 Then
                        ' Only the first member of each position's tuple is used, because axis 0
                        ' is built from one set.
                        Dim ThisMember As Microsoft.AnalysisServices.AdomdClient.Member = ThisMemberPosition.Members(0)
                        MyStartMember = New Member(Me)
                        MyStartMember.OlapType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapType.Member
                        MyStartMember.Name = ThisMember.Name
                        MyStartMember.UniqueName = ThisMember.UniqueName
                        MyStartMember.MemberCaption = ThisMember.Caption
                        MyStartMember.MemberChildrenCardinality = CInt(ThisMember.ChildCount)
                        ' MemberDefault comes from an exact string comparison with the hierarchy's
                        ' default member unique name.
                        If MyStartMember.UniqueName = Heirarchy.DefaultMember Then
                            MyStartMember.MemberDefault = True
                        Else
                            MyStartMember.MemberDefault = False
                        End If
                        'Load Properties
                        Try
                            ' FetchAllProperties loads the member's full property collection from
                            ' the server. Without it, the loops below would see only the
                            ' properties that the query returned.
                            ThisMember.FetchAllProperties()
                            If ThisMember.Properties.Count > 0 Then
                                For Each MyProperty As Microsoft.AnalysisServices.AdomdClient.Property In ThisMember.Properties
                                    ' Exact, case-sensitive name matching. Properties with other
                                    ' names are skipped here, but they may still match a level
                                    ' property in the loop further down.
                                    Select Case MyProperty.Name
                                        Case "EXPRESSION"
                                            If Not MyProperty.Value Is Nothing AndAlso Not IsDBNull(MyProperty.Value) Then
                                                ' The expression is passed through
                                                ' CommonRoutines.OptimizeMdxCommand, and CR+LF pairs
                                                ' are then removed so it is stored on one line. A
                                                ' bare line feed is left in place.
                                                MyStartMember.MemberExpression = Replace(CommonRoutines.OptimizeMdxCommand(CStr(MyProperty.Value)), vbCrLf, "")
                                            End If
                                        Case "MEMBER_KEY"
                                            If Not MyProperty.Value Is Nothing AndAlso Not IsDBNull(MyProperty.Value) Then
                                                MyStartMember.MemberKey = CStr(MyProperty.Value)
                                            End If
                                        Case "IS_PLACEHOLDERMEMBER"
                                            If Not MyProperty.Value Is Nothing AndAlso Not IsDBNull(MyProperty.Value) Then
                                                MyStartMember.MemberIsPlaceholder = CBool(MyProperty.Value)
                                            End If
                                        Case "IS_DATAMEMBER"
                                            If Not MyProperty.Value Is Nothing AndAlso Not IsDBNull(MyProperty.Value) Then
                                                MyStartMember.MemberIsData = CBool(MyProperty.Value)
                                            End If
                                    End Select
                                Next
                                ' Turns a missing expression into an empty string. This only
                                ' happens when the member has at least one property; with zero
                                ' properties, MemberExpression stays Nothing.
                                If MyStartMember.MemberExpression Is Nothing Then
                                    MyStartMember.MemberExpression = ""
                                End If

                                Dim LevelTmp As Level = Me
                                If LevelTmp.LevelProperties.Count > 0 Then
                                    For MemberPropertyItemsCount As Integer = 0 To LevelTmp.LevelProperties.Count - 1
                                        Dim NewMemberProperty As New MemberProperty(MyStartMember)
                                        Dim tmpUniqueName As String = ""
                                        ' The expected property name is this level's UniqueName, a
                                        ' dot and the bracketed property name. For example, level
                                        ' [Product].[Category] with property Color gives
                                        ' [Product].[Category].[Color]. The property name is not
                                        ' escaped.
                                        tmpUniqueName += UniqueName & "."
                                        tmpUniqueName += "[" & LevelTmp.LevelProperties(MemberPropertyItemsCount).Name & "]"
                                        NewMemberProperty.UniqueName = tmpUniqueName
                                        NewMemberProperty.Name = LevelTmp.LevelProperties(MemberPropertyItemsCount).Name
                                        ' A server property matches either the fully qualified
                                        ' form or the bare level property name.
                                        For Each MyProperty As Microsoft.AnalysisServices.AdomdClient.Property In ThisMember.Properties
                                            Dim PropertyStringHandler As String = MyProperty.Name
                                            If PropertyStringHandler = NewMemberProperty.UniqueName Then
                                                If Not MyProperty.Value Is Nothing AndAlso Not IsDBNull(MyProperty.Value) Then
                                                    ' The display name is the text after the last "].[",
                                                    ' with closing brackets removed. For example, in
                                                    ' "[Product].[Category].[Color]", Mid starts just
                                                    ' after that separator and gives "Color]", which
                                                    ' then becomes "Color". A bare "Color" has no
                                                    ' separator, so only brackets are stripped and the
                                                    ' result is again "Color".
                                                    Dim LevelNameIndex As Integer = InStrRev(MyProperty.Name, "].[")
                                                    Dim PropertyName As String
                                                    If LevelNameIndex > 0 Then
                                                        PropertyName = Mid(MyProperty.Name, LevelNameIndex + Len("].["))
                                                    Else
                                                        PropertyName = Replace(MyProperty.Name, "[", "")
                                                    End If
                                                    PropertyName = Replace(PropertyName, "]", "")
                                                    NewMemberProperty.Name = PropertyName
                                                    NewMemberProperty.Value = MyProperty.Value
                                                    ' The same NewMemberProperty instance is reused. If
                                                    ' both the qualified and the bare name appear with
                                                    ' values, the instance is passed to
                                                    ' AddCustomMemberProperty twice and ends up holding
                                                    ' the later value.
                                                    MyStartMember.AddCustomMemberProperty(NewMemberProperty)
                                                End If
                                            ElseIf PropertyStringHandler = NewMemberProperty.Name Then
                                                If Not MyProperty.Value Is Nothing AndAlso Not IsDBNull(MyProperty.Value) Then
                                                    Dim LevelNameIndex As Integer = InStrRev(MyProperty.Name, "].[")
                                                    Dim PropertyName As String
                                                    If LevelNameIndex > 0 Then
                                                        PropertyName = Mid(MyProperty.Name, LevelNameIndex + Len("].["))
                                                    Else
                                                        PropertyName = Replace(MyProperty.Name, "[", "")
                                                    End If
                                                    PropertyName = Replace(PropertyName, "]", "")
                                                    NewMemberProperty.Name = PropertyName
                                                    NewMemberProperty.Value = MyProperty.Value
                                                    MyStartMember.AddCustomMemberProperty(NewMemberProperty)
                                                End If
                                            End If
                                        Next
                                    Next
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                    ' The end member comes from the last position. With exactly two positions,
                    ' this is the second member of the set.
                    ThisMemberPosition = myCellset.Axes(0).Positions(myCellset.Axes(0).Positions.Count - 1)
                    If ThisMemberPosition.Members.Count > 0 Then
                        Dim ThisMember As Microsoft.AnalysisServices.AdomdClient.Member = ThisMemberPosition.Members(0)
                        ' Built the same way as the start member. The only difference is that it
                        ' comes from the last position and goes into MyEndMember.
                        MyEndMember = New Member(Me)
                        MyEndMember.OlapType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapType.Member
                        MyEndMember.Name = ThisMember.Name
                        MyEndMember.UniqueName = ThisMember.UniqueName
                        MyEndMember.MemberCaption = ThisMember.Caption
                        MyEndMember.MemberChildrenCardinality = CInt(ThisMember.ChildCount)
                        If MyEndMember.UniqueName = Heirarchy.DefaultMember Then
                            MyEndMember.MemberDefault = True
                        Else
                            MyEndMember.MemberDefault = False
                        End If
                        'Load Properties
                        Try
                            ThisMember.FetchAllProperties()
                            If ThisMember.Properties.Count > 0 Then
                                For Each MyProperty As Microsoft.AnalysisServices.AdomdClient.Property In ThisMember.Properties
                                    Select Case MyProperty.Name
                                        Case "EXPRESSION"
                                            If Not MyProperty.Value Is Nothing AndAlso Not IsDBNull(MyProperty.Value) Then
                                                MyEndMember.MemberExpression = Replace(CommonRoutines.OptimizeMdxCommand(CStr(MyProperty.Value)), vbCrLf, "")
                                            End If
                                        Case "MEMBER_KEY"
                                            If Not MyProperty.Value Is Nothing AndAlso Not IsDBNull(MyProperty.Value) Then
                                                MyEndMember.MemberKey = CStr(MyProperty.Value)
                                            End If
                                        Case "IS_PLACEHOLDERMEMBER"
                                            If Not MyProperty.Value Is Nothing AndAlso Not IsDBNull(MyProperty.Value) Then
                                                MyEndMember.MemberIsPlaceholder = CBool(MyProperty.Value)
                                            End If
                                        Case "IS_DATAMEMBER"
                                            If Not MyProperty.Value Is Nothing AndAlso Not IsDBNull(MyProperty.Value) Then
                                                MyEndMember.MemberIsData = CBool(MyProperty.Value)
                                            End If
                                    End Select
                                Next
                                ' As for the start member, this runs only when the member has at
                                ' least one property.
                                If MyEndMember.MemberExpression Is Nothing Then
                                    MyEndMember.MemberExpression = ""
                                End If

                                Dim LevelTmp As Level = Me
                                If LevelTmp.LevelProperties.Count > 0 Then
                                    For MemberPropertyItemsCount As Integer = 0 To LevelTmp.LevelProperties.Count - 1
                                        Dim NewMemberProperty As New MemberProperty(MyEndMember)
                                        Dim tmpUniqueName As String = ""
                                        ' UniqueName here is the level's own unique name, not the
                                        ' member's, so both outputs are matched against the same
                                        ' qualified property names.
                                        tmpUniqueName += UniqueName & "."
                                        tmpUniqueName += "[" & LevelTmp.LevelProperties(MemberPropertyItemsCount).Name & "]"
                                        NewMemberProperty.UniqueName = tmpUniqueName
                                        NewMemberProperty.Name = LevelTmp.LevelProperties(MemberPropertyItemsCount).Name
                                        For Each MyProperty As Microsoft.AnalysisServices.AdomdClient.Property In ThisMember.Properties
                                            Dim PropertyStringHandler As String = MyProperty.Name
                                            If PropertyStringHandler = NewMemberProperty.UniqueName Then
                                                If Not MyProperty.Value Is Nothing AndAlso Not IsDBNull(MyProperty.Value) Then
                                                    Dim LevelNameIndex As Integer = InStrRev(MyProperty.Name, "].[")
                                                    Dim PropertyName As String
                                                    If LevelNameIndex > 0 Then
                                                        PropertyName = Mid(MyProperty.Name, LevelNameIndex + Len("].["))
                                                    Else
                                                        PropertyName = Replace(MyProperty.Name, "[", "")
                                                    End If
                                                    PropertyName = Replace(PropertyName, "]", "")
                                                    NewMemberProperty.Name = PropertyName
                                                    NewMemberProperty.Value = MyProperty.Value
                                                    MyEndMember.AddCustomMemberProperty(NewMemberProperty)
                                                End If
                                            ElseIf PropertyStringHandler = NewMemberProperty.Name Then
                                                If Not MyProperty.Value Is Nothing AndAlso Not IsDBNull(MyProperty.Value) Then
                                                    Dim LevelNameIndex As Integer = InStrRev(MyProperty.Name, "].[")
                                                    Dim PropertyName As String
                                                    If LevelNameIndex > 0 Then
                                                        PropertyName = Mid(MyProperty.Name, LevelNameIndex + Len("].["))
                                                    Else
                                                        PropertyName = Replace(MyProperty.Name, "[", "")
                                                    End If
                                                    PropertyName = Replace(PropertyName, "]", "")
                                                    NewMemberProperty.Name = PropertyName
                                                    NewMemberProperty.Value = MyProperty.Value
                                                    MyEndMember.AddCustomMemberProperty(NewMemberProperty)
                                                End If
                                            End If
                                        Next
                                    Next
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Compares names case-insensitively by upper-casing both sides. Default groups are searched
    ''' first, so a default group hides a user group with the same unique name. There is no Try, so
    ''' a Nothing argument or a Nothing list entry throws once a non-empty list is searched. Returns
    ''' Nothing when no group matches.
    ''' </summary>
    Public Function MeasureGroupFromUniqueName(ByVal MeasureGroupUniqueName As String) As CPMeasureGroup
        Dim bhReturn As CPMeasureGroup
        If DefaultMeasureGroups.Count > 0 Then
            For Each bhReturn In DefaultMeasureGroups
                If bhReturn.UniqueName.ToUpper.Equals(MeasureGroupUniqueName.ToUpper) Then
                    Return bhReturn
                End If
            Next
        End If
        If UserMeasureGroups.Count > 0 Then
            For Each bhReturn In UserMeasureGroups
                If bhReturn.UniqueName.ToUpper.Equals(MeasureGroupUniqueName.ToUpper) Then
                    Return bhReturn
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks the measure up first by exact group membership, then by period-suffixed name across
    ''' all groups. Returns Nothing when neither pass finds it. A Nothing group name compares equal
    ''' to an empty string under VB's = operator, so it does not throw at the first check.
    ''' </summary>
    Public Function MeasureFromMeasureGroupUniqueName(ByVal MeasureUniqueName As String, Optional ByVal MeasureGroupUniqueName As String = "[Measures].[MeasuresLevel].[Default Group]") As Measure
        Dim bsReturn As Measure
        Try
            ' The default group name is compared exactly and case-sensitively. When it matches,
            ' the call goes to MeasureFromUniqueName and the group lists are not searched.
            If MeasureGroupUniqueName = "[Measures].[MeasuresLevel].[Default Group]" Then
                Return MeasureFromUniqueName(MeasureUniqueName)
            End If
            ' Default groups take part in the first pass only when the server is not
            ' MSOLAPServer_2000. Group and measure names are compared case-insensitively.
            If Not ServerType = OlapServerType.MSOLAPServer_2000 Then
                Dim bhMeasureGroup As CPMeasureGroup
                If DefaultMeasureGroups.Count > 0 Then
                    For Each bhMeasureGroup In DefaultMeasureGroups
                        If bhMeasureGroup.UniqueName.ToUpper.Equals(MeasureGroupUniqueName.ToUpper) Then
                            If bhMeasureGroup.Measures.Count > 0 Then
                                For Each bsReturn In bhMeasureGroup.Measures
                                    If bsReturn.UniqueName.ToUpper.Equals(MeasureUniqueName.ToUpper) Then
                                        Return bsReturn
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            End If
            ' User groups are searched for every server type. Unlike the default-group search,
            ' these comparisons are case-sensitive and skip Nothing groups.
            If UserMeasureGroups.Count > 0 Then
                For Each bhMeasureGroup As CPMeasureGroup In UserMeasureGroups
                    If Not bhMeasureGroup Is Nothing Then
                        If bhMeasureGroup.UniqueName.Equals(MeasureGroupUniqueName) Then
                            If bhMeasureGroup.Measures.Count > 0 Then
                                For Each bsReturn In bhMeasureGroup.Measures
                                    If bsReturn.UniqueName.Equals(MeasureUniqueName) Then
                                        Return bsReturn
                                    End If
                                Next
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

        ' Second pass, reached when the first pass found nothing or threw. The requested group
        ' name is ignored here, and every measure in every group is tested against its name with
        ' one of eight Sum or Avg period suffixes. For example, measure Sales and the input
        ' "[measures].[sales (avg-mtd)]" both upper-case to "[MEASURES].[SALES (AVG-MTD)]", which
        ' selects the "Average monthly values" call.
        Try
            If DefaultMeasureGroups.Count > 0 Then
                For Each bhMeasureGroup As CPMeasureGroup In DefaultMeasureGroups
                    If Not bhMeasureGroup Is Nothing Then
                        If bhMeasureGroup.Measures.Count > 0 Then
                            For Each bsReturn In bhMeasureGroup.Measures
                                If MeasureUniqueName.ToUpper.Equals(("[Measures].[" & bsReturn.Name & " (Sum-YTD)]").ToUpper) Then
                                    ' Calls the measure's default parameterized member with a
                                    ' descriptive text and seven empty strings. Its result, not
                                    ' the base measure, is returned.
                                    Return bsReturn("Accumulated annual values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & bsReturn.Name & " (Sum-QTD)]").ToUpper) Then
                                    Return bsReturn("Accumulated quarterly values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & bsReturn.Name & " (Sum-MTD)]").ToUpper) Then
                                    Return bsReturn("Accumulated monthly values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & bsReturn.Name & " (Sum-WTD)]").ToUpper) Then
                                    Return bsReturn("Accumulated weekly values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & bsReturn.Name & " (Avg-YTD)]").ToUpper) Then
                                    Return bsReturn("Average annual values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & bsReturn.Name & " (Avg-QTD)]").ToUpper) Then
                                    Return bsReturn("Average quarterly values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & bsReturn.Name & " (Avg-MTD)]").ToUpper) Then
                                    Return bsReturn("Average monthly values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & bsReturn.Name & " (Avg-WTD)]").ToUpper) Then
                                    Return bsReturn("Average weekly values", "", "", "", "", "", "", "")
                                End If
                            Next
                        End If
                    End If
                Next
            End If
            ' Same suffix matching over user groups. Because default groups are tried first, a
            ' default measure with the same base name takes precedence.
            If UserMeasureGroups.Count > 0 Then
                For Each bhMeasureGroup As CPMeasureGroup In UserMeasureGroups
                    If Not bhMeasureGroup Is Nothing Then
                        If bhMeasureGroup.Measures.Count > 0 Then
                            For Each bsReturn In bhMeasureGroup.Measures
                                If MeasureUniqueName.ToUpper.Equals(("[Measures].[" & bsReturn.Name & " (Sum-YTD)]").ToUpper) Then
                                    Return bsReturn("Accumulated annual values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & bsReturn.Name & " (Sum-QTD)]").ToUpper) Then
                                    Return bsReturn("Accumulated quarterly values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & bsReturn.Name & " (Sum-MTD)]").ToUpper) Then
                                    Return bsReturn("Accumulated monthly values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & bsReturn.Name & " (Sum-WTD)]").ToUpper) Then
                                    Return bsReturn("Accumulated weekly values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & bsReturn.Name & " (Avg-YTD)]").ToUpper) Then
                                    Return bsReturn("Average annual values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & bsReturn.Name & " (Avg-QTD)]").ToUpper) Then
                                    Return bsReturn("Average quarterly values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & bsReturn.Name & " (Avg-MTD)]").ToUpper) Then
                                    Return bsReturn("Average monthly values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & bsReturn.Name & " (Avg-WTD)]").ToUpper) Then
                                    Return bsReturn("Average weekly values", "", "", "", "", "", "", "")
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
        Finally
            ' Clearing the local variable does not change the result, because a VB Return has
            ' already captured its value before Finally runs.
            bsReturn = Nothing
        End Try
        ' Reached when no pass matches, or when an exception in the second pass was swallowed.
        Return Nothing
    End Function
#End Region

End Class
