' Builds MDX queries that find the children of a start member, runs them on that member's cube,
' and turns the ADOMD.NET members that come back into this library's Member objects with their
' properties. Search, DistinctSearch and SearchMdx all read a MemberSearchConditions collection
' whose first condition supplies the start member, and they use the largest MaxCount. Each wraps
' the start member's children in AddCalculatedMembers, then in an optional Filter built from the
' conditions, then in TopCount, and selects from the bracketed cube name. GetAllMemberProperties,
' GetStandardMemberProperties and the two GetCustom functions instead select a single member and
' copy its properties into a MemberProperties collection. Every query goes through a private
' ExecuteMDX overload, which hands the text to Cube.ExecuteCellSet. Exceptions inside the
' executing functions become a Nothing result, while SearchMdx returns an empty string; the shared
' SearchMDXmemberSearch keeps the text last built by Search.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.Definitions
Imports GarroTix.Connectors.Constants.Olap

''' <summary>
''' All members are Shared, so the class is used without an instance, and the only state kept
''' between calls is the shared MDX text field below.
''' </summary>
Public Class MemberSearch

    ''' <summary>
    ''' Public shared backing field for SearchMDXmemberSearch. Search overwrites it with every query
    ''' it builds, so after a call it holds the MDX of the most recent Search by any caller.
    ''' DistinctSearch, SearchMdx and the property getters leave it untouched.
    ''' </summary>
    Public Shared mvarSearchMDXmemberSearch As String = ""

    ''' <summary>
    ''' Plain pass-through to the shared field. Reading it right after Search gives the exact MDX
    ''' text that was sent to the server, which Search also writes to Debug output.
    ''' </summary>
    Public Shared Property SearchMDXmemberSearch() As String

        Get

            Return mvarSearchMDXmemberSearch

        End Get

        Set(ByVal Value As String)

            mvarSearchMDXmemberSearch = Value

        End Set

    End Property


    'Search for members using a MemberSearchConditions object
    Public Shared Function Search(ByRef SearchConditions As MemberSearchConditions, Optional ByVal MAtchCase As Boolean = False) As Members


        'Declare the variables
        Dim MySearchConditions As MemberSearchConditions
        ' Search builds one MDX statement from every condition in SearchConditions, runs it, and
        ' returns the matching children of the first condition's StartMember as a Members
        ' collection. Unlike DistinctSearch and SearchMdx, it can fold case with LCase, can split
        ' the first SearchValue on "||" into OR-ed alternatives, puts its rows on axis 1 with a
        ' DIMENSION PROPERTIES clause, and stores the text in SearchMDXmemberSearch. It returns an
        ' empty collection when the conditions are not valid, and Nothing when building, running
        ' or reading the query throws.
        Dim i As Integer
        Dim aSearchItem() As String
        ' isMultiple decides, for each Equals, BeginsWith, EndsWith and Contains condition,
        ' whether the condition's own SearchValue is written or the list of aSearchItem
        ' alternatives.
        Dim isMultiple As Boolean = False
        Dim Counter As Integer = 0
        Dim I3 As Integer = 0
        ' Number of alternatives in aSearchItem. It is set only when the split yields more than
        ' one piece, and the OR loops below run from 0 to this value minus one.
        Dim LenSearchItemsForMultiSearch As Integer = 0

        ' An exception raised while inspecting the first condition is swallowed here and leaves
        ' isMultiple False, so the search goes on with single-value conditions and any real
        ' failure is caught by the next Try.
        Try
            ' Set multivalue search flag 
            If SearchConditions.isMulitple OrElse SearchConditions(0) Is Nothing OrElse String.IsNullOrEmpty(SearchConditions(0).SearchValue) Then
                ' The split is skipped when the collection's isMulitple flag is set, when there is
                ' no first condition, or when its SearchValue is Nothing or empty. In those cases
                ' every condition uses its own SearchValue.
                isMultiple = False
            Else
                isMultiple = True
            End If

            If isMultiple Then
                ' Extract search items 
                aSearchItem = Split(SearchConditions(0).SearchValue, "||", -1)
                ' A value without "||" gives a single piece, and isMultiple is reset so that the
                ' ordinary single-value code runs. Only the first condition's value is split, but
                ' the pieces are used for every text condition in the loop below.
                If aSearchItem.Length > 1 Then
                    isMultiple = True
                    LenSearchItemsForMultiSearch = aSearchItem.Length
                Else
                    isMultiple = False
                End If
            End If

        Catch ex As Exception

        End Try

        ' With MAtchCase False, both sides of each text comparison are wrapped in the MDX LCase
        ' function, for example LCase(<hierarchy>.CurrentMember.Name) = LCase("Abc"). With
        ' MAtchCase True both strings stay empty and the comparison is written bare. The Smaller,
        ' SmallerOrEqual, Greater and GreaterOrEqual branches and the member property conditions
        ' do not use them.
        Dim LcaseOpen As String = ""
        Dim LcaseClose As String = ""
        Dim FinalResult As Members

        If (Not MAtchCase) Then
            LcaseOpen = "Lcase (" & vbCrLf
            ' This closes the Lcase call opened by LcaseOpen.
            LcaseClose = vbCrLf & ")" & vbCrLf
        End If


        Try

            'Get the start member for the search and create container
            'for the search results
            Dim StartMember As Member = SearchConditions(0).StartMember
            ' StartMember comes only from the first condition. Its Level owns the result
            ' collection, and its Cube, UniqueName, Heirarchy and ParentLevel.NextLevel shape the
            ' query. If any of these is Nothing, the exception lands in the Catch below and Search
            ' returns Nothing.
            Dim MyMembers As New Members(StartMember.Level, Nothing)

            'Check the selection conditions, in case they aren't complete
            If (Not (SearchConditions.IsValid)) Then
                ' Incomplete conditions are not treated as an error: the caller gets the empty
                ' container rather than Nothing, and no query is sent.
                FinalResult = MyMembers
                ' GoTo leaves the Try and jumps to the single Return at the end, which is why
                ' FinalResult must be set before the jump.
                GoTo GET_OUT
            End If

            'Get the MAXIMUM value of the MaxCount property in the 
            'search condition collection
            ' -->if only one MaxCount with valid value, use this one
            ' -->if several MaxCounts with valid values, use the biggest one
            Dim MaxCount As Integer = 0
            ' The largest positive MaxCount wins, and zero or negative values are ignored;
            ' conditions with MaxCount 0, 50 and 20 give 50.
            For i = 0 To SearchConditions.Count - 1

                If SearchConditions(i).MaxCount > 0 Then
                    If SearchConditions(i).MaxCount > MaxCount Then

                        MaxCount = SearchConditions(i).MaxCount

                    End If
                Else
                End If

            Next

            'Set the maxcount to a very high value if no maximum was
            'specified and find out if any conditions are of type unlimited
            If MaxCount = 0 Then MaxCount = 2147483646

            ' When no condition sets a positive MaxCount, the line above uses 2147483646, one less
            ' than Integer.MaxValue, so TopCount keeps practically every child. UnlimitedFilter
            ' stays True only when every condition is Unlimited, or when the collection is empty;
            ' in that case neither Filter( nor its closing parenthesis is written.
            Dim UnlimitedFilter As Boolean = True
            For i = 0 To SearchConditions.Count - 1

                If SearchConditions(i).ConditionType <> SearchConditionTypeEnum.Unlimited Then
                    UnlimitedFilter = False
                    Exit For
                End If

            Next

            'Generate the MDX code for the search
            Dim NormalizedCubeName As String = NormalizeOlapItemString(StartMember.Cube.Name)
            ' The statement takes this shape: SELECT {} ON AXIS(0),
            ' TopCount(Filter(AddCalculatedMembers(<start>.CHILDREN), <conditions>), <MaxCount>)
            ' DIMENSION PROPERTIES <level properties> ON AXIS(1) FROM [<cube>]. Filter and
            ' DIMENSION PROPERTIES are optional. Pieces are appended strictly in order, so a new
            ' clause must keep the parentheses opened here balanced with those closed after the
            ' loop.
            Dim SearchMdx As String = ""
            SearchMdx &= "SELECT" & vbCrLf
            ' Axis 0 holds the empty set, so no cells are returned; only the member positions on
            ' axis 1 are read later.
            SearchMdx &= "{}" & vbCrLf & "ON AXIS(0)," & vbCrLf
            SearchMdx &= "TopCount" & vbCrLf
            SearchMdx &= "(" & vbCrLf

            'Generate the MDX code the TopCount _|Filter function 
            If Not UnlimitedFilter Then SearchMdx &= "Filter" & vbCrLf & "(" & vbCrLf

            'Generate the MDX code for the names list
            SearchMdx &= "AddCalculatedMembers" & vbCrLf & "(" & vbCrLf
            ' AddCalculatedMembers makes calculated children of the start member candidates too,
            ' not only stored ones.
            SearchMdx &= StartMember.UniqueName & ".CHILDREN"
            SearchMdx &= vbCrLf & ")" & vbCrLf
            ' Records whether a condition body has been written yet. The first one is preceded by
            ' the comma that separates Filter's set argument from its expression.
            Dim bolConditionWritten As Boolean = False

            'Generate the MDX code for the filter list
            '          (a) condition list
            '          (b) member property list
            For i = 0 To SearchConditions.Count - 1
                'Do not search for items like "Select All"
                If SearchConditions(i).ConditionType <> SearchConditionTypeEnum.Unlimited Then
                    'Generate the MDX code for the condition list
                    If bolConditionWritten Then
                        ' Conditions after the first written one are joined with AND. Their
                        ' OperatorType is not read on this branch.
                        SearchMdx &= " AND" & vbCrLf
                    Else
                        ' The first written condition starts the second argument of Filter with
                        ' this comma, also when an earlier condition was Unlimited.
                        bolConditionWritten = True
                        SearchMdx &= "," & vbCrLf
                        ' Only the first written condition reaches this Select, so its
                        ' OperatorType word comes right after the comma, and OperatorNone adds
                        ' nothing.
                        Select Case SearchConditions(i).OperatorType
                            Case SearchOperatorTypeEnum.OperatorNone : SearchMdx = SearchMdx
                            Case SearchOperatorTypeEnum.OperatorAnd : SearchMdx &= " AND" & vbCrLf
                            Case SearchOperatorTypeEnum.OperatorOr : SearchMdx &= " OR" & vbCrLf
                            Case SearchOperatorTypeEnum.OperatorAndNot : SearchMdx &= "A ND NOT" & vbCrLf
                            Case SearchOperatorTypeEnum.OperatorOrNot : SearchMdx &= " OR NOT" & vbCrLf
                        End Select
                    End If

                    ' Each non-Unlimited condition gets its own parentheses. The matching close is
                    ' the trailer written after the member property conditions, so those property
                    ' conditions end up inside this group.
                    SearchMdx &= vbCrLf & "(" & vbCrLf
                    Select Case SearchConditions(i).ConditionType
                        Case SearchConditionTypeEnum.Equals
                            ' A single-value Equals compares the chosen property of the current
                            ' member with the quoted, escaped value, with both sides passed
                            ' through LCase unless MAtchCase is set.
                            If Not isMultiple Then
                                SearchMdx &= LcaseOpen
                                SearchMdx &= StartMember.Heirarchy.UniqueName
                                ' PropertyName is appended as written, without brackets or
                                ' escaping, so it must already be valid MDX after CurrentMember.;
                                ' a PropertyName of Name yields <hierarchy>.CurrentMember.Name.
                                SearchMdx &= ".CurrentMember." & SearchConditions(i).PropertyName & LcaseClose & "=" & LcaseOpen
                                SearchMdx &= """" & EscapeMdxString(SearchConditions(i).SearchValue) & """" & LcaseClose
                            Else
                                ' A multi-value Equals writes one parenthesised OR chain with one
                                ' comparison per alternative; "a||b" yields (LCase(<prop>) =
                                ' LCase("a") OR LCase(<prop>) = LCase("b")).
                                SearchMdx &= "(" & vbCrLf
                                For I3 = 0 To LenSearchItemsForMultiSearch - 1
                                    ' Item 0 is written without a leading OR, and every later item
                                    ' starts with OR, so the chain joins exactly
                                    ' LenSearchItemsForMultiSearch comparisons.
                                    If (I3 = 0) Then
                                        SearchMdx &= LcaseOpen
                                        SearchMdx &= StartMember.Heirarchy.UniqueName
                                        SearchMdx &= ".CurrentMember." & SearchConditions(i).PropertyName & LcaseClose & "=" & vbCrLf & LcaseOpen
                                        SearchMdx &= """" & EscapeMdxString(aSearchItem(I3)) & """" & LcaseClose & vbCrLf
                                    Else
                                        SearchMdx &= " OR " & vbCrLf
                                        SearchMdx &= LcaseOpen
                                        SearchMdx &= StartMember.Heirarchy.UniqueName
                                        SearchMdx &= ".CurrentMember." & SearchConditions(i).PropertyName & LcaseClose & "=" & vbCrLf & LcaseOpen
                                        SearchMdx &= """" & EscapeMdxString(aSearchItem(I3)) & """" & LcaseClose
                                    End If
                                Next
                                SearchMdx &= ")" & vbCrLf
                            End If

                        ' BeginsWith cuts the property to the length of the search value with Left
                        ' and compares that prefix. A value of "Ber" gives Left(<prop>, 3) =
                        ' "Ber", so a member whose property is shorter than the value does not
                        ' match.
                        Case SearchConditionTypeEnum.BeginsWith
                            If Not isMultiple Then
                                SearchMdx &= LcaseOpen
                                SearchMdx &= "Left" & vbCrLf
                                SearchMdx &= "(" & vbCrLf
                                SearchMdx &= StartMember.Heirarchy.UniqueName
                                SearchMdx &= ".CurrentMember." & SearchConditions(i).PropertyName & ", " & vbCrLf
                                ' Len counts the raw value, before EscapeMdxString doubles any
                                ' quotes. This equals the length of the literal as MDX reads it,
                                ' because a doubled quote stands for one character: a"b has length
                                ' 3 and is written as "a""b".
                                SearchMdx &= Len(SearchConditions(i).SearchValue).ToString & vbCrLf
                                SearchMdx &= ")" & vbCrLf
                                SearchMdx &= LcaseClose & "=" & vbCrLf
                                SearchMdx &= LcaseOpen
                                SearchMdx &= """" & EscapeMdxString(SearchConditions(i).SearchValue) & """" & vbCrLf
                                SearchMdx &= LcaseClose
                            Else
                                SearchMdx &= "(" & vbCrLf
                                ' Each alternative gets its own length, so "ab||xyz" compares
                                ' Left(<prop>, 2) with "ab" OR Left(<prop>, 3) with "xyz".
                                For I3 = 0 To LenSearchItemsForMultiSearch - 1
                                    If (I3 = 0) Then
                                        SearchMdx &= LcaseOpen
                                        SearchMdx &= "Left" & vbCrLf
                                        SearchMdx &= "(" & vbCrLf
                                        SearchMdx &= StartMember.Heirarchy.UniqueName
                                        SearchMdx &= ".CurrentMember." & SearchConditions(i).PropertyName & ", " & vbCrLf
                                        SearchMdx &= Len(aSearchItem(I3)).ToString & vbCrLf
                                        SearchMdx &= ")" & vbCrLf
                                        SearchMdx &= LcaseClose & "=" & vbCrLf
                                        SearchMdx &= LcaseOpen
                                        SearchMdx &= """" & EscapeMdxString(aSearchItem(I3)) & """" & vbCrLf
                                        SearchMdx &= LcaseClose & vbCrLf
                                    Else
                                        SearchMdx &= " OR " & vbCrLf
                                        SearchMdx &= LcaseOpen
                                        SearchMdx &= "Left" & vbCrLf
                                        SearchMdx &= "(" & vbCrLf
                                        SearchMdx &= StartMember.Heirarchy.UniqueName
                                        SearchMdx &= ".CurrentMember." & SearchConditions(i).PropertyName & ", " & vbCrLf
                                        SearchMdx &= Len(aSearchItem(I3)).ToString & vbCrLf
                                        SearchMdx &= ")" & vbCrLf
                                        SearchMdx &= LcaseClose & "=" & vbCrLf
                                        SearchMdx &= LcaseOpen
                                        SearchMdx &= """" & EscapeMdxString(aSearchItem(I3)) & """" & vbCrLf
                                        SearchMdx &= LcaseClose
                                    End If
                                Next
                                SearchMdx &= ")" & vbCrLf
                            End If

                        ' EndsWith mirrors BeginsWith using Right: the last Len(value) characters
                        ' of the property are compared, so "son" checks Right(<prop>, 3) = "son".
                        Case SearchConditionTypeEnum.EndsWith
                            If Not isMultiple Then
                                SearchMdx &= LcaseOpen
                                SearchMdx &= "Right" & vbCrLf
                                SearchMdx &= "(" & vbCrLf
                                SearchMdx &= StartMember.Heirarchy.UniqueName
                                SearchMdx &= ".CurrentMember." & SearchConditions(i).PropertyName & ", " & vbCrLf
                                SearchMdx &= Len(SearchConditions(i).SearchValue).ToString & vbCrLf
                                SearchMdx &= ")" & vbCrLf
                                SearchMdx &= LcaseClose & "=" & vbCrLf
                                SearchMdx &= LcaseOpen
                                SearchMdx &= """" & EscapeMdxString(SearchConditions(i).SearchValue) & """" & vbCrLf
                                SearchMdx &= LcaseClose
                            Else
                                SearchMdx &= "(" & vbCrLf
                                For I3 = 0 To LenSearchItemsForMultiSearch - 1
                                    If (I3 = 0) Then
                                        SearchMdx &= LcaseOpen
                                        SearchMdx &= "Right" & vbCrLf
                                        SearchMdx &= "(" & vbCrLf
                                        SearchMdx &= StartMember.Heirarchy.UniqueName
                                        SearchMdx &= ".CurrentMember." & SearchConditions(i).PropertyName & ", " & vbCrLf
                                        SearchMdx &= Len(aSearchItem(I3)).ToString & vbCrLf
                                        SearchMdx &= ")" & vbCrLf
                                        SearchMdx &= LcaseClose & "=" & vbCrLf
                                        SearchMdx &= LcaseOpen
                                        SearchMdx &= """" & EscapeMdxString(aSearchItem(I3)) & """" & vbCrLf
                                        SearchMdx &= LcaseClose & vbCrLf
                                    Else
                                        SearchMdx &= " OR " & vbCrLf
                                        SearchMdx &= LcaseOpen
                                        SearchMdx &= "Right" & vbCrLf
                                        SearchMdx &= "(" & vbCrLf
                                        SearchMdx &= StartMember.Heirarchy.UniqueName
                                        SearchMdx &= ".CurrentMember." & SearchConditions(i).PropertyName & ", " & vbCrLf
                                        SearchMdx &= Len(aSearchItem(I3)).ToString & vbCrLf
                                        SearchMdx &= ")" & vbCrLf
                                        SearchMdx &= LcaseClose & "=" & vbCrLf
                                        SearchMdx &= LcaseOpen
                                        SearchMdx &= """" & EscapeMdxString(aSearchItem(I3)) & """" & vbCrLf
                                        SearchMdx &= LcaseClose
                                    End If
                                Next
                                SearchMdx &= ")" & vbCrLf
                            End If

                        ' Contains tests InStr(<prop>, "<value>") > 0. InStr returns the 1-based
                        ' position of the first match, or 0 when the value is absent, so any
                        ' occurrence passes. With case folding, LCase is applied to both the
                        ' property and the value before the search.
                        Case SearchConditionTypeEnum.Contains
                            If Not isMultiple Then
                                SearchMdx &= "InStr" & vbCrLf & "(" & vbCrLf
                                SearchMdx &= LcaseOpen
                                SearchMdx &= StartMember.Heirarchy.UniqueName
                                SearchMdx &= ".CurrentMember." & SearchConditions(i).PropertyName & LcaseClose & ", " & vbCrLf & LcaseOpen
                                SearchMdx &= """" & EscapeMdxString(SearchConditions(i).SearchValue) & """" & vbCrLf
                                SearchMdx &= LcaseClose
                                SearchMdx &= ")" & vbCrLf
                                SearchMdx &= "> 0" & vbCrLf
                            Else
                                ' In the multi-value Contains, each InStr test is wrapped in its
                                ' own parentheses before the tests are OR-ed, giving ((InStr(...)
                                ' > 0) OR (InStr(...) > 0)).
                                SearchMdx &= "(" & vbCrLf
                                For I3 = 0 To LenSearchItemsForMultiSearch - 1
                                    If (I3 = 0) Then
                                        SearchMdx &= "(" & vbCrLf
                                        SearchMdx &= "InStr" & vbCrLf & "(" & vbCrLf
                                        SearchMdx &= LcaseOpen
                                        SearchMdx &= StartMember.Heirarchy.UniqueName
                                        SearchMdx &= ".CurrentMember." & SearchConditions(i).PropertyName & LcaseClose & ", " & vbCrLf & LcaseOpen
                                        SearchMdx &= """" & EscapeMdxString(aSearchItem(I3)) & """" & vbCrLf
                                        SearchMdx &= LcaseClose
                                        SearchMdx &= ")" & vbCrLf
                                        SearchMdx &= "> 0" & vbCrLf
                                        SearchMdx &= ")" & vbCrLf
                                    Else
                                        SearchMdx &= " OR " & vbCrLf
                                        SearchMdx &= "(" & vbCrLf
                                        SearchMdx &= "InStr" & vbCrLf & "(" & vbCrLf
                                        SearchMdx &= LcaseOpen
                                        SearchMdx &= StartMember.Heirarchy.UniqueName
                                        SearchMdx &= ".CurrentMember." & SearchConditions(i).PropertyName & LcaseClose & ", " & vbCrLf & LcaseOpen
                                        SearchMdx &= """" & EscapeMdxString(aSearchItem(I3)) & """" & vbCrLf
                                        SearchMdx &= LcaseClose
                                        SearchMdx &= ")" & vbCrLf
                                        SearchMdx &= "> 0" & vbCrLf
                                        SearchMdx &= ")" & vbCrLf
                                    End If
                                Next
                                SearchMdx &= ")" & vbCrLf
                            End If

                        ' The ordering comparisons write the property against a quoted string
                        ' literal and ignore both MAtchCase and the "||" alternatives; Smaller
                        ' with 10 produces <hierarchy>.CurrentMember.<prop><"10".
                        Case SearchConditionTypeEnum.Smaller
                            SearchMdx &= StartMember.Heirarchy.UniqueName
                            SearchMdx &= ".CurrentMember."
                            SearchMdx &= SearchConditions(i).PropertyName & "<"
                            SearchMdx &= """" & EscapeMdxString(SearchConditions(i).SearchValue) & """"

                        Case SearchConditionTypeEnum.SmallerOrEqual
                            SearchMdx &= StartMember.Heirarchy.UniqueName
                            SearchMdx &= ".CurrentMember."
                            SearchMdx &= SearchConditions(i).PropertyName & "<="
                            SearchMdx &= """" & EscapeMdxString(SearchConditions(i).SearchValue) & """"

                        ' Greater and GreaterOrEqual share one branch, and the If operator picks
                        ' >= for GreaterOrEqual and > for Greater.
                        Case SearchConditionTypeEnum.Greater, SearchConditionTypeEnum.GreaterOrEqual
                            SearchMdx &= StartMember.Heirarchy.UniqueName
                            SearchMdx &= ".CurrentMember."
                            SearchMdx &= SearchConditions(i).PropertyName & If(SearchConditions(i).ConditionType = SearchConditionTypeEnum.GreaterOrEqual, ">=", ">")
                            SearchMdx &= """" & EscapeMdxString(SearchConditions(i).SearchValue) & """"

                    End Select
                End If

                ' ------------------------------------------------------------------------
                ' Handle the member property conditions
                ' ------------------------------------------------------------------------
                If SearchConditions(i).IncludesMemberProperties Then

                    ' Member property conditions are read for every condition whose
                    ' IncludesMemberProperties is set, Unlimited ones included, but only when that
                    ' condition itself reports IsValid. They are appended right after the
                    ' condition body and before its closing parenthesis.
                    If SearchConditions(i).IsValid Then

                        Dim ii As Integer
                        ' Each property condition is joined to the text before it by an operator
                        ' word, which is written first, followed by its comparison. The order of
                        ' the MemberPropertyConditions list is the order in the MDX.
                        For ii = 0 To SearchConditions(i).MemberPropertyConditions.Count - 1

                            Dim CurrentMemberPropertySearchCondition As MemberPropertySearchCondition
                            CurrentMemberPropertySearchCondition = SearchConditions(i).MemberPropertyConditions.Item(ii)

                            'Handle the OperatorType of the specific property condition
                            Select Case CurrentMemberPropertySearchCondition.OperatorType
                                ' Here OperatorNone is written as AND, unlike the main conditions,
                                ' so each of the five listed operator types writes a joining word.
                                Case SearchOperatorTypeEnum.OperatorNone
                                    SearchMdx &= "AND" & vbCrLf
                                Case SearchOperatorTypeEnum.OperatorAnd
                                    SearchMdx &= "AND" & vbCrLf
                                Case SearchOperatorTypeEnum.OperatorOr
                                    SearchMdx &= "OR" & vbCrLf
                                Case SearchOperatorTypeEnum.OperatorAndNot
                                    SearchMdx &= "AND NOT" & vbCrLf
                                Case SearchOperatorTypeEnum.OperatorOrNot
                                    SearchMdx &= "OR NOT" & vbCrLf
                            End Select

                            ' Property conditions address the value through
                            ' CurrentMember.Properties("<name>") and are never wrapped in LCase,
                            ' whatever MAtchCase says; an example is
                            ' <hierarchy>.CurrentMember.Properties("Color")="Red".
                            Select Case CurrentMemberPropertySearchCondition.ConditionType
                                Case SearchConditionTypeEnum.Equals
                                    SearchMdx &= StartMember.Heirarchy.UniqueName
                                    SearchMdx &= ".CurrentMember." & "Properties"
                                    SearchMdx &= "("
                                    ' The property name is written as an escaped string literal,
                                    ' so a quote inside it is doubled instead of ending the
                                    ' literal.
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    SearchMdx &= ")"
                                    SearchMdx &= "="
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.BeginsWith
                                    SearchMdx &= "Left" & vbCrLf
                                    SearchMdx &= "(" & vbCrLf
                                    SearchMdx &= StartMember.Heirarchy.UniqueName
                                    SearchMdx &= ".CurrentMember." & "Properties"
                                    SearchMdx &= "("
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    SearchMdx &= ")"
                                    SearchMdx &= ","
                                    ' As in the main BeginsWith, the Left length is the length of
                                    ' the unescaped value, so "Re" gives Left(Properties("Color"),
                                    ' 2) = "Re".
                                    SearchMdx &= Len(CurrentMemberPropertySearchCondition.SearchValue).ToString & vbCrLf
                                    SearchMdx &= ")" & vbCrLf
                                    SearchMdx &= "=" & vbCrLf
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.EndsWith
                                    SearchMdx &= "Right" & vbCrLf
                                    SearchMdx &= "(" & vbCrLf
                                    SearchMdx &= StartMember.Heirarchy.UniqueName
                                    SearchMdx &= ".CurrentMember." & "Properties"
                                    SearchMdx &= "("
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    SearchMdx &= ")"
                                    SearchMdx &= ","
                                    SearchMdx &= Len(CurrentMemberPropertySearchCondition.SearchValue).ToString & vbCrLf
                                    SearchMdx &= ")" & vbCrLf
                                    SearchMdx &= "=" & vbCrLf
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.Contains
                                    SearchMdx &= "InStr" & vbCrLf
                                    SearchMdx &= "(" & vbCrLf
                                    SearchMdx &= StartMember.Heirarchy.UniqueName
                                    SearchMdx &= ".CurrentMember." & "Properties"
                                    SearchMdx &= "("
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    SearchMdx &= ")"
                                    SearchMdx &= ","
                                    ' SearchValue.ToString is called here, so a Nothing value
                                    ' throws and Search returns Nothing. The other branches pass
                                    ' Nothing to EscapeMdxString, which returns it unchanged, and
                                    ' the concatenation then writes an empty literal.
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue.ToString) & """" & vbCrLf
                                    SearchMdx &= ")" & vbCrLf
                                    SearchMdx &= "> 0" & vbCrLf

                                Case SearchConditionTypeEnum.Smaller
                                    SearchMdx &= StartMember.Heirarchy.UniqueName
                                    SearchMdx &= ".CurrentMember." & "Properties"
                                    SearchMdx &= "("
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    SearchMdx &= ")"
                                    SearchMdx &= "<"
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.SmallerOrEqual
                                    SearchMdx &= StartMember.Heirarchy.UniqueName
                                    SearchMdx &= ".CurrentMember." & "Properties"
                                    SearchMdx &= "("
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    SearchMdx &= ")"
                                    SearchMdx &= "<="
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.Greater, SearchConditionTypeEnum.GreaterOrEqual
                                    SearchMdx &= StartMember.Heirarchy.UniqueName
                                    SearchMdx &= ".CurrentMember." & "Properties"
                                    SearchMdx &= "("
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    SearchMdx &= ")"
                                    SearchMdx &= If(CurrentMemberPropertySearchCondition.ConditionType = SearchConditionTypeEnum.GreaterOrEqual, ">=", ">")
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue) & """" & vbCrLf

                            End Select

                        Next

                    End If

                End If


                'Write the trailer of the condition
                If SearchConditions(i).ConditionType <> SearchConditionTypeEnum.Unlimited Then SearchMdx &= vbCrLf & ")" & vbCrLf

            Next i

            ' Closes the Filter opened before AddCalculatedMembers. It uses the same
            ' UnlimitedFilter test, so the parentheses stay balanced.
            If Not UnlimitedFilter Then SearchMdx &= ")" & vbCrLf

            ' The comma and MaxCount form TopCount's second argument, and the parenthesis after
            ' them closes TopCount.
            SearchMdx &= "," & vbCrLf
            SearchMdx &= MaxCount.ToString & vbCrLf
            SearchMdx &= ")" & vbCrLf

            ' ignore member properties if we are at the lowest level ...
            ' for example tree view re-expand
            Dim searchMDXmemberProperties As String = ""
            ' to reduce sql temp storage particular in Oracle
            ' reduces amount of intermediate data and reducing data transfer ...

            If StartMember.ParentLevel.NextLevel.LevelProperties.Count > 0 Then

                ' Each property of StartMember.ParentLevel.NextLevel is listed as <level unique
                ' name>.[<property name>], separated by commas, so properties Color and Size give
                ' two bracketed entries. Naming them here asks the server to return their values
                ' with each row, so the loop further down can copy them without another query.
                For i = 0 To StartMember.ParentLevel.NextLevel.LevelProperties.Count - 1

                    If Not searchMDXmemberProperties = "" Then
                        searchMDXmemberProperties &= "," & vbCrLf
                    End If

                    searchMDXmemberProperties &= StartMember.ParentLevel.NextLevel.UniqueName & ".[" & StartMember.ParentLevel.NextLevel.LevelProperties(i).Name & "]"

                Next
                ' to optimize performance
                If Not searchMDXmemberProperties = "" Then
                    ' DIMENSION PROPERTIES is written only when at least one name was collected,
                    ' because the clause cannot stand empty before ON AXIS(1).
                    SearchMdx &= "DIMENSION PROPERTIES" & vbCrLf
                    ' to reduce sql temp storage particular in Oracle reduces amount
                    ' of intermediate data and reducing data transfer
                    SearchMdx &= searchMDXmemberProperties & vbCrLf
                End If

            End If

            ' The rows go on axis 1 because axis 0 already holds the empty set; the reading loop
            ' therefore uses Axes(1).
            SearchMdx &= "ON AXIS(1)" & vbCrLf
            SearchMdx &= "FROM" & vbCrLf
            SearchMdx &= NormalizedCubeName & vbCrLf

            ' The finished text goes to Debug output, which only debug builds keep. It also goes
            ' into the shared SearchMDXmemberSearch before execution, so it is available even if
            ' ExecuteMDX throws.
            Debug.WriteLine(SearchMdx)
            SearchMDXmemberSearch = SearchMdx
            'Execute the code
            Dim MemberSearchResult As CellSet
            ' Overload resolution picks the ExecuteMDX that takes MemberSearchConditions, which
            ' runs the text on the cube of the first condition's StartMember.
            MemberSearchResult = ExecuteMDX(SearchMdx, SearchConditions)
            ' Stores the same text again after execution; the value is the same in both
            ' assignments.
            SearchMDXmemberSearch = SearchMdx
            ' A Nothing cell set skips the loop and yields the empty container, the same result as
            ' a query that matched nothing.
            If Not MemberSearchResult Is Nothing Then

                'First, iterate through the columns of the CellSet
                For i = 0 To MemberSearchResult.Axes(1).Positions.Count - 1

                    Dim ChildrenCollection As MemberCollection
                    ' Every member of every position on axis 1 is copied, in the order the server
                    ' returned them.
                    ChildrenCollection = MemberSearchResult.Axes(1).Positions(i).Members

                    'Then, iterate through the elements of the collection in each
                    'position
                    Dim loopCounter As Integer
                    ' Each ADOMD member becomes exactly one Member, and all of them are added to
                    ' the one result collection.
                    For loopCounter = 0 To ChildrenCollection.Count - 1

                        'Create a member object based on the information returned
                        'in the CellSet
                        Dim ADOMDMember As Microsoft.AnalysisServices.AdomdClient.Member
                        ADOMDMember = ChildrenCollection.Item(loopCounter)
                        Dim MyMember As Member

                        'Consider the case that the SearchConditions Member is
                        'a MeasureMember which Level is the NonLeafDataLevel.
                        ' In this case we also have to take the NonLeafDataLevel
                        ' in to consideration for the searchResult
                        If StartMember.Level.ServerType = OlapServerType.ORACLE Then
                            ' For an Oracle server, the Member is built from the start member's
                            ' Level and gets only its UniqueName here. Every other server builds
                            ' it from StartMember.ParentLevel.NextLevel together with the ADOMD
                            ' member.
                            MyMember = New Member(StartMember.Level)
                            MyMember.UniqueName = ADOMDMember.UniqueName
                        Else
                            MyMember = New Member(StartMember.ParentLevel.NextLevel, ADOMDMember)
                        End If

                        MyMember.OlapType = OlapType.Member

                        ' These assignments run on both branches and overwrite any Name,
                        ' UniqueName, caption or child count that a constructor set.
                        MyMember.Name = ADOMDMember.Name
                        MyMember.UniqueName = ADOMDMember.UniqueName
                        MyMember.MemberCaption = ADOMDMember.Caption
                        ' CInt narrows the Long ChildCount. A count above Integer.MaxValue throws
                        ' OverflowException, and Search then returns Nothing.
                        MyMember.MemberChildrenCardinality = CInt(ADOMDMember.ChildCount)

                        ' A member is flagged as the default when its unique name equals the
                        ' hierarchy's DefaultMember text exactly.
                        If MyMember.UniqueName = StartMember.Heirarchy.DefaultMember Then
                            MyMember.MemberDefault = True
                        Else
                            MyMember.MemberDefault = False
                        End If

                        'Add the member properties
                        If StartMember.ParentLevel.NextLevel.LevelProperties.Count > 0 AndAlso Not ADOMDMember.MemberProperties Is Nothing AndAlso ADOMDMember.MemberProperties.Count > 0 AndAlso SearchConditions(0).IncludesMemberProperties Then
                            'Always treat member properties as custom member properties
                            'except for the default member properties
                            'an maintain a custom property list for every single member

                            Dim ADOMDMemberProperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty
                            Dim SearchMemberProperty As MemberProperty

                            ' Properties are copied only when the level below the parent level
                            ' defines some, the ADOMD member carries some, and the first condition
                            ' asks for member properties. Each returned property whose UniqueName
                            ' is found by ItemByUniqueName among the level properties becomes a
                            ' custom property of the member; the others are skipped.
                            For Each ADOMDMemberProperty In ADOMDMember.MemberProperties

                                If StartMember.ParentLevel.NextLevel.LevelProperties.ItemByUniqueName(ADOMDMemberProperty.UniqueName) Is Nothing = False Then
                                    SearchMemberProperty = New MemberProperty(MyMember)
                                    SearchMemberProperty.Name = ADOMDMemberProperty.Name
                                    SearchMemberProperty.UniqueName = ADOMDMemberProperty.UniqueName

                                    ' --> performance upgrade --------------------------------------
                                    ' Assign all property values 
                                    If (ADOMDMemberProperty.Value Is Nothing) = False Then SearchMemberProperty.Value = ADOMDMemberProperty.Value
                                    ' A value is set only when the server returned one, so a
                                    ' missing value keeps whatever a new MemberProperty starts
                                    ' with.
                                    MyMember.AddCustomMemberProperty(SearchMemberProperty)
                                End If

                            Next

                        End If

                        'Add the member to the member collection
                        MyMembers.Add(MyMember)

                    Next loopCounter

                Next i

            End If

            'Return the search result
            FinalResult = MyMembers

        Catch ex As Exception

            'Return NULL to indicate that an error occurred
            FinalResult = Nothing

        End Try

' Both the normal path and the invalid-conditions GoTo end here. FinalResult is then the empty
' container, the filled container, or Nothing after an exception.
GET_OUT:

        Return FinalResult

    End Function

    'Search for members using a MemberSearchConditions object
    Public Shared Function DistinctSearch(ByRef SearchConditions As MemberSearchConditions) As Members

        ' DistinctSearch builds the same Filter and TopCount expression as SearchMdx, wraps it in
        ' Distinct, puts it on axis 0, and then reads the members much as Search does. It does not
        ' fold case, does not split "||" values and requests no DIMENSION PROPERTIES. Instead it
        ' calls FetchAllProperties for each member and reads fixed positions of MemberProperties;
        ' lPropertiesOffset stays 0, so positions 18 to 21 are read.
        Dim lPropertiesOffset As Integer = 0

        Try

            'Get the start member for the search and create container
            'for the search results
            Dim StartMember As Member = SearchConditions(0).StartMember
            ' The result collection is created on StartMember.Level. Invalid conditions return it
            ' empty without a query, and any later exception returns Nothing instead.
            Dim MyMembers As New Members(StartMember.Level, Nothing)

            'Check the selection conditions, in case they aren't complete
            If (Not (SearchConditions.IsValid)) Then
                DistinctSearch = MyMembers
                Exit Function
            End If

            'Get the MAXIMUM value of the MaxCount property in the 
            'search condition collection
            ' -->if only one MaxCount with valid value, use this one
            ' -->if several MaxCounts with valid values, use the biggest one
            Dim i As Integer
            Dim lEnumScan As Integer
            Dim lEnumProp As Integer

            ' The same rule as in Search applies: the largest positive MaxCount is used, and if
            ' every condition has 0 or a negative value, the line after the loop sets 2147483646.
            Dim MaxCount As Integer = 0
            For lEnumScan = 0 To SearchConditions.Count - 1

                If SearchConditions(lEnumScan).MaxCount > 0 Then
                    If SearchConditions(lEnumScan).MaxCount > MaxCount Then

                        MaxCount = SearchConditions(lEnumScan).MaxCount

                    End If
                Else
                End If

            Next

            'Set the maxcount to a very high value if no maximum was
            'specified and find out if any conditions are of type unlimited
            If MaxCount = 0 Then MaxCount = 2147483646

            ' UnlimitedFilter is True only when no condition has a type other than Unlimited, and
            ' then the Filter wrapper is left out entirely.
            Dim UnlimitedFilter As Boolean = True
            For lEnumScan = 0 To SearchConditions.Count - 1

                If SearchConditions(lEnumScan).ConditionType <> SearchConditionTypeEnum.Unlimited Then
                    UnlimitedFilter = False
                    Exit For
                End If

            Next

            'Generate the MDX code for the search
            Dim NormalizedCubeName As String = NormalizeOlapItemString(StartMember.Cube.Name)
            ' The statement takes this shape: SELECT
            ' Distinct(TopCount(Filter(AddCalculatedMembers(<start>.CHILDREN), <conditions>),
            ' <MaxCount>)) ON AXIS(0) FROM [<cube>]. Distinct removes duplicate tuples from the
            ' TopCount result.
            Dim SearchMdx As String = ""
            SearchMdx &= "SELECT" & vbCrLf
            SearchMdx &= "Distinct" & vbCrLf
            SearchMdx &= "(" & vbCrLf
            SearchMdx &= "TopCount" & vbCrLf
            SearchMdx &= "(" & vbCrLf

            'Generate the MDX code the TopCount _|Filter function 
            If Not UnlimitedFilter Then SearchMdx &= "Filter" & vbCrLf & "(" & vbCrLf

            'Generate the MDX code for the names list
            SearchMdx &= "AddCalculatedMembers" & vbCrLf & "(" & vbCrLf
            SearchMdx &= StartMember.UniqueName & ".CHILDREN"
            SearchMdx &= vbCrLf & ")" & vbCrLf
            Dim bolConditionWritten As Boolean = False

            'Generate the MDX code for the filter list
            '          (a) condition list
            '          (b) member property list
            For lEnumScan = 0 To SearchConditions.Count - 1

                'Do not search for items like "Select All"
                If SearchConditions(lEnumScan).ConditionType <> SearchConditionTypeEnum.Unlimited Then
                    'Generate the MDX code for the condition list
                    ' Only the first written condition follows a comma; a later one with
                    ' OperatorNone is joined with AND.
                    If Not bolConditionWritten Then
                        ' The first written condition gets only the comma that opens Filter's
                        ' second argument; its own OperatorType word, if any, follows from the
                        ' Select below.
                        SearchMdx &= "," & vbCrLf
                    ElseIf SearchConditions(lEnumScan).OperatorType = SearchOperatorTypeEnum.OperatorNone Then
                        ' A later condition with OperatorNone needs an explicit AND so that two
                        ' condition groups do not stand side by side, and the Select then adds
                        ' nothing for it. Conditions Equals (None) followed by Contains (Or)
                        ' produce , (<equals test>) OR (<InStr test>).
                        SearchMdx &= "AND" & vbCrLf
                    End If
                    bolConditionWritten = True
                    ' Operator words are written before the condition's opening parenthesis, so
                    ' AND NOT and OR NOT negate the group that follows.
                    Select Case SearchConditions(lEnumScan).OperatorType
                        Case SearchOperatorTypeEnum.OperatorNone
                        Case SearchOperatorTypeEnum.OperatorAnd
                            SearchMdx &= "AND" & vbCrLf
                        Case SearchOperatorTypeEnum.OperatorOr
                            SearchMdx &= "OR" & vbCrLf
                        Case SearchOperatorTypeEnum.OperatorAndNot
                            SearchMdx &= "AND NOT" & vbCrLf
                        Case SearchOperatorTypeEnum.OperatorOrNot
                            SearchMdx &= "OR NOT" & vbCrLf
                    End Select

                    SearchMdx &= vbCrLf & "(" & vbCrLf

                    ' None of these comparisons is wrapped in LCase, so text is matched by the
                    ' server's own string comparison.
                    Select Case SearchConditions(lEnumScan).ConditionType
                        ' Equals compares <hierarchy>.CurrentMember.<PropertyName> with the
                        ' escaped, quoted SearchValue, for example ...CurrentMember.Name="Berlin".
                        Case SearchConditionTypeEnum.Equals
                            SearchMdx &= StartMember.Heirarchy.UniqueName
                            SearchMdx &= ".CurrentMember."
                            SearchMdx &= SearchConditions(lEnumScan).PropertyName & "="
                            SearchMdx &= """" & EscapeMdxString(SearchConditions(lEnumScan).SearchValue) & """"
                        ' Left with Len(SearchValue) compares the prefix, so "Ber" gives
                        ' Left(<prop>, 3) = "Ber".
                        Case SearchConditionTypeEnum.BeginsWith
                            SearchMdx &= "Left" & vbCrLf
                            SearchMdx &= "(" & vbCrLf
                            SearchMdx &= StartMember.Heirarchy.UniqueName
                            SearchMdx &= ".CurrentMember." & SearchConditions(lEnumScan).PropertyName & ", " & vbCrLf
                            SearchMdx &= Len(SearchConditions(lEnumScan).SearchValue).ToString & vbCrLf
                            SearchMdx &= ")" & vbCrLf
                            SearchMdx &= "=" & vbCrLf
                            SearchMdx &= """" & EscapeMdxString(SearchConditions(lEnumScan).SearchValue) & """" & vbCrLf
                        Case SearchConditionTypeEnum.EndsWith
                            SearchMdx &= "Right" & vbCrLf
                            SearchMdx &= "(" & vbCrLf
                            SearchMdx &= StartMember.Heirarchy.UniqueName
                            SearchMdx &= ".CurrentMember." & SearchConditions(lEnumScan).PropertyName & ", " & vbCrLf
                            SearchMdx &= Len(SearchConditions(lEnumScan).SearchValue).ToString & vbCrLf
                            SearchMdx &= ")" & vbCrLf
                            SearchMdx &= "=" & vbCrLf
                            SearchMdx &= """" & EscapeMdxString(SearchConditions(lEnumScan).SearchValue) & """" & vbCrLf
                        ' Contains passes when InStr finds the value anywhere in the property,
                        ' that is when it returns a position of 1 or more.
                        Case SearchConditionTypeEnum.Contains
                            SearchMdx &= "InStr" & vbCrLf & "(" & vbCrLf
                            SearchMdx &= StartMember.Heirarchy.UniqueName
                            SearchMdx &= ".CurrentMember." & SearchConditions(lEnumScan).PropertyName & ", " & vbCrLf
                            SearchMdx &= """" & EscapeMdxString(SearchConditions(lEnumScan).SearchValue) & """" & vbCrLf
                            SearchMdx &= ")" & vbCrLf
                            SearchMdx &= "> 0" & vbCrLf
                        Case SearchConditionTypeEnum.Smaller
                            SearchMdx &= StartMember.Heirarchy.UniqueName
                            SearchMdx &= ".CurrentMember."
                            SearchMdx &= SearchConditions(lEnumScan).PropertyName & "<"
                            SearchMdx &= """" & EscapeMdxString(SearchConditions(lEnumScan).SearchValue) & """"
                        Case SearchConditionTypeEnum.SmallerOrEqual
                            SearchMdx &= StartMember.Heirarchy.UniqueName
                            SearchMdx &= ".CurrentMember."
                            SearchMdx &= SearchConditions(lEnumScan).PropertyName & "<="
                            SearchMdx &= """" & EscapeMdxString(SearchConditions(lEnumScan).SearchValue) & """"
                        Case SearchConditionTypeEnum.Greater, SearchConditionTypeEnum.GreaterOrEqual
                            SearchMdx &= StartMember.Heirarchy.UniqueName
                            SearchMdx &= ".CurrentMember."
                            SearchMdx &= SearchConditions(lEnumScan).PropertyName & If(SearchConditions(lEnumScan).ConditionType = SearchConditionTypeEnum.GreaterOrEqual, ">=", ">")
                            SearchMdx &= """" & EscapeMdxString(SearchConditions(lEnumScan).SearchValue) & """"
                    End Select
                End If

                ' ------------------------------------------------------------------------
                ' Handle the member property conditions
                ' ------------------------------------------------------------------------
                If SearchConditions(lEnumScan).IncludesMemberProperties Then

                    ' Member property conditions follow the same rules as in Search: each is
                    ' prefixed by an operator word, OperatorNone becomes AND, and the comparison
                    ' uses CurrentMember.Properties("<name>").
                    If SearchConditions(lEnumScan).IsValid Then

                        For lEnumProp = 0 To SearchConditions(lEnumScan).MemberPropertyConditions.Count - 1

                            Dim CurrentMemberPropertySearchCondition As MemberPropertySearchCondition
                            CurrentMemberPropertySearchCondition = SearchConditions(lEnumScan).MemberPropertyConditions.Item(lEnumProp)

                            'Handle the OperatorType of the specific property condition
                            Select Case CurrentMemberPropertySearchCondition.OperatorType
                                ' OperatorNone and OperatorAnd both write AND, so a property
                                ' condition is joined to the condition before it even when no
                                ' operator was chosen.
                                Case SearchOperatorTypeEnum.OperatorNone
                                    SearchMdx &= "AND" & vbCrLf
                                Case SearchOperatorTypeEnum.OperatorAnd
                                    SearchMdx &= "AND" & vbCrLf
                                Case SearchOperatorTypeEnum.OperatorOr
                                    SearchMdx &= "OR" & vbCrLf
                                Case SearchOperatorTypeEnum.OperatorAndNot
                                    SearchMdx &= "AND NOT" & vbCrLf
                                Case SearchOperatorTypeEnum.OperatorOrNot
                                    SearchMdx &= "OR NOT" & vbCrLf
                            End Select

                            Select Case CurrentMemberPropertySearchCondition.ConditionType
                                Case SearchConditionTypeEnum.Equals
                                    SearchMdx &= StartMember.Heirarchy.UniqueName
                                    SearchMdx &= ".CurrentMember." & "Properties"
                                    SearchMdx &= "("
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    SearchMdx &= ")"
                                    SearchMdx &= "="
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.BeginsWith
                                    SearchMdx &= "Left" & vbCrLf
                                    SearchMdx &= "(" & vbCrLf
                                    SearchMdx &= StartMember.Heirarchy.UniqueName
                                    SearchMdx &= ".CurrentMember." & "Properties"
                                    SearchMdx &= "("
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    SearchMdx &= ")"
                                    SearchMdx &= ","
                                    SearchMdx &= Len(CurrentMemberPropertySearchCondition.SearchValue).ToString & vbCrLf
                                    SearchMdx &= ")" & vbCrLf
                                    SearchMdx &= "=" & vbCrLf
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.EndsWith
                                    SearchMdx &= "Right" & vbCrLf
                                    SearchMdx &= "(" & vbCrLf
                                    SearchMdx &= StartMember.Heirarchy.UniqueName
                                    SearchMdx &= ".CurrentMember." & "Properties"
                                    SearchMdx &= "("
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    SearchMdx &= ")"
                                    SearchMdx &= ","
                                    SearchMdx &= Len(CurrentMemberPropertySearchCondition.SearchValue).ToString & vbCrLf
                                    SearchMdx &= ")" & vbCrLf
                                    SearchMdx &= "=" & vbCrLf
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.Contains
                                    SearchMdx &= "InStr" & vbCrLf
                                    SearchMdx &= "(" & vbCrLf
                                    SearchMdx &= StartMember.Heirarchy.UniqueName
                                    SearchMdx &= ".CurrentMember." & "Properties"
                                    SearchMdx &= "("
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    SearchMdx &= ")"
                                    SearchMdx &= ","
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue.ToString) & """" & vbCrLf
                                    SearchMdx &= ")" & vbCrLf
                                    SearchMdx &= "> 0" & vbCrLf

                                Case SearchConditionTypeEnum.Smaller
                                    SearchMdx &= StartMember.Heirarchy.UniqueName
                                    SearchMdx &= ".CurrentMember." & "Properties"
                                    SearchMdx &= "("
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    SearchMdx &= ")"
                                    SearchMdx &= "<"
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.SmallerOrEqual
                                    SearchMdx &= StartMember.Heirarchy.UniqueName
                                    SearchMdx &= ".CurrentMember." & "Properties"
                                    SearchMdx &= "("
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    SearchMdx &= ")"
                                    SearchMdx &= "<="
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.Greater, SearchConditionTypeEnum.GreaterOrEqual
                                    SearchMdx &= StartMember.Heirarchy.UniqueName
                                    SearchMdx &= ".CurrentMember." & "Properties"
                                    SearchMdx &= "("
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    SearchMdx &= ")"
                                    SearchMdx &= If(CurrentMemberPropertySearchCondition.ConditionType = SearchConditionTypeEnum.GreaterOrEqual, ">=", ">")
                                    SearchMdx &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue) & """" & vbCrLf

                            End Select

                        Next
                    End If
                End If


                'Write the trailer of the condition
                If SearchConditions(lEnumScan).ConditionType <> SearchConditionTypeEnum.Unlimited Then SearchMdx &= vbCrLf & ")" & vbCrLf

            Next


            ' Closes Filter under the same test that opened it.
            If Not UnlimitedFilter Then SearchMdx &= ")" & vbCrLf

            ' The comma and MaxCount complete TopCount, and the next parenthesis closes it.
            SearchMdx &= "," & vbCrLf
            SearchMdx &= MaxCount.ToString & vbCrLf
            SearchMdx &= ")" & vbCrLf

            ' This extra parenthesis closes Distinct, which Search does not use.
            SearchMdx &= ")" & vbCrLf
            ' The rows go on axis 0 here and no empty axis comes first, so the reading loop below
            ' uses Axes(0).
            SearchMdx &= "ON AXIS(0)" & vbCrLf
            SearchMdx &= "FROM" & vbCrLf
            SearchMdx &= NormalizedCubeName & vbCrLf

            'Exectue the code
            Dim MemberSearchResult As CellSet
            ' The MemberSearchConditions overload runs the text on the cube of the first
            ' condition's StartMember.
            MemberSearchResult = ExecuteMDX(SearchMdx, SearchConditions)
            If Not MemberSearchResult Is Nothing Then

                'First, iterate through the columns of the CellSet
                For lEnumScan = 0 To MemberSearchResult.Axes(0).Positions.Count - 1

                    Dim ChildrenCollection As MemberCollection
                    ' Every member of each position on axis 0 is turned into a Member and added in
                    ' server order.
                    ChildrenCollection = MemberSearchResult.Axes(0).Positions(lEnumScan).Members

                    'Then, iterate through the elements of the collection in each
                    'position
                    For lEnumProp = 0 To ChildrenCollection.Count - 1

                        'Create a member object based on the information returned
                        'in the CellSet
                        Dim ADOMDMember As Microsoft.AnalysisServices.AdomdClient.Member
                        ADOMDMember = ChildrenCollection.Item(lEnumProp)
                        Dim MyMember As Member

                        ' Oracle members get only their UniqueName from this branch. For other
                        ' servers the Member is built on StartMember.Level, whereas Search uses
                        ' StartMember.ParentLevel.NextLevel.
                        If StartMember.Level.ServerType = OlapServerType.ORACLE Then
                            MyMember = New Member(StartMember.Level)
                            MyMember.UniqueName = ADOMDMember.UniqueName
                        Else
                            MyMember = New Member(StartMember.Level, ADOMDMember)
                        End If

                        MyMember.OlapType = OlapType.Member

                        MyMember.Name = ADOMDMember.Name
                        MyMember.UniqueName = ADOMDMember.UniqueName
                        MyMember.MemberCaption = ADOMDMember.Caption
                        ' As in Search, CInt narrows ChildCount, and an overflow makes
                        ' DistinctSearch return Nothing.
                        MyMember.MemberChildrenCardinality = CInt(ADOMDMember.ChildCount)

                        If MyMember.UniqueName = StartMember.Heirarchy.DefaultMember Then
                            MyMember.MemberDefault = True
                        Else
                            MyMember.MemberDefault = False
                        End If

                        Try

                            ' FetchAllProperties asks the server for the member's full property
                            ' list before the fixed positions are read. Any failure in this block,
                            ' such as a position past the end of the collection, is swallowed; the
                            ' fields keep what was set so far, and the member is still added.
                            ADOMDMember.FetchAllProperties()

                            ' Position 18 feeds MemberExpression: the value is passed through
                            ' CommonRoutines.OptimizeMdxCommand and then stripped of CR LF pairs.
                            ' A DBNull value leaves the field untouched.
                            If Not IsDBNull(ADOMDMember.MemberProperties(lPropertiesOffset + 18).Value) Then MyMember.MemberExpression =
                                    Replace(CommonRoutines.OptimizeMdxCommand(ADOMDMember.MemberProperties(lPropertiesOffset + 18).Value), vbCrLf, "")

                            ' Normalises a missing expression to an empty string, so later readers
                            ' of MemberExpression get text rather than Nothing.
                            If MyMember.MemberExpression Is Nothing Then MyMember.MemberExpression = ""

                            ' Positions 19, 20 and 21 feed MemberKey, MemberIsPlaceholder and
                            ' MemberIsData. CBool throws on values it cannot convert, and the
                            ' Catch below then skips the remaining fields.
                            If Not IsDBNull(ADOMDMember.MemberProperties(lPropertiesOffset + 19).Value) Then MyMember.MemberKey = ADOMDMember.MemberProperties(lPropertiesOffset + 19).Value

                            If Not IsDBNull(ADOMDMember.MemberProperties(lPropertiesOffset + 20).Value) Then MyMember.MemberIsPlaceholder = CBool(ADOMDMember.MemberProperties(lPropertiesOffset + 20).Value)

                            If Not IsDBNull(ADOMDMember.MemberProperties(lPropertiesOffset + 21).Value) Then MyMember.MemberIsData = CBool(ADOMDMember.MemberProperties(lPropertiesOffset + 21).Value)

                        Catch ex As Exception
                        End Try

                        'Add the member properties
                        If StartMember.ParentLevel.NextLevel.LevelProperties.Count > 0 Then

                            'Always treat member properties as custom member properties
                            'except for the default member properties

                            Dim ADOMDMemberProperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty
                            Dim SearchMemberProperty As MemberProperty

                            ' Unlike Search, this copy does not check IncludesMemberProperties.
                            ' For each property of StartMember.ParentLevel.NextLevel, the expected
                            ' unique name <level unique name>.[<name>] is built and looked up
                            ' among the member's MemberProperties.
                            For i = 0 To StartMember.ParentLevel.NextLevel.LevelProperties.Count - 1

                                SearchMemberProperty = New MemberProperty(MyMember)

                                Dim sSearchMemberPropertyUniqueName As String = ""

                                sSearchMemberPropertyUniqueName = StartMember.ParentLevel.NextLevel.UniqueName & "."
                                sSearchMemberPropertyUniqueName &= "[" & StartMember.ParentLevel.NextLevel.LevelProperties(i).Name & "]"
                                SearchMemberProperty.UniqueName = sSearchMemberPropertyUniqueName

                                ' A member with no MemberProperties, or an empty list, gets no
                                ' custom property for this level property.
                                If ADOMDMember.MemberProperties Is Nothing = False Then
                                    If ADOMDMember.MemberProperties.Count > 0 Then

                                        For Each ADOMDMemberProperty In ADOMDMember.MemberProperties

                                            ' String.Equals compares the names exactly and
                                            ' case-sensitively, so the server must return the
                                            ' unique name in the same spelling the level property
                                            ' gives.
                                            If ADOMDMemberProperty.UniqueName.Equals(sSearchMemberPropertyUniqueName) Then
                                                Try

                                                    Dim sPropertyName As String = ""
                                                    Dim iInStrRev As Integer

                                                    ' The display name is cut after the last "].[". In
                                                    ' "[Product].[Color]" the match starts at position
                                                    ' 9, Mid from position 12 gives "Color]", and
                                                    ' removing "]" leaves "Color".
                                                    iInStrRev = InStrRev(ADOMDMemberProperty.Name, "].[")

                                                    If iInStrRev > 0 Then
                                                        sPropertyName = Mid(ADOMDMemberProperty.Name, iInStrRev + Len("].["))
                                                    Else
                                                        ' A name without "].[", such as "[Color]", simply
                                                        ' loses its brackets here and in the next line.
                                                        sPropertyName = Replace(ADOMDMemberProperty.Name, "[", "")
                                                    End If

                                                    sPropertyName = Replace(sPropertyName, "]", "")

                                                    SearchMemberProperty.Name = sPropertyName
                                                    SearchMemberProperty.Value = ADOMDMemberProperty.Value
                                                    ' Only a matching property is added, so a level
                                                    ' property the server did not return leaves no
                                                    ' entry.
                                                    MyMember.AddCustomMemberProperty(SearchMemberProperty)

                                                Catch myError As Exception
                                                End Try
                                            End If

                                        Next

                                    End If
                                End If

                            Next

                        End If

                        'Add the member to the member collection
                        MyMembers.Add(MyMember)

                    Next
                Next

            End If

            'Return the search result
            DistinctSearch = MyMembers

        Catch ex As Exception

            'Return NULL to indicate that an error occurred
            DistinctSearch = Nothing

        End Try

    End Function


    'Return custom member properties of a member  
    Public Shared Function GetAllMemberProperties(ByVal Member As Member) As MemberProperties

        ' GetAllMemberProperties selects the single member on axis 0 without a PROPERTIES clause
        ' and fills a new collection in three independent steps. First, positions 18 to 21 are
        ' written onto the Member argument itself. Second, level properties of Member.ParentLevel
        ' that come back in MemberProperties are added by unique name. Third, every entry of the
        ' ADOMD member's Properties is added with the member's caption. Each step has its own
        ' Catch, so a failing step does not stop the next one.
        Dim i As Integer
        Dim NormalizedCubeName As String
        Dim MDXsearchMemberProperties As String

        Dim lPropertiesOffset As Integer = 0
        Dim sMDXCommand As String = ""
        ' The collection is created before any query, so every path that does not reach the outer
        ' Catch returns it, possibly empty.
        Dim myCreatedMemberProperties As New MemberProperties(Member)
        Dim myNewMemberProperty As MemberProperty
        Dim MemberPropertiesCellSet As CellSet
        Dim ADOMDMember As Microsoft.AnalysisServices.AdomdClient.Member = Nothing

        Dim iPos As Integer
        Dim sMemberPropertyName As String
        Dim sMemberPropertyValue As String
        Dim sMemberPropertyUniqueName As String

        ' This line and the query text built below run before the Try, so a Member or Cube of
        ' Nothing throws to the caller instead of producing a Nothing result.
        NormalizedCubeName = NormalizeOlapItemString(Member.Cube.Name)

        'Members parent name, key, Captions
        sMDXCommand &= "SELECT" & vbCrLf
        sMDXCommand &= "{" & vbCrLf
        ' The member's UniqueName is written as is inside braces, so the set holds exactly that
        ' member.
        sMDXCommand &= Member.UniqueName & vbCrLf
        sMDXCommand &= "}" & vbCrLf

        ' enhancement for oracle member_expression
        sMDXCommand &= "ON AXIS(0)" & vbCrLf
        sMDXCommand &= "FROM" & vbCrLf
        ' don't add dimension properties here because it have been created before
        sMDXCommand &= NormalizedCubeName & vbCrLf

        Try
            ' The Member overload of ExecuteMDX runs the text on Member.Cube. A Nothing cell set
            ' skips all three steps and returns the empty collection.
            MemberPropertiesCellSet = ExecuteMDX(sMDXCommand, Member)

            ' if get member and member properties correctly
            If Not MemberPropertiesCellSet Is Nothing Then
                ' iterate through column
                Try
                    ' The first member of the first position is the selected member itself. If
                    ' there is no position, the index throws, ADOMDMember stays Nothing, and the
                    ' two following steps then fail inside their own Catch blocks, which leaves
                    ' the collection empty.
                    ADOMDMember = MemberPropertiesCellSet.Axes(0).Positions(0).Members(0)
                    'Always treat member properties as custom member properties
                    'except for the default member properties
                    If ADOMDMember.MemberProperties.Count > 0 Then
                        ' Backward compatible solution for ESS 2.x

                        If Not IsDBNull(ADOMDMember.MemberProperties(lPropertiesOffset + 18).Value) Then Member.MemberExpression =
                            Replace(CommonRoutines.OptimizeMdxCommand(ADOMDMember.MemberProperties(lPropertiesOffset + 18).Value), vbCrLf, "")

                        ' As in DistinctSearch, a missing expression becomes an empty string, here
                        ' on the Member that was passed in.
                        If Member.MemberExpression Is Nothing Then Member.MemberExpression = ""

                        If Not IsDBNull(ADOMDMember.MemberProperties(lPropertiesOffset + 19).Value) Then Member.MemberKey = ADOMDMember.MemberProperties(lPropertiesOffset + 19).Value

                        If Not IsDBNull(ADOMDMember.MemberProperties(lPropertiesOffset + 20).Value) Then Member.MemberIsPlaceholder = CBool(ADOMDMember.MemberProperties(lPropertiesOffset + 20).Value)

                        If Not IsDBNull(ADOMDMember.MemberProperties(lPropertiesOffset + 21).Value) Then Member.MemberIsData = CBool(ADOMDMember.MemberProperties(lPropertiesOffset + 21).Value)

                    End If
                Catch ex As Exception
                    sMemberPropertyValue = ""
                End Try

                ' The second step uses Member.ParentLevel itself, whereas the search functions
                ' take their level properties from ParentLevel.NextLevel.
                Try

                    ' will add new level property --> uniquename, name, value
                    If Member.ParentLevel.LevelProperties.Count > 0 Then

                        'Always treat member properties as custom member properties
                        'except for the default member properties
                        Dim ADOMDMemberProperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty
                        For i = 0 To Member.ParentLevel.LevelProperties.Count - 1

                            myNewMemberProperty = New MemberProperty(Member)

                            sMemberPropertyUniqueName = ""
                            ' The expected unique name is <parent level unique name>.[<property
                            ' name>], and it must match the returned property's UniqueName
                            ' exactly.
                            sMemberPropertyUniqueName &= Member.ParentLevel.UniqueName & "."
                            sMemberPropertyUniqueName &= "[" & Member.ParentLevel.LevelProperties(i).Name & "]"
                            ' assign set property unique name
                            myNewMemberProperty.UniqueName = sMemberPropertyUniqueName

                            '-----------------------------------------
                            ' check if property exist
                            If ADOMDMember.MemberProperties Is Nothing = False Then
                                If ADOMDMember.MemberProperties.Count > 0 Then
                                    For Each ADOMDMemberProperty In ADOMDMember.MemberProperties

                                        If ADOMDMemberProperty.UniqueName.Equals(sMemberPropertyUniqueName) Then
                                            Try

                                                sMemberPropertyName = ""

                                                ' The same trimming as in DistinctSearch applies:
                                                ' text after the last "].[" with brackets removed,
                                                ' so "[Product].[Color]" becomes "Color".
                                                iPos = InStrRev(ADOMDMemberProperty.Name, "].[")

                                                If iPos > 0 Then
                                                    sMemberPropertyName = Mid(ADOMDMemberProperty.Name, iPos + Len("].["))
                                                Else
                                                    sMemberPropertyName = Replace(ADOMDMemberProperty.Name, "[", "")
                                                End If

                                                sMemberPropertyName = Replace(sMemberPropertyName, "]", "")

                                                myNewMemberProperty.Name = sMemberPropertyName
                                                ' The value is copied as is, DBNull included,
                                                ' whereas the third step skips DBNull values.
                                                myNewMemberProperty.Value = ADOMDMemberProperty.Value

                                                ' add property
                                                myCreatedMemberProperties.Add(myNewMemberProperty)

                                            Catch err As Exception
                                            End Try
                                        End If

                                    Next
                                End If

                            End If

                            '-----------------------------------------
                        Next

                    End If

                Catch err As Exception
                End Try

                Try

                    ' will add member property --> caption, name, value
                    If ADOMDMember.Properties.Count > 0 Then

                        ' Every entry of the ADOMD member's Properties collection is turned into a
                        ' MemberProperty, with no filtering by level.
                        For i = 0 To ADOMDMember.Properties.Count - 1

                            myNewMemberProperty = New MemberProperty(Member)
                            ' Each of these properties gets the member's Caption, not a caption of
                            ' its own.
                            myNewMemberProperty.Caption = ADOMDMember.Caption
                            ' assign set property real name (not displayName !)
                            ' get just name property without level name
                            ' like Level0_level1_levelProperty -> levelProperty
                            iPos = InStrRev(ADOMDMember.Properties.Item(i).Name, "].[")

                            If iPos > 0 Then
                                sMemberPropertyName = Mid(ADOMDMember.Properties.Item(i).Name, iPos + Len("].["))
                            Else
                                sMemberPropertyName = Replace(ADOMDMember.Properties.Item(i).Name, "[", "")
                            End If
                            sMemberPropertyName = Replace(sMemberPropertyName, "]", "")
                            myNewMemberProperty.Name = sMemberPropertyName

                            ' DBNull values are skipped, which leaves Value at what a new
                            ' MemberProperty starts with.
                            If Not IsDBNull(ADOMDMember.Properties.Item(i).Value) Then myNewMemberProperty.Value = ADOMDMember.Properties.Item(i).Value

                            ' add property
                            myCreatedMemberProperties.Add(myNewMemberProperty)

                        Next

                    End If

                Catch err As Exception
                End Try

            End If

            ' return member properties
            GetAllMemberProperties = myCreatedMemberProperties

        Catch ex As Exception
            'Return NULL to indicate that an error occurred
            GetAllMemberProperties = Nothing
        End Try

    End Function

    'Return standard member properties of a member 
    Public Shared Function GetStandardMemberProperties(ByVal Member As Member) As MemberProperties

        ' GetStandardMemberProperties runs the same one-member query, calls FetchAllProperties,
        ' and copies every entry of ADOMDMember.Properties with its name cut to the part after the
        ' last "].[" and stripped of brackets. It neither changes the Member argument nor looks at
        ' level properties. A Nothing cell set gives an empty collection; a missing position or
        ' any other exception gives Nothing.
        Dim ADOMDMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim NormalizedCubeName As String
        Dim MDXsearchMemberProperties As String

        Dim i As Integer

        Dim sMDXCommand As String = ""
        Dim myNewMemberProperty As MemberProperty
        Dim MemberPropertiesCellSet As CellSet

        Dim iPos As Integer
        Dim sMemberPropertyName As String

        Try
            ' This local collection has the same name as the shared GetAllMemberProperties
            ' function and hides it within this method; it is the value that gets returned.
            Dim GetAllMemberProperties As New MemberProperties(Member)

            NormalizedCubeName = NormalizeOlapItemString(Member.Cube.Name)

            ' No PROPERTIES clause is written, so the member comes back with only what the server
            ' sends by default until FetchAllProperties is called.
            sMDXCommand &= "SELECT" & vbCrLf
            sMDXCommand &= "{" & vbCrLf
            sMDXCommand &= Member.UniqueName & vbCrLf
            sMDXCommand &= "}" & vbCrLf
            sMDXCommand &= "ON AXIS(0)" & vbCrLf
            sMDXCommand &= "FROM" & vbCrLf
            sMDXCommand &= NormalizedCubeName & vbCrLf

            ' The Member overload of ExecuteMDX runs the text on Member.Cube.
            MemberPropertiesCellSet = ExecuteMDX(sMDXCommand, Member)
            ' if get member and member properties correctly
            If Not MemberPropertiesCellSet Is Nothing Then
                ' iterate through column
                ADOMDMember = MemberPropertiesCellSet.Axes(0).Positions(0).Members(0)
                ' Performance fix
                ADOMDMember.FetchAllProperties()

                If ADOMDMember.Properties.Count > 0 Then
                    For i = 0 To ADOMDMember.Properties.Count - 1

                        Dim myADOMDMemberProperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty
                        myNewMemberProperty = New MemberProperty(Member)

                        ' assign set property real name (not displayName !)
                        ' get just name property without level name
                        ' like Level0_level1_levelProperty -> levelProperty
                        iPos = InStrRev(ADOMDMember.Properties.Item(i).Name, "].[")
                        If iPos > 0 Then
                            sMemberPropertyName = Mid(ADOMDMember.Properties.Item(i).Name, iPos + Len("].["))
                        Else
                            sMemberPropertyName = Replace(ADOMDMember.Properties.Item(i).Name, "[", "")
                        End If
                        sMemberPropertyName = Replace(sMemberPropertyName, "]", "")
                        myNewMemberProperty.Name = sMemberPropertyName

                        ' A DBNull value leaves the property's Value unset, but the property is
                        ' still added with its name.
                        If Not IsDBNull(ADOMDMember.Properties.Item(i).Value) Then
                            myNewMemberProperty.Value = ADOMDMember.Properties.Item(i).Value
                        End If

                        ' Properties are added in the order the server returns them, with no check
                        ' for duplicate names.
                        GetAllMemberProperties.Add(myNewMemberProperty)

                    Next

                End If

            End If

            'Return member properties
            GetStandardMemberProperties = GetAllMemberProperties

        Catch ex As Exception
            'Return NULL to indicate that an error occurred
            GetStandardMemberProperties = Nothing
        End Try

    End Function

    'Return custom member properties of a member 
    Public Shared Function GetCustomMemberProperties(ByVal Member As Member) As MemberProperties
        ' GetCustomMemberProperties asks for the member with a PROPERTIES clause that names every
        ' property of Member.ParentLevel. After FetchAllProperties it copies every entry of
        ' ADOMDMember.Properties, trimming names in the same way as GetStandardMemberProperties.
        ' Unlike GetCustomMemberPropertiesForPropertyDialog, it reads Properties rather than
        ' MemberProperties. A Nothing cell set gives an empty collection, and an exception gives
        ' Nothing.
        Dim MyMemberProperty As MemberProperty
        Dim ADOMDMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim NormalizedCubeName As String
        Dim MDXsearchMemberProperties As String

        ' necessary for member properties list
        Dim i As Integer
        Dim myNewMemberProperty As MemberProperty
        Dim MemberPropertiesCellSet As CellSet
        Dim sMDXCommand As String = ""

        Dim iPos As Integer
        Dim sMemberPropertyName As String

        Try
            Dim GetAllMemberProperties As New MemberProperties(Member)

            NormalizedCubeName = NormalizeOlapItemString(Member.Cube.Name)

            sMDXCommand &= "SELECT" & vbCrLf
            sMDXCommand &= "{" & vbCrLf
            sMDXCommand &= Member.UniqueName & vbCrLf
            sMDXCommand &= "}" & vbCrLf
            ' With level properties Color and Size, the clause reads PROPERTIES <level>.[Color],
            ' <level>.[Size], and the last name ends with a line break instead of a comma.
            sMDXCommand &= "PROPERTIES" & vbCrLf

            ' enhancement for oracle member_expression
            ' --> added parameter linked to date 
            ' done in getmamberproperties
            If Member.ParentLevel.LevelProperties.Count > 0 Then
                For i = 0 To Member.ParentLevel.LevelProperties.Count - 1

                    'Always treat member properties as custom member properties
                    'except for the default member properties
                    If i < Member.ParentLevel.LevelProperties.Count - 1 Then
                        ' Every name except the last gets a trailing comma, which keeps the list
                        ' valid before ON AXIS(0).
                        sMDXCommand &= Member.ParentLevel.UniqueName & "."
                        sMDXCommand &= "[" & Member.ParentLevel.LevelProperties(i).Name & "]"
                        sMDXCommand &= "," & vbCrLf
                    Else
                        sMDXCommand &= Member.ParentLevel.UniqueName & "."
                        sMDXCommand &= "[" & Member.ParentLevel.LevelProperties(i).Name & "]" & vbCrLf
                    End If

                Next
            End If
            ' it's read all property
            sMDXCommand &= "ON AXIS(0)" & vbCrLf
            sMDXCommand &= "FROM" & vbCrLf
            sMDXCommand &= NormalizedCubeName & vbCrLf

            ' The Member overload of ExecuteMDX runs the query on Member.Cube.
            MemberPropertiesCellSet = ExecuteMDX(sMDXCommand, Member)
            ' if get member and member properties correctly
            If Not MemberPropertiesCellSet Is Nothing Then

                ' iterate through column
                ADOMDMember = MemberPropertiesCellSet.Axes(0).Positions(0).Members(0)
                ' FetchAllProperties loads the full list before Properties is read, so the result
                ' can hold more than the properties named in the clause.
                ADOMDMember.FetchAllProperties()

                If ADOMDMember.Properties.Count > 0 Then
                    For i = 0 To ADOMDMember.Properties.Count - 1

                        Dim myADOMDMemberProperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty
                        myNewMemberProperty = New MemberProperty(Member)

                        ' assign set property real name (not displayName !)
                        ' get just name property without level name
                        ' like Level0_level1_levelProperty -> levelProperty
                        iPos = InStrRev(ADOMDMember.Properties.Item(i).Name, "].[")
                        If iPos > 0 Then
                            sMemberPropertyName = Mid(ADOMDMember.Properties.Item(i).Name, iPos + Len("].["))
                        Else
                            sMemberPropertyName = Replace(ADOMDMember.Properties.Item(i).Name, "[", "")
                        End If
                        sMemberPropertyName = Replace(sMemberPropertyName, "]", "")
                        myNewMemberProperty.Name = sMemberPropertyName

                        ' DBNull values are skipped, so such a property is added with a name but
                        ' no value.
                        If Not IsDBNull(ADOMDMember.Properties.Item(i).Value) Then
                            myNewMemberProperty.Value = ADOMDMember.Properties.Item(i).Value
                        End If

                        GetAllMemberProperties.Add(myNewMemberProperty)

                    Next

                End If

            End If

            'Return member properties
            GetCustomMemberProperties = GetAllMemberProperties

        Catch ex As Exception
            'Return NULL to indicate that an error occurred
            GetCustomMemberProperties = Nothing
        End Try

    End Function

    'Return custom member properties of a member 
    Public Shared Function GetCustomMemberPropertiesForPropertyDialog(ByVal Member As Member) As MemberProperties
        ' GetCustomMemberPropertiesForPropertyDialog sends the same query as
        ' GetCustomMemberProperties, but it does not call FetchAllProperties and reads
        ' ADOMDMember.MemberProperties, so it returns the member properties delivered with the
        ' query result. Names are trimmed after the last "].[" and stripped of brackets. A Nothing
        ' cell set gives an empty collection, and an exception gives Nothing.
        Dim MyMemberProperty As MemberProperty
        Dim ADOMDMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim NormalizedCubeName As String
        Dim MDXsearchMemberProperties As String

        ' necessary for member properties list
        Dim i As Integer
        Dim myNewMemberProperty As MemberProperty
        Dim MemberPropertiesCellSet As CellSet
        Dim sMDXCommand As String = ""

        Dim iPos As Integer
        Dim sMemberPropertyName As String

        Try
            Dim GetAllMemberProperties As New MemberProperties(Member)

            NormalizedCubeName = NormalizeOlapItemString(Member.Cube.Name)

            sMDXCommand &= "SELECT" & vbCrLf
            sMDXCommand &= "{" & vbCrLf
            sMDXCommand &= Member.UniqueName & vbCrLf
            sMDXCommand &= "}" & vbCrLf
            ' The clause lists every property of Member.ParentLevel as <level unique
            ' name>.[<name>], separated by commas, exactly as GetCustomMemberProperties does.
            sMDXCommand &= "PROPERTIES" & vbCrLf

            ' enhancement for oracle member_expression
            ' --> added parameter linked to date 
            ' done in getmamberproperties
            If Member.ParentLevel.LevelProperties.Count > 0 Then
                For i = 0 To Member.ParentLevel.LevelProperties.Count - 1

                    'Always treat member properties as custom member properties
                    'except for the default member properties
                    If i < Member.ParentLevel.LevelProperties.Count - 1 Then
                        sMDXCommand &= Member.ParentLevel.UniqueName & "."
                        sMDXCommand &= "[" & Member.ParentLevel.LevelProperties(i).Name & "]"
                        sMDXCommand &= "," & vbCrLf
                    Else
                        sMDXCommand &= Member.ParentLevel.UniqueName & "."
                        sMDXCommand &= "[" & Member.ParentLevel.LevelProperties(i).Name & "]" & vbCrLf
                    End If

                Next
            End If
            ' it's read all property
            sMDXCommand &= "ON AXIS(0)" & vbCrLf
            sMDXCommand &= "FROM" & vbCrLf
            sMDXCommand &= NormalizedCubeName & vbCrLf

            ' The Member overload of ExecuteMDX runs the query on Member.Cube.
            MemberPropertiesCellSet = ExecuteMDX(sMDXCommand, Member)
            ' if get member and member properties correctly
            If Not MemberPropertiesCellSet Is Nothing Then

                ' iterate through column
                ADOMDMember = MemberPropertiesCellSet.Axes(0).Positions(0).Members(0)

                ' Only the MemberProperties collection is read here; a member with none yields an
                ' empty collection.
                If ADOMDMember.MemberProperties.Count > 0 Then
                    For i = 0 To ADOMDMember.MemberProperties.Count - 1

                        Dim myADOMDMemberProperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty
                        myNewMemberProperty = New MemberProperty(Member)

                        ' assign set property real name (not displayName !)
                        ' get just name property without level name
                        ' like Level0_level1_levelProperty -> levelProperty
                        iPos = InStrRev(ADOMDMember.MemberProperties.Item(i).Name, "].[")
                        If iPos > 0 Then
                            sMemberPropertyName = Mid(ADOMDMember.MemberProperties.Item(i).Name, iPos + Len("].["))
                        Else
                            sMemberPropertyName = Replace(ADOMDMember.MemberProperties.Item(i).Name, "[", "")
                        End If
                        sMemberPropertyName = Replace(sMemberPropertyName, "]", "")
                        myNewMemberProperty.Name = sMemberPropertyName

                        ' DBNull values leave Value unset, while the property is still added.
                        If Not IsDBNull(ADOMDMember.MemberProperties.Item(i).Value) Then
                            myNewMemberProperty.Value = ADOMDMember.MemberProperties.Item(i).Value
                        End If

                        GetAllMemberProperties.Add(myNewMemberProperty)

                    Next

                End If

            End If

            'Return member properties
            GetCustomMemberPropertiesForPropertyDialog = GetAllMemberProperties

        Catch ex As Exception
            'Return NULL to indicate that an error occurred
            GetCustomMemberPropertiesForPropertyDialog = Nothing
        End Try

    End Function

    'Create the MDX query without executing it
    Public Shared Function SearchMdx(ByRef MySearchConditions As MemberSearchConditions) As String

        'Define the variables
        Dim MdxCommand As String = ""

        'Make sure that the search conditions were specified
        Try
            ' SearchMdx builds the text that DistinctSearch would send, minus the Distinct wrapper
            ' and with TopCount placed directly on axis 0, and returns it without running it. A
            ' Nothing or empty collection, invalid conditions or an exception all give an empty
            ' string.
            If MySearchConditions Is Nothing Then Return MdxCommand
            ' A collection with no conditions cannot supply a StartMember, so the empty string is
            ' returned before index 0 is read.
            If MySearchConditions.Count <= 0 Then Return MdxCommand

            'Get the start member for the search and create container
            'for the search results
            Dim StartMember As Member = MySearchConditions(0).StartMember

            'Check the selection conditions, in case they aren't complete
            If (Not (MySearchConditions.IsValid)) Then
                ' Invalid conditions give an empty string rather than a partial query.
                Return MdxCommand
            End If

            'Get the MAXIMUM value of the MaxCount property in the 
            'search condition collection
            ' -->if only one MaxCount with valid value, use this one
            ' -->if several MaxCounts with valid values, use the biggest one
            Dim i As Integer
            Dim lEnumScan As Integer
            Dim lEnumProp As Integer

            ' The largest positive MaxCount is used, and if there is none the line after the loop
            ' sets 2147483646.
            Dim MaxCount As Integer = 0
            For lEnumScan = 0 To MySearchConditions.Count - 1

                If MySearchConditions(lEnumScan).MaxCount > 0 Then
                    If MySearchConditions(lEnumScan).MaxCount > MaxCount Then
                        MaxCount = MySearchConditions(lEnumScan).MaxCount
                    End If
                Else
                End If

            Next

            'Set the maxcount to a very high value if no maximum was
            'specified and find out if any conditions are of type unlimited
            If MaxCount = 0 Then MaxCount = 2147483646

            ' The Filter wrapper is written only when at least one condition is not Unlimited.
            Dim UnlimitedFilter As Boolean = True
            For lEnumScan = 0 To MySearchConditions.Count - 1

                If MySearchConditions(lEnumScan).ConditionType <> SearchConditionTypeEnum.Unlimited Then
                    UnlimitedFilter = False
                    Exit For
                End If

            Next

            'Generate the MDX code for the search
            Dim NormalizedCubeName As String = NormalizeOlapItemString(StartMember.Cube.Name)
            ' The statement takes this shape: SELECT
            ' TopCount(Filter(AddCalculatedMembers(<start>.CHILDREN), <conditions>), <MaxCount>)
            ' ON AXIS(0) FROM [<cube>]. Condition joining and comparisons match DistinctSearch,
            ' without LCase and without "||" splitting.
            MdxCommand = ""
            MdxCommand &= "SELECT" & vbCrLf
            MdxCommand &= "TopCount" & vbCrLf
            MdxCommand &= "(" & vbCrLf

            'Generate the MDX code the TopCount _|Filter function 
            If Not UnlimitedFilter Then MdxCommand &= "Filter" & vbCrLf & "(" & vbCrLf

            'Generate the MDX code for the names list
            MdxCommand &= "AddCalculatedMembers" & vbCrLf & "(" & vbCrLf
            MdxCommand &= StartMember.UniqueName & ".CHILDREN"
            MdxCommand &= vbCrLf & ")" & vbCrLf
            Dim bolConditionWritten As Boolean = False

            'Generate the MDX code for the filter list
            '          (a) condition list
            '          (b) member property list
            For lEnumScan = 0 To MySearchConditions.Count - 1

                'Do not search for items like "Select All"
                If MySearchConditions(lEnumScan).ConditionType <> SearchConditionTypeEnum.Unlimited Then
                    'Generate the MDX code for the condition list
                    ' Only the first written condition follows a comma; a later one with
                    ' OperatorNone is joined with AND.
                    If Not bolConditionWritten Then
                        ' The first written condition is preceded only by the comma that opens
                        ' Filter's second argument.
                        MdxCommand &= "," & vbCrLf
                    ElseIf MySearchConditions(lEnumScan).OperatorType = SearchOperatorTypeEnum.OperatorNone Then
                        ' A later condition with OperatorNone is joined with AND, and the Select
                        ' below then adds nothing for it.
                        MdxCommand &= "AND" & vbCrLf
                    End If
                    bolConditionWritten = True
                    ' The operator word comes before the condition's parenthesis, so NOT applies
                    ' to the whole group that follows.
                    Select Case MySearchConditions(lEnumScan).OperatorType
                        Case SearchOperatorTypeEnum.OperatorNone
                        Case SearchOperatorTypeEnum.OperatorAnd
                            MdxCommand &= "AND" & vbCrLf
                        Case SearchOperatorTypeEnum.OperatorOr
                            MdxCommand &= "OR" & vbCrLf
                        Case SearchOperatorTypeEnum.OperatorAndNot
                            MdxCommand &= "AND NOT" & vbCrLf
                        Case SearchOperatorTypeEnum.OperatorOrNot
                            MdxCommand &= "OR NOT" & vbCrLf
                    End Select

                    ' This parenthesis is closed by the trailer after the member property
                    ' conditions, which therefore sit inside the same group.
                    MdxCommand &= vbCrLf & "(" & vbCrLf

                    Select Case MySearchConditions(lEnumScan).ConditionType
                        Case SearchConditionTypeEnum.Equals
                            MdxCommand &= StartMember.Heirarchy.UniqueName
                            MdxCommand &= ".CurrentMember."
                            MdxCommand &= MySearchConditions(lEnumScan).PropertyName & "="
                            MdxCommand &= """" & EscapeMdxString(MySearchConditions(lEnumScan).SearchValue) & """"
                        Case SearchConditionTypeEnum.BeginsWith
                            MdxCommand &= "Left" & vbCrLf
                            MdxCommand &= "(" & vbCrLf
                            MdxCommand &= StartMember.Heirarchy.UniqueName
                            MdxCommand &= ".CurrentMember." & MySearchConditions(lEnumScan).PropertyName & ", " & vbCrLf
                            MdxCommand &= Len(MySearchConditions(lEnumScan).SearchValue).ToString & vbCrLf
                            MdxCommand &= ")" & vbCrLf
                            MdxCommand &= "=" & vbCrLf
                            MdxCommand &= """" & EscapeMdxString(MySearchConditions(lEnumScan).SearchValue) & """" & vbCrLf
                        Case SearchConditionTypeEnum.EndsWith
                            MdxCommand &= "Right" & vbCrLf
                            MdxCommand &= "(" & vbCrLf
                            MdxCommand &= StartMember.Heirarchy.UniqueName
                            MdxCommand &= ".CurrentMember." & MySearchConditions(lEnumScan).PropertyName & ", " & vbCrLf
                            MdxCommand &= Len(MySearchConditions(lEnumScan).SearchValue).ToString & vbCrLf
                            MdxCommand &= ")" & vbCrLf
                            MdxCommand &= "=" & vbCrLf
                            MdxCommand &= """" & EscapeMdxString(MySearchConditions(lEnumScan).SearchValue) & """" & vbCrLf
                        Case SearchConditionTypeEnum.Contains
                            MdxCommand &= "InStr" & vbCrLf & "(" & vbCrLf
                            MdxCommand &= StartMember.Heirarchy.UniqueName
                            MdxCommand &= ".CurrentMember." & MySearchConditions(lEnumScan).PropertyName & ", " & vbCrLf
                            MdxCommand &= """" & EscapeMdxString(MySearchConditions(lEnumScan).SearchValue) & """" & vbCrLf
                            MdxCommand &= ")" & vbCrLf
                            MdxCommand &= "> 0" & vbCrLf
                        Case SearchConditionTypeEnum.Smaller
                            MdxCommand &= StartMember.Heirarchy.UniqueName
                            MdxCommand &= ".CurrentMember."
                            MdxCommand &= MySearchConditions(lEnumScan).PropertyName & "<"
                            MdxCommand &= """" & EscapeMdxString(MySearchConditions(lEnumScan).SearchValue) & """"
                        Case SearchConditionTypeEnum.SmallerOrEqual
                            MdxCommand &= StartMember.Heirarchy.UniqueName
                            MdxCommand &= ".CurrentMember."
                            MdxCommand &= MySearchConditions(lEnumScan).PropertyName & "<="
                            MdxCommand &= """" & EscapeMdxString(MySearchConditions(lEnumScan).SearchValue) & """"
                        Case SearchConditionTypeEnum.Greater, SearchConditionTypeEnum.GreaterOrEqual
                            MdxCommand &= StartMember.Heirarchy.UniqueName
                            MdxCommand &= ".CurrentMember."
                            MdxCommand &= MySearchConditions(lEnumScan).PropertyName & If(MySearchConditions(lEnumScan).ConditionType = SearchConditionTypeEnum.GreaterOrEqual, ">=", ">")
                            MdxCommand &= """" & EscapeMdxString(MySearchConditions(lEnumScan).SearchValue) & """"
                    End Select
                End If

                ' ------------------------------------------------------------------------
                ' Handle the member property conditions
                ' ------------------------------------------------------------------------
                If MySearchConditions(lEnumScan).IncludesMemberProperties Then

                    If MySearchConditions(lEnumScan).IsValid Then

                        For lEnumProp = 0 To MySearchConditions(lEnumScan).MemberPropertyConditions.Count - 1

                            Dim CurrentMemberPropertySearchCondition As MemberPropertySearchCondition
                            CurrentMemberPropertySearchCondition = MySearchConditions(lEnumScan).MemberPropertyConditions.Item(lEnumProp)

                            'Handle the OperatorType of the specific property condition
                            Select Case CurrentMemberPropertySearchCondition.OperatorType
                                Case SearchOperatorTypeEnum.OperatorNone
                                    MdxCommand &= "AND" & vbCrLf
                                Case SearchOperatorTypeEnum.OperatorAnd
                                    MdxCommand &= "AND" & vbCrLf
                                Case SearchOperatorTypeEnum.OperatorOr
                                    MdxCommand &= "OR" & vbCrLf
                                Case SearchOperatorTypeEnum.OperatorAndNot
                                    MdxCommand &= "AND NOT" & vbCrLf
                                Case SearchOperatorTypeEnum.OperatorOrNot
                                    MdxCommand &= "OR NOT" & vbCrLf
                            End Select

                            Select Case CurrentMemberPropertySearchCondition.ConditionType
                                Case SearchConditionTypeEnum.Equals
                                    MdxCommand &= StartMember.Heirarchy.UniqueName
                                    MdxCommand &= ".CurrentMember." & "Properties"
                                    MdxCommand &= "("
                                    MdxCommand &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    MdxCommand &= ")"
                                    MdxCommand &= "="
                                    MdxCommand &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.BeginsWith
                                    MdxCommand &= "Left" & vbCrLf
                                    MdxCommand &= "(" & vbCrLf
                                    MdxCommand &= StartMember.Heirarchy.UniqueName
                                    MdxCommand &= ".CurrentMember." & "Properties"
                                    MdxCommand &= "("
                                    MdxCommand &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    MdxCommand &= ")"
                                    MdxCommand &= ","
                                    MdxCommand &= Len(CurrentMemberPropertySearchCondition.SearchValue).ToString & vbCrLf
                                    MdxCommand &= ")" & vbCrLf
                                    MdxCommand &= "=" & vbCrLf
                                    MdxCommand &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.EndsWith
                                    MdxCommand &= "Right" & vbCrLf
                                    MdxCommand &= "(" & vbCrLf
                                    MdxCommand &= StartMember.Heirarchy.UniqueName
                                    MdxCommand &= ".CurrentMember." & "Properties"
                                    MdxCommand &= "("
                                    MdxCommand &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    MdxCommand &= ")"
                                    MdxCommand &= ","
                                    MdxCommand &= Len(CurrentMemberPropertySearchCondition.SearchValue).ToString & vbCrLf
                                    MdxCommand &= ")" & vbCrLf
                                    MdxCommand &= "=" & vbCrLf
                                    MdxCommand &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.Contains
                                    MdxCommand &= "InStr" & vbCrLf
                                    MdxCommand &= "(" & vbCrLf
                                    MdxCommand &= StartMember.Heirarchy.UniqueName
                                    MdxCommand &= ".CurrentMember." & "Properties"
                                    MdxCommand &= "("
                                    MdxCommand &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    MdxCommand &= ")"
                                    MdxCommand &= ","
                                    MdxCommand &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue.ToString) & """" & vbCrLf
                                    MdxCommand &= ")" & vbCrLf
                                    MdxCommand &= "> 0" & vbCrLf

                                Case SearchConditionTypeEnum.Smaller
                                    MdxCommand &= StartMember.Heirarchy.UniqueName
                                    MdxCommand &= ".CurrentMember." & "Properties"
                                    MdxCommand &= "("
                                    MdxCommand &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    MdxCommand &= ")"
                                    MdxCommand &= "<"
                                    MdxCommand &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.SmallerOrEqual
                                    MdxCommand &= StartMember.Heirarchy.UniqueName
                                    MdxCommand &= ".CurrentMember." & "Properties"
                                    MdxCommand &= "("
                                    MdxCommand &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    MdxCommand &= ")"
                                    MdxCommand &= "<="
                                    MdxCommand &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.Greater, SearchConditionTypeEnum.GreaterOrEqual
                                    MdxCommand &= StartMember.Heirarchy.UniqueName
                                    MdxCommand &= ".CurrentMember." & "Properties"
                                    MdxCommand &= "("
                                    MdxCommand &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.MemberPropertyName) & """"
                                    MdxCommand &= ")"
                                    MdxCommand &= If(CurrentMemberPropertySearchCondition.ConditionType = SearchConditionTypeEnum.GreaterOrEqual, ">=", ">")
                                    MdxCommand &= """" & EscapeMdxString(CurrentMemberPropertySearchCondition.SearchValue) & """" & vbCrLf

                            End Select

                        Next
                    End If
                End If


                'Write the trailer of the condition
                If MySearchConditions(lEnumScan).ConditionType <> SearchConditionTypeEnum.Unlimited Then MdxCommand &= vbCrLf & ")" & vbCrLf

            Next


            ' Closes Filter under the same test that opened it.
            If Not UnlimitedFilter Then MdxCommand &= ")" & vbCrLf

            ' The comma and MaxCount complete TopCount's arguments; with no positive MaxCount the
            ' number written is 2147483646.
            MdxCommand &= "," & vbCrLf
            MdxCommand &= MaxCount.ToString & vbCrLf
            MdxCommand &= ")" & vbCrLf

            ' The set goes on axis 0 with no empty axis before it, unlike Search.
            MdxCommand &= "ON AXIS(0)" & vbCrLf
            MdxCommand &= "FROM" & vbCrLf
            MdxCommand &= NormalizedCubeName & vbCrLf

            ' The complete text is returned from inside the Try; no execution or shared state is
            ' involved.
            Return MdxCommand

        Catch ex As Exception
            ' After an exception the partial text is discarded, and control falls through to the
            ' Return below.
            MdxCommand = ""

        End Try

        ' Reached only after an exception, so callers see an empty string for every failure.
        Return ""

    End Function

    ''' <summary>
    ''' Puts square brackets around a cube name unless they are already there: "Sales" becomes
    ''' "[Sales]", and "[Sales]" stays unchanged. Each end is checked separately against the input
    ''' string, so "[Sales" becomes "[Sales]" and "Sales]" becomes "[Sales]".
    ''' </summary>
    Private Shared Function NormalizeOlapItemString(ByVal ItemString As String) As String

        'which Name should be used for Cube and Dimension ?

        Dim Answer As String = ItemString


        If Left(ItemString, 1) <> "[" Then
            Answer = "[" & Answer
        End If

        If Right(ItemString, 1) <> "]" Then
            Answer = Answer & "]"
        End If

        Return Answer

    End Function

    'Double the quotes of a value that is written into an MDX string literal
    Private Shared Function EscapeMdxString(ByVal Value As String) As String

        ' Nothing is returned unchanged, and the surrounding concatenation then writes an empty
        ' literal between the quotes.
        If Value Is Nothing Then Return Value
        ' An MDX string literal ends at a double quote unless the quote is doubled, so a value
        ' such as say "hi" is written as say ""hi"" and the server reads back the original text.
        Return Value.Replace("""", """""")

    End Function

    'Execute an MDX command against an OLAP server linked to a specific Level
    Private Shared Function ExecuteMDX(ByVal MDXCommand As String, ByRef SearchConditions As MemberSearchConditions) As CellSet

        ' The query always runs on the cube of the first condition's StartMember, whatever the
        ' other conditions hold.
        Dim ConnectionPointer As Cube = SearchConditions(0).StartMember.Cube
        ' The error info object passed to ExecuteCellSet starts as Nothing and is not read after
        ' the call.
        Dim MDXErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        ' The cell set, or Nothing, is handed straight back, and the callers treat Nothing as a
        ' query without rows.
        Return ConnectionPointer.ExecuteCellSet(MDXCommand, MDXErrorInfo)

    End Function

    'Execute an MDX command against an OLAP server linked to a specific Level
    Private Shared Function ExecuteMDX(ByVal MDXCommand As String, ByRef Level As Level) As CellSet

        ' Runs the text on the cube that owns the given Level, with the same error info handling
        ' as the other overloads.
        Dim ConnectionPointer As Cube = Level.Cube
        Dim MDXErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        Return ConnectionPointer.ExecuteCellSet(MDXCommand, MDXErrorInfo)

    End Function

    'Execute an MDX command against an OLAP server linked to a specific Member
    Private Shared Function ExecuteMDX(ByVal MDXCommand As String, ByRef Member As Member) As CellSet

        ' Used by the property functions: the query runs on the cube that owns the given Member.
        Dim ConnectionPointer As Cube = Member.Cube
        Dim MDXErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        Return ConnectionPointer.ExecuteCellSet(MDXCommand, MDXErrorInfo)

    End Function


End Class
