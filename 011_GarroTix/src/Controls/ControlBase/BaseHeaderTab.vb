' Base panel for a tab control that keeps three display flags, all on by default, and on
' Recalculate runs the base layout with the stored header flag before fitting TabMainControl to
' mvarPanelRect.
Namespace Controls.ControlBase
Public Class BaseHeaderTab
    Protected mvarShowHeaders, mvarShowTooltip, mvarShowMenu As Boolean 'local copies

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mvarShowHeaders = True
        mvarShowTooltip = True
        mvarShowMenu = True
    End Sub

    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        Call MyBase.Recalculate(mvarShowHeaders)
        ' When TabMainControl is Nothing, only the base layout runs and nothing is moved.
        If TabMainControl IsNot Nothing Then
            TabMainControl.Location = New System.Drawing.Point(mvarPanelRect.Left, mvarPanelRect.Top)
            TabMainControl.Size = New System.Drawing.Size(mvarPanelRect.Width, mvarPanelRect.Height)
        End If
    End Sub

    Protected Overridable Sub OnTabMainControlSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabMainControl.SelectionChanged
    End Sub

End Class
End Namespace
