' Declares catalog kinds and repository file kinds. Each enum begins with Unknown at zero, the
' value an unset variable of that type holds.
Namespace GarroTix.CubePlayer.Viewer
Public Enum CPCatalogTypeEnum
   Unknown
   Local
   Master
End Enum
Public Enum LocalRepositoryFileEnum
   Unknown
   Workspace
   DashBoard
   DynamicDocument
   StaticReport
   Designers
   ABCAnalysis
   ControlPanel
   ' Kinds no local file is given yet; the explorers list icons for them.
   Kpi
   ''' <summary>
   ''' Numbering continues past ControlPanel at 7, so Kpi is 8, Query is 9 and SubReport is 15.
   ''' </summary>
   Query
   ABCStorage
   Calculation
   QuickQuery
   Repositories
   Selection
   SubReport

   ' Other names the explorers, dialogs and forms use for the kinds above.
   Project = Workspace
   Dashboards = DashBoard
   QueryDashboard = DashBoard
   CPRepositoryDashBoard = DashBoard
   GarroTix_CubePlayer_DashboardConfiguration = DashBoard
   DynamicDocuments = DynamicDocument
   QueryDynamicDocuments = DynamicDocument
   CPRepositoryDynamicDocument = DynamicDocument
   GarroTix_CubePlayer_DynamicDocument = DynamicDocument
   Document = DynamicDocument
   Editor = DynamicDocument
   StaticReports = StaticReport
   QueryStaticReport = StaticReport
   SReport = StaticReport
   CPRepositoryStaticReport = StaticReport
   GarroTix_CubePlayer_StaticReport = StaticReport
   Designer = Designers
   CPRepositoryQueryDesigner = Designers
   GarroTix_CubePlayer_DesignerConfiguration = Designers
   ABC = ABCAnalysis
   QueryABC = ABCAnalysis
   AbcDefinition = ABCAnalysis
   GarroTix_CubePlayer_AbcAnalysis = ABCAnalysis
   CockpitSummaries = ControlPanel
End Enum

''' <summary>
''' Its members match the first seven of LocalRepositoryFileEnum in name and value, 0 through 6, so
''' converting between the two by number keeps the kind.
''' </summary>
Public Enum RegisteredRepositoryFileEnum
   Unknown
   Workspace
   DashBoard
   DynamicDocument
   StaticReport
   Designers
   ABCAnalysis
End Enum
End Namespace
