Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class QueryHistorySource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.QueryEditorSource

    'Form overrides dispose to clean up the component list.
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
        Me.SuspendLayout()
        '
        'SHTitle
        '
        Me.SHTitle.BackColor1 = System.Drawing.Color.PeachPuff
        Me.SHTitle.BackColor2 = System.Drawing.Color.SandyBrown
        Me.SHTitle.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.SHTitle.Text = "History"
        '
        'MdxQueryEditor
        '
        Me.MdxQueryEditor.Name = "MdxQueryEditor"
        '
        'QueryHistorySource
        '
        Me.Caption = "History"
        Me.Name = "QueryHistorySource"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
