Namespace GarroTix.CubePlayer.Viewer
Public Enum CPCatalogTypeEnum
   Unknown
   Local
   Master
End Enum
''' <summary>
''' Shared names have equal values here and in RegisteredRepositoryFileEnum; ControlPanel (7) exists
''' only here.
''' </summary>
Public Enum LocalRepositoryFileEnum
   Unknown
   Workspace
   DashBoard
   DynamicDocument
   StaticReport
   Designers
   ABCAnalysis
   ControlPanel
End Enum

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
