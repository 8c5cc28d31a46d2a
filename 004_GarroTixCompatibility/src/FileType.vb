Option Strict On
Option Explicit On
''' <summary>
''' Each file gets its type from its extension when a folder loads. Xml and dll files get a type
''' from their extension only inside a folder of the matching folder kind.
''' </summary>
Public Enum FileType
    FileHtml = 0                        'HTML document
    FilePdf = 1                         'PDF document
    FilePrint = 2                       'Printable document
    ''' <summary>
    ''' Any .mdx file gets this type, whatever kind of folder it sits in.
    ''' </summary>
    FileOlapQuery = 3                   'MDX file in OLAP query folder
    ''' <summary>
    ''' A .dll gets this type in a FolderCustomReports folder. In a FolderHtmlReports folder it
    ''' gets FileHtmlReport instead.
    ''' </summary>
    FileCustomReport = 4                'Sherpa's custom report DLL
    FileHtmlReport = 5                  'Sherpa's custom HTML report
    FileAbcAnalysis = 6                 'Sherpa's ABC Analysis file
    FileTrendForecastAnalysis = 7       'Sherpa's Trend & Forecast file
    FileTopBottomAnalysis = 8           'Sherpa's Top & Bottom file
    FileMeasureStabilityAnalysis = 9    'Sherpa's Measure Stability file
    FileRankAnalysis = 10               'Sherpa's Rank Analysis file
    FileComponentOneReport = 11         'File in component one reports
    FileCrystalReport = 12              'Crystal report
    FileMicrosoftReport = 13            'Microsoft report
    FileCydalioDocument = 14             'Cydalio document
    FileCydalioDashboard = 15            'Cydalio dashboard
    FileCydalioStaticReport = 16         'Cydalio report
    FileCydalioOlapQuery = 17            'Cydalio OLAP query
    FileAbcAnalysisResults = 18         'Sherpa's ABC Analysis results
    FileTrendForecastAnalysisResults = 19 'Sherpa's Trend & Forecast results
    FileTopBottomAnalysisResults = 20     'Sherpa's Top & Bottom Results
    FileMeasureStabilityAnalysisResults = 21  'Sherpa's Measure Stability results
    FileRankAnalysisResults = 22    'Sherpa's Rank Analysis results
    FileCydalioOlapQueryDesigner = 23    'Cydalio OLAP query designer file
    FileCydalioABCAnalysis = 24          'Cydalio ABC Analysis file
    Manager4Analysis = 25                'Manager4 analysis file, opened as a solution of query editors
End Enum
