''' <summary>
''' Gives each kind of catalog item a fixed integer code: 0 to 11, then 13, with no member valued
''' 12. The aliases below reuse those codes, so an alias compares equal to its base kind. ToString
''' on a shared code may return any of the names that hold it.
''' </summary>
Public Enum CatalogItemTypeEnum
    Measure = 0
    Member = 1
    LocalSet = 2
    NamedSet = 3
    Dashboard = 4
    DynDoc = 5
    StaticReport = 6
    ABC = 7
    Designer = 8
    TableStyle = 9
    GraphStyle = 10
    GraphSetting = 11
    DGraphStyle = 13

    ' Other names the catalog dialogs use for the kinds above.
    Measures = Measure
    LocalCalculatedMeasure = Measure
    Members = Member
    LocalCalculatedMember = Member
    LocalSets = LocalSet
    LocalCalculatedSet = LocalSet
    NamedSets = NamedSet
    ClientNamedSet = NamedSet
    DashboardItem = Dashboard
    DynamicDocument = DynDoc
    SmartReport = StaticReport
    SegmentationItem = ABC
    ABCAnalysisConfiguration = ABC
    ABCDesignerEx = ABC
    DesignerItem = Designer
    QueryTableSetting = TableStyle
    GraphColorSchema = GraphStyle
    QueryGraphColorSchema = GraphStyle
End Enum
