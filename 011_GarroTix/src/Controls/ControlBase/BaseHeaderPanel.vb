Namespace Controls.ControlBase
Public Class BaseHeaderPanel
    Protected mvarShowHeaders, mvarShowTooltip, mvarShowMenu As Boolean 'local copies

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mvarShowHeaders = True
        mvarShowTooltip = True
        mvarShowMenu = True
    End Sub

    ''' <summary>
    ''' The argument is ignored; the base always runs with mvarShowHeaders, and PanelControl then
    ''' takes mvarPanelRect as that call leaves it.
    ''' </summary>
    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        Call MyBase.Recalculate(mvarShowHeaders)
        PanelControl.Location = New System.Drawing.Point(mvarPanelRect.Left, mvarPanelRect.Top)
        PanelControl.Size = New System.Drawing.Size(mvarPanelRect.Width, mvarPanelRect.Height)
    End Sub
End Class
End Namespace
