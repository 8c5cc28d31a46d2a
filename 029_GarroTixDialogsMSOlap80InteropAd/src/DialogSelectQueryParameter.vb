' Shows one MDX query parameter read-only: its name, description, mode, data and item type, source
' server, database and cube, and its default and current value. It lets the user pick a new
' current value through a popup chosen by the parameter's substitution mode and item type. Every
' change path writes the chosen value into the parameter and then calls InitialiseCurrentMdx,
' which rebuilds the current MDX by substituting that value into the parent command. The
' DefaultMdx and CurrentMdx properties push whichever text the radio buttons select into the MDX
' editor. OK copies the current MDX back to the parameter's MdxCommand and hides the form, while
' Cancel only hides it.
Imports System.Collections.ObjectModel
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Forms.FormBase.DialogPopupBaseNoTab

Public Class DialogSelectQueryParameter
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

#Region "DECLARATIONS"

    ''' <summary>
    ''' The parameter being edited, read and written directly by every method. Its Parent supplies
    ''' the unsubstituted MDX command and the server, database and cube names. Only the reset,
    ''' change and member-name paths check it for Nothing.
    ''' </summary>
    Private mvarQueryParameter As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter

    ''' <summary>
    ''' Set to True while InitializeComponent and the first population run in the constructor, and
    ''' False afterwards.
    ''' </summary>
    Private mvarFirstPass As Boolean

    ''' <summary>
    ''' Backing text written by the DefaultMdx setter. The DefaultMdx getter ignores it and reads
    ''' the parent command, but both setters push this field into the editor when the default radio
    ''' button is checked.
    ''' </summary>
    Private mvarDefaultMdx As String = String.Empty
    ''' <summary>
    ''' Backing text for CurrentMdx. When it is Nothing or empty, the getter refills it from
    ''' DefaultMdx, so a parameter with no current command shows the parent's command.
    ''' </summary>
    Private mvarCurrentMdx As String = String.Empty

    ''' <summary>
    ''' Starts at NoChange, so passing NoChange to the constructor skips the body of the
    ''' SelectedLanguage setter and leaves mvarCulture Nothing until InitialiseControlState fills
    ''' it.
    ''' </summary>
    Private mvarSelectedLanguage As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum = LanguageEnum.NoChange
    ''' <summary>
    ''' Culture handed to the shared resource class in InitialiseControlState. It is chosen by the
    ''' SelectedLanguage setter or, when still Nothing, by InitialiseControlState itself.
    ''' </summary>
    Private mvarCulture As System.Globalization.CultureInfo

#End Region

#Region "PROPERTIES"

#End Region

#Region "CONSTRUCTOR"

    ''' <summary>
    ''' Order matters here. InitializeComponent must run first because the property setters and
    ''' InitialiseControlState write to its controls, and SelectedLanguage must run before
    ''' InitialiseControlState so the culture it picks is the one assigned to the resources.
    ''' </summary>
    Public Sub New(ByVal MyQueryParameter As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter, Optional ByVal MySelectedLanguage As LanguageEnum = LanguageEnum.NoChange)

        ' This call is required by the Windows Form Designer.
        mvarFirstPass = True
        InitializeComponent()

        mvarQueryParameter = MyQueryParameter
        SelectedLanguage = MySelectedLanguage

        ' The dialog always opens on its first tab page.
        tabMain.SelectedPageIndex = 0
        Me.InitialiseControlState()
        mvarFirstPass = False
        ' Runs after the fields are filled. InitialiseControlState does not call
        ' InitialiseCurrentMdx, so opening the dialog shows the stored MdxCurrent rather than
        ' recomputing it.
        mvarQueryParameter.ResetWithObjets()

        ' KeyPreview makes the form see key presses before its child controls, so OnFormKeyDown
        ' can handle Enter, Escape and F1 from any field.
        Me.KeyPreview = True
    End Sub

#End Region

#Region "BUTTONS OK HELP CANCEL"

    ''' <summary>
    ''' Both radio buttons share this handler. It fires for the button being cleared as well as the
    ''' one being checked, and each time it loads the editor from whichever button is now checked.
    ''' DefaultMdx reads the parent command live, while CurrentMdx falls back to it when no current
    ''' text exists.
    ''' </summary>
    Private Sub OnRBCheckedChanged(sender As Object, e As System.EventArgs) Handles RBDefaultMdx.CheckedChanged, RBCurrentMdx.CheckedChanged

        Select Case True
            Case Me.RBDefaultMdx.Checked = True
                Me.MdxQueryEditor.MdxCommand = Me.DefaultMdx

            Case Me.RBCurrentMdx.Checked = True
                Me.MdxQueryEditor.MdxCommand = Me.CurrentMdx

            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Clearing mvarDialogOk lets the owner tell a cancel from an accept after the form is hidden.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(MySender As Object, e As System.EventArgs)

        'Close window and exit
        mvarDialogOk = False

        ' Hide keeps the form and its state undisposed, the same as the OK path.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Picks the help language from the culture currently set on the shared resource class, not
    ''' from SelectedLanguage. Only the hr-HR name gets the Croatian topic; every other name, or no
    ''' culture at all, reaches the NoChange call. Any exception from the help call is swallowed, so
    ''' the dialog stays as it was.
    ''' </summary>
    Protected Overrides Sub OnButtonHelpClick(MySender As System.Object, e As System.EventArgs)
        Try
            If (My.Resources.CubePlayerLocalization.Culture IsNot Nothing) Then
                Dim cultureName As String = My.Resources.CubePlayerLocalization.Culture.Name.ToString
                Select Case cultureName
                    Case "hr-HR"
                        HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.PAGE_SET_QUERY_PARAMETER_DIALOG, LanguageEnum.Croatian)
                        Return

                    Case "" 'ENGLISH
                        HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.PAGE_SET_QUERY_PARAMETER_DIALOG, LanguageEnum.NoChange)
                        Return

                End Select
            End If

            ' Everything else is shown in English
            HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.PAGE_SET_QUERY_PARAMETER_DIALOG, LanguageEnum.NoChange)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes the substituted current MDX, not the parent's command, into the parameter's
    ''' MdxCommand. If no current text was ever set, the CurrentMdx getter supplies the parent
    ''' command instead.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(MySender As System.Object, e As System.EventArgs)

        'Set the value of the currentmdx to the selected value
        mvarQueryParameter.MdxCommand = Me.CurrentMdx

        'Close window and exit
        mvarDialogOk = True

        Me.Hide()
    End Sub

#End Region

#Region "INITIALISE CONTROL STATE"

    ''' <summary>
    ''' the default command for the query parameter object
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DefaultMdx() As String
        Get
            ' Returns an empty string rather than failing when there is no parameter or no parent,
            ' so the CurrentMdx fallback and the radio handler can still read it.
            If mvarQueryParameter Is Nothing Then Return ""
            If mvarQueryParameter.Parent Is Nothing Then Return ""
            ' The getter always returns the live parent command, so a value written through the
            ' setter is seen only by the editor refresh in the setter and by the CurrentMdx
            ' setter.
            Return mvarQueryParameter.Parent.MdxCommand
        End Get
        Set(ByVal value As String)
            ' Stores the text and reloads the editor from the checked radio button. When the
            ' current button is checked, the editor gets the raw mvarCurrentMdx field, not the
            ' getter with its fallback.
            mvarDefaultMdx = value
            Select Case True
                Case Me.RBDefaultMdx.Checked = True
                    Me.MdxQueryEditor.MdxCommand = mvarDefaultMdx
                Case Me.RBCurrentMdx.Checked = True
                    Me.MdxQueryEditor.MdxCommand = mvarCurrentMdx
                Case Else
            End Select
        End Set
    End Property

    ''' <summary>
    ''' the current command for the query parameter object
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CurrentMdx() As String
        Get
            ' Lazy fallback: an empty current text is replaced by the default and stored, so later
            ' reads return that stored copy even if the parent command changes.
            If String.IsNullOrEmpty(mvarCurrentMdx) Then mvarCurrentMdx = Me.DefaultMdx
            Return mvarCurrentMdx
        End Get
        Set(ByVal value As String)
            ' Mirrors the DefaultMdx setter: it stores the field and refreshes the editor from
            ' whichever radio button is checked, using the raw fields for both buttons.
            mvarCurrentMdx = value
            Select Case True
                Case Me.RBDefaultMdx.Checked = True
                    Me.MdxQueryEditor.MdxCommand = mvarDefaultMdx
                Case Me.RBCurrentMdx.Checked = True
                    Me.MdxQueryEditor.MdxCommand = mvarCurrentMdx
                Case Else
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Sets the culture and captions first, then fills the read-only fields from the parameter and
    ''' its Parent, and finally seeds the default and current MDX. Parent is read directly, so the
    ''' parameter must have a Parent when the dialog is constructed.
    ''' </summary>
    Private Sub InitialiseControlState()
        'Get the query parameter
        If mvarCulture Is Nothing Then
            ' The culture is still Nothing here only when the SelectedLanguage setter never ran
            ' its body. It ends up as the same culture that NoChange maps to in that setter; this
            ' first assignment is overwritten at once.
            mvarCulture = System.Globalization.CultureInfo.CurrentCulture
            'Force the language to English

            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
        End If

        ' Culture is a shared property of the resource class, so this choice applies to every
        ' later lookup through it, including the culture check in OnButtonHelpClick.
        My.Resources.CubePlayerLocalization.Culture = mvarCulture

        ' Captions are read only after the culture is set, so they come out in the chosen
        ' language.
        ResetLocalization()

        'Get the query parameter
        Me.txtName.Text = mvarQueryParameter.MdxParameterName
        Me.txtDescription.Text = mvarQueryParameter.MdxParameterDescription

        ' Enum values become fixed English descriptions that do not go through the resource class.
        ' A value outside the listed cases leaves the box with its previous text.
        Select Case mvarQueryParameter.MdxParameterSubstitutionMode
            Case QueryParameterSubstitutionModeEnumeration.qpsmSingleAll
                Me.txtSubstitutionMode.Text = "Replace this instance only"
            Case QueryParameterSubstitutionModeEnumeration.qpsmAll
                Me.txtSubstitutionMode.Text = "Replace all instances"
            Case QueryParameterSubstitutionModeEnumeration.qpsmList
                Me.txtSubstitutionMode.Text = "Select from the predefined list"
            Case QueryParameterSubstitutionModeEnumeration.qpsmMdx
                Me.txtSubstitutionMode.Text = "Build the list from the MDX query"
        End Select
        ' Same fixed-English mapping for the value's data type; unlisted values leave the text
        ' unchanged.
        Select Case mvarQueryParameter.MdxParameterType
            Case QueryParameterTypeEnumeration.qptnumeric
                Me.txtDataType.Text = "Real number"
            Case QueryParameterTypeEnumeration.qptlogic
                Me.txtDataType.Text = "Logical operator"
            Case QueryParameterTypeEnumeration.qptinteger
                Me.txtDataType.Text = "Integer or long number"
            Case QueryParameterTypeEnumeration.qptstring
                Me.txtDataType.Text = "String expression"
        End Select
        ' Same mapping for the kind of OLAP object the value names. These item types also choose
        ' the popup used in ChangeQueryParameterSingleALL.
        Select Case mvarQueryParameter.MdxParameterItemType
            Case QueryParameterItemTypeEnumeration.qpitChildMemberUniqueName
                Me.txtItemType.Text = "Child member unique name"
            Case QueryParameterItemTypeEnumeration.qpitCubeName
                Me.txtItemType.Text = "OLAP cube name"
            Case QueryParameterItemTypeEnumeration.qpitDatabaseName
                Me.txtItemType.Text = "OLAP database name"
            Case QueryParameterItemTypeEnumeration.qpitDimensionUniqueName
                Me.txtItemType.Text = "Dimension unique name"
            Case QueryParameterItemTypeEnumeration.qpitFunctionName
                Me.txtItemType.Text = "Function name"
            Case QueryParameterItemTypeEnumeration.qpitHierarchyUniqueName
                Me.txtItemType.Text = "Hierarchy unique name"
            Case QueryParameterItemTypeEnumeration.qpitLevelUniqueName
                Me.txtItemType.Text = "Level unique name"
            Case QueryParameterItemTypeEnumeration.qpitMeasureUniqueName
                Me.txtItemType.Text = "Measure unique name"
            Case QueryParameterItemTypeEnumeration.qpitMemberPropertyUniqueName
                Me.txtItemType.Text = "Member property unique name"
            Case QueryParameterItemTypeEnumeration.qpitMemberPropertyDisplayName
                Me.txtItemType.Text = "Member property display name"
            Case QueryParameterItemTypeEnumeration.qpitMemberUniqueName
                Me.txtItemType.Text = "Member unique name"
            Case QueryParameterItemTypeEnumeration.qpitOlapServerName
                Me.txtItemType.Text = "OLAP server name"
            Case QueryParameterItemTypeEnumeration.qpitServerDefinedSetUniqueName
                Me.txtItemType.Text = "Server-defined set unique name"
            Case QueryParameterItemTypeEnumeration.qpitString
                Me.txtItemType.Text = "String expression"
        End Select
        ' The server, database and cube come from the parent query, not from the parameter itself.
        txtServerName.Text = mvarQueryParameter.Parent.ServerName
        txtDatabaseName.Text = mvarQueryParameter.Parent.DatabaseName
        txtCubeName.Text = mvarQueryParameter.Parent.CubeName

        Me.txtDefaultValue.Text = mvarQueryParameter.MdxParameterDefaultValue
        Me.txtCurrentValue.Text = mvarQueryParameter.MdxParameterCurrentValue

        Me.DefaultMdx = mvarQueryParameter.Parent.MdxCommand
        ' MdxCurrent holds the substituted command that InitialiseCurrentMdx saved on the
        ' parameter. If it is empty, the CurrentMdx getter later falls back to the parent command.
        Me.CurrentMdx = mvarQueryParameter.MdxCurrent
        ' The editor's Text is then set to DefaultMdx, which is the parent command, whichever
        ' radio button is checked.
        Me.MdxQueryEditor.Text = Me.DefaultMdx
    End Sub

    ''' <summary>
    ''' Rebuilds the current MDX by finding the default value inside the parent command and swapping
    ''' in the current value, then stores the result in both CurrentMdx and the parameter's
    ''' MdxCurrent. When MyWithMembers is given, it replaces the parameter's WITH members after they
    ''' are reset; only the hierarchy-members popup path passes it.
    ''' </summary>
    Private Sub InitialiseCurrentMdx(Optional ByRef MyWithMembers As System.Collections.ArrayList = Nothing)

        'Get the index of the value
        Dim strDefaultValue As String = mvarQueryParameter.MdxParameterDefaultValue.ToUpper

        ' Equals is case-sensitive. An exact match leaves nothing to substitute, so both texts
        ' become the parent command and MdxCurrent is synced before leaving. This early exit also
        ' skips the ResetWithObjets call at the end.
        If mvarQueryParameter.MdxParameterDefaultValue.Equals(mvarQueryParameter.MdxParameterCurrentValue) Then
            Me.DefaultMdx = mvarQueryParameter.Parent.MdxCommand
            Me.CurrentMdx = mvarQueryParameter.Parent.MdxCommand
            mvarQueryParameter.MdxCurrent = Me.CurrentMdx
            'with the same value we do not need to do anything.

            Exit Sub
        End If

        'Find the substituation instance
        Dim intIndexStart As Int32 = 0
        ' Stays zero unless the wanted occurrence is found, and zero means no substitution.
        Dim intIndexValue As Int32
        Dim intInstanceCurrent As Int32 = 0
        ' Counts case-insensitive occurrences of the default value, with both strings upper-cased,
        ' until the one numbered MdxParameterStartPosition is reached. InStr is 1-based and each
        ' new search begins one character after the last hit, so overlapping hits also count.
        ' Example: command 'x [a] y [A]', default '[A]', start position 2 gives hits at 3 and then
        ' 9, so intIndexValue is 9.
        Do While True
            'Get the value
            intIndexStart = InStr(intIndexStart + 1, mvarQueryParameter.Parent.MdxCommand.ToUpper, strDefaultValue)

            'If the instance was not found we terminate
            If intIndexStart > 0 Then
                intInstanceCurrent += 1
                If mvarQueryParameter.MdxParameterStartPosition = intInstanceCurrent Then
                    intIndexValue = intIndexStart
                    Exit Do
                End If
            Else
                ' Running out of hits before the wanted count leaves intIndexValue at zero. The
                ' method then returns below without touching CurrentMdx, MdxCurrent or the WITH
                ' objects.
                Exit Do
            End If
        Loop
        ' Length of the matched text, used to skip past it when splicing.
        Dim intRealLength As Int32 = Len(mvarQueryParameter.MdxParameterDefaultValue)

        'Make the substitution if the index exists
        If intIndexValue <= 0 Then Exit Sub

        Dim strTempMdx As String

        ' Three of the modes splice only the found occurrence, while qpsmAll replaces every
        ' occurrence. Splice example, continuing 'x [a] y [A]' with hit 9 and length 3: Left(cmd,
        ' 8) gives 'x [a] y ', then the current value follows, then Mid(cmd, 12), which is empty.
        Select Case mvarQueryParameter.MdxParameterSubstitutionMode
            Case QueryParameterSubstitutionModeEnumeration.qpsmSingleAll
                strTempMdx = ""
                strTempMdx = strTempMdx & Microsoft.VisualBasic.Strings.Left(mvarQueryParameter.Parent.MdxCommand, intIndexValue - 1)
                strTempMdx = strTempMdx & mvarQueryParameter.MdxParameterCurrentValue
                strTempMdx = strTempMdx & Mid(mvarQueryParameter.Parent.MdxCommand, intIndexValue + intRealLength)
                Me.CurrentMdx = strTempMdx
                mvarQueryParameter.MdxCurrent = Me.CurrentMdx
            Case QueryParameterSubstitutionModeEnumeration.qpsmAll
                ' Strings.Replace compares in binary mode by default, so it replaces only
                ' occurrences in the default value's exact case, although the search above ignored
                ' case. This line runs only when the numbered occurrence was found.
                Me.CurrentMdx = Replace(mvarQueryParameter.Parent.MdxCommand, mvarQueryParameter.MdxParameterDefaultValue, mvarQueryParameter.MdxParameterCurrentValue)
                mvarQueryParameter.MdxCurrent = Me.CurrentMdx
            Case QueryParameterSubstitutionModeEnumeration.qpsmList
                strTempMdx = ""
                strTempMdx = strTempMdx & Microsoft.VisualBasic.Strings.Left(mvarQueryParameter.Parent.MdxCommand, intIndexValue - 1)
                strTempMdx = strTempMdx & mvarQueryParameter.MdxParameterCurrentValue
                strTempMdx = strTempMdx & Mid(mvarQueryParameter.Parent.MdxCommand, intIndexValue + intRealLength)
                Me.CurrentMdx = strTempMdx
                mvarQueryParameter.MdxCurrent = Me.CurrentMdx
            Case QueryParameterSubstitutionModeEnumeration.qpsmMdx
                strTempMdx = ""
                strTempMdx = strTempMdx & Microsoft.VisualBasic.Strings.Left(mvarQueryParameter.Parent.MdxCommand, intIndexValue - 1)
                strTempMdx = strTempMdx & mvarQueryParameter.MdxParameterCurrentValue
                strTempMdx = strTempMdx & Mid(mvarQueryParameter.Parent.MdxCommand, intIndexValue + intRealLength)
                Me.CurrentMdx = strTempMdx
                mvarQueryParameter.MdxCurrent = Me.CurrentMdx
        End Select

        'Make sure we built the with members '
        mvarQueryParameter.ResetWithObjets()
        ' ResetWithObjets runs on every path that reaches this point. Supplied members are
        ' assigned afterwards, so they survive the reset.
        If Not MyWithMembers Is Nothing Then
            mvarQueryParameter.WithMembers = MyWithMembers
        End If

    End Sub

#End Region

#Region "SET LOCALIZATION"


#End Region

#Region "UPDATE BUTTON STATUS"

    ''' <summary>
    ''' OK is enabled only when the current value has non-blank text. OnFormKeyDown checks this same
    ''' flag before accepting with Enter.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        Me.ButtonOk.Enabled = (Me.txtCurrentValue.Text.Trim.Length > 0)
    End Sub

#End Region

#Region "LABEL MORE CLICK ON EVENT"

    ''' <summary>
    ''' Toggles the extra details group and resizes the form to fit: 670 pixels tall with the group
    ''' shown, 500 with it hidden.
    ''' </summary>
    Private Sub LabelMore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelMore.Click
        Select Case True
            Case Me.GroupBoxMore.Visible = False
                'Show the group
                Me.GroupBoxMore.Visible = True
                Me.Height = 670

            Case Me.GroupBoxMore.Visible = True
                'Hide the group
                Me.GroupBoxMore.Visible = False
                Me.Height = 500

            Case Else
        End Select
    End Sub

#End Region

#Region "LABEL CHANGE CLICK ON EVENT"

    ''' <summary>
    ''' Clicking the Change label is how the value popups are reached.
    ''' </summary>
    Private Sub OnLabelChange(ByVal sender As System.Object, e As System.EventArgs) Handles LabelChange.Click
        Me.ChangeQueryParameter()
    End Sub

#End Region

#Region "LABEL RESET CLICK ON EVENT"

    ''' <summary>
    ''' Restores the default value into both the textbox and the parameter, then rebuilds. Because
    ''' default now equals current, InitialiseCurrentMdx takes its early exit and both texts become
    ''' the parent command.
    ''' </summary>
    Private Sub OnLabelReset(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelReset.Click
        If mvarQueryParameter Is Nothing Then
            Exit Sub
        End If

        Me.txtCurrentValue.Text = mvarQueryParameter.MdxParameterDefaultValue
        mvarQueryParameter.MdxParameterCurrentValue = mvarQueryParameter.MdxParameterDefaultValue

        Me.InitialiseCurrentMdx()
    End Sub

#End Region

#Region "SET LOCALIZED STRINGS"

    ''' <summary>
    ''' Reads every caption from the resource class under its current culture. One Try block wraps
    ''' all the assignments, so a failing lookup stops the rest and leaves those controls with their
    ''' earlier text.
    ''' </summary>
    Public Sub ResetLocalization() Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.ResetLocalization
        Try
            'Set the language for the controls
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_SELECT_QUERY_PARAMETER_TITLE
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_SELECT_QUERY_PARAMETER_CAPTION
            Me.LabelChange.Text = My.Resources.CubePlayerLocalization.ELEMENT_CHANGE
            Me.LabelCurrentValue.Text = My.Resources.CubePlayerLocalization.ELEMENT_CURRENT_VALUE
            Me.LabelDefaultValue.Text = My.Resources.CubePlayerLocalization.ELEMENT_DEFAULT_VALUE
            Me.LabelDescription.Text = My.Resources.CubePlayerLocalization.ELEMENT_DESCRIPTION
            Me.LabelItemType.Text = My.Resources.CubePlayerLocalization.ELEMENT_ITEM_TYPE
            Me.LabelParameterDataType.Text = My.Resources.CubePlayerLocalization.ELEMENT_DATATYPE
            Me.LabelReset.Text = My.Resources.CubePlayerLocalization.ELEMENT_RESET
            Me.LabelSubstitutionMode.Text = My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION
            Me.LabelServerName.Text = My.Resources.CubePlayerLocalization.ELEMENT_SERVER_NAME
            Me.LabelDatabseName.Text = My.Resources.CubePlayerLocalization.ELEMENT_DATABASE_NAME
            Me.LabelCubeName.Text = My.Resources.CubePlayerLocalization.ELEMENT_CUBE_NAME
            Me.tpGeneral.Title = My.Resources.CubePlayerLocalization.TAB_GENERAL
            Me.tpMdxCommand.Title = My.Resources.CubePlayerLocalization.TAB_MDX_COMMAND
            Me.RBCurrentMdx.Text = My.Resources.CubePlayerLocalization.TAB_CURRENT
            Me.RBDefaultMdx.Text = My.Resources.CubePlayerLocalization.TAB_DEFAULT
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

        Catch MyException As System.Exception

        End Try
    End Sub

#End Region

#Region "HANDLE LANGUAGE CHANGE"

    ''' <summary>
    ''' Set the current selected landuage for the control.
    ''' The getter just returns the value
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SelectedLanguage() As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.SelectedLanguage
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal value As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum)
            ' Acts only on a real change. Each listed language maps to a specific culture, and any
            ' other value keeps the culture already held. The setter only stores the culture; it
            ' reaches the resources and captions when InitialiseControlState runs, which the
            ' constructor calls after setting this property.
            If mvarSelectedLanguage <> value Then
                mvarSelectedLanguage = value
                ' This first assignment is overwritten at once, and again by the Select below for
                ' each listed language.
                If mvarCulture Is Nothing Then
                    mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                    'Force the language to English

                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                End If

                'Get the culture for the selected language.

                Select Case mvarSelectedLanguage
                    Case LanguageEnum.NoChange
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                    Case LanguageEnum.Croatian
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case LanguageEnum.French
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                    Case LanguageEnum.German
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                    Case LanguageEnum.Spanish
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                End Select

            End If
        End Set
    End Property

#End Region

#Region "HANDLE ENTER AND ESC EVENTS"

    ''' <summary>
    ''' Works from any field because KeyPreview is on. Enter accepts only while OK is enabled,
    ''' Escape cancels and F1 opens help, each by calling the button's handler with a Nothing
    ''' sender.
    ''' </summary>
    Private Sub OnFormKeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If ButtonOk.Enabled Then
                    OnButtonOkClick(Nothing, System.EventArgs.Empty)
                End If
            Case Keys.Escape
                OnButtonCancelClick(Nothing, System.EventArgs.Empty)

            Case Keys.F1
                OnButtonHelpClick(Nothing, System.EventArgs.Empty)

            Case Else

        End Select

    End Sub

#End Region

#Region "CHANGE QUERY PARAMETERS"

    ''' <summary>
    ''' Dispatches on substitution mode: the predefined list, the MDX-built list, or the item-type
    ''' editors, which serve both single and all replacement. A mode outside these cases does
    ''' nothing.
    ''' </summary>
    Private Sub ChangeQueryParameter()
        'Get the query parameter
        If mvarQueryParameter Is Nothing Then
            Exit Sub
        End If

        Select Case mvarQueryParameter.MdxParameterSubstitutionMode
            Case QueryParameterSubstitutionModeEnumeration.qpsmList
                Me.ChangeQueryParameterList()
            Case QueryParameterSubstitutionModeEnumeration.qpsmMdx
                Me.ChangeQueryParameterMDX()
            Case QueryParameterSubstitutionModeEnumeration.qpsmSingleAll, QueryParameterSubstitutionModeEnumeration.qpsmAll
                Me.ChangeQueryParameterSingleALL()
        End Select
    End Sub

    ''' <summary>
    ''' Opens the predefined-list popup just under the current-value box and applies its result. On
    ''' OK the popup's MdxCommand becomes the current value; on cancel the textbox value is written
    ''' back. Either way the parameter ends up matching the box, and InitialiseCurrentMdx rebuilds
    ''' the MDX.
    ''' </summary>
    Private Sub ChangeQueryParameterList()

        Dim yPos As Integer = 0
        Try
            ' If reading the tab panel area throws, yPos stays 0 and the popup is placed without
            ' that offset.
            yPos = Me.tabMain.PanelAreaRect.Top
        Catch ex As Exception
        End Try
        ' Client coordinates of the bottom-left corner of txtCurrentValue, summed through the tab
        ' control, its panel area and the group box, then converted to screen coordinates for the
        ' manually placed popup.
        Dim mvarFormLocation As Point = Me.PointToScreen(New Point(Me.GroupBoxValue.Left + Me.txtCurrentValue.Left,
                                                                   Me.tabMain.Top + yPos + GroupBoxValue.Top + Me.txtCurrentValue.Bottom))

        Dim MyDialog As New DialogPopupParamPredefinedList(mvarQueryParameter)
        With MyDialog
            .StartPosition = FormStartPosition.Manual
            .Location = mvarFormLocation
            .ImageList16 = Me.ImageList16
            .ImageList16Olap = Me.ImageList16Olap

            ' The list is filled before ShowDialog, which blocks until the popup closes.
            .InitialiseSubstitutionList()
            .ShowDialog(Me)

            If .DialogOk = True Then
                'Update the new value of the query parameters
                mvarQueryParameter.MdxParameterCurrentValue = .MdxCommand
                Me.txtCurrentValue.Text = mvarQueryParameter.MdxParameterCurrentValue
                Me.InitialiseCurrentMdx()
            Else
                'Value was not changed.
                mvarQueryParameter.MdxParameterCurrentValue = Me.txtCurrentValue.Text
                Me.InitialiseCurrentMdx()
            End If
            ' ShowDialog does not dispose a modal form when it closes, so the popup is closed,
            ' detached from this owner and disposed here.
            .Close()
            Me.RemoveOwnedForm(MyDialog)
            .Dispose()
            MyDialog = Nothing
        End With
    End Sub


    ''' <summary>
    ''' Same flow as ChangeQueryParameterList, with the same popup class filled by
    ''' InitialiseSubstitutionMDX instead of the predefined list.
    ''' </summary>
    Private Sub ChangeQueryParameterMDX()
        Dim yPos As Integer = 0
        Try
            yPos = Me.tabMain.PanelAreaRect.Top
        Catch ex As Exception
        End Try
        Dim mvarFormLocation As Point = Me.PointToScreen(New Point(Me.GroupBoxValue.Left + Me.txtCurrentValue.Left,
                                                                   Me.tabMain.Top + yPos + GroupBoxValue.Top + Me.txtCurrentValue.Bottom))

        Dim MyDialog As New DialogPopupParamPredefinedList(mvarQueryParameter)
        With MyDialog
            .StartPosition = FormStartPosition.Manual
            .Location = mvarFormLocation
            .ImageList16 = Me.ImageList16
            .ImageList16Olap = Me.ImageList16Olap

            .InitialiseSubstitutionMDX()
            .ShowDialog(Me)

            If .DialogOk = True Then
                'Update the new value of the query parameters
                mvarQueryParameter.MdxParameterCurrentValue = .MdxCommand
                Me.txtCurrentValue.Text = mvarQueryParameter.MdxParameterCurrentValue
                Me.InitialiseCurrentMdx()
            Else
                'Value was not changed.
                mvarQueryParameter.MdxParameterCurrentValue = Me.txtCurrentValue.Text
                Me.InitialiseCurrentMdx()
            End If
            .Close()
            Me.RemoveOwnedForm(MyDialog)
            .Dispose()
            MyDialog = Nothing
        End With
    End Sub

    ''' <summary>
    ''' Chooses an editor by item type. Member unique names go through the dimension, hierarchy and
    ''' level lookup in GetAvailableMemberNames; other OLAP object names use the hierarchy-members
    ''' popup; plain strings use the list-view popup. Each path writes either the chosen value or
    ''' the unchanged textbox value back to the parameter and rebuilds the MDX.
    ''' </summary>
    Private Sub ChangeQueryParameterSingleALL()
        'Get the type of the item
        Select Case mvarQueryParameter.MdxParameterItemType
            Case QueryParameterItemTypeEnumeration.qpitMemberUniqueName
                'Return the text
                Dim strMemberNameList As String = ""

                strMemberNameList = Me.GetAvailableMemberNames()

                ' GetAvailableMemberNames returns an empty string after a warning or an unfinished
                ' pick, and the textbox value is then kept.
                If strMemberNameList <> "" Then
                    mvarQueryParameter.MdxParameterCurrentValue = strMemberNameList
                    Me.txtCurrentValue.Text = mvarQueryParameter.MdxParameterCurrentValue
                    Me.InitialiseCurrentMdx()
                Else
                    mvarQueryParameter.MdxParameterCurrentValue = Me.txtCurrentValue.Text
                    Me.InitialiseCurrentMdx()
                End If
            Case QueryParameterItemTypeEnumeration.qpitChildMemberUniqueName, QueryParameterItemTypeEnumeration.qpitCubeName, QueryParameterItemTypeEnumeration.qpitDatabaseName,
                 QueryParameterItemTypeEnumeration.qpitDimensionUniqueName, QueryParameterItemTypeEnumeration.qpitHierarchyUniqueName, QueryParameterItemTypeEnumeration.qpitLevelUniqueName,
                 QueryParameterItemTypeEnumeration.qpitMeasureUniqueName, QueryParameterItemTypeEnumeration.qpitMemberPropertyDisplayName, QueryParameterItemTypeEnumeration.qpitMemberPropertyUniqueName,
                 QueryParameterItemTypeEnumeration.qpitOlapServerName, QueryParameterItemTypeEnumeration.qpitServerDefinedSetUniqueName, QueryParameterItemTypeEnumeration.qpitFunctionName
                'Show the editor for the substitution mode.
                'The button is active.
                Dim yPos As Integer = 0
                Try
                    yPos = Me.tabMain.PanelAreaRect.Top
                Catch ex As Exception

                End Try

                ' This popup is centred on the form rather than placed under the box. On OK its
                ' WITH members are passed to InitialiseCurrentMdx so they survive the reset there.
                Dim MyDialog As New DialogPopupParamHeirarchyMembers(mvarQueryParameter)
                With MyDialog
                    .ImageList16 = Me.ImageList16
                    .ImageList16Olap = Me.ImageList16Olap
                    .InitialiseControlState()

                    .StartPosition = FormStartPosition.CenterParent
                    .ShowDialog(Me)

                    If .DialogOk = True Then
                        'Update the new value of the query parameters
                        mvarQueryParameter.MdxParameterCurrentValue = .MdxCommand
                        Me.txtCurrentValue.Text = mvarQueryParameter.MdxParameterCurrentValue
                        Me.InitialiseCurrentMdx(.WithMembers)
                    Else
                        'Value was not changed.
                        mvarQueryParameter.MdxParameterCurrentValue = Me.txtCurrentValue.Text
                        Me.InitialiseCurrentMdx()
                    End If
                    .Close()
                    Me.RemoveOwnedForm(MyDialog)
                    .Dispose()
                    MyDialog = Nothing
                End With
            Case QueryParameterItemTypeEnumeration.qpitString
                'Show the editor for the substitution mode.

                'The button is active.
                Dim yPos As Integer = 0
                Try
                    yPos = Me.tabMain.PanelAreaRect.Top
                Catch ex As Exception

                End Try

                Dim mvarFormLocation As Point = Me.PointToScreen(New Point(Me.GroupBoxValue.Left + Me.txtCurrentValue.Left,
                                                                           Me.tabMain.Top + yPos + GroupBoxValue.Top + Me.txtCurrentValue.Bottom))
                ' String items use the list-view popup, placed under the current-value box like
                ' the list and MDX popups.
                Dim MyDialog As New DialogPopupParamListView(mvarQueryParameter)
                With MyDialog
                    .StartPosition = FormStartPosition.Manual
                    .Location = mvarFormLocation
                    .ImageList16 = Me.ImageList16
                    .ImageList16Olap = Me.ImageList16Olap
                    .InitialiseControlState()
                    .ShowDialog(Me)

                    If .DialogOk = True Then
                        'Update the new value of the query parameters
                        mvarQueryParameter.MdxParameterCurrentValue = .MdxCommand
                        Me.txtCurrentValue.Text = mvarQueryParameter.MdxParameterCurrentValue
                        Me.InitialiseCurrentMdx()
                    Else
                        'Value was not changed.
                        mvarQueryParameter.MdxParameterCurrentValue = Me.txtCurrentValue.Text
                        Me.InitialiseCurrentMdx()
                    End If
                    .Close()
                    Me.RemoveOwnedForm(MyDialog)
                    .Dispose()
                    MyDialog = Nothing
                End With
        End Select
    End Sub


    ''' <summary>
    ''' Button images come from fixed positions 167 to 169 in ImageList16. Any exception, such as a
    ''' shorter list, is swallowed, and the assignments after the failing one are skipped.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            'Set the icons for the buttons in the cube window
            Me.ButtonHelp.Image = ImageList16.Images(167)
            Me.ButtonOk.Image = ImageList16.Images(168)
            Me.ButtonCancel.Image = ImageList16.Images(169)
            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()
        Catch MyException As System.Exception

        End Try
    End Sub

#Region "HELPER ROUTINES"

    ''' <summary>
    ''' Resolves the level that the default value refers to and asks the user to pick members from
    ''' it, returning their MDX or an empty string. The dimension, hierarchy and level names are
    ''' worked out first, each by ParameterCommonRoutines with the cube's string lookup as fallback.
    ''' They are then matched to objects in the cube's collections, again falling back to a string
    ''' lookup. Every failure shows a warning and returns the empty string.
    ''' </summary>
    Private Function GetAvailableMemberNames() As String

        Dim strMemberName As String = ""

        If mvarQueryParameter Is Nothing Then
            Return strMemberName
        End If

        If mvarQueryParameter.Parent Is Nothing Then
            Return strMemberName
        End If

        If mvarQueryParameter.Parent.Cube Is Nothing Then
            Return strMemberName
        End If

        Dim strDimensionName As String = ""
        Dim strHeirarchyName As String = ""
        Dim strLevelName As String = ""

        Dim strReducedMemberName As String = ""
        Dim strErrorMessage As String = ""
        Dim blnfound As Boolean = False
        Dim mvarDimension As Dimension = Nothing
        Dim mvarHeirarchy As Heirarchy = Nothing
        Dim mvarLevel As Level = Nothing
        ' Strips a trailing '.MEMBERS' before the name lookups. The Right comparison is
        ' case-sensitive and matches only the upper-case suffix. Other casings go to the Else
        ' branch, which cuts at the first '.MEMBERS' found ignoring case, provided it is not at
        ' position 0. Example: '[Time].[Year].Members' has IndexOf 13 and becomes '[Time].[Year]'.
        If Microsoft.VisualBasic.Strings.Right(mvarQueryParameter.MdxParameterDefaultValue, Len(".MEMBERS")) = UCase(".MEMBERS") Then
            strReducedMemberName = Microsoft.VisualBasic.Strings.Left(mvarQueryParameter.MdxParameterDefaultValue, Len(mvarQueryParameter.MdxParameterDefaultValue) - Len(".MEMBERS"))
        Else
            strReducedMemberName = mvarQueryParameter.MdxParameterDefaultValue
            Dim intPos As Integer = strReducedMemberName.ToUpper.IndexOf(".MEMBERS")
            If intPos > 0 Then
                strReducedMemberName = Microsoft.VisualBasic.Strings.Left(mvarQueryParameter.MdxParameterDefaultValue, intPos)
            End If
        End If

        strDimensionName = ParameterCommonRoutines.GetMemberDimensionName(mvarQueryParameter.Parent.Cube, strReducedMemberName, 0)

        ' Keeps only the first bracketed part when the helper returns a longer name. InStr gives
        ' the 1-based position of the ']' in '].[', so '[Time].[Year]' gives 6 and Left keeps
        ' '[Time]'.
        Dim index As Int32 = InStr(1, strDimensionName, "].[")
        If index > 0 Then
            strDimensionName = Microsoft.VisualBasic.Strings.Left(strDimensionName, index)
        End If

        ' Fallback when the helper finds nothing: the cube parses the full, unstripped default
        ' value.
        If strDimensionName = "" Then
            strDimensionName = mvarQueryParameter.Parent.Cube.GetDimensionUniqueNameFromString(mvarQueryParameter.MdxParameterDefaultValue)
        End If

        If strDimensionName = "" Then
            'There is a problem with the dimensionname
            strErrorMessage = "Could not find the dimension name from the default value." & vbNewLine
            MessageBox.Show(Me, strErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return strMemberName
        End If


        ' Hierarchy and level names follow the same helper-then-cube fallback, without the
        ' trimming applied to the dimension name.
        strHeirarchyName = ParameterCommonRoutines.GetMemberHierarchyName(mvarQueryParameter.Parent.Cube, strReducedMemberName, 0)

        If strHeirarchyName = "" Then
            strHeirarchyName = mvarQueryParameter.Parent.Cube.GetHeirarchyUniqueNameFromString(mvarQueryParameter.MdxParameterDefaultValue)
        End If

        If strHeirarchyName = "" Then
            strErrorMessage = "Could not find the heirarchy name from the default value." & vbNewLine
            MessageBox.Show(Me, strErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return strMemberName
        End If

        strLevelName = ParameterCommonRoutines.GetMemberLevelName(mvarQueryParameter.Parent.Cube, strReducedMemberName, 0)

        If strLevelName = "" Then
            strLevelName = mvarQueryParameter.Parent.Cube.GetLevelUniqueNameFromString(mvarQueryParameter.MdxParameterDefaultValue)
        End If

        If strLevelName = "" Then
            strErrorMessage = "Could not find the level name from the default value." & vbNewLine
            MessageBox.Show(Me, strErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return strMemberName
        End If

        If Not mvarQueryParameter.Parent.Cube Is Nothing Then
            'look at the dimension collection.
            Dim mvarDimensions As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimensions = _
              mvarQueryParameter.Parent.Cube.Dimensions
            If mvarDimensions Is Nothing Then
                strErrorMessage = "Could not find the dimension name from the default value." & vbNewLine
                MessageBox.Show(Me, strErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return strMemberName
            End If
            If mvarDimensions.Count <= 0 Then
                strErrorMessage = "Could not find the dimension name from the default value." & vbNewLine
                MessageBox.Show(Me, strErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return strMemberName
            End If

            ' Exact, case-sensitive unique-name match. If no item matches, the loop variable keeps
            ' the last dimension, which is why it is cleared before the fallback below.
            For Each mvarDimension In mvarDimensions
                If mvarDimension.UniqueName.Equals(strDimensionName) Then
                    blnfound = True
                    Exit For
                End If
            Next
        End If

        If blnfound = False Then
            mvarDimension = Nothing
            'If the dimension collection does not work use the simpler search.
            mvarDimension = mvarQueryParameter.Parent.Cube.GetDimensionFromString(mvarQueryParameter.MdxParameterDefaultValue)

            If Not mvarDimension Is Nothing Then
                blnfound = True
            End If
        End If

        If blnfound = False Then
            strErrorMessage = "Could not find the dimension name from the default value." & vbNewLine
            MessageBox.Show(Me, strErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return strMemberName
        End If
        If mvarDimension Is Nothing Then
            strErrorMessage = "Could not find the dimension name from the default value." & vbNewLine
            MessageBox.Show(Me, strErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return strMemberName
        End If

        'We set the found flag to false.
        blnfound = False
        ' With true hierarchies every hierarchy is compared by unique name; otherwise only item 0
        ' is compared.
        If mvarDimension.HasTrueHierarchies = True Then
            For Each mvarHeirarchy In mvarDimension.Heirarchies
                If mvarHeirarchy.UniqueName.Equals(strHeirarchyName) Then
                    blnfound = True
                    Exit For
                End If
            Next
        Else
            If Not mvarDimension.Heirarchies.Item(0) Is Nothing Then
                mvarHeirarchy = mvarDimension.Heirarchies.Item(0)
                If mvarHeirarchy.UniqueName.Equals(strHeirarchyName) Then
                    blnfound = True
                End If
            End If
        End If

        If blnfound = False Then
            ' Cleared first because a loop without a match leaves the last hierarchy in the
            ' variable.
            mvarHeirarchy = Nothing
            'If the dimension collection does not work use the simpler search.
            mvarHeirarchy = mvarQueryParameter.Parent.Cube.GetHeirarchyFromString(mvarQueryParameter.MdxParameterDefaultValue)
            If Not mvarHeirarchy Is Nothing Then
                blnfound = True
            End If
        End If

        If blnfound = False Then
            strErrorMessage = "Could not find the hierarchies for this dimension from the default value." & vbNewLine
            MessageBox.Show(Me, strErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return strMemberName
        End If

        'We do the same test to find the level.
        If mvarHeirarchy.Levels Is Nothing Then
            strErrorMessage = "Could not find the level name from the default value." & vbNewLine
            MessageBox.Show(Me, strErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return strMemberName
        End If
        If mvarHeirarchy.Levels.Count <= 0 Then
            strErrorMessage = "Could not find the level name from the default value." & vbNewLine
            MessageBox.Show(Me, strErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return strMemberName
        End If

        blnfound = False
        ' Same exact-match search over the hierarchy's levels. The variable is cleared and the
        ' cube's string lookup is tried when nothing matches.
        For Each mvarLevel In mvarHeirarchy.Levels
            If mvarLevel.UniqueName.Equals(strLevelName) Then
                blnfound = True
                Exit For
            End If
        Next

        If blnfound = False Then
            mvarLevel = Nothing
            mvarLevel = mvarQueryParameter.Parent.Cube.GetLevelFromString(mvarQueryParameter.MdxParameterDefaultValue)
            If Not mvarLevel Is Nothing Then blnfound = True
        End If

        If blnfound = False Then
            strErrorMessage = "Could not find the level for the heirarchy from the default value." & vbNewLine
            MessageBox.Show(Me, strErrorMessage, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return strMemberName
        End If

        ' The lookups above show no dialog unless they fail; the member choice itself happens in
        ' GetLevelMdxCommand.
        strMemberName = GetLevelMdxCommand(mvarLevel)
        Return strMemberName
    End Function

    ''' <summary>
    ''' Shows the member-selection dialog for MyLevel and turns the choice into MDX. An all-members
    ''' choice gives the level's unique name plus '.AllMembers', or the bare name when
    ''' MyIncludeMembers is False. Item type values above 6 and below 10 keep the dialog's members
    ''' instead. Restricted and complex choices use the dialog's MDX only when there is at most one
    ''' member. A cancel returns an empty string.
    ''' </summary>
    Private Function GetLevelMdxCommand(ByRef MyLevel As Level, Optional ByVal MyIncludeMembers As Boolean = True) As String
        Dim blnOk As Boolean = False
        Dim strMdx As String = ""
        Dim mvarMembers As Members = Nothing
        Dim mvarDialogSelectMembers As New DialogSelectMembersWarning(MyLevel, "")
        Dim mvarResult As DialogResult
        Dim blnok2 As Boolean = False

        'Initialise the start values. SelectMembers.
        With mvarDialogSelectMembers
            .ImageList16 = Me.ImageList16
            .ImageList16Olap = Me.ImageList16Olap
            ' Opens with all members selected, in this form's language, and with options limited
            ' to the parameter's item type.
            .AllMembers = True
            .SelectedLanguage = Me.SelectedLanguage
            .ResetLocalization()
            .SetButtonIcons()
            .AllowOptions(mvarQueryParameter.MdxParameterItemType)
            mvarResult = .ShowDialog(Me)
            If .DialogOk = True Then
                blnOk = True
                Select Case True
                    Case True = .IsAllSelected
                        'Get the caption for the object.
                        If mvarQueryParameter.MdxParameterItemType > 6 And mvarQueryParameter.MdxParameterItemType < 10 Then
                            'Select the first member
                            strMdx = ""
                            ' For these item types no level expression is written; the members are
                            ' kept for the organize step below.
                            mvarMembers = .Members
                        Else
                            If MyIncludeMembers Then
                                strMdx = MyLevel.UniqueName & ".AllMembers"
                            Else
                                strMdx = MyLevel.UniqueName
                            End If
                        End If
                    Case True = .IsRestrictionSelected
                        mvarMembers = .Members
                        ' Nothing or several members leave strMdx empty. Several members then go
                        ' to the organize step, while Nothing ends with an empty result.
                        If mvarMembers Is Nothing OrElse mvarMembers.Count > 1 Then
                        Else
                            strMdx = .MDXCommand
                        End If
                    Case True = .IsComplexSelected
                        mvarMembers = .Members
                        If mvarMembers Is Nothing OrElse mvarMembers.Count > 1 Then
                        Else
                            strMdx = .MDXCommand
                        End If
                    Case Else
                End Select
            Else
                strMdx = ""
            End If
            ' The selection dialog is closed and disposed before any follow-up dialog opens, after
            ' its Members were already taken into mvarMembers.
            .Close()
            .Dispose()
        End With
        ' Reached with an empty result only after an accepted selection. A single member or none
        ' returns the empty string. Two or more open DialogOrganizeSearchMembers on the level's
        ' hierarchy, whose MdxCommand is used only if that dialog is accepted.
        If blnOk = True And strMdx = "" Then
            If Not mvarMembers Is Nothing Then
                If mvarMembers.Count <= 1 Then

                Else
                    Dim mvarOrganize As DialogOrganizeSearchMembers = Nothing
                    Dim mvarMembersResult As Members = Nothing
                    Dim mvarHeirarchy As Heirarchy = MyLevel.Heirarchy
                    mvarOrganize = New DialogOrganizeSearchMembers(mvarHeirarchy, mvarMembers, False)

                    mvarOrganize.ImageList16 = Me.ImageList16
                    mvarOrganize.ImageList16Olap = Me.ImageList16Olap
                    mvarOrganize.SetButtonIcons()
                    mvarOrganize.ShowDialog(Me)

                    If mvarOrganize.DialogOk = True Then
                        strMdx = mvarOrganize.MdxCommand
                    End If
                    ' Modal forms are not disposed on close, so the organize dialog is disposed
                    ' explicitly.
                    mvarOrganize.Close()
                    mvarOrganize.Dispose()
                    mvarOrganize = Nothing
                    mvarMembersResult = Nothing
                End If
            End If
        End If

        Return strMdx
    End Function

#End Region

#End Region

End Class
