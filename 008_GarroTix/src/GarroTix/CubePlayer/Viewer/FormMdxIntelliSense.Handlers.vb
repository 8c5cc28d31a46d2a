' The suggestion list's mouse and keys, and the switch between the Functions and Members tabs.
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMdxIntelliSense

    Private Sub ListViewControl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.DoubleClick
        If Me.ListViewControl.SelectedItems.Count < 1 Then Exit Sub
        DoDoubleClick()
    End Sub

    ''' <summary>
    ''' Enter, Tab and a dot take the chosen item as DoEnter, DoTab and DoDot do; Escape closes the
    ''' popup.
    ''' </summary>
    Private Sub ListViewControl_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListViewControl.KeyUp
        Select Case e.KeyCode
            Case Keys.Enter
                DoEnter()
            Case Keys.Tab
                If Me.ListViewControl.SelectedItems.Count > 0 Then DoTab()
            Case Keys.OemPeriod, Keys.Decimal
                DoDot()
            Case Keys.Escape
                Me.IsProcessing = False
        End Select
    End Sub

    ''' <summary>
    ''' The Members tab hands the keyboard to the element finder, the Functions tab to the list.
    ''' </summary>
    Private Sub TabMain_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabMain.SelectionChanged
        If Me.TabMain.SelectedTabPage Is Me.tabMembers Then
            Me.elementFinder.FocusCriteria()
        Else
            Me.ListViewControl.Focus()
        End If
    End Sub

End Class
End Namespace
