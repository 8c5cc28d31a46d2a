' Compares the WHERE slicers of two query results on OLAP cubes and turns them into MDX text
' fragments. ExtractWhereClauses and ParseWhereMembers both walk the filter axis of a result's
' CellSet and keep only members whose hierarchy has a known default member that they differ from.
' ParseWhereMembers merges source and destination slicers into one parser collection, from which
' ParserDesigner builds the WHERE clause and any WITH command. IsCubeSame checks that two results
' target the same server, database and cube. GetIntersectSet and GetDifferenceSet combine two
' lists of unique names into one string joined by ",|".
Imports GarroTix.Strings
Imports GarroTix.Utility.Documents
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDashboardSource
    Inherits Global.GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource
    Implements ISavableDocument

#Region "Parte Web Trial"


#Region "Compare Trial"

#Region "Utility"

    ''' <summary>
    ''' Fills MyMembers with the unique names of the non-default slicer members of one result. The
    ''' results are appended to whatever the list already holds. A missing cube, CellSet or filter
    ''' axis leaves the list unchanged. Any exception is swallowed, so the list may be only partly
    ''' filled.
    ''' </summary>
    Private Sub ExtractWhereClauses(ByRef myQueryTableResult As QueryTableResult, ByRef MyMembers As CPStrings)

        Dim WherePosition As Microsoft.AnalysisServices.AdomdClient.Position
        Dim WhereMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim SelectedCubeLevel As AdomdInterop.Server.Level

        Dim DefaultMember As String

        ' MyMembers is ByRef, so a list created here is handed back to the caller.
        If MyMembers Is Nothing Then
            MyMembers = New CPStrings
        End If

        DefaultMember = ""
        Try
            If myQueryTableResult.SelectedCube Is Nothing Then
                Exit Sub
            End If

            If myQueryTableResult.CellSet Is Nothing Then
                Exit Sub
            End If

            If myQueryTableResult.CellSet.FilterAxis Is Nothing Then
                Exit Sub
            End If

            For Each WherePosition In myQueryTableResult.CellSet.FilterAxis.Positions
                For Each WhereMember In WherePosition.Members

                    ' Members whose level cannot be resolved in the selected cube are skipped
                    ' silently.
                    SelectedCubeLevel = myQueryTableResult.SelectedCube.LevelFromUniqueName(WhereMember.LevelName)

                    If SelectedCubeLevel Is Nothing = False Then

                        DefaultMember = ""
                        DefaultMember = SelectedCubeLevel.Heirarchy.DefaultMember

                        ' A hierarchy with an empty default member is skipped entirely, even if
                        ' the member is not a default. For example, with default "[Time].[All]",
                        ' the slicer member "[Time].[2020]" is kept and "[Time].[All]" is dropped.
                        If DefaultMember <> "" Then
                            If WhereMember.UniqueName.Equals(DefaultMember) = False Then
                                MyMembers.Add(WhereMember.UniqueName)
                            End If
                        End If

                    End If

                Next
            Next


        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Builds MDX from the slicers of both results. MyWhereCommand receives the WHERE clause.
    ''' MyWithMember is set only when the designer reports filter members, and otherwise keeps the
    ''' caller's value. Each result is parsed in its own Try block, so a failure or missing data on
    ''' the source side still lets the destination side and the final build run.
    ''' </summary>
    Private Sub ParseWhereMembers(ByRef MySourceQueryTableResult As QueryTableResult, ByRef MyDestinationQueryTableResult As QueryTableResult, ByRef MyWhereCommand As String, ByRef MyWithMember As String)

        Dim WherePosition As Microsoft.AnalysisServices.AdomdClient.Position
        Dim WhereMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim SelectedCubeLevel As AdomdInterop.Server.Level
        Dim ParserMember As AdomdInterop.Server.Member
        Dim ParserObject As ParserObject

        Dim DefaultMember As String

        ' One collection gathers members from both results, so the WHERE clause covers the source
        ' and destination slicers together.
        Dim sourceParserObjects As New ParserObjects(True, True)

        DefaultMember = ""
        Try

            ' GoTo is used instead of Exit Sub so that a source without a usable cube still
            ' contributes nothing but does not stop the destination pass.
            If MySourceQueryTableResult.SelectedCube Is Nothing Then
                GoTo ParseDestination
            End If

            If MySourceQueryTableResult.CellSet Is Nothing Then
                GoTo ParseDestination
            End If

            If MySourceQueryTableResult.CellSet.FilterAxis Is Nothing Then
                GoTo ParseDestination
            End If

            For Each WherePosition In MySourceQueryTableResult.CellSet.FilterAxis.Positions
                For Each WhereMember In WherePosition.Members

                    SelectedCubeLevel = MySourceQueryTableResult.SelectedCube.LevelFromUniqueName(WhereMember.LevelName)

                    If SelectedCubeLevel Is Nothing = False Then

                        DefaultMember = ""
                        DefaultMember = SelectedCubeLevel.Heirarchy.DefaultMember

                        If DefaultMember <> "" Then
                            If WhereMember.UniqueName.Equals(DefaultMember) = False Then

                                ' The parser member copies the name, unique name, caption and
                                ' child count from the ADOMD member, and is tied to the resolved
                                ' cube level.
                                ParserMember = New AdomdInterop.Server.Member(SelectedCubeLevel, WhereMember)
                                ParserMember.OlapType = AdomdInterop.Server.OlapType.Members
                                ParserMember.Name = WhereMember.Name
                                ParserMember.UniqueName = WhereMember.UniqueName
                                ParserMember.MemberCaption = WhereMember.Caption
                                ParserMember.MemberChildrenCardinality = WhereMember.ChildCount

                                ParserObject = New ParserObject(ParserMember)
                                ' Only objects the parser accepts as valid are added. Others are
                                ' dropped without notice.
                                If ParserObject.IsValidObject = True Then
                                    sourceParserObjects.Add(ParserObject)
                                End If

                            End If
                        End If

                    End If

                Next
            Next


        Catch ex As Exception

        End Try

' The destination pass repeats the source filtering exactly, but its jumps lead to the build step.
ParseDestination:
        Try

            If MyDestinationQueryTableResult.SelectedCube Is Nothing Then
                GoTo ParseParserObjects
            End If

            If MyDestinationQueryTableResult.CellSet Is Nothing Then
                GoTo ParseParserObjects
            End If

            If MyDestinationQueryTableResult.CellSet.FilterAxis Is Nothing Then
                GoTo ParseParserObjects
            End If

            For Each WherePosition In MyDestinationQueryTableResult.CellSet.FilterAxis.Positions
                For Each WhereMember In WherePosition.Members

                    SelectedCubeLevel = MyDestinationQueryTableResult.SelectedCube.LevelFromUniqueName(WhereMember.LevelName)

                    If SelectedCubeLevel Is Nothing = False Then

                        DefaultMember = ""
                        DefaultMember = SelectedCubeLevel.Heirarchy.DefaultMember

                        If DefaultMember <> "" Then
                            If WhereMember.UniqueName.Equals(DefaultMember) = False Then

                                ParserMember = New AdomdInterop.Server.Member(SelectedCubeLevel, WhereMember)
                                ParserMember.OlapType = AdomdInterop.Server.OlapType.Members
                                ParserMember.Name = WhereMember.Name
                                ParserMember.UniqueName = WhereMember.UniqueName
                                ParserMember.MemberCaption = WhereMember.Caption
                                ParserMember.MemberChildrenCardinality = WhereMember.ChildCount

                                ParserObject = New ParserObject(ParserMember)
                                If ParserObject.IsValidObject = True Then
                                    ' Destination members go into the same sourceParserObjects
                                    ' collection as the source ones.
                                    sourceParserObjects.Add(ParserObject)
                                End If

                            End If
                        End If

                    End If

                Next
            Next

        Catch ex As Exception

        End Try

' This point is reached after both passes, whether they finished, were skipped or threw.
ParseParserObjects:
        Try


            If sourceParserObjects.Count < 0 Then
                Exit Sub
            End If

            Dim ParserDesigner As New ParserDesigner(True, True)
            Dim FilterMembers As ParserFilterMembers

            Dim filterMember As AdomdInterop.Parser.ParserFilterMember


            ' WhereClause is called even when no members were collected, so MyWhereCommand is
            ' always overwritten once this step is reached.
            MyWhereCommand = ParserDesigner.WhereClause(sourceParserObjects, True)


            ' The designer's filter members are copied into a new collection, which is then passed
            ' to GetFilterWithCommand.
            FilterMembers = New ParserFilterMembers

            If Not ParserDesigner.ParserFilterMembers Is Nothing Then
                If ParserDesigner.ParserFilterMembers.Count > 0 Then
                    For Each filterMember In ParserDesigner.ParserFilterMembers
                        FilterMembers.Add(filterMember)
                    Next
                End If
            End If

            ' The WITH command is requested only when at least one filter member exists, so an
            ' empty set leaves MyWithMember as passed in.
            If FilterMembers Is Nothing = False Then
                If FilterMembers.Count > 0 Then
                    MyWithMember = ParserDesigner.GetFilterWithCommand(FilterMembers)
                End If
            End If

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Returns True only when both results have a selected cube and they share the server network
    ''' name, database name and cube name. A null cube or any exception gives False.
    ''' </summary>
    Private Function IsCubeSame(ByRef MySourceQueryTableResult As QueryTableResult, ByRef MyDestQueryTableResult As QueryTableResult) As Boolean

        Try

            If MySourceQueryTableResult.SelectedCube Is Nothing Then
                Return False
            End If

            If MyDestQueryTableResult.SelectedCube Is Nothing Then
                Return False
            End If

            ' Each name is compared after ToUpper, so "Sales" and "SALES" count as the same.
            If MySourceQueryTableResult.SelectedCube.Server.NetworkName.ToUpper.Equals(MyDestQueryTableResult.SelectedCube.Server.NetworkName.ToUpper) = False Then
                Return False
            End If

            If MySourceQueryTableResult.SelectedCube.Database.Name.ToUpper.Equals(MyDestQueryTableResult.SelectedCube.Database.Name.ToUpper) = False Then
                Return False
            End If

            If MySourceQueryTableResult.SelectedCube.Name.ToUpper.Equals(MyDestQueryTableResult.SelectedCube.Name.ToUpper) = False Then
                Return False
            End If

            Return True

        Catch ex As Exception

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Returns the source members that also appear in the destination, in source order, joined by
    ''' ",|". For example, source {A,B,C} and destination {C,A} give "A,|C". If nothing matches, the
    ''' result is "".
    ''' </summary>
    Private Function GetIntersectSet(ByRef MySourceMembers As CPStrings, ByRef MyDestMembers As CPStrings) As String

        Dim MyIntersectMembers As New CPStrings
        Dim i, j As Integer
        Dim NewMemberCommand As String

        NewMemberCommand = ""

        For i = 0 To MySourceMembers.Count - 1

            For j = 0 To MyDestMembers.Count - 1

                ' Exit For stops at the first match, so each source entry is added at most once. A
                ' duplicate inside the source, however, is added once for each time it occurs.
                If MySourceMembers(i).Equals(MyDestMembers(j)) = True Then
                    MyIntersectMembers.Add(MySourceMembers(i))
                    Exit For
                End If

            Next

        Next


        If MyIntersectMembers.Count > 0 Then

            For i = 0 To MyIntersectMembers.Count - 1

                ' The separator goes before every item except the first, so there is no leading or
                ' trailing ",|".
                If NewMemberCommand <> "" Then
                    NewMemberCommand = NewMemberCommand + ",|"
                End If

                NewMemberCommand = NewMemberCommand + MyIntersectMembers(i)
            Next

            Return NewMemberCommand
        Else
            Return NewMemberCommand
        End If


    End Function

    ''' <summary>
    ''' Returns the source members that are absent from the destination, in source order, joined by
    ''' ",|". For example, {A,B,C} minus {C} gives "A,|B". An empty destination returns every source
    ''' member.
    ''' </summary>
    Private Function GetDifferenceSet(ByRef MySourceMembers As CPStrings, ByRef MyDestMembers As CPStrings) As String

        Dim MyIntersectMembers As New CPStrings
        Dim i, j As Integer
        Dim NewMemberCommand As String
        Dim IsMemberIncluded As Boolean

        NewMemberCommand = ""
        IsMemberIncluded = False


        For i = 0 To MySourceMembers.Count - 1

            ' The flag is reset for each source member. Otherwise a match found for an earlier
            ' member would hide later ones.
            IsMemberIncluded = False

            For j = 0 To MyDestMembers.Count - 1

                If MySourceMembers(i).Equals(MyDestMembers(j)) = True Then
                    IsMemberIncluded = True
                    Exit For
                End If

            Next

            ' The member is added only after the whole destination list has been scanned without
            ' finding it.
            If IsMemberIncluded = False Then
                MyIntersectMembers.Add(MySourceMembers(i))
            End If

        Next


        If MyIntersectMembers.Count > 0 Then

            For i = 0 To MyIntersectMembers.Count - 1

                If NewMemberCommand <> "" Then
                    NewMemberCommand = NewMemberCommand + ",|"
                End If

                NewMemberCommand = NewMemberCommand + MyIntersectMembers(i)
            Next

            Return NewMemberCommand
        Else
            Return NewMemberCommand
        End If


    End Function

#End Region

#End Region


#End Region

End Class
End Namespace
