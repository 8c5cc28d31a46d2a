Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.ReportingServices.ObjectModel
Imports Xunit

''' <summary>
''' Connect_OLD, as the explorer and the report server picker connect: a server registered by its
''' report server address (no service endpoint) is reached at that address, the endpoint added.
''' </summary>
Public Class ConnectTests
    Implements IClassFixture(Of ReportServerFixture)

    Private ReadOnly mvarFixture As ReportServerFixture

    Public Sub New(ByVal fixture As ReportServerFixture)
        mvarFixture = fixture
    End Sub

    <Fact>
    Public Sub ConnectOld_ReachesTheRegisteredAddressWithTheEndpointAdded()
        Dim MyServer As New Server("Local", mvarFixture.Url.Replace("/ReportService2005.asmx", ""))
        Dim MyError As VirtualErrorInfoBase = Nothing
        MyServer.Connect_OLD(Nothing, MyError)

        Assert.True(MyServer.IsConnected)
        Assert.Equal(mvarFixture.Url, MyServer.Url)
        ' The seeded shared data source, listed by the registered server.
        Assert.Equal("Shared", Assert.IsType(Of DataSource)(Assert.Single(MyServer.CatalogItems)).Name)
    End Sub
End Class
