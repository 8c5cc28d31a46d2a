' Imports catalog items into the CubePlayer workspace from either the local catalog or the master
' catalog: dynamic documents, static reports, designers and ABC analyses. Each Import method takes
' a Boolean that picks the local branch (True) or the master branch (False). It checks the folder
' settings on CPConfiguration and offers to configure an empty root folder through the matching
' menu handler. It then shows an OpenFileDialog filtered to that item's extension; master branches
' first pick a folder through DialogImportFromMasterCatalog. A chosen file goes to an explorer
' control, or for ABC through ExecuteABCAnalyis and ExecuteItem, which register the parameter and
' open it as a docked designer window.
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Common.Licensing

Imports GarroTix.Geometry.Coordinates
Imports GarroTix.Geometry.Grids

Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdConstants
Imports GarroTix.Connectors.MSOlap80.ErrorInfo


Imports GarroTix.Controls.ControlBase

Imports GarroTix.Prototype
Imports GarroTix.Prototype.BaseClasses
Imports GarroTix.Prototype.Office2000Controls

Imports GarroTix.Utility

Imports C1.Win.C1Preview

Imports GarroTix.DockingManager

Imports GarroTix.BIAnalysis.Kpi

Imports GarroTix.BIAnalysis
Imports GarroTix.BIAnalysis.ABC
Imports System.Xml

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization
    Implements Orion.Applications.IApplication
    Implements Orion.Core.IParticle

    ''' <summary>
    ''' Islocal True reads CatalogFolder and CataLogDynDoc, while False reads MasterCatalogFolder
    ''' and MasterCataLogDynDoc. Most configuration gaps end the method with no message. An
    ''' exception thrown by the dialogs or the explorer call is shown in an error box rather than
    ''' passed to the caller.
    ''' </summary>
    Friend Sub ImportDynDoc(ByVal Islocal As Boolean)
        Dim Folder As IO.DirectoryInfo
        ' MyFilename stays "" unless the file dialog returns OK, and the later check treats "" as
        ' the signal to stop.
        Dim MyFilename As String = ""

        Dim NewName As String = ""
        Dim nostre As IO.FileInfo
        Dim dialog As OpenFileDialog

        Try
            ' Case True is the local catalog; Case Else is the only other Boolean value, False,
            ' and means the master catalog.
            Select Case Islocal
                Case True
                    If Me.CPConfiguration Is Nothing Then Exit Sub
                    If Me.CPConfiguration.CatalogFolder Is Nothing Then Exit Sub
                    ' Only an empty root folder leads to the Yes/No prompt; a Nothing root has
                    ' already exited one line earlier without asking. After the configuration
                    ' handler runs, the three checks are repeated, so the import goes on only if a
                    ' non-empty root is now set.
                    If Me.CPConfiguration.CatalogFolder.Equals(String.Empty) Then
                        Select Case MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_MY_NOT_CONFIGURED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            Case DialogResult.No
                                Exit Sub
                            Case Else
                                OnMenuConfigCatalogFolder(Nothing, EventArgs.Empty)
                                If Me.CPConfiguration Is Nothing Then Exit Sub
                                If Me.CPConfiguration.CatalogFolder Is Nothing Then Exit Sub
                                If Me.CPConfiguration.CatalogFolder.Equals(String.Empty) Then Exit Sub
                        End Select
                    End If
                    ' The dynamic document subfolder is its own setting, separate from the root.
                    ' It must be non-empty and exist on disk, or the import ends silently.
                    If Me.CPConfiguration.CataLogDynDoc Is Nothing Then Exit Sub
                    If Me.CPConfiguration.CataLogDynDoc.Equals(String.Empty) Then Exit Sub
                    Folder = New IO.DirectoryInfo(Me.CPConfiguration.CataLogDynDoc)

                    If Not Folder.Exists Then Exit Sub

                    ' The dialog allows one .dyndoc-cfg file and opens in the configured
                    ' subfolder.
                    dialog = New OpenFileDialog()

                    dialog.Filter = "CubePlayer Dynamic document (.dyndoc-cfg)|*.dyndoc-cfg"
                    dialog.Multiselect = False
                    dialog.InitialDirectory = Me.CPConfiguration.CataLogDynDoc

                    ' Cancel or any other non-OK result leaves MyFilename empty.
                    If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        MyFilename = dialog.FileName
                    End If
                    If MyFilename = "" Then
                        Exit Sub
                    End If

                    nostre = New IO.FileInfo(MyFilename)

                    ' The project explorer's dynamic document control receives a FileInfo for the
                    ' chosen file; the three flags take their meaning from
                    ' AddExistingDynamicDocument.
                    DCProjectExplorer.DynamicDocumentExplorerControl.AddExistingDynamicDocument(nostre, True, True, False)
                Case Else
                    If Me.CPConfiguration Is Nothing Then Exit Sub
                    If Me.CPConfiguration.MasterCatalogFolder Is Nothing Then Exit Sub
                    ' The master branch repeats the local checks on MasterCatalogFolder and shows
                    ' the master catalog prompt instead.
                    If Me.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) Then
                        Select Case MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_MC_NOT_CONFIGURED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            Case DialogResult.No
                                Exit Sub
                            Case Else
                                OnMenuConfigMasterCatalogFolder(Nothing, EventArgs.Empty)
                                If Me.CPConfiguration Is Nothing Then Exit Sub
                                If Me.CPConfiguration.MasterCatalogFolder Is Nothing Then Exit Sub
                                If Me.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) Then Exit Sub
                        End Select
                    End If

                    ' The master dynamic document setting must be non-empty here. It is used only
                    ' as the starting path, and its existence is checked later against whatever
                    ' path the import dialog leaves.
                    If Me.CPConfiguration.MasterCataLogDynDoc Is Nothing Then Exit Sub
                    If Me.CPConfiguration.MasterCataLogDynDoc.Equals(String.Empty) Then Exit Sub

                    Dim dialogimport As DialogImportFromMasterCatalog
                    ' The import dialog is built for dynamic document items and shown modally
                    ' without an owner.
                    dialogimport = New DialogImportFromMasterCatalog(CatalogItemTypeEnum.DynamicDocument)

                    Dim mastercatalogpath As String = Me.CPConfiguration.MasterCataLogDynDoc

                    dialogimport.ShowDialog()

                    Dim Stato As Integer

                    ' OK replaces the configured path with the dialog's ItemFolder, and Cancel
                    ' disposes the dialog and ends the import. Any other result, for example
                    ' Abort, continues with the configured MasterCataLogDynDoc path.
                    If dialogimport.DialogResult = Windows.Forms.DialogResult.OK Then
                        Stato = 0
                        mastercatalogpath = dialogimport.ItemFolder
                    Else
                        If dialogimport.DialogResult = Windows.Forms.DialogResult.Cancel Then
                            dialogimport.Dispose()
                            Exit Sub
                        End If
                    End If
                    ' This Dispose covers the non-cancel results; the Cancel path disposes the
                    ' dialog itself before exiting.
                    dialogimport.Dispose()

                    Folder = New IO.DirectoryInfo(mastercatalogpath)

                    ' In the local branch a missing folder exits silently, but here it is reported
                    ' through ErrorMastercatalogNotAvailable first.
                    If Not Folder.Exists Then
                        ErrorMastercatalogNotAvailable()
                        Exit Sub
                    End If

                    dialog = New OpenFileDialog()

                    dialog.Filter = "CubePlayer Dynamic document (.dyndoc-cfg)|*.dyndoc-cfg"
                    dialog.Multiselect = False
                    ' The file dialog starts in the folder chosen in the import dialog, or in the
                    ' configured path if that was kept.
                    dialog.InitialDirectory = mastercatalogpath

                    If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        MyFilename = dialog.FileName
                    End If
                    If MyFilename = "" Then
                        Exit Sub
                    End If

                    nostre = New IO.FileInfo(MyFilename)

                    ' The same explorer call as the local branch, so both sources end in the same
                    ' way.
                    DCProjectExplorer.DynamicDocumentExplorerControl.AddExistingDynamicDocument(nostre, True, True, False)
            End Select
        Catch exC As Exception
            ' Only the exception's message is shown, under the "CubePlayer" caption.
            MessageBox.Show(exC.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Shows the localized Z00075_MC error. All four import methods call it when the master catalog
    ''' folder they resolved does not exist.
    ''' </summary>
    Private Sub ErrorMastercatalogNotAvailable()
        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00075_MC, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Follows the ImportDynDoc flow, using the static report folder settings, the *.sreport-cfg
    ''' filter and the project explorer's static report control.
    ''' </summary>
    Friend Sub ImportStaticReport(ByVal Islocal As Boolean)
        Dim Folder As IO.DirectoryInfo
        Dim MyFilename As String = ""

        Dim NewName As String = ""
        Dim nostre As IO.FileInfo
        Dim dialog As OpenFileDialog

        Try
            Select Case Islocal
                Case True
                    If Me.CPConfiguration Is Nothing Then Exit Sub
                    If Me.CPConfiguration.CatalogFolder Is Nothing Then Exit Sub
                    ' An empty root folder prompts the user to configure it. After the handler
                    ' runs, the import continues only if the root is now non-empty.
                    If Me.CPConfiguration.CatalogFolder.Equals(String.Empty) Then
                        Select Case MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_MY_NOT_CONFIGURED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            Case DialogResult.No
                                Exit Sub
                            Case Else
                                OnMenuConfigCatalogFolder(Nothing, EventArgs.Empty)
                                If Me.CPConfiguration Is Nothing Then Exit Sub
                                If Me.CPConfiguration.CatalogFolder Is Nothing Then Exit Sub
                                If Me.CPConfiguration.CatalogFolder.Equals(String.Empty) Then Exit Sub
                        End Select
                    End If

                    ' CataLogStaticReport must be set and exist; otherwise the method returns
                    ' without a message.
                    If Me.CPConfiguration.CataLogStaticReport Is Nothing Then Exit Sub
                    If Me.CPConfiguration.CataLogStaticReport.Equals(String.Empty) Then Exit Sub
                    Folder = New IO.DirectoryInfo(Me.CPConfiguration.CataLogStaticReport)
                    If Not Folder.Exists Then Exit Sub

                    dialog = New OpenFileDialog

                    dialog.Filter = "CubePlayer Static report (.sreport-cfg)|*.sreport-cfg"
                    dialog.Multiselect = False
                    dialog.InitialDirectory = Me.CPConfiguration.CataLogStaticReport

                    ' Only an OK result fills MyFilename; anything else ends the import at the
                    ' next check.
                    If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        MyFilename = dialog.FileName
                    End If
                    If MyFilename = "" Then
                        Exit Sub
                    End If

                    nostre = New IO.FileInfo(MyFilename)

                    ' AddExistingStaticReport takes two flags, where the dynamic document call
                    ' takes three.
                    DCProjectExplorer.StaticReportExplorerControl.AddExistingStaticReport(nostre, True, True)
                Case Else
                    If Me.CPConfiguration Is Nothing Then Exit Sub
                    If Me.CPConfiguration.MasterCatalogFolder Is Nothing Then Exit Sub
                    ' Same master root checks and configuration prompt as the local branch, using
                    ' the master catalog settings.
                    If Me.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) Then
                        Select Case MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_MC_NOT_CONFIGURED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            Case DialogResult.No
                                Exit Sub
                            Case Else
                                OnMenuConfigMasterCatalogFolder(Nothing, EventArgs.Empty)
                                If Me.CPConfiguration Is Nothing Then Exit Sub
                                If Me.CPConfiguration.MasterCatalogFolder Is Nothing Then Exit Sub
                                If Me.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) Then Exit Sub
                        End Select
                    End If

                    If Me.CPConfiguration.MasterCataLogStaticReport Is Nothing Then Exit Sub
                    If Me.CPConfiguration.MasterCataLogStaticReport.Equals(String.Empty) Then Exit Sub

                    Dim dialogimport As DialogImportFromMasterCatalog
                    ' The import dialog is built for CatalogItemTypeEnum.StaticReport, and
                    ' MasterCataLogStaticReport is the fallback path.
                    dialogimport = New DialogImportFromMasterCatalog(CatalogItemTypeEnum.StaticReport)

                    Dim mastercatalogpath As String = Me.CPConfiguration.MasterCataLogStaticReport

                    dialogimport.ShowDialog()

                    Dim Stato As Integer

                    ' OK takes the dialog's ItemFolder, Cancel ends the import, and other results
                    ' keep the configured path.
                    If dialogimport.DialogResult = Windows.Forms.DialogResult.OK Then
                        Stato = 0
                        mastercatalogpath = dialogimport.ItemFolder
                    Else
                        If dialogimport.DialogResult = Windows.Forms.DialogResult.Cancel Then
                            dialogimport.Dispose()
                            Exit Sub
                        End If
                    End If
                    dialogimport.Dispose()

                    Folder = New IO.DirectoryInfo(mastercatalogpath)

                    ' A resolved master folder that does not exist is reported before the method
                    ' returns.
                    If Not Folder.Exists Then
                        ErrorMastercatalogNotAvailable()
                        Exit Sub
                    End If

                    dialog = New OpenFileDialog

                    dialog.Filter = "CubePlayer Static report (.sreport-cfg)|*.sreport-cfg"
                    dialog.Multiselect = False
                    dialog.InitialDirectory = mastercatalogpath

                    If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        MyFilename = dialog.FileName
                    End If
                    If MyFilename = "" Then
                        Exit Sub
                    End If

                    nostre = New IO.FileInfo(MyFilename)

                    DCProjectExplorer.StaticReportExplorerControl.AddExistingStaticReport(nostre, True, True)
            End Select
        Catch exC As Exception
            ' Exceptions from any step inside the Try are reduced to a message box.
            MessageBox.Show(exC.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same flow again for designers, using the designer folder settings and the *.designer-cfg
    ''' filter. The result goes to the workspace explorer as a plain path string, not as a FileInfo
    ''' to the project explorer.
    ''' </summary>
    Friend Sub ImportDesigner(ByVal Islocal As Boolean)
        Dim Folder As IO.DirectoryInfo
        Dim MyFilename As String = ""
        Dim NewName As String = ""
        Dim dialog As OpenFileDialog

        Try
            Select Case Islocal
                Case True
                    If Me.CPConfiguration Is Nothing Then Exit Sub
                    If Me.CPConfiguration.CatalogFolder Is Nothing Then Exit Sub
                    ' Empty local root: ask the user, run the configuration handler, then re-check
                    ' before going on.
                    If Me.CPConfiguration.CatalogFolder.Equals(String.Empty) Then
                        Select Case MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_MY_NOT_CONFIGURED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            Case DialogResult.No
                                Exit Sub
                            Case Else
                                OnMenuConfigCatalogFolder(Nothing, EventArgs.Empty)
                                If Me.CPConfiguration Is Nothing Then Exit Sub
                                If Me.CPConfiguration.CatalogFolder Is Nothing Then Exit Sub
                                If Me.CPConfiguration.CatalogFolder.Equals(String.Empty) Then Exit Sub
                        End Select
                    End If

                    ' The designer subfolder must be set and present on disk, or nothing happens.
                    If Me.CPConfiguration.CataLogDesigner Is Nothing Then Exit Sub
                    If Me.CPConfiguration.CataLogDesigner.Equals(String.Empty) Then Exit Sub
                    Folder = New IO.DirectoryInfo(Me.CPConfiguration.CataLogDesigner)
                    If Not Folder.Exists Then Exit Sub

                    dialog = New OpenFileDialog

                    dialog.Filter = "CubePlayer Designer (.designer-cfg)|*.designer-cfg"
                    dialog.Multiselect = False
                    dialog.InitialDirectory = Me.CPConfiguration.CataLogDesigner

                    If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        MyFilename = dialog.FileName
                    End If
                    If MyFilename = "" Then
                        Exit Sub
                    End If

                    ' AddExistingItem receives the full path from the dialog.
                    DCWorkspaceExplorer.WorkspaceExplorerControl.AddExistingItem(MyFilename)

                Case Else
                    If Me.CPConfiguration Is Nothing Then Exit Sub
                    If Me.CPConfiguration.MasterCatalogFolder Is Nothing Then Exit Sub
                    ' Empty master root: ask, configure, re-check, as in the other master
                    ' branches.
                    If Me.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) Then
                        Select Case MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_MC_NOT_CONFIGURED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            Case DialogResult.No
                                Exit Sub
                            Case Else
                                OnMenuConfigMasterCatalogFolder(Nothing, EventArgs.Empty)
                                If Me.CPConfiguration Is Nothing Then Exit Sub
                                If Me.CPConfiguration.MasterCatalogFolder Is Nothing Then Exit Sub
                                If Me.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) Then Exit Sub
                        End Select
                    End If

                    If Me.CPConfiguration.MasterCataLogDesigner Is Nothing Then Exit Sub
                    If Me.CPConfiguration.MasterCataLogDesigner.Equals(String.Empty) Then Exit Sub

                    Dim dialogimport As DialogImportFromMasterCatalog
                    ' The import dialog lists designer items, and MasterCataLogDesigner is kept as
                    ' the fallback folder.
                    dialogimport = New DialogImportFromMasterCatalog(CatalogItemTypeEnum.Designer)

                    Dim mastercatalogpath As String = Me.CPConfiguration.MasterCataLogDesigner

                    dialogimport.ShowDialog()

                    Dim Stato As Integer

                    ' On OK the dialog's folder wins, on Cancel the method ends after disposing,
                    ' and other results continue with the fallback.
                    If dialogimport.DialogResult = Windows.Forms.DialogResult.OK Then
                        Stato = 0
                        mastercatalogpath = dialogimport.ItemFolder
                    Else
                        If dialogimport.DialogResult = Windows.Forms.DialogResult.Cancel Then
                            dialogimport.Dispose()
                            Exit Sub
                        End If
                    End If
                    dialogimport.Dispose()

                    Folder = New IO.DirectoryInfo(mastercatalogpath)

                    ' The master designer folder must exist, or the localized error is shown.
                    If Not Folder.Exists Then
                        ErrorMastercatalogNotAvailable()
                        Exit Sub
                    End If

                    dialog = New OpenFileDialog

                    dialog.Filter = "CubePlayer Designer (.designer-cfg)|*.designer-cfg"
                    dialog.Multiselect = False
                    dialog.InitialDirectory = mastercatalogpath

                    If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        MyFilename = dialog.FileName
                    End If
                    If MyFilename = "" Then
                        Exit Sub
                    End If

                    ' Same workspace explorer call as the local branch.
                    DCWorkspaceExplorer.WorkspaceExplorerControl.AddExistingItem(MyFilename)
            End Select
        Catch exC As Exception
            MessageBox.Show(exC.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The Select branches here only choose a file, and the analysis starts after the Try through
    ''' ExecuteABCAnalyis. Each Exit Sub inside the Try leaves the whole method, so the final call
    ''' is skipped. If the Try ends through its catch block, MyFilename may still be empty, which
    ''' ExecuteABCAnalyis treats as nothing to do.
    ''' </summary>
    Friend Sub ImportABC(ByVal Islocal As Boolean)
        Dim Folder As IO.DirectoryInfo
        Dim MyFilename As String = ""
        Dim NewName As String = ""
        Dim dialog As OpenFileDialog
        Try
            Select Case Islocal
                Case True
                    If Me.CPConfiguration Is Nothing Then Exit Sub
                    If Me.CPConfiguration.CatalogFolder Is Nothing Then Exit Sub
                    ' An empty local root leads to the configuration prompt and a re-check, as in
                    ' the other import methods.
                    If Me.CPConfiguration.CatalogFolder.Equals(String.Empty) Then
                        Select Case MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_MY_NOT_CONFIGURED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            Case DialogResult.No
                                Exit Sub
                            Case Else
                                OnMenuConfigCatalogFolder(Nothing, EventArgs.Empty)
                                If Me.CPConfiguration Is Nothing Then Exit Sub
                                If Me.CPConfiguration.CatalogFolder Is Nothing Then Exit Sub
                                If Me.CPConfiguration.CatalogFolder.Equals(String.Empty) Then Exit Sub
                        End Select
                    End If

                    ' CataLogABC must be non-empty and exist; otherwise the method returns before
                    ' the analysis call.
                    If Me.CPConfiguration.CataLogABC Is Nothing Then Exit Sub
                    If Me.CPConfiguration.CataLogABC.Equals(String.Empty) Then Exit Sub
                    Folder = New IO.DirectoryInfo(Me.CPConfiguration.CataLogABC)
                    If Not Folder.Exists Then Exit Sub

                    dialog = New OpenFileDialog

                    ' One *.abcAnalysis-cfg file may be picked, starting in the configured ABC
                    ' folder.
                    dialog.Filter = "CubePlayer ABC+ Analyis (.abcAnalysis-cfg)|*.abcAnalysis-cfg"
                    dialog.Multiselect = False
                    dialog.InitialDirectory = Me.CPConfiguration.CataLogABC

                    If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        MyFilename = dialog.FileName
                    End If
                    If MyFilename = "" Then
                        Exit Sub
                    End If
                Case Else
                    If Me.CPConfiguration Is Nothing Then Exit Sub
                    If Me.CPConfiguration.MasterCatalogFolder Is Nothing Then Exit Sub
                    ' Master root handling matches the other methods: prompt, configure, re-check.
                    If Me.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) Then
                        Select Case MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_MC_NOT_CONFIGURED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            Case DialogResult.No
                                Exit Sub
                            Case Else
                                OnMenuConfigMasterCatalogFolder(Nothing, EventArgs.Empty)
                                If Me.CPConfiguration Is Nothing Then Exit Sub
                                If Me.CPConfiguration.MasterCatalogFolder Is Nothing Then Exit Sub
                                If Me.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) Then Exit Sub
                        End Select
                    End If

                    If Me.CPConfiguration.MasterCataLogABC Is Nothing Then Exit Sub
                    If Me.CPConfiguration.MasterCataLogABC.Equals(String.Empty) Then Exit Sub

                    Dim dialogimport As DialogImportFromMasterCatalog
                    ' The import dialog is built for CatalogItemTypeEnum.ABCDesignerEx, with
                    ' MasterCataLogABC as the fallback path.
                    dialogimport = New DialogImportFromMasterCatalog(CatalogItemTypeEnum.ABCDesignerEx)

                    Dim mastercatalogpath As String = Me.CPConfiguration.MasterCataLogABC

                    dialogimport.ShowDialog()

                    Dim Stato As Integer

                    ' OK swaps in ItemFolder, Cancel disposes and exits, and other results keep
                    ' MasterCataLogABC.
                    If dialogimport.DialogResult = Windows.Forms.DialogResult.OK Then
                        Stato = 0
                        mastercatalogpath = dialogimport.ItemFolder
                    Else
                        If dialogimport.DialogResult = Windows.Forms.DialogResult.Cancel Then
                            dialogimport.Dispose()
                            Exit Sub
                        End If
                    End If
                    dialogimport.Dispose()

                    Folder = New IO.DirectoryInfo(mastercatalogpath)

                    ' A missing master ABC folder is reported and the method exits, so the
                    ' analysis call is skipped.
                    If Not Folder.Exists Then
                        ErrorMastercatalogNotAvailable()
                        Exit Sub
                    End If

                    dialog = New OpenFileDialog

                    dialog.Filter = "CubePlayer ABC+ Analyis (.abcAnalysis-cfg)|*.abcAnalysis-cfg"
                    dialog.Multiselect = False
                    dialog.InitialDirectory = mastercatalogpath

                    If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        MyFilename = dialog.FileName
                    End If
                    If MyFilename = "" Then
                        Exit Sub
                    End If
            End Select

        Catch exC As Exception
        Finally
        End Try

        ' Reached only when a branch completed with a selected file, or after the catch block.
        Call ExecuteABCAnalyis(MyFilename)
    End Sub

    ''' <summary>
    ''' Reads the file as text through XMLHelper.ReadFile and loads it into a CubePlayerXmlDocument.
    ''' It takes the inner XML of the first ABCParameter element and registers a new group with
    ''' ABCAnalysisClient, then a parameter in that group from that XML. It adds the group to the
    ''' analysis explorer and hands the parameter to ExecuteItem. Any exception, including ones
    ''' raised inside ExecuteItem, ends in the catch block.
    ''' </summary>
    Friend Sub ExecuteABCAnalyis(ByVal MyFilename As String)
        Dim abcgroup As ABCAnalysisGroup
        Dim abcanalysis As ABCAnalysisParameter

        Try

            ' An empty path means no file was chosen, so there is nothing to read.
            If MyFilename = "" Then Exit Sub

            ' Without an ABCAnalysisClient neither the group nor the parameter can be registered,
            ' so the method stops before reading the file.
            If Me.ABCAnalysisClient Is Nothing Then Exit Sub

            Dim myErrorInfo As VirtualErrorInfoBase = Nothing
            ' ReadFile returns the file content; an empty result is treated as a read failure and
            ' reported through Ostalo.Msg with ErrorReadingFile and the file name.
            Dim configurazione As String = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.XMLHelper.ReadFile(MyFilename, myErrorInfo)
            If configurazione = "" Then
                GarroTix.Utility.Ostalo.Msg(Me, Nothing, Utility.Ostalo.MsgType.ErrorReadingFile, MyFilename)
                Exit Sub
            End If

            Dim pnXMLQueryDesigner As New Orion.Core.CubePlayerXmlDocument
            ' LoadXml throws on malformed content, which sends control to the catch block's error
            ' box.
            pnXMLQueryDesigner.LoadXml(configurazione)

            ' GetElementsByTagName searches all depths in document order. With two ABCParameter
            ' elements, only the first is used and the second is ignored.
            Dim objectList As XmlNodeList = pnXMLQueryDesigner.GetElementsByTagName("ABCParameter")
            If objectList.Count <= 0 Then Exit Sub
            Dim DaAprire As XmlNode = objectList.Item(0)
            If DaAprire.Name <> "ABCParameter" Then Exit Sub
            ' An element with no content, such as <ABCParameter/>, has an empty InnerXml and stops
            ' the import.
            If DaAprire.InnerXml = "" Then Exit Sub

            ' A group is registered with a Nothing argument. The parameter is registered only if a
            ' group came back, and the explorer node is added only when a parameter exists and the
            ' analysis explorer dock is present. The designer opens only when a parameter was
            ' created.
            abcgroup = Me.ABCAnalysisClient.RegisterABCAnalyisisGroup(Nothing)
            abcanalysis = Nothing
            If Not (abcgroup Is Nothing) Then abcanalysis = Me.ABCAnalysisClient.RegisterABCAnalysisParameter(abcgroup, DaAprire.InnerXml)
            If Not (abcanalysis Is Nothing) AndAlso DCFormAnalysisExplorer IsNot Nothing Then DCFormAnalysisExplorer.ABCAnalysisExplorer.AddABCAnalysisGroupNode(abcgroup)
            If Not (abcanalysis Is Nothing) Then Call ExecuteItem(abcanalysis)

        Catch exC As Exception
            ' ExecuteItem sets a wait cursor and a status message before reading the cube. If an
            ' exception escapes it, this reset puts the status panel and cursor back before the
            ' error is shown.
            MainForm.SetPanelStatus("")
            MainForm.Cursor = System.Windows.Forms.Cursors.Default
            MessageBox.Show(exC.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Checks the parameter's connection names and reads its Cube under a wait cursor. It then
    ''' opens a FormABCAnalysisDesigner as a docked document, shows the server, database and cube in
    ''' the status bar, and switches the dock panels to the ABC layout. Finally it binds those
    ''' panels to the new form and rebuilds menus and toolbars.
    ''' </summary>
    Friend Sub ExecuteItem(ByVal MyItem As GarroTix.BIAnalysis.ABC.ABCAnalysisParameter)
        Dim objCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
        Dim frm As FormABCAnalysisDesigner

        If MyItem Is Nothing Then Exit Sub

        ' Server, database and cube names must all be non-Nothing and non-blank after Trim, so a
        ' name of "  " stops the method just as an empty one does.
        If MyItem.ServerName Is Nothing Then Exit Sub
        If MyItem.DatabaseName Is Nothing Then Exit Sub
        If MyItem.CubeName Is Nothing Then Exit Sub
        If MyItem.ServerName.Trim.Length <= 0 Then Exit Sub
        If MyItem.DatabaseName.Trim.Length <= 0 Then Exit Sub
        If MyItem.CubeName.Trim.Length <= 0 Then Exit Sub

        ' The status text fills the localized connection template with cube, server and database,
        ' and stays visible while the Cube property is read.
        MainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
        MainForm.SetPanelStatus(String.Format(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE, MyItem.CubeName, MyItem.ServerName, MyItem.DatabaseName))
        objCube = MyItem.Cube

        ' The UI is restored right after the read and before the result is checked, so both the
        ' failure message and the success path run with the normal cursor.
        MainForm.SetPanelStatus("")
        MainForm.Cursor = System.Windows.Forms.Cursors.Default

        ' No cube means a warning naming cube, server and database, and no window is opened.
        If objCube Is Nothing Then
            MessageBox.Show(String.Format(My.Resources.CubePlayerLocalization.MESSAGE_CUBE_NOT_CONNECTED, MyItem.CubeName, MyItem.ServerName, MyItem.DatabaseName), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        frm = New FormABCAnalysisDesigner(MyItem)
        ' Tab titles longer than 30 characters are cut to their first 15 plus "...". For example,
        ' a 40-character name shows 15 characters and the ellipsis, 18 in all, while a
        ' 30-character name is shown whole.
        If MyItem.Name.Length > 30 Then
            frm.Text = MyItem.Name.Substring(0, System.Math.Min(15, MyItem.Name.Length)) & "..."
        Else
            frm.Text = MyItem.Name
        End If
        frm.TabText = frm.Text
        ' The window docks only in the document area and can be closed. With HideOnClose False,
        ' closing it does not just hide it. It is attached to MainForm.DockingManager, and its Tag
        ' keeps the ABCAnalysisParameter with it.
        frm.DockAreas = DockAreas.Document
        frm.DockPadding.All = 0
        frm.CloseButton = True
        frm.HideOnClose = False
        frm.DockPanel = MainForm.DockingManager
        frm.Tag = MyItem
        frm.Show()

        ' The status bar panels now show the connection of the analysis just opened.
        MainForm.SBPanelServer.Text = MyItem.ServerName
        MainForm.SBPanelDatabase.Text = MyItem.DatabaseName
        MainForm.SBPanelCube.Text = MyItem.CubeName

        'Define Visibility
        If Not MainForm.DCFunctionsExplorer.IsHidden Then MainForm.DCFunctionsExplorer.Hide()

        ' The ABC layout shows the cube explorer and the three ABC panels, and hides the
        ' functions, data source, measure source and member property explorers. Each IsHidden test
        ' calls Show or Hide only on a panel not already in the wanted state.
        If MainForm.DCCubeExplorer.IsHidden Then MainForm.DCCubeExplorer.Show()

        If Not MainForm.DCDesignerDataSource.IsHidden Then MainForm.DCDesignerDataSource.Hide()
        If Not MainForm.DCDesignerMeasureSource.IsHidden Then MainForm.DCDesignerMeasureSource.Hide()
        If Not MainForm.DCMemberPropertyExplorer.IsHidden Then MainForm.DCMemberPropertyExplorer.Hide()

        If MainForm.DCABCDesignerData.IsHidden Then MainForm.DCABCDesignerData.Show()
        If MainForm.DCABCGraph2DSegments.IsHidden Then MainForm.DCABCGraph2DSegments.Show()
        If MainForm.DCABCGraph2DPareto.IsHidden Then MainForm.DCABCGraph2DPareto.Show()

        ' Each shown panel is bound to the matching part of the new form: the dimension browser,
        ' the designer data with the parameter, and the segment and Pareto graph sources.
        MainForm.DCCubeExplorer.ViewItem(frm.TabDimensionBrowser)

        MainForm.DCABCDesignerData.ViewItem(frm, MyItem)
        MainForm.DCABCGraph2DSegments.ViewItem(frm.ABCAnalysisGraph2DSourceSegments)
        MainForm.DCABCGraph2DPareto.ViewItem(frm.ABCAnalysisGraph2DSourcePareto)

        ' IsTabChecking is cleared before the data panel is activated and the menus and toolbars
        ' are rebuilt.
        MainForm.IsTabChecking = False

        ' The designer data panel is activated first, then the menu, general and application
        ' toolbars are reinitialised after the new window and its panels are in place.
        MainForm.DCABCDesignerData.Activate()
        MainForm.InitialiseMenuState()
        MainForm.InitialiseGeneralToolbar()
        MainForm.InitialiseApplicationToolbar()

        ' Connection states are refreshed last, after the cube has been read for this analysis.
        HelperClass.RefreshConnectionsState()
    End Sub

End Class

End Namespace
