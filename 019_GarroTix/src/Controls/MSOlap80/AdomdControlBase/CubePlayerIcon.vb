' Loads an icon from the embedded resource "CubePlayer.Icon32.ico" in the executing assembly,
' returning Nothing on any failure.
Imports GarroTix.Controls.MSOlap80.AdomdControlBase.Icons32
Imports System.Drawing
Namespace Controls.MSOlap80.AdomdControlBase
Public Class CubePlayerIcon
  Public Shared Function GetCubePlayerIcon32() As Icon
    Try
      Dim currentAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
      Return New Icon(currentAssembly.GetManifestResourceStream("CubePlayer.Icon32.ico"))
    Catch
      ' Callers must check for Nothing.
      Return Nothing
    End Try
  End Function

End Class
End Namespace
