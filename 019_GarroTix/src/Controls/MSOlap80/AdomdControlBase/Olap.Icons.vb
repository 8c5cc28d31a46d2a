' Gives each kind of OLAP object named here an integer counted from 0 in declaration order:
' folders, servers, cubes, dimensions, hierarchies, levels, measures, members, sets and drill
' markers. The comment headings Common, Dimension, Measure, Member and Aggregations do not restart
' the count. The only explicit value is Level0, which shares 12 with LevelAll, so 189 names map to
' the 188 values 0 to 187. The block after icoInternalDrillUpDummyCell (73) adds more names, and
' several of them echo earlier ones under new numbers.
Imports GarroTix.Common

Namespace Controls.MSOlap80.AdomdControlBase
    Public Enum OlapIcons16
        'Common
        FolderClosed
        FolderOpened
        File
        Server
        Database
        Cube

        'Dimension
        DimensionStandard
        DimensionParentChild
        DimensionVirtual
        DimensionTime
        DimensionMeasure
        Hierarchy
        LevelAll
        ''' <summary>
        ''' Level0 repeats LevelAll's value of 12 instead of taking a new one, and ToString on 12
        ''' may give either name. Level n is 12+n, so Level3 is 15 and Level16 is 28.
        ''' </summary>
        Level0 = LevelAll
        Level1
        Level2
        Level3
        Level4
        Level5
        Level6
        Level7
        Level8
        Level9
        Level10
        Level11
        Level12
        Level13
        Level14
        Level15
        Level16

        'Measure
        MeasureGroup
        MeasureStandard
        MeasureCalculated
        MeasureSession

        'Member
        MemberStandard
        MemberCalculated
        MemberSession

        MemberFunction

        KPI

        MemberCache

        MemberDefinitionFolder
        MemberDefinition
        SetDefinitionFolder
        SetDefinition

        Action

        icoProperties

        Perspective

        HierarchyRegular
        HierarchyParent
        HierarchyAttribute
        PP_Member
        PP_PTD_Member
        PP_Range
        PTD_Member
        Time_Member
        Time_Member_FromTo

        'Aggregations
        InnerQueryGroup
        InnerQuery
        Aggregation
        AddFilter
        RemoveFilter
        ''' <summary>
        ''' icoFunctionActive is 60 here but 196 in GeneralIcons16, and icoProperties above is 44
        ''' here but 30 there.
        ''' </summary>
        icoFunctionActive
        icoFolderGreen
        icoFolderBlue

        icoInternalDrillDownDummyLevel
        icoInternalDrillDownDummyMember
        icoInternalDrillDownDummySet

        icoInternalDrillUpDummyLevel
        icoInternalDrillUpDummyMember
        icoInternalDrillUpDummySet

        icoInternalDrillSetMember

        icoTableDrillDownDummyLevel
        icoTableDrillDownDummyMember

        icoInternalDrillDownDummyCell

        icoInternalDrillUpDummyCell

        ' The names the other parts ask for, added at the end so the numbers above stay.
        FUNCTION_BLUE
        FUNCTION_YELLOW
        ''' <summary>
        ''' The brackets let the keyword Nothing serve as a member name. Its value is the ordinary
        ''' 76, not the 0 that an unset variable holds.
        ''' </summary>
        [NOTHING]
        MEMBER_BLUE
        MEMBER_GREEN
        MEMBER_YELLOW
        Category
        ''' <summary>
        ''' Level00 to Level09 run from 81 to 90, a series apart from Level0 to Level16 (12 to 28),
        ''' Level_0 to Level_15 (160 to 175) and DimDataLevel0 to DimDataLevel13 (111 to 124). For
        ''' example, Level3 is 15, Level03 is 84 and Level_3 is 163.
        ''' </summary>
        Level00
        Level01
        Level02
        Level03
        Level04
        Level05
        Level06
        Level07
        Level08
        Level09
        WillUse_0
        Navajo3
        ''' <summary>
        ''' U_MemberTree has no suffix and is 93. U_MemberTree2 is 94, so U_MemberTreeN is 92+N for
        ''' N from 2 to 16, ending at 108.
        ''' </summary>
        U_MemberTree
        U_MemberTree2
        U_MemberTree3
        U_MemberTree4
        U_MemberTree5
        U_MemberTree6
        U_MemberTree7
        U_MemberTree8
        U_MemberTree9
        U_MemberTree10
        U_MemberTree11
        U_MemberTree12
        U_MemberTree13
        U_MemberTree14
        U_MemberTree15
        U_MemberTree16
        DimIcon
        User1
        DimDataLevel0
        DimDataLevel1
        DimDataLevel2
        DimDataLevel3
        DimDataLevel4
        DimDataLevel5
        DimDataLevel6
        DimDataLevel7
        DimDataLevel8
        DimDataLevel9
        DimDataLevel10
        DimDataLevel11
        DimDataLevel12
        DimDataLevel13
        User3
        List
        MemCal
        Member
        TimeHours
        TimeBarLast
        TimeBar
        MemCalXC
        Query_16
        KPIIcon
        TimeRangeLag
        TimeLag
        TimeBarLagToDate
        TimeBarLag
        TimeBarToDate
        MeaCal
        Measure
        Time
        CalculatedSet
        CPInnerQuery
        MemberPeriodsAccumulatedIcon
        MemberLastNPeriodsExtended
        LastNPeriodsIcon
        MemberParallelPeriodIcon
        MemberParallelPeriodIcon_Extended
        MemberPeriodsToDate
        MemberPeriodsToDate_Extended
        CalculatedMember
        TimeMember
        LevelOther
        Dimension_VirtualNormal
        Dimension_Normal
        Dimension_Time
        Dimension_Measure
        Hierarchy_Normal
        Level_0
        Level_1
        Level_2
        Level_3
        Level_4
        Level_5
        Level_6
        Level_7
        Level_8
        Level_9
        Level_10
        Level_11
        Level_12
        Level_13
        Level_14
        Level_15
        Level_Unknown
        Expression
        LevelProperty
        COLLAPSED_HIERARCHY_MEMBER
        COLLAPSED_HIERARCHY_MEMBER_WITH_CHILD_MEMBERS
        PrimaryTemplate
        SecondaryTemplate
        NamedSet
        Method
        CalcMember
        Folder
        ''' <summary>
        ''' MeasureCalc is 187, the highest value. MeasureCalculated (31), MeaCal (140) and
        ''' MeasureCalc are three distinct members.
        ''' </summary>
        MeasureCalc
    End Enum
End Namespace
