' Builds a QueryParameter from the dialog's controls and keeps button states and captions in step
' with user input. CreateParameter writes the form's values into the object passed in and returns
' that same object, so a property whose control has no usable selection keeps the value the caller
' supplied. The text, combo and grid event handlers re-evaluate GetStatus after a change to decide
' whether ButtonOk is enabled. Edits to the server, database or cube also re-gate cmdTest and
' clear mvarIsMdxTested. ResetLocalization fills the captions from the CubePlayerLocalization
' resources, while SelectedLanguage records the chosen language and a matching culture.
#Region " Imports "

Imports GarroTix.Forms.FormBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.MdxParser
Imports GarroTix.Connectors.MSOlap80.Dimension

#End Region

Partial Public Class DialogCreateQueryParameter
    Inherits DialogPopupBaseNoTab
    Implements Connectors.MSOlap80.Constants.ILocalization

#Region " Public Function(s) "

    ''' <summary>
    ''' Copies the dialog state onto the given parameter and returns it, not a copy. Text values are
    ''' trimmed. Combo indexes are translated positionally into enumeration values, so the Case
    ''' order must match the order of the items in each combo. An index with no Case, including -1
    ''' for no selection, leaves that property as it came in.
    ''' </summary>
    Public Function CreateParameter(ByVal parameter As QueryParameter) As QueryParameter
        parameter.MdxParameterName = Trim(txtParameterName.Text)
        parameter.MdxParameterDescription = Trim(txtParameterDescription.Text)
        ' The default value comes from selectedMdxFragmend, which is held by the dialog, rather
        ' than from txtParameterDefaultValue, although that box's TextChanged still re-runs
        ' GetStatus.
        parameter.MdxParameterDefaultValue = Trim(selectedMdxFragmend)
        parameter.MdxParameterMemberPropertyLevelName = Trim(txtMemberPropertyLevelName.Text)
        parameter.MdxParameterMemberPropertyUniqueName = Trim(txtMemberPropertyName.Text)

        ' CInt turns "12" into 12. Empty or non-numeric text such as "abc" throws, the exception
        ' is swallowed, and MdxParameterStartPosition keeps its incoming value.
        Try
            parameter.MdxParameterStartPosition = CInt(txtParameterStartingPosition.Text)
        Catch ex As Exception
        End Try

        parameter.DefaultDisplayName = Trim(txtDisplayName.Text)

        ' Only index 0 gives "single". Every other index, including -1 when nothing is selected,
        ' gives "multiple".
        If ComboBoxAllow.SelectedIndex = 0 Then
            parameter.AllowedSelection = "single"
        Else
            parameter.AllowedSelection = "multiple"
        End If

        ' LinkedTo is taken from the selected item's text and is not touched when nothing is
        ' selected. LinkedType is always overwritten below.
        If ComboBoxLink.SelectedIndex > -1 Then
            parameter.LinkedTo = Trim(ComboBoxLink.Items(ComboBoxLink.SelectedIndex).ToString)
        End If
        If CheckBoxLinkToUniqueName.Checked Then
            parameter.LinkedType = "link_to_uniquename"
        Else
            parameter.LinkedType = ""
        End If

        If chkExtendedSelection.Checked Then
            parameter.MdxParameterAllowExtendedLevelMember = True
        Else
            parameter.MdxParameterAllowExtendedLevelMember = False
        End If
        ' The current value starts as the default just set. When mvarQueryParameter is present,
        ' its current value is carried over instead, so a value already chosen for that parameter
        ' is not reset to the default.
        parameter.MdxParameterCurrentValue = parameter.MdxParameterDefaultValue
        If Not mvarQueryParameter Is Nothing Then
            parameter.MdxParameterCurrentValue = mvarQueryParameter.MdxParameterCurrentValue
        End If

        ' Indexes 0 to 3 map to none, file, list and mdx in that order. The same index is compared
        ' below against COMBO_SUBSTITUTION_PREDEFINED_LIST and COMBO_SUBSTITUTION_MDX_COMMAND to
        ' pick which extra data is collected.
        Select Case cmbSubstitutionMode.SelectedIndex
            Case 0
                parameter.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.qpsm_none
            Case 1
                parameter.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.qpsm_file
            Case 2
                parameter.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.qpsm_list
            Case 3
                parameter.MdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.qpsm_mdx
        End Select
        ' Indexes 0 to 12 map one-to-one onto the item type enumeration in combo order.
        Select Case cmbItemType.SelectedIndex
            Case 0
                parameter.MdxParameterItemType = QueryParameterItemTypeEnumeration.qpit_none
            Case 1
                parameter.MdxParameterItemType = QueryParameterItemTypeEnumeration.qpit_teksbox
            Case 2
                parameter.MdxParameterItemType = QueryParameterItemTypeEnumeration.qpit_combobox
            Case 3
                parameter.MdxParameterItemType = QueryParameterItemTypeEnumeration.qpit_list
            Case 4
                parameter.MdxParameterItemType = QueryParameterItemTypeEnumeration.qpit_radiobutton
            Case 5
                parameter.MdxParameterItemType = QueryParameterItemTypeEnumeration.qpit_checkbox
            Case 6
                parameter.MdxParameterItemType = QueryParameterItemTypeEnumeration.qpit_datetimepicker
            Case 7
                parameter.MdxParameterItemType = QueryParameterItemTypeEnumeration.qpit_treeview
            Case 8
                parameter.MdxParameterItemType = QueryParameterItemTypeEnumeration.qpit_moneytekstbox
            Case 9
                parameter.MdxParameterItemType = QueryParameterItemTypeEnumeration.qpit_percenttekstbox
            Case 10
                parameter.MdxParameterItemType = QueryParameterItemTypeEnumeration.qpit_real1decimaltekstbox
            Case 11
                parameter.MdxParameterItemType = QueryParameterItemTypeEnumeration.qpit_real2decimaltekstbox
            Case 12
                parameter.MdxParameterItemType = QueryParameterItemTypeEnumeration.qpit_real6decimaltekstbox
            ' Index 13 is not an enumeration member by name: the constant
            ' COMBO_ITEM_TYPE_FUNCTION_NAME is cast to the enumeration type.
            Case 13
                parameter.MdxParameterItemType = CType(COMBO_ITEM_TYPE_FUNCTION_NAME, QueryParameterItemTypeEnumeration)

        End Select
        ' Only indexes 0, 1, 2 and 6 are mapped, to string, numeric, boolean and member. Any other
        ' index leaves MdxParameterType unchanged.
        Select Case cmbParameterDatatype.SelectedIndex
            Case 0
                parameter.MdxParameterType = QueryParameterTypeEnumeration.qp_string
            Case 1
                parameter.MdxParameterType = QueryParameterTypeEnumeration.qp_numeric
            Case 2
                parameter.MdxParameterType = QueryParameterTypeEnumeration.qp_boolean
            Case 6
                parameter.MdxParameterType = QueryParameterTypeEnumeration.qp_member
        End Select

        ' Row 0 of the grid is skipped and every later row becomes one substitution item, with
        ' column 1 as the display name and column 2 as the key. Items are appended to the list the
        ' parameter already holds, and nothing here clears that list first.
        If cmbSubstitutionMode.SelectedIndex = COMBO_SUBSTITUTION_PREDEFINED_LIST Then
            Dim substitutionItem As QueryParameterSubstitutionItem
            For iCount As Integer = 1 To Me.C1FlexSubstitutionList.Rows.Count - 1
                substitutionItem = New QueryParameterSubstitutionItem
                ' VB Trim turns an empty cell into an empty string.
                substitutionItem.MdxSubstitutionDisplayName = Trim(CType(Me.C1FlexSubstitutionList(iCount, 1), String))
                substitutionItem.MdxSubstitutionKeyName = Trim(CType(Me.C1FlexSubstitutionList(iCount, 2), String))
                parameter.MdxParameterSubstitutionList.Add(substitutionItem)
            Next
        End If
        ' For MDX substitution, the target server, database, cube and command text are stored on
        ' QueryParameterSubstitutionMDX.
        If cmbSubstitutionMode.SelectedIndex = COMBO_SUBSTITUTION_MDX_COMMAND Then
            ' The connect string is copied only when a server object has been chosen. Otherwise
            ' the existing MdxSubstitutionConnectString stays as it was.
            If Not mvarSelectedServer Is Nothing Then
                parameter.QueryParameterSubstitutionMDX.MdxSubstitutionConnectString = mvarSelectedServer.ConnectionString
            End If
            parameter.QueryParameterSubstitutionMDX.MdxSubstitutionServerName = Trim(txtServerName.Text)
            parameter.QueryParameterSubstitutionMDX.MdxSubstitutionDatabaseName = Trim(txtDatabaseName.Text)
            parameter.QueryParameterSubstitutionMDX.MdxSubstitutionCubeName = Trim(txtCubeName.Text)
            parameter.QueryParameterSubstitutionMDX.MdxSubstitutionMDX = Trim(txtParameterSubstitutionMDX.Text)
            ' The display combo and the key combo below share the same 13-entry enumeration in the
            ' same order. Indexes 0 to 12 map identically in both, so a change to one list's order
            ' must be mirrored in the other.
            Select Case cmbMdxSubstitutionDisplay.SelectedIndex
                Case 0
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.qpsmdx_none
                Case 1
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.qpsmdx_displayafterkey
                Case 2
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.qpsmdx_displaybeforekey
                Case 3
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.qpsmdx_displayonlyifsame
                Case 4
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.qpsmdx_displayonlykey
                Case 5
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.qpsmdx_displayonlyiffirst
                Case 6
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.qpsmdx_displayonlyifresult
                Case 7
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.qpsmdx_displaynotfirst
                Case 8
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.qpsmdx_displayonlyifunique
                Case 9
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.qpmds_displaysubstitutionifpresent
                Case 10
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.qpsmdx_displaybeforenext
                Case 11
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.qpmdx_displayafterfirst
                Case 12
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.qpmdx_displaybeforelast
            End Select
            Select Case cmbMdxSubstitutionKey.SelectedIndex
                Case 0
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.qpsmdx_none
                Case 1
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.qpsmdx_displayafterkey
                Case 2
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.qpsmdx_displaybeforekey
                Case 3
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.qpsmdx_displayonlyifsame
                Case 4
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.qpsmdx_displayonlykey
                Case 5
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.qpsmdx_displayonlyiffirst
                Case 6
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.qpsmdx_displayonlyifresult
                Case 7
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.qpsmdx_displaynotfirst
                Case 8
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.qpsmdx_displayonlyifunique
                Case 9
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.qpmds_displaysubstitutionifpresent
                Case 10
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.qpsmdx_displaybeforenext
                Case 11
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.qpmdx_displayafterfirst
                Case 12
                    parameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.qpmdx_displaybeforelast
            End Select
        End If

        ' Each item in ComboBoxFunction is expected to be a ComboItem, because its Tag is stored
        ' as the search function. Any other item type would make the CType throw.
        If ComboBoxFunction.SelectedIndex > -1 Then
            parameter.SearchFunction = CType(ComboBoxFunction.Items(ComboBoxFunction.SelectedIndex), ComboItem).Tag
        End If
        ' The limit is stored as the selected item's text, not as a number.
        If ComboBoxLimit.SelectedIndex > -1 Then
            parameter.Limit = ComboBoxLimit.Items(ComboBoxLimit.SelectedIndex).ToString
        End If

        ' Criteria are written only when the box has text and is enabled. Otherwise the incoming
        ' Criteria value remains. With the time function checked, "Sales" is stored as "Sales"
        ' followed by TIME_SEPARATOR and TimeSelector1.TimeString.
        If Not String.IsNullOrEmpty(TextBoxCriteria.Text) AndAlso TextBoxCriteria.Enabled Then
            If CheckBoxTimeFunction.Checked Then
                parameter.Criteria = TextBoxCriteria.Text & TIME_SEPARATOR & TimeSelector1.TimeString
            Else
                parameter.Criteria = TextBoxCriteria.Text
            End If
        End If

        ' The auto and RAG flags are copied straight from their check boxes every time, whatever
        ' their previous values on the parameter.
        parameter.AutoSearch = CheckBoxAutoSearch.Checked
        parameter.AutoSelect = CheckBoxAutoSelect.Checked
        parameter.AutoRun = CheckBoxAutoRun.Checked

        parameter.RAG = CheckBoxRAG.Checked
        parameter.RAGcontroled = CheckBoxRAGcontroled.Checked
        Return parameter
    End Function

#End Region

#Region " Private Sub(s) "

#Region " ... Event(s) "

#Region " ... Parameters "

    ''' <summary>
    ''' Each edit of a field that GetStatus may depend on recomputes whether ButtonOk is enabled.
    ''' </summary>
    Private Sub txtParameterName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtParameterName.TextChanged
        ButtonOk.Enabled = GetStatus()
    End Sub

    Private Sub txtParameterDescription_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtParameterDescription.TextChanged
        ButtonOk.Enabled = GetStatus()
    End Sub

    Private Sub txtParameterDefaultValue_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtParameterDefaultValue.TextChanged
        ButtonOk.Enabled = GetStatus()
    End Sub

#End Region

#Region " ... Target "

    ''' <summary>
    ''' cmdTest needs all three target fields to be non-blank after trimming. mvarIsMdxTested is
    ''' cleared because any earlier test was run against the previous values. LabelConnect checks
    ''' the untrimmed length, so a server name of "  " enables LabelConnect but not cmdTest.
    ''' </summary>
    Private Sub txtServerName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtServerName.TextChanged
        cmdTest.Enabled = (txtServerName.Text.Trim.Length > 0 _
                AndAlso txtDatabaseName.Text.Trim.Length > 0 _
                AndAlso txtCubeName.Text.Trim.Length > 0)
        mvarIsMdxTested = False
        ' The raw, untrimmed server text is kept in mvarServerName.
        mvarServerName = Me.txtServerName.Text
        If txtServerName.Text.Length > 0 Then
            LabelConnect.Enabled = True
        Else
            LabelConnect.Enabled = False
        End If
        ButtonOk.Enabled = GetStatus()
    End Sub

    ''' <summary>
    ''' This repeats the cmdTest rule from the server handler, so the button reflects all three
    ''' fields whichever one changed.
    ''' </summary>
    Private Sub txtDatabaseName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatabaseName.TextChanged
        cmdTest.Enabled = (txtServerName.Text.Trim.Length > 0 _
                AndAlso txtDatabaseName.Text.Trim.Length > 0 _
                AndAlso txtCubeName.Text.Trim.Length > 0)
        mvarIsMdxTested = False
        ButtonOk.Enabled = GetStatus()
    End Sub

    ''' <summary>
    ''' A cube change also invalidates the last MDX test, just as server and database changes do.
    ''' </summary>
    Private Sub txtCubeName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCubeName.TextChanged
        cmdTest.Enabled = (txtServerName.Text.Trim.Length > 0 _
                AndAlso txtDatabaseName.Text.Trim.Length > 0 _
                AndAlso txtCubeName.Text.Trim.Length > 0)
        mvarIsMdxTested = False
        ButtonOk.Enabled = GetStatus()
    End Sub

#End Region

#Region " ... MemberProperty "

    ''' <summary>
    ''' Member property fields only affect whether ButtonOk is enabled; their values are read later
    ''' by CreateParameter.
    ''' </summary>
    Private Sub txtMemberPropertyLevelName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMemberPropertyLevelName.TextChanged
        ButtonOk.Enabled = GetStatus()
    End Sub

    Private Sub txtMemberPropertyName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMemberPropertyName.TextChanged
        ButtonOk.Enabled = GetStatus()
    End Sub

#End Region

    ''' <summary>
    ''' Applies the same cmdTest rule and clears mvarIsMdxTested, so the substitution MDX counts as
    ''' untested after this event.
    ''' </summary>
    Private Sub txtParameterSubstitutionMDX_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtParameterSubstitutionMDX.ActiveTextAreaControlChanged
        cmdTest.Enabled = (txtServerName.Text.Trim.Length > 0 _
                AndAlso txtDatabaseName.Text.Trim.Length > 0 _
                AndAlso txtCubeName.Text.Trim.Length > 0)
        mvarIsMdxTested = False
        ButtonOk.Enabled = GetStatus()
    End Sub

    ''' <summary>
    ''' A change of the linked parameter can change what GetStatus allows.
    ''' </summary>
    Private Sub txtLink_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxLink.SelectedIndexChanged
        ButtonOk.Enabled = GetStatus()
    End Sub

#Region " ... C1Flex "

    ''' <summary>
    ''' After a grid cell edit, ButtonOk is re-evaluated, since the substitution list rows feed
    ''' CreateParameter.
    ''' </summary>
    Private Sub C1FlexSubstitutionList_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles C1FlexSubstitutionList.AfterEdit
        ButtonOk.Enabled = GetStatus()
    End Sub

    ''' <summary>
    ''' Row 0 and column 0 stay read-only: delete is enabled only on rows above 0, and editing is
    ''' allowed only when both row and column are above 0. This matches CreateParameter, which reads
    ''' rows from 1 onward and columns 1 and 2.
    ''' </summary>
    Private Sub C1FlexSubstitutionList_RowColChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1FlexSubstitutionList.RowColChange
        cmdListItemAdd.Enabled = True
        cmdListItemDelete.Enabled = (C1FlexSubstitutionList.Row > 0)
        C1FlexSubstitutionList.AllowEditing = False
        If C1FlexSubstitutionList.Row > 0 Then
            If C1FlexSubstitutionList.Col > 0 Then
                C1FlexSubstitutionList.AllowEditing = True
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' While mvarFirstPass is set, check-state changes are ignored, so setting the box during
    ''' loading does not trigger UpdateSelection or a status check.
    ''' </summary>
    Private Sub chkExtendedSelection_CheckStateChanged(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles chkExtendedSelection.CheckStateChanged
        If mvarFirstPass Then Exit Sub
        UpdateSelection()
        ButtonOk.Enabled = GetStatus()

    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Assigns the caption of each labelled control from the resource strings. An exception from
    ''' any assignment is swallowed, and the captions after it keep their previous text.
    ''' </summary>
    Public Sub ResetLocalization() Implements Connectors.MSOlap80.Constants.ILocalization.ResetLocalization
        Try
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_QUERY_PARAMETER_CAPTION
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_QUERY_PARAMETER_TITLE
            Me.LabelName.Text = My.Resources.CubePlayerLocalization.ELEMENT_PARAMETER_NAME
            Me.LabelDataType.Text = My.Resources.CubePlayerLocalization.ELEMENT_DATATYPE
            Me.LabelDefault.Text = My.Resources.CubePlayerLocalization.ELEMENT_DEFAULT_VALUE
            Me.LabelDescription.Text = My.Resources.CubePlayerLocalization.ELEMENT_DESCRIPTION
            Me.LabelDisplay.Text = My.Resources.CubePlayerLocalization.ELEMENT_DISPLAY_TYPE
            Me.LabelExecuteMDX.Text = My.Resources.CubePlayerLocalization.ELEMENT_MDX_COMMAND
            Me.LabelIndex.Text = My.Resources.CubePlayerLocalization.ELEMENT_INDEX_POSITION
            Me.LabelItemType.Text = My.Resources.CubePlayerLocalization.ELEMENT_ITEM_TYPE
            Me.LabelMPLevelUniqueName.Text = My.Resources.CubePlayerLocalization.ELEMENT_MP_LEVEL_UNIQUE_NAME
            Me.LabelMPUniqueName.Text = My.Resources.CubePlayerLocalization.ELEMENT_MP_UNIQUE_NAME
            Me.LabelReplace.Text = My.Resources.CubePlayerLocalization.ELEMENT_REPLACE_TYPE
            Me.LabelSubsitutionList.Text = My.Resources.CubePlayerLocalization.ELEMENT_USER_SUBSTITUTION_LIST
            Me.LabelSubstitution.Text = My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION
            Me.chkExtendedSelection.Text = My.Resources.CubePlayerLocalization.ELEMENT_ALLOW_EXTENDED
            Me.cmdSelect.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            Me.cmdReset.Text = My.Resources.CubePlayerLocalization.ELEMENT_RESET
            ' The resource text for "select" is reused here, with an ellipsis added to the server
            ' search button.
            Me.cmdSearchServer.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT & "..."
            Me.cmdSelectCube.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT_CUBE
            Me.cmdTest.Text = My.Resources.CubePlayerLocalization.ELEMENT_TEST
            Me.LabelServerName.Text = My.Resources.CubePlayerLocalization.ELEMENT_SERVER_NAME
            Me.LabelDatabseName.Text = My.Resources.CubePlayerLocalization.ELEMENT_DATABASE_NAME
            Me.LabelCubeName.Text = My.Resources.CubePlayerLocalization.ELEMENT_CUBE_NAME
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            Me.GroupBoxTarget.Text = My.Resources.CubePlayerLocalization.ELEMENT_TARGET
            Me.tpMdxCommand.Title = My.Resources.CubePlayerLocalization.Z00002_MDX
            Me.tpGeneral.Title = My.Resources.CubePlayerLocalization.Z00002_GENERAL
            Me.tpSubstitutionList.Title = My.Resources.CubePlayerLocalization.Z00002_SUBSTITUTION
            Me.tpSubstitutionCommand.Title = My.Resources.CubePlayerLocalization.Z00002_SUBST_MDX
            ' Label1 to Label4 and GroupBox1 to GroupBox3 receive their captions here by position,
            ' so renaming or swapping those controls changes which text each one shows.
            Me.Label2.Text = My.Resources.CubePlayerLocalization.Z00002_SIMGLE_M
            Me.Label1.Text = My.Resources.CubePlayerLocalization.Z00002_HIDDEN
            Me.LabelDisplayName.Text = My.Resources.CubePlayerLocalization.Z00001_DISPLAY_NAME
            Me.LabelConnect.Text = My.Resources.CubePlayerLocalization.Z00003_CONNECT
            Me.LabelAutoSearch.Text = My.Resources.CubePlayerLocalization.Z00051_SEARCH1
            Me.LabelAutoSelect.Text = My.Resources.CubePlayerLocalization.Z00051_SELECT
            Me.Label4.Text = My.Resources.CubePlayerLocalization.Z00051_RUN
            Me.LabelCriteria.Text = My.Resources.CubePlayerLocalization.Z00051_CRITERIA
            Me.LabelFunction.Text = My.Resources.CubePlayerLocalization.Z00051_FUNCTION
            Me.LabelLimit.Text = My.Resources.CubePlayerLocalization.Z00051_LIMIT
            Me.GroupBox1.Text = My.Resources.CubePlayerLocalization.Z00051_SEARCH
            Me.GroupBox2.Text = My.Resources.CubePlayerLocalization.Z00051_OPTIONS
            Me.GroupBox3.Text = My.Resources.CubePlayerLocalization.Z00051_AUTO
            Me.GroupBoxMemberProperty.Text = My.Resources.CubePlayerLocalization.Z00051_MEMBER_PROPERTIES
            Me.Label3.Text = My.Resources.CubePlayerLocalization.Z00051_TIME_FUNCTION
            ' The time selector's year, month and day captions are localized along with the other
            ' controls.
            Me.TimeSelector1.YearCaption = My.Resources.CubePlayerLocalization.Z00053_Year
            Me.TimeSelector1.MonthCaption = My.Resources.CubePlayerLocalization.Z00053_Month
            Me.TimeSelector1.DayCaption = My.Resources.CubePlayerLocalization.Z00053_Day
            Me.CheckBoxRAGcontroled.Text = My.Resources.CubePlayerLocalization.Z00054_RAG_CONTROLED
            Me.CheckBoxRAG.Text = My.Resources.CubePlayerLocalization.Z00054_RAG_AUTOMATIC
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' The language used by the dialog. The setter does not update any captions itself; only
    ''' ResetLocalization assigns them.
    ''' </summary>
    Public Property SelectedLanguage() As Connectors.MSOlap80.Constants.LanguageEnum Implements Connectors.MSOlap80.Constants.ILocalization.SelectedLanguage
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal Value As Connectors.MSOlap80.Constants.LanguageEnum)
            ' Work is skipped when the same language is assigned again, so mvarCulture is rebuilt
            ' only on a real change.
            If mvarSelectedLanguage <> Value Then
                mvarSelectedLanguage = Value
                If mvarCulture Is Nothing Then
                    mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                End If
                ' Each language value selects a specific culture name, for example hr_HR gives
                ' "hr-HR" and Ge_GE gives "de-DE". A language with no Case keeps the culture
                ' already in mvarCulture.
                Select Case mvarSelectedLanguage
                    Case Connectors.MSOlap80.Constants.LanguageEnum.en_US
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                    Case Connectors.MSOlap80.Constants.LanguageEnum.hr_HR
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case Connectors.MSOlap80.Constants.LanguageEnum.fr_FR
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                    Case Connectors.MSOlap80.Constants.LanguageEnum.Ge_GE
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                    Case Connectors.MSOlap80.Constants.LanguageEnum.Sp_SP
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                End Select
            End If
        End Set
    End Property


End Class
