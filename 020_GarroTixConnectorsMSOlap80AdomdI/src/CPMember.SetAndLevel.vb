' Builds CPMember objects that stand for MDX sets: two-element sets from a base member and a
' second element, level or hierarchy member lists, local calculated or named sets, and ranges.
' CreateSet first turns a Level input into a level member through CreateLevel and a RangeMember
' through CreateCPRangeMember. It then fills five parallel string lists (member unique names,
' captions, hierarchies, dimensions, WITH expressions) and their joined forms. CloneSet_AddToSet
' copies an existing set's lists, inserts a new element at one index in all five lists through
' SetInsertIntoStrings, and rebuilds the joined strings with SetCreateElements. Member and caption
' entries carry a seven-character prefix that SetCreateElements strips, and SetWithExpressionPack
' and SetWithExpressionUnPack turn the WITH list into one string and back.
Imports GarroTix.Strings
Imports GarroTixAdomdConstants.AdomdConstants
Imports GarroTixAdomdConstants
Imports GarroTix.Utility
Imports GarroTix.Orion.Enums ' BusinessObjectReferencesObjectType

Partial Public Class CPMember
    Inherits CPFunctionMember
    Implements ILocalization



    ''' <summary>
    ''' Function used for making unique member from two members which will be used in math set function.
    ''' Here are added two unique members. One of them is dimension element and the other one is dimension or 
    ''' dimension element of different dimension.
    ''' First unique member is the one which have unique name and caption name. The combination code-caption is 3000001:caption.
    ''' Second unique member have combination code-caption like 3000002:caption.
    ''' </summary>
    ''' <param name="destinationH">Dimension element (server member or CPMember) on which the set is based.</param>
    ''' <param name="inputH">Element of any dimension that is added to the set; a level or range member is converted first.</param>
    ''' <param name="AllMembers">Used when inputH is a level: take AllMembers instead of Members.</param>
    Public Shared Function CreateSet(ByVal destinationH As IHierarchy, ByVal inputH As IHierarchy, ByVal AllMembers As Boolean) As CPMember
        Dim UN As String ' member unique name
        Dim NUNIt As String ' member caption
        Dim result As CPMember = Nothing
        Dim curentCaption As String = ""
        Dim destinationHCaption As String

        ' LevelInputMember holds the converted input, and from here on inputH refers to it, so
        ' every later read of inputH (unique name, caption, hierarchy, WITH expression) uses the
        ' converted CPMember rather than the original level or range.
        Dim LevelInputMember As CPMember = Nothing
        If TypeOf inputH Is Level Then
            LevelInputMember = CreateLevel(inputH, AllMembers)
            ' CreateLevel returns Nothing when it cannot build a member for the level, and that is
            ' turned into an exception here.
            If LevelInputMember Is Nothing Then Throw New System.Exception("CPMember.CreateSet failed!")
            inputH = LevelInputMember
        ElseIf TypeOf inputH Is RangeMember Then
            LevelInputMember = CreateCPRangeMember(inputH)
            inputH = LevelInputMember
        End If

        ' Both prefixes are seven characters long, which is exactly what SetCreateElements strips
        ' with Substring(7) when it rebuilds the joined strings; a prefix of any other length
        ' would cut into the unique names and captions.
        Dim comb1, comb2 As String
        comb1 = "3000001"
        comb2 = "3000002"

        ' This value is the second member-list entry, the prefix "3000002" followed by
        ' inputH.UniqueName, not a caption.
        destinationHCaption = comb2 + inputH.UniqueName

        'make set elements unique names.
        UN = comb1 + destinationH.UniqueName
        'make set elements caption
        NUNIt = comb1

        ' Index 0 of every tuple list below describes destinationH and index 1 describes inputH;
        ' the lists must stay aligned by index because SetInsertIntoStrings later inserts into all
        ' of them at the same position.
        Dim SetMem As New CPStrings
        SetMem.Add(UN) ' caption component and unique name of base member of this set
        SetMem.Add(destinationHCaption) ' caption component and unique name of next member of this set

        'Create the collection with caption for members
        Dim SetCaption As New CPStrings
        SetCaption.Add(NUNIt & destinationH.Caption)

        ' Local calculated members and sets may have an empty caption, so their Name is used
        ' instead; other inputs take their caption as it is, even when it is empty.
        If TypeOf inputH Is LocalCalculatedMember Or TypeOf inputH Is LocalCalculatedSet Then
            If inputH.Caption = "" Then
                curentCaption = inputH.Name
            Else
                curentCaption = inputH.Caption
            End If
        Else
            curentCaption = inputH.Caption
        End If
        SetCaption.Add(comb2 & curentCaption)



        ' 2 component
        'Create the collection of hierarchy
        Dim TupleHierarchies As New CPStrings
        TupleHierarchies.Add(destinationH.Heirarchy.UniqueName)
        TupleHierarchies.Add(inputH.Heirarchy.UniqueName)

        ' 2 component
        'Create the collection of dimensions
        Dim TupleDims As New CPStrings
        TupleDims.Add(destinationH.Heirarchy.Dimension.UniqueName)
        TupleDims.Add(inputH.Heirarchy.Dimension.UniqueName)

        ' 2 component
        'Create the collection of Withs
        Dim TupleWiths As New CPStrings
        TupleWiths.Add(destinationH.WithMemberExpression)
        TupleWiths.Add(inputH.WithMemberExpression)


        ' 1 component
        'now again create the member now and set the collection with the caption
        Const CUSTOMARRANGEMENTFILTER As Boolean = True
        'CREATE NEW CPMember from this IHierarchy
        If CUSTOMARRANGEMENTFILTER = (TypeOf destinationH Is Member) Then
            ' The enclosing test compares the constant True with the type check, so it reduces to
            ' the type check alone; only Member and CPMember inputs get a result in this block.
            Dim Clanica As Member = CType(destinationH, Member)

            ' A server member gets two CPMember wrappers: the set itself and a separate one marked
            ' as a server member, which is kept as the base element.
            result = New CPMember(Clanica, True, True)
            result.CPMemberOption = CPOption.CPOption_Set
            Clanica = CType(destinationH, Member)

            Dim ParentElement As New CPMember(Clanica, True, True)
            ParentElement.CPMemberOption = CPOption.CPOption_ServerMember
            result.MCPBaseElement = ParentElement

        ElseIf CUSTOMARRANGEMENTFILTER = (TypeOf destinationH Is CPMember) Then
            Dim Clanica As CPMember = CType(destinationH, CPMember)

            ' For a CPMember input the set is built from its Parent and the CPMember itself, and
            ' the input becomes the base element directly rather than a new wrapper.
            result = New CPMember(Clanica.Parent, Clanica, True, True)
            result.CPMemberOption = CPOption.CPOption_Set
            result.MCPBaseElement = Clanica
        End If

        result.TupleMembersStrings = SetMem
        result.TupleCaptionStrings = SetCaption

        result.TupleHierarchiesStrings = TupleHierarchies
        result.TupleDimensionsStrings = TupleDims
        result.TupleWithMemberExpressionStrings = TupleWiths

        ' The joined forms are written straight from the two inputs with the same separators
        ' SetCreateElements uses: members "[A].[x]" and "[B].[y]" give "{[A].[x]|,|[B].[y]}",
        ' hierarchies give "[A]||[B]" and captions give "(c1)||(c2)".
        result.TupleMembersUN = "{" & destinationH.UniqueName & "|,|" & inputH.UniqueName & "}"
        result.TupleHierarchiesUN = destinationH.Heirarchy.UniqueName & "||" & inputH.Heirarchy.UniqueName
        result.TupleDimensionsUN = destinationH.Heirarchy.Dimension.UniqueName & "||" & inputH.Heirarchy.Dimension.UniqueName
        result.TupleCaption = "(" & destinationH.Caption & ")||(" & curentCaption & ")"
        ' WITH expressions are joined with " | " here, a separator different from the "||||" used
        ' by SetWithExpressionPack.
        result.TupleWithMemberExpression = destinationH.WithMemberExpression & " | " & inputH.WithMemberExpression
        ' The count is 2 for every set built here, one entry per input.
        result.TupleHierarchiesCount = result.TupleHierarchiesStrings.Count

        If result Is Nothing Then

            Throw New System.Exception("CPMember.CreateSet failed!")
        End If
        Return result
    End Function


    ''' <summary>
    ''' Adds one element to the five parallel tuple lists at the same index. SetCounter is
    ''' incremented first, so each inserted element gets a fresh prefix on its unique-name and
    ''' caption entries; SetCreateElements later removes exactly seven characters, so
    ''' SetCounter.ToString must be seven characters long for the joined strings to come out right.
    ''' </summary>
    Private Sub SetInsertIntoStrings(ByVal CPm As CPMember, ByVal position As Integer, ByVal element As IHierarchy)
        Dim UN As String ' member unique name
        Dim NUNIt As String ' member caption

        SetCounter += 1

        Dim comb1 As String
        comb1 = SetCounter.ToString
        UN = comb1 & element.UniqueName
        'make set elements caption
        NUNIt = comb1

        TupleMembersStrings.Insert(position, UN)


        ' Same caption rule as CreateSet: local calculated members and sets fall back to their
        ' Name when the caption is empty.
        If TypeOf element Is LocalCalculatedMember Or TypeOf element Is LocalCalculatedSet Then
            If element.Caption = "" Then
                NUNIt = NUNIt & element.Name
            Else
                NUNIt = NUNIt & element.Caption
            End If
        Else
            NUNIt = NUNIt & element.Caption
        End If


        TupleCaptionStrings.Insert(position, NUNIt)
        ' Hierarchy, dimension and WITH entries get no prefix, matching SetCreateElements, which
        ' copies the hierarchy and dimension entries unchanged.
        TupleHierarchiesStrings.Insert(position, element.Heirarchy.UniqueName)
        TupleDimensionsStrings.Insert(position, element.Heirarchy.Dimension.UniqueName)
        TupleWithMemberExpressionStrings.Insert(position, element.WithMemberExpression)
    End Sub

    ''' <summary>
    ''' Makes this instance the set CPm with element inserted at position. The order matters:
    ''' TupleCopyStrings fills the lists before the insert, and SetCreateElements runs after it so
    ''' the joined member, caption, hierarchy and dimension strings include the new element. If any
    ''' step throws, the error is logged and False is returned, with the fields set before the
    ''' failure left as they are.
    ''' </summary>
    Public Function CloneSet_AddToSet(ByVal CPm As CPMember, ByVal position As Integer, ByVal element As IHierarchy) As Boolean

        Try
            CPMemberOption = CPOption.CPOption_Set
            MCPBaseElement = CPm.MCPBaseElement

            TupleCopyStrings(CPm)

            ' The member, caption, hierarchy, dimension and expression lists receive the new
            ' element here.
            SetInsertIntoStrings(CPm, position, element)

            SetCreateElements()


            ' SetCreateElements does not build the joined WITH string, so the new element's
            ' expression is appended here, always at the end of the string whatever position was
            ' used for the lists.
            TupleWithMemberExpression = TupleWithMemberExpression & " | " & element.WithMemberExpression
            ' Refreshed after the insert so the count includes the new element.
            TupleHierarchiesCount = TupleHierarchiesStrings.Count


        Catch ex As System.Exception
            Utility.Ostalo.E(ex)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns True only if every hierarchy entry of cpm matches the hierarchy of inputH, compared
    ''' case-insensitively through ToLower; an empty hierarchy list also gives True.
    ''' </summary>
    Public Function DoesSetContainsOnlyOneHierarchy(ByVal cpm As CPMember, ByVal inputH As IHierarchy) As Boolean
        For Each hierarchy As String In cpm.TupleHierarchiesStrings
            If Not hierarchy.ToLower.Equals(inputH.Heirarchy.UniqueName.ToLower) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Rebuilds the joined strings from the parallel lists. Member and caption entries lose their
    ''' first seven characters, the prefix added by CreateSet or SetInsertIntoStrings, so each must
    ''' be at least seven characters long. Each loop leaves a trailing separator that the final
    ''' Substring removes; with an empty list that Substring gets a negative length and throws.
    ''' </summary>
    Private Sub SetCreateElements()

        Dim UNamesString As String
        Dim NAMESString As String
        Dim HUnamesString As String
        Dim DUnamesString As String

        TupleMembersUN = "{"
        For Each SetElement As String In TupleMembersStrings
            UNamesString = SetElement
            ' Example: entries "3000001[A].[x]" and "3000002[B].[y]" give "{[A].[x]|,|[B].[y]|,|"
            ' after the loop and "{[A].[x]|,|[B].[y]}" after the trim below, which drops the last
            ' three characters.
            TupleMembersUN &= UNamesString.Substring(7, UNamesString.Length - 7) & "|,|"
        Next
        TupleMembersUN = TupleMembersUN.Substring(0, TupleMembersUN.Length - 3) & "}"

        TupleCaption = ""
        For Each SetElement As String In TupleCaptionStrings
            NAMESString = SetElement
            ' Each caption is wrapped in parentheses and followed by "||", so "3000001Year" and
            ' "3000002Month" become "(Year)||(Month)" once the last two characters are cut.
            TupleCaption &= "(" & NAMESString.Substring(7, NAMESString.Length - 7) & ")||"
        Next
        TupleCaption = TupleCaption.Substring(0, TupleCaption.Length - 2)

        TupleHierarchiesUN = ""
        For Each SetElement As String In TupleHierarchiesStrings
            HUnamesString = SetElement
            TupleHierarchiesUN &= HUnamesString & "||"
        Next
        TupleHierarchiesUN = TupleHierarchiesUN.Substring(0, TupleHierarchiesUN.Length - 2)

        TupleDimensionsUN = ""
        For Each SetElement As String In TupleDimensionsStrings
            DUnamesString = SetElement
            TupleDimensionsUN &= DUnamesString & "||"
        Next
        TupleDimensionsUN = TupleDimensionsUN.Substring(0, TupleDimensionsUN.Length - 2)


    End Sub

    ''' <summary>
    ''' Joins the WITH expressions with "||||" into one string. Null or empty entries are replaced
    ''' by a placeholder token, so every entry keeps its slot and SetWithExpressionUnPack returns
    ''' the same number of entries. An expression that itself contains "||||" would split into extra
    ''' entries on unpacking, and an empty list leaves With_ empty so the final Substring throws.
    ''' </summary>
    Public Function SetWithExpressionPack() As String

        Dim With_ As String = ""
        For Each SetElement As String In TupleWithMemberExpressionStrings
            Dim _expr As String = SetElement

            If String.IsNullOrEmpty(_expr) Then
                _expr = "N_E_M_A_N_I_S_T_A"
            End If

            With_ &= _expr & "||||"
        Next
        ' Removes the four-character separator left after the last entry.
        With_ = With_.Substring(0, With_.Length - 4)

        Return With_
    End Function

    ''' <summary>
    ''' Reverses SetWithExpressionPack: it splits on "||||" and turns the placeholder token back
    ''' into an empty string, so ["a", "", "b"] packs into three slots and unpacks to the same three
    ''' entries. Any exception is swallowed and the entries collected so far are returned.
    ''' </summary>
    Public Function SetWithExpressionUnPack(ByVal WithExpression As String) As CPStrings

        Dim result As New CPStrings

        Try
            Dim ar() As String = Split(WithExpression, "||||")
            If ar.Length > 0 Then
                For a As Integer = 0 To ar.Length - 1
                    If ar(a).Equals("N_E_M_A_N_I_S_T_A") Then
                        result.Add("")
                    Else
                        result.Add(ar(a))
                    End If

                Next
            End If
        Catch ex As System.Exception

        End Try

        Return result
    End Function

    ''' <summary>
    ''' Turns a level, a hierarchy or a CPLevel into a CPMember whose TupleMembersUN is an MDX
    ''' member set. It returns Nothing when no Member can be built for the input, which callers such
    ''' as CreateSet must check, and throws for any other input type.
    ''' </summary>
    Public Shared Function CreateLevel(ByVal destinationH As IHierarchy, ByVal AllMembers As Boolean) As CPMember

        Dim result As CPMember = Nothing
        If TypeOf destinationH Is Level Then
            Dim curentCaption As String = ""
            Dim LevDestH As Level = CType(destinationH, Level)
            Dim MemDestH As Member = Nothing
            Try
                If LevDestH IsNot Nothing Then
                    ' The level's first member is looked up by appending ".Item(0)" to the level's
                    ' unique name; any exception is swallowed and leaves MemDestH as Nothing,
                    ' which makes the method return Nothing.
                    MemDestH = LevDestH.MemberFromUniqueName(LevDestH.UniqueName & ".Item(0)", True, Nothing)
                Else
                    MemDestH = New Member(LevDestH)
                End If
            Catch ex As System.Exception
            End Try
            If MemDestH Is Nothing Then
                Return Nothing
            End If

            Const CUSTOMARRANGEMENTFILTER As Boolean = True
            If CUSTOMARRANGEMENTFILTER = (TypeOf destinationH Is Level) Then
                result = New CPMember(MemDestH, True, True)
                result.CPMemberOption = CPOption.CPOption_Level

                If result.UniqueName = "" Then
                End If

                ' The set is the level's .AllMembers or .Members function, e.g. "[Date].[Year]"
                ' with AllMembers True gives "[Date].[Year].AllMembers". This branch sets no base
                ' element and no TupleCaption.
                If AllMembers Then result.TupleMembersUN = destinationH.UniqueName & ".AllMembers" Else result.TupleMembersUN = destinationH.UniqueName & ".Members"

                If result.UniqueName = "" Then
                End If

            ElseIf TypeOf destinationH Is CPMember Then

                Dim Clanica As CPMember = CType(destinationH, CPMember)


                result = New CPMember(Clanica.Parent, Clanica, True, True)

                result.CPMemberOption = CPOption.CPOption_Set
                result.MCPBaseElement = Clanica
            End If

        ElseIf TypeOf destinationH Is Heirarchy Then
            Dim curentCaption As String = ""
            Dim HieDestH As Heirarchy = CType(destinationH, Heirarchy)
            Dim MemDestH As Member = Nothing
            Try
                ' A hierarchy is represented by a Member of its first level; unlike the level
                ' branch, it also gets a server-member wrapper as base element and the hierarchy's
                ' caption.
                MemDestH = New Member(HieDestH.Levels(0))
            Catch ex As System.Exception
            End Try
            If MemDestH Is Nothing Then
                Return Nothing
            End If

            Const CUSTOMARRANGEMENTFILTER As Boolean = True
            If CUSTOMARRANGEMENTFILTER = (TypeOf destinationH Is Heirarchy) Then
                result = New CPMember(MemDestH, True, True)
                result.CPMemberOption = CPOption.CPOption_Level

                Dim ServerMember As New CPMember(MemDestH, True, True)
                ServerMember.CPMemberOption = CPOption.CPOption_ServerMember
                result.MCPBaseElement = ServerMember
                result.TupleCaption = destinationH.Caption
                ' The .AllMembers or .Members suffix goes on the hierarchy's unique name, not on
                ' the level's.
                If AllMembers Then result.TupleMembersUN = destinationH.UniqueName & ".AllMembers" Else result.TupleMembersUN = destinationH.UniqueName & ".Members"
            End If

        ElseIf TypeOf destinationH Is CPLevel Then
            Dim curentCaption As String = ""
            Dim CPLevDestH As CPLevel = CType(destinationH, CPLevel)
            Dim LevDestH As Level = CPLevDestH.Level
            Dim MemDestH As Member = Nothing
            Try
                MemDestH = New Member(LevDestH)
            Catch ex As System.Exception
            End Try
            If MemDestH Is Nothing Then
                Return Nothing
            End If

            Const CUSTOMARRANGEMENTFILTER As Boolean = True
            If CUSTOMARRANGEMENTFILTER = (TypeOf destinationH Is CPLevel) Then
                result = New CPMember(MemDestH, True, True)
                result.CPMemberOption = CPOption.CPOption_Level

                Dim ServerMember As New CPMember(MemDestH, True, True)
                ServerMember.CPMemberOption = CPOption.CPOption_ServerMember
                result.MCPBaseElement = ServerMember
                result.TupleCaption = destinationH.Caption
                ' A CPLevel keeps its own unique name with no suffix, so AllMembers has no effect
                ' in this branch.
                result.TupleMembersUN = destinationH.UniqueName

            End If

        End If

        ' Reached only when the input is none of the three handled types; the message text is the
        ' same one CreateSet uses.
        If result Is Nothing Then
            Throw New System.Exception("CPMember.CreateSet failed!")
        End If
        Return result


    End Function

    ''' <summary>
    ''' Wraps a local calculated set, a named set or a CPMember as a CPMember with option CPSet,
    ''' whose TupleMembersUN is the input's own unique name and whose caption falls back to Name
    ''' when empty. Each branch needs a Member to build on: the first level of the input's
    ''' hierarchy, or the level L passed in for a named set. A missing level or a failed Member
    ''' constructor returns Nothing, and an input of another type throws.
    ''' </summary>
    Public Shared Function CreateCPSet(ByVal destinationH As IHierarchy, ByVal AllMembers As Boolean, Optional ByVal L As Level = Nothing) As CPMember

        Dim result As CPMember = Nothing
        If TypeOf destinationH Is LocalCalculatedSet Then
            Dim curentCaption As String = ""
            Dim CPSetDestH As LocalCalculatedSet = CType(destinationH, LocalCalculatedSet)
            Dim CPSetHierarchiesLevel As Level
            ' The AndAlso chain stops at the first Nothing, returning Nothing when the hierarchy,
            ' its level list or its first level is missing.
            If CPSetDestH.Heirarchy IsNot Nothing AndAlso _
                CPSetDestH.Heirarchy.Levels IsNot Nothing AndAlso _
                CPSetDestH.Heirarchy.Levels(0) IsNot Nothing Then
                CPSetHierarchiesLevel = CPSetDestH.Heirarchy.Levels(0)
            Else
                Return Nothing
            End If

            Dim MemDestH As Member = Nothing
            Try
                MemDestH = New Member(CPSetHierarchiesLevel)
            Catch ex As System.Exception
            End Try
            If MemDestH Is Nothing Then
                Return Nothing
            End If
            Const CUSTOMARRANGEMENTFILTER As Boolean = True

            If CUSTOMARRANGEMENTFILTER = (TypeOf destinationH Is LocalCalculatedSet) Then
                result = New CPMember(MemDestH, True, True)
                result.CPMemberOption = CPOption.CPOption_CPSet


                Dim ServerMember As New CPMember(MemDestH, True, True)
                ServerMember.CPMemberOption = CPOption.CPOption_ServerMember
                result.MCPBaseElement = ServerMember


                If destinationH.Caption <> "" Then
                    result.TupleCaption = destinationH.Caption
                Else
                    result.TupleCaption = destinationH.Name
                End If

                result.TupleMembersUN = destinationH.UniqueName
                result.TupleWithMemberExpression = destinationH.WithMemberExpression

            End If
        ElseIf TypeOf destinationH Is NamedSet Then
            Dim curentCaption As String = ""
            Dim NamedSetDestH As NamedSet = CType(destinationH, NamedSet)
            Dim NamedSetDestHierarchiesLevel As Level
            ' A caller-supplied level L takes precedence; otherwise the first level of the named
            ' set's first hierarchy is used, with each step checked for Nothing or an empty
            ' collection.
            If L IsNot Nothing Then
                NamedSetDestHierarchiesLevel = L
            Else
                If NamedSetDestH.Heirarchies IsNot Nothing AndAlso _
                    NamedSetDestH.Heirarchies.Count > 0 AndAlso _
                    CType(NamedSetDestH.Heirarchies(0), Heirarchy).Levels IsNot Nothing AndAlso _
                    CType(NamedSetDestH.Heirarchies(0), Heirarchy).Levels.Count > 0 AndAlso _
                    CType(NamedSetDestH.Heirarchies(0), Heirarchy).Levels(0) IsNot Nothing Then
                    NamedSetDestHierarchiesLevel = CType(NamedSetDestH.Heirarchies(0), Heirarchy).Levels(0)
                Else
                    Return Nothing
                End If
            End If

            Dim MemDestH As Member = Nothing
            Try
                MemDestH = New Member(NamedSetDestHierarchiesLevel)
                ' The Member built on the level is given the named set's unique name and caption
                ' before it is wrapped.
                MemDestH.UniqueName = destinationH.UniqueName
                MemDestH.MemberCaption = destinationH.Caption
            Catch ex As System.Exception
            End Try
            If MemDestH Is Nothing Then
                Return Nothing
            End If
            Const CUSTOMARRANGEMENTFILTER As Boolean = True

            If CUSTOMARRANGEMENTFILTER = (TypeOf destinationH Is NamedSet) Then
                result = New CPMember(MemDestH, True, True)
                result.CPMemberOption = CPOption.CPOption_CPSet


                Dim ServerMember As New CPMember(MemDestH, True, True)
                ServerMember.CPMemberOption = CPOption.CPOption_ServerMember
                result.MCPBaseElement = ServerMember


                If destinationH.Caption <> "" Then
                    result.TupleCaption = destinationH.Caption
                Else
                    result.TupleCaption = destinationH.Name
                End If

                result.TupleMembersUN = destinationH.UniqueName
                result.TupleWithMemberExpression = destinationH.WithMemberExpression

            End If
        End If

        If TypeOf destinationH Is CPMember Then
            Dim curentCaption As String = ""
            Dim destinationHCPMember As CPMember = CType(destinationH, CPMember)
            Dim destinationHCPMemberHierarchiesLevel As Level
            If destinationHCPMember.Heirarchy IsNot Nothing AndAlso _
                destinationHCPMember.Heirarchy.Levels IsNot Nothing AndAlso _
                destinationHCPMember.Heirarchy.Levels(0) IsNot Nothing Then
                destinationHCPMemberHierarchiesLevel = destinationHCPMember.Heirarchy.Levels(0)
            Else
                Return Nothing
            End If

            ' Walks up ParentCPMember to the topmost CPMember. After the loop that root never has
            ' a ParentCPMember, so the test below depends only on whether the root has a server
            ' Parent member.
            Dim destinationHCPMemberParent As CPMember = destinationHCPMember
            While (destinationHCPMemberParent.ParentCPMember IsNot Nothing)
                destinationHCPMemberParent = destinationHCPMemberParent.ParentCPMember
            End While
            Dim MemDestH As Member = Nothing
            If destinationHCPMemberParent IsNot Nothing AndAlso _
                destinationHCPMemberParent.ParentCPMember Is Nothing AndAlso _
                destinationHCPMemberParent.Parent IsNot Nothing Then
                ' The root's server member becomes the base Member when it exists.
                MemDestH = destinationHCPMemberParent.Parent
            Else
                Try
                    ' Otherwise a Member is built on the first level, taking the unique name and
                    ' caption of that level's first member when the level has any members; an
                    ' exception leaves MemDestH as Nothing and the method returns Nothing.
                    If destinationHCPMemberHierarchiesLevel.MemberCount > 0 Then
                        MemDestH = New Member(destinationHCPMemberHierarchiesLevel)
                        MemDestH.UniqueName = destinationHCPMemberHierarchiesLevel.Members(0).UniqueName
                        MemDestH.Caption = destinationHCPMemberHierarchiesLevel.Members(0).Caption
                    Else
                        MemDestH = New Member(destinationHCPMemberHierarchiesLevel)
                    End If
                Catch ex As System.Exception
                End Try
            End If
            If MemDestH Is Nothing Then
                Return Nothing
            End If
            Const CUSTOMARRANGEMENTFILTER As Boolean = True
            If CUSTOMARRANGEMENTFILTER = (TypeOf destinationH Is CPMember) Then
                Dim Clanica As CPMember = CType(destinationH, CPMember)

                If Clanica.CPMemberOption = CPOption.CPOption_PreviousYMD Then
                    ' Unlike the other branches, AllMembers is passed on to the CPMember
                    ' constructor here.
                    result = New CPMember(MemDestH, AllMembers, True)
                ElseIf MemDestH IsNot Nothing Then
                    result = New CPMember(MemDestH, AllMembers, True)
                Else
                    result = New CPMember(MemDestH, Clanica, True, True)
                End If

                result.CPMemberOption = CPOption.CPOption_CPSet
                ' The input CPMember itself is the base element, not a server-member wrapper.
                result.MCPBaseElement = Clanica

                If destinationH.Caption <> "" Then
                    result.TupleCaption = destinationH.Caption
                Else
                    result.TupleCaption = destinationH.Name
                End If

                result.TupleMembersUN = destinationH.UniqueName
                result.TupleWithMemberExpression = destinationH.WithMemberExpression

            End If
        End If


        If result Is Nothing Then
            Throw New System.Exception("CPMember.CreateSet failed!")
        End If
        Return result





    End Function

    ''' <summary>
    ''' Converts a RangeMember, or a single Member, into a CPMember with option CPRangeMember whose
    ''' TupleMembersUN holds the MDX for the range. It returns Nothing when the input has no level
    ''' or no Member can be built on that level, and throws for any other input type.
    ''' </summary>
    Public Shared Function CreateCPRangeMember(ByVal destinationH As IHierarchy) As CPMember

        Dim result As CPMember = Nothing

        If TypeOf destinationH Is RangeMember Then
            Dim curentCaption As String = ""
            Dim RMDestH As RangeMember = CType(destinationH, RangeMember)
            Dim LDestH As Level
            If RMDestH.Level IsNot Nothing Then
                LDestH = RMDestH.Level
            Else
                Return Nothing
            End If
            Dim MemDestH As Member = Nothing
            Try
                MemDestH = New Member(LDestH)
            Catch ex As System.Exception
            End Try
            If MemDestH Is Nothing Then
                Return Nothing
            End If

            ' The definition string records the range as key-value pairs. Each pair is the key
            ' followed directly by its value and closed by "|\|", e.g. "UName" then the unique
            ' name then "|\|". The start and end members each carry a fixed ServerYES marker, and
            ' the whole string is stored in DefinitionString at the end.
            Dim definitionString As String = ""

            definitionString = "UName" & RMDestH.UniqueName + "|\|"
            definitionString = definitionString & "Caption" & RMDestH.Caption + "|\|"
            definitionString = definitionString & "HUname" & RMDestH.Heirarchy.UniqueName + "|\|"
            definitionString = definitionString & "LUname" & RMDestH.Level.UniqueName + "|\|"
            definitionString = definitionString & "IsIncluded" & RMDestH.IsIncluded.ToString + "|\|"
            definitionString = definitionString & "IsVisible" & RMDestH.IsVisible.ToString + "|\|"
            definitionString = definitionString & "SMemberServerYES|\|"
            definitionString = definitionString & "SMemberUName" & RMDestH.StartMember.UniqueName + "|\|"
            definitionString = definitionString & "SMemberCaption" & RMDestH.StartMember.Caption + "|\|"
            definitionString = definitionString & "EMemberServerYES|\|"
            definitionString = definitionString & "EMemberUName" & RMDestH.EndMember.UniqueName + "|\|"
            definitionString = definitionString & "EMemberCaption" & RMDestH.EndMember.Caption + "|\|"
            definitionString = definitionString & "CPParallelPeriodOption" & RMDestH.CPParallelPeriodOption.ToString + "|\|"
            definitionString = definitionString & "DefaultAggregateCaption" & RMDestH.DefaultAggregateCaption + "|\|"
            definitionString = definitionString & "DefaultAggregateName" & RMDestH.DefaultAggregateName + "|\|"
            definitionString = definitionString & "DefaultAction" & RMDestH.DefaultAction.ToString + "|\|"


            Const CUSTOMARRANGEMENTFILTER As Boolean = True
            If CUSTOMARRANGEMENTFILTER = (TypeOf destinationH Is RangeMember) Then
                result = New CPMember(MemDestH, True, True)
                result.CPMemberOption = CPOption.CPOption_CPRangeMember

                Dim ServerMember As New CPMember(MemDestH, True, True)
                ServerMember.CPMemberOption = CPOption.CPOption_ServerMember
                result.MCPBaseElement = ServerMember

                ' With the aggregate default action, the set is the aggregate's unique name, and
                ' the caption is the range caption when an aggregate name exists or the aggregate
                ' unique name when it does not. Other actions wrap the range's unique name in
                ' braces and use the caption, or Name when the caption is empty.
                If RMDestH.DefaultAction = CPParallelPeriod.CPOption.CPOption_Aggregate Then

                    If RMDestH.AggregateName <> "" Then
                        result.TupleCaption = RMDestH.Caption
                    Else
                        result.TupleCaption = RMDestH.AggregateUniqueName
                    End If

                    result.TupleMembersUN = RMDestH.AggregateUniqueName
                    result.TupleWithMemberExpression = destinationH.WithMemberExpression
                Else
                    If destinationH.Caption <> "" Then
                        result.TupleCaption = destinationH.Caption
                    Else
                        result.TupleCaption = destinationH.Name
                    End If
                    result.TupleMembersUN = "{" & destinationH.UniqueName & "}"
                    result.TupleWithMemberExpression = destinationH.WithMemberExpression
                End If

                ' The two checks below run after the default-action choice and override it.
                ' Parallel periods replace the member set and prefix the caption with "PP_". The
                ' parallel-period aggregate option is checked last and replaces the member set and
                ' WITH expression again, keeping the caption chosen so far.
                If RMDestH.CPParallelPeriods.Count > 0 Then
                    result.TupleMembersUN = "{" & RMDestH.GetParallelPeriodsMdx(True, True) & "}"
                    result.TupleCaption = "PP_" & destinationH.Caption
                    result.TupleWithMemberExpression = destinationH.WithMemberExpression
                End If
                If RMDestH.CPParallelPeriodOption = CPParallelPeriod.CPOption.CPOption_Aggregate Then
                    result.TupleMembersUN = "{" & RMDestH.PPAggregateName1(True) & "}"
                    result.TupleWithMemberExpression = RMDestH.PPWithMemberExpression1

                End If
                result.DefinitionString = definitionString

            End If
        ElseIf TypeOf destinationH Is Member Then
            Dim curentCaption As String = ""
            ' A plain Member becomes an open-ended range: in MDX, "{null : m}" runs from the first
            ' member of m's level up to m.
            Dim RMDestH As Member = CType(destinationH, Member)
            Dim LDestH As Level
            If RMDestH.Level IsNot Nothing Then
                LDestH = RMDestH.Level
            Else
                Return Nothing
            End If
            Dim MemDestH As Member = Nothing
            Try
                MemDestH = New Member(LDestH)
            Catch ex As System.Exception
            End Try
            If MemDestH Is Nothing Then
                Return Nothing
            End If

            Const CUSTOMARRANGEMENTFILTER As Boolean = True
            If CUSTOMARRANGEMENTFILTER = (TypeOf destinationH Is Member) Then
                result = New CPMember(MemDestH, True, True)
                result.CPMemberOption = CPOption.CPOption_CPRangeMember

                Dim ServerMember As New CPMember(MemDestH, True, True)
                ServerMember.CPMemberOption = CPOption.CPOption_ServerMember
                result.MCPBaseElement = ServerMember

                If destinationH.Caption <> "" Then
                    ' The ">>> : " prefix is put before the caption, and Name replaces an empty
                    ' caption; no DefinitionString is stored in this branch.
                    result.TupleCaption = ">>> : " & destinationH.Caption
                Else
                    result.TupleCaption = ">>> : " & destinationH.Name
                End If

                result.TupleMembersUN = "{null : " & destinationH.UniqueName & "}"
                result.TupleWithMemberExpression = destinationH.WithMemberExpression
            End If
        End If

        ' Reached only for inputs that are neither a RangeMember nor a Member.
        If result Is Nothing Then
            Throw New System.Exception("CPMember.CreateSet failed!")
        End If
        Return result

    End Function
End Class
