Namespace Global.CubesPlayer.RibbonStyle

''' <summary>
''' A strip of tab buttons (Tab items) drawn by a TabStripProfessionalRenderer. One tab is the
''' selected one; clicking a tab selects it, and a TabPageSwitcher shows the tab's page.
''' </summary>
Public Class TabStrip
    Inherits System.Windows.Forms.ToolStrip

    Private mvarSelectedTab As Tab

    Public Event SelectedTabChanged As EventHandler

    Public Sub New()
        MyBase.New(New ToolStripItem() {})
        Me.Renderer = New TabStripProfessionalRenderer
        Me.GripStyle = ToolStripGripStyle.Hidden
    End Sub

    ''' <summary>Horizontal overlap of neighbouring tabs, in pixels.</summary>
    Public Property TabOverlap As Integer

    Public Property SelectedTab() As Tab
        Get
            Return mvarSelectedTab
        End Get
        Set(ByVal value As Tab)
            If value Is mvarSelectedTab Then Exit Property
            mvarSelectedTab = value
            For Each item As ToolStripItem In Me.Items
                If TypeOf item Is Tab Then DirectCast(item, Tab).Checked = item Is value
            Next
            RaiseEvent SelectedTabChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Protected Overrides Sub OnItemClicked(ByVal e As ToolStripItemClickedEventArgs)
        If TypeOf e.ClickedItem Is Tab Then SelectedTab = DirectCast(e.ClickedItem, Tab)
        MyBase.OnItemClicked(e)
    End Sub

End Class

''' <summary>A tab button of a TabStrip and the page it shows.</summary>
Public Class Tab
    Inherits System.Windows.Forms.ToolStripButton

    Public Property TabStripPage As TabStripPage

End Class

''' <summary>The coloured surface the ribbon-style panels are drawn on.</summary>
Public Class TabStripPage
    Inherits System.Windows.Forms.Panel

    Public Property BaseColor As Color = SystemColors.Control
    Public Property BaseColorOn As Color = SystemColors.Control
    Public Property Caption As String = ""
    Public Property Opacity As Integer = 255
    Public Property Speed As Integer

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        Using brush As New SolidBrush(Color.FromArgb(System.Math.Max(0, System.Math.Min(255, Opacity)), BaseColor))
            e.Graphics.FillRectangle(brush, Me.ClientRectangle)
        End Using
    End Sub

End Class

''' <summary>A group of controls on a page, with its caption written along the bottom edge.</summary>
Public Class TabPanel
    Inherits TabStripPage

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        ControlPaint.DrawBorder(e.Graphics, Me.ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        If Caption <> "" Then
            TextRenderer.DrawText(e.Graphics, Caption, Me.Font, New Rectangle(0, Me.Height - Me.Font.Height - 3, Me.Width, Me.Font.Height + 2), Me.ForeColor, TextFormatFlags.HorizontalCenter)
        End If
    End Sub

End Class

''' <summary>
''' Shows one of its TabStripPage children at a time: the page of the selected tab of its
''' TabStrip, or the page set in SelectedTabStripPage.
''' </summary>
Public Class TabPageSwitcher
    Inherits System.Windows.Forms.Panel

    Private WithEvents mvarTabStrip As TabStrip
    Private mvarSelectedTabStripPage As TabStripPage

    Public Property TabStrip() As TabStrip
        Get
            Return mvarTabStrip
        End Get
        Set(ByVal value As TabStrip)
            mvarTabStrip = value
            OnSelectedTabChanged(Nothing, EventArgs.Empty)
        End Set
    End Property

    Public Property SelectedTabStripPage() As TabStripPage
        Get
            Return mvarSelectedTabStripPage
        End Get
        Set(ByVal value As TabStripPage)
            mvarSelectedTabStripPage = value
            For Each child As Control In Me.Controls
                If TypeOf child Is TabStripPage Then child.Visible = child Is value
            Next
        End Set
    End Property

    Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
        MyBase.OnControlAdded(e)
        If TypeOf e.Control Is TabStripPage AndAlso mvarSelectedTabStripPage IsNot Nothing Then e.Control.Visible = e.Control Is mvarSelectedTabStripPage
    End Sub

    Private Sub OnSelectedTabChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mvarTabStrip.SelectedTabChanged
        If mvarTabStrip IsNot Nothing AndAlso mvarTabStrip.SelectedTab IsNot Nothing AndAlso mvarTabStrip.SelectedTab.TabStripPage IsNot Nothing Then
            SelectedTabStripPage = mvarTabStrip.SelectedTab.TabStripPage
        End If
    End Sub

End Class

''' <summary>
''' Draws a TabStrip: the strip in its BackColor, the selected tab filled with BaseColor and
''' outlined, a tab under the mouse outlined with HaloColor.
''' </summary>
Public Class TabStripProfessionalRenderer
    Inherits System.Windows.Forms.ToolStripProfessionalRenderer

    Public Property BaseColor As Color = Color.FromArgb(215, 227, 242)
    Public Property HaloColor As Color = Color.FromArgb(255, 213, 77)

    Protected Overrides Sub OnRenderToolStripBackground(ByVal e As ToolStripRenderEventArgs)
        Using brush As New SolidBrush(e.ToolStrip.BackColor)
            e.Graphics.FillRectangle(brush, e.AffectedBounds)
        End Using
    End Sub

    Protected Overrides Sub OnRenderToolStripBorder(ByVal e As ToolStripRenderEventArgs)
    End Sub

    Protected Overrides Sub OnRenderButtonBackground(ByVal e As ToolStripItemRenderEventArgs)
        Dim bounds As New Rectangle(0, 0, e.Item.Width - 1, e.Item.Height - 1)
        Dim button As ToolStripButton = TryCast(e.Item, ToolStripButton)
        If button IsNot Nothing AndAlso button.Checked Then
            Using brush As New SolidBrush(BaseColor)
                e.Graphics.FillRectangle(brush, bounds)
            End Using
            e.Graphics.DrawRectangle(SystemPens.ControlDark, bounds)
        ElseIf e.Item.Selected Then
            Using pen As New Pen(HaloColor)
                e.Graphics.DrawRectangle(pen, bounds)
            End Using
        End If
    End Sub

End Class

End Namespace
