Imports GarroTix.Forms.FormBase

Namespace Dialogs.MSOlap80.InteropAdomd
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Public Class FrmNotes

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing AndAlso Not (components Is Nothing) Then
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
            Me.components = New System.ComponentModel.Container()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmNotes))
            Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
            Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
            Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
            Me.TextBoxSearch = New System.Windows.Forms.TextBox()
            Me.ButtonSearch = New System.Windows.Forms.Button()
            Me.PanelBottom.SuspendLayout()
            Me.SplitContainer1.Panel1.SuspendLayout()
            Me.SplitContainer1.SuspendLayout()
            Me.SuspendLayout()
            '
            'PanelTop
            '
            Me.PanelTop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.PanelTop.Dock = System.Windows.Forms.DockStyle.None
            Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 195, 62)
            Me.PanelTop.Location = New System.Drawing.Point(81, 110)
            Me.PanelTop.Size = New System.Drawing.Size(195, 62)
            '
            'PanelBottom
            '
            Me.PanelBottom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.PanelBottom.Controls.Add(Me.ButtonSearch)
            Me.PanelBottom.Controls.Add(Me.TextBoxSearch)
            Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.None
            Me.PanelBottom.Location = New System.Drawing.Point(0, 234)
            Me.PanelBottom.Size = New System.Drawing.Size(503, 43)
            Me.PanelBottom.Controls.SetChildIndex(Me.TextBoxSearch, 0)
            Me.PanelBottom.Controls.SetChildIndex(Me.ButtonSearch, 0)
            Me.PanelBottom.Controls.SetChildIndex(Me.ButtonOk, 0)
            Me.PanelBottom.Controls.SetChildIndex(Me.ButtonCancel, 0)
            Me.PanelBottom.Controls.SetChildIndex(Me.ButtonHelp, 0)
            '
            'ButtonHelp
            '
            Me.ButtonHelp.Visible = False
            '
            'ButtonCancel
            '
            Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.ButtonCancel.Location = New System.Drawing.Point(406, 7)
            '
            'ButtonOk
            '
            Me.ButtonOk.Location = New System.Drawing.Point(307, 7)
            '
            'ImageList16
            '
            Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
            Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
            Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
            '
            'RichTextBox1
            '
            Me.RichTextBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.RichTextBox1.BackColor = System.Drawing.Color.White
            Me.RichTextBox1.ForeColor = System.Drawing.Color.Black
            Me.RichTextBox1.Location = New System.Drawing.Point(0, 0)
            Me.RichTextBox1.Name = "RichTextBox1"
            Me.RichTextBox1.ShowSelectionMargin = True
            Me.RichTextBox1.Size = New System.Drawing.Size(503, 259)
            Me.RichTextBox1.TabIndex = 9
            Me.RichTextBox1.Text = resources.GetString("RichTextBox1.Text")
            '
            'SplitContainer1
            '
            Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
            Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
            Me.SplitContainer1.Name = "SplitContainer1"
            Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
            '
            'SplitContainer1.Panel1
            '
            Me.SplitContainer1.Panel1.Controls.Add(Me.RichTextBox1)
            Me.SplitContainer1.Panel2MinSize = 41
            Me.SplitContainer1.Size = New System.Drawing.Size(503, 277)
            Me.SplitContainer1.SplitterDistance = 234
            Me.SplitContainer1.SplitterWidth = 2
            Me.SplitContainer1.TabIndex = 9
            '
            'TextBoxSearch
            '
            Me.TextBoxSearch.Location = New System.Drawing.Point(6, 11)
            Me.TextBoxSearch.Name = "TextBoxSearch"
            Me.TextBoxSearch.Size = New System.Drawing.Size(188, 21)
            Me.TextBoxSearch.TabIndex = 3
            Me.TextBoxSearch.Visible = False
            '
            'ButtonSearch
            '
            Me.ButtonSearch.Location = New System.Drawing.Point(201, 9)
            Me.ButtonSearch.Name = "ButtonSearch"
            Me.ButtonSearch.Size = New System.Drawing.Size(75, 23)
            Me.ButtonSearch.TabIndex = 4
            Me.ButtonSearch.Text = "Button1"
            Me.ButtonSearch.UseVisualStyleBackColor = True
            Me.ButtonSearch.Visible = False
            '
            'FrmNotes
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
            Me.ClientSize = New System.Drawing.Size(503, 277)
            Me.ControlBox = True
            Me.Controls.Add(Me.SplitContainer1)
            Me.DoubleBuffered = True
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
            Me.KeyPreview = True
            Me.Name = "FrmNotes"
            Me.ShowIcon = False
            Me.Text = "Select"
            Me.Controls.SetChildIndex(Me.SplitContainer1, 0)
            Me.Controls.SetChildIndex(Me.PanelTop, 0)
            Me.Controls.SetChildIndex(Me.PanelBottom, 0)
            Me.PanelBottom.ResumeLayout(False)
            Me.PanelBottom.PerformLayout()
            Me.SplitContainer1.Panel1.ResumeLayout(False)
            Me.SplitContainer1.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub
        Public WithEvents ImageList16 As System.Windows.Forms.ImageList
        Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
        Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
        Friend WithEvents ButtonSearch As System.Windows.Forms.Button
        Friend WithEvents TextBoxSearch As System.Windows.Forms.TextBox
    End Class


End Namespace
