Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports Xunit

' The test classes open the program's windows (the password dialog, message boxes), which Mono's
' Windows Forms takes on one thread at a time: the classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The server restarted while the program holds its connection: the next open of the cube, as a
''' registered document's run asks the client for it, connects again with the user and password
''' the connection was made with, and gives the cube.
''' </summary>
Public Class ReconnectTests
    Implements IClassFixture(Of OlapServerFixture)

    Private ReadOnly mvarServer As OlapServerFixture

    Public Sub New(ByVal server As OlapServerFixture)
        mvarServer = server
    End Sub

    <Fact>
    Public Sub CubeOpensAgain_AfterTheServerRestarted()
        Dim MyServerName As String = mvarServer.SalesConnection.ServerName
        Assert.NotNull(mvarServer.SalesCube)
        mvarServer.Restart()

        ' The server's connection lost its session: reading its databases opens it again.
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyCube As Cube = mvarServer.AdomdClient.Cube(MyServerName, "Sales", "Sales", MyError, True, Nothing)
        Assert.Null(MyError)
        Assert.Equal("Sales", MyCube.Name)
        Assert.True(MyCube.Server.IsConnected)
    End Sub
End Class
