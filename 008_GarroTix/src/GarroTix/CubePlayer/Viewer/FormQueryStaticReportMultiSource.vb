Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' The program's window for a static report of several panels.
''' </summary>
Public Class FormQueryStaticReportMultiSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryStaticReportMultiSource

    Public Sub New(ByRef MyQueryStaticReport As QueryStaticReport)
        MyBase.New(MyQueryStaticReport)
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
