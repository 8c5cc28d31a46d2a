' Extends Cube with member lookups that run MDX against the cube, and with helpers that map an
' ADOMD member back to this library's level, hierarchy and dimension objects. GetMembers and
' IsMemberAncestor both go through ExecuteCellSet and read the returned CellSet: the first walks
' the positions of one axis, the second reads a single computed cell. Every GetParent helper
' resolves the member's LevelName through LevelFromUniqueName and then reads upward from that
' level, returning Nothing or an empty string when a link is missing. RemoveInnerQueryGroup
' unregisters a group with the registered client before dropping it from the cube's own list.
Imports GarroTix.Connectors.MSOlap80.Common
Imports GarroTix.Connectors.MSOlap80.DataAccess
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.DBTables
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports VB = Microsoft.VisualBasic
Imports GarroTix.Connectors.MSOlap80.Common.Extensions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Enums
Imports AdomdMember = Microsoft.AnalysisServices.AdomdClient.Member

Partial Public Class Cube
    Inherits BaseOlapElement
    Implements ILocalization

    ''' <summary>
    ''' Returns True only when the registered client accepts the unregistration. The local list is
    ''' then searched case-insensitively by name and the first match is removed, and a group missing
    ''' from the local list still counts as success. Any exception is swallowed and reported as
    ''' False.
    ''' </summary>
    Public Function RemoveInnerQueryGroup(ByRef MyItem As CPInnerQueryGroup) As Boolean
        Try
            If Client Is Nothing Then Return False
            If Client.RegisteredClient Is Nothing Then Return False
            If Client.RegisteredClient.UnRegisteredInnerQueryGroup(MyItem) = True Then
                'unregister
                If CPInnerQueryGroups.Count > 0 Then
                    Dim i As Integer
                    Dim bIsFound As Boolean = False
                    ' Exit For leaves i on the matching index; without a match i ends one past the
                    ' last item, which is why the removal is guarded by bIsFound.
                    For i = 0 To mvarCPInnerQueryGroups.Count - 1
                        If mvarCPInnerQueryGroups.Item(i).Name.ToUpper.Equals(MyItem.Name.ToUpper) Then
                            bIsFound = True
                            Exit For
                        End If
                    Next
                    If bIsFound = True Then
                        mvarCPInnerQueryGroups.Remove(mvarCPInnerQueryGroups.Item(i))
                    End If
                End If
                Return True
            End If
            Return False
        Catch ex As System.Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing, not an empty list, when the cellset, its axes or the positions are absent,
    ''' or when axisIx is not below the axis count. A list with no items means the axis was present
    ''' but empty. Members come out in position order, one entry per member of each tuple, so an
    ''' axis holding a crossjoin of two hierarchies yields two entries per position.
    ''' </summary>
    Public Function GetMembers(ByVal mdx As String, Optional ByVal axisIx As Integer = 0) As List(Of IBaseOlapElement)
        Dim oRet As List(Of IBaseOlapElement) = Nothing
        Dim lvl As Level
        Dim mbr As Member
        Dim ocellset As CellSet
        Dim apPos As Position
        Dim apMem As AdomdMember
        ' Callers may pass the query on one line with | as the line break; every | becomes CRLF,
        ' so a literal | inside the MDX is replaced too.
        mdx = VB.Replace(mdx, "|", vbCrLf)
        ocellset = ExecuteCellSet(mdx, Nothing)
        If ocellset IsNot Nothing Then
            If ocellset.Axes IsNot Nothing Then
                If ocellset.Axes.Count > axisIx Then
                    If ocellset.Axes.Item(axisIx).Positions IsNot Nothing Then
                        oRet = New List(Of IBaseOlapElement)
                        For Each apPos In ocellset.Axes.Item(axisIx).Positions
                            For Each apMem In apPos.Members
                                lvl = LevelFromUniqueName(apMem.LevelName)
                                ' For Oracle-backed levels the member is built from the level
                                ' alone and keeps no ADOMD member; for other servers apMem is
                                ' passed to the constructor.
                                If lvl.ServerType = OlapServerType.ORACLE Then
                                    mbr = New Member(lvl)
                                    mbr.UniqueName = apMem.UniqueName
                                Else
                                    mbr = New Member(lvl, apMem)
                                End If
                                mbr.OlapType = OlapType.Member
                                mbr.Name = apMem.Name
                                mbr.UniqueName = apMem.UniqueName
                                mbr.MemberCaption = apMem.Caption
                                ' ADOMD reports ChildCount as a Long; CInt raises an overflow if
                                ' the count exceeds the Integer range.
                                mbr.MemberChildrenCardinality = CInt(apMem.ChildCount)
                                oRet.Add(mbr)
                            Next
                        Next
                    End If
                End If
            End If
        End If
        Return oRet
    End Function

    ''' <summary>
    ''' Both arguments are pasted into the MDX as written, so they must be member expressions such
    ''' as unique names. The query defines a calculated measure A that is 1 when the first member is
    ''' an ancestor of the second and 0 otherwise: [Geo].[Europe] against [Geo].[Europe].[France]
    ''' gives 1 and therefore True. The result is True only if the first cell's formatted text is
    ''' exactly "1".
    ''' </summary>
    Public Function IsMemberAncestor(ByVal Is_Member_1_Ancestor As String, _
                                    ByVal Of_Member_2 As String) As Boolean
        Dim cellset As CellSet
        Dim mdx As String = ""

        mdx = "WITH" & vbCrLf
        mdx = mdx & "MEMBER" & vbCrLf
        mdx = mdx & "[Measures].A" & vbCrLf
        mdx = mdx & "AS" & vbCrLf
        ' The single quotes wrap the calculated member's expression, the quoted form MDX accepts
        ' after WITH MEMBER ... AS.
        mdx = mdx & "' iif (" & vbCrLf
        mdx = mdx & "IsAncestor" & vbCrLf
        mdx = mdx & "(" & vbCrLf
        mdx = mdx & Is_Member_1_Ancestor & vbCrLf
        mdx = mdx & "," & vbCrLf
        mdx = mdx & Of_Member_2 & vbCrLf
        mdx = mdx & "  )         ,1,0     ) '" & vbCrLf
        mdx = mdx & "SELECT" & vbCrLf
        mdx = mdx & " [Measures].A " & vbCrLf
        mdx = mdx & "ON AXIS(0)" & vbCrLf
        ' The cube's Name goes inside brackets, so it is used as a plain identifier.
        mdx = mdx & "FROM [" & Name & "]"
        cellset = ExecuteCellSet(mdx, Nothing)
        If cellset IsNot Nothing Then
            If cellset.Axes IsNot Nothing Then
                If cellset.Cells IsNot Nothing AndAlso cellset.Cells.Count > 0 Then
                    If cellset.Cells(0) IsNot Nothing AndAlso cellset.Cells(0).FormattedValue = "1" Then
                        cellset = Nothing
                        Return True
                    End If
                    cellset = Nothing
                End If
            End If
        End If
        ' A missing cellset, no cells, or any text other than "1", such as an empty or error cell,
        ' all end here as False.
        Return False
    End Function

    ''' <summary>
    ''' Whatever LevelFromUniqueName returns for the member's LevelName, including Nothing, is
    ''' passed straight through.
    ''' </summary>
    Public Function GetParentLevel(ByRef MyAdomdMember As AdomdMember) As Level
        Dim oRet As Level = Nothing
        oRet = LevelFromUniqueName(MyAdomdMember.LevelName)
        Return oRet
    End Function

    Public Function GetParentHeirarchy(ByRef MyAdomdMember As AdomdMember) As Heirarchy
        Dim oRet As Level = Nothing
        oRet = LevelFromUniqueName(MyAdomdMember.LevelName)
        If oRet Is Nothing Then
            Return Nothing
        Else
            Return oRet.Heirarchy
        End If
    End Function

    Public Function GetParentDimension(ByRef MyAdomdMember As AdomdMember) As Dimension
        Dim oRet As Level = Nothing
        oRet = LevelFromUniqueName(MyAdomdMember.LevelName)
        If oRet Is Nothing Then
            Return Nothing
        Else
            Return oRet.Dimension
        End If
    End Function

    Public Function GetParentHeirarchyUniqueName(ByRef MyAdomdMember As AdomdMember) As String
        Dim oRet As Level = Nothing
        oRet = LevelFromUniqueName(MyAdomdMember.LevelName)
        If oRet Is Nothing Then
            Return String.Empty
        End If
        If oRet.Heirarchy Is Nothing Then Return String.Empty
        Return oRet.Heirarchy.UniqueName
    End Function

    Public Function GetParentHeirarchyName(ByRef MyAdomdMember As AdomdMember) As String
        Dim oRet As Level = Nothing
        oRet = LevelFromUniqueName(MyAdomdMember.LevelName)
        If oRet Is Nothing Then
            Return String.Empty
        End If
        If oRet.Heirarchy Is Nothing Then Return String.Empty
        Return oRet.Heirarchy.Name
    End Function

    ''' <summary>
    ''' An empty hierarchy caption falls back to the hierarchy name.
    ''' </summary>
    Public Function GetParentHeirarchyCaption(ByRef MyAdomdMember As AdomdMember) As String
        Dim oRet As Level = Nothing
        oRet = LevelFromUniqueName(MyAdomdMember.LevelName)
        If oRet Is Nothing Then
            Return String.Empty
        End If
        If oRet.Heirarchy Is Nothing Then Return String.Empty
        If oRet.Heirarchy.Caption = "" Then
            Return oRet.Heirarchy.Name
        Else
            Return oRet.Heirarchy.Caption
        End If
    End Function

    ''' <summary>
    ''' The hierarchy is checked as well as the dimension, so a level that has a dimension but no
    ''' hierarchy still yields an empty string.
    ''' </summary>
    Public Function GetParentDimensionUniqueName(ByRef MyAdomdMember As AdomdMember) As String
        Dim oRet As Level = Nothing
        oRet = LevelFromUniqueName(MyAdomdMember.LevelName)
        If oRet Is Nothing Then
            Return String.Empty
        End If
        If oRet.Heirarchy Is Nothing Then Return String.Empty
        If oRet.Dimension Is Nothing Then Return String.Empty
        Return oRet.Dimension.UniqueName
    End Function

    ''' <summary>
    ''' Applies the same three checks as GetParentDimensionUniqueName, then returns the name
    ''' instead.
    ''' </summary>
    Public Function GetParentDimensionName(ByRef MyAdomdMember As AdomdMember) As String
        Dim oRet As Level = Nothing
        oRet = LevelFromUniqueName(MyAdomdMember.LevelName)
        If oRet Is Nothing Then
            Return String.Empty
        End If
        If oRet.Heirarchy Is Nothing Then Return String.Empty
        If oRet.Dimension Is Nothing Then Return String.Empty
        Return oRet.Dimension.Name
    End Function

    Public Function GetParentLevelUniqueName(ByRef MyAdomdMember As AdomdMember) As String
        Dim oRet As Level = Nothing
        oRet = LevelFromUniqueName(MyAdomdMember.LevelName)
        If oRet Is Nothing Then
            Return String.Empty
        End If
        Return oRet.UniqueName
    End Function

    ''' <summary>
    ''' Unlike GetParentHeirarchyCaption, this makes no fallback to the name when the caption is
    ''' empty.
    ''' </summary>
    Public Function GetParentLevelCaption(ByRef MyAdomdMember As AdomdMember) As String
        Dim oRet As Level = Nothing
        oRet = LevelFromUniqueName(MyAdomdMember.LevelName)
        If oRet Is Nothing Then
            Return ""
        End If
        Return oRet.Caption
    End Function

End Class
