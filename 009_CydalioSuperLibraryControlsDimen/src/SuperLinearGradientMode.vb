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
    ''' <summary>
    ''' A vertical blend from BackColor1 at the edges to BackColor2 in the middle.
    ''' </summary>
    ToCenter = 5
End Enum
