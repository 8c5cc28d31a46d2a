' Saves the current query result as a static report configuration file (".sreport-cfg"). Each save
' method reads an item name and comments from the object held in Tag, asks the user through
' DialogCreateFile for name, location and registration, and clears any earlier registration or
' file when replacing. It then wraps the report's serialized XML in a StaticReport root and writes
' it to disk. The result is either registered with the solution client or added to the file
' repository explorer. OnFastSaveAsStaticReport does the same from an empty one-group, one-panel
' report built by GetEmptyStaticReport; all methods share the main form's wait cursor and status
' panel.
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Imports GarroTix.CubePlayer.Strings

Imports ErrorInfo = GarroTix.Connectors.MSOlap80.ErrorInfo

Imports GarroTix.Forms.Utility.DropDownList

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryResultsSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource


#Region "Methods"

    ''' <summary>
    ''' Returns without doing anything when table display is off or Tag is empty; otherwise control
    ''' runs dialog, replace step, XML build, write, then register or list.
    ''' </summary>
    Public Overrides Sub OnSaveAsStaticReport()

        If Not Me.IsTableDisplayEnabled Then Return

        If Me.Tag Is Nothing Then Return

        ' Holds the dialog's AllowReplacing value after OK; it decides whether an existing
        ' registration or file is removed before the new file is written.
        Dim locMDICaptione As Boolean

        Dim locMyItemName As String = ""
        Dim locMyFile As String = ""
        Dim locMyLocation As String = ""
        Dim locMyComments As String = ""
        Dim locResult As Boolean                            ' Result of operation
        ' Matches the exact runtime type with "Is", so a subclass of these types matches no case
        ' and leaves name and comments empty. QueryParameter supplies its MdxParameterName, and
        ' QueryParameter and QueryHistory supply no comments.
        Select Case True
            Case (Me.Tag.GetType Is GetType(QueryDesigner))
                locMyItemName = CType(Me.Tag, QueryDesigner).ItemName
                locMyComments = CType(Me.Tag, QueryDesigner).ItemComments
            Case (Me.Tag.GetType Is GetType(QueryEditor))
                locMyItemName = CType(Me.Tag, QueryEditor).ItemName
                locMyComments = CType(Me.Tag, QueryEditor).ItemComments
            Case (Me.Tag.GetType Is GetType(QueryParameter))
                locMyItemName = CType(Me.Tag, QueryParameter).MdxParameterName
            Case (Me.Tag.GetType Is GetType(QueryHistory))
                locMyItemName = CType(Me.Tag, QueryHistory).ItemName
        End Select

        locResult = False
        Dim locRegister As Boolean = False                  ' Register
        Dim locDescription As String = ""                   ' Description
        Dim frmSave As New DialogCreateFile

        ' Set on the DialogCreateFile type rather than on frmSave, so the value applies to every
        ' instance of the dialog and stays set after this call.
        DialogCreateFile.LocationList.Source1 = "SR"

        frmSave.ItemExtension = ".sreport-cfg"
        frmSave.ItemName = locMyItemName
        ' RegisteredLocation is always the solution client's directory; the proposed ItemLocation
        ' uses the configured directory and falls back to the solution directory only when that
        ' setting is an empty string.
        frmSave.RegisteredLocation = FormMain.MainForm.SolutionClient.StaticReportDirectory
        If FormMain.MainForm.CPConfiguration.StaticReportDirectory.Equals(String.Empty) Then
            frmSave.ItemLocation = FormMain.MainForm.SolutionClient.StaticReportDirectory
        Else
            frmSave.ItemLocation = FormMain.MainForm.CPConfiguration.StaticReportDirectory
        End If

        frmSave.ItemExtension = ".sreport-cfg"

        frmSave.AllowReplacing = True

        ' Modal with the main form as owner; execution waits here until the user closes the
        ' dialog.
        frmSave.ShowDialog(FormMain.MainForm)
        ' Dialog values are copied only on OK; on cancel locResult stays False and the method
        ' returns below without touching any file.
        If frmSave.DialogOk Then
            locResult = True
            locMyItemName = frmSave.ItemName
            locMyFile = frmSave.ItemFile
            locMyLocation = frmSave.ItemLocation
            locRegister = frmSave.Register
            locDescription = frmSave.ItemDescription
            locMDICaptione = frmSave.AllowReplacing
        End If
        ' The dialog is closed and disposed before any work starts, and focus is handed back to
        ' the main form first.
        frmSave.SendToBack()
        FormMain.MainForm.FocusEnsure()
        frmSave.Close()
        frmSave.Dispose()
        frmSave = Nothing

        If Not locResult Then   ' DialogResult.Cancel
            Return
        End If

        ' locResult is reused from here on to mean that the replace step succeeded.
        locResult = False

        ' An empty name, location or file coming back from the dialog ends the save silently,
        ' before the wait cursor is set.
        If locMyItemName = "" Then Return
        If locMyLocation = "" Then Return
        If locMyFile = "" Then Return

        ' The Finally block below restores both the status text and the cursor, including on the
        ' early Return when no report is produced.
        FormMain.MainForm.Cursor = Cursors.WaitCursor
        FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)

        ' The comments taken from Tag are passed along together with the possibly renamed item
        ' name.
        Dim locQueryStaticReport As QueryStaticReport = GetStaticReport(locMyItemName, locMyComments)

        Dim locQueryStaticReportXmlNode As String = ""
        Dim locIndex As Integer = -1
        Dim locMessage As String = ""

        Try
            ' A Return inside Try still runs the Finally block, so cursor and status are reset.
            If locQueryStaticReport Is Nothing Then Return
            locQueryStaticReportXmlNode = locQueryStaticReport.GetOuterXML
            ' Replace step. Registering with replacing on: if the solution has static reports, the
            ' one with this name must be found and unregistered; if it has none, the file must
            ' exist and is deleted. Not registering with replacing on: the file must exist and is
            ' deleted. With replacing off the step always succeeds. Example: register on, replace
            ' on, solution holds reports but none named "Sales" leaves locResult False and shows
            ' the error below.
            If locRegister Then
                If locMDICaptione Then
                    If FormMain.MainForm.SolutionClient.StaticReports.Count > 0 Then
                        Dim locMyStaticReport As StaticReport = FormMain.MainForm.SolutionClient.StaticReports.Item(locMyItemName)
                        If Not (locMyStaticReport Is Nothing) Then
                            ' FindNode is cleared first so that after FindTreeNode its value
                            ' reflects only this search and not an earlier one.
                            FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.FindNode = Nothing
                            FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.FindTreeNode(locMyStaticReport, Nothing, False)
                            Dim locError As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                            If (locMyStaticReport.Client.UnRegisterStaticReport(locMyStaticReport, locError)) Then
                                If Not FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.FindNode Is Nothing Then
                                    ' Remembers the removed node's position so the new report is
                                    ' inserted at the same place in the explorer tree; locIndex
                                    ' stays -1 when nothing was removed.
                                    locIndex = FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.FindNode.Index
                                    FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.FindNode.Remove()
                                End If
                                locResult = True
                            End If
                        End If
                    Else
                        If System.IO.File.Exists(locMyFile) Then
                            System.IO.File.Delete(locMyFile)
                            locResult = True
                        End If
                    End If
                Else
                    locResult = True
                End If
            Else
                If locMDICaptione Then
                    If System.IO.File.Exists(locMyFile) Then
                        System.IO.File.Delete(locMyFile)
                        locResult = True
                    End If
                Else
                    locResult = True
                End If
            End If

            ' Reached when the replace step removed nothing while replacing was on; nothing is
            ' written to disk in that case.
            If Not locResult Then
                locMessage = "Could not add the static report." & vbCrLf
                locMessage &= "Could not replace the static report."
                MessageBox.Show(locMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            ' Builds <?xml version="1.0" encoding="UTF-16"?> followed by a StaticReport element
            ' with name and description attributes, holding a single QueryStaticReports element
            ' that receives the report's outer XML.
            Dim locSaveXMLDocument As New Garrotix.Orion.Core.CubePlayerXmlDocument
            Dim locXMLForExchangeXmlDeclaration As System.Xml.XmlDeclaration = locSaveXMLDocument.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim locSaveStaticReportXMLNode As System.Xml.XmlElement = locSaveXMLDocument.CreateElement("StaticReport")
            locSaveStaticReportXMLNode.SetAttribute("name", locMyItemName)
            locSaveStaticReportXMLNode.SetAttribute("description", locDescription)
            locSaveXMLDocument.AppendChild(locSaveStaticReportXMLNode)
            ' The declaration is inserted before the root after the root is appended, so it ends
            ' up as the first node of the document.
            locSaveXMLDocument.InsertBefore(locXMLForExchangeXmlDeclaration, locSaveStaticReportXMLNode)
            Dim locSaveStaticReportNode As System.Xml.XmlElement = CType(locSaveXMLDocument.CreateElement("QueryStaticReports"), System.Xml.XmlElement)
            locSaveStaticReportXMLNode.AppendChild(locSaveStaticReportNode)

            ' InnerXml parses the string as XML; malformed content raises an exception that the
            ' Catch below shows as a message. An empty string leaves QueryStaticReports empty.
            If Not locQueryStaticReportXmlNode = "" Then locSaveStaticReportNode.InnerXml = locQueryStaticReportXmlNode

            ' Saves straight to the path chosen in the dialog, replacing any file of that name.
            locSaveXMLDocument.Save(locMyFile)

            If locRegister Then
                ' The written file is loaded again and validated before registration; when it is
                ' rejected, the file stays on disk but is neither registered nor shown in the
                ' explorer.
                Dim locStaticReport As StaticReport = New StaticReport(FormMain.MainForm.SolutionClient, locMyFile)
                If locStaticReport.IsValidDocument Then
                    Dim locError As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                    If (FormMain.MainForm.SolutionClient.RegisterStaticReport(locStaticReport, locError)) Then
                        ' locIndex puts the new node where the replaced one was, or -1 when no
                        ' node was removed.
                        FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.AddStaticReport_StartUp(locStaticReport, False, locIndex)
                    Else
                        locMessage = "Could not add the static report." & vbCrLf
                        locMessage &= "Static report is not valid."
                        MessageBox.Show(locMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    End If
                Else
                    locMessage = "Could not add the static report." & vbCrLf
                    locMessage &= "Static report is not valid."
                    MessageBox.Show(locMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
            Else
                ' Unregistered reports are only listed by path in the repository explorer.
                FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.AddFile(locMyFile)
            End If

        Catch ex As Exception
            ' Any exception from the replace, build or write steps ends the save with its message;
            ' the Finally block then restores the UI.
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            FormMain.MainForm.SetPanelStatus("")
            FormMain.MainForm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as OnSaveAsStaticReport, except that the dialog has no owner and no LocationList
    ''' source, and the report comes from GetEmptyStaticReport. The file is written through a
    ''' StreamWriter, reloaded and passed to PrepareQueryStaticReport, and registration uses
    ''' AddStaticReport.
    ''' </summary>
    Private Sub OnFastSaveAsStaticReport()

        If Not Me.IsTableDisplayEnabled Then Return

        If Me.Tag Is Nothing Then Return

        Dim locMDICaptione As Boolean

        Dim locMyItemName As String = ""
        Dim locMyFile As String = ""
        Dim locMyLocation As String = ""
        Dim locMyComments As String = ""
        Dim locResult As Boolean                            ' Result of operation
        ' Exact type match as in OnSaveAsStaticReport; an unmatched Tag leaves the name empty, so
        ' a save only proceeds if the user types a name in the dialog.
        Select Case True
            Case (Me.Tag.GetType Is GetType(QueryDesigner))
                locMyItemName = CType(Me.Tag, QueryDesigner).ItemName
                locMyComments = CType(Me.Tag, QueryDesigner).ItemComments
            Case (Me.Tag.GetType Is GetType(QueryEditor))
                locMyItemName = CType(Me.Tag, QueryEditor).ItemName
                locMyComments = CType(Me.Tag, QueryEditor).ItemComments
            Case (Me.Tag.GetType Is GetType(QueryParameter))
                locMyItemName = CType(Me.Tag, QueryParameter).MdxParameterName
            Case (Me.Tag.GetType Is GetType(QueryHistory))
                locMyItemName = CType(Me.Tag, QueryHistory).ItemName
        End Select

        locResult = False
        Dim locRegister As Boolean = False                  ' Register
        Dim locDescription As String = ""                   ' Description
        Dim frmSave As New DialogCreateFile

        frmSave.ItemName = locMyItemName
        frmSave.RegisteredLocation = FormMain.MainForm.SolutionClient.StaticReportDirectory
        If FormMain.MainForm.CPConfiguration.StaticReportDirectory.Equals(String.Empty) Then
            frmSave.ItemLocation = FormMain.MainForm.SolutionClient.StaticReportDirectory
        Else
            frmSave.ItemLocation = FormMain.MainForm.CPConfiguration.StaticReportDirectory
        End If

        frmSave.ItemExtension = ".sreport-cfg"

        frmSave.AllowReplacing = True

        ' Shown without an owner window, and focus is not handed back to the main form afterwards.
        frmSave.ShowDialog()
        If frmSave.DialogOk Then
            locResult = True
            locMyItemName = frmSave.ItemName
            locMyFile = frmSave.ItemFile
            locMyLocation = frmSave.ItemLocation
            locRegister = frmSave.Register
            locDescription = frmSave.ItemDescription
            locMDICaptione = frmSave.AllowReplacing
        End If
        frmSave.Close()
        frmSave.Dispose()
        frmSave = Nothing

        If Not locResult Then   ' DialogResult.Cancel
            Return
        End If

        ' From here locResult means that the replace step succeeded, with the same rules as in
        ' OnSaveAsStaticReport.
        locResult = False

        If locMyItemName = "" Then Return
        If locMyLocation = "" Then Return
        If locMyFile = "" Then Return

        FormMain.MainForm.Cursor = Cursors.WaitCursor
        FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)

        ' When it succeeds, GetEmptyStaticReport returns with the wait cursor still set; on its
        ' failure paths it resets cursor and status itself, and the Finally block below resets
        ' them in every case.
        Dim locQueryStaticReport As QueryStaticReport = GetEmptyStaticReport(locMyItemName, locMyComments)

        Dim locQueryStaticReportXmlNode As String = ""
        Dim locIndex As Integer = -1
        Dim locMessage As String = ""

        Try
            If locQueryStaticReport Is Nothing Then Return
            locQueryStaticReportXmlNode = locQueryStaticReport.GetOuterXML
            ' Same replace rules as OnSaveAsStaticReport: with replacing on, success requires that
            ' a registration or existing file was actually removed.
            If locRegister Then
                If locMDICaptione Then
                    If FormMain.MainForm.SolutionClient.StaticReports.Count > 0 Then
                        Dim locMyStaticReport As StaticReport = FormMain.MainForm.SolutionClient.StaticReports.Item(locMyItemName)
                        If Not (locMyStaticReport Is Nothing) Then
                            FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.FindNode = Nothing
                            FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.FindTreeNode(locMyStaticReport, Nothing, False)
                            Dim locError As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                            If (locMyStaticReport.Client.UnRegisterStaticReport(locMyStaticReport, locError)) Then
                                If Not FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.FindNode Is Nothing Then
                                    locIndex = FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.FindNode.Index
                                    FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.FindNode.Remove()
                                End If
                                locResult = True
                            End If
                        End If
                    Else
                        If System.IO.File.Exists(locMyFile) Then
                            System.IO.File.Delete(locMyFile)
                            locResult = True
                        End If
                    End If
                Else
                    locResult = True
                End If
            Else
                If locMDICaptione Then
                    If System.IO.File.Exists(locMyFile) Then
                        System.IO.File.Delete(locMyFile)
                        locResult = True
                    End If
                Else
                    locResult = True
                End If
            End If

            If Not locResult Then
                locMessage = "Could not add the static report." & vbCrLf
                locMessage &= "Could not replace the static report."
                MessageBox.Show(locMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            ' Same StaticReport / QueryStaticReports layout as OnSaveAsStaticReport.
            Dim locSaveXMLDocument As New Garrotix.Orion.Core.CubePlayerXmlDocument
            Dim locXMLForExchangeXmlDeclaration As System.Xml.XmlDeclaration = locSaveXMLDocument.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim locSaveStaticReportXMLNode As System.Xml.XmlElement = locSaveXMLDocument.CreateElement("StaticReport")
            locSaveStaticReportXMLNode.SetAttribute("name", locMyItemName)
            locSaveStaticReportXMLNode.SetAttribute("description", locDescription)
            locSaveXMLDocument.AppendChild(locSaveStaticReportXMLNode)
            locSaveXMLDocument.InsertBefore(locXMLForExchangeXmlDeclaration, locSaveStaticReportXMLNode)
            Dim locSaveStaticReportNode As System.Xml.XmlElement = CType(locSaveXMLDocument.CreateElement("QueryStaticReports"), System.Xml.XmlElement)
            locSaveStaticReportXMLNode.AppendChild(locSaveStaticReportNode)

            If Not locQueryStaticReportXmlNode = "" Then
                locSaveStaticReportNode.InnerXml = locQueryStaticReportXmlNode
            End If

            ' Append is False, so an existing file is overwritten; the bytes use the default
            ' CubePlayer encoding from EncodingUtility rather than a path-based save.
            Dim locStreamWriter As New System.IO.StreamWriter(locMyFile, False, Garrotix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
            locSaveXMLDocument.Save(locStreamWriter)
            If Not locStreamWriter Is Nothing Then
                locStreamWriter.Close()
            End If

            ' The file just written is reloaded; its first QueryStaticReport, if any, is passed
            ' with the comments to PrepareQueryStaticReport. An invalid document ends the save
            ' here, so the file is left on disk unregistered.
            Dim locStaticReport As New StaticReport(FormMain.MainForm.SolutionClient, locMyFile)
            If locStaticReport.IsValidDocument Then
                If (Not (locStaticReport.QueryStaticReports Is Nothing)) AndAlso (locStaticReport.QueryStaticReports.Count > 0) Then
                    PrepareQueryStaticReport(locStaticReport.QueryStaticReports.Item(0), locMyComments)
                End If
            Else
                locMessage = "Could not add the static report." & vbCrLf
                locMessage &= "Static report is not valid."
                MessageBox.Show(locMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If


            If locRegister Then
                ' A second instance is loaded from the same file for registration, separate from
                ' the one passed to PrepareQueryStaticReport above.
                Dim locAddStaticReport As New StaticReport(FormMain.MainForm.SolutionClient, locMyFile)
                If locAddStaticReport.IsValidDocument Then
                    Dim locError As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                    If (FormMain.MainForm.SolutionClient.RegisterStaticReport(locAddStaticReport, locError)) Then
                        ' Inserts at locIndex, which is the position of the removed node, or -1
                        ' when none was removed.
                        FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.AddStaticReport(locAddStaticReport, False, locIndex, "")
                    Else
                        locMessage = "Could not add the static report." & vbCrLf
                        locMessage &= "Static report is not valid."
                        MessageBox.Show(locMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    End If
                Else
                    locMessage = "Could not add the static report." & vbCrLf
                    locMessage &= "Static report is not valid."
                    MessageBox.Show(locMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
            Else
                ' Unregistered reports are only listed by path in the repository explorer.
                FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.AddFile(locMyFile)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            FormMain.MainForm.SetPanelStatus("")
            FormMain.MainForm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when table display is off, no workspace project or report generator control
    ''' exists, the name is Nothing or empty, the working folder cannot be recreated, or the built
    ''' report is invalid or fails to build. Otherwise it returns a report whose XML has already
    ''' been created.
    ''' </summary>
    Private Function GetEmptyStaticReport(ByVal MyItemName As String, ByVal MyComments As String) As QueryStaticReport
        If Not Me.IsTableDisplayEnabled Then Return Nothing
        If FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.Project Is Nothing Then Return Nothing
        If FormMain.MainForm.DCWorkspaceExplorer.StaticReportGeneratorControl Is Nothing Then Return Nothing

        If MyItemName Is Nothing Then Return Nothing
        If MyItemName = "" Then Return Nothing

        ' Each call gets its own folder under the mail directory named by GetGUID; for the name
        ' "Sales" the file path is MailDirectory\<guid>\Sales.dyndoc-cfg. This method only sets
        ' that path on the report and writes no file.
        Dim locLocation As String = FormMain.MainForm.DCWorkspaceExplorer.MailDirectory.FullName & "\" & GarroTix.Strings.GuidHelper.GetGUID(False, True)
        Dim locFile As String = locLocation & "\" & MyItemName & ".dyndoc-cfg"

        Dim locResult As Boolean = False

        Try
            Dim locMydirectoryInfo As New System.IO.DirectoryInfo(locLocation)
            ' A folder that already exists at that path is deleted with all its contents before
            ' being created again; any IO failure makes the method return Nothing.
            If locMydirectoryInfo.Exists Then

                locMydirectoryInfo.Delete(True)
            End If

            locMydirectoryInfo.Create()

            locResult = True
        Catch ex As Exception
            locResult = False
        End Try

        If Not locResult Then
            Return Nothing
        End If

        FormMain.MainForm.Cursor = Cursors.WaitCursor
        FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)

        ' The report uses North_South_Alphabetical direction and has exactly one group, "Group 1",
        ' holding one panel named after the item. Each child is constructed with its parent and
        ' then added to the parent's collection.
        Dim locQueryStaticReport As New QueryStaticReport         ' Main table
        locQueryStaticReport.Direction = QueryDocumentDirection.North_South_Alphabetical
        locQueryStaticReport.ItemName = MyItemName
        locQueryStaticReport.ItemFile = locFile
        locQueryStaticReport.ItemLocation = locLocation

        Dim locQueryStaticReportGroup As New QueryStaticReportGroup(locQueryStaticReport)
        locQueryStaticReportGroup.ItemName = "Group 1"
        locQueryStaticReport.QueryStaticReportGroups.Add(locQueryStaticReportGroup)

        Dim locQueryStaticReportPanel As New QueryStaticReportPanel(locQueryStaticReportGroup)
        locQueryStaticReportPanel.ItemName = MyItemName
        locQueryStaticReportGroup.QueryStaticReportPanels.Add(locQueryStaticReportPanel)

        Try
            ' CreateXMLNode builds the XML that the callers read through GetOuterXML. The report
            ' is returned only when it then checks as a valid document; an invalid result falls
            ' through to the reset and Nothing below.
            locQueryStaticReport.CreateXMLNode()
            If locQueryStaticReport.IsValidDocument Then
                Return locQueryStaticReport
            End If
        Catch ex As Exception
            ' On an exception the status and cursor are reset here and again below before Nothing
            ' is returned.
            FormMain.MainForm.SetPanelStatus("")
            FormMain.MainForm.Cursor = Cursors.Default

            locQueryStaticReport = Nothing
        End Try

        FormMain.MainForm.SetPanelStatus("")
        FormMain.MainForm.Cursor = Cursors.Default

        Return Nothing

    End Function


#End Region

End Class
End Namespace
