''' <summary>
''' Splits file paths. Both separators count, so a path taken from an assembly's CodeBase
''' ("C:/Program Files/App/App.exe") and a Windows path give the same folder.
''' </summary>
Public Class Filenames

    ''' <summary>
    ''' The path up to its last separator, without it: "C:/App/App.exe" gives "C:/App". A bare file
    ''' name gives "".
    ''' </summary>
    Public Shared Function FolderName(ByVal MyFilename As String) As String
        Dim myIndex As Integer = MyFilename.LastIndexOfAny(New Char() {"\"c, "/"c})
        If myIndex < 0 Then Return ""
        Return MyFilename.Substring(0, myIndex)
    End Function

End Class
