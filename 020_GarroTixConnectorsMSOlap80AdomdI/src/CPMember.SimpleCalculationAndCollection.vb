' Turns the items of a designer ListView into one calculated CPMember, and keeps CPMembers in a
' keyed list. CreateSimpleCalculation reads the Tag of the first item, converts it by its exact
' type into a CPMember, and hands it to ReturnCPmember as the base. ReturnCPmember walks the
' remaining items in order. For each Member item, and each CPMember item of a qualifying kind, it
' builds a new member of option CPOption_Math whose base is the previous result and whose added
' member is that item, so the result nests to the left. The CPOption enum names the kinds of
' member, with many alias names sharing one value. CPMembers stores CPMember items and by default
' refuses a second item with an ObjectID already held.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports Microsoft.AnalysisServices.AdomdClient

Imports System.Windows.Forms
Imports GarroTix.Utility

Imports Microsoft.AnalysisServices.BackEnd
Imports GarroTix.QueryObjects.Inherited
Imports GarroTix.Connectors.MSOlap80



Partial Public Class CPMember
        Inherits CPFunctionMember
        Implements ILocalization

        ''' <summary>
        ''' Builds a calculation from lview: its first item is the base and every later item is an
        ''' operand, each step carrying the caption myMeasureName, the format myFormat and the
        ''' operation text. The first item's Tag is tested with GetType Is, so only its exact
        ''' runtime type selects a case. An empty list makes Items(0) throw and a Nothing Tag makes
        ''' GetType throw; the outer Catch takes both and Nothing is returned.
        ''' </summary>
        Public Function CreateSimpleCalculation(ByVal lv As ListViewItem, _
                                         ByVal lview As ListView, _
                                         ByVal baseMember As IHierarchy, _
                                         ByVal addedMember As IHierarchy, _
                                         ByVal cpm As CPMember, _
                                         ByVal myMeasureName As String, _
                                         ByVal myFormat As String, _
                                         ByVal mySolveOrder As String, _
                                         ByVal operation As String) As CPMember


            ' myMember holds the converted first item. Because ReturnCPmember takes it ByRef, it
            ' then follows the chain as it is built. s is the value finally returned.
            Dim myMember As CPMember = Nothing
            Dim s As CPMember = Nothing

            ' Each case has its own Try, and s is assigned only after ReturnCPmember returns. A
            ' failure while converting or chaining therefore leaves s Nothing, and control still
            ' reaches Return s.
            Try

                Select Case True
                    ' A CPMember needs no conversion and is used as the base as it is.
                    Case lview.Items(0).Tag.GetType Is GetType(CPMember)
                        Try
                            Dim mymember1 As CPMember = CType(lview.Items(0).Tag, CPMember)
                            myMember = ReturnCPmember(lview, mymember1, myMeasureName, myFormat, mySolveOrder, operation)
                            s = myMember
                            If s Is Nothing Then
                                Return Nothing
                            End If

                        Catch ex As Exception

                        End Try


                    Case lview.Items(0).Tag.GetType Is GetType(Measure)
                        Try
                            Dim mymesure As Measure = CType(lview.Items(0).Tag, Measure)

                            If s Is Nothing Then
                                Return Nothing
                            End If

                        Catch ex As Exception

                        End Try


                    ' A server Member is wrapped in a new CPMember built with both flags True
                    ' before it becomes the base.
                    Case lview.Items(0).Tag.GetType Is GetType(Member)
                        Try
                            Dim mymember1 As Member = CType(lview.Items(0).Tag, Member)
                            myMember = New CPMember(mymember1, True, True)
                            Dim jj As Object = Nothing
                            Dim c As Boolean = False

                            myMember = ReturnCPmember(lview, myMember, myMeasureName, myFormat, mySolveOrder, operation)
                            s = myMember
                            If s Is Nothing Then
                                Return Nothing
                            End If

                        Catch ex As Exception

                        End Try


                    ' Range members here, and time members in the next case, are first converted
                    ' by CreateCPRangeMember or CreateCPTimeMember; after that they chain like any
                    ' other base.
                    Case lview.Items(0).Tag.GetType Is GetType(RangeMember)
                        Dim myRangemember As RangeMember = CType(lview.Items(0).Tag, RangeMember)
                        Try
                            myMember = CreateCPRangeMember(myRangemember)
                            myMember = ReturnCPmember(lview, myMember, myMeasureName, myFormat, mySolveOrder, operation)
                            s = myMember
                            If s Is Nothing Then
                                Return Nothing
                            End If
                        Catch ex As Exception

                        End Try

                    Case lview.Items(0).Tag.GetType Is GetType(TimeMember)
                        Dim mytimemember As TimeMember = CType(lview.Items(0).Tag, TimeMember)
                        Try
                            myMember = CreateCPTimeMember(mytimemember)

                            myMember = ReturnCPmember(lview, myMember, myMeasureName, myFormat, mySolveOrder, operation)
                            s = myMember
                            If s Is Nothing Then
                                Return Nothing
                            End If

                        Catch ex As Exception

                        End Try

                    ' Level and CPLevel tags go through CreateLevel with this instance's
                    ' IsAllMember. The result therefore depends on the object the method is called
                    ' on, not only on its arguments.
                    Case lview.Items(0).Tag.GetType Is GetType(Level)
                        Try
                            Dim mylevel As Level = CType(lview.Items(0).Tag, Level)
                            myMember = CreateLevel(mylevel, IsAllMember)
                            myMember = ReturnCPmember(lview, myMember, myMeasureName, myFormat, mySolveOrder, operation)
                            s = myMember
                            If s Is Nothing Then
                                Return Nothing
                            End If

                        Catch ex As Exception

                        End Try


                    Case lview.Items(0).Tag.GetType Is GetType(CPLevel)
                        Try
                            Dim mylevel As CPLevel = CType(lview.Items(0).Tag, CPLevel)
                            myMember = CreateLevel(mylevel, IsAllMember)
                            myMember = ReturnCPmember(lview, myMember, myMeasureName, myFormat, mySolveOrder, operation)
                            s = myMember
                            If s Is Nothing Then
                                Return Nothing
                            End If
                        Catch ex As Exception

                        End Try

                    ' A LocalCalculatedMember becomes the base through CreateCPMemberLCM.
                    Case lview.Items(0).Tag.GetType Is GetType(LocalCalculatedMember)
                        Try
                            Dim mylevel As LocalCalculatedMember = CType(lview.Items(0).Tag, LocalCalculatedMember)
                            myMember = CreateCPMemberLCM(mylevel)
                            myMember = ReturnCPmember(lview, myMember, myMeasureName, myFormat, mySolveOrder, operation)
                            s = myMember
                            If s Is Nothing Then
                                Return Nothing
                            End If

                        Catch ex As Exception

                        End Try


                    ' A LocalCalculatedSet goes through CreateCPSet with this instance's
                    ' IsAllMember and Nothing as the third argument.
                    Case lview.Items(0).Tag.GetType Is GetType(LocalCalculatedSet)
                        Try
                            Dim mylevel As LocalCalculatedSet = CType(lview.Items(0).Tag, LocalCalculatedSet)
                            myMember = CreateCPSet(mylevel, IsAllMember, Nothing)
                            myMember = ReturnCPmember(lview, myMember, myMeasureName, myFormat, mySolveOrder, operation)
                            s = myMember
                            If s Is Nothing Then
                                Return Nothing
                            End If
                        Catch ex As Exception

                        End Try

                    ' Any other Tag type, including a type derived from one of those listed,
                    ' yields no base, and the method returns Nothing.
                    Case Else

                End Select


            Catch ex As Exception

            End Try
            ' This is also Nothing when the base converted but no later item added a step, because
            ' ReturnCPmember then returns Nothing. For example, items [Member A, Level L] give
            ' Nothing, since a Level adds no step.
            Return s
        End Function

        ''' <summary>
        ''' Chains the items after the first onto myCPmember. For items [A, B, C], the first step
        ''' builds a member with base A and added member B; the second builds one with base that
        ''' result and added member C, which is returned. Each step writes back to the ByRef
        ''' myCPmember, so the caller's variable follows the chain. After an exception it holds the
        ''' last completed step even though Nothing is returned.
        ''' </summary>
        Private Function ReturnCPmember(ByVal Lview As ListView, ByRef myCPmember As CPMember, ByVal myMemberName As String, ByVal myFormatString As String, ByVal mySolveOrder As String, ByVal myOperator As String) As CPMember
            Dim s As CPMember = Nothing
            Dim nom As CPMember = Nothing


            ' Every built member gets CPOption_Math. Which operation it performs lives only in the
            ' myOperator text copied into MathOperationType.
            Dim tmpcptype As CPOption = CPOption.CPOption_Math
            Dim k As Integer
            Try
                ' k counts items from 0, so the first item, which is already the base, is skipped.
                k = -1
                For Each lv As ListViewItem In Lview.Items
                    k += 1
                    If k = 0 Then
                        Continue For
                    End If


                    Select Case True
                        ' A server Member item always adds a step. The new member takes its base
                        ' caption, unique name and WITH expression from the current chain head,
                        ' and its added fields from the item.
                        Case lv.Tag.GetType Is GetType(Member)
                            nom = New CPMember(myCPmember.Parent, myCPmember, myCPmember.IsAllMember, myCPmember.IsShortName)
                            nom.CPMemberOption = tmpcptype
                            nom.MathCaptionByUser = myMemberName
                            nom.MathFormatStringByUser = myFormatString
                            nom.MathOperationType = myOperator
                            nom.MathBaseMemberCaption = myCPmember.Caption
                            nom.MathBaseMemberUniqueName = myCPmember.UniqueName
                            nom.MathBaseMemberWithExpression = myCPmember.WithMemberExpression
                            nom.MathAddedMemberCaption = CType(lv.Tag, Member).Caption
                            nom.MathAddedMemberUniqueName = CType(lv.Tag, Member).UniqueName
                            nom.MathAddedMemberWithExpression = CType(lv.Tag, Member).WithMemberExpression
                            myCPmember = nom
                        ' Level and CPLevel items add no step; the chain head stays as it was.
                        Case lv.Tag.GetType Is GetType(Level), lv.Tag.GetType Is GetType(CPLevel)
                        ' Range, time, local-calculated and named-set items are converted into s
                        ' but add no step: nom and myCPmember are left as they were.
                        Case lv.Tag.GetType Is GetType(RangeMember)
                            s = CreateCPRangeMember(CType(lv.Tag, RangeMember))
                            If CType(lv.Tag, RangeMember).DefaultAction = CPParallelPeriod.CPOption.CPOption_Aggregate Then

                            Else

                            End If
                        Case lv.Tag.GetType Is GetType(TimeMember)
                            s = CreateCPTimeMember(CType(lv.Tag, TimeMember))
                        ' A CPMember item adds a step only when its option is not a children,
                        ' descendants, level, range, set or inner-function kind. Aliases count
                        ' too, so an option set as [Set], SetFunction or cpPBWithMemberSet (all
                        ' 17) is skipped, while Tuple (15) or Ancestors (32) is chained.
                        Case lv.Tag.GetType Is GetType(CPMember)
                            s = CType(lv.Tag, CPMember)
                            If s.CPMemberOption = CPMember.CPOption.CPOption_Children Or
                                    s.CPMemberOption = CPMember.CPOption.CPOption_Children Or
                                    s.CPMemberOption = CPMember.CPOption.CPOption_CPLevel Or
                                    s.CPMemberOption = CPMember.CPOption.CPOption_CPRangeMember Or
                                    s.CPMemberOption = CPMember.CPOption.CPOption_Descendants Or
                                    s.CPMemberOption = CPMember.CPOption.CPOption_InnerFunction Or
                                    s.CPMemberOption = CPMember.CPOption.CPOption_LastPeriods Or
                                    s.CPMemberOption = CPMember.CPOption.CPOption_Level Or
                                    s.CPMemberOption = CPMember.CPOption.CPOption_RangeMember Or
                                    s.CPMemberOption = CPMember.CPOption.CPOption_Set Or
                                    s.CPMemberOption = CPMember.CPOption.CPOption_CPSet Then

                            Else
                                nom = New CPMember(myCPmember.Parent, myCPmember, myCPmember.IsAllMember, myCPmember.IsShortName)
                                nom.CPMemberOption = tmpcptype
                                nom.MathCaptionByUser = myMemberName
                                nom.MathFormatStringByUser = myFormatString
                                nom.MathOperationType = myOperator
                                nom.MathBaseMemberCaption = myCPmember.Caption
                                nom.MathBaseMemberUniqueName = myCPmember.UniqueName
                                nom.MathBaseMemberWithExpression = myCPmember.WithMemberExpression
                                nom.MathAddedMemberCaption = CType(lv.Tag, CPMember).Caption
                                nom.MathAddedMemberUniqueName = CType(lv.Tag, CPMember).UniqueName
                                nom.MathAddedMemberWithExpression = CType(lv.Tag, CPMember).WithMemberExpression
                                myCPmember = nom
                            End If
                        Case lv.Tag.GetType Is GetType(LocalCalculatedMember)
                            s = CreateCPMemberLCM(CType(lv.Tag, LocalCalculatedMember))
                        Case lv.Tag.GetType Is GetType(LocalCalculatedSet)
                            s = CreateCPSet(CType(lv.Tag, LocalCalculatedSet), IsAllMember, Nothing)
                        Case lv.Tag.GetType Is GetType(NamedSet)
                            s = CreateCPSet(CType(lv.Tag, NamedSet), IsAllMember, Nothing)
                    End Select

                Next
            Catch ex As Exception
                ' Any exception, such as a Nothing Tag on a later item, ends the walk at once.
                Return Nothing
            End Try
            ' Returns the last Math member built, or Nothing when the list has a single item or no
            ' later item produced one. If an exception stops the loop, Nothing is returned.
            Return nom
        End Function

        ''' <summary>
        ''' Names the kind of a CPMember. Many names are aliases of one value: DESCENDANTS,
        ''' cpDescendants and AllDescendantsMembers all equal CPOption_Descendants (2). Comparisons
        ''' cannot tell such names apart, and ToString of a shared value may give any of them. Some
        ''' numbers, such as 34, 47 and 48, have no name at all.
        ''' </summary>
        Public Enum CPOption As Integer
            CPOption_None = 0
            CPOption_Children = 1
            CPOption_Descendants = 2
            CPOption_Filter = 3
            CPOption_PrevMember = 4
            CPOption_NextMember = 5
            CPOption_LastPeriods = 6
            CPOption_FirstChild = 7
            CPOption_FirstSibling = 8
            CPOption_LastChild = 9
            CPOption_LastSibling = 10
            CPOption_InnerFunction = 11
            CPOption_Aggregate = 12
            CPOption_PreviousYMD = 13
            CPOption_ServerMember = 14
            CPOption_Tuple = 15
            CPOption_Union = 16
            CPOption_Set = 17
            ''' <summary>
            ''' The four operator options 18 to 21 are distinct values from CPOption_Math (31),
            ''' which is the only option ReturnCPmember sets.
            ''' </summary>
            CPOption_MathMinus = 18
            CPOption_MathPlus = 19
            CPOption_MathPodijeli = 20
            CPOption_MathPuta = 21
            CPOption_Level = 22
            CPOption_CPLevel = 23
            CPOption_TimeMember = 24
            CPOption_RangeMember = 25
            CPOption_CPSet = 26
            CPOption_CPTimeMember = 27
            CPOption_CPRangeMember = 28
            CPOption_Aggregate_New = 29
            CPOption_Parallel_Member = 30
            CPOption_Math = 31
            CPOption_Ascendants = 32
            ' Options the member code handles that had no value here; each gets its own.
            CPOption_CurrentMember = 33
            ' The calculated member that ReturnCPmember and the designer lists build (CPOption_Math):
            ' UniqueName names it under its hierarchy by the user's caption for its WITH MEMBER.
            CPOption_MathMemberInFirstColumn = CPOption_Math
            CPOption_Firts_N = 35
            CPOption_Order = 36
            CPOption_Item = 37
            CPOption_Limit = 38
            CPOption_Intersect = 39
            CPOption_Self = 40
            CPOption_SelfAndChildren = 41
            CPOption_ChildrenAndSelf = 42
            CPOption_Siblings = 43
            CPOption_SelfAndSiblings = 44
            CPOption_NextPeriods = 45
            CPOption_MemberYYQQMM = 46
            ' The name UniqueName builds for Ascendants (the designer's Parent item sets CPOption_Ascendants).
            CPOption_Order_Ascendants_Asc = CPOption_Ascendants
            ' Options the upper parts set that had no value here; each gets its own.
            AddCalculatedMember = 49
            AGO = 50
            All = 51
            All_Hierachy_Loop = 52
            AllPeriods = 53
            Avg = 54
            BoolFormulaMDX = 55
            BoolFormulaSimple = 56
            Bottom = 57
            Calculated = 58
            CalculatedFilteredMember = 59
            CaseFormulaMDX = 60
            CaseFormulaSimple = 61
            CERMemberCaption_Object = 62
            CERMemberUniqueName_Object = 63
            CERNameLevel_Object = 64
            CERNameMeasures_Object = 65
            CERParentMember_Object = 66
            CERParentUniqueName_Object = 67
            CERParentUpMember_Object = 68
            ChildrenAvg = 69
            ChildrenAvgGrowth = 70
            ChildrenCount = 72
            ChildrenMax = 73
            ChildrenMaxGrowth = 74
            ChildrenMin = 75
            ChildrenMinGrowth = 76
            ChildrenSum = 77
            ClosingPeriod = 78
            coCurrentLevelMembersByGeneration = 79
            coMemberPath = 80
            coMemberPathAndLevel = 81
            coMemberUniqueNamePath = 82
            coMemberUniqueNamePathAndLevel = 83
            Correlation = 84
            Cousin = 85
            CP_MEMBER_COLL = 86
            CP_SET_CROSS_JOIN = 87
            CP_SET_DRILL_DOWN_LEVEL = 88
            CP_SET_EXCEPT = 89
            cpFormatiraj_kao = 90
            cpPeriodDefined = 92
            CreatePropertyFilter = 93
            Cube = 94
            DateToDateRangeAggregate = 95
            DictionaryFunction = 96
            DimensionPropertiesFunction = 97
            DueIfPositive = 98
            DueIfPositivePlusIncomeIfNegative = 99
            DueIfPositivePlusIncomeIfNegativeInPercentPstNx = 100
            Empty_Cell = 101
            Excluded = 102
            ExcludeThisMember = 103
            FunctionOnMember = 105
            FundamentalWAvg = 106
            HideAndDrill = 107
            Hierarchy = 108
            HorizontalDifferenceParallelPeriod = 109
            IncludeChild = 110
            IncomeIfNegative = 111
            IncomeIfNegativePlusDueIfPositive = 112
            IsTupleByNameNotInCube = 113
            LastNLeaves = 115
            LastPeriods = 116
            LeafChecked = 118
            LevelLcm = 119
            ListFunction = 120
            LocalMember = 121
            Max = 122
            MeasuresMember = 123
            MemberFunction = 124
            MemberParameter = 125
            Min = 126
            NamedSetMember = 127
            NextMember = 128
            OpeningPeriod = 129
            Parallel_Create_Base_Member_Selected = 130
            Parallel_Create_Compute_Member = 131
            ParallelPeriodAvg = 132
            ParallelPeriodFilter = 133
            PeriodsToDateFunction = 134
            PeriodTodateMember = 135
            PeriodTodateNextMember = 136
            PeriodTodatePreviousMember = 137
            PPWithMemberExpressionOnly = 138
            PPWithSetExpressionOnly = 139
            PropertiesFunction = 140
            Radj = 141
            RelativeMemberLag = 142
            SET_CurrentMembersEqual = 143
            SET_CurrentMembersGreater = 144
            SET_LevelAll = 145
            SET_LevelIDBased = 146
            SET_LevelList = 147
            SET_LevelMembersSub = 148
            SET_LevelMembersTop = 149
            SET_LevelTopBottom = 150
            SET_Name = 151
            SET_Query = 152
            SET_SuppressFilter = 153
            SetLcm = 154
            StrToMember = 155
            Sum = 156
            Tail = 157
            ThreePeriodMovingAverage = 158
            TimeFunction = 159
            ToLag = 160
            toLead = 161
            TUP_Hierarchies = 162
            TUP_LevelID = 163
            TUP_LevelID_MemberName = 164
            UpToEnd = 165
            ValueFunction = 166
            ' Names the upper parts use for the options above.
            CP_MEMBER_NONE = CPOption_None
            Nothing_to_Write_Here = CPOption_None
            CP_Simple = CPOption_None
            ' A member added to a designer list as it is (Create Set wraps it in a CPMember of no option).
            ADD_Member = CPOption_None
            AllChildrenMembers = CPOption_Children
            CP_SET_DRILL_DOWN_MEMBER = CPOption_Children
            AllDescendantsMembers = CPOption_Descendants
            cpDescendants = CPOption_Descendants
            DescendantChecked = CPOption_Descendants
            SET_SingleMembersDescendant = CPOption_Descendants
            CP_SET_FILTER = CPOption_Filter
            CreateMemberFilter = CPOption_Filter
            Previousmember = CPOption_PrevMember
            RelativeMemberPrevious = CPOption_PrevMember
            Next_Member = CPOption_NextMember
            RelativeMemberNext = CPOption_NextMember
            LastPeriod = CPOption_LastPeriods
            MCP_LastPeriod = CPOption_LastPeriods
            LastChildChecked = CPOption_LastChild
            InnerValueFunction = CPOption_InnerFunction
            ' Create Set marks the set it makes with cpPBWithMemberSet (a member set, Or cpPBAggFunction):
            ' the set with its WITH text; these options are no flags, so the Or adds nothing to it.
            cpPBWithMemberSet = CPOption_Set
            cpPBAggFunction = CPOption_None
            Member = CPOption_ServerMember
            Tuple = CPOption_Tuple
            CP_MEMBER_TUPLE = CPOption_Tuple
            TUP_Member = CPOption_Tuple
            TupleFormulaMDX = CPOption_Tuple
            TupleFormulaSimple = CPOption_Tuple
            TuplePureWithExpression = CPOption_Tuple
            CP_SET_UNION = CPOption_Union
            [Set] = CPOption_Set
            CP_Set = CPOption_Set
            SetFunction = CPOption_Set
            Level = CPOption_Level
            SET_LevelMembers = CPOption_Level
            TimeMember = CPOption_TimeMember
            RangeMember = CPOption_RangeMember
            Range = CPOption_RangeMember
            Ranged = CPOption_RangeMember
            RangeFunction = CPOption_RangeMember
            CalculatedSet = CPOption_CPSet
            LocalSet = CPOption_CPSet
            ParallelPeriod = CPOption_Parallel_Member
            cpOptParallelPeriod = CPOption_Parallel_Member
            CP_MEMBER_PARALLEL_PERIOD = CPOption_Parallel_Member
            ParallelMember = CPOption_Parallel_Member
            Math = CPOption_Math
            cpMathematical = CPOption_Math
            CP_MEMBER_CALCULATED_MATH = CPOption_Math
            MathFormulaMDX = CPOption_Math
            MathFormulaSimple = CPOption_Math
            rsDimensionsTreeOperatorMinus = CPOption_MathMinus
            rsDimensionsTreeOperatorPlus = CPOption_MathPlus
            Ancestors = CPOption_Ascendants
            CurrentMembers = CPOption_CurrentMember
            Head = CPOption_Firts_N
            Top = CPOption_Firts_N
            ItemPosition = CPOption_Item
            CP_SET_INTERSECT = CPOption_Intersect
            AllSiblingsMembers = CPOption_Siblings
            coMemberSiblings = CPOption_Siblings
            coHierarchyMemberSiblings = CPOption_Siblings
            ' Options the solutions library (AdomdInterop.Solutions) sets; each gets its own value.
            Ancestor = 167
            Assumptions = 168
            AverageOther = 169
            CPOption_CalculatedMember = 170
            CPOption_CurrentTimeTimeMember = 171
            CPOption_CurrentTimeTimeMember_When_Previous = 172
            CPOption_DynamicSet = 173
            CPOption_None_AllMember = 174
            CPOption_Previous = 175
            CPOption_PreviousMemberLag = 176
            CPOption_PreviousMemberLag_And_Shift = 177
            CPOption_PreviousYMD_Rel_ThisDOW = 178
            CPOption_PreviousYMD_Rel_ThisMonth = 179
            CPOption_PreviousYMD_Rel_ThisYMD = 180
            CPOption_PreviousYMD_Rel_ThisYear = 181
            CPOption_PreviousYMD_Rel_ThisYear_ThisYMD = 182
            CPOption_PreviousYMD_Rel_ThisYear_ThisYMD_Withdays_Parallel = 183
            CPOption_PreviousYearMonthDay = 184
            CPOption_SetMember = 185
            CPOption_Time_Member = 186
            CPOption_TupleMember = 187
            CPOption_WithFunction = 188
            CROSSJOIN = 189
            FIRST_CHILD_TIME = 190
            FUNCTIONTUPLE = 191
            ID = 192
            LAG_MEMBER = 193
            LevelFilter = 194
            MATHFUNCTION = 195
            MCPAddition = 196
            MCPChange = 197
            MCPDescendants = 198
            MCPInnerFunction = 199
            MCPMarked = 200
            MCPPrev = 201
            MCPRelatedTuple = 202
            MCPRelatedTuple_C = 203
            MOVING_AVGCHILDREN = 204
            MeasureDescendant = 205
            MeasureGrowthCalculation = 206
            Others = 207
            PeriodsToDate = 208
            Pomak = 209
            Rank = 210
            SupportID = 211
            TIME_MOVING_AVG = 212
            UniqueOther = 213
            Yearly = 214
            ts_Descendant_Child = 215
            ts_Function_Member = 216
            ts_Lag_Member = 217
            ts_Level_UN = 218
            ts_Math_Operation = 219
            ts_Member_UN = 220
            ts_Named_Set = 221
            ts_New_Math_Operation = 222
            ts_Null_Member = 223
            ts_Pomjeranje_Vremena = 224
            ts_Set = 225
            ts_SubTotal_Break_Line = 226
            ts_Tuple = 227
            ' Names the solutions library uses for the same values.
            CURRENT_MEMBER = CPOption_CurrentMember
            DESCENDANTS = CPOption_Descendants
            ' The name the query designer reads for the member that carries its own format and offset (MojFormat, MojPomak).
            Format = cpFormatiraj_kao
        End Enum

        ''' <summary>
        ''' Numbered 0 to 6 in declaration order; ReturnCPmember stores the operation as the text it
        ''' is given rather than as one of these values.
        ''' </summary>
        Public Enum MathematicOperationType As Integer
            MathOperationPlus = 0
            MathOperationMinus = 1
            MathOperationM2_MdivM2 = 2
            MathOperationDivide = 3
            MathOperationM2_M1divM1 = 4
            MathOperationM1xM2 = 5
            MathOperationUser = 6
        End Enum
End Class

''' <summary>
''' Holds CPMember items in insertion order, looked up by index or by ObjectID.
''' </summary>
Public Class CPMembers
	Inherits System.Collections.CollectionBase
	''' <summary>
	''' With MyCheck True, the default, an item whose ObjectID equals one already held is not added.
	''' With MyCheck False it is always appended, and a lookup by key then finds only the first
	''' match. A new item goes at the end, so its index is Count - 1.
	''' </summary>
	Public Function Add(ByVal MyCategory As CPMember, Optional ByVal MyCheck As Boolean = True) As Integer
		If MyCheck Then
			If CheckingExistingItem(MyCategory.ObjectID) = False Then
				Insert(List.Count, MyCategory)
				Add = List.Count - 1
			Else
				' The index is that of the stored item with the same ObjectID.
				Add = IndexOf(Item(MyCategory.ObjectID))
			End If
		Else
			Insert(List.Count, MyCategory)
			Add = List.Count - 1
		End If
	End Function
	''' <summary>
	''' Skips the ObjectID check; an index greater than Count makes the list throw
	''' ArgumentOutOfRangeException.
	''' </summary>
	Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As CPMember)
		Call List.Insert(MyIndex, MyCategory)
	End Sub
	Default ReadOnly Property Item(ByVal Index As Integer) As CPMember
		Get
			Item = List(Index)
		End Get
	End Property
	''' <summary>
	''' Scans linearly from index 0, so among duplicate ObjectIDs the earliest wins. No match, or an
	''' empty list, gives Nothing.
	''' </summary>
	Default ReadOnly Property Item(ByVal Mykey As String) As CPMember
		Get
			Dim i As Integer
			Dim myCat As CPMember

			If Me.Count <= 0 Then Return Nothing
			For i = 0 To Me.Count - 1
				myCat = Item(i)
				If myCat.ObjectID.Equals(Mykey) Then
					Return myCat
				End If
			Next
			Return Nothing
		End Get
	End Property
	''' <summary>
	''' Removes the first item equal to Category; the CollectionBase list throws ArgumentException
	''' when Category is not held.
	''' </summary>
	Public Sub Remove(ByVal Category As CPMember)
		Call List.Remove(Category)
	End Sub
	Public Function Contains(ByVal Category As CPMember) As Boolean
		Contains = List.Contains(Category)
	End Function
	Public Function IndexOf(ByVal Category As CPMember) As Integer
		IndexOf = List.IndexOf(Category)
	End Function
	''' <summary>
	''' Does the same scan as Item(String) but only reports whether a match exists; Add relies on it
	''' for the duplicate check.
	''' </summary>
	Friend Function CheckingExistingItem(ByVal Key As String) As Boolean
		Dim i As Integer
		Dim myCat As CPMember
		If Me.Count <= 0 Then Return False
		For i = 0 To Me.Count - 1
			myCat = Item(i)
			If myCat.ObjectID.Equals(Key) Then
				Return True
			End If
		Next
		Return False
	End Function
End Class
