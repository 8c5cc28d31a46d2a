Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' A start page entry whose object could not be read: its display name and report type are
''' kept so the entry can still be shown and deleted.
''' </summary>
Public Class CPUnknownObject

    Private ReadOnly mvarDisplayName As String
    Private ReadOnly mvarReportType As StartPage.ReportType

    Public Sub New(ByVal MyDisplayName As String, ByVal MyReportType As StartPage.ReportType)
        mvarDisplayName = MyDisplayName
        mvarReportType = MyReportType
    End Sub

    Public ReadOnly Property DisplayName() As String
        Get
            Return mvarDisplayName
        End Get
    End Property

    Public ReadOnly Property ReportType() As StartPage.ReportType
        Get
            Return mvarReportType
        End Get
    End Property

End Class

End Namespace
