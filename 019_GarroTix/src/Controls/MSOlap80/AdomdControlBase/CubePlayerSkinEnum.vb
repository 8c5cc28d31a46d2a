' Names the skins a cube player control can be set to.
Namespace Controls.MSOlap80.AdomdControlBase
    Public Enum CubePlayerSkinEnum
        ''' <summary>
        ''' As the first member it has the value 0, which an unset field also holds.
        ''' </summary>
        [Default]
        CubePlayerSkin_Black
        CubePlayerSkin_Nature
        CubePlayerSkin_Dawn
        CubePlayerSkin_Corn
        CubePlayerSkin_Chocolate
        CubePlayerSkin_Navy
        CubePlayerSkin_Ice
        CubePlayerSkin_Vanilla
        CubePlayerSkin_Canela
        CubePlayerSkin_Cake
    End Enum
End Namespace
