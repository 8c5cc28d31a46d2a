Option Strict On
Option Explicit On
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

''' <summary>
''' Shared helpers for the parameter dialogs. Name lookups try the cube metadata first, then an MDX
''' query against the cube, then parsing of the unique name. Most return an empty string rather than
''' throwing when they fail.
''' </summary>
Friend Class ParameterCommonRoutines
    ''' <summary>
    ''' Prefers the cube's level metadata. It runs a server query only when the member's level, or
    ''' that level's hierarchy or dimension, is not found there.
    ''' </summary>
    Public Shared Function GetMemberDimensionName(ByRef MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube, MyMember As Microsoft.AnalysisServices.AdomdClient.Member, Optional ByVal MyMemberLevelDepth As Integer = 0) As String
        Dim myResult As String = ""
        Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
        MyLevel = MyCube.LevelFromUniqueName(MyMember.LevelName)
        If Not (MyLevel Is Nothing) AndAlso Not (MyLevel.Heirarchy Is Nothing) AndAlso Not (MyLevel.Dimension Is Nothing) Then
            myResult = MyLevel.Dimension.UniqueName
        End If
        If Not (myResult = "") Then
            Return myResult
        Else
            Return GetMemberDimensionName(MyCube, MyMember.UniqueName, MyMemberLevelDepth)
        End If
    End Function
    Public Shared Function GetMemberDimensionName(ByVal MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube, ByVal MemberUniqueName As String, Optional ByVal MemberLevelDepth As Integer = 0) As String
        Dim myResult As String = ""
        Dim myOlapCube As String
        Dim myErrorInfo As VirtualErrorInfoBase
        Try
            If MyCube Is Nothing Then
                GetMemberDimensionName = myResult
                Exit Function
            End If
            myOlapCube = NormalizeOlapItem(MyCube.Name)
            ' Collapsing doubled quotes before doubling every quote gives the same result for
            ' escaped and unescaped input. Both "[A].[B'C]" and "[A].[B''C]" become "[A].[B''C]",
            ' which the single-quoted expression below needs.
            MemberUniqueName = Replace(MemberUniqueName, "''", "'")
            MemberUniqueName = Replace(MemberUniqueName, "'", "''")
            ' Only the exact spellings .CHILDREN and .Children are removed, which turns a set
            ' expression back into a member.
            MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")
            MemberUniqueName = Replace(MemberUniqueName, ".Children", "")
            Dim myCommand As String = ""
            myCommand = myCommand & "WITH" & vbCrLf
            myCommand = myCommand & "MEMBER [Measures].[myMember]" & vbCrLf & "AS " & vbCrLf & "'"
            myCommand = myCommand & MemberUniqueName & ".Dimension.UniqueName" & "'" & vbCrLf
            myCommand = myCommand & "SELECT" & vbCrLf
            myCommand = myCommand & "{" & vbCrLf
            myCommand = myCommand & "[Measures].[myMember]" & vbCrLf
            myCommand = myCommand & "}" & vbCrLf
            myCommand = myCommand & "ON AXIS(0)" & vbCrLf
            myCommand = myCommand & "FROM" & vbCrLf
            myCommand = myCommand & "[" & myOlapCube & "]"
            myErrorInfo = Nothing
            Dim myCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet = MyCube.ExecuteCellSet(myCommand, myErrorInfo)
            If Not (myCellSet Is Nothing) Then
                If (myCellSet.Axes(0).Positions.Count > 0) Then
                    myResult = CStr(myCellSet(0).Value)
                    ' Keeps everything up to and including the "]" before the first separator.
                    ' Example: "[Time].[Year]" has "].[" at 6, so Left keeps "[Time]".
                    If (InStr(myResult, "].[") > 0) Then
                        myResult = Left(myResult, (InStr(myResult, "].[")))
                    ElseIf (InStr(myResult, "].&[") > 0) Then
                        myResult = Left(myResult, (InStr(myResult, "].&[")))
                    End If
                    GetMemberDimensionName = myResult
                    Exit Function
                Else
                    GetMemberDimensionName = String.Empty
                    Exit Function
                End If
            Else
                ' With no cell set, the dimension is parsed from the name instead. The name has
                ' its quotes doubled by this point.
                GetMemberDimensionName = GetMemberDimensionNameFromMemberName(MemberUniqueName, MemberLevelDepth)
            End If
        Catch ex As Exception
            ' A failing query gives an empty string, not the parsed fallback.
            GetMemberDimensionName = String.Empty
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Prefers the hierarchy from cube metadata and falls back to a server query.
    ''' </summary>
    Public Shared Function GetMemberHierarchyName(ByRef MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube, MyMember As Microsoft.AnalysisServices.AdomdClient.Member, Optional ByVal MyMemberLevelDepth As Integer = 0) As String
        Dim myResult As String = ""
        Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
        MyLevel = MyCube.LevelFromUniqueName(MyMember.LevelName)
        If Not (MyLevel Is Nothing) AndAlso Not (MyLevel.Heirarchy Is Nothing) Then
            myResult = MyLevel.Heirarchy.UniqueName
        End If
        If Not (myResult = "") Then
            Return myResult
        Else
            Return GetMemberHierarchyName(MyCube, MyMember.UniqueName, MyMemberLevelDepth)
        End If
    End Function
    Public Shared Function GetMemberHierarchyName(ByVal MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube, ByVal MemberUniqueName As String, Optional ByVal MemberLevelDepth As Integer = 0) As String
        Dim myResult As String = ""
        Dim myOlapCube As String
        Dim myErrorInfo As VirtualErrorInfoBase
        Try
            If MyCube Is Nothing Then
                GetMemberHierarchyName = myResult
                Exit Function
            End If
            myOlapCube = NormalizeOlapItem(MyCube.Name)
            MemberUniqueName = Replace(MemberUniqueName, "''", "'")
            MemberUniqueName = Replace(MemberUniqueName, "'", "''")
            MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")
            MemberUniqueName = Replace(MemberUniqueName, ".Children", "")
            Dim myCommand As String = ""
            myCommand = myCommand & "WITH" & vbCrLf
            myCommand = myCommand & "MEMBER [Measures].[myMember]" & vbCrLf & "AS" & vbCrLf & "'"
            myCommand = myCommand & MemberUniqueName & ".Hierarchy.UniqueName" & "'" & vbCrLf
            myCommand = myCommand & "SELECT" & vbCrLf
            myCommand = myCommand & "{" & vbCrLf
            myCommand = myCommand & "[Measures].[myMember]" & vbCrLf
            myCommand = myCommand & "}" & vbCrLf
            myCommand = myCommand & "ON AXIS(0)" & vbCrLf
            myCommand = myCommand & "FROM" & vbCrLf
            myCommand = myCommand & "[" & myOlapCube & "]"
            myErrorInfo = Nothing
            Dim myCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet = MyCube.ExecuteCellSet(myCommand, myErrorInfo)
            If Not (myCellSet Is Nothing) Then
                ' Unlike the dimension lookup, the hierarchy unique name is returned uncut, for
                ' example "[Time].[Calendar]".
                If (myCellSet.Axes(0).Positions.Count > 0) Then
                    myResult = CStr(myCellSet(0).Value)
                    GetMemberHierarchyName = myResult
                    Exit Function
                Else
                    GetMemberHierarchyName = String.Empty
                    Exit Function
                End If
            Else
                ' The fallback is the dimension parser, which returns the first one or two name
                ' segments depending on MemberLevelDepth.
                GetMemberHierarchyName = GetMemberDimensionNameFromMemberName(MemberUniqueName, MemberLevelDepth)
            End If
        Catch ex As Exception
            GetMemberHierarchyName = String.Empty
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Falls back to the string overload, which asks the server for the member's level.
    ''' </summary>
    Public Shared Function GetMemberLevelName(ByRef MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube, MyMember As Microsoft.AnalysisServices.AdomdClient.Member, Optional ByVal MyMemberLevelDepth As Integer = 0) As String
        Dim myResult As String = ""
        Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
        MyLevel = MyCube.LevelFromUniqueName(MyMember.LevelName)
        If Not (MyLevel Is Nothing) Then
            myResult = MyLevel.UniqueName
        End If
        If Not (myResult = "") Then
            Return myResult
        Else
            Return GetMemberLevelName(MyCube, MyMember.UniqueName, MyMemberLevelDepth)
        End If
    End Function
    ''' <summary>
    ''' Asks the server for the first member of elementName, adding .MEMBERS when useMembersFunction
    ''' is set, and returns that member's level name. levelName starts as the input before clean-up.
    ''' So an empty axis, an exception, or a missing cell set while useMembersFunction is set all
    ''' return elementName exactly as given.
    ''' </summary>
    Public Shared Function GetLevelName(ByVal useMembersFunction As Boolean, ByVal c As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube, ByVal elementName As String, Optional ByVal depth As Integer = 0) As String
        Dim result As String = String.Empty
        Dim membersFunction As String = String.Empty
        Dim levelName As String = elementName
        Try
            If c Is Nothing Then
                Return result
            End If
            Dim olapCube As String = NormalizeOlapItem(c.Name)
            elementName = Replace(elementName, "''", "'")
            elementName = Replace(elementName, ".CHILDREN", "")
            elementName = Replace(elementName, ".Children", "")
            If (useMembersFunction) Then
                membersFunction = ".MEMBERS"
            End If
            Dim command As String = "SELECT" & vbCrLf
            command &= "{" & vbCrLf
            ' Example: "[Time].[Year]" with the members function gives
            ' head({[Time].[Year].MEMBERS},1).Item(0). The doubled braces in the format string
            ' produce literal braces.
            command &= String.Format("head({{{0}{1}}},1).Item(0)", elementName, membersFunction) & vbCrLf
            command &= "}" & vbCrLf
            command &= "ON AXIS(0)" & vbCrLf
            command &= "FROM" & vbCrLf
            command &= "[" & olapCube & "]"
            Dim errorInfo As VirtualErrorInfoBase = Nothing
            Dim cellSet As Microsoft.AnalysisServices.AdomdClient.CellSet = c.ExecuteCellSet(command, errorInfo)
            If Not (cellSet Is Nothing) Then
                If (cellSet.Axes(0).Positions.Count > 0) Then
                    levelName = cellSet.Axes(0).Positions(0).Members(0).LevelName
                End If
                GC.Collect()
                GC.GetTotalMemory(True)
                GC.WaitForPendingFinalizers()
            ElseIf Not useMembersFunction Then
                Dim dimensionName As String = GetMemberDimensionName(c, elementName, depth)
                ' The measures dimension gets a fixed level name instead of one parsed from the
                ' member name.
                If dimensionName = "[Measures]" Then
                    levelName = "[Measures].[MeasuresLevel]"
                Else
                    ' elementName is already escaped here, and the escape pair in the called
                    ' routines leaves it unchanged. An empty caption gives an empty result, and
                    ' that empty result is what lets GetMemberLevelName retry with .MEMBERS.
                    Dim levelCaption As String = ExtractLevelCaption(elementName, depth)
                    If levelCaption <> String.Empty Then
                        levelName = GetMemberHierarchyName(c, elementName, depth) & ".[" & levelCaption & "]"
                    Else
                        levelName = String.Empty
                    End If
                End If
            End If
        Catch exceptionError As System.Exception

        End Try
        Return levelName
    End Function
    ''' <summary>
    ''' The second attempt, which treats the name as a set of members, is made only for Essbase
    ''' cubes and only when the first attempt returns empty. MyCube must be set, because ServerType
    ''' is read after an empty first result.
    ''' </summary>
    Public Shared Function GetMemberLevelName(ByVal MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube, ByVal MemberUniqueName As String, Optional ByVal MemberLevelDepth As Integer = 0) As String
        Dim result As String = GetLevelName(False, MyCube, MemberUniqueName, MemberLevelDepth)
        If result = String.Empty Then
            If (MyCube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Essbase) Then
                result = GetLevelName(True, MyCube, MemberUniqueName, MemberLevelDepth)
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Parses the dimension from the name itself. Segments split on "].[" and "].&amp;[" lose their
    ''' brackets and fill indexes 1 to Count, so Index3 equals Count minus MemberLevelDepth.
    ''' Example: "[Time].[2020].[Q1]" has 3 segments; depth 2 gives 1 and returns "[Time]", and
    ''' depth 0 returns "[Time].[2020]". With only one segment and Index3 not 1, reading index 2
    ''' throws and the result is empty.
    ''' </summary>
    Public Shared Function GetMemberDimensionNameFromMemberName(ByVal MemberUniqueName As String, ByVal MemberLevelDepth As Integer) As String
        Dim myMemberUniqueName As String = String.Empty

        Dim myTempMemberCollection As Microsoft.VisualBasic.Collection
        Dim Index1 As Integer
        Dim Index2 As Integer
        Dim Index3 As Integer

        Dim myTempItemArray() As String
        Dim myTempItemArray1() As String

        Try
            ' A trailing .DATAMEMBER is removed before splitting so it does not end up in the last
            ' segment.
            If (Right(MemberUniqueName, Len(".DATAMEMBER")) = ".DATAMEMBER") Then
                MemberUniqueName = Left(MemberUniqueName, Len(MemberUniqueName) - Len(".DATAMEMBER"))
            End If
            MemberUniqueName = Replace(MemberUniqueName, "''", "'")
            MemberUniqueName = Replace(MemberUniqueName, "'", "''")
            MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")
            MemberUniqueName = Replace(MemberUniqueName, ".Children", "")

            myTempMemberCollection = New Microsoft.VisualBasic.Collection
            myMemberUniqueName = MemberUniqueName
            myTempItemArray = Split(myMemberUniqueName, "].[")
            For Index1 = LBound(myTempItemArray) To UBound(myTempItemArray)
                myTempItemArray1 = Split(myTempItemArray(Index1), "].&[")
                If UBound(myTempItemArray1) > 0 Then
                    For Index2 = LBound(myTempItemArray1) To UBound(myTempItemArray1)
                        myTempMemberCollection.Add(myTempItemArray1(Index2))
                    Next
                Else
                    myTempMemberCollection.Add(myTempItemArray(Index1))
                End If
            Next
            ' Index 0 is left empty; segments occupy 1 to Count.
            ReDim myTempItemArray(myTempMemberCollection.Count)
            For Index1 = 1 To myTempMemberCollection.Count
                myTempItemArray(Index1) = Replace(CStr(myTempMemberCollection(Index1)), "[", "")
                myTempItemArray(Index1) = Replace(myTempItemArray(Index1), "]", "")
            Next
            Index3 = UBound(myTempItemArray) - LBound(myTempItemArray) + 1 - (MemberLevelDepth + 1)
            If (Index3 = 1) Then
                Return "[" & myTempItemArray(1) & "]"
            Else
                Return "[" & myTempItemArray(1) & "].[" & myTempItemArray(2) & "]"
            End If
        Catch ex As Exception
        Finally
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Uses the dimension caption from cube metadata, otherwise the first name segment.
    ''' </summary>
    Public Shared Function ExtractDimensionCaption(ByRef MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube, MyMember As Microsoft.AnalysisServices.AdomdClient.Member) As String
        Dim myResult As String = ""
        Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
        MyLevel = MyCube.LevelFromUniqueName(MyMember.LevelName)
        If Not (MyLevel Is Nothing) AndAlso Not (MyLevel.Heirarchy Is Nothing) AndAlso Not (MyLevel.Dimension Is Nothing) Then
            myResult = MyLevel.Dimension.Caption
        End If
        If Not (myResult = "") Then
            Return myResult
        Else
            Return ExtractDimensionCaption(MyMember.UniqueName)
        End If
    End Function

    ''' <summary>
    ''' Returns the first name segment without brackets, or an empty string when the name has only
    ''' one segment. "].[" is searched first, and "].&amp;[" is used only when the name has no "].["
    ''' at all. Example: "[Time].[2020]" gives "Time".
    ''' </summary>
    Public Shared Function ExtractDimensionCaption(ByVal MemberUniqueName As String) As String
        Dim myDimensionStartPos As Integer
        Dim myDimensionCaption As String
        Try
            If Right(MemberUniqueName, Len(".DATAMEMBER")) = ".DATAMEMBER" Then
                MemberUniqueName = Left(MemberUniqueName, Len(MemberUniqueName) - Len(".DATAMEMBER"))
            End If
            ' strip dimension name to just return the caption without "[" or "]"
            myDimensionStartPos = InStr(1, MemberUniqueName, "].[")
            If myDimensionStartPos > 0 Then
                ' There are two or more elements
                myDimensionCaption = Left(MemberUniqueName, myDimensionStartPos - 1)
                myDimensionCaption = Replace(myDimensionCaption, "[", "")
                myDimensionCaption = Replace(myDimensionCaption, "]", "")
                ' Set dimension caption
                ExtractDimensionCaption = myDimensionCaption
                Exit Function
            Else
                myDimensionStartPos = InStr(1, MemberUniqueName, "].&[")
                If myDimensionStartPos > 0 Then
                    ' There are two or more elements
                    myDimensionCaption = Left(MemberUniqueName, myDimensionStartPos - 1)
                    myDimensionCaption = Replace(myDimensionCaption, "[", "")
                    myDimensionCaption = Replace(myDimensionCaption, "]", "")
                    ' Set dimension caption
                    ExtractDimensionCaption = myDimensionCaption
                    Exit Function
                Else
                    ExtractDimensionCaption = ""
                    Exit Function
                End If
            End If
        Catch ex As Exception
            ExtractDimensionCaption = String.Empty
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Removes every "[" and "]", not just the outer pair. Line breaks are removed after trimming,
    ''' so " Sales \r\n" becomes "Sales ". Callers wrap the result in one pair of brackets for the
    ''' FROM clause.
    ''' </summary>
    Public Shared Function NormalizeOlapItem(ByVal OlapItem As String) As String
        ' Trim spaces
        OlapItem = Trim(OlapItem)

        ' Remove carriage returns
        OlapItem = Replace(OlapItem, vbCrLf, "")

        ' Remove left and right "[" and "]" 
        OlapItem = Replace(OlapItem, "[", "")
        OlapItem = Replace(OlapItem, "]", "")

        ' Return result
        Return OlapItem
    End Function

    Public Shared Function ExtractHierarchyCaption(ByRef MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube, MyMember As Microsoft.AnalysisServices.AdomdClient.Member) As String
        Dim myResult As String = ""
        Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
        MyLevel = MyCube.LevelFromUniqueName(MyMember.LevelName)
        If Not (MyLevel Is Nothing) AndAlso Not (MyLevel.Heirarchy Is Nothing) Then
            myResult = MyLevel.Heirarchy.Caption
        End If
        If Not (myResult = "") Then
            Return myResult
        Else
            Return ExtractHierarchyCaption(MyMember.UniqueName)
        End If
    End Function

    ''' <summary>
    ''' Returns the second name segment, or the only one. Example: "[Time].[Calendar].[Year]" gives
    ''' "Calendar", "[Time]" gives "Time", and "[Time].&amp;[5]" gives "5".
    ''' </summary>
    Public Shared Function ExtractHierarchyCaption(ByVal HierarchyUniqueName As String) As String
        Dim myDimensionArray() As String
        Dim myDimensionCaptionCollection As GarroTix.Strings.StringCollection
        Try
            myDimensionCaptionCollection = New GarroTix.Strings.StringCollection
            myDimensionArray = Split(HierarchyUniqueName, "].[")
            ' strip dimension name to just return the caption without "[" or "]"
            Dim i As Integer
            Dim j As Integer
            Dim myTempItemArray() As String
            For i = myDimensionArray.GetLowerBound(0) To myDimensionArray.GetUpperBound(0)
                myTempItemArray = Split(myDimensionArray(i), "].&[")
                If UBound(myTempItemArray) > 0 Then
                    For j = LBound(myTempItemArray) To UBound(myTempItemArray)
                        myDimensionCaptionCollection.Add(myTempItemArray(j))
                    Next
                Else
                    myDimensionCaptionCollection.Add(myDimensionArray(i))
                End If
            Next
            ReDim myDimensionArray(myDimensionCaptionCollection.Count - 1)
            For i = 0 To myDimensionCaptionCollection.Count - 1
                myDimensionArray(i) = Replace(myDimensionCaptionCollection(i), "[", "")
                myDimensionArray(i) = Replace(myDimensionArray(i), "]", "")
            Next
            Dim myDimensionArrayBounds As Integer = myDimensionArray.GetUpperBound(0) - myDimensionArray.GetLowerBound(0) + 1
            If myDimensionArrayBounds = 1 Then
                Return myDimensionArray(0)
            Else
                Return myDimensionArray(1)
            End If
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function

    Public Shared Function ExtractLevelCaption(ByRef MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube, MyMember As Microsoft.AnalysisServices.AdomdClient.Member, Optional ByVal MemberLevelDepth As Long = 0, Optional ByVal ExtendedAllLevel As Boolean = False) As String
        Dim myResult As String = ""
        Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
        MyLevel = MyCube.LevelFromUniqueName(MyMember.LevelName)
        If Not (MyLevel Is Nothing) Then
            myResult = MyLevel.Caption
        End If
        If Not (myResult = "") Then
            Return myResult
        Else
            Return ExtractLevelCaption(MyMember.UniqueName, MemberLevelDepth, ExtendedAllLevel)
        End If
    End Function

    ''' <summary>
    ''' Splits the name into segments without brackets. It returns the last segment for names of two
    ''' to five segments, or two to four when ExtendedAllLevel is set, and the second segment for
    ''' longer names. A one-segment name throws when index 1 is read and gives an empty string.
    ''' Example: "[Time].[Calendar].[Year]" gives "Year".
    ''' </summary>
    Public Shared Function ExtractLevelCaption(ByVal LevelUniqueName As String, Optional ByVal MemberLevelDepth As Long = 0, Optional ByVal ExtendedAllLevel As Boolean = False) As String
        Dim myMemberArray() As String
        Dim myMemberCaptionCollection As GarroTix.Strings.StringCollection
        Try
            myMemberCaptionCollection = New GarroTix.Strings.StringCollection
            myMemberArray = Split(LevelUniqueName, "].[")
            ' strip member array elements to just caption names
            Dim i As Integer
            Dim j As Integer
            Dim myTempItemArray() As String
            For i = myMemberArray.GetLowerBound(0) To myMemberArray.GetUpperBound(0)
                myTempItemArray = Split(myMemberArray(i), "].&[")
                If UBound(myTempItemArray) > 0 Then
                    For j = LBound(myTempItemArray) To UBound(myTempItemArray)
                        myMemberCaptionCollection.Add(myTempItemArray(j))
                    Next
                Else
                    myMemberCaptionCollection.Add(myMemberArray(i))
                End If
            Next
            ReDim myMemberArray(myMemberCaptionCollection.Count - 1)
            For i = 0 To myMemberCaptionCollection.Count - 1
                myMemberArray(i) = Replace(myMemberCaptionCollection(i), "[", "")
                myMemberArray(i) = Replace(myMemberArray(i), "]", "")
            Next
            ' When the last segment is "(All)", all segments are joined with dots and "All Level"
            ' is appended. Example: "[Time].[(All)]" gives "Time.(All).All Level".
            If ExtendedAllLevel Then
                If myMemberArray(myMemberArray.GetUpperBound(0)) = "(All)" Then
                    LevelUniqueName = ""
                    For i = myMemberArray.GetLowerBound(0) To myMemberArray.GetUpperBound(0)
                        LevelUniqueName &= myMemberArray(i) & "."
                    Next
                    ' If extended, append level caption to end of string
                    Return LevelUniqueName & "All Level"
                End If
                ' The case value is the segment count minus one.
                Select Case myMemberArray.GetUpperBound(0) - myMemberArray.GetLowerBound(0)
                    Case 1
                        Return myMemberArray(1)
                    Case 2
                        Return myMemberArray(2)
                    Case 3
                        Return myMemberArray(3)
                    Case Else
                        Return myMemberArray(1)
                End Select
            Else
                Select Case myMemberArray.GetUpperBound(0) - myMemberArray.GetLowerBound(0)
                    Case 1
                        Return myMemberArray(1)
                    Case 2
                        Return myMemberArray(2)
                    Case 3
                        Return myMemberArray(3)
                    Case 4
                        Return myMemberArray(4)
                    Case Else
                        Return myMemberArray(1)
                End Select
            End If
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Asks the server for a level's dimension unique name. Unlike the member variant, the result
    ''' is not cut and there is no parsing fallback. A missing cell set or an empty axis gives an
    ''' empty string.
    ''' </summary>
    Public Shared Function GetLevelDimensionName(ByVal MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube, ByVal LevelUniqueName As String) As String
        Dim myResult As String = String.Empty
        Dim myOlapCube As String
        Dim myErrorInfo As VirtualErrorInfoBase
        Try
            If MyCube Is Nothing Then
                GetLevelDimensionName = myResult
                Exit Function
            End If
            myOlapCube = NormalizeOlapItem(MyCube.Name)
            LevelUniqueName = Replace(LevelUniqueName, "''", "'")
            LevelUniqueName = Replace(LevelUniqueName, "'", "''")
            ' Strips .AllMembers and .Members, in these exact spellings, so that a set expression
            ' names the level itself.
            LevelUniqueName = Replace(LevelUniqueName, ".AllMembers", "")
            LevelUniqueName = Replace(LevelUniqueName, ".Members", "")
            Dim myCommand As String = ""
            myCommand = myCommand & "WITH" & vbCrLf
            myCommand = myCommand & "MEMBER [Measures].[myMember] AS'" & vbCrLf
            myCommand = myCommand & LevelUniqueName & ".Dimension.UniqueName'" & vbCrLf
            myCommand = myCommand & "SELECT" & vbCrLf
            myCommand = myCommand & "{" & vbCrLf
            myCommand = myCommand & "[Measures].[myMember]" & vbCrLf
            myCommand = myCommand & "}" & vbCrLf
            myCommand = myCommand & "ON AXIS(0)" & vbCrLf
            myCommand = myCommand & "FROM" & vbCrLf
            myCommand = myCommand & "[" & myOlapCube & "]"
            myErrorInfo = Nothing
            Dim myCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet = MyCube.ExecuteCellSet(myCommand, myErrorInfo)
            If Not (myCellSet Is Nothing) Then
                If (myCellSet.Axes(0).Positions.Count > 0) Then
                    myResult = CStr(myCellSet(0).Value)
                    Return myResult
                Else
                    GetLevelDimensionName = String.Empty
                    Exit Function
                End If
            Else
                GetLevelDimensionName = String.Empty
            End If
        Catch ex As Exception
            GetLevelDimensionName = String.Empty
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Works like GetLevelDimensionName but returns the hierarchy unique name.
    ''' </summary>
    Public Shared Function GetLevelHierarchyName(ByVal MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube, ByVal LevelUniqueName As String) As String
        Dim myResult As String = String.Empty
        Dim myOlapCube As String
        Dim myErrorInfo As VirtualErrorInfoBase
        Try
            If MyCube Is Nothing Then
                GetLevelHierarchyName = myResult
                Exit Function
            End If
            myOlapCube = NormalizeOlapItem(MyCube.Name)
            LevelUniqueName = Replace(LevelUniqueName, "''", "'")
            LevelUniqueName = Replace(LevelUniqueName, "'", "''")
            LevelUniqueName = Replace(LevelUniqueName, ".AllMembers", "")
            LevelUniqueName = Replace(LevelUniqueName, ".Members", "")
            Dim myCommand As String = ""
            myCommand = myCommand & "WITH" & vbCrLf
            myCommand = myCommand & "MEMBER [Measures].[myMember] AS'" & vbCrLf
            myCommand = myCommand & LevelUniqueName & ".Hierarchy.UniqueName'" & vbCrLf
            myCommand = myCommand & "SELECT" & vbCrLf
            myCommand = myCommand & "{" & vbCrLf
            myCommand = myCommand & "[Measures].[myMember]" & vbCrLf
            myCommand = myCommand & "}" & vbCrLf
            myCommand = myCommand & "ON AXIS(0)" & vbCrLf
            myCommand = myCommand & "FROM" & vbCrLf
            myCommand = myCommand & "[" & myOlapCube & "]"
            myErrorInfo = Nothing
            Dim myCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet = MyCube.ExecuteCellSet(myCommand, myErrorInfo)
            If Not (myCellSet Is Nothing) Then
                If (myCellSet.Axes(0).Positions.Count > 0) Then
                    myResult = CStr(myCellSet(0).Value)
                    Return myResult
                Else
                    GetLevelHierarchyName = String.Empty
                    Exit Function
                End If
            Else
                GetLevelHierarchyName = String.Empty
            End If
        Catch ex As Exception
            GetLevelHierarchyName = String.Empty
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Returns the last "].[" segment with its "]" characters removed. Example:
    ''' "[Customer].[City].[Population]" gives "Population". A name with no "].[" keeps its leading
    ''' "[".
    ''' </summary>
    Public Shared Function GetMemberPropertyNameFromUniqueName(ByVal MemberPropertyUniqueName As String) As String
        Dim myTempItemArray() As String
        Dim myMemberPropertyName As String = ""
        Try
            myTempItemArray = Split(MemberPropertyUniqueName, "].[")
            myMemberPropertyName = myTempItemArray(UBound(myTempItemArray))
            myMemberPropertyName = Replace(myMemberPropertyName, "]", "")
            Return myMemberPropertyName
        Catch ex As Exception
        End Try
        Return myMemberPropertyName
    End Function

    ' Return Count of Children under MemberUniqueName
    Public Shared Function CountChildren(ByVal MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube, ByVal MemberUniqueName As String) As Integer
        Dim HoldChildrenCount As Integer
        If (MyCube Is Nothing) Then Return 0
        Try

            Dim TempUniqueName As String = MemberUniqueName & ".CHILDREN"
            Dim myOlapCube As String = NormalizeOlapItem(MyCube.Name)
            TempUniqueName = Replace(TempUniqueName, """", """""")
            TempUniqueName = Replace(TempUniqueName, "'", "''")

            Dim myCommand As String = ""
            myCommand = myCommand & "WITH SET TempSetCount AS" & vbCrLf
            myCommand = myCommand & "'" & vbCrLf
            myCommand = myCommand & TempUniqueName & vbCrLf
            myCommand = myCommand & "'" & vbCrLf
            myCommand = myCommand & "MEMBER [Measures].[TempCountValue] AS" & vbCrLf
            myCommand = myCommand & "'" & vbCrLf
            myCommand = myCommand & "TempSetCount.Count" & vbCrLf
            myCommand = myCommand & "'" & vbCrLf
            myCommand = myCommand & "SELECT" & vbCrLf
            myCommand = myCommand & "{" & vbCrLf
            myCommand = myCommand & "[Measures].[TempCountValue]" & vbCrLf
            myCommand = myCommand & "}" & vbCrLf
            myCommand = myCommand & "ON AXIS(0)" & vbCrLf
            myCommand = myCommand & "FROM" & vbCrLf
            myCommand = myCommand & "[" & myOlapCube & "]"
            Dim myErrorInfo As VirtualErrorInfoBase = Nothing
            Dim myCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet = MyCube.ExecuteCellSet(myCommand, myErrorInfo)
            HoldChildrenCount = 0
            If Not (myCellSet Is Nothing) Then
                HoldChildrenCount = CInt(myCellSet(0).Value)
            End If
            Return HoldChildrenCount
        Catch ex As Exception
            Return HoldChildrenCount
        End Try
    End Function
    ''' <summary>
    ''' Normalises MDX text. Each "|" becomes a line break, tabs become three spaces, runs of line
    ''' breaks collapse to one, and leading spaces after each line break are removed. Example:
    ''' "A|||B" becomes "A" CRLF CRLF "B" after one Replace pass, and "A" CRLF "B" after the next
    ''' pass. Leading spaces are removed after blank lines are collapsed, so a line holding only
    ''' spaces becomes an empty line that remains. Nothing comes back as Nothing because Length
    ''' throws and the Finally returns the current value; an empty string comes back empty.
    ''' </summary>
    Public Shared Function OptimizeMdxCommand(ByVal MyInputString As String) As String
        Dim myResult As String = String.Empty
        Dim myInStr As Integer
        Try
            myResult = MyInputString
            ' String.Trim also strips CR and LF, unlike the VB Trim used in most other routines
            ' here, so leading and trailing line breaks are removed as well.
            If myResult.Length > 0 Then
                ' replace the "|" separators with carriage returns
                myResult = Replace(myResult, "|", vbCrLf)

                ' Replace tabs with three spaces
                myResult = Replace(myResult, vbTab, "   ")

                ' Trim input string of any trailing and leading spaces
                myResult = myResult.Trim()

                ' Loop until no more consecutive carriage returns remain
                While True
                    ' Find the first occurence of two carriage return and linefeed combinations in sequence
                    myInStr = InStr(1, myResult, vbCrLf & vbCrLf, CompareMethod.Text)
                    ' check for a two consecutive carriage return and linefeed combination
                    If (myInStr > 0) Then
                        ' Replace two combinations with one
                        myResult = Replace(myResult, vbCrLf & vbCrLf, vbCrLf)
                        ' Trim spaces again
                        myResult = myResult.Trim()
                    Else
                        ' Exit if no two combinations in sequence can be found
                        Exit While
                    End If
                End While

                ' Loop until no carriage return is followed by a space
                While True
                    ' Find the first occurence of one carriage return and linefeed followed by a space " "
                    myInStr = InStr(1, myResult, vbCrLf & " ", CompareMethod.Text)
                    ' check for an occurence
                    If (myInStr > 0) Then
                        ' Remove the space following the carriage return and linefeed
                        myResult = Replace(myResult, vbCrLf & " ", vbCrLf)
                        ' Trim spaces again
                        myResult = myResult.Trim()
                    Else
                        ' Exit if no occurence can be found
                        Exit While
                    End If
                End While

                ' remove leading carriage returns
                If (Left(myResult, vbCrLf.Length) = vbCrLf) Then
                    myResult = Mid(myResult, vbCrLf.Length + 1)
                End If

                ' remove trailing carriage returns
                If (Right(myResult, vbCrLf.Length) = vbCrLf) Then
                    myResult = Mid(myResult, 1, myResult.Length - vbCrLf.Length)
                End If
            End If
            ' Return result
            Return myResult
        Catch ex As Exception
        Finally
            OptimizeMdxCommand = myResult
        End Try
    End Function
    ''' <summary>
    ''' Sorts the rows of a two-dimensional array in place by the integer in column 1, or in column
    ''' 2 when MySortOnFirstIndex is False, moving both columns together. Columns are addressed as 1
    ''' and 2, so the second dimension must be one-based, as in SplitStringByTokens. A MyLastElement
    ''' of zero or less means all rows.
    ''' </summary>
    Public Shared Sub BubbleSort2DimensionalArray(ByVal MyArrayToSort As System.Array, Optional ByVal MySortOnFirstIndex As Boolean = True, Optional ByVal MyLastElement As Integer = -1, Optional ByVal MySortDescending As Boolean = False)
        Dim Index1 As Integer
        Dim Index2 As Integer
        Dim Index3 As Integer
        Dim Index4 As Integer
        Dim MyCounterValue1 As Object = Nothing
        Dim MyCounterValue2 As Object = Nothing
        If MyLastElement <= 0 Then
            MyLastElement = UBound(MyArrayToSort) - LBound(MyArrayToSort) + 1
        End If
        Index1 = LBound(MyArrayToSort)
        Index3 = MyLastElement
        If MySortOnFirstIndex Then
            Do
                Index2 = Index3 - 1
                Index3 = 0
                For Index4 = Index1 To Index2
                    MyCounterValue1 = MyArrayToSort.GetValue(Index4, 1)
                    MyCounterValue2 = MyArrayToSort.GetValue(Index4, 2)
                    ' Xor inverts the comparison for descending order. This also swaps equal keys,
                    ' so ties do not keep their order.
                    If CInt(MyCounterValue1) > CInt(MyArrayToSort.GetValue(Index4 + 1, 1)) Xor MySortDescending Then
                        MyArrayToSort.SetValue(MyArrayToSort.GetValue(Index4 + 1, 1), Index4, 1)
                        MyArrayToSort.SetValue(MyArrayToSort.GetValue(Index4 + 1, 2), Index4, 2)
                        MyArrayToSort.SetValue(MyCounterValue1, Index4 + 1, 1)
                        MyArrayToSort.SetValue(MyCounterValue2, Index4 + 1, 2)
                        ' Records the last swap. The next pass stops before it because the rows
                        ' after it are already in place, and a pass with no swap ends the sort.
                        Index3 = Index4
                    End If
                Next
            Loop While Index3 > 0
        Else
            Do
                Index2 = Index3 - 1
                Index3 = 0
                For Index4 = Index1 To Index2
                    MyCounterValue1 = MyArrayToSort.GetValue(Index4, 1)
                    MyCounterValue2 = MyArrayToSort.GetValue(Index4, 2)
                    If CInt(MyCounterValue2) > CInt(MyArrayToSort.GetValue(Index4 + 1, 2)) Xor MySortDescending Then
                        MyArrayToSort.SetValue(MyArrayToSort.GetValue(Index4 + 1, 1), Index4, 1)
                        MyArrayToSort.SetValue(MyArrayToSort.GetValue(Index4 + 1, 2), Index4, 2)
                        MyArrayToSort.SetValue(MyCounterValue1, Index4 + 1, 1)
                        MyArrayToSort.SetValue(MyCounterValue2, Index4 + 1, 2)
                        Index3 = Index4
                    End If
                Next
            Loop While Index3 > 0
        End If
    End Sub

    ''' <summary>
    ''' Returns the 1-based position of the first case-insensitive occurrence of TokenToFind, at or
    ''' after MinimumPosition, that meets all of these conditions:
    ''' </summary>
    Public Shared Function FindMDXTokenPosition(ByVal StringToSearch As String, ByVal TokenToFind As String, Optional ByVal MinimumPosition As Long = 1, Optional ByVal FindStandaloneToken As Boolean = False, Optional ByVal IgnoreQuotes As Boolean = False) As Integer
        ' Value to return
        Dim myResult As Integer

        ' Local Variables to count various token members
        Dim myLeftParentheses As Integer
        Dim myRightParentheses As Integer
        Dim myLeftCurlyBraces As Integer
        Dim myRightCurlyBraces As Integer
        Dim myLeftBrakets As Integer
        Dim myRightBrakets As Integer
        Dim myIsStandaloneToken As Boolean
        Dim mySingleQuotes As Integer
        Dim myDoubleQuotes As Integer

        ' Local Variables to be used in search algorithm
        Dim CurrentTokenPosition As Integer
        Dim MaxTokenLength As Integer

        Try
            ' Start CurrentTokenPosition from zero
            CurrentTokenPosition = 0

            ' The search always starts at the beginning and skips hits before MinimumPosition one
            ' by one, so quotes and brackets opened earlier are still counted. The text must be
            ' longer than the token for the loop to run, so a string that is only the token gives
            ' 0.
            Do While CurrentTokenPosition < Len(StringToSearch) - Len(TokenToFind)
                ' After a rejected hit the search resumes past the whole token, so overlapping
                ' occurrences are not seen.
                MaxTokenLength = InStr(CurrentTokenPosition + 1, StringToSearch, TokenToFind, vbTextCompare)
                Select Case True

                    Case MaxTokenLength = 0
                        ' Exit if no more matches can be found
                        myResult = 0
                        Exit Do

                    Case MaxTokenLength = 1
                        ' Evaluate if current token is valid
                        If IsValidToken(StringToSearch, TokenToFind, MaxTokenLength) Then
                            ' If Token qualifies as valid, fetch counts for comparison
                            myLeftParentheses = CountTokens(Left(StringToSearch, MaxTokenLength - 1), "(")
                            myRightParentheses = CountTokens(Left(StringToSearch, MaxTokenLength - 1), ")")
                            myLeftCurlyBraces = CountTokens(Left(StringToSearch, MaxTokenLength - 1), "{")
                            myRightCurlyBraces = CountTokens(Left(StringToSearch, MaxTokenLength - 1), "}")
                            myLeftBrakets = CountTokens(Left(StringToSearch, MaxTokenLength - 1), "[")
                            myRightBrakets = CountTokens(Left(StringToSearch, MaxTokenLength - 1), "]")

                            ' When instructed to ignore the single and double quotes in
                            ' searching for tokens, the quote counts are set to 2 to
                            ' ensure the quote check will always be true
                            If IgnoreQuotes Then
                                mySingleQuotes = 2
                                myDoubleQuotes = 2
                            Else
                                mySingleQuotes = CountTokens(Left(StringToSearch, MaxTokenLength - 1), "'")
                                myDoubleQuotes = CountTokens(Left(StringToSearch, MaxTokenLength - 1), """")
                            End If

                            If FindStandaloneToken Then
                                ' Standalone means outside every parenthesis, curly brace and
                                ' bracket; otherwise only brackets matter. Example: in "SELECT {[A
                                ' FROM B]} FROM C", the FROM at 12 follows one unmatched "[" and
                                ' is skipped, so 21 is returned.
                                myIsStandaloneToken = ((myLeftParentheses = myRightParentheses) And (myLeftCurlyBraces = myRightCurlyBraces) And (myLeftBrakets = myRightBrakets))
                            Else
                                myIsStandaloneToken = (myLeftBrakets = myRightBrakets)
                            End If
                            ' Evaluate if outside any set of paranthesis
                            If myIsStandaloneToken Then
                                ' This if statement will check to make sure it is outside a pair of
                                ' quotes. 
                                If ((mySingleQuotes Mod 2) = 0) And ((myDoubleQuotes Mod 2) = 0) Then

                                    ' check if this Token is within the minumum specified position parameter
                                    If MaxTokenLength >= MinimumPosition Then

                                        ' if it is a valid token, return it
                                        myResult = MaxTokenLength
                                        Exit Do
                                    Else
                                        ' if it is before the minimum position, then keep searching
                                        CurrentTokenPosition = MaxTokenLength + Len(TokenToFind)
                                    End If
                                Else
                                    ' if it is inside quotes then keep searching
                                    CurrentTokenPosition = MaxTokenLength + Len(TokenToFind)
                                End If
                            Else

                                ' if it is within a paranthesis then keep searching

                                CurrentTokenPosition = MaxTokenLength + Len(TokenToFind)
                            End If
                        Else
                            ' if it is not a valid token then keep searching
                            CurrentTokenPosition = MaxTokenLength + Len(TokenToFind)
                        End If
                    Case Else
                        ' Evaluate if current token is valid
                        If IsValidToken(StringToSearch, TokenToFind, MaxTokenLength) Then
                            ' If Token qualifies as valid, fetch counts for comparison
                            myLeftParentheses = CountTokens(Left(StringToSearch, MaxTokenLength - 1), "(")
                            myRightParentheses = CountTokens(Left(StringToSearch, MaxTokenLength - 1), ")")
                            myLeftCurlyBraces = CountTokens(Left(StringToSearch, MaxTokenLength - 1), "{")
                            myRightCurlyBraces = CountTokens(Left(StringToSearch, MaxTokenLength - 1), "}")
                            myLeftBrakets = CountTokens(Left(StringToSearch, MaxTokenLength - 1), "[")
                            myRightBrakets = CountTokens(Left(StringToSearch, MaxTokenLength - 1), "]")

                            ' When instructed to ignore the single and double quotes in
                            ' searching for tokens, the quote counts are set to 2 to
                            ' ensure the quote check will always be true
                            If IgnoreQuotes Then
                                mySingleQuotes = 2
                                myDoubleQuotes = 2
                            Else
                                mySingleQuotes = CountTokens(Left(StringToSearch, MaxTokenLength - 1), "'")
                                myDoubleQuotes = CountTokens(Left(StringToSearch, MaxTokenLength - 1), """")
                            End If

                            If FindStandaloneToken Then
                                myIsStandaloneToken = ((myLeftParentheses = myRightParentheses) And (myLeftCurlyBraces = myRightCurlyBraces) And (myLeftBrakets = myRightBrakets))
                            Else
                                myIsStandaloneToken = (myLeftBrakets = myRightBrakets)
                            End If
                            ' Evaluate if outside any set of paranthesis
                            If myIsStandaloneToken Then
                                ' This if statement will check to make sure it is outside a pair of
                                ' quotes. 
                                If ((mySingleQuotes Mod 2) = 0) And ((myDoubleQuotes Mod 2) = 0) Then

                                    ' check if this Token is within the minumum specified position parameter
                                    If MaxTokenLength >= MinimumPosition Then

                                        ' if it is a valid token, return it
                                        myResult = MaxTokenLength
                                        Exit Do
                                    Else
                                        ' if it is before the minimum position, then keep searching
                                        CurrentTokenPosition = MaxTokenLength + Len(TokenToFind)
                                    End If
                                Else
                                    ' if it is inside quotes then keep searching
                                    CurrentTokenPosition = MaxTokenLength + Len(TokenToFind)
                                End If
                            Else

                                ' if it is within a paranthesis then keep searching

                                CurrentTokenPosition = MaxTokenLength + Len(TokenToFind)
                            End If
                        Else
                            ' if it is not a valid token then keep searching
                            CurrentTokenPosition = MaxTokenLength + Len(TokenToFind)
                        End If
                End Select
            Loop
        Catch ex As Exception
        End Try

        Return myResult
    End Function

    ''' <summary>
    ''' Counts non-overlapping occurrences as the number of pieces minus one. Example: "a(b(c" split
    ''' on "(" gives three pieces, so the count is 2. An empty string gives one piece and so 0.
    ''' </summary>
    Public Shared Function CountTokens(ByVal StringToSearch As String, ByVal TokenToFind As String) As Integer
        Dim myResult As Integer
        Dim TokenArray() As String
        TokenArray = Split(StringToSearch, TokenToFind)
        myResult = TokenArray.GetUpperBound(0) - TokenArray.GetLowerBound(0)
        If myResult < 0 Then
            myResult = 0
        End If
        Return myResult
    End Function

    ''' <summary>
    ''' Returns True only when the text at myTokenPosition equals TokenToFind, ignoring case, and a
    ''' line break, tab, space, "}", "]", ")", "'" or "," sits on each side of it. The start of the
    ''' text counts as a boundary before the token. The end of the text does not count after it,
    ''' because Mid then returns an empty string. Opening brackets are not boundaries, so "(SELECT"
    ''' is rejected.
    ''' </summary>
    Public Shared Function IsValidToken(ByVal StringToSearch As String, ByVal TokenToFind As String, ByVal myTokenPosition As Integer) As Boolean

        ' Characters before and after the token
        Dim myCharBefore As String
        Dim myCharAfter As String
        Dim myStringToSearch As String
        ' Validity of the character after the token
        Dim myIsValid As Boolean = True

        Try

            myStringToSearch = UCase(OptimizeMdxCommand(Mid(StringToSearch, myTokenPosition, Len(TokenToFind))))
            If (myStringToSearch = UCase(TokenToFind)) Then
                ' check the validity of the character before the token
                If (myTokenPosition > 1) Then
                    myCharBefore = Mid(StringToSearch, myTokenPosition - 1, 1)
                    ' Check if previous character is a separator
                    Select Case myCharBefore
                        Case vbCr, vbLf, vbTab, " ", "}", "]", ")", "'", ","
                            IsValidToken = True
                        Case Else
                            IsValidToken = False
                            Exit Function
                    End Select
                Else
                    IsValidToken = True
                End If
                ' check the validity of the character after the token
                myCharAfter = Mid(StringToSearch, myTokenPosition + Len(TokenToFind), 1)
                ' Check if next character is a separator
                Select Case myCharAfter
                    Case vbCr, vbLf, vbTab, " ", "}", "]", ")", "'", ","
                        IsValidToken = IsValidToken And myIsValid
                    Case Else
                        IsValidToken = False
                End Select

            End If
            Return IsValidToken

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Splits StringToSplit at every standalone occurrence of the given keywords. It returns one
    ''' entry per occurrence, each starting with its keyword, in text order. Text before the first
    ''' keyword found is not part of any entry. Example: "SET a AS 'x' MEMBER b AS 'y'" with SET and
    ''' MEMBER finds 1 and 14 and gives "SET a AS 'x'" and "MEMBER b AS 'y'". The input goes through
    ''' OptimizeMdxCommand first, so positions refer to the cleaned text. Returns Nothing when no
    ''' keyword is found or on any error.
    ''' </summary>
    Public Shared Function SplitStringByTokens(ByVal StringToSplit As String, ByRef TokensToFind() As String) As String()
        Dim myResult() As String = Nothing
        Dim tempInStrPosition As Integer
        Dim InStrPosition As Integer
        Dim m As Integer
        Dim p As Integer
        Dim t As Integer
        Dim i As Integer
        Dim PrimaryArray As Array
        Dim MyPositionArray() As Integer
        Dim MyArrayAxis0Counters() As Integer

        Try

            ' reset the token counter
            t = 0

            ' starting string postion is one
            tempInStrPosition = 1

            StringToSplit = Trim(StringToSplit)

            StringToSplit = OptimizeMdxCommand(StringToSplit)

            ' loop through entire tokens to count all tokens
            ' within the string
            For p = TokensToFind.GetLowerBound(0) To TokensToFind.GetUpperBound(0)
                ' start search at position one
                tempInStrPosition = 1

                ' find the current token position
                ' find the relative position in "StringToSplit"
                InStrPosition = FindMDXTokenPosition(StringToSplit, TokensToFind(p), tempInStrPosition, True)
                ' perform the search until there are no more of the 
                ' respected token within the string
                While InStrPosition > 0
                    ' increment the token counter
                    t = t + 1

                    ' set the start position to the current found location plus the length
                    ' of the token
                    tempInStrPosition = InStrPosition + Len(TokensToFind(p))

                    ' attempt to find the next occurence
                    InStrPosition = FindMDXTokenPosition(StringToSplit, TokensToFind(p), tempInStrPosition, True)
                End While
            Next

            ' construct the one based two dimensional array holding
            ' the positions and the tokens
            MyArrayAxis0Counters = New Integer() {t, 2}
            ' The array is one-based in both dimensions, as BubbleSort2DimensionalArray expects.
            ' Row i holds a found position in column 1 and its keyword in column 2. The counting
            ' pass above only sizes the array, and the filling pass below repeats the same
            ' searches, so both must find the same occurrences.
            MyPositionArray = New Integer() {1, 1}
            PrimaryArray = Array.CreateInstance(GetType(Object), MyArrayAxis0Counters, MyPositionArray)

            ' zero the index counter
            i = 0
            ' loop through entire tokens to find catagorize all tokens
            For p = TokensToFind.GetLowerBound(0) To TokensToFind.GetUpperBound(0)
                ' start search at position one "tempInStrPosition = 1"
                tempInStrPosition = 1
                ' find the relative position in "StringToSplit"
                InStrPosition = FindMDXTokenPosition(StringToSplit, TokensToFind(p), tempInStrPosition, True)
                ' perform the search until there are no more of the 
                ' respected token within the string
                While InStrPosition > 0
                    ' increment the first dimension index of "PrimaryArray"
                    i = i + 1
                    ' fill in the two dimensional array "PrimaryArray" when each token
                    ' is positively identified
                    PrimaryArray.SetValue(InStrPosition, i, 1)
                    PrimaryArray.SetValue(TokensToFind(p), i, 2)

                    ' set the start position to the current found location plus the length
                    ' of the token
                    tempInStrPosition = InStrPosition + Len(TokensToFind(p))

                    ' attempt to find the next occurence
                    InStrPosition = FindMDXTokenPosition(StringToSplit, TokensToFind(p), tempInStrPosition, True)
                End While
            Next

            ' sort both tokens and positions accordingly
            If Not (PrimaryArray Is Nothing) Then BubbleSort2DimensionalArray(PrimaryArray)

            ' if necessary split the string by tokens by proceeding with the following steps
            If Not (PrimaryArray Is Nothing) Then
                ' start search at position one "tempInStrPosition = 1"
                tempInStrPosition = 1

                ' construct the array to contain the each split substring one dimension
                ReDim myResult(UBound(PrimaryArray, 1) - 1)

                ' loop for the number of times as the a token have been found
                For p = PrimaryArray.GetLowerBound(0) To PrimaryArray.GetUpperBound(0)

                    ' set the token length to zero
                    m = 0

                    ' First If: the only element
                    ' Second If: the first element followed by more elements
                    ' Third If: an element between the first and the last one
                    ' Else: the last element
                    If p = 1 AndAlso PrimaryArray.GetUpperBound(0) = 1 Then
                        ' fetch the position of the token in "StringToSplit"
                        tempInStrPosition = CInt(PrimaryArray.GetValue(p, 1)) + Len(PrimaryArray.GetValue(p, 2))
                        ' take everything from the end of the token to the end of the string
                        myResult(p - 1) = CStr(PrimaryArray.GetValue(p, 2)) & " " & Trim(Mid(StringToSplit, tempInStrPosition))
                    ElseIf p = 1 And PrimaryArray.GetUpperBound(0) > 1 Then
                        ' fetch the position of the token in "StringToSplit"
                        tempInStrPosition = CInt(PrimaryArray.GetValue(p, 1)) + Len(PrimaryArray.GetValue(p, 2))
                        ' compute the length up to the start of the ensuing token
                        m = CInt(PrimaryArray.GetValue(p + 1, 1)) - tempInStrPosition
                        ' take the text from the end of the token to the start
                        ' of the ensuing token
                        myResult(p - 1) = CStr(PrimaryArray.GetValue(p, 2)) + " " + Trim(Mid(StringToSplit, tempInStrPosition, m))
                    ElseIf p > 1 And p < PrimaryArray.GetUpperBound(0) Then
                        ' fetch the position of the token in "StringToSplit"
                        tempInStrPosition = CInt(PrimaryArray.GetValue(p, 1)) + Len(PrimaryArray.GetValue(p, 2))
                        ' compute the length up to the start of the ensuing token
                        m = CInt(PrimaryArray.GetValue(p + 1, 1)) - tempInStrPosition

                        ' take the text from the end of the token to the start
                        ' of the ensuing token
                        myResult(p - 1) = CStr(PrimaryArray.GetValue(p, 2)) + " " + Trim(Mid(StringToSplit, tempInStrPosition, m))
                    Else
                        ' The last entry skips the one separator character after its keyword and
                        ' takes the rest of the text.
                        myResult(p - 1) = CStr(PrimaryArray.GetValue(p, 2)) + " " + Trim(Mid(StringToSplit, (CInt(PrimaryArray.GetValue(p, 1)) + Len(PrimaryArray.GetValue(p, 2)) + 1)))
                    End If
                Next
            End If

            ' return result
            If myResult Is Nothing Then
                SplitStringByTokens = Nothing
            ElseIf myResult.Length <= 0 Then
                ' With no keyword found, t was 0 and the ReDim above produced a zero-length array,
                ' so the result is Nothing.
                SplitStringByTokens = Nothing
            Else
                Return myResult
            End If
        Catch Ex As Exception
            SplitStringByTokens = Nothing
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Returns the full texts of the WITH MEMBER definitions whose names are outside [Measures].
    ''' SET, CACHE and CELL CALCULATION entries are never returned, nor are members without a quoted
    ''' expression. An empty clause or Nothing gives an empty collection.
    ''' </summary>
    Public Shared Function GetWithMembers(ByVal MyWithClause As String) As GarroTix.Strings.StringCollection
        ' store front and back most information within the "MyWithClause"
        ' for later sorting
        Dim CurrentString As String = String.Empty
        Dim startKeyword As String = String.Empty
        Dim endKeyword As String = String.Empty
        Dim startKeywordString As String = String.Empty
        Dim MyWithToken As String = String.Empty
        Dim MyWithClauseString As String = String.Empty
        Dim MyMemberArray() As String
        Dim MyWithResultArray As GarroTix.Strings.StringCollection
        Dim p As Integer ' loop counter

        MyWithResultArray = New GarroTix.Strings.StringCollection

        If MyWithClause Is Nothing Then
            GetWithMembers = MyWithResultArray
            Exit Function
        ElseIf MyWithClause = "" Then
            GetWithMembers = MyWithResultArray
            Exit Function
        Else

            Try


                ' fetch the command entered for processing based on the input parameter
                CurrentString = MyWithClause

                CurrentString = OptimizeMdxCommand(CurrentString)

                ' Remove tabks by replacing tabs with three spaces
                CurrentString = Trim(Replace(CurrentString, vbTab, "   "))

                CurrentString = OptimizeMdxCommand(CurrentString)

                ' create an array consisting of available key words
                ReDim MyMemberArray(3)
                MyMemberArray(0) = "SET"
                MyMemberArray(1) = "MEMBER"
                MyMemberArray(2) = "CACHE"
                MyMemberArray(3) = "CELL CALCULATION"

                ' Split the clause at the possible positions of these keywords
                MyMemberArray = SplitStringByTokens(CurrentString, MyMemberArray)

                If Not (MyMemberArray Is Nothing) Then
                    If MyMemberArray.Length > 0 Then
                        MyWithClauseString = ""
                        For p = MyMemberArray.GetLowerBound(0) To MyMemberArray.GetUpperBound(0)
                            MyMemberArray(p) = Replace(MyMemberArray(p), "|", "")
                            MyMemberArray(p) = OptimizeMdxCommand(MyMemberArray(p))

                            ' Check if current "With member" is of type "member"
                            Dim ismember As Boolean = False
                            If MyMemberArray(p).Length > 0 Then
                                ' InStr returns 1 only when the entry starts with MEMBER, compared
                                ' case-insensitively.
                                If InStr(MyMemberArray(p), "MEMBER", vbTextCompare) = 1 Then
                                    MyWithToken = String.Empty
                                    If InStr(MyMemberArray(p), "'", vbTextCompare) > 0 Then
                                        ' The slice starts at the second character and runs one
                                        ' character past the first quote, which covers the member
                                        ' name. Contains is case-sensitive, so a member is
                                        ' filtered out only when its name has "[Measures]" spelled
                                        ' exactly this way. A quote as the last character makes
                                        ' Substring run past the end, and the Catch then returns
                                        ' the members collected so far.
                                        MyWithToken = MyMemberArray(p).Substring(1, InStr(MyMemberArray(p), "'", CompareMethod.Text))
                                        If Not (MyWithToken = "") Then
                                            If Not (MyWithToken.Contains("[Measures]")) Then
                                                MyWithResultArray.Add(MyMemberArray(p))
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
                Return MyWithResultArray
            Catch ex As Exception
                Return MyWithResultArray
            End Try
        End If
    End Function

    Public Shared Function RemoveMDXComments(ByVal MDXCommand As String) As String


        Dim FoundPos As Integer
        Dim EndFoundPos As Integer


        Dim CurrentCommand As String

        CurrentCommand = MDXCommand

        ' remove all block comments "/* ... */"
        EndFoundPos = 1
        Do While EndFoundPos > 0
            FoundPos = 0
            EndFoundPos = 1
            FoundPos = InStr(1, CurrentCommand, "/*", vbBinaryCompare)
            If FoundPos > 0 Then
                ' find the end of the comment
                EndFoundPos = InStr(FoundPos + Len("/*") - 1, CurrentCommand, "*/", vbBinaryCompare)
                If EndFoundPos > 0 Then
                    CurrentCommand = Left(CurrentCommand, FoundPos - 1) + Mid(CurrentCommand, EndFoundPos + Len("*/"))
                Else
                    CurrentCommand = Left(CurrentCommand, FoundPos - 1)
                End If
            Else
                EndFoundPos = 0
            End If
        Loop

        ' remove all line comments starting with "//"
        EndFoundPos = 1
        Do While EndFoundPos > 0
            FoundPos = 0
            EndFoundPos = 1
            FoundPos = InStr(1, CurrentCommand, "//", vbBinaryCompare)
            If FoundPos > 0 Then
                ' find the end of the line
                EndFoundPos = InStr(FoundPos + Len("//") - 1, CurrentCommand, vbCrLf, vbBinaryCompare)
                If EndFoundPos > 0 Then
                    ' The comment and its CRLF are removed and a space is appended to the end of
                    ' the whole text, so the next line joins the text before the comment. Example:
                    ' "SELECT x // c\r\nFROM y" becomes "SELECT x FROM y ".
                    CurrentCommand = Left(CurrentCommand, FoundPos - 1) + Mid(CurrentCommand, EndFoundPos + Len(vbCrLf)) + " "
                Else
                    EndFoundPos = InStr(FoundPos + Len("//") - 1, CurrentCommand, vbLf, vbBinaryCompare)
                    If EndFoundPos > 0 Then
                        CurrentCommand = Left(CurrentCommand, FoundPos - 1) + Mid(CurrentCommand, EndFoundPos + Len(vbLf)) + " "
                    Else
                        CurrentCommand = Left(CurrentCommand, FoundPos - 1)
                    End If
                End If
            Else
                EndFoundPos = 0
            End If
        Loop

        ' remove all line comments starting with "--"
        EndFoundPos = 1
        Do While EndFoundPos > 0
            FoundPos = 0
            EndFoundPos = 1
            FoundPos = InStr(1, CurrentCommand, "--", vbBinaryCompare)
            If FoundPos > 0 Then
                ' find the end of the line
                EndFoundPos = InStr(FoundPos + Len("--") - 1, CurrentCommand, vbCrLf, vbBinaryCompare)
                If EndFoundPos > 0 Then
                    CurrentCommand = Left(CurrentCommand, FoundPos - 1) + Mid(CurrentCommand, EndFoundPos + Len(vbCrLf)) + " "
                Else
                    EndFoundPos = InStr(FoundPos + Len("--") - 1, CurrentCommand, vbLf, vbBinaryCompare)
                    If EndFoundPos > 0 Then
                        CurrentCommand = Left(CurrentCommand, FoundPos - 1) + Mid(CurrentCommand, EndFoundPos + Len(vbLf)) + " "
                    Else
                        CurrentCommand = Left(CurrentCommand, FoundPos - 1)
                    End If
                End If
            Else
                EndFoundPos = 0
            End If
        Loop

        ' collapse three consecutive carriage returns into two
        FoundPos = 1
        Do While FoundPos > 0
            FoundPos = InStr(CurrentCommand, vbCrLf & vbCrLf & vbCrLf, vbBinaryCompare)
            If FoundPos > 0 Then
                ' Replace works on non-overlapping matches, so longer runs need several passes.
                ' Example: five line breaks in a row become four, then three, then two.
                CurrentCommand = Replace(CurrentCommand, vbCrLf & vbCrLf & vbCrLf, vbCrLf & vbCrLf, , , vbBinaryCompare)
            Else
                FoundPos = 0
            End If
        Loop

        'Return String
        Return CurrentCommand
    End Function

    ''' <summary>
    ''' Prefixes three spaces to non-blank text that does not already start with three spaces. Blank
    ''' or space-only text is returned unchanged.
    ''' </summary>
    Public Shared Function AppendLeadingSpaces(ByVal MyInputString As String) As String
        ' Normalize "MyInputString" by appending leading
        ' spaces to it, only if neccessary
        AppendLeadingSpaces = MyInputString

        ' append leading spaces
        If Len(Trim(MyInputString)) > 0 Then
            If Not (Left(MyInputString, Len("   ")) = "   ") Then
                AppendLeadingSpaces = "   " & MyInputString
            End If
        End If
    End Function

    ''' <summary>
    ''' For each character of MyTokenToStrip in turn, removes every leading copy of that character.
    ''' With vbCrLf, all leading CRs go first and then all leading LFs, so "\r\n\r\nX" becomes
    ''' "\r\nX". Text made only of those characters empties out, and Asc of the empty string then
    ''' throws.
    ''' </summary>
    Public Shared Function StripLeadingTokens(ByVal MyInputString As String, ByVal MyTokenToStrip As String) As String
        ' Normalize "MyInputString" by stripping all leading
        ' tokens in "MyTokenToStrip" form it after search for a token

        StripLeadingTokens = MyInputString
        Dim MyTokenPosition1 As Integer

        ' strip leading tokes in "MyTokenToStrip"
        If Len(MyInputString) > 0 Then
            For MyTokenPosition1 = 1 To Len(MyTokenToStrip)
                While Asc(Left(StripLeadingTokens, 1)) = Asc(Mid(MyTokenToStrip, MyTokenPosition1, 1))
                    StripLeadingTokens = Mid(StripLeadingTokens, 2)
                End While
            Next
        End If

    End Function

    ''' <summary>
    ''' Works like StripLeadingTokens but at the end of the text. With vbCrLf, trailing CRs are
    ''' stripped before trailing LFs, so "X\r\n" loses only its LF and becomes "X\r".
    ''' </summary>
    Public Shared Function StripTrailingTokens(ByVal MyInputString As String, ByVal MyTokenToStrip As String) As String
        ' Normalize "MyInputString" by stripping all trailing
        ' tokens in "MyTokenToStrip" form it after search for a token

        StripTrailingTokens = MyInputString
        Dim MyTokenPosition1 As Integer

        ' strip trailing tokes in "MyTokenToStrip"
        If Len(MyInputString) > 0 Then
            For MyTokenPosition1 = 1 To Len(MyTokenToStrip)
                While Asc(Right(StripTrailingTokens, 1)) = Asc(Mid(MyTokenToStrip, MyTokenPosition1, 1))
                    StripTrailingTokens = Mid(StripTrailingTokens, 1, Len(StripTrailingTokens) - 1)
                End While
            Next
        End If

    End Function

    Public Shared Sub GetWithStringFromMDXCommand(ByVal MyMdxCommand As String, Optional ByRef MyWithString As String = "", Optional ByRef MySelectString As String = "", Optional ByRef MyFromString As String = "", Optional ByRef MyWhereString As String = "", Optional ByRef MyCellPropertiesString As String = "")
        Dim Index, Index2 As Integer

        ' store of all axes within the "MySelectString"
        ' for later sorting
        Dim MyTempAxesArray() As String
        Dim MySortedAxesArray() As String

        Dim WithStringStartParenthesisPosition As Integer
        Dim SelectStringStartParenthesisPosition As Integer
        Dim FromStringStartParenthesisPosition As Integer
        Dim CellPropertiesStringStartParenthesisPosition As Integer

        Try

            ' Comments are removed before any keyword search, so keywords inside comments cannot
            ' be taken as clause boundaries.
            MyTempAxesArray = Nothing

            ' remove comments - if any
            MyMdxCommand = RemoveMDXComments(MyMdxCommand)

            ' Convert "on columns" into "on axis(0)" and "on rows" to "on axis(1)"
            MyMdxCommand = Trim(Replace(MyMdxCommand, "ON COLUMNS", "ON AXIS(0)", , , CompareMethod.Text))
            MyMdxCommand = Trim(Replace(MyMdxCommand, "ON ROWS", "ON AXIS(1)", , , CompareMethod.Text))
            MyMdxCommand = Trim(Replace(MyMdxCommand, "ON PAGES", "ON AXIS(2)", , , CompareMethod.Text))
            MyMdxCommand = Trim(Replace(MyMdxCommand, "ON SECTIONS", "ON AXIS(3)", , , CompareMethod.Text))
            MyMdxCommand = Trim(Replace(MyMdxCommand, "ON CHAPTERS", "ON AXIS(4)", , , CompareMethod.Text))

            ' The following loop is to ensure that all [On x] variations are searched for and completely replaced
            For Index = 127 To 0 Step -1
                MyMdxCommand = Trim(Replace(MyMdxCommand, " ON " & Index, "ON AXIS(" & Index & ")", , , CompareMethod.Text))
            Next

            ' Remove leading and trailing tabs
            MyMdxCommand = OptimizeMdxCommand(MyMdxCommand)

            ' Find the possible location of "SELECT", "FROM", "WHERE", "CELL PROPERTIES"
            ' in "myMdxCommand" if found they will appear in the following pattern:
            ' WITH ... SELECT  ... ON AXIS   ... FROM ... WHERE ... CELL PROPERTIES 
            WithStringStartParenthesisPosition = FindMDXTokenPosition(MyMdxCommand, "SELECT", , True, True)

            ' if no standalone "SELECT" token was found, fall back
            ' to the last "SELECT" token followed by a carriage return
            If WithStringStartParenthesisPosition = 0 Then
                ' The fallback takes the last "SELECT" that is directly followed by a line break.
                ' It is found case-insensitively and without the separator or nesting checks.
                WithStringStartParenthesisPosition = InStrRev(MyMdxCommand, "SELECT" & vbCrLf, , CompareMethod.Text)
            End If
            ' Each position variable marks where the clause in its name ends.
            ' WithStringStartParenthesisPosition holds where SELECT starts,
            ' SelectStringStartParenthesisPosition holds where FROM starts, and
            ' FromStringStartParenthesisPosition holds where WHERE starts. Every substring length
            ' below depends on that pairing.
            SelectStringStartParenthesisPosition = FindMDXTokenPosition(MyMdxCommand, "FROM", , True, True)
            ' see above comment on "SELECT" extraction
            If SelectStringStartParenthesisPosition = 0 Then
                SelectStringStartParenthesisPosition = InStrRev(MyMdxCommand, "FROM" & vbCrLf, , CompareMethod.Text)
            End If
            FromStringStartParenthesisPosition = FindMDXTokenPosition(MyMdxCommand, "WHERE", , True, True)
            ' see above comment on "SELECT" extraction
            If FromStringStartParenthesisPosition = 0 Then
                FromStringStartParenthesisPosition = InStrRev(MyMdxCommand, "WHERE" & vbCrLf, , CompareMethod.Text)
            End If
            ' These searches pass IgnoreQuotes, so a keyword inside a quoted expression still
            ' counts. Only unbalanced brackets, braces or parentheses before a keyword hide it.
            ' Unlike the other three keywords, CELL PROPERTIES has no fallback search.
            CellPropertiesStringStartParenthesisPosition = FindMDXTokenPosition(MyMdxCommand, "CELL PROPERTIES", , True, True)
            ' Only a command that begins with WITH, compared case-insensitively, gets a WITH part.
            If UCase(Left(MyMdxCommand, Len("WITH"))) = UCase("WITH") Then
                ' This is the text between "WITH" and SELECT. Example: in "WITH MEMBER x AS '1'
                ' SELECT …", SELECT is at 22, so Mid takes 17 characters from position 5, and
                ' these trim to "MEMBER x AS '1'". A zero SELECT position makes the length
                ' negative, Mid throws, and the Catch ends the parse.
                MyWithString = Trim(Mid(MyMdxCommand, Len("WITH") + 1, WithStringStartParenthesisPosition - Len("WITH") - 1))
            Else
                MyWithString = ""
            End If
            MyWithString = AppendLeadingSpaces(MyWithString)

            ' Get value for CELL PROPERTIES clause (if any)
            If CellPropertiesStringStartParenthesisPosition > 0 Then
                MyCellPropertiesString = Trim(Mid(MyMdxCommand, CellPropertiesStringStartParenthesisPosition + Len("CELL PROPERTIES") + 1))
            Else
                MyCellPropertiesString = ""
            End If
            MyCellPropertiesString = AppendLeadingSpaces(MyCellPropertiesString)

            ' Get value for where clause, which ends where CELL PROPERTIES begins
            If FromStringStartParenthesisPosition > 0 And CellPropertiesStringStartParenthesisPosition > FromStringStartParenthesisPosition Then
                MyWhereString = Trim(Mid(MyMdxCommand, FromStringStartParenthesisPosition + Len("WHERE") + 1, CellPropertiesStringStartParenthesisPosition - FromStringStartParenthesisPosition - Len("WHERE") - 1))
            ElseIf FromStringStartParenthesisPosition > 0 Then
                MyWhereString = Trim(Mid(MyMdxCommand, FromStringStartParenthesisPosition + Len("WHERE") + 1))
            Else
                MyWhereString = ""
            End If
            MyWhereString = AppendLeadingSpaces(MyWhereString)

            ' get value for from clause
            If FromStringStartParenthesisPosition > 0 Then
                ' The FROM text ends where WHERE begins. Without WHERE it ends at CELL PROPERTIES,
                ' and without either it runs to the end of the command.
                MyFromString = Trim(Mid(MyMdxCommand, SelectStringStartParenthesisPosition + Len("FROM"), FromStringStartParenthesisPosition - SelectStringStartParenthesisPosition - Len("FROM")))
            Else
                If CellPropertiesStringStartParenthesisPosition > 0 Then
                    If SelectStringStartParenthesisPosition > 0 Then
                        MyFromString = Trim(Mid(MyMdxCommand, SelectStringStartParenthesisPosition + Len("FROM"), CellPropertiesStringStartParenthesisPosition - SelectStringStartParenthesisPosition - Len("FROM")))
                    End If
                Else
                    If SelectStringStartParenthesisPosition > 0 Then
                        MyFromString = OptimizeMdxCommand(Mid(MyMdxCommand, SelectStringStartParenthesisPosition + Len("FROM")))
                    End If
                End If
            End If
            MyFromString = AppendLeadingSpaces(MyFromString)

            ' get the value for the "SELECT" clause - if it has more than one
            ' instance then the string is consist of multiple axes "ON AXIS(n)"
            ' where "n" is the axis instance
            If SelectStringStartParenthesisPosition > 0 Then
                ' The SELECT text ends at FROM, or runs to the end when no FROM was found.
                MySelectString = Trim(Mid(MyMdxCommand, WithStringStartParenthesisPosition + Len("SELECT"), SelectStringStartParenthesisPosition - WithStringStartParenthesisPosition - Len("SELECT")))
            Else
                MySelectString = Trim(Mid(MyMdxCommand, WithStringStartParenthesisPosition + Len("SELECT")))
            End If
            MySelectString = AppendLeadingSpaces(MySelectString)

            ' sort all action defined within the parametic "With Clause"
            If Not (MyWithString = "") Then
                ' ParseMDXWithCommand puts each definition of the WITH text on its own line.
                MyWithString = ParseMDXWithCommand(MyWithString)
            End If

            ' Trim spaces to the leading and the trailing of
            ' the all Axes Commands
            MyWithString = Trim(MyWithString)
            MySelectString = Trim(MySelectString)
            MyFromString = Trim(MyFromString)
            MyWhereString = Trim(MyWhereString)
            MyCellPropertiesString = Trim(MyCellPropertiesString)

            ' Find the very first "AXIS" token
            Dim AxisCount As Integer = 0
            Dim AxisTokenStartPosition As Integer
            Dim AxisTokenEndPosition As Integer
            Dim previousAxisTokenEndPosition As Integer
            Dim previousTempAxisTokenEndPosition As Integer
            previousAxisTokenEndPosition = 0
            ' Each axis entry runs from after the previous axis's ")" up to and including the ")"
            ' of this "ON AXIS(", for example "{[A].[B]} ON AXIS(1)". It may start with a comma or
            ' a line break, which the loop below removes.
            AxisTokenStartPosition = InStr(previousAxisTokenEndPosition + 1, MySelectString, "ON AXIS(", vbTextCompare)

            ' Loop through each axis found
            While AxisTokenStartPosition > 0
                previousTempAxisTokenEndPosition = 0
                ' Find the end of the Axis token
                AxisTokenEndPosition = InStr(AxisTokenStartPosition + Len("ON AXIS("), MySelectString, ")", vbTextCompare)

                ' Make room for the current axis
                ReDim Preserve MyTempAxesArray(AxisCount)

                ' Check if AxisCount is greater than 1 to isolate the preceeding ","
                If AxisCount > 1 Then
                    ' We can not simply search for the first "," since some axes have measures in the form of
                    ' [Measures].[XXXXX] and due to the dimension name containing a ",", The safest method is
                    ' to search for "," in the token itself "ON AXIS() [,]", i.e. inbetween "ON AXIS(" and "]"
                    previousTempAxisTokenEndPosition = InStr(1, Trim(Mid(MySelectString, previousAxisTokenEndPosition + 1, AxisTokenEndPosition - previousAxisTokenEndPosition)), ",", vbTextCompare)
                    MyTempAxesArray(AxisCount) = Trim(Mid(MySelectString, previousAxisTokenEndPosition + previousTempAxisTokenEndPosition + 1, AxisTokenEndPosition - previousAxisTokenEndPosition))

                    ' remeove leading and trailing tokens
                    MyTempAxesArray(AxisCount) = StripLeadingTokens(MyTempAxesArray(AxisCount), vbCrLf)
                    MyTempAxesArray(AxisCount) = StripTrailingTokens(MyTempAxesArray(AxisCount), vbCrLf)
                Else
                    ' Otherwise take everything up to and including ")"
                    MyTempAxesArray(AxisCount) = Trim(Mid(MySelectString, previousAxisTokenEndPosition + 1, AxisTokenEndPosition - previousAxisTokenEndPosition))

                    ' remeove leading and trailing tokens
                    MyTempAxesArray(AxisCount) = StripLeadingTokens(MyTempAxesArray(AxisCount), vbCrLf)
                    MyTempAxesArray(AxisCount) = StripTrailingTokens(MyTempAxesArray(AxisCount), vbCrLf)
                End If

                ' trim leading and trailing spaces
                MyTempAxesArray(AxisCount) = Trim(MyTempAxesArray(AxisCount))

                ' Set the "previous end of Axis" variable for the next iteration
                previousAxisTokenEndPosition = AxisTokenEndPosition

                ' Check for the next AXIS token
                AxisTokenStartPosition = InStr(previousAxisTokenEndPosition + 1, MySelectString, "ON AXIS(", vbTextCompare)
                ' Increment the Axis Count
                AxisCount = AxisCount + 1

            End While

            ' remove any extra token formatting charater within
            ' the "MyTempAxesArray" array
            For Index = 0 To AxisCount - 1
                ' Strips a leading comma first, then at most one leading CRLF, CR or LF, in that
                ' order.
                If Left(MyTempAxesArray(Index), 1) = "," Then
                    MyTempAxesArray(Index) = Trim(Mid(MyTempAxesArray(Index), 2))
                End If
                If Left(MyTempAxesArray(Index), 2) = vbCrLf Then
                    MyTempAxesArray(Index) = Trim(Mid(MyTempAxesArray(Index), 3))
                End If
                If Left(MyTempAxesArray(Index), 1) = vbCr Then
                    MyTempAxesArray(Index) = Trim(Mid(MyTempAxesArray(Index), 2))
                End If
                If Left(MyTempAxesArray(Index), 1) = vbLf Then
                    MyTempAxesArray(Index) = Trim(Mid(MyTempAxesArray(Index), 2))
                End If
            Next

            ' resize the "MySortedAxesArray" array
            ReDim Preserve MySortedAxesArray(AxisCount - 1)

            ' fetch all the axes one by one identifying
            ' their place in the "SELECT" clause, regardless
            ' of their location
            ' so if they "SELECT" clause is of the format
            ' "ON AXIS(1)...ON AXIS(2)...ON AXIS(3)"
            ' the axes order will be adjusted accordingly
            For Index = 0 To AxisCount - 1
                ' Each entry ends in "ON AXIS(n)", so the axis number sits just before the final
                ' ")". Example: "{[A]} ON AXIS(1)" has length 16, and the character at 15 is "1".
                ' The matching entry, cut off before "ON AXIS(", fills slot n, so the axes come
                ' out in number order however they were written.
                For Index2 = 0 To AxisCount - 1
                    If Index2 < 10 Then
                        If CInt(Mid(MyTempAxesArray(Index2), Len(MyTempAxesArray(Index2)) - 1, 1)) = Index Then
                            MySortedAxesArray(Index) = Left(MyTempAxesArray(Index2), InStr(1, MyTempAxesArray(Index2), "ON AXIS(", vbTextCompare) - 1)
                            Exit For
                        End If
                    ElseIf Index2 > 10 And Index2 < 100 Then
                        If CInt(Mid(MyTempAxesArray(Index2), Len(MyTempAxesArray(Index2)) - 2, 2)) = Index Then
                            MySortedAxesArray(Index) = Left(MyTempAxesArray(Index2), InStr(1, MyTempAxesArray(Index2), "ON AXIS(", vbTextCompare) - 1)
                            Exit For
                        End If
                    Else
                        If CInt(Mid(MyTempAxesArray(Index2), Len(MyTempAxesArray(Index2)) - 3, 3)) = Index Then
                            MySortedAxesArray(Index) = Left(MyTempAxesArray(Index2), InStr(1, MyTempAxesArray(Index2), "ON AXIS(", vbTextCompare) - 1)
                            Exit For
                        End If
                    End If
                Next
            Next

            ' Assemble and return the "SELECT clause" form all its axes
            MySelectString = ""
            ' The rebuilt SELECT text holds only the axis sets, in axis order, joined by a comma
            ' and a line break. The "ON AXIS(n)" suffixes are not carried over.
            For Index = 0 To AxisCount - 1
                ' while more axes exist, compose select clause
                If Index < AxisCount - 1 Then
                    MySelectString = MySelectString + OptimizeMdxCommand(MySortedAxesArray(Index)) + "," + vbCrLf
                Else
                    ' the last axis does not have a following one
                    MySelectString = MySelectString + OptimizeMdxCommand(MySortedAxesArray(Index))
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Puts each SET, MEMBER, CACHE or CELL CALCULATION definition of a WITH clause on its own
    ''' line, with one leading space and a closing CRLF. Example: "SET a AS 'x' MEMBER b AS 'y'"
    ''' becomes " SET a AS 'x'" CRLF " MEMBER b AS 'y'" CRLF. When no keyword is found, the cleaned
    ''' input is returned.
    ''' </summary>
    Public Shared Function ParseMDXWithCommand(ByVal WithCommandClause As String) As String
        Dim myResult As String = String.Empty
        Dim MyMemberArray() As String
        Dim Index As Integer

        Try
            ' fetch the command entered for processing based on the input parameter
            myResult = WithCommandClause
            myResult = OptimizeMdxCommand(myResult)

            ' Remove tabks by replacing tabs with three spaces
            myResult = Trim(Replace(myResult, vbTab, "   "))

            myResult = OptimizeMdxCommand(myResult)

            ' create an array consisting of available key words
            ReDim MyMemberArray(3)
            MyMemberArray(0) = "SET"
            MyMemberArray(1) = "MEMBER"
            MyMemberArray(2) = "CACHE"
            MyMemberArray(3) = "CELL CALCULATION"

            ' Split the clause at the possible positions of these keywords
            MyMemberArray = SplitStringByTokens(myResult, MyMemberArray)

            If Not (MyMemberArray Is Nothing) AndAlso MyMemberArray.Length > 0 Then
                myResult = ""
                For Index = MyMemberArray.GetLowerBound(0) To MyMemberArray.GetUpperBound(0)
                    MyMemberArray(Index) = Replace(MyMemberArray(Index), "|", "")
                    MyMemberArray(Index) = OptimizeMdxCommand(MyMemberArray(Index))
                    ' OptimizeMdxCommand has already turned every "|" from the input into a line
                    ' break, so this "|" marks only the definition ends that the Replace below
                    ' turns into line breaks.
                    If MyMemberArray(Index).Length > 0 Then myResult = myResult + " " & MyMemberArray(Index) & "|"
                Next
            End If
            ParseMDXWithCommand = Replace(myResult, "|", vbCrLf)
        Catch ex As Exception
            ParseMDXWithCommand = myResult
        End Try
        Return ParseMDXWithCommand
    End Function
End Class
