' Member-selection dialog that turns a start hierarchy, level or member into a Members collection,
' plus the MDX text of the search that produced it. The constructor used fixes the start object,
' fills both count lists from MaxMembersEnum and localizes the texts. InitializeDialog can then
' restore the previous search from the Last* values. The mode radio buttons (select all, first X,
' last X, simple, complex) drive RadioButton_CheckedChanged and SetStatus, which enable the
' controls and the OK button. OK, Enter or ButtonComplex build LevelSearchConditions or
' MemberSearchConditions and call the start object's filter method, or raise OnComplexSearch and
' fall back to DialogSelectMembers. Results are left in Members, MdxSearch, MDXCommand and the
' Is*Selected flags, with mvarDialogOk set, before the form hides itself.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports System.Globalization
Imports GarroTix.Common
Imports GarroTix.Definitions.MSOlap80.ServerLayer

Namespace Dialogs.MSOlap80.InteropAdomd
''' <summary>
''' Uses mvarDialogOk, ButtonOk and the OnButton*Click hooks of DialogPopupBaseNoTab, and
''' ILocalization through ResetLocalization and SelectedLanguage. The accept and cancel paths end
''' with Me.Hide rather than Close, so the result fields and properties stay readable after the
''' dialog is dismissed.
''' </summary>
Public Class DialogSelectMembersWarning
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

    ''' <summary>
    ''' The values fill both count combo boxes in ascending order, which is also declaration order,
    ''' so a SelectedIndex maps to a count. Index 0 is 50, index 6 is 5000, index 10 is 50000 (the
    ''' default picked in each constructor) and index 12 is MaxUnlimited. MaxUnlimited equals
    ''' Integer.MaxValue - 1, the same value the select-all path writes to MemberAlertLimit.
    ''' InitializeDialog's index chain depends on exactly this order, so adding or reordering
    ''' entries means updating that chain too.
    ''' </summary>
    Private Enum MaxMembersEnum
        Max_50 = 50
        Max_100 = 100
        Max_500 = 500
        Max_1000 = 1000
        Max_2000 = 2000
        Max_3000 = 3000
        Max_5000 = 5000
        Max_10000 = 10000
        Max_20000 = 20000
        Max_30000 = 30000
        Max_50000 = 50000
        Max_100000 = 100000
        MaxUnlimited = Integer.MaxValue - 1
    End Enum

    ''' <summary>
    ''' Raised by the complex paths with the start object's type, a False flag and the current
    ''' member list, all by reference. A handler that sets ReplaceDefaultHandler to True supplies
    ''' the result through ReturnedMembers, and the built-in DialogSelectMembers is then skipped.
    ''' </summary>
    Public Event OnComplexSearch(ByRef StartElement As ObjectTypeEnum, ByRef ReplaceDefaultHandler As Boolean, ByRef ReturnedMembers As Members)
    ' localization
    ' -----------------------------------------
    Private Const WARNING As String = "(Warning: total of x members will be returned back)"
    ''' <summary>
    ''' When True, select all accepts at once without querying the server and leaves mvarMembers as
    ''' it was; AllowOptions(Integer) clears it for some parameter types.
    ''' </summary>
    Private mvarAllMembers As Boolean = False
    ''' <summary>
    ''' Each option is a distinct power of two, so options combine with Or; All is 1 + 2 + 4 + 8 +
    ''' 16 = 31. Only the AllElements bit is ever tested, by AllowOptions.
    ''' </summary>
    <Flags()>
    Public Enum AllowedOptions
        AllElements = 1
        First = 2
        Last = 4
        SimpleCondition = 8
        ComplexCondition = 16
        All = AllElements Or First Or Last Or SimpleCondition Or ComplexCondition
    End Enum
    ' ----------
    Private mvarIsComplexSelected As Boolean = False
    ''' <summary>
    ''' These three flags are only ever set to True, never cleared: IsAllSelected by select all,
    ''' IsRestrictionSelected by first X, last X and simple, and IsComplexSelected by complex,
    ''' whether or not the child dialog is then confirmed.
    ''' </summary>
    Private mvarIsAllSelected As Boolean = False
    Private mvarIsRestrictionSelected As Boolean = False
    ''' <summary>
    ''' Compared in SetLocalization with "TableSource", "DesignerSearch" and "Designer" to choose an
    ''' extra first line for the warning label.
    ''' </summary>
    Private whoiscalling As String = ""
    ''' <summary>
    ''' Only one of mvarStartLevel, mvarStartMember and mvarStartHeirarchy is assigned, by whichever
    ''' constructor ran. Most handlers test the level first, then the hierarchy, and otherwise use
    ''' mvarStartMember.
    ''' </summary>
    Private mvarStartLevel As Level
    Private mvarStartMember As Member
    ''' <summary>
    ''' The result list. Each constructor creates it empty; a successful search, select all or
    ''' complex selection replaces it; the Members and MDXCommand properties read it.
    ''' </summary>
    Private mvarMembers As Members
    Private mvarStartHeirarchy As Heirarchy
    ' ----------
    Private Property WhoIsCallingMe() As String
        Get
            Return whoiscalling
        End Get
        Set(ByVal value As String)
            whoiscalling = value
        End Set
    End Property
    ' ----------
    Private mvarLastRadioButton As String = ""
    ''' <summary>
    ''' Backing fields for the Last* properties. The text and radio handlers write them as the user
    ''' types, and InitializeDialog reads them back to restore the previous search.
    ''' </summary>
    Private sLastRestriction As String = ""
    ''' <summary>
    ''' Kept as text: OnButtonOkClick stores the selected cbSimpleMaxMembers value with ToString,
    ''' and InitializeDialog converts it back, so "5000" selects index 6 again.
    ''' </summary>
    Private mvarLastReturnedMembersNumber As String = ""
    Private mvarLastChkMatchCase As Boolean = False
    Private sLastStartsWith As String = ""
    Private sLastEndsWith As String = ""
    Private sLastContains As String = ""

    ''' <summary>
    ''' Holds the MDX of the last search, copied from the start object's SearchMDX or from
    ''' DialogSelectMembers.MDXSearchCommand.
    ''' </summary>
    Private mvarMDXsearch As String = ""
    ''' <summary>
    ''' Set to True only by the hierarchy constructor.
    ''' </summary>
    Private mvarToJeHijerarhija As Boolean = False
    ' ----------
    Public LastExcelLoadFromExcel As String = "2007"
    Public LastFolderLoadFromExcel As String = ""
    Public LastFileLoadFromExcel As String = ""

    ' ----------
    Public Property LastChkMatchCase() As Boolean
        Get
            Return mvarLastChkMatchCase
        End Get
        Set(ByVal value As Boolean)
            mvarLastChkMatchCase = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the Name of the checked comparison radio button. SetLastRadioButton writes it and
    ''' InitializeDialog matches it against the button names, so renaming a button in the designer
    ''' makes an earlier saved value no longer match any button.
    ''' </summary>
    Public Property LastRadioButton() As String
        Get
            Return mvarLastRadioButton
        End Get
        Set(ByVal value As String)
            mvarLastRadioButton = value
        End Set
    End Property
    Public Property LastReturnedMembersNumber() As String
        Get
            Return mvarLastReturnedMembersNumber
        End Get
        Set(ByVal value As String)
            mvarLastReturnedMembersNumber = value
        End Set
    End Property
    Public Property LastRestriction() As String
        Get
            Return sLastRestriction
        End Get
        Set(ByVal value As String)
            sLastRestriction = value
        End Set
    End Property
    Public Property LastStartsWith() As String
        Get
            Return sLastStartsWith
        End Get
        Set(ByVal value As String)
            sLastStartsWith = value
        End Set
    End Property
    Public Property LastContains() As String
        Get
            Return sLastContains
        End Get
        Set(ByVal value As String)
            sLastContains = value
        End Set
    End Property
    Public Property LastEndsWith() As String
        Get
            Return sLastEndsWith
        End Get
        Set(ByVal value As String)
            sLastEndsWith = value
        End Set
    End Property
    Public Property MdxSearch() As String
        Get
            Return mvarMDXsearch
        End Get
        Set(ByVal value As String)
            mvarMDXsearch = value
        End Set
    End Property
    Private Property TojeHijerarhija() As Boolean
        Get
            Return mvarToJeHijerarhija
        End Get
        Set(ByVal value As Boolean)
            mvarToJeHijerarhija = value
        End Set
    End Property
    ' ----------

    Protected mvarSelectedLanguage As Connectors.MSOlap80.Constants.LanguageEnum = Connectors.MSOlap80.Constants.LanguageEnum.English

    ''' <summary>
    ''' Stays Nothing until SelectedLanguage or ResetLocalization assigns it; ResetLocalization
    ''' copies it into the shared resource culture.
    ''' </summary>
    Protected mvarCulture As CultureInfo

    ''' <summary>
    ''' Holds 1, 2 or 3 for tbStartsWith, tbContains or tbEndsWith: the last of the three boxes that
    ''' received non-empty text. InitializeDialog uses it to choose which box to select and focus.
    ''' </summary>
    Public LastSelectedTextBox As Integer = 1

    ''' <summary>
    ''' Hierarchy start: the warning shows the hierarchy's Cardinality and the empty result list is
    ''' built on the hierarchy itself.
    ''' </summary>
    Public Sub New(ByRef StartH As Heirarchy, Optional ByVal Who As String = "")
        ' whoiscalling is set before InitializeComponent and PrepareHeaderIcons, because
        ' SetLocalization, which PrepareHeaderIcons calls, reads it.
        whoiscalling = Who
        ' This call is required by the designer.
        InitializeComponent()
        ' Hierarchy mode offers no complex search: rbComplex and ButtonComplex start disabled, so
        ' the user cannot pick that mode.
        TojeHijerarhija = True
        rbComplex.Enabled = False
        ButtonComplex.Enabled = False
        ' Both lists are cleared and refilled from MaxMembersEnum, giving 13 entries whose order
        ' the index lookups elsewhere rely on.
        cbSimpleMaxMembers.Items.Clear()
        cbMaxMembers.Items.Clear()
        For Each max As Integer In [Enum].GetValues(GetType(MaxMembersEnum))
            cbSimpleMaxMembers.Items.Add(max)
            cbMaxMembers.Items.Add(max)
        Next max
        ' PrepareHeaderIcons ends in SetLocalization, which reloads LabelWarning3 from resources.
        ' The count substitution must therefore come after it, or it would be overwritten. The
        ' start object is not stored yet at this point, so SetLocalization's own substitution
        ' finds nothing to do.
        PrepareHeaderIcons()
        mvarStartHeirarchy = StartH
        ' Replace all instances of x in LabelWarning3.Text with the number of members
        LabelWarning3.Text = Replace(LabelWarning3.Text, " x ", " " & mvarStartHeirarchy.Cardinality.ToString & " ")
        ' Create array
        mvarMembers = New Members(mvarStartHeirarchy)

        ' Checking rbSimple raises RadioButton_CheckedChanged. That enables the condition
        ' controls, gives cbSimpleMaxMembers index 10 if it has no selection, and runs SetStatus.
        rbSimple.Checked = True
        ' Set the initial state of buttons
        Me.KeyPreview = True

        ' Index 10 is 50000 in the first/last-X count list.
        cbMaxMembers.SelectedIndex = 10

    End Sub
    ''' <summary>
    ''' Restores the previous search from the Last* values. Construction runs SetLocalization, which
    ''' unchecks ChkMatchCase, so this must run after construction to keep the saved case setting.
    ''' Setting the main text box raises its TextChanged handler, which rewrites LastRestriction
    ''' and, for non-empty text, clears the three partial-match boxes.
    ''' </summary>
    Public Sub InitializeDialog()
        ' Repeat last request:
        TextBoxMemberSearchValue.Text = sLastRestriction
        ' and select it
        If Not String.IsNullOrEmpty(TextBoxMemberSearchValue.Text) Then
            TextBoxMemberSearchValue.SelectionStart = 0
            TextBoxMemberSearchValue.SelectionLength = TextBoxMemberSearchValue.Text.Length
        End If
        ' and defaults
        If LastRadioButton = RadioButtonSearchEquals.Name.ToString Then
            RadioButtonSearchEquals.Checked = True
        ElseIf LastRadioButton = RadioButtonSearchContains.Name.ToString Then
            RadioButtonSearchContains.Checked = True
        ElseIf LastRadioButton = RadioButtonSearchBegins.Name.ToString Then
            RadioButtonSearchBegins.Checked = True
        ElseIf LastRadioButton = RadioButtonSearchEquals.Name.ToString Then
            RadioButtonSearchEquals.Checked = True
        ElseIf LastRadioButton = RadioButtonSearchEnds.Name.ToString Then
            RadioButtonSearchEnds.Checked = True
        ElseIf LastRadioButton = RadioButtonSearchSmallerThen.Name.ToString Then
            RadioButtonSearchSmallerThen.Checked = True
        ElseIf LastRadioButton = RadioButtonSearchSmallerOrEqualTo.Name.ToString Then
            RadioButtonSearchSmallerOrEqualTo.Checked = True
        ElseIf LastRadioButton = RadioButtonSearchGreaterThen.Name.ToString Then
            RadioButtonSearchGreaterThen.Checked = True
        ElseIf LastRadioButton = RadioButtonSearchGreaterOrEqualTo.Name.ToString Then
            RadioButtonSearchGreaterOrEqualTo.Checked = True
        End If
        ' The saved count is text. The implicit String to Integer conversion throws on anything
        ' non-numeric, and both that case and a blank value fall back to 50000. For example "abc"
        ' throws and becomes 50000, while "2000" becomes 2000.
        Dim LastReturnedMembers As Integer = 0
#Disable Warning BC42016 ' Implicit conversion from 'String' to 'Integer'.
        Try
            If LastReturnedMembersNumber = "" Or LastReturnedMembersNumber = " " Then
                LastReturnedMembers = 50000
            Else
                LastReturnedMembers = LastReturnedMembersNumber
            End If

        Catch ex As Exception
            LastReturnedMembers = 50000
        End Try
#Enable Warning BC42016 ' Implicit conversion from 'String' to 'Integer'.

        ' Maps the count back to its position in MaxMembersEnum: 2000 gives index 4 and
        ' Integer.MaxValue - 1 gives index 12. A count not in the list leaves the current
        ' selection untouched.
        If LastReturnedMembers = 50 Then
            cbSimpleMaxMembers.SelectedIndex = 0
        ElseIf LastReturnedMembers = 100 Then
            cbSimpleMaxMembers.SelectedIndex = 1
        ElseIf LastReturnedMembers = 500 Then
            cbSimpleMaxMembers.SelectedIndex = 2
        ElseIf LastReturnedMembers = 1000 Then
            cbSimpleMaxMembers.SelectedIndex = 3
        ElseIf LastReturnedMembers = 2000 Then
            cbSimpleMaxMembers.SelectedIndex = 4
        ElseIf LastReturnedMembers = 3000 Then
            cbSimpleMaxMembers.SelectedIndex = 5
        ElseIf LastReturnedMembers = 5000 Then
            cbSimpleMaxMembers.SelectedIndex = 6
        ElseIf LastReturnedMembers = 10000 Then
            cbSimpleMaxMembers.SelectedIndex = 7
        ElseIf LastReturnedMembers = 20000 Then
            cbSimpleMaxMembers.SelectedIndex = 8
        ElseIf LastReturnedMembers = 30000 Then
            cbSimpleMaxMembers.SelectedIndex = 9
        ElseIf LastReturnedMembers = 50000 Then
            cbSimpleMaxMembers.SelectedIndex = 10
        ElseIf LastReturnedMembers = 100000 Then
            cbSimpleMaxMembers.SelectedIndex = 11
        ElseIf LastReturnedMembers = Integer.MaxValue - 1 Then
            cbSimpleMaxMembers.SelectedIndex = 12
        End If

        ChkMatchCase.Checked = LastChkMatchCase

        ' The focus and partial-match restore happens only in simple mode, which every constructor
        ' selects. OK is enabled when either the main value or any saved partial-match value
        ' exists; SetStatus recomputes it on the next change.
        If rbSimple.Checked = True Then
            Dim bIsRestrictionSearchValid As Boolean = Not (TextBoxMemberSearchValue.Text = "")
            Dim bAdditionalRestrictions As Boolean = (Not (LastStartsWith = "")) Or (Not (LastContains = "")) Or (Not (LastEndsWith = ""))

            ButtonOk.Enabled = bIsRestrictionSearchValid Or bAdditionalRestrictions

            If TextBoxMemberSearchValue.Enabled = True Then
                If bIsRestrictionSearchValid = True Then
                    TextBoxMemberSearchValue.Focus()
                    TextBoxMemberSearchValue.Select()
                End If
                ' sb keeps the saved box number, because each fill below raises a TextChanged
                ' handler that overwrites LastSelectedTextBox with 1, 2 or 3. Those handlers also
                ' clear the main search value and LastRestriction, so saved box text wins over a
                ' saved main value.
                Dim sb As Integer = LastSelectedTextBox
                If bAdditionalRestrictions = True Then
                    If Not (LastStartsWith = "") Then
                        tbStartsWith.Text = LastStartsWith
                    End If
                    If Not (LastContains = "") Then
                        tbContains.Text = LastContains
                    End If
                    If Not (LastEndsWith = "") Then
                        tbEndsWith.Text = LastEndsWith
                    End If
                    ' Selection and focus go only to the box recorded in sb, and only when that
                    ' box has saved text. With sb = 2 and LastContains "ab", tbContains is
                    ' selected and focused; with sb = 2 and an empty LastContains, no box is.
                    If (Not (String.IsNullOrEmpty(LastStartsWith))) AndAlso sb = 1 Then
                        tbStartsWith.SelectionStart = 0
                        tbStartsWith.SelectionLength = tbStartsWith.Text.Length
                    ElseIf (Not (String.IsNullOrEmpty(LastContains))) AndAlso sb = 2 Then
                        tbContains.SelectionStart = 0
                        tbContains.SelectionLength = tbContains.Text.Length
                    ElseIf ((Not (String.IsNullOrEmpty(LastEndsWith)))) AndAlso sb = 3 Then
                        tbEndsWith.SelectionStart = 0
                        tbEndsWith.SelectionLength = tbEndsWith.Text.Length
                    End If
                    If (Not (LastStartsWith = "")) AndAlso sb = 1 Then
                        tbStartsWith.Focus()
                        tbStartsWith.Select()
                    ElseIf (Not (LastContains = "")) AndAlso sb = 2 Then
                        tbContains.Focus()
                        tbContains.Select()
                    ElseIf (Not (tbEndsWith.Text = "")) AndAlso sb = 3 Then
                        tbEndsWith.Focus()
                        tbEndsWith.Select()
                    End If

                    ' Puts back the box number captured before the fills.
                    LastSelectedTextBox = sb
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Level start: same set-up as the hierarchy constructor. The warning shows the level's
    ''' Cardinality and the empty result list is Members(level, Nothing). rbComplex stays enabled,
    ''' so the complex path is available.
    ''' </summary>
    Public Sub New(ByRef StartLevel As Level, Optional ByVal Who As String = "")
        whoiscalling = Who
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        cbSimpleMaxMembers.Items.Clear()
        cbMaxMembers.Items.Clear()
        For Each max As Integer In [Enum].GetValues(GetType(MaxMembersEnum))
            cbSimpleMaxMembers.Items.Add(max)
            cbMaxMembers.Items.Add(max)
        Next max
        PrepareHeaderIcons()
        ' ButtonComplex stays disabled until complex mode is checked.
        ButtonComplex.Enabled = False
        mvarStartLevel = StartLevel
        ' Replace all instances of x in LabelWarning3.Text with the number of members
        LabelWarning3.Text = Replace(LabelWarning3.Text, " x ", " " & mvarStartLevel.Cardinality.ToString & " ")
        ' Create array
        mvarMembers = New Members(mvarStartLevel, Nothing)

        rbSimple.Checked = True
        ' Set the initial state of buttons
        Me.KeyPreview = True
        cbMaxMembers.SelectedIndex = 10

    End Sub
    ''' <summary>
    ''' Member start: the warning uses TrueChildCount, and the result list is built on the member's
    ''' Level with the member as second argument. Searches from here go through GetChildrenByFilter
    ''' on the member.
    ''' </summary>
    Public Sub New(ByRef StartMember As Member, Optional ByVal Who As String = "")
        whoiscalling = Who
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        cbSimpleMaxMembers.Items.Clear()
        cbMaxMembers.Items.Clear()
        For Each max As Integer In [Enum].GetValues(GetType(MaxMembersEnum))
            cbSimpleMaxMembers.Items.Add(max)
            cbMaxMembers.Items.Add(max)
        Next max
        PrepareHeaderIcons()
        ButtonComplex.Enabled = False
        mvarStartMember = StartMember
        ' Replace all instances of x in LabelWarning3.Text with the number of members
        LabelWarning3.Text = Replace(LabelWarning3.Text, "x", mvarStartMember.TrueChildCount.ToString)
        ' Create array
        mvarMembers = New Members(mvarStartMember.Level, mvarStartMember)

        ' Set the initial state of buttons
        rbSimple.Checked = True
        Me.KeyPreview = True
        ' Index 10 is 50000 in the first/last-X count list.
        cbMaxMembers.SelectedIndex = 10


    End Sub

    ' localization
    ' -----------------------------------------------------------------
    Private Sub SetLocalization()
        ' Every text comes from the CubePlayerLocalization resources under their current Culture.
        ' Any exception is swallowed, leaving the texts set so far in place. Runs from
        ' PrepareHeaderIcons during construction and again from ResetLocalization.
        Try

            ' default localization settings
            '-------------------------------------------------------------------------------------------------
            Dim sMessage As String = ""
            ' Gives the resource class an explicit culture when none is set, so the lookups below
            ' and the help-language check read a set Culture.
            If My.Resources.CubePlayerLocalization.Culture Is Nothing Then
                My.Resources.CubePlayerLocalization.Culture = System.Globalization.CultureInfo.CreateSpecificCulture("")
            End If

            ' localization strings
            ' ------------------- 
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_SELECT_MEMBERS_CAPTION
            PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_SELECT_MEMBERS_TITLE
            LabelWarning1.Text = My.Resources.CubePlayerLocalization.ELEMENT_WARNING_1
            LabelWarning2.Text = My.Resources.CubePlayerLocalization.ELEMENT_WARNING_2
            LabelWarning3.Text = My.Resources.CubePlayerLocalization.ELEMENT_WARNING_3
            ' ------------------- 
            If Not String.IsNullOrEmpty(whoiscalling) Then
                If whoiscalling = "TableSource" AndAlso mvarStartLevel IsNot Nothing Then
                    LabelWarning3.Text = My.Resources.CubePlayerLocalization.Z00007_RETURN_LEVEL_MEMBERS & vbCrLf & LabelWarning3.Text
                ElseIf whoiscalling = "TableSource" AndAlso mvarStartMember IsNot Nothing Then
                    LabelWarning3.Text = My.Resources.CubePlayerLocalization.Z00007_RETURN_MEMBER_CHILDREN & vbCrLf & LabelWarning3.Text
                ElseIf whoiscalling = "DesignerSearch" Then
                    LabelWarning3.Text = My.Resources.CubePlayerLocalization.Z00007_RETURN_LIST_OF_MEMBERS & vbCrLf & LabelWarning3.Text
                ElseIf whoiscalling = "Designer" Then
                    LabelWarning3.Text = LabelWarning3.Text
                End If
            End If

            ' The count is substituted again because the warning text was just reloaded from
            ' resources. A hierarchy start has no case here.
            Select Case True
                Case mvarStartLevel IsNot Nothing
                    ' Replace all instances of x in LabelWarning3.Text with the number of members
                    LabelWarning3.Text = Replace(LabelWarning3.Text, " x ", " " & mvarStartLevel.Cardinality.ToString & " ")
                Case mvarStartMember IsNot Nothing
                    ' Replace all instances of x in LabelWarning3.Text with the number of members
                    LabelWarning3.Text = Replace(LabelWarning3.Text, " x ", " " & mvarStartMember.TrueChildCount.ToString & " ")
            End Select

            rbSelectAll.Text = My.Resources.CubePlayerLocalization.OPTION_SELECT_ALL
            rbSimple.Text = My.Resources.CubePlayerLocalization.OPTION_SIMPLE_RESTRICTION
            rbComplex.Text = My.Resources.CubePlayerLocalization.OPTION_COMPLEX_RESTRICTION
            rbFirstX.Text = My.Resources.CubePlayerLocalization.Z00001_FIRSTX
            rbLastX.Text = My.Resources.CubePlayerLocalization.Z00001_LASTX
            GroupBoxConditions.Text = My.Resources.CubePlayerLocalization.GROUP_BOX_RETURN_ONLY_MEMBERS
            LabelValueToCompare.Text = My.Resources.CubePlayerLocalization.ELEMENT_STRING_VALUE_TO_COMPARE
            LabelMaxReturnedMembers.Text = My.Resources.CubePlayerLocalization.GROUP_BOX_MAX_NO_MEMBERS_RETURNED
            LabelFirstXMembers.Text = My.Resources.CubePlayerLocalization.GROUP_BOX_MAX_NO_MEMBERS_RETURNED
            RadioButtonSearchBegins.Text = My.Resources.CubePlayerLocalization.OPTION_BEGIN_WITH
            RadioButtonSearchContains.Text = My.Resources.CubePlayerLocalization.OPTION_CONTAIN
            RadioButtonSearchEnds.Text = My.Resources.CubePlayerLocalization.OPTION_END_WITH
            RadioButtonSearchEquals.Text = My.Resources.CubePlayerLocalization.OPTION_EQUAL_TO
            RadioButtonSearchSmallerThen.Text = My.Resources.CubePlayerLocalization.OPTION_SMALLER_THAN
            RadioButtonSearchSmallerOrEqualTo.Text = My.Resources.CubePlayerLocalization.OPTION_SMALLER_THAN_EQUAL_TO
            RadioButtonSearchGreaterThen.Text = My.Resources.CubePlayerLocalization.OPTION_GREATER_THAN
            RadioButtonSearchGreaterOrEqualTo.Text = My.Resources.CubePlayerLocalization.OPTION_GREATER_THAN_EQUAL_TO


            ChkMatchCase.Text = My.Resources.CubePlayerLocalization.Z00008_MATCH_CASE

            ChkMatchCase.Enabled = True
            ChkMatchCase.Visible = True

            ' ------------------- 
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            ' Every localization pass, including ResetLocalization, unchecks match case.
            ' InitializeDialog reapplies LastChkMatchCase, so the saved value survives only if it
            ' runs after such a pass.
            ChkMatchCase.Checked = False
            ' ------------------- 

            LabelDoublePipe.Text = My.Resources.CubePlayerLocalization.Z00017_FIND_AND_LOGICAL_OR
            btnImport.Text = My.Resources.CubePlayerLocalization.Z00019_IMPORT


        Catch ex As Exception
        End Try

    End Sub
    ' -----------------------------------------------------------------
    Private Sub PrepareHeaderIcons()
        ' Clearing the list first makes image 0 the icon loaded here. The icon goes in as a
        ' 32-bit, 32x32 image through AlphaImagelist.AddFromImage and is then shown in the header
        ' panel before the texts are localized.
        ImageListHeader.Images.Clear()
        ImageListHeader.ColorDepth = ColorDepth.Depth32Bit
        ImageListHeader.ImageSize = New Size(32, 32)
        Dim _aAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        ' The embedded resource name must match exactly; GetManifestResourceStream returns Nothing
        ' for an unknown name.
        Dim tempStream As System.IO.Stream = _aAssembly.GetManifestResourceStream("Select.Members.ico")
        Dim tempIcon As New Icon(tempStream)
        AlphaImagelist.AddFromImage(tempIcon, ImageListHeader)
        ' Dispose of the icon now that it is
        ' copied to the image list.
        tempIcon.Dispose()
        PanelTop.Image = ImageListHeader.Images(0)
        ' initialize localization
        SetLocalization()
    End Sub

    ' public properties
    ' -----------------------------------------------------------------

    Private Sub InitializeControls()
        ' Set the initial state of buttons
        cbSimpleMaxMembers.SelectedIndex = 12
        ChkMatchCase.Checked = True
    End Sub
    ' ---
    Private Sub SetStatus()
        ' Recomputes ButtonOk.Enabled from the chosen mode. Select all, first X and last X always
        ' allow OK. Complex always disables it because ButtonComplex runs that mode.
        If rbSelectAll.Checked Then ButtonOk.Enabled = True
        If rbFirstX.Checked Or rbLastX.Checked Then ButtonOk.Enabled = True
        If rbSimple.Checked = True Then
            Dim bSimpleCondition As Boolean = TextBoxMemberSearchValue.Text <> ""
            ' Simple mode needs a main value or partial-match text. In VB And binds tighter than
            ' Or, so the focus test applies only to the tbEndsWith term. With tbStartsWith = "a",
            ' OK is enabled whatever has focus; with only tbEndsWith = "z", one of the three boxes
            ' must have focus.
            Dim bStartsWith As Boolean = (tbStartsWith.Text <> "") Or (tbContains.Text <> "") Or (tbEndsWith.Text <> "") And (tbStartsWith.Focused Or tbContains.Focused Or tbEndsWith.Focused)
            ButtonOk.Enabled = bSimpleCondition Or bStartsWith
        End If
        ' For complex conditions, the button Complexcommand will be used
        If rbComplex.Checked Then ButtonOk.Enabled = False
    End Sub

    ' -----------------------------------------------------------------
    Public ReadOnly Property IsAllSelected() As Boolean
        Get
            Return mvarIsAllSelected
        End Get
    End Property
    ' -----------------------------------------------------------------
    Public ReadOnly Property IsRestrictionSelected() As Boolean
        Get
            Return mvarIsRestrictionSelected
        End Get
    End Property
    ' -----------------------------------------------------------------
    Public ReadOnly Property IsComplexSelected() As Boolean
        Get
            Return mvarIsComplexSelected
        End Get
    End Property
    ' -----------------------------------------------------------------

    Public Property AllMembers() As Boolean
        Get
            Return mvarAllMembers
        End Get
        Set(ByVal value As Boolean)
            mvarAllMembers = value
        End Set
    End Property

    Public Property Members() As Members
        Get
            Return mvarMembers
        End Get
        Set(ByVal Value As Members)
            mvarMembers = Value
        End Set
    End Property
    ''' <summary>
    ''' Joins the UniqueName of every result member with commas: members [D].[a] and [D].[b] give
    ''' "[D].[a],[D].[b]". Returns an empty string when there is no list or it is empty.
    ''' </summary>
    Public ReadOnly Property MDXCommand() As String
        Get
            Dim rValue As String = ""
            ' ----
            If mvarMembers Is Nothing = True Then Return rValue
            If mvarMembers.Count <= 0 Then Return ""

            For Each m As Member In mvarMembers
                ' ----
                If rValue <> "" Then rValue += ","
                rValue += m.UniqueName
            Next m
            ' ----
            Return rValue
        End Get
    End Property


    ''' <summary>
    ''' CheckedChanged fires for the button being unchecked as well as the one being checked, so
    ''' this can run more than once per switch. Because the Select Case reads the current Checked
    ''' states, the last call decides. Modes other than simple disable GroupBoxConditions and each
    ''' of its children; first and last X enable only the count list; complex enables only
    ''' ButtonComplex. SetStatus then recomputes OK.
    ''' </summary>
    Private Sub RadioButton_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbSimple.CheckedChanged, rbSelectAll.CheckedChanged, rbFirstX.CheckedChanged, rbLastX.CheckedChanged, rbComplex.CheckedChanged
        Dim i As Integer
        'Set options for buttons for all other selections
        Select Case True
            Case rbSelectAll.Checked
                ' Can not have additional restrictions nor number of returned members
                LabelFirstXMembers.Enabled = False
                cbMaxMembers.Enabled = False
                ' Can not be complex nor simple selection
                If GroupBoxConditions.Enabled = True Then
                    For i = 0 To GroupBoxConditions.Controls.Count - 1
                        GroupBoxConditions.Controls(i).Enabled = False
                    Next
                    GroupBoxConditions.Enabled = False
                End If
                ButtonComplex.Enabled = False

            Case rbFirstX.Checked ' FirsX X members
                LabelFirstXMembers.Enabled = True
                cbMaxMembers.Enabled = True
                ' Can not be complex nor simple selection
                If GroupBoxConditions.Enabled = True Then
                    For i = 0 To GroupBoxConditions.Controls.Count - 1
                        GroupBoxConditions.Controls(i).Enabled = False
                    Next
                    GroupBoxConditions.Enabled = False
                End If
                ButtonComplex.Enabled = False

            Case rbLastX.Checked ' LastX X members
                LabelFirstXMembers.Enabled = True
                cbMaxMembers.Enabled = True
                ' Can not be complex nor simple selection
                If GroupBoxConditions.Enabled = True Then
                    For i = 0 To GroupBoxConditions.Controls.Count - 1
                        GroupBoxConditions.Controls(i).Enabled = False
                    Next
                    GroupBoxConditions.Enabled = False
                End If
                ButtonComplex.Enabled = False

            Case rbSimple.Checked
                ' Enable GroupBoxConditions for evaluating simpleCondition and 
                GroupBoxConditions.Enabled = True
                LabelFirstXMembers.Enabled = False
                cbMaxMembers.Enabled = False
                ' Re-enables every child of the condition box, including the comparison buttons
                ' and the partial-match boxes.
                For i = 0 To GroupBoxConditions.Controls.Count - 1
                    GroupBoxConditions.Controls(i).Enabled = True
                Next
                ButtonComplex.Enabled = False
                ' remaining buttons
                If cbSimpleMaxMembers.SelectedIndex < 0 Then cbSimpleMaxMembers.SelectedIndex = 10
                ' include member properties
                Try
                    ' Starts unchecked and disabled, then is enabled only when the relevant level
                    ' has properties: the start level itself, or for a member start the level
                    ' after its ParentLevel. Exit Try and any exception leave it disabled, and a
                    ' hierarchy start never enables it.
                    ChkIncludeMemberProperty.Checked = False
                    ChkIncludeMemberProperty.Enabled = False
                    If mvarStartLevel IsNot Nothing Then
                        ChkIncludeMemberProperty.Enabled = mvarStartLevel.LevelProperties.Count > 0
                    ElseIf mvarStartMember IsNot Nothing Then
                        If mvarStartMember.ParentLevel Is Nothing Then Exit Try
                        If mvarStartMember.ParentLevel.NextLevel Is Nothing Then Exit Try
                        ChkIncludeMemberProperty.Enabled = mvarStartMember.ParentLevel.NextLevel.LevelProperties.Count > 0
                    End If
                Catch ex As Exception
                End Try

                ' Puts the caret in tbStartsWith whenever simple mode is chosen.
                Me.tbStartsWith.Select()
            Case rbComplex.Checked
                LabelFirstXMembers.Enabled = False
                cbMaxMembers.Enabled = False
                ButtonComplex.Enabled = True
                If GroupBoxConditions.Enabled = True Then
                    For i = 0 To GroupBoxConditions.Controls.Count - 1
                        GroupBoxConditions.Controls(i).Enabled = False
                    Next
                    GroupBoxConditions.Enabled = False
                End If
        End Select
        SetStatus()
    End Sub

    ''' <summary>
    ''' Records the newly checked comparison for InitializeDialog and refreshes OK.
    ''' </summary>
    Private Sub RadioButtonSearch_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonSearchGreaterOrEqualTo.CheckedChanged, RadioButtonSearchSmallerOrEqualTo.CheckedChanged, RadioButtonSearchSmallerThen.CheckedChanged, RadioButtonSearchGreaterThen.CheckedChanged, RadioButtonSearchEquals.CheckedChanged, RadioButtonSearchEnds.CheckedChanged, RadioButtonSearchContains.CheckedChanged, RadioButtonSearchBegins.CheckedChanged
        SetLastRadioButton()
        SetStatus()
    End Sub
    ''' <summary>
    ''' Stores the Name of the first checked comparison button. If none is checked, the previous
    ''' value remains.
    ''' </summary>
    Private Sub SetLastRadioButton()
        If RadioButtonSearchEquals.Checked = True Then
            LastRadioButton = RadioButtonSearchEquals.Name.ToString
        ElseIf RadioButtonSearchContains.Checked = True Then
            LastRadioButton = RadioButtonSearchContains.Name.ToString
        ElseIf RadioButtonSearchBegins.Checked = True Then
            LastRadioButton = RadioButtonSearchBegins.Name.ToString
        ElseIf RadioButtonSearchEquals.Checked = True Then
            LastRadioButton = RadioButtonSearchEquals.Name.ToString
        ElseIf RadioButtonSearchEnds.Checked = True Then
            LastRadioButton = RadioButtonSearchEnds.Name.ToString
        ElseIf RadioButtonSearchSmallerThen.Checked = True Then
            LastRadioButton = RadioButtonSearchSmallerThen.Name.ToString
        ElseIf RadioButtonSearchSmallerOrEqualTo.Checked = True Then
            LastRadioButton = RadioButtonSearchSmallerOrEqualTo.Name.ToString
        ElseIf RadioButtonSearchGreaterThen.Checked = True Then
            LastRadioButton = RadioButtonSearchGreaterThen.Name.ToString
        ElseIf RadioButtonSearchGreaterOrEqualTo.Checked = True Then
            LastRadioButton = RadioButtonSearchGreaterOrEqualTo.Name.ToString
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the text into LastRestriction and, when it is non-empty, clears the three
    ''' partial-match boxes, so typing never leaves both kinds of value filled. Clearing the boxes
    ''' does not clear this box in turn, because their handlers act only on non-empty text.
    ''' </summary>
    Private Sub TextBoxMemberSearchValue_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxMemberSearchValue.TextChanged
        LastRestriction = TextBoxMemberSearchValue.Text
        If Not String.IsNullOrEmpty(TextBoxMemberSearchValue.Text) Then
            tbStartsWith.Text = ""
            tbContains.Text = ""
            tbEndsWith.Text = ""
        End If
        SetStatus()

    End Sub

    ''' <summary>
    ''' Hides with mvarDialogOk False; mvarMembers keeps whatever it held, such as the empty list
    ''' from the constructor.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        mvarDialogOk = False
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Picks the help language from the resource culture name: hr-HR opens Croatian help and every
    ''' other culture ends in English help. Errors while opening help are ignored.
    ''' </summary>
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        ' show help
        Try
            If My.Resources.CubePlayerLocalization.Culture IsNot Nothing Then
                '    ___________________________________________________________________________________________
                Dim language As String = My.Resources.CubePlayerLocalization.Culture.Name.ToString
                Select Case True
                    Case language = "hr-HR"
                        Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HELP_ADD_MEMBERS_HELP_BUTTON, Connectors.MSOlap80.Constants.LanguageEnum.Croatian)
                        Return
                    Case language = ""
                        Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HELP_ADD_MEMBERS_HELP_BUTTON, Connectors.MSOlap80.Constants.LanguageEnum.English)
                        Return
                End Select
            End If
            Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HELP_ADD_MEMBERS_HELP_BUTTON, Connectors.MSOlap80.Constants.LanguageEnum.English)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Imports search values from a spreadsheet chosen in FrmLoadFromFileExcel, joining one
    ''' column's cells with || into the main search value.
    ''' </summary>
    Private Sub LoadFromExcel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        Dim str As String = ""
        Dim FlexGrid As C1.Win.C1FlexGrid.C1FlexGrid

        Dim array() As String
        Dim startvalue As Integer

        Try
            Dim fm As New FrmLoadFromFileExcel("")
            fm.LastFolder = LastFolderLoadFromExcel
            fm.LastFile = LastFileLoadFromExcel
            fm.LastExcel = LastExcelLoadFromExcel
            fm.StartPosition = FormStartPosition.CenterParent

            If fm.ShowDialog(Me) = DialogResult.OK Then
                LastFolderLoadFromExcel = fm.LastFolder
                LastFileLoadFromExcel = fm.LastFile
                LastExcelLoadFromExcel = fm.LastExcel

                FlexGrid = fm.Grid

                ReDim array(FlexGrid.Rows.Count - 2)
                Try
                    startvalue = 0
                    ' The column read is the grid's ColSel when it is positive, otherwise column
                    ' 0; ColSel = 2 reads column 2.
                    If Not fm.Grid.ColSel <= 0 Then
                        startvalue = fm.Grid.ColSel
                    End If

                    ' Row 0 is skipped. Each cell that is not Nothing is appended, followed by ||.
                    For i As Integer = 1 To FlexGrid.Rows.Count - 1
                        If Not FlexGrid.Item(i, startvalue) Is Nothing Then
                            str += FlexGrid.Item(i, startvalue).ToString + "||"
                        End If
                    Next

                    ' Drops the trailing separator: cells A and B build "A||B||", which becomes
                    ' "A||B".
                    str = str.Substring(0, str.Length - 2)


                Catch ex As Exception
                    MessageBox.Show("Error during load from Excel" & vbCrLf & vbCrLf & If(ex.InnerException, ex).ToString,
                                    "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
                ' Writing the joined text raises the main box's TextChanged handler, which clears
                ' the three partial-match boxes when the text is non-empty.
                TextBoxMemberSearchValue.Text = str
            Else
                LastFolderLoadFromExcel = fm.LastFolder
                LastFileLoadFromExcel = fm.LastFile
                LastExcelLoadFromExcel = fm.LastExcel
            End If
        Catch ex As Exception
            MessageBox.Show("Error filing text box with string" & vbCrLf & vbCrLf & If(ex.InnerException, ex).ToString,
                            "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the first-X or last-X query as one condition: operator OperatorNone, the given
    ''' condition type, a single-space value and MaxCount from cbMaxMembers (index 3 gives 1000).
    ''' Level starts use GetMembersByFilter, hierarchy starts search from the first level with
    ''' GetMembersByFilterFromHierarchy, and member starts use GetChildrenByFilter. Each branch
    ''' stores the generated MDX in MdxSearch, then the dialog is accepted and hidden.
    ''' </summary>
    Private Sub GetMembers(ByVal condition As SearchConditionTypeEnum)
        ' Get the search
        '_____________________________________________________________________________________________________________________
        mvarIsRestrictionSelected = True
        Dim ln As Level
        Dim ms As LevelSearch
        Dim lsc As LevelSearchCondition
        Dim lscc As LevelSearchConditions
        Dim msc As MemberSearchCondition
        Dim mscc As MemberSearchConditions
        Dim localSearch As MemberSearch

        Me.Cursor = Cursors.WaitCursor

        ' SelectedItem is a boxed Integer from MaxMembersEnum; the implicit conversion reads the
        ' count back.
        Dim MaxReturnedMembers As Integer = cbMaxMembers.SelectedItem
        If mvarStartLevel IsNot Nothing Then
            ' set the userinterface and run the query
            lscc = New LevelSearchConditions
            lsc = New LevelSearchCondition(mvarStartLevel, SearchOperatorTypeEnum.OperatorNone, condition, " ")
            lsc.MaxCount = MaxReturnedMembers
            lscc.Add(lsc)

            ms = New LevelSearch
            Me.Cursor = Cursors.WaitCursor
            ' Member properties are requested only when the checkbox is both enabled and checked.
            mvarMembers = mvarStartLevel.GetMembersByFilter(lscc, ChkIncludeMemberProperty.Enabled AndAlso ChkIncludeMemberProperty.Checked, False, False)
            MdxSearch = mvarStartLevel.SearchMDX
            Me.Cursor = Cursors.Default 'return cursor to normal
        ElseIf mvarStartHeirarchy IsNot Nothing Then
            ' set the userinterface and run the query
            lscc = New LevelSearchConditions
            lsc = New LevelSearchCondition(mvarStartHeirarchy, SearchOperatorTypeEnum.OperatorNone, condition, " ")
            lsc.MaxCount = MaxReturnedMembers
            lscc.Add(lsc)

            ms = New LevelSearch
            ln = mvarStartHeirarchy.Levels(0)
            Me.Cursor = Cursors.WaitCursor
            ' Hierarchy searches start from Levels(0) and pass the hierarchy itself as the last
            ' argument.
            mvarMembers = ln.GetMembersByFilterFromHierarchy(lscc, ChkIncludeMemberProperty.Enabled AndAlso ChkIncludeMemberProperty.Checked, True, True, mvarStartHeirarchy)
            MdxSearch = ln.SearchMDX
            Me.Cursor = Cursors.Default 'return cursor to normal
        Else
            ' set the userinterface and run the query
            mscc = New MemberSearchConditions
            msc = New MemberSearchCondition(mvarStartMember, SearchOperatorTypeEnum.OperatorNone, condition, " ")
            msc.MaxCount = MaxReturnedMembers
            mscc.Add(msc)

            localSearch = New MemberSearch
            Me.Cursor = Cursors.WaitCursor
            mvarMembers = mvarStartMember.GetChildrenByFilter(mscc, ChkIncludeMemberProperty.Enabled AndAlso ChkIncludeMemberProperty.Checked, False)
            MdxSearch = mvarStartMember.SearchMDX
            Me.Cursor = Cursors.Default 'return cursor to normal
        End If
        ' -----
        Me.Cursor = Cursors.Default 'return cursor to normal
        ' -----
        ' -----
        mvarDialogOk = True 'set the retun value for the class
        Me.Hide() 'hide the diloag
    End Sub

    ''' <summary>
    ''' Accepts the dialog for the checked mode. Select all reads the full member or child list,
    ''' first and last X go through GetMembers, simple builds one or more search conditions, and
    ''' complex delegates to an event handler or DialogSelectMembers. Every mode ends by saving the
    ''' simple count for the next InitializeDialog.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        Select Case True
            ' _________________________________________________________________________________________________________________________________________________
            Case rbSelectAll.Checked
                mvarIsAllSelected = True
                Me.Cursor = Cursors.WaitCursor
                ' With AllMembers set, select all closes at once without querying.
                If mvarAllMembers = True Then
                    mvarDialogOk = True
                    Me.Hide()
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
                If mvarStartLevel IsNot Nothing Then
                    ' MemberAlertLimit is raised to the MaxUnlimited value before the full list is
                    ' read.
                    mvarStartLevel.MemberAlertLimit = Integer.MaxValue - 1
                    mvarMembers = mvarStartLevel.AdomdMembers
                ElseIf mvarStartHeirarchy IsNot Nothing Then
                    ' A hierarchy has no member list of its own: its members come from the
                    ' first-N search over the whole hierarchy, with the unlimited count.
                    Dim lscc As New LevelSearchConditions
                    Dim lsc As New LevelSearchCondition(mvarStartHeirarchy, SearchOperatorTypeEnum.OperatorNone, SearchConditionTypeEnum.First, " ")
                    lsc.MaxCount = MaxMembersEnum.MaxUnlimited
                    lscc.Add(lsc)
                    ' Member properties are not requested for a select-all over a hierarchy.
                    mvarMembers = mvarStartHeirarchy.Levels(0).GetMembersByFilterFromHierarchy(lscc, False, True, True, mvarStartHeirarchy)
                    MdxSearch = mvarStartHeirarchy.Levels(0).SearchMDX
                Else
                    mvarStartMember.MemberAlertLimit = Integer.MaxValue - 1
                    ' For a member start, select all takes the member's AdomdChildren under the
                    ' same raised limit.
                    mvarMembers = mvarStartMember.AdomdChildren
                End If
                Me.Cursor = Cursors.Default
                mvarDialogOk = True
                Me.Hide()
                ' _________________________________________________________________________________________________________________________________________________
            Case rbFirstX.Checked = True ' FirstX members
                ' First and last X share GetMembers, which reads cbMaxMembers rather than
                ' cbSimpleMaxMembers.
                GetMembers(SearchConditionTypeEnum.First)
                ' _________________________________________________________________________________________________________________________________________________
            Case rbLastX.Checked = True ' LastX members
                GetMembers(SearchConditionTypeEnum.Last)
                '==============================================================================================================================================
            Case rbSimple.Checked = True ' Simple command
                ' Get the search
                '_____________________________________________________________________________________________________________________
                mvarIsRestrictionSelected = True
                Dim ln As Level
                Dim ms As LevelSearch
                Dim lsc As LevelSearchCondition
                Dim lscc As LevelSearchConditions
                Dim msc As MemberSearchCondition
                Dim mscc As MemberSearchConditions
                Dim localSearch As MemberSearch

                Me.Cursor = Cursors.WaitCursor
                '=============================================================
                Dim MaxReturnedMembers As Integer = cbSimpleMaxMembers.SelectedItem
                Dim SimpleMembersCommand As String = TextBoxMemberSearchValue.Text

                ' ct takes the condition of the checked comparison button. The ifs run in order
                ' and each checked one overwrites ct; with none checked, ct keeps the enum's
                ' default value.
                Dim ct As SearchConditionTypeEnum

                If RadioButtonSearchEquals.Checked = True Then
                    ct = SearchConditionTypeEnum.Equals
                End If
                If RadioButtonSearchContains.Checked = True Then
                    ct = SearchConditionTypeEnum.Contains
                End If
                If RadioButtonSearchBegins.Checked = True Then
                    ct = SearchConditionTypeEnum.BeginsWith
                End If
                If RadioButtonSearchEnds.Checked = True Then
                    ct = SearchConditionTypeEnum.EndsWith
                End If
                If RadioButtonSearchSmallerThen.Checked = True Then
                    ct = SearchConditionTypeEnum.Smaller
                End If
                If RadioButtonSearchSmallerOrEqualTo.Checked = True Then
                    ct = SearchConditionTypeEnum.SmallerOrEqual
                End If
                If RadioButtonSearchGreaterThen.Checked = True Then
                    ct = SearchConditionTypeEnum.Greater
                End If
                If RadioButtonSearchGreaterOrEqualTo.Checked = True Then
                    ct = SearchConditionTypeEnum.GreaterOrEqual
                End If

                ' set the userinterface and run the query
                If mvarStartLevel IsNot Nothing Then
                    ' Any non-empty partial-match box switches to a multi-condition search that
                    ' ignores the main value and the comparison buttons. Each non-empty box adds
                    ' one condition with the same MaxCount, and the collection is flagged
                    ' isMulitple.
                    If (Not (tbStartsWith.Text = "")) Or (Not (tbContains.Text = "")) Or (Not (tbEndsWith.Text = "")) Then
                        Dim isMultipleSearch As Boolean = True
                        Dim searchCase As String = tbStartsWith.Text & tbContains.Text & tbEndsWith.Text
                        ' isMultipleSearch is False when the combined box text has no upper-case
                        ' letters, and True otherwise: "ab" + "" + "cd" gives "abcd" and False,
                        ' while "Ab" gives True. It goes in the argument position where the
                        ' single-condition branch passes ChkMatchCase.Checked.
                        If searchCase.ToLower = searchCase Then isMultipleSearch = False
                        lscc = New LevelSearchConditions With {
                            .isMulitple = True
                        }
                        If Not (tbStartsWith.Text = "") Then
                            lsc = New LevelSearchCondition(mvarStartLevel, SearchOperatorTypeEnum.OperatorNone, SearchConditionTypeEnum.BeginsWith, tbStartsWith.Text)
                            lsc.MaxCount = MaxReturnedMembers
                            lscc.Add(lsc)
                        End If
                        If Not (tbContains.Text = "") Then
                            lsc = New LevelSearchCondition(mvarStartLevel, SearchOperatorTypeEnum.OperatorNone, SearchConditionTypeEnum.Contains, tbContains.Text)
                            lsc.MaxCount = MaxReturnedMembers
                            lscc.Add(lsc)
                        End If
                        If Not (tbEndsWith.Text = "") Then
                            lsc = New LevelSearchCondition(mvarStartLevel, SearchOperatorTypeEnum.OperatorNone, SearchConditionTypeEnum.EndsWith, tbEndsWith.Text)
                            lsc.MaxCount = MaxReturnedMembers
                            lscc.Add(lsc)
                        End If

                        ms = New LevelSearch
                        Me.Cursor = Cursors.WaitCursor
                        mvarMembers = mvarStartLevel.GetMembersByFilter(lscc, ChkIncludeMemberProperty.Enabled AndAlso ChkIncludeMemberProperty.Checked, isMultipleSearch, False)
                        MdxSearch = mvarStartLevel.SearchMDX
                        Me.Cursor = Cursors.Default 'return cursor to normal
                    Else

                        ' Single condition: the main value compared with ct, under ChkMatchCase.
                        lscc = New LevelSearchConditions
                        lsc = New LevelSearchCondition(mvarStartLevel, SearchOperatorTypeEnum.OperatorNone, ct, SimpleMembersCommand)
                        lsc.MaxCount = MaxReturnedMembers
                        lscc.Add(lsc)

                        ms = New LevelSearch
                        Me.Cursor = Cursors.WaitCursor
                        mvarMembers = mvarStartLevel.GetMembersByFilter(lscc, ChkIncludeMemberProperty.Enabled AndAlso ChkIncludeMemberProperty.Checked, ChkMatchCase.Checked, False)
                        MdxSearch = mvarStartLevel.SearchMDX
                        Me.Cursor = Cursors.Default 'return cursor to normal
                    End If
                ElseIf mvarStartHeirarchy IsNot Nothing Then
                    ' Exceptions in the hierarchy branch are swallowed, so a failed query still
                    ' reaches the lines below that accept and hide the form, with mvarMembers
                    ' unchanged.
                    Try
                        If (Not (tbStartsWith.Text = "")) Or (Not (tbContains.Text = "")) Or (Not (tbEndsWith.Text = "")) Then
                            Dim isMultipleSearch As Boolean = True
                            Dim searchCase As String = tbStartsWith.Text & tbContains.Text & tbEndsWith.Text
                            If searchCase.ToLower = searchCase Then isMultipleSearch = False
                            lscc = New LevelSearchConditions With {
                                .isMulitple = True
                            }
                            If Not (tbStartsWith.Text = "") Then
                                lsc = New LevelSearchCondition(mvarStartHeirarchy, SearchOperatorTypeEnum.OperatorNone, SearchConditionTypeEnum.BeginsWith, tbStartsWith.Text)
                                lsc.MaxCount = MaxReturnedMembers
                                lscc.Add(lsc)
                            End If
                            If Not (tbContains.Text = "") Then
                                lsc = New LevelSearchCondition(mvarStartHeirarchy, SearchOperatorTypeEnum.OperatorNone, SearchConditionTypeEnum.Contains, tbContains.Text)
                                lsc.MaxCount = MaxReturnedMembers
                                lscc.Add(lsc)
                            End If
                            If Not (tbEndsWith.Text = "") Then
                                lsc = New LevelSearchCondition(mvarStartHeirarchy, SearchOperatorTypeEnum.OperatorNone, SearchConditionTypeEnum.EndsWith, tbEndsWith.Text)
                                lsc.MaxCount = MaxReturnedMembers
                                lscc.Add(lsc)
                            End If

                            ms = New LevelSearch
                            ' As in GetMembers, hierarchy searches start from Levels(0), pass the
                            ' hierarchy as the last argument and pass True where the level branch
                            ' passes False.
                            ln = mvarStartHeirarchy.Levels(0)
                            Me.Cursor = Cursors.WaitCursor
                            mvarMembers = ln.GetMembersByFilterFromHierarchy(lscc, ChkIncludeMemberProperty.Enabled AndAlso ChkIncludeMemberProperty.Checked, isMultipleSearch, True, mvarStartHeirarchy)
                            MdxSearch = ln.SearchMDX
                            Me.Cursor = Cursors.Default 'return cursor to normal
                        Else

                            lscc = New LevelSearchConditions
                            lsc = New LevelSearchCondition(mvarStartHeirarchy, SearchOperatorTypeEnum.OperatorNone, ct, SimpleMembersCommand)
                            lsc.MaxCount = MaxReturnedMembers
                            lscc.Add(lsc)

                            ms = New LevelSearch
                            ln = mvarStartHeirarchy.Levels(0)
                            Me.Cursor = Cursors.WaitCursor
                            mvarMembers = ln.GetMembersByFilterFromHierarchy(lscc, ChkIncludeMemberProperty.Enabled AndAlso ChkIncludeMemberProperty.Checked, ChkMatchCase.Checked, True, mvarStartHeirarchy)
                            MdxSearch = ln.SearchMDX
                            Me.Cursor = Cursors.Default 'return cursor to normal
                        End If
                    Catch ex As Exception
                    End Try
                Else
                    ' Member starts search the member's children with MemberSearchConditions, in
                    ' the same two shapes as the level branch.
                    If (Not (tbStartsWith.Text = "")) Or (Not (tbContains.Text = "")) Or (Not (tbEndsWith.Text = "")) Then
                        Dim isMultipleSearch As Boolean = True
                        Dim searchCase As String = tbStartsWith.Text & tbContains.Text & tbEndsWith.Text
                        If searchCase.ToLower = searchCase Then isMultipleSearch = False
                        mscc = New MemberSearchConditions With {
                            .isMulitple = True
                        }
                        If Not (tbStartsWith.Text = "") Then
                            msc = New MemberSearchCondition(mvarStartMember, SearchOperatorTypeEnum.OperatorNone, SearchConditionTypeEnum.BeginsWith, tbStartsWith.Text)
                            msc.MaxCount = MaxReturnedMembers
                            mscc.Add(msc)
                        End If
                        If Not (tbContains.Text = "") Then
                            msc = New MemberSearchCondition(mvarStartMember, SearchOperatorTypeEnum.OperatorNone, SearchConditionTypeEnum.Contains, tbContains.Text)
                            msc.MaxCount = MaxReturnedMembers
                            mscc.Add(msc)
                        End If
                        If Not (tbEndsWith.Text = "") Then
                            msc = New MemberSearchCondition(mvarStartMember, SearchOperatorTypeEnum.OperatorNone, SearchConditionTypeEnum.EndsWith, tbEndsWith.Text)
                            msc.MaxCount = MaxReturnedMembers
                            mscc.Add(msc)
                        End If

                        localSearch = New MemberSearch
                        Me.Cursor = Cursors.WaitCursor
                        mvarMembers = mvarStartMember.GetChildrenByFilter(mscc, ChkIncludeMemberProperty.Enabled AndAlso ChkIncludeMemberProperty.Checked, isMultipleSearch)
                        MdxSearch = mvarStartMember.SearchMDX
                        Me.Cursor = Cursors.Default 'return cursor to normal
                    Else
                        mscc = New MemberSearchConditions
                        msc = New MemberSearchCondition(mvarStartMember, SearchOperatorTypeEnum.OperatorNone, ct, SimpleMembersCommand)
                        msc.MaxCount = MaxReturnedMembers
                        mscc.Add(msc)

                        localSearch = New MemberSearch
                        Me.Cursor = Cursors.WaitCursor
                        mvarMembers = mvarStartMember.GetChildrenByFilter(mscc, ChkIncludeMemberProperty.Enabled AndAlso ChkIncludeMemberProperty.Checked, ChkMatchCase.Checked)
                        MdxSearch = mvarStartMember.SearchMDX
                        Me.Cursor = Cursors.Default 'return cursor to normal
                    End If
                End If
                ' _____________________________________________________________________________________________________________________
                Me.Cursor = Cursors.Default 'return cursor to normal
                ' _____________________________________________________________________________________________________________________

                mvarDialogOk = True 'set the retun value for the class
                Me.Hide() 'hide the dialog
            ' Complex mode first offers the search to OnComplexSearch handlers. If one sets the
            ' flag, its members are kept, with an empty list created when it returned Nothing.
            ' Otherwise DialogSelectMembers runs modally, and its members and MDX are copied only
            ' when it reports DialogOk.
            Case rbComplex.Checked = True ' complex command
                ' _________________________________________________________________________________________________________________________________________________
                mvarIsComplexSelected = True
                If mvarStartLevel IsNot Nothing Then
                    Dim cancel As Boolean = False
                    RaiseEvent OnComplexSearch(mvarStartLevel.ObjectType, cancel, mvarMembers)
                    If cancel = True Then 'hide the dialog
                        mvarDialogOk = True
                        If mvarMembers Is Nothing Then mvarMembers = New Members(mvarStartLevel, Nothing)
                    Else ' run default complex search
                        '================================
                        Dim dlg As DialogSelectMembers = New DialogSelectMembers(mvarStartLevel)
                        ' Only the level variant passes the image lists to the child dialog and
                        ' sets its button icons.
                        dlg.ImageList16 = ImageList16
                        dlg.ImageList16Olap = ImageList16Olap
                        dlg.SetButtonIcons()
                        dlg.ShowDialog()
                        If dlg.DialogOk = True Then
                            mvarDialogOk = True
                            mvarMembers = dlg.Members
                            MdxSearch = dlg.MDXSearchCommand

                        Else
                            mvarDialogOk = False
                        End If
                    End If
                Else
                    '===============================================================
                    Dim cancel As Boolean = False
                    RaiseEvent OnComplexSearch(mvarStartMember.ObjectType, cancel, mvarMembers)
                    If cancel = True Then 'hide the dialog
                        mvarDialogOk = True
                        If mvarMembers Is Nothing Then mvarMembers = New Members(mvarStartLevel, Nothing)
                    Else ' run default complex search
                        '================================
                        Dim dlg As DialogSelectMembers = New DialogSelectMembers(mvarStartMember)
                        dlg.ShowDialog()
                        If dlg.DialogOk Then
                            MdxSearch = dlg.MDXSearchCommand
                            mvarDialogOk = True
                            mvarMembers = dlg.Members
                        Else
                            mvarDialogOk = False
                        End If
                        dlg.Close()
                    End If
                End If
                ' The form hides only on success, so a cancelled child dialog returns the user to
                ' this one.
                If mvarDialogOk = True Then
                    Me.Hide() 'hide the main dialog
                End If
        End Select
        Me.Cursor = Cursors.Default 'return cursor to normal
        ' Saved for every mode, including first and last X, which took their count from
        ' cbMaxMembers.
        LastReturnedMembersNumber = cbSimpleMaxMembers.SelectedItem.ToString
    End Sub
    ''' <summary>
    ''' Handles ButtonComplex, which RadioButton_CheckedChanged enables only while complex mode is
    ''' checked. It mirrors OnButtonOkClick, except that the simple branch ignores the partial-match
    ''' boxes, select all has no hierarchy case, the complex branch seeds DialogSelectMembers with
    ''' the current value and count index, and LastReturnedMembersNumber is not saved.
    ''' </summary>
    Private Sub OnButtonComplex(ByVal MySender As System.Object, ByVal e As System.EventArgs) Handles ButtonComplex.Click
        '=============================================================================
        Select Case True
            ' _________________________________________________________________________________________________________________________________________________
            Case rbSelectAll.Checked
                mvarIsAllSelected = True
                Me.Cursor = Cursors.WaitCursor
                If mvarAllMembers = True Then
                    mvarDialogOk = True
                    Me.Hide()
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
                If mvarStartLevel IsNot Nothing Then
                    mvarStartLevel.MemberAlertLimit = Integer.MaxValue - 1
                    mvarMembers = mvarStartLevel.AdomdMembers
                Else
                    mvarStartMember.MemberAlertLimit = Integer.MaxValue - 1
                    mvarMembers = mvarStartMember.AdomdChildren
                End If
                Me.Cursor = Cursors.Default
                mvarDialogOk = True
                Me.Hide()
                ' _________________________________________________________________________________________________________________________________________________
            Case rbFirstX.Checked = True ' FirstX members
                GetMembers(SearchConditionTypeEnum.First)
                ' _________________________________________________________________________________________________________________________________________________
            Case rbLastX.Checked = True ' LastX members
                GetMembers(SearchConditionTypeEnum.Last)
                '==============================================================================================================================================
            Case rbSimple.Checked = True ' Simple command
                ' Get the search
                '_____________________________________________________________________________________________________________________
                mvarIsRestrictionSelected = True
                Dim ln As Level
                Dim ms As LevelSearch
                Dim lsc As LevelSearchCondition
                Dim lscc As LevelSearchConditions
                Dim msc As MemberSearchCondition
                Dim mscc As MemberSearchConditions
                Dim localSearch As MemberSearch

                Me.Cursor = Cursors.WaitCursor
                '=============================================================
                Dim MaxReturnedMembers As Integer = cbSimpleMaxMembers.SelectedItem
                Dim SimpleMembersCommand As String = TextBoxMemberSearchValue.Text

                Dim ct As SearchConditionTypeEnum

                If RadioButtonSearchEquals.Checked = True Then
                    ct = SearchConditionTypeEnum.Equals
                End If
                If RadioButtonSearchContains.Checked = True Then
                    ct = SearchConditionTypeEnum.Contains
                End If
                If RadioButtonSearchBegins.Checked = True Then
                    ct = SearchConditionTypeEnum.BeginsWith
                End If
                If RadioButtonSearchEnds.Checked = True Then
                    ct = SearchConditionTypeEnum.EndsWith
                End If
                If RadioButtonSearchSmallerThen.Checked = True Then
                    ct = SearchConditionTypeEnum.Smaller
                End If
                If RadioButtonSearchSmallerOrEqualTo.Checked = True Then
                    ct = SearchConditionTypeEnum.SmallerOrEqual
                End If
                If RadioButtonSearchGreaterThen.Checked = True Then
                    ct = SearchConditionTypeEnum.Greater
                End If
                If RadioButtonSearchGreaterOrEqualTo.Checked = True Then
                    ct = SearchConditionTypeEnum.GreaterOrEqual
                End If

                ' set the userinterface and run the query
                If mvarStartLevel IsNot Nothing Then
                    lscc = New LevelSearchConditions
                    lsc = New LevelSearchCondition(mvarStartLevel, SearchOperatorTypeEnum.OperatorNone, ct, SimpleMembersCommand)
                    lsc.MaxCount = MaxReturnedMembers
                    lscc.Add(lsc)

                    ms = New LevelSearch
                    Me.Cursor = Cursors.WaitCursor
                    mvarMembers = mvarStartLevel.GetMembersByFilter(lscc, ChkIncludeMemberProperty.Enabled AndAlso ChkIncludeMemberProperty.Checked, ChkMatchCase.Checked, False)
                    MdxSearch = mvarStartLevel.SearchMDX
                    Me.Cursor = Cursors.Default 'return cursor to normal
                ElseIf mvarStartHeirarchy IsNot Nothing Then
                    ' Hierarchy errors are swallowed here too, and the form is still accepted and
                    ' hidden.
                    Try
                        lscc = New LevelSearchConditions
                        lsc = New LevelSearchCondition(mvarStartHeirarchy, SearchOperatorTypeEnum.OperatorNone, ct, SimpleMembersCommand)
                        lsc.MaxCount = MaxReturnedMembers
                        lscc.Add(lsc)

                        ms = New LevelSearch
                        ln = mvarStartHeirarchy.Levels(0)
                        Me.Cursor = Cursors.WaitCursor
                        mvarMembers = ln.GetMembersByFilterFromHierarchy(lscc, ChkIncludeMemberProperty.Enabled AndAlso ChkIncludeMemberProperty.Checked, ChkMatchCase.Checked, True, mvarStartHeirarchy)
                        MdxSearch = ln.SearchMDX
                        Me.Cursor = Cursors.Default 'return cursor to normal
                    Catch ex As Exception
                    End Try
                Else
                    mscc = New MemberSearchConditions
                    msc = New MemberSearchCondition(mvarStartMember, SearchOperatorTypeEnum.OperatorNone, ct, SimpleMembersCommand)
                    msc.MaxCount = MaxReturnedMembers
                    mscc.Add(msc)

                    localSearch = New MemberSearch
                    Me.Cursor = Cursors.WaitCursor
                    mvarMembers = mvarStartMember.GetChildrenByFilter(mscc, ChkIncludeMemberProperty.Enabled AndAlso ChkIncludeMemberProperty.Checked, ChkMatchCase.Checked)
                    MdxSearch = mvarStartMember.SearchMDX
                    Me.Cursor = Cursors.Default 'return cursor to normal
                End If
                ' _____________________________________________________________________________________________________________________
                Me.Cursor = Cursors.Default 'return cursor to normal
                ' _____________________________________________________________________________________________________________________

                mvarDialogOk = True 'set the retun value for the class
                Me.Hide() 'hide the dialog
            Case rbComplex.Checked = True ' complex command
                ' _________________________________________________________________________________________________________________________________________________
                mvarIsComplexSelected = True
                ' _________________________________________________________________________________________________________________________________________________
                If mvarStartLevel IsNot Nothing Then
                    Dim cancel As Boolean = False
                    RaiseEvent OnComplexSearch(mvarStartLevel.ObjectType, cancel, mvarMembers)
                    If cancel = True Then 'hide the dialog
                        mvarDialogOk = True
                        If mvarMembers Is Nothing Then mvarMembers = New Members(mvarStartLevel, Nothing)
                    Else ' run default complex search
                        '================================
                        Dim dlg As DialogSelectMembers = New DialogSelectMembers(mvarStartLevel)
                        dlg.ImageList16 = ImageList16
                        dlg.ImageList16Olap = ImageList16Olap
                        dlg.SetButtonIcons()
                        ' Carries the main search value and the simple count index into the child
                        ' dialog, so it opens with the same restriction.
                        dlg.MemberSearchValue.Text = TextBoxMemberSearchValue.Text
                        dlg.MaxMembers.SelectedIndex = cbSimpleMaxMembers.SelectedIndex
                        dlg.ShowDialog()
                        If dlg.DialogOk = True Then
                            mvarDialogOk = True
                            mvarMembers = dlg.Members
                            MdxSearch = dlg.MDXSearchCommand

                        Else
                            mvarDialogOk = False
                        End If
                    End If
                Else
                    '===============================================================
                    Dim cancel As Boolean = False
                    RaiseEvent OnComplexSearch(mvarStartMember.ObjectType, cancel, mvarMembers)
                    If cancel = True Then 'hide the dialog
                        mvarDialogOk = True
                        If mvarMembers Is Nothing Then mvarMembers = New Members(mvarStartLevel, Nothing)
                    Else ' run default complex search
                        '================================
                        Dim dlg As DialogSelectMembers = New DialogSelectMembers(mvarStartMember)
                        dlg.MemberSearchValue.Text = TextBoxMemberSearchValue.Text
                        dlg.MaxMembers.SelectedIndex = cbSimpleMaxMembers.SelectedIndex
                        dlg.ShowDialog()
                        If dlg.DialogOk Then
                            MdxSearch = dlg.MDXSearchCommand
                            mvarDialogOk = True
                            mvarMembers = dlg.Members
                        Else
                            mvarDialogOk = False
                        End If
                        dlg.Close()
                    End If
                End If
                If mvarDialogOk = True Then
                    Me.Hide() 'hide the main dialog
                End If
        End Select
        Me.Cursor = Cursors.Default 'return cursor to normal
        ' ---------

    End Sub
    ''' <summary>
    ''' Catches keys pressed in any child control because the constructors set KeyPreview. Enter
    ''' goes through OnButtonOkClick only while OK is enabled, so the SetStatus rules also govern
    ''' the keyboard; Escape cancels.
    ''' </summary>
    Private Sub OnFormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        'Return If the user presses ENTER...
        Select Case e.KeyCode
            Case Keys.Enter
                If ButtonOk.Enabled Then
                    OnButtonOkClick(Nothing, EventArgs.Empty)
                End If
            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)
        End Select
    End Sub
    ''' <summary>
    ''' Takes the button images from positions 167, 168 and 169 of ImageList16, which must be
    ''' assigned first. If the list is missing or too short, the exception is ignored and InitColors
    ''' still runs.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            ButtonHelp.Image = ImageList16.Images(167)
            ButtonOk.Image = ImageList16.Images(168)
            ButtonCancel.Image = ImageList16.Images(169)
            Me.Icon = Global.GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
        Catch ex As Exception
        End Try
        ' ---
        InitColors()

    End Sub

    ''' <summary>
    ''' Chooses the C1 visual style from the exact type of the current ToolStripManager renderer.
    ''' Select Case on GetType compares types for equality, so a derived renderer falls to Case Else
    ''' and gets Office2010Blue. The dark and light renderers also recolour the header and footer
    ''' panels.
    ''' </summary>
    Private Sub InitColors()
        Try
            Select Case ToolStripManager.Renderer.GetType
                Case GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                    PanelTop.BackColor = Color.FromArgb(142, 142, 142)
                    PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
                    PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)
                    PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
                Case GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                    PanelTop.BackColor = Color.FromArgb(232, 232, 232)
                    PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
                    PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
                    PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)
                    PanelBottom.BackColor = Color.FromArgb(232, 232, 232)

                Case GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                    Me.BackColor = Color.White
                Case GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                Case Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            End Select
            ' Applied after every case, so the form background ends up white whichever renderer
            ' matched; only the panels keep the theme colours.
            Me.BackColor = Color.White

        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub

    ''' <summary>
    ''' Creates a default culture when none has been chosen, pushes mvarCulture into the shared
    ''' CubePlayerLocalization.Culture and reloads every text. Because that property is shared, the
    ''' change reaches every user of those resources.
    ''' </summary>
    Public Overridable Sub ResetLocalization() Implements Connectors.MSOlap80.Constants.ILocalization.ResetLocalization
        If mvarCulture Is Nothing Then
            mvarCulture = CultureInfo.CurrentCulture
            mvarCulture = CultureInfo.CreateSpecificCulture("")
        End If
        My.Resources.CubePlayerLocalization.Culture = mvarCulture
        SetLocalization()
    End Sub

    ''' <summary>
    ''' Setting a new language only chooses mvarCulture; nothing is reloaded until ResetLocalization
    ''' runs. A language not listed in the Select keeps the earlier culture, and assigning the
    ''' current value again does nothing.
    ''' </summary>
    Public Overridable Property SelectedLanguage() As Connectors.MSOlap80.Constants.LanguageEnum Implements Connectors.MSOlap80.Constants.ILocalization.SelectedLanguage
        Get
            Return mvarSelectedLanguage

        End Get
        Set(ByVal Value As Connectors.MSOlap80.Constants.LanguageEnum)
            If mvarSelectedLanguage <> Value Then
                mvarSelectedLanguage = Value
                If mvarCulture Is Nothing Then
                    mvarCulture = CultureInfo.CurrentCulture
                    mvarCulture = CultureInfo.CreateSpecificCulture("")
                End If
                Select Case mvarSelectedLanguage
                    Case Connectors.MSOlap80.Constants.LanguageEnum.English
                        mvarCulture = CultureInfo.CreateSpecificCulture("")

                    Case Connectors.MSOlap80.Constants.LanguageEnum.Croatian
                        mvarCulture = CultureInfo.CreateSpecificCulture("hr-HR")
                    Case Connectors.MSOlap80.Constants.LanguageEnum.French
                        mvarCulture = CultureInfo.CreateSpecificCulture("fr-FR")
                    Case Connectors.MSOlap80.Constants.LanguageEnum.German
                        mvarCulture = CultureInfo.CreateSpecificCulture("de-DE")
                    Case Connectors.MSOlap80.Constants.LanguageEnum.Spanish
                        mvarCulture = CultureInfo.CreateSpecificCulture("es-ES")
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' The test is true only when AllElements is missing from options. First Or Last (6): 6 And Not
    ''' 1 = 6, which equals 6, so select all and its warning are disabled and simple mode is
    ''' checked. All (31): 31 And Not 1 = 30, not 31, so nothing changes.
    ''' </summary>
    Public Sub AllowOptions(ByVal options As AllowedOptions)
        If options = (options And Not AllowedOptions.AllElements) Then ' Turn off the option
            rbSelectAll.Enabled = False
            LabelWarning3.Enabled = False
            rbSimple.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' For paramType 7, 8 or 9, clears mvarAllMembers, so select all queries instead of accepting
    ''' at once. It then passes All, which includes AllElements, so the enum overload leaves the
    ''' controls unchanged.
    ''' </summary>
    Public Sub AllowOptions(ByVal paramType As Integer)
        Dim options As AllowedOptions = AllowedOptions.All
        If paramType = 7 Or paramType = 8 Or paramType = 9 Then
            mvarAllMembers = False
        End If

        AllowOptions(options)
    End Sub

    Private Sub DialogSelectMembersWarning_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If mvarMembers IsNot Nothing Then
        End If
    End Sub

    ''' <summary>
    ''' Keeps LastStartsWith in step. Non-empty text clears the main search value and records box 1
    ''' for InitializeDialog; tbContains and tbEndsWith below do the same with 2 and 3.
    ''' </summary>
    Private Sub tbStartsWith_TextChanged(sender As Object, e As EventArgs) Handles tbStartsWith.TextChanged
        LastStartsWith = tbStartsWith.Text
        If Not String.IsNullOrEmpty(tbStartsWith.Text) Then
            TextBoxMemberSearchValue.Text = ""
            LastSelectedTextBox = 1
        End If
        SetStatus()
    End Sub

    ''' <summary>
    ''' Same as tbStartsWith, recording box 2.
    ''' </summary>
    Private Sub tbContains_TextChanged(sender As Object, e As EventArgs) Handles tbContains.TextChanged
        LastContains = tbContains.Text
        If Not String.IsNullOrEmpty(tbContains.Text) Then
            TextBoxMemberSearchValue.Text = ""
            LastSelectedTextBox = 2
        End If
        SetStatus()
    End Sub

    ''' <summary>
    ''' Same as tbStartsWith, recording box 3.
    ''' </summary>
    Private Sub tbEndsWith_TextChanged(sender As Object, e As EventArgs) Handles tbEndsWith.TextChanged
        LastEndsWith = tbEndsWith.Text
        If Not String.IsNullOrEmpty(tbEndsWith.Text) Then
            TextBoxMemberSearchValue.Text = ""
            LastSelectedTextBox = 3
        End If
        SetStatus()
    End Sub
End Class
End Namespace
