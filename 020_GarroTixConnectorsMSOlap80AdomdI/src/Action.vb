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
End Class
