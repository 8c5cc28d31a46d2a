' Fills a server combo box from a name list and selects the parent's current server, maps Enter,
' Escape and F1 to the dialog's buttons, sets button images and the form icon, and builds a query
' parameter from the form's controls. InitialiseServerInfo creates mvarStrings and must run before
' InitialiseServers, which only repaints the combo from that list. Both set mvarFirstPass to True
' while they repopulate the combo and back to False when done. QueryEditParameterOLD reads nearly
' every input control and maps combo positions to enumeration members, so reordering a combo's
' items changes what it produces.
Option Strict Off
Option Explicit On 

Imports ADOMD = Microsoft.AnalysisServices.AdomdClient
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Data.Sql 
Imports System.Data.SqlClient
Imports System.Windows.Forms


Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.Constants

Partial Public Class DialogCreateQueryParameter
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

#Region "Const"

#End Region

#Region "Variables, etc"

#End Region

#Region "Controls"

#End Region

#Region "Methods"


    ''' <summary>
    ''' Builds a fresh mvarStrings list in a fixed order: local machine name, then each open
    ''' connection's server name in enumeration order, then the browse entry last. With connections
    ''' to servers A and B on machine M, the combo shows M, A, B, &lt;Browse servers&gt;. Whether a
    ''' repeated name is kept depends on ServerStrings.Add.
    ''' </summary>
    Private Sub InitialiseServerInfo()

        ' Stays True until the end of the routine, so any selection change raised by Items.Clear
        ' or by setting SelectedIndex below happens while the flag is raised.
        mvarFirstPass = True

        ' Create local collection
        mvarStrings = New ServerStrings()

        ' Added first so that index 0, the fallback selection further down, is the local machine.
        mvarStrings.Add(System.Environment.MachineName)

        ' Clear servers list
        cboServers.Items.Clear()

        ' Without a client or open connections, only the local machine and the browse entry
        ' are listed.
        Dim blnHasConnections As Boolean = False
        ' Client and InteropAdomdServerClient are each checked before use because either may be
        ' Nothing.
        If Not mvarParent.Client Is Nothing Then
            If Not mvarParent.Client.InteropAdomdServerClient Is Nothing Then
                ' An existing but empty Connections collection still sets the flag, and the loop
                ' then adds nothing.
                blnHasConnections = Not mvarParent.Client.InteropAdomdServerClient.Connections Is Nothing
            End If
        End If

        ' Add other servers
        Dim Con As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection
        If blnHasConnections Then
            ' Only ServerName is taken from each connection.
            For Each Con In mvarParent.Client.InteropAdomdServerClient.Connections
                mvarStrings.Add(Con.ServerName)
            Next Con
        End If

        ' Add browse
        mvarStrings.Add("<Browse servers>")

        ' Populate list
        If Not mvarStrings Is Nothing Then
            If mvarStrings.Count > 0 Then
                Dim objServer As String
                For Each objServer In mvarStrings
                    cboServers.Items.Add(objServer)
                Next
            End If
        End If


        ' Exceptions are swallowed here, so a failed selection leaves the list filled but nothing
        ' selected, and mvarFirstPass is still reset below. Setting index 0 on an empty combo
        ' would throw and end up here.
        Try
            If mvarParent Is Nothing Then
                cboServers.SelectedIndex = 0
            Else
                If Not mvarParent.Server Is Nothing Then
                    ' IndexOf uses string equality, which is case-sensitive: a NetworkName of
                    ' "srv01" does not match an item "SRV01", gives -1, and setting SelectedIndex
                    ' to -1 leaves no item selected.
                    Dim strServerDisplay As String = mvarParent.Server.NetworkName
                    cboServers.SelectedIndex = cboServers.Items.IndexOf(strServerDisplay)
                Else
                    cboServers.SelectedIndex = 0
                End If
            End If

        Catch ex As Exception

        End Try


        ' Cleared only after the selection is made, so the initial selection counts as part of the
        ' repopulation.
        mvarFirstPass = False


    End Sub


    ''' <summary>
    ''' Repaints the combo from the existing mvarStrings without rebuilding it or picking an item,
    ''' so after Items.Clear the combo has no selection. If InitialiseServerInfo has not yet created
    ''' the list, the combo is left empty.
    ''' </summary>
    Private Sub InitialiseServers()

        mvarFirstPass = True

        ' Clear servers list
        cboServers.Items.Clear()

        ' Populate list
        If Not mvarStrings Is Nothing Then
            If mvarStrings.Count > 0 Then
                Dim objServer As String
                For Each objServer In mvarStrings
                    cboServers.Items.Add(objServer)
                Next
            End If
        End If
        mvarFirstPass = False
    End Sub

#End Region

#Region "Events"

    Private Sub DialogCreateQueryParameter_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragOver

    End Sub

    ''' <summary>
    ''' There is no Handles clause, so this runs only when attached to the text area with
    ''' AddHandler.
    ''' </summary>
    Private Sub txtParameterSubstitutionMDX_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        ' Without an effect the text area refuses the drop, and txtParameterSubstitutionMDX_DragDrop,
        ' which inserts what it recognises and ignores the rest, would never run.
        e.Effect = DragDropEffects.Copy
    End Sub

    ''' <summary>
    ''' Keys reach this form handler ahead of the focused control only when KeyPreview is True. The
    ''' button handlers are called directly with a Nothing sender, so they must not depend on the
    ''' sender.
    ''' </summary>
    Private Sub OnFormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode

            Case Keys.Enter

                ' Enter follows the OK button's enabled state, so the keyboard cannot confirm
                ' while OK is disabled. Escape and F1 run their handlers unconditionally.
                If ButtonOk.Enabled = True Then
                    OnButtonOkClick(Nothing, EventArgs.Empty)
                End If

            Case Keys.Escape

                OnButtonCancelClick(Nothing, EventArgs.Empty)

            Case Keys.F1    ' Help

                OnButtonHelpClick(Nothing, EventArgs.Empty)


        End Select

    End Sub

#End Region

#Region "Icons"

    ''' <summary>
    ''' Images are taken from ImageList16 by fixed positions 167, 168 and 169. If the list is
    ''' shorter, the indexer throws, the catch swallows it, and every assignment after the failing
    ''' one, including the form icon, is skipped.
    ''' </summary>
    Public Sub SetButtonIcons()

        Try

            ButtonHelp.Image = ImageList16.Images(167)
            ButtonOk.Image = ImageList16.Images(168)
            ButtonCancel.Image = ImageList16.Images(169)

            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()

        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "Populate objects"

    ''' <summary>
    ''' Each read builds a new QueryParameter for mvarParent from the current control values.
    ''' Nothing is cached, so two reads return two separate objects, and any conversion error
    ''' propagates to the caller because there is no Try.
    ''' </summary>
    Public ReadOnly Property QueryEditParameterOLD() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter

        Get

            Dim objResult As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter = Nothing
            Dim objSub As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionItem

            ' objResult is always Nothing at this point, so a new parameter is always created.
            If objResult Is Nothing Then
                ' Create a new parameter
                objResult = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter(mvarParent)
            End If

            ' Add new properties
            objResult.MdxParameterName = Trim(txtParameterName.Text)
            objResult.MdxParameterDescription = Trim(txtParameterDescription.Text)
            ' Trim returns an empty string for Nothing, so an unset fragment becomes "" rather
            ' than Nothing.
            objResult.MdxParameterDefaultValue = Trim(selectedMdxFragmend)
            objResult.MdxParameterMemberPropertyLevelName = Trim(txtMemberPropertyLevelName.Text)
            objResult.MdxParameterMemberPropertyUniqueName = Trim(txtMemberPropertyName.Text)
            ' CInt throws on empty or non-numeric text. Decimal text is rounded half to even:
            ' "2.5" gives 2 and "3.5" gives 4.
            objResult.MdxParameterStartPosition = CInt(txtParameterStartingPosition.Text)

            ' The checkbox state is copied as is.
            If chkExtendedSelection.Checked = True Then
                objResult.MdxParameterAllowExtendedLevelMember = True
            Else
                objResult.MdxParameterAllowExtendedLevelMember = False
            End If

            ' The current value starts out equal to the trimmed default.
            objResult.MdxParameterCurrentValue = objResult.MdxParameterDefaultValue

            ' Positions 0 to 3 of the combo map in order to the four substitution modes. With
            ' SelectedIndex -1 or any other unmatched index, the mode is left at whatever the
            ' QueryParameter constructor set.
            Select Case cmbSubstitutionMode.SelectedIndex

                Case 0
                    objResult.MdxParameterSubstitutionMode = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.qpsmDefinedList

                Case 1
                    objResult.MdxParameterSubstitutionMode = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.qpsmQueryDefinedList

                Case 2
                    objResult.MdxParameterSubstitutionMode = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.qpsmUserDefinedList

                Case 3
                    objResult.MdxParameterSubstitutionMode = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.qpsmMDX

            End Select

            ' Positions 0 to 13 map one to one onto item types. Any other index leaves the
            ' constructor's value.
            Select Case cmbItemType.SelectedIndex

                Case 0
                    objResult.MdxParameterItemType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.qpitAllMembers

                Case 1
                    objResult.MdxParameterItemType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.qpitChildren

                Case 2
                    objResult.MdxParameterItemType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.qpitDescendents

                Case 3
                    objResult.MdxParameterItemType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.qpitSiblings

                Case 4
                    objResult.MdxParameterItemType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.qpitMember

                Case 5
                    objResult.MdxParameterItemType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.qpitLeaves

                Case 6
                    objResult.MdxParameterItemType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.qpitLevels

                Case 7
                    objResult.MdxParameterItemType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.qpitHierarchies

                Case 8
                    objResult.MdxParameterItemType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.qpitMeasures

                Case 9
                    objResult.MdxParameterItemType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.qpitNamedSets

                Case 10
                    objResult.MdxParameterItemType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.qpitCalcMeasures

                Case 11
                    objResult.MdxParameterItemType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.qpitKPIs

                Case 12
                    objResult.MdxParameterItemType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.qpitDimensions

                Case 13
                    objResult.MdxParameterItemType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.qpitFunctionName

            End Select

            ' Only positions 0, 1, 2 and 6 are mapped: 6 gives Boolean, while 3, 4, 5 and any
            ' others leave the type at the constructor's value.
            Select Case cmbParameterDatatype.SelectedIndex

                Case 0
                    objResult.MdxParameterType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterTypeEnumeration.qptNumber
                Case 1
                    objResult.MdxParameterType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterTypeEnumeration.qptString
                Case 2
                    objResult.MdxParameterType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterTypeEnumeration.qptDate
                Case 6
                    objResult.MdxParameterType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterTypeEnumeration.qptBoolean

            End Select


            ' The list items are copied only in the predefined-list mode. Otherwise
            ' MdxParameterSubstitutionList gets nothing from the grid.
            If cmbSubstitutionMode.SelectedIndex = COMBO_SUBSTITUTION_PREDEFINED_LIST Then

                ' Create substitution values
                Dim intBase As Integer

                ' Starts at row 1, so row 0 is never read. Column 1 gives the display name and
                ' column 2 the key. A grid with four rows yields three items, and a grid with only
                ' row 0 yields none. An empty cell becomes "" after Trim, and blank rows are still
                ' added.
                For intBase = 1 To C1FlexSubstitutionList.Rows.Count - 1
                    ' Create new value
                    objSub = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionItem()
                    objSub.MdxSubstitutionDisplayName = Trim(CStr(C1FlexSubstitutionList(intBase, 1)))
                    objSub.MdxSubstitutionKeyName = Trim(CStr(C1FlexSubstitutionList(intBase, 2)))
                    objResult.MdxParameterSubstitutionList.Add(objSub)
                Next

            End If


            ' The MDX source settings are filled only in the MDX-command mode.
            If cmbSubstitutionMode.SelectedIndex = COMBO_SUBSTITUTION_MDX_COMMAND Then

                ' Populate connection string
                If Not mvarSelectedServer Is Nothing Then
                    ' With no selected server, the connect string keeps whatever the
                    ' QueryParameterSubstitutionMDX object already held. The server name below
                    ' comes from the text box either way, so it need not match mvarSelectedServer.
                    objResult.QueryParameterSubstitutionMDX.MdxSubstitutionConnectString = mvarSelectedServer.ConnectionString
                End If


                objResult.QueryParameterSubstitutionMDX.MdxSubstitutionServerName = Trim(txtServerName.Text)
                objResult.QueryParameterSubstitutionMDX.MdxSubstitutionDatabaseName = Trim(txtDatabaseName.Text)
                objResult.QueryParameterSubstitutionMDX.MdxSubstitutionCubeName = Trim(txtCubeName.Text)
                objResult.QueryParameterSubstitutionMDX.MdxSubstitutionMDX = Trim(txtParameterSubstitutionMDX.Text)

                ' Positions 0 to 12 map to the MDX rule members. The key combo below uses the same
                ' order, so the same index in both combos picks the same member. For example,
                ' index 3 gives qpsmdxrName for both.
                Select Case cmbMdxSubstitutionDisplay.SelectedIndex
                    Case 0
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrAlias
                    Case 1
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrUName
                    Case 2
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrUniqueKey
                    Case 3
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrName
                    Case 4
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrCaption
                    Case 5
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrDescription
                    Case 6
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrDepth
                    Case 7
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrHasMembers
                    Case 8
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrIsPlaceHolderMember
                    Case 9
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrLevelNumber
                    Case 10
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrParent
                    Case 11
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrPropertyValue
                    Case 12
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrValue
                End Select


                ' An unmatched key index leaves MdxSubstitutionKeyName at its existing value, the
                ' same way the display combo does above.
                Select Case cmbMdxSubstitutionKey.SelectedIndex
                    Case 0
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrAlias
                    Case 1
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrUName
                    Case 2
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrUniqueKey
                    Case 3
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrName
                    Case 4
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrCaption
                    Case 5
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrDescription
                    Case 6
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrDepth
                    Case 7
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrHasMembers
                    Case 8
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrIsPlaceHolderMember
                    Case 9
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrLevelNumber
                    Case 10
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrParent
                    Case 11
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrPropertyValue
                    Case 12
                        objResult.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionMDXRuleEnumeration.qpsmdxrValue
                End Select

            End If

            ' The caller gets the newly built object. Later edits to the form do not change it,
            ' because its values were copied when it was read.
            Return objResult

        End Get

    End Property


#End Region

End Class
