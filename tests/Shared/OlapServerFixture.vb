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

    Public Sub New()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Start()
    End Sub

    ''' <summary>Stops the server and starts it again on its port, as its administrator restarts it.</summary>
    Public Sub Restart()
        Dispose()
        mvarProcess.WaitForExit()
        Start()
    End Sub

    Private Sub Start()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(root, "stubs", "OlapServer"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Dim exe As String = Directory.GetFiles(Path.Combine(root, "stubs", "OlapServer", "bin"), "OlapServer.exe", SearchOption.AllDirectories).OrderByDescending(Function(f) File.GetLastWriteTimeUtc(f)).First()
        mvarProcess = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & Port) With {.UseShellExecute = False})
        For i As Integer = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", Port)
                    Exit For
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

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
