' Each member's value equals the number in its name, 0 to 270.
Namespace Controls.SuperToolbar
    Public Enum GradientAngleEnum
        Angle0 = 0
        Angle90 = 90
        Angle180 = 180
        Angle270 = 270
    End Enum
End Namespace
