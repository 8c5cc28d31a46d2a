' Declares the controls and fields of a dialog form for query parameters: a grid of parameters, an
' MDX query editor with a choice between default and current MDX, and text boxes showing a
' parameter's data type, item type, current and default values, substitution mode and description.
' Fields hold the parameter set, the last selected level, the selected parameter name, language
' and culture. The Dispose override tears down the grid, the element finder and editor, the MDX
' editor, the tab control and the data source, then lets the base form release the rest.
Imports System
Imports System.Collections.Generic

Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Imports CubesPlayerCommon = GarroTix.Connectors.MSOlap80.AdomdInterop.CubesPlayer.Common

Imports System.Windows.Forms
Imports System.Globalization
Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class DialogSelectQueryParameters1
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tabMain As GarroTix.Controls.ControlBase.SuperTabStandard
    Friend WithEvents tpParameters As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents tpMdxCommand As GarroTix.Controls.ControlBase.SuperTabPage
    ''' <summary>
    ''' Protected Friend rather than Friend, so subclasses of this dialog can also reach the grid.
    ''' </summary>
    Protected Friend WithEvents grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents RBDefaultMdx As System.Windows.Forms.RadioButton
    Friend WithEvents RBCurrentMdx As System.Windows.Forms.RadioButton
    Friend WithEvents MdxQueryEditor As GarroTix.Controls.MSOlap80.InteropAdomd.MdxQueryEditor
    Friend WithEvents binder As BindingSource
    Friend WithEvents tbMore As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents txtDataType As TextBox
    Friend WithEvents LabelParameterDataType As Label
    Friend WithEvents txtItemType As TextBox
    Friend WithEvents txtCurrentValue As TextBox
    Friend WithEvents LabelCurrentValue As Label
    Friend WithEvents txtSubstitutionMode As TextBox
    Friend WithEvents LabelItemType As Label
    Friend WithEvents txtDefaultValue As TextBox
    Friend WithEvents LabelDefaultValue As Label
    Friend WithEvents LabelSubstitutionMode As Label
    Friend WithEvents btnReset As CubesPlayer.GlassButton
    Friend WithEvents btnChange As CubesPlayer.GlassButton
    Friend WithEvents Splitter1 As Splitter
    Friend WithEvents pnlReplacement As Panel
    ''' <summary>
    ''' Public, unlike the other controls, so code outside the assembly can reach the element
    ''' finder.
    ''' </summary>
    Public WithEvents elementFinder As GarroTix.WinForms.ElementFinder
    Friend WithEvents elementEditor As GarroTix.WinForms.ElementEditor
    Friend WithEvents btnReplacementDialog As Button
    Friend WithEvents txtDescription As TextBox
    Friend WithEvents Panel2 As Panel


#Region " Variables "

    Dim mvarQueryParameters As QueryParameters
    Dim lastSelectedLevel As String
    Dim zadnjiProcesiraniParametar As String
    Dim initDone As Boolean


    Private Const ErrorMessage_NoConnectionForGetCaption As String = _
                "Error during connection. Can not obtain Caption."
    ''' <summary>
    ''' Fixed at 20; nothing in this code reads it.
    ''' </summary>
    Private Const MaxCaptions As Integer = 20
#End Region

#Region "Properties"

    Private mvarSelectedLanguage As LanguageEnum
    Private mvarCulture As CultureInfo


    Private showMdxTab As Boolean
    Private selectedParamName As String


#End Region

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base Dispose still runs if disposing any child control
        ' throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            ' Managed controls are only touched when disposing is True, meaning Dispose was called
            ' explicitly rather than from a finalizer, where other managed objects may already be
            ' gone.
            If disposing Then
                ' The grid's contents are cleared before the grid itself is disposed.
                grid.Clear()
                grid.Dispose()

                ' For each control, the Nothing and IsDisposed checks keep a second Dispose call
                ' from disposing it again. Setting the field to Nothing makes later calls skip it
                ' entirely.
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

                ' The data source is emptied and the reference dropped, so the form no longer
                ' holds its items.
                If Not dataSource Is Nothing Then
                    dataSource.Clear()
                    dataSource = Nothing
                End If
            End If
        Finally
            ' Runs last, after the explicit teardown above, so the base form disposes whatever
            ' remains, including the designer container.
            MyBase.Dispose(disposing)
        End Try

    End Sub

End Class
