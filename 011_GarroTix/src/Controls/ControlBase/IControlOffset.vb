' Contract for four integer offsets, one per side: top, bottom, right, left.
Namespace Controls.ControlBase
    Public Interface IControlOffset
        Property ControlTopOffset() As Integer
        Property ControlBottomOffset() As Integer
        Property ControlRightOffset() As Integer
        Property ControlLeftOffset() As Integer
    End Interface
End Namespace
