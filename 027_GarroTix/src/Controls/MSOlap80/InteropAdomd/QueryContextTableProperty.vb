' Declares the designer-generated half of a Windows Forms user control that also implements
' ILocalization, along with its disposal logic. It holds the child controls as WithEvents fields:
' a tool strip with drop-down menu items and buttons, a tree view, captioned panels, and editors
' for colour, font, alignment, border and text trimming. It also holds font and colour dialogs, an
' image list, a PropertyChanged event, and private state for a grid-style object, a first-pass
' flag, a font and the language and culture. All of these fields start as Nothing, False or zero
' until they are assigned.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.Constants

Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class QueryContextTableProperty
    Inherits System.Windows.Forms.UserControl
    Implements ILocalization

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes MyBase.Dispose run even if disposing the component container
        ' throws, so the control's own handle and children are still released.
        Try
            ' When disposing is False the call comes from the finalizer, and managed objects are
            ' left alone. The container can also be Nothing if no component was registered in it.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring the fields WithEvents lets Handles clauses bind to these controls' events. If a
    ''' field is assigned a new instance, the handlers move to the new object. Friend limits access
    ''' to this assembly.
    ''' </summary>
    Friend WithEvents ToolStripGeneral As System.Windows.Forms.ToolStrip
    Friend WithEvents TSOptions As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents LabelDefault As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LabelSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LabelLoad As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LabelImportLocal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LabelImportMaster As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LabelApplyHeader As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LabelResetHeader As System.Windows.Forms.ToolStripButton
    Friend WithEvents PanelLeft As System.Windows.Forms.Panel
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents PanelRight As System.Windows.Forms.Panel
    Friend WithEvents GBAvailableStyles As GarroTix.Controls.ControlBase.CydalioCaptionBar
    Friend WithEvents GBSelectedStyle As GarroTix.Controls.ControlBase.CydalioCaptionBar
    Friend WithEvents TreeViewControl As System.Windows.Forms.TreeView
    Friend WithEvents LabelSelectBorderColorHeader As System.Windows.Forms.Button
    Friend WithEvents LabelSelectForeColorHeader As System.Windows.Forms.Button
    Friend WithEvents LabelSelectbackColorHeader As System.Windows.Forms.Button
    Friend WithEvents LabelSelectFontHeader As System.Windows.Forms.Button
    Friend WithEvents LabelPreviewHeader As System.Windows.Forms.Label
    Friend WithEvents cboTextAlign As System.Windows.Forms.ComboBox
    Friend WithEvents LabelTextAlign As System.Windows.Forms.Label
    Friend WithEvents LabelBorderColor As System.Windows.Forms.Label
    Friend WithEvents LabelPreview As System.Windows.Forms.Label
    Friend WithEvents LabelForeColor As System.Windows.Forms.Label
    Friend WithEvents LabelBackColor As System.Windows.Forms.Label
    Friend WithEvents LabelFont As System.Windows.Forms.Label
    Friend WithEvents DialogSelectFont As System.Windows.Forms.FontDialog
    Friend WithEvents DialogSelectColor As System.Windows.Forms.ColorDialog
    ''' <summary>
    ''' This image list is Public, unlike the other controls, so code outside the assembly can read
    ''' or replace it. Replacing it rebinds any Handles clauses to the new list.
    ''' </summary>
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents pnlBorder As System.Windows.Forms.Panel
    Friend WithEvents lblBorderWidth As System.Windows.Forms.Label
    Friend WithEvents cmbBorderDirection As System.Windows.Forms.ComboBox
    Friend WithEvents lblBorderDirection As System.Windows.Forms.Label
    Friend WithEvents cmbBorderStyle As System.Windows.Forms.ComboBox
    Friend WithEvents lblBorderStyle As System.Windows.Forms.Label
    Friend WithEvents numBorderWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pnlHeaderText As System.Windows.Forms.Panel
    Friend WithEvents numTrimChars As System.Windows.Forms.NumericUpDown
    Friend WithEvents RBShowFirst As System.Windows.Forms.RadioButton
    Friend WithEvents RBShowAllText As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents pnlFont As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblFont As System.Windows.Forms.Label
    Friend WithEvents cmbTextEffect As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbTextDirection As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbPaste As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmbTextTrimming As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents pnlHeaderTextAndBorder As System.Windows.Forms.Panel
    Friend WithEvents pnlHeaderTextContainer As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    ''' <summary>
    ''' These three fields are typed as Label despite their names, so only Label members are
    ''' available through them.
    ''' </summary>
    Friend WithEvents TextBoxBorderColorHeader As System.Windows.Forms.Label
    Friend WithEvents TextBoxForeColorHeader As System.Windows.Forms.Label
    Friend WithEvents TextBoxBackColorHeader As System.Windows.Forms.Label

#Region "Declarations"

    ''' <summary>
    ''' RaiseEvent on this event does nothing when no handler is attached. Handlers must match the
    ''' PropertyChangeHandler delegate signature.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangeHandler

    ''' <summary>
    ''' Both this field and gridSyle hold a QueryContext.IQueryGridSyle reference and stay Nothing
    ''' until assigned, so code must check for Nothing before calling members on them.
    ''' </summary>
    Private mvarIQueryGridSyle As QueryContext.IQueryGridSyle
    ''' <summary>
    ''' This flag defaults to False, so any logic keyed on it sees False until it is set explicitly.
    ''' </summary>
    Private mvarFirstPass As Boolean
    ''' <summary>
    ''' This Integer defaults to zero until assigned.
    ''' </summary>
    Private newPropertyValue As Integer
    Private gridSyle As QueryContext.IQueryGridSyle

#End Region

#Region "Methods"

    ''' <summary>
    ''' These fields are Protected, so derived controls can read and set the language and culture.
    ''' mvarCulture stays Nothing until assigned.
    ''' </summary>
    Protected mvarSelectedLanguage As LanguageEnum
    Protected mvarCulture As System.Globalization.CultureInfo

#End Region

    ''' <summary>
    ''' This font reference defaults to Nothing, so it must be checked before its members are used.
    ''' </summary>
    Private selectedFont As Drawing.Font
End Class
End Namespace
