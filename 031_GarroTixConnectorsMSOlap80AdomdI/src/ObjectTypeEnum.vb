''' <summary>
''' Numbers each kind of object in the model, mostly as singular and plural pairs such as Project
''' and Projects. Unknown is -1. Only Unknown and BaseObject have explicit values; every later
''' member is the previous one plus one, so Project is 4, QueryBase 39 and QueryTableSettings 71.
''' Inserting a member shifts the value of every member after it.
''' </summary>
Public Enum ObjectTypeEnum
    Unknown = -1
    BaseObject = 0
    BaseCollection
    Client
    Projects
    Project
    Solutions
    Solution
    StaticReport
    StaticReports
    DynamicDocument
    DynamicDocuments
    DynamicDocumentFolder
    DynamicDocumentFolders
    DocumentGroups
    DocumentGroup
    Documents
    Document
    QueryDesigners
    QueryEditors
    QueryDashboard
    QueryDashboards
    QueryDashboardGroup
    QueryDashboardGroups
    QueryDashboardPanel
    QueryDashboardPanels
    QueryDashboardFolder
    QueryDashboardFolders
    QueryDocument
    QueryDocuments
    QueryDocumentGroup
    QueryDocumentGroups
    QueryDocumentPanel
    QueryDocumentPanels
    QueryLayout
    QueryLayouts
    QueryLayoutGroup
    QueryLayoutGroups
    QueryLayoutPanel
    QueryLayoutPanels
    QueryBase
    QueryInternalBase
    QueryDesigner
    QueryEditor
    QueryInternalDesigner
    QueryInternalEditor
    QueryInternalDesigners
    QueryInternalEditors
    QueryParameters
    QueryParameter
    QueryParameterMdxSubstitutionItem
    QueryParameterSubstitutionItem
    QueryParameterSubstitutionMDX
    QueryParameterSubstitutionItems
    QueryAxisMember
    QueryAxisMembers
    QueryTempEditor
    QueryTempEditors
    QueryProperties
    QueryProperty
    QueryHistory
    QueryHistories
    QueryStaticReport
    QueryStaticReports
    QueryStaticReportGroup
    QueryStaticReportGroups
    QueryStaticReportPanel
    QueryStaticReportPanels
    QueryStaticReportFolder
    QueryStaticReportFolders
    QueryExceptions
    QueryGraphColorSchemas
    QueryTableSettings
End Enum
