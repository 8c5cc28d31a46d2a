' Declares a dialog form, derived from a popup base form, whose Dispose override releases the
' designer's component container before the base form's own cleanup. Its fields hold the state of
' an inner function: members, level, hierarchy, type, name and measure context. Public fields let
' callers set and read that state directly, with no property logic in between.
Option Explicit On
Option Strict On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormOlapInnerFunctionSelector
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components stays Nothing when the designer added none, so the check avoids a null call;
        ' disposing is False when called from a finalizer, when managed objects must not be
        ' touched.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs in both cases so the base form always releases its own resources.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public IsItExtendedDefinition As Boolean
    Public FunctionMembersString As String
    Public FunctionMoreThenOneMemberString As String
    Public FunctionLevelString As String
    Public FunctionType As String
    Private TxtValueCustomFormat As String
    Private TxtValueEditFormat As String
#Region "Variables"
    ''' <summary>
    ''' These tokens follow the MDX form for qualified names, such as [Measures].[Name].
    ''' </summary>
    Private Const TOKEN_MEASURES_IN_BRACKETS As String = "[Measures]"
    Private Const TOKEN_POINT_DELIMITER As String = "."
    Private Const TOKEN_OPENING_BRACKET As String = "["
    Private Const TOKEN_CLOSING_BRACKET As String = "]"

    ''' <summary>
    ''' Nothing assigns these private fields here, so they stay Nothing or False until set.
    ''' </summary>
    Private mvarParserFunction As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerFunction
    Private mvarFirstPass As Boolean
    Private mvarQueryMeasures As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasures
    Private mvarCube As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
    Private mvarQueryTableResult As QueryContext.QueryTableResult

    Private mvarWithExpression As String
    Private mvarHierarchy As String
    Private bIsCallFromDesigner As Boolean
    Public MojMeasure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
    Public IsFirstRun As Boolean
    Public IsTimeHierarchy As Boolean
    Public IsItOK As Boolean
    Private DoWeHaveTuple As Boolean
    Private DesignerClipbordListView As ListView
    Private JaEditiram As Boolean
    Public FunctionMembers As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members
    Public FunctionMymember As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
    Public FunctionHierarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyGroup
    ''' <summary>
    ''' Defaults to 0 until a caller sets it.
    ''' </summary>
    Public FunctionHierarchyDrillIndex As Integer
    Public FunctionName As String
    Public FunctionDDLevel As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
    Private mvarFunctionHelperString As String

#End Region ' variables

End Class
End Namespace
