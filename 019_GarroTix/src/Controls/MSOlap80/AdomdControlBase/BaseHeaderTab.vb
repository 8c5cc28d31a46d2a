' Lays out TabMainControl inside the panel rectangle that the base class computes, with the
' header, tooltip and menu flags all True from construction. Recalculate runs the base layout with
' the stored header flag, then sizes the tab control to fill mvarPanelRect. Selection changes
' reach an empty overridable handler for subclasses.
Imports System.ComponentModel

Namespace Controls.MSOlap80.AdomdControlBase
Partial Public Class BaseHeaderTab

    Protected mvarShowHeaders As Boolean
    Protected mvarShowTooltip As Boolean
    Protected mvarShowMenu As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        Me.mvarShowHeaders = True
        Me.mvarShowTooltip = True
        Me.mvarShowMenu = True
    End Sub

    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)

        ' The optional argument is ignored; mvarShowHeaders decides how the base class lays out
        ' mvarPanelRect.
        MyBase.Recalculate(Me.mvarShowHeaders)
        If Not Me.TabMainControl Is Nothing Then
            Me.TabMainControl.Location = New Point(Me.mvarPanelRect.Left, Me.mvarPanelRect.Top)
            Me.TabMainControl.Size = New Size(Me.mvarPanelRect.Width, Me.mvarPanelRect.Height)
        End If
    End Sub
    '-------------------------------------------------------------------------------
    Protected Overridable Sub OnTabMainControlSelectionChanged( _
        ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles TabMainControl.SelectionChanged
    End Sub

End Class
End Namespace
