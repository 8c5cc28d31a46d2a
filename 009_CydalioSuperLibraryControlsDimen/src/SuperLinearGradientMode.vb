Imports System.Drawing.Drawing2D

Public Enum SuperLinearGradientMode
    Horizontal = LinearGradientMode.Horizontal
    Vertical = LinearGradientMode.Vertical
    ForwardDiagonal = LinearGradientMode.ForwardDiagonal
    BackwardDiagonal = LinearGradientMode.BackwardDiagonal
    ''' <summary>
    ''' LinearGradientMode uses 0 to 3, so None = 4 cannot collide; it is the only member with no
    ''' LinearGradientMode equivalent.
    ''' </summary>
    None = 4
End Enum
