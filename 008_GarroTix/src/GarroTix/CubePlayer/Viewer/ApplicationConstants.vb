' Holds the application name and two sets of tab page positions, one numbered 0 to 4, the other 0
' to 7.
Namespace GarroTix.CubePlayer.Viewer
Friend Class ApplicationConstants
    Friend Const APPLICATION_NAME As String = "CubePlayer"
    Friend Const TAB_PAGE_DASH_BOARD_GENERATOR As Integer = 4
    Friend Const TAB_PAGE_WORKSPACE As Integer = 3
    Friend Const TAB_PAGE_HISTORY As Integer = 2
    Friend Const TAB_PAGE_DOCUMENT_GENERATOR As Integer = 1
    Friend Const TAB_PAGE_STATIC_REPORT_GENERATOR As Integer = 0
    ''' <summary>
    ''' The second set starts here and reuses the first set's numbers, so 4 is both
    ''' DASH_BOARD_GENERATOR and DOCUMENTS.
    ''' </summary>
    Friend Const TAB_PAGE_CONNECTION As Integer = 7
    Friend Const TAB_PAGE_PROJECT As Integer = 6
    Friend Const TAB_PAGE_DASH_BOARD As Integer = 5
    Friend Const TAB_PAGE_DOCUMENTS As Integer = 4
    Friend Const TAB_PAGE_REPORTS As Integer = 3
    Friend Const TAB_PAGE_REMOTE_FILES As Integer = 0
    Friend Const TAB_PAGE_LOCAL_REPOSITORY_FILES As Integer = 2
    Friend Const TAB_PAGE_REPORTING_SERVICES As Integer = 1
End Class
End Namespace
