Namespace Controls.ControlBase
Partial Public Class SuperTabStandard

    ''' <summary>
    ''' The spacing table read through GetPositioninInt, in PositionIndex order: borders, image
    ''' gaps, text gaps, text offset, page gaps and button offset, in pixels.
    ''' </summary>
    Shared Sub New()
        mvarPosition = New Integer() {2, 4, 2, 4, 3, 2, 3, 2, 0, 2, 0, 3, 0, 0, 0, 2, 0, 0}
    End Sub

    ''' <summary>
    ''' Lays the control out: the tabs strip at the top or bottom of the client area (less the
    ''' control offsets), the page area beside it, the host panel over the page area and every
    ''' tab's DrawBounds through CalculateTopTabRect / CalculateBottomTabRect.
    ''' </summary>
    Protected Overrides Sub Recalculate()
        If mvarHostPanel Is Nothing OrElse mvarSuperPages Is Nothing Then Exit Sub
        Dim client As Rectangle = ClientRectangle
        client = New Rectangle(client.X + mvarControlLeftOffset, client.Y + mvarControlTopOffset, _
            System.Math.Max(0, client.Width - mvarControlLeftOffset - mvarControlRightOffset), _
            System.Math.Max(0, client.Height - mvarControlTopOffset - mvarControlBottomOffset))
        If mvarDrawBorder Then client.Inflate(-1, -1)
        mvarPanelRect = client
        mvarPanelAreaRect = client
        mvarPanelHeadRect = Rectangle.Empty
        mvarPanelThumbRect = Rectangle.Empty

        Dim tabHeight As Integer = 0
        If Not mvarHidetabs Then tabHeight = System.Math.Max(GetTabHeight(), Font.Height + 8)
        Dim pageRect As Rectangle
        If mvarPositionTop Then
            mvarPanelTabsRect = New Rectangle(client.X, client.Y, client.Width, tabHeight)
            pageRect = New Rectangle(client.X, client.Y + tabHeight, client.Width, System.Math.Max(0, client.Height - tabHeight))
        Else
            mvarPanelTabsRect = New Rectangle(client.X, client.Bottom - tabHeight, client.Width, tabHeight)
            pageRect = New Rectangle(client.X, client.Y, client.Width, System.Math.Max(0, client.Height - tabHeight))
        End If
        mvarPanelPageVisibleRect = pageRect
        mvarPageHeight = pageRect.Height
        mvarHostPanel.Bounds = pageRect

        ' Every page's content fills the host panel.
        For Each page As SuperTabPage In mvarSuperPages
            Dim content As Control = page
            If Not page.Control Is Nothing Then content = page.Control
            content.Bounds = New Rectangle(0, 0, pageRect.Width, pageRect.Height)
        Next

        If mvarHidetabs OrElse mvarSuperPages.Count = 0 Then Exit Sub
        If mvarStartPageIndex < 0 Then mvarStartPageIndex = 0
        Dim startX As Integer = mvarPanelTabsRect.X + mvarTabsAreaStartInset
        Dim endX As Integer = mvarPanelTabsRect.Right - mvarTabsAreaEndInset
        Dim minWidth As Integer = GetPositioninInt(PositionIndex.BorderLeft) + GetPositioninInt(PositionIndex.BorderRight)
        Dim tabRectHeight As Integer = tabHeight - GetPositioninInt(PositionIndex.PagesGapBottom)
        If mvarPositionTop Then
            CalculateTopTabRect(startX, endX, endX - startX, New Rectangle(0, mvarPanelTabsRect.Y, minWidth, tabRectHeight))
        Else
            CalculateBottomTabRect(startX, endX, endX - startX, New Rectangle(0, mvarPanelTabsRect.Y + GetPositioninInt(PositionIndex.PagesGapBottom), minWidth, tabRectHeight))
        End If
    End Sub

    ''' <summary>
    ''' Navigator look: a left press on the thumb starts a resize, on a tab it selects the page.
    ''' </summary>
    Protected Overridable Sub DoMouseDownForNavigator(ByVal e As MouseEventArgs)
        Dim page As SuperTabPage = Nothing
        Dim position As Integer = CursorPOS(page)
        MouseDownNow = (e.Button = MouseButtons.Left)
        If Not MouseDownNow Then Exit Sub
        If position = 1 Then
            ThumbMoving = StartResizeOperation(e)
        ElseIf position = 3 AndAlso Not page Is Nothing Then
            ChangePage(page)
        End If
    End Sub

    Protected Overridable Sub DoMouseMoveForNavigator(ByVal e As MouseEventArgs)
        If ThumbMoving Then
            UpdateResizePosition(e)
        Else
            Me.Cursor = If(CursorPOS() = 1, Cursors.HSplit, Cursors.Default)
        End If
    End Sub

    Protected Overridable Sub DoMouseUpForNavigator(ByVal e As MouseEventArgs)
        If ThumbMoving Then EndResizeOperation(e)
        ThumbMoving = False
        MouseDownNow = False
    End Sub

End Class
End Namespace
