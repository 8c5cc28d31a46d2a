' Declares the controls and state of a popup dialog that lists query parameters in a grid, with
' tab pages for parameter details and an MDX command editor. The designer fields hold the grid,
' two MDX radio buttons, text boxes and labels for a parameter's description, data type, item
' type, current and default values and substitution mode, plus reset, change and replacement
' buttons and an element finder and editor. Dispose releases the grid, the element finder and
' editor, the MDX editor, the tab control and the data source before the base form disposes
' itself. The private fields keep the parameter collection, the default MDX text, selection,
' initialization and language state.
Imports System.Globalization
Imports GarroTix.Forms.FormBase
Imports GarroTix.Dialogs.MSOlap80
Imports GarroTix.ADOMD80.Common.MDX
Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Utility.Documents.Parameters
Imports GarroTix.Utility
Imports GarroTix.Controls.MSOlap80.InteropAdomd

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class DialogSelectQueryParameters2
    Inherits DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tabMain As GarroTix.Controls.ControlBase.SuperTabStandard
    Friend WithEvents tpParameters As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents tpMdxCommand As GarroTix.Controls.ControlBase.SuperTabPage
    Protected Friend WithEvents grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents RBDefaultMdx As System.Windows.Forms.RadioButton
    Friend WithEvents RBCurrentMdx As System.Windows.Forms.RadioButton
    Friend WithEvents MdxQueryEditor As GarroTix.Controls.MSOlap80.InteropAdomd.MdxQueryEditor
    Friend WithEvents binder As System.Windows.Forms.BindingSource
    Friend WithEvents tbMore As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents txtDataType As System.Windows.Forms.TextBox
    Friend WithEvents LabelParameterDataType As System.Windows.Forms.Label
    Friend WithEvents txtItemType As System.Windows.Forms.TextBox
    Friend WithEvents txtCurrentValue As System.Windows.Forms.TextBox
    Friend WithEvents LabelCurrentValue As System.Windows.Forms.Label
    Friend WithEvents txtSubstitutionMode As System.Windows.Forms.TextBox
    Friend WithEvents LabelItemType As System.Windows.Forms.Label
    Friend WithEvents txtDefaultValue As System.Windows.Forms.TextBox
    Friend WithEvents LabelDefaultValue As System.Windows.Forms.Label
    Friend WithEvents LabelSubstitutionMode As System.Windows.Forms.Label
    Friend WithEvents btnReset As CubesPlayer.GlassButton
    Friend WithEvents btnChange As CubesPlayer.GlassButton
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents pnlReplacement As System.Windows.Forms.Panel
    Public WithEvents elementFinder As GarroTix.WinForms.ElementFinder
    Friend WithEvents elementEditor As GarroTix.WinForms.ElementEditor
    Friend WithEvents btnReplacementDialog As Button
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes MyBase.Dispose run even when releasing one of the child controls
        ' throws, so the base form is still torn down.
        Try
            ' Child controls and the data source are released only when disposing is True; with
            ' disposing False only the base class runs.
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If

                grid.Clear()
                grid.Dispose()
                ' Each child is checked for Nothing and IsDisposed, then set to Nothing, so a
                ' second Dispose call skips it instead of disposing it twice.
                If Not elementFinder Is Nothing Then
                    If Not elementFinder.IsDisposed Then
                        elementFinder.Dispose()
                    End If
                    elementFinder = Nothing
                End If
                If Not elementEditor Is Nothing Then
                    If Not elementEditor.IsDisposed Then
                        elementEditor.Dispose()
                    End If
                    elementEditor = Nothing
                End If
                If Not MdxQueryEditor Is Nothing Then
                    If Not MdxQueryEditor.IsDisposed Then
                        MdxQueryEditor.Dispose()
                    End If
                    MdxQueryEditor = Nothing
                End If
                If Not tabMain Is Nothing Then
                    If Not tabMain.IsDisposed Then
                        tabMain.Dispose()
                    End If
                    tabMain = Nothing
                End If
                ' The data source is emptied with Clear rather than disposed, and dropping the
                ' reference lets a repeated Dispose pass over this step.
                If Not dataSource Is Nothing Then
                    dataSource.Clear()
                    dataSource = Nothing
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#End Region

#Region " Properties and Global variables "

    ''' <summary>
    ''' Parameter collection and default MDX text the dialog's controls work on.
    ''' </summary>
    Private mvarQueryParameters As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameters
    Private mvarDefaultMdx As String

    ''' <summary>
    ''' Selection and progress state: the last selected level, the last processed parameter, whether
    ''' initialization has finished and the selected parameter name.
    ''' </summary>
    Private lastSelectedLevel As String
    Private zadnjiProcesiraniParametar As String
    Private initDone As Boolean

    ''' <summary>
    ''' Language and culture values kept alongside the ILocalization implementation declared on the
    ''' class.
    ''' </summary>
    Private mvarSelectedLanguage As LanguageEnum
    Private mvarCulture As CultureInfo

    Private showMdxTab As Boolean

    Private selectedParamName As String

    ''' <summary>
    ''' Fixed English message text; as a constant it does not follow the selected language or
    ''' culture.
    ''' </summary>
    Private Const ErrorMessage_NoConnectionForGetCaption As String = "Error during connection. Can not obtain Caption."
    Private Const MaxCaptions As Integer = 20

#End Region

End Class
