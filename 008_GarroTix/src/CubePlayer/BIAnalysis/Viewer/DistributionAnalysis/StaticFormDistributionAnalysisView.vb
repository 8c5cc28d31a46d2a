' Designer half of a ribbon-based form: it releases designer components on disposal and declares
' the form's data sources, pass and preparation flags, grid index constants, row and column counts
' and chart tooltip state.
Imports System.ComponentModel

Imports Microsoft.VisualBasic
Imports C1.Win.C1Ribbon
Imports GarroTix.CP3.Expressions
Imports GarroTix.ReportingServices

Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Common

Imports GarroTix.Utility.Tools.String
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class StaticFormDistributionAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base form dispose itself even if releasing the components
        ' throws.
        Try
            ' Components are released only on an explicit dispose call, and only when the designer
            ' created a container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Private mvarQueryTableSource As CubePlayerResultsTableSource
    Private mvarQueryTableStaticSource As CubePlayerStaticReportTableSource
    Private mvarFirstPass As Boolean
    Private mvarPrepare As Boolean

    Private mvarReferenceValue As Double

    ''' <summary>
    ''' These five indexes take the values 0 to 4, the same values the result-field constants below
    ''' use, so an index alone does not tell which set it came from.
    ''' </summary>
    Private Const FIELD_NUMBER As Integer = 0
    Private Const FIELD_RANGE_LOW As Integer = 1
    Private Const FIELD_COLOR As Integer = 2
    Private Const FIELD_RANGE_HIGH As Integer = 3
    Private Const FIELD_CELLS As Integer = 4

    Private Const CP_RANGE_STYLE As String = "CPRangeStyle"

    '//Campos del Grid de resultados
    Private Const FIELD_SUBTOTAL As Integer = 0
    Private Const FIELD_SEGMENT As Integer = 1
    Private Const FIELD_NAME As Integer = 2
    Private Const FIELD_VALUE As Integer = 3
    Private Const FIELD_PERCENTAGE_SERIES As Integer = 4
    ''' <summary>
    ''' The result-field indexes run from 0 to 5 with no gaps, one per result field.
    ''' </summary>
    Private Const FIELD_PERCENTAGE_SET As Integer = 5
    '//Parámetros de la tabla 

    Private mvarFixedRowCount As Integer
    Private mvarFixedColumnCount As Integer

    Private mvarRowCount As Integer
    Private mvarColumnCount As Integer

    Dim mvarChart3DTooltips As Tooltips
    Dim mvarMouseRow As Integer
    Dim mvarMouseCol As Integer

    Private mvarIsPreparingRangeGrid As Boolean

End Class
End Namespace
