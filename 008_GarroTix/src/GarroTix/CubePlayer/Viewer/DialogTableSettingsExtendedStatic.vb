' Holds the state of a ribbon-styled settings form as fields only: a reference to the viewer's
' main form, paired cfg- and b-prefixed Boolean and String settings, a selected row index, two
' Integer colour arrays, range-measure objects and the name of the last tab.
Imports System.ComponentModel.Design
Imports System.Resources

Imports C1.C1Excel
Imports C1.Win.C1FlexGrid
Imports GarroTix.UI.Controls.CheckedListBox
Imports GarroTix.CP3.Expressions
Imports GarroTix.Controls.MSOlap80.InteropAdomd

' The class joins its other pieces in the project's root namespace (README: DialogTableSettingsExtendedStatic).
Partial Public Class DialogTableSettingsExtendedStatic
    Inherits C1.Win.C1Ribbon.C1RibbonForm


    Private MainFrm As GarroTix.CubePlayer.Viewer.FormMain

    Private cfgIsOverrideCPSettings As Boolean
    Private cfgbIsFormatShort As Boolean
    Private cfgbIsFormatShortNoZeros As Boolean
    Private cfgsIsNonFormatedValue As String
    Private cfgbIsNonFormatedValue As Boolean
    Private cfgIsNormalPlusSubtotal As Boolean

    Public IsCPUseNonFormatedValue As Boolean
#Region "Coloring "
    ''' <summary>
    ''' As an Integer field it starts at 0 until assigned, so an unset index cannot be told apart
    ''' from row 0.
    ''' </summary>
    Dim SelectedRowIndex As Integer
#End Region
#Region "Range Analysis"
    Public MrM As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasure
    Public MrMs As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasures
#End Region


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
    Private cfgsStringBlanks As String
    Private sStringBlanks As String

    ''' <summary>
    ''' Both arrays are declared without bounds and stay Nothing until allocated, so code must size
    ''' them before indexing.
    ''' </summary>
    Private ColorArray(), ColorArrayCol() As Integer

    Public LastTab As String

End Class
