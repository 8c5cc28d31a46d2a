' Switches the start page to another configuration file and loads a configuration XML document
' into the start-page panels. ChangeStartPage checks that the file exists and, when a different
' file is chosen while more than one query is recorded, may ask whether to write the current
' history entry into the user node and save. It then reinitialises from the new file, refreshes
' the toolbar caption and panel title, and resets the query history. The two _Moj variants repeat
' the save prompt without loading a file, and one of them reports the outcome as a string code.
' ValidateConfiguration walks the root, users and user nodes, caches their sections, feeds panels,
' connections, workspaces and report groups, and rebuilds the configuration file when a required
' section is missing or empty.
Option Strict On
Option Explicit On

Imports System.Data.DataSet
Imports System.IO
Imports System.Xml
Imports System.Xml.Schema
Imports Microsoft.AnalysisServices.AdomdClient.AdomdErrorResponseException
Imports GarroTix.CubePlayer.Common
Imports GarroTix.CubePlayer.Common.Interop.AdomdQueryContextSource
Imports GarroTix.CubePlayer.Common.Interop.AdomdQueryDesigner
Imports GarroTix.CubePlayer.Common.Interop.AdomdQueryParameter
Imports GarroTix.Orion.Core
Imports C1.Win.C1FlexGrid
Imports GarroTix.CubePlayer.Common.QueryElements
Imports C1.C1Excel
Imports GarroTix.CubePlayer.Common.Interop.AdomdControlBase
Imports GarroTix.CubePlayer.AdomdControlBase
Imports GarroTix.CubePlayer.Common.Interop.AdomdFunctionSource
Imports GarroTix.CubePlayer.Common.Interop.AdomdDimensionSource
Imports GarroTix.CubePlayer.Common.Interop.AdomdServerSource
Imports GarroTix.CubePlayer.Common.Interop.AdomdParser
Imports GarroTix.CP3.Expressions
Imports GarroTix.Common.Exceptions
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.OrionException

Imports GarroTix.Common.Tooltips

Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class StartPage

#Region " Variables Declaration "

#End Region

#Region " Managment History "

#End Region

#Region " Internal Methods "

        ''' <summary>
        ''' Has three outcomes: switch to a different file (with an optional save prompt), reload
        ''' the same file's history when MyClearHistory is set, or only refresh the captions.
        ''' Cancelling the prompt or failing to save leaves the current document and history
        ''' untouched.
        ''' </summary>
        Friend Shadows Sub ChangeStartPage(ByVal MyFileName As String, Optional ByVal MyClearHistory As Boolean = False, Optional showMessageForSave As Boolean = True)


            FormMain.MainForm.Cursor = Cursors.WaitCursor

            ' A missing file produces a warning naming the path and returns before any prompt,
            ' load or history change.
            If Not System.IO.File.Exists(MyFileName) Then

                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00063_FILE_NOT_FOUND & ControlChars.NewLine & MyFileName, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            Else
                ' The comparison ignores case through ToUpper, so "c:\panel.xml" and
                ' "C:\PANEL.XML" count as the same file and take the Else branch.
                If Not mvarFileName.ToUpper.Equals(MyFileName.ToUpper) Then
                    ' With zero or one recorded query the prompt is skipped entirely and the
                    ' switch goes ahead without saving.
                    If CPInternalQueries.Count > 1 Then
                        Dim messageBulder As String = ""
                        Dim result As DialogResult = DialogResult.No

                        Dim sTypeOfAccessCheck As String
                        Dim ErrorInfoCheck As VirtualErrorInfoBase = Nothing
                        Dim vPrviStartCheck As Boolean
                        sTypeOfAccessCheck = "False"
                        vPrviStartCheck = False
                        ' Only the exact string "True" returned by the check suppresses the
                        ' prompt; any other value leads to the question below.
                        sTypeOfAccessCheck = IsControlPanelReadOnly(MyFileName, ErrorInfoCheck, sTypeOfAccessCheck)
                        If sTypeOfAccessCheck = "True" Then
                            vPrviStartCheck = True
                        Else
                            vPrviStartCheck = False
                        End If
                        If vPrviStartCheck = True Then
                            result = DialogResult.No
                        Else
                            ' The localized template is filled in by replacing "#" with ItemName
                            ' and "+" with line breaks, e.g. "Panel # changed+Save?" becomes
                            ' "Panel Sales changed" and "Save?" on two lines.
                            messageBulder &= My.Resources.CubePlayerLocalization.MESSAGE_CURRENT_PANEL_CHANGED
                            messageBulder = Replace(messageBulder, "#", ItemName)
                            messageBulder = Replace(messageBulder, "+", ControlChars.NewLine)
                            ' When showMessageForSave is False the answer is treated as No, so
                            ' pending changes are dropped silently when the new file loads.
                            If showMessageForSave Then
                                result = MessageBox.Show(messageBulder, "CubePlayer", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                            Else
                                result = DialogResult.No

                            End If

                        End If
                        ' Cancel aborts the whole switch, No carries on without saving, and Yes
                        ' saves before carrying on.
                        Select Case result
                            Case DialogResult.Cancel
                                Exit Sub 'podaret, promeniv razmisli
                            Case DialogResult.No
                                'ne sakam da zacuvam nis';o ne rabim

                            Case DialogResult.Yes
                                Try
                                    Dim InnerXmlFile As String = ""

                                    ' The current history entry (what the panel holds now) is the
                                    ' XML written back into the user node.
                                    InnerXmlFile = mvarCurrentHistory.InnerXML

                                    ' The write happens only when the history XML is non-empty and
                                    ' a user node exists; otherwise nothing is saved but the
                                    ' switch still continues.
                                    If InnerXmlFile <> "" AndAlso Not mvarUserNode Is Nothing Then
                                        mvarUserNode.InnerXml = InnerXmlFile

                                        ' The save targets mvarFileName, the file still open
                                        ' before the switch, not MyFileName; TestingSave routes it
                                        ' through OnSaveDocument instead.
                                        If TestingSave Then

                                            OnSaveDocument()
                                        Else


                                            mvarDocument.Save(mvarFileName)
                                        End If

                                    End If


                                Catch ex As Exception
                                    ' A save failure is reported and the method exits, so the
                                    ' unsaved panel stays loaded rather than being replaced.
                                    MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End Try
                        End Select

                    End If
                    ' mvarFirstPass stays True while the new document is initialised and the
                    ' captions are set, and is cleared just before the history reset.
                    mvarFirstPass = True

                    'dodadeno da ja pametniv promenlivata za cita sekogas kako difoltna start stranica
                    InitialiseDocument(MyFileName, True)
                    Dim ErrorInfo As VirtualErrorInfoBase = Nothing
                    Dim sTypeOfAccessControlPanel As String
                    Dim PromptWithDialog As Boolean
                    sTypeOfAccessControlPanel = "False"
                    PromptWithDialog = False
                    sTypeOfAccessControlPanel = IsControlPanelReadOnly(MyFileName, ErrorInfo, sTypeOfAccessControlPanel)
                    If sTypeOfAccessControlPanel = "True" Then
                        PromptWithDialog = True
                    Else
                        PromptWithDialog = False
                    End If

                    ' The toolbar button gets Caption in every edition; only Express appends " -
                    ' Express Edition" to the panel title. Both values are read after
                    ' InitialiseDocument, so they reflect whatever it set.
                    If FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Express Then
                        FormMain.MainForm.ToolButtonStartPage.Text = Me.Caption
                        FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.FullName & " - " & "Express Edition"

                    Else
                        FormMain.MainForm.ToolButtonStartPage.Text = Me.Caption
                        FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.FullName
                    End If

                    mvarFirstPass = False

                    ' The history is emptied, a fresh state is recorded, and the current index is
                    ' set to the resulting count.
                    CPInternalQueries.Clear()
                    RecordChanges(True)
                    mvarCurrentHistoryIndex = CPInternalQueries.Count

                    ' The connection state is refreshed last, after the new document has been
                    ' loaded.
                    HelperClass.RefreshConnectionsState()
                Else
                    ' Reopening the same file reloads nothing from disk; it only resets captions
                    ' and history, and only when MyClearHistory is True.
                    If mvarFileName.ToUpper.Equals(MyFileName.ToUpper) AndAlso MyClearHistory Then

                        mvarFirstPass = True

                        Dim ErrorInfo As VirtualErrorInfoBase
                        ErrorInfo = Nothing
                        Dim sTypeOfAccessControlPanel As String
                        Dim PromptWithDialog As Boolean
                        sTypeOfAccessControlPanel = "False"
                        PromptWithDialog = False
                        sTypeOfAccessControlPanel = IsControlPanelReadOnly(MyFileName, ErrorInfo, sTypeOfAccessControlPanel)
                        If sTypeOfAccessControlPanel = "True" Then
                            PromptWithDialog = True
                        Else
                            PromptWithDialog = False
                        End If

                        If FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Express Then
                            FormMain.MainForm.ToolButtonStartPage.Text = Me.Caption
                            FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.FullName & " - " & "Express Edition"

                        Else
                            FormMain.MainForm.ToolButtonStartPage.Text = Me.Caption
                            FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.FullName
                        End If

                        mvarFirstPass = False


                        CPInternalQueries.Clear()
                        RecordChanges(True)
                        mvarCurrentHistoryIndex = CPInternalQueries.Count

                        HelperClass.RefreshConnectionsState()
                    Else
                        ' Same file without MyClearHistory: just the captions are refreshed, and
                        ' the history and index are kept.
                        If FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Express Then
                            FormMain.MainForm.ToolButtonStartPage.Text = Me.Caption
                            FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.FullName & " - " & "Express Edition"

                        Else
                            FormMain.MainForm.ToolButtonStartPage.Text = Me.Caption
                            FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.FullName
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Decides writability from the read-only attribute plus every explicit and inherited rule
        ''' in the file's access list, resolved to NT account names. Rules are not filtered by the
        ''' current user.
        ''' </summary>
        Private Function CanModifyFile(ByVal Filename As String) As Boolean

            Dim fInfo As New IO.FileInfo(Filename)  'converts the filename to a file object with properties
            Dim dacl As System.Security.AccessControl.AuthorizationRuleCollection = fInfo.GetAccessControl().GetAccessRules(True, True, GetType(System.Security.Principal.NTAccount))
            Dim rule As System.Security.AccessControl.FileSystemAccessRule
            Dim CanModify As Boolean = False
            Dim CanNotModify As Boolean = False

            For Each rule In dacl
                ' An Allow rule counts only when it grants every bit of Modify, so a rule granting
                ' just Write does not set CanModify.
                If (rule.AccessControlType = System.Security.AccessControl.AccessControlType.Allow) And _
                   ((rule.FileSystemRights And System.Security.AccessControl.FileSystemRights.Modify) = System.Security.AccessControl.FileSystemRights.Modify) Then
                    CanModify = True
                End If
                ' A Deny rule counts when it removes any bit of Modify; Write alone is enough.
                If (rule.AccessControlType = System.Security.AccessControl.AccessControlType.Deny) And _
                   ((rule.FileSystemRights And System.Security.AccessControl.FileSystemRights.Modify) <> 0) Then
                    CanNotModify = True
                End If
            Next

            ' Example: an Allow FullControl rule plus a Deny Write rule gives CanModify True and
            ' CanNotModify True, so the result is False. A read-only file is False regardless of
            ' its rules.
            CanModifyFile = Not (fInfo.IsReadOnly) And CanModify And Not CanNotModify

        End Function

        ''' <summary>
        ''' Runs the same save prompt as ChangeStartPage but loads no file and performs no
        ''' file-exists or same-file check. Here a No answer calls SaveControlPanel and then shows a
        ''' confirmation, rather than doing nothing.
        ''' </summary>
        Friend Shadows Sub ChangeStartPage_Moj(ByVal MyFileName As String, Optional ByVal MyClearHistory As Boolean = False, Optional showMessageForSave As Boolean = True)


            If 1 = 1 Then


                ' Whether the prompt appears depends only on the history count and the access
                ' check on MyFileName.
                If CPInternalQueries.Count > 1 Then
                    Dim messageBulder As String = ""
                    Dim result As DialogResult = DialogResult.No
                    Dim sTypeOfAccessControlPanel As String
                    Dim ErrorInfo As VirtualErrorInfoBase = Nothing
                    Dim vPrviStartCheck As Boolean
                    sTypeOfAccessControlPanel = "False"
                    vPrviStartCheck = False
                    sTypeOfAccessControlPanel = IsControlPanelReadOnly(MyFileName, ErrorInfo, sTypeOfAccessControlPanel)
                    If sTypeOfAccessControlPanel = "True" Then
                        vPrviStartCheck = True
                    Else
                        vPrviStartCheck = False
                    End If
                    If vPrviStartCheck = True Then

                        result = DialogResult.No
                    Else
                        messageBulder &= My.Resources.CubePlayerLocalization.MESSAGE_CURRENT_PANEL_CHANGED
                        messageBulder = Replace(messageBulder, "#", ItemName)
                        messageBulder = Replace(messageBulder, "+", ControlChars.NewLine)
                        If showMessageForSave Then
                            result = MessageBox.Show(messageBulder, "CubePlayer", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                        Else
                            result = DialogResult.No

                        End If
                    End If
                    Select Case result
                        Case DialogResult.Cancel
                            Exit Sub 'podaret, promeniv razmisli
                        Case DialogResult.No
                            ' A No answer, including a suppressed prompt, calls SaveControlPanel
                            ' for ItemName and then shows an information message.
                            SaveControlPanel(ItemName, False, True, Nothing, Nothing)
                            ' The message places ItemName between two localized strings, padded
                            ' with spaces and blank lines.
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00106_CPanel_Current & "     " & ControlChars.NewLine & ControlChars.NewLine & "      " & ItemName & "          " & ControlChars.NewLine & ControlChars.NewLine & " " & My.Resources.CubePlayerLocalization.Z00106_CPanel_Current_1 & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Case DialogResult.Yes
                            Dim InnerXmlFile As String = ""

                            ' A Yes answer writes the current history entry back into the user
                            ' node and saves to the current file.
                            InnerXmlFile = mvarCurrentHistory.InnerXML

                            ' Same guard as in ChangeStartPage, but with no Try here any save
                            ' error propagates to the caller.
                            If InnerXmlFile <> "" AndAlso Not mvarUserNode Is Nothing Then
                                mvarUserNode.InnerXml = InnerXmlFile

                                If TestingSave Then

                                    OnSaveDocument()
                                Else


                                    mvarDocument.Save(mvarFileName)
                                End If

                            End If
                    End Select

                End If
                ' mvarFirstPass is left True when this method ends; nothing here clears it.
                mvarFirstPass = True
            Else
                If mvarFileName.ToUpper.Equals(MyFileName.ToUpper) AndAlso MyClearHistory Then

                    mvarFirstPass = True

                    Dim ErrorInfo As VirtualErrorInfoBase
                    ErrorInfo = Nothing
                    Dim sTypeOfAccessControlPanel As String
                    Dim PromptWithDialog As Boolean
                    sTypeOfAccessControlPanel = "False"
                    PromptWithDialog = False
                    sTypeOfAccessControlPanel = IsControlPanelReadOnly(MyFileName, ErrorInfo, sTypeOfAccessControlPanel)
                    If sTypeOfAccessControlPanel = "True" Then
                        PromptWithDialog = True
                    Else
                        PromptWithDialog = False
                    End If


                    FormMain.MainForm.ToolButtonStartPage.Text = Me.Caption
                    FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.FullName

                    mvarFirstPass = False

                    CPInternalQueries.Clear()
                    RecordChanges(True)
                    mvarCurrentHistoryIndex = CPInternalQueries.Count

                    HelperClass.RefreshConnectionsState()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same prompt logic as ChangeStartPage_Moj, but the outcome is returned instead of acted
        ''' on: "0" when no prompt is reached, "1" for Yes, "2" for No (including a suppressed
        ''' prompt) and "3" for Cancel. Example: three recorded queries and an access check of
        ''' "True" return "2".
        ''' </summary>
        Friend Shadows Function ChangeStartP_Moj(ByVal MyFileName As String, Optional ByVal MyClearHistory As Boolean = False, Optional showMessageForSave As Boolean = True) As String

            ' Stays "0" when CPInternalQueries holds one entry or none.
            Dim ddanotcher As String = "0"

            If 1 = 1 Then


                If CPInternalQueries.Count > 1 Then
                    Dim messageBulder As String = ""
                    Dim result As DialogResult = DialogResult.No
                    Dim ErrorInfo As VirtualErrorInfoBase
                    ErrorInfo = Nothing
                    Dim sTypeOfAccessControlPanelASP As String
                    Dim asp As Boolean
                    sTypeOfAccessControlPanelASP = "False"
                    asp = False
                    sTypeOfAccessControlPanelASP = IsControlPanelReadOnly(MyFileName, ErrorInfo, sTypeOfAccessControlPanelASP)
                    If sTypeOfAccessControlPanelASP = "True" Then
                        asp = True
                    Else
                        asp = False
                    End If
                    If asp = True Then

                        result = DialogResult.No
                    Else
                        messageBulder &= My.Resources.CubePlayerLocalization.MESSAGE_CURRENT_PANEL_CHANGED
                        messageBulder = Replace(messageBulder, "#", ItemName)
                        messageBulder = Replace(messageBulder, "+", ControlChars.NewLine)
                        If showMessageForSave Then
                            result = MessageBox.Show(messageBulder, "CubePlayer", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                        Else
                            result = DialogResult.No

                        End If
                    End If
                    Select Case result
                        Case DialogResult.Cancel
                            ' Unlike the Sub variant, Cancel does not exit, so mvarFirstPass is
                            ' still set below and the caller decides from "3".
                            ddanotcher = "3"
                        Case DialogResult.No
                            'ne sakam da zacuvam nis';o ne rabim
                            ddanotcher = "2"
                        Case DialogResult.Yes
                            Dim InnerXmlFile As String = ""

                            InnerXmlFile = mvarCurrentHistory.InnerXML

                            If InnerXmlFile <> "" AndAlso Not mvarUserNode Is Nothing Then
                                mvarUserNode.InnerXml = InnerXmlFile

                                If TestingSave Then

                                    OnSaveDocument()
                                Else


                                    mvarDocument.Save(mvarFileName)
                                End If

                            End If

                            ' "1" is returned even when the guard skipped the write because the
                            ' history XML was empty or the user node missing.
                            ddanotcher = "1"
                    End Select

                End If
                mvarFirstPass = True


                Return ddanotcher
            Else
                If mvarFileName.ToUpper.Equals(MyFileName.ToUpper) AndAlso MyClearHistory Then

                    mvarFirstPass = True

                    Dim ErrorInfo As VirtualErrorInfoBase
                    ErrorInfo = Nothing
                    Dim sTypeOfAccessControlPanel As String
                    Dim PromptWithDialog As Boolean
                    sTypeOfAccessControlPanel = "False"
                    PromptWithDialog = False
                    sTypeOfAccessControlPanel = IsControlPanelReadOnly(MyFileName, ErrorInfo, sTypeOfAccessControlPanel)
                    If sTypeOfAccessControlPanel = "True" Then
                        PromptWithDialog = True
                    Else
                        PromptWithDialog = False
                    End If


                    FormMain.MainForm.ToolButtonStartPage.Text = Me.Caption
                    FormMain.MainForm.DCStartPage.PanelTop.PanelText = Me.FullName

                    mvarFirstPass = False

                    CPInternalQueries.Clear()
                    RecordChanges(True)
                    mvarCurrentHistoryIndex = CPInternalQueries.Count

                    HelperClass.RefreshConnectionsState()
                End If
                Return ddanotcher
            End If
        End Function




#End Region

#Region " ValidateConfiguration "

        ''' <summary>
        ''' Sets mvarIsValidDocument to True and clears it at the first missing or empty required
        ''' node, checking root, users, user, connections, workspaces and report groups in that
        ''' order. Each later section is read only if every earlier check passed.
        ''' </summary>
        Private Sub ValidateConfiguration()

            ' -------------------------------------------------------------------------------------
            Dim Node As XmlElement
            Dim NodeText As String = ""

            ' -------------------------------------------------------------------------------------
            mvarIsValidDocument = True

            If True Then

                ' Root, users and user nodes must each exist and have at least one child; an empty
                ' node counts as invalid just like a missing one.
                If (mvarRootNode Is Nothing) Then
                    mvarIsValidDocument = False
                ElseIf (mvarRootNode.ChildNodes.Count <= 0) Then
                    mvarIsValidDocument = False
                Else
                    If (mvarUsersNode Is Nothing) Then
                        mvarIsValidDocument = False
                    ElseIf (mvarUsersNode.ChildNodes.Count <= 0) Then
                        mvarIsValidDocument = False
                    Else
                        If (mvarUserNode Is Nothing) Then
                            mvarIsValidDocument = False
                        ElseIf (mvarUserNode.ChildNodes.Count <= 0) Then
                            mvarIsValidDocument = False
                        Else

                            ' Sections are cached by element name; if a name appears twice, the
                            ' last one found wins.
                            For Each Node In mvarUserNode.ChildNodes
                                Select Case Node.Name
                                    Case ELEMENT_HEADER
                                        mvarHeaderNode = Node
                                    Case ELEMENT_BODY
                                        mvarBodyNode = Node
                                    Case ELEMENT_CONNECTIONS
                                        mvarConnectionsNode = Node
                                    Case ELEMENT_WORKSPACES
                                        mvarWorkspacesNode = Node
                                    Case ELEMENT_REPORT_GROUPS
                                        mvarReportGroupsNode = Node
                                End Select
                            Next

                            ' Only the header and body handling is inside this Try; errors from
                            ' the connections, workspaces and report groups stages are not caught
                            ' here.
                            Try
                                'HEADER & BODY Node'
                                Dim Created As Boolean = False

                                ' A missing header is created with an empty CDATA child and
                                ' appended to the user node, and Created marks that the file needs
                                ' saving once both sections have been handled.
                                If mvarHeaderNode Is Nothing Then
                                    mvarHeaderNode = mvarDocument.CreateElement(ELEMENT_HEADER)
                                    mvarUserNode.AppendChild(mvarHeaderNode)

                                    Dim data As XmlCDataSection = mvarDocument.CreateCDataSection("")
                                    mvarHeaderNode.AppendChild(data)

                                    Created = True
                                Else

                                    NodeText = ""
                                    If Not mvarHeaderNode.ChildNodes Is Nothing Then
                                        If mvarHeaderNode.ChildNodes.Count > 0 Then
                                            ' Only the first child is read, and only when its
                                            ' exact type is XmlCDataSection; a plain text child
                                            ' leaves NodeText empty.
                                            If (mvarHeaderNode.ChildNodes(0).GetType() Is GetType(XmlCDataSection)) Then
                                                NodeText = (CType(mvarHeaderNode.ChildNodes(0), XmlCDataSection)).Value
                                            End If
                                        End If
                                    End If

                                    ' Non-empty header text is parsed into the top panel; empty
                                    ' text leaves the panel as it is.
                                    If NodeText <> "" Then
                                        FormMain.MainForm.DCStartPage.PanelTop.ParseString(NodeText)
                                    End If

                                End If

                                ' The body section follows the same create-or-read pattern,
                                ' feeding the main panel instead of the top panel.
                                If mvarBodyNode Is Nothing Then
                                    mvarBodyNode = mvarDocument.CreateElement(ELEMENT_BODY)
                                    mvarUserNode.AppendChild(mvarBodyNode)

                                    Dim data As XmlCDataSection = mvarDocument.CreateCDataSection("")
                                    mvarBodyNode.AppendChild(data)

                                    Created = True
                                Else

                                    NodeText = ""
                                    If Not mvarBodyNode.ChildNodes Is Nothing Then
                                        If mvarBodyNode.ChildNodes.Count > 0 Then
                                            If (mvarBodyNode.ChildNodes(0).GetType() Is GetType(XmlCDataSection)) Then
                                                NodeText = (CType(mvarBodyNode.ChildNodes(0), XmlCDataSection)).Value
                                            End If
                                        End If
                                    End If

                                    If NodeText <> "" Then
                                        FormMain.MainForm.DCStartPage.MainPanel.ParseString(NodeText)
                                    End If

                                End If

                                ' A single save covers both created sections, using the same
                                ' TestingSave choice as the other save paths.
                                If Created Then
                                    If TestingSave Then

                                        OnSaveDocument()
                                    Else

                                        mvarDocument.Save(mvarFileName)
                                    End If

                                End If
                            Catch ex As Exception
                                ' A failure here is shown as a warning and validation carries on
                                ' with the connections section.
                                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            End Try

                            'CONNECTIONS Node'
                            If mvarConnectionsNode Is Nothing Then
                                ' A missing or empty connections section marks the document
                                ' invalid, and the workspaces and report groups nested below are
                                ' then not read.
                                mvarIsValidDocument = False
                            ElseIf mvarConnectionsNode.ChildNodes.Count <= 0 Then
                                mvarIsValidDocument = False
                            Else
                                For Each Node In mvarConnectionsNode.ChildNodes
                                    Select Case Node.Name
                                        ' DisplayName sets the default connection's caption and
                                        ' Property is parsed into it; both are skipped when the
                                        ' text is empty or SNDefaultConnection is Nothing.
                                        Case "DisplayName"

                                            NodeText = ""
                                            If Not Node.ChildNodes Is Nothing Then
                                                If Node.ChildNodes.Count > 0 Then
                                                    If (Node.ChildNodes(0).GetType() Is GetType(XmlCDataSection)) Then
                                                        Dim data As XmlCDataSection = CType(Node.ChildNodes(0), XmlCDataSection)
                                                        NodeText = data.Value
                                                    End If
                                                End If
                                            End If

                                            If NodeText <> "" Then
                                                If Not mvarFormStartPage.SNDefaultConnection Is Nothing Then
                                                    mvarFormStartPage.SNDefaultConnection.Caption = NodeText
                                                End If
                                            End If

                                        Case "Property"

                                            NodeText = ""
                                            If Not Node.ChildNodes Is Nothing Then
                                                If Node.ChildNodes.Count > 0 Then
                                                    If (Node.ChildNodes(0).GetType() Is GetType(XmlCDataSection)) Then
                                                        Dim data As XmlCDataSection = CType(Node.ChildNodes(0), XmlCDataSection)
                                                        NodeText = data.Value
                                                    End If
                                                End If
                                            End If

                                            If NodeText <> "" Then
                                                If Not mvarFormStartPage.SNDefaultConnection Is Nothing Then
                                                    mvarFormStartPage.SNDefaultConnection.ParseString(NodeText)
                                                End If
                                            End If

                                        ' A connection element is passed to AddConnection only if
                                        ' it has children; an empty one is skipped without
                                        ' affecting validity.
                                        Case ELEMENT_CONNECTION
                                            If Not Node.ChildNodes Is Nothing AndAlso Node.ChildNodes.Count > 0 Then
                                                AddConnection(Node)
                                            End If

                                    End Select
                                Next

                                'WORKSPACES Node'
                                If mvarWorkspacesNode Is Nothing Then
                                    ' A missing or empty workspaces section marks the document
                                    ' invalid and stops before the report groups.
                                    mvarIsValidDocument = False
                                ElseIf mvarWorkspacesNode.ChildNodes.Count <= 0 Then
                                    mvarIsValidDocument = False
                                Else
                                    ' Workspaces are handled like connections: DisplayName and
                                    ' Property configure SNDefaultWorkspace, and non-empty
                                    ' workspace elements go to AddWorkSpace.
                                    For Each Node In mvarWorkspacesNode.ChildNodes
                                        Select Case Node.Name
                                            Case "DisplayName"
                                                NodeText = ""
                                                If Not Node.ChildNodes Is Nothing Then
                                                    If Node.ChildNodes.Count > 0 Then
                                                        If (Node.ChildNodes(0).GetType() Is GetType(XmlCDataSection)) Then
                                                            Dim data As XmlCDataSection = CType(Node.ChildNodes(0), XmlCDataSection)
                                                            NodeText = data.Value
                                                        End If
                                                    End If
                                                End If

                                                If NodeText <> "" Then
                                                    If Not mvarFormStartPage.SNDefaultWorkspace Is Nothing Then
                                                        mvarFormStartPage.SNDefaultWorkspace.Caption = NodeText
                                                    End If
                                                End If

                                            Case "Property"
                                                NodeText = ""
                                                If Not Node.ChildNodes Is Nothing Then
                                                    If Node.ChildNodes.Count > 0 Then
                                                        If (Node.ChildNodes(0).GetType() Is GetType(XmlCDataSection)) Then
                                                            Dim data As XmlCDataSection = CType(Node.ChildNodes(0), XmlCDataSection)
                                                            NodeText = data.Value
                                                        End If
                                                    End If
                                                End If

                                                If NodeText <> "" Then
                                                    If Not mvarFormStartPage.SNDefaultWorkspace Is Nothing Then
                                                        mvarFormStartPage.SNDefaultWorkspace.ParseString(NodeText)
                                                    End If
                                                End If

                                            Case ELEMENT_WORKSPACE
                                                If Not Node.ChildNodes Is Nothing Then
                                                    If Node.ChildNodes.Count > 0 Then
                                                        AddWorkSpace(Node)
                                                    End If
                                                End If
                                        End Select
                                    Next

                                    'REPORTGROUPS Node'
                                    If mvarReportGroupsNode Is Nothing Then
                                        mvarIsValidDocument = False
                                    ElseIf mvarReportGroupsNode.ChildNodes.Count <= 0 Then
                                        mvarIsValidDocument = False
                                    Else

                                        ' The index is 1-based and counts only report-group
                                        ' elements, e.g. children [Other, ReportGroup,
                                        ' ReportGroup] are added with indices 1 and 2.
                                        Dim ReportGroupIndex As Int32 = 0

                                        For Each Node In mvarReportGroupsNode.ChildNodes
                                            If Node.Name.Equals(ELEMENT_REPORT_GROUP) Then
                                                ReportGroupIndex += 1
                                                AddReportGroup(Node, ReportGroupIndex)
                                            End If
                                        Next
                                        ' The start page form is refreshed only here, that is,
                                        ' only when every required section was present and
                                        ' non-empty.
                                        mvarFormStartPage.Refresh()
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' An invalid document is dropped and the configuration file is recreated; when
            ' mvarDocument is already Nothing, nothing is recreated.
            If Not mvarIsValidDocument Then
                If Not mvarDocument Is Nothing Then
                    mvarDocument = Nothing
                    CreateStartPageConfigurationFile()
                End If
            End If

            ' -------------------------------------------------------------------------------------

        End Sub

#End Region

    End Class

End Namespace
