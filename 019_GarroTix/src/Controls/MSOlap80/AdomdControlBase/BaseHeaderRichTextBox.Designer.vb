Namespace Controls.MSOlap80.AdomdControlBase
Partial Class BaseHeaderRichTextBox
    Inherits GarroTix.Controls.ControlBase.SuperHeaderControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Friend WithEvents MdxQueryEditor As GarroTix.Controls.MSOlap80.InteropAdomd.MdxQueryEditor

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BaseHeaderRichTextBox))
        Me.MdxQueryEditor = New GarroTix.Controls.MSOlap80.InteropAdomd.MdxQueryEditor
        Me.SuspendLayout()
        '
        'MdxQueryEditor
        '
        Me.MdxQueryEditor.Encoding = CType(resources.GetObject("MdxQueryEditor.Encoding"), System.Text.Encoding)
        Me.MdxQueryEditor.IsIconBarVisible = False
        Me.MdxQueryEditor.Location = New System.Drawing.Point(32, 48)
        Me.MdxQueryEditor.MdxCommand = ""
        Me.MdxQueryEditor.Name = "MdxQueryEditor"
        Me.MdxQueryEditor.ShowEOLMarkers = True
        Me.MdxQueryEditor.ShowInvalidLines = False
        Me.MdxQueryEditor.ShowSpaces = True
        Me.MdxQueryEditor.ShowTabs = True
        Me.MdxQueryEditor.ShowVRuler = True
        Me.MdxQueryEditor.Size = New System.Drawing.Size(216, 152)
        Me.MdxQueryEditor.TabIndex = 0
        '
        'BaseHeaderRichTextBox
        '
        Me.Controls.Add(Me.MdxQueryEditor)
        Me.Name = "BaseHeaderRichTextBox"
        Me.Size = New System.Drawing.Size(304, 248)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
