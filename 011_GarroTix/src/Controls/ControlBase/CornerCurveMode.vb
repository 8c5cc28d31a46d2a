Namespace Controls.ControlBase
    ''' <summary>
    ''' The corners of a control that are drawn rounded. The flags combine: GetPath tests each
    ''' corner with And. The other names are the ones the forms' designers use for the same sets.
    ''' </summary>
    <Flags()> _
    Public Enum CornerCurveMode
        None = 0
        TopLeft = 1
        TopRight = 2
        BottomLeft = 4
        BottomRight = 8
        All = TopLeft Or TopRight Or BottomLeft Or BottomRight
        AllCorners = All
        Normal = All
        Both = All
        Bevel = All
        TopCorners = TopLeft Or TopRight
        RoundedTop = TopLeft Or TopRight
        Smooth_Left_Top = TopLeft
        NoCurve = None
        ModeNone = None
        Rectangle = None
        Rectangular = None
        Sharp = None
        Sharp90Degrees = None
    End Enum
End Namespace
