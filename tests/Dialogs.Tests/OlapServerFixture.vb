Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

''' <summary>
''' Starts the stand-in OLAP server (stubs/OlapServer) with mono on a free port of 127.0.0.1,
''' opens its cube Sales through a registered connection, and stops the server by its process.
''' </summary>
Public Class OlapServerFixture
    Implements IDisposable

    Private ReadOnly mvarProcess As Process
    Private ReadOnly mvarPort As Integer
    Private mvarCube As Cube

    Public Sub New()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        mvarPort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(root, "stubs", "OlapServer"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Dim exe As String = Directory.GetFiles(Path.Combine(root, "stubs", "OlapServer", "bin"), "OlapServer.exe", SearchOption.AllDirectories).OrderByDescending(Function(f) File.GetLastWriteTimeUtc(f)).First()
        mvarProcess = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & mvarPort) With {.UseShellExecute = False})
        For i As Integer = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", mvarPort)
                    Exit For
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    ''' <summary>The password dialog the connection opens is filled in and accepted by a timer.</summary>
    Public ReadOnly Property SalesCube As Cube
        Get
            If mvarCube Is Nothing Then
                Dim registered As New Connection(New Client(), "Sales", "", "http://127.0.0.1:" & mvarPort & "/xmla", "", "Sales", "Sales", Date.Now, "u")
                Dim answer As New Windows.Forms.Timer With {.Interval = 100}
                AddHandler answer.Tick, Sub()
                                            For Each f As Windows.Forms.Form In Windows.Forms.Application.OpenForms
                                                If TypeOf f Is DialogPassword AndAlso f.Visible Then
                                                    f.Controls.Find("TextBoxPassword", True)(0).Text = "p"
                                                    CType(f.Controls.Find("ButtonAccept", True)(0), Windows.Forms.Button).PerformClick()
                                                End If
                                            Next
                                        End Sub
                answer.Start()
                mvarCube = registered.Cube
                answer.Stop()
            End If
            Return mvarCube
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not mvarProcess.HasExited Then mvarProcess.Kill()
    End Sub
End Class
