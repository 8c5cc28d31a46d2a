Imports System.Windows.Forms
Imports MD = Microsoft.AnalysisServices.AdomdClient
Imports COMDLLS_TRS = GarroTix.Connectors.MSOlap80.ErrorInfo

Partial Public Class Level
    Inherits BaseOlapElement
    Implements IHierarchy
    Implements ILocalization
    Implements GarroTix.Utility.Objects.IHasMemberProperties

    '-------------------------------------------------------
    '- CLASS PROPERTIES
    '-------------------------------------------------------

#Region " Properties "
    ''' <summary>
    ''' Looks a measure up case-insensitively across default groups, then user groups. It then
    ''' tries the eight Sum/Avg YTD/QTD/MTD/WTD names built from each measure's Name. Returns
    ''' Nothing when neither set has groups or nothing matches.
    ''' </summary>
    Public Function MeasureFromUniqueName(ByVal MeasureUniqueName As String) As Measure

        If Me.DefaultMeasureGroups.Count = 0 AndAlso _
                    Me.UserMeasureGroups.Count = 0 Then Return Nothing
        Dim MyMeasure As Measure = Nothing
        '---------------------------------------------------
        '- We want to first check the default groups for the
        '-  added measure if it is not there, then we will
        '-  Check the user created groups
        '--------------------------------------
        '-- Default 
        If Me.DefaultMeasureGroups.Count > 0 Then
            ' Exact names are tried in both group sets before any period-to-date suffix, so a
            ' measure whose own name is "Sales (Sum-YTD)" is returned as itself rather than as
            ' the YTD form of "Sales".
            For Each MyGroup As CPMeasureGroup In Me.DefaultMeasureGroups
                If Not MyGroup Is Nothing Then
                    If MyGroup.Measures.Count > 0 Then
                        For Each MyMeasure In MyGroup.Measures
                            ' MeasureUniqueName must not be Nothing once any group holds a
                            ' measure. These loops run outside any Try, so calling ToUpper on
                            ' it would raise to the caller.
                            If MyMeasure.UniqueName.ToUpper.Equals(MeasureUniqueName.ToUpper) Then
                                Return MyMeasure
                            End If
                        Next
                    End If
                End If
            Next
        End If
        '--------------------------------------
        '-- User 
        If Me.UserMeasureGroups.Count > 0 Then
            For Each MyGroup As CPMeasureGroup In Me.UserMeasureGroups
                If Not MyGroup Is Nothing Then
                    If MyGroup.Measures.Count > 0 Then
                        For Each MyMeasure In MyGroup.Measures
                            If MyMeasure.UniqueName.ToUpper.Equals(MeasureUniqueName.ToUpper) Then
                                Return MyMeasure
                            End If
                        Next
                    End If
                End If
            Next
        End If
        ' Any exception in the variant search is swallowed and the method returns Nothing.
        Try
            If Me.DefaultMeasureGroups.Count > 0 Then
                For Each MyGroup As CPMeasureGroup In Me.DefaultMeasureGroups
                    If Not MyGroup Is Nothing Then
                        If MyGroup.Measures.Count > 0 Then
                            For Each MyMeasure In MyGroup.Measures
                                ' The variant match compares against the measure Name, not its
                                ' UniqueName. For Name "Sales", "[measures].[sales (avg-mtd)]"
                                ' matches the Avg-MTD branch because both sides are
                                ' upper-cased. The matched measure is then indexed with the
                                ' caption and seven empty strings.
                                If MeasureUniqueName.ToUpper.Equals(("[Measures].[" & MyMeasure.Name & " (Sum-YTD)]").ToUpper) Then
                                    Return MyMeasure("Accumulated annual values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & MyMeasure.Name & " (Sum-QTD)]").ToUpper) Then
                                    Return MyMeasure("Accumulated quarterly values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & MyMeasure.Name & " (Sum-MTD)]").ToUpper) Then
                                    Return MyMeasure("Accumulated monthly values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & MyMeasure.Name & " (Sum-WTD)]").ToUpper) Then
                                    Return MyMeasure("Accumulated weekly values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & MyMeasure.Name & " (Avg-YTD)]").ToUpper) Then
                                    Return MyMeasure("Average annual values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & MyMeasure.Name & " (Avg-QTD)]").ToUpper) Then
                                    Return MyMeasure("Average quarterly values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & MyMeasure.Name & " (Avg-MTD)]").ToUpper) Then
                                    Return MyMeasure("Average monthly values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & MyMeasure.Name & " (Avg-WTD)]").ToUpper) Then
                                    Return MyMeasure("Average weekly values", "", "", "", "", "", "", "")
                                End If
                            Next
                        End If
                    End If
                Next
            End If
            '--------------------------------------
            '-- User Custom Format
            If Me.UserMeasureGroups.Count > 0 Then
                For Each MyGroup As CPMeasureGroup In Me.UserMeasureGroups
                    If Not MyGroup Is Nothing Then
                        If MyGroup.Measures.Count > 0 Then
                            For Each MyMeasure In MyGroup.Measures
                                If MeasureUniqueName.ToUpper.Equals(("[Measures].[" & MyMeasure.Name & " (Sum-YTD)]").ToUpper) Then
                                    Return MyMeasure("Accumulated annual values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & MyMeasure.Name & " (Sum-QTD)]").ToUpper) Then
                                    Return MyMeasure("Accumulated quarterly values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & MyMeasure.Name & " (Sum-MTD)]").ToUpper) Then
                                    Return MyMeasure("Accumulated monthly values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & MyMeasure.Name & " (Sum-WTD)]").ToUpper) Then
                                    Return MyMeasure("Accumulated weekly values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & MyMeasure.Name & " (Avg-YTD)]").ToUpper) Then
                                    Return MyMeasure("Average annual values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & MyMeasure.Name & " (Avg-QTD)]").ToUpper) Then
                                    Return MyMeasure("Average quarterly values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & MyMeasure.Name & " (Avg-MTD)]").ToUpper) Then
                                    Return MyMeasure("Average monthly values", "", "", "", "", "", "", "")
                                ElseIf MeasureUniqueName.ToUpper.Equals(("[Measures].[" & MyMeasure.Name & " (Avg-WTD)]").ToUpper) Then
                                    Return MyMeasure("Average weekly values", "", "", "", "", "", "", "")
                                End If
                            Next
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
        Finally
            ' Clearing MyMeasure here does not change a value already being returned, because
            ' each Return evaluates its expression before this block runs.
            MyMeasure = Nothing
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Returns False when there is no client or registered client, when unregistering fails, or
    ''' on any exception.
    ''' </summary>
    Public Function RemoveMeasureGroup(ByRef MyItem As CPMeasureGroup) As Boolean
        Try
            '--------------------------------------
            If Me.Client Is Nothing Then Return False
            '-- Check the client
            If Me.Client.RegisteredClient Is Nothing Then Return False
            ' The client must unregister the group first. If it refuses, the local list is
            ' left untouched and False is returned.
            If Me.Client.RegisteredClient.UnRegisteredMeasureGroup(MyItem) Then
                '-----------------------------------------
                '- Remove the group if there
                If UserMeasureGroups.Count > 0 Then
                    Dim HaveIt As Boolean = False
                    Dim Ix As Integer
                    ' Names are matched case-insensitively. Ix keeps the matching index after
                    ' Exit For, and HaveIt guards the case where the loop ran off the end.
                    ' Only the first match is removed.
                    For Ix = 0 To mvarUserMeasureGroups.Count - 1
                        If mvarUserMeasureGroups.Item(Ix).Name.ToUpper.Equals(MyItem.Name.ToUpper) Then
                            HaveIt = True
                            Exit For
                        End If
                    Next
                    If HaveIt Then mvarUserMeasureGroups.Remove(mvarUserMeasureGroups.Item(Ix))
                End If
                ' True means the client unregistered the group, even when no local group had
                ' its name.
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
        End Try
        Return False
    End Function

    Public Function GetMeasureGroup() As CPMeasureGroup
        '----------------------------------------------------
        '- In the server, this is a query. There can 
        '- only be one measure group, if it does not
        '- exist, create one and use it. AS far as I can see,
        '- it does not matter what you name it.
        '----------------------------------------------------------------------
        Dim MyNewGroupName As String = String.Empty
        Try
            '-- ONE ONLY, NO CODE NEEDED
            If UserMeasureGroups.Count > 0 Then
                ' The first user group is always reused, so this method creates at most one
                ' group.
                Return UserMeasureGroups(0)
            Else
                ' For cube "Sales" the name is "Sales.Group1". If a default group already has
                ' that name, CreateMeasureGroup warns and Nothing comes back.
                MyNewGroupName = Me.Cube.Name & ".Group1"
                Return CreateMeasureGroup(MyNewGroupName)
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Names are compared case-insensitively against both default and user groups. A duplicate
    ''' shows a warning box and returns Nothing. A missing client, a Nothing or empty name, or
    ''' any exception also returns Nothing. The group enters the local list only after the
    ''' client registers it.
    ''' </summary>
    Public Function CreateMeasureGroup(ByVal MyGroupName As String) As CPMeasureGroup
        Try
            Dim MyItem As CPMeasureGroup = Nothing
            If Client Is Nothing Then Return Nothing
            If MyGroupName Is Nothing Then Return Nothing
            If MyGroupName.Equals(String.Empty) Then Return Nothing
            '--------------------------------------------
            '-- Ensure we still do not have one of the 
            '-  very similar name
            '---------------------------------------
            '-- Default Groups
            If Me.mvarDefaultMeasureGroups.Count > 0 Then
                For Each MyGroup As CPMeasureGroup In mvarDefaultMeasureGroups
                    If MyGroup.Name.ToUpper.Equals(MyGroupName.ToUpper) Then
                        MessageBox.Show("Group name already exists.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return Nothing
                    End If
                Next
            End If
            '-----------------------------
            '-- User Groups
            If mvarUserMeasureGroups.Count > 0 Then
                For Each mvarGroup As CPMeasureGroup In mvarUserMeasureGroups
                    If mvarGroup.Name.ToUpper.Equals(MyGroupName.ToUpper) Then
                        MessageBox.Show("Group name already exists.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return Nothing
                    End If
                Next
            End If
            '-------------------------------
            '-- Create the Measure group
            MyItem = New CPMeasureGroup(Me, MeasureGroupEnum.UserDefinedGroup)
            MyItem.Name = MyGroupName
            ' The unique name is the level's unique name plus the bracketed group name. Level
            ' "[Time].[Year]" and group "G1" give "[Time].[Year].[G1]".
            MyItem.UniqueName = Me.UniqueName & ".[" & MyItem.Name & "]"
            '-----------------------------------
            '-- Register it
            If Client.RegisteredClient.RegisteredMeasureGroup(MyItem) Then
                '--------------------
                '-- Add it to the APP COLLECTION
                mvarUserMeasureGroups.Add(MyItem)
                Return MyItem
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The last MDX query used for a specific search. Note that this only relates to the last member search performed on the client
    ''' </summary>
    Public Property SearchMDX() As String
        Get
            ' Written by the FirstX and LastX branches and by the zero-result fallbacks of
            ' both public search methods. A plain operator search that finds members leaves it
            ' unchanged, so it can still hold an earlier search's text.
            Return mvarSearchMDX
        End Get
        Set(ByVal value As String)
            mvarSearchMDX = value
        End Set
    End Property

    ''' <summary>
    ''' Only the first condition chooses the path; the whole set is passed on to LevelSearch.
    ''' Nothing, an empty set or a Nothing first condition returns an empty collection without
    ''' touching SearchMDX.
    ''' </summary>
    Public Function GetMembersByFilter(ByRef MySearchConditions As LevelSearchConditions, Optional ByVal MyInludeMemberProperties As Boolean = True, Optional ByVal MatchCase As Boolean = False, Optional ByVal IsItHierarchy As Boolean = False) As Members
        '----------------------------------------------------------------
        '- If search type = memberfilters then we had to create a member 
        '-    filter.
        '----------------------------------------------------------------
        '---------------------------------------------------
        '- If this is all members
        ' - Call all members
        '---------------------------------------------------
        Dim MyFirstCondition As LevelSearchCondition
        Dim MyRet As Members = New Members(Me, Nothing)
        If MySearchConditions Is Nothing Then Return MyRet
        If MySearchConditions.Count <= 0 Then Return MyRet
        MyFirstCondition = MySearchConditions.Item(0)
        If MyFirstCondition Is Nothing Then Return MyRet
        '---------------------------------------------------
        '- If the condition negates it self in cases 
        '-    when equals, not equal, lt, gt, in, not in, start, 
        '-    not start, end, not end are used this is
        '-    all more cases
        '--------------------------------------------------------
        ' -8-  Format similar to Relational or Multidimensional Data
        '    Sibling 
        '    FirstChild 
        '    LastChild 
        '    FirstSibling 
        '    LastSibling 
        '    NextMember 
        '    PrevMember 
        '    FirstX 
        '    LastX 
        '    ParentByLevels 
        '    ChildByOrdinal
        '-----------------------------------------------
        ' -7-  Format similar to Multidimensional Data 
        '    constant name or Push button (combo box, check box)
        '    ListOf (combo box\list box\check list box office) 
        '    MatchValues   (radio buttons)
        '    RangeValues
        '-----------------------------------------------
        ' -6-  Format similar to Relational Data 
        '    Wildcard.  A wildcard character (% or *) 
        '-----------------------------------------------
        If MyFirstCondition.OperatorType = SearchOperatorTypeEnum.OperatorNone Then
            Select Case MyFirstCondition.ConditionType
                Case SearchConditionTypeEnum.First
                    MyRet = GetMembersByFirstX(MyFirstCondition.MaxCount)
                    ' SearchMDX records HEAD text describing the request and is not executed.
                    ' The members come from a positional fetch on this level, while the text
                    ' names StartLevel. With MaxCount 10 and StartLevel "[Date].[Year]" it
                    ' reads HEAD({[Date].[Year].AllMembers},10), each token on its own line.
                    SearchMDX = "HEAD" & vbCrLf & _
                    "(" & vbCrLf & _
                    "{" & vbCrLf & _
                    MyFirstCondition.StartLevel.UniqueName & ".AllMembers" & vbCrLf & _
                    "}" & vbCrLf & _
                    "," & vbCrLf & _
                    MyFirstCondition.MaxCount.ToString & vbCrLf & _
                    ")"
                    Return MyRet
                Case SearchConditionTypeEnum.Last
                    MyRet = GetMembersByLastX(MyFirstCondition.MaxCount)
                    ' TAIL counterpart of the FirstX text; recorded only, the members come
                    ' from the positional last-N fetch.
                    SearchMDX = "TAIL" & vbCrLf & _
                    "(" & vbCrLf & _
                    "{" & vbCrLf & _
                    MyFirstCondition.StartLevel.UniqueName & ".AllMembers" & vbCrLf & _
                    "}" & vbCrLf & _
                    "," & vbCrLf & _
                    MyFirstCondition.MaxCount.ToString & vbCrLf & _
                    ")"
                    Return MyRet
            End Select
        Else
            '------------------------------------------
            '- Build an MDX Query
            '-   Call the Advanced Member charm
            MyRet = LevelSearch.Search(MySearchConditions, MatchCase)
        End If
        '-- Normalization
        If MyRet Is Nothing Then MyRet = New Members(Me, Nothing)
        '--------------------------------------------
        '- OK, what if this was to catch the top cause of zero
        '--   we cannot catch every single case of the ways
        '   users type search words to go along with operators
        '- So this is a catch all for the top case. It would only
        '-   be invoked if the first part did not find anything
        '------------------------------------------
        If MyRet.Count = 0 AndAlso Cardinality > 0 Then
            MyRet = LevelSearch.Search(MySearchConditions, MatchCase)
            SearchMDX = LevelSearch.SearchMDXlevelSearch
        End If
        Try
        Catch ex As Exception
        End Try
        Return MyRet
    End Function
    ''' <summary>
    ''' myH must be supplied for FirstX and LastX, since its UniqueName goes into SearchMDX. The
    ''' zero-result fallback uses SearchHeirarchy rather than Search. Every exception is
    ''' swallowed, and whatever MyRet held at that point is returned.
    ''' </summary>
    Public Function GetMembersByFilterFromHierarchy(ByRef MySearchConditions As LevelSearchConditions, _
                                    Optional ByVal MyInludeMemberProperties As Boolean = True, _
                                    Optional ByVal MatchCase As Boolean = False, _
                                    Optional ByVal IsItHierarchy As Boolean = False, _
                                    Optional myH As Heirarchy = Nothing) As Members
        '---------------------------------------------------
        '- If get lots of members, start close here
        '---------------------------------------------------
        Dim MyRet As Members = Nothing
        Try
            ' This empty result belongs to myH, but the normalization below builds one owned
            ' by this level. The owner of an empty result therefore depends on the path taken.
            MyRet = New Members(myH)
            '----------------------------------------------------
            '- If search type = memberfilters then we had to create a member 
            '-    filter.
            '----------------------------------------------------------------
            '---------------------------------------------------
            '- If this is all members
            ' - Call all members
            '---------------------------------------------------
            Dim MyFirstCondition As LevelSearchCondition
            If MySearchConditions Is Nothing Then Return MyRet
            If MySearchConditions.Count <= 0 Then Return MyRet
            MyFirstCondition = MySearchConditions.Item(0)
            If MyFirstCondition Is Nothing Then Return MyRet
            '---------------------------------------------------
            '- If the condition negates it self in cases 
            '-    when equals, not equal, lt, gt, in, not in, start, 
            '-    not start, end, not end are used this is
            '-    all more cases
            '--------------------------------------------------------
            ' -8-  Format similar to Relational or Multidimensional Data
            '    Sibling 
            '    FirstChild 
            '    LastChild 
            '    FirstSibling 
            '    LastSibling 
            '    NextMember 
            '    PrevMember 
            '    FirstX 
            '    LastX 
            '    ParentByLevels 
            '    ChildByOrdinal
            '-----------------------------------------------
            ' -7-  Format similar to Multidimensional Data 
            '    constant name or Push button (combo box, check box)
            '    ListOf (combo box\list box\check list box office) 
            '    MatchValues   (radio buttons)
            '    RangeValues
            '-----------------------------------------------
            ' -6-  Format similar to Relational Data 
            '    Wildcard.  A wildcard character (% or *) 
            '-----------------------------------------------
            If MyFirstCondition.OperatorType = SearchOperatorTypeEnum.OperatorNone Then
                Select Case MyFirstCondition.ConditionType
                    Case SearchConditionTypeEnum.First
                        MyRet = LevelSearch.SearchHeirarchyFirstX(MySearchConditions, MatchCase)
                        SearchMDX = "HEAD" & vbCrLf & _
                        "(" & vbCrLf & _
                        "{" & vbCrLf & _
                        myH.UniqueName & ".AllMembers" & vbCrLf & _
                        "}" & vbCrLf & _
                        "," & vbCrLf & _
                        MyFirstCondition.MaxCount.ToString & vbCrLf & _
                        ")"
                        Return MyRet
                    Case SearchConditionTypeEnum.Last
                        MyRet = LevelSearch.SearchHeirarchyLastX(MySearchConditions, MatchCase)
                        SearchMDX = "TAIL" & vbCrLf & _
                        "(" & vbCrLf & _
                        "{" & vbCrLf & _
                        myH.UniqueName & ".AllMembers" & vbCrLf & _
                        "}" & vbCrLf & _
                        "," & vbCrLf & _
                        MyFirstCondition.MaxCount.ToString & vbCrLf & _
                        ")"
                        Return MyRet
                End Select
            Else
                '------------------------------------------
                '- Build an MDX Query
                '-   Call the Advanced Member charm
                MyRet = LevelSearch.Search(MySearchConditions, MatchCase)
            End If
            '-- Normalization
            If MyRet Is Nothing Then MyRet = New Members(Me, Nothing)
            '--------------------------------------------
            '- OK, what if this was to catch the top cause of zero
            '--   we cannot catch every single case of the ways
            '   users type search words to go along with operators
            '- So this is a catch all for the top case. It would only
            '-   be invoked if the first part did not find anything
            '------------------------------------------
            If MyRet.Count <= 0 AndAlso Cardinality > 0 Then
                '------------------------------------------------------
                '- In the end there IS a minimum, in this filter we find it.
                '------------------------------------
                MyRet = LevelSearch.SearchHeirarchy(MySearchConditions, MatchCase)
                SearchMDX = LevelSearch.SearchMDXlevelSearch
            End If
            Try
            Catch ex As Exception
            End Try
        Catch ex As Exception
        End Try
        Return MyRet
    End Function
    Public ReadOnly Property FilteredMembers() As Members
        Get
            ' Created on first read so this property does not return Nothing.
            If mvarFilteredMembers Is Nothing Then mvarFilteredMembers = New Members(Me, Nothing)
            Return mvarFilteredMembers
        End Get
    End Property
    ''' <summary>
    ''' Fetches up to MyTotalMembers members that match one property filter. Returns an empty
    ''' collection when the level has no members. On an error it keeps the members already
    ''' added.
    ''' </summary>
    Private Function GetMembersByFilter(ByVal MyPropertyName As String, ByVal MyPropertyValue As String, ByVal MyMemberFilterType As MD.MemberFilterType, ByVal MyTotalMembers As Integer, Optional ByVal MyInludeMemberProperties As Boolean = True) As Members
        Dim MyFilters(0) As MD.MemberFilter
        Dim MyMember As Member
        Dim MyAdomdMember As MD.Member
        Dim MyAdomdMembers As MD.MemberCollection
        Dim MyListOfMembers As Members = New Members(Me, Nothing)
        Dim Ix As Integer
        '---------------------------------------------------
        '- If get lots of members, start close here
        '---------------------------------------------------
        Try
            If Not Me.Cardinality > 0 Then Return MyListOfMembers
            '----------------------------------------------
            '- This is important. You cannot exactly do first or top N without knowing
            '-   the total Membercount.
            MyFilters(0) = New MD.MemberFilter(MyPropertyName, MyPropertyValue)
            MyFilters(0).FilterType = MyMemberFilterType
            If Me.LevelProperties.Count > 0 AndAlso MyInludeMemberProperties Then
                '--------------------------------------------------
                '- Custom members properties
                Dim MyPropertiesToGet(Me.LevelProperties.Count - 1) As String
                For Ix = 0 To Me.LevelProperties.Count - 1
                    MyPropertiesToGet(Ix) = String.Empty
                    ' Each requested property takes the form LevelUniqueName.[PropertyName],
                    ' for example "[Product].[Category].[Color]".
                    MyPropertiesToGet(Ix) = MyPropertiesToGet(Ix) & Me.UniqueName & "."
                    MyPropertiesToGet(Ix) = MyPropertiesToGet(Ix) & "["
                    MyPropertiesToGet(Ix) = MyPropertiesToGet(Ix) & Me.LevelProperties.Item(Ix).Name
                    MyPropertiesToGet(Ix) = MyPropertiesToGet(Ix) & "]"
                Next
                ' The fetch starts at member 0 and asks for at most MyTotalMembers, with the
                ' single filter built above.
                MyAdomdMembers = Me.AdomdLevel.GetMembers(0, MyTotalMembers, MyPropertiesToGet, MyFilters)
            Else
                '-----------------------------------------------------
                '- NO Member Properties
                MyAdomdMembers = Me.AdomdLevel.GetMembers(0, MyTotalMembers, MyFilters)
            End If

            If MyAdomdMembers Is Nothing Then Exit Try
            If MyAdomdMembers.Count <= 0 Then Exit Try
            For Each MyAdomdMember In MyAdomdMembers
                ' On Oracle servers the Member is built without the ADOMD member, so only the
                ' fields set below are filled.
                If Me.ServerType = OlapServerType.ORACLE Then
                    '--------------------------------------------------------
                    '- Oracle issue before a complete model change
                    MyMember = New Member(Me)
                    MyMember.UniqueName = MyAdomdMember.UniqueName
                Else
                    MyMember = New Member(Me, MyAdomdMember)
                End If
                MyMember.OlapType = OlapType.Member
                MyMember.Name = MyAdomdMember.Name
                MyMember.UniqueName = MyAdomdMember.UniqueName
                MyMember.MemberCaption = MyAdomdMember.Caption
                ' ChildCount is a Long, and CInt raises OverflowException above 2,147,483,647.
                ' The Catch absorbs it, so only the members added before that one are
                ' returned.
                MyMember.MemberChildrenCardinality = CInt(MyAdomdMember.ChildCount)
                If MyMember.UniqueName = Heirarchy.DefaultMember Then
                    MyMember.MemberDefault = True
                Else
                    MyMember.MemberDefault = False
                End If
                '-------------------------------------------
                '- Next retrieve any member properties
                If Me.LevelProperties.Count > 0 AndAlso MyInludeMemberProperties Then
                    ' The measures level never gets custom properties; its name is compared
                    ' case-insensitively.
                    If Not MyAdomdMember.MemberProperties Is Nothing _
                    AndAlso MyAdomdMember.MemberProperties.Count > 0 _
                    AndAlso Not Me.UniqueName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then
                        For Each MyProp As MD.MemberProperty In MyAdomdMember.MemberProperties
                            ' Only properties this level lists by unique name are copied; any
                            ' other property the server returns is dropped.
                            If mvarLevelProperties.Count > 0 AndAlso mvarLevelProperties.ItemByUniqueName(MyProp.UniqueName) IsNot Nothing Then
                                Dim MyMemberProperty As New MemberProperty(MyMember)
                                MyMemberProperty.Name = MyProp.Name
                                MyMemberProperty.UniqueName = MyProp.UniqueName
                                ' A Nothing property value leaves MemberProperty.Value as the
                                ' constructor set it.
                                If Not MyProp.Value Is Nothing Then MyMemberProperty.Value = MyProp.Value
                                MyMember.AddCustomMemberProperty(MyMemberProperty)
                            End If
                        Next
                    End If
                End If
                MyListOfMembers.Add(MyMember)
            Next
        Catch ex As Exception

        End Try
        Return MyListOfMembers
    End Function

#End Region

    '-------------------------------------------------------
    '- CLASS PROPERTIES AND METHODS
    '-------------------------------------------------------

#Region " Methods "
    Private Function GetMembersByLastX(ByVal MyTotalMembers As Integer) As Members
        Dim MySearchLowerBound As Long
        ' Start of the last N by position. With 100 members and N 10 the start is 90, fetching
        ' members 90 to 99. When N exceeds the count, the start is clamped to 0.
        If Me.AdomdLevel Is Nothing Then
            MySearchLowerBound = Me.Members.Count - MyTotalMembers
        Else
            MySearchLowerBound = Me.AdomdLevel.MemberCount - MyTotalMembers
        End If
        If MySearchLowerBound < 0 Then MySearchLowerBound = 0
        Return GetMembers(MySearchLowerBound, MyTotalMembers)
    End Function
    Private Function GetMembersByFirstX(ByVal MyTotalMembers As Integer) As Members
        Return GetMembers(0, MyTotalMembers)
    End Function
    ''' <summary>
    ''' Fetches MyTotalMembers members from position startIx. It reads from the server level
    ''' when there is one, else from this level's cached Members. On an error it returns
    ''' whatever was gathered so far.
    ''' </summary>
    Private Function GetMembers(ByVal startIx As Long, ByVal MyTotalMembers As Long) As Members
        '-----------------------------------------------------------
        '- Allow for adding another set of members into the 
        '-  collection of members you already have.
        '-----------------------------------------------------------
        Dim MyLevel As MD.Level = Me.AdomdLevel
        Dim MyMember As Member
        Dim MyAdomdMember As MD.Member
        Dim MyAdomdMembers As MD.MemberCollection
        Dim MyListOfMembers As Members = New Members(Me, Nothing)
        '---------------------------------------------------
        '- If get lots of members, start close here
        '---------------------------------------------------
        Try
            '--------------------------------------------
            '-- MAKE SURE WE CAN BRING BACK A LEVEL MEMBER
            If Me.Cardinality <= 0 Then Return MyListOfMembers
            If MyLevel Is Nothing Then
                ' CInt raises OverflowException above Int32.MaxValue; the Catch turns that
                ' into an empty result.
                Dim MyStart As Integer = CInt(startIx)
                Dim MyEnd As Integer = CInt(MyTotalMembers)
                ' Only the count is capped to the cached size. MyStart plus MyEnd must still
                ' lie within Me.Members for the copy. With MyEnd 0 the array has upper bound
                ' -1 and nothing is added.
                If MyEnd > Me.Members.Count Then MyEnd = Me.Members.Count
                Dim MyItems(MyEnd - 1) As Member
                Me.Members.CopyTo(MyStart, MyItems, 0, MyEnd)
                MyListOfMembers.AddRange(MyItems)
            Else
                MyAdomdMembers = MyLevel.GetMembers(startIx, MyTotalMembers)
                If MyAdomdMembers Is Nothing Then Exit Try
                If MyAdomdMembers.Count <= 0 Then Exit Try

                For Each MyAdomdMember In MyAdomdMembers
                    If Me.ServerType = OlapServerType.ORACLE Then
                        '--------------------------------------------------------
                        '- Oracle issue before a complete model change
                        MyMember = New Member(Me)
                        MyMember.UniqueName = MyAdomdMember.UniqueName
                    Else
                        MyMember = New Member(Me, MyAdomdMember)
                    End If
                    MyMember.OlapType = OlapType.Member
                    MyMember.Name = MyAdomdMember.Name
                    MyMember.UniqueName = MyAdomdMember.UniqueName
                    MyMember.MemberCaption = MyAdomdMember.Caption
                    MyMember.MemberChildrenCardinality = CInt(MyAdomdMember.ChildCount)
                    If MyMember.UniqueName = Heirarchy.DefaultMember Then
                        MyMember.MemberDefault = True
                    Else
                        MyMember.MemberDefault = False
                    End If
                    MyListOfMembers.Add(MyMember)
                Next
            End If
        Catch ex As Exception

        End Try
        MyAdomdMembers = Nothing
        MyAdomdMember = Nothing
        MyLevel = Nothing
        Return MyListOfMembers

    End Function
    Private Function GetAllMembers(ByVal startIx As Long, ByVal MyTotalMembers As Long) As Members
        MessageBox.Show("Not implemented")
        Return New Members(Me, Nothing)
    End Function

    ''' <summary>
    ''' Adds a bracket only where one is missing at either end; inner text is untouched. "Sales"
    ''' becomes "[Sales]", "[Sales" becomes "[Sales]", and "Time].[Year" becomes
    ''' "[Time].[Year]".
    ''' </summary>
    Private Function NormalizeOlapItemString(ByVal ItemString As String) As String
        '-------------------------------------------------------------------
        '-- Normalize the item string
        '-------------------------------------------------------------
        Dim Result As String = ItemString
        If Not Left(ItemString, 1) = "[" Then Result = "[" & Result
        If Not Right(ItemString, 1) = "]" Then Result = Result & "]"
        Return Result
    End Function
    Private Function ExecuteMDX(ByVal MDXCommand As String, ByRef HasErrors As Boolean, ByRef ErrorInfo As COMDLLS_TRS.VirtualErrorInfoBase) As MD.CellSet
        ' Both outputs are reset before the call so values from an earlier call cannot carry
        ' over. HasErrors stays False within this method.
        ErrorInfo = Nothing
        HasErrors = False
        Return Cube.GetCellSet(MDXCommand, ErrorInfo)

    End Function

#End Region

End Class
