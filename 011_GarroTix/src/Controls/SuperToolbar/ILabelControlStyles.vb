' Contract exposing a visual style and a gradient style as read-write properties.
Namespace Controls.SuperToolbar
    Public Interface ILabelControlStyles
        Property VisualStyle() As VisualStyleEnum
        Property GradientStyle() As GradientStyleEnum
    End Interface
End Namespace
