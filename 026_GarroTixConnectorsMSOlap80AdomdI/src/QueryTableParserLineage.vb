' Turns the members of a query axis into per-level entries for a table grid. A
' QueryTableParserHeirarchy wraps one server hierarchy and holds two lists: the levels found on
' the axis, in a QueryTableParserLevels list, and the axis members, in a QueryTableParserMembers
' list. Its ArrangeMembers first sorts the levels by depth and drops depth 0 unless the
' hierarchy's default member differs from its All member. It then hands the whole member list to
' each remaining level. Each level cuts every member's unique name into bracketed keys and keeps a
' clone of the member, captioned with the key at its own depth. QueryTableParserMember also
' derives parent names, captions and a tooltip from a member's unique name.
Option Explicit On 
Option Strict On

Public Class QueryTableParserHeirarchy
    ''' <summary>
    ''' Levels of this hierarchy that appear on the axis. ArrangeLevels replaces this list with a
    ''' new, depth-sorted one, so a reference taken from TableLevels before that call keeps the old
    ''' order.
    ''' </summary>
    Private mvarTableLevels As QueryTableParserLevels
    Private mvarParserMembers As QueryTableParserMembers
    Private mvarParserMembers_Collection As QueryTableParserMembers_Collection

    Private mvarHeirarchy As Server.Heirarchy
    ''' <summary>
    ''' Set True only by ArrangeLevels when it keeps a depth 0 level, and nothing here resets it. It
    ''' stays False when there are fewer than two levels, because ArrangeLevels returns before
    ''' checking.
    ''' </summary>
    Private mvarDoWeHaveLevel0 As Boolean = False

    ''' <summary>
    ''' Starts with empty level and member lists. The hierarchy is stored as given and every name
    ''' property reads through it, so a Nothing hierarchy makes those properties throw.
    ''' </summary>
    Public Sub New(ByRef MyHeirarchy As Server.Heirarchy)
        mvarHeirarchy = MyHeirarchy
        mvarTableLevels = New QueryTableParserLevels()
        mvarParserMembers = New QueryTableParserMembers()
        mvarParserMembers_Collection = New QueryTableParserMembers_Collection()
    End Sub

    ''' <summary>
    ''' The copy shares the same server hierarchy and gets a clone of each level; each cloned level
    ''' shares its server level but starts with no members. The parser member lists and the
    ''' DoWeHaveLevel0 flag are not carried over.
    ''' </summary>
    Public Function Clone() As QueryTableParserHeirarchy
        Dim tmpQueryTableParserHeirarchy As New QueryTableParserHeirarchy(mvarHeirarchy)

        If mvarTableLevels.Count > 0 Then
            For i As Integer = 0 To mvarTableLevels.Count - 1
                tmpQueryTableParserHeirarchy.TableLevels.Add(mvarTableLevels.Item(i).Clone)
            Next
        End If
        Return tmpQueryTableParserHeirarchy
    End Function

    Public ReadOnly Property Heirarchy() As Server.Heirarchy
        Get
            Return mvarHeirarchy
        End Get
    End Property

    Public ReadOnly Property HiearchyName() As String
        Get
            Return mvarHeirarchy.HiearchyName
        End Get
    End Property

    Public ReadOnly Property HiearchyUniqueName() As String
        Get
            Return mvarHeirarchy.UniqueName
        End Get
    End Property

    Public ReadOnly Property DimensionName() As String
        Get
            Return mvarHeirarchy.Dimension.Name
        End Get
    End Property

    Public ReadOnly Property DimensionUniqueName() As String
        Get
            Return mvarHeirarchy.Dimension.UniqueName
        End Get
    End Property

    Public ReadOnly Property TableLevels() As QueryTableParserLevels
        Get
            Return mvarTableLevels
        End Get
    End Property

    Public ReadOnly Property ParserMembers() As QueryTableParserMembers
        Get
            Return mvarParserMembers
        End Get
    End Property

    Public ReadOnly Property ParserMembers_Colelction() As QueryTableParserMembers_Collection
        Get
            Return mvarParserMembers_Collection
        End Get
    End Property

    ''' <summary>
    ''' Sorts the levels by depth with an exchange sort over their depths, then rebuilds the list by
    ''' looking each depth up again. Example: levels at depths 2, 0, 1 give the array 0, 1, 2, so
    ''' the new list holds depth 0 (if kept), then 1, then 2. A list of one level is left untouched,
    ''' so a lone depth 0 level is never filtered.
    ''' </summary>
    Public Sub ArrangeLevels()
        If mvarTableLevels Is Nothing Then
            Exit Sub
        End If

        If mvarTableLevels.Count <= 0 Then
            Exit Sub
        End If

        If mvarTableLevels.Count <= 1 Then
            Exit Sub
        End If

        ' Sized to Count, so the indices run from 0 to Count - 1.
        Dim LevelDepthArray(mvarTableLevels.Count - 1) As Integer

        For i As Integer = 0 To mvarTableLevels.Count - 1
            LevelDepthArray(i) = mvarTableLevels.Item(i).LevelDepth
        Next

        For i As Integer = LevelDepthArray.GetLowerBound(0) To LevelDepthArray.GetUpperBound(0) - 1
            For j As Integer = i + 1 To LevelDepthArray.GetUpperBound(0)
                If LevelDepthArray(i) > LevelDepthArray(j) Then
                    Dim tmp As Integer = LevelDepthArray(i)
                    LevelDepthArray(i) = LevelDepthArray(j)
                    LevelDepthArray(j) = tmp
                End If
            Next
        Next

        Dim tmpDimensionLevels As New QueryTableParserLevels()
        For i As Integer = LevelDepthArray.GetLowerBound(0) To LevelDepthArray.GetUpperBound(0)
            ' GetLevelByDepth returns the first level with that depth, so two levels sharing a
            ' depth both map to the first one. The second Add of that level is then absorbed by
            ' the duplicate check in QueryTableParserLevels.Add.
            Dim tmpLevel As QueryTableParserLevel = mvarTableLevels.GetLevelByDepth(LevelDepthArray(i))
            ' A depth 0 level is kept only when the hierarchy's default member is not its All
            ' member; otherwise it is dropped and the deeper levels start the list.
            If tmpLevel.LevelDepth = 0 AndAlso tmpLevel.Level IsNot Nothing Then
                If tmpLevel.Level.HierarchyDefaultMember <> tmpLevel.Level.Heirarchy.AllMember Then
                    tmpDimensionLevels.Add(tmpLevel)
                    mvarDoWeHaveLevel0 = True
                End If
            Else
                tmpDimensionLevels.Add(tmpLevel)
            End If
        Next

        If tmpDimensionLevels IsNot Nothing Then
            mvarTableLevels = tmpDimensionLevels
        End If
    End Sub

    ''' <summary>
    ''' Passed to each level by ArrangeMembers. It lets a depth 1 level fall back to the member
    ''' caption when depth 0 was dropped.
    ''' </summary>
    Public ReadOnly Property DoWeHaveLevel0() As Boolean
        Get
            Return mvarDoWeHaveLevel0
        End Get
    End Property


    ''' <summary>
    ''' Order matters here. ArrangeLevels must run before members are distributed, since it sorts
    ''' and filters TableLevels and sets DoWeHaveLevel0, which each level reads. The method returns
    ''' early when there are no members, or when fewer than two levels remain after arranging; in
    ''' those cases no level receives members. Each call appends to the levels' member lists without
    ''' clearing them.
    ''' </summary>
    Public Sub ArrangeMembers()
        If ParserMembers Is Nothing Then
            Exit Sub
        End If

        If ParserMembers.Count <= 0 Then
            Exit Sub
        End If

        ArrangeLevels()

        If TableLevels Is Nothing Then
            Exit Sub
        End If

        If TableLevels.Count <= 0 Then
            Exit Sub
        End If

        If TableLevels.Count <= 1 Then
            Exit Sub
        End If

        ' Every level gets its own copies of the hierarchy's members, each captioned for
        ' that level's depth.
        For Each tmpLevel As QueryTableParserLevel In TableLevels
            tmpLevel.ArrangeMembers(HiearchyUniqueName, mvarParserMembers, DoWeHaveLevel0)
        Next
    End Sub

    ''' <summary>
    ''' Returns at once when there are no members, no hierarchy, or when the hierarchy is the
    ''' measures hierarchy. Any exception raised inside the Try is swallowed.
    ''' </summary>
    Public Sub ExtractFullInfo()
        If ParserMembers Is Nothing Then
            Exit Sub
        End If

        If ParserMembers.Count <= 0 Then
            Exit Sub
        End If

        If Heirarchy Is Nothing Then
            Exit Sub
        End If
        If Heirarchy.IsMeasureHierarchy Then
            Exit Sub
        End If

        Try
            For Each tmpMember As QueryTableParserMember In ParserMembers
            Next
        Catch ex As Exception

        End Try
    End Sub
End Class

''' <summary>
''' One level on the axis. It wraps a server level and, through ArrangeMembers, collects one
''' captioned clone of each axis member for that level.
''' </summary>
Public Class QueryTableParserLevel
    Private mvarTableMembers As QueryTableParserMembers
    Private mvarLevel As Server.Level


    Public Sub New(ByRef MyLevel As Server.Level)
        mvarLevel = MyLevel
        mvarTableMembers = New QueryTableParserMembers()
    End Sub

    ''' <summary>
    ''' The clone shares the server level but not the member list, which starts empty.
    ''' </summary>
    Public Function Clone() As QueryTableParserLevel
        Dim tmpTableAxisParserLevel As New QueryTableParserLevel(mvarLevel)
        Return tmpTableAxisParserLevel
    End Function

    Public ReadOnly Property HierarchyUniqueName() As String
        Get
            Return mvarLevel.Heirarchy.UniqueName
        End Get
    End Property

    Public ReadOnly Property UniqueName() As String
        Get
            Return mvarLevel.UniqueName
        End Get
    End Property

    Public ReadOnly Property LevelDepth() As Integer
        Get
            Return mvarLevel.Depth
        End Get
    End Property

    Public ReadOnly Property LevelCaption() As String
        Get
            Return mvarLevel.Caption
        End Get
    End Property

    Public ReadOnly Property ParserMembers() As QueryTableParserMembers
        Get
            Return mvarTableMembers
        End Get
    End Property

    Public ReadOnly Property Level() As Server.Level
        Get
            Return mvarLevel
        End Get
    End Property

    ''' <summary>
    ''' Builds this level's member list from the whole hierarchy's member list. For each member, the
    ''' hierarchy's unique name is removed from the name held in FullName, and the rest is cut at
    ''' each ']' into keys. The key whose index equals this level's depth becomes the caption. The
    ''' member is then cloned against this level with that caption, and the clone's FullName is set
    ''' to the member's unique name.
    ''' </summary>
    Public Sub ArrangeMembers(ByVal MyHeirarchyUniqueName As String, ByRef MyTableMembers As QueryTableParserMembers, Optional ByVal DoWeHaveLevel0 As Boolean = False)
        ' Assigned in every branch below, so no value carries over from one member to the next.
        Dim MyFullMemberName As String = ""

        For Each tmpTableMember As QueryTableParserMember In MyTableMembers
            Dim tmpFullName As String = tmpTableMember.FullName
            Dim i As Integer

            ' A name ending in .DATAMEMBER is cut at i - 2, which drops both the suffix and the
            ' ']' before it; the split on ']' below copes with the missing bracket. Example:
            ' [Geo].[City].DATAMEMBER becomes [Geo].[City.
            If Right(tmpFullName, Len(".DATAMEMBER")) = ".DATAMEMBER" Then
                i = InStr(tmpFullName, ".DATAMEMBER")
                tmpFullName = Left(tmpFullName, i - 2)
            End If

            ' Worked example with hierarchy [Geo].[Region]: [Geo].[Region].[Europe].[France]
            ' becomes .[Europe].[France]. The leading dot is then removed, leaving
            ' [Europe].[France].
            tmpFullName = Replace(tmpFullName, MyHeirarchyUniqueName, "")
            i = InStr(tmpFullName, ".")
            If i = 1 Then
                tmpFullName = Mid(tmpFullName, i + 1, Len(tmpFullName))
            End If

            ' Splitting [Europe].[France] on ']' gives [Europe, .[France and an empty trailing
            ' entry. The empty one is skipped, and the others lose their .&[, .[ and [ prefixes,
            ' giving Europe and France at indices 0 and 1.
            Dim FullNameArray() As String = tmpFullName.Split(New Char() {"]"c})
            Dim FullNameArrayCollection As New GarroTix.Strings.StringCollection

            For j As Integer = FullNameArray.GetLowerBound(0) To FullNameArray.GetUpperBound(0)
                If FullNameArray(j) <> "" Then
                    FullNameArray(j) = FullNameArray(j).Replace(".&[", "")
                    FullNameArray(j) = FullNameArray(j).Replace(".[", "")
                    FullNameArray(j) = FullNameArray(j).Replace("[", "")
                    FullNameArray(j) = FullNameArray(j).Replace("]", "")

                    ' Segments hold no ']' at this point, so each split yields the segment itself.
                    ' A segment that became empty after the replacements is still added, which
                    ' keeps later keys at the index that matches their depth.
                    Dim SplitResult() As String = FullNameArray(j).Split(New Char() {"]"c})
                    If SplitResult.Length() > 0 Then
                        For k As Integer = SplitResult.GetLowerBound(0) To SplitResult.GetUpperBound(0)
                            If SplitResult(k) <> "" Then
                                SplitResult(k) = SplitResult(k).Replace(".[", "")
                                SplitResult(k) = SplitResult(k).Replace("[", "")
                                SplitResult(k) = SplitResult(k).Replace("]", "")

                                FullNameArrayCollection.Add(SplitResult(k))
                            Else
                                FullNameArrayCollection.Add(SplitResult(k))
                            End If
                        Next
                    Else
                        FullNameArrayCollection.Add(FullNameArray(j))
                    End If
                End If
            Next

            ' The index equals the depth: with Europe and France, depth 0 takes Europe and depth 1
            ' takes France. When the name has too few keys, a depth 1 level falls back to the
            ' member's own caption, but only if depth 0 was dropped by ArrangeLevels. Otherwise,
            ' and for deeper levels, the caption is empty.
            If FullNameArrayCollection.Count > 0 Then
                If FullNameArrayCollection.Count > LevelDepth Then
                    MyFullMemberName = FullNameArrayCollection.Item(LevelDepth)
                Else
                    If DoWeHaveLevel0 = False AndAlso LevelDepth = 1 Then
                        MyFullMemberName = tmpTableMember.Caption
                    Else
                        MyFullMemberName = ""
                    End If
                End If
            Else
                MyFullMemberName = ""
            End If


            ' The clone keeps the source's ADOMD member and axis index, while its row and column
            ' start at zero. It is appended, so repeated calls add further copies.
            Dim tmpTableLevelMember As QueryTableParserMember = tmpTableMember.Clone(Level, MyFullMemberName)
            tmpTableLevelMember.FullName = tmpTableMember.UniqueName
            ParserMembers.Add(tmpTableLevelMember)
        Next
    End Sub
End Class

''' <summary>
''' Ordered list of levels that refuses a second level with the same hierarchy and level unique
''' names.
''' </summary>
Public Class QueryTableParserLevels
    Inherits CollectionBase

    ''' <summary>
    ''' Appends a new level at the end and returns its index. Both names are compared with
    ''' String.Equals, which is ordinal and case-sensitive.
    ''' </summary>
    Public Function Add(ByVal MyCategory As QueryTableParserLevel) As Integer
        If CheckingExistingItem(MyCategory.HierarchyUniqueName, MyCategory.UniqueName) = False Then
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        End If
        ' For a repeat, the index of the level already stored under that name is returned.
        Return IndexOf(Item(MyCategory.HierarchyUniqueName, MyCategory.UniqueName))
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryTableParserLevel)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As QueryTableParserLevel
        Get
            Return CType(List.Item(Index), QueryTableParserLevel)
        End Get
    End Property

    ''' <summary>
    ''' Linear search by the two unique names. Returns Nothing when the list is empty or no level
    ''' matches.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyHierarchyUniqueName As String, ByVal MyUniqueName As String) As QueryTableParserLevel
        Get
            If Count <= 0 Then
                Return Nothing
            End If
            For i As Integer = 0 To Count - 1
                Dim tmpLevel As QueryTableParserLevel = Item(i)
                If tmpLevel.HierarchyUniqueName.Equals(MyHierarchyUniqueName) AndAlso tmpLevel.UniqueName.Equals(MyUniqueName) Then
                    Return tmpLevel
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As QueryTableParserLevel)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As QueryTableParserLevel) As Boolean
        Return List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As QueryTableParserLevel) As Integer
        Return List.IndexOf(Category)
    End Function


    ''' <summary>
    ''' Uses the same match rule as the name-based Item; Add calls it to detect a repeat.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal MyHierarchyUniqueName As String, ByVal MyUniqueName As String) As Boolean
        If Count <= 0 Then
            Return False
        End If

        For i As Integer = 0 To Count - 1
            Dim tmpLevel As QueryTableParserLevel = Item(i)
            If tmpLevel.HierarchyUniqueName.Equals(MyHierarchyUniqueName) AndAlso tmpLevel.UniqueName.Equals(MyUniqueName) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the first level whose depth equals the argument, or Nothing if none does.
    ''' ArrangeLevels relies on it to map sorted depths back to levels.
    ''' </summary>
    Friend Function GetLevelByDepth(ByVal MyLevelDepth As Integer) As QueryTableParserLevel
        If Count <= 0 Then
            Return Nothing
        End If

        For i As Integer = 0 To Count - 1
            Dim tmpLevel As QueryTableParserLevel = Item(i)
            Dim lvDepth As Integer = tmpLevel.LevelDepth

            If lvDepth.Equals(MyLevelDepth) Then
                Return tmpLevel
            End If
        Next
        Return Nothing
    End Function
End Class

''' <summary>
''' One axis member as placed in the grid. It wraps an ADOMD member and the server level it is shown
''' under, plus its grid position, its axis index and a caption that may differ from the member's
''' own.
''' </summary>
Public Class QueryTableParserMember
    Implements IDisposable

    Private mvarCaption As String
    Private mvarFullName As String
    Private mvarLevel As Server.Level
    Private mvarRow As Integer
    Private mvarColumn As Integer
    ''' <summary>
    ''' Not copied by either Clone overload.
    ''' </summary>
    Private mvarCurrentRow As Integer
    Private mvarIsTrueMember As Boolean
    Private mvarTableAxisIndex As TableAxisIndexEnum
    ''' <summary>
    ''' Cache for ShortTooltip; an empty value means it has not been built yet.
    ''' </summary>
    Private mvarShortTooltip As String
    Private mvarMember As Microsoft.AnalysisServices.AdomdClient.Member

    ''' <summary>
    ''' Caption and FullName start empty. QueryTableParserLevel.ArrangeMembers reads FullName of the
    ''' source member as its bracketed unique name, so it must be set before that call.
    ''' </summary>
    Public Sub New(ByRef MyMember As Microsoft.AnalysisServices.AdomdClient.Member, ByRef MyLevel As Server.Level)
        mvarLevel = MyLevel
        mvarCaption = String.Empty
        mvarFullName = String.Empty
        mvarMember = MyMember
        mvarShortTooltip = ""
    End Sub


    ''' <summary>
    ''' Used by QueryTableParserLevel.ArrangeMembers. Copies only the ADOMD member and the axis
    ''' index, and takes the level and caption from the arguments; FullName comes back empty.
    ''' </summary>
    Public Function Clone(ByRef MyLevel As Server.Level, ByVal MyCaption As String) As QueryTableParserMember
        Dim tmpQueryTableParserMember As New QueryTableParserMember(mvarMember, MyLevel)
        tmpQueryTableParserMember.mvarCaption = MyCaption
        tmpQueryTableParserMember.mvarTableAxisIndex = mvarTableAxisIndex
        Return tmpQueryTableParserMember
    End Function

    ''' <summary>
    ''' Copies position, flag, full name, axis index and caption. CurrentRow and the cached tooltip
    ''' are not copied, so the copy builds its tooltip from its own caption on first read.
    ''' </summary>
    Public Function Clone() As QueryTableParserMember
        Dim tmpQueryTableParserMember As New QueryTableParserMember(mvarMember, mvarLevel)
        tmpQueryTableParserMember.mvarRow = mvarRow
        tmpQueryTableParserMember.mvarColumn = mvarColumn
        tmpQueryTableParserMember.mvarIsTrueMember = mvarIsTrueMember
        tmpQueryTableParserMember.mvarFullName = mvarFullName
        tmpQueryTableParserMember.mvarTableAxisIndex = mvarTableAxisIndex
        tmpQueryTableParserMember.mvarCaption = mvarCaption

        Return tmpQueryTableParserMember
    End Function

    Public ReadOnly Property Member() As Microsoft.AnalysisServices.AdomdClient.Member
        Get
            Return mvarMember
        End Get
    End Property

    Public Property Row() As Integer
        Get
            Return mvarRow
        End Get
        Set(ByVal Value As Integer)
            mvarRow = Value
        End Set
    End Property

    Public Property Column() As Integer
        Get
            Return mvarColumn
        End Get
        Set(ByVal Value As Integer)
            mvarColumn = Value
        End Set
    End Property

    Public Property CurrentRow() As Integer
        Get
            Return mvarCurrentRow
        End Get
        Set(ByVal Value As Integer)
            mvarCurrentRow = Value
        End Set
    End Property

    Public ReadOnly Property DimensionUniqueName() As String
        Get
            Return mvarLevel.Dimension.UniqueName
        End Get
    End Property

    Public ReadOnly Property HierarchyUniqueName() As String
        Get
            Return mvarLevel.Heirarchy.UniqueName
        End Get
    End Property

    ''' <summary>
    ''' Name, UniqueName and ChildCount all read through the ADOMD member, so they throw if it is
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return Member.Name
        End Get
    End Property

    Public ReadOnly Property UniqueName() As String
        Get
            Return Member.UniqueName
        End Get
    End Property

    Public Property Caption() As String
        Get
            Return mvarCaption
        End Get
        Set(ByVal Value As String)
            mvarCaption = Value
        End Set
    End Property

    Public ReadOnly Property LevelUniqueName() As String
        Get
            Return mvarLevel.UniqueName
        End Get
    End Property

    Public ReadOnly Property ChildCount() As Long
        Get
            Return Member.ChildCount
        End Get
    End Property

    Public ReadOnly Property LevelDepth() As Integer
        Get
            Return mvarLevel.Depth
        End Get
    End Property

    ''' <summary>
    ''' Returns the level's unique name, the same value as LevelUniqueName.
    ''' </summary>
    Public ReadOnly Property LevelName() As String
        Get
            Return mvarLevel.UniqueName
        End Get
    End Property

    Public ReadOnly Property LevelCaption() As String
        Get
            Return mvarLevel.Caption
        End Get
    End Property

    Public Property TableAxisIndex() As TableAxisIndexEnum
        Get
            Return mvarTableAxisIndex
        End Get
        Set(ByVal Value As TableAxisIndexEnum)
            mvarTableAxisIndex = Value
        End Set
    End Property

    Public Property FullName() As String
        Get
            Return mvarFullName
        End Get
        Set(ByVal value As String)
            mvarFullName = value
        End Set
    End Property

    Public ReadOnly Property Level() As Server.Level
        Get
            Return mvarLevel
        End Get
    End Property

    Public Property IsTrueMember() As Boolean
        Get
            Return mvarIsTrueMember
        End Get
        Set(ByVal Value As Boolean)
            mvarIsTrueMember = Value
        End Set
    End Property

    ''' <summary>
    ''' Built on first read and cached. While Caption is empty nothing is stored, so a read after a
    ''' caption is set still builds it; once built, a later caption change is not reflected. The
    ''' depth line shows the top depth as the level count minus one, so depth 2 in a hierarchy of
    ''' four levels reads 2 of 3. Measure levels omit the depth and level caption lines. The
    ''' hierarchy line appears only when the hierarchy's unique name differs from its dimension's.
    ''' </summary>
    Public ReadOnly Property ShortTooltip() As String
        Get
            If mvarShortTooltip = "" Then
                If Caption <> "" Then
                    mvarShortTooltip = "Caption           : " & Me.Caption
                    If Not (Me.Level Is Nothing) Then
                        If mvarShortTooltip <> "" Then
                            mvarShortTooltip &= vbCrLf
                        End If
                        If Me.Level.IsMeasureLevel = False Then
                            mvarShortTooltip &= "Level Depth    : " & LevelDepth & " of " & (Me.Level.Heirarchy.Levels.Count - 1).ToString & vbCrLf
                            mvarShortTooltip &= "Level Caption : " & LevelCaption & vbCrLf
                        End If
                        If Me.DimensionUniqueName <> Me.HierarchyUniqueName Then
                            mvarShortTooltip &= "Hierarchy        : " & Me.Level.Heirarchy.Name & vbCrLf
                            mvarShortTooltip &= "Dimension       : " & Me.Level.Dimension.Name
                        Else
                            mvarShortTooltip &= "Dimension       : " & Me.Level.Dimension.Name
                        End If
                    End If
                End If
            End If
            Return mvarShortTooltip
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the parent's unique name by dropping the last key of this member's unique name.
    ''' Example: [Geo].[Region].[Europe].[France] splits into Geo, Region, Europe and France; keys 0
    ''' to 2 are joined with '].[' and wrapped in brackets, giving [Geo].[Region].[Europe]. A name
    ''' with one key yields [], and an empty name yields an empty string.
    ''' </summary>
    Public Function GetParentMemberUniqueName() As String
        Dim FullNameArrayCollection As New GarroTix.Strings.StringCollection
        Dim FullName As String = Me.UniqueName
        Dim i As Integer

        If Right(FullName, Len(".DATAMEMBER")) = ".DATAMEMBER" Then
            i = InStr(FullName, ".DATAMEMBER")
            FullName = Left(FullName, i - 2)
        End If

        Dim FullNameArray() As String = FullName.Split(New Char() {"]"c})
        For i = FullNameArray.GetLowerBound(0) To FullNameArray.GetUpperBound(0)
            If FullNameArray(i) <> "" Then
                FullNameArray(i) = FullNameArray(i).Replace(".[", "")
                FullNameArray(i) = FullNameArray(i).Replace("[", "")
                FullNameArray(i) = FullNameArray(i).Replace("]", "")

                Dim SplitResult() As String = FullNameArray(i).Split(New Char() {"]"c})
                ' Unlike the level code, empty segments are dropped here, so the kept keys sit
                ' next to each other with no gaps.
                If SplitResult.Length() > 0 Then
                    For j As Integer = SplitResult.GetLowerBound(0) To SplitResult.GetUpperBound(0)
                        If SplitResult(j) <> "" Then
                            SplitResult(j) = SplitResult(j).Replace(".[", "")
                            SplitResult(j) = SplitResult(j).Replace("[", "")
                            SplitResult(j) = SplitResult(j).Replace("]", "")

                            FullNameArrayCollection.Add(SplitResult(j))
                        End If
                    Next
                Else
                    FullNameArrayCollection.Add(FullNameArray(i))
                End If
            End If
        Next

        If FullNameArrayCollection.Count > 0 Then
            Dim Result As String = ""
            For k As Integer = 0 To FullNameArrayCollection.Count - 2
                ' The last key kept, at index Count - 2, gets no separator, so the result has no
                ' trailing '].['.
                If k < FullNameArrayCollection.Count - 2 Then
                    Result &= FullNameArrayCollection.Item(k) & "].["
                Else
                    Result &= FullNameArrayCollection.Item(k)
                End If
            Next
            Result = "[" & Result & "]"
            Return Result
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns the second-to-last key of the unique name. For the France example above this is
    ''' Europe. Fewer than two keys give an empty string.
    ''' </summary>
    Public Function GetParentMemberCaption() As String
        Dim FullNameArrayCollection As New GarroTix.Strings.StringCollection
        Dim FullName As String = Me.UniqueName
        Dim i As Integer

        If Right(FullName, Len(".DATAMEMBER")) = ".DATAMEMBER" Then
            i = InStr(FullName, ".DATAMEMBER")
            FullName = Left(FullName, i - 2)
        End If

        Dim FullNameArray() As String = FullName.Split(New Char() {"]"c})
        For i = FullNameArray.GetLowerBound(0) To FullNameArray.GetUpperBound(0)
            If FullNameArray(i) <> "" Then
                FullNameArray(i) = FullNameArray(i).Replace(".[", "")
                FullNameArray(i) = FullNameArray(i).Replace("[", "")
                FullNameArray(i) = FullNameArray(i).Replace("]", "")

                Dim SplitResult() As String = FullNameArray(i).Split(New Char() {"]"c})
                If SplitResult.Length() > 0 Then
                    For j As Integer = SplitResult.GetLowerBound(0) To SplitResult.GetUpperBound(0)
                        If SplitResult(j) <> "" Then
                            SplitResult(j) = SplitResult(j).Replace(".[", "")
                            SplitResult(j) = SplitResult(j).Replace("[", "")
                            SplitResult(j) = SplitResult(j).Replace("]", "")

                            FullNameArrayCollection.Add(SplitResult(j))
                        End If
                    Next
                Else
                    FullNameArrayCollection.Add(FullNameArray(i))
                End If
            End If
        Next

        If FullNameArrayCollection.Count > 1 Then
            Return (FullNameArrayCollection.Item(FullNameArrayCollection.Count - 2))
        Else
            Return ""
        End If
    End Function


    ''' <summary>
    ''' Splits FullName on '.' rather than on ']', so each entry keeps its brackets until they are
    ''' removed, and picks the entry at the given level's depth. Example: FullName
    ''' [Geo].[Region].[Europe] with depth 2 gives Europe. A depth beyond the last entry, or a
    ''' Nothing FullName, leaves the result empty.
    ''' </summary>
    Public Function GetCaptionByLevel(ByRef MyLevel As Server.Level) As String
        Dim Result As String = String.Empty

        If mvarFullName Is Nothing Then
            Return Result
        End If

        Dim FullNameArray() As String = mvarFullName.Split(New Char() {"."c})
        If FullNameArray Is Nothing Then
            Return Result
        End If

        If FullNameArray.Length <= 0 Then
            Return Result
        End If

        Dim i As Integer
        For i = FullNameArray.GetLowerBound(0) To FullNameArray.GetUpperBound(0)
            If i = MyLevel.Depth Then
                Result = FullNameArray(i)
                Result = Result.Replace("[", "")
                Result = Result.Replace("]", "")
                Exit For
            End If
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Only records that disposal happened; the flag is set on every call, whatever the value of
    ''' disposing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub
#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
