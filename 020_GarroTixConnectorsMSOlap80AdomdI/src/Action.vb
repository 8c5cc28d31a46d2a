''' <summary>
''' One action of a cube as the server's MDSCHEMA_ACTIONS rowset describes it: what it targets
''' (coordinate), what kind it is, how it is invoked and what it runs (content, application).
''' </summary>
Public Class Action
    Inherits BaseOlapElement

    Private mvarCube As Cube

    Public Sub New(ByRef MyCube As Cube)
        mvarCube = MyCube
    End Sub

    ''' <summary>An action that runs the given MDX on the cube.</summary>
    Public Sub New(ByRef MyCube As Cube, ByVal MyMdx As String)
        mvarCube = MyCube
        MDX = MyMdx
    End Sub

    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarCube
        End Get
    End Property

    Public Property Description As String = ""
    Public Property Content As String = ""
    Public Property Coordinate As String = ""
    ''' <summary>
    ''' The coordinate the actions were asked for; Coordinate is what the server returned.
    ''' </summary>
    Public Property CoordinateName As String = ""
    Public Property CoordinateType As ActionCoordinateTypeEnum
    Public Property Type As ActionTypeEnum
    Public Property InvocationType As ActionInvocationTypeEnum
    Public Property ApplicationName As String = ""
    ''' <summary>
    ''' The cell the action runs for: its measures and members (unique names) and the result
    ''' members the caller attaches. MDX and MojiFilteri (the RETURN columns) keep what the
    ''' drill-through view last ran, so the next pass starts from it.
    ''' </summary>
    Public Property CellMeasures As GarroTix.Strings.CPStrings
    Public Property CellMembers As GarroTix.Strings.CPStrings
    Public ReadOnly Property ActionMembers As New ActionMemberList
    Public Property MDX As String = ""
    Public Property MojiFilteri As String = ""
    Public Property IsDrillthrough As Boolean
    Public Property IsDoubleClick As Boolean

    ''' <summary>
    ''' A DRILLTHROUGH statement for the action's cell: the cube sliced by the cell's measures,
    ''' members and action members, at most MyMaxRows rows when that is above zero.
    ''' </summary>
    Public Function DrillthroughCommand(Optional ByVal MyMaxRows As Integer = 0) As String
        Dim coordinate As New List(Of String)
        For Each names As GarroTix.Strings.CPStrings In New GarroTix.Strings.CPStrings() {CellMeasures, CellMembers}
            If names Is Nothing Then Continue For
            For Each name As String In names
                If name <> "" AndAlso Not coordinate.Contains(name) Then coordinate.Add(name)
            Next
        Next
        For Each MyMember As Microsoft.AnalysisServices.AdomdClient.Member In ActionMembers
            If Not coordinate.Contains(MyMember.UniqueName) Then coordinate.Add(MyMember.UniqueName)
        Next
        Dim command As String = "DRILLTHROUGH"
        If MyMaxRows > 0 Then command &= " MAXROWS " & MyMaxRows.ToString
        command &= " SELECT FROM [" & mvarCube.Name & "]"
        If coordinate.Count > 0 Then command &= " WHERE (" & String.Join(", ", coordinate) & ")"
        Return command
    End Function

    ''' <summary>
    ''' DrillthroughCommand with the RETURN columns set in MojiFilteri, when there are any.
    ''' </summary>
    Public Function DrillthroughCommandAkiSetValue(ByVal MyMaxRows As Integer) As String
        Dim command As String = DrillthroughCommand(MyMaxRows)
        If MojiFilteri <> "" Then command &= vbCrLf & "RETURN" & vbCrLf & MojiFilteri
        Return command
    End Function
End Class

''' <summary>
''' The result members attached to an action; Add with a check keeps each unique name once.
''' </summary>
Public Class ActionMemberList
    Inherits List(Of Microsoft.AnalysisServices.AdomdClient.Member)

    Public Overloads Function Add(ByVal MyMember As Microsoft.AnalysisServices.AdomdClient.Member, ByVal MyCheck As Boolean) As Integer
        If MyCheck Then
            Dim index As Integer = FindIndex(Function(m) m.UniqueName = MyMember.UniqueName)
            If index >= 0 Then Return index
        End If
        MyBase.Add(MyMember)
        Return Count - 1
    End Function
End Class
