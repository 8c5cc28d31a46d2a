' Starts the whole program through ModuleMain.Main on the test thread and drives it from Windows
' Forms timers that tick inside its message loop. One timer waits for the main window, opens the
' dialog modally over it and has a second timer click OK. After the dialog returns, a third timer
' records whether the main window is enabled, enables it again and closes it without a message, so
' that Main returns and the asserts run.
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' A dialog of the program that closes itself with Me.Hide() (the MDX editor's Format dialog, OK)
''' gives the main window back: on Mono the window stayed disabled and took no click.
''' </summary>
Public Class HiddenDialogTests

    <Fact>
    Public Sub DialogClosedWithHide_LeavesTheMainWindowEnabled()
        Dim dialogOk As Boolean
        Dim enabledAfter As Boolean? = Nothing
        Dim waited As Integer = 0
        ' Ticks every 500 ms; 240 ticks give the main window about two minutes to appear.
        Dim watch As New Timer With {.Interval = 500}
        AddHandler watch.Tick, Sub()
                                   waited += 1
                                   Dim window As FormMain = ModuleMain.mainForm
                                   If waited < 240 AndAlso (window Is Nothing OrElse Not window.Visible) Then Return
                                   watch.Stop()
                                   ' With no main window at all, the message loop is ended so that
                                   ' Main returns and the asserts fail on their unset values.
                                   If window Is Nothing Then Application.ExitThread() : Return
                                   Dim dialog As New DialogMDXReplaceNewLine(Nothing)
                                   ' Started before ShowDialog, because ShowDialog blocks this
                                   ' tick until the dialog closes; the accept timer then ticks
                                   ' from the dialog's modal loop.
                                   Dim accept As New Timer With {.Interval = 300}
                                   AddHandler accept.Tick, Sub()
                                                               accept.Stop()
                                                               CType(dialog.Controls.Find("cmdOk", True)(0), Button).PerformClick()
                                                           End Sub
                                   accept.Start()
                                   dialog.ShowDialog(window)
                                   dialogOk = dialog.DialogOk
                                   ' Read 300 ms after the dialog returns, so the main window has
                                   ' had time to be enabled again before it is checked.
                                   Dim check As New Timer With {.Interval = 300}
                                   AddHandler check.Tick, Sub()
                                                              check.Stop()
                                                              enabledAfter = window.Enabled
                                                              ' Enabled again whatever was recorded, so that Close
                                                              ' can go ahead and end Main.
                                                              window.Enabled = True
                                                              window.ShutDownWithNoMesage = True
                                                              window.Close()
                                                          End Sub
                                   check.Start()
                               End Sub
        watch.Start()

        ' Blocks until the main window closes, whether the check timer closed it or the watch
        ' timer ended the loop.
        ModuleMain.Main(New String() {})

        Assert.True(dialogOk)
        Assert.True(enabledAfter)
    End Sub
End Class
