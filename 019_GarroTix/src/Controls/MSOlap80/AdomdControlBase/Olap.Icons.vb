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
    End Enum
End Namespace
