''' <summary>
''' The question the designer and the workspace ask before an item made on one server, database
''' and cube is used on another, in the form of FormMDXQuerySource's own ServerDBCube: the item's
''' source is listed first, then the destination. The caller goes on only on Yes.
''' </summary>
Public Module ServerDBCubeQuestion

    Public Function ServerDBCube(ByVal MySourceServer As String, ByVal MySourceDatabase As String, ByVal MySourceCube As String,
                                 ByVal MyServer As String, ByVal MyDatabase As String, ByVal MyCube As String) As DialogResult
        Dim MyText As String = "The item was made on another server, database or cube:" & vbCrLf & vbCrLf &
                               "Server" & vbCrLf & "        " & MySourceServer & vbCrLf &
                               "Database" & vbCrLf & "        " & MySourceDatabase & vbCrLf &
                               "Cube" & vbCrLf & "        " & MySourceCube & vbCrLf & vbCrLf &
                               "It will be used on:" & vbCrLf & vbCrLf &
                               "Server" & vbCrLf & "        " & MyServer & vbCrLf &
                               "Database" & vbCrLf & "        " & MyDatabase & vbCrLf &
                               "Cube" & vbCrLf & "        " & MyCube & vbCrLf & vbCrLf &
                               "     Continue?"
        Return MessageBox.Show(MyText, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
    End Function

End Module
