Option Strict On
Option Explicit On 

Imports System.ComponentModel

Namespace Forms.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormKPIResultSource
    Inherits GarroTix.DockingManager.DockContent

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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
        Me.components = New System.ComponentModel.Container()
        Me.MainPanelViewer = New GarroTix.Controls.SmartPanel.SmartPanelViewer()
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16KPI = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList32KPI = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.MainPanelViewer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainPanelViewer
        '
        Me.MainPanelViewer.ControlBottomOffset = 0
        Me.MainPanelViewer.ControlLeftOffset = 0
        Me.MainPanelViewer.ControlRightOffset = 0
        Me.MainPanelViewer.ControlTopOffset = 0
        Me.MainPanelViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanelViewer.DrawBorder = False
        Me.MainPanelViewer.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.MainPanelViewer.Location = New System.Drawing.Point(0, 0)
        Me.MainPanelViewer.Name = "MainPanelViewer"
        Me.MainPanelViewer.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Vertical
        Me.MainPanelViewer.PanelPercent = New Decimal(New Integer() {0, 0, 0, 0})
        Me.MainPanelViewer.Size = New System.Drawing.Size(279, 417)
        Me.MainPanelViewer.SplitterBackColor = System.Drawing.SystemColors.Highlight
        Me.MainPanelViewer.SplitterbarSize = 4
        Me.MainPanelViewer.TabIndex = 18
        '
        'ImageList16Olap
        '
        Me.ImageList16Olap.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16Olap.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16Olap.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageList16KPI
        '
        Me.ImageList16KPI.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16KPI.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16KPI.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageList32KPI
        '
        Me.ImageList32KPI.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList32KPI.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImageList32KPI.TransparentColor = System.Drawing.Color.Transparent
        '
        'FormKPIResultSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(279, 417)
        Me.Controls.Add(Me.MainPanelViewer)
        Me.Name = "FormKPIResultSource"
        Me.Text = "FormKPIResultSource"
        CType(Me.MainPanelViewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public Sub ResetLocalization() Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.ResetLocalization
    End Sub

    Protected Friend WithEvents MainPanelViewer As Controls.SmartPanel.SmartPanelViewer
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList

    Public Property SelectedLanguage() As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.SelectedLanguage
        Get
            Dim enumLanguage As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum

            Return enumLanguage
        End Get
        Set(ByVal value As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum)
        End Set
    End Property
    Public WithEvents ImageList16KPI As ImageList
    Public WithEvents ImageList32KPI As ImageList
End Class
End Namespace
