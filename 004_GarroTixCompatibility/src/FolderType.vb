Option Strict On
Option Explicit On
''' <summary>
''' A subfolder always takes its parent's folder type. Only the ComponentOne, custom and HTML
''' report kinds change how files are typed.
''' </summary>
Public Enum FolderType
    FolderHtml = 0
    FolderPdf = 1
    FolderPrint = 2
    FolderOlapQueries = 3
    FolderCustomReports = 4
    FolderHtmlReports = 5
    FolderAnalyses = 6
    FolderComponentOneReports = 7
    FolderCrystalReports = 8
    FolderMicrosoftReports = 9
    FolderCydalioDocuments = 10
    FolderCydalioDashboard = 11
    FolderCydalioStaticReports = 12
    FolderCydalioOlapQueries = 13
    FolderRegular = 14
    ''' <summary>
    ''' Dashboard documents: shown beside the dashboard and document folders. A cube's subfolder
    ''' named CubePlayerDocumentDashBoard takes this type.
    ''' </summary>
    CubePlayerDocumentDashBoard = 15
End Enum
