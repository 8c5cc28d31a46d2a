' Lays out a header panel: Recalculate hands the stored header flag to the base layout, then moves
' and sizes PanelControl to fill mvarPanelRect. The constructor turns the header, tooltip and menu
' flags on after the designer setup.
Imports GarroTix.Common

Namespace Controls.MSOlap80.AdomdControlBase
Public Class BaseHeaderPanel

    Protected mvarShowHeaders As Boolean
    Protected mvarShowTooltip As Boolean
    Protected mvarShowMenu As Boolean

#Region " Constructor "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        mvarShowHeaders = True
        mvarShowTooltip = True
        mvarShowMenu = True
    End Sub

#End Region

    ''' <summary>
    ''' MyShowHeaders is ignored, and the base always receives mvarShowHeaders, so header visibility
    ''' follows that field.
    ''' </summary>
    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        'avoid recursving call
        MyBase.Recalculate(mvarShowHeaders)

        If PanelControl IsNot Nothing Then

            Dim MyPoint As New System.Drawing.Point(mvarPanelRect.Left, mvarPanelRect.Top)
            Dim MySize As New System.Drawing.Size(mvarPanelRect.Width, mvarPanelRect.Height)

            PanelControl.Location = MyPoint
            PanelControl.Size = MySize
        End If
    End Sub
End Class
End Namespace
