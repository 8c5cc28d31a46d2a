Namespace Controls.ControlBase
    ''' <summary>
    ''' Members 0 to 3 match System.Drawing.Drawing2D.LinearGradientMode; None, value 4, does not.
    ''' </summary>
    Public Enum LinearGradientMode
        Horizontal
        Vertical
        ForwardDiagonal
        BackwardDiagonal
        None
        ' The other names a designer uses.
        Diagonal = ForwardDiagonal
        OpticalIllusion = Vertical
        Rectangle = None
    End Enum
End Namespace
