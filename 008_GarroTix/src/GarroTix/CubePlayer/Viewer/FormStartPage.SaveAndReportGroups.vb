' Saves the start page's control panel configuration to a .controlPanel-cfg file, and manages the
' page's report groups and docking behaviour. Three save handlers follow one flow. Each decides
' whether the configured control panel is read-only, then builds or asks for a target file and
' settles which user and account to record. It then deletes an existing file when replacing is
' allowed, hands the path to StartPage and resets control state. When the panel is read-only and
' the target is its own name and location, master-licence holders choose between the page's user
' and the SolutionClient user, while anyone else gets an error and nothing is written.
' AddReportGroup appends a report level and node to MainPanel's levels and registers the node with
' StartPage, and the ISavableDocument members route Save to OnSave and report no server, database
' or cube.
Imports GarroTix.CP3.Expressions
Imports System.IO
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.ABCAnalysis
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.DimensionTree
Imports GarroTixAdomdConstants
Imports GarroTix.Common.Tooltips
Imports GarroTix.Utility.Documents
Imports GarroTix.Common.Licensing


Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormStartPage
    Inherits GarroTix.DockingManager.DockContent
    Implements GarroTix.Utility.Documents.ISavableDocument

    ''' <summary>
    ''' Saves straight to the page's own location and name with no dialog, so the target is always
    ''' ItemLocation\ItemName.controlPanel-cfg. Because that is always the panel's own file, the
    ''' read-only prompt applies whenever the panel is read-only.
    ''' </summary>
    Friend Sub OnSave_Moj_osnovni(ByVal MySender As Object, ByVal MyEventArgs As System.EventArgs)
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim CP_Name As String = FormMain.MainForm.CPConfiguration.ControlPanel
        Dim MyError As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        Dim Silent As String = "False"
        Dim IsControlPanelRO As Boolean = False
        ' A page under the master catalog folder is read-only outright unless the user has a
        ' master licence, compared case-insensitively, so location "c:\master\sales" matches
        ' folder "C:\Master". Any other location, or a master licence, defers to
        ' IsControlPanelReadOnly with MyError and the Silent flag "False".
        If Not Me.StartPage.ItemLocation.ToLower.StartsWith(FormMain.MainForm.CPConfiguration.MasterCatalogFolder.ToLower) _
        OrElse FormMain.MainForm.IsMasterLicence Then
            IsControlPanelRO = IsControlPanelReadOnly(CP_Name, MyError, Silent)
        Else
            IsControlPanelRO = True
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If Me.Tag Is Nothing Then Exit Sub
        '''''''''''''''''''''''''''''''''''''''''''''''' 
        '''''''''''''''CHECKING ITEM NAME TYPE '''''''''
        ''''''''''''''''''''''''''''''''''''''''''''''''
        Dim myControlPanelName As String = ""
        Dim myFileName As String = ""
        Dim myFile As String = ""
        Dim myDescription As String = ""
        ' With no dialog, replacing is always on, so an existing file at the target is deleted
        ' before saving.
        Dim allowReplacing As Boolean = True
        Dim registerControlPanel As Boolean = False


        myControlPanelName = Me.StartPage.ItemName
        myFileName = Me.StartPage.ItemLocation

        '''''''''''''''''''''''''''''
        '''STORE ACTUAL SETTINGS''''
        '''''''''''''''''''''''''''''
        Dim UserName As String = Nothing
        Dim AccountName As String = Nothing


        Dim myOK As Boolean = True
        If True Then
            myOK = True
            If IsControlPanelRO Then
                If True Then
                    '''''''''''
                    myOK = False
                    '''''''''''
                    Dim message As String = ""
                    ' A master licence allows an override: Yes records StartPage's Username and
                    ' AccountName, No records SolutionClient's, and Cancel or closing the box
                    ' leaves myOK False so nothing is written.
                    If FormMain.MainForm.IsMasterLicence Then
                        message = My.Resources.CubePlayerLocalization.Z00046_CONTROL_PANEL_READ_ONLY + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO1 + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO2 + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO3 + vbCrLf
                        message += vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO4 + vbCrLf + vbCrLf + Me.StartPage.Username + vbCrLf + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO5 + " " + Me.StartPage.Username + " " + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO6 + vbCrLf + vbCrLf + SolutionClient.UserName
                        Select Case MessageBox.Show(message, "CubePlayer", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                            Case DialogResult.Yes
                                myOK = True
                                UserName = Me.StartPage.Username
                                AccountName = Me.StartPage.AccountName
                            Case DialogResult.No
                                myOK = True
                                UserName = SolutionClient.UserName
                                AccountName = SolutionClient.AccountName
                            Case Else
                                myOK = False
                        End Select
                    Else
                        ' Without a master licence a read-only panel cannot be saved here; the
                        ' error box is shown and myOK stays False.
                        message = My.Resources.CubePlayerLocalization.Z00046_CONTROL_PANEL_READ_ONLY + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO_RO + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO_RO1 + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO_RO2
                        MessageBox.Show(message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

                    End If
                End If
            End If
            '''''''''''''''''''''''''''''''
            '''''LOADING OF RESULTS'''''''
            '''''''''''''''''''''''''''''''
            myControlPanelName = myControlPanelName
            ' The path is built from the page's location and name, e.g. location "C:\Panels" and
            ' name "Sales" give "C:\Panels\Sales.controlPanel-cfg"; no separator check is made, so
            ' a location ending in "\" yields a doubled separator.
            myFile = myFileName + "\" + myControlPanelName + ".controlPanel-cfg"
            registerControlPanel = registerControlPanel
            myFileName = myFileName
            myDescription = myDescription
            allowReplacing = allowReplacing
        End If
        ' A refused read-only save ends here, before the file is touched.
        If Not myOK Then Exit Sub
        '''''''''''''''''''''''''''''''''''''
        '''SAVING OF CONTROL PANEL
        '''''''''''''''''''''''''''''''''''''
        Try
            '''''''''''''''''''''''''''''''''''''''''
            '''CHECKING EXISTANCE OF CONTROL PANEL''' 
            '''''''''''''''''''''''''''''''''''''''''
            If allowReplacing Then
                ' The old file is deleted before SaveControlPanel runs, so if the save then
                ' throws, the previous file is already gone and only the exception message is
                ' shown.
                If File.Exists(myFile) Then
                    File.Delete(myFile)
                    myOK = True
                End If
            Else
                myOK = True
            End If
            If Not myOK Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00048_CONTROL_PANEL_CAN_NOT_SAVE, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            '''''''''''''''''''''''''''''''''''''''''
            '''SAVING CONTROL PANEL'''''''''''''''''' 
            '''''''''''''''''''''''''''''''''''''''''
            Me.StartPage.SaveControlPanel(myFile, True, True, UserName, AccountName)
            '''''''''''''''''''''''''''''''''''''''''''
            InitialiseControlState()
            '''''''''''''''''''''''''''''''''''''''''''
        Catch ex As Exception
            ' Any failure in delete, save or state reset is shown with the exception's message and
            ' its source as caption, and is not rethrown.
            MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Dialog-driven handler that writes through StartPage's _Moj save and clear methods; the user
    ''' chooses name, location and replacing in DialogCreateFile.
    ''' </summary>
    Friend Sub OnSave_Moj(ByVal MySender As Object, ByVal MyEventArgs As System.EventArgs)
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim CP_Name As String = FormMain.MainForm.CPConfiguration.ControlPanel
        Dim MyError As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        Dim Silent As String = "False"
        Dim IsControlPanelRO As Boolean = False
        If Not Me.StartPage.ItemLocation.ToLower.StartsWith(FormMain.MainForm.CPConfiguration.MasterCatalogFolder.ToLower) _
        OrElse FormMain.MainForm.IsMasterLicence Then
            IsControlPanelRO = IsControlPanelReadOnly(CP_Name, MyError, Silent)
        Else
            IsControlPanelRO = True
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If Me.Tag Is Nothing Then Exit Sub
        '''''''''''''''''''''''''''''''''''''''''''''''' 
        '''''''''CREATE DIALOG SAVE MODE'''''''''''''''
        ''''''''''''''''''''''''''''''''''''''''''''''''
        Dim myControlPanelName As String = ""
        Dim myFileName As String = ""
        Dim myFile As String = ""
        Dim myDescription As String = ""
        Dim allowReplacing As Boolean
        Dim registerControlPanel As Boolean = False

        ' The dialog is prefilled with the page's name, its location only when one exists, the
        ' control-panel extension and replacing allowed.
        Dim SaveAsDialog As New Viewer.DialogCreateFile()
        myControlPanelName = Me.StartPage.ItemName
        myFileName = Me.StartPage.ItemLocation
        SaveAsDialog.ItemName = myControlPanelName
        ' Source1 is set through the DialogCreateFile type rather than the SaveAsDialog instance,
        ' so it holds at type level for any dialog of that type.
        DialogCreateFile.LocationList.Source1 = "CP"
        If myFileName <> "" Then SaveAsDialog.ItemLocation = myFileName
        SaveAsDialog.ItemExtension = ".controlPanel-cfg"
        SaveAsDialog.AllowReplacing = True
        ' ShowDialog is modal; every result below is read from the dialog's properties after it
        ' returns.
        SaveAsDialog.ShowDialog()

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''STORE ACTUAL SETTINGS''''
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim UserName As String = Nothing
        Dim AccountName As String = Nothing
        ' A Boolean starts False, so when the dialog is not confirmed myOK stays False and the
        ' method returns once the dialog is disposed.
        Dim myOK As Boolean


        If SaveAsDialog.DialogOk Then
            myOK = True
            If IsControlPanelRO Then
                ' The read-only prompt fires only when the user kept both the original location
                ' and name; choosing "Sales2" instead of "Sales" skips it and saves with UserName
                ' and AccountName left Nothing.
                If (myFileName = SaveAsDialog.ItemLocation) AndAlso (myControlPanelName = SaveAsDialog.ItemName) Then
                    '''''''''''
                    myOK = False
                    '''''''''''
                    Dim message As String = ""
                    If FormMain.MainForm.IsMasterLicence Then
                        message = My.Resources.CubePlayerLocalization.Z00046_CONTROL_PANEL_READ_ONLY + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO1 + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO2 + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO3 + vbCrLf
                        message += vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO4 + vbCrLf + vbCrLf + Me.StartPage.Username + vbCrLf + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO5 + " " + Me.StartPage.Username + " " + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO6 + vbCrLf + vbCrLf + SolutionClient.UserName
                        Select Case MessageBox.Show(message, "CubePlayer", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                            Case DialogResult.Yes
                                myOK = True
                                UserName = Me.StartPage.Username
                                AccountName = Me.StartPage.AccountName
                            Case DialogResult.No
                                myOK = True
                                UserName = SolutionClient.UserName
                                AccountName = SolutionClient.AccountName
                            Case Else
                                myOK = False
                        End Select
                    Else
                        message = My.Resources.CubePlayerLocalization.Z00046_CONTROL_PANEL_READ_ONLY + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO_RO + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO_RO1 + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO_RO2
                        MessageBox.Show(message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
            End If
            '''''''''''''''''''''''''''''''
            '''''LOADING OF RESULTS'''''''
            '''''''''''''''''''''''''''''''
            myControlPanelName = SaveAsDialog.ItemName
            myFile = SaveAsDialog.ItemFile
            registerControlPanel = SaveAsDialog.Register
            myFileName = SaveAsDialog.ItemLocation
            myDescription = SaveAsDialog.ItemDescription
            allowReplacing = SaveAsDialog.AllowReplacing
        End If
        ' The dialog is closed and disposed on every path before the myOK test, so an early exit
        ' leaves no dialog behind.
        SaveAsDialog.Close()
        SaveAsDialog.Dispose()
        SaveAsDialog = Nothing
        If Not myOK Then Exit Sub
        '''''''''''''''''''''''''''''''''''''
        '''SAVING OF CONTROL PANEL
        '''''''''''''''''''''''''''''''''''''
        Try
            '''''''''''''''''''''''''''''''''''''''''
            '''CHECKING EXISTANCE OF CONTROL PANEL''' 
            '''''''''''''''''''''''''''''''''''''''''
            If allowReplacing Then
                If File.Exists(myFile) Then
                    File.Delete(myFile)
                    myOK = True
                End If
            Else
                myOK = True
            End If
            If Not myOK Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00048_CONTROL_PANEL_CAN_NOT_SAVE, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            '''''''''''''''''''''''''''''''''''''''''
            '''SAVING CONTROL PANEL'''''''''''''''''' 
            '''''''''''''''''''''''''''''''''''''''''
            Me.StartPage.SaveControlPanel_Moj(myFile, True, True, UserName, AccountName)
            '''''''''''''''''''''''''''''''''''''''''''
            Me.StartPage.ClearControlPanel_Moj(True)
            Me.StartPage.SaveControlPanel_Moj(myFile, True, True, UserName, AccountName)
            InitialiseControlState()
            '''''''''''''''''''''''''''''''''''''''''''
        Catch ex As Exception
            MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' Interface save handler, also reached through Save. Unlike OnSave_Moj, it may withhold the
    ''' current location from the dialog and returns focus to the main form around the dialog. It
    ''' also lets SaveControlPanel's Boolean result decide whether state is reset.
    ''' </summary>
    Friend Sub OnSave(ByVal MySender As System.Object, ByVal MyEventArgs As System.EventArgs) Implements GarroTix.Utility.Documents.ISavableDocument.OnSave
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim CP_Name As String = FormMain.MainForm.CPConfiguration.ControlPanel
        Dim MyError As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        Dim Silent As String = "False"
        Dim IsControlPanelRO As Boolean = False
        ' Same read-only rule as the other two handlers: a master catalog location counts as
        ' read-only unless the user holds a master licence.
        If Not Me.StartPage.ItemLocation.ToLower.StartsWith(FormMain.MainForm.CPConfiguration.MasterCatalogFolder.ToLower) _
        OrElse FormMain.MainForm.IsMasterLicence Then
            IsControlPanelRO = IsControlPanelReadOnly(CP_Name, MyError, Silent)
        Else
            IsControlPanelRO = True
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If Me.Tag Is Nothing Then Exit Sub


        '''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''''''''CREATE DIALOG SAVE MODE'''''''''''''''
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim myControlPanelName As String = ""
        Dim myFileName As String = ""
        Dim myFile As String = ""
        Dim myDescription As String = ""
        Dim allowReplacing As Boolean
        Dim registerControlPanel As Boolean = False

        Dim SaveAsDialog As New Viewer.DialogCreateFile()
        myControlPanelName = Me.StartPage.ItemName
        myFileName = Me.StartPage.ItemLocation
        SaveAsDialog.ItemName = myControlPanelName
        DialogCreateFile.LocationList.Source1 = "CP"
        SaveAsDialog.ItemExtension = ".controlPanel-cfg"

        ' registerEnabled only controls whether the page's location is prefilled into the dialog;
        ' an empty location is never prefilled.
        Dim registerEnabled As Boolean = True
        If myFileName <> "" Then
            If Not FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Enterprise Then
                ' Outside the Enterprise edition, any master catalog that prefixes the location,
                ' compared via ToUpper, clears registerEnabled. For example, location
                ' "D:\Cat\Sales" with catalog "d:\cat" leaves the dialog location unset, so the
                ' user must pick one. Enterprise always prefills.
                For Each item As String In ((FormMain.MainForm.CPConfiguration).MasterCatalogs)
                    If myFileName.ToUpper.StartsWith(item.ToUpper) Then
                        registerEnabled = False
                    End If
                Next
                If registerEnabled Then
                    SaveAsDialog.ItemLocation = myFileName
                End If
            Else
                SaveAsDialog.ItemLocation = myFileName
            End If
        End If

        DialogCreateFile.LocationList.Source1 = "CP"
        SaveAsDialog.ItemExtension = ".controlPanel-cfg"
        SaveAsDialog.AllowReplacing = True
        SaveAsDialog.ShowDialog()
        ' After the modal dialog returns it is sent back and the main form is asked to take focus;
        ' FocusEnsure is called again once the dialog is disposed.
        SaveAsDialog.SendToBack()
        FormMain.MainForm.FocusEnsure()
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''STORE ACTUAL SETTINGS''''
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim UserName As String = Nothing
        Dim AccountName As String = Nothing
        Dim myOK As Boolean
        If SaveAsDialog.DialogOk Then
            myOK = True
            If IsControlPanelRO Then
                ' The comparison uses the page's own ItemLocation even when it was not given to
                ' the dialog, so a master-catalog page prompts only if the user picks that same
                ' location and name again.
                If (myFileName = SaveAsDialog.ItemLocation) AndAlso (myControlPanelName = SaveAsDialog.ItemName) Then
                    '''''''''''
                    myOK = False
                    '''''''''''
                    Dim message As String = ""
                    If FormMain.MainForm.IsMasterLicence Then
                        message = My.Resources.CubePlayerLocalization.Z00046_CONTROL_PANEL_READ_ONLY + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO1 + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO2 + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO3 + vbCrLf
                        message += vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO4 + vbCrLf + vbCrLf + Me.StartPage.Username + vbCrLf + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO5 + " " + Me.StartPage.Username + " " + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO6 + vbCrLf + vbCrLf + SolutionClient.UserName
                        Select Case MessageBox.Show(message, "CubePlayer", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                            Case DialogResult.Yes
                                myOK = True
                                UserName = Me.StartPage.Username
                                AccountName = Me.StartPage.AccountName
                            Case DialogResult.No
                                myOK = True
                                UserName = SolutionClient.UserName
                                AccountName = SolutionClient.AccountName
                            Case Else
                                myOK = False
                        End Select
                    Else
                        message = My.Resources.CubePlayerLocalization.Z00046_CONTROL_PANEL_READ_ONLY + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO_RO + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO_RO1 + vbCrLf
                        message += My.Resources.CubePlayerLocalization.Z00047_CP_RO_RO2
                        MessageBox.Show(message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
            End If

            '''''''''''''''''''''''''''''''''''''''''
            '''''LOADING OF RESULTS'''''''
            '''''''''''''''''''''''''''''''''''''''''
            myControlPanelName = SaveAsDialog.ItemName
            myFile = SaveAsDialog.ItemFile
            registerControlPanel = SaveAsDialog.Register
            myFileName = SaveAsDialog.ItemLocation
            myDescription = SaveAsDialog.ItemDescription
            allowReplacing = SaveAsDialog.AllowReplacing
        End If
        SaveAsDialog.Close()
        SaveAsDialog.Dispose()
        SaveAsDialog = Nothing
        FormMain.MainForm.FocusEnsure()
        ' myOK is False here when the dialog was not confirmed or a read-only save was refused.
        If Not myOK Then Exit Sub
        '''''''''''''''''''''''''''''''''''''
        '''SAVING OF CONTROL PANEL
        '''''''''''''''''''''''''''''''''''''
        Try
            '''''''''''''''''''''''''''''''''''''''''
            '''CHECKING EXISTANCE OF CONTROL PANEL''' 
            '''''''''''''''''''''''''''''''''''''''''
            If allowReplacing Then
                If File.Exists(myFile) Then
                    File.Delete(myFile)
                    myOK = True
                End If
            Else
                myOK = True
            End If
            If Not myOK Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00048_CONTROL_PANEL_CAN_NOT_SAVE, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            '''''''''''''''''''''''''''''''''''''''''
            '''SAVING CONTROL PANEL'''''''''''''''''' 
            '''''''''''''''''''''''''''''''''''''''''
            If True Then
                ' SaveControlPanel gets False as its second argument here, unlike the other
                ' handlers, and a False result ends the method without calling
                ' InitialiseControlState_OnSave.
                If Not Me.StartPage.SaveControlPanel(myFile, False, True, UserName, AccountName) Then Exit Sub
            Else
                If Not Me.StartPage.SaveControlPanel(myFile, True, True, UserName, AccountName) Then Exit Sub
            End If

            '''''''''''''''''''''''''''''''''''''''''''
            InitialiseControlState_OnSave()
            '''''''''''''''''''''''''''''''''''''''''''
        Catch ex As Exception
            ' Failures are shown with an error icon here, where the other handlers use a warning
            ' icon.
            MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Closing through the docking framework is routed to OnClose, so the start page is hidden
    ''' rather than closed.
    ''' </summary>
    Public Overrides Sub CloseContent()
        OnClose(Nothing, System.EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Hides the dock content instead of closing it, so the form and its state stay available to be
    ''' shown again.
    ''' </summary>
    Friend Sub OnClose(ByVal MySender As Object, ByVal MyEventArgs As System.EventArgs)
        'NEVER CLOSE IT
        'NEVER EVER
        Me.DockHandler.Hide()
    End Sub
    ''' <summary>
    ''' Appends a deletable report level holding one "Reports" node to MainPanel and registers the
    ''' node with StartPage. The node's look is copied from the last level when that level is a
    ''' report group, otherwise a fixed default style is used.
    ''' </summary>
    Friend Sub AddReportGroup()
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''''''''''''''''''''''''''READ_ONLY_CONTROL_PANEL''''''''''''''''''''''''''''''''''''''''''
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim CP_Name As String = FormMain.MainForm.CPConfiguration.ControlPanel
        Dim MyError As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        Dim Silent As String = "False"
        Dim IsControlPanelRO As Boolean = False
        ' Here the read-only check has no master catalog folder test, and depends only on
        ' IsControlPanelReadOnly.
        IsControlPanelRO = IsControlPanelReadOnly(CP_Name, MyError, Silent)
        If IsControlPanelRO Then
            ' Master-licence holders are warned by MasterWarning and the group is still added;
            ' everyone else gets ReadOnlyMode and nothing is added.
            If FormMain.MainForm.IsMasterLicence Then
                MasterWarning()
            Else
                ReadOnlyMode()
                Exit Sub
            End If
        End If
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If Me.MainPanel Is Nothing Then Exit Sub
        If Me.MainPanel.SuperLevels Is Nothing Then Exit Sub
        If Me.MainPanel.SuperLevels.Count <= 0 Then Exit Sub
        If Me.SNDefaultReport1 Is Nothing Then Exit Sub
        If Me.SNDefaultReport2 Is Nothing Then Exit Sub
        If Me.SNDefaultReport3 Is Nothing Then Exit Sub
        If Me.SNDefaultReport4 Is Nothing Then Exit Sub
        If Me.SNDefaultReport5 Is Nothing Then Exit Sub


        ' Only the last level is examined, and only when it is a report level whose first node is
        ' also of report type.
        If Not Me.MainPanel.SuperLevels((Me.MainPanel.SuperLevels.Count) - 1) Is Nothing Then
            Dim myLastLevel As Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel = Me.MainPanel.SuperLevels((Me.MainPanel.SuperLevels.Count) - 1)
            If (myLastLevel.LevelType = Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevelTypeEnum.Report) AndAlso _
                                        (Not myLastLevel.SuperNodes Is Nothing) AndAlso (myLastLevel.SuperNodes.Count > 0) Then
                ' Only the first node of that level is checked and used as the style source.
                Dim myNodeLastLevel As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode = myLastLevel.SuperNodes(0)
                If myNodeLastLevel.SuperNodeType = Cydalio.SuperLibrary.Controls.DimensionTree.SuperNodeTypeEnum.Report Then
                    ' The level is added to SuperLevels before the node is added to it, and the
                    ' node's properties are set after it joins the level.
                    Dim myLevel As New Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel
                    myLevel.CanBeDeleted = True
                    myLevel.LevelType = Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevelTypeEnum.Report
                    Me.MainPanel.SuperLevels.Add(myLevel)
                    Dim myNode As New Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode
                    myLevel.SuperNodes.Add(myNode)
                    ' Colours, border, bold selection, font, fore colour and gradient are copied
                    ' from the previous report node so the new group matches it.
                    myNode.BackColor1 = myNodeLastLevel.BackColor1
                    myNode.BackColor2 = myNodeLastLevel.BackColor2
                    myNode.BorderColor = myNodeLastLevel.BorderColor
                    myNode.CanBeDeleted = True
                    myNode.BoldSelected = myNodeLastLevel.BoldSelected
                    ' The caption is always "Reports", whatever the copied node's caption, and
                    ' image, index, indent, percentage and value are reset rather than copied.
                    myNode.Caption = "Reports"
                    myNode.Font = myNodeLastLevel.Font
                    myNode.ForeColor = myNodeLastLevel.ForeColor
                    myNode.GradientMode = myNodeLastLevel.GradientMode
                    myNode.Image = Nothing
                    myNode.ImageList = FormMain.MainForm.ImageList16
                    myNode.ImagePosition = Cydalio.SuperLibrary.Controls.DimensionTree.ImagePosition.Left
                    myNode.ImageIndex = 118
                    myNode.Indent = 3
                    myNode.Percentage = 0
                    myNode.SuperNodeType = Cydalio.SuperLibrary.Controls.DimensionTree.SuperNodeTypeEnum.Report
                    myNode.Tag = Nothing
                    myNode.ToolTip = ""
                    myNode.Value = 0
                    myNode.Tag = Nothing
                    ' The form is redrawn before StartPage.AddReportGroup receives the node, and
                    ' the Exit Sub keeps the default branch below from adding a second level.
                    Me.Refresh()
                    Me.StartPage.AddReportGroup(myNode)
                    Exit Sub
                End If
            End If
        End If

        ' Fallback when the last level is not a report group: a fixed vertical
        ' green-to-light-green gradient, Tahoma 8 font and system colours for border and text.
        Dim myLevel1 As New Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel
        myLevel1.CanBeDeleted = True
        myLevel1.LevelType = Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevelTypeEnum.Report
        Me.MainPanel.SuperLevels.Add(myLevel1)
        Dim myNode2 As New Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode
        myLevel1.SuperNodes.Add(myNode2)
        myNode2.BackColor1 = Color.FromArgb(0, 192, 0)
        myNode2.BackColor2 = Color.FromArgb(192, 255, 192)
        myNode2.BorderColor = SystemColors.ActiveCaption
        myNode2.CanBeDeleted = True
        myNode2.BoldSelected = True
        myNode2.Caption = "Reports"
        myNode2.Font = New Font("Tahoma", 8.0!)
        myNode2.ForeColor = SystemColors.ControlText
        myNode2.GradientMode = Cydalio.SuperLibrary.Controls.DimensionTree.SuperLinearGradientMode.Vertical
        myNode2.Image = Nothing
        myNode2.ImageList = FormMain.MainForm.ImageList16
        myNode2.ImagePosition = Cydalio.SuperLibrary.Controls.DimensionTree.ImagePosition.Left
        myNode2.ImageIndex = 118
        myNode2.Indent = 3
        myNode2.Percentage = 0
        myNode2.SuperNodeType = Cydalio.SuperLibrary.Controls.DimensionTree.SuperNodeTypeEnum.Report
        myNode2.Tag = Nothing
        myNode2.ToolTip = ""
        myNode2.Value = 0
        myNode2.Tag = Nothing
        Me.Refresh()
        ' Both branches pass only the new node to StartPage.AddReportGroup; the level it sits in
        ' is reachable only through MainPanel.SuperLevels.
        Me.StartPage.AddReportGroup(myNode2)
    End Sub


    ''' <summary>
    ''' The start page is saved by OnSave, whatever the document type.
    ''' </summary>
    Public Function Save(ByVal type As GarroTix.Utility.Management.DocumentType) As Boolean Implements GarroTix.Utility.Documents.ISavableDocument.Save
        ' The result does not reflect what OnSave did: a cancelled dialog, a refused read-only
        ' save or a failed write still returns True.
        OnSave(Nothing, EventArgs.Empty)
        Return True
    End Function

    ' The start page is bound to no cube and holds no expression.
    Public ReadOnly Property ServerName() As String Implements GarroTix.Utility.Documents.ISavableDocument.ServerName
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property DatabaseName() As String Implements GarroTix.Utility.Documents.ISavableDocument.DatabaseName
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property CubeName() As String Implements GarroTix.Utility.Documents.ISavableDocument.CubeName
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Both accessors throw a plain Exception, so callers going through ISavableDocument must not
    ''' read or set this member for the start page.
    ''' </summary>
    Public Property MultidimensionalExpression() As String Implements GarroTix.Utility.Documents.ISavableDocument.MultidimensionalExpression
        Get
            Throw New Exception("get_MultidimensionalExpression() is not implemented")
        End Get
        Set(ByVal value As String)
            Throw New Exception("set_MultidimensionalExpression() is not implemented")
        End Set
    End Property
End Class
End Namespace
