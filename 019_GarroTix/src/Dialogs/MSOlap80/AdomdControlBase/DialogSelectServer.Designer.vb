Imports GarroTix.Controls.ControlBase

Namespace Dialogs.MSOlap80.AdomdControlBase
Partial Public Class DialogSelectServer
    Inherits GarroTix.Forms.FormBase.DialogBaseTab2

#Region "Variables Declaration: Private"

    Private components As System.ComponentModel.IContainer

#End Region

#Region "Control Declarations: Protected Imagelist(s)"

    Protected Friend WithEvents ImageList16 As ImageList

#End Region

#Region "Control Declarations: Protected SuperTabPage(s)"

    Protected Friend WithEvents tpOpenedConnections As SuperTabPage
    Protected Friend WithEvents tpRegisteredServers As SuperTabPage
    Protected Friend WithEvents PanelOpenedConnections As Panel
    Protected Friend WithEvents Panel1 As Panel
    Protected Friend WithEvents Panel2 As Panel
    Protected Friend WithEvents tvNetworkBrowser As TreeView
    Protected Friend WithEvents LabelNetworkRefresh As Label
    Protected Friend WithEvents LabelNetworkConnect As Label
    Protected Friend WithEvents LabelNetworkStop As Label
    Protected Friend WithEvents LabelOthersConnect As Label
    Protected Friend WithEvents chkOtherRegister As CheckBox
    Protected Friend WithEvents chkNetworkRegister As CheckBox
    Protected Friend WithEvents LabelOpenedDisconnect As Label
    Protected Friend WithEvents LabelOpenedRefresh As Label
    Protected Friend WithEvents LabelRegisteredRefresh As Label
    Protected Friend WithEvents LabelRegisteredConnect As Label
    Protected Friend WithEvents LabelRegisteredDelete As Label
    Protected Friend WithEvents ImageListHeader As ImageList
    Protected Friend WithEvents Panel3 As Panel
    Protected Friend WithEvents tpNetwork As SuperTabPage
    Protected Friend WithEvents tpInternet As SuperTabPage
    Protected Friend WithEvents tpOthers As SuperTabPage

#End Region

#Region "Control Denstructors(s)"

    Protected Overrides Sub Dispose( _
        ByVal disposing As Boolean _
        )

        'if we are _really_ disposing them
        If (disposing) Then
            'remember to dispose any components
            If Not (components Is Nothing) Then components.Dispose()
        End If


        '--- call the base class dispose

        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region "Control Methods(s): Private"

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.tpOpenedConnections = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.PanelOpenedConnections = New System.Windows.Forms.Panel
        Me.LabelOpenedDisconnect = New System.Windows.Forms.Label
        Me.LabelOpenedRefresh = New System.Windows.Forms.Label
        Me.tpRegisteredServers = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.LabelRegisteredRefresh = New System.Windows.Forms.Label
        Me.LabelRegisteredConnect = New System.Windows.Forms.Label
        Me.LabelRegisteredDelete = New System.Windows.Forms.Label
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.tpNetwork = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.tvNetworkBrowser = New System.Windows.Forms.TreeView
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.chkNetworkRegister = New System.Windows.Forms.CheckBox
        Me.LabelNetworkStop = New System.Windows.Forms.Label
        Me.LabelNetworkRefresh = New System.Windows.Forms.Label
        Me.LabelNetworkConnect = New System.Windows.Forms.Label
        Me.tpInternet = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.tpOthers = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.chkOtherRegister = New System.Windows.Forms.CheckBox
        Me.LabelOthersConnect = New System.Windows.Forms.Label
        Me.ImageListHeader = New System.Windows.Forms.ImageList(Me.components)
        Me.tpOpenedConnections.SuspendLayout()
        Me.PanelOpenedConnections.SuspendLayout()
        Me.tpRegisteredServers.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.tpNetwork.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.tpOthers.SuspendLayout()
        Me.Panel3.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 494, 50)
        Me.PanelTop.ImagePositionLeft = False
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.PanelText = "This dalog lets you select the olap server."
        Me.PanelTop.Size = New System.Drawing.Size(494, 50)
        '
        'cmdHelp
        '
        Me.cmdHelp.Name = "cmdHelp"
        '
        'tabMain
        '
        Me.tabMain.DrawSeperator = False
        Me.tabMain.Name = "tabMain"
        Me.tabMain.PositionTop = True
        Me.tabMain.SelectedPageIndex = 4
        Me.tabMain.SelectedTabPage = Me.tpOthers
        Me.tabMain.ShrinkPagesToFit = False
        Me.tabMain.Size = New System.Drawing.Size(494, 378)
        Me.tabMain.SuperTabPages.Add(Me.tpOpenedConnections)
        Me.tabMain.SuperTabPages.Add(Me.tpRegisteredServers)
        Me.tabMain.SuperTabPages.Add(Me.tpNetwork)
        Me.tabMain.SuperTabPages.Add(Me.tpInternet)
        Me.tabMain.SuperTabPages.Add(Me.tpOthers)
        '
        'cmdOK
        '
        Me.cmdOK.ButtonEnabled = False
        Me.cmdOK.Location = New System.Drawing.Point(368, 8)
        Me.cmdOK.Name = "cmdOK"
        '
        'PanelBottom
        '
        Me.PanelBottom.DrawBounds = New System.Drawing.Rectangle(0, 0, 494, 40)
        Me.PanelBottom.Location = New System.Drawing.Point(0, 428)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(494, 40)
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(432, 8)
        Me.cmdCancel.Name = "cmdCancel"
        '
        'tpOpenedConnections
        '
        Me.tpOpenedConnections.BackColor = System.Drawing.SystemColors.Control
        Me.tpOpenedConnections.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpOpenedConnections.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpOpenedConnections.Control = Nothing
        Me.tpOpenedConnections.Controls.Add(Me.PanelOpenedConnections)
        Me.tpOpenedConnections.DrawBounds = New System.Drawing.Rectangle(3, 0, 111, 23)
        Me.tpOpenedConnections.Image = Nothing
        Me.tpOpenedConnections.ImageList = Nothing
        Me.tpOpenedConnections.Location = New System.Drawing.Point(0, 0)
        Me.tpOpenedConnections.Name = "tpOpenedConnections"
        Me.tpOpenedConnections.Selected = False
        Me.tpOpenedConnections.Size = New System.Drawing.Size(492, 351)
        Me.tpOpenedConnections.StartFocus = Nothing
        Me.tpOpenedConnections.TabIndex = 0
        Me.tpOpenedConnections.Title = "Opened Connections"
        '
        'PanelOpenedConnections
        '
        Me.PanelOpenedConnections.Controls.Add(Me.LabelOpenedDisconnect)
        Me.PanelOpenedConnections.Controls.Add(Me.LabelOpenedRefresh)
        Me.PanelOpenedConnections.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelOpenedConnections.Location = New System.Drawing.Point(0, 319)
        Me.PanelOpenedConnections.Name = "PanelOpenedConnections"
        Me.PanelOpenedConnections.Size = New System.Drawing.Size(492, 32)
        Me.PanelOpenedConnections.TabIndex = 0
        '
        'LabelOpenedDisconnect
        '
        Me.LabelOpenedDisconnect.AutoSize = True
        Me.LabelOpenedDisconnect.BackColor = System.Drawing.Color.Transparent
        Me.LabelOpenedDisconnect.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelOpenedDisconnect.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelOpenedDisconnect.ForeColor = System.Drawing.SystemColors.Highlight
        Me.LabelOpenedDisconnect.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelOpenedDisconnect.Location = New System.Drawing.Point(98, 8)
        Me.LabelOpenedDisconnect.Name = "LabelOpenedDisconnect"
        Me.LabelOpenedDisconnect.Size = New System.Drawing.Size(93, 17)
        Me.LabelOpenedDisconnect.TabIndex = 8
        Me.LabelOpenedDisconnect.Text = "        Disconnect"
        Me.LabelOpenedDisconnect.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelOpenedRefresh
        '
        Me.LabelOpenedRefresh.AutoSize = True
        Me.LabelOpenedRefresh.BackColor = System.Drawing.Color.Transparent
        Me.LabelOpenedRefresh.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelOpenedRefresh.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelOpenedRefresh.ForeColor = System.Drawing.SystemColors.Highlight
        Me.LabelOpenedRefresh.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelOpenedRefresh.Location = New System.Drawing.Point(10, 8)
        Me.LabelOpenedRefresh.Name = "LabelOpenedRefresh"
        Me.LabelOpenedRefresh.Size = New System.Drawing.Size(75, 17)
        Me.LabelOpenedRefresh.TabIndex = 7
        Me.LabelOpenedRefresh.Text = "        Refresh"
        Me.LabelOpenedRefresh.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tpRegisteredServers
        '
        Me.tpRegisteredServers.BackColor = System.Drawing.SystemColors.Control
        Me.tpRegisteredServers.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpRegisteredServers.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpRegisteredServers.Control = Nothing
        Me.tpRegisteredServers.Controls.Add(Me.Panel1)
        Me.tpRegisteredServers.DrawBounds = New System.Drawing.Rectangle(115, 0, 101, 23)
        Me.tpRegisteredServers.Image = Nothing
        Me.tpRegisteredServers.ImageList = Nothing
        Me.tpRegisteredServers.Location = New System.Drawing.Point(0, 0)
        Me.tpRegisteredServers.Name = "tpRegisteredServers"
        Me.tpRegisteredServers.Selected = False
        Me.tpRegisteredServers.Size = New System.Drawing.Size(492, 351)
        Me.tpRegisteredServers.StartFocus = Nothing
        Me.tpRegisteredServers.TabIndex = 1
        Me.tpRegisteredServers.Title = "Registered Servers"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.LabelRegisteredRefresh)
        Me.Panel1.Controls.Add(Me.LabelRegisteredConnect)
        Me.Panel1.Controls.Add(Me.LabelRegisteredDelete)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 319)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(492, 32)
        Me.Panel1.TabIndex = 1
        '
        'LabelRegisteredRefresh
        '
        Me.LabelRegisteredRefresh.AutoSize = True
        Me.LabelRegisteredRefresh.BackColor = System.Drawing.Color.Transparent
        Me.LabelRegisteredRefresh.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelRegisteredRefresh.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelRegisteredRefresh.ForeColor = System.Drawing.SystemColors.Highlight
        Me.LabelRegisteredRefresh.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelRegisteredRefresh.Location = New System.Drawing.Point(205, 8)
        Me.LabelRegisteredRefresh.Name = "LabelRegisteredRefresh"
        Me.LabelRegisteredRefresh.Size = New System.Drawing.Size(75, 17)
        Me.LabelRegisteredRefresh.TabIndex = 6
        Me.LabelRegisteredRefresh.Text = "        Refresh"
        Me.LabelRegisteredRefresh.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelRegisteredConnect
        '
        Me.LabelRegisteredConnect.AutoSize = True
        Me.LabelRegisteredConnect.BackColor = System.Drawing.Color.Transparent
        Me.LabelRegisteredConnect.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelRegisteredConnect.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelRegisteredConnect.ForeColor = System.Drawing.SystemColors.Highlight
        Me.LabelRegisteredConnect.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelRegisteredConnect.Location = New System.Drawing.Point(104, 8)
        Me.LabelRegisteredConnect.Name = "LabelRegisteredConnect"
        Me.LabelRegisteredConnect.Size = New System.Drawing.Size(88, 17)
        Me.LabelRegisteredConnect.TabIndex = 4
        Me.LabelRegisteredConnect.Text = "        Connect..."
        Me.LabelRegisteredConnect.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelRegisteredDelete
        '
        Me.LabelRegisteredDelete.AutoSize = True
        Me.LabelRegisteredDelete.BackColor = System.Drawing.Color.Transparent
        Me.LabelRegisteredDelete.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelRegisteredDelete.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelRegisteredDelete.ForeColor = System.Drawing.SystemColors.Highlight
        Me.LabelRegisteredDelete.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelRegisteredDelete.Location = New System.Drawing.Point(13, 8)
        Me.LabelRegisteredDelete.Name = "LabelRegisteredDelete"
        Me.LabelRegisteredDelete.Size = New System.Drawing.Size(78, 17)
        Me.LabelRegisteredDelete.TabIndex = 3
        Me.LabelRegisteredDelete.Text = "        Delete..."
        Me.LabelRegisteredDelete.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'tpNetwork
        '
        Me.tpNetwork.BackColor = System.Drawing.SystemColors.Control
        Me.tpNetwork.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpNetwork.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpNetwork.Control = Nothing
        Me.tpNetwork.Controls.Add(Me.tvNetworkBrowser)
        Me.tpNetwork.Controls.Add(Me.Panel2)
        Me.tpNetwork.DrawBounds = New System.Drawing.Rectangle(217, 0, 49, 23)
        Me.tpNetwork.Image = Nothing
        Me.tpNetwork.ImageList = Nothing
        Me.tpNetwork.Location = New System.Drawing.Point(0, 0)
        Me.tpNetwork.Name = "tpNetwork"
        Me.tpNetwork.Selected = False
        Me.tpNetwork.Size = New System.Drawing.Size(492, 351)
        Me.tpNetwork.StartFocus = Nothing
        Me.tpNetwork.TabIndex = 2
        Me.tpNetwork.Title = "Network"
        '
        'tvNetworkBrowser
        '
        Me.tvNetworkBrowser.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvNetworkBrowser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvNetworkBrowser.ImageIndex = -1
        Me.tvNetworkBrowser.Location = New System.Drawing.Point(0, 0)
        Me.tvNetworkBrowser.Name = "tvNetworkBrowser"
        Me.tvNetworkBrowser.SelectedImageIndex = -1
        Me.tvNetworkBrowser.Size = New System.Drawing.Size(492, 319)
        Me.tvNetworkBrowser.TabIndex = 27
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.chkNetworkRegister)
        Me.Panel2.Controls.Add(Me.LabelNetworkStop)
        Me.Panel2.Controls.Add(Me.LabelNetworkRefresh)
        Me.Panel2.Controls.Add(Me.LabelNetworkConnect)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 319)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(492, 32)
        Me.Panel2.TabIndex = 2
        '
        'chkNetworkRegister
        '
        Me.chkNetworkRegister.Checked = True
        Me.chkNetworkRegister.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkNetworkRegister.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkNetworkRegister.Location = New System.Drawing.Point(292, 8)
        Me.chkNetworkRegister.Name = "chkNetworkRegister"
        Me.chkNetworkRegister.Size = New System.Drawing.Size(192, 16)
        Me.chkNetworkRegister.TabIndex = 32
        Me.chkNetworkRegister.Text = "Register this server, if connected."
        '
        'LabelNetworkStop
        '
        Me.LabelNetworkStop.AutoSize = True
        Me.LabelNetworkStop.BackColor = System.Drawing.Color.Transparent
        Me.LabelNetworkStop.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelNetworkStop.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelNetworkStop.ForeColor = System.Drawing.SystemColors.Highlight
        Me.LabelNetworkStop.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelNetworkStop.Location = New System.Drawing.Point(196, 8)
        Me.LabelNetworkStop.Name = "LabelNetworkStop"
        Me.LabelNetworkStop.Size = New System.Drawing.Size(57, 17)
        Me.LabelNetworkStop.TabIndex = 7
        Me.LabelNetworkStop.Text = "        Stop"
        Me.LabelNetworkStop.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelNetworkRefresh
        '
        Me.LabelNetworkRefresh.AutoSize = True
        Me.LabelNetworkRefresh.BackColor = System.Drawing.Color.Transparent
        Me.LabelNetworkRefresh.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelNetworkRefresh.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelNetworkRefresh.ForeColor = System.Drawing.SystemColors.Highlight
        Me.LabelNetworkRefresh.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelNetworkRefresh.Location = New System.Drawing.Point(104, 8)
        Me.LabelNetworkRefresh.Name = "LabelNetworkRefresh"
        Me.LabelNetworkRefresh.Size = New System.Drawing.Size(75, 17)
        Me.LabelNetworkRefresh.TabIndex = 6
        Me.LabelNetworkRefresh.Text = "        Refresh"
        Me.LabelNetworkRefresh.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelNetworkConnect
        '
        Me.LabelNetworkConnect.AutoSize = True
        Me.LabelNetworkConnect.BackColor = System.Drawing.Color.Transparent
        Me.LabelNetworkConnect.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelNetworkConnect.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelNetworkConnect.ForeColor = System.Drawing.SystemColors.Highlight
        Me.LabelNetworkConnect.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelNetworkConnect.Location = New System.Drawing.Point(8, 8)
        Me.LabelNetworkConnect.Name = "LabelNetworkConnect"
        Me.LabelNetworkConnect.Size = New System.Drawing.Size(88, 17)
        Me.LabelNetworkConnect.TabIndex = 4
        Me.LabelNetworkConnect.Text = "        Connect..."
        Me.LabelNetworkConnect.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tpInternet
        '
        Me.tpInternet.BackColor = System.Drawing.SystemColors.Control
        Me.tpInternet.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpInternet.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpInternet.Control = Nothing
        Me.tpInternet.DrawBounds = New System.Drawing.Rectangle(267, 0, 48, 23)
        Me.tpInternet.Image = Nothing
        Me.tpInternet.ImageList = Nothing
        Me.tpInternet.Location = New System.Drawing.Point(0, 0)
        Me.tpInternet.Name = "tpInternet"
        Me.tpInternet.Selected = False
        Me.tpInternet.Size = New System.Drawing.Size(492, 351)
        Me.tpInternet.StartFocus = Nothing
        Me.tpInternet.TabIndex = 3
        Me.tpInternet.Title = "Internet"
        '
        'tpOthers
        '
        Me.tpOthers.BackColor = System.Drawing.SystemColors.Control
        Me.tpOthers.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpOthers.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpOthers.Control = Nothing
        Me.tpOthers.Controls.Add(Me.Panel3)
        Me.tpOthers.DrawBounds = New System.Drawing.Rectangle(316, 0, 41, 23)
        Me.tpOthers.Image = Nothing
        Me.tpOthers.ImageList = Nothing
        Me.tpOthers.Location = New System.Drawing.Point(0, 0)
        Me.tpOthers.Name = "tpOthers"
        Me.tpOthers.Selected = True
        Me.tpOthers.Size = New System.Drawing.Size(492, 351)
        Me.tpOthers.StartFocus = Nothing
        Me.tpOthers.TabIndex = 4
        Me.tpOthers.Title = "Others"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.chkOtherRegister)
        Me.Panel3.Controls.Add(Me.LabelOthersConnect)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 319)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(492, 32)
        Me.Panel3.TabIndex = 24
        '
        'chkOtherRegister
        '
        Me.chkOtherRegister.Checked = True
        Me.chkOtherRegister.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOtherRegister.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkOtherRegister.Location = New System.Drawing.Point(120, 8)
        Me.chkOtherRegister.Name = "chkOtherRegister"
        Me.chkOtherRegister.Size = New System.Drawing.Size(200, 16)
        Me.chkOtherRegister.TabIndex = 24
        Me.chkOtherRegister.Text = "Register this server, if connected."
        '
        'LabelOthersConnect
        '
        Me.LabelOthersConnect.AutoSize = True
        Me.LabelOthersConnect.BackColor = System.Drawing.Color.Transparent
        Me.LabelOthersConnect.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelOthersConnect.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelOthersConnect.ForeColor = System.Drawing.SystemColors.Highlight
        Me.LabelOthersConnect.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelOthersConnect.Location = New System.Drawing.Point(8, 8)
        Me.LabelOthersConnect.Name = "LabelOthersConnect"
        Me.LabelOthersConnect.Size = New System.Drawing.Size(88, 17)
        Me.LabelOthersConnect.TabIndex = 4
        Me.LabelOthersConnect.Text = "        Connect..."
        Me.LabelOthersConnect.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ImageListHeader
        '
        Me.ImageListHeader.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImageListHeader.TransparentColor = System.Drawing.Color.Transparent
        '
        'DialogSelectServer
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(494, 468)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogSelectServer"
        Me.Text = "Select Server"
        Me.tpOpenedConnections.ResumeLayout(False)
        Me.PanelOpenedConnections.ResumeLayout(False)
        Me.tpRegisteredServers.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.tpNetwork.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.tpOthers.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
