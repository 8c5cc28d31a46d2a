' Builds a hierarchy's default pivot-table selections as nested dictionaries, mapping each level
' name to member names and their status strings. One function seeds only the hierarchy's
' all-member, marked "active" under its first level, with both keys upper-cased. The other parses
' the hierarchy's PivotTableString into the same level-to-member-to-status shape by splitting on
' level, member-list, member and status separators. Both swallow any exception and return whatever
' was built before it.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.Definitions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Shared

Partial Public Class ParserDesigner

#Region "Configure UserPreferences for Pivot Table default structure "

    Private Function GeneratePivotBaseElement(ByVal h As Server.Heirarchy) As Dictionary(Of String, Dictionary(Of String, String))

        Dim tempOption As String = ""
        Dim Key, catalog As String
        Dim H_index As Integer
        Dim stkey As String = ""
        Key = ""
        catalog = ""
        H_index = 0
        Key = h.UniqueName

        ' MainConditions starts empty on each call, so the block below always runs, and only
        ' Values1 leaves the function.
        Dim MainConditions As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))

        Dim Values1 As New Dictionary(Of String, Dictionary(Of String, String))
        Dim Values2 As New Dictionary(Of String, String)
        Try
            If Not MainConditions.ContainsKey(h.UniqueName.ToUpper) Then
                Values1 = New Dictionary(Of String, Dictionary(Of String, String))
                Values2 = New Dictionary(Of String, String)
                Values2.Add(h.AllMember.ToUpper, "active")
                ' A hierarchy with no levels, or a null all-member name at the line above, throws
                ' here, and the caught exception leaves Values1 as the fresh empty dictionary.
                Values1.Add(h.Levels.Item(0).UniqueName.ToUpper, Values2)
                MainConditions.Add(h.UniqueName.ToUpper, Values1)


            End If
        Catch ex As Exception
        End Try
        Return Values1
    End Function
    ' Generate Pivot Table using "||L€L||", "||MS€MS||", "||M€M||", "||status€||" separators
    Private Function GeneratePivotFromString(ByVal h As Server.Heirarchy) As Dictionary(Of String, Dictionary(Of String, String))
        Dim Key, catalog As String
        Dim H_index As Integer
        Dim Parent As Dictionary(Of String, Dictionary(Of String, String)) = New Dictionary(Of String, Dictionary(Of String, String))
        Dim ParentMembers As Dictionary(Of String, Dictionary(Of String, String))
        ParentMembers = New Dictionary(Of String, Dictionary(Of String, String))
        Dim Values As New Dictionary(Of String, String)
        Key = ""
        catalog = ""
        H_index = 0
        Key = h.UniqueName

        Dim memberString As String
        Dim StringElements, LevelElements, MemberElements, Membervaluepair As String()
        Try
            ' Get Default Pivot datasource template from h.PivotTableString to construct the level/member patterns
            memberString = h.PivotTableString

            ' split by level
            StringElements = Split(memberString, "||L€L||")

            ' Split never returns an empty array, so this holds even for an empty string; blank
            ' pieces are filtered out in the loop instead.
            If StringElements.Length > 0 Then

                ParentMembers = New Dictionary(Of String, Dictionary(Of String, String))
                For Each SE In StringElements
                    If String.IsNullOrEmpty(SE) Then
                        Continue For
                    End If
                    ' Only the first two pieces are used, so text after a second member-list
                    ' separator is ignored.
                    LevelElements = Split(SE, "||MS€MS||")
                    ' get first item -  Level Name and hold first position Level Name
                    If LevelElements.Length > 1 Then
                        Values = New Dictionary(Of String, String)
                        ' A level with no member-list separator is skipped.
                        MemberElements = Split(LevelElements(1), "||M€M||")
                        For Each MemberItem In MemberElements
                            If String.IsNullOrEmpty(MemberItem) Then
                                Continue For
                            End If
                            Membervaluepair = Split(MemberItem, "||status€||")
                            ' A repeated member, or a member without a status separator, is
                            ' skipped; keys keep their stored case.
                            If Membervaluepair.Length > 1 AndAlso Not Values.ContainsKey(Membervaluepair(0)) Then
                                ' For example, "a||status€||on" stores "a" with status "on", and
                                ' any later status pieces are dropped.
                                Values.Add(Membervaluepair(0), Membervaluepair(1))
                            End If
                        Next
                        ' A repeated level name throws here, so the result keeps only the levels
                        ' parsed before it.
                        ParentMembers.Add(LevelElements(0), Values)
                    End If
                Next
            End If

        Catch ex As Exception
        End Try

        Return ParentMembers

    End Function

#End Region


End Class
