Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports Xunit

''' <summary>
''' Connecting to a server that does not answer: the client tries ConnectTo=9.0, then its
''' ConnectTo=8.0 fallback (which the library refuses outright), and shows the program's error
''' message with the failed connection's error.
''' </summary>
Public Class ConnectErrorTests

    <Fact>
    Public Sub WrongServer_ShowsTheConnectionError()
        Dim MyClient As New Client()
        Dim MyServer As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Server(MyClient, "Nowhere", "", "http://127.0.0.1:1/xmla", "", Date.Now, "")
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyMessages As New List(Of String)
        ' The message box is a form of Mono's; it is read and closed as a user would.
        Dim MyAnswer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler MyAnswer.Tick, Sub()
                                      For Each MyForm As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().ToArray()
                                          If MyForm.GetType().Name = "MessageBoxForm" AndAlso MyForm.Visible Then MyMessages.Add(MyForm.Text) : MyForm.Close()
                                      Next
                                  End Sub
        MyAnswer.Start()
        Dim MyConnected As Boolean
        Try
            MyConnected = MyClient.ConnectToServer(MyServer, "Sales", "u", "p", MyError)
        Finally
            MyAnswer.Stop()
        End Try

        Assert.False(MyConnected)
        Assert.NotNull(MyServer.LastError)
        Assert.Contains("connection", MyServer.LastError.Description.ToLower())
        Assert.Equal(New String() {MyServer.LastError.Source}, MyMessages.ToArray())
    End Sub
End Class
