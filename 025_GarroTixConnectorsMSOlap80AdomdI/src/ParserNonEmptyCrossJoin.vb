' Builds MDX query text for a set of parser objects and crossjoins the members of the hierarchies
' they belong to. The parser objects come from the constructor or from WhereClause.
' ExtractHeirarchies and ExtractMembers turn them into hierarchies that each hold ParserMember
' entries, and both PrepareMdxCommand and WhereClause rerun that extraction before they build any
' text. PrepareMdxCommand stores one axis, or a bare set, for SelectClause, wrapped by NON EMPTY,
' Filter, Distinct and set functions as ParserMemberProperties, ParserFunctions, IsNullableAxis
' and EnableDistinctMembers direct, so those must be set before it runs. The With, From and Where
' builders return the other clauses, and GetMdxCommand puts the calculated members made by
' WhereClause in front of a command. All text is written with "|" marking a line break and is then
' normalised by OptimizeMdxCommand.
Option Explicit On 
Option Strict On

Public Class ParserNonEmptyCrossJoin

#Region "Constructors"

    ''' <summary>
    ''' Both wrappers start off. No parser objects are stored, so PrepareMdxCommand returns False
    ''' until objects arrive through WhereClause.
    ''' </summary>
    Public Sub New()
        mvarIsNullableAxis = False
        mvarEnableDistinctMembers = False
    End Sub

    ''' <summary>
    ''' An empty or Nothing collection is ignored, which leaves mvarParserObjects unset and makes
    ''' later extraction produce no hierarchies.
    ''' </summary>
    Public Sub New(ByRef MyParserObjects As ParserObjects)
        Me.New()
        If MyParserObjects Is Nothing = False Then
            If MyParserObjects.Count > 0 Then mvarParserObjects = MyParserObjects
        End If
    End Sub

#End Region

#Region "Public Properties"

#Region "Normal properties"

    ''' <summary>
    ''' Empty until PrepareMdxCommand has succeeded. After that it holds the text of the last axis
    ''' prepared, already passed through OptimizeMdxCommand.
    ''' </summary>
    Public Overridable ReadOnly Property SelectClause() As String
        Get
            Return mvarSelectClause
        End Get
    End Property

    ''' <summary>
    ''' Default indexed property, so the instance can be indexed by cube name. For a cube named
    ''' Sales, "|FROM |[Sales]|" becomes "FROM " and "[Sales]" on two lines after normalising. The
    ''' name is wrapped in brackets as given.
    ''' </summary>
    Default Public Overridable ReadOnly Property FromClause(ByVal CubeName As String) As String
        Get
            mvarFromClause = ""
            mvarFromClause += "|"
            mvarFromClause += "FROM |"
            mvarFromClause += "[" & CubeName & "]|"
            mvarFromClause = OptimizeMdxCommand(mvarFromClause)
            Return mvarFromClause
        End Get
    End Property

    ''' <summary>
    ''' Rebuilt on every read from the hierarchies of the last extraction, so it stays empty until
    ''' PrepareMdxCommand or WhereClause has run. It joins each member's WithExpression, which
    ''' ExtractMembers fills from measures and from aggregate parallel-period members. No separator
    ''' is added between expressions.
    ''' </summary>
    Public Overridable ReadOnly Property WithClause() As String
        Get
            mvarWithClause = String.Empty
            If mvarHeirarchies Is Nothing = True Then Return mvarWithClause
            If mvarHeirarchies.Count <= 0 Then Return mvarWithClause
            For Each MyHeirarchy As ParserHeirarchy In mvarHeirarchies
                If MyHeirarchy Is Nothing = False Then
                    If MyHeirarchy.ParserMembers Is Nothing = False Then
                        If MyHeirarchy.ParserMembers.Count > 0 Then
                            For Each MyMember As ParserMember In MyHeirarchy.ParserMembers
                                If MyMember.WithExpression.Equals(String.Empty) = False Then
                                    mvarWithClause += MyMember.WithExpression
                                End If
                            Next
                        End If
                    End If
                End If
            Next
            mvarWithClause = OptimizeMdxCommand(mvarWithClause)
            Return mvarWithClause
        End Get
    End Property

    ''' <summary>
    ''' Same walk as WithClause, but over WithMemberExpression, which ExtractMembers fills only from
    ''' local calculated members.
    ''' </summary>
    Public Overridable ReadOnly Property WithMemberClause() As String
        Get
            mvarWithMemberClause = String.Empty
            If mvarHeirarchies Is Nothing = True Then Return mvarWithMemberClause
            If mvarHeirarchies.Count <= 0 Then Return mvarWithMemberClause
            For Each MyHeirarchy As ParserHeirarchy In mvarHeirarchies
                If MyHeirarchy Is Nothing = False Then
                    If MyHeirarchy.ParserMembers Is Nothing = False Then
                        If MyHeirarchy.ParserMembers.Count > 0 Then
                            For Each MyMember As ParserMember In MyHeirarchy.ParserMembers
                                If MyMember.WithMemberExpression.Equals(String.Empty) = False Then
                                    mvarWithMemberClause += MyMember.WithMemberExpression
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
    ''' Same walk over WithSetExpression, which ExtractMembers fills from local calculated sets and
    ''' from named sets of global scope.
    ''' </summary>
    Public Overridable ReadOnly Property WithSetClause() As String
        Get
            mvarWithSetClause = String.Empty
            If mvarHeirarchies Is Nothing = True Then Return mvarWithSetClause
            If mvarHeirarchies.Count <= 0 Then Return mvarWithSetClause
            For Each MyHeirarchy As ParserHeirarchy In mvarHeirarchies
                If MyHeirarchy Is Nothing = False Then
                    If MyHeirarchy.ParserMembers Is Nothing = False Then
                        If MyHeirarchy.ParserMembers.Count > 0 Then
                            For Each MyMember As ParserMember In MyHeirarchy.ParserMembers
                                If MyMember.WithSetExpression.Equals(String.Empty) = False Then
                                    mvarWithSetClause += MyMember.WithSetExpression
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
    ''' Built by the ParserMemberProperties setter. It begins and ends with "|", so
    ''' PrepareMdxCommand can place it between the set and ON AXIS without adding breaks of its own.
    ''' </summary>
    Public Overridable ReadOnly Property MemberPropertyClause() As String
        Get
            Return mvarMemberPropertyClause
        End Get
    End Property

    ''' <summary>
    ''' Filled anew by each WhereClause call with one Aggregate calculated member per hierarchy that
    ''' has several members. The WHERE text names these members, so they must be sent in a WITH
    ''' block, for example through GetMdxCommand.
    ''' </summary>
    Public Overridable ReadOnly Property ParserFilterMembers() As ParserFilterMembers
        Get
            Return mvarParserFilterMembers
        End Get
    End Property

#End Region

#Region "Read-write properties"

    ''' <summary>
    ''' When True, PrepareMdxCommand puts NON EMPTY before the column or row set. It has no effect
    ''' on the filter axis or on an undefined axis.
    ''' </summary>
    Public Property IsNullableAxis() As Boolean
        Get
            Return mvarIsNullableAxis
        End Get
        Set(ByVal Value As Boolean)
            mvarIsNullableAxis = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, PrepareMdxCommand wraps the column or row set, inside any Filter, in Distinct(
    ''' ... ).
    ''' </summary>
    Public Property EnableDistinctMembers() As Boolean
        Get
            Return mvarEnableDistinctMembers
        End Get
        Set(ByVal Value As Boolean)
            mvarEnableDistinctMembers = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter builds both the DIMENSION PROPERTIES clause and the property filter clause at
    ''' once, so it must run before PrepareMdxCommand for them to appear in the axis.
    ''' </summary>
    Public Property ParserMemberProperties() As ParserMemberProperties
        Get
            Return mvarParserMemberProperties
        End Get
        Set(ByVal Value As ParserMemberProperties)
            mvarParserMemberProperties = Value
            If mvarParserMemberProperties Is Nothing = True Then Exit Property
            If mvarParserMemberProperties.Count <= 0 Then Exit Property
            Dim MyPropertyCounter As Integer = 0
            ' For two properties [A] and [B] this gives "|DIMENSION PROPERTIES|[A],|[B]|", that
            ' is, each name on its own line with a comma after every name but the last.
            mvarMemberPropertyClause = "|DIMENSION PROPERTIES|"
            For Each MyProperty As ParserMemberProperty In mvarParserMemberProperties
                ' The loop counter finds the last property so that it gets no trailing comma.
                If MyPropertyCounter = mvarParserMemberProperties.Count - 1 Then
                    mvarMemberPropertyClause = mvarMemberPropertyClause & MyProperty.PropertyUniqueName & "|"
                Else
                    mvarMemberPropertyClause = mvarMemberPropertyClause & MyProperty.PropertyUniqueName & ",|"
                End If
                MyPropertyCounter = MyPropertyCounter + 1
            Next
            ' The filter clause is rebuilt from nothing on each assignment, so earlier conditions
            ' do not accumulate.
            mvarMemberPropertyFilterClause = ""
            Dim MyPropertyFilter As ParserFilterCondition
            Dim MyPropertyFilterExpression As String
            ' Despite its name this is a flag. It records whether any property has already
            ' contributed conditions, so that AND is placed only between properties.
            Dim MyPropertyFilterCounter As Boolean = False
            For Each MyProperty As ParserMemberProperty In mvarParserMemberProperties
                MyPropertyFilterExpression = ""

                If MyProperty.FilterConditions Is Nothing = False Then
                    If MyProperty.FilterConditions.Count > 0 Then


                        ' Conditions of one property are chained using each condition's own
                        ' connector, so the first condition is expected to carry ExpressionNone.
                        ' ExpressionAndNot becomes AND NOT and ExpressionOrNot becomes OR NOT.
                        For Each MyPropertyFilter In MyProperty.FilterConditions
                            Select Case MyPropertyFilter.FilterExpressionConnector
                                Case ParserParameterExpressionConnector.ExpressionNone
                                    MyPropertyFilterExpression = MyPropertyFilterExpression & ""
                                Case ParserParameterExpressionConnector.ExpressionAnd
                                    MyPropertyFilterExpression = MyPropertyFilterExpression & " AND "
                                Case ParserParameterExpressionConnector.ExpressionOr
                                    MyPropertyFilterExpression = MyPropertyFilterExpression & " OR "
                                Case ParserParameterExpressionConnector.ExpressionAndNot
                                    MyPropertyFilterExpression = MyPropertyFilterExpression & " AND NOT "
                                Case ParserParameterExpressionConnector.ExpressionOrNot
                                    MyPropertyFilterExpression = MyPropertyFilterExpression & " OR NOT "
                            End Select

                            ' Both branches read the property through the CurrentMember of the
                            ' property's hierarchy. For hierarchy [Product].[Color], display name
                            ' Color and an Equal condition on Red, the text is
                            ' [Product].[Color].CurrentMember.Properties("Color")  =  "Red".
                            If MyProperty.DimensionUniqueName = MyProperty.HierarchyUniqueName Then
                                MyPropertyFilterExpression = MyPropertyFilterExpression & MyProperty.DimensionUniqueName & ".CurrentMember.Properties(" & Chr(34) & MyProperty.DisplayName & Chr(34) & ") "
                            Else
                                MyPropertyFilterExpression = MyPropertyFilterExpression & MyProperty.HierarchyUniqueName & ".CurrentMember.Properties(" & Chr(34) & MyProperty.DisplayName & Chr(34) & ") "
                            End If

                            ' OperatorNot is written as <>. Any operator not listed here adds no
                            ' comparison sign.
                            Select Case MyPropertyFilter.FilterOperator
                                Case ParserParameterOperator.OperatorLess
                                    MyPropertyFilterExpression = MyPropertyFilterExpression & " < "
                                Case ParserParameterOperator.OperatorLessOrEqual
                                    MyPropertyFilterExpression = MyPropertyFilterExpression & " <= "
                                Case ParserParameterOperator.OperatorEqual
                                    MyPropertyFilterExpression = MyPropertyFilterExpression & " = "
                                Case ParserParameterOperator.OperatorMoreOrEqual
                                    MyPropertyFilterExpression = MyPropertyFilterExpression & " >= "
                                Case ParserParameterOperator.OperatorMore
                                    MyPropertyFilterExpression = MyPropertyFilterExpression & " > "
                                Case ParserParameterOperator.OperatorNot
                                    MyPropertyFilterExpression = MyPropertyFilterExpression & " <> "
                            End Select
                            ' The comparison value is always placed in double quotes, so it is
                            ' compared as a string, even for the ordering operators.
                            MyPropertyFilterExpression = MyPropertyFilterExpression & " " & Chr(34) & MyPropertyFilter.FilterExpression & Chr(34)
                        Next

                        ' Conditions of different properties are joined with AND. Properties with
                        ' no conditions are skipped and add no AND.
                        If MyPropertyFilterCounter = False Then
                            mvarMemberPropertyFilterClause += MyPropertyFilterExpression
                        Else
                            mvarMemberPropertyFilterClause = mvarMemberPropertyFilterClause & " AND " & MyPropertyFilterExpression
                        End If
                        MyPropertyFilterCounter = True
                    End If
                End If

            Next

            ' Trim removes the leading space that a connector on a first condition would leave.
            ' PrepareMdxCommand treats an empty result as "no filter".
            mvarMemberPropertyFilterClause = mvarMemberPropertyFilterClause.Trim

        End Set
    End Property

    ''' <summary>
    ''' Every function whose FunctionIsLocal is False is opened around the axis set in list order
    ''' and closed by GetSetFunctionMDX in reverse order. Local functions are left out of the axis.
    ''' </summary>
    Public Property ParserFunctions() As ParserFunctions
        Get
            Return mvarParserFunctions
        End Get
        Set(ByVal Value As ParserFunctions)
            mvarParserFunctions = Value
        End Set
    End Property

#End Region

#End Region

#Region "Private routines"

    ''' <summary>
    ''' Replaces the hierarchy collection on every call and adds one ParserHeirarchy per parser
    ''' object, using its HierarchyUniqueName. ExtractMembers later finds these hierarchies by that
    ''' name.
    ''' </summary>
    Private Sub ExtractHeirarchies()
        mvarHeirarchies = New ParserHeirarchies
        If mvarParserObjects Is Nothing = True Then Exit Sub
        If mvarParserObjects.Count <= 0 Then Exit Sub
        Dim MyHeirarchy As ParserHeirarchy
        Dim MyCounter As Integer
        For Each MyParserObject As ParserObject In mvarParserObjects
            MyHeirarchy = New ParserHeirarchy(MyParserObject.HierarchyUniqueName)
            MyCounter = mvarHeirarchies.Add(MyHeirarchy)
        Next
    End Sub

    ''' <summary>
    ''' Creates one ParserMember per parser object and files it under the hierarchy named by its
    ''' HierarchyUniqueName. A member is added only when that lookup yields a hierarchy. An object
    ''' of no type adds none, and a named set with inner members adds those instead. Must run
    ''' after ExtractHeirarchies.
    ''' </summary>
    Private Sub ExtractMembers()
        ' Without hierarchies there is nothing to file members under, so the loop is skipped.
        If mvarHeirarchies Is Nothing = True Then Exit Sub
        If mvarHeirarchies.Count <= 0 Then Exit Sub

        Dim MyMemberUniqueName As String = String.Empty
        Dim MyMemberObjectID As String = String.Empty
        Dim WithMemberExpression As String = ""
        Dim MyMemberObjectEnum As ParserObjectEnum

        For Each MyParserObject As ParserObject In mvarParserObjects
            ' The aggregate WITH expression is cleared for each object, so one found for a range
            ' or time member does not carry over to the next object.
            WithMemberExpression = ""
            Select Case MyParserObject.ObjectType
                ' Hierarchies, measures, members, levels and local calculated members and sets are
                ' taken as they are: their unique name, type and ObjectID become the new member.
                Case ParserObjectEnum.Hierarchy
                    MyMemberUniqueName = MyParserObject.UniqueName
                    MyMemberObjectEnum = MyParserObject.ObjectType
                    MyMemberObjectID = MyParserObject.ObjectID
                Case ParserObjectEnum.Measure
                    MyMemberUniqueName = MyParserObject.UniqueName
                    MyMemberObjectEnum = MyParserObject.ObjectType
                    MyMemberObjectID = MyParserObject.ObjectID
                Case ParserObjectEnum.RangeMember
                    MyMemberUniqueName = MyParserObject.UniqueName
                    MyMemberObjectEnum = MyParserObject.ObjectType
                    MyMemberObjectID = MyParserObject.ObjectID
                    ' A range member's unique name can be replaced by parallel-period MDX or by
                    ' the name of an aggregate member, depending on its periods, its axis and its
                    ' default action.
                    If MyParserObject.ServerObject Is Nothing = False Then
                        ' The type test uses Is on GetType, so only an object of exactly this type
                        ' qualifies, not one of a derived type.
                        If MyParserObject.ServerObject.GetType Is GetType(Server.RangeMember) = True Then
                            Dim MyRangeMember As Server.RangeMember = CType(MyParserObject.ServerObject, Server.RangeMember)
                            If MyRangeMember.CPParallelPeriods.Count() > 0 Then
                                Dim MyClonedCPParallelPeriods As Server.CPParallelPeriods
                                ' The period collection is copied before its MDX is generated, so
                                ' that it can be put back afterwards.
                                MyClonedCPParallelPeriods = MyRangeMember.CPParallelPeriods.Clone

                                ' With parallel periods, the generated MDX takes the place of the
                                ' plain unique name on the axis.
                                MyMemberUniqueName = MyRangeMember.GetParallelPeriodsMdx(True, True)
                                ' At the CPOption_Aggregate option the axis refers to an aggregate
                                ' member by name. Its WITH expression is attached below so
                                ' that the name resolves.
                                If MyRangeMember.CPParallelPeriodOption = Server.CPParallelPeriod.CPOption.CPOption_Aggregate Then
                                    MyMemberUniqueName = MyRangeMember.PPAggregateName1(True)
                                    WithMemberExpression = MyRangeMember.PPWithMemberExpression1
                                End If
                                ' The collection is replaced by the copy taken before the MDX call
                                ' only when the count is still the same.
                                If MyRangeMember.CPParallelPeriods.Count() = MyClonedCPParallelPeriods.Count() Then
                                    MyRangeMember.CPParallelPeriods = MyClonedCPParallelPeriods
                                End If

                            ElseIf MyParserObject.AxisIndexEnum = Server.AxisIndexEnum.AxisIndexRow Then
                                ' On the row axis, a range member with a WITH expression is named
                                ' by its AggregateName, and no WITH expression is attached to it
                                ' in this branch.
                                If MyRangeMember.WithMemberExpression = "" = False Then
                                    MyMemberUniqueName = MyRangeMember.AggregateName
                                End If
                            Else
                                ' On other axes the aggregate name is used only when the default
                                ' action is the aggregate option. The member's WITH expression is
                                ' then attached so that the name resolves.
                                If MyRangeMember.DefaultAction = Server.CPParallelPeriod.CPOption.CPOption_Aggregate Then
                                    MyMemberUniqueName = MyRangeMember.AggregateName
                                    WithMemberExpression = MyRangeMember.WithMemberExpression
                                End If
                            End If
                        End If
                    End If
                ' Time members are handled by which period collections are filled. If both are
                ' filled, GetMdx is used. If only parallel periods are filled, the range-member
                ' path is repeated. If only periods-to-date are filled, GetPeriodsToDateMdx is
                ' used. If neither is filled, the plain unique name stays.
                Case ParserObjectEnum.TimeMember
                    MyMemberUniqueName = MyParserObject.UniqueName
                    MyMemberObjectEnum = MyParserObject.ObjectType
                    MyMemberObjectID = MyParserObject.ObjectID

                    If MyParserObject.ServerObject Is Nothing = False Then
                        If MyParserObject.ServerObject.GetType Is GetType(Server.TimeMember) = True Then
                            Dim MyRangeMember As Server.TimeMember = CType(MyParserObject.ServerObject, Server.TimeMember)
                            ' This branch needs both collections to be non-empty. A time member
                            ' with only one kind falls through to the branches below.
                            If MyRangeMember.CPParallelPeriods.Count() > 0 AndAlso MyRangeMember.CPPeriodsToDates.Count() > 0 Then
                                Dim MyClonedCPParallelPeriods As Server.CPParallelPeriods
                                MyClonedCPParallelPeriods = MyRangeMember.CPParallelPeriods.Clone


                                ' At the aggregate option the name is replaced just below by
                                ' PPAggregateUniqueName1, unlike the parallel-only path, which
                                ' uses PPAggregateName1.
                                MyMemberUniqueName = MyRangeMember.GetMdx(False, True)
                                If MyRangeMember.CPParallelPeriodOption = Server.CPParallelPeriod.CPOption.CPOption_Aggregate Then
                                    MyMemberUniqueName = MyRangeMember.PPAggregateUniqueName1(True)
                                    WithMemberExpression = MyRangeMember.PPWithMemberExpression1
                                End If
                                If MyRangeMember.CPParallelPeriods.Count() = MyClonedCPParallelPeriods.Count() Then
                                    MyRangeMember.CPParallelPeriods = MyClonedCPParallelPeriods
                                End If

                            ElseIf MyRangeMember.CPParallelPeriods.Count() > 0 Then
                                ' Same copy, generate and restore sequence as for range members
                                ' with parallel periods.
                                Dim MyClonedCPParallelPeriods As Server.CPParallelPeriods
                                MyClonedCPParallelPeriods = MyRangeMember.CPParallelPeriods.Clone

                                MyMemberUniqueName = MyRangeMember.GetParallelPeriodsMdx(True, True)
                                If MyRangeMember.CPParallelPeriodOption = Server.CPParallelPeriod.CPOption.CPOption_Aggregate Then
                                    MyMemberUniqueName = MyRangeMember.PPAggregateName1(True)
                                    WithMemberExpression = MyRangeMember.PPWithMemberExpression1
                                End If
                                If MyRangeMember.CPParallelPeriods.Count() = MyClonedCPParallelPeriods.Count() Then
                                    MyRangeMember.CPParallelPeriods = MyClonedCPParallelPeriods
                                End If

                            Else
                                ' Periods-to-date alone replace the name with their own MDX, and
                                ' no WITH expression is attached.
                                If MyRangeMember.CPPeriodsToDates.Count() > 0 Then
                                    MyMemberUniqueName = MyRangeMember.GetPeriodsToDateMdx(False)
                                End If

                            End If
                        End If
                    End If
                ' Members and levels enter the axis under their own unique names.
                Case ParserObjectEnum.Member
                    MyMemberUniqueName = MyParserObject.UniqueName
                    MyMemberObjectEnum = MyParserObject.ObjectType
                    MyMemberObjectID = MyParserObject.ObjectID
                Case ParserObjectEnum.Level
                    MyMemberUniqueName = MyParserObject.UniqueName
                    MyMemberObjectEnum = MyParserObject.ObjectType
                    MyMemberObjectID = MyParserObject.ObjectID
                Case ParserObjectEnum.NamedSet
                    If MyParserObject.ParserObjects Is Nothing = False Then
                        If MyParserObject.ParserObjects.Count > 0 Then
                            Dim MyParserMemberProperty As ParserObject
                            For Each MyParserMemberProperty In MyParserObject.ParserObjects
                                MyMemberUniqueName = MyParserMemberProperty.UniqueName
                                MyMemberObjectEnum = MyParserMemberProperty.ObjectType
                                MyMemberObjectID = MyParserMemberProperty.ObjectID

                                ' Each inner member of the named set becomes a member in its own
                                ' right. If it is a measure, its WITH expression is carried along.
                                Dim NewMyParserMember As New ParserMember(MyMemberUniqueName, MyMemberObjectEnum, MyMemberObjectID, True, True)
                                If MyParserMemberProperty.ServerObject Is Nothing = False Then
                                    If MyParserMemberProperty.ServerObject.GetType Is GetType(Server.Measure) = True Then
                                        If CType(MyParserMemberProperty.ServerObject, Server.Measure).WithMemberExpression = String.Empty = False Then
                                            NewMyParserMember.WithExpression = CType(MyParserMemberProperty.ServerObject, Server.Measure).WithMemberExpression
                                        End If
                                    End If
                                End If
                                ' Inner members are filed under their own hierarchy rather than
                                ' under the named set's hierarchy. One whose hierarchy is not
                                ' found is dropped.
                                Dim MyNamedSetHeirarchy As ParserHeirarchy = mvarHeirarchies.Item(MyParserMemberProperty.HierarchyUniqueName)
                                If MyNamedSetHeirarchy Is Nothing = False Then
                                    MyNamedSetHeirarchy.ParserMembers.Add(NewMyParserMember)
                                End If
                            Next
                            ' Its members stand for the set, so no member of the set is added below.
                            Continue For
                        End If
                    End If
                    ' A set without inner members is added below under its own name.
                    MyMemberUniqueName = MyParserObject.UniqueName
                    MyMemberObjectEnum = MyParserObject.ObjectType
                    MyMemberObjectID = MyParserObject.ObjectID
                ' Local calculated members go in by name. Their definition is attached below as
                ' WithMemberExpression.
                Case ParserObjectEnum.LocalCalculatedMember
                    MyMemberUniqueName = MyParserObject.UniqueName
                    MyMemberObjectEnum = MyParserObject.ObjectType
                    MyMemberObjectID = MyParserObject.ObjectID
                ' Local calculated sets go in by name. Their definition is attached below as
                ' WithSetExpression.
                Case ParserObjectEnum.LocalCalculatedSet
                    MyMemberUniqueName = MyParserObject.UniqueName
                    MyMemberObjectEnum = MyParserObject.ObjectType
                    MyMemberObjectID = MyParserObject.ObjectID
                Case ParserObjectEnum.Undefined
                    ' An object of no type adds no member.
                    Continue For
            End Select

            ' Every object that reaches this point yields exactly one member, built from the name,
            ' type and ID chosen above.
            Dim NewParserMember As New ParserMember(MyMemberUniqueName, MyMemberObjectEnum, MyMemberObjectID, True, True)
            ' This expression comes from the aggregate branches for range and time members and
            ' ends up in WithClause.
            If WithMemberExpression = "" = False Then
                NewParserMember.WithExpression = WithMemberExpression
                WithMemberExpression = ""
            End If
            ' A measure's own WITH expression is written to the same WithExpression slot. Only one
            ' of these type checks can match a given server object.
            If MyParserObject.ServerObject Is Nothing = False Then
                If MyParserObject.ServerObject.GetType Is GetType(Server.Measure) = True Then
                    If CType(MyParserObject.ServerObject, Server.Measure).WithMemberExpression = String.Empty = False Then
                        NewParserMember.WithExpression = CType(MyParserObject.ServerObject, Server.Measure).WithMemberExpression
                    End If
                End If
            End If
            ' A local calculated member's definition goes to WithMemberExpression, which only
            ' WithMemberClause reads.
            If MyParserObject.ServerObject Is Nothing = False Then
                If MyParserObject.ServerObject.GetType Is GetType(Server.LocalCalculatedMember) = True Then
                    If CType(MyParserObject.ServerObject, Server.LocalCalculatedMember).WithMemberExpression = String.Empty = False Then
                        NewParserMember.WithMemberExpression = CType(MyParserObject.ServerObject, Server.LocalCalculatedMember).WithMemberExpression
                    End If
                End If
            End If
            ' A local calculated set's definition, held in its WithMemberExpression, is stored as
            ' WithSetExpression and is read by WithSetClause.
            If MyParserObject.ServerObject Is Nothing = False Then
                If MyParserObject.ServerObject.GetType Is GetType(Server.LocalCalculatedSet) = True Then
                    If CType(MyParserObject.ServerObject, Server.LocalCalculatedSet).WithMemberExpression = String.Empty = False Then
                        NewParserMember.WithSetExpression = CType(MyParserObject.ServerObject, Server.LocalCalculatedSet).WithMemberExpression
                    End If
                End If
            End If
            ' Only named sets of global scope contribute a WITH SET definition. Other scopes add
            ' the set by name only.
            If MyParserObject.ServerObject Is Nothing = False Then
                If MyParserObject.ServerObject.GetType Is GetType(Server.NamedSet) = True Then
                    If CType(MyParserObject.ServerObject, Server.NamedSet).SetScope = Server.NamedSetScopeType.Global Then
                        If CType(MyParserObject.ServerObject, Server.NamedSet).WithSetExpression = String.Empty = False Then
                            NewParserMember.WithSetExpression = CType(MyParserObject.ServerObject, Server.NamedSet).WithSetExpression
                        End If
                    End If
                End If
            End If
            ' The lookup is by name in the collection ExtractHeirarchies built. A member whose
            ' hierarchy is not found is not added anywhere.
            Dim MyParserHeirarchy As ParserHeirarchy = mvarHeirarchies.Item(MyParserObject.HierarchyUniqueName)
            If MyParserHeirarchy Is Nothing = False Then
                MyParserHeirarchy.ParserMembers.Add(NewParserMember)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Every "|" becomes CRLF and every tab becomes three spaces. Runs of blank lines collapse to
    ''' one break, all spaces at the start of a line are removed, and both ends are trimmed. For
    ''' example, "|FROM |[Sales]|" becomes "FROM " and "[Sales]" on two lines.
    ''' </summary>
    Private Function OptimizeMdxCommand(ByVal InputString As String) As String
        Dim MyOutputString As String = String.Empty
        Try
            MyOutputString = InputString
            ' An empty input is returned unchanged.
            If MyOutputString.Length > 0 Then
                MyOutputString = Replace(MyOutputString, "|", vbCrLf)
                MyOutputString = Replace(MyOutputString, vbTab, "   ")
                MyOutputString = MyOutputString.Trim

                Dim MyPosition As Integer

                ' Replace joins only non-overlapping pairs, so three breaks in a row need a second
                ' pass. The loop repeats until no pair is left.
                Do While True
                    MyPosition = InStr(1, MyOutputString, vbCrLf & vbCrLf, CompareMethod.Text)
                    If MyPosition > 0 Then
                        MyOutputString = Replace(MyOutputString, vbCrLf & vbCrLf, vbCrLf)
                        MyOutputString = MyOutputString.Trim
                    Else
                        Exit Do
                    End If
                Loop

                ' Each pass removes one space after every break, so a line indented by three
                ' spaces needs three passes. This also clears the indentation that tabs were
                ' turned into.
                Do While True
                    MyPosition = InStr(1, MyOutputString, vbCrLf & " ", CompareMethod.Text)
                    If MyPosition > 0 Then
                        MyOutputString = Replace(MyOutputString, vbCrLf & " ", vbCrLf)
                        MyOutputString = MyOutputString.Trim
                    Else
                        Exit Do
                    End If
                Loop

                If Left(MyOutputString, vbCrLf.Length) = vbCrLf Then
                    MyOutputString = Mid(MyOutputString, vbCrLf.Length + 1)
                End If
                If Right(MyOutputString, vbCrLf.Length) = vbCrLf Then
                    MyOutputString = Mid(MyOutputString, 1, MyOutputString.Length - vbCrLf.Length)
                End If
            End If

            Return MyOutputString
        Catch ex As Exception
        Finally
            ' Any exception is swallowed, and the text as far as it had been transformed is
            ' returned. A Nothing input therefore comes back as Nothing.
            OptimizeMdxCommand = MyOutputString
        End Try
    End Function

    ''' <summary>
    ''' Returns the MDX of each member of the hierarchy, separated by " ,|". Two members A and B
    ''' give "A ,|B |". With no members it returns an empty string.
    ''' </summary>
    Private Function GetHeirarchyCommand(ByVal MyHeirarchy As ParserHeirarchy) As String
        Dim MyCommand As String = ""
        If MyHeirarchy.ParserMembers Is Nothing = True Then Return MyCommand
        If MyHeirarchy.ParserMembers.Count <= 0 Then Return MyCommand

        Dim items() As String = Nothing
        For Each item As ParserMember In MyHeirarchy.ParserMembers
            ' The array is grown by one slot per member, and the first pass creates the first
            ' slot.
            If items Is Nothing Then
                ReDim Preserve items(0)
            Else : ReDim Preserve items(items.GetUpperBound(0) + 1)
            End If
            items(items.GetUpperBound(0)) = item.GetMdxCommand()
        Next item

        If items Is Nothing = False Then
            If items.Length > 0 Then
                For i As Integer = items.GetLowerBound(0) To items.GetUpperBound(0)
                    If i < items.GetUpperBound(0) Then
                        MyCommand = MyCommand & items(i) & " ,|"
                    Else
                        MyCommand = MyCommand & items(i) & " |"
                    End If
                Next
            End If
            items = Nothing
        Else
            MyCommand = ""
        End If

        Return MyCommand
    End Function

#End Region

#Region "Public Routines"

    ''' <summary>
    ''' Builds a WHERE tuple with one entry per hierarchy that has members, using the given objects
    ''' if non-empty and otherwise those held already. Given objects replace the stored ones, so a
    ''' later PrepareMdxCommand works on them too. Passing False for the second argument returns the
    ''' tuple items without WHERE or parentheses.
    ''' </summary>
    Public Overridable Function WhereClause(ByRef MyParserObjects As ParserObjects, Optional MyIncludeWhereCluase As Boolean = True) As String
        If MyParserObjects Is Nothing = False Then
            If MyParserObjects.Count > 0 Then
                mvarParserObjects = MyParserObjects
            End If
        End If

        ' The hierarchies and members are always rebuilt here, so the result does not depend on an
        ' earlier PrepareMdxCommand call.
        ExtractHeirarchies()
        ExtractMembers()

        Dim MyWhereClause As String = ""
        If mvarHeirarchies Is Nothing = True Then Return MyWhereClause
        If mvarHeirarchies.Count <= 0 Then Return MyWhereClause

        ' Calculated members from earlier calls are discarded. Only this call's multi-member
        ' hierarchies are kept.
        mvarParserFilterMembers = New ParserFilterMembers


        Dim items() As String = Nothing
        Dim items1() As String = Nothing
        Dim MyHeirarchyName As String = ""
        If MyIncludeWhereCluase = True Then
            MyWhereClause += "WHERE |"
            MyWhereClause += "(|"
        End If
        ' Each hierarchy contributes one tuple entry: its single member directly, or a calculated
        ' member that aggregates all of its members.
        For Each MyHeirarchy As ParserHeirarchy In mvarHeirarchies
            If MyHeirarchy.ParserMembers Is Nothing = False Then
                If MyHeirarchy.ParserMembers.Count > 0 Then
                    For Each MyMember As ParserMember In MyHeirarchy.ParserMembers
                        If items Is Nothing Then
                            ReDim Preserve items(0)
                        Else : ReDim Preserve items(items.GetUpperBound(0) + 1)
                        End If
                        items(items.GetUpperBound(0)) = MyMember.GetMdxCommand()
                    Next

                    If items Is Nothing = False Then
                        If items.Length > 0 Then
                            If items1 Is Nothing Then
                                ReDim Preserve items1(0)
                            Else : ReDim Preserve items1(items1.GetUpperBound(0) + 1)
                            End If
                            ' A hierarchy with one member places that member's MDX straight into
                            ' the tuple.
                            If items.Length = 1 Then
                                items1(items1.GetUpperBound(0)) = items(0)
                            Else
                                ' For hierarchy [Time] the brackets are stripped only for the
                                ' caption, giving [Time].[Multiple members from Time] as the new
                                ' member's name.
                                MyHeirarchyName = MyHeirarchy.UniqueName
                                MyHeirarchyName = Replace(MyHeirarchyName, "[", "")
                                MyHeirarchyName = Replace(MyHeirarchyName, "]", "")
                                MyHeirarchyName = MyHeirarchy.UniqueName & ".[Multiple members from " & MyHeirarchyName & "]"
                                ' The definition reads MEMBER name AS 'Aggregate({m1 ,m2 })', with
                                ' the members' MDX separated by commas as in GetHeirarchyCommand.
                                Dim MyMemberWithExpression As String = ""
                                MyMemberWithExpression += "MEMBER|"
                                MyMemberWithExpression += MyHeirarchyName & "|"
                                MyMemberWithExpression += "AS|"
                                MyMemberWithExpression += "'|"
                                MyMemberWithExpression += "Aggregate" & vbCrLf & "(|"
                                MyMemberWithExpression += "{|"
                                For MyCounter As Integer = items.GetLowerBound(0) To items.GetUpperBound(0)
                                    If MyCounter < items.GetUpperBound(0) Then
                                        MyMemberWithExpression = MyMemberWithExpression & items(MyCounter) & " ,|"
                                    Else
                                        MyMemberWithExpression = MyMemberWithExpression & items(MyCounter) & " |"
                                    End If
                                Next
                                MyMemberWithExpression += "}|"
                                MyMemberWithExpression += ")|"
                                MyMemberWithExpression += "'|"
                                Dim MyParserFilterMember As New ParserFilterMember(MyHeirarchy.UniqueName, MyHeirarchyName, MyMemberWithExpression)
                                mvarParserFilterMembers.Add(MyParserFilterMember)

                                ' The tuple refers to the calculated member by name, so its
                                ' definition from ParserFilterMembers must be sent with the query.
                                items1(items1.GetUpperBound(0)) = MyHeirarchyName
                            End If
                        End If
                        ' Clearing the list makes the next hierarchy start with its own members
                        ' only.
                        items = Nothing
                        items = Nothing
                    End If
                End If
            End If
        Next

        ' Tuple entries are joined with " ,|", with no comma after the last.
        If items1 Is Nothing = False Then
            If items1.Length > 0 Then
                For i As Integer = items1.GetLowerBound(0) To items1.GetUpperBound(0)
                    If i < items1.GetUpperBound(0) Then
                        MyWhereClause = MyWhereClause & items1(i) & " ,|"
                    Else
                        MyWhereClause = MyWhereClause & items1(i) & " |"
                    End If
                Next
            End If
            items1 = Nothing
        Else
            ' When no hierarchy has members, the result is empty even when WHERE was requested, so
            ' a caller can test for "".
            MyWhereClause = ""
            mvarWhereClause = MyWhereClause
            Return mvarWhereClause
        End If
        ' The closing parenthesis is added only when WHERE and the opening parenthesis were
        ' written.
        If MyIncludeWhereCluase = True Then
            MyWhereClause += ")|"
        End If
        mvarWhereClause = OptimizeMdxCommand(MyWhereClause)
        Return mvarWhereClause
    End Function

    ''' <summary>
    ''' Builds one axis and stores it for SelectClause. It returns False only when extraction yields
    ''' no hierarchies, and True otherwise. Prefixes are written in a fixed order: NON EMPTY,
    ''' Filter(, Distinct(, then each non-local function name with "(". The closing half below
    ''' unwinds them in reverse, so the parentheses match.
    ''' </summary>
    Public Overridable Function PrepareMdxCommand(Optional ByVal AxisIndex As ParserAxisIndex = ParserAxisIndex.AxisIndexUndefined) As Boolean
        Dim MyCounter As Integer
        Dim rvalue As Boolean = False
        ExtractHeirarchies()
        ExtractMembers()

        Dim MyMdxCommand As String = ""
        If mvarHeirarchies Is Nothing = True Then Return rvalue
        If mvarHeirarchies.Count <= 0 Then Return rvalue


        Select Case AxisIndex
            ' An undefined axis gives the bare set, with no prefix and no suffix.
            Case ParserAxisIndex.AxisIndexUndefined

            Case ParserAxisIndex.AxisIndexColumns
                ' The column axis starts the SELECT statement.
                MyMdxCommand += "SELECT |"
                If IsNullableAxis = True Then MyMdxCommand += "NON EMPTY|"
                ' Filter is opened only when the ParserMemberProperties setter produced a filter
                ' clause. It is closed with that clause after the set.
                If mvarMemberPropertyFilterClause = "" = False Then MyMdxCommand += "Filter|(|"
                If EnableDistinctMembers = True Then MyMdxCommand += "Distinct|(|"
                If Me.ParserFunctions Is Nothing = False Then
                    If Me.ParserFunctions.Count > 0 Then
                        For MyCounter = 0 To Me.ParserFunctions.Count - 1
                            If Me.ParserFunctions(MyCounter).FunctionIsLocal = False Then
                                MyMdxCommand = MyMdxCommand & Me.ParserFunctions(MyCounter).FunctionName & "|(|"
                            End If
                        Next
                    End If
                End If
            Case ParserAxisIndex.AxisIndexRows
                ' The row axis starts with a comma because it is meant to follow the column axis
                ' within the same SELECT.
                MyMdxCommand += ",|"
                If IsNullableAxis = True Then MyMdxCommand += "NON EMPTY|"
                If mvarMemberPropertyFilterClause = "" = False Then MyMdxCommand += "Filter|(|"
                If EnableDistinctMembers = True Then MyMdxCommand += "Distinct|(|"
                If Me.ParserFunctions Is Nothing = False Then
                    If Me.ParserFunctions.Count > 0 Then
                        For MyCounter = 0 To Me.ParserFunctions.Count - 1
                            If Me.ParserFunctions(MyCounter).FunctionIsLocal = False Then
                                MyMdxCommand = MyMdxCommand & Me.ParserFunctions(MyCounter).FunctionName & "|(|"
                            End If
                        Next
                    End If
                End If
            Case ParserAxisIndex.AxisIndexFilter
                ' The filter axis gets a WHERE prefix and the set with no parentheses. None of the
                ' wrappers or functions apply to it.
                MyMdxCommand += "WHERE |"
        End Select
        ' One hierarchy gives {members}. Two or more give NonEmptyCrossjoin over one {members} set
        ' per hierarchy, with the number of sets as the last argument. For example, three
        ' hierarchies give NonEmptyCrossjoin({a},{b},{c},3).
        Select Case mvarHeirarchies.Count
            Case 1
                MyMdxCommand += "{|"
                ' Hierarchies are taken by position, in the order ExtractHeirarchies added them.
                MyMdxCommand += GetHeirarchyCommand(mvarHeirarchies.Item(0))
                MyMdxCommand += "}|"
            Case 2
                MyMdxCommand += "NonEmptyCrossjoin|"
                MyMdxCommand += "(|"
                MyMdxCommand += "{|"
                MyMdxCommand += GetHeirarchyCommand(mvarHeirarchies.Item(0))
                MyMdxCommand += "}|"
                MyMdxCommand += ",|"
                MyMdxCommand += "{|"
                MyMdxCommand += GetHeirarchyCommand(mvarHeirarchies.Item(1))
                MyMdxCommand += "}|"
                MyMdxCommand += ",2|"
                MyMdxCommand += ")|"
            Case Is > 2
                Dim MyHeirarchies As String = ""
                MyMdxCommand += "NonEmptyCrossjoin|"
                MyMdxCommand += "(|"
                For MyCounter = 0 To mvarHeirarchies.Count - 1
                    If MyHeirarchies = "" = False Then MyHeirarchies += ",|"
                    MyHeirarchies += "{|"
                    MyHeirarchies += GetHeirarchyCommand(mvarHeirarchies.Item(MyCounter))
                    MyHeirarchies += "}|"
                Next
                MyMdxCommand += MyHeirarchies
                MyMdxCommand += "," & mvarHeirarchies.Count.ToString & "|"
                MyMdxCommand += ")|"
        End Select

        ' Suffixes close the prefixes in reverse: functions first, then Distinct, then Filter with
        ' its condition. Any DIMENSION PROPERTIES clause comes next, followed by the axis number.
        Select Case AxisIndex
            Case ParserAxisIndex.AxisIndexUndefined

            Case ParserAxisIndex.AxisIndexColumns
                If Me.ParserFunctions Is Nothing = False Then
                    If Me.ParserFunctions.Count > 0 Then
                        ' Appends each open function's arguments and closing parenthesis, working
                        ' from the last function to the first.
                        MyMdxCommand = GetSetFunctionMDX(MyMdxCommand)
                    End If
                End If
                If EnableDistinctMembers = True Then MyMdxCommand += "|)|"

                ' Filter takes the set as its first argument and the property conditions as its
                ' second, for example Filter({set}, cond1 AND cond2).
                If mvarMemberPropertyFilterClause = "" = False Then
                    MyMdxCommand += ", |"
                    MyMdxCommand = MyMdxCommand & mvarMemberPropertyFilterClause & "|)"

                End If

                If mvarMemberPropertyClause = "" = False Then
                    MyMdxCommand += mvarMemberPropertyClause
                End If

                ' Columns are written as AXIS(0) and rows as AXIS(1) rather than with the COLUMNS
                ' and ROWS keywords.
                MyMdxCommand += "ON AXIS(0) |"
            Case ParserAxisIndex.AxisIndexRows
                If Me.ParserFunctions Is Nothing = False Then
                    If Me.ParserFunctions.Count > 0 Then
                        MyMdxCommand = GetSetFunctionMDX(MyMdxCommand)
                    End If
                End If
                If EnableDistinctMembers = True Then MyMdxCommand += "|)|"

                If mvarMemberPropertyFilterClause = "" = False Then
                    MyMdxCommand += ", |"
                    MyMdxCommand = MyMdxCommand & mvarMemberPropertyFilterClause & "|)"

                End If

                If mvarMemberPropertyClause = "" = False Then
                    MyMdxCommand += mvarMemberPropertyClause
                End If

                MyMdxCommand += "ON AXIS(1) |"
            Case ParserAxisIndex.AxisIndexFilter
        End Select

        ' Only the normalised text is kept. Each call replaces the previous axis.
        mvarSelectClause = OptimizeMdxCommand(MyMdxCommand)
        rvalue = True
        Return rvalue
    End Function

    ''' <summary>
    ''' Appends the arguments and ")|" for each non-local function, starting with the last one,
    ''' because PrepareMdxCommand opened the functions in list order. With functions TopCount and
    ''' Order around {s}, the text becomes TopCount(Order({s}, tuple, BDESC), 10, tuple).
    ''' ParserFunctions must not be Nothing when this is called.
    ''' </summary>
    Public Function GetSetFunctionMDX(ByVal inputmdx As String) As String
        Dim MyCounter As Integer

        Dim setfunctionsubmdx As String
        Dim MdxCommandPath As String = ""
        MyCounter = 0
        MdxCommandPath = inputmdx
        For MyCounter = Me.ParserFunctions.Count - 1 To 0 Step -1
            If Me.ParserFunctions(MyCounter).FunctionIsLocal = False Then
                setfunctionsubmdx = Me.ParserFunctions(MyCounter).FunctionName
                Select Case setfunctionsubmdx
                    ' The count-style functions take the first parameter's expression, or its
                    ' numeric value when the expression is empty, followed by its tuple
                    ' expression.
                    Case "TopCount", "TopPercent", "TopSum", "BottomCount", "BottomPercent", "BottomSum"
                        If Not Me.ParserFunctions(MyCounter).FunctionParameters Is Nothing Then
                            If Me.ParserFunctions(MyCounter).FunctionParameters.Count > 0 Then
                                MdxCommandPath += ","

                                If Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterValueExpression = "" Then
                                    MdxCommandPath += CStr(Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterValueNumeric)
                                Else
                                    MdxCommandPath += Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterValueExpression
                                End If

                                MdxCommandPath += ", "
                                MdxCommandPath += Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterTupleExpression
                            End If
                        End If
                    ' NonEmpty takes only the first parameter's NonEmpty-specific tuple
                    ' expression.
                    Case "NonEmpty"
                        If Not Me.ParserFunctions(MyCounter).FunctionParameters Is Nothing Then
                            If Me.ParserFunctions(MyCounter).FunctionParameters.Count > 0 Then
                                MdxCommandPath += ", "
                                MdxCommandPath += Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterTupleExpression_NonEmpty
                            End If
                        End If
                    ' Head and Tail take only the count: the expression if one is given, otherwise
                    ' the numeric value.
                    Case "Head", "Tail"
                        If Not Me.ParserFunctions(MyCounter).FunctionParameters Is Nothing Then
                            If Me.ParserFunctions(MyCounter).FunctionParameters.Count > 0 Then
                                MdxCommandPath += ","
                                If Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterValueExpression = "" Then
                                    MdxCommandPath += CStr(Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterValueNumeric)
                                Else
                                    MdxCommandPath += Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterValueExpression
                                End If
                            End If
                        End If
                    ' Hierarchize gets POST only when the last of one or two parameters has the
                    ' value expression DESC. With more than two parameters nothing is added.
                    Case "Hierarchize"
                        If Not Me.ParserFunctions(MyCounter).FunctionParameters Is Nothing Then
                            If Me.ParserFunctions(MyCounter).FunctionParameters.Count > 0 Then
                                Select Case Me.ParserFunctions(MyCounter).FunctionParameters.Count - 1
                                    Case 0
                                        If Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterValueExpression = "DESC" Then
                                            MdxCommandPath += ", POST"
                                        End If
                                    Case 1
                                        If Me.ParserFunctions(MyCounter).FunctionParameters.Item(1).ParameterValueExpression = "DESC" Then
                                            MdxCommandPath += ", POST"
                                        End If
                                End Select
                            End If
                        End If
                    Case "Order"
                        If Not Me.ParserFunctions(MyCounter).FunctionParameters Is Nothing Then
                            If Me.ParserFunctions(MyCounter).FunctionParameters.Count > 0 Then
                                MdxCommandPath += ", "
                                MdxCommandPath += Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterTupleExpression
                                ' With one parameter Order defaults to BDESC. With two, the second
                                ' parameter's value expression supplies the ordering keyword as
                                ' given.
                                Select Case Me.ParserFunctions(MyCounter).FunctionParameters.Count - 1
                                    Case 0
                                        MdxCommandPath += ", BDESC"
                                    Case 1
                                        MdxCommandPath = MdxCommandPath & " ," & Me.ParserFunctions(MyCounter).FunctionParameters.Item(1).ParameterValueExpression
                                End Select
                            End If
                        End If
                    ' Filter builds one condition from the first parameter: a tuple, an operator
                    ' sign and a value for the comparison operators, or only the members
                    ' expression for the negating operators.
                    Case "Filter"
                        If Not Me.ParserFunctions(MyCounter).FunctionParameters Is Nothing Then
                            If Me.ParserFunctions(MyCounter).FunctionParameters.Count > 0 Then
                                MdxCommandPath += ", "
                                ' For Not, NotIsEmpty and NotNull the condition is built on
                                ' the members expression, and no operator or comparison value
                                ' follows.
                                If Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterOperator = ParserParameterOperator.OperatorNot _
                                Or Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterOperator = ParserParameterOperator.OperatorNotIsEmpty _
                                Or Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterOperator = ParserParameterOperator.OperatorNotNull Then
                                    MdxCommandPath = MdxCommandPath & Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterMembersExpression & vbCrLf
                                    MdxCommandPath += "|"
                                Else
                                    MdxCommandPath += Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterTupleExpression
                                End If
                                Select Case Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterOperator
                                    Case ParserParameterOperator.OperatorDifferent
                                        MdxCommandPath += " <> "
                                    Case ParserParameterOperator.OperatorEqual
                                        MdxCommandPath += " = "
                                    Case ParserParameterOperator.OperatorLess
                                        MdxCommandPath += " < "
                                    Case ParserParameterOperator.OperatorLessOrEqual
                                        MdxCommandPath += " <= "
                                    Case ParserParameterOperator.OperatorMore
                                        MdxCommandPath += " > "
                                    Case ParserParameterOperator.OperatorMoreOrEqual
                                        MdxCommandPath += " >= "
                                    ' OperatorNone writes the literal word none between tuple and
                                    ' value.
                                    Case ParserParameterOperator.OperatorNone
                                        MdxCommandPath += " none "
                                End Select
                                ' The negating operators add no comparison value, which matches
                                ' the operand-only form chosen above.
                                If (Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterOperator = ParserParameterOperator.OperatorNot OrElse
                                   Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterOperator = ParserParameterOperator.OperatorNotIsEmpty OrElse
                                   Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterOperator = ParserParameterOperator.OperatorNotNull) = False Then
                                    If Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterValueExpression = "" Then
                                        MdxCommandPath += CStr(Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterValueNumeric)
                                    Else
                                        MdxCommandPath += Me.ParserFunctions(MyCounter).FunctionParameters.Item(0).ParameterValueExpression
                                    End If
                                End If
                            End If
                        End If
                    ' Other function names get no arguments, only the closing parenthesis.
                    Case Else

                End Select
                ' Every non-local function is closed here, whether or not arguments were added.
                MdxCommandPath += ")|"
            End If
        Next

        Return MdxCommandPath
    End Function

    ''' <summary>
    ''' Puts a WITH block in front of the command, holding every calculated-member expression from
    ''' the given collection, normally ParserFilterMembers after WhereClause. With no expressions it
    ''' only normalises the command.
    ''' </summary>
    Public Overridable Function GetMdxCommand(ByVal MyMdxCommand As String, ByRef MyParserFilterMembers As ParserFilterMembers) As String
        Dim MyCommand As String = String.Empty
        If Not MyParserFilterMembers Is Nothing Then
            If MyParserFilterMembers.Count > 0 Then
                MyCommand += "WITH |"

                For MyCounter As Integer = 0 To MyParserFilterMembers.Count - 1
                    MyCommand = MyCommand & MyParserFilterMembers.Item(MyCounter).FilterMemberExpression & " |"
                Next

                ' The extra break leaves a blank line between the WITH block and the command, and
                ' OptimizeMdxCommand then collapses it.
                MyCommand += "|"
            End If
        End If

        MyCommand = MyCommand & MyMdxCommand & "|"
        MyCommand = OptimizeMdxCommand(MyCommand)
        Return MyCommand
    End Function

    ''' <summary>
    ''' Gives the same calculated-member definitions without the WITH keyword, so they can be added
    ''' to a WITH block the caller is building. With no expressions it returns an empty string.
    ''' </summary>
    Public Function GetFilterWithCommand(ByRef MyParserFilterMembers As ParserFilterMembers) As String
        Dim MyCommand As String = String.Empty
        If Not MyParserFilterMembers Is Nothing Then
            If MyParserFilterMembers.Count > 0 Then

                For MyCounter As Integer = 0 To MyParserFilterMembers.Count - 1
                    MyCommand = MyCommand & MyParserFilterMembers.Item(MyCounter).FilterMemberExpression & " |"
                Next

                MyCommand += "|"
            End If
        End If

        MyCommand = OptimizeMdxCommand(MyCommand)
        Return MyCommand
    End Function

    ''' <summary>
    ''' Wraps an already built set in Distinct( ... ) and normalises the result.
    ''' </summary>
    Public Overridable Function GetDistinctMembersMdxCommand(ByVal MyMdxCommand As String) As String
        Dim MyCommand As String = ""
        MyCommand = "Distinct|(|"
        MyCommand = MyCommand & MyMdxCommand & "|"
        MyCommand += "|)|"
        MyCommand = OptimizeMdxCommand(MyCommand)
        Return MyCommand
    End Function

    ''' <summary>
    ''' Puts NON EMPTY on the line above the given text and normalises the result.
    ''' </summary>
    Public Overridable Function GetNonEmptyMdxCommand(ByVal MyMdxCommand As String) As String
        Dim MyCommand As String = ""
        MyCommand = MyCommand & "NON EMPTY|" & MyMdxCommand
        MyCommand = OptimizeMdxCommand(MyCommand)
        Return MyCommand
    End Function

    Public Overridable Function GetMdxCommand(ByVal MyMdxCommand As String, ByRef MyParserFilterMembers As ParserMemberProperties) As String
        Return ""
    End Function

#End Region

#Region "Private Declarations"

    ''' <summary>
    ''' Output of PrepareMdxCommand, read through SelectClause.
    ''' </summary>
    Private mvarSelectClause As String = String.Empty
    ''' <summary>
    ''' The three WITH caches are overwritten on every read of their property, so they hold only the
    ''' last result.
    ''' </summary>
    Private mvarWithClause As String = String.Empty
    Private mvarWithMemberClause As String = String.Empty
    Private mvarWithSetClause As String = String.Empty
    Private mvarFromClause As String = String.Empty
    ''' <summary>
    ''' Last result of WhereClause.
    ''' </summary>
    Private mvarWhereClause As String = String.Empty
    Private mvarMemberPropertyClause As String = String.Empty
    ''' <summary>
    ''' Conditions built by the ParserMemberProperties setter. PrepareMdxCommand adds a Filter
    ''' wrapper only when this is non-empty.
    ''' </summary>
    Private mvarMemberPropertyFilterClause As String = String.Empty

    ''' <summary>
    ''' Source objects for both extractions. They are set by the constructor or by WhereClause, and
    ''' only to non-empty collections.
    ''' </summary>
    Private mvarParserObjects As ParserObjects
    ''' <summary>
    ''' Rebuilt by ExtractHeirarchies at each PrepareMdxCommand or WhereClause call. The With
    ''' properties read whatever the last rebuild left.
    ''' </summary>
    Private mvarHeirarchies As ParserHeirarchies
    ''' <summary>
    ''' Replaced by each WhereClause call and read by callers through ParserFilterMembers.
    ''' </summary>
    Private mvarParserFilterMembers As ParserFilterMembers
    Private mvarParserMemberProperties As ParserMemberProperties
    Private mvarParserFunctions As ParserFunctions

    Private mvarIsNullableAxis As Boolean
    Private mvarEnableDistinctMembers As Boolean

#End Region


End Class
