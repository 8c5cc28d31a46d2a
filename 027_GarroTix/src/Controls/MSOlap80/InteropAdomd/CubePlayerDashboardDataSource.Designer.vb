Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CubePlayerDashboardDataSource
    Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource

    'Control overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If

        Catch ex As Exception

        Finally
            MyBase.Dispose(disposing)
        End Try


    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'SHTitle
        '
        Me.SHTitle.BackColor1 = System.Drawing.Color.FromArgb(59, 135, 255)
        Me.SHTitle.BackColor2 = System.Drawing.Color.FromArgb(49, 106, 197)
        Me.SHTitle.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.DashboardPanelHeader
        '
        'CubePlayerDashboardDataSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "CubePlayerDashboardDataSource"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
