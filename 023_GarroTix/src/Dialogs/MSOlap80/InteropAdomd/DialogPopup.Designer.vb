Namespace Dialogs.MSOlap80.InteropAdomd
    Partial Class DialogPopup
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents CHName As System.Windows.Forms.ColumnHeader
        Friend WithEvents ListViewControl As System.Windows.Forms.ListView
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.ListViewControl = New System.Windows.Forms.ListView()
            Me.CHName = New System.Windows.Forms.ColumnHeader()
            Me.SuspendLayout()
            '
            'ListViewControl
            '
            Me.ListViewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
            Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHName})
            Me.ListViewControl.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
            Me.ListViewControl.Location = New System.Drawing.Point(8, 16)
            Me.ListViewControl.Name = "ListViewControl"
            Me.ListViewControl.Size = New System.Drawing.Size(304, 240)
            Me.ListViewControl.TabIndex = 0
            Me.ListViewControl.View = System.Windows.Forms.View.Details
            '
            'CHName
            '
            Me.CHName.Width = 297
            '
            'DialogPopup
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
            Me.ClientSize = New System.Drawing.Size(320, 272)
            Me.Controls.Add(Me.ListViewControl)
            Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
            Me.Name = "DialogPopup"
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
