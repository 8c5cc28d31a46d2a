Imports System.ComponentModel.Design
Imports System.Resources

Imports C1.C1Excel
Imports C1.Win.C1FlexGrid
Imports GarroTix.UI.Controls.CheckedListBox
Imports GarroTix.CP3.Expressions
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DialogTableSettingsExtendedStatic
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    Private ActiveCPSource As CubePlayerStaticReportTableSource
    Private varTableStyle As Connectors.MSOlap80.AdomdInterop.Solutions.IQueryTableStyle
    Private varTableResult As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryStaticResult

    Private MainFrm As FormMain

    Private cfgIsOverrideCPSettings As Boolean
    Private cfgbIsFormatShort As Boolean
    Private cfgbIsFormatShortNoZeros As Boolean
    Private cfgsIsNonFormatedValue As String
    Private cfgbIsNonFormatedValue As Boolean
    Private cfgIsNormalPlusSubtotal As Boolean

    Public IsCPUseNonFormatedValue As Boolean
    Private IsIzmjena As Boolean
#Region "Coloring "
    ''' <summary>
    ''' Dim at class level makes these fields Private to the form.
    ''' </summary>
    Dim dtRowColors As DataTable
    Dim dtColumnColors As DataTable
    Dim Huname As String
    Dim SelectedRowIndex As Integer
#End Region
#Region "Range Analysis"
    ''' <summary>
    ''' These public fields, like LastTab and IsCPUseNonFormatedValue, can be read and set from
    ''' outside the dialog.
    ''' </summary>
    Public MrM As BIAnalysis.Viewer.RangeAnalysis.RangeMeasure
    Public MrMs As BIAnalysis.Viewer.RangeAnalysis.RangeMeasures
    ''' <summary>
    ''' In VB.NET both names here take the declared type, and neither list exists until assigned, so
    ''' each starts as Nothing.
    ''' </summary>
    Dim RangeMinimum, RangeMaximum As List(Of Double)
    ''' <summary>
    ''' Both colour lists likewise start as Nothing.
    ''' </summary>
    Dim RangeForeColor, RangeBackColor As List(Of Color)
    Dim DoIHaveRanges As Boolean
    Dim RangesNumber As Integer
    Dim RangeMeasure, RangeDescription As String
    Dim RangeDirection As Boolean
#End Region


    ''' <summary>
    ''' Until assigned, the String fields below are Nothing rather than empty, and the Boolean
    ''' fields are False.
    ''' </summary>
    Private sDoWeHaveRestrictions As String
    Private sPswd As String
    Private bAddDimension As Boolean
    Private bRemoveDimension As Boolean
    Private bRemove As Boolean
    Private bIsolate As Boolean
    Private bDrillDown As Boolean
    Private bDrillUp As Boolean
    Private bFilter As Boolean
    Private bMoveToAxis As Boolean
    Private bPushToFilter As Boolean
    Private bPushAndReplace As Boolean
    Private bReplaceDimension As Boolean
    Private bDrillThrough As Boolean
    Private bOrganizeMembers As Boolean
    Private bCreateMeasure As Boolean
    Private bAddRemoveMembers As Boolean
    Private bAddFunction As Boolean
    Private bShowMe As Boolean
    Private bHowMany As Boolean
    Private bAllowPrint As Boolean
    Private bSaveAsStatic As Boolean
    Private bSaveAsExcel As Boolean
    Private bBlanksRows As Boolean
    Private bBlanksColumns As Boolean
    Private cfgIsBlanksRows As Boolean
    Private cfgIsBlanksColumns As Boolean
    Private cfgIsShortHierarchyName As Boolean
    Private cfgIsOverrideBlanks As Boolean
    Private cfgIsOverrideHierarchyName As Boolean
    Private bOverrideBlanks As Boolean
    Private bOverrideHierarchyName As Boolean
    Private cfgsStringBlanks As String
    Private sStringBlanks As String
    Private sToolTipHierarchiesString As String
    Private sMPselected As String
    Private bDoWeHaveFrozenRows As Boolean
    Private iFrozenRowNumber As Integer
    Private sSubTotalsAtTheTopString As String
    Private sSubTotalsSelected As String

    ''' <summary>
    ''' Both arrays are declared without bounds, so they are Nothing until assigned or ReDim'd.
    ''' </summary>
    Private ColorArray(), ColorArrayCol() As Integer

    Public LastTab As String

End Class
End Namespace
