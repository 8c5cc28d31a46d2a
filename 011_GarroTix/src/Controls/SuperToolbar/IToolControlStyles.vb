' Like ILabelControlStyles, except its VisualStyleEnum property is named ControlStyle.
Namespace Controls.SuperToolbar
    Public Interface IToolControlStyles
        Property ControlStyle() As VisualStyleEnum
        Property GradientStyle() As GradientStyleEnum
    End Interface
End Namespace
