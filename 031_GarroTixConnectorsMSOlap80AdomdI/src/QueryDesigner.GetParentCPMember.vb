' Turns the parent-member XML of a saved list entry into linked CPMember objects, resolving a name
' against the current Cube only where it must become an object. GetMember hands over the
' CP_PARENT_MEMBERS element of a Math entry. It uses the link returned here as the parent of the
' calculated member it builds on the base member. For each entry, the option parsed from its
' Direction attribute selects which children are read and which CPMember fields are filled.
' MyParentCPMember and RetVal carry state from one entry to the next. Cube lookups happen only for
' time members and descendant levels, and every other name is kept as text.
#Region "Imports"

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Commands
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdClientExtensions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports MicrosoftAnalysisServicesAdomdClient = Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Query
Imports GarroTix.Utility
Imports GarroTix.Strings
Imports GarroTix.Xml
Imports System.Xml

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MenusTree.SecurityDefinition

#End Region

Partial Public Class QueryDesigner
    Inherits QueryBase
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Server.ILocalization


    ''' <summary>
    ''' Rebuilds the chain of relative-member links saved under MyParentElement. Each accepted
    ''' child element becomes one CPMember whose parent is the link built just before it.
    ''' Document order is therefore chain order, and the value returned is the last link built.
    ''' Nothing is returned for an empty element and when no child yields a link. Nothing is
    ''' also returned as soon as any entry is rejected, which discards every link already built,
    ''' not just the bad entry.
    ''' </summary>
    Private Function GetParentCPMember(ByRef MyMember As Member, ByRef MyParentElement As XmlElement) As CPMember
        ' pom1 to pom4 receive the raw SET_CAPTION, SET_UN, SET_HIERARCHIES and SET_DIMENSIONS
        ' values in that order. They are declared outside the loop, so each keeps the last value
        ' read from any entry. The links get their strings from the split results and from the
        ' attribute itself, not from a value left over in these variables.
        Dim pom1 As String = ""
        Dim pom2 As String = ""
        Dim pom3 As String = ""
        Dim pom4 As String = ""
        Dim pom5 As String = ""
        Dim pom10 As New GarroTix.Strings.CPStrings()
        ' pom11 is the running prefix for the Tuple and TupleMember lists. It is set back to
        ' 6000000 before every list, so numbering never continues from the member list into the
        ' caption list, or from one entry into the next.
        Dim pom11 As Integer = 0
        Dim MyDescendantName As String
        ' RetVal is only ever replaced, never cleared, inside the loop. An entry that builds no
        ' link leaves the value from the entry before. Examples are a non-numeric lag or an entry
        ' that matches neither layout.
        Dim RetVal As CPMember = Nothing
        ' MyParentCPMember is the link that the next entry hangs under. It stays Nothing until the
        ' first link is built. That is why every building case chooses between the constructor
        ' that takes a parent and the one that does not.
        Dim MyParentCPMember As CPMember = Nothing
        Dim MyCPOption As CPMember.CPOption = CPMember.CPOption.CPOption_None
        Dim MyCPOption_String As String

        ' MyMember is never reassigned in this function, so passing it ByRef leaves the caller's
        ' variable as it was. Every link except a time-member link wraps this same member. A
        ' missing element means the entry had no parent chain, and the Nothing returned here makes
        ' GetMember build the calculated member without a parent.
        If MyParentElement Is Nothing Then Return RetVal
        If MyParentElement.ChildNodes Is Nothing Then Return RetVal
        ' An element with no children at all, such as an empty CP_PARENT_MEMBERS tag, gives the
        ' same result as a missing element.
        If MyParentElement.ChildNodes.Count <= 0 Then Return RetVal

        ' MyParentElement is ByRef, so when the entries are wrapped in a CP_PARENT_MEMBERS
        ' element this assignment also moves the caller's variable to that wrapper. Only the
        ' first child is tested for the wrapper. When it is the wrapper, any siblings after it
        ' are ignored.
        If MyParentElement.ChildNodes(0).Name = Me.CP_PARENT_MEMBERS Then MyParentElement = MyParentElement.ChildNodes(0)

        ' The loop casts each child to XmlElement, so every child must be an element. A
        ' comment or a preserved whitespace node ends the call with an InvalidCastException.
        For Each MyCPParentMember As XmlElement In MyParentElement.ChildNodes
            ' pom6 and the three collections below are created for each entry, so every Tuple
            ' or TupleMember link gets its own lists, with prefixes starting at 6000000.
            Dim pom6 As New GarroTix.Strings.CPStrings()
            ' The member, hierarchy and dimension lists follow the same per-entry rule as pom6.
            ' Within one entry, a second SET_UN child adds its names to the list the first one
            ' started, and its prefixes restart at 6000000.
            Dim MySetMemberslStringsPOM As New GarroTix.Strings.CPStrings()
            Dim MySetHierarchiesStringsPOM As New GarroTix.Strings.CPStrings()
            Dim MySetDimensionsStringsPOM As New GarroTix.Strings.CPStrings()
            ' The option is read only when "Direction" is the first attribute and its value is
            ' not blank. An element with the attribute in another position, or with a blank
            ' value, falls through to the second layout handled by the ElseIf below.
            If MyCPParentMember.Name.Equals(Me.CP_PARENT_MEMBER) AndAlso MyCPParentMember.Attributes.Count > 0 AndAlso MyCPParentMember.Attributes(0).Name.Equals("Direction") AndAlso (Not MyCPParentMember.Attributes(0).Value Is Nothing) AndAlso Not MyCPParentMember.Attributes(0).Value.Trim = "" Then
                ' The option is reset for each entry so a value from the previous entry cannot
                ' carry over. Text that matches no option name leaves None, and None rejects
                ' the whole definition.
                MyCPOption = CPMember.CPOption.CPOption_None

                ' The Direction text is kept exactly as stored. The blank test above trims only
                ' for the comparison. A value such as " CPOption_Tuple" with a leading space
                ' therefore matches no name, stays None and rejects the definition.
                MyCPOption_String = MyCPParentMember.Attributes(0).Value

                ' Matching uses the exact, case-sensitive enum member names. Renaming a
                ' CPOption member makes saved definitions that use the old name load as
                ' Nothing.
                If MyCPOption_String = CPMember.CPOption.CPOption_None.ToString() Then
                    ' Every option that the Select Case below handles has a test in this chain. A
                    ' new CPOption member needs a branch both here and there. Without the branch
                    ' here, it loads as None and rejects the definition.
                    MyCPOption = CPMember.CPOption.CPOption_None
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_CurrentTimeTimeMember.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_CurrentTimeTimeMember
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_CalculatedMember.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_CalculatedMember
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_DynamicSet.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_DynamicSet
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_None_AllMember.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_None_AllMember
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisYear_ThisYMD_Withdays_Parallel.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisYear_ThisYMD_Withdays_Parallel
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisYear_ThisYMD.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisYear_ThisYMD
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_Set.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_Set
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_Previous.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_Previous
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_WithFunction.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_WithFunction
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisYMD.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisYMD
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_CurrentTimeTimeMember_When_Previous.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_CurrentTimeTimeMember_When_Previous
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_PreviousYearMonthDay.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_PreviousYearMonthDay
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisMonth.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisMonth
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisDOW.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisDOW
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_InnerFunction.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_InnerFunction
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisYear.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisYear
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_PreviousMemberLag_And_Shift.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_PreviousMemberLag_And_Shift
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_Time_Member.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_Time_Member
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_PreviousMemberLag.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_PreviousMemberLag
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_SetMember.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_SetMember
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_Tuple.ToString() Then
                    ' The comparisons are exact, and no two option names are equal, so the order
                    ' of these tests does not change which option is chosen. CPOption_Tuple and
                    ' CPOption_TupleMember, for example, cannot be confused.
                    MyCPOption = CPMember.CPOption.CPOption_Tuple
                ElseIf MyCPOption_String = CPMember.CPOption.CPOption_TupleMember.ToString() Then
                    MyCPOption = CPMember.CPOption.CPOption_TupleMember
                End If

                ' A case that returns Nothing ends the whole call, so a partly built chain never
                ' reaches the caller. A case that falls through without building a link only skips
                ' this entry, and the next entry attaches to the previous link.
                Select Case MyCPOption
                    Case CPMember.CPOption.CPOption_None
                        ' None, whether written out or left by unrecognised text, returns
                        ' Nothing at once and drops any links already built for this
                        ' definition.
                        Return Nothing

                    Case CPMember.CPOption.CPOption_None_AllMember
                        ' The first link has no parent, and every later link is given the
                        ' previous link as its parent. The same pattern repeats in each case
                        ' below.
                        If Not MyParentCPMember Is Nothing Then
                            ' None_AllMember stores nothing but the option and its place in the
                            ' chain. Any children the entry holds are not read.
                            RetVal = New CPMember(MyMember, MyParentCPMember, True, True)
                        Else
                            RetVal = New CPMember(MyMember, True, True)
                        End If
                        RetVal.CPMemberOption = CPMember.CPOption.CPOption_None_AllMember
                        ' Advancing the parent here is what chains the next entry onto this
                        ' one. A case that skipped this assignment would make the following
                        ' entry attach to an older link.
                        MyParentCPMember = RetVal

                    Case CPMember.CPOption.CPOption_SetMember
                        ' SetMember reads LEVEL_UN, LEVEL_CAPTION and LEVEL_WITHEXPRESSION
                        ' children. It does not read the SET_* children of the Tuple cases, and it
                        ' builds none of their prefixed lists.
                        If Not MyParentCPMember Is Nothing Then
                            RetVal = New CPMember(MyMember, MyParentCPMember, True, True)
                        Else
                            RetVal = New CPMember(MyMember, True, True)
                        End If
                        RetVal.CPMemberOption = CPMember.CPOption.CPOption_SetMember
                        ' The link becomes the parent before its children are read. The fields set
                        ' below therefore belong to the same object that the next entry hangs
                        ' under.
                        MyParentCPMember = RetVal

                        Dim MySetUN As String = ""
                        Dim MySetIsUpdated As Boolean = False
                        ' Values are taken from the first attribute of each child. LEVEL_UN is
                        ' stored as the tuple unique name without splitting, unlike the SET_UN
                        ' handling for tuples.
                        For Each MyDefinitionStringNode As XmlNode In MyCPParentMember.ChildNodes
                            ' Repeated children overwrite one another, so the last LEVEL_UN,
                            ' LEVEL_CAPTION or LEVEL_WITHEXPRESSION in document order wins.
                            ' Children with any other name are passed over. Only the first
                            ' attribute of each child is read, whatever that attribute is called.
                            If MyDefinitionStringNode.Name.Equals("LEVEL_UN") Then
                                RetVal.TupleMembersUN = MyDefinitionStringNode.Attributes(0).Value
                            ElseIf MyDefinitionStringNode.Name.Equals("LEVEL_CAPTION") Then
                                RetVal.TupleCaption = MyDefinitionStringNode.Attributes(0).Value
                            ElseIf MyDefinitionStringNode.Name.Equals("LEVEL_WITHEXPRESSION") Then
                                RetVal.TupleWithMemberExpression = MyDefinitionStringNode.Attributes(0).Value
                            End If
                        Next

                    ' Tuple and TupleMember are parsed the same way and differ only in the
                    ' option stored on the link.
                    Case CPMember.CPOption.CPOption_Tuple
                        If Not MyParentCPMember Is Nothing Then
                            RetVal = New CPMember(MyMember, MyParentCPMember, True, True)
                        Else
                            RetVal = New CPMember(MyMember, True, True)
                        End If
                        RetVal.CPMemberOption = CPMember.CPOption.CPOption_Tuple
                        ' The link is made the parent before the SET_* children are parsed. An
                        ' exception while parsing them ends the call, so a half-filled link is
                        ' never returned.
                        MyParentCPMember = RetVal

                        Dim MySetUN As String = ""
                        Dim MySetIsUpdated As Boolean = False
                        ' Children are taken as XmlNode here. Unlike the member-reading cases
                        ' further down, a comment or text child does not throw: its name matches
                        ' none of the tests and it is skipped.
                        For Each MyDefinitionStringNode As XmlNode In MyCPParentMember.ChildNodes


                            ' SET_UN holds member unique names wrapped in one character at
                            ' each end and separated by "|,|". The value must be at least two
                            ' characters long, or Substring throws. Exactly two characters
                            ' give a single empty name.
                            If MyDefinitionStringNode.Name.Equals("SET_UN") Then
                                pom2 = MyDefinitionStringNode.Attributes(0).Value
                                Dim pomMySetUN As String = pom2.Substring(1, pom2.Length - 2)
                                Dim pomArray As String() = Split(pomMySetUN, "|,|")
                                ' Split returns at least one element, so this loop always runs
                                ' once. A SET_UN of exactly two characters adds a single entry
                                ' holding only the prefix "6000000".
                                If pomArray.Length > 0 Then
                                    ' Each name gets a running prefix starting at 6000000, so
                                    ' duplicate names still give distinct strings. Example:
                                    ' "{[D].[A]|,|[D].[B]}" becomes "6000000[D].[A]" and
                                    ' "6000001[D].[B]".
                                    pom11 = 6000000
                                    For Each pom As String In pomArray
                                        ' The prefix is joined directly to the name. Removing the
                                        ' first seven characters gives back the name for lists of
                                        ' up to 4,000,000 entries. After that the prefix grows to
                                        ' eight digits.
                                        MySetMemberslStringsPOM.Add(pom11.ToString & pom)
                                        pom11 += 1
                                    Next
                                End If
                                ' TupleMembersStrings gets the split list, while
                                ' TupleMembersUN keeps the raw value with its wrapping
                                ' characters.
                                RetVal.TupleMembersStrings = MySetMemberslStringsPOM
                                RetVal.TupleMembersUN = MyDefinitionStringNode.Attributes(0).Value
                            ElseIf MyDefinitionStringNode.Name.Equals("SET_CAPTION") Then
                                ' The caption value must also be at least two characters long,
                                ' because its first and last characters are cut off the same way
                                ' as for SET_UN.
                                pom1 = MyDefinitionStringNode.Attributes(0).Value
                                Dim pomMySetCaption As String = pom1.Substring(1, pom1.Length - 2)
                                ' Captions are separated by "||", not by the "|,|" used for
                                ' unique names. They are stripped and prefixed the same way,
                                ' so the same prefix marks the same position in both lists.
                                Dim pomArray As String() = Split(pomMySetCaption, "||")
                                If pomArray.Length > 0 Then
                                    ' Example: "{North||South}" gives "6000000North" and
                                    ' "6000001South". A "||" inside a unique-name value does not
                                    ' split it, and a "|,|" inside a caption stays part of the
                                    ' caption text.
                                    pom11 = 6000000
                                    For Each pom As String In pomArray
                                        pom6.Add(pom11.ToString & pom)
                                        pom11 += 1
                                    Next
                                End If
                                ' TupleCaptionStrings gets the prefixed list, and TupleCaption
                                ' keeps the raw attribute with its wrapping characters. This
                                ' matches the treatment of the member unique names above.
                                RetVal.TupleCaptionStrings = pom6
                                RetVal.TupleCaption = MyDefinitionStringNode.Attributes(0).Value
                            ElseIf MyDefinitionStringNode.Name.Equals("SET_HIERARCHIES") Then
                                ' Example: "[D].[H1]||[D].[H2]" gives the two entries "[D].[H1]"
                                ' and "[D].[H2]". No prefix is added and no wrapping character is
                                ' removed.
                                pom3 = MyDefinitionStringNode.Attributes(0).Value
                                Dim pomMySetHierarchies As String = pom3
                                ' Hierarchy and dimension lists are neither stripped nor
                                ' prefixed. An empty value gives one empty entry, because
                                ' Split of an empty string returns a single empty element.
                                Dim pomLevels As String() = Split(pomMySetHierarchies, "||")
                                If pomLevels.Length > 0 Then
                                    For Each pom As String In pomLevels
                                        MySetHierarchiesStringsPOM.Add(pom)
                                    Next
                                End If
                                RetVal.TupleHierarchiesStrings = MySetHierarchiesStringsPOM
                            ElseIf MyDefinitionStringNode.Name.Equals("SET_DIMENSIONS") Then
                                pom4 = MyDefinitionStringNode.Attributes(0).Value
                                Dim pomMySetDimensions As String = pom4
                                ' Dimensions use the same "||" separator as hierarchies, so
                                ' "[A]||[B]" gives two entries. A trailing "||" leaves an empty
                                ' last entry.
                                Dim pomDimensions As String() = Split(pomMySetDimensions, "||")
                                If pomDimensions.Length > 0 Then
                                    For Each pom As String In pomDimensions
                                        MySetDimensionsStringsPOM.Add(pom)
                                    Next
                                End If
                                RetVal.TupleDimensionsStrings = MySetDimensionsStringsPOM
                            ElseIf MyDefinitionStringNode.Name.Equals("SET_WITHEXPRESSION_STRINGS") Then
                                ' The decoding is left to TupleWithExpressionUnPack. This loop
                                ' only passes it the first attribute's text and stores whatever it
                                ' returns.
                                RetVal.TupleWithMemberExpressionStrings = TupleWithExpressionUnPack(MyDefinitionStringNode.Attributes(0).Value)
                            ElseIf MyDefinitionStringNode.Name.Equals("SET_WITHEXPRESSION") Then
                                ' SET_WITHEXPRESSION and SET_WITHEXPRESSION_STRINGS are read
                                ' independently, so an entry may set either, both or neither.
                                RetVal.TupleWithMemberExpression = MyDefinitionStringNode.Attributes(0).Value
                            ElseIf MyDefinitionStringNode.Name.Equals("HIERARCHY_UN") Then
                                ' Unlike the other children, HIERARCHY_UN sets a property on the
                                ' object returned by RetVal.Heirarchy rather than on RetVal
                                ' itself. If that property returns Nothing, this assignment throws
                                ' a NullReferenceException.
                                RetVal.Heirarchy.UniqueName = MyDefinitionStringNode.Attributes(0).Value
                            End If
                        Next
                        MySetUN = ""


                    ' Same parsing as the Tuple case above; the SET_* formats are described
                    ' there.
                    Case CPMember.CPOption.CPOption_TupleMember
                        If Not MyParentCPMember Is Nothing Then
                            RetVal = New CPMember(MyMember, MyParentCPMember, True, True)
                        Else
                            RetVal = New CPMember(MyMember, True, True)
                        End If
                        RetVal.CPMemberOption = CPMember.CPOption.CPOption_TupleMember
                        ' As for Tuple, the link becomes the parent before the SET_* children are
                        ' parsed. The next entry therefore attaches to this link even though its
                        ' lists are filled afterwards.
                        MyParentCPMember = RetVal

                        Dim MySetUN As String = ""
                        Dim MySetIsUpdated As Boolean = False
                        ' Because the lists are created per entry, a Tuple entry followed by a
                        ' TupleMember entry hands each link a different list object. The second
                        ' link never receives the first link's names.
                        For Each MyDefinitionStringNode As XmlNode In MyCPParentMember.ChildNodes


                            If MyDefinitionStringNode.Name.Equals("SET_UN") Then
                                pom2 = MyDefinitionStringNode.Attributes(0).Value
                                Dim pomMySetUN As String = pom2.Substring(1, pom2.Length - 2)
                                Dim pomArray As String() = Split(pomMySetUN, "|,|")
                                If pomArray.Length > 0 Then
                                    pom11 = 6000000
                                    For Each pom As String In pomArray
                                        MySetMemberslStringsPOM.Add(pom11.ToString & pom)
                                        pom11 += 1
                                    Next
                                End If
                                RetVal.TupleMembersStrings = MySetMemberslStringsPOM
                                RetVal.TupleMembersUN = MyDefinitionStringNode.Attributes(0).Value
                            ElseIf MyDefinitionStringNode.Name.Equals("SET_CAPTION") Then
                                pom1 = MyDefinitionStringNode.Attributes(0).Value
                                Dim pomMySetCaption As String = pom1.Substring(1, pom1.Length - 2)
                                Dim pomArray As String() = Split(pomMySetCaption, "||")
                                If pomArray.Length > 0 Then
                                    pom11 = 6000000
                                    For Each pom As String In pomArray
                                        pom6.Add(pom11.ToString & pom)
                                        pom11 += 1
                                    Next
                                End If
                                RetVal.TupleCaptionStrings = pom6
                                RetVal.TupleCaption = MyDefinitionStringNode.Attributes(0).Value
                            ElseIf MyDefinitionStringNode.Name.Equals("SET_HIERARCHIES") Then
                                pom3 = MyDefinitionStringNode.Attributes(0).Value
                                Dim pomMySetHierarchies As String = pom3
                                Dim pomLevels As String() = Split(pomMySetHierarchies, "||")
                                If pomLevels.Length > 0 Then
                                    For Each pom As String In pomLevels
                                        MySetHierarchiesStringsPOM.Add(pom)
                                    Next
                                End If
                                RetVal.TupleHierarchiesStrings = MySetHierarchiesStringsPOM
                            ElseIf MyDefinitionStringNode.Name.Equals("SET_DIMENSIONS") Then
                                pom4 = MyDefinitionStringNode.Attributes(0).Value
                                Dim pomMySetDimensions As String = pom4
                                Dim pomDimensions As String() = Split(pomMySetDimensions, "||")
                                If pomDimensions.Length > 0 Then
                                    For Each pom As String In pomDimensions
                                        MySetDimensionsStringsPOM.Add(pom)
                                    Next
                                End If
                                RetVal.TupleDimensionsStrings = MySetDimensionsStringsPOM
                            ElseIf MyDefinitionStringNode.Name.Equals("SET_WITHEXPRESSION_STRINGS") Then
                                RetVal.TupleWithMemberExpressionStrings = TupleWithExpressionUnPack(MyDefinitionStringNode.Attributes(0).Value)
                            ElseIf MyDefinitionStringNode.Name.Equals("SET_WITHEXPRESSION") Then
                                RetVal.TupleWithMemberExpression = MyDefinitionStringNode.Attributes(0).Value
                            ElseIf MyDefinitionStringNode.Name.Equals("HIERARCHY_UN") Then
                                RetVal.Heirarchy.UniqueName = MyDefinitionStringNode.Attributes(0).Value
                            End If
                        Next
                        MySetUN = ""

                    ' Previous, WithFunction and the other options without child data record
                    ' only the option and the link's place in the chain.
                    Case CPMember.CPOption.CPOption_Previous
                        ' Previous reads none of the entry's children. Anything nested inside it
                        ' is ignored, and the link carries only the option and its parent.
                        If Not MyParentCPMember Is Nothing Then
                            RetVal = New CPMember(MyMember, MyParentCPMember, True, True)
                        Else
                            RetVal = New CPMember(MyMember, True, True)
                        End If
                        RetVal.CPMemberOption = CPMember.CPOption.CPOption_Previous
                        MyParentCPMember = RetVal


                    Case CPMember.CPOption.CPOption_WithFunction
                        ' WithFunction keeps no function text. Whatever the entry contains is
                        ' ignored, and only the option marks the link.
                        If Not MyParentCPMember Is Nothing Then
                            RetVal = New CPMember(MyMember, MyParentCPMember, True, True)
                        Else
                            RetVal = New CPMember(MyMember, True, True)
                        End If
                        RetVal.CPMemberOption = CPMember.CPOption.CPOption_WithFunction
                        MyParentCPMember = RetVal


                    Case CPMember.CPOption.CPOption_CurrentTimeTimeMember_When_Previous
                        ' CurrentTimeTimeMember_When_Previous is handled like Previous, with no
                        ' child data and only the option stored.
                        If Not MyParentCPMember Is Nothing Then
                            RetVal = New CPMember(MyMember, MyParentCPMember, True, True)
                        Else
                            RetVal = New CPMember(MyMember, True, True)
                        End If
                        RetVal.CPMemberOption = CPMember.CPOption.CPOption_CurrentTimeTimeMember_When_Previous
                        MyParentCPMember = RetVal


                    Case CPMember.CPOption.CPOption_PreviousYearMonthDay
                        ' PreviousYearMonthDay takes no lag, format or level from the XML, unlike
                        ' the PreviousYMD_Rel options that read children.
                        If Not MyParentCPMember Is Nothing Then
                            RetVal = New CPMember(MyMember, MyParentCPMember, True, True)
                        Else
                            RetVal = New CPMember(MyMember, True, True)
                        End If
                        RetVal.CPMemberOption = CPMember.CPOption.CPOption_PreviousYearMonthDay
                        MyParentCPMember = RetVal


                    Case CPMember.CPOption.CPOption_PreviousMemberLag
                        If Not MyParentCPMember Is Nothing Then
                            RetVal = New CPMember(MyMember, MyParentCPMember, True, True)
                        Else
                            RetVal = New CPMember(MyMember, True, True)
                        End If
                        RetVal.CPMemberOption = CPMember.CPOption.CPOption_PreviousMemberLag
                        ' These six strings start empty for each entry. A child missing from the
                        ' XML contributes an empty string to the built expression, never a value
                        ' from an earlier entry.
                        Dim TupleMembersUN_String As String = ""
                        Dim TupleCaption_String As String = ""
                        Dim MathBaseMemberUniqueName_String As String = ""
                        Dim MathBaseMemberCaption_String As String = ""
                        Dim MUN_String As String = ""
                        Dim MC_String As String = ""
                        ' This loop casts every child to XmlElement, as do the Time_Member,
                        ' DynamicSet and CalculatedMember loops. A comment or whitespace child
                        ' therefore throws an InvalidCastException here, unlike the XmlNode loop
                        ' of the Tuple case.
                        For Each pMathBaseMember As XmlElement In MyCPParentMember.ChildNodes
                            ' Child names are compared case-insensitively here and in the
                            ' other member-reading cases below, so "mun" and "MUN" are the
                            ' same key.
                            If pMathBaseMember.Name.ToUpper.Equals("MemberUN".ToUpper) Then
                                ' A repeated child overwrites the earlier value, so the last
                                ' MemberUN, MUN, MemberCaption, MC or base-member child in
                                ' document order is used.
                                TupleMembersUN_String = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("MUN".ToUpper) Then
                                MUN_String = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("MemberCaption".ToUpper) Then
                                TupleCaption_String = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("MC".ToUpper) Then
                                MC_String = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("MathBaseMemberUniqueName".ToUpper) Then
                                MathBaseMemberUniqueName_String = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("MathBaseMemberCaption".ToUpper) Then
                                MathBaseMemberCaption_String = pMathBaseMember.Attributes(0).Value
                            End If
                        Next

                        ' An explicit MUN wins. Otherwise the expression is built as
                        ' ParallelPeriod with a fixed offset of 1. Example: base "[T].[Year]"
                        ' and member "[T].[M].&[5]" give "ParallelPeriod([T].[Year], 1,
                        ' [T].[M].&[5])". An absent base or member leaves that argument empty.
                        If Not MUN_String = "" Then
                            RetVal.TupleMembersUN = MUN_String
                        Else
                            RetVal.TupleMembersUN = "ParallelPeriod(" & MathBaseMemberUniqueName_String & ", 1, " & TupleMembersUN_String & ")"
                        End If
                        ' The base unique name and caption are stored even when MUN replaced
                        ' the built expression.
                        RetVal.MathBaseMemberUniqueName = MathBaseMemberUniqueName_String
                        RetVal.MathBaseMemberCaption = MathBaseMemberCaption_String

                        If Not MC_String = "" Then
                            ' MC and MUN are independent. An entry may give an explicit caption
                            ' while the unique name is still built from ParallelPeriod, or the
                            ' other way round.
                            RetVal.TupleCaption = MC_String
                        Else
                            ' The caption follows the same rule. An explicit MC wins;
                            ' otherwise the caption is "PP(base caption, 1, member caption)".
                            RetVal.TupleCaption = "PP(" & MathBaseMemberCaption_String & ", 1, " & TupleCaption_String & ")"
                        End If
                        ' This case makes the link the parent only after all its fields are set.
                        ' Most cases do it before reading children. Since any exception ends the
                        ' call, the resulting chain is the same either way.
                        MyParentCPMember = RetVal
                        pom5 = RetVal.UniqueName
                        TupleCaption_String = ""

                    Case CPMember.CPOption.CPOption_PreviousMemberLag_And_Shift
                        ' This option reads no children at all. No MUN, base member or lag is
                        ' taken from the XML for it.
                        If Not MyParentCPMember Is Nothing Then
                            RetVal = New CPMember(MyMember, MyParentCPMember, True, True)
                        Else
                            RetVal = New CPMember(MyMember, True, True)
                        End If
                        RetVal.CPMemberOption = CPMember.CPOption.CPOption_PreviousMemberLag_And_Shift
                        MyParentCPMember = RetVal
                    ' Example of the expected entry: a child <Lag name="-1"/> gives a lag of -1,
                    ' which is stored as it is. The checks run in a fixed order. The time
                    ' dimension is tested first, so a member of another dimension is rejected even
                    ' when its Lag is valid.
                    Case CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisYMD
                        ' Only a time dimension is accepted. Any other dimension rejects the
                        ' whole definition, not just this entry.
                        If Not MyMember.Dimension.IsTimeDimension Then Return Nothing

                        If MyCPParentMember.ChildNodes Is Nothing Then Return Nothing
                        ' An entry with no children is rejected before the lookup. An entry that
                        ' has children but no Lag among them is also rejected, because the lookup
                        ' below then returns Nothing.
                        If MyCPParentMember.ChildNodes.Count < 1 Then Return Nothing

                        ' Item finds the first child element named "Lag" wherever it sits
                        ' among the children. Its position therefore does not matter here,
                        ' unlike the positional reads in the next case.
                        Dim CPElement_Lag As XmlNode = MyCPParentMember.Item("Lag")
                        Dim pomStringValue As String = ""

                        If CPElement_Lag Is Nothing Then Return Nothing
                        If Not CPElement_Lag.Name.Equals("Lag") Then Return Nothing

                        ' The lag is read only from a first attribute named "name". Any other
                        ' attribute layout counts as blank and rejects the definition.
                        If Not (CPElement_Lag.Attributes Is Nothing) AndAlso CPElement_Lag.Attributes.Count > 0 Then
                            ' The attribute name test is exact and looks only at the first
                            ' attribute. <Lag value="3" name="3"/> is therefore rejected, because
                            ' its first attribute is value.
                            If CPElement_Lag.Attributes(0).Name = "name" Then
                                If CPElement_Lag.Attributes(0).Value Is Nothing Then
                                    pomStringValue = ""
                                Else
                                    If CPElement_Lag.Attributes(0).Value.Trim = "" Then
                                        pomStringValue = ""
                                    Else
                                        ' The untrimmed value is kept. IsNumeric and CInt both
                                        ' accept surrounding spaces, so " 3 " gives a lag of 3.
                                        pomStringValue = CPElement_Lag.Attributes(0).Value
                                    End If
                                End If
                            End If
                        End If

                        If pomStringValue = "" Then Return Nothing

                        ' A non-numeric lag builds no link but does not abort either. The loop
                        ' moves on, and the next entry attaches to the previous link. CInt
                        ' uses the current culture's number format and rounds halves to even,
                        ' so "2.5" gives 2 and "3.5" gives 4. A value beyond the Integer range
                        ' throws OverflowException.
                        If IsNumeric(pomStringValue) Then
                            ' IsNumeric also accepts Visual Basic hexadecimal and octal forms.
                            ' "&H10", for example, passes the test and CInt turns it into a lag of
                            ' 16.
                            Dim Lag As Integer = CInt(pomStringValue)
                            ' A zero lag rejects the whole definition. Negative values are
                            ' kept as they are.
                            If Lag = 0 Then Return Nothing
                            If Not MyParentCPMember Is Nothing Then
                                RetVal = New CPMember(MyMember, MyParentCPMember, True, True)
                            Else
                                RetVal = New CPMember(MyMember, True, True)
                            End If
                            RetVal.CPMemberOption = CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisYMD
                            RetVal.Lag = Lag
                            MyParentCPMember = RetVal
                        End If
                    ' Unlike ThisYMD, this option takes its values by position from the first two
                    ' children, whatever their names. It also reads the attribute's InnerText
                    ' rather than testing the attribute name.
                    Case CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisYear_ThisYMD_Withdays_Parallel
                        If Not MyMember.Dimension.IsTimeDimension Then Return Nothing

                        If MyCPParentMember.ChildNodes Is Nothing Then Return Nothing
                        If MyCPParentMember.ChildNodes.Count < 0 Then Return Nothing

                        ' Children are read by position. The first child carries MojPomak and
                        ' the second carries MojFormat, each in its first attribute. Swapping
                        ' them in the XML swaps the values. An entry with fewer than two
                        ' children ends with a NullReferenceException at the attribute reads
                        ' below.
                        Dim CPElement_MojFormat As XmlNode = MyCPParentMember.ChildNodes(1)
                        Dim CPElement_MojPomak As XmlNode = MyCPParentMember.ChildNodes(0)
                        ' The lag for this option is always 2, and nothing in the saved XML
                        ' changes it.
                        Dim Lag As Integer = 2

                        If Not MyParentCPMember Is Nothing Then
                            RetVal = New CPMember(MyMember, MyParentCPMember, True, True)
                        Else
                            RetVal = New CPMember(MyMember, True, True)
                        End If
                        RetVal.CPMemberOption = CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisYear_ThisYMD_Withdays_Parallel
                        RetVal.Lag = Lag

                        ' The InnerText of an attribute is its value, so the text is stored
                        ' unchanged. Neither child's name nor its attribute's name is checked.
                        RetVal.MojFormat = CPElement_MojFormat.Attributes(0).InnerText()
                        RetVal.MojPomak = CPElement_MojPomak.Attributes(0).InnerText()

                        MyParentCPMember = RetVal
                    ' ThisMonth, ThisDOW and ThisYear carry no child data. Unlike ThisYMD,
                    ' they neither require a time dimension nor take a lag.
                    Case CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisMonth
                        ' ThisMonth stores only the option and its parent. Any children of the
                        ' entry are ignored.
                        If Not MyParentCPMember Is Nothing Then
                            RetVal = New CPMember(MyMember, MyParentCPMember, True, True)
                        Else
                            RetVal = New CPMember(MyMember, True, True)
                        End If
                        RetVal.CPMemberOption = CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisMonth
                        MyParentCPMember = RetVal

                    Case CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisDOW
                        ' ThisDOW is built exactly like ThisMonth, with only the option differing.
                        If Not MyParentCPMember Is Nothing Then
                            RetVal = New CPMember(MyMember, MyParentCPMember, True, True)
                        Else
                            RetVal = New CPMember(MyMember, True, True)
                        End If
                        RetVal.CPMemberOption = CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisDOW
                        MyParentCPMember = RetVal


                    Case CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisYear
                        ' ThisYear reads no DescendantLevel. That is what separates it from
                        ' ThisYear_ThisYMD below, which requires one.
                        If Not MyParentCPMember Is Nothing Then
                            RetVal = New CPMember(MyMember, MyParentCPMember, True, True)
                        Else
                            RetVal = New CPMember(MyMember, True, True)
                        End If
                        RetVal.CPMemberOption = CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisYear
                        MyParentCPMember = RetVal

                    ' Unlike the lag options above, this option does not check for a time
                    ' dimension.
                    Case CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisYear_ThisYMD
                        If MyCPParentMember.ChildNodes Is Nothing Then Return Nothing
                        If MyCPParentMember.ChildNodes.Count <= 0 Then Return Nothing
                        ' Example: a first child <DescendantLevel name="[T].[Month]"/> looks up
                        ' that level through Cube.LevelFromUniqueName and stores the level object
                        ' as DescendantLevel. A DescendantLevel placed second or later is not
                        ' found.
                        Dim CPElement_DescendantLevel As XmlNode = MyCPParentMember.ChildNodes(0)
                        Dim pomStringValue As String = ""


                        ' DescendantLevel must be the first child and must hold the level
                        ' unique name in a first attribute called "name". Anything else
                        ' rejects the definition.
                        If Not CPElement_DescendantLevel.Name.Equals("DescendantLevel") Then Return Nothing
                        If Not (CPElement_DescendantLevel.Attributes Is Nothing) AndAlso CPElement_DescendantLevel.Attributes.Count > 0 Then
                            If CPElement_DescendantLevel.Attributes(0).Name = "name" Then
                                If CPElement_DescendantLevel.Attributes(0).Value Is Nothing Then
                                    pomStringValue = ""
                                Else
                                    If CPElement_DescendantLevel.Attributes(0).Value.Trim = "" Then
                                        pomStringValue = ""
                                    Else
                                        ' Only a non-blank value reaches the cube lookup.
                                        ' Surrounding spaces are not trimmed, so they are passed
                                        ' into LevelFromUniqueName as part of the name.
                                        pomStringValue = CPElement_DescendantLevel.Attributes(0).Value
                                    End If
                                End If
                            End If
                        End If
                        If pomStringValue = "" Then Return Nothing
                        ' The level is resolved against the current cube. A definition saved
                        ' against a level that the cube no longer has loads as Nothing.
                        Dim MyLevel As Level = Cube.LevelFromUniqueName(pomStringValue)
                        If MyLevel Is Nothing Then Return Nothing

                        If Not MyParentCPMember Is Nothing Then
                            RetVal = New CPMember(MyMember, MyParentCPMember, True, True)
                        Else
                            RetVal = New CPMember(MyMember, True, True)
                        End If
                        RetVal.CPMemberOption = CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisYear_ThisYMD
                        ' The resolved Level object is stored, not the text read from the XML, so
                        ' the link refers to the level the cube returned.
                        RetVal.DescendantLevel = MyLevel
                        MyParentCPMember = RetVal

                    ' The entry must contain an InnerFunction element whose child elements hold
                    ' the function's fields, each value in a CDATA section. Only the first
                    ' InnerFunction found is read, and any later one is ignored.
                    Case CPMember.CPOption.CPOption_InnerFunction
                        If MyCPParentMember.ChildNodes Is Nothing Then Return Nothing
                        If MyCPParentMember.ChildNodes.Count <= 0 Then Return Nothing
                        Dim CPMyParentMember As XmlNode = Nothing
                        Dim pomStringValue As String = ""
                        Dim IsPreviousYMDParentElementFound As Boolean = False

                        ' The loop variable is declared outside the loop and the loop stops
                        ' at the first InnerFunction element, so afterwards it holds that
                        ' element.
                        For Each CPMyParentMember In MyCPParentMember.ChildNodes
                            If CPMyParentMember.Name.Equals("InnerFunction") Then
                                IsPreviousYMDParentElementFound = True
                                Exit For
                            End If
                        Next
                        ' Without an InnerFunction child the definition is rejected, even when the
                        ' entry has other children.
                        If IsPreviousYMDParentElementFound = False Then Return Nothing

                        If CPMyParentMember Is Nothing Then Return Nothing
                        If Not CPMyParentMember.Name.Equals("InnerFunction") Then Return Nothing

                        If CPMyParentMember.ChildNodes Is Nothing Then Return Nothing
                        ' An InnerFunction element with no children rejects the definition, while
                        ' one whose children are all unrecognised still builds a link.
                        If CPMyParentMember.ChildNodes.Count <= 0 Then Return Nothing

                        ' The parameter loop below calls FunctionParameters.Add without creating
                        ' the collection. It therefore relies on CPInnerFunction providing one.
                        Dim MyInnerFunctionParameters As New CPInnerFunction()
                        ' Every child of InnerFunction must be an element. A parameter element
                        ' with no child node keeps its default. A value is taken only
                        ' when that first child is a CDATA section. Plain text content leaves
                        ' the property at its default.
                        For Each MyInnerFunctionParameter As XmlElement In CPMyParentMember.ChildNodes
                            ' Unrecognised element names fall through this Select Case and are
                            ' ignored. A repeated name overwrites the earlier value, so its last
                            ' occurrence wins.
                            Select Case MyInnerFunctionParameter.Name
                                Case "FunctionIsLocal"
                                    If MyInnerFunctionParameter.ChildNodes Is Nothing Then
                                        MyInnerFunctionParameters.FunctionIsLocal = False
                                    End If
                                    ' An empty FunctionIsLocal element sets the field to False.
                                    ' The CDATA test that follows then finds nothing to read.
                                    If MyInnerFunctionParameter.ChildNodes.Count <= 0 Then MyInnerFunctionParameters.FunctionIsLocal = False
                                    ' XmlConvert.ToBoolean accepts only "true", "false", "1"
                                    ' and "0", with surrounding whitespace allowed. "True" or
                                    ' "yes" throws a FormatException.
                                    If MyInnerFunctionParameter.ChildNodes.Count > 0 AndAlso MyInnerFunctionParameter.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        Dim pomXmlCdataSection As XmlCDataSection = MyInnerFunctionParameter.ChildNodes(0)
                                        MyInnerFunctionParameters.FunctionIsLocal = XmlConvert.ToBoolean(pomXmlCdataSection.Value)
                                    End If
                                Case "FunctionItemName"
                                    If MyInnerFunctionParameter.ChildNodes Is Nothing Then
                                        MyInnerFunctionParameters.FunctionItemName = ""
                                    End If
                                    ' An empty FunctionItemName element sets the field to an empty
                                    ' string.
                                    If MyInnerFunctionParameter.ChildNodes.Count <= 0 Then MyInnerFunctionParameters.FunctionItemName = ""
                                    If MyInnerFunctionParameter.ChildNodes.Count > 0 AndAlso MyInnerFunctionParameter.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        Dim pomXmlCdataSection As XmlCDataSection = MyInnerFunctionParameter.ChildNodes(0)
                                        ' String fields take the CDATA text exactly, including
                                        ' leading and trailing spaces and line breaks.
                                        MyInnerFunctionParameters.FunctionItemName = pomXmlCdataSection.Value
                                    End If
                                Case "FunctionName"
                                    If MyInnerFunctionParameter.ChildNodes Is Nothing Then
                                        MyInnerFunctionParameters.FunctionName = ""
                                    End If
                                    If MyInnerFunctionParameter.ChildNodes.Count <= 0 Then MyInnerFunctionParameters.FunctionName = ""
                                    If MyInnerFunctionParameter.ChildNodes.Count > 0 AndAlso MyInnerFunctionParameter.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        Dim pomXmlCdataSection As XmlCDataSection = MyInnerFunctionParameter.ChildNodes(0)
                                        MyInnerFunctionParameters.FunctionName = pomXmlCdataSection.Value
                                    End If
                                Case "FunctionStandardOrder"
                                    If MyInnerFunctionParameter.ChildNodes Is Nothing Then
                                        MyInnerFunctionParameters.FunctionStandardOrder = False
                                    End If
                                    If MyInnerFunctionParameter.ChildNodes.Count <= 0 Then MyInnerFunctionParameters.FunctionStandardOrder = False
                                    If MyInnerFunctionParameter.ChildNodes.Count > 0 AndAlso MyInnerFunctionParameter.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        Dim pomXmlCdataSection As XmlCDataSection = MyInnerFunctionParameter.ChildNodes(0)
                                        ' The same boolean rule as for FunctionIsLocal applies, so
                                        ' "1" sets True and "0" sets False.
                                        MyInnerFunctionParameters.FunctionStandardOrder = XmlConvert.ToBoolean(pomXmlCdataSection.Value)
                                    End If
                                Case "FunctionExpression"
                                    If MyInnerFunctionParameter.ChildNodes Is Nothing Then
                                        MyInnerFunctionParameters.FunctionExpression = ""
                                    End If
                                    If MyInnerFunctionParameter.ChildNodes.Count <= 0 Then MyInnerFunctionParameters.FunctionExpression = ""
                                    If MyInnerFunctionParameter.ChildNodes.Count > 0 AndAlso MyInnerFunctionParameter.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        Dim pomXmlCdataSection As XmlCDataSection = MyInnerFunctionParameter.ChildNodes(0)
                                        ' FunctionExpression is stored as raw text. Nothing here
                                        ' checks that it parses.
                                        MyInnerFunctionParameters.FunctionExpression = pomXmlCdataSection.Value
                                    End If
                                Case "FunctionWithExpression"
                                    If MyInnerFunctionParameter.ChildNodes Is Nothing Then
                                        ' The XML element is named FunctionWithExpression, but its
                                        ' value goes to the WithExpression property. Renaming
                                        ' either side breaks this mapping.
                                        MyInnerFunctionParameters.WithExpression = ""
                                    End If
                                    If MyInnerFunctionParameter.ChildNodes.Count <= 0 Then MyInnerFunctionParameters.WithExpression = ""
                                    If MyInnerFunctionParameter.ChildNodes.Count > 0 AndAlso MyInnerFunctionParameter.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        Dim pomXmlCdataSection As XmlCDataSection = MyInnerFunctionParameter.ChildNodes(0)
                                        MyInnerFunctionParameters.WithExpression = pomXmlCdataSection.Value
                                    End If
                                Case "FunctionHelperExpression"
                                    If MyInnerFunctionParameter.ChildNodes Is Nothing Then
                                        MyInnerFunctionParameters.FunctionHelperExpression = ""
                                    End If
                                    If MyInnerFunctionParameter.ChildNodes.Count <= 0 Then MyInnerFunctionParameters.FunctionHelperExpression = ""
                                    If MyInnerFunctionParameter.ChildNodes.Count > 0 AndAlso MyInnerFunctionParameter.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        Dim pomXmlCdataSection As XmlCDataSection = MyInnerFunctionParameter.ChildNodes(0)
                                        ' FunctionHelperExpression follows the same empty and
                                        ' CDATA rules as the other string fields.
                                        MyInnerFunctionParameters.FunctionHelperExpression = pomXmlCdataSection.Value
                                    End If
                                ' Each child of QueryAxisFunctionParameters is one parameter,
                                ' and that parameter's own children are its fields. A
                                ' parameter element without children is skipped. Parameters
                                ' are added in document order.
                                Case "QueryAxisFunctionParameters"
                                    ' An empty QueryAxisFunctionParameters element leaves the
                                    ' parameter list as CPInnerFunction created it.
                                    If Not MyInnerFunctionParameter.ChildNodes Is Nothing AndAlso MyInnerFunctionParameter.ChildNodes.Count > 0 Then
                                        ' This loop and the field loop inside it both cast to
                                        ' XmlElement. Each parameter and each of its fields must
                                        ' therefore be an element, and a comment among them throws
                                        ' an InvalidCastException.
                                        For Each xmlNodeParameters As XmlElement In MyInnerFunctionParameter.ChildNodes
                                            If xmlNodeParameters.ChildNodes Is Nothing = False Then
                                                If xmlNodeParameters.ChildNodes.Count > 0 Then
                                                    ' Each parameter gets its own
                                                    ' CPInnerFunctionParameter, so a field never carries
                                                    ' over from one parameter to the next. Fields
                                                    ' missing from the XML keep that object's defaults.
                                                    Dim MyInnerParameters As New CPInnerFunctionParameter()
                                                    For Each cNode As XmlElement In xmlNodeParameters.ChildNodes
                                                        Select Case cNode.Name
                                                            Case "ParameterExpressionConnector"
                                                                If cNode.ChildNodes Is Nothing Then
                                                                    MyInnerParameters.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.INLINE_CONNECTOR_AND
                                                                End If
                                                                ' An empty connector element gives AND, the same
                                                                ' result as unrecognised text.
                                                                If cNode.ChildNodes.Count <= 0 Then MyInnerParameters.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.INLINE_CONNECTOR_AND
                                                                If cNode.ChildNodes.Count > 0 AndAlso cNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                    Dim pomXmlCdataSection As XmlCDataSection = cNode.ChildNodes(0)
                                                                    ' Example: "2" and "INLINE_CONNECTOR_OR" both give
                                                                    ' INLINE_CONNECTOR_OR. "or" gives AND, because the
                                                                    ' name comparison is case-sensitive and the value is
                                                                    ' not trimmed.
                                                                    Dim pomValue As String = pomXmlCdataSection.Value

                                                                    ' The connector is accepted either as a numeric code
                                                                    ' from "0" to "4" or as a
                                                                    ' ParserParameterExpressionConnector member name.
                                                                    ' Anything else becomes AND.
                                                                    If pomValue = "0" Then
                                                                        MyInnerParameters.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.INLINE_CONNECTOR_AND
                                                                    ElseIf pomValue = "1" Then
                                                                        MyInnerParameters.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.INLINE_CONNECTOR_NOT_EQUAL
                                                                    ElseIf pomValue = "2" Then
                                                                        MyInnerParameters.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.INLINE_CONNECTOR_OR
                                                                    ElseIf pomValue = "3" Then
                                                                        MyInnerParameters.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.INLINE_CONNECTOR_XOR
                                                                    ElseIf pomValue = "4" Then
                                                                        MyInnerParameters.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.INLINE_CONNECTOR_UNION
                                                                    ElseIf pomValue = ParserParameterExpressionConnector.INLINE_CONNECTOR_AND.ToString() Then
                                                                        ' The names are taken from
                                                                        ' ParserParameterExpressionConnector, but the value
                                                                        ' stored is the CPInnerFunctionConnector member of
                                                                        ' the same name. Both enums must keep these names in
                                                                        ' step for a saved name to load.
                                                                        MyInnerParameters.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.INLINE_CONNECTOR_AND
                                                                    ElseIf pomValue = ParserParameterExpressionConnector.INLINE_CONNECTOR_NOT_EQUAL.ToString() Then
                                                                        MyInnerParameters.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.INLINE_CONNECTOR_NOT_EQUAL
                                                                    ElseIf pomValue = ParserParameterExpressionConnector.INLINE_CONNECTOR_OR.ToString() Then
                                                                        MyInnerParameters.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.INLINE_CONNECTOR_OR
                                                                    ElseIf pomValue = ParserParameterExpressionConnector.INLINE_CONNECTOR_XOR.ToString() Then
                                                                        MyInnerParameters.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.INLINE_CONNECTOR_XOR
                                                                    ElseIf pomValue = ParserParameterExpressionConnector.INLINE_CONNECTOR_UNION.ToString() Then
                                                                        MyInnerParameters.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.INLINE_CONNECTOR_UNION
                                                                    Else
                                                                        MyInnerParameters.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.INLINE_CONNECTOR_AND
                                                                    End If
                                                                End If
                                                            Case "ParameterExpression"
                                                                If cNode.ChildNodes Is Nothing Then
                                                                    MyInnerParameters.ParameterExpression = ""
                                                                End If
                                                                If cNode.ChildNodes.Count <= 0 Then MyInnerParameters.ParameterExpression = ""
                                                                If cNode.ChildNodes.Count > 0 AndAlso cNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                    Dim pomXmlCdataSection As XmlCDataSection = cNode.ChildNodes(0)
                                                                    ' ParameterExpression, ParameterMembersExpression
                                                                    ' and ParameterValueExpression are all stored as raw
                                                                    ' CDATA text, with no check that they parse.
                                                                    MyInnerParameters.ParameterExpression = pomXmlCdataSection.Value
                                                                End If
                                                            Case "ParameterMembersExpression"
                                                                If cNode.ChildNodes Is Nothing Then
                                                                    MyInnerParameters.ParameterMembersExpression = ""
                                                                End If
                                                                If cNode.ChildNodes.Count <= 0 Then MyInnerParameters.ParameterMembersExpression = ""
                                                                If cNode.ChildNodes.Count > 0 AndAlso cNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                    Dim pomXmlCdataSection As XmlCDataSection = cNode.ChildNodes(0)
                                                                    MyInnerParameters.ParameterMembersExpression = pomXmlCdataSection.Value
                                                                End If
                                                            Case "ParameterIsNumeric"
                                                                If cNode.ChildNodes Is Nothing Then
                                                                    MyInnerParameters.ParameterIsNumeric = False
                                                                End If
                                                                If cNode.ChildNodes.Count <= 0 Then MyInnerParameters.ParameterIsNumeric = False
                                                                If cNode.ChildNodes.Count > 0 AndAlso cNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                    Dim pomXmlCdataSection As XmlCDataSection = cNode.ChildNodes(0)
                                                                    ' ParameterIsNumeric uses XmlConvert.ToBoolean as
                                                                    ' well. An unaccepted text such as "True" throws,
                                                                    ' and that ends the whole call, not just this
                                                                    ' parameter.
                                                                    MyInnerParameters.ParameterIsNumeric = XmlConvert.ToBoolean(pomXmlCdataSection.Value)
                                                                End If
                                                            Case "ParameterOperator"
                                                                If cNode.ChildNodes Is Nothing Then
                                                                    MyInnerParameters.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.INLINE_OPERATOR_EQUAL
                                                                End If
                                                                ' An empty operator element gives
                                                                ' INLINE_OPERATOR_EQUAL.
                                                                If cNode.ChildNodes.Count <= 0 Then MyInnerParameters.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.INLINE_OPERATOR_EQUAL
                                                                If cNode.ChildNodes.Count > 0 AndAlso cNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                    Dim pomXmlCdataSection As XmlCDataSection = cNode.ChildNodes(0)
                                                                    ' Example: "5" gives OperatorMore, and
                                                                    ' "INLINE_OPERATOR_LIKE" gives INLINE_OPERATOR_LIKE.
                                                                    ' "10" matches no test, because the comparisons are
                                                                    ' exact, so it gives INLINE_OPERATOR_EQUAL.
                                                                    Dim pomValue As String = pomXmlCdataSection.Value

                                                                    ' Operators use the codes "0" to "9", the numbers the
                                                                    ' writer stores (CPInnerFunctionOperator). By name, only
                                                                    ' EQUAL through NOTEQUAL are recognised. Any other text
                                                                    ' becomes EQUAL.
                                                                    If pomValue = "0" Then
                                                                        ' Code "0" maps to OperatorNone rather than EQUAL,
                                                                        ' so a stored 0 and unrecognised text load as
                                                                        ' different operators.
                                                                        MyInnerParameters.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNone
                                                                    ElseIf pomValue = "1" Then
                                                                        MyInnerParameters.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorLess
                                                                    ElseIf pomValue = "2" Then
                                                                        MyInnerParameters.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorLessOrEqual
                                                                    ElseIf pomValue = "3" Then
                                                                        MyInnerParameters.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorEqual
                                                                    ElseIf pomValue = "4" Then
                                                                        MyInnerParameters.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorMoreOrEqual
                                                                    ElseIf pomValue = "5" Then
                                                                        MyInnerParameters.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorMore
                                                                    ElseIf pomValue = "6" Then
                                                                        MyInnerParameters.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorDifferent
                                                                    ElseIf pomValue = "7" Then
                                                                        MyInnerParameters.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNot
                                                                    ElseIf pomValue = "8" Then
                                                                        MyInnerParameters.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNotIsEmpty
                                                                    ElseIf pomValue = "9" Then
                                                                        MyInnerParameters.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNotNull
                                                                    ElseIf pomValue = ParserParameterOperator.INLINE_OPERATOR_EQUAL.ToString() Then
                                                                        MyInnerParameters.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.INLINE_OPERATOR_EQUAL
                                                                    ElseIf pomValue = ParserParameterOperator.INLINE_OPERATOR_GREATER_THAN.ToString() Then
                                                                        MyInnerParameters.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.INLINE_OPERATOR_GREATER_THAN
                                                                    ElseIf pomValue = ParserParameterOperator.INLINE_OPERATOR_GREATER_THAN_OR_EQUAL.ToString() Then
                                                                        MyInnerParameters.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.INLINE_OPERATOR_GREATER_THAN_OR_EQUAL
                                                                    ElseIf pomValue = ParserParameterOperator.INLINE_OPERATOR_LIKE.ToString() Then
                                                                        MyInnerParameters.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.INLINE_OPERATOR_LIKE
                                                                    ElseIf pomValue = ParserParameterOperator.INLINE_OPERATOR_LESS_THAN.ToString() Then
                                                                        MyInnerParameters.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.INLINE_OPERATOR_LESS_THAN
                                                                    ElseIf pomValue = ParserParameterOperator.INLINE_OPERATOR_LESS_THAN_OR_EQUAL.ToString() Then
                                                                        MyInnerParameters.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.INLINE_OPERATOR_LESS_THAN_OR_EQUAL
                                                                    ElseIf pomValue = ParserParameterOperator.INLINE_OPERATOR_NOTEQUAL.ToString() Then
                                                                        MyInnerParameters.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.INLINE_OPERATOR_NOTEQUAL
                                                                    Else
                                                                        MyInnerParameters.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.INLINE_OPERATOR_EQUAL
                                                                    End If

                                                                End If
                                                            Case "ParameterValueNumeric"
                                                                If cNode.ChildNodes Is Nothing Then
                                                                    MyInnerParameters.ParameterValueNumeric = 0
                                                                End If
                                                                ' An empty ParameterValueNumeric element gives 0.
                                                                If cNode.ChildNodes.Count <= 0 Then MyInnerParameters.ParameterValueNumeric = 0
                                                                If cNode.ChildNodes.Count > 0 AndAlso cNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                    Dim pomXmlCdataSection As XmlCDataSection = cNode.ChildNodes(0)
                                                                    MyInnerParameters.ParameterValueNumeric = XmlConvert.ToDouble(pomXmlCdataSection.Value)
                                                                End If
                                                            Case "ParameterValueExpression"
                                                                If cNode.ChildNodes Is Nothing Then
                                                                    MyInnerParameters.ParameterValueExpression = ""
                                                                End If
                                                                If cNode.ChildNodes.Count <= 0 Then MyInnerParameters.ParameterValueExpression = ""
                                                                If cNode.ChildNodes.Count > 0 AndAlso cNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                    Dim pomXmlCdataSection As XmlCDataSection = cNode.ChildNodes(0)
                                                                    MyInnerParameters.ParameterValueExpression = pomXmlCdataSection.Value
                                                                End If
                                                        End Select
                                                    Next
                                                    If Not MyInnerParameters Is Nothing Then
                                                        ' Every parameter element with at least one child
                                                        ' adds one parameter, even when none of its field
                                                        ' names was recognised. Parameters keep document
                                                        ' order.
                                                        MyInnerFunctionParameters.FunctionParameters.Add(MyInnerParameters)
                                                    End If

                                                End If
                                            End If
                                        Next
                                    End If
                            End Select

                        Next
                        ' The link is built even when no parameter element was recognised,
                        ' leaving the CPInnerFunction at its defaults.
                        If Not MyInnerFunctionParameters Is Nothing Then
                            If Not MyParentCPMember Is Nothing Then
                                RetVal = New CPMember(MyMember, MyParentCPMember, True, True)
                            Else
                                RetVal = New CPMember(MyMember, True, True)
                            End If
                            RetVal.CPMemberOption = CPMember.CPOption.CPOption_InnerFunction
                            RetVal.CPInnerFunction = MyInnerFunctionParameters
                            MyParentCPMember = RetVal
                        End If
                    Case CPMember.CPOption.CPOption_Set
                        ' A plain Set entry is never turned into a link. It rejects the whole
                        ' definition.
                        Return Nothing
                    ' A time member starts the chain afresh. The link wraps the member named
                    ' in the XML, not MyMember, and is not given the previous link as parent.
                    Case CPMember.CPOption.CPOption_Time_Member
                        ' This case does not look at MyParentCPMember before building. Its link is
                        ' created from the looked-up member alone.
                        Dim MyMemberName As String = ""
                        Dim MyMemberCaption As String = ""
                        Dim MathBaseMemberUniqueName_String As String = ""
                        Dim MathBaseMemberCaption_String As String = ""
                        Dim MUN_String As String = ""
                        Dim MC_String As String = ""

                        For Each pMathBaseMember As XmlElement In MyCPParentMember.ChildNodes
                            If pMathBaseMember.Name.ToUpper.Equals("MemberUN".ToUpper) Then
                                MyMemberName = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("MUN".ToUpper) Then
                                MUN_String = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("MemberCaption".ToUpper) Then
                                MyMemberCaption = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("MC".ToUpper) Then
                                MC_String = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("MathBaseMemberUniqueName".ToUpper) Then
                                MathBaseMemberUniqueName_String = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("MathBaseMemberCaption".ToUpper) Then
                                MathBaseMemberCaption_String = pMathBaseMember.Attributes(0).Value
                            End If
                        Next

                        Dim pomMember As Member
                        ' Example: with both MUN="[T].[A]" and MemberUN="[T].[B]" present, only
                        ' [T].[A] is looked up. With neither child present, an empty name is
                        ' passed to the lookup.
                        If Not MUN_String = "" Then
                            ' MUN takes precedence over MemberUN. A name the cube cannot
                            ' resolve rejects the whole definition.
                            pomMember = Cube.MemberFromUniqueName(MUN_String)
                        Else
                            pomMember = Cube.MemberFromUniqueName(MyMemberName)
                        End If
                        If pomMember Is Nothing Then Return Nothing

                        ' Only this case gives the constructor a member other than MyMember. Later
                        ' entries still wrap MyMember but take this time-member link as their
                        ' parent.
                        RetVal = New CPMember(pomMember, True, True)
                        RetVal.CPMemberOption = CPMember.CPOption.CPOption_Time_Member
                        MyParentCPMember = RetVal
                        Dim pomTimeMemberUN As String = ""

                    ' Only the DefinitionString child feeds the link's fields here. Its entries
                    ' can set the tuple unique name, the caption, the hierarchy and the dimension.
                    Case CPMember.CPOption.CPOption_DynamicSet
                        If Not MyParentCPMember Is Nothing Then
                            RetVal = New CPMember(MyMember, MyParentCPMember, True, True)
                        Else
                            RetVal = New CPMember(MyMember, True, True)
                        End If
                        RetVal.CPMemberOption = CPMember.CPOption.CPOption_DynamicSet
                        Dim MyMemberName As String = ""
                        Dim MyMemberCaption As String = ""
                        Dim MathBaseMemberUniqueName_String As String = ""
                        Dim MathBaseMemberCaption_String As String = ""
                        Dim MUN_String As String = ""
                        Dim MC_String As String = ""
                        Dim DefinitionStrings As String = ""
                        For Each pMathBaseMember As XmlElement In MyCPParentMember.ChildNodes
                            If pMathBaseMember.Name.ToUpper.Equals("MemberUN".ToUpper) Then
                                MyMemberName = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("MUN".ToUpper) Then
                                MUN_String = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("MemberCaption".ToUpper) Then
                                MyMemberCaption = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("MC".ToUpper) Then
                                MC_String = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("MathBaseMemberUniqueName".ToUpper) Then
                                MathBaseMemberUniqueName_String = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("MathBaseMemberCaption".ToUpper) Then
                                MathBaseMemberCaption_String = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("DefinitionString".ToUpper) Then
                                DefinitionStrings = pMathBaseMember.Attributes(0).Value
                            End If
                        Next
                        ' When DefinitionString is empty or missing, the link keeps only its
                        ' option and parent, and its DefinitionString property is not assigned at
                        ' all.
                        If Not String.IsNullOrEmpty(DefinitionStrings) Then
                            ' The raw string is kept on the link as well as being unpacked
                            ' into the fields below.
                            RetVal.DefinitionString = DefinitionStrings
                            ' DefinitionString is a list of entries separated by "|\|". Each
                            ' entry is a key and a value separated by "|\=|". Visual Basic
                            ' strings have no escapes, so the backslash is a literal
                            ' character. Example: "UName|\=|[D].[A]|\|Caption|\=|A" sets
                            ' TupleMembersUN to "[D].[A]" and TupleCaption to "A".
                            Dim DefinitionStringsArray As String() = Split(DefinitionStrings, "|\|")
                            If (DefinitionStringsArray.Length > 0) Then
                                For Each MyDefinitionString As String In DefinitionStringsArray
                                    Dim MyDefinitionStringArray As String() = Split(MyDefinitionString, "|\=|")
                                    ' Empty keys, such as the one left by a trailing
                                    ' separator, are skipped.
                                    If String.IsNullOrEmpty(MyDefinitionStringArray(0)) Then
                                        Continue For
                                    End If
                                    ' Keys are trimmed and compared case-sensitively, and
                                    ' unknown keys are ignored. A recognised key without a
                                    ' "|\=|" separator throws IndexOutOfRangeException. Text
                                    ' after a second separator in one entry is dropped.
                                    If MyDefinitionStringArray(0).Trim = "UName" Then
                                        ' A key given twice is applied twice, so the later entry's
                                        ' value replaces the earlier one.
                                        RetVal.TupleMembersUN = MyDefinitionStringArray(1)
                                    ElseIf MyDefinitionStringArray(0).Trim = "Caption" Then
                                        RetVal.TupleCaption = MyDefinitionStringArray(1)
                                    ElseIf MyDefinitionStringArray(0).Trim = "HUname" Then
                                        ' Here "HUname" must match exactly. The CalculatedMember
                                        ' case below compares this key without regard to case, so
                                        ' "HUName" is recognised there but not here.
                                        RetVal.TupleHierarchiesUN = MyDefinitionStringArray(1)
                                    ElseIf MyDefinitionStringArray(0).Trim = "DUName" Then
                                        RetVal.TupleDimensionsUN = MyDefinitionStringArray(1)
                                    End If
                                Next
                            End If
                        End If
                        MyParentCPMember = RetVal

                    ' CalculatedMember reads the same children as DynamicSet. It differs in two
                    ' ways: the HUname key is compared without regard to case, and
                    ' DefinitionString is assigned at the end whether or not it was found.
                    Case CPMember.CPOption.CPOption_CalculatedMember
                        If Not MyParentCPMember Is Nothing Then
                            RetVal = New CPMember(MyMember, MyParentCPMember, True, True)
                        Else
                            RetVal = New CPMember(MyMember, True, True)
                        End If
                        RetVal.CPMemberOption = CPMember.CPOption.CPOption_CalculatedMember
                        Dim MyMemberName As String = ""
                        Dim MyMemberCaption As String = ""
                        Dim MathBaseMemberUniqueName_String As String = ""
                        Dim MathBaseMemberCaption_String As String = ""
                        Dim MUN_String As String = ""
                        Dim MC_String As String = ""
                        Dim DefinitionString As String = ""
                        For Each pMathBaseMember As XmlElement In MyCPParentMember.ChildNodes
                            If pMathBaseMember.Name.ToUpper.Equals("MemberUN".ToUpper) Then
                                MyMemberName = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("MUN".ToUpper) Then
                                MUN_String = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("MemberCaption".ToUpper) Then
                                MyMemberCaption = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("MC".ToUpper) Then
                                MC_String = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("MathBaseMemberUniqueName".ToUpper) Then
                                MathBaseMemberUniqueName_String = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("MathBaseMemberCaption".ToUpper) Then
                                MathBaseMemberCaption_String = pMathBaseMember.Attributes(0).Value
                            ElseIf pMathBaseMember.Name.ToUpper.Equals("DefinitionString".ToUpper) Then
                                DefinitionString = pMathBaseMember.Attributes(0).Value
                            End If
                        Next
                        If Not String.IsNullOrEmpty(DefinitionString) Then
                            RetVal.DefinitionString = DefinitionString
                            ' Example: "Caption|\=|Sales|\|hUName|\=|[P].[H]" sets TupleCaption to
                            ' "Sales" and TupleHierarchiesUN to "[P].[H]", because the hierarchy
                            ' key is lowered before comparison.
                            Dim DefinitionStrings As String() = Split(DefinitionString, "|\|")
                            If (DefinitionStrings.Length > 0) Then
                                For Each MyDefinitionString As String In DefinitionStrings
                                    Dim MyDefinitionStringArray As String() = Split(MyDefinitionString, "|\=|")
                                    If String.IsNullOrEmpty(MyDefinitionStringArray(0)) Then
                                        Continue For
                                    End If
                                    If MyDefinitionStringArray(0).Trim = "UName" Then
                                        RetVal.TupleMembersUN = MyDefinitionStringArray(1)
                                    ElseIf MyDefinitionStringArray(0).Trim = "Caption" Then
                                        RetVal.TupleCaption = MyDefinitionStringArray(1)
                                    ElseIf MyDefinitionStringArray(0).Trim.ToLower = "HUname".ToLower Then
                                        RetVal.TupleHierarchiesUN = MyDefinitionStringArray(1)
                                    ElseIf MyDefinitionStringArray(0).Trim = "DUName" Then
                                        RetVal.TupleDimensionsUN = MyDefinitionStringArray(1)
                                    End If
                                Next
                            End If
                        End If
                        ' This is assigned again without the emptiness check, so a calculated
                        ' member with no DefinitionString child ends with an empty
                        ' DefinitionString.
                        RetVal.DefinitionString = DefinitionString
                        MyParentCPMember = RetVal

                End Select

            ElseIf Not (MyCPParentMember.ChildNodes.Item(0) Is Nothing) AndAlso MyCPParentMember.ChildNodes.Item(0).Attributes.Count > 0 AndAlso Not (MyCPParentMember.ChildNodes.Item(0).Attributes(0) Is Nothing) AndAlso Not (MyCPParentMember.ChildNodes.Item(0).Attributes.Item(0).InnerText Is Nothing) AndAlso MyCPParentMember.ChildNodes.Item(0).Attributes.Item(0).InnerText = "CPOption_PreviousYMD" Then
                ' A time dimension is required; otherwise the whole definition is rejected.
                If Not MyMember.Dimension.IsTimeDimension Then Return Nothing
                ' This branch is reached only when the entry lacks a usable first Direction
                ' attribute on a CP_PARENT_MEMBER element, and its first child's first attribute
                ' text is CPOption_PreviousYMD. An entry that matches neither layout builds no
                ' link and leaves the chain as it was.
                If MyCPParentMember.ChildNodes Is Nothing Then Return Nothing
                If MyCPParentMember.ChildNodes.Count < 0 Then Return Nothing

                Dim CPElement_MojFormat As XmlNode = MyCPParentMember.ChildNodes(1)
                Dim CPElement_MojPomak As XmlNode = MyCPParentMember.ChildNodes(0)
                ' This layout ends as the same kind of link as an entry whose Direction names
                ' CPOption_PreviousYMD_Rel_ThisYear_ThisYMD_Withdays_Parallel. It gets the fixed
                ' lag 2 and that option. Only the place the two strings are read from differs.
                Dim Lag As Integer = 2

                If Not MyParentCPMember Is Nothing Then
                    RetVal = New CPMember(MyMember, MyParentCPMember, True, True)
                Else
                    RetVal = New CPMember(MyMember, True, True)
                End If
                RetVal.CPMemberOption = CPMember.CPOption.CPOption_PreviousYMD_Rel_ThisYear_ThisYMD_Withdays_Parallel
                RetVal.Lag = Lag

                ' In this layout the format and shift sit one level deeper, among the first
                ' child's children. The second grandchild gives MojFormat and the first gives
                ' MojPomak, each from its first attribute.
                RetVal.MojFormat = MyCPParentMember.ChildNodes.Item(0).ChildNodes.Item(1).Attributes(0).InnerText()
                RetVal.MojPomak = MyCPParentMember.ChildNodes.Item(0).ChildNodes.Item(0).Attributes(0).InnerText()

                ' As in the first layout, this link becomes the parent of the next entry.
                MyParentCPMember = RetVal
            End If
        Next

        ' RetVal holds the link from the last accepted entry, so the caller receives the last
        ' link of the chain.
        If RetVal Is Nothing Then Return RetVal

        MyDescendantName = RetVal.UniqueName

        ' GetMember passes this link to the CPMember constructor as the parent of the calculated
        ' member it builds on the base member.
        Return RetVal
    End Function



End Class
