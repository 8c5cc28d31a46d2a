Option Explicit On
Option Strict On

Namespace Dialogs.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogInstances
    Inherits GarroTix.Forms.FormBase.DialogBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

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
        Me.ListViewControl = New System.Windows.Forms.ListView()
        Me.CHName = New System.Windows.Forms.ColumnHeader()
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.BackColor1 = System.Drawing.Color.DimGray
        Me.PanelTop.BackColor2 = System.Drawing.Color.LightGray
        Me.PanelTop.Curvature = 0
        Me.PanelTop.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.Normal
        Me.PanelTop.PanelFont = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.PanelTop.PanelText = "Available Instances"
        '
        'PanelBottom
        '
        Me.PanelBottom.BackColor1 = System.Drawing.Color.DarkGray
        Me.PanelBottom.BackColor2 = System.Drawing.Color.LightGray
        Me.PanelBottom.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.Normal
        Me.PanelBottom.Location = New System.Drawing.Point(0, 328)
        '
        'ListViewControl
        '
        Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHName})
        Me.ListViewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewControl.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListViewControl.Location = New System.Drawing.Point(0, 50)
        Me.ListViewControl.Name = "ListViewControl"
        Me.ListViewControl.Size = New System.Drawing.Size(448, 278)
        Me.ListViewControl.TabIndex = 2
        Me.ListViewControl.UseCompatibleStateImageBehavior = False
        Me.ListViewControl.View = System.Windows.Forms.View.Details
        '
        'DialogInstances
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(448, 368)
        Me.Controls.Add(Me.ListViewControl)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "DialogInstances"
        Me.Text = "Instances"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.ListViewControl, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#Region "Object Variable"

    Friend WithEvents ListViewControl As System.Windows.Forms.ListView

    Friend WithEvents CHName As System.Windows.Forms.ColumnHeader
#End Region
End Class
End Namespace
