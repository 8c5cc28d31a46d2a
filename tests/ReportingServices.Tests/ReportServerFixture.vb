' Runs the ReportServer.exe program for the reporting tests, one process per test class. The
' constructor picks a free loopback port, finds the program under the nearest ancestor folder
' holding stubs, and writes a seed folder with one .rds file. It then starts the program with
' mono, passing the port and the seed folder, and waits for the port to accept connections.
' Dispose kills the process by its ID and deletes the seed folder.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the report server stand-in (stubs/ReportServer) with mono on 127.0.0.1 and a free port,
''' and stops it by its process ID.
''' </summary>
Public Class ReportServerFixture
    Implements IDisposable

    Public ReadOnly Port As Integer
    Private ReadOnly mvarProcessId As Integer
    Private ReadOnly mvarSeed As String

    Public Sub New()
        ' Port 0 lets the system choose a free port; the listener is stopped so the started
        ' program can bind it.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        ' Climbs from the test binaries' folder; if no ancestor has a stubs folder, root ends as
        ' Nothing and Path.Combine throws.
        While root IsNot Nothing AndAlso Not Directory.Exists(Path.Combine(root, "stubs"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Dim exe As String = Directory.GetFiles(Path.Combine(root, "stubs", "ReportServer"), "ReportServer.exe", SearchOption.AllDirectories).First()
        ' The catalog starts with one shared data source, /Shared, loaded from a folder.
        mvarSeed = Path.Combine(Path.GetTempPath(), "ReportServerSeed" & Port)
        ' The folder name carries the port, so fixtures on different ports get different seed
        ' folders.
        Directory.CreateDirectory(mvarSeed)
        File.WriteAllText(Path.Combine(mvarSeed, "Shared.rds"), "<RptDataSource Name=""Shared""><ConnectionProperties><Extension>OLEDB-MD</Extension><ConnectString>Data Source=cube</ConnectString></ConnectionProperties></RptDataSource>")
        ' Quoting the paths keeps spaces in them from splitting the arguments.
        mvarProcessId = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & Port & " """ & mvarSeed & """") With {.UseShellExecute = False}).Id
        ' Up to 100 connection tries 100 ms apart, about ten seconds. The constructor returns at
        ' the first success, and it also ends without error if none succeeds.
        For i As Integer = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", Port)
                    Return
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public ReadOnly Property Url As String
        Get
            Return "http://127.0.0.1:" & Port & "/ReportServer/ReportService2005.asmx"
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' GetProcessById throws ArgumentException once the process has exited; that is ignored
            ' so the seed folder is still deleted.
            Process.GetProcessById(mvarProcessId).Kill()
        Catch ex As ArgumentException
        End Try
        Directory.Delete(mvarSeed, True)
    End Sub
End Class
