' Turns a list of parsed query objects into ParserMember entries and files each one under its
' hierarchy in a ParserHeirarchies collection. ExtractMembers walks the list once in order. For
' each item it chooses a unique name and an optional WITH MEMBER expression by object type,
' rewriting the names of calculated, range, time and measure-group items. It then attaches WITH,
' WITH MEMBER or WITH SET text according to the exact runtime type of the item's server object.
' Along the way it fills the tuple lists and the DoWeHaveTuple flag, and it reads measureHUName,
' ColH, RowH and ParserAxisIndex, so these must be set before the call.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Public Class ParserObjects
    Inherits System.Collections.Generic.List(Of ParserObject)

    ''' <summary>
    ''' ExtractMembers passes both flags unchanged into every ParserMember it builds; the
    ''' constructor overwrites these True defaults.
    ''' </summary>
    Public IsAllMember As Boolean = True
    Public IsShortNAme As Boolean = True

    ''' <summary>
    ''' Filled from CurrentServerType at the start of each ExtractMembers call; it decides whether
    ''' filter-axis range members and local calculated sets switch to their aggregate names.
    ''' </summary>
    Private ServerType As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType

#Region "Constructor/Destructor"
    ''' <summary>
    ''' Only stores the two flags; the list starts empty and is filled through the inherited List
    ''' methods before ExtractMembers runs.
    ''' </summary>
    Public Sub New(Optional ByVal useAllMembers As Boolean = True, Optional ByVal useShortName As Boolean = True)
        MyBase.New()
        IsAllMember = useAllMembers
        IsShortNAme = useShortName
    End Sub

#End Region
#Region "MeasureTemplate"
    ''' <summary>
    ''' Measures hierarchy name that tuple hierarchy names of calculated members are matched
    ''' against, ignoring case; ExtractMembers reads it, so it must be set first.
    ''' </summary>
    Public measureHUName As String = ""

    ''' <summary>
    ''' ExtractMembers sets this to True the first time it meets a tuple CPMember, and nothing in
    ''' this class resets it.
    ''' </summary>
    Private mvarDoWeHaveTuple As Boolean = False
    Public ReadOnly Property DoWeHaveTuple() As Boolean
        Get
            Return mvarDoWeHaveTuple
        End Get
    End Property

    ''' <summary>
    ''' Receives member strings taken from tuple positions whose hierarchy equals measureHUName;
    ''' ExtractMembers only appends, so entries from earlier calls stay unless the property is given
    ''' a new list.
    ''' </summary>
    Private mvarMeasureTuplesList As New List(Of String)
    Public Property MeasureTupleList() As List(Of String)
        Get
            Return mvarMeasureTuplesList
        End Get
        Set(ByVal Value As List(Of String))
            mvarMeasureTuplesList = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds TupleHierarchiesUN strings of tuple CPMembers; ExtractMembers detects duplicates with
    ''' exact, case-sensitive Contains checks.
    ''' </summary>
    Private mvarHierarchyTuplesList As New List(Of String)
    Public Property HierarchyTuplesList() As List(Of String)
        Get
            Return mvarHierarchyTuplesList
        End Get
        Set(ByVal value As List(Of String))
            mvarHierarchyTuplesList = value
        End Set
    End Property

    ''' <summary>
    ''' Builds one ParserMember per list item and adds it to the hierarchy keyed by the item's
    ''' HierarchyUniqueName; a Nothing or empty hierarchy collection makes the call return at once,
    ''' without touching the tuple lists either.
    ''' </summary>
    Public Sub ExtractMembers(ByRef MyParserHeirarchies As ParserHeirarchies)
        If MyParserHeirarchies Is Nothing Then Exit Sub
        If MyParserHeirarchies.Count <= 0 Then Exit Sub
        Dim targetHeirarchy As ParserHeirarchy
        Dim newMember As ParserMember
        Dim itemType As ParserObjectEnum
        Dim uniqueName As String = ""
        Dim objectID As String = ""
        Dim withMemberExpression As String = ""
        Dim parserObjectItem As ParserObject
        Dim tmp2 As String
        Dim useWhithMemberExpression As Boolean
        Dim cpMemberItem As CPMember
        Dim tmpIndex As Integer
        Dim tmp As String
        Dim cpRangeMember As RangeMember
        Dim cpParallelPeriods As CPParallelPeriods
        Dim cpTimeMember As TimeMember
        Dim cpTimeParallelPeriods As CPParallelPeriods
        Dim cpLocalMember As LocalCalculatedSet
        Dim useTupleFalse As Boolean

        ' The four server types listed turn off the filter-axis aggregate-name substitution for
        ' range members and local calculated sets; every other CurrentServerType leaves it on.
        ServerType = CurrentServerType
        useWhithMemberExpression = True
        If (ServerType = OlapServerType.MSOLAPServer_2005) _
                Or (ServerType = OlapServerType.MSOLAPServer_2008) _
                Or (ServerType = OlapServerType.MSOLAPServer_2012) _
                Or (ServerType = OlapServerType.MSOLAPServer_2014) Then useWhithMemberExpression = False

        For Each parserObjectItem In Me
            ' Reset per item so one item's expression is never attached to the next item's member.
            withMemberExpression = ""
            Select Case parserObjectItem.ObjectType
                Case ParserObjectEnum.Hierarchy
                    ' When the parser left no unique name, the name is read from the server
                    ' hierarchy; DirectCast throws InvalidCastException if ServerObject is another
                    ' type.
                    If parserObjectItem.UniqueName Is Nothing Then
                        uniqueName = DirectCast(parserObjectItem.ServerObject, Server.Heirarchy).UniqueName
                    Else
                        uniqueName = parserObjectItem.UniqueName
                    End If
                    itemType = parserObjectItem.ObjectType
                    objectID = parserObjectItem.ObjectID
                Case ParserObjectEnum.KPI
                    uniqueName = parserObjectItem.UniqueName
                    itemType = parserObjectItem.ObjectType
                    objectID = parserObjectItem.ObjectID

                Case ParserObjectEnum.Dimension
                    uniqueName = parserObjectItem.UniqueName
                    itemType = parserObjectItem.ObjectType
                    objectID = parserObjectItem.ObjectID

                Case ParserObjectEnum.CPMember
                    uniqueName = parserObjectItem.UniqueName
                    itemType = parserObjectItem.ObjectType
                    objectID = parserObjectItem.ObjectID
                    ' Only an object whose runtime type is exactly Server.CPMember qualifies; a
                    ' derived type fails the GetType comparison, and the item keeps its parsed
                    ' name with no expression.
                    If (Not (parserObjectItem.ServerObject Is Nothing)) AndAlso (parserObjectItem.ServerObject.GetType Is GetType(Server.CPMember)) Then
                        withMemberExpression = DirectCast(parserObjectItem.ServerObject, Server.CPMember).WithMemberExpression

                        cpMemberItem = DirectCast(parserObjectItem.ServerObject, Server.CPMember)
                        ' For a tuple member the flag is raised and the tuple's hierarchy string
                        ' is recorded; when measureHUName occurs, ignoring case, as a substring of
                        ' TupleHierarchiesUN, the tuple's measure members are collected as well.
                        If parserObjectItem.IsItTuple Then
                            mvarDoWeHaveTuple = True
                            If cpMemberItem.TupleHierarchiesUN.ToLower.Contains(measureHUName.ToLower) Then
                                Dim HierarchyListed As Boolean = False
                                ' HierarchyListed is set only while the list is being scanned. If the exact
                                ' TupleHierarchiesUN is already listed, HierarchyListed stays False and the
                                ' measure members below are still collected.
                                If Not mvarHierarchyTuplesList.Contains(cpMemberItem.TupleHierarchiesUN) Then
                                    HierarchyListed = False
                                    ' The scan compares listed entries with the member's own
                                    ' hierarchy name, ignoring case, not with TupleHierarchiesUN;
                                    ' a match both keeps TupleHierarchiesUN out of the list and
                                    ' skips the measure collection below.
                                    For Each ListedHierarchy As String In mvarHierarchyTuplesList
                                        If ListedHierarchy.ToLower = cpMemberItem.Heirarchy.UniqueName.ToLower Then
                                            HierarchyListed = True
                                            Exit For
                                        End If
                                    Next
                                    If Not HierarchyListed Then mvarHierarchyTuplesList.Add(cpMemberItem.TupleHierarchiesUN)
                                End If

                                tmpIndex = 0
                                If Not HierarchyListed Then
                                    ' TupleHierarchiesStrings and TupleMembersStrings are read as
                                    ' parallel arrays by position. With measureHUName
                                    ' "[Measures]", hierarchies {"[Product].[Category]",
                                    ' "[Measures]"} and members {"[Product].[Category].&[1]",
                                    ' "[Measures].[Sales]"}, only index 1 matches, so
                                    ' "[Measures].[Sales]" is appended.
                                    For Each item As String In cpMemberItem.TupleHierarchiesStrings
                                        If item.ToLower = measureHUName.ToLower Then mvarMeasureTuplesList.Add(cpMemberItem.TupleMembersStrings(tmpIndex))
                                        tmpIndex += 1
                                    Next
                                End If
                            Else
                                ' Tuples without the measures hierarchy add only their hierarchy
                                ' string, once by exact match, and no measure members.
                                If Not mvarHierarchyTuplesList.Contains(cpMemberItem.TupleHierarchiesUN) Then mvarHierarchyTuplesList.Add(cpMemberItem.TupleHierarchiesUN)
                            End If
                        End If
                        ' Runs for tuple and non-tuple members alike: an aggregate-option member
                        ' with no WITH MEMBER text of its own uses its aggregate expression and is
                        ' referenced by AggregateName instead of its parsed name.
                        If (withMemberExpression = "") AndAlso (DirectCast(parserObjectItem.ServerObject, Server.CPMember).CPMemberOption = Server.CPMember.CPOption.CPOption_Aggregate) Then
                            withMemberExpression = DirectCast(parserObjectItem.ServerObject, Server.CPMember).AggregateMemberExpression
                            uniqueName = DirectCast(parserObjectItem.ServerObject, Server.CPMember).AggregateName
                        End If
                    End If

                Case ParserObjectEnum.CPLevel
                    uniqueName = parserObjectItem.UniqueName
                    itemType = parserObjectItem.ObjectType
                    objectID = parserObjectItem.ObjectID
                    ' Same exact-type rule as for CPMember; a CPLevel adds only its WITH MEMBER
                    ' text and keeps the parsed unique name.
                    If (Not (parserObjectItem.ServerObject Is Nothing)) AndAlso (parserObjectItem.ServerObject.GetType Is GetType(Server.CPLevel)) Then
                        withMemberExpression = DirectCast(parserObjectItem.ServerObject, Server.CPLevel).WithMemberExpression
                    End If

                Case ParserObjectEnum.Level
                    uniqueName = parserObjectItem.UniqueName
                    itemType = parserObjectItem.ObjectType
                    objectID = parserObjectItem.ObjectID

                Case ParserObjectEnum.NamedSet
                    uniqueName = parserObjectItem.UniqueName
                    itemType = parserObjectItem.ObjectType
                    objectID = parserObjectItem.ObjectID

                Case ParserObjectEnum.RangeMember
                    uniqueName = parserObjectItem.UniqueName
                    itemType = parserObjectItem.ObjectType
                    objectID = parserObjectItem.ObjectID
                    If (Not (parserObjectItem.ServerObject Is Nothing)) AndAlso (parserObjectItem.ServerObject.GetType Is GetType(Server.RangeMember)) Then
                        cpRangeMember = DirectCast(parserObjectItem.ServerObject, Server.RangeMember)
                        ' Parallel periods take priority over both the filter-axis branch and the
                        ' DefaultAction branch below.
                        If cpRangeMember.CPParallelPeriods.Count > 0 Then
                            ' The list is copied with Clone before the MDX-building calls.
                            ' Afterwards the copy is written back only if the count is unchanged,
                            ' so a list whose count changed during those calls is kept as it is.
                            cpParallelPeriods = cpRangeMember.CPParallelPeriods.Clone
                            uniqueName = cpRangeMember.GetParallelPeriodsMdx(True, True)
                            ' With the aggregate option, the parallel-period MDX from the line
                            ' above is discarded and replaced by the aggregate name plus its WITH
                            ' MEMBER definition.
                            If cpRangeMember.CPParallelPeriodOption = Server.CPParallelPeriod.CPOption.CPOption_Aggregate Then
                                uniqueName = cpRangeMember.PPAggregateName1(True)
                                withMemberExpression = cpRangeMember.PPWithMemberExpression1
                            End If
                            If cpRangeMember.CPParallelPeriods.Count = cpParallelPeriods.Count Then
                                cpRangeMember.CPParallelPeriods = cpParallelPeriods
                            End If
                        ElseIf (parserObjectItem.AxisIndexEnum = Server.AxisIndexEnum.AxisIndexFilter) AndAlso (useWhithMemberExpression) Then
                            If Not (cpRangeMember.WithMemberExpression = "") Then
                                uniqueName = cpRangeMember.AggregateUniqueName
                            End If
                        ElseIf cpRangeMember.DefaultAction = Server.CPParallelPeriod.CPOption.CPOption_Aggregate Then
                            uniqueName = cpRangeMember.AggregateUniqueName
                            withMemberExpression = cpRangeMember.WithMemberExpression
                        End If

                    End If

                Case ParserObjectEnum.TimeMember
                    uniqueName = parserObjectItem.UniqueName
                    itemType = parserObjectItem.ObjectType
                    objectID = parserObjectItem.ObjectID

                    If Not parserObjectItem.ServerObject Is Nothing Then
                        If parserObjectItem.ServerObject.GetType Is GetType(Server.TimeMember) Then
                            cpTimeMember = DirectCast(parserObjectItem.ServerObject, Server.TimeMember)
                            ' Four cases pick the name. Both parallel periods and periods-to-date
                            ' use GetMdx; parallel periods alone use GetParallelPeriodsMdx.
                            ' Periods-to-date alone use either the aggregate pair or
                            ' GetPeriodsToDateMdx, and neither list keeps the parsed unique name.
                            If (cpTimeMember.CPParallelPeriods.Count > 0) AndAlso (cpTimeMember.CPPeriodsToDates.Count > 0) Then
                                cpTimeParallelPeriods = cpTimeMember.CPParallelPeriods.Clone
                                uniqueName = cpTimeMember.GetMdx(False, True)
                                If cpTimeMember.CPParallelPeriodOption = Server.CPParallelPeriod.CPOption.CPOption_Aggregate Then
                                    ' In this combined case the aggregate name comes from
                                    ' PPAggregateUniqueName1, while the parallel-period-only case
                                    ' below uses PPAggregateName1.
                                    uniqueName = cpTimeMember.PPAggregateUniqueName1(True)
                                    withMemberExpression = cpTimeMember.PPWithMemberExpression1
                                End If
                                ' Same snapshot write-back rule as for range members: the copy
                                ' replaces the list only when the count is unchanged.
                                If cpTimeMember.CPParallelPeriods.Count = cpTimeParallelPeriods.Count Then
                                    cpTimeMember.CPParallelPeriods = cpTimeParallelPeriods
                                End If
                            ElseIf cpTimeMember.CPParallelPeriods.Count > 0 Then
                                cpTimeParallelPeriods = cpTimeMember.CPParallelPeriods.Clone
                                uniqueName = cpTimeMember.GetParallelPeriodsMdx(True, True)
                                If cpTimeMember.CPParallelPeriodOption = Server.CPParallelPeriod.CPOption.CPOption_Aggregate Then
                                    uniqueName = cpTimeMember.PPAggregateName1(True)
                                    withMemberExpression = cpTimeMember.PPWithMemberExpression1
                                End If
                                If cpTimeMember.CPParallelPeriods.Count = cpTimeParallelPeriods.Count Then
                                    cpTimeMember.CPParallelPeriods = cpTimeParallelPeriods
                                End If
                            ElseIf cpTimeMember.CPPeriodsToDates.Count > 0 Then
                                ' Here DefaultAction, not CPParallelPeriodOption, chooses between
                                ' the aggregate name with its WITH MEMBER text and plain
                                ' periods-to-date MDX.
                                If cpTimeMember.DefaultAction = Server.CPParallelPeriod.CPOption.CPOption_Aggregate Then
                                    uniqueName = cpTimeMember.PTDAggregateName
                                    withMemberExpression = cpTimeMember.PTDWithMemberExpression
                                Else
                                    uniqueName = cpTimeMember.GetPeriodsToDateMdx(False)
                                End If
                            End If
                        End If
                    End If

                Case ParserObjectEnum.MemberProperty
                    uniqueName = parserObjectItem.UniqueName
                    itemType = parserObjectItem.ObjectType
                    objectID = parserObjectItem.ObjectID

                Case ParserObjectEnum.Measure
                    uniqueName = parserObjectItem.UniqueName
                    itemType = parserObjectItem.ObjectType
                    objectID = parserObjectItem.ObjectID

                Case ParserObjectEnum.MeasureGroup
                    ' The group name is compared in upper case, so "Default Group" in any casing
                    ' maps to the dimension's .AllMembers set. A group named Sales becomes
                    ' MEASUREGROUPMEASURES('Sales'), and without a server object the display name
                    ' is used. A non-null ServerObject must be a CPMeasureGroup, or DirectCast
                    ' throws.
                    If (parserObjectItem.ServerObject IsNot Nothing) AndAlso (DirectCast(parserObjectItem.ServerObject, Server.CPMeasureGroup).Name.ToUpper = "DEFAULT GROUP") Then
                        uniqueName = DirectCast(parserObjectItem.ServerObject, Server.CPMeasureGroup).Dimension.UniqueName & ".AllMembers"
                    ElseIf (parserObjectItem.ServerObject IsNot Nothing) AndAlso (DirectCast(parserObjectItem.ServerObject, Server.CPMeasureGroup).Name.ToUpper <> "DEFAULT GROUP") Then
                        uniqueName = "MEASUREGROUPMEASURES('" & DirectCast(parserObjectItem.ServerObject, Server.CPMeasureGroup).Name & "')"
                    Else
                        uniqueName = "MEASUREGROUPMEASURES('" & parserObjectItem.DisplayName & "')"
                    End If
                    itemType = parserObjectItem.ObjectType
                    objectID = parserObjectItem.ObjectID
                    newMember = New ParserMember(uniqueName, itemType, objectID, IsAllMember, IsShortNAme)
                    targetHeirarchy = MyParserHeirarchies.Item(parserObjectItem.HierarchyUniqueName)
                    If targetHeirarchy IsNot Nothing Then
                        targetHeirarchy.ParserMembers.Add(newMember)
                    End If
                    ' Skips the shared post-processing below, so measure-group members never
                    ' receive WITH, WITH MEMBER or WITH SET text.
                    Continue For

                ' Like Level, Measure, NamedSet and the other plain cases, these use the parsed
                ' unique name unchanged; any expression comes from the type checks after the
                ' Select.
                Case ParserObjectEnum.Member, ParserObjectEnum.ChildMember, ParserObjectEnum.LocalCalculatedMember, ParserObjectEnum.KPIMember
                    uniqueName = parserObjectItem.UniqueName
                    itemType = parserObjectItem.ObjectType
                    objectID = parserObjectItem.ObjectID

                Case ParserObjectEnum.LocalCalculatedSet
                    uniqueName = parserObjectItem.UniqueName
                    itemType = parserObjectItem.ObjectType
                    objectID = parserObjectItem.ObjectID
                    ' Mirrors the range-member filter rule. Only on the filter axis, only when the
                    ' server type allows it, and only for an exactly typed LocalCalculatedSet with
                    ' a non-empty WithFilterExpression is the name replaced by AggregateName.
                    If (parserObjectItem.AxisIndexEnum = Server.AxisIndexEnum.AxisIndexFilter) AndAlso (useWhithMemberExpression) _
                            AndAlso (Not (parserObjectItem.ServerObject Is Nothing) AndAlso _
                            (parserObjectItem.ServerObject.GetType Is GetType(LocalCalculatedSet))) Then
                        cpLocalMember = DirectCast(parserObjectItem.ServerObject, LocalCalculatedSet)
                        If Not (cpLocalMember.WithFilterExpression = "") Then
                            uniqueName = cpLocalMember.AggregateName
                        End If
                    End If
                Case ParserObjectEnum.Undefined
                Case Else
            End Select


            ' Every item other than a measure group reaches this point and yields one member.
            newMember = New ParserMember(uniqueName, itemType, objectID, IsAllMember, IsShortNAme)
            If withMemberExpression <> "" Then
                newMember.WithMemberExpression = withMemberExpression
                withMemberExpression = ""
            End If
            ' The checks below again use exact runtime types and are mutually exclusive; the
            ' LocalCalculatedMember branch can overwrite the WITH MEMBER text set just above.
            If (Not (parserObjectItem.ServerObject Is Nothing)) Then
                If True = (parserObjectItem.ServerObject.GetType Is GetType(ParserMemberProperty)) Then
                    ' The property's WITH text is requested for the unique name chosen above, so
                    ' any substituted aggregate name is what gets passed in.
                    If Not (CType(parserObjectItem.ServerObject, ParserMemberProperty).WithMemberExpression(uniqueName) = "") Then
                        newMember.WithExpression = CType(parserObjectItem.ServerObject, ParserMemberProperty).WithMemberExpression(uniqueName)
                    End If
                ElseIf True = (parserObjectItem.ServerObject.GetType Is GetType(Server.Measure)) Then
                    useTupleFalse = False
                    ' A measure without WITH MEMBER text only copies visibility and inclusion, in
                    ' the Else branch.
                    If Not (DirectCast(parserObjectItem.ServerObject, Server.Measure).WithMemberExpression = "") Then
                        ' A measure is rebuilt from its template only when IsItTemplate and
                        ' IsTemplateTypeGreaterThen299 are both true; otherwise its stored WITH
                        ' MEMBER text is used as it is.
                        useTupleFalse = DirectCast(parserObjectItem.ServerObject, Server.Measure).IsTemplateTypeGreaterThen299
                        If DirectCast(parserObjectItem.ServerObject, Server.Measure).IsItTemplate AndAlso useTupleFalse Then
                            Dim cpMeasure As Server.Measure = DirectCast(parserObjectItem.ServerObject, Server.Measure)
                            ' The type codes are compared as strings. Every branch except "999"
                            ' makes the same MeasureTemplate call, so every template type other
                            ' than "999" is regenerated, and "999" keeps its stored expression.
                            ' For example, "305" fails each range test and lands in the final
                            ' Else.
                            If cpMeasure.MeasureTemplateType < "303" Then
                                ' The rebuild receives ColH and RowH joined by a run of pipe
                                ' characters, plus the axis text from measureAxis, so those
                                ' properties must be set before ExtractMembers.
                                cpMeasure = cpMeasure.MeasureTemplate(cpMeasure.MeasureTemplateType, _
                                "", "", "", "", "", ColH & "||||||||||" & RowH, measureAxis)
                                tmp2 = ""
                                newMember.WithExpression = cpMeasure.WithMemberExpression
                            ElseIf cpMeasure.MeasureTemplateType >= "309" AndAlso cpMeasure.MeasureTemplateType <= "311" Then
                                cpMeasure = cpMeasure.MeasureTemplate(cpMeasure.MeasureTemplateType, _
                                "", "", "", "", "", ColH & "||||||||||" & RowH, measureAxis)
                                tmp2 = ""
                                newMember.WithExpression = cpMeasure.WithMemberExpression
                            ElseIf cpMeasure.MeasureTemplateType >= "306" AndAlso cpMeasure.MeasureTemplateType <= "308" Then
                                cpMeasure = cpMeasure.MeasureTemplate(cpMeasure.MeasureTemplateType, _
                                "", "", "", "", "", ColH & "||||||||||" & RowH, measureAxis)
                                tmp2 = ""
                                newMember.WithExpression = cpMeasure.WithMemberExpression
                            ElseIf cpMeasure.MeasureTemplateType = "999" Then
                                newMember.WithExpression = cpMeasure.WithMemberExpression
                            Else
                                cpMeasure = cpMeasure.MeasureTemplate(cpMeasure.MeasureTemplateType, _
                                "", "", "", "", "", ColH & "||||||||||" & RowH, measureAxis)
                                tmp2 = ""
                                newMember.WithExpression = cpMeasure.WithMemberExpression
                            End If
                        Else
                            newMember.WithExpression = DirectCast(parserObjectItem.ServerObject, Server.Measure).WithMemberExpression
                        End If
                        ' For user-defined measures the related WITH text goes first, joined by
                        ' "|": related "A" and own "B" give "A|B". An empty related result leaves
                        ' the expression unchanged.
                        If DirectCast(parserObjectItem.ServerObject, Server.Measure).MeasureScope = MeasureScopeEnum.UserDefined Then
                            tmp = ""

                            tmp = DirectCast(parserObjectItem.ServerObject, Server.Measure).ExtractRelatedWithExpression
                            If tmp <> "" Then newMember.WithExpression = tmp & "|" & newMember.WithExpression
                        End If
                        newMember.IsVisible = DirectCast(parserObjectItem.ServerObject, Server.Measure).IsVisible
                        newMember.IsIncluded = DirectCast(parserObjectItem.ServerObject, Server.Measure).IsIncluded
                    Else
                        newMember.IsVisible = DirectCast(parserObjectItem.ServerObject, Server.Measure).IsVisible
                        newMember.IsIncluded = DirectCast(parserObjectItem.ServerObject, Server.Measure).IsIncluded
                    End If
                ElseIf True = (parserObjectItem.ServerObject.GetType Is GetType(Server.LocalCalculatedMember)) Then
                    ' When non-empty, this replaces any WITH MEMBER text already stored on the
                    ' member.
                    If Not (DirectCast(parserObjectItem.ServerObject, Server.LocalCalculatedMember).WithMemberExpression = "") Then
                        newMember.WithMemberExpression = DirectCast(parserObjectItem.ServerObject, Server.LocalCalculatedMember).WithMemberExpression
                    End If
                ElseIf True = (parserObjectItem.ServerObject.GetType Is GetType(Server.LocalCalculatedSet)) Then
                    If Not (DirectCast(parserObjectItem.ServerObject, Server.LocalCalculatedSet).WithMemberExpression = "") Then
                        newMember.WithSetExpression = DirectCast(parserObjectItem.ServerObject, Server.LocalCalculatedSet).WithMemberExpression
                    End If
                ElseIf True = (parserObjectItem.ServerObject.GetType Is GetType(Server.NamedSet)) Then
                    ' Only session-scoped named sets with non-empty text add a WITH SET; other
                    ' scopes contribute just their name.
                    If Not (DirectCast(parserObjectItem.ServerObject, Server.NamedSet).WithSetExpression = "") AndAlso (DirectCast(parserObjectItem.ServerObject, Server.NamedSet).SetScope = Server.NamedSetScopeType.Session) Then
                        newMember.WithSetExpression = DirectCast(parserObjectItem.ServerObject, Server.NamedSet).WithSetExpression
                    End If
                ElseIf True = (parserObjectItem.ServerObject.GetType Is GetType(Server.CPMember)) Then
                    ' A CPMember's WITH MEMBER text lands in WithSetExpression here, in addition
                    ' to WithMemberExpression, which the Select above filled from the same
                    ' property.
                    If Not (DirectCast(parserObjectItem.ServerObject, Server.CPMember).WithMemberExpression = "") Then
                        newMember.WithSetExpression = DirectCast(parserObjectItem.ServerObject, Server.CPMember).WithMemberExpression
                    End If
                End If
            End If
            ' When Item gives Nothing for the item's HierarchyUniqueName, the built member is
            ' added nowhere and drops out silently.
            targetHeirarchy = MyParserHeirarchies.Item(parserObjectItem.HierarchyUniqueName)
            If targetHeirarchy IsNot Nothing Then
                targetHeirarchy.ParserMembers.Add(newMember)
            End If
        Next
    End Sub
#End Region
#Region "Measure Additional Code"
    ''' <summary>
    ''' Defaults to undefined, which measureAxis treats the same as columns.
    ''' </summary>
    Private mvarAxis As ParserAxisIndex = ParserAxisIndex.AxisIndexUndefined

    Public Property ParserAxisIndex() As ParserAxisIndex
        Get
            Return mvarAxis
        End Get
        Set(ByVal Value As ParserAxisIndex)
            mvarAxis = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps the axis index to MDX axis text for measure templates. Rows give "Axis(1)"; columns and
    ''' any other value, including undefined, give "Axis(0)".
    ''' </summary>
    Private Function measureAxis() As String
        If Me.ParserAxisIndex = ParserAxisIndex.AxisIndexColumns Then
            measureAxis = "Axis(0)"
        ElseIf Me.ParserAxisIndex = ParserAxisIndex.AxisIndexRows Then
            measureAxis = "Axis(1)"
        Else
            measureAxis = "Axis(0)"
        End If
    End Function

    ''' <summary>
    ''' Returns the HierarchyUniqueName of the first item whose server object is not exactly a
    ''' Server.Measure. It returns an empty string when the list is empty or every item is a
    ''' measure.
    ''' </summary>
    Private ReadOnly Property topHierarchy() As String
        Get
            For Each _parserObject As ParserObject In Me
                If _parserObject.ServerObject.GetType IsNot GetType(Server.Measure) Then Return _parserObject.HierarchyUniqueName
            Next
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Row hierarchy text for measure-template rebuilding; if it is never set it stays Nothing,
    ''' which VB's &amp; concatenation treats as an empty string.
    ''' </summary>
    Private mvarRowH As String

    Public Property RowH() As String
        Get
            Return mvarRowH
        End Get
        Set(ByVal value As String)
            mvarRowH = value
        End Set
    End Property

    ''' <summary>
    ''' Column hierarchy text for measure-template rebuilding; like RowH, an unset value is Nothing
    ''' and concatenates as an empty string.
    ''' </summary>
    Private mvarColH As String

    Public Property ColH() As String
        Get
            Return mvarColH
        End Get
        Set(ByVal value As String)
            mvarColH = value
        End Set
    End Property
#End Region
End Class
