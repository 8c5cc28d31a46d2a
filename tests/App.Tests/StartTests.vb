' The test runs Sub Main, which blocks in its message loop, so a timer on that loop does the work:
' it waits for the main window, records the visible dock panels, then closes it silently. Once
' Main returns, the assertions check the recorded panels and the files written under documents
' since the close.
Imports System.IO
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' The program's start as Sub Main joins it: the main window, created and set going by its
''' start-up sequence, opens with the control panel and both side panels, and closing it saves
''' the configuration and the docking layout under the user's documents.
''' </summary>
Public Class StartTests

    ''' <summary>
    ''' Depth-first over the whole control tree, so a DockContent nested inside another one is found
    ''' too.
    ''' </summary>
    Private Shared Function DockContents(ByVal parent As Control) As IEnumerable(Of Control)
        Dim found As New List(Of Control)
        For Each child As Control In parent.Controls
            If TypeOf child Is GarroTix.DockingManager.DockContent Then found.Add(child)
            found.AddRange(DockContents(child))
        Next
        Return found
    End Function

    <Fact>
    Public Sub SubMain_OpensTheMainWindowWithItsPanels_AndClosingSavesItsConfiguration()
        Dim panels As String() = Nothing
        Dim closedAt As Date
        Dim waited As Integer = 0
        Dim watch As New Timer With {.Interval = 500}
        AddHandler watch.Tick, Sub()
                                   waited += 1
                                   Dim window As FormMain = ModuleMain.mainForm
                                   ' At 500 ms a tick, 240 ticks give about two minutes. If no
                                   ' window exists by then, ExitThread ends the loop so Main
                                   ' returns and the NotNull check fails.
                                   If waited < 240 AndAlso (window Is Nothing OrElse Not window.Visible) Then Return
                                   watch.Stop()
                                   If window Is Nothing Then Application.ExitThread() : Return
                                   panels = DockContents(window).Where(Function(c) c.Visible).Select(Function(c) c.GetType().Name).ToArray()
                                   ' Taken a second early so files written during the close still
                                   ' count.
                                   closedAt = Date.Now.AddSeconds(-1)
                                   window.ShutDownWithNoMesage = True
                                   window.Close()
                               End Sub
        watch.Start()

        ModuleMain.Main(New String() {})

        Assert.NotNull(panels)
        Assert.Contains("FormStartPage", panels)
        Assert.Contains("DockContentWorkspaceExplorer", panels)
        Assert.Contains("DockContentRegisteredObjects", panels)
        Assert.True(ModuleMain.mainForm.IsDisposed)
        Dim documents As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        ' Searches every subfolder, so each name matches wherever the program saves it.
        Dim saved As String() = Directory.GetFiles(documents, "*", SearchOption.AllDirectories).Where(Function(f) File.GetLastWriteTime(f) >= closedAt).Select(Function(f) Path.GetFileName(f)).ToArray()
        Assert.Contains("CPConfiguration.spm-cfg", saved)
        Assert.Contains("DockPanel.cpdock1-cfg", saved)
    End Sub
End Class
