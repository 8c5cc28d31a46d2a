''' <summary>
''' Parses a WITH clause: the "with" keyword followed by member, set, cache or cell-calculation
''' definitions. OnArgument makes each definition the current argument as it arrives. After the base
''' rule check passes, CheckRules files every definition by name into a collection for its kind,
''' plus a combined Items collection. It reports an error for a repeated name within one kind and a
''' warning for a name shared across kinds. Caches have no name and are keyed by their position.
''' </summary>
Public Class WithExpression : Inherits KeywordArgumentsExpression
    ''' <summary>
    ''' Combined index of member, set and cell-calculation names, used to spot the same name used
    ''' for different kinds of definition.
    ''' </summary>
    Dim mvarItems As New MdxElementsCollection
    Dim mvarMembers As New MdxElementsCollection
    Dim mvarSets As New MdxElementsCollection
    Dim mvarCaches As New MdxElementsCollection
    Dim mvarCellCalculations As New MdxElementsCollection


    Public Sub New()
        m_InitRules()
    End Sub
    Public Sub New(ByVal Rules As DocumentRuleSet)
        MyBase.New(Rules)
        m_InitRules()
    End Sub
    Private Sub m_InitRules()
        Dim R As Rule
        R = New Rule("With keyword", True, 1, True)
        R.Add(New KeywordExpression("with"))
        Rules.Add(R)

        R = New Rule("Member/cache/set/cell calculation", True, 1, False)
        R.Add(New WithMemberExpression)
        R.Add(New WithSetExpression)
        R.Add(New WithCacheExpression)
        R.Add(New WithCellCalculationExpression)
        Rules.Add(R)

    End Sub


    ''' <summary>
    ''' Any definition becomes an argument and the current argument. Other tokens go through the
    ''' keyword handling of the base class.
    ''' </summary>
    Friend Overrides Sub OnArgument(ByVal Argument As Expression)
        If TypeOf Argument Is WithBaseExpression Then
            Me.Arguments.Add(Argument)
            CurrentArgument = DirectCast(Argument, WithBaseExpression)
        Else
            MyBase.OnArgument(Argument)
        End If
    End Sub

    ''' <summary>
    ''' Name registration runs only when the base rule check succeeds, and the base result is
    ''' returned as is.
    ''' </summary>
    Public Overrides Function CheckRules() As Boolean
        Dim Result As Boolean = MyBase.CheckRules
        If Result Then
            Dim F As Boolean
            Dim MN As MemberNameExpression
            Dim IName As String
            Dim NameExpression As Expression
            For Each E As Expression In Me.Arguments
                F = False
                ' Members, sets and cell calculations carry names; caches are handled separately
                ' below.
                If TypeOf E Is WithMemberExpression Or TypeOf E Is WithSetExpression Or TypeOf E Is WithCellCalculationExpression Then
                    If TypeOf E Is WithMemberExpression Then
                        NameExpression = DirectCast(E, WithMemberExpression).NameExpression
                        MN = DirectCast(E, WithMemberExpression).Name
                    ElseIf TypeOf E Is WithSetExpression Then
                        NameExpression = DirectCast(E, WithSetExpression).NameExpression
                        MN = DirectCast(E, WithSetExpression).Name
                    ElseIf TypeOf E Is WithCellCalculationExpression Then
                        NameExpression = DirectCast(E, WithCellCalculationExpression).NameExpression
                        MN = DirectCast(E, WithCellCalculationExpression).Name
                    Else
                        NameExpression = Nothing
                        MN = Nothing
                    End If

                    If TypeOf E Is WithMemberExpression Then
                        ' A member key leaves out the hierarchy when it is "measures" and the
                        ' level when it is "measureslevel", in any case. Otherwise the hierarchy
                        ' is lowercased and the level keeps its case. Hierarchy "Measures", level
                        ' "MeasuresLevel" and name "Profit" give "Profit". Hierarchy "Time", level
                        ' "Year" and name "X" give "time.Year.X".
                        IName = IIf(MN.Hierarchy.ToLower = "measures", "", MN.Hierarchy.ToLower & ".").ToString &
                                IIf(MN.Level.ToLower = "measureslevel", "", MN.Level & ".").ToString & MN.Name
                        If mvarMembers.Contains(IName) Then
                            Me.DocumentRuleSet.Messages.Add(New ErrorDuplicateName("Member", MN.Name, NameExpression.Start, NameExpression))
                            F = True
                        Else
                            mvarMembers.Add(E, IName)
                        End If
                    ElseIf TypeOf E Is WithSetExpression Then
                        IName = MN.Name
                        If mvarSets.Contains(IName) Then
                            Me.DocumentRuleSet.Messages.Add(New ErrorDuplicateName("Set", IName, NameExpression.Start, NameExpression))
                            F = True
                        Else
                            mvarSets.Add(E, IName)
                        End If
                    ElseIf TypeOf E Is WithCellCalculationExpression Then
                        IName = MN.Name
                        If mvarCellCalculations.Contains(IName) Then
                            Me.DocumentRuleSet.Messages.Add(New ErrorDuplicateName("Cell Calculation", IName, NameExpression.Start, NameExpression))
                            F = True
                        Else
                            mvarCellCalculations.Add(E, IName)
                        End If
                    Else
                        IName = ""
                    End If
                    ' The cross-kind check is skipped once a name is already a duplicate within
                    ' its own kind. For a set "X" after a member keyed "X", the warning names both
                    ' kinds.
                    If Not F Then
                        If mvarItems.Contains(IName) Then
                            Me.DocumentRuleSet.Messages.Add(New WarningDuplicateName(IName, MDXDocumentRuleSet.GetUserFriendlyTypeName(mvarItems.Item(IName)),
                                                                                    MDXDocumentRuleSet.GetUserFriendlyTypeName(E), NameExpression.Start, NameExpression))
                            F = True
                        Else
                            mvarItems.Add(E, IName)
                        End If
                    End If
                ElseIf TypeOf E Is WithCacheExpression Then
                    ' Caches are keyed "C1", "C2" and so on, from the count before each add plus
                    ' one.
                    mvarCaches.Add(E, "C" & mvarCaches.Count + 1)
                End If

            Next
        End If
        Return Result
    End Function

    Friend ReadOnly Property Items() As MdxElementsCollection
        Get
            Return mvarItems
        End Get
    End Property

    Public ReadOnly Property Members() As MdxElementsCollection
        Get
            Return mvarMembers
        End Get
    End Property
    Public ReadOnly Property Sets() As MdxElementsCollection
        Get
            Return mvarSets
        End Get
    End Property
    Public ReadOnly Property Caches() As MdxElementsCollection
        Get
            Return mvarCaches
        End Get
    End Property
    Public ReadOnly Property CellCalculations() As MdxElementsCollection
        Get
            Return mvarCellCalculations
        End Get
    End Property
End Class
