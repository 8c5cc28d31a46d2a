' Holds the designer-side declarations for a report view that draws query results as a chart. It
' declares the menu items and the chart style settings, kept as protected fields, that the rest of
' the class works with. InitializeComponent creates a panel holding a 2D chart docked to its left,
' plus a 3D chart and a splitter. It sets their colours, Tahoma fonts and sizes, and loads each
' chart's stored settings from the class's resource file. Dispose clears the graph before
' disposing the designer container and then passes control to the base class.
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common.Errors
Imports GarroTix.Common.Tooltips
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Controls.MSOlap80.InteropAdomd

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Public Class CubePlayerStaticReportGraph2DSource
        Inherits CubePlayerStaticReportBaseSource
        Implements IQueryGraph2DStyle

        ''' <summary>
        ''' Uses the change-handler delegate declared by the base source class, so listeners share
        ''' one signature across report sources.
        ''' </summary>
        Public Event PropertyChanged As CubePlayerStaticReportBaseSource.PropertyChangeHandler
        ''' <summary>
        ''' Declaring these items WithEvents lets Handles clauses in this class bind to their
        ''' events. InitializeComponent creates none of them, so each stays Nothing until assigned.
        ''' </summary>
        Protected WithEvents menuGraphType As ToolStripMenuItem
        Protected WithEvents menuSelectedMeasure As ToolStripMenuItem

        Protected WithEvents menuGraphStyle As ToolStripMenuItem
        Protected WithEvents menuGraphStyleVisualStyle As ToolStripMenuItem
        Protected WithEvents menuGraphStyleBackground As ToolStripMenuItem
        Protected WithEvents menuGraphStyleLabelAngle As ToolStripMenuItem
        Protected WithEvents menuGraphStyleLabelAngle_000 As ToolStripMenuItem
        Protected WithEvents menuGraphStyleLabelAngle_090 As ToolStripMenuItem
        Protected WithEvents menuGraphStyleLabelAngle_180 As ToolStripMenuItem
        Protected WithEvents menuGraphStyleLabelAngle_270 As ToolStripMenuItem
        Protected WithEvents menuGraphStyleLabelAngle_Reset As ToolStripMenuItem

        Protected WithEvents menuGraphStylePointSize As ToolStripMenuItem
        Protected WithEvents menuGraphStyleLineThicknes As ToolStripMenuItem

        Protected WithEvents menuGraphTypeBar As System.Windows.Forms.ToolStripMenuItem
        Protected WithEvents menuGraphTypeBubble As System.Windows.Forms.ToolStripMenuItem
        Protected WithEvents menuGraphTypeStackedbar As System.Windows.Forms.ToolStripMenuItem
        Protected WithEvents menuGraphTypePie As System.Windows.Forms.ToolStripMenuItem
        Protected WithEvents menuGraphTypeLine As System.Windows.Forms.ToolStripMenuItem

        'Graph Style Variables
        Protected mvarGraphType As Chart2DTypeEnum
        ''' <summary>
        ''' Chart style settings are kept as plain protected fields, so derived classes can read and
        ''' set them directly.
        ''' </summary>
        Protected mvarShowLegend As Boolean
        Protected mvarShowLabels As Boolean
        Protected mvarShowLabelsX As Boolean
        Protected mvarShowLabelsY As Boolean
        Protected mvarShowInverted As Boolean
        Protected mvarShowOutline As Boolean
        Protected mvarShowStacked As Boolean
        Protected mvarDrawGradient As Boolean
        Protected mvarDrawHatched As Boolean
        Protected mvarGridLinesAxisX As Boolean
        Protected mvarGridLinesAxisY As Boolean
        Protected mvarAxisXReversed As Boolean
        Protected mvarAxisXVisible As Boolean
        Protected mvarAxisYReversed As Boolean
        Protected mvarAxisYVisible As Boolean
        Protected mvarShow3D As Boolean
        Protected mvarShow3DDepth As Integer
        Protected mvarShow3DElevation As Integer
        Protected mvarShow3DRotation As Integer
        Protected mvarOffset As Integer
        ''' <summary>
        ''' Shading is typed with the 2D chart library's ShadingEnum, not the 3D library's type.
        ''' </summary>
        Protected mvarShow3DShading As C1.Win.C1Chart.ShadingEnum
        Protected mvarClusterOverlap As Integer
        Protected mvarClusterWidth As Integer

        Protected mvarLastMeasure As String

        Protected mvarQueryGraphColorSchema As QueryGraphColorSchema
        Protected mvarIQueryGraphStyle As IQueryGraphStyle
        Protected mvarShowPointValues As Boolean

        Private mvarTableSource As CubePlayerStaticReportTableSource

        ''' <summary>
        ''' Fields tied to the 3D chart: a tooltip helper and the row and column last recorded for
        ''' the mouse.
        ''' </summary>
        Private mvarChart3DTooltips As GarroTix.Common.Tooltips
        Private mvarGraph3DMouseRow As Integer
        Private mvarGraph3DMouseColumn As Integer

        Private mvarGrid As C1.Win.C1FlexGrid.C1FlexGrid
        Private mvarIQueryGraph2DStyle As IQueryGraph2DStyle

        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Any exception during cleanup is caught and discarded. The Finally block still runs
            ' base disposal, so a failing clear cannot stop the control from being disposed.
            Try

                If disposing Then

                    ' ClearGraph is called only while the 2D chart field is set, so an instance
                    ' whose chart was never created skips it.
                    If GraphControl IsNot Nothing Then
                        Me.ClearGraph()
                    End If


                    ' InitializeComponent never assigns components, so this check keeps the call
                    ' from running on Nothing.
                    If components IsNot Nothing Then
                        components.Dispose()
                    End If
                End If

            Catch ex As Exception
            Finally
                ' Runs for both the disposing and finalizer paths, so the base class always gets
                ' to release its own resources.
                MyBase.Dispose(disposing)
            End Try
        End Sub

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        Private components As System.ComponentModel.IContainer

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CubePlayerStaticReportGraph2DSource))
            Me.Panel1 = New System.Windows.Forms.Panel
            Me.GraphControl = New C1.Win.C1Chart.C1Chart
            Me.GraphControl3D = New C1.Win.C1Chart3D.C1Chart3D
            Me.Splitter1 = New System.Windows.Forms.Splitter
            Me.Panel1.SuspendLayout()
            CType(Me.GraphControl, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.GraphControl3D, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'SHTitle
            '
            Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 232, 21)
            '
            'Panel1
            '
            Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
            Me.Panel1.Controls.Add(Me.GraphControl)
            Me.Panel1.Location = New System.Drawing.Point(3, 34)
            Me.Panel1.Name = "Panel1"
            Me.Panel1.Size = New System.Drawing.Size(209, 194)
            Me.Panel1.TabIndex = 20
            '
            'GraphControl
            '
            Me.GraphControl.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
            Me.GraphControl.Dock = System.Windows.Forms.DockStyle.Left
            Me.GraphControl.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
            Me.GraphControl.Location = New System.Drawing.Point(0, 0)
            Me.GraphControl.Name = "GraphControl"
            Me.GraphControl.PropBag = resources.GetString("GraphControl.PropBag")
            Me.GraphControl.Size = New System.Drawing.Size(108, 194)
            Me.GraphControl.TabIndex = 21
            '
            'GraphControl3D
            '
            Me.GraphControl3D.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
            Me.GraphControl3D.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
            Me.GraphControl3D.Location = New System.Drawing.Point(123, 38)
            Me.GraphControl3D.Name = "GraphControl3D"
            Me.GraphControl3D.PropBag = resources.GetString("GraphControl3D.PropBag")
            Me.GraphControl3D.Size = New System.Drawing.Size(102, 131)
            Me.GraphControl3D.TabIndex = 26
            '
            'Splitter1
            '
            Me.Splitter1.BackColor = System.Drawing.Color.SteelBlue
            Me.Splitter1.Location = New System.Drawing.Point(97, 0)
            Me.Splitter1.Name = "Splitter1"
            Me.Splitter1.Size = New System.Drawing.Size(4, 194)
            Me.Splitter1.TabIndex = 29
            Me.Splitter1.TabStop = False
            '
            'CubePlayerStaticReportGraph2DSource
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.Panel1)
            Me.Name = "CubePlayerStaticReportGraph2DSource"
            Me.Size = New System.Drawing.Size(234, 241)
            Me.Panel1.ResumeLayout(False)
            CType(Me.GraphControl, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.GraphControl3D, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub
        ''' <summary>
        ''' Panel1 is the only control this InitializeComponent adds to the user control. It hosts
        ''' the 2D chart.
        ''' </summary>
        Friend WithEvents Panel1 As System.Windows.Forms.Panel
        Protected Friend WithEvents GraphControl As C1.Win.C1Chart.C1Chart
        ''' <summary>
        ''' Loads its own settings from the resource file, separately from the 2D chart.
        ''' </summary>
        Protected Friend WithEvents GraphControl3D As C1.Win.C1Chart3D.C1Chart3D
        Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    End Class
End Namespace
