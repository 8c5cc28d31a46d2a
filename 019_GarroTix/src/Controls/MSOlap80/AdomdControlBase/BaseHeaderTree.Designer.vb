Namespace Controls.MSOlap80.AdomdControlBase
Partial Public Class BaseHeaderTree
    Inherits GarroTix.Controls.ControlBase.SuperHeaderControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Try
                If Not TreeViewControl Is Nothing Then
                    With TreeViewControl
                        .BeginUpdate()
                        .Nodes.Clear()
                        .EndUpdate()
                    End With
                End If
            Catch ex As Exception

            End Try

            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    Protected Friend WithEvents TreeViewControl As TreeView

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TreeViewControl = New TreeView
        Me.SuspendLayout()
        '
        'TreeViewControl
        '
        Me.TreeViewControl.AllowMultiCheck = True
        Me.TreeViewControl.AllowRubberbandSelect = False
        Me.TreeViewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TreeViewControl.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.TreeViewControl.ImageIndex = -1
        Me.TreeViewControl.Location = New System.Drawing.Point(16, 56)
        Me.TreeViewControl.MultiSelect = GarroTix.Controls.MSOlap80.AdomdControlBase.TreeViewMultiSelectEnum.Ctrl_Shift_MultiSelection
        Me.TreeViewControl.Name = "TreeViewControl"
        Me.TreeViewControl.SelectedImageIndex = -1
        Me.TreeViewControl.SelNode = Nothing
        Me.TreeViewControl.SelNodeInt = Nothing
        Me.TreeViewControl.Size = New System.Drawing.Size(192, 208)
        Me.TreeViewControl.TabIndex = 7
        Me.TreeViewControl.TooltipText = ""
        '
        'BaseHeaderTree
        '
        Me.Controls.Add(Me.TreeViewControl)
        Me.Name = "BaseHeaderTree"
        Me.Size = New System.Drawing.Size(216, 288)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
