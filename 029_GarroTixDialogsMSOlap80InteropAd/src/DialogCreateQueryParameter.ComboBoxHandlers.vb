' Handles selection changes on the parameter dialog's combo boxes and fills those combo boxes when
' the dialog is initialised. The display and key combos share one thirteen-entry list and are kept
' in fixed partner pairs. Each handler sets the other combo, and the other handler's inequality
' check stops the echo. The substitution mode combo decides which substitution tab, if any,
' follows the fixed tabs: it finds pages by title, removes both substitution pages, then adds back
' the one the mode needs. The display, key, data type and mode handlers ignore events while
' mvarFirstPass is set, and otherwise recompute ButtonOk.Enabled through GetStatus.
Imports GarroTix.Forms.FormBase
Imports GarroTix.Orion
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Utility.Collections
Imports GarroTix.Controls.ControlBase
Imports GarroTix.WinForms.WinUtility

Partial Public Class DialogCreateQueryParameter
	Inherits DialogPopupBaseNoTab
	Implements ILocalization

#Region "MANAGE CONTROL"

	''' <summary>
	''' Maps each display index to its partner key index: 0 and 1, 2 and 3, and so on up to 10 and
	''' 11 swap with each other, while 12 pairs with itself. Example: choosing display 4 sets key 5.
	''' The key handler then wants display 4, finds it already selected and stops, so the pair
	''' settles after one round trip. Both lists must keep the same entries in the same order for
	''' this pairing to hold.
	''' </summary>
	Private Sub OnComboMdxSubstitutionDisplaySelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbMdxSubstitutionDisplay.SelectedIndexChanged

		' Selections made while mvarFirstPass is set are ignored, so filling or restoring the
		' combos does not overwrite the partner combo or change the OK button.
		If mvarFirstPass Then
			Return
		End If

		' SelectedIndex is -1 when nothing is selected, and that case neither syncs the key combo
		' nor touches the OK button.
		If cmbMdxSubstitutionDisplay.SelectedIndex >= 0 Then
			Select Case cmbMdxSubstitutionDisplay.SelectedIndex
				Case 0
					' Assigning only when the value differs means the key handler is triggered
					' only by a real change, which is what ends the back-and-forth between the two
					' handlers.
					If cmbMdxSubstitutionKey.SelectedIndex <> 1 Then
						cmbMdxSubstitutionKey.SelectedIndex = 1
					End If
				Case 1
					If cmbMdxSubstitutionKey.SelectedIndex <> 0 Then
						cmbMdxSubstitutionKey.SelectedIndex = 0
					End If
				Case 2
					If cmbMdxSubstitutionKey.SelectedIndex <> 3 Then
						cmbMdxSubstitutionKey.SelectedIndex = 3
					End If
				Case 3
					If cmbMdxSubstitutionKey.SelectedIndex <> 2 Then
						cmbMdxSubstitutionKey.SelectedIndex = 2
					End If
				Case 4
					If cmbMdxSubstitutionKey.SelectedIndex <> 5 Then
						cmbMdxSubstitutionKey.SelectedIndex = 5
					End If
				Case 5
					If cmbMdxSubstitutionKey.SelectedIndex <> 4 Then
						cmbMdxSubstitutionKey.SelectedIndex = 4
					End If
				Case 6
					If cmbMdxSubstitutionKey.SelectedIndex <> 7 Then
						cmbMdxSubstitutionKey.SelectedIndex = 7
					End If
				Case 7
					If cmbMdxSubstitutionKey.SelectedIndex <> 6 Then
						cmbMdxSubstitutionKey.SelectedIndex = 6
					End If
				Case 8
					If cmbMdxSubstitutionKey.SelectedIndex <> 9 Then
						cmbMdxSubstitutionKey.SelectedIndex = 9
					End If
				Case 9
					If cmbMdxSubstitutionKey.SelectedIndex <> 8 Then
						cmbMdxSubstitutionKey.SelectedIndex = 8
					End If
				Case 10
					If cmbMdxSubstitutionKey.SelectedIndex <> 11 Then
						cmbMdxSubstitutionKey.SelectedIndex = 11
					End If
				Case 11
					If cmbMdxSubstitutionKey.SelectedIndex <> 10 Then
						cmbMdxSubstitutionKey.SelectedIndex = 10
					End If
				' Index 12 is its own partner, so this case never changes the key combo.
				Case 12
					If cmbMdxSubstitutionKey.SelectedIndex <> 12 Then
						cmbMdxSubstitutionKey.SelectedIndex = 12
					End If
			End Select

			' When the change cascades to the key combo, GetStatus also runs from the key handler,
			' so it is evaluated twice for one user action.
			ButtonOk.Enabled = GetStatus()


		End If

	End Sub

	''' <summary>
	''' Mirror of the display handler, with the same pairs in the reverse direction. Example:
	''' picking key 9 sets display 8, and the display handler then finds the key already at 9 and
	''' makes no further change. Editing one table without the other would stop the pair settling
	''' after one round trip and can bounce the selection between the combos.
	''' </summary>
	Private Sub OnCmbMdxSubstitutionKeySelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbMdxSubstitutionKey.SelectedIndexChanged

		If mvarFirstPass Then
			Return
		End If

		If cmbMdxSubstitutionKey.SelectedIndex >= 0 Then
			Select Case cmbMdxSubstitutionKey.SelectedIndex
				Case 0
					If cmbMdxSubstitutionDisplay.SelectedIndex <> 1 Then
						cmbMdxSubstitutionDisplay.SelectedIndex = 1
					End If
				Case 1
					If cmbMdxSubstitutionDisplay.SelectedIndex <> 0 Then
						cmbMdxSubstitutionDisplay.SelectedIndex = 0
					End If
				Case 2
					If cmbMdxSubstitutionDisplay.SelectedIndex <> 3 Then
						cmbMdxSubstitutionDisplay.SelectedIndex = 3
					End If
				Case 3
					If cmbMdxSubstitutionDisplay.SelectedIndex <> 2 Then
						cmbMdxSubstitutionDisplay.SelectedIndex = 2
					End If
				Case 4
					If cmbMdxSubstitutionDisplay.SelectedIndex <> 5 Then
						cmbMdxSubstitutionDisplay.SelectedIndex = 5
					End If
				Case 5
					If cmbMdxSubstitutionDisplay.SelectedIndex <> 4 Then
						cmbMdxSubstitutionDisplay.SelectedIndex = 4
					End If
				Case 6
					If cmbMdxSubstitutionDisplay.SelectedIndex <> 7 Then
						cmbMdxSubstitutionDisplay.SelectedIndex = 7
					End If
				Case 7
					If cmbMdxSubstitutionDisplay.SelectedIndex <> 6 Then
						cmbMdxSubstitutionDisplay.SelectedIndex = 6
					End If
				Case 8
					If cmbMdxSubstitutionDisplay.SelectedIndex <> 9 Then
						cmbMdxSubstitutionDisplay.SelectedIndex = 9
					End If
				Case 9
					If cmbMdxSubstitutionDisplay.SelectedIndex <> 8 Then
						cmbMdxSubstitutionDisplay.SelectedIndex = 8
					End If
				Case 10
					If cmbMdxSubstitutionDisplay.SelectedIndex <> 11 Then
						cmbMdxSubstitutionDisplay.SelectedIndex = 11
					End If
				Case 11
					If cmbMdxSubstitutionDisplay.SelectedIndex <> 10 Then
						cmbMdxSubstitutionDisplay.SelectedIndex = 10
					End If
				' Key 12 maps to display 12, matching the display handler's last case.
				Case 12
					If cmbMdxSubstitutionDisplay.SelectedIndex <> 12 Then
						cmbMdxSubstitutionDisplay.SelectedIndex = 12
					End If
			End Select

			ButtonOk.Enabled = GetStatus()


		End If

	End Sub


	''' <summary>
	''' The data type choice only affects whether the dialog may be confirmed; nothing else is
	''' updated here.
	''' </summary>
	Private Sub OnComboParameterDatatypeSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbParameterDatatype.SelectedIndexChanged
		If mvarFirstPass Then Return

		If cmbParameterDatatype.SelectedIndex >= 0 Then
			ButtonOk.Enabled = GetStatus()
		End If
	End Sub

	''' <summary>
	''' Rebuilds the tab strip for the chosen substitution mode. Both substitution pages are removed
	''' if present. Then the list page or the MDX command page is appended for the predefined list
	''' and MDX command modes, so at most one substitution page exists and it sits after the fixed
	''' pages.
	''' </summary>
	Private Sub OnComboSubstitutionModeSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbSubstitutionMode.SelectedIndexChanged
		If mvarFirstPass Then Return


		'Always make sure Parameters are shown in corect Order.
		If cmbSubstitutionMode.SelectedIndex >= 0 Then

			Dim mvarRemoveTabSubstitution As Boolean = False
			Dim mvarRemoveTabSubstitutionMdxCommand As Boolean = False

			' With no tab pages, the handler returns before GetStatus, leaving ButtonOk.Enabled as
			' it was.
			If tabMain.SuperTabPages Is Nothing Then Return
			If tabMain.SuperTabPages.Count <= 0 Then Return

			Select Case cmbSubstitutionMode.SelectedIndex
				' Single instance and all instances need no substitution page, so this branch only
				' removes pages.
				Case COMBO_SUBSTITUTION_SINGLE_INSTANCE, COMBO_SUBSTITUTION_ALL_INSTANCES
					For Each tp As SuperTabPage In tabMain.SuperTabPages
						' A page is recognised by either the constant title or its localized
						' resource text. General and MDX command titles fall into empty cases, so
						' those pages are kept.
						Select Case tp.Title
							Case TAB_PAGE_GENERAL
							Case TAB_PAGE_MDX_COMMAND

							Case TAB_PAGE_SUBSTITUTION_LIST, My.Resources.CubePlayerLocalization.Z00002_SUBSTITUTION
								mvarRemoveTabSubstitution = True
							Case TAB_PAGE_SUBSTITUTION_MDX_COMMAND, My.Resources.CubePlayerLocalization.Z00002_SUBST_MDX
								mvarRemoveTabSubstitutionMdxCommand = True
							Case Else
						End Select
					Next
					' Removal waits until the loop ends, so the page collection is not changed
					' while it is being enumerated. It is only attempted for a page that was found
					' by title.
					If mvarRemoveTabSubstitution Then tabMain.SuperTabPages.Remove(tpSubstitutionList)
					If mvarRemoveTabSubstitutionMdxCommand Then tabMain.SuperTabPages.Remove(tpSubstitutionCommand)

					'if selectedtab swithched from substitutiontab then switch to Generaltab before prepairing the grids
					tabMain.SelectedTabPage = tpGeneral
					' Both the selected page and the index are reset, so General shows even when
					' the previously selected page was just removed.
					tabMain.SelectedPageIndex = 0
				Case COMBO_SUBSTITUTION_PREDEFINED_LIST
					For Each tp As SuperTabPage In tabMain.SuperTabPages
						Select Case tp.Title
							Case TAB_PAGE_GENERAL
							Case TAB_PAGE_MDX_COMMAND

							Case TAB_PAGE_SUBSTITUTION_LIST, My.Resources.CubePlayerLocalization.Z00002_SUBSTITUTION
								mvarRemoveTabSubstitution = True
							Case TAB_PAGE_SUBSTITUTION_MDX_COMMAND, My.Resources.CubePlayerLocalization.Z00002_SUBST_MDX
								mvarRemoveTabSubstitutionMdxCommand = True
							Case Else
						End Select
					Next
					If mvarRemoveTabSubstitution Then tabMain.SuperTabPages.Remove(tpSubstitutionList)
					If mvarRemoveTabSubstitutionMdxCommand Then tabMain.SuperTabPages.Remove(tpSubstitutionCommand)


					' Appending after the removals places the list page last and leaves only one
					' copy of it.
					tabMain.SuperTabPages.Add(tpSubstitutionList)


					'if selectedtab swithched from substitutiontab then switch to Generaltab before prepairing the grids
					tabMain.SelectedTabPage = tpGeneral
					tabMain.SelectedPageIndex = 0
				Case COMBO_SUBSTITUTION_MDX_COMMAND
					For Each tp As SuperTabPage In tabMain.SuperTabPages
						Select Case tp.Title
							Case TAB_PAGE_GENERAL
							Case TAB_PAGE_MDX_COMMAND

							Case TAB_PAGE_SUBSTITUTION_LIST, My.Resources.CubePlayerLocalization.Z00002_SUBSTITUTION
								mvarRemoveTabSubstitution = True
							Case TAB_PAGE_SUBSTITUTION_MDX_COMMAND, My.Resources.CubePlayerLocalization.Z00002_SUBST_MDX
								mvarRemoveTabSubstitutionMdxCommand = True
							Case Else
						End Select
					Next
					If mvarRemoveTabSubstitution Then tabMain.SuperTabPages.Remove(tpSubstitutionList)
					If mvarRemoveTabSubstitutionMdxCommand Then tabMain.SuperTabPages.Remove(tpSubstitutionCommand)

					' Same pattern as the list mode, with the MDX command page appended instead.
					tabMain.SuperTabPages.Add(tpSubstitutionCommand)


					'if selectedtab swithched from substitutiontab then switch to Generaltab before prepairing the grids
					tabMain.SelectedTabPage = tpGeneral
					tabMain.SelectedPageIndex = 0
			End Select
			' A mode index outside the four named constants changes no tabs but still refreshes
			' the OK button.
			ButtonOk.Enabled = GetStatus()
		End If
	End Sub

	''' <summary>
	''' The last entry of cboServers acts as a search command rather than a server name. Selecting
	''' it calls OnButtonSearchServer, and any other entry is copied into txtServerName. Example:
	''' with three items, index 2 starts a search, while index 0 or 1 fills the text box.
	''' </summary>
	Private Sub OncboServersSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboServers.SelectedIndexChanged
		If mvarFirstPass Then Return

		If cboServers.SelectedIndex >= 0 Then
			If cboServers.SelectedIndex = cboServers.Items.Count - 1 Then
				OnButtonSearchServer(Nothing, EventArgs.Empty)
			Else
				txtServerName.Text = CStr(cboServers.Items(cboServers.SelectedIndex))
			End If
		End If
	End Sub

	''' <summary>
	''' Mirrors typed text into txtServerName, so a server name that is not in the list is also
	''' picked up.
	''' </summary>
	Private Sub OncboServersTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboServers.TextChanged
		If mvarFirstPass Then Return

		txtServerName.Text = cboServers.Text
	End Sub

	''' <summary>
	''' Unlike the other combo handlers, this one has no mvarFirstPass check, so it also
	''' recalculates the OK button during initial setup.
	''' </summary>
	Private Sub ComboBoxAllow_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxAllow.SelectedValueChanged
		ButtonOk.Enabled = GetStatus()
	End Sub
#End Region

#Region "MANAGE INIT"
	''' <summary>
	''' Selects the item equal to txt; if no item matches, the current selection is left unchanged
	''' rather than cleared.
	''' </summary>
	Private Sub SetComboBox(ByVal cb As ComboBox, ByVal txt As String)
		If cb.Items.IndexOf(txt) >= 0 Then cb.SelectedIndex = cb.Items.IndexOf(txt)
	End Sub

	''' <summary>
	''' Selects the ComboItem whose Tag equals tag. The loop does not stop at a match, so with
	''' duplicate tags the last matching item wins. With no match, the selection stays as it was.
	''' </summary>
	Private Sub SetcomboBoxFromItem(cb As ComboBox, ByVal tag As String)
		Dim mvarSelectedIndex As Integer = -1
		For Each cbi As ComboItem In cb.Items
			If cbi.Tag = tag Then
				mvarSelectedIndex = cb.Items.IndexOf(cbi)
			End If
		Next
		If mvarSelectedIndex > -1 Then cb.SelectedIndex = mvarSelectedIndex
	End Sub
	''' <summary>
	''' Fills each list combo from localized resources and sets default selections. It then strips
	''' the substitution tabs, so the dialog opens with no substitution page.
	''' </summary>
	Private Sub InitialiseControlState()
		' A culture assigned before this call is kept; only a missing one is filled in here.
		If mvarCulture Is Nothing Then
			mvarCulture = System.Globalization.CultureInfo.CurrentCulture
			mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
		End If

		' Apply CultureInfo to all form controls.
		My.Resources.CubePlayerLocalization.Culture = mvarCulture

		' Reset all control to content of resource file.
		ResetLocalization()

		' The culture and ResetLocalization come first, so these resource strings are read in that
		' culture. Item order defines the indices that the mode handler compares with the
		' COMBO_SUBSTITUTION constants.
		cmbSubstitutionMode.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_MODE_1)
		cmbSubstitutionMode.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_MODE_2)
		cmbSubstitutionMode.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_MODE_3)
		cmbSubstitutionMode.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_MODE_4)
		cmbSubstitutionMode.SelectedIndex = 0

		cmbItemType.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_ITEM_TYPE_1)
		cmbItemType.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_ITEM_TYPE_2)
		cmbItemType.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_ITEM_TYPE_3)
		cmbItemType.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_ITEM_TYPE_4)
		cmbItemType.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_ITEM_TYPE_5)
		cmbItemType.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_ITEM_TYPE_6)
		cmbItemType.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_ITEM_TYPE_7)
		cmbItemType.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_ITEM_TYPE_8)
		cmbItemType.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_ITEM_TYPE_9)
		cmbItemType.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_ITEM_TYPE_10)
		cmbItemType.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_ITEM_TYPE_11)
		cmbItemType.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_ITEM_TYPE_12)
		cmbItemType.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_ITEM_TYPE_13)
		cmbItemType.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_ITEM_TYPE_14)
		cmbItemType.SelectedIndex = 0

		' Only four data types are offered, the fourth taken from resource entry 7, so index 3
		' refers to that entry.
		cmbParameterDatatype.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_PARAMETER_DATA_TYPE_1)
		cmbParameterDatatype.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_PARAMETER_DATA_TYPE_2)
		cmbParameterDatatype.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_PARAMETER_DATA_TYPE_3)
		cmbParameterDatatype.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_PARAMETER_DATA_TYPE_7)

		cmbParameterDatatype.SelectedIndex = 0

		' The display and key lists are filled from the same thirteen resource entries in the same
		' order, which the pairing in the two handlers depends on.
		cmbMdxSubstitutionDisplay.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_1)
		cmbMdxSubstitutionDisplay.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_2)
		cmbMdxSubstitutionDisplay.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_3)
		cmbMdxSubstitutionDisplay.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_4)
		cmbMdxSubstitutionDisplay.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_5)
		cmbMdxSubstitutionDisplay.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_6)
		cmbMdxSubstitutionDisplay.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_7)
		cmbMdxSubstitutionDisplay.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_8)
		cmbMdxSubstitutionDisplay.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_9)
		cmbMdxSubstitutionDisplay.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_10)
		cmbMdxSubstitutionDisplay.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_11)
		cmbMdxSubstitutionDisplay.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_12)
		cmbMdxSubstitutionDisplay.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_13)

		cmbMdxSubstitutionDisplay.SelectedIndex = 0

		cmbMdxSubstitutionKey.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_1)
		cmbMdxSubstitutionKey.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_2)
		cmbMdxSubstitutionKey.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_3)
		cmbMdxSubstitutionKey.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_4)
		cmbMdxSubstitutionKey.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_5)
		cmbMdxSubstitutionKey.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_6)
		cmbMdxSubstitutionKey.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_7)
		cmbMdxSubstitutionKey.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_8)
		cmbMdxSubstitutionKey.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_9)
		cmbMdxSubstitutionKey.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_10)
		cmbMdxSubstitutionKey.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_11)
		cmbMdxSubstitutionKey.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_12)
		cmbMdxSubstitutionKey.Items.Add(My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION_DISPLAY_13)

		' Key index 1 is the partner of display index 0, so the defaults already agree with the
		' pairing without running the handlers.
		cmbMdxSubstitutionKey.SelectedIndex = 1

		InitSubstitutionGrid()

		'Always make sure Parameters are shown in corect Order.
		Dim mvarRemoveTabSubstitution As Boolean = False
		Dim mvarRemoveTabSubstitutionMdxCommand As Boolean = False

		' Returning here also skips filling ComboBoxFunction when there are no tab pages.
		If tabMain.SuperTabPages Is Nothing Then Return
		If tabMain.SuperTabPages.Count <= 0 Then Return

		' Same title scan as the mode handler, but nothing is added back, so the dialog starts
		' with neither substitution page.
		For Each tp As SuperTabPage In tabMain.SuperTabPages
			Select Case tp.Title
				Case TAB_PAGE_GENERAL
				Case TAB_PAGE_MDX_COMMAND

				Case TAB_PAGE_SUBSTITUTION_LIST, My.Resources.CubePlayerLocalization.Z00002_SUBSTITUTION
					mvarRemoveTabSubstitution = True
				Case TAB_PAGE_SUBSTITUTION_MDX_COMMAND, My.Resources.CubePlayerLocalization.Z00002_SUBST_MDX
					mvarRemoveTabSubstitutionMdxCommand = True
				Case Else
			End Select
		Next
		If mvarRemoveTabSubstitution Then tabMain.SuperTabPages.Remove(tpSubstitutionList)
		If mvarRemoveTabSubstitutionMdxCommand Then tabMain.SuperTabPages.Remove(tpSubstitutionCommand)

		'if selectedtab swithched from substitutiontab then switch to Generaltab before prepairing the grids
		tabMain.SelectedTabPage = tpGeneral
		tabMain.SelectedPageIndex = 0

		' Each function entry pairs a fixed key string with its localized caption, so the key does
		' not vary with the culture.
		Me.ComboBoxFunction.Items.Add(New ComboItem("All", My.Resources.CubePlayerLocalization.Z00047_FUNCTION_ALL))
		Me.ComboBoxFunction.Items.Add(New ComboItem("Equal", My.Resources.CubePlayerLocalization.Z00047_FUNCTION_EQUALS))
		Me.ComboBoxFunction.Items.Add(New ComboItem("Begins", My.Resources.CubePlayerLocalization.Z00047_FUNCTION_BEGINS))
		Me.ComboBoxFunction.Items.Add(New ComboItem("Ends", My.Resources.CubePlayerLocalization.Z00047_FUNCTION_ENDS))
		Me.ComboBoxFunction.Items.Add(New ComboItem("Contains", My.Resources.CubePlayerLocalization.Z00047_FUNCTION_CONTAINS))
		Me.ComboBoxFunction.Items.Add(New ComboItem("Less", My.Resources.CubePlayerLocalization.Z00047_FUNCTION_LESS))
		Me.ComboBoxFunction.Items.Add(New ComboItem("Greater", My.Resources.CubePlayerLocalization.Z00047_FUNCTION_GREATER))
		Me.ComboBoxFunction.Items.Add(New ComboItem("First", My.Resources.CubePlayerLocalization.Z00047_FUNCTION_FIRST))
		Me.ComboBoxFunction.Items.Add(New ComboItem("Last", My.Resources.CubePlayerLocalization.Z00047_FUNCTION_LAST))

	End Sub

#End Region

End Class
