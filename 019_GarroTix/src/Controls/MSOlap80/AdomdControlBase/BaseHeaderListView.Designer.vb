Namespace Controls.MSOlap80.AdomdControlBase

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class BaseHeaderListView

        'UserControl overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing Then
                    If Not ListViewControl Is Nothing Then
                        If ListViewControl.Items.Count > 0 Then
                            Dim lvItem As ListViewItem
                            For Each lvItem In ListViewControl.Items
                                If Not lvItem.Tag Is Nothing Then
                                    lvItem.Tag = Nothing
                                End If
                            Next
                            ListViewControl.BeginUpdate()
                            ListViewControl.Items.Clear()
                            ListViewControl.EndUpdate()
                        End If
                        If Not ListViewControl.Columns Is Nothing Then
                            If ListViewControl.Columns.Count > 0 Then
                                ListViewControl.Columns.Clear()
                            End If
                        End If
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
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.ListViewControl = New System.Windows.Forms.ListView
            Me.SuspendLayout()
            '
            'ListViewControl
            '
            Me.ListViewControl.AllowDrop = True
            Me.ListViewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
            Me.ListViewControl.FullRowSelect = True
            Me.ListViewControl.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
            Me.ListViewControl.Location = New System.Drawing.Point(12, 13)
            Me.ListViewControl.Name = "ListViewControl"
            Me.ListViewControl.Size = New System.Drawing.Size(200, 192)
            Me.ListViewControl.TabIndex = 13
            Me.ListViewControl.UseCompatibleStateImageBehavior = False
            Me.ListViewControl.View = System.Windows.Forms.View.Details
            '
            'BaseHeaderListView
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.ListViewControl)
            Me.Name = "BaseHeaderListView"
            Me.Size = New System.Drawing.Size(227, 216)
            Me.ResumeLayout(False)

        End Sub

        Protected Friend WithEvents ListViewControl As System.Windows.Forms.ListView

    End Class

End Namespace
