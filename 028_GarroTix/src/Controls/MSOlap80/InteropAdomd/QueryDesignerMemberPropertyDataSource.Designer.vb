Imports GarroTix.Forms.MSOlap80.InteropAdomd

Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class QueryDesignerMemberPropertyDataSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.MemberPropertySource

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not PopupMenu Is Nothing Then
                    Try
                        'Dispose items on popup menu
                        If PopupMenu.Items.Count > 0 Then
                            Dim MyItem As ToolStripItem
                            Dim MyItems(PopupMenu.Items.Count - 1) As ToolStripItem
                            PopupMenu.Items.CopyTo(MyItems, 0)
                            For Each MyItem In MyItems
                                If Not MyItem.Tag Is Nothing Then MyItem.Tag = Nothing
                                MyItem.Dispose()
                            Next
                        End If
                    Catch ex As Exception

                    End Try
                    If PopupMenu.Items.Count > 0 Then PopupMenu.Items.Clear()
                End If
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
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
        Me.components = New System.ComponentModel.Container
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PropertyName = New System.Windows.Forms.ColumnHeader
        Me.PropertyAppliesTo = New System.Windows.Forms.ColumnHeader
        Me.PropertyFilterConditions = New System.Windows.Forms.ColumnHeader
        Me.SuspendLayout()
        '
        'ListViewControl
        '
        Me.ListViewControl.AutoArrange = False
        Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.PropertyName, Me.PropertyAppliesTo, Me.PropertyFilterConditions})
        Me.ListViewControl.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListViewControl.ShowGroups = False
        '
        'PopupMenu
        '
        Me.PopupMenu.Name = "PopupMenu"
        Me.PopupMenu.Size = New System.Drawing.Size(61, 4)
        '
        'PropertyName
        '
        Me.PropertyName.Text = "Name"
        '
        'PropertyAppliesTo
        '
        Me.PropertyAppliesTo.Text = "Applies To"
        '
        'PropertyFilterConditions
        '
        Me.PropertyFilterConditions.Text = "Filter Conditions"
        '
        'QueryDesignerMemberPropertyDataSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "QueryDesignerMemberPropertyDataSource"
        Me.Controls.SetChildIndex(Me.ListViewControl, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents PropertyName As System.Windows.Forms.ColumnHeader
    Friend WithEvents PropertyAppliesTo As System.Windows.Forms.ColumnHeader
    Friend WithEvents PropertyFilterConditions As System.Windows.Forms.ColumnHeader

End Class
End Namespace
