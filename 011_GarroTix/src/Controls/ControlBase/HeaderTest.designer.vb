Namespace Controls.ControlBase
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HeaderTest
    Inherits GarroTix.Controls.ControlBase.SuperHeaderControl

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New ComponentModel.Container
        Me.InsideTop1 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.InsideTop2 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.InsideBottom1 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.InsideBottom2 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.FillTop1 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.FillTop2 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.FillBottom1 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.FillBottom2 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.SuperHeader1 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.SuperHeader2 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.SuperHeader3 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.SuperHeader4 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.SuperHeader5 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.SuperHeader6 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.SuperHeader7 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.SuperHeader8 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.SuperHeader9 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.SuperHeader10 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.SuperHeader11 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.SuspendLayout()
        '
        'InsideTop1
        '
        Me.InsideTop1.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(137, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.InsideTop1.BackColor2 = System.Drawing.SystemColors.Control
        Me.InsideTop1.DrawBounds = New System.Drawing.Rectangle(1, 0, 357, 21)
        Me.InsideTop1.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.InsideTop1.Image = Nothing
        Me.InsideTop1.ImageList = Nothing
        Me.InsideTop1.ImagePositionLeft = True
        Me.InsideTop1.Indent = 0
        Me.InsideTop1.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.SHT_None
        Me.InsideTop1.Tag = Nothing
        Me.InsideTop1.Text = "255; 255; 251"
        Me.InsideTop1.ToolTip = ""
        '
        'InsideTop2
        '
        Me.InsideTop2.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(155, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.InsideTop2.BackColor2 = System.Drawing.SystemColors.Control
        Me.InsideTop2.DrawBounds = New System.Drawing.Rectangle(1, 22, 357, 21)
        Me.InsideTop2.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.InsideTop2.Image = Nothing
        Me.InsideTop2.ImageList = Nothing
        Me.InsideTop2.ImagePositionLeft = True
        Me.InsideTop2.Indent = 0
        Me.InsideTop2.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.SHT_None
        Me.InsideTop2.Tag = Nothing
        Me.InsideTop2.Text = "255; 249; 227"
        Me.InsideTop2.ToolTip = ""
        '
        'InsideBottom1
        '
        Me.InsideBottom1.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(173, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.InsideBottom1.BackColor2 = System.Drawing.SystemColors.Control
        Me.InsideBottom1.DrawBounds = New System.Drawing.Rectangle(1, 44, 357, 21)
        Me.InsideBottom1.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.InsideBottom1.Image = Nothing
        Me.InsideBottom1.ImageList = Nothing
        Me.InsideBottom1.ImagePositionLeft = True
        Me.InsideBottom1.Indent = 0
        Me.InsideBottom1.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.SHT_None
        Me.InsideBottom1.Tag = Nothing
        Me.InsideBottom1.Text = "255; 242; 201"
        Me.InsideBottom1.ToolTip = ""
        '
        'InsideBottom2
        '
        Me.InsideBottom2.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(229, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.InsideBottom2.BackColor2 = System.Drawing.SystemColors.Control
        Me.InsideBottom2.DrawBounds = New System.Drawing.Rectangle(1, 66, 357, 21)
        Me.InsideBottom2.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.InsideBottom2.Image = Nothing
        Me.InsideBottom2.ImageList = Nothing
        Me.InsideBottom2.ImagePositionLeft = True
        Me.InsideBottom2.Indent = 0
        Me.InsideBottom2.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.SHT_None
        Me.InsideBottom2.Tag = Nothing
        Me.InsideBottom2.Text = "255; 248; 181"
        Me.InsideBottom2.ToolTip = ""
        '
        'FillTop1
        '
        Me.FillTop1.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.FillTop1.BackColor2 = System.Drawing.SystemColors.Control
        Me.FillTop1.DrawBounds = New System.Drawing.Rectangle(1, 88, 357, 21)
        Me.FillTop1.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.FillTop1.Image = Nothing
        Me.FillTop1.ImageList = Nothing
        Me.FillTop1.ImagePositionLeft = True
        Me.FillTop1.Indent = 0
        Me.FillTop1.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.SHT_None
        Me.FillTop1.Tag = Nothing
        Me.FillTop1.Text = "255; 252; 229"
        Me.FillTop1.ToolTip = ""
        '
        'FillTop2
        '
        Me.FillTop2.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(135, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.FillTop2.BackColor2 = System.Drawing.SystemColors.Control
        Me.FillTop2.DrawBounds = New System.Drawing.Rectangle(1, 110, 357, 21)
        Me.FillTop2.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.FillTop2.Image = Nothing
        Me.FillTop2.ImageList = Nothing
        Me.FillTop2.ImagePositionLeft = True
        Me.FillTop2.Indent = 0
        Me.FillTop2.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.SHT_None
        Me.FillTop2.Tag = Nothing
        Me.FillTop2.Text = "255; 235; 166"
        Me.FillTop2.ToolTip = ""
        '
        'FillBottom1
        '
        Me.FillBottom1.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(49, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(197, Byte), Integer))
        Me.FillBottom1.BackColor2 = System.Drawing.SystemColors.Control
        Me.FillBottom1.DrawBounds = New System.Drawing.Rectangle(1, 132, 357, 21)
        Me.FillBottom1.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.FillBottom1.Image = Nothing
        Me.FillBottom1.ImageList = Nothing
        Me.FillBottom1.ImagePositionLeft = True
        Me.FillBottom1.Indent = 0
        Me.FillBottom1.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.SHT_None
        Me.FillBottom1.Tag = Nothing
        Me.FillBottom1.Text = "255; 213; 101"
        Me.FillBottom1.ToolTip = ""
        '
        'FillBottom2
        '
        Me.FillBottom2.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.FillBottom2.BackColor2 = System.Drawing.SystemColors.Control
        Me.FillBottom2.DrawBounds = New System.Drawing.Rectangle(1, 154, 357, 21)
        Me.FillBottom2.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.FillBottom2.Image = Nothing
        Me.FillBottom2.ImageList = Nothing
        Me.FillBottom2.ImagePositionLeft = True
        Me.FillBottom2.Indent = 0
        Me.FillBottom2.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.SHT_None
        Me.FillBottom2.Tag = Nothing
        Me.FillBottom2.Text = "255; 228; 145"
        Me.FillBottom2.ToolTip = ""
        '
        'SuperHeader1
        '
        Me.SuperHeader1.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(135, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SuperHeader1.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(49, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(197, Byte), Integer))
        Me.SuperHeader1.DrawBounds = New System.Drawing.Rectangle(1, 176, 357, 21)
        Me.SuperHeader1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.SuperHeader1.ForeColor = System.Drawing.Color.Black
        Me.SuperHeader1.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SuperHeader1.Image = Nothing
        Me.SuperHeader1.ImageList = Nothing
        Me.SuperHeader1.ImagePositionLeft = True
        Me.SuperHeader1.Indent = 5
        Me.SuperHeader1.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.SHT_Dashboard
        Me.SuperHeader1.Tag = Nothing
        Me.SuperHeader1.Text = "Dashboard"
        Me.SuperHeader1.ToolTip = ""
        '
        'SuperHeader2
        '
        Me.SuperHeader2.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.SuperHeader2.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(49, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(197, Byte), Integer))
        Me.SuperHeader2.DrawBounds = New System.Drawing.Rectangle(1, 198, 357, 21)
        Me.SuperHeader2.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.SuperHeader2.ForeColor = System.Drawing.Color.White
        Me.SuperHeader2.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SuperHeader2.Image = Nothing
        Me.SuperHeader2.ImageList = Nothing
        Me.SuperHeader2.ImagePositionLeft = True
        Me.SuperHeader2.Indent = 0
        Me.SuperHeader2.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.SHT_Dashboard_Active
        Me.SuperHeader2.Tag = Nothing
        Me.SuperHeader2.Text = "Dashboard Active"
        Me.SuperHeader2.ToolTip = ""
        '
        'SuperHeader3
        '
        Me.SuperHeader3.BackColor1 = System.Drawing.Color.LightCoral
        Me.SuperHeader3.BackColor2 = System.Drawing.Color.Firebrick
        Me.SuperHeader3.DrawBounds = New System.Drawing.Rectangle(1, 220, 357, 21)
        Me.SuperHeader3.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.SuperHeader3.ForeColor = System.Drawing.Color.White
        Me.SuperHeader3.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SuperHeader3.Image = Nothing
        Me.SuperHeader3.ImageList = Nothing
        Me.SuperHeader3.ImagePositionLeft = True
        Me.SuperHeader3.Indent = 0
        Me.SuperHeader3.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.SHT_Designer
        Me.SuperHeader3.Tag = Nothing
        Me.SuperHeader3.Text = "Designer"
        Me.SuperHeader3.ToolTip = ""
        '
        'SuperHeader4
        '
        Me.SuperHeader4.BackColor1 = System.Drawing.Color.Gold
        Me.SuperHeader4.BackColor2 = System.Drawing.Color.Goldenrod
        Me.SuperHeader4.DrawBounds = New System.Drawing.Rectangle(1, 242, 357, 21)
        Me.SuperHeader4.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.SuperHeader4.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SuperHeader4.Image = Nothing
        Me.SuperHeader4.ImageList = Nothing
        Me.SuperHeader4.ImagePositionLeft = True
        Me.SuperHeader4.Indent = 0
        Me.SuperHeader4.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.SHT_Dynamicdocument
        Me.SuperHeader4.Tag = Nothing
        Me.SuperHeader4.Text = "Dynamic document"
        Me.SuperHeader4.ToolTip = ""
        '
        'SuperHeader5
        '
        Me.SuperHeader5.BackColor1 = System.Drawing.Color.Honeydew
        Me.SuperHeader5.BackColor2 = System.Drawing.Color.DarkSeaGreen
        Me.SuperHeader5.DrawBounds = New System.Drawing.Rectangle(1, 264, 357, 21)
        Me.SuperHeader5.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.SuperHeader5.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SuperHeader5.Image = Nothing
        Me.SuperHeader5.ImageList = Nothing
        Me.SuperHeader5.ImagePositionLeft = True
        Me.SuperHeader5.Indent = 0
        Me.SuperHeader5.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.SHT_StaticReport
        Me.SuperHeader5.Tag = Nothing
        Me.SuperHeader5.Text = "StaticReport"
        Me.SuperHeader5.ToolTip = ""
        '
        'SuperHeader6
        '
        Me.SuperHeader6.BackColor1 = System.Drawing.Color.DarkSeaGreen
        Me.SuperHeader6.BackColor2 = System.Drawing.Color.DarkGreen
        Me.SuperHeader6.DrawBounds = New System.Drawing.Rectangle(1, 286, 357, 21)
        Me.SuperHeader6.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.SuperHeader6.ForeColor = System.Drawing.Color.White
        Me.SuperHeader6.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SuperHeader6.Image = Nothing
        Me.SuperHeader6.ImageList = Nothing
        Me.SuperHeader6.ImagePositionLeft = True
        Me.SuperHeader6.Indent = 0
        Me.SuperHeader6.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.SHT_StaticReport_Active
        Me.SuperHeader6.Tag = Nothing
        Me.SuperHeader6.Text = "StaticReport Active"
        Me.SuperHeader6.ToolTip = ""
        '
        'SuperHeader7
        '
        Me.SuperHeader7.BackColor1 = System.Drawing.Color.DarkKhaki
        Me.SuperHeader7.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(166, Byte), Integer), CType(CType(159, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.SuperHeader7.DrawBounds = New System.Drawing.Rectangle(1, 308, 357, 21)
        Me.SuperHeader7.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.SuperHeader7.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SuperHeader7.Image = Nothing
        Me.SuperHeader7.ImageList = Nothing
        Me.SuperHeader7.ImagePositionLeft = True
        Me.SuperHeader7.Indent = 0
        Me.SuperHeader7.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.SHT_Subtotals
        Me.SuperHeader7.Tag = Nothing
        Me.SuperHeader7.Text = "SubTotals"
        Me.SuperHeader7.ToolTip = ""
        '
        'SuperHeader8
        '
        Me.SuperHeader8.BackColor1 = System.Drawing.Color.Tan
        Me.SuperHeader8.BackColor2 = System.Drawing.Color.SaddleBrown
        Me.SuperHeader8.DrawBounds = New System.Drawing.Rectangle(1, 330, 357, 21)
        Me.SuperHeader8.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.SuperHeader8.ForeColor = System.Drawing.Color.White
        Me.SuperHeader8.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SuperHeader8.Image = Nothing
        Me.SuperHeader8.ImageList = Nothing
        Me.SuperHeader8.ImagePositionLeft = True
        Me.SuperHeader8.Indent = 0
        Me.SuperHeader8.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.SHT_MdxEditor
        Me.SuperHeader8.Tag = Nothing
        Me.SuperHeader8.Text = "MDX Editor"
        Me.SuperHeader8.ToolTip = ""
        '
        'SuperHeader9
        '
        Me.SuperHeader9.BackColor1 = System.Drawing.Color.LightSteelBlue
        Me.SuperHeader9.BackColor2 = System.Drawing.Color.SteelBlue
        Me.SuperHeader9.DrawBounds = New System.Drawing.Rectangle(1, 352, 357, 21)
        Me.SuperHeader9.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.SuperHeader9.ForeColor = System.Drawing.Color.White
        Me.SuperHeader9.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SuperHeader9.Image = Nothing
        Me.SuperHeader9.ImageList = Nothing
        Me.SuperHeader9.ImagePositionLeft = True
        Me.SuperHeader9.Indent = 0
        Me.SuperHeader9.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.SHT_SteelBlue
        Me.SuperHeader9.Tag = Nothing
        Me.SuperHeader9.Text = "SteelBlue"
        Me.SuperHeader9.ToolTip = ""
        '
        'SuperHeader10
        '
        Me.SuperHeader10.BackColor1 = System.Drawing.Color.Silver
        Me.SuperHeader10.BackColor2 = System.Drawing.Color.DarkGray
        Me.SuperHeader10.DrawBounds = New System.Drawing.Rectangle(1, 374, 357, 21)
        Me.SuperHeader10.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.SuperHeader10.ForeColor = System.Drawing.Color.White
        Me.SuperHeader10.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SuperHeader10.Image = Nothing
        Me.SuperHeader10.ImageList = Nothing
        Me.SuperHeader10.ImagePositionLeft = True
        Me.SuperHeader10.Indent = 0
        Me.SuperHeader10.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.SHT_Layout_Active
        Me.SuperHeader10.Tag = Nothing
        Me.SuperHeader10.Text = "Layout Active"
        Me.SuperHeader10.ToolTip = ""
        '
        'SuperHeader11
        '
        Me.SuperHeader11.BackColor1 = System.Drawing.Color.Silver
        Me.SuperHeader11.BackColor2 = System.Drawing.Color.Gray
        Me.SuperHeader11.DrawBounds = New System.Drawing.Rectangle(1, 396, 357, 21)
        Me.SuperHeader11.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.SuperHeader11.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SuperHeader11.Image = Nothing
        Me.SuperHeader11.ImageList = Nothing
        Me.SuperHeader11.ImagePositionLeft = True
        Me.SuperHeader11.Indent = 0
        Me.SuperHeader11.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.SHT_Layout
        Me.SuperHeader11.Tag = Nothing
        Me.SuperHeader11.Text = "Layout"
        Me.SuperHeader11.ToolTip = ""
        '
        'HeaderTest
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Name = "HeaderTest"
        Me.Size = New System.Drawing.Size(359, 621)
        Me.SuperHeaders.Add(Me.InsideTop1)
        Me.SuperHeaders.Add(Me.InsideTop2)
        Me.SuperHeaders.Add(Me.InsideBottom1)
        Me.SuperHeaders.Add(Me.InsideBottom2)
        Me.SuperHeaders.Add(Me.FillTop1)
        Me.SuperHeaders.Add(Me.FillTop2)
        Me.SuperHeaders.Add(Me.FillBottom1)
        Me.SuperHeaders.Add(Me.FillBottom2)
        Me.SuperHeaders.Add(Me.SuperHeader1)
        Me.SuperHeaders.Add(Me.SuperHeader2)
        Me.SuperHeaders.Add(Me.SuperHeader3)
        Me.SuperHeaders.Add(Me.SuperHeader4)
        Me.SuperHeaders.Add(Me.SuperHeader5)
        Me.SuperHeaders.Add(Me.SuperHeader6)
        Me.SuperHeaders.Add(Me.SuperHeader7)
        Me.SuperHeaders.Add(Me.SuperHeader8)
        Me.SuperHeaders.Add(Me.SuperHeader9)
        Me.SuperHeaders.Add(Me.SuperHeader10)
        Me.SuperHeaders.Add(Me.SuperHeader11)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents InsideTop1 As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents InsideTop2 As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents InsideBottom1 As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents InsideBottom2 As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents FillTop1 As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents FillTop2 As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents FillBottom1 As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents FillBottom2 As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents SuperHeader1 As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents SuperHeader2 As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents SuperHeader3 As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents SuperHeader4 As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents SuperHeader5 As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents SuperHeader6 As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents SuperHeader7 As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents SuperHeader8 As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents SuperHeader9 As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents SuperHeader10 As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents SuperHeader11 As GarroTix.Controls.ControlBase.SuperHeader

End Class
End Namespace
