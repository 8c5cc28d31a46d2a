Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' The query designer's options, kept Base64-serialized in the Designer element of the user's
''' configuration block. SX1 is the licence mode the user picked ("PE", "SE", "EE" or empty),
''' SX2 the help file path and SX4 the program that opens files (empty: notepad.exe).
''' </summary>
<Serializable()> _
Public Class DesignerConfiguration
    Public SX1 As String = ""
    Public SX2 As String = ""
    Public SX4 As String = ""
    Public UseNonFormatedValue As Boolean
    Public UseHeirarchyShortName As Boolean
    Public UseDoubleBlanks As Boolean
    Public StringForcedLineBreak As String = ""
    Public UseX5 As Boolean
    Public UseX6 As Boolean
End Class

End Namespace
