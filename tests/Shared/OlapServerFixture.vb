Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

''' <summary>
''' Starts the stand-in OLAP server (stubs/OlapServer) with mono on a free port of 127.0.0.1 for
''' the test run, opens its cube Sales once through a registered connection, and stops the server
''' by its process id. Shared by the test projects that query the stand-in.
''' </summary>
Public Class OlapServerFixture
    Implements IDisposable

    Public ReadOnly Port As Integer
    Public ReadOnly AdomdClient As New Client()
    Private mvarProcess As Process
    Private mvarConnection As Connection
    Private mvarCube As Cube

    ''' <summary>
    ''' A server that does not answer within its wait (gone at its start, or slower than the
    ''' wait) is stopped, and one is started on another port, three times at most.
    ''' </summary>
    Public Sub New()
        For attempt As Integer = 1 To 3
            Dim probe As New TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            Port = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
            If Start() Then Return
            Console.Error.WriteLine("The OLAP stand-in on port {0} did not answer (exited: {1}).", Port, mvarProcess.HasExited)
            If Not mvarProcess.HasExited Then mvarProcess.Kill()
        Next
        Throw New InvalidOperationException("The OLAP stand-in did not answer.")
    End Sub

    ''' <summary>Stops the server and starts it again on its port, as its administrator restarts it.</summary>
    Public Sub Restart()
        Dispose()
        mvarProcess.WaitForExit()
        Start()
    End Sub

    ''' <summary>Starts the server on Port; True once it answers an HTTP request (30 seconds at most).</summary>
    Private Function Start() As Boolean
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(root, "stubs", "OlapServer"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Dim exe As String = Directory.GetFiles(Path.Combine(root, "stubs", "OlapServer", "bin"), "OlapServer.exe", SearchOption.AllDirectories).OrderByDescending(Function(f) File.GetLastWriteTimeUtc(f)).First()
        mvarProcess = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & Port) With {.UseShellExecute = False})
        Dim waited As Stopwatch = Stopwatch.StartNew()
        While waited.ElapsedMilliseconds < 30000
            If mvarProcess.HasExited Then Return False
            Try
                Dim request As WebRequest = WebRequest.Create("http://127.0.0.1:" & Port & "/xmla")
                request.Timeout = 5000
                request.GetResponse().Close()
                Return True
            Catch ex As WebException When ex.Response IsNot Nothing
                ' Its answer to a request without a user: 401.
                ex.Response.Close()
                Return True
            Catch ex As WebException
                Threading.Thread.Sleep(100)
            End Try
        End While
        Return False
    End Function

    ''' <summary>
    ''' A connection registered with a user name, its cube opened: the program asks for the
    ''' password in its password dialog, which a timer fills in and accepts.
    ''' </summary>
    Public ReadOnly Property SalesConnection As Connection
        Get
            If mvarConnection Is Nothing Then
                mvarConnection = New Connection(AdomdClient, "Sales", "", "http://127.0.0.1:" & Port & "/xmla", "", "Sales", "Sales", Date.Now, "u")
                mvarCube = WithPasswordAnswered(Function() mvarConnection.Cube)
            End If
            Return mvarConnection
        End Get
    End Property

    Public ReadOnly Property SalesCube As Cube
        Get
            If SalesConnection IsNot Nothing Then Return mvarCube
            Return Nothing
        End Get
    End Property

    ''' <summary>Runs a call that opens the program's password dialog, a timer answering it.</summary>
    Public Shared Function WithPasswordAnswered(Of T)(ByVal work As Func(Of T)) As T
        Dim answer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub() AnswerPasswordDialog("p")
        answer.Start()
        Try
            Return work()
        Finally
            answer.Stop()
        End Try
    End Function

    Private Shared Sub AnswerPasswordDialog(ByVal password As String)
        For Each f As Windows.Forms.Form In Windows.Forms.Application.OpenForms
            If TypeOf f Is DialogPassword AndAlso f.Visible Then
                f.Controls.Find("TextBoxPassword", True)(0).Text = password
                CType(f.Controls.Find("ButtonAccept", True)(0), Windows.Forms.Button).PerformClick()
                Return
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Using server As Process = Process.GetProcessById(mvarProcess.Id)
            If Not server.HasExited Then server.Kill()
        End Using
    End Sub
End Class
