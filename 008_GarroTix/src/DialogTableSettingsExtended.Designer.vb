Partial Class DialogTableSettingsExtended
    Inherits C1.Win.C1Ribbon.C1RibbonForm
    
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    
    Friend WithEvents btnOk As System.Windows.Forms.Button
    
    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    
    Friend WithEvents gvColumnSizes As System.Windows.Forms.DataGridView
    
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    
    Friend WithEvents Label1 As System.Windows.Forms.Label
    
    Friend WithEvents Label2 As System.Windows.Forms.Label
    
    Friend WithEvents gvRowSizes As System.Windows.Forms.DataGridView
    
    Friend WithEvents ChkUseShortFormat As System.Windows.Forms.CheckBox
    
    Friend WithEvents ChkUseShortFormatNoZeros As System.Windows.Forms.CheckBox
    
    Friend WithEvents ChkUseNonFormatedValues As System.Windows.Forms.CheckBox
    
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    
    Friend WithEvents TableSettingsText As System.Windows.Forms.Label
    
    Friend WithEvents ChkOverrideCpSettings As System.Windows.Forms.CheckBox
    
    Friend WithEvents ChkNOrmalPlusSubTotal As System.Windows.Forms.CheckBox
    
    Friend WithEvents DialogSelectFont As System.Windows.Forms.FontDialog
    
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    
    Friend WithEvents DialogSelectColor As System.Windows.Forms.ColorDialog
    
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    
    Friend WithEvents gridColors As C1.Win.C1FlexGrid.C1FlexGridPrintable
    
    Friend WithEvents ButtonColors As System.Windows.Forms.Button
    
    Friend WithEvents ButtonClear As System.Windows.Forms.Button
    
    Friend WithEvents ButtonMoveDown As System.Windows.Forms.Button
    
    Friend WithEvents ButtonMoveUp As System.Windows.Forms.Button
    
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    
    Friend WithEvents ButtonRangeAnalysisClear As System.Windows.Forms.Button
    
    Friend WithEvents LabelRangeAnalysisClear As System.Windows.Forms.Label
    
    Friend WithEvents ChkbAddDimension As System.Windows.Forms.CheckBox
    
    Friend WithEvents ChkbPushToFilter As System.Windows.Forms.CheckBox
    
    Friend WithEvents ChkbFilter As System.Windows.Forms.CheckBox
    
    Friend WithEvents ChkbDrillUp As System.Windows.Forms.CheckBox
    
    Friend WithEvents ChkbDrillDown As System.Windows.Forms.CheckBox
    
    Friend WithEvents ChkbIsolate As System.Windows.Forms.CheckBox
    
    Friend WithEvents ChkbRemove As System.Windows.Forms.CheckBox
    
    Friend WithEvents ChkbRemoveDimension As System.Windows.Forms.CheckBox
    
    Friend WithEvents LabelSetRestrictions As System.Windows.Forms.Label
    
    Friend WithEvents ChkbMoveToAxis As System.Windows.Forms.CheckBox
    
    Friend WithEvents ChkbPushAndReplace As System.Windows.Forms.CheckBox
    
    Friend WithEvents ChkbCreateMeasure As System.Windows.Forms.CheckBox
    
    Friend WithEvents ChkbOrganizeMembers As System.Windows.Forms.CheckBox
    
    Friend WithEvents ChkbDrillThrough As System.Windows.Forms.CheckBox
    
    Friend WithEvents ChkbAddRemoveMembers As System.Windows.Forms.CheckBox
    
    Friend WithEvents ChkbReplaceDimension As System.Windows.Forms.CheckBox
    
    Friend WithEvents LabelNewP As System.Windows.Forms.Label
    
    Friend WithEvents TextBoxNewP As System.Windows.Forms.TextBox
    
    Friend WithEvents LabelP As System.Windows.Forms.Label
    
    Friend WithEvents TextBoxP As System.Windows.Forms.TextBox
    
    Friend WithEvents LabelConfirmP As System.Windows.Forms.Label
    
    Friend WithEvents TextBoxConfirmP As System.Windows.Forms.TextBox
    
    Friend WithEvents ButtonUnprotect As System.Windows.Forms.Button
    
    Friend WithEvents ButtonProtect As System.Windows.Forms.Button
    
    Friend WithEvents Label7 As System.Windows.Forms.Label
    
    Friend WithEvents Label6 As System.Windows.Forms.Label
    
    Friend WithEvents Label5 As System.Windows.Forms.Label
    
    Friend WithEvents Label4 As System.Windows.Forms.Label
    
    Friend WithEvents Label3 As System.Windows.Forms.Label
    
    Friend WithEvents Label12 As System.Windows.Forms.Label
    
    Friend WithEvents Label8 As System.Windows.Forms.Label
    
    Friend WithEvents ChkbShowMe As System.Windows.Forms.CheckBox
    
    Friend WithEvents ChkbHowMany As System.Windows.Forms.CheckBox
    
    Friend WithEvents ChkbAddFunction As System.Windows.Forms.CheckBox
    
    Friend WithEvents TabPage12 As System.Windows.Forms.TabPage
End Class
