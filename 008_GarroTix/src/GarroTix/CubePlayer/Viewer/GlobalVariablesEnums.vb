Namespace GarroTix.CubePlayer.Viewer

''' <summary>The cube mode of the designer (GlobalVariables.CubeMode): only the normal one.</summary>
Public Enum Enum_CubeMode_CPDesigner
    CM_Normal
End Enum

''' <summary>The report generator mode (GlobalVariables.ReportGeneratorName): the program's own.</summary>
Public Enum Enum_ReportGeneratorMode_CP
    CubePlayer
End Enum

End Namespace
