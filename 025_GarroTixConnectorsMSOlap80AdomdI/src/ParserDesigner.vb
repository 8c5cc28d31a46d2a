' Builds the text of MDX command clauses (WITH, WITH MEMBER, WITH SET, FROM, DIMENSION PROPERTIES
' and a member-property filter) from collections of parser objects, hierarchies, members,
' functions and CP hierarchies. Constructors take the parser objects, the row and column strings
' and, for pivots, a nested dictionary that is routed by the axis of the first object.
' ExtractHeirarchies or ExtractHeirarchies_CheckBoxes turns the parser objects into a hierarchy
' list, reordered by OrganizeDimensions when it names exactly the same hierarchies. ExtractMembers
' then copies this designer's settings onto the parser objects and hands them that list. The
' clause properties read the hierarchy and function collections, join fragments with "|" and pass
' the result through OptimizeMdxCommand.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Strings

Partial Public Class ParserDesigner
#Region "MDX Command Clauses"
    ''' <summary>
    ''' Default unique name of the measures hierarchy. It is read and replaced only through
    ''' measuresHUN.
    ''' </summary>
    Private mvarMeasuresHierarchyUniqueName As String = "[Measures]"


    ''' <summary>
    ''' Cached clause texts. The constructor sets them to "", so a read before anything is built
    ''' gives an empty string, not Nothing. WithClause, WithMemberClause, WithSetClause and
    ''' FromClause rebuild their field on every read; SelectClause and MemberPropertyClause return
    ''' the stored value.
    ''' </summary>
    Private mvarSelectClause As String
    Private mvarWithClause As String
    Private mvarWithMemberClause As String
    Private mvarWithSetClause As String
    Private mvarFromClause As String
    Private mvarWhereClause As String
    Private mvarMemberPropertyClause As String
    ''' <summary>
    ''' Filled only by the ParserMemberProperties setter: one AND-joined group of conditions per
    ''' property.
    ''' </summary>
    Private mvarMemberPropertyFilterClause As String
    ''' <summary>
    ''' Assigned only by the constructors that take parser objects, and only when that collection is
    ''' non-empty. ExtractMembers uses it without a null check, so it must be set before that call.
    ''' </summary>
    Private mvarParserObjects As ParserObjects
    ''' <summary>
    ''' Rebuilt from scratch by both Extract methods, or created empty by the ParserHeirarchies
    ''' getter. The clause properties read the field itself, so they treat Nothing and an empty list
    ''' the same way.
    ''' </summary>
    Private mvarParserHeirarchies As ParserHeirarchies
    Private mvarParserFilterMembers As ParserFilterMembers
    Private mvarParserMemberProperties As ParserMemberProperties
    Private mvarParserFunctions As ParserFunctions
    Private mvarIsNullableAxis As Boolean
    Private mvarEnableDistinctMembers As Boolean
    ''' <summary>
    ''' Wanted order of hierarchy unique names. The Extract methods use it only when it names
    ''' exactly the hierarchies they extracted.
    ''' </summary>
    Private mvarOrganizeDimensions As CPStrings
    Private mvarCPHeirarchies As CPHeirarchies
    Private mvarUseGenerateFunction As Boolean
    ''' <summary>
    ''' Extra WITH text. WithClause appends it only while UseGenerateFunction is True and the text
    ''' is non-empty.
    ''' </summary>
    Private mvarGenerateWithClause As String
    ''' <summary>
    ''' IsAllMember and IsShortName are copied onto the parser objects by ExtractMembers, not when
    ''' they are set.
    ''' </summary>
    Public IsAllMember As Boolean = True
    Public IsShortName As Boolean = True
    ''' <summary>
    ''' Clears and releases the five parser collections. OrganizeDimensions and CPHeirarchies are
    ''' left as they are. Afterwards WithMemberClause and WithSetClause return "", and the
    ''' ParserHeirarchies getter hands out a new empty list.
    ''' </summary>
    Public Sub CleanupAll()
        If Not mvarParserObjects Is Nothing Then
            mvarParserObjects.Clear()
            mvarParserObjects = Nothing
        End If
        If Not mvarParserHeirarchies Is Nothing Then
            mvarParserHeirarchies.Clear()
            mvarParserHeirarchies = Nothing
        End If
        If Not mvarParserFilterMembers Is Nothing Then
            mvarParserFilterMembers.Clear()
            mvarParserFilterMembers = Nothing
        End If
        If Not mvarParserMemberProperties Is Nothing Then
            mvarParserMemberProperties.Clear()
            mvarParserMemberProperties = Nothing
        End If
        If Not mvarParserFunctions Is Nothing Then
            mvarParserFunctions.Clear()
            mvarParserFunctions = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Base constructor that every other constructor chains to. It resets all clause strings and
    ''' flags and stores the two naming options.
    ''' </summary>
    Public Sub New(Optional ByVal useAllMembers As Boolean = True, Optional ByVal useShortName As Boolean = True)
        MyBase.New()
        mvarSelectClause = ""
        mvarWithClause = ""
        mvarWithMemberClause = ""
        mvarWithSetClause = ""
        mvarFromClause = ""
        mvarWhereClause = ""
        mvarMemberPropertyClause = ""
        mvarMemberPropertyFilterClause = ""
        mvarIsNullableAxis = False
        mvarEnableDistinctMembers = False
        mvarUseGenerateFunction = False
        mvarGenerateWithClause = ""
        IsAllMember = useAllMembers
        IsShortName = useShortName
    End Sub
    Dim mvarIsPivotTable As Boolean = False

    ''' <summary>
    ''' An empty or Nothing parser-object collection is ignored, which leaves mvarParserObjects as
    ''' Nothing. ParserAxisIndex stays AxisIndexUndefined with this overload.
    ''' </summary>
    Public Sub New(ByRef MyParserObjects As ParserObjects, ByVal RowHstring As String, ByVal ColHstring As String, Optional ByVal useAllMembers As Boolean = True, Optional ByVal useShortName As Boolean = True, Optional ByVal IsPivot As Boolean = False)
        Me.New(useAllMembers, useShortName)
        Me.RowH = RowHstring
        Me.ColH = ColHstring
        mvarIsPivotTable = IsPivot
        If Not MyParserObjects Is Nothing AndAlso MyParserObjects.Count > 0 Then
            mvarParserObjects = MyParserObjects
        End If
    End Sub
    ''' <summary>
    ''' Three-level pivot dictionaries, both created empty. Only the pivot constructor replaces one
    ''' of them, and it uses the same dictionary instance the caller passed.
    ''' </summary>
    Public PivotHrows As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))
    Public PivotHcolumns As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))
    ''' <summary>
    ''' Set only by the pivot constructor. ExtractMembers passes it on to the parser objects, so
    ''' with the other constructors they receive AxisIndexUndefined.
    ''' </summary>
    Dim ParserAxisIndex As ParserAxisIndex = ParserAxisIndex.AxisIndexUndefined
    Dim ServerType As OlapServerType = OlapServerType.MSOLAPServer_2000

    ''' <summary>
    ''' The AxisIndexEnum of the first parser object decides where Pivot goes. For example, 0 gives
    ''' AxisIndexColumns and fills PivotHrows, while 1 gives AxisIndexRows and fills PivotHcolumns.
    ''' Any other value, or an empty collection, leaves the axis undefined and drops Pivot.
    ''' </summary>
    Public Sub New(ByRef Pivot As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))), ByRef MyParserObjects As ParserObjects, ByVal RowHstring As String, ByVal ColHstring As String, Optional ByVal useAllMembers As Boolean = True, Optional ByVal useShortName As Boolean = True, Optional ByVal IsPivot As Boolean = False)

        Me.New(useAllMembers, useShortName)
        Me.RowH = RowHstring
        Me.ColH = ColHstring
        mvarIsPivotTable = IsPivot
        If Not MyParserObjects Is Nothing AndAlso MyParserObjects.Count > 0 Then
            mvarParserObjects = MyParserObjects
        End If
        If Not MyParserObjects Is Nothing AndAlso MyParserObjects.Count > 0 Then
            If MyParserObjects(0).AxisIndexEnum = 0 Then
                ParserAxisIndex = ParserAxisIndex.AxisIndexColumns
            ElseIf MyParserObjects(0).AxisIndexEnum = 1 Then
                ParserAxisIndex = ParserAxisIndex.AxisIndexRows
            End If
        End If
        ' Pivot goes to the dictionary of the opposite axis: a column-axis designer keeps the row
        ' pivot headers, and a row-axis designer keeps the column headers.
        If ParserAxisIndex = ParserAxisIndex.AxisIndexColumns Then
            PivotHrows = Pivot
        ElseIf ParserAxisIndex = ParserAxisIndex.AxisIndexRows Then
            PivotHcolumns = Pivot
        End If
    End Sub
    ''' <summary>
    ''' Indicates if it needs to return the pivot table for the current parser designer.
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <returns>IsPivotTable</returns>
    Public Property IsPivotTable() As Boolean
        Get
            Return mvarIsPivotTable
        End Get
        Set(ByVal Value As Boolean)
            mvarIsPivotTable = Value
        End Set
    End Property

    ''' <summary>
    ''' Resolves the measure unique name using the MDX Metadata Measures hierarchy unique name.<para></para>
    ''' Example Measures Hierarchy unique name = [Measures].
    ''' </summary>
    ''' <returns>Measures HUN</returns>
    Public Property measuresHUN() As String
        Get
            Return mvarMeasuresHierarchyUniqueName
        End Get
        Set(ByVal Value As String)
            mvarMeasuresHierarchyUniqueName = Value
        End Set
    End Property

    ''' <summary>
    ''' RowH and ColH are set by the constructors and passed on to the parser objects in
    ''' ExtractMembers.
    ''' </summary>
    Dim mvarRowH As String
    Public Property RowH() As String
        Get
            Return mvarRowH
        End Get
        Set(ByVal Value As String)
            mvarRowH = Value

        End Set
    End Property
    Dim mvarColH As String
    Public Property ColH() As String
        Get
            Return mvarColH
        End Get
        Set(ByVal Value As String)
            mvarColH = Value
        End Set
    End Property

    Dim SubtotalString As String = ""

    ''' <summary>
    ''' Creates an empty list on first read, so callers never get Nothing from it, even after
    ''' CleanupAll.
    ''' </summary>
    Public ReadOnly Property ParserHeirarchies() As ParserHeirarchies
        Get
            If mvarParserHeirarchies Is Nothing Then
                mvarParserHeirarchies = New ParserHeirarchies()
            End If
            Return mvarParserHeirarchies
        End Get
    End Property

    ''' <summary>
    ''' Represents the select list of the MDX Command Clause
    ''' </summary>
    ''' <returns>SelectClauseString</returns>
    ''' <remarks>
    ''' Contains only the dimesions selection that will be mapped to the Cube columns when filling the dataset. 
    ''' </remarks>
    Public Overridable ReadOnly Property SelectClause() As String
        Get
            Return mvarSelectClause
        End Get
    End Property

    ''' <summary>
    ''' Returns the MDX Command Clause From part given the cubeName
    ''' </summary>
    ''' <value>CubeName</value>
    ''' <returns>FromClauseString</returns>
    Public Overridable ReadOnly Property FromClause(ByVal CubeName As String) As String
        Get
            mvarFromClause = ""
            mvarFromClause &= "|"
            mvarFromClause &= "FROM |"
            mvarFromClause &= "[" & CubeName & "]|"
            mvarFromClause = OptimizeMdxCommand(mvarFromClause)
            Return mvarFromClause
        End Get
    End Property

    ''' <summary>
    ''' Returns the MDX Command Clause With part.
    ''' </summary>
    ''' <returns>WithClauseString</returns>
    Public Overridable ReadOnly Property WithClause() As String
        Get
            mvarWithClause = ""
            If Not mvarParserHeirarchies Is Nothing AndAlso mvarParserHeirarchies.Count > 0 Then
                For Each ServerObjectHeirarchy As ParserHeirarchy In mvarParserHeirarchies
                    If Not ServerObjectHeirarchy.ParserMembers Is Nothing AndAlso ServerObjectHeirarchy.ParserMembers.Count > 0 Then
                        For Each parserMemberObject As ParserMember In ServerObjectHeirarchy.ParserMembers
                            If Not parserMemberObject.WithExpression.Equals(String.Empty) Then
                                mvarWithClause &= parserMemberObject.WithExpression
                            End If
                        Next
                    End If
                Next
            End If

            If Not mvarParserFunctions Is Nothing AndAlso mvarParserFunctions.Count > 0 Then
                For Each parserFunctionObject As ParserFunction In mvarParserFunctions
                    If parserFunctionObject.WithExpression <> "" Then
                        mvarWithClause &= parserFunctionObject.WithExpression
                    End If
                Next
            End If

            If UseGenerateFunction AndAlso mvarGenerateWithClause <> "" Then
                mvarWithClause &= mvarGenerateWithClause
            End If
            ' This goes through the CPHeirarchies property, whose getter creates an empty
            ' collection, so the Nothing test never stops the loop. Any exception inside the loop
            ' is swallowed, and the text appended before it is kept.
            If Not CPHeirarchies Is Nothing AndAlso CPHeirarchies.Count > 0 Then
                Try
                    For Each cpheir As CPHeirarchy In CPHeirarchies
                        If cpheir.CPInnerFunctions.Count > 0 Then
                            For Each cpinnerFunc As CPInnerFunction In cpheir.CPInnerFunctions
                                mvarWithClause &= cpinnerFunc.WithExpression
                            Next
                        End If
                    Next
                Catch ex As Exception

                End Try
            End If

            ' An empty WITH clause is returned as "" without calling OptimizeMdxCommand.
            If mvarWithClause <> "" Then
                mvarWithClause = OptimizeMdxCommand(mvarWithClause)
            End If

            Return mvarWithClause
        End Get

    End Property

    ''' <summary>
    ''' Returns the MDX Command Clause With Member part.
    ''' </summary>
    ''' <returns>WithMember String</returns>
    Public Overridable ReadOnly Property WithMemberClause() As String
        Get
            mvarWithMemberClause = ""
            If mvarParserHeirarchies Is Nothing Then
                Return mvarWithMemberClause
            End If
            If mvarParserHeirarchies.Count <= 0 Then
                Return mvarWithMemberClause
            End If
            For Each ServerObjectHeirarchy As ParserHeirarchy In mvarParserHeirarchies
                If Not ServerObjectHeirarchy Is Nothing Then
                    If Not ServerObjectHeirarchy.ParserMembers Is Nothing Then
                        If ServerObjectHeirarchy.ParserMembers.Count > 0 Then
                            For Each parserMemberObject As ParserMember In ServerObjectHeirarchy.ParserMembers
                                If Not parserMemberObject.WithMemberExpression.Equals(String.Empty) Then
                                    mvarWithMemberClause &= parserMemberObject.WithMemberExpression
                                End If
                            Next
                        End If
                    End If
                End If
            Next

            mvarWithMemberClause = OptimizeMdxCommand(mvarWithMemberClause)
            Return mvarWithMemberClause
        End Get
    End Property

    ''' <summary>
    ''' Returns the MDX Command Clause With Set part.
    ''' </summary>
    Public Overridable ReadOnly Property WithSetClause() As String
        Get
            mvarWithSetClause = String.Empty
            If mvarParserHeirarchies Is Nothing Then
                Return mvarWithSetClause
            End If
            If mvarParserHeirarchies.Count <= 0 Then
                Return mvarWithSetClause
            End If
            For Each ServerObjectHeirarchy As ParserHeirarchy In mvarParserHeirarchies
                If Not ServerObjectHeirarchy Is Nothing Then
                    If Not ServerObjectHeirarchy.ParserMembers Is Nothing Then
                        If ServerObjectHeirarchy.ParserMembers.Count > 0 Then
                            For Each parserMemberObject As ParserMember In ServerObjectHeirarchy.ParserMembers
                                If Not parserMemberObject.WithSetExpression.Equals(String.Empty) Then
                                    mvarWithSetClause &= parserMemberObject.WithSetExpression
                                End If
                            Next
                        End If
                    End If
                End If
            Next

            mvarWithSetClause = OptimizeMdxCommand(mvarWithSetClause)
            Return mvarWithSetClause
        End Get
    End Property

    ''' <summary>
    ''' Returns the MDX Command Clause Member Property part.
    ''' </summary>
    Public Overridable ReadOnly Property MemberPropertyClause() As String
        Get
            Return mvarMemberPropertyClause
        End Get
    End Property

    ''' <summary>
    ''' Returns the field directly, with no lazy creation, so the result may be Nothing.
    ''' </summary>
    Public Overridable ReadOnly Property ParserFilterMembers() As ParserFilterMembers
        Get
            Return mvarParserFilterMembers
        End Get
    End Property

    Public Property IsNullableAxis() As Boolean
        Get
            Return mvarIsNullableAxis
        End Get
        Set(ByVal Value As Boolean)
            mvarIsNullableAxis = Value
        End Set
    End Property

    Public Property EnableDistinctMembers() As Boolean
        Get
            Return mvarEnableDistinctMembers
        End Get
        Set(ByVal Value As Boolean)
            mvarEnableDistinctMembers = Value
        End Set
    End Property


    ''' <summary>
    ''' The setter stores the collection and, when it is non-empty, rebuilds both the DIMENSION
    ''' PROPERTIES clause and the member-property filter. A property of a parent-child hierarchy is
    ''' written as HierarchyUniqueName.[Name]; any other property uses PropertyUniqueName. For
    ''' example, "[Product].[Color]" followed by parent-child "Title" on "[Employee]" gives
    ''' "|DIMENSION PROPERTIES|[Product].[Color],|[Employee].[Title]|".
    ''' </summary>
    Public Property ParserMemberProperties() As ParserMemberProperties
        Get
            Return mvarParserMemberProperties
        End Get
        Set(ByVal Value As ParserMemberProperties)
            mvarParserMemberProperties = Value
            If mvarParserMemberProperties Is Nothing Then
                Exit Property
            End If
            If mvarParserMemberProperties.Count <= 0 Then
                Exit Property
            End If
            Dim i As Integer
            Dim serverMemberObjectProperty As ParserMemberProperty
            Dim strMemberPropertyFilterClause As String
            Dim strTmpMemberPropertyClause As String = ""
            i = 0
            ' The clause is replaced here, not appended to, so each assignment discards the
            ' previous property list.
            mvarMemberPropertyClause = "|DIMENSION PROPERTIES|"
            For Each serverMemberObjectProperty In mvarParserMemberProperties
                strTmpMemberPropertyClause = ""
                If Not serverMemberObjectProperty.Level Is Nothing AndAlso Not serverMemberObjectProperty.Level.Heirarchy Is Nothing AndAlso serverMemberObjectProperty.Level.Heirarchy.IsParentChildHierarchy Then
                    strTmpMemberPropertyClause = serverMemberObjectProperty.Level.HierarchyUniqueName & ".[" & serverMemberObjectProperty.Name & "]"
                    ' i counts properties, so only the last one gets no comma. With three
                    ' properties, i = 2 is the last.
                    If i = mvarParserMemberProperties.Count - 1 Then
                        mvarMemberPropertyClause &= strTmpMemberPropertyClause & "|"
                    Else
                        mvarMemberPropertyClause &= strTmpMemberPropertyClause & ",|"
                    End If
                Else
                    If i = mvarParserMemberProperties.Count - 1 Then
                        mvarMemberPropertyClause &= serverMemberObjectProperty.PropertyUniqueName & "|"
                    Else
                        mvarMemberPropertyClause &= serverMemberObjectProperty.PropertyUniqueName & ",|"
                    End If
                End If
                i += 1
            Next
            ' Within one property, conditions are joined by each condition's own connector, and
            ' ParserNone adds nothing. Between properties, the groups are joined with AND. AnyGroupWritten
            ' records whether any group has been written yet.
            mvarMemberPropertyFilterClause = ""
            ' Starts False. A property with no conditions adds no group and does not set it, so
            ' the first property that does have conditions gets no leading AND.
            Dim AnyGroupWritten As Boolean
            For Each serverMemberObjectProperty In mvarParserMemberProperties
                strMemberPropertyFilterClause = ""
                If Not serverMemberObjectProperty.FilterConditions Is Nothing Then
                    If serverMemberObjectProperty.FilterConditions.Count > 0 Then
                        Dim filterCondition As ParserFilterCondition
                        For Each filterCondition In serverMemberObjectProperty.FilterConditions
                            ' The connector is written before its own condition's text, so it
                            ' links that condition to the previous one in the same property.
                            Select Case filterCondition.FilterExpressionConnector
                                Case ParserParameterExpressionConnector.ExpressionNone
                                    strMemberPropertyFilterClause &= ""
                                Case ParserParameterExpressionConnector.ExpressionAnd
                                    strMemberPropertyFilterClause &= " AND "
                                Case ParserParameterExpressionConnector.ExpressionOr
                                    strMemberPropertyFilterClause &= " OR "
                                Case ParserParameterExpressionConnector.ExpressionAndNot
                                    strMemberPropertyFilterClause &= " AND NOT "
                                Case ParserParameterExpressionConnector.ExpressionOrNot
                                    strMemberPropertyFilterClause &= " OR NOT "
                            End Select
                            ' Either branch writes the hierarchy unique name text, because in the
                            ' first branch the two names are equal. The property is then read by
                            ' DisplayName from the current member.
                            If serverMemberObjectProperty.DimensionUniqueName = serverMemberObjectProperty.HierarchyUniqueName Then
                                strMemberPropertyFilterClause &= serverMemberObjectProperty.DimensionUniqueName & _
                                ".CurrentMember.Properties(""" & serverMemberObjectProperty.DisplayName & """) "
                            Else
                                strMemberPropertyFilterClause &= serverMemberObjectProperty.HierarchyUniqueName & _
                                ".CurrentMember.Properties(""" & serverMemberObjectProperty.DisplayName & """) "
                            End If

                            ' An operator value not listed here appends nothing between the
                            ' property and the value.
                            Select Case filterCondition.FilterOperator
                                Case ParserParameterOperator.OperatorLess
                                    strMemberPropertyFilterClause &= " < "
                                Case ParserParameterOperator.OperatorLessOrEqual
                                    strMemberPropertyFilterClause &= " <= "
                                Case ParserParameterOperator.OperatorEqual
                                    strMemberPropertyFilterClause &= " = "
                                Case ParserParameterOperator.OperatorMoreOrEqual
                                    strMemberPropertyFilterClause &= " >= "
                                Case ParserParameterOperator.OperatorMore
                                    strMemberPropertyFilterClause &= " > "
                                Case ParserParameterOperator.OperatorDifferent
                                    strMemberPropertyFilterClause &= " <> "

                            End Select
                            ' The value is always written as a quoted string literal, with
                            ' embedded double quotes doubled. For example, 5"x becomes "5""x"".
                            strMemberPropertyFilterClause &= " """ & Replace(filterCondition.FilterExpression, """", """""") & """"
                        Next
                        ' Groups from different properties are joined with AND whatever connectors
                        ' appear inside them.
                        If Not AnyGroupWritten Then
                            mvarMemberPropertyFilterClause &= strMemberPropertyFilterClause
                        Else
                            mvarMemberPropertyFilterClause &= " AND " & strMemberPropertyFilterClause
                        End If
                        AnyGroupWritten = True
                    End If
                End If
            Next
            ' Trimming removes the trailing space left by the property reference and any leading
            ' space from a first connector.
            mvarMemberPropertyFilterClause = mvarMemberPropertyFilterClause.Trim()
        End Set
    End Property

    ''' <summary>
    ''' Only stores the collection; WithClause reads it on each evaluation.
    ''' </summary>
    Public Property ParserFunctions() As ParserFunctions
        Get
            Return mvarParserFunctions
        End Get
        Set(ByVal Value As ParserFunctions)
            mvarParserFunctions = Value
        End Set
    End Property

    ''' <summary>
    ''' Created empty on first read, so the Extract methods can use its Count without a null check.
    ''' </summary>
    Public Property OrganizeDimensions() As CPStrings
        Get
            If mvarOrganizeDimensions Is Nothing Then
                mvarOrganizeDimensions = New CPStrings()
            End If
            Return mvarOrganizeDimensions
        End Get
        Set(ByVal Value As CPStrings)
            mvarOrganizeDimensions = Value
        End Set

    End Property
    Public Property CPHeirarchies() As CPHeirarchies
        Get
            If mvarCPHeirarchies Is Nothing Then
                mvarCPHeirarchies = New CPHeirarchies()
            End If
            Return mvarCPHeirarchies
        End Get
        Set(ByVal Value As CPHeirarchies)
            mvarCPHeirarchies = Value
        End Set
    End Property
    Public Property UseGenerateFunction() As Boolean
        Get
            Return mvarUseGenerateFunction
        End Get
        Set(ByVal Value As Boolean)
            mvarUseGenerateFunction = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds the hierarchy list from parser objects whose IsIncluded is True, one hierarchy per
    ''' object. The measure and time flags come from ServerObject, so each included object's
    ''' ServerObject must be an IHierarchy, or the cast throws outside the Try.
    ''' </summary>
    Private Sub ExtractHeirarchies_CheckBoxes()
        ' The list is replaced before the null checks, so an early exit leaves an empty list, not
        ' the old one.
        mvarParserHeirarchies = New ParserHeirarchies()
        Dim intCount As Integer
        Dim parserHeirarchieObject As ParserHeirarchy
        Dim sObject As ParserObject
        If mvarParserObjects Is Nothing Then
            Exit Sub
        End If
        If mvarParserObjects.Count <= 0 Then
            Exit Sub
        End If
        For Each sObject In mvarParserObjects
            If sObject.IsIncluded Then
                parserHeirarchieObject = New ParserHeirarchy(sObject.HierarchyUniqueName)
                parserHeirarchieObject.IsMeasure = CType(sObject.ServerObject, IHierarchy).Heirarchy.IsMeasureHierarchy
                parserHeirarchieObject.IsTime = CType(sObject.ServerObject, IHierarchy).Heirarchy.IsTimeHierarchy
                intCount = mvarParserHeirarchies.Add(parserHeirarchieObject)
            End If
        Next

        Try
            Dim areincluded As Boolean = True

            ' Reordering happens only when both lists are non-empty and the same length. Otherwise
            ' the list stays in object order.
            If Not mvarParserHeirarchies.Count > 0 OrElse Not OrganizeDimensions.Count > 0 OrElse Not mvarParserHeirarchies.Count = OrganizeDimensions.Count Then
                GoTo skip
            End If
            For Each heir As ParserHeirarchy In mvarParserHeirarchies
                ' If any hierarchy's name lookup in OrganizeDimensions returns Nothing, the
                ' reordering is cancelled.
                If OrganizeDimensions.Item(heir.UniqueName) Is Nothing Then
                    areincluded = False
                    Exit For
                End If
            Next
            If areincluded Then
                Dim heirs As New ParserHeirarchies
                Dim i As Integer = 0
                ' For each position in OrganizeDimensions, the first hierarchy whose name matches
                ' without regard to case is taken; i moves in step with faza. For example,
                ' hierarchies [Time],[Product] with OrganizeDimensions "[product]","[time]" become
                ' [Product],[Time], keeping their flags.
                For faza As Integer = 0 To OrganizeDimensions.Count - 1
                    For Each heir As ParserHeirarchy In mvarParserHeirarchies
                        If heir.UniqueName.ToUpper = OrganizeDimensions.Item(i).ToUpper Then
                            heirs.Add(heir)
                            Exit For
                        End If
                    Next
                    i = i + 1
                Next
                ' The existing collection is refilled rather than replaced. Any exception during
                ' reordering is swallowed, and the list is left as it was at that moment.
                mvarParserHeirarchies.Clear()
                For Each heir As ParserHeirarchy In heirs
                    mvarParserHeirarchies.Add(heir)
                Next
            End If
        Catch ex As Exception
        End Try
skip:
    End Sub

    ''' <summary>
    ''' Like ExtractHeirarchies_CheckBoxes, except that it ignores IsIncluded and sets no measure or
    ''' time flags. When reordering applies, it throws away the built hierarchies and creates new
    ''' ones from the OrganizeDimensions names, so the spelling and case come from that list.
    ''' </summary>
    Private Sub ExtractHeirarchies()
        mvarParserHeirarchies = New ParserHeirarchies()
        Dim intCount As Integer
        Dim parserHeirarchieObject As ParserHeirarchy
        Dim sObject As ParserObject
        If mvarParserObjects Is Nothing Then
            Exit Sub
        End If
        If mvarParserObjects.Count <= 0 Then
            Exit Sub
        End If
        For Each sObject In mvarParserObjects
            parserHeirarchieObject = New ParserHeirarchy(sObject.HierarchyUniqueName)
            intCount = mvarParserHeirarchies.Add(parserHeirarchieObject)
        Next


        Try
            Dim areincluded As Boolean = True

            If Not mvarParserHeirarchies.Count > 0 OrElse Not OrganizeDimensions.Count > 0 OrElse Not mvarParserHeirarchies.Count = OrganizeDimensions.Count Then
                GoTo skip
            End If
            For Each heir As ParserHeirarchy In mvarParserHeirarchies
                If OrganizeDimensions.Item(heir.UniqueName) Is Nothing Then
                    areincluded = False
                    Exit For
                End If
            Next
            If areincluded Then
                mvarParserHeirarchies.Clear()
                For index As Integer = 0 To OrganizeDimensions.Count - 1
                    parserHeirarchieObject = New ParserHeirarchy(OrganizeDimensions.Item(index))
                    mvarParserHeirarchies.Add(parserHeirarchieObject)

                Next
            End If
        Catch ex As Exception
        End Try
skip:
    End Sub
    ''' <summary>
    ''' Copies the naming options, axis, RowH and ColH onto the parser objects, then has them
    ''' extract members into mvarParserHeirarchies as it stands. That list is Nothing until an
    ''' Extract method or the ParserHeirarchies getter creates it.
    ''' </summary>
    Private Sub ExtractMembers()
        mvarParserObjects.IsAllMember = IsAllMember
        mvarParserObjects.IsShortNAme = IsShortName
        mvarParserObjects.ParserAxisIndex = ParserAxisIndex
        mvarParserObjects.RowH = RowH
        mvarParserObjects.ColH = ColH

        mvarParserObjects.ExtractMembers(mvarParserHeirarchies)
    End Sub
#End Region


End Class
