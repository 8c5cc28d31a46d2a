Imports GarroTix.Controls.MSOlap80
Namespace Dialogs.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogMemberProperties
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    'Form remplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ListViewControl = New System.Windows.Forms.ListView
        Me.CHPropertyName = New System.Windows.Forms.ColumnHeader
        Me.CHPropertyValue = New System.Windows.Forms.ColumnHeader
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.ButtonShowAll = New System.Windows.Forms.Button
        Me.ChkCreateMeasure = New System.Windows.Forms.CheckBox
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.PanelText = ""
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.ChkCreateMeasure)
        Me.PanelBottom.Controls.Add(Me.ButtonShowAll)
        Me.PanelBottom.Location = New System.Drawing.Point(0, 334)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonShowAll, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ChkCreateMeasure, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonCancel, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonOk, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonHelp, 0)
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Visible = False
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(447, 11)
        Me.ButtonCancel.Visible = False
        '
        'ButtonOk
        '
        Me.ButtonOk.Enabled = True
        Me.ButtonOk.Location = New System.Drawing.Point(394, 7)
        '
        'ListViewControl
        '
        Me.ListViewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListViewControl.CheckBoxes = True
        Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHPropertyName, Me.CHPropertyValue})
        Me.ListViewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewControl.FullRowSelect = True
        Me.ListViewControl.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListViewControl.Location = New System.Drawing.Point(0, 50)
        Me.ListViewControl.MultiSelect = False
        Me.ListViewControl.Name = "ListViewControl"
        Me.ListViewControl.Size = New System.Drawing.Size(492, 284)
        Me.ListViewControl.TabIndex = 9
        Me.ListViewControl.UseCompatibleStateImageBehavior = False
        Me.ListViewControl.View = System.Windows.Forms.View.Details
        '
        'CHPropertyName
        '
        Me.CHPropertyName.Text = "Name"
        Me.CHPropertyName.Width = 200
        '
        'CHPropertyValue
        '
        Me.CHPropertyValue.Text = "Value"
        Me.CHPropertyValue.Width = 290
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageList16Olap
        '
        Me.ImageList16Olap.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16Olap.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16Olap.TransparentColor = System.Drawing.Color.Transparent
        '
        'ButtonShowAll
        '
        Me.ButtonShowAll.Location = New System.Drawing.Point(5, 7)
        Me.ButtonShowAll.Name = "ButtonShowAll"
        Me.ButtonShowAll.Size = New System.Drawing.Size(150, 26)
        Me.ButtonShowAll.TabIndex = 3
        Me.ButtonShowAll.Text = "Show All Proprties"
        Me.ButtonShowAll.UseVisualStyleBackColor = True
        '
        'ChkCreateMeasure
        '
        Me.ChkCreateMeasure.AutoSize = True
        Me.ChkCreateMeasure.Enabled = False
        Me.ChkCreateMeasure.Location = New System.Drawing.Point(168, 13)
        Me.ChkCreateMeasure.Name = "ChkCreateMeasure"
        Me.ChkCreateMeasure.Size = New System.Drawing.Size(103, 17)
        Me.ChkCreateMeasure.TabIndex = 4
        Me.ChkCreateMeasure.Text = "Create Measure"
        Me.ChkCreateMeasure.UseVisualStyleBackColor = True
        Me.ChkCreateMeasure.Visible = False
        '
        'DialogMemberProperties
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(492, 374)
        Me.Controls.Add(Me.ListViewControl)
        Me.Name = "DialogMemberProperties"
        Me.Text = "Properties"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.ListViewControl, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelBottom.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ListViewControl As System.Windows.Forms.ListView
    Friend WithEvents CHPropertyName As System.Windows.Forms.ColumnHeader
    Friend WithEvents CHPropertyValue As System.Windows.Forms.ColumnHeader
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents ButtonShowAll As System.Windows.Forms.Button
    Friend WithEvents ChkCreateMeasure As System.Windows.Forms.CheckBox

End Class
End Namespace
