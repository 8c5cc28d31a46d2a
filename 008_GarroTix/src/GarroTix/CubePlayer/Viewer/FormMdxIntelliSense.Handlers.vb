' The suggestion list's mouse and keys, and the switch between the Functions and Members tabs.
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMdxIntelliSense

    ''' <summary>
    ''' The list is a pop-up window without a caption, as a suggestion list is: a window manager
    ''' does not take it for a window of its own (on X it is override-redirect), so showing it
    ''' leaves the activation, and the keyboard, with the editor.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Return AsPopup(MyBase.CreateParams)
        End Get
    End Property

    ''' <summary>A window's parameters made those of a pop-up without a caption (WS_POPUP, no WS_CAPTION).</summary>
    Friend Shared Function AsPopup(ByVal MyParams As CreateParams) As CreateParams
        MyParams.Style = (MyParams.Style Or &H80000000) And Not &HC00000
        Return MyParams
    End Function

    ''' <summary>
    ''' The list takes the keyboard only when it is clicked: Mono gives a shown form's first control
    ''' the focus, and the editor's text area keeps it, handing the list its keys.
    ''' </summary>
    Private Sub ListViewControl_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles ListViewControl.GotFocus
        If Control.MouseButtons = MouseButtons.None Then mvarMdxQueryEditor.ActiveTextAreaControl.TextArea.Focus()
    End Sub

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
    ''' A key the editor hands on while the list is open: Up and Down move the choice, Enter, Tab
    ''' and Escape act as they do in the list itself.
    ''' </summary>
    Friend Sub OnEditorKey(ByVal MyKey As Keys)
        If MyKey <> Keys.Up AndAlso MyKey <> Keys.Down Then
            ListViewControl_KeyUp(ListViewControl, New KeyEventArgs(MyKey))
            Exit Sub
        End If
        If Me.ListViewControl.Items.Count = 0 Then Exit Sub
        Dim At As Integer = If(Me.ListViewControl.SelectedIndices.Count > 0, Me.ListViewControl.SelectedIndices(0), -1) + If(MyKey = Keys.Down, 1, -1)
        ChooseItem(Me.ListViewControl.Items(System.Math.Max(0, System.Math.Min(Me.ListViewControl.Items.Count - 1, At))))
    End Sub

    ''' <summary>
    ''' The choice follows what is typed: the first entry that begins with the typed word (what
    ''' follows its last dot or bracket) is chosen and brought into view.
    ''' </summary>
    Friend Sub ChooseTyped(ByVal MyBuffer As String)
        Dim Word As String = If(MyBuffer, "")
        Word = Word.Substring(Word.LastIndexOfAny(New Char() {"."c, "["c}) + 1).TrimEnd("]"c)
        For Each Item As ListViewItem In Me.ListViewControl.Items
            If Item.Text.StartsWith(Word, StringComparison.OrdinalIgnoreCase) Then
                ChooseItem(Item)
                Exit Sub
            End If
        Next
    End Sub

    Private Sub ChooseItem(ByVal MyItem As ListViewItem)
        Me.ListViewControl.SelectedItems.Clear()
        MyItem.Selected = True
        MyItem.Focused = True
        MyItem.EnsureVisible()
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
