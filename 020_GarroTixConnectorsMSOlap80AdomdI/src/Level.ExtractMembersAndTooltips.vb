' Loads the members of this level from the server's Members schema rowset into mvarMembers, builds
' localized short and long tooltip texts, and builds full caption paths for ADOMD members. Each
' member-loading overload fills the same mvarMembers collection, and on any failure it empties
' that collection entirely. Both tooltips are built on first read and then cached in
' mvarShortTooltip and mvarLongTooltip. Only the short tooltip rebuilds itself when the main
' form's language changes. GetLevelMemberCache uses ExtractFullName to walk a member's parent
' chain, and stores each path it builds in mvarLevelMemberCaches so that later calls for the same
' member or its siblings skip the walk.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Connectors.MSOLAP80
Imports AdomdClient = Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Utility.Objects
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Connectors.MSOLAP80.Utilities

Partial Public Class Level
    Inherits BaseOlapElement
    Implements IHasMemberProperties
    Implements IHierarchy
    Implements ILocalization

    ' Private member for local storage

    'Ovaj dio se odnosi na rad sa cache-om sa brzom pretragom ----------------
    '---------------- Ovaj dio se odnosi na rad sa cache-om sa brzom pretragom

    Friend Sub ExtractMembers()
        ' Starts as Nothing so the Finally block can tell whether a rowset was ever fetched.
        Dim MembersDataTable As DataTable = Nothing
        ' Assigned only on the fallback path below, so the Finally block closes a connection only
        ' when this method opened one itself.
        Dim conn As AdomdClient.AdomdConnection
        Dim mvarMember As Member
        Try
            ' Twelve positional restriction slots (indexes 0 to 11). Slots left as Nothing place
            ' no filter, so the rowset holds every member of this one level of this cube.
            Dim ListOfRestrictions(11) As String

            ListOfRestrictions(0) = Database.Name                                           'Database_Name
            ListOfRestrictions(1) = Nothing                                                 'Catalog_Name
            ListOfRestrictions(2) = Cube.Name
            ListOfRestrictions(3) = Dimension.UniqueName        'Dimension_Unique_Name
            ListOfRestrictions(4) = Me.Heirarchy.UniqueName    'Hierarchy_Unique_Name
            ListOfRestrictions(5) = UniqueName                                             'Level_Unique_Name
            ListOfRestrictions(6) = Nothing                                           'Member_Name
            ListOfRestrictions(7) = Nothing                                           'Tree_OP
            ListOfRestrictions(8) = Nothing                                           'Member_UniqueName
            ListOfRestrictions(9) = Nothing                                           'Member_Type
            ListOfRestrictions(10) = Nothing                                     'TREE_Ancestors
            ListOfRestrictions(11) = Nothing

            Try
                ' When the database has no active connection, nothing is fetched and no fallback
                ' connection is opened, so the table stays Nothing and no members are added.
                If Database.ActiveConnection Is Nothing = False Then
                    If Database.Cubes.Count > 0 Then
                    End If

                    ' Only the first table of the returned DataSet is read.
                    MembersDataTable = Database.ActiveConnection.GetSchemaDataSet(AdomdClient.AdomdSchemaGuid.Members, ListOfRestrictions).Tables(0)
                End If
            Catch e As Exception
                ' Any exception from the shared connection is answered by opening a new connection
                ' from the database's connection string. If this attempt also fails, the outer
                ' Catch runs and clears mvarMembers.
                conn = New AdomdClient.AdomdConnection(Database.ConnectionString)
                conn.Open()
                MembersDataTable = conn.GetSchemaDataSet(AdomdClient.AdomdSchemaGuid.Members, ListOfRestrictions).Tables(0)
            End Try

            If Not MembersDataTable Is Nothing Then
                If (MembersDataTable.Rows Is Nothing) = False Then
                    ' An empty rowset returns at once; the Finally block still runs. mvarMembers
                    ' is never cleared before the loop, so rows are appended to whatever members
                    ' it already holds.
                    If MembersDataTable.Rows.Count <= 0 Then Return
                    For Each MemberRow As System.Data.DataRow In MembersDataTable.Rows
                        ' Each row becomes a new Member whose owner is this Level.
                        mvarMember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member(Me)
                        mvarMember.OlapType = OlapType.Member

                        If IsDBNull(MemberRow("MEMBER_NAME")) = False Then
                            mvarMember.Name = MemberRow("MEMBER_NAME")
                        End If

                        If IsDBNull(MemberRow("MEMBER_UNIQUE_NAME")) = False Then
                            mvarMember.UniqueName = MemberRow("MEMBER_UNIQUE_NAME")
                        End If

                        If IsDBNull(MemberRow("MEMBER_CAPTION")) = False Then
                            mvarMember.MemberCaption = MemberRow("MEMBER_CAPTION")
                        End If

                        If IsDBNull(MemberRow("CHILDREN_CARDINALITY")) = False Then
                            mvarMember.MemberChildrenCardinality = MemberRow("CHILDREN_CARDINALITY")
                        End If

                        ' The default member is found by exact string comparison with the
                        ' hierarchy's DefaultMember. If MEMBER_UNIQUE_NAME was DBNull, the
                        ' comparison uses whatever UniqueName the Member constructor left.
                        If mvarMember.UniqueName = Heirarchy.DefaultMember Then
                            mvarMember.MemberDefault = True
                        Else
                            mvarMember.MemberDefault = False
                        End If

                        ' For servers other than Oracle, each optional column is read inside its
                        ' own Try. A column that is absent or will not convert leaves only that
                        ' one property unset, and the loop goes on.
                        If (Me.ServerType = OlapServerType.ORACLE) = False Then
                            Try
                                If Not IsDBNull(MemberRow("EXPRESSION")) Then
                                    ' The expression is passed through OptimizeMdxCommand, and
                                    ' then every CR+LF pair is removed. A CR or LF that stands
                                    ' alone stays in the text.
                                    mvarMember.MemberExpression = Replace(CommonRoutines.OptimizeMdxCommand(MemberRow("EXPRESSION")), vbCrLf, "")
                                End If
                            Catch exSrv1 As Exception
                            End Try

                            Try
                                If IsDBNull(MemberRow("MEMBER_KEY")) = False Then
                                    mvarMember.MemberKey = MemberRow("MEMBER_KEY")
                                End If

                            Catch exSrvKey As Exception

                            End Try

                            Try
                                If IsDBNull(MemberRow("IS_PLACEHOLDERMEMBER")) = False Then
                                    mvarMember.MemberIsPlaceholder = MemberRow("IS_PLACEHOLDERMEMBER")
                                End If

                            Catch exSrvPH As Exception
                            End Try

                            Try
                                If IsDBNull(MemberRow("IS_DATAMEMBER")) = False Then
                                    mvarMember.MemberIsData = MemberRow("IS_DATAMEMBER")
                                End If

                            Catch exSrvIsData As Exception

                            End Try
                        End If

                        ' A failure anywhere in the loop ends it silently through the outer
                        ' Catch, which drops the members added up to that row.
                        mvarMembers.Add(mvarMember)

                    Next

                End If
            End If

        Catch exSrv5 As Exception
            ' Clears every member in the collection, including members added by earlier calls, not
            ' just the rows from this call.
            mvarMembers.Clear()
        Finally
            If MembersDataTable Is Nothing = False Then
                ' Runs on every exit, including the early Return for an empty rowset.
                MembersDataTable.Clear()

            End If
            ' Closes only the fallback connection opened above. The database's ActiveConnection is
            ' left open for other callers.
            If conn IsNot Nothing Then conn.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Uses the caller's connection and never opens one of its own. The connection is passed ByRef
    ''' but is never reassigned here.
    ''' </summary>
    Friend Sub ExtractMembers(ByRef MyConnection As Microsoft.AnalysisServices.AdomdClient.AdomdConnection)
        Dim MembersDataTable As DataTable = Nothing
        Dim mvarMember As Member
        Try
            Dim ListOfRestrictions(11) As String

            ListOfRestrictions(0) = Database.Name                                           'Database_Name
            ListOfRestrictions(1) = Nothing
            ListOfRestrictions(2) = Cube.Name                                            'Cube_Name
            ListOfRestrictions(3) = Dimension.UniqueName        'Dimension_Unique_Name
            ListOfRestrictions(4) = Heirarchy.UniqueName    'Hierarchy_Unique_Name
            ListOfRestrictions(5) = UniqueName                                             'Level_Unique_Name
            ListOfRestrictions(6) = Nothing                                           'Member_Name
            ListOfRestrictions(7) = Nothing                                           'Tree_OP
            ListOfRestrictions(8) = Nothing                                           'Member_UniqueName
            ListOfRestrictions(9) = Nothing                                           'Member_Type
            ListOfRestrictions(10) = Nothing                                     'TREE_Ancestors
            ListOfRestrictions(11) = Nothing

            ' With no connection the method returns before any fetch, and mvarMembers is left
            ' unchanged.
            If (MyConnection Is Nothing = True) Then Return

            ' There is no fallback connection in this overload. A failed fetch goes straight to
            ' the Catch, which empties mvarMembers.
            MembersDataTable = MyConnection.GetSchemaDataSet(AdomdClient.AdomdSchemaGuid.Members, ListOfRestrictions).Tables(0)

            If Not MembersDataTable Is Nothing Then
                If (MembersDataTable.Rows Is Nothing) = False Then
                    If MembersDataTable.Rows.Count <= 0 Then Return
                    For Each MemberRow As System.Data.DataRow In MembersDataTable.Rows
                        mvarMember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member(Me)
                        mvarMember.OlapType = OlapType.Member


                        If IsDBNull(MemberRow("MEMBER_NAME")) = False Then
                            mvarMember.Name = MemberRow("MEMBER_NAME")
                        End If

                        If IsDBNull(MemberRow("MEMBER_UNIQUE_NAME")) = False Then
                            mvarMember.UniqueName = MemberRow("MEMBER_UNIQUE_NAME")
                        End If

                        If IsDBNull(MemberRow("MEMBER_CAPTION")) = False Then
                            mvarMember.MemberCaption = MemberRow("MEMBER_CAPTION")
                        End If

                        If IsDBNull(MemberRow("CHILDREN_CARDINALITY")) = False Then
                            mvarMember.MemberChildrenCardinality = MemberRow("CHILDREN_CARDINALITY")
                        End If

                        If mvarMember.UniqueName = Heirarchy.DefaultMember Then
                            mvarMember.MemberDefault = True
                        Else
                            mvarMember.MemberDefault = False
                        End If

                        ' Unlike the other overload, there is no per-column Try and no Oracle
                        ' check: a missing EXPRESSION, MEMBER_KEY, IS_PLACEHOLDERMEMBER or
                        ' IS_DATAMEMBER column stops the whole loop, and the rows already read
                        ' are dropped in the Catch.
                        If IsDBNull(MemberRow("EXPRESSION")) = False Then
                            mvarMember.MemberExpression = Replace(CommonRoutines.OptimizeMdxCommand(MemberRow("EXPRESSION")), vbCrLf, "")
                        End If

                        If IsDBNull(MemberRow("MEMBER_KEY")) = False Then
                            mvarMember.MemberKey = MemberRow("MEMBER_KEY")
                        End If

                        If IsDBNull(MemberRow("IS_PLACEHOLDERMEMBER")) = False Then
                            mvarMember.MemberIsPlaceholder = MemberRow("IS_PLACEHOLDERMEMBER")
                        End If

                        If IsDBNull(MemberRow("IS_DATAMEMBER")) = False Then
                            mvarMember.MemberIsData = MemberRow("IS_DATAMEMBER")
                        End If
                        mvarMembers.Add(mvarMember)


                    Next

                End If
            End If

        Catch exSrv1 As Exception
            ' Empties the whole collection, including members loaded before this call.
            mvarMembers.Clear()

        Finally
            If MembersDataTable Is Nothing = False Then
                MembersDataTable.Clear()
            End If
        End Try
    End Sub

    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            Try
                ' Reads the language through reflection from an open form named "FormMain". If
                ' that form or its SelectedLanguage property is missing, the exception is
                ' swallowed, the language check is skipped, and the cached text is kept.
                Dim myForm As System.Windows.Forms.Form = CType(Windows.Forms.Application.OpenForms.Item("FormMain"), System.Windows.Forms.Form)
                Dim propInfo As System.Reflection.PropertyInfo = myForm.GetType.GetProperty("SelectedLanguage")
                Dim value As Object = propInfo.GetValue(myForm, Nothing)
                Dim language As Constants.LanguageEnum
                language = CType(value, Constants.LanguageEnum)

                ' A language change stores the new language, points the resource culture at
                ' mvarCulture, and empties the cache, which forces the block below to rebuild the
                ' text in the new language.
                If language <> SelectedLanguage Then
                    SelectedLanguage = language
                    My.Resources.CubePlayerLocalization.Culture = mvarCulture
                    mvarShortTooltip = ""
                End If

            Catch ex As Exception
            End Try
            ' The text is built only when the cache is empty, so later reads return the stored
            ' string.
            If mvarShortTooltip.Equals(String.Empty) Then


                '***********************************
                '* Short Tooltip
                '***********************************
                Dim _tmp() As String = ReturnCorrectedToolTipTExt()

                ' The padded labels come back five to an array, one per joined label, which is why
                ' indexes 0 to 4 are used. The Else branch uses the same labels without padding.
                If _tmp.Length > 0 Then
                    mvarShortTooltip = mvarShortTooltip & _tmp(0) & ": " & Name & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & _tmp(1) & ": " & Dimension.Name & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & _tmp(2) & ": " & Me.Heirarchy.Name & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & _tmp(3) & ": " & UniqueName & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & _tmp(4) & ": " & Cardinality.ToString
                Else
                    mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_NAME & ": " & Name & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_DIMENSION & ": " & Dimension.Name & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_HIERARCHY & ": " & Me.Heirarchy.Name & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_UNIQUE_NAME & ": " & UniqueName & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_MEMBERS & ": " & Cardinality.ToString
                End If

                ' The description goes after a blank line, a header and a dashed rule. A
                ' description longer than 500 characters is cut to its first 500 characters plus
                ' "...". For example, a 620-character description shows as 503 characters.
                If Description <> "" Then
                    mvarShortTooltip = mvarShortTooltip & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_DESCRIPTION & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & "-----------------" & vbCrLf
                    If Description.Length > 500 Then
                        mvarShortTooltip = mvarShortTooltip & Description.Substring(0, System.Math.Min(500, Description.Length)) & "..."
                    Else
                        mvarShortTooltip = mvarShortTooltip & Description
                    End If
                End If
            End If

            Return mvarShortTooltip
        End Get
    End Property

    ''' <summary>
    ''' Pads the five tooltip labels to one width so the colons that follow them line up. Each label
    ''' gets two spaces plus however many characters it is shorter than the longest label. For
    ''' example, with labels "Name" (4 characters) and "Hierarchy" (9), "Name" gets 2+5 spaces and
    ''' "Hierarchy" gets 2, so both end up 11 characters long.
    ''' </summary>
    Private Function ReturnCorrectedToolTipTExt() As String()
        Dim arr_temp() As String = Nothing
        Try

            Dim temps As String = My.Resources.CubePlayerLocalization.Z00001_NAME + "||" + My.Resources.CubePlayerLocalization.Z00001_DIMENSION + "||" + My.Resources.CubePlayerLocalization.Z00001_HIERARCHY + "||" + My.Resources.CubePlayerLocalization.Z00001_UNIQUE_NAME + "||" + My.Resources.CubePlayerLocalization.Z00001_MEMBERS
            Dim to_longest_word As String = ""
            ' The labels are joined with "||" and then split again. The resulting array is what
            ' the caller indexes and what this method returns.
            arr_temp = Split(temps, "||")
            For Each _temp As String In arr_temp
                ' Because the comparison uses >=, a tie in length is won by the later label. The
                ' chosen width is the same either way.
                If _temp.Length >= to_longest_word.Length Then
                    to_longest_word = _temp
                End If
            Next
            Dim broj_razmaka As Integer = 0
            Dim temp_razmak As String = ""
            Dim str_razmak As String = "  "
            For i As Integer = 0 To arr_temp.Length - 1
                broj_razmaka = to_longest_word.Length - (arr_temp(i)).Length
                str_razmak = "  "
                For z As Integer = 0 To broj_razmaka - 1
                    str_razmak = str_razmak + " "
                Next
                arr_temp(i) = arr_temp(i) + str_razmak
            Next
        Catch ex As Exception

        End Try
        ' If an exception happens before Split, this returns Nothing instead of an array.
        Return arr_temp
    End Function

    '******************************************************************************
    '* Property: LongTooltip
    '******************************************************************************
    '* Gets the long tooltip for the object
    '******************************************************************************
    '* Description of parameters: 
    '* - NA -
    '******************************************************************************
    '* Error numbers raised by this function: 
    '* - NA -
    '******************************************************************************
    '* Remarks:
    '* - NA -
    '******************************************************************************
    Public Overrides ReadOnly Property LongTooltip() As String
        Get
            ' Built once and then cached. Unlike ShortTooltip it never checks the language, so it
            ' keeps the language in which it was first built until something else empties
            ' mvarLongTooltip.
            If mvarLongTooltip.Equals(String.Empty) Then

                '***********************************
                '* Long Tooltip
                '***********************************
                mvarLongTooltip = mvarLongTooltip & My.Resources.CubePlayerLocalization.Z00001_SERVER_NAME & ": " & Server.DisplayName & vbCrLf
                mvarLongTooltip = mvarLongTooltip & My.Resources.CubePlayerLocalization.Z00001_DATABASE_NAME & ": " & Database.Name & vbCrLf
                mvarLongTooltip = mvarLongTooltip & My.Resources.CubePlayerLocalization.Z00001_CUBE_NAME & ": " & Cube.Name & vbCrLf
                mvarLongTooltip = mvarLongTooltip & My.Resources.CubePlayerLocalization.Z00001_DIMENSION & ": " & Dimension.Name & vbCrLf
                mvarLongTooltip = mvarLongTooltip & My.Resources.CubePlayerLocalization.Z00001_HIERARCHY & ": " & Me.Heirarchy.Name & vbCrLf
                mvarLongTooltip = mvarLongTooltip & My.Resources.CubePlayerLocalization.Z00001_LEVEL & ": " & Name & vbCrLf
                mvarLongTooltip = mvarLongTooltip & My.Resources.CubePlayerLocalization.Z00001_UNIQUE_NAME & ": " & UniqueName & vbCrLf
                mvarLongTooltip = mvarLongTooltip & My.Resources.CubePlayerLocalization.Z00001_MEMBERS & ": " & Cardinality.ToString

            End If
            Return mvarLongTooltip
        End Get
    End Property
    ''' <summary>
    ''' Adds the member's caption and then recurses into its parent. The collection therefore ends
    ''' up ordered from the leaf member to the root, and the recursion is as deep as the member's
    ''' level. A Nothing collection is created here and passed back through ByRef.
    ''' </summary>
    Private Sub ExtractFullName(ByRef MyMember As Microsoft.AnalysisServices.AdomdClient.Member, ByRef MyMemberCollection As GarroTix.Strings.StringCollection)


        If MyMemberCollection Is Nothing Then MyMemberCollection = New GarroTix.Strings.StringCollection

        MyMemberCollection.Add(MyMember.Caption)

        If MyMember.Parent Is Nothing = False Then
            ExtractFullName(MyMember.Parent, MyMemberCollection)
        End If
    End Sub

    ''' <summary>
    ''' Builds HierarchyUniqueName followed by the bracketed captions, going from root to leaf. For
    ''' example, if the collected captions are "Paris" then "France", the result is the hierarchy
    ''' unique name followed by ".[France].[Paris]". Any failure returns an empty string.
    ''' </summary>
    Private Function ExtractFullName(ByRef MyMember As Microsoft.AnalysisServices.AdomdClient.Member) As String
        Dim Retval As String = String.Empty
        Dim I As Integer
        Dim MemberCollection As GarroTix.Strings.StringCollection

        Try
            Try

                MemberCollection = New GarroTix.Strings.StringCollection
                ExtractFullName(MyMember, MemberCollection)
                If (MemberCollection Is Nothing) = False Then
                    If MemberCollection.Count > 0 Then
                        Retval = HierarchyUniqueName & "."

                        ' The loop runs backwards because the recursion stores the leaf first. A
                        ' dot is added after every caption except the last one.
                        For I = MemberCollection.Count - 1 To 0 Step -1
                            Retval = Retval & "[" & MemberCollection.Item(I) & "]"
                            If I > 0 Then Retval = Retval + "."
                        Next

                    End If
                End If

            Catch ex As Exception
                Retval = String.Empty
            End Try
        Finally

        End Try

        Return Retval
    End Function

    ''' <summary>
    ''' Returns the cached path entry for an ADOMD member, creating it on first request. It looks in
    ''' three places, in order: a direct cache hit by unique name, then a sibling entry that already
    ''' holds the same parent, then a full walk up the parent chain. Any exception returns Nothing.
    ''' </summary>
    Public Function GetLevelMemberCache(ByVal MyMember As Microsoft.AnalysisServices.AdomdClient.Member) As LevelMemberCache
        Dim LevelMember As LevelMemberCache
        Dim Retval As String = String.Empty
        Dim I As Integer
        Dim MemberCollection As GarroTix.Strings.StringCollection

        Try

            ' The cache collection is created lazily and belongs to this Level.
            If mvarLevelMemberCaches Is Nothing Then mvarLevelMemberCaches = New LevelMemberCaches(Me)

            If mvarLevelMemberCaches.Count > 0 Then

                ' A hit needs both an entry for this unique name and a non-empty FullName. An
                ' entry with an empty FullName falls through and is built again.
                If (mvarLevelMemberCaches(MyMember.UniqueName) Is Nothing) = False Then
                    If mvarLevelMemberCaches(MyMember.UniqueName).FullName.Equals(String.Empty) = False Then
                        Return mvarLevelMemberCaches.Item(MyMember.UniqueName)
                    End If
                End If

                ' Shortcut for siblings: the first cached entry with the same parent unique name
                ' supplies a ready-made ParentCaption, and this member's bracketed caption is
                ' appended to it, so the parent chain is not walked.
                If (MyMember.Parent Is Nothing) = False Then

                    For I = 0 To mvarLevelMemberCaches.Count - 1
                        If (mvarLevelMemberCaches.Item(I).ParentUniqueName.Equals(MyMember.Parent.UniqueName)) Then
                            LevelMember = New LevelMemberCache(Me)
                            LevelMember.UniqueName = MyMember.UniqueName
                            LevelMember.FullName = mvarLevelMemberCaches.Item(I).ParentCaption & ".[" & MyMember.Caption & "]"
                            LevelMember.ParentCaption = mvarLevelMemberCaches.Item(I).ParentCaption
                            LevelMember.ParentUniqueName = MyMember.Parent.UniqueName
                            mvarLevelMemberCaches.Add(LevelMember)
                            Return LevelMember
                        End If
                    Next

                End If
            End If

            ' Full path: the captions are collected from leaf to root and then joined from root to
            ' leaf.
            MemberCollection = New GarroTix.Strings.StringCollection
            ExtractFullName(MyMember, MemberCollection)
            If (MemberCollection Is Nothing) = False Then
                If MemberCollection.Count > 0 Then
                    Retval = HierarchyUniqueName & "."

                    For I = MemberCollection.Count - 1 To 0 Step -1
                        Retval = Retval & "[" & MemberCollection.Item(I) & "]."
                    Next
                    ' Removes the trailing dot left by the loop. For example, captions "Paris",
                    ' "France" and "Europe" give a FullName that ends
                    ' ".[Europe].[France].[Paris]".
                    Retval = Microsoft.VisualBasic.Left(Retval, Retval.Length - 1)

                End If
            End If

            If Retval.Equals(String.Empty) = False Then
                LevelMember = New LevelMemberCache(Me)
                LevelMember.UniqueName = MyMember.UniqueName
                LevelMember.FullName = Retval
                If (MyMember.Parent Is Nothing) = False Then
                    LevelMember.ParentUniqueName = MyMember.Parent.UniqueName
                End If
                If (MemberCollection Is Nothing) = False Then
                    ' ParentCaption is the same path without the leaf, so it is set only when
                    ' there is more than one caption. In the example above it ends
                    ' ".[Europe].[France]". A top-level member leaves ParentCaption unset, and
                    ' leaves ParentUniqueName unset too, because it has no parent.
                    If MemberCollection.Count > 1 Then
                        LevelMember.ParentCaption = HierarchyUniqueName & "."
                        For I = MemberCollection.Count - 1 To 1 Step -1
                            LevelMember.ParentCaption = LevelMember.ParentCaption & "[" & MemberCollection.Item(I) & "]."
                        Next
                        LevelMember.ParentCaption = Microsoft.VisualBasic.Left(LevelMember.ParentCaption, LevelMember.ParentCaption.Length - 1)
                    End If
                End If
                ' Stores the new entry so that later calls for this member, or for its siblings,
                ' can skip the walk.
                mvarLevelMemberCaches.Add(LevelMember)
                Return LevelMember
            End If


        Catch ex As Exception
            Return Nothing
        End Try
        ' Reached only when no path string was built.
        Return Nothing
    End Function

    ''' <summary>
    ''' Predicate matching a cache entry by UniqueName against the shared field mvarUN. Callers set
    ''' mvarUN before they search. Because the field is Shared, its value is common to every Level
    ''' instance.
    ''' </summary>
    Private Shared Function FindLevelMemberCacheUN(ByVal MyLevelMemberCache As LevelMemberCache) As Boolean
        If MyLevelMemberCache.UniqueName.Equals(mvarUN) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same kind of predicate, comparing ParentUniqueName against the shared field mvarPUN, which
    ''' must be set before the search.
    ''' </summary>
    Private Shared Function FindLevelMemberCachePUN(ByVal MyLevelMemberCache As LevelMemberCache) As Boolean
        If MyLevelMemberCache.ParentUniqueName.Equals(mvarPUN) Then
            Return True
        End If
        Return False
    End Function

End Class
