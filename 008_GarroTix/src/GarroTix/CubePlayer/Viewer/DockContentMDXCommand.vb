' Shows one MDX editing control filling this dock content, either a QueryMdxCommandSource or a
' QueryDesignerEditorSource. Each ViewItem overload clears the content first, so only the latest
' control stays hosted, and Nothing leaves it empty. When the content becomes hidden, the active
' results table source is told that its MDX tab is no longer visible.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.DockingManager
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Connectors.MSOlap80.SmallViews
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Sources
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.Miscellaneous
Imports GarroTix.Controls.ControlBase
Imports GarroTix.CubePlayer.Features

Namespace GarroTix.CubePlayer.Viewer

Public Class DockContentMDXCommand

    Public Sub New()
        MyBase.New()

        'This call is used by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Friend Sub ViewItem(ByRef MySource As QueryMdxCommandSource)

        Me.Controls.Clear()

        If MySource Is Nothing Then
            Return
        End If

        MySource.Dock = DockStyle.Fill

        Me.Controls.Add(MySource)
        MySource.BringToFront()

    End Sub

    ''' <summary>
    ''' Only the editor source is hosted. The MyItem argument is not read by this overload.
    ''' </summary>
    Friend Sub ViewItem(ByRef MyQueryDesignerEditorSource As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerEditorSource, ByRef MyItem As QueryDesigner)
        Me.Controls.Clear()

        If MyQueryDesignerEditorSource Is Nothing Then
            Return
        End If

        MyQueryDesignerEditorSource.Dock = DockStyle.Fill

        Me.Controls.Add(MyQueryDesignerEditorSource)
        MyQueryDesignerEditorSource.BringToFront()

    End Sub

    ''' <summary>
    ''' Only the Hidden state resets the flag, and other dock changes leave it untouched. The
    ''' Nothing check covers the case where no results table source is active, and then nothing is
    ''' updated.
    ''' </summary>
    Private Sub DockContentMDXCommand_DockStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DockStateChanged

        If Me.DockState = DockState.Hidden Then
            If FormMain.MainForm.ActiveCubePlayerResultsTableSource IsNot Nothing Then
                FormMain.MainForm.ActiveCubePlayerResultsTableSource.IsMDXTabVisibleCPTRS = False
            End If

        End If
    End Sub
End Class

End Namespace
