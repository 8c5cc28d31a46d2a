' Resolves unique-name strings against this cube's metadata and its server. Five lookups walk the
' Dimensions collection in memory, matching text without regard to case, first on a dimension's
' unique name, then on a hierarchy's, then on a level's, and they stop at the first dimension that
' matches. Two more search the local calculated members or sets held by the first hierarchy whose
' unique name starts the given name. The rest build a small MDX query against the cube's Name and
' run it through ExecuteCellSet. Each maps the returned member's LevelName back to a Level through
' LevelFromUniqueName and wraps the result as a Member, whose parent chain is filled by calling
' FromUniqueNameParent recursively.
Imports GarroTix.Utilities.Utility.Utility
Imports GarroTix.OLAP.Common.Interop.Shared.Constants
Imports GarroTix.OLAP.Common.Interop.ErrorInfo
Imports GarroTix.Utility
Imports GarroTix.Utilities.Utility
Imports GarroTix.OLAP.Common.Interop.Definitions
Imports GarroTix.Connectors.Common.Interop.Server
Imports GarroTix.OrionCore
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.OLAP.MSOlap80.Interop.Shared.Constants
Imports GarroTix.OLAP.MSOlap80.Interop.Shared.Definitions
Imports GarroTix.OrionCore.AdomdClient
Imports AdomdDef = Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.OracleOLAP.AdomdInterop.Server
Imports System.ComponentModel
Imports GarroTix.MiniGraph
Partial Public Class Cube
    Inherits BaseOlapElement
    Implements ILocalization


#Region "FunctionCheckStrings"

#Region "GetHeirarchyUniqueNameFromString"
    ''' <summary>
    ''' Returns the unique name of the hierarchy named anywhere inside MyCheckString, or an empty
    ''' string when none is found. For example, "[Time].[Fiscal].[2004]" gives "[Time].[Fiscal]" if
    ''' [Time] has a hierarchy with that unique name. ToUpper follows the current culture, so the
    ''' case folding of non-ASCII letters depends on the thread's culture.
    ''' </summary>
    Public Function GetHeirarchyUniqueNameFromString(ByVal MyCheckString As String) As String


        Dim I, P As Integer
        Dim MyResponse As String = ""
        ' Null and empty input both return "" rather than Nothing, so callers test for an empty
        ' result, not for Nothing.
        If MyCheckString Is Nothing Then
            Return MyResponse
        End If
        If MyCheckString = "" Then
            Return MyResponse
        End If

        If Dimensions Is Nothing Then
            Return MyResponse
        End If
        If Dimensions.Count <= 0 Then
            Return MyResponse
        End If

        ' Dimensions are tried in collection order, and the first one whose unique name appears
        ' anywhere in the string is the only one examined.
        For I = 0 To Dimensions.Count - 1
            If MyCheckString.ToUpper.Contains(Dimensions(I).UniqueName.ToUpper) = True Then
                'GET THE UNIQUE NAME
                If Dimensions(I).HasTrueHierarchies = True Then
                    ' The first hierarchy in collection order whose unique name is contained in
                    ' the string wins, so hierarchy order decides between two names that both
                    ' appear.
                    For P = 0 To Dimensions(I).Heirarchies.Count - 1
                        If MyCheckString.ToUpper.Contains(Dimensions(I).Heirarchies(P).UniqueName.ToUpper) = True Then
                            MyResponse = Dimensions(I).Heirarchies(P).UniqueName
                            Return MyResponse
                        End If
                    Next
                Else
                    'USED ADDED LEVELS OR DUMMY
                    If Dimensions(I).Heirarchies(0) Is Nothing = False Then
                        'IF HAS DUMMY AND USER HAS ADDED A LEVEL
                        If MyCheckString.ToUpper.Contains(Dimensions(I).Heirarchies(0).UniqueName.ToUpper) = True Then
                            MyResponse = Dimensions(I).Heirarchies(0).UniqueName
                            Return MyResponse
                        End If
                    End If
                End If
                ' Once a dimension has matched, no later dimension is tried, even if none of its
                ' hierarchies matched. The result is then "".
                Exit For
            End If
        Next
        Return MyResponse
    End Function
#End Region

#Region "GetLevelUniqueNameFromString"
    ''' <summary>
    ''' Returns the unique name of the level named inside MyCheckString, or "" when none is found.
    ''' The string must contain, without regard to case, the dimension's name, then a hierarchy's
    ''' name, then the level's name. Each is checked by containment, not by position.
    ''' </summary>
    Public Function GetLevelUniqueNameFromString(ByVal MyCheckString As String) As String

        Dim I, P, Z As Integer
        Dim MyResponse As String = ""
        If MyCheckString Is Nothing Then
            Return MyResponse
        End If
        If MyCheckString = "" Then
            Return MyResponse
        End If

        If Dimensions Is Nothing Then
            Return MyResponse
        End If
        If Dimensions.Count <= 0 Then
            Return MyResponse
        End If

        For I = 0 To Dimensions.Count - 1
            If MyCheckString.ToUpper.Contains(Dimensions(I).UniqueName.ToUpper) = True Then
                'GET THE UNIQUE NAME
                If Dimensions(I).HasTrueHierarchies = True Then
                    For P = 0 To Dimensions(I).Heirarchies.Count - 1
                        'SEE IF IT CONTAINS THE HEIRARCHY NAME
                        If MyCheckString.ToUpper.Contains(Dimensions(I).Heirarchies(P).UniqueName.ToUpper) = True Then
                            ' A hierarchy with no levels is passed over, and the loop moves on to
                            ' the next hierarchy of the same dimension.
                            If Dimensions(I).Heirarchies(P).Levels.Count > 0 Then
                                ' The first level in collection order whose unique name is
                                ' contained wins. Given "[Time].[Year].[2004]", a level named
                                ' "[Time].[Year]" matches because that text occurs inside the
                                ' string.
                                For Z = 0 To Dimensions(I).Heirarchies(P).Levels.Count - 1
                                    If MyCheckString.ToUpper.Contains(Dimensions(I).Heirarchies(P).Levels(Z).UniqueName.ToUpper) = True Then
                                        MyResponse = Dimensions(I).Heirarchies(P).Levels(Z).UniqueName
                                        Return MyResponse
                                    End If
                                Next
                            End If
                        End If
                    Next
                Else
                    ' Dimensions without true hierarchies are matched only against their first
                    ' hierarchy entry.
                    If Dimensions(I).Heirarchies(0) Is Nothing = False Then
                        If MyCheckString.ToUpper.Contains(Dimensions(I).Heirarchies(0).UniqueName.ToUpper) = True Then
                            If Dimensions(I).Heirarchies(0).Levels.Count > 0 Then
                                For Z = 0 To Dimensions(I).Heirarchies(0).Levels.Count - 1
                                    If MyCheckString.ToUpper.Contains(Dimensions(I).Heirarchies(0).Levels(Z).UniqueName.ToUpper) = True Then
                                        MyResponse = Dimensions(I).Heirarchies(0).Levels(Z).UniqueName
                                        Return MyResponse
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
                ' As in the hierarchy lookup, the first dimension that matches ends the search
                ' whether or not a level was found.
                Exit For
            End If
        Next

        Return MyResponse
    End Function
#End Region

#Region "GetDimensionFromString"
    ''' <summary>
    ''' Returns the first dimension, in collection order, whose unique name occurs anywhere in
    ''' MyCheckString without regard to case, or Nothing. Null or empty input, and a missing or
    ''' empty Dimensions collection, also give Nothing.
    ''' </summary>
    Public Function GetDimensionFromString(ByVal MyCheckString As String) As Dimension


        Dim I As Integer
        If MyCheckString Is Nothing Then
            Return Nothing
        End If
        If MyCheckString = "" Then
            Return Nothing
        End If

        If Dimensions Is Nothing Then
            Return Nothing
        End If
        If Dimensions.Count <= 0 Then
            Return Nothing
        End If

        For I = 0 To Dimensions.Count - 1
            ' Given "[Product].[Category].[Bikes]", a dimension named "[Product]" is returned,
            ' because containment is enough. The string need not be the dimension's name alone.
            If MyCheckString.ToUpper.Contains(Dimensions(I).UniqueName.ToUpper) = True Then
                Return Dimensions(I)
            End If
        Next

        Return Nothing
    End Function

#End Region

#Region "GetHeirarchyFromString"
    ''' <summary>
    ''' GET HEIRARCHY FROM STRING
    ''' </summary>
    ''' <remarks>
    ''' Enhanced 1.0.3.1
    ''' </remarks>
    Public Function GetHeirarchyFromString(ByVal MyCheckString As String) As Heirarchy


        ' Unlike GetHeirarchyUniqueNameFromString, the hierarchy must equal the whole string and
        ' not just appear in it. So "[Time].[Fiscal].[2004]" returns Nothing here while the string
        ' version returns "[Time].[Fiscal]".
        Dim I, P As Integer
        If MyCheckString Is Nothing Then
            Return Nothing
        End If
        If MyCheckString = "" Then
            Return Nothing
        End If

        If Dimensions Is Nothing Then
            Return Nothing
        End If
        If Dimensions.Count <= 0 Then
            Return Nothing
        End If

        For I = 0 To Dimensions.Count - 1
            If MyCheckString.ToUpper.Contains(Dimensions(I).UniqueName.ToUpper) = True Then
                'GET THE UNIQUE NAME
                If Dimensions(I).HasTrueHierarchies = True Then
                    For P = 0 To Dimensions(I).Heirarchies.Count - 1
                        ' Equals on two upper-cased strings means a match ignores case but demands
                        ' the exact text, including brackets and any surrounding spaces.
                        If MyCheckString.ToUpper.Equals(Dimensions(I).Heirarchies(P).UniqueName.ToUpper) = True Then
                            Return Dimensions(I).Heirarchies(P)
                        End If
                    Next
                Else
                    'USED ADDED LEVELS OR DUMMY
                    If Dimensions(I).Heirarchies(0) Is Nothing = False Then
                        'IF HAS DUMMY AND USER HAS ADDED A LEVEL
                        If MyCheckString.ToUpper.Equals(Dimensions(I).Heirarchies(0).UniqueName.ToUpper) = True Then
                            Return Dimensions(I).Heirarchies(0)
                        End If
                    End If
                End If
                ' A dimension whose name matched but whose hierarchies did not ends the search
                ' with Nothing. Later dimensions are not consulted.
                Exit For
            End If
        Next

        Return Nothing
    End Function
#End Region

#Region "GetLevelFromString"
    ''' <summary>
    ''' Returns the Level object chosen by the same rules as GetLevelUniqueNameFromString, except
    ''' that the dimension's unique name must begin the string rather than merely occur in it.
    ''' </summary>
    Public Function GetLevelFromString(ByVal MyCheckString As String) As Level


        Dim I, P, Z As Integer

        If MyCheckString Is Nothing Then
            Return Nothing
        End If
        If MyCheckString = "" Then
            Return Nothing
        End If

        If Dimensions Is Nothing Then
            Return Nothing
        End If
        If Dimensions.Count <= 0 Then
            Return Nothing
        End If

        For I = 0 To Dimensions.Count - 1
            ' StartsWith anchors the dimension at the front, so "[Time].[Year]" matches dimension
            ' [Time], but a string that only mentions [Time] later on does not.
            If MyCheckString.ToUpper.StartsWith(Dimensions(I).UniqueName.ToUpper) = True Then
                'GET THE UNIQUE NAME
                If Dimensions(I).HasTrueHierarchies = True Then
                    For P = 0 To Dimensions(I).Heirarchies.Count - 1
                        'SEE IF IT CONTAINS THE HEIRARCHY NAME
                        If MyCheckString.ToUpper.Contains(Dimensions(I).Heirarchies(P).UniqueName.ToUpper) = True Then
                            If Dimensions(I).Heirarchies(P).Levels.Count > 0 Then
                                For Z = 0 To Dimensions(I).Heirarchies(P).Levels.Count - 1
                                    ' The first level whose unique name is contained is returned,
                                    ' so level order in the collection decides between overlapping
                                    ' names.
                                    If MyCheckString.ToUpper.Contains(Dimensions(I).Heirarchies(P).Levels(Z).UniqueName.ToUpper) = True Then
                                        Return Dimensions(I).Heirarchies(P).Levels(Z)
                                    End If
                                Next
                            End If
                        End If
                    Next
                Else
                    'USED ADDED LEVELS OR DUMMY
                    If Dimensions(I).Heirarchies(0) Is Nothing = False Then
                        'IF HAS DUMMY AND USER HAS ADDED A LEVEL
                        If MyCheckString.ToUpper.Contains(Dimensions(I).Heirarchies(0).UniqueName.ToUpper) = True Then
                            If Dimensions(I).Heirarchies(0).Levels.Count > 0 Then
                                For Z = 0 To Dimensions(I).Heirarchies(0).Levels.Count - 1
                                    If MyCheckString.ToUpper.Contains(Dimensions(I).Heirarchies(0).Levels(Z).UniqueName.ToUpper) = True Then
                                        Return Dimensions(I).Heirarchies(0).Levels(Z)
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
                ' Only the first dimension that starts the string is examined. If nothing matched
                ' inside it, the method returns Nothing.
                Exit For
            End If
        Next

        Return Nothing
    End Function
#End Region

#End Region

#Region "Local Calculations"

#Region "LocalCalculatedMemberFromUniqueName_ObtainOnly"
    ''' <summary>
    ''' Gets the local calculation from the unique name.
    ''' </summary>
    ''' <param name="MyUniqueName">The unique name.</param>
    Public Function LocalCalculatedMemberFromUniqueName(ByVal MyUniqueName As String) As LocalCalculatedMember

        ' Finds a local calculated member by exact unique name. It searches only the hierarchies
        ' whose unique name begins MyUniqueName. Dimensions and MyUniqueName must be set, because
        ' neither is checked for Nothing before use.
        Dim MyDimension As Dimension
        Dim MyHeirarchy As Heirarchy
        Dim MyLocalCalcMember As LocalCalculatedMember = Nothing
        Dim MyLocalCalcMembers As LocalCalculatedMembers
        For Each MyDimension In Dimensions
            If MyDimension.Heirarchies.Count > 0 Then
                For Each MyHeirarchy In MyDimension.Heirarchies
                    ' StartsWith here is case-sensitive, unlike the upper-cased string lookups
                    ' above, so the prefix must match the hierarchy's unique name exactly.
                    If MyUniqueName.StartsWith(MyHeirarchy.UniqueName) = True Then
                        'GO THROUGH LOCAL CALCULATIONS
                        MyLocalCalcMembers = MyHeirarchy.GetLocalCalculatedMembers
                        ' A matching hierarchy that holds no local calculated members ends the
                        ' whole search with Nothing. Other hierarchies that also prefix the name
                        ' are not tried.
                        If MyLocalCalcMembers Is Nothing Then
                            Return Nothing
                        End If
                        If MyLocalCalcMembers.Count <= 0 Then
                            Return Nothing
                        End If

                        For Each MyLocalCalcMember In MyLocalCalcMembers
                            ' Equals is an ordinal, case-sensitive comparison. If no member of a
                            ' non-empty collection matches, the search continues with the
                            ' remaining hierarchies.
                            If MyLocalCalcMember.UniqueName.Equals(MyUniqueName) = True Then
                                'FOUND IT
                                Return MyLocalCalcMember
                            End If
                        Next

                    End If
                Next
            End If
        Next

        Return Nothing
    End Function
#End Region

#Region "LocalCalculatedMemberFromUniqueName_CreateOnly"
    ''' <summary>
    ''' Gets the local calculation from the unique name.
    ''' </summary>
    ''' <param name="MyUniqueName">The unique name.</param>
    Public Function LocalCalculatedMemberFromUniqueName_Create(ByVal MyUniqueName As String) As LocalCalculatedSet

        ' Performs the same lookup over each hierarchy's local calculated sets instead of its
        ' members. It follows the same prefix, early-return and exact-match rules, and it adds
        ' nothing to any collection.
        Dim MyDimension As Dimension
        Dim MyHeirarchy As Heirarchy
        Dim MyLocalCalcMember As LocalCalculatedSet = Nothing
        Dim MyLocalCalcMembers As LocalCalculatedSets
        For Each MyDimension In Dimensions
            If MyDimension.Heirarchies.Count > 0 Then
                For Each MyHeirarchy In MyDimension.Heirarchies
                    If MyUniqueName.StartsWith(MyHeirarchy.UniqueName) = True Then
                        'GO THROUGH LOCAL CALCULATIONS
                        MyLocalCalcMembers = MyHeirarchy.GetLocalCalculatedSets
                        ' As in the member lookup, an empty or missing collection on the first
                        ' prefixing hierarchy returns Nothing at once.
                        If MyLocalCalcMembers Is Nothing Then
                            Return Nothing
                        End If
                        If MyLocalCalcMembers.Count <= 0 Then
                            Return Nothing
                        End If

                        For Each MyLocalCalcMember In MyLocalCalcMembers
                            If MyLocalCalcMember.UniqueName.Equals(MyUniqueName) = True Then
                                'FOUND IT
                                Return MyLocalCalcMember
                            End If
                        Next

                    End If
                Next
            End If
        Next

        Return Nothing
    End Function
#End Region

#End Region

#Region "MemberFromUniqueName"

    ''' <summary>
    ''' MEMBER FROM UNIQUE NAME
    ''' </summary>
    ''' <remarks>
    ''' Enhanced 1.0.2.3
    ''' Enhanced 1.0.3.1
    ''' </remarks>
    Public Function MemberFromUniqueName(ByVal MemberUniqueName As String) As Member


        ' Doubled apostrophes are collapsed and ".CHILDREN" is stripped before the name is placed
        ' in the query text, and it is trimmed only in this method.
        Dim MyCellSet As AdomdDef.CellSet
        Dim MyError As VirtualErrorInfoBase
        Dim MyTempLevel As Level
        Dim MySQL As String = String.Empty

        'JUST IN CASE
        MemberUniqueName = Replace(MemberUniqueName, "''", "'")
        'ENSURE NO CHILDREN PART COMES THROUGH
        MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")

        ' Doubled apostrophes are collapsed: an apostrophe needs no escape inside a bracketed
        ' identifier, so O'Brien and O''Brien both end as O'Brien.
        MySQL = ""
        ' The query puts an empty set on axis 0 and the member, cut to one tuple by Head, on axis
        ' 1. The member therefore arrives on the row axis, and the code reads Axes(1) below, not
        ' Axes(0).
        MySQL = MySQL & "SELECT" & vbCrLf
        MySQL = MySQL & "{}" & vbCrLf
        MySQL = MySQL & "ON AXIS(0)," & vbCrLf
        MySQL = MySQL & "Head" & vbCrLf & "(" & vbCrLf
        MySQL = MySQL & "{" & vbCrLf
        MySQL = MySQL & MemberUniqueName.Trim & vbCrLf
        MySQL = MySQL & "}" & vbCrLf
        MySQL = MySQL & "," & vbCrLf & "1" & vbCrLf
        MySQL = MySQL & ")" & vbCrLf
        MySQL = MySQL & "ON AXIS(1)" & vbCrLf
        MySQL = MySQL & "FROM" & vbCrLf
        ' The cube's Name is wrapped in square brackets. A Name that already carries brackets
        ' would be bracketed twice.
        MySQL = MySQL & "[" & Name & "]"
        MyError = Nothing
        ' Every "|" in the assembled text becomes a line break before execution, including any "|"
        ' inside the member's unique name.
        MySQL = Replace(MySQL, "|", vbCrLf)
        ' The error returned through MyError is not inspected in this method. Success is judged
        ' only by whether a cell set with a member came back.
        MyCellSet = ExecuteCellSet(MySQL, MyError)
        Dim MyTempMember As AdomdDef.Member
        Dim MyPosition As AdomdDef.Position

        'DOES NOT MATTER ABOUT ERROR UNLESS WE GET NO MEMBER

        'HERE ASSUMING ALL GOES WELL
        If MyCellSet Is Nothing = False Then
            ' Axis 1 is the axis holding the Head result. An empty axis there means the server
            ' resolved no member, and the method returns Nothing.
            If MyCellSet.Axes(1).Positions.Count > 0 Then
                MyPosition = MyCellSet.Axes(1).Positions(0)
                If MyPosition.Members.Count > 0 Then
                    'IS THERE A MEMBER USE THE 1ST ONE
                    MyTempMember = MyPosition.Members(0)
                    'NOW WE HAVE THE MEMBER - WE WILL GET THE LEVEL
                    MyTempLevel = Nothing
                    If MyTempMember Is Nothing = False Then
                        ' The server's member is accepted only if its LevelName maps to a Level
                        ' known to this cube. Otherwise the method returns Nothing even though the
                        ' server found the member.
                        MyTempLevel = LevelFromUniqueName(MyTempMember.LevelName)
                    End If
                    If MyTempLevel Is Nothing = False Then
                        'MEMBER IS FOUND
                        Dim MyResponse As Member
                        ' For Oracle servers the Member is built from the Level alone. For other
                        ' servers the ADOMD member is also handed to the constructor.
                        If ServerType = OlapServerType.ORACLE Then
                            MyResponse = New Member(MyTempLevel)
                            MyResponse.UniqueName = MyTempMember.UniqueName
                        Else
                            MyResponse = New Member(MyTempLevel, MyTempMember)
                        End If

                        MyResponse.OlapType = OlapType.Member
                        MyResponse.Name = MyTempMember.Name
                        ' UniqueName is reassigned here in both branches, so the Oracle branch's
                        ' earlier assignment has the same value.
                        MyResponse.UniqueName = MyTempMember.UniqueName
                        MyResponse.MemberCaption = MyTempMember.Caption
                        ' ChildCount is converted with CInt, which raises an OverflowException if
                        ' the count exceeds the Integer range.
                        MyResponse.MemberChildrenCardinality = CInt(MyTempMember.ChildCount)
                        ' Each call queries the server for the parent, and that parent's own
                        ' MembersParent is filled the same way. So a member three levels deep
                        ' costs several further round trips until a query returns no member.
                        MyResponse.MembersParent = FromUniqueNameParent(MyResponse.UniqueName)

                        ' The default flag compares the server's unique name with the hierarchy's
                        ' DefaultMember text using the = operator, so the two strings must match
                        ' in spelling for the flag to be True.
                        If MyResponse.UniqueName = MyTempLevel.Heirarchy.DefaultMember Then
                            MyResponse.MemberDefault = True
                        Else
                            MyResponse.MemberDefault = False
                        End If

                        Return MyResponse
                    End If

                End If
            End If
        End If
        Return Nothing
    End Function
#End Region

#Region "FromUniqueNameMember"
    ''' <summary>
    ''' FROM UNIQUE NAME MEMBER
    ''' </summary>
    ''' <remarks>
    ''' Enhanced 1.0.2.3
    ''' Enhanced 1.0.2.4
    ''' Enhanced 1.0.3.1
    ''' </remarks>
    Public Function FromUniqueNameMember(ByVal MemberUniqueName As String) As Member


        ' Follows the same steps as MemberFromUniqueName with a simpler query: the member set goes
        ' straight onto axis 0, and the name is not trimmed or run through the "|" replacement.
        ' For example, "[Time].[2004].CHILDREN" becomes "[Time].[2004]" before it is placed in the
        ' query.
        Dim MyCellSet As AdomdDef.CellSet
        Dim MyError As VirtualErrorInfoBase
        Dim MyTempLevel As Level
        Dim MySQL As String = String.Empty

        'JUST IN CASE
        MemberUniqueName = Replace(MemberUniqueName, "''", "'")
        'MEMBERS DO NOT HAVE THIS OCCURRING BUT ON MEMBER FROM UNIQUE NAME CHILDREN WAS ADDED IF DIMENSION USE IS CHILDREN
        '1.0.2.4
        'XMLA WILL NOT UNDERSTAND THE .CHILDREN -SO SINCE THIS ISNT NEEDED WE TAKE IT OUT
        MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")


        MySQL = ""
        MySQL = MySQL & "SELECT" & vbCrLf
        MySQL = MySQL & "{" & vbCrLf
        ' Leading or trailing spaces in the name stay in the query text unchanged.
        MySQL = MySQL & MemberUniqueName & vbCrLf
        MySQL = MySQL & "}" & vbCrLf
        MySQL = MySQL & "ON AXIS(0)" & vbCrLf
        MySQL = MySQL & "FROM" & vbCrLf
        MySQL = MySQL & "[" & Name & "]"
        MyError = Nothing
        MyCellSet = ExecuteCellSet(MySQL, MyError)
        Dim MyTempMember As AdomdDef.Member
        Dim MyPosition As AdomdDef.Position

        ' Only this lookup stores the error description, in ErrorMemberRetrieve. The value is set
        ' only when a description exists and is not cleared on a later successful call.
        If MyError Is Nothing = False Then
            If MyError.Description Is Nothing = False Then
                ErrorMemberRetrieve = MyError.Description
            End If
        End If


        If MyCellSet Is Nothing = False Then
            ' With the member on axis 0, the first position's first member is taken, and any
            ' further positions are ignored.
            If MyCellSet.Axes(0).Positions.Count > 0 Then
                MyPosition = MyCellSet.Axes(0).Positions(0)
                If MyPosition.Members.Count > 0 Then
                    'IS THERE A MEMBER USE THE 1ST ONE
                    MyTempMember = MyPosition.Members(0)
                    'NOW WE HAVE THE MEMBER - WE WILL GET THE LEVEL
                    MyTempLevel = Nothing
                    If MyTempMember Is Nothing = False Then
                        MyTempLevel = LevelFromUniqueName(MyTempMember.LevelName)
                    End If
                    If MyTempLevel Is Nothing = False Then
                        'MEMBER IS FOUND
                        Dim MyResponse As Member

                        If ServerType = OlapServerType.ORACLE Then
                            MyResponse = New Member(MyTempLevel)
                            MyResponse.UniqueName = MyTempMember.UniqueName
                        Else
                            MyResponse = New Member(MyTempLevel, MyTempMember)
                        End If


                        MyResponse.OlapType = OlapType.Member
                        MyResponse.Name = MyTempMember.Name
                        MyResponse.UniqueName = MyTempMember.UniqueName
                        MyResponse.MemberCaption = MyTempMember.Caption
                        MyResponse.MemberChildrenCardinality = CInt(MyTempMember.ChildCount)
                        MyResponse.MembersParent = FromUniqueNameParent(MyResponse.UniqueName)

                        If MyResponse.UniqueName = MyTempLevel.Heirarchy.DefaultMember Then
                            MyResponse.MemberDefault = True
                        Else
                            MyResponse.MemberDefault = False
                        End If

                        Return MyResponse
                    End If

                End If
            End If
        End If
        Return Nothing
    End Function
#End Region

#Region "FromUniqueNameParent"
    ''' <summary>
    ''' Gets the parent.
    ''' </summary>
    ''' <param name="MemberUniqueName">Name of the member unique.</param>
    ''' <remarks>
    ''' Enhanced 1.0.2.3
    ''' Enhanced 1.0.3.1
    ''' </remarks>
    Public Function FromUniqueNameParent(ByVal MemberUniqueName As String) As Member


        ' Returns the parent of the named member by appending .Parent to the cleaned name and
        ' running the query against this cube. Because the result's MembersParent is filled by
        ' calling this same method, a single call builds the whole ancestor chain.
        Dim MyCellSet As AdomdDef.CellSet
        Dim MyError As VirtualErrorInfoBase
        Dim MyTempLevel As Level
        Dim MySQL As String = String.Empty

        'JUST IN CASE
        MemberUniqueName = Replace(MemberUniqueName, "''", "'")
        'ENSURE NO CHILDREN PART COMES THROUGH
        MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")

        MySQL = ""
        MySQL = MySQL & "SELECT" & vbCrLf
        MySQL = MySQL & "{" & vbCrLf
        ' For "[Geo].[Europe].[France]" the query selects {[Geo].[Europe].[France].Parent}. The
        ' returned member's LevelName then picks the Level used to build the result.
        MySQL = MySQL & MemberUniqueName & ".Parent" & vbCrLf
        MySQL = MySQL & "}" & vbCrLf
        MySQL = MySQL & "ON AXIS(0)" & vbCrLf
        MySQL = MySQL & "FROM" & vbCrLf
        MySQL = MySQL & "[" & Name & "]"
        MyError = Nothing
        MyCellSet = ExecuteCellSet(MySQL, MyError)
        Dim MyTempMember As AdomdDef.Member
        Dim MyPosition As AdomdDef.Position

        'DOES NOT MATTER ABOUT ERROR UNLESS WE GET NO MEMBER

        'HERE ASSUMING ALL GOES WELL
        If MyCellSet Is Nothing = False Then
            If MyCellSet.Axes(0).Positions.Count > 0 Then
                MyPosition = MyCellSet.Axes(0).Positions(0)
                If MyPosition.Members.Count > 0 Then
                    'IS THERE A MEMBER USE THE 1ST ONE
                    MyTempMember = MyPosition.Members(0)

                    'NOW WE HAVE THE MEMBER - WE WILL GET THE LEVEL
                    MyTempLevel = Nothing
                    If MyTempMember Is Nothing = False Then
                        MyTempLevel = LevelFromUniqueName(MyTempMember.LevelName)
                    End If
                    If MyTempLevel Is Nothing = False Then
                        'MEMBER IS FOUND REFORMAT THE MEMBER LEVELS
                        Dim MyResponse As Member
                        If ServerType = OlapServerType.ORACLE Then
                            ' The Oracle branch resolves the level again from the same LevelName,
                            ' which gives the same lookup as MyTempLevel above.
                            Dim MyLevel As Level = Me.LevelFromUniqueName(MyTempMember.LevelName)
                            MyResponse = New Member(MyLevel)
                            MyResponse.UniqueName = MyTempMember.UniqueName
                        Else
                            MyResponse = New Member(MyTempLevel, MyTempMember)


                        End If


                        MyResponse.OlapType = OlapType.Member
                        MyResponse.Name = MyTempMember.Name
                        MyResponse.UniqueName = MyTempMember.UniqueName
                        MyResponse.MemberCaption = MyTempMember.Caption
                        MyResponse.MemberChildrenCardinality = CInt(MyTempMember.ChildCount)
                        ' The recursion ends only when a query yields no position, no member, or
                        ' no level known to this cube. Each ancestor adds one server query.
                        MyResponse.MembersParent = FromUniqueNameParent(MyResponse.UniqueName)

                        If MyResponse.UniqueName = MyTempLevel.Heirarchy.DefaultMember Then
                            MyResponse.MemberDefault = True
                        Else
                            MyResponse.MemberDefault = False
                        End If

                        Return MyResponse
                    End If

                End If
            End If
        End If
        Return Nothing
    End Function
#End Region

#Region "FromUniqueNameFirstSibling"
    ''' <summary>
    ''' FROM UNIQUE NAME FIRST SIBLING
    ''' </summary>
    ''' <remarks>
    ''' Enhanced 1.0.2.3
    ''' </remarks>
    Public Function FromUniqueNameFirstSibling(ByVal MemberUniqueName As String) As Member


        ' Appends .FirstSibling to the cleaned name and builds the result exactly as the other
        ' server lookups do. The returned member's parent chain is filled by FromUniqueNameParent.
        Dim MyCellSet As AdomdDef.CellSet
        Dim MyError As VirtualErrorInfoBase
        Dim MyTempLevel As Level
        Dim MySQL As String = String.Empty

        'JUST IN CASE
        MemberUniqueName = Replace(MemberUniqueName, "''", "'")
        'ENSURE NO CHILDREN PART COMES THROUGH
        MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")


        MySQL = ""
        MySQL = MySQL & "SELECT" & vbCrLf
        MySQL = MySQL & "{" & vbCrLf
        ' FirstSibling is appended to the cleaned name. A member that is already the first sibling
        ' comes back as itself.
        MySQL = MySQL & MemberUniqueName & ".FirstSibling" & vbCrLf
        MySQL = MySQL & "}" & vbCrLf
        MySQL = MySQL & "ON AXIS(0)" & vbCrLf
        MySQL = MySQL & "FROM" & vbCrLf
        MySQL = MySQL & "[" & Name & "]"
        MyError = Nothing
        MyCellSet = ExecuteCellSet(MySQL, MyError)
        Dim MyTempMember As AdomdDef.Member
        Dim MyPosition As AdomdDef.Position

        'DOES NOT MATTER ABOUT ERROR UNLESS WE GET NO MEMBER

        'HERE ASSUMING ALL GOES WELL
        If MyCellSet Is Nothing = False Then
            If MyCellSet.Axes(0).Positions.Count > 0 Then
                MyPosition = MyCellSet.Axes(0).Positions(0)
                If MyPosition.Members.Count > 0 Then
                    'IS THERE A MEMBER USE THE 1ST ONE
                    MyTempMember = MyPosition.Members(0)
                    'NOW WE HAVE THE MEMBER - WE WILL GET THE LEVEL
                    MyTempLevel = Nothing
                    If MyTempMember Is Nothing = False Then
                        ' If the returned member's level is not one of this cube's levels, the
                        ' method returns Nothing.
                        MyTempLevel = LevelFromUniqueName(MyTempMember.LevelName)
                    End If
                    If MyTempLevel Is Nothing = False Then
                        'MEMBER IS FOUND
                        Dim MyResponse As Member
                        If ServerType = OlapServerType.ORACLE Then
                            MyResponse = New Member(MyTempLevel)
                            MyResponse.UniqueName = MyTempMember.UniqueName
                        Else
                            MyResponse = New Member(MyTempLevel, MyTempMember)
                        End If


                        MyResponse.OlapType = OlapType.Member
                        MyResponse.Name = MyTempMember.Name
                        MyResponse.UniqueName = MyTempMember.UniqueName
                        MyResponse.MemberCaption = MyTempMember.Caption
                        MyResponse.MemberChildrenCardinality = CInt(MyTempMember.ChildCount)
                        ' The sibling's own parent chain is loaded here, so each call costs one
                        ' query for the sibling plus one for each of its ancestors.
                        MyResponse.MembersParent = FromUniqueNameParent(MyResponse.UniqueName)

                        If MyResponse.UniqueName = MyTempLevel.Heirarchy.DefaultMember Then
                            MyResponse.MemberDefault = True
                        Else
                            MyResponse.MemberDefault = False
                        End If

                        Return MyResponse
                    End If

                End If
            End If
        End If
        Return Nothing
    End Function
#End Region

#Region "FromUniqueNameLastSibling"
    ''' <summary>
    ''' FROM UNIQUE NAME LAST SIBLING
    ''' </summary>
    ''' <remarks>
    ''' Enhanced 1.0.2.3
    ''' </remarks>
    Public Function FromUniqueNameLastSibling(ByVal MemberUniqueName As String) As Member


        ' Appends .LastSibling to the cleaned name. It then builds and returns the Member the same
        ' way as FromUniqueNameFirstSibling, or Nothing when no member with a known level comes
        ' back.
        Dim MyCellSet As AdomdDef.CellSet
        Dim MyError As VirtualErrorInfoBase
        Dim MyTempLevel As Level
        Dim MySQL As String = String.Empty

        'JUST IN CASE
        MemberUniqueName = Replace(MemberUniqueName, "''", "'")
        'ENSURE NO CHILDREN PART COMES THROUGH
        MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")

        MySQL = ""
        MySQL = MySQL & "SELECT" & vbCrLf
        MySQL = MySQL & "{" & vbCrLf
        ' LastSibling is appended to the cleaned name. A member that is already the last sibling
        ' comes back as itself.
        MySQL = MySQL & MemberUniqueName & ".LastSibling" & vbCrLf
        MySQL = MySQL & "}" & vbCrLf
        MySQL = MySQL & "ON AXIS(0)" & vbCrLf
        MySQL = MySQL & "FROM" & vbCrLf
        MySQL = MySQL & "[" & Name & "]"
        MyError = Nothing
        MyCellSet = ExecuteCellSet(MySQL, MyError)
        Dim MyTempMember As AdomdDef.Member
        Dim MyPosition As AdomdDef.Position

        'DOES NOT MATTER ABOUT ERROR UNLESS WE GET NO MEMBER

        'HERE ASSUMING ALL GOES WELL
        If MyCellSet Is Nothing = False Then
            If MyCellSet.Axes(0).Positions.Count > 0 Then
                MyPosition = MyCellSet.Axes(0).Positions(0)
                If MyPosition.Members.Count > 0 Then
                    'IS THERE A MEMBER USE THE 1ST ONE
                    MyTempMember = MyPosition.Members(0)
                    'NOW WE HAVE THE MEMBER - WE WILL GET THE LEVEL
                    MyTempLevel = Nothing
                    If MyTempMember Is Nothing = False Then
                        ' The level is looked up from the returned member's LevelName, not from
                        ' the name that was passed in.
                        MyTempLevel = LevelFromUniqueName(MyTempMember.LevelName)
                    End If
                    If MyTempLevel Is Nothing = False Then
                        'MEMBER IS FOUND
                        Dim MyResponse As Member
                        If ServerType = OlapServerType.ORACLE Then
                            MyResponse = New Member(MyTempLevel)
                            MyResponse.UniqueName = MyTempMember.UniqueName
                        Else
                            MyResponse = New Member(MyTempLevel, MyTempMember)
                        End If

                        MyResponse.OlapType = OlapType.Member
                        MyResponse.Name = MyTempMember.Name
                        MyResponse.UniqueName = MyTempMember.UniqueName
                        MyResponse.MemberCaption = MyTempMember.Caption
                        MyResponse.MemberChildrenCardinality = CInt(MyTempMember.ChildCount)
                        MyResponse.MembersParent = FromUniqueNameParent(MyResponse.UniqueName)

                        If MyResponse.UniqueName = MyTempLevel.Heirarchy.DefaultMember Then
                            MyResponse.MemberDefault = True
                        Else
                            MyResponse.MemberDefault = False
                        End If

                        Return MyResponse
                    End If

                End If
            End If
        End If
        Return Nothing
    End Function
#End Region

#Region "FromUniqueNamePreviousMember"
    ''' <summary>
    ''' FROM UNIQUE NAME PREVIOUS MEMBER
    ''' </summary>
    ''' <remarks>
    ''' Enhanced 1.0.2.3
    ''' Enhanced 1.0.3.1
    ''' </remarks>
    Public Function FromUniqueNamePreviousMember(ByVal MemberUniqueName As String) As Member


        ' Appends .PrevMember to the cleaned name and builds the result in the same way as the
        ' other server lookups. Any error from ExecuteCellSet is not inspected.
        Dim MyCellSet As AdomdDef.CellSet
        Dim MyError As VirtualErrorInfoBase
        Dim MyTempLevel As Level
        Dim MySQL As String = String.Empty

        'JUST IN CASE
        MemberUniqueName = Replace(MemberUniqueName, "''", "'")
        'ENSURE NO CHILDREN PART COMES THROUGH
        MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")


        MySQL = ""
        MySQL = MySQL & "SELECT" & vbCrLf
        MySQL = MySQL & "{" & vbCrLf
        ' PrevMember is appended to the cleaned name. When the server returns no position or
        ' member, the method returns Nothing.
        MySQL = MySQL & MemberUniqueName & ".PrevMember" & vbCrLf
        MySQL = MySQL & "}" & vbCrLf
        MySQL = MySQL & "ON AXIS(0)" & vbCrLf
        MySQL = MySQL & "FROM" & vbCrLf
        MySQL = MySQL & "[" & Name & "]"
        MyError = Nothing
        MyCellSet = ExecuteCellSet(MySQL, MyError)
        Dim MyTempMember As AdomdDef.Member
        Dim MyPosition As AdomdDef.Position

        'DOES NOT MATTER ABOUT ERROR UNLESS WE GET NO MEMBER

        'HERE ASSUMING ALL GOES WELL
        If MyCellSet Is Nothing = False Then
            If MyCellSet.Axes(0).Positions.Count > 0 Then
                MyPosition = MyCellSet.Axes(0).Positions(0)
                If MyPosition.Members.Count > 0 Then
                    'IS THERE A MEMBER USE THE 1ST ONE
                    MyTempMember = MyPosition.Members(0)
                    'NOW WE HAVE THE MEMBER - WE WILL GET THE LEVEL
                    MyTempLevel = Nothing
                    If MyTempMember Is Nothing = False Then
                        ' A returned member whose level this cube does not know yields Nothing.
                        MyTempLevel = LevelFromUniqueName(MyTempMember.LevelName)
                    End If
                    If MyTempLevel Is Nothing = False Then
                        'MEMBER IS FOUND
                        Dim MyResponse As Member
                        If ServerType = OlapServerType.ORACLE Then
                            MyResponse = New Member(MyTempLevel)
                            MyResponse.UniqueName = MyTempMember.UniqueName
                        Else
                            MyResponse = New Member(MyTempLevel, MyTempMember)
                        End If

                        MyResponse.OlapType = OlapType.Member
                        MyResponse.Name = MyTempMember.Name
                        MyResponse.UniqueName = MyTempMember.UniqueName
                        MyResponse.MemberCaption = MyTempMember.Caption
                        MyResponse.MemberChildrenCardinality = CInt(MyTempMember.ChildCount)
                        ' As with the other lookups, filling MembersParent triggers one server
                        ' query for each ancestor of the previous member.
                        MyResponse.MembersParent = FromUniqueNameParent(MyResponse.UniqueName)

                        If MyResponse.UniqueName = MyTempLevel.Heirarchy.DefaultMember Then
                            MyResponse.MemberDefault = True
                        Else
                            MyResponse.MemberDefault = False
                        End If

                        Return MyResponse
                    End If

                End If
            End If
        End If
        Return Nothing
    End Function
#End Region

End Class
