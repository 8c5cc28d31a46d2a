''' <summary>
''' Builds the set text of an axis from member collections: one braced set per collection, the
''' sets cross-joined with "*". Pieces are separated by "|" like the other MDX builders of the
''' query context; OptimizeMdxCommand turns them into plain text.
''' </summary>
Public Class MdxBuilderRoutines

    Public Shared Function BuildMdx(ByVal MyMemberCollections As List(Of QueryTableParserMembers)) As String
        Dim MySets As New List(Of String)
        For Each MyMembers As QueryTableParserMembers In MyMemberCollections
            If MyMembers.Count > 0 Then MySets.Add(MyMembers.GetHeirarchyCommand(True))
        Next
        Return JoinSets(MySets)
    End Function

    ''' <summary>
    ''' As above, with MyCellMember replaced by its descendants at MyLevel.
    ''' </summary>
    Public Shared Function BuildMdx(ByVal MyMemberCollections As List(Of QueryTableParserMembers), ByVal MyCellMember As QueryTableParserMember, ByVal MyLevel As Server.Level) As String
        Dim MySets As New List(Of String)
        For Each MyMembers As QueryTableParserMembers In MyMemberCollections
            If MyMembers.Count > 0 Then MySets.Add("{|" & MyMembers.GetHeirarchyCommand(MyCellMember, MyLevel) & "}")
        Next
        Return JoinSets(MySets)
    End Function

    Public Shared Function BuildMdx(ByVal MyMemberCollections As List(Of QueryAdomdCellMembers)) As String
        Dim MySets As New List(Of String)
        For Each MyMembers As QueryAdomdCellMembers In MyMemberCollections
            Dim MyNames As New List(Of String)
            For Each MyMember As Microsoft.AnalysisServices.AdomdClient.Member In MyMembers
                MyNames.Add(MyMember.UniqueName)
            Next
            If MyNames.Count > 0 Then MySets.Add("{|" & String.Join(",|", MyNames) & "|}")
        Next
        Return JoinSets(MySets)
    End Function

    Private Shared Function JoinSets(ByVal MySets As List(Of String)) As String
        Return String.Join(" *|", MySets)
    End Function

End Class

Partial Public Class CommonRoutines

    ''' <summary>
    ''' A value as MDX text: full precision, "." as the decimal mark whatever the culture.
    ''' </summary>
    Public Shared Function GetStringFromDouble1(ByVal MyValue As Double) As String
        Return MyValue.ToString("R", System.Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
