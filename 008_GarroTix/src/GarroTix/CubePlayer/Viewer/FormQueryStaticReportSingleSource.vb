Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' The program's window for a static report of one panel: the report form of the result forms,
''' laid out for the panel it is opened on.
''' </summary>
Public Class FormQueryStaticReportSingleSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryStaticReportSingleSource

    Public Sub New(ByRef MyItem As QueryStaticReportPanel)
        MyBase.New()
        InitialiseControls(MyItem)
    End Sub

    Private mvarLastTab As String = ""

    ''' <summary>The tab of the main form's ribbon that was shown with this window.</summary>
    Public Property LastTab() As String
        Get
            Return mvarLastTab
        End Get
        Set(ByVal value As String)
            mvarLastTab = value
        End Set
    End Property

End Class

End Namespace
