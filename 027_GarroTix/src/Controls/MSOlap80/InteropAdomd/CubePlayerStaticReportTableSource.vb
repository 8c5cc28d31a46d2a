' Designer half of a WinForms user control built on CubePlayerStaticReportBaseSource that shows
' query results in a multi-select flex grid. The grid lives in the GridQueryResults_MULTI field,
' and the read-only GridQueryResults property returns that same instance as a C1FlexGrid. Dispose
' empties the grid's rows and styles, then disposes the grid and clears the field. Base disposal
' always runs last. The fields hold the table menu items, a member finder dialog, query result and
' hierarchy state, and a tooltip.
#Region "Imports"

Imports System.ComponentModel

Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Common.AlphaImageList
Imports GarroTix.WinForms
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.CP3.Expressions

#End Region

Namespace Controls.MSOlap80.InteropAdomd


    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Public Class CubePlayerStaticReportTableSource
        Inherits CubePlayerStaticReportBaseSource


        ''' <summary>
        ''' Designer component container; it is disposed only when disposing is True and it was
        ''' created.
        ''' </summary>
        Private components As System.ComponentModel.IContainer

        <DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)

            ' The outer Try lets the Finally block reach MyBase.Dispose even when cleanup throws;
            ' any exceptions are swallowed.
            Try
                If disposing Then
                    ' GridQueryResults returns GridQueryResults_MULTI, so this check guards the
                    ' same grid that is disposed below.
                    If Not GridQueryResults Is Nothing Then
                        Try
                            GridHelperClass.ClearGrid(GridQueryResults)
                            GridHelperClass.ClearGridStyles(GridQueryResults)
                            GridQueryResults_MULTI.Styles.Highlight.Clear(StyleElementFlags.All)
                            GridQueryResults_MULTI.Styles.EmptyArea.BackColor = System.Drawing.SystemColors.ControlLight
                            GridQueryResults_MULTI.Dispose()
                            ' Once the field is Nothing, GridQueryResults also returns Nothing, so
                            ' a repeated Dispose(True) skips this grid block.
                            GridQueryResults_MULTI = Nothing
                        Catch ex As Exception
                            'Do nothing
                        End Try
                    End If

                    If Not components Is Nothing Then
                        components.Dispose()
                    End If
                End If
            Catch ex As Exception
                'Do nothing
            Finally
                ' Runs whether cleanup succeeded or failed, so base disposal is never skipped.
                MyBase.Dispose(disposing)
            End Try

        End Sub

#Region "Windows Form Designer generated code"

        <DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CubePlayerStaticReportTableSource))
            Me.GridQueryResults_MULTI = New GarroTix.WinForms.MultiSelectFlexGrid
            CType(Me.GridQueryResults, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'GridQueryResults
            '
            Me.GridQueryResults.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
            Me.GridQueryResults.AllowEditing = False
            Me.GridQueryResults.AllowFiltering = True
            Me.GridQueryResults.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
            Me.GridQueryResults.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
            Me.GridQueryResults.ColumnInfo = "0,0,0,0,0,90,Columns:"
            Me.GridQueryResults.Location = New System.Drawing.Point(14, 36)
            Me.GridQueryResults.Name = "GridQueryResults"
            Me.GridQueryResults.Rows.Count = 0
            Me.GridQueryResults.Rows.DefaultSize = 18
            Me.GridQueryResults.Rows.Fixed = 0
            Me.GridQueryResults.ShowSort = False
            Me.GridQueryResults.Size = New System.Drawing.Size(200, 184)
            Me.GridQueryResults.StyleInfo = resources.GetString("GridQueryResults.StyleInfo")
            Me.GridQueryResults.TabIndex = 17
            '
            'CubePlyerStaticReportTableSource
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.GridQueryResults)
            Me.Name = "CubePlyerStaticReportTableSource"
            Me.Size = New System.Drawing.Size(228, 231)
            CType(Me.GridQueryResults, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub
        ''' <summary>
        ''' Declared WithEvents so Handles clauses can bind to the grid's events; it is the backing
        ''' store for GridQueryResults.
        ''' </summary>
        Protected Friend WithEvents GridQueryResults_MULTI As GarroTix.WinForms.MultiSelectFlexGrid
        Public ReadOnly Property GridQueryResults() As C1FlexGrid
            Get
                Return Me.GridQueryResults_MULTI
            End Get
        End Property

#End Region

        Public Event PropertyChanged As PropertyChangeHandler

        ''' <summary>
        ''' WithEvents lets handlers attach to each menu item through Handles clauses; Protected
        ''' gives derived controls access.
        ''' </summary>
        Protected WithEvents menuTableDisplay As ToolStripMenuItem
        Protected WithEvents menuTableResultsDisplay As ToolStripMenuItem
        Protected WithEvents menuTableConnect As ToolStripMenuItem
        Protected WithEvents menuTableDisplaySimple As ToolStripMenuItem
        Protected WithEvents menuTableDisplayPartial As ToolStripMenuItem
        Protected WithEvents menuTableDisplayFull As ToolStripMenuItem
        Protected WithEvents menuTableResultsDisplayQueryResults As ToolStripMenuItem
        Protected WithEvents menuTableResultsDisplaySums As ToolStripMenuItem
        Protected WithEvents menuTableResultsDisplaySumsRight As ToolStripMenuItem
        Protected WithEvents menuTableResultsDisplaySumsBottom As ToolStripMenuItem
        Protected WithEvents menuTableResultsDisplaySumsBoth As ToolStripMenuItem
        Protected WithEvents menuTableResultsDisplayPercentSet As ToolStripMenuItem
        Protected WithEvents menuTableResultsDisplayPercentSeries As ToolStripMenuItem
        Protected WithEvents menuTableResultsDisplayMaxMin As ToolStripMenuItem

        Public finder As DialogFindMemberAtTable
        Private ggrid As C1FlexGrid
        Private qtr As QueryStaticResult
        Private menuHierarchy As QueryStaticReportHierarchy
        Private menuFastMember As QueryStaticReportMember
        Private _tip As ToolTip

    End Class


End Namespace
