' Query editor source that sets its editor font from configuration and receives its MDX text and
' header setting through InitialiseControlState.
Namespace GarroTix.CubePlayer.Viewer
Public Class QueryMdxCommandSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.QueryEditorSource

    Public Sub New()
        Call InitializeComponent()

        ' Any failure while reading the configured font is ignored, so the editor keeps its
        ' default font.
        Try
            Me.MdxQueryEditor.Font = FormMain.MainForm.CPConfiguration.EditorFont
        Catch ex As Exception

        End Try
    End Sub

    Friend Sub InitialiseControlState(ByVal MyMdxCommand As String, Optional ByVal MyShowHeaders As Boolean = False)
        Me.ShowHeaders = MyShowHeaders
        Me.MdxCommand = MyMdxCommand
    End Sub
End Class
End Namespace
