' Holds the state of a toolbar list-view control and builds it in the constructor. The fields
' cover string collections, five initially empty extracted strings, localized tooltip texts, check
' and selection flags, and a colour palette. Field initializers run as each instance is created,
' before the constructor body. The constructor then builds the designed components, resets
' selection and text members, and loads a date-format definition keyed by server, database and
' cube. Last, it attaches click and resize handlers.
Option Explicit On
Option Infer Off
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Consts
Imports GarroTix.Orion
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Imports GarroTix.Invoke
Imports GarroTix.Common.Tooltips
Imports System.Windows.Forms
Imports System.Drawing
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource1
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContextSource1

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView

    Private mvarSetHierarchies As New CPStrings()
    Private mvarOrganizeDimensions As New CPStrings()
    Private mvarCPHeirarchies As New CPHeirarchies()
    Private extracted_WITH_STRING As String = ""
    Private extracted_WITH_MEMBER_STRING As String = ""
    Private extracted_FORMAT_STRING As String = ""
    Private extracted_SOLVE_ORDER As String = ""
    Private extracted_WITH_RELATED_STRING As String = ""
    Private withMemberCollection As New CPStrings()
    ''' <summary>
    ''' Each of the five message fields is assembled the same way from localized resources: a
    ''' heading, a line of underscores, then explanatory lines, some ending in an appended period
    ''' and all joined with vbCrLf. Because these are field initializers, the resources are read
    ''' once per instance at construction.
    ''' </summary>
    Private msgPOPUP_MENU_DIMENSION_FUNCTIONS As String = My.Resources.CubePlayerLocalization.Z0084_HIERARCHY_FUNCTION & vbCrLf & "_____________________________________" & vbCrLf & My.Resources.CubePlayerLocalization.Z0084_HIERARCHY_FUNCTION_1 & "." & vbCrLf & My.Resources.CubePlayerLocalization.Z0084_HIERARCHY_FUNCTION_2 & vbCrLf & My.Resources.CubePlayerLocalization.Z0084_HIERARCHY_FUNCTION_3 & "."
    Private msgPOPUP_MENU_ORGANIZE As String = My.Resources.CubePlayerLocalization.Z0082_REORDER_HIERARCHIES & vbCrLf & "_____________________________________" & vbCrLf & My.Resources.CubePlayerLocalization.Z0082_REORDER_HIERARCHIES_1 & "." & vbCrLf & My.Resources.CubePlayerLocalization.Z0082_REORDER_HIERARCHIES_2 & "."
    Private msgPOPUP_MENU_NEW_SET As String = My.Resources.CubePlayerLocalization.Z0082_LOCAL_CALCULATED_ELEMENTS & vbCrLf & "_____________________________________" & vbCrLf & My.Resources.CubePlayerLocalization.Z0082_LOCAL_CALCULATED_ELEMENTS_1 & "." & vbCrLf & My.Resources.CubePlayerLocalization.Z0082_LOCAL_CALCULATED_ELEMENTS_2 & vbCrLf & My.Resources.CubePlayerLocalization.Z0082_LOCAL_CALCULATED_ELEMENTS_3 & "."
    Private msgPOPUP_MENU_FUNCTIONS As String = My.Resources.CubePlayerLocalization.Z0083_DIMENSION_FUNCTION & vbCrLf & "_____________________________________" & vbCrLf & My.Resources.CubePlayerLocalization.Z0083_DIMENSION_FUNCTION_1 & "." & vbCrLf & My.Resources.CubePlayerLocalization.Z0083_DIMENSION_FUNCTION_2 & vbCrLf & My.Resources.CubePlayerLocalization.Z0083_DIMENSION_FUNCTION_3 & "."
    Private msgChangeMeasurePosition As String = My.Resources.CubePlayerLocalization.Z0081_MEASURE_AXIS & vbCrLf & "_____________________________________" & vbCrLf & My.Resources.CubePlayerLocalization.Z0081_MEASURE_AXIS_1 & "." & vbCrLf & My.Resources.CubePlayerLocalization.Z0081_MEASURE_AXIS_2 & "."
    ''' <summary>
    ''' Friend, so other code in the same assembly can read or replace this collection directly.
    ''' </summary>
    Friend CPHierarchiesChecked As New CPStrings()
    ''' <summary>
    ''' These flags start False except CreateCloneedObject, FirstPass, MarkSelectedIndex and
    ''' CheckListItem, which start True.
    ''' </summary>
    Private CollectedHierarchiesChecked As Boolean = False
    Private BlockListViewItemSelection As Boolean = False
    Private IsPrepareParserObject As Boolean = False
    Private CreateCloneedObject As Boolean = True
    Private passCount As Integer = 0
    Private selectedCount As Integer = 0
    Private IsListViewItemCheckedChamged As Boolean = False
    Private changeListViewChackedValue As Boolean = False
    Private checked As Boolean = False
    Private counter As Integer = 0
    Private checkCount As Integer = 0
    Private FirstPass As Boolean = True
    Private WillBeSteps As Integer = 0
    Private mvarCubePlayerVersion As String = "NO"
    Private ParalleTimeHierarchy As String = ""
    Private isCallFromMenuAggregate As Boolean = False
    Private mvarMeasuresHUn As String = ""
    Private MathCalculation As Boolean = False
    Private SimpleCalculation As Boolean = False
    Private MDXCalculation As Boolean = False
    Private ExternalClipboardEmpty As Boolean = True
    Private MathCaption As String = ""
    Private MathFormat As String = ""
    Private MathSoleOrder As String = ""
    Private MyMDXx As String = ""
    Private WithMDXx As String = ""
    Private OperatorMDX As String = ""
    Private TupleUn As String = ""
    Private TupleH As String = ""
    Private TupleC As String = ""
    Private mvarBlocCheckedChange As Boolean = False
    Private MarkSelectedIndex As Boolean = True
    Private paletaIx As Integer = 0
    ''' <summary>
    ''' Nine colours; index 0 is the system Window colour, so the starting value of paletaIx selects
    ''' the default background.
    ''' </summary>
    Private paleta As Color() = {Color.FromKnownColor(KnownColor.Window), Color.FromArgb(196, 222, 255), Color.FromArgb(255, 255, 196), Color.FromArgb(221, 255, 221), Color.MistyRose, Color.Lavender, Color.LavenderBlush, Color.Bisque, Color.Azure}
    Private MenuItemDimFunctions As New ToolStripMenuItem()
    Private mvarDesignerAxisListViewCollection As New ListView()
    Private lastSelectedIndex As Integer = 0
    Private IsMouseOnCheckBoxDown As Boolean = False
    Private IsMouseDown As Boolean = False
    Private ListSelectinClipboarda As New ListView()
    Private CheckListItem As Boolean = True
    ''' <summary>
    ''' Starts empty; it holds a list of integer indexes, separate from any selection kept by the
    ''' list view itself.
    ''' </summary>
    Private SelectedIndex As New List(Of Integer)()

    ''' <summary>
    ''' InitializeComponent runs outside the Try, so a failure while creating the designed controls
    ''' propagates to the caller. A failure in any later step is reported and swallowed instead.
    ''' </summary>
    Public Sub New()

        InitializeComponent()
        Try
            ' These members are declared in another part of this partial class and are reset here
            ' to a known starting state.
            mvarSelectedItem = Nothing
            MyF = ""
            MyPomak = ""
            OdabraniVremenskiIndeks = 6
            ' Load looks up a stored definition by server display name, database name and cube
            ' name. When it returns Nothing, a new definition with the same three keys takes its
            ' place, so DateFormats is set after this block unless an exception occurred.
            DateFormats = DateFormatDefinition.Load(Server.DisplayName, Database.Name, Cube.Name)
            If DateFormats Is Nothing Then
                DateFormats = New DateFormatDefinition(Server.DisplayName, Database.Name, Cube.Name)
            End If
            ' Attached after DateFormats is set. If an earlier step throws, neither handler is
            ' attached, because the Catch skips the remaining lines.
            AddHandler SHTitle.Click, AddressOf KlikNaLabel
            AddHandler ListViewControl.Resize, AddressOf ListViewControl_Resize
        Catch ex As Exception
            ' Exceptions are passed to Orion.Utility.E and the constructor returns normally,
            ' leaving the control partly initialized.
            Orion.Utility.E(ex)
        End Try
    End Sub

    Private Sub ListViewControl_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

End Class
End Namespace
