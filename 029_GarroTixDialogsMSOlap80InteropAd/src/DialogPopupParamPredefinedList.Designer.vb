<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogPopupParamPredefinedList
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogPopupParamPredefinedList))
        Me.PanelTop = New GarroTix.Controls.ControlBase.SuperPanelView()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.C1FlexSubstitutionList = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelBottom.SuspendLayout()
        CType(Me.C1FlexSubstitutionList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.BackColor = System.Drawing.Color.Transparent
        Me.PanelTop.BackColor1 = System.Drawing.Color.SteelBlue
        Me.PanelTop.BackColor2 = System.Drawing.Color.LightSteelBlue
        Me.PanelTop.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.RoundedTop
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 342, 26)
        Me.PanelTop.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.PanelTop.Image = Nothing
        Me.PanelTop.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.PanelTop.ImageList = Nothing
        Me.PanelTop.ImagePositionLeft = True
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.PanelBackgroundImage = Nothing
        Me.PanelTop.PanelFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.PanelTop.PanelForeColor = System.Drawing.Color.White
        Me.PanelTop.PanelText = "Predefined List"
        Me.PanelTop.Size = New System.Drawing.Size(342, 26)
        Me.PanelTop.SuperGradientColors = Nothing
        Me.PanelTop.TabIndex = 3
        Me.PanelTop.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'PanelBottom
        '
        Me.PanelBottom.BackColor = System.Drawing.Color.LightSteelBlue
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Controls.Add(Me.ButtonOk)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 276)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(342, 40)
        Me.PanelBottom.TabIndex = 4
        '
        'ButtonHelp
        '
        Me.ButtonHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonHelp.Location = New System.Drawing.Point(3, 6)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(88, 26)
        Me.ButtonHelp.TabIndex = 3
        Me.ButtonHelp.Text = "Help"
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonCancel.Location = New System.Drawing.Point(242, 7)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(88, 26)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.Enabled = False
        Me.ButtonOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonOk.Location = New System.Drawing.Point(148, 7)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(88, 26)
        Me.ButtonOk.TabIndex = 0
        Me.ButtonOk.Text = "Accept"
        Me.ButtonOk.UseVisualStyleBackColor = True
        '
        'C1FlexSubstitutionList
        '
        Me.C1FlexSubstitutionList.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        Me.C1FlexSubstitutionList.ColumnInfo = "0,0,0,0,0,90,Columns:"
        Me.C1FlexSubstitutionList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1FlexSubstitutionList.Location = New System.Drawing.Point(0, 26)
        Me.C1FlexSubstitutionList.Name = "C1FlexSubstitutionList"
        Me.C1FlexSubstitutionList.Rows.Count = 0
        Me.C1FlexSubstitutionList.Rows.DefaultSize = 18
        Me.C1FlexSubstitutionList.Rows.Fixed = 0
        Me.C1FlexSubstitutionList.Size = New System.Drawing.Size(342, 250)
        Me.C1FlexSubstitutionList.StyleInfo = resources.GetString("C1FlexSubstitutionList.StyleInfo")
        Me.C1FlexSubstitutionList.TabIndex = 18
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageList16Olap
        '
        Me.ImageList16Olap.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16Olap.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16Olap.TransparentColor = System.Drawing.Color.Transparent
        '
        'DialogPopupParamPredefinedList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(342, 316)
        Me.ControlBox = False
        Me.Controls.Add(Me.C1FlexSubstitutionList)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.PanelTop)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "DialogPopupParamPredefinedList"
        Me.Text = "Query Parameter Value"
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.C1FlexSubstitutionList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelTop As GarroTix.Controls.ControlBase.SuperPanelView
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents C1FlexSubstitutionList As C1.Win.C1FlexGrid.C1FlexGrid
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
End Class
