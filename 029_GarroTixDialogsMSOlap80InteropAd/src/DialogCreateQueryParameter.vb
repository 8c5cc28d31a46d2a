' Declares the designer-side half of a popup dialog: the WinForms controls it hosts, groups of
' integer and string constants, private state fields, and the teardown of designer components. The
' dialog inherits its popup behaviour from DialogPopupBaseNoTab and implements the ILocalization
' interface from the MSOlap80 constants namespace. The state fields hold references to query,
' parameter, server and cube objects from AdomdInterop, plus flags, a culture and a strings
' object. Dispose releases the designer container and then hands off to the base dialog.
Option Strict On
Option Explicit On 

Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Orion
Imports GarroTix.Orion.Core

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class DialogCreateQueryParameter
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

    'Déclaration requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets any method of this partial class subscribe to these controls through a
    ''' Handles clause, and Friend makes them reachable from the rest of the assembly as well.
    ''' </summary>
    Friend WithEvents ComboBoxLink As System.Windows.Forms.ComboBox
    Friend WithEvents LabelAutoSearch As System.Windows.Forms.Label
    Friend WithEvents LabelLimit As System.Windows.Forms.Label
    Friend WithEvents LabelCriteria As System.Windows.Forms.Label
    Friend WithEvents LabelFunction As System.Windows.Forms.Label
    Friend WithEvents CheckBoxAutoSearch As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxCriteria As System.Windows.Forms.TextBox
    Friend WithEvents ComboBoxLimit As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxFunction As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxTimeFunction As System.Windows.Forms.CheckBox
    Friend WithEvents LabelAutoSelect As System.Windows.Forms.Label
    Friend WithEvents CheckBoxAutoSelect As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxAutoRun As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Global. makes the name resolve from the root namespace, not from inside
    ''' GarroTix.Dialogs.MSOlap80.InteropAdomd.
    ''' </summary>
    Friend WithEvents TimeSelector1 As Global.TimeSelector
    Friend WithEvents btnImportList As System.Windows.Forms.Button
    Friend WithEvents CheckBoxRAG As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxRAGcontroled As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' These two editors use the same MdxQueryEditor control type from the controls library, unlike
    ''' the stock WinForms controls declared above.
    ''' </summary>
    Friend WithEvents txtMdxCommand As GarroTix.Controls.MSOlap80.InteropAdomd.MdxQueryEditor
    Friend WithEvents txtParameterSubstitutionMDX As GarroTix.Controls.MSOlap80.InteropAdomd.MdxQueryEditor
    Friend WithEvents ButtonCreateLinkedParameter As System.Windows.Forms.Button
    Friend WithEvents CheckBoxLinkToUniqueName As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' The values run 0 to 3 with no gaps and no repeats. Values are reused across groups, so they
    ''' only have meaning within their own group: 0 is both COMBO_SUBSTITUTION_SINGLE_INSTANCE and
    ''' COMBO_DATATYPE_STRING.
    ''' </summary>
    Private Const COMBO_SUBSTITUTION_SINGLE_INSTANCE As Integer = 0
    Private Const COMBO_SUBSTITUTION_ALL_INSTANCES As Integer = 1
    Private Const COMBO_SUBSTITUTION_PREDEFINED_LIST As Integer = 2
    Private Const COMBO_SUBSTITUTION_MDX_COMMAND As Integer = 3

    ''' <summary>
    ''' Fourteen values running 0 to 13 with no gaps and no repeats.
    ''' </summary>
    Private Const COMBO_ITEM_TYPE_STRING_EXPRESSION As Integer = 0
    Private Const COMBO_ITEM_TYPE_SERVER_NAME As Integer = 1
    Private Const COMBO_ITEM_TYPE_DATABASE_NAME As Integer = 2
    Private Const COMBO_ITEM_TYPE_CUBE_NAME As Integer = 3
    Private Const COMBO_ITEM_TYPE_DIMENSION_UNIQUE_NAME As Integer = 4
    Private Const COMBO_ITEM_TYPE_HIERARCHY_UNIQUE_NAME As Integer = 5
    Private Const COMBO_ITEM_TYPE_LEVEL_UNIQUE_NAME As Integer = 6
    Private Const COMBO_ITEM_TYPE_MEMBER_UNIQUE_NAME As Integer = 7
    Private Const COMBO_ITEM_TYPE_CHILD_MEMBER_UNIQUE_NAME As Integer = 8
    Private Const COMBO_ITEM_TYPE_MEASURE_UNIQUE_NAME As Integer = 9
    Private Const COMBO_ITEM_TYPE_MEMBER_PROPERTY_UNIQUE_NAME As Integer = 10
    Private Const COMBO_ITEM_TYPE_MEMBER_PROPERTY_VALUE As Integer = 11
    Private Const COMBO_ITEM_TYPE_SERVER_SET_UNIQUE_NAME As Integer = 12
    Private Const COMBO_ITEM_TYPE_FUNCTION_NAME As Integer = 13

    ''' <summary>
    ''' Eight values running 0 to 7 with no gaps and no repeats.
    ''' </summary>
    Private Const COMBO_DATATYPE_STRING As Integer = 0
    Private Const COMBO_DATATYPE_LONG As Integer = 1
    Private Const COMBO_DATATYPE_DOUBLE As Integer = 2
    Private Const COMBO_DATATYPE_DATE As Integer = 3
    Private Const COMBO_DATATYPE_TIME As Integer = 4
    Private Const COMBO_DATATYPE_BOOLEAN As Integer = 5
    Private Const COMBO_DATATYPE_LOGICAL As Integer = 6
    Private Const COMBO_DATATYPE_GUID As Integer = 7

    ''' <summary>
    ''' Thirteen values running 0 to 12 with no gaps and no repeats.
    ''' </summary>
    Private Const COMBO_RULE_DIMENSION_UNIQUE_NAME As Integer = 0
    Private Const COMBO_RULE_DIMENSION_CAPTION As Integer = 1
    Private Const COMBO_RULE_HIERARCHY_UNIQUE_NAME As Integer = 2
    Private Const COMBO_RULE_HIERARCHY_CAPTION As Integer = 3
    Private Const COMBO_RULE_LEVEL_UNIQUE_NAME As Integer = 4
    Private Const COMBO_RULE_LEVEL_CAPTION As Integer = 5
    Private Const COMBO_RULE_MEMBER_UNIQUE_NAME As Integer = 6
    Private Const COMBO_RULE_MEMBER_CAPTION As Integer = 7
    Private Const COMBO_RULE_MEASURE_UNIQUE_NAME As Integer = 8
    Private Const COMBO_RULE_MEASURE_CAPTION As Integer = 9
    Private Const COMBO_RULE_MEMBER_PROPERTY_UNIQUE_NAME As Integer = 10
    Private Const COMBO_RULE_MEMBER_PROPERTY_VALUE As Integer = 11
    Private Const COMBO_RULE_CELL_VALUE As Integer = 12

    ''' <summary>
    ''' Any equality check against these strings depends on their exact text, including case, spaces
    ''' and parentheses; for example, "Mdx Command" would not match "MdxCommand", and
    ''' "Substitution(List)" has no space before the parenthesis.
    ''' </summary>
    Private Const TAB_PAGE_GENERAL As String = "General"
    Private Const TAB_PAGE_MDX_COMMAND As String = "Mdx Command"
    Private Const TAB_PAGE_SUBSTITUTION_LIST As String = "Substitution(List)"
    Private Const TAB_PAGE_SUBSTITUTION_MDX_COMMAND As String = "Substitution(Mdx Command)"

    ''' <summary>
    ''' Three values running 0 to 2 with no gaps and no repeats.
    ''' </summary>
    Private Const FIELD_NUMBER As Integer = 0
    Private Const FIELD_DISPLAY As Integer = 1
    Private Const FIELD_KEY As Integer = 2

    ''' <summary>
    ''' This text appears between bracketed name parts; in "[Time].[2004].[Q1]" it occurs twice,
    ''' separating three parts.
    ''' </summary>
    Private Const TOKEN_MEMBER_SEPARATOR As String = "].["
    ''' <summary>
    ''' Both texts begin with "[" and end with "]" and contain no "].[" separator, so they have the
    ''' shape of a single bracketed name part.
    ''' </summary>
    Private Const MEMBER_PROPERTY_MISSING_LEVEL_NAME As String = "[<member property level unique name is missing>]"
    Private Const MEMBER_PROPERTY_MISSING_UNIQUE_NAME As String = "[<member property unique name is missing>]"

    Private mvarMdxCommand As String

    ''' <summary>
    ''' Like the other instance fields, these start as Nothing until assigned; the Boolean flags
    ''' start False, and mvarEditMode starts at the zero value of EditModeEnum.
    ''' </summary>
    Private mvarParent As AdomdInterop.Solutions.QueryBase
    Private mvarQueryParameter As AdomdInterop.Solutions.QueryParameter
    Private mvarSelectedServer As AdomdInterop.Server.Server
    Private mvarSelectedCube As AdomdInterop.Server.Cube

    Private mvarMemberPropertyDimensionName As String

    Private mvarIsMdxTested As Boolean
    Private mvarFirstPass As Boolean
    Private mvarServerName As String
    Private mvarEditMode As EditModeEnum

    Private mvarCulture As System.Globalization.CultureInfo
    Private mvarStrings As ServerStrings

    ''' <summary>
    ''' DebuggerNonUserCode makes the debugger step over this method.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' AndAlso stops the check before Dispose is called on a Nothing container. When disposing
        ' is False, managed components are left untouched.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base class is disposed on every call, whatever the value of disposing.
        MyBase.Dispose(disposing)
    End Sub

End Class
