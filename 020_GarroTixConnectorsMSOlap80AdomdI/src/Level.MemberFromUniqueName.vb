' Looks up one member of this level by its MDX unique name and returns it as a Member object, or
' Nothing when no member can be produced. Each lookup first scans the level's cached lists,
' mvarMembers and then FilteredMembers, unless the caller turns caching off. Otherwise it builds a
' one-axis MDX SELECT from the name, any requested dimension properties and Cube.Name, and runs it
' through Cube.ExecuteCellSet. It then copies the first returned ADOMD.NET member's identity,
' flags, member properties and matching LevelProperties values into a new Member owned by this
' level. Errors after the cache scan are caught, so callers get Nothing, or a partly filled
' member, rather than an exception.
Imports Microsoft.AnalysisServices


Imports GarroTix.Connectors.MSOlap80.LanguageAndCulture
Imports System.Runtime.Serialization.Formatters.Binary
Imports GarroTix.Utility.Objects

Partial Public Class Level
    Inherits GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseOlapElement
    Implements GarroTix.Utility.Objects.IHasMemberProperties
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy
    Implements ILocalization


    ''' <summary>
    ''' MyCheckCache set to False skips the cached lists and always queries the server.
    ''' PropertyStrings, when given, become a Dimension Properties clause, so the server returns
    ''' those properties with the member.
    ''' </summary>
    Public Overloads Function MemberFromUniqueName(ByVal MemberUniqueName As String, Optional ByVal MyCheckCache As Boolean = True, Optional ByVal PropertyStrings As System.Collections.Generic.List(Of String) = Nothing) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member

        ' When mvarMembers is Nothing the lookup ends here, before any server query, even with
        ' MyCheckCache set to False.
        If mvarMembers Is Nothing Then
            Return Nothing
        End If

        ' Cache matching is an exact, case-sensitive String.Equals on the name as passed in,
        ' before the quote and .CHILDREN rewriting below, so [A].[O''B] does not hit a cached
        ' [A].[O'B].
        If MyCheckCache = True Then
            If mvarMembers.Count > 0 Then
                For Each myMember As Member In mvarMembers
                    If myMember.UniqueName.Equals(MemberUniqueName) Then
                        Return myMember
                    End If
                Next
            End If
            ' A match in mvarMembers wins over one in FilteredMembers. FilteredMembers is read
            ' outside the Try, so an exception here reaches the caller.
            If FilteredMembers.Count > 0 Then
                For Each myMember As Member In FilteredMembers
                    If myMember.UniqueName.Equals(MemberUniqueName) Then
                        Return myMember
                    End If
                Next
            End If
        End If

        Try


            ' Doubled quotes are collapsed, so an already escaped name still names the member:
            ' both O'Brien and O''Brien become O'Brien.
            MemberUniqueName = Replace(MemberUniqueName, "''", "'")
            ' A set such as [Geo].[City].[Paris].CHILDREN becomes [Geo].[City].[Paris], so the
            ' query returns the member itself rather than its children. Replace compares
            ' case-sensitively here, so .Children is left in place.
            MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")

            Dim MeCommand As String = ""


            ' With name [Geo].[City].[Paris], property [Geo].[City].[Pop] and cube Sales, the
            ' lines read SELECT, {, the name, }, Dimension Properties, [Geo].[City].[Pop], ON
            ' AXIS(0), FROM, [Sales].
            MeCommand = MeCommand & "SELECT" & vbCrLf
            MeCommand = MeCommand & "{" & vbCrLf
            MeCommand = MeCommand & MemberUniqueName & vbCrLf
            MeCommand = MeCommand & "}" & vbCrLf
            If Not PropertyStrings Is Nothing Then
                MeCommand = MeCommand & "Dimension Properties" & vbCrLf
                For Each PropertyString As String In PropertyStrings
                    MeCommand = MeCommand & PropertyString & ","
                Next
                ' Drops the comma after the last property, so [P1],[P2], becomes [P1],[P2].
                MeCommand = MeCommand.Substring(0, MeCommand.Length - 1)
                MeCommand = MeCommand & vbCrLf
            End If
            MeCommand = MeCommand & "ON AXIS(0)" & vbCrLf
            MeCommand = MeCommand & "FROM" & vbCrLf
            MeCommand = MeCommand & "[" & Cube.Name & "]"

            Dim myError As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
            ' Every | in the command, including one inside the member name or a property string,
            ' becomes a line break before the command runs.
            MeCommand = MeCommand.Replace("|", vbCrLf)

            ' A Nothing cell set, or one with no positions or members, falls through to the
            ' Nothing at the end of the method.
            Dim myCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet = Cube.ExecuteCellSet(MeCommand, myError)
            If Not myCellSet Is Nothing Then

                ' Only the first position on axis 0 and its first member are read; any further
                ' members the set returns are ignored.
                If myCellSet.Axes(0).Positions.Count > 0 Then
                    Dim myPosition As Microsoft.AnalysisServices.AdomdClient.Position = _
                        myCellSet.Axes(0).Positions(0)
                    If myPosition.Members.Count > 0 Then
                        Dim myADOMDMember As Microsoft.AnalysisServices.AdomdClient.Member = _
                            myPosition.Members(0)

                        Dim myMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = _
                         New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member(Me)
                        ' Each ADOMD member property is copied into a new MemberProperty owned by
                        ' myMember. A Nothing value leaves the new property's Value as the
                        ' constructor set it.
                        For Each myMemberProperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty In myADOMDMember.MemberProperties

                            Dim myNewMemberProperty As MemberProperty = New MemberProperty(myMember)
                            myNewMemberProperty.UniqueName = myMemberProperty.UniqueName
                            myNewMemberProperty.Name = myMemberProperty.Name
                            If Not myMemberProperty.Value Is Nothing Then
                                myNewMemberProperty.Value = myMemberProperty.Value
                            End If
                            ' When the second character of the name is [, the caption is the name
                            ' without its first two characters. A name shorter than two characters
                            ' throws here, and the outer Catch then makes the call return Nothing.
                            If myMemberProperty.Name.Substring(1, 1) = "[" Then
                                myNewMemberProperty.Caption = myMemberProperty.Name.Substring(2, myMemberProperty.Name.Length - 2)
                            Else
                                myNewMemberProperty.Caption = myMemberProperty.Name
                            End If
                            myMember.AddMemberProperty(myNewMemberProperty)
                        Next

                        myMember.OlapType = OlapType.Member
                        myMember.Name = myADOMDMember.Name
                        ' Identity comes from the server's member, so UniqueName holds the
                        ' server's spelling, not the rewritten input.
                        myMember.UniqueName = myADOMDMember.UniqueName
                        myMember.MemberCaption = myADOMDMember.Caption
                        ' CInt throws OverflowException for a child count above Integer.MaxValue;
                        ' the outer Catch then makes the call return Nothing.
                        myMember.MemberChildrenCardinality = CInt(myADOMDMember.ChildCount)
                        ' The default flag comes from an exact string comparison with the
                        ' hierarchy's default member name.
                        If myMember.UniqueName = Heirarchy.DefaultMember Then
                            myMember.MemberDefault = True
                        Else
                            myMember.MemberDefault = False
                        End If

                        ' Errors while reading the extra properties are swallowed here. The member
                        ' is still returned, holding whatever was set before the failure.
                        Try


                            ' Properties holds the member's intrinsic values, looked up by name.
                            ' Names other than the four handled below are skipped.
                            If myADOMDMember.Properties.Count > 0 Then
                                For Each MyMeberProperty As Microsoft.AnalysisServices.AdomdClient.Property In myADOMDMember.Properties

                                    Select Case MyMeberProperty.Name
                                        Case "EXPRESSION"
                                            If Not MyMeberProperty.Value Is Nothing AndAlso Not IsDBNull(MyMeberProperty.Value) Then
                                                ' The expression text goes through
                                                ' CommonRoutines.OptimizeMdxCommand, and its CRLF
                                                ' pairs are then removed, so MemberExpression ends
                                                ' up on one line.
                                                myMember.MemberExpression = Replace(CommonRoutines.OptimizeMdxCommand(CType(MyMeberProperty.Value, String)), vbCrLf, "")
                                            End If
                                        Case "MEMBER_KEY"
                                            If Not MyMeberProperty.Value Is Nothing AndAlso Not IsDBNull(MyMeberProperty.Value) Then
                                                myMember.MemberKey = CType(MyMeberProperty.Value, String)
                                            End If
                                        Case "IS_PLACEHOLDERMEMBER"
                                            If Not MyMeberProperty.Value Is Nothing AndAlso Not IsDBNull(MyMeberProperty.Value) Then
                                                ' CType to Boolean throws on a value it cannot
                                                ' convert. The inner Catch then ends the property
                                                ' loop and the LevelProperties pass.
                                                myMember.MemberIsPlaceholder = CType(MyMeberProperty.Value, Boolean)
                                            End If
                                        Case "IS_DATAMEMBER"
                                            If Not MyMeberProperty.Value Is Nothing AndAlso Not IsDBNull(MyMeberProperty.Value) Then
                                                myMember.MemberIsData = CType(MyMeberProperty.Value, Boolean)
                                            End If
                                    End Select
                                Next
                                ' Only reached when Properties has entries, so only then is
                                ' MemberExpression guaranteed non-Nothing on return.
                                If myMember.MemberExpression Is Nothing Then
                                    myMember.MemberExpression = ""
                                End If
                                ' A level property becomes a custom property only when an entry in
                                ' the member's Properties has a non-null value and a name equal to
                                ' either its full unique name or its bare name.
                                If LevelProperties.Count > 0 Then
                                    For I As Integer = 0 To LevelProperties.Count - 1
                                        Dim MyMeberProperty = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberProperty(
                                           myMember)
                                        Dim myUniqueName As String = ""
                                        ' For level [Geo].[City] and property Pop, the full unique
                                        ' name is [Geo].[City].[Pop].
                                        myUniqueName = myUniqueName & UniqueName & "."
                                        myUniqueName = myUniqueName & "["
                                        myUniqueName = myUniqueName & LevelProperties(I).Name
                                        myUniqueName = myUniqueName & "]"

                                        MyMeberProperty.UniqueName = myUniqueName
                                        MyMeberProperty.Name = LevelProperties(I).Name

                                        For Each MyADOMDMemberProperty As Microsoft.AnalysisServices.AdomdClient.Property In myADOMDMember.Properties
                                            If MyADOMDMemberProperty.Name = MyMeberProperty.UniqueName Then
                                                If Not MyADOMDMemberProperty.Value Is Nothing AndAlso Not IsDBNull(MyADOMDMemberProperty.Value) Then
                                                    ' Keeps the text after the last ].[: for
                                                    ' [Geo].[City].[Pop], InStrRev returns 12, Mid from
                                                    ' 15 gives Pop], and the ] is removed below, leaving
                                                    ' Pop.
                                                    Dim StartChar As Integer = InStrRev(MyADOMDMemberProperty.Name, "].[")
                                                    Dim MyPropertyName As String
                                                    If StartChar > 0 Then
                                                        MyPropertyName = Mid(MyADOMDMemberProperty.Name, StartChar + Len("].["))
                                                    Else
                                                        ' With no ].[ in the name, as in Pop or [Pop],
                                                        ' stripping the brackets gives Pop.
                                                        MyPropertyName = Replace(MyADOMDMemberProperty.Name, "[", "")
                                                    End If
                                                    MyPropertyName = Replace(MyPropertyName, "]", "")

                                                    MyMeberProperty.Name = MyPropertyName
                                                    MyMeberProperty.Value = MyADOMDMemberProperty.Value
                                                    ' The property object is added after its Name has
                                                    ' been overwritten with the cleaned name and its
                                                    ' Value copied from the server entry.
                                                    myMember.AddCustomMemberProperty(MyMeberProperty)
                                                End If
                                            ElseIf MyADOMDMemberProperty.Name = MyMeberProperty.Name Then
                                                If Not MyADOMDMemberProperty.Value Is Nothing AndAlso Not IsDBNull(MyADOMDMemberProperty.Value) Then
                                                    Dim StartChar As Integer = InStrRev(MyADOMDMemberProperty.Name, "].[")
                                                    Dim MyPropertyName As String
                                                    If StartChar > 0 Then
                                                        MyPropertyName = Mid(MyADOMDMemberProperty.Name, StartChar + Len("].["))
                                                    Else
                                                        MyPropertyName = Replace(MyADOMDMemberProperty.Name, "[", "")
                                                    End If
                                                    MyPropertyName = Replace(MyPropertyName, "]", "")

                                                    MyMeberProperty.Name = MyPropertyName
                                                    MyMeberProperty.Value = MyADOMDMemberProperty.Value
                                                    myMember.AddCustomMemberProperty(MyMeberProperty)
                                                End If

                                            End If

                                        Next

                                    Next

                                End If

                            End If
                        Catch ex As Exception

                        End Try
                        Return myMember
                    End If
                End If

            End If

        Catch ex As Exception
            ' Errors in building, running or reading the query are passed to
            ' GarroTix.Utility.Ostalo.E, and the method then falls through to return Nothing.
            GarroTix.Utility.Ostalo.E(ex)

        End Try
        ' Reached after a caught error, or when the server returned no cell set, position or
        ' member.
        Return Nothing
    End Function

    ''' <summary>
    ''' Follows the same cache, query and error rules as MemberFromUniqueName, with two differences.
    ''' It leaves | in the command as built. It also sets MemberExpression to "" when Properties is
    ''' empty but MemberProperties is not.
    ''' </summary>
    Public Overloads Function MemberFromUniqueName_ParentChilde(ByVal MemberUniqueName As String, Optional ByVal MyCheckCache As Boolean = True, Optional ByVal PropertyStrings As System.Collections.Generic.List(Of String) = Nothing) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member

        ' Here too, a Nothing mvarMembers ends the lookup with no server query.
        If mvarMembers Is Nothing Then
            Return Nothing
        End If

        ' The cache scan compares the caller's raw text, before quote collapsing and .CHILDREN
        ' removal, using case-sensitive String.Equals.
        If MyCheckCache = True Then
            If mvarMembers.Count > 0 Then
                For Each myMember As Member In mvarMembers
                    If myMember.UniqueName.Equals(MemberUniqueName) Then
                        Return myMember
                    End If
                Next
            End If
            ' FilteredMembers is consulted only after mvarMembers finds no match, and it sits
            ' outside the Try.
            If FilteredMembers.Count > 0 Then
                For Each myMember As Member In FilteredMembers
                    If myMember.UniqueName.Equals(MemberUniqueName) Then
                        Return myMember
                    End If
                Next
            End If
        End If

        Try


            ' As in MemberFromUniqueName, doubled quotes are collapsed, so O'Brien and
            ' O''Brien both become O'Brien.
            MemberUniqueName = Replace(MemberUniqueName, "''", "'")
            ' Turns a .CHILDREN set into its parent member's name, so the query returns one
            ' member; only this exact upper-case spelling is removed.
            MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")

            Dim MeCommand As String = ""


            ' Same command layout as MemberFromUniqueName: braces around the name, an optional
            ' Dimension Properties line, then ON AXIS(0) and FROM [cube].
            MeCommand = MeCommand & "SELECT" & vbCrLf
            MeCommand = MeCommand & "{" & vbCrLf
            MeCommand = MeCommand & MemberUniqueName & vbCrLf
            MeCommand = MeCommand & "}" & vbCrLf
            If Not PropertyStrings Is Nothing Then
                MeCommand = MeCommand & "Dimension Properties" & vbCrLf
                For Each PropertyString As String In PropertyStrings
                    MeCommand = MeCommand & PropertyString & ","
                Next
                MeCommand = MeCommand.Substring(0, MeCommand.Length - 1)
                MeCommand = MeCommand & vbCrLf
            End If
            MeCommand = MeCommand & "ON AXIS(0)" & vbCrLf
            MeCommand = MeCommand & "FROM" & vbCrLf
            MeCommand = MeCommand & "[" & Cube.Name & "]"

            Dim myError As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing

            ' The member name and property strings reach the server exactly as concatenated, since
            ' no | substitution runs here.
            Dim myCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet = Cube.ExecuteCellSet(MeCommand, myError)
            If Not myCellSet Is Nothing Then

                ' Only the first position on axis 0, and its first member, are turned into the
                ' result.
                If myCellSet.Axes(0).Positions.Count > 0 Then
                    Dim myPosition As Microsoft.AnalysisServices.AdomdClient.Position = _
                        myCellSet.Axes(0).Positions(0)
                    If myPosition.Members.Count > 0 Then
                        Dim myADOMDMember As Microsoft.AnalysisServices.AdomdClient.Member = _
                            myPosition.Members(0)

                        Dim myMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = _
                            New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member(Me)
                        For Each myMemberProperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty In myADOMDMember.MemberProperties

                            ' Every ADOMD member property is copied across with its unique name,
                            ' name and non-Nothing value.
                            Dim myNewMemberProperty As MemberProperty = New MemberProperty(myMember)
                            myNewMemberProperty.UniqueName = myMemberProperty.UniqueName
                            myNewMemberProperty.Name = myMemberProperty.Name
                            If Not myMemberProperty.Value Is Nothing Then
                                myNewMemberProperty.Value = myMemberProperty.Value
                            End If
                            ' The caption drops the first two characters when the second one is [.
                            ' Names shorter than two characters throw, and the call then returns
                            ' Nothing.
                            If myMemberProperty.Name.Substring(1, 1) = "[" Then
                                myNewMemberProperty.Caption = myMemberProperty.Name.Substring(2, myMemberProperty.Name.Length - 2)
                            Else
                                myNewMemberProperty.Caption = myMemberProperty.Name
                            End If
                            myMember.AddMemberProperty(myNewMemberProperty)

                        Next


                        myMember.OlapType = OlapType.Member
                        myMember.Name = myADOMDMember.Name
                        myMember.UniqueName = myADOMDMember.UniqueName
                        myMember.MemberCaption = myADOMDMember.Caption
                        ' A child count beyond the Integer range throws in CInt and ends the call
                        ' with Nothing.
                        myMember.MemberChildrenCardinality = CInt(myADOMDMember.ChildCount)

                        ' MemberDefault is True only for an exact string match with
                        ' Heirarchy.DefaultMember.
                        If myMember.UniqueName = Heirarchy.DefaultMember Then
                            myMember.MemberDefault = True
                        Else
                            myMember.MemberDefault = False
                        End If


                        ' Failures from here on are swallowed, and the partly filled member is
                        ' still returned.
                        Try


                            If myADOMDMember.Properties.Count > 0 Then
                                For Each MyMeberProperty As Microsoft.AnalysisServices.AdomdClient.Property In myADOMDMember.Properties
                                    Select Case MyMeberProperty.Name

                                        Case "EXPRESSION"
                                            If Not MyMeberProperty.Value Is Nothing AndAlso Not IsDBNull(MyMeberProperty.Value) Then
                                                ' The expression is passed through
                                                ' CommonRoutines.OptimizeMdxCommand, and then its
                                                ' CRLF pairs are stripped.
                                                myMember.MemberExpression = Replace(CommonRoutines.OptimizeMdxCommand(CType(MyMeberProperty.Value, String)), vbCrLf, "")
                                            End If
                                        Case "MEMBER_KEY"
                                            If Not MyMeberProperty.Value Is Nothing AndAlso Not IsDBNull(MyMeberProperty.Value) Then
                                                myMember.MemberKey = CType(MyMeberProperty.Value, String)
                                            End If
                                        Case "IS_PLACEHOLDERMEMBER"
                                            If Not MyMeberProperty.Value Is Nothing AndAlso Not IsDBNull(MyMeberProperty.Value) Then
                                                myMember.MemberIsPlaceholder = CType(MyMeberProperty.Value, Boolean)
                                            End If
                                        Case "IS_DATAMEMBER"
                                            If Not MyMeberProperty.Value Is Nothing AndAlso Not IsDBNull(MyMeberProperty.Value) Then
                                                myMember.MemberIsData = CType(MyMeberProperty.Value, Boolean)
                                            End If
                                    End Select

                                Next
                                ' When Properties has entries, a member without an EXPRESSION
                                ' value gets "" instead of Nothing.
                                If myMember.MemberExpression Is Nothing Then
                                    myMember.MemberExpression = ""
                                End If
                                ' Level properties are matched against Properties by full unique
                                ' name or by bare name, as in MemberFromUniqueName.
                                If LevelProperties.Count > 0 Then
                                    For I As Integer = 0 To LevelProperties.Count - 1
                                        Dim MyMeberProperty = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberProperty(
                                           myMember)
                                        Dim myUniqueName As String = ""
                                        ' For level [Geo].[City] and property Pop, this builds
                                        ' [Geo].[City].[Pop].
                                        myUniqueName = myUniqueName & UniqueName & "."
                                        myUniqueName = myUniqueName & "["
                                        myUniqueName = myUniqueName & LevelProperties(I).Name
                                        myUniqueName = myUniqueName & "]"

                                        MyMeberProperty.UniqueName = myUniqueName
                                        MyMeberProperty.Name = LevelProperties(I).Name

                                        For Each MyADOMDMemberProperty As Microsoft.AnalysisServices.AdomdClient.Property In myADOMDMember.Properties
                                            If MyADOMDMemberProperty.Name = MyMeberProperty.UniqueName Then
                                                If Not MyADOMDMemberProperty.Value Is Nothing AndAlso Not IsDBNull(MyADOMDMemberProperty.Value) Then
                                                    ' For [Geo].[City].[Pop], InStrRev finds the last
                                                    ' ].[ at 12, so Mid from 15 yields Pop], which
                                                    ' becomes Pop once the bracket is removed.
                                                    Dim StartChar As Integer = InStrRev(MyADOMDMemberProperty.Name, "].[")
                                                    Dim MyPropertyName As String
                                                    If StartChar > 0 Then
                                                        MyPropertyName = Mid(MyADOMDMemberProperty.Name, StartChar + Len("].["))
                                                    Else
                                                        MyPropertyName = Replace(MyADOMDMemberProperty.Name, "[", "")
                                                    End If
                                                    MyPropertyName = Replace(MyPropertyName, "]", "")

                                                    MyMeberProperty.Name = MyPropertyName
                                                    MyMeberProperty.Value = MyADOMDMemberProperty.Value
                                                    myMember.AddCustomMemberProperty(MyMeberProperty)
                                                End If
                                            ElseIf MyADOMDMemberProperty.Name = MyMeberProperty.Name Then
                                                If Not MyADOMDMemberProperty.Value Is Nothing AndAlso Not IsDBNull(MyADOMDMemberProperty.Value) Then
                                                    Dim StartChar As Integer = InStrRev(MyADOMDMemberProperty.Name, "].[")
                                                    Dim MyPropertyName As String
                                                    If StartChar > 0 Then
                                                        MyPropertyName = Mid(MyADOMDMemberProperty.Name, StartChar + Len("].["))
                                                    Else
                                                        MyPropertyName = Replace(MyADOMDMemberProperty.Name, "[", "")
                                                    End If
                                                    MyPropertyName = Replace(MyPropertyName, "]", "")

                                                    MyMeberProperty.Name = MyPropertyName
                                                    MyMeberProperty.Value = MyADOMDMemberProperty.Value
                                                    myMember.AddCustomMemberProperty(MyMeberProperty)
                                                End If

                                            End If

                                        Next

                                    Next

                                End If
                            Else
                                ' With Properties empty but MemberProperties filled,
                                ' MemberExpression is still normalized to "". When both are empty,
                                ' it is left as the Member constructor set it.
                                If myADOMDMember.MemberProperties.Count > 0 Then
                                    If myMember.MemberExpression Is Nothing Then
                                        myMember.MemberExpression = ""
                                    End If

                                End If

                            End If

                        Catch ex As Exception

                        End Try

                        ' Returned even when the property parsing above stopped part way.
                        Return myMember
                    End If
                End If

            End If

        Catch ex As Exception
            ' Caught errors go to GarroTix.Utility.Ostalo.E, and the method then returns Nothing.
            GarroTix.Utility.Ostalo.E(ex)

        End Try
        ' Reached after a caught error, or when the server returned no cell set, position or
        ' member.
        Return Nothing
    End Function

End Class
