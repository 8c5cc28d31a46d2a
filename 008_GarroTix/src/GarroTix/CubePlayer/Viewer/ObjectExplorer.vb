' A tree-view panel, derived from BaseHeaderTreeView, that carries a context menu of item, project
' and solution commands and can find the docked editor already open for a query item. The
' constructor runs the designer layout first, then sets the first-pass flag and attaches a tooltip
' to the tree control. GetEditorDocument scans the main form's docking-manager documents and
' matches their QueryEditor tags by ObjectID. The menu items are declared WithEvents so that
' Handles clauses can bind to them.
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ObjectExplorer
    Inherits BaseHeaderTreeView

    Protected mvarFindNode As TreeNode
    Protected mvarFirstPass As Boolean

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        mvarFirstPass = True

        ' Reading Handle creates the tree control's native window if it does not exist yet, so
        ' this runs only after InitializeComponent has configured that control.
        Me.mvarTooltip = New Common.Tooltips(Me.TreeViewControl.Handle.ToInt32(), "", True, 1000, True, Color.WhiteSmoke, Color.Black)
    End Sub

    Public prijašnjiOdabrani As System.Windows.Forms.TreeNode
    ''' <summary>
    ''' Returns the first docked document whose Tag is a QueryEditor with the same ObjectID as
    ''' MyItem, or Nothing when none matches; MyItem is never reassigned despite being ByRef.
    ''' </summary>
    Protected Friend Overridable Function GetEditorDocument(ByRef MyItem As QueryEditor) As DockingManager.DockContent
        ' With no open documents there is nothing to scan, so the search ends at once.
        If FormMain.MainForm.DockingManager.DocumentsCount <= 0 Then
            Return Nothing
        End If
        Dim mCurrDoc As DockingManager.DockContent
        For Each mCurrDoc In FormMain.MainForm.DockingManager.Documents
            Dim currID As String = ""
            ' Documents tagged with anything other than a QueryEditor keep currID as an empty
            ' string rather than throwing on the cast.
            If TypeOf mCurrDoc.Tag Is QueryEditor Then
                currID = CType(mCurrDoc.Tag, QueryEditor).ObjectID
            End If
            If MyItem.ObjectID.Equals(currID) Then
                Return mCurrDoc
            End If
        Next
        Return Nothing
    End Function

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base class is disposed even if disposing the components
        ' container throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SuspendLayout()
        '
        'TreeViewControl
        '
        Me.TreeViewControl.Indent = 19
        Me.TreeViewControl.ItemHeight = 18
        Me.TreeViewControl.LineColor = System.Drawing.Color.Black
        Me.TreeViewControl.Location = New System.Drawing.Point(9, 11)
        Me.TreeViewControl.Size = New System.Drawing.Size(173, 252)
        '
        'PopupMenu
        '
        Me.PopupMenu.Name = "PopupMenu"
        Me.PopupMenu.Size = New System.Drawing.Size(61, 4)
        '
        'ObjectExplorer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "ObjectExplorer"
        Me.Controls.SetChildIndex(Me.TreeViewControl, 0)
        Me.ResumeLayout(False)

    End Sub

#Region "Popup Menu"

    ''' <summary>
    ''' Created with the components container, so the menu is disposed along with it in Dispose.
    ''' </summary>
    Protected Friend WithEvents PopupMenu As ContextMenuStrip

    Friend WithEvents MenuAdd As ToolStripMenuItem
    Friend WithEvents MenuClear As ToolStripMenuItem
    Friend WithEvents MenuNewProject As ToolStripMenuItem
    Friend WithEvents MenuNewSolution As ToolStripMenuItem
    Friend WithEvents MenuNewDesignerItem As ToolStripMenuItem
    Friend WithEvents MenuNewEditorItem As ToolStripMenuItem
    Friend WithEvents MenuNewQueryParameter As ToolStripMenuItem
    Friend WithEvents MenuClearInternalQueries As ToolStripMenuItem
    Friend WithEvents MenuClearParameters As ToolStripMenuItem
    Friend WithEvents MenuExistingSolution As ToolStripMenuItem
    Friend WithEvents MenuExistingProject As ToolStripMenuItem
    Friend WithEvents MenuNewExistingItem As ToolStripMenuItem
    Friend WithEvents MenuLoadItem As ToolStripMenuItem
    Friend WithEvents MenuExecuteItem As ToolStripMenuItem
    Friend WithEvents MenuExecuteWithParameters As ToolStripMenuItem
    Friend WithEvents MenuViewItem As ToolStripMenuItem
    Friend WithEvents MenuRefresh As ToolStripMenuItem
    Friend WithEvents MenuDelete As ToolStripMenuItem
    Friend WithEvents MenuDeleteNotOpened As ToolStripMenuItem
    Friend WithEvents MenuMoveUp As ToolStripMenuItem
    Friend WithEvents MenuMoveDown As ToolStripMenuItem
    Friend WithEvents MenuRename As ToolStripMenuItem
    Friend WithEvents MenuProperties As ToolStripMenuItem
    Friend WithEvents MenuRemove As ToolStripMenuItem
    Friend WithEvents MenuEdit As ToolStripMenuItem
    Friend WithEvents MenuEditWith As ToolStripMenuItem
    Friend WithEvents MenuCut As ToolStripMenuItem
    Friend WithEvents MenuCopy As ToolStripMenuItem
    Friend WithEvents MenuPaste As ToolStripMenuItem
    Friend WithEvents MenuSaveAs As ToolStripMenuItem
    Friend WithEvents MenuExport As ToolStripMenuItem

#End Region
End Class
End Namespace
