' Only two distinct values; None and uniform equal NoGradient, Horizontal equals Gradient.
Namespace Controls.SuperToolbar
    Public Enum GradientStyleEnum
        NoGradient
        Gradient
        None = NoGradient
        Horizontal = Gradient
        uniform = NoGradient
    End Enum
End Namespace
