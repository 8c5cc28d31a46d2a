' Makes a cube player table source usable wherever the grid-style query interface is expected, and
' declares event-bound fields for a query table result and a set of context menu items.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap.Interop
Imports C1.Win.C1FlexGrid


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

    ''' <summary>
    ''' Callers working through the interface always receive the GridQueryResults_MULTI grid; the
    ''' property is read-only, so the grid cannot be swapped from outside.
    ''' </summary>
    Public ReadOnly Property GridQueryResults() As C1.Win.C1FlexGrid.C1FlexGrid Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle.GridQueryResults
        Get
            Return GridQueryResults_MULTI
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents, so any Handles clauses follow whichever instance is assigned here.
    ''' </summary>
    Protected WithEvents mvarmvarQueryTableResult As QueryTableResult


    ''' <summary>
    ''' These menu items are Protected and WithEvents, so derived classes can reach them and their
    ''' events can be handled.
    ''' </summary>
    Protected WithEvents MenuExceptions As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents MenuPasteMember As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents MenuOrder As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents MenuReplaceDimension As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents MenuReplaceDimensionOnly As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents MenuPushDimensionToFilter As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents MenuMoveToAnotherAxis As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents MenuHandleNONEMPTY As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents MenuCellProperties As System.Windows.Forms.ToolStripMenuItem


End Class
End Namespace
