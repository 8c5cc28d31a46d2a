Imports GarroTix.Controls.ControlBase
Imports C1.Win.C1Input
Imports GarroTix.Controls

Namespace GarroTix.CubePlayer.Viewer
Partial Class DialogPopupChangeConnection
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents PanelTop As GarroTix.Controls.ControlBase.SuperPanelView
    Friend WithEvents tabMain As GarroTix.Controls.ControlBase.SuperTabStandard
    Friend WithEvents STPObject As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents GroupBoxReplace As System.Windows.Forms.GroupBox
    Friend WithEvents TextBoxReplaceDatabase As System.Windows.Forms.TextBox
    Friend WithEvents LabelReplaceDatabase As System.Windows.Forms.Label
    Friend WithEvents GroupBoxFind As System.Windows.Forms.GroupBox
    Friend WithEvents TextBoxFindServer As System.Windows.Forms.TextBox
    Friend WithEvents LabelFindServer As System.Windows.Forms.Label
    Friend WithEvents TextBoxReplaceCube As System.Windows.Forms.TextBox
    Friend WithEvents LabelReplaceCube As System.Windows.Forms.Label
    Friend WithEvents TextBoxReplaceServer As System.Windows.Forms.TextBox
    Friend WithEvents LabelReplaceServer As System.Windows.Forms.Label
    Friend WithEvents TextBoxFindCube As System.Windows.Forms.TextBox
    Friend WithEvents LabelFindCube As System.Windows.Forms.Label
    Friend WithEvents TextBoxFindDatabase As System.Windows.Forms.TextBox
    Friend WithEvents LabelFindDatabase As System.Windows.Forms.Label
    Friend WithEvents ButtonReplaceConnection As System.Windows.Forms.Button
    Friend WithEvents ButtonFindConnection As System.Windows.Forms.Button
    Friend WithEvents GroupBoxLookIn As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBoxLocalFiles As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxStaticReports As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDynamicDocuments As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDashboard As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxWorkspace As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxSelectedFolders As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonScan As System.Windows.Forms.Button
    Friend WithEvents ButtonBack As System.Windows.Forms.Button
    Friend WithEvents STPFindings As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents MainPanelGroup As GarroTix.Controls.SmartPanel.SmartPanelGrouper
    Friend WithEvents SmartPanelViewer1 As GarroTix.Controls.SmartPanel.SmartPanelViewer
    Friend WithEvents SmartPanelViewer2 As GarroTix.Controls.SmartPanel.SmartPanelViewer
    Friend WithEvents SmartPanelWorkspace As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents SmartPanelDashboard As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents SmartPanelDynDocuments As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents SmartPanelStaticReports As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents SmartPanelLocal As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents SmartPanelSelected As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents SPVWorkspace As GarroTix.Controls.ControlBase.SuperPanelView
    Friend WithEvents SPVDashboard As GarroTix.Controls.ControlBase.SuperPanelView
    Friend WithEvents SPVDynamicDocuments As GarroTix.Controls.ControlBase.SuperPanelView
    Friend WithEvents SPVStaticReports As GarroTix.Controls.ControlBase.SuperPanelView
    Friend WithEvents SPVLocal As GarroTix.Controls.ControlBase.SuperPanelView
    Friend WithEvents SPVSelectedFolders As GarroTix.Controls.ControlBase.SuperPanelView
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CheckAllWorkspace As System.Windows.Forms.CheckBox
    Friend WithEvents ListViewWorkspaces As System.Windows.Forms.ListView
    Friend WithEvents CHPropertyName As System.Windows.Forms.ColumnHeader
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents CheckAllDashboards As System.Windows.Forms.CheckBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents CheckAllDynamicDocuments As System.Windows.Forms.CheckBox
    Friend WithEvents Panel4 As System.Windows.Forms.Panel

End Class
End Namespace
