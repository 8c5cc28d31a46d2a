' Designer-side half of a ribbon-styled dialog form. It releases the designer's component
' container when the form is disposed, and it declares the child controls: check boxes, list views
' with column headers, tree views, panels, a folder button and two custom panels. The controls are
' declared WithEvents so that Handles clauses can attach to their events. Its own state is two
' Boolean flags and two string constants.
Imports GarroTix.Orion.Core.Utility
Imports GarroTix.Orion
Imports GarroTix.Orion.Core

Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class DialogPopupChangeConnection
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ' *************************************************************************************
    ' -- MODULE STRUCTURE --
    ' 1 class variables
    ' 2 properties
    ' 3 constructors
    ' 4 sub/function members (Public, Friend, Private)
    ' 5 events
    ' *************************************************************************************

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed resources are released only on an explicit Dispose. When disposing is False, the
        ' call comes from the finalizer, where other managed objects may already be gone. The
        ' Nothing check covers a form whose designer never created the container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs on every path, so the form's handle and its controls are released
        ' even when there is no container.
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers bind to these controls through Handles clauses, and rebinds them
    ''' automatically whenever a field is reassigned.
    ''' </summary>
    Friend WithEvents CheckAllStaticReports As System.Windows.Forms.CheckBox
    Friend WithEvents ListViewDashboards As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ListViewDynamicDocuments As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ListViewStaticReports As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents CheckAllLocal As System.Windows.Forms.CheckBox
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents CheckAllSelected As System.Windows.Forms.CheckBox
    Friend WithEvents TreeViewLocal As System.Windows.Forms.TreeView
    Friend WithEvents TreeViewSelected As System.Windows.Forms.TreeView
    Friend WithEvents CheckBoxABCAnalysis As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxUserdefined As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonSelectFolder As System.Windows.Forms.Button
    Friend WithEvents CheckBoxIncludeSubDirectories As System.Windows.Forms.CheckBox
    Friend WithEvents SmartPanelABCAnalysis As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents CheckAllABCAnalysis As System.Windows.Forms.CheckBox
    Friend WithEvents SPVABCAnalysis As GarroTix.Controls.ControlBase.SuperPanelView
    Friend WithEvents TreeViewABC As System.Windows.Forms.TreeView

#Region "1 class variables"
    ''' <summary>
    ''' Both Boolean fields start as False, since Visual Basic initializes fields to their type's
    ''' default value.
    ''' </summary>
    Private mvarDialogOk As Boolean
    Private Const DUMMY_NODE_CAPTION As String = "_Dummy_node_"
    Private Const DEFAULT_INSTANCE As String = "(default)"
    Private mvarIsNodeChecked As Boolean
#End Region

#Region "2 properties"
#End Region

#Region "3 constructors"
#End Region

#Region "4 sub/function members (Public, Friend, Private)"
#End Region

#Region "5 events"
#End Region

End Class
End Namespace
