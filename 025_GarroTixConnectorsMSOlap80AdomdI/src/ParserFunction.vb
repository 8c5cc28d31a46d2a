' Holds one MDX set function with its parameters and turns it into text. GetFunctionMdx wraps an
' inner MDX string in the function name and its arguments, with pipe marks around the parentheses
' and before some options. PrepareWithMembers gathers WITH definitions for the first parameter.
' ExtractWithExpression looks that parameter up as a measure in the cube and, when the measure is
' user defined, collects its definition and those of the user measures it names. The parameter's
' member names are looked up as local calculated members. Both results are kept in two fields and
' read back joined through WithExpression.
Imports System.Text
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Public Class ParserFunction
    ''' <summary>
    ''' List of measures keyed by UniqueName (case-sensitive Equals), so that a measure gathered
    ''' twice is stored once.
    ''' </summary>
    Private Class InternalMeasures
        Inherits CollectionBase

        ''' <summary>
        ''' A measure whose UniqueName is new is appended and its new index returned. When the name
        ''' is already present, nothing is added and List.IndexOf of the passed object is returned.
        ''' </summary>
        Public Function Add(ByVal MyCategory As Measure) As Integer

            If (Not CheckingExistingItem(MyCategory.UniqueName)) Then
                Me.Insert(List.Count, MyCategory)
                Return List.Count - 1
            Else
                Return IndexOf(MyCategory)
            End If
        End Function

        Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Measure)
            List.Insert(MyIndex, MyCategory)
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Measure
            Get
                Return DirectCast(List(Index), Measure)
            End Get
        End Property

        ''' <summary>
        ''' Linear search by exact UniqueName; gives Nothing for an empty list or an unknown name.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Mykey As String) As Measure
            Get
                If Me.Count <= 0 Then Return Nothing
                Dim MyCategory As Measure
                With Me
                    For i As Integer = 0 To .Count - 1
                        MyCategory = .Item(i)
                        If (MyCategory.UniqueName.Equals(Mykey)) Then Return MyCategory
                    Next
                End With
                Return Nothing
            End Get
        End Property

        Public Sub Remove(ByVal Category As Measure)
            List.Remove(Category)
        End Sub

        Function Contains(ByVal Category As Measure) As Boolean
            Return List.Contains(Category)
        End Function

        Function IndexOf(ByVal Category As Measure) As Integer
            Return List.IndexOf(Category)
        End Function

        Private Function CheckingExistingItem(ByVal Key As String) As Boolean

            If Me.Count <= 0 Then Return False
            Dim MyCategory As Measure
            With Me
                For i As Integer = 0 To .Count - 1
                    MyCategory = .Item(i)
                    If (MyCategory.UniqueName.Equals(Key)) Then Return True
                Next
            End With
            Return False
        End Function

    End Class


    ''' <summary>
    ''' Strings start as "" and the parameter collection is created here. ExtractWithExpression and
    ''' Clone read FunctionParameters.Count, so it must not be set to Nothing before they run.
    ''' </summary>
    Public Sub New()
        mvarFunctionHelperExpression = ""
        mvarFunctionIsLocal = False
        mvarFunctionItemName = ""
        mvarFunctionName = ""
        mvarFunctionStandardOrder = False
        mvarFunctionParameters = New ParserFunctionParameters
        mvarFunctionExpression = ""
        mvarWithExpression = ""
        mvarWithMemberExpression = ""
    End Sub

    Public Property FunctionIsLocal() As Boolean
        Get
            FunctionIsLocal = mvarFunctionIsLocal
        End Get
        Set(ByVal Value As Boolean)
            mvarFunctionIsLocal = Value
        End Set
    End Property

    Public Property FunctionItemName() As String
        Get
            FunctionItemName = mvarFunctionItemName
        End Get
        Set(ByVal Value As String)
            mvarFunctionItemName = Value
        End Set
    End Property

    Public Property FunctionName() As String
        Get
            FunctionName = mvarFunctionName
        End Get
        Set(ByVal Value As String)
            mvarFunctionName = Value
        End Set
    End Property

    Public Property FunctionStandardOrder() As Boolean
        Get
            FunctionStandardOrder = mvarFunctionStandardOrder
        End Get
        Set(ByVal Value As Boolean)
            mvarFunctionStandardOrder = Value
        End Set
    End Property

    Public Property FunctionParameters() As ParserFunctionParameters
        Get
            FunctionParameters = mvarFunctionParameters
        End Get
        Set(ByVal Value As ParserFunctionParameters)
            mvarFunctionParameters = Value
        End Set
    End Property

    Public Property FunctionExpression() As String
        Get
            FunctionExpression = mvarFunctionExpression
        End Get

        Set(ByVal value As String)
            mvarFunctionExpression = value
        End Set
    End Property

    Public Property FunctionHelperExpression() As String
        Get
            FunctionHelperExpression = mvarFunctionHelperExpression
        End Get

        Set(ByVal value As String)
            mvarFunctionHelperExpression = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the measure definitions followed by the member definitions. With mvarWithExpression
    ''' "A|B|" and mvarWithMemberExpression "C|D", the result is "A|B|C|D": the trailing pipe on the
    ''' first part gives a single pipe-delimited list. The result is never Nothing.
    ''' </summary>
    Public Property WithExpression() As String
        Get
            Dim MyExpression As String = String.Empty
            If Not String.IsNullOrEmpty(mvarWithExpression) Then MyExpression = mvarWithExpression
            If Not String.IsNullOrEmpty(mvarWithMemberExpression) Then MyExpression = String.Concat(MyExpression, mvarWithMemberExpression)
            Return MyExpression
        End Get

        Set(ByVal value As String)
            ' Sets only the measure part; the member part stays as it was and is still appended on
            ' read.
            mvarWithExpression = value
        End Set
    End Property


    Public Property WithMemberExpression() As String
        Get
            ' Maps Nothing to an empty string so that callers can compare with "".
            If String.IsNullOrEmpty(mvarWithMemberExpression) Then Return String.Empty Else Return mvarWithMemberExpression
        End Get
        Set(ByVal value As String)
            mvarWithMemberExpression = value
        End Set
    End Property


    Private mvarFunctionIsLocal As Boolean
    Private mvarFunctionItemName As String
    Private mvarFunctionName As String
    Private mvarFunctionStandardOrder As Boolean
    Private mvarFunctionParameters As ParserFunctionParameters
    Private mvarFunctionExpression As String
    ''' <summary>
    ''' Measure WITH definitions built by ExtractWithExpression, each followed by "|".
    ''' </summary>
    Private mvarWithExpression As String
    ''' <summary>
    ''' Local calculated member definitions built by PrepareWithMembers, joined by "|" with no
    ''' trailing pipe.
    ''' </summary>
    Private mvarWithMemberExpression As String
    Private mvarFunctionHelperExpression As String
    ''' <summary>
    ''' Working list used while ExtractWithExpression runs; Nothing until that method first reaches
    ''' a user-defined measure.
    ''' </summary>
    Private mvarInternalMeasures As InternalMeasures


    ''' <summary>
    ''' Copies the scalar settings and a cloned copy of each parameter. The measure list built by
    ''' ExtractWithExpression is not copied; PrepareWithMembers on the clone rebuilds it.
    ''' </summary>
    Public Function Clone() As ParserFunction
        Dim MyFunction As New ParserFunction

        MyFunction.FunctionIsLocal = Me.FunctionIsLocal
        MyFunction.FunctionItemName = Me.FunctionItemName
        MyFunction.FunctionName = Me.FunctionName
        MyFunction.FunctionStandardOrder = Me.FunctionStandardOrder
        MyFunction.FunctionExpression = Me.FunctionExpression
        MyFunction.FunctionHelperExpression = Me.FunctionHelperExpression
        ' Reads the field rather than the WithExpression getter, because the getter already
        ' appends the member part, which the next line copies separately.
        MyFunction.WithExpression = mvarWithExpression
        MyFunction.WithMemberExpression = Me.WithMemberExpression

        ' The count test passes for any existing collection, so parameters are copied whenever
        ' FunctionParameters is set. Each one is added to the collection created by the new
        ' instance's constructor.
        If Not (Me.FunctionParameters Is Nothing) AndAlso (Me.FunctionParameters.Count >= 0) Then
            For Each MyParameter As ParserFunctionParameter In Me.FunctionParameters
                MyFunction.FunctionParameters.Add(MyParameter.Clone)
            Next
        End If

        Return MyFunction
    End Function


    ''' <summary>
    ''' Rebuilds the measure definitions, then the member definitions for the names listed in
    ''' the first parameter. It stops early when there is no first parameter or it has no
    ''' expression.
    ''' </summary>
    Public Sub PrepareWithMembers(ByRef MyCube As Cube)
        ' Both parts are cleared first, so definitions from an earlier call never survive, even
        ' when the method returns early.
        mvarWithExpression = ""
        mvarWithMemberExpression = ""
        Me.ExtractWithExpression(MyCube)
        ' Normalises Nothing to "" so that the WithExpression getter and later comparisons see an
        ' empty string.
        If String.IsNullOrEmpty(mvarWithExpression) Then mvarWithExpression = ""

        If (Me.FunctionParameters Is Nothing) Then Return
        If (Me.FunctionParameters.Count <= 0) Then Return

        Dim MyParameter As ParserFunctionParameter
        Dim MyCalculatedMemberExpressionList As StringCollection
        Dim MyCalculatedMemberExpression, MyCalculatedMemberList As String
        Dim MyLocalCalculatedMember As LocalCalculatedMember

        ' Only the first parameter drives the member lookup, just as it drives the measure lookup.
        MyParameter = Me.FunctionParameters(0)

        If (MyParameter Is Nothing) Then Return

        If String.IsNullOrEmpty(MyParameter.ParameterExpression) Then Return

        MyCalculatedMemberList = String.Empty

        ' Pipe-separated unique names of calculated members; when this is empty there is nothing
        ' to add.
        MyCalculatedMemberList = MyParameter.ParameterMembersExpression

        If String.IsNullOrEmpty(MyCalculatedMemberList) Then Return

        MyCalculatedMemberExpressionList = New StringCollection
        If MyCalculatedMemberList.Contains("|") Then
            'Splitting the objects
            Try
                ' For "a||b|", Split gives "a", "", "b", "", and the empty entries are skipped,
                ' leaving "a" and "b". An exception is swallowed and keeps only the names already
                ' added.
                Dim InternalArray As String() = MyCalculatedMemberList.Split("|".ToCharArray)
                'Calculating
                If (InternalArray Is Nothing) Then Exit Try
                If (InternalArray.Length <= 0) Then Exit Try
                For cmi As Integer = InternalArray.GetLowerBound(0) To InternalArray.GetUpperBound(0)
                    If InternalArray(cmi) <> "" Then
                        InternalArray(cmi) = InternalArray(cmi).Replace("|", "")
                        If InternalArray(cmi) <> "" Then MyCalculatedMemberExpressionList.Add(InternalArray(cmi))
                    End If
                Next
            Catch ex As Exception
            End Try
        Else
            ' Without a pipe, the whole string is taken as one unique name.
            MyCalculatedMemberExpressionList.Add(MyCalculatedMemberList)
        End If

        'Copy objects
        If MyCalculatedMemberExpressionList.Count > 0 Then
            With MyCalculatedMemberExpressionList
                For i As Integer = 0 To .Count - 1
                    MyLocalCalculatedMember = Nothing
                    ' Names the cube does not know as local calculated members return Nothing and
                    ' are skipped without error.
                    MyLocalCalculatedMember = MyCube.LocalCalculatedMemberFromUniqueName(MyCalculatedMemberExpressionList(i))
                    If Not (MyLocalCalculatedMember Is Nothing) Then
                        ' Definitions are joined with a single pipe and have no trailing one.
                        If mvarWithMemberExpression <> "" Then mvarWithMemberExpression = String.Concat(mvarWithMemberExpression, "|")
                        mvarWithMemberExpression = String.Concat(mvarWithMemberExpression, MyLocalCalculatedMember.WithMemberExpression)
                    End If
                Next
            End With
        End If
    End Sub

    ''' <summary>
    ''' Takes the first parameter's ParameterExpression as a measure unique name. It rebuilds
    ''' mvarWithExpression only when that measure is user defined. In every other case
    ''' mvarWithExpression ends up "".
    ''' </summary>
    Public Sub ExtractWithExpression(ByRef MyCube As Cube)
        mvarWithExpression = ""

        Dim MyInnerMdxExpr As String = ""
        Dim MyParameter As ParserFunctionParameter = Nothing

        'Only the first parameter extracted
        If Me.FunctionParameters.Count > 0 Then MyParameter = Me.FunctionParameters(0)
        If Not (MyParameter Is Nothing) AndAlso Not (MyParameter.ParameterExpression Is Nothing) Then
            If Not String.IsNullOrEmpty(MyParameter.ParameterExpression) Then MyInnerMdxExpr = MyParameter.ParameterExpression
        End If

        If MyInnerMdxExpr = "" Then Return

        ' Collects every measure on the levels of the first hierarchy of the first measure
        ' dimension, from both default and user groups. Duplicates by UniqueName are dropped.
        Dim MyMeasureList As New InternalMeasures
        If (MyCube Is Nothing) Then Return
        If (MyCube.MeasureDimensions Is Nothing) Then Return
        If (MyCube.MeasureDimensions.Count <= 0) Then Return
        Dim MeasuresLevels As Levels = MyCube.MeasureDimensions(0).Heirarchies(0).Levels
        If Not (MeasuresLevels Is Nothing) AndAlso (MeasuresLevels.Count > 0) Then
            Dim MyLevel As Level
            For Each MyLevel In MeasuresLevels
                Dim MyCPGroup As CPMeasureGroup
                Dim MyCPGroups As CPMeasureGroups
                Dim MyMeasure As Measure
                MyCPGroups = MyLevel.DefaultMeasureGroups
                If Not (MyCPGroups Is Nothing) AndAlso (MyCPGroups.Count > 0) Then
                    For Each MyCPGroup In MyCPGroups
                        If Not (MyCPGroup.Measures Is Nothing) AndAlso (MyCPGroup.Measures.Count > 0) Then
                            For Each MyMeasure In MyCPGroup.Measures
                                MyMeasureList.Add(MyMeasure)
                            Next
                        End If
                    Next
                End If
                MyCPGroups = MyLevel.UserMeasureGroups
                If Not (MyCPGroups Is Nothing) AndAlso (MyCPGroups.Count > 0) Then
                    For Each MyCPGroup In MyCPGroups
                        If Not (MyCPGroup.Measures Is Nothing) AndAlso (MyCPGroup.Measures.Count > 0) Then
                            For Each MyMeasure In MyCPGroup.Measures
                                MyMeasureList.Add(MyMeasure)
                            Next
                        End If
                    Next
                End If
            Next
        End If

        If (MyMeasureList Is Nothing) Then Return
        If (MyMeasureList.Count <= 0) Then Return
        ' Stops when the parameter's text matches no collected measure's UniqueName exactly.
        If (MyMeasureList(MyInnerMdxExpr) Is Nothing) Then Return

        'Need internal "With Member" only if the measure is a local calculated measure.
        If MyMeasureList(MyInnerMdxExpr).MeasureScope <> MeasureScopeEnum.UserDefined Then Return

        ' The list starts with just the selected measure, so the dependency search below runs for
        ' that one measure only. References made by the measures it finds are not followed
        ' further.
        mvarInternalMeasures = New InternalMeasures
        mvarInternalMeasures.Add(MyMeasureList(MyInnerMdxExpr))

        If mvarInternalMeasures.Count > 0 Then
            ' The name list holds the selected measure's name first, then the names
            ' ExtractAdditionMeasures adds.
            Dim MyMeasuresUniqueNameList As New CPStrings
            Dim MyMeasure As Measure
            For Each MyMeasure In mvarInternalMeasures
                MyMeasuresUniqueNameList.Add(MyMeasure.UniqueName)
            Next
            For Each MyMeasure In mvarInternalMeasures
                ExtractAdditionMeasures(MyMeasuresUniqueNameList, MyMeasure)
            Next
            If MyMeasuresUniqueNameList.Count > 0 Then
                ' The list is cleared and refilled from the cube's MeasureLevel user groups, one
                ' name at a time. Only measures that have a definition are kept, in the order of
                ' the name list.
                mvarInternalMeasures.Clear()
                For x As Integer = 0 To MyMeasuresUniqueNameList.Count - 1
                    ExtractWithMeasures(MyCube, MyMeasuresUniqueNameList(x))
                Next
            End If
        End If

        If mvarInternalMeasures.Count > 0 Then
            For Each MyMeasure As Measure In mvarInternalMeasures
                ' Each non-empty definition is appended with a trailing "|"; the WithExpression
                ' getter relies on this pipe when it joins on the member part.
                If MyMeasure.WithMemberExpression <> "" Then mvarWithExpression = String.Concat(mvarWithExpression, MyMeasure.WithMemberExpression, "|")
            Next
        End If

    End Sub

    ''' <summary>
    ''' Adds to MyStrings the unique name of each other user measure on MyMeasure's level that is
    ''' named inside MyMeasure's definition. Because MyStrings is ByRef, a Nothing list is replaced
    ''' for the caller too.
    ''' </summary>
    Private Sub ExtractAdditionMeasures(ByRef MyStrings As CPStrings, ByRef MyMeasure As Measure)
        Try
            If MyStrings Is Nothing Then MyStrings = New CPStrings
            'Searching the measures
            If (MyMeasure.Level Is Nothing) Then Return
            If (MyMeasure.Level.UserMeasureGroups Is Nothing) Then Return
            If (MyMeasure.Level.UserMeasureGroups.Count <= 0) Then Return
            Dim MyMeasure2 As Measure
            ' Only user measure groups are searched, so default measures named in a definition are
            ' never added.
            For Each MyGroup2 As CPMeasureGroup In MyMeasure.Level.UserMeasureGroups
                If MyGroup2.Measures.Count > 0 Then
                    For Each MyMeasure2 In MyGroup2.Measures
                        If Not MyMeasure2.UniqueName.Equals(MyMeasure.UniqueName) Then
                            ' Case-insensitive substring test. A definition "[Measures].[Sales] /
                            ' [measures].[units]" adds both [Measures].[Sales] and
                            ' [Measures].[Units] if they are user measures on that level. Any
                            ' exception, such as a definition of Nothing, is swallowed, and names
                            ' already added are kept.
                            If MyMeasure.WithMemberExpression.ToUpper.Contains(MyMeasure2.UniqueName.ToUpper) Then MyStrings.Add(MyMeasure2.UniqueName)
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Looks the name up in the cube's MeasureLevel user groups, which are a different source from
    ''' the first-hierarchy levels scanned earlier. It needs mvarInternalMeasures to exist, so it is
    ''' only called after that list has been created.
    ''' </summary>
    Private Sub ExtractWithMeasures(ByRef MyCube As Cube, ByRef MyUniqueName As String)
        Try
            If (MyCube Is Nothing) Then Return
            If (MyCube.MeasureLevel Is Nothing) Then Return
            Dim MyLevel As Level = MyCube.MeasureLevel
            If (MyLevel.UserMeasureGroups Is Nothing) Then Return
            If (MyLevel.UserMeasureGroups.Count <= 0) Then Return
            Dim MyMeasure As Measure
            For Each MyGroup As CPMeasureGroup In MyLevel.UserMeasureGroups
                If MyGroup.Measures.Count > 0 Then
                    For Each MyMeasure In MyGroup.Measures
                        ' The name must match exactly, and a measure without a definition is
                        ' skipped. A second match with the same UniqueName is not stored twice,
                        ' because InternalMeasures.Add drops duplicates.
                        If MyMeasure.UniqueName.Equals(MyUniqueName) AndAlso MyMeasure.WithMemberExpression <> "" Then mvarInternalMeasures.Add(MyMeasure)
                    Next
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the MDX for this function applied to MyInnerMdx: the function name, "|(|", the inner
    ''' text, function-specific arguments taken from the first one or two parameters, and "|)|".
    ''' </summary>
    Public Function GetFunctionMdx(ByVal MyInnerMdx As String) As String

        With Me
            ' A local function adds no wrapper; the inner MDX is returned unchanged.
            If .FunctionIsLocal Then Return MyInnerMdx

            Dim MyBuilder As System.Text.StringBuilder
            MyBuilder = New System.Text.StringBuilder(String.Empty)

            MyBuilder.Append(.FunctionName & "|(|")
            MyBuilder.Append(MyInnerMdx)
            Select Case .FunctionName
                ' With FunctionName "TopCount", an empty value expression, numeric value 10 and
                ' tuple "[Measures].[Sales]", the result is "TopCount|(|inner,10,
                ' [Measures].[Sales]|)|". A value expression, when set, takes the place of the
                ' number.
                Case "TopCount", "TopPercent", "TopSum", "BottomCount", "BottomPercent", "BottomSum"
                    If (Not (.FunctionParameters Is Nothing)) AndAlso (.FunctionParameters.Count > 0) Then
                        MyBuilder.Append(",")
                        If .FunctionParameters(0).ParameterValueExpression = "" Then
                            MyBuilder.Append(CStr(.FunctionParameters(0).ParameterValueNumeric))
                        Else
                            MyBuilder.Append(.FunctionParameters(0).ParameterValueExpression)
                        End If
                        MyBuilder.Append(", ")
                        MyBuilder.Append(.FunctionParameters(0).ParameterTupleExpression)
                    End If

                ' NonEmpty appends the parameter's NonEmpty tuple form, not the plain tuple.
                Case "NonEmpty"
                    If (Not (.FunctionParameters Is Nothing)) AndAlso (.FunctionParameters.Count > 0) Then
                        MyBuilder.Append(",")
                        MyBuilder.Append(.FunctionParameters(0).ParameterTupleExpression_NonEmpty)
                    End If

                Case "Head", "Tail"
                    If (Not (.FunctionParameters Is Nothing)) AndAlso (.FunctionParameters.Count > 0) Then
                        MyBuilder.Append(",")
                        If .FunctionParameters(0).ParameterValueExpression = "" Then
                            MyBuilder.Append(CStr(.FunctionParameters(0).ParameterValueNumeric))
                        Else
                            MyBuilder.Append(.FunctionParameters(0).ParameterValueExpression)
                        End If
                    End If

                Case "Hierarchize"
                    If (Not (.FunctionParameters Is Nothing)) AndAlso (.FunctionParameters.Count > 0) Then
                        ' With one or two parameters, only the first parameter's "DESC" value adds
                        ' "|, POST". With three or more parameters, nothing is added.
                        Select Case .FunctionParameters.Count - 1
                            Case 0
                                If (.FunctionParameters(0).ParameterValueExpression = "DESC") Then MyBuilder.Append("|, POST")
                            Case 1
                                If (.FunctionParameters(0).ParameterValueExpression = "DESC") Then MyBuilder.Append("|, POST")
                        End Select
                    End If

                Case "Order"
                    If (Not (.FunctionParameters Is Nothing)) AndAlso (.FunctionParameters.Count > 0) Then
                        MyBuilder.Append(", ")
                        MyBuilder.Append(.FunctionParameters(0).ParameterTupleExpression)
                        ' One parameter defaults the order to "|, BDESC". Two parameters use the
                        ' second one's value expression. Three or more add no order option.
                        Select Case .FunctionParameters.Count - 1
                            Case 0
                                MyBuilder.Append("|, BDESC")
                            Case 1
                                MyBuilder.Append("|, " & .FunctionParameters(1).ParameterValueExpression)
                        End Select
                    End If

                Case "Filter"
                    If (Not (.FunctionParameters Is Nothing)) AndAlso (.FunctionParameters.Count > 0) Then
                        MyBuilder.Append(", ")

                        ' For the negated operators, the members expression and a line break end
                        ' the text. The method returns here, closing with ")|" instead of the
                        ' "|)|" used elsewhere.
                        If .FunctionParameters(0).ParameterOperator = ParserParameterOperator.OperatorNot Or _
                                .FunctionParameters(0).ParameterOperator = ParserParameterOperator.OperatorNotIsEmpty Or _
                                .FunctionParameters(0).ParameterOperator = ParserParameterOperator.OperatorNotNull Then

                            MyBuilder.Append(.FunctionParameters(0).ParameterMembersExpression & vbCrLf)
                            MyBuilder.Append(")|")
                            Return MyBuilder.ToString()
                        End If

                        MyBuilder.Append(.FunctionParameters(0).ParameterTupleExpression)

                        ' The tuple is compared with the value through the selected operator. An
                        ' operator not listed here appends nothing between them.
                        Select Case .FunctionParameters(0).ParameterOperator
                            Case ParserParameterOperator.OperatorDifferent
                                MyBuilder.Append(" <> ")
                            Case ParserParameterOperator.OperatorEqual
                                MyBuilder.Append(" = ")
                            Case ParserParameterOperator.OperatorLess
                                MyBuilder.Append(" < ")
                            Case ParserParameterOperator.OperatorLessOrEqual
                                MyBuilder.Append(" <= ")
                            Case ParserParameterOperator.OperatorMore
                                MyBuilder.Append(" > ")
                            Case ParserParameterOperator.OperatorMoreOrEqual
                                MyBuilder.Append(" >= ")
                            Case ParserParameterOperator.OperatorNone
                                ' OperatorNone writes the literal word "none" between tuple and
                                ' value.
                                MyBuilder.Append(" none ")
                        End Select

                        If .FunctionParameters(0).ParameterValueExpression = "" Then
                            MyBuilder.Append(CStr(.FunctionParameters(0).ParameterValueNumeric))
                        Else
                            MyBuilder.Append(.FunctionParameters(0).ParameterValueExpression)
                        End If
                    End If
            End Select
            ' Function names not listed above get only the name, the inner MDX and this closing,
            ' with no extra arguments.
            MyBuilder.Append("|)|")

            Return MyBuilder.ToString()
        End With
    End Function

End Class
