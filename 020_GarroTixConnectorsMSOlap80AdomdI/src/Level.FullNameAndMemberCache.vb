' Resolves each member of this level to a full name made of the hierarchy unique name followed by
' the bracketed caption of each ancestor down to the member, and stores every result in the
' level's LevelMemberCaches so later requests skip the server. The lookups share one sequence:
' return a cached entry with the same unique name, else derive the name from a cached entry with
' the same parent, else collect ancestor captions and cache a new entry. Captions come either from
' the ExtractFullName overload that takes an ADOMD member and a collection, or from an MDX query
' of Ancestor calls sent through the cube. The fields mvarUN and mvarPUN carry the search keys
' into the Find predicates, so every lookup on this Level overwrites them. ExtractRaggedFullName
' is what the member-based overloads return from their catch blocks.
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

Partial Public Class Level : Inherits BaseOlapElement

    Implements GarroTix.Utility.Objects.IHasMemberProperties, IHierarchy, ILocalization

#Region "Member Variables"
#End Region

#Region "Members"
    ''' <summary>
    ''' Returns the full name for an ADOMD member, using the connection passed in by the caller. An
    ''' exception anywhere in the body closes that connection and hands the member's caption and
    ''' unique name to ExtractRaggedFullName.
    ''' </summary>
    Public Function ExtractFullNameFromAdomdMember(ByVal MyMember As Microsoft.AnalysisServices.AdomdClient.Member, _
      ByRef MyConnection As Microsoft.AnalysisServices.AdomdClient.AdomdConnection) As String

        Dim mvarUName As String = String.Empty
        Dim mvarLevelMemberCache As LevelMemberCache
        Dim MyFullNameOfMember As StringCollection
        Dim Index As Integer

        Try
            ' The caller's connection is reopened only when it is Closed or Broken, so a
            ' connection that is already open is used as it is.
            If (MyConnection IsNot Nothing) AndAlso ((MyConnection.State = ConnectionState.Closed) OrElse _
                (MyConnection.State = ConnectionState.Broken)) Then MyConnection.Open()

            ' The cache is created on first use; an empty cache skips both lookups below and goes
            ' straight to building the name.
            If mvarLevelMemberCaches Is Nothing Then mvarLevelMemberCaches = New LevelMemberCaches(Me)

            If mvarLevelMemberCaches.Count > 0 Then
                ' The Find predicate receives only the cache item, so the key it compares against
                ' is placed in the field mvarUN first.
                mvarUN = MyMember.UniqueName
                Dim LevelMemberCache As LevelMemberCache = mvarLevelMemberCaches.Find(AddressOf FindLevelMemberCacheUN)
                ' An entry whose FullName is empty counts as a miss and falls through to the
                ' sibling lookup.
                If (LevelMemberCache IsNot Nothing) AndAlso (LevelMemberCache.FullName <> "") Then
                    Return LevelMemberCache.FullName
                Else
                    ' 07November2011: also check if the parent exists in the cache - if yes, create a new cache member, insert to caches and get the full name
                    If MyMember.Parent IsNot Nothing Then
                        LevelMemberCache = Nothing
                        ' A cached entry with the same parent unique name is a sibling, and its
                        ' ParentCaption is also the parent path of this member.
                        mvarPUN = MyMember.Parent.UniqueName
                        LevelMemberCache = mvarLevelMemberCaches.Find(AddressOf FindLevelMemberCachePUN)
                        If LevelMemberCache IsNot Nothing Then
                            mvarLevelMemberCache = New LevelMemberCache(Me)
                            mvarLevelMemberCache.UniqueName = MyMember.UniqueName
                            ' With a sibling ParentCaption of "[Geo].[USA].[WA]" and a caption of
                            ' "Seattle", the new FullName is "[Geo].[USA].[WA].[Seattle]", built
                            ' with no server call.
                            mvarLevelMemberCache.FullName = LevelMemberCache.ParentCaption & ".[" & MyMember.Caption & "]"
                            mvarLevelMemberCache.ParentCaption = LevelMemberCache.ParentCaption
                            mvarLevelMemberCache.ParentUniqueName = MyMember.Parent.UniqueName
                            mvarLevelMemberCaches.Add(mvarLevelMemberCache)
                            Return mvarLevelMemberCache.FullName
                        End If
                    End If
                End If
            End If

            ' Cache miss: the overload that takes a member fills the collection with captions, and
            ' the loops below read it from the last item to the first.
            MyFullNameOfMember = New StringCollection
            ExtractFullName(MyMember, MyFullNameOfMember)
            If (MyFullNameOfMember IsNot Nothing) AndAlso (MyFullNameOfMember.Count > 0) Then
                mvarUName = HierarchyUniqueName & "."
                ' Reading in reverse puts the last item leftmost; items "Seattle", "WA", "USA"
                ' under "[Geo]" give "[Geo].[USA].[WA].[Seattle]." before the trim.
                For Index = MyFullNameOfMember.Count - 1 To 0 Step -1
                    mvarUName = mvarUName & "[" & MyFullNameOfMember.Item(Index) & "]" & "."
                Next Index
                ' Removes the dot left after the final bracketed caption.
                mvarUName = Left(mvarUName, mvarUName.Length - 1)
            End If

            ' A name is cached only when it is not empty, so an empty collection caches nothing
            ' and the method returns an empty string.
            If Not mvarUName.Equals(String.Empty) Then
                mvarLevelMemberCache = New LevelMemberCache(Me)
                mvarLevelMemberCache.UniqueName = MyMember.UniqueName
                mvarLevelMemberCache.FullName = mvarUName
                If MyMember.Parent IsNot Nothing Then mvarLevelMemberCache.ParentUniqueName = MyMember.Parent.UniqueName
                ' ParentCaption repeats the reverse loop but stops at item 1, leaving out item 0,
                ' the member's own caption; with one item the ParentCaption is not set.
                If (MyFullNameOfMember IsNot Nothing) AndAlso (MyFullNameOfMember.Count > 1) Then
                    mvarLevelMemberCache.ParentCaption = HierarchyUniqueName & "."
                    For Index = MyFullNameOfMember.Count - 1 To 1 Step -1
                        mvarLevelMemberCache.ParentCaption = mvarLevelMemberCache.ParentCaption & "[" & MyFullNameOfMember.Item(Index) & "]" & "."
                    Next Index
                    mvarLevelMemberCache.ParentCaption = Left(mvarLevelMemberCache.ParentCaption, mvarLevelMemberCache.ParentCaption.Length - 1)
                End If

                ' Storing ParentCaption together with ParentUniqueName is what lets the sibling
                ' branch above name later members of the same parent.
                mvarLevelMemberCaches.Add(mvarLevelMemberCache)
            End If
            ' The connection is closed once the name has been built and cached.
            If (MyConnection IsNot Nothing) AndAlso Not ((MyConnection.State = ConnectionState.Closed) AndAlso _
                (MyConnection.State = ConnectionState.Broken)) Then MyConnection.Close()
        Catch ex As Exception
            Try
                If (MyConnection IsNot Nothing) AndAlso Not ((MyConnection.State = ConnectionState.Closed) AndAlso _
                    (MyConnection.State = ConnectionState.Broken)) Then MyConnection.Close()
            Finally
            End Try
            ' The ragged path queries by unique name through the cube and returns the unique name
            ' itself if that also fails.
            mvarUName = ExtractRaggedFullName(MyMember.Caption, MyMember.UniqueName)
        End Try

        Return mvarUName
    End Function

    ''' <summary>
    ''' Does the same work as the overload above, but opens and closes the cube's QueryConnection in
    ''' place of a connection passed in.
    ''' </summary>
    Public Function ExtractFullNameFromAdomdMember(ByVal MyMember As Microsoft.AnalysisServices.AdomdClient.Member) As String

        Dim mvarUName As String = String.Empty
        Dim mvarLevelMemberCache As LevelMemberCache
        Dim MyFullNameOfMember As StringCollection
        Dim Index As Integer

        Try
            If (Me.Cube.QueryConnection IsNot Nothing) AndAlso ((Me.Cube.QueryConnection.State = ConnectionState.Closed) OrElse _
                (Me.Cube.QueryConnection.State = ConnectionState.Broken)) Then Me.Cube.QueryConnection.Open()

            If mvarLevelMemberCaches Is Nothing Then mvarLevelMemberCaches = New LevelMemberCaches(Me)

            If mvarLevelMemberCaches.Count > 0 Then
                ' The key for the Find predicate goes through the field mvarUN, as in the overload
                ' above.
                mvarUN = MyMember.UniqueName
                Dim LevelMemberCache As LevelMemberCache = mvarLevelMemberCaches.Find(AddressOf FindLevelMemberCacheUN)
                If (LevelMemberCache IsNot Nothing) AndAlso (LevelMemberCache.FullName <> "") Then
                    Return LevelMemberCache.FullName
                Else
                    ' 07November2011: also check if the parent exists in the cache - if yes, create a new cache member, insert to caches and get the full name
                    If MyMember.Parent IsNot Nothing Then
                        LevelMemberCache = Nothing
                        ' The parent's unique name goes through mvarPUN, so the predicate finds a
                        ' cached sibling whose ParentCaption can be reused.
                        mvarPUN = MyMember.Parent.UniqueName
                        LevelMemberCache = mvarLevelMemberCaches.Find(AddressOf FindLevelMemberCachePUN)
                        If LevelMemberCache IsNot Nothing Then
                            mvarLevelMemberCache = New LevelMemberCache(Me)
                            mvarLevelMemberCache.UniqueName = MyMember.UniqueName
                            ' The member's caption is appended to the sibling's ParentCaption,
                            ' with no round trip to the server.
                            mvarLevelMemberCache.FullName = LevelMemberCache.ParentCaption & ".[" & MyMember.Caption & "]"
                            mvarLevelMemberCache.ParentCaption = LevelMemberCache.ParentCaption
                            mvarLevelMemberCache.ParentUniqueName = MyMember.Parent.UniqueName
                            mvarLevelMemberCaches.Add(mvarLevelMemberCache)
                            Return mvarLevelMemberCache.FullName
                        End If
                    End If
                End If
            End If
            MyFullNameOfMember = New StringCollection
            ' The overload that takes a member fills the collection, and the loop reads it from
            ' the last item to the first, so the last item becomes the leftmost segment.
            ExtractFullName(MyMember, MyFullNameOfMember)
            If (MyFullNameOfMember IsNot Nothing) AndAlso (MyFullNameOfMember.Count > 0) Then
                mvarUName = HierarchyUniqueName & "."
                For Index = MyFullNameOfMember.Count - 1 To 0 Step -1
                    mvarUName = mvarUName & "[" & MyFullNameOfMember.Item(Index) & "]" & "."
                Next Index
                mvarUName = Left(mvarUName, mvarUName.Length - 1)
            End If

            If Not mvarUName.Equals(String.Empty) Then
                mvarLevelMemberCache = New LevelMemberCache(Me)
                mvarLevelMemberCache.UniqueName = MyMember.UniqueName
                mvarLevelMemberCache.FullName = mvarUName
                If MyMember.Parent IsNot Nothing Then mvarLevelMemberCache.ParentUniqueName = MyMember.Parent.UniqueName
                ' The parent path is stored only when there are at least two captions; item 0, the
                ' member's own caption, is left out of it.
                If (MyFullNameOfMember IsNot Nothing) AndAlso (MyFullNameOfMember.Count > 1) Then
                    mvarLevelMemberCache.ParentCaption = HierarchyUniqueName & "."
                    For Index = MyFullNameOfMember.Count - 1 To 1 Step -1
                        mvarLevelMemberCache.ParentCaption = mvarLevelMemberCache.ParentCaption & "[" & MyFullNameOfMember.Item(Index) & "]" & "."
                    Next Index
                    mvarLevelMemberCache.ParentCaption = Left(mvarLevelMemberCache.ParentCaption, mvarLevelMemberCache.ParentCaption.Length - 1)
                End If

                mvarLevelMemberCaches.Add(mvarLevelMemberCache)
            End If
            ' The QueryConnection opened at the start is closed again after the entry has been
            ' added.
            If (Me.Cube.QueryConnection IsNot Nothing) AndAlso Not ((Me.Cube.QueryConnection.State = ConnectionState.Closed) AndAlso _
                (Me.Cube.QueryConnection.State = ConnectionState.Broken)) Then Me.Cube.QueryConnection.Close()
        Catch ex As Exception
            Try
                If (Me.Cube.QueryConnection IsNot Nothing) AndAlso Not ((Me.Cube.QueryConnection.State = ConnectionState.Closed) AndAlso _
                    (Me.Cube.QueryConnection.State = ConnectionState.Broken)) Then Me.Cube.QueryConnection.Close()
            Finally
            End Try
            ' Any failure above falls back to the query-based name built from the caption and
            ' unique name.
            mvarUName = ExtractRaggedFullName(MyMember.Caption, MyMember.UniqueName)
        End Try

        Return mvarUName
    End Function

    ''' <summary>
    ''' This method extract the FullName of member from dimension by iterating over the hierarchy 
    ''' </summary>
    ''' <param name="MyCaption">string Caption of the member</param>
    ''' <param name="MyUniqueName">string UniqueName of the member</param>
    ''' <returns>string FullName of the MyCaption</returns>
    ''' <remarks>
    ''' Invoked to extract FullName of member by the Caption and UniqueName
    ''' </remarks>
    Public Function ExtractRaggedFullName(ByVal MyCaption As String, ByVal MyUniqueName As String) As String

        Dim MyFullName As String
        Dim Index1 As Integer
        Dim MyCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet
        Dim MyVirtualErrorInfoBase As VirtualErrorInfoBase
        Dim MyMDX As String

        Dim MyFullNameOfMember = New GarroTix.Strings.StringCollection
        Dim MyAdomdPosition As Microsoft.AnalysisServices.AdomdClient.Position
        Dim MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim MyReturnValue As String

        ' Builds a full name when some ancestor levels may have no member: every slot starts as
        ' the caller's caption and only the levels returned by the query are replaced. The result
        ' is not added to the cache here; only an existing entry is read.
        Try
            ' cache Level Members - to save round trips to the server
            If mvarLevelMemberCaches Is Nothing Then mvarLevelMemberCaches = New LevelMemberCaches(Me)

            If mvarLevelMemberCaches.Count > 0 Then
                mvarUN = MyUniqueName ' can be also caption
                Dim LevelMemberCache As LevelMemberCache = mvarLevelMemberCaches.Find(AddressOf FindLevelMemberCacheUN)
                If (LevelMemberCache IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(LevelMemberCache.FullName)) Then Return LevelMemberCache.FullName
            End If

            ' When Depth is zero or less no slots are filled and no query is sent, so the caption
            ' itself is returned unchanged.
            MyFullName = MyCaption
            MyCellSet = Nothing
            MyFullNameOfMember = Nothing
            MyMDX = String.Empty

            If (MyFullNameOfMember Is Nothing) Then MyFullNameOfMember = New StringCollection

            ' Depth plus one slots are made because the loop runs from 0 to Depth inclusive; Depth
            ' 2 gives three slots, each holding the caption.
            If Depth > 0 Then
                For Index1 = 0 To Depth
                    MyFullNameOfMember.Add(MyCaption)
                Next Index1
            End If

            If Depth > 0 Then
                MyMDX = "SELECT" & vbNewLine
                MyMDX = MyMDX & "{" & vbNewLine
                ' For Depth 2 the set reads Ancestor(X,2), Ancestor(X,1), Ancestor(X,0), which
                ' lists ancestors from the top down to the member itself at distance 0.
                For Index1 = Depth To 0 Step -1
                    MyMDX = MyMDX & "Ancestor("
                    MyMDX = MyMDX & MyUniqueName & ","
                    MyMDX = MyMDX & Index1.ToString
                    MyMDX = MyMDX & ")"
                    If Index1 > 0 Then MyMDX = MyMDX & "," & vbNewLine Else MyMDX = MyMDX & vbNewLine
                Next
                MyMDX = MyMDX & "}" & vbNewLine
                MyMDX = MyMDX & "ON AXIS(0)" & vbNewLine
                MyMDX = MyMDX & "FROM" & vbNewLine
                MyMDX = MyMDX & "[" & Me.Cube.Name & "]"

                MyVirtualErrorInfoBase = Nothing
                ' This method runs the query with GetCellSet; the other query-based methods below
                ' use ExecuteCellSet.
                MyCellSet = Me.Cube.GetCellSet(MyMDX, MyVirtualErrorInfoBase)
            End If

            If (MyCellSet IsNot Nothing) AndAlso (MyCellSet.Axes(0).Positions.Count > 0) Then
                For Each MyAdomdPosition In MyCellSet.Axes(0).Positions
                    For Each MyAdomdMember In MyAdomdPosition.Members
                        ' Each caption goes into the slot at its member's LevelDepth, so a level
                        ' missing from the result keeps the caller's caption in its slot.
                        MyFullNameOfMember.Item(MyAdomdMember.LevelDepth) = MyAdomdMember.Caption
                    Next
                Next
            End If

            If (MyFullNameOfMember IsNot Nothing) AndAlso (MyFullNameOfMember.Count > 0) Then
                ' The slots are read forward from the top level, with dots only between captions,
                ' so there is no trailing dot to remove.
                MyFullName = HierarchyUniqueName & "."
                For Index1 = 0 To MyFullNameOfMember.Count - 1
                    MyFullName = MyFullName & "[" & MyFullNameOfMember.Item(Index1) & "]"
                    If Index1 < MyFullNameOfMember.Count - 1 Then MyFullName = MyFullName & "."
                Next Index1
            End If
            MyReturnValue = MyFullName
        Catch ex As Exception
            ' if some problems occoured (sush as ragged hierarchy with no defult member!!!, bad hierarchy and etc)
            ' must return the UniqueName as the Full name to continue the process
            MyFullName = MyUniqueName
            ' On any exception the unique name becomes the result, so callers always receive a
            ' name they can continue with.
            GoTo GoToReturnValue
        End Try

        Return MyReturnValue

GoToReturnValue:
        MyReturnValue = MyFullName
        Return MyReturnValue
    End Function

    ''' <summary>
    ''' Returns the cache entry for an ADOMD member in place of its name, following the same cache,
    ''' sibling and build steps. It returns Nothing when no name can be built or an exception is
    ''' raised.
    ''' </summary>
    Public Function GetLevelMemberCacheByAdomdMember(ByVal MyMember As Microsoft.AnalysisServices.AdomdClient.Member) As LevelMemberCache
        Dim Index As Integer
        Dim MyFullName As String = String.Empty
        Dim MyLevelMemberCache As LevelMemberCache
        Dim MyFullNameOfMember As StringCollection
        Try
            If mvarLevelMemberCaches Is Nothing Then mvarLevelMemberCaches = New LevelMemberCaches(Me)
            If mvarLevelMemberCaches.Count > 0 Then
                ' The collection is indexed here by unique name directly rather than through a
                ' Find predicate.
                If mvarLevelMemberCaches(MyMember.UniqueName) IsNot Nothing Then
                    If Not mvarLevelMemberCaches(MyMember.UniqueName).FullName.Equals(String.Empty) Then
                        Return mvarLevelMemberCaches(MyMember.UniqueName)
                    End If
                End If
                ' The first cached entry, found by a linear scan, whose ParentUniqueName equals
                ' this member's parent supplies the ParentCaption for the new entry.
                If MyMember.Parent IsNot Nothing Then
                    For Index = 0 To mvarLevelMemberCaches.Count - 1
                        If mvarLevelMemberCaches(Index).ParentUniqueName.Equals(MyMember.Parent.UniqueName) Then
                            MyLevelMemberCache = New LevelMemberCache(Me)
                            MyLevelMemberCache.UniqueName = MyMember.UniqueName
                            MyLevelMemberCache.FullName = mvarLevelMemberCaches(Index).ParentCaption & ".[" & MyMember.Caption & "]"
                            MyLevelMemberCache.ParentCaption = mvarLevelMemberCaches(Index).ParentCaption
                            MyLevelMemberCache.ParentUniqueName = MyMember.Parent.UniqueName
                            mvarLevelMemberCaches.Add(MyLevelMemberCache)
                            Return MyLevelMemberCache
                        End If
                    Next
                End If
            End If
            ' This method does not open any connection before ExtractFullName reaches the server
            ' through the member.
            MyFullNameOfMember = New StringCollection
            ExtractFullName(MyMember, MyFullNameOfMember)
            If MyFullNameOfMember IsNot Nothing Then
                If MyFullNameOfMember.Count > 0 Then
                    MyFullName = HierarchyUniqueName & "."
                    For Index = MyFullNameOfMember.Count - 1 To 0 Step -1
                        MyFullName = MyFullName & "[" & MyFullNameOfMember.Item(Index) & "]" & "."
                    Next Index
                    MyFullName = Left(MyFullName, MyFullName.Length - 1)
                End If
            End If
            ' An empty name leads to Nothing, not to an empty entry, so callers must test the
            ' result for Nothing.
            If Not MyFullName.Equals(String.Empty) Then
                MyLevelMemberCache = New LevelMemberCache(Me)
                MyLevelMemberCache.UniqueName = MyMember.UniqueName
                MyLevelMemberCache.FullName = MyFullName
                If MyMember.Parent IsNot Nothing Then MyLevelMemberCache.ParentUniqueName = MyMember.Parent.UniqueName
                If MyFullNameOfMember IsNot Nothing Then
                    If MyFullNameOfMember.Count > 1 Then
                        MyLevelMemberCache.ParentCaption = HierarchyUniqueName & "."
                        For Index = MyFullNameOfMember.Count - 1 To 1 Step -1
                            MyLevelMemberCache.ParentCaption = MyLevelMemberCache.ParentCaption & "[" & MyFullNameOfMember.Item(Index) & "]" & "."
                        Next Index
                        MyLevelMemberCache.ParentCaption = Left(MyLevelMemberCache.ParentCaption, MyLevelMemberCache.ParentCaption.Length - 1)
                    End If
                End If
                mvarLevelMemberCaches.Add(MyLevelMemberCache)
                Return MyLevelMemberCache
            Else
                GoTo GoToReturnNothing
            End If
        Catch ex As Exception
            ' The value assigned here is not returned; the method returns Nothing after any
            ' exception.
            MyFullName = MyMember.UniqueName
            GoTo GoToReturnNothing
        End Try
GoToReturnNothing:
        Return Nothing
    End Function

    ''' <summary>
    ''' This method extract the lastcache member from dimension by iterating over the dimension caches 
    ''' </summary>
    ''' <param name="MyUniqueName">string UniqueName of the member</param>
    ''' <param name="MyParentUniqueName">string ParentUniqueName of the member</param>
    ''' <param name="MyCaption">string Caption of the member</param>
    ''' <returns>LevelMemberCache of the member</returns>
    ''' <remarks>
    ''' Invoked to extract FullName of member by the Caption and UniqueName
    ''' </remarks>
    Public Function GetLevelMemberCacheByUniqueName(ByVal MyUniqueName As String, ByVal MyParentUniqueName As String, ByVal MyCaption As String) As LevelMemberCache
        Dim Index1 As Integer
        Dim MyCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet
        Dim MyVirtualErrorInfoBase As VirtualErrorInfoBase
        Dim MyFullName As String
        Dim MyMDX As String
        Dim MyFullNameOfMember As StringCollection
        Dim MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim MyAdomdPosition As Microsoft.AnalysisServices.AdomdClient.Position
        Try

            ' The cache is created on first use.
            If mvarLevelMemberCaches Is Nothing Then mvarLevelMemberCaches = New LevelMemberCaches(Me)

            If mvarLevelMemberCaches.Count > 0 Then
                ' The cache lookup and sibling lookup are the same as in the member-based method,
                ' but they take strings from the caller.
                If mvarLevelMemberCaches(MyUniqueName) IsNot Nothing Then
                    If Not mvarLevelMemberCaches(MyUniqueName).FullName.Equals(String.Empty) Then
                        Return mvarLevelMemberCaches(MyUniqueName)
                    End If
                End If
                ' An empty parent unique name skips the sibling scan and forces a server query.
                If Not MyParentUniqueName.Equals(String.Empty) Then
                    For Index1 = 0 To mvarLevelMemberCaches.Count - 1
                        If mvarLevelMemberCaches(Index1).ParentUniqueName.Equals(MyParentUniqueName) Then
                            Dim LevelMemberCache As New LevelMemberCache(Me)
                            LevelMemberCache.UniqueName = MyUniqueName
                            LevelMemberCache.FullName = mvarLevelMemberCaches(Index1).ParentCaption & ".[" & MyCaption & "]"
                            LevelMemberCache.ParentCaption = mvarLevelMemberCaches(Index1).ParentCaption
                            LevelMemberCache.ParentUniqueName = MyParentUniqueName
                            mvarLevelMemberCaches.Add(LevelMemberCache)
                            Return LevelMemberCache
                        End If
                    Next
                End If
            End If

            MyFullName = String.Empty
            MyCellSet = Nothing
            MyFullNameOfMember = Nothing
            MyMDX = String.Empty

            ' With Depth of zero or less no query is sent, the name stays empty, and the method
            ' returns Nothing.
            If Depth > 0 Then
                MyMDX = "SELECT" & vbNewLine
                MyMDX = MyMDX & "{" & vbNewLine
                For Index1 = Depth To 0 Step -1
                    MyMDX = MyMDX & "Ancestor("
                    MyMDX = MyMDX & MyUniqueName & ","
                    MyMDX = MyMDX & Index1.ToString
                    MyMDX = MyMDX & ")"
                    If Index1 > 0 Then MyMDX = MyMDX & "," & vbNewLine Else MyMDX = MyMDX & vbNewLine
                Next
                MyMDX = MyMDX & "}" & vbNewLine
                MyMDX = MyMDX & "ON AXIS(0)" & vbNewLine
                MyMDX = MyMDX & "FROM" & vbNewLine
                MyMDX = MyMDX & "[" & Me.Cube.Name & "]"

                MyVirtualErrorInfoBase = Nothing
                ' Ancestors are returned from the top level down, because the set lists the
                ' largest distance first.
                MyCellSet = Me.Cube.ExecuteCellSet(MyMDX, MyVirtualErrorInfoBase)
            End If

            If Not MyCellSet Is Nothing Then
                If MyCellSet.Axes(0).Positions.Count > 0 Then
                    MyFullNameOfMember = New StringCollection
                    For Each MyAdomdPosition In MyCellSet.Axes(0).Positions
                        For Each MyAdomdMember In MyAdomdPosition.Members
                            ' Captions are appended in result order, so item 0 is the top ancestor
                            ' and the last item is the member itself.
                            MyFullNameOfMember.Add(MyAdomdMember.Caption)
                        Next
                    Next
                End If
            End If

            If Not MyFullNameOfMember Is Nothing Then
                If MyFullNameOfMember.Count > 0 Then
                    MyFullName = HierarchyUniqueName & "."
                    ' Forward order with inner dots; captions "USA", "WA", "Seattle" under "[Geo]"
                    ' give "[Geo].[USA].[WA].[Seattle]".
                    For Index1 = 0 To MyFullNameOfMember.Count - 1
                        MyFullName = MyFullName & "[" & MyFullNameOfMember.Item(Index1) & "]"
                        If Index1 < MyFullNameOfMember.Count - 1 Then MyFullName = MyFullName & "."
                    Next Index1
                End If
            End If

            If Not MyFullName.Equals(String.Empty) Then

                Dim MyLevelMemberCache = New LevelMemberCache(Me)
                MyLevelMemberCache.UniqueName = MyUniqueName
                MyLevelMemberCache.FullName = MyFullName
                ' The parent unique name stored is the one the caller supplied, whether or not it
                ' matches the queried member's real parent.
                MyLevelMemberCache.ParentUniqueName = MyParentUniqueName
                If Not (MyFullNameOfMember Is Nothing) Then
                    If MyFullNameOfMember.Count > 1 Then
                        MyLevelMemberCache.ParentCaption = HierarchyUniqueName & "."
                        ' The parent path takes items 0 to Count-2, so every caption except the
                        ' member's own; the example above gives "[Geo].[USA].[WA]".
                        For Index1 = 0 To MyFullNameOfMember.Count - 2
                            MyLevelMemberCache.ParentCaption = MyLevelMemberCache.ParentCaption & "[" & MyFullNameOfMember.Item(Index1) & "]"
                            If Index1 < MyFullNameOfMember.Count - 2 Then MyLevelMemberCache.ParentCaption = MyLevelMemberCache.ParentCaption & "."
                        Next Index1
                    End If
                End If
                mvarLevelMemberCaches.Add(MyLevelMemberCache)
                Return MyLevelMemberCache
            End If
        Catch ex As Exception
            GoTo GoToReturnNothing
        End Try
        ' Reached when a cell set had no positions, or when no name was built; both cases return
        ' Nothing.
        GoTo GoToReturnNothing
GoToReturnNothing:
        Return Nothing
    End Function

    ''' <summary>
    ''' This method extract the FullName of member from dimension by iterating over the hierarchy 
    ''' </summary>
    ''' <param name="MyCaption">string Caption of the member</param>
    ''' <param name="MyUniqueName">string UniqueName of the member</param>
    ''' <returns>string FullName of the MyCaption</returns>
    ''' <remarks>
    ''' Invoked to extract FullName of member by the Caption and UniqueName
    ''' </remarks>
    Public Function ExtractFullName(ByVal MyUniqueName As String, ByVal MyParentUniqueName As String, ByVal MyCaption As String) As String

        Dim MyFullName As String
        Dim Index1 As Integer
        Dim MyCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet
        Dim MyVirtualErrorInfoBase As VirtualErrorInfoBase
        Dim MyMDX As String

        Dim MyFullNameOfMember As StringCollection
        Dim MyAdomdPosition As Microsoft.AnalysisServices.AdomdClient.Position
        Dim MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member

        Dim MyLevelMemberCache As LevelMemberCache

        Try

            If mvarLevelMemberCaches Is Nothing Then mvarLevelMemberCaches = New LevelMemberCaches(Me)
            ' Only an exact unique-name hit is used here; this method does no sibling lookup.
            If mvarLevelMemberCaches.Count > 0 Then
                MyLevelMemberCache = mvarLevelMemberCaches(MyUniqueName)
                If Not MyLevelMemberCache Is Nothing Then
                    If Not MyLevelMemberCache.FullName.Equals(String.Empty) Then Return MyLevelMemberCache.FullName
                End If
            End If

            MyFullName = String.Empty
            MyCellSet = Nothing
            MyFullNameOfMember = Nothing
            MyMDX = String.Empty

            ' With a cell set with no positions, MyFullName stays empty. The
            ' method then returns an empty string and caches nothing.
            If Depth >= 0 Then
                ' Unlike the methods above this test includes Depth 0, which sends a query of the
                ' single set Ancestor(X,0).
                MyMDX = "SELECT" & vbNewLine
                MyMDX = MyMDX & "{" & vbNewLine
                For Index1 = Depth To 0 Step -1
                    MyMDX = MyMDX & "Ancestor("
                    MyMDX = MyMDX & MyUniqueName & ","
                    MyMDX = MyMDX & Index1.ToString
                    MyMDX = MyMDX & ")"
                    If Index1 > 0 Then MyMDX = MyMDX & "," & vbNewLine Else MyMDX = MyMDX & vbNewLine
                Next
                MyMDX = MyMDX & "}" & vbNewLine
                MyMDX = MyMDX & "ON AXIS(0)" & vbNewLine
                MyMDX = MyMDX & "FROM" & vbNewLine
                MyMDX = MyMDX & "[" & Me.Cube.Name & "]"

                MyVirtualErrorInfoBase = Nothing
                ' The cell set comes back with the top-level ancestor first, as in
                ' GetLevelMemberCacheByUniqueName.
                MyCellSet = Me.Cube.ExecuteCellSet(MyMDX, MyVirtualErrorInfoBase)
            End If

            If Not MyCellSet Is Nothing Then
                If MyCellSet.Axes(0).Positions.Count > 0 Then
                    MyFullNameOfMember = New StringCollection
                    For Each MyAdomdPosition In MyCellSet.Axes(0).Positions
                        For Each MyAdomdMember In MyAdomdPosition.Members
                            ' Captions are collected in result order, which puts the top ancestor
                            ' at item 0.
                            MyFullNameOfMember.Add(MyAdomdMember.Caption)
                        Next
                    Next
                End If
            End If

            If Not MyFullNameOfMember Is Nothing Then
                If MyFullNameOfMember.Count > 0 Then
                    MyFullName = HierarchyUniqueName & "."
                    For Index1 = 0 To MyFullNameOfMember.Count - 1
                        MyFullName = MyFullName & "[" & MyFullNameOfMember.Item(Index1) & "]"
                        If Index1 < MyFullNameOfMember.Count - 1 Then MyFullName = MyFullName & "."
                    Next Index1
                End If
            End If

            ' The new entry is added to the cache, and MyFullName is then returned through the
            ' Return after the Try block.
            If Not MyFullName.Equals(String.Empty) Then

                MyLevelMemberCache = New LevelMemberCache(Me)
                MyLevelMemberCache.UniqueName = MyUniqueName
                MyLevelMemberCache.FullName = MyFullName
                MyLevelMemberCache.ParentUniqueName = MyParentUniqueName
                If Not (MyFullNameOfMember Is Nothing) Then
                    If MyFullNameOfMember.Count > 1 Then
                        MyLevelMemberCache.ParentCaption = HierarchyUniqueName & "."
                        ' The parent path is built from every caption except the last one, which
                        ' is the member's own.
                        For Index1 = 0 To MyFullNameOfMember.Count - 2
                            MyLevelMemberCache.ParentCaption = MyLevelMemberCache.ParentCaption & "[" & MyFullNameOfMember.Item(Index1) & "]"
                            If Index1 < MyFullNameOfMember.Count - 2 Then MyLevelMemberCache.ParentCaption = MyLevelMemberCache.ParentCaption & "."
                        Next Index1
                    End If
                End If
                mvarLevelMemberCaches.Add(MyLevelMemberCache)
            End If
        Catch ex As Exception
            ' An exception makes the unique name the result instead of an empty string.
            GoTo GoToReturnValue
        End Try

        Return MyFullName
GoToReturnValue:
        MyFullName = MyUniqueName
        Return MyFullName
    End Function

    ''' <summary>
    ''' Fills the level's Members collection from an ADOMD member collection at most once; a
    ''' non-empty collection means loading is already done.
    ''' </summary>
    Private Sub ExtractAdomdMembers(ByRef MyAdomdMembers As Microsoft.AnalysisServices.AdomdClient.MemberCollection)
        If mvarMembers Is Nothing Then mvarMembers = New Members(Me, Nothing)
        If mvarMembers.Count > 0 Then Exit Sub

        Dim MyMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim MyOlapObject As Member
        Try
            ' Any exception ends the loop with no report, and the members added so far are
            ' dropped so that a later call loads the level again.
            For Each MyMember In MyAdomdMembers
                ' For the ORACLE server type the member object is created without the ADOMD member
                ' and gets only its unique name at construction.
                If Me.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.ORACLE Then
                    MyOlapObject = New Member(Me)
                    MyOlapObject.UniqueName = MyMember.UniqueName
                Else
                    MyOlapObject = New Member(Me, MyMember)
                End If

                ' to avoid the connection to the OLAP server here - also used tbe AdomdMember collection
                ' to improve the performance!!!
                MyOlapObject.OlapType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapType.Member
                ' Name, unique name, caption and child count are copied from the ADOMD member for
                ' every server type, so the values used later come from the member already in
                ' hand.
                MyOlapObject.Name = MyMember.Name
                MyOlapObject.UniqueName = MyMember.UniqueName
                MyOlapObject.MemberCaption = MyMember.Caption
                ' ChildCount is converted with CInt, and a count outside the Integer range raises
                ' an exception that the catch handles.
                MyOlapObject.MemberChildrenCardinality = CInt(MyMember.ChildCount)
                mvarMembers.Add(MyOlapObject)
            Next
        Catch ex As Exception
            mvarMembers = New Members(Me, Nothing)
        End Try
    End Sub

#End Region

End Class
