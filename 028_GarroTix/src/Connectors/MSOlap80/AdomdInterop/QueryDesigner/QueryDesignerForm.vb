' Part of the query designer form, inheriting BaseControlBase, that declares the form's private
' state fields and a routine laying out the lblAttach link label captioned "Cubes Player". The
' fields hold their type defaults except _isClickWithMouse and firts, which start True.
#Region "Option & Imports"
Option Strict On
Option Explicit On
Imports DevExpress.XtraTreeList
Imports System.Data.OleDb
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Query          
Imports GarroTix.WinForms
Imports GarroTix.AdomdConstants
Imports GarroTix.CommonDefinitions

#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryDesigner
Partial Public Class QueryDesignerForm
	Inherits BaseControlBase
#Region "Privates Variables Members"
    Private CubesPlayerResizeBar1 As CubesPlayerResizeBar
    Private _isClickWithMouse As Boolean = True
    Private dimen_index As Integer
    Private flag_cancel As Boolean
    Private code_order As Boolean
    Private number As Double
    Private E1 As ICalculatedMember
    Private bla1 As Boolean
    Private bmp As String

    Private shrug As Integer = 0
    Private FromQueryDesignerForm As Boolean
    Private firts As Boolean = True
    Private OlapStructRemarkLevImg As String
    Private TrDimensions_AfterCheck_Enabled As Boolean
    Private DimensionsNoCheck As Integer
    Private ExcludeGroup As ETN.ExcludeMembers
    Private SelectedNodeIndex As Integer

#End Region

    ''' <summary>
    ''' Sets the label's properties by hand in the style of designer code: it shows as a visited
    ''' link one pixel left of the client edge, with centered text and a place in the tab order.
    ''' </summary>
    Private Sub InitComponent()
        Me.lblAttach.LinkVisited = True
        '
        ' lblAttach
        '
        Me.lblAttach.Location = New System.Drawing.Point(-1, 1)
        Me.lblAttach.Name = "lblAttach"
        Me.lblAttach.Size = New System.Drawing.Size(s, 19)
        Me.lblAttach.TabIndex = 0
        Me.lblAttach.TabStop = True
        Me.lblAttach.Text = "Cubes Player"
        Me.lblAttach.TextAlign = System.Drawing.ContentAlignment.MiddleCenter


    End Sub
End Class


End Namespace
