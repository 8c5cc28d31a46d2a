<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ParamDisplay
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Me.TableLayoutPanelParams = New System.Windows.Forms.TableLayoutPanel()
    Me.SuspendLayout()
    '
    'TableLayoutPanelParams
    '
    Me.TableLayoutPanelParams.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Outset
    Me.TableLayoutPanelParams.ColumnCount = 2
    Me.TableLayoutPanelParams.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanelParams.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanelParams.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TableLayoutPanelParams.Location = New System.Drawing.Point(0, 0)
    Me.TableLayoutPanelParams.Name = "TableLayoutPanelParams"
    Me.TableLayoutPanelParams.RowCount = 1
    Me.TableLayoutPanelParams.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.TableLayoutPanelParams.Size = New System.Drawing.Size(400, 150)
    Me.TableLayoutPanelParams.TabIndex = 0
    '
    'ParamDisplay
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.Color.Transparent
    Me.Controls.Add(Me.TableLayoutPanelParams)
    Me.Name = "ParamDisplay"
    Me.Size = New System.Drawing.Size(400, 150)
    Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanelParams As System.Windows.Forms.TableLayoutPanel


End Class
