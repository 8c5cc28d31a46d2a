' Drops query editors onto dashboard panels and runs them, and pushes linked parameter values
' across every panel of the dashboard. DropItemOnSmartPanel renames the target panel and pastes
' the item into it. When the item has no parameters and its results window is open, it reuses that
' window's MDX; otherwise it asks for parameter values through GetQueryParameterisedMdx and
' executes. ExecuteLinkedParameters gathers the dashboard's linked parameters and fills them
' automatically or through the selection dialog. It copies each master value into its linked
' parameters, then fills hidden parameters and re-executes each panel. InitialiseCurrentMdx resets
' linked queries to their base MDX and then writes changed parameter values into them.
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Utility.Documents

Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class FormQueryDashboardSource
        Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource
        Implements ISavableDocument

#Region " Private members "

#End Region

#Region " Methods "

        ''' <summary>
        ''' Loads a dropped query editor into the current panel and runs it. Nothing happens unless
        ''' the current panel's first control is exactly a CubePlayerDashboardDataSource.
        ''' </summary>
        Protected Overrides Sub DropItemOnSmartPanel(ByRef MyItem As QueryEditor)

            ' A missing or empty current panel makes the drop a silent no-op.
            If Not mvarCurrentPanel Is Nothing AndAlso mvarCurrentPanel.Controls.Count > 0 Then
                '' Put items on a panel that has a datasource
                Dim oCCPV As CubePlayerDashboardDataSource = Nothing
                ' The check compares exact types, so a subclass of CubePlayerDashboardDataSource
                ' does not match and the drop is ignored.
                If mvarCurrentPanel.Controls(0).GetType() Is GetType(CubePlayerDashboardDataSource) Then
                    oCCPV = CType(mvarCurrentPanel.Controls(0), CubePlayerDashboardDataSource)
                End If
                If Not oCCPV Is Nothing Then
                    ' Old measure styles are cleared before any new content is pasted, so they do
                    ' not carry over to the new query.
                    ClearMeasureStylesOnHostingPanel(oCCPV)
                    If Not oCCPV.QueryDashBoardPanel Is Nothing Then
                        If Not (oCCPV.QueryDashBoardPanel.QueryDashBoard Is Nothing) Then
                            ' The panel is renamed only when the names differ, and
                            ' mvarIsPanelNameChanged is set only if the dashboard reports that the
                            ' rename succeeded.
                            If Not MyItem.ItemName.Equals(oCCPV.QueryDashBoardPanel.ItemName) Then
                                If oCCPV.QueryDashBoardPanel.QueryDashBoard.RenameQueryDocumentPanel(oCCPV.QueryDashBoardPanel, MyItem.ItemName, Nothing, False) Then Me.mvarIsPanelNameChanged = True
                            End If
                        End If
                        ' GetEditorDocument is asked twice, once for the type test and once for
                        ' the cast, so both calls must return the same open window.
                        If TypeOf FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.GetEditorDocument(MyItem) Is FormQueryResultsSource Then
                            '' Check to see if the document is already open in another window.
                            Dim oCCPV2 As FormQueryResultsSource = Nothing
                            oCCPV2 = CType(FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.GetEditorDocument(MyItem), FormQueryResultsSource)
                            If Not oCCPV2 Is Nothing Then
                                '' The window is already open. Get the current history MDX and insert as text.
                                If MyItem.QueryParameters Is Nothing OrElse MyItem.QueryParameters.Count <= 0 Then
                                    '' We are setting the mdx text in the control at design time - do not
                                    '' prompt for query parameters.
                                    If Not oCCPV2.GetCurrentHistoryMDX() = "" Then
                                        ' The shortcut applies only to parameterless items whose
                                        ' open window has non-empty history MDX. It pastes that
                                        ' MDX, executes, notifies and exits, so the parameter
                                        ' prompt and the normal paste below are skipped. An empty
                                        ' history falls through to the normal path.
                                        oCCPV.QueryDashBoardPanel.Paste(MyItem, oCCPV2.GetCurrentHistoryMDX(), False)
                                        oCCPV.ExecuteQuery(False, Nothing)
                                        OnQueryDashBoardPanelChanged(oCCPV.QueryDashBoardPanel)
                                        OnQueryDocumentDataSource(oCCPV, CubePlayerMultiResultsDataSource.PropertyEnum.Activated, -1, Nothing)
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                        ' Activation is announced before the paste, and again after execution when
                        ' a cube is found.
                        OnQueryDocumentDataSource(oCCPV, CubePlayerMultiResultsDataSource.PropertyEnum.Activated, -1, Nothing)
                        Dim bUsesParams As Boolean = False
                        Dim sParamMdx As String = String.Empty
                        ' Parameter values are prompted for before the paste. If the dialog is
                        ' cancelled or the cube cannot be reached, sParamMdx is empty but
                        ' bUsesParams stays True. The panel then runs ExecuteWithParameters with
                        ' whatever parameterised command it already holds.
                        If Not MyItem.QueryParameters Is Nothing Then
                            If MyItem.QueryParameters.Count > 0 Then
                                bUsesParams = True
                                sParamMdx = GetQueryParameterisedMdx(MyItem)
                            End If
                        End If
                        ' The one-argument Paste loads the item's own definition; here no MDX text
                        ' is pushed in.
                        oCCPV.QueryDashBoardPanel.Paste(MyItem)
                        ' Only a True flag switches the panel to a 2D graph; a False flag leaves
                        ' the panel type as it was.
                        If MyItem.Show2DGraph Then
                            oCCPV.QueryDashBoardPanel.QueryDashBoardPanelType = QueryPanelTypeEnum.QueryPanelType2DGraph
                        End If
                        ' Without a resolved cube the item stays pasted but is not executed, and
                        ' no change or activation notice is raised.
                        If Not oCCPV.QueryDashBoardPanel.Cube Is Nothing Then
                            If bUsesParams Then
                                ' An empty result keeps the panel's existing parameterised command
                                ' rather than blanking it.
                                If Not sParamMdx.Equals(String.Empty) Then oCCPV.QueryDashBoardPanel.ParemeterisedMdxCommand = sParamMdx
                                oCCPV.ExecuteWithParameters()
                            Else
                                oCCPV.ExecuteQuery(False, Nothing)
                            End If
                            OnQueryDashBoardPanelChanged(oCCPV.QueryDashBoardPanel)
                            OnQueryDocumentDataSource(oCCPV, CubePlayerMultiResultsDataSource.PropertyEnum.Activated, -1, Nothing)
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Asks the user for parameter values for a dashboard panel and returns the MDX to run. An
        ''' empty string means nothing should change: no parameters, incomplete connection details,
        ''' no cube, or a cancelled dialog.
        ''' </summary>
        Protected Overrides Function GetQueryParameterisedMdx(ByRef qdPanel As QueryDashBoardPanel) As String

            Dim cube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
            Dim frm As Dialogs.MSOlap80.InteropAdomd.DialogSelectQueryParameters1
            Dim bOk As Boolean = False
            Dim sRetMdx As String = String.Empty

            Dim objParams As QueryParameters
            objParams = CType(qdPanel.QueryParameters, QueryParameters)
            ' Each guard returns the empty string. Server, database and cube names must all be
            ' non-null and non-blank before any connection is tried.
            If objParams Is Nothing Then Return sRetMdx
            If objParams.Count <= 0 Then Return sRetMdx
            If objParams.Parent Is Nothing Then Return sRetMdx
            If objParams.Parent.ServerName Is Nothing Then Return sRetMdx
            If objParams.Parent.DatabaseName Is Nothing Then Return sRetMdx
            If objParams.Parent.CubeName Is Nothing Then Return sRetMdx
            If objParams.Parent.ServerName.Trim().Length <= 0 Then Return sRetMdx
            If objParams.Parent.DatabaseName.Trim().Length <= 0 Then Return sRetMdx
            If objParams.Parent.CubeName.Trim().Length <= 0 Then Return sRetMdx

            ' The busy cursor and status text wrap only the read of Parent.Cube, the step shown to
            ' the user as connecting. Both are reset before the null check.
            FormMain.MainForm.Cursor = Cursors.AppStarting
            FormMain.MainForm.SetPanelStatus(String.Format(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE, New Object(2) {objParams.Parent.CubeName, objParams.Parent.ServerName, objParams.Parent.DatabaseName}))
            cube = objParams.Parent.Cube
            FormMain.MainForm.SetPanelStatus("")
            FormMain.MainForm.Cursor = Cursors.Default

            ' A null cube is reported with the cube, server and database names and yields the
            ' empty string, so no dialog is shown.
            If cube Is Nothing Then
                MessageBox.Show(String.Format(My.Resources.CubePlayerLocalization.MESSAGE_CUBE_NOT_CONNECTED, New Object(2) {objParams.Parent.CubeName, objParams.Parent.ServerName, objParams.Parent.DatabaseName}), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return sRetMdx
            End If

            ' The final True argument differs from ExecuteLinkedParameters, which passes False for
            ' the linked-parameter list.
            frm = New Dialogs.MSOlap80.InteropAdomd.DialogSelectQueryParameters1(CType(objParams, QueryParameters), FormMain.MainForm.SelectedLanguage, True)
            frm.ImageList16 = FormMain.MainForm.ImageList16
            frm.ImageList16Olap = FormMain.MainForm.ImageList16Olap
            frm.Caption = qdPanel.ItemName
            frm.SetButtonIcons()
            frm.ShowDialog(Me)

            ' DialogOk is read into bOk before the form is closed and disposed, because the result
            ' cannot be trusted after disposal.
            If frm.DialogOk Then bOk = True
            frm.Close()
            frm.Dispose()
            frm = Nothing

            If bOk = False Then Return sRetMdx
            ' The base MdxCommand is the fallback. For example, if the parameterised command is
            ' null or all spaces, the plain MdxCommand is returned.
            sRetMdx = objParams.Parent.MdxCommand
            If objParams.Parent.ParemeterisedMdxCommand Is Nothing Then Return sRetMdx
            If objParams.Parent.ParemeterisedMdxCommand.Trim().Length <= 0 Then Return sRetMdx
            sRetMdx = objParams.Parent.ParemeterisedMdxCommand

            Return sRetMdx

        End Function

        ''' <summary>
        ''' Same steps as the panel overload, but parameters and caption come from the editor. The
        ''' two overloads must be kept in step when either changes.
        ''' </summary>
        Protected Overrides Function GetQueryParameterisedMdx(ByRef MyEditor As QueryEditor) As String

            Dim cube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
            Dim frm As Dialogs.MSOlap80.InteropAdomd.DialogSelectQueryParameters1
            Dim bOk As Boolean = False
            Dim sRetMdx As String = String.Empty

            Dim objParams As QueryParameters
            objParams = CType(MyEditor.QueryParameters, QueryParameters)
            If objParams Is Nothing Then Return sRetMdx
            If objParams.Count <= 0 Then Return sRetMdx
            If objParams.Parent Is Nothing Then Return sRetMdx
            If objParams.Parent.ServerName Is Nothing Then Return sRetMdx
            If objParams.Parent.DatabaseName Is Nothing Then Return sRetMdx
            If objParams.Parent.CubeName Is Nothing Then Return sRetMdx
            If objParams.Parent.ServerName.Trim().Length <= 0 Then Return sRetMdx
            If objParams.Parent.DatabaseName.Trim().Length <= 0 Then Return sRetMdx
            If objParams.Parent.CubeName.Trim().Length <= 0 Then Return sRetMdx


            FormMain.MainForm.Cursor = Cursors.AppStarting
            FormMain.MainForm.SetPanelStatus(String.Format(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE, New Object(2) {objParams.Parent.CubeName, objParams.Parent.ServerName, objParams.Parent.DatabaseName}))
            cube = objParams.Parent.Cube
            FormMain.MainForm.SetPanelStatus("")
            FormMain.MainForm.Cursor = Cursors.Default

            If cube Is Nothing Then
                MessageBox.Show(String.Format(My.Resources.CubePlayerLocalization.MESSAGE_CUBE_NOT_CONNECTED, New Object(2) {objParams.Parent.CubeName, objParams.Parent.ServerName, objParams.Parent.DatabaseName}), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return sRetMdx
            End If

            frm = New Dialogs.MSOlap80.InteropAdomd.DialogSelectQueryParameters1(objParams, FormMain.MainForm.SelectedLanguage, True)
            frm.ImageList16 = FormMain.MainForm.ImageList16
            frm.ImageList16Olap = FormMain.MainForm.ImageList16Olap
            frm.Caption = MyEditor.ItemName
            frm.SetButtonIcons()
            frm.ShowDialog(Me)

            If frm.DialogOk Then bOk = True
            frm.Close()
            frm.Dispose()
            frm = Nothing

            ' Cancelling returns the empty string, which DropItemOnSmartPanel treats as "keep the
            ' panel's current parameterised command".
            If bOk = False Then Return sRetMdx
            sRetMdx = objParams.Parent.MdxCommand
            If objParams.Parent.ParemeterisedMdxCommand Is Nothing Then Return sRetMdx
            If objParams.Parent.ParemeterisedMdxCommand.Trim().Length <= 0 Then Return sRetMdx
            sRetMdx = objParams.Parent.ParemeterisedMdxCommand

            Return sRetMdx

        End Function

        ''' <summary>
        ''' Resolves the dashboard's linked parameters and re-runs every panel with them. paramName,
        ''' when given, preselects that parameter in the dialog.
        ''' </summary>
        Protected Overrides Sub ExecuteLinkedParameters(Optional ByVal paramName As String = Nothing)

            Dim bOK As Boolean = False

            ' No dashboard, or no linked parameters, means nothing to resolve and no panel is
            ' re-run.
            If QueryDashBoard Is Nothing Then Exit Sub
            If QueryDashBoard.LinkedParameters Is Nothing Then Exit Sub
            If QueryDashBoard.LinkedParameters.Count <= 0 Then Exit Sub

            Dim arlinkedparams As ArrayList = QueryDashBoard.LinkedParameters

            ' All linked parameters go into one collection whose parent is taken from the first
            ' one. They are shown together in one dialog even if they belong to different queries.
            Dim paramlist As QueryParameters = New QueryParameters(CType(QueryDashBoard.LinkedParameters(0), QueryParameter).Parent)
            Dim plinked As QueryParameter
            For Each plinked In arlinkedparams
                paramlist.Add(plinked)
            Next
            Dim frm As Dialogs.MSOlap80.InteropAdomd.DialogSelectQueryParameters1

            '' Ask the user to specify a set of parameters...
            frm = New Dialogs.MSOlap80.InteropAdomd.DialogSelectQueryParameters1(paramlist, FormMain.MainForm.SelectedLanguage, False)

            ' The parameter strip is refreshed before the dialog so it shows the current values,
            ' and is refreshed again after the re-run.
            Me.paramDisplay.Parameters = paramlist.ParamStrings
            Me.paramDisplay.Height = Me.paramDisplay.GetExpectedHeight

            ' Auto-run fills values without showing the dialog. Every parameter is marked executed
            ' below, so IsExecuted becomes True and later calls show the dialog instead.
            Dim autorun As Boolean = paramlist.IsAutoRun AndAlso Not paramlist.IsExecuted
            If autorun Then
                frm.Init()
                For Each plinked In paramlist
                    ' A visible parameter set to auto-search and auto-select takes the first
                    ' member found. The unique name becomes the value and the caption the display
                    ' text. An empty search leaves the current value as it is.
                    If Not plinked.IsHidden AndAlso plinked.AutoSearch AndAlso plinked.AutoSelect Then
                        frm.SetSelectedParam(plinked.MdxParameterName)
                        Dim members = frm.Search(frm.elementFinder.FinderFunction, 1, frm.elementFinder.Criteria, plinked)
                        If members IsNot Nothing AndAlso members.Count > 0 Then
                            Dim caption = members(0).UniqueName
                            plinked.MdxParameterCurrentValue = caption
                            plinked.CurrentCaption = members(0).Caption
                        End If
                    ElseIf Not plinked.IsHidden Then
                        ' Other visible parameters keep their value and only get a caption:
                        ' DefaultDisplayName if set, otherwise the caption the dialog builds.
                        If String.IsNullOrEmpty(plinked.DefaultDisplayName) Then
                            plinked.CurrentCaption = frm.GetStringCaption(plinked)
                        Else
                            plinked.CurrentCaption = plinked.DefaultDisplayName
                        End If
                    End If
                    ' Hidden parameters are also marked included and executed here; their values
                    ' are filled per panel by ReplaceHiddenParams.
                    plinked.MdxParameterIsIncluded = True
                    plinked.IsExecuted = True
                Next
                bOK = True
            Else
                frm.ImageList16 = FormMain.MainForm.ImageList16
                frm.ImageList16Olap = FormMain.MainForm.ImageList16Olap
                frm.SetButtonIcons()

                ' Preselects the parameter the caller asked about, so the dialog opens on it.
                If Not paramName Is Nothing Then frm.SelectedPName = paramName

                ' The dialog is owned by the main form rather than this window, so it stays in
                ' front of the main form.
                frm.ShowDialog(FormMain.MainForm)
                If frm.DialogOk Then bOK = True
            End If


            ' The dialog is disposed in both branches. A False bOK then exits before any value is
            ' copied or any panel is run.
            frm.SendToBack()
            frm.Close()
            frm.Dispose()
            frm = Nothing
            If Not bOK = True Then Exit Sub

            ' Each master's current value is copied into every parameter linked to it, and each of
            ' those is marked included. Linked parameters therefore always follow their master
            ' after the dialog.
            For Each pLinkingMaster As QueryParameter In QueryDashBoard.LinkedParameters
                For Each pLinkedto As QueryParameter In pLinkingMaster.LinkedParameters
                    pLinkedto.MdxParameterCurrentValue = pLinkingMaster.MdxParameterCurrentValue
                    pLinkedto.MdxParameterIsIncluded = True
                Next
            Next

            Dim objPancel As QueryDashBoardPanel = Nothing

            '' For each view in the tab, replace the hidden parameters linked mdx
            Dim dialog2 As New Dialogs.MSOlap80.InteropAdomd.DialogSelectQueryParameters1(paramlist, FormMain.MainForm.SelectedLanguage, False)
            ' Every panel of every group is re-run, not just the active one, because linked values
            ' can affect any of them.
            For Each oSmartPanelGroup As Controls.SmartPanel.SmartPanelViewer In MainPanelGroup.SmartPanelGroups
                For Each oPanel As Controls.SmartPanel.SmartPanel In oSmartPanelGroup.SmartPanels
                    ' The first control of every non-empty panel must be a CubePlayerDashboardDataSource, or
                    ' CType throws an InvalidCastException.
                    If oPanel.Controls.Count = 0 Then Continue For
                    ' A non-empty panel whose first control is another type makes CType throw and
                    ' stops the loop, leaving later panels un-run.
                    Dim ovc As CubePlayerDashboardDataSource = CType(oPanel.Controls(0), CubePlayerDashboardDataSource)
                    objPancel = ovc.QueryDashBoardPanel
                    ' Hidden parameters must be filled before InitialiseCurrentMdx rebuilds the
                    ' panel's MDX, or the old values would be used.
                    ReplaceHiddenParams(objPancel.QueryParameters, dialog2)
                    objPancel.InitialiseCurrentMdx(Nothing)
                    ovc.ExecuteWithParameters()
                Next
            Next
            dialog2.Close()
            dialog2.Dispose()
            dialog2 = Nothing

            ' Shows the values that were actually applied, including auto-selected captions.
            Me.paramDisplay.Parameters = paramlist.ParamStrings
            Me.paramDisplay.Height = Me.paramDisplay.GetExpectedHeight

            ' After the re-run, the first panel of the first group becomes the active source. At
            ' least one panel must exist; an empty first panel leaves the current source as it was.
            Dim firstPanel = Me.MainPanelGroup.SmartPanelGroups(0).SmartPanels(0)
            ' The first panel of the first group must exist, or the indexing throws.
            If firstPanel.Controls.Count > 0 Then mvarCurrentPanelSource = CType(firstPanel.Controls(0), CubePlayerDashboardDataSource)
            ' SetActivePanel runs even when the first panel was empty and the current source was
            ' left unchanged.
            Me.SetActivePanel()
            ' Brings the main form back to the front, since closing and sending the dialog to the
            ' back can leave focus elsewhere.
            Me.FocusEnsure()
        End Sub

        ''' <summary>
        ''' Brings the main window to the front, gives it focus and repaints it.
        ''' </summary>
        Private Sub FocusEnsure()
            FormMain.MainForm.BringToFront()
            FormMain.MainForm.Focus()
            FormMain.MainForm.Refresh()
        End Sub

        ''' <summary>
        ''' Sets each hidden parameter in m from its master, found by the LinkedTo key in the same
        ''' collection. The dialog's caption for the master, trimmed, becomes both the value and the
        ''' caption. A hidden parameter whose master is missing keeps its old value.
        ''' </summary>
        Private Sub ReplaceHiddenParams(ByVal m As QueryParameters, ByVal f As Dialogs.MSOlap80.InteropAdomd.DialogSelectQueryParameters1)
            For Each p As QueryParameter In m
                If p.IsHidden Then
                    Dim master = m.Item(p.LinkedTo)
                    If Not master Is Nothing Then
                        Dim text = ""
                        text = f.GetStringCaption(master)
                        text = text.Trim()
                        p.MdxParameterCurrentValue = text
                        p.CurrentCaption = text
                        p.MdxParameterIsIncluded = True
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Writes changed parameter values into the MDX of the queries linked to them, in two
        ''' passes. Both passes pick the same parameters: those whose current value differs from the
        ''' default, that are included, and that have a parent.
        ''' </summary>
        Private Sub InitialiseCurrentMdx(ByRef mvarQueryParameters As QueryParameters)

            ' Null or empty collections return without touching any MDX.
            If mvarQueryParameters Is Nothing Then Exit Sub
            If mvarQueryParameters.Count <= 0 Then Exit Sub

            '' Ensure Pre Defined are replaced first
            For Each pParameter As QueryParameter In mvarQueryParameters
                If Not pParameter.MdxParameterDefaultValue.Equals(pParameter.MdxParameterCurrentValue) AndAlso pParameter.MdxParameterIsIncluded AndAlso Not pParameter.Parent Is Nothing Then
                    If pParameter.LinkedParameters.Count > 0 Then
                        For Each o As Object In pParameter.LinkedParameters
                            If o.GetType() Is GetType(QueryParameter) Then
                                Dim linkedp As QueryParameter = CType(o, QueryParameter)
                                If Not linkedp.Parent Is Nothing Then
                                    ' Each linked query's parameterised command is reset to its
                                    ' base MdxCommand, so substitution starts from clean text.
                                    ' This must finish for all parameters before the second pass,
                                    ' or values from earlier runs would stack.
                                    linkedp.Parent.ParemeterisedMdxCommand = linkedp.Parent.MdxCommand
                                    If Not pParameter.WithMembers Is Nothing Then
                                        If pParameter.WithMembers.Count > 0 Then
                                            ' WithMembers from the changed parameter are copied
                                            ' onto the matching parameter of the linked query,
                                            ' found by MDX parameter name. CheckParamWithMembers
                                            ' is set even if no match is found.
                                            linkedp.Parent.CheckParamWithMembers = True
                                            If linkedp.Parent.QueryParameters.Count > 0 Then
                                                Dim pCopy As QueryParameter = Nothing
                                                pCopy = linkedp.Parent.QueryParameters(linkedp.MdxParameterName)
                                                If Not pCopy Is Nothing Then pCopy.WithMembers = pParameter.WithMembers
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            ' Second pass: replaces the linked parameter's default token in the linked query with
            ' the master's current value.
            For Each pParameter As QueryParameter In mvarQueryParameters
                If Not pParameter.MdxParameterDefaultValue.Equals(pParameter.MdxParameterCurrentValue) AndAlso pParameter.MdxParameterIsIncluded AndAlso Not pParameter.Parent Is Nothing Then
                    If Not pParameter.LinkedParameters Is Nothing Then
                        If pParameter.LinkedParameters.Count > 0 Then
                            Dim sTempQParam As String
                            Dim iParamPos As Integer
                            Dim iParamCount As Integer
                            Dim iWantedTokenPosition As Integer
                            For Each o As Object In pParameter.LinkedParameters
                                If o.GetType() Is GetType(QueryParameter) Then
                                    Dim linkedp As QueryParameter = CType(o, QueryParameter)
                                    If Not linkedp.Parent Is Nothing Then
                                        ' Both the token and the command are uppercased for the
                                        ' search, so finding the token ignores case.
                                        sTempQParam = linkedp.MdxParameterDefaultValue.ToUpper
                                        iParamPos = 0
                                        iParamCount = 0
                                        iWantedTokenPosition = 0
                                        While True
                                            ' InStr is 1-based and restarts one past the last hit,
                                            ' so the loop counts occurrences until it reaches
                                            ' MdxParameterStartPosition. For example, start
                                            ' position 2 in "... X ... X" stops at the second X. A
                                            ' start position of 0 never matches, so
                                            ' iWantedTokenPosition stays 0.
                                            iParamPos = InStr(iParamPos + 1, linkedp.Parent.ParemeterisedMdxCommand.ToUpper, sTempQParam)
                                            If iParamPos > 0 Then
                                                iParamCount += 1
                                                If linkedp.MdxParameterStartPosition = iParamCount Then
                                                    iWantedTokenPosition = iParamPos
                                                    GoTo CONTINUE_HERE
                                                End If
                                            Else
                                                GoTo CONTINUE_HERE
                                            End If
                                        End While
CONTINUE_HERE:

                                        ' The token length is taken from the original default
                                        ' value, which has the same length as its uppercased
                                        ' search text.
                                        Dim iQParamLength As Integer = Len(linkedp.MdxParameterDefaultValue)
                                        ' If the wanted occurrence was not found, no substitution
                                        ' is made in either mode, including SubstituteAll.
                                        If iWantedTokenPosition > 0 Then
                                            Select Case linkedp.MdxParameterSubstitutionMode
                                                ' Single mode splices the value over that one
                                                ' occurrence. For example, "A @P B" with token "@P"
                                                ' at position 3 gives Left 2 = "A ", then the value,
                                                ' then Mid from 5 = " B". The result is "A value B".
                                                Case QueryParameterSubstitutionModeEnumeration.MdxParameterSubstituteSingle
                                                    sTempQParam = ""
                                                    sTempQParam = sTempQParam & Microsoft.VisualBasic.Strings.Left(linkedp.Parent.ParemeterisedMdxCommand, iWantedTokenPosition - 1)
                                                    sTempQParam = sTempQParam & pParameter.MdxParameterCurrentValue
                                                    sTempQParam = sTempQParam & Mid(linkedp.Parent.ParemeterisedMdxCommand, iWantedTokenPosition + iQParamLength)
                                                    linkedp.Parent.ParemeterisedMdxCommand = sTempQParam
                                                ' Replace uses binary comparison by default, so
                                                ' unlike the search above it swaps only occurrences
                                                ' that match the default value's exact case.
                                                Case QueryParameterSubstitutionModeEnumeration.MdxParameterSubstituteAll
                                                    linkedp.Parent.ParemeterisedMdxCommand = Replace(linkedp.Parent.ParemeterisedMdxCommand, linkedp.MdxParameterDefaultValue, pParameter.MdxParameterCurrentValue)
                                            End Select
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Next
        End Sub

#End Region

    End Class

End Namespace
