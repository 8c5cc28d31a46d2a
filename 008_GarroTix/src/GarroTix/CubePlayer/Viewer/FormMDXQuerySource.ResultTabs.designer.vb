Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.SharedUI
Imports GarroTix.DockingManager
Imports System.Windows.Forms
Imports GarroTix.Controls.ControlBase
Imports C1.Win.C1FlexGrid

Namespace GarroTix.CubePlayer.Viewer
    Partial Class FormMDXQuerySource
        Inherits DockContent
        Implements GarroTix.Utility.Documents.ISavableDocument

        Friend WithEvents MenuTabEdit As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuTabNewWindow As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuTabZoom As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents tabResults As System.Windows.Forms.TabControl
        Friend WithEvents tpErrors As System.Windows.Forms.TabPage
        Friend WithEvents PanelErrors As System.Windows.Forms.Panel
        Protected Friend WithEvents lvErrors As System.Windows.Forms.ListView
        Friend WithEvents CHName As System.Windows.Forms.ColumnHeader
        Friend WithEvents CHRow As System.Windows.Forms.ColumnHeader
        Friend WithEvents CHColumn As System.Windows.Forms.ColumnHeader
        Friend WithEvents CHType As System.Windows.Forms.ColumnHeader

        Friend WithEvents MenuTabExportExcel As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents MeuTabInfo As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents CloseAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator

        Friend WithEvents mvarTabDimensionBrowser As SuperTabStandard
        Private WithEvents mvarStandardDimensionSource As CalculatedDimensionSource
        Private WithEvents mvarTimeDimensionSource As CalculatedDimensionSource
        Private WithEvents mvarMeasureDimensionSource As CalculatedDimensionSource
        Private WithEvents mvarNamedSetDimensionSource As CalculatedDimensionSource

        Friend WithEvents MenuUndo As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuRedo As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuCut As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuCopy As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuPaste As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuSelectAll As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuFind As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuGoto As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuFont As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuCreate As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuCreateSet As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuCreateMember As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuCreateNamedSet As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuCreateInnerQuery As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuInsert As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuInsertWithMember As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuInsertWithSet As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuInsertMdxFunction As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuInsertFormat As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuOptimize As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuComment As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuFolding As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuSplit As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuCheckSyntax As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mvarFindReplaceMDXEditor As FindReplaceMDXEditor

    End Class
End Namespace
