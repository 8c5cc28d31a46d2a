' Builds the CubePlayer start page from an XML configuration file and checks the file's User
' sections against the user and account names from the form's SolutionClient. It also keeps an
' undo history of the user section. Each constructor loads a configuration (the default one or a
' named file), validates it, then records the user node's inner XML as the first history entry;
' RecordChanges appends later entries. MoveFirst, MovePrevious, MoveNext and MoveLast write a
' chosen entry back into the user node, save, clear the page and reread it from mvarFileName,
' while UpdateHistoryMenus keeps the main form's Edit menu items in step. Once more than one entry
' exists, SaveStartPage either keeps the edits or restores the first entry, depending on the
' user's answer and on whether the panel is read-only. The style constants give the look of the
' header, the body and the connection, workspace and report tiles as Key:Value pairs.
Imports System.Xml
Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Common.Licensing
Imports GarroTix.Utility

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class StartPage

        '
        'constants
        '
        Private Const REGISTERED_SUPERNODES_CONFIGURATION_FILENAME As String = "RegisteredSuperNodes.spm-cfg"

        ''' <summary>
        ''' Each style is a run of Key:Value pairs, each ending in a semicolon, and colours are
        ''' given as plain integer values; the header is the only style using Trebuchet MS at 14
        ''' points.
        ''' </summary>
        Friend Const CP_HEADER_STYLE As String = _
            "FontFamily:Trebuchet MS;" + _
            "FontSize:14;" + _
            "FontStyle:Bold;" + _
            "GraphicsUnit:Point;BackColor1:8738874;BackColor2:16777215;ForeColor:16446705;GradientMode:None;"

        ''' <summary>
        ''' The body style sets only the background gradient and the SuperNodeSize key, with no font
        ''' or foreground colour, and its two BackColor values are equal.
        ''' </summary>
        Friend Const CP_BODY_STYLE As String = _
            "BackColor1:16777215;" + _
            "BackColor2:16777215;" + _
            "GradientMode:Vertical;" + _
            "SuperNodeSize:NodeSizeMedium;"


        ''' <summary>
        ''' The connection group and connection styles use the same pair of background colours with
        ''' BackColor1 and BackColor2 swapped; the workspace pair and the report pair below follow
        ''' the same pattern.
        ''' </summary>
        Friend Const CP_CONNECTION_GROUP_STYLE As String = _
            "FontFamily:Tahoma;" + _
            "FontSize:8;" + _
            "FontStyle:Bold;" + _
            "GraphicsUnit:Point;BackColor1:11367243;BackColor2:12949368;ForeColor:16777215;BorderColor:16777215;GradientMode:Vertical;"


        Friend Const CP_CONNECTION_STYLE As String = _
            "FontFamily:Tahoma;" + _
            "FontSize:8;" + _
            "FontStyle:Bold;" + _
            "GraphicsUnit:Point;BackColor1:12949368;BackColor2:11367243;ForeColor:16777215;BorderColor:16777215;GradientMode:Vertical;"


        Friend Const CP_WORKSPACE_GROUP_STYLE As String = _
            "FontFamily:Tahoma;" + _
            "FontSize:8;" + _
            "FontStyle:Bold;" + _
            "GraphicsUnit:Point;BackColor1:16767948;BackColor2:16777215;ForeColor:10485760;BorderColor:16777215;GradientMode:Vertical;"

        Friend Const CP_WORKSPACE_STYLE As String = _
            "FontFamily:Tahoma;" + _
            "FontSize:8;" + _
            "FontStyle:Bold;" + _
            "GraphicsUnit:Point;BackColor1:16777215;BackColor2:16767948;ForeColor:10485760;BorderColor:16777215;GradientMode:Vertical;"


        ''' <summary>
        ''' The report group and report styles use the header's BackColor1 value as their ForeColor.
        ''' </summary>
        Friend Const CP_REPORT_GROUP_STYLE As String = _
             "FontFamily:Tahoma;" + _
             "FontSize:8;" + _
             "FontStyle:Bold;" + _
             "GraphicsUnit:Point;BackColor1:16766660;BackColor2:16771293;ForeColor:8738874;BorderColor:16777215;GradientMode:Vertical;"


        Friend Const CP_REPORT_STYLE As String = _
             "FontFamily:Tahoma;" + _
             "FontSize:8;" + _
             "FontStyle:Bold;" + _
             "GraphicsUnit:Point;BackColor1:16771293;BackColor2:16766660;ForeColor:8738874;BorderColor:16777215;GradientMode:Vertical;"

        '
        'internal variables
        '
        Private mvarFormStartPage As FormStartPage
        ''' <summary>
        ''' Every constructor copies these names from the form's SolutionClient before anything is
        ''' loaded; the user and account names are the ones matched, ignoring case, against the
        ''' attributes of each User element.
        ''' </summary>
        Private mvarMachineName As String
        Private mvarUserName As String
        Private mvarAccountName As String
        Private mvarDomainName As String

        ''' <summary>
        ''' Path of the configuration currently shown; MoveTo and the failure branches of the
        ''' initialise methods reread the page from it.
        ''' </summary>
        Private mvarFileName As String

        ''' <summary>
        ''' Parsed configuration; each call of the file-name overload of ReadStartPageConfiguration
        ''' sets it to Nothing first, so Username and AccountName return empty strings until a
        ''' document is loaded again.
        ''' </summary>
        Private mvarDocument As CubePlayerXmlDocument

        Private mvarRootNode As XmlNode
        Private mvarUsersNode As XmlNode
        ''' <summary>
        ''' Source and target of the undo history: RecordChanges snapshots its InnerXml and MoveTo
        ''' writes an entry back into it, and both do nothing while it is Nothing.
        ''' </summary>
        Private mvarUserNode As XmlNode
        Private mvarConnectionsNode As XmlElement
        Private mvarWorkspacesNode As XmlElement
        Private mvarReportGroupsNode As XmlElement
        Private mvarHeaderNode As XmlElement
        Private mvarBodyNode As XmlElement

        '
        'elements
        '
        Private Const ELEMENT_CONNECTIONS As String = "Connections"
        Private Const ELEMENT_CONNECTION As String = "Connection"

        Private Const ELEMENT_WORKSPACES As String = "Workspaces"
        Private Const ELEMENT_WORKSPACE As String = "Workspace"

        Private Const ELEMENT_REPORT_GROUPS As String = "ReportGroups"
        Private Const ELEMENT_REPORT_GROUP As String = "ReportGroup"
        Private Const ELEMENT_REPORTS As String = "Reports"
        Private Const ELEMENT_REPORT As String = "Report"
        Private Const ELEMENT_REPORT_TYPE As String = "ReportType"
        Private Const ELEMENT_REPORT_LOCATION As String = "ReportLocation"

        Private Const ELEMENT_HEADER As String = "Header"
        Private Const ELEMENT_BODY As String = "Body"

        Private mvarIsValidDocument As Boolean

        Private IsMasterCatalof As Boolean = False

        Private mvarIsReadOnlyPanel As Boolean = False
        Private mvarIsInitialized As Boolean = False
        ''' <summary>
        ''' Read-only decision cached as text, holding "True", "False", or an empty string while
        ''' undecided; IsControlPanelReadOnly returns it unchanged once it holds either word in any
        ''' letter case.
        ''' </summary>
        Private strIsReadOnlyPanel_str As String = ""

        ''' <summary>
        ''' Chooses how the undo, discard and failure paths persist the document: True routes saves
        ''' through OnSaveDocument, and False writes mvarDocument straight to mvarFileName.
        ''' </summary>
        Public TestingSave As Boolean = True

        Private mvarHistories As ControlPanelHistories

        ''' <summary>
        ''' True only while a constructor runs its first load; each constructor sets it back to
        ''' False before recording history.
        ''' </summary>
        Private mvarFirstPass As Boolean
        ''' <summary>
        ''' 1-based position of the current history entry; it is 0 until the first entry is recorded
        ''' and equals the entry count right after each recording.
        ''' </summary>
        Private mvarCurrentHistoryIndex As Integer = 0
        Private mvarCurrentHistory As ControlPanelHistory

        ''' <summary>
        ''' Kind of report a tile opens; saved and read back by name in ReportType.
        ''' </summary>
        Public Enum ReportType
            Unknown
            RDL
            DynamicDocument
            DashBoard
            StaticReport
            RemoteFilesQuery
            ExistingFilesQuery
            LocalRepositoryFilesQuery
            MasterCatalogFilesQuery
        End Enum

        ''' <summary>
        ''' Short name shown on the start page button: the same value as ItemName.
        ''' </summary>
        Public ReadOnly Property Caption() As String
            Get
                Return ItemName
            End Get
        End Property

        ''' <summary>
        ''' Undo history of the user section; entry 0 is the state the page was loaded with.
        ''' </summary>
        Friend ReadOnly Property CPInternalQueries() As ControlPanelHistories
            Get
                ' The list is created on first use, so Count reads 0 before anything has been
                ' recorded instead of the property returning Nothing.
                If mvarHistories Is Nothing Then mvarHistories = New ControlPanelHistories
                Return mvarHistories
            End Get
        End Property

        ''' <summary>
        ''' Records the user section as the newest history entry, dropping the entries after the
        ''' current one. Nothing is recorded when MyRecordChange is False or no user node is loaded.
        ''' </summary>
        Friend Sub RecordChanges(ByVal MyRecordChange As Boolean)
            If Not MyRecordChange OrElse mvarUserNode Is Nothing Then Exit Sub
            ' Drops the redo tail before appending but always keeps at least one entry. For
            ' example, with 5 entries and the index at 3 after two undos, entries 5 and 4 are
            ' removed and the new snapshot becomes entry 4.
            Do While mvarCurrentHistoryIndex < CPInternalQueries.Count AndAlso CPInternalQueries.Count > 1
                CPInternalQueries.RemoveAt(CPInternalQueries.Count - 1)
            Loop
            ' InnerXml yields a string, so the entry is a text copy that later edits to the node
            ' do not change.
            mvarCurrentHistory = New ControlPanelHistory(mvarUserNode.InnerXml)
            ' The entry's Index is set to its 1-based position only when Add returns a
            ' non-negative value; the current index below moves to the newest entry either way.
            If CPInternalQueries.Add(mvarCurrentHistory) >= 0 Then mvarCurrentHistory.Index = CPInternalQueries.Count
            mvarCurrentHistoryIndex = CPInternalQueries.Count
            UpdateHistoryMenus()
        End Sub

        Friend Sub UpdateHistoryMenus()
            ' With no entries the menus are left as they are. Going back needs an entry before the
            ' current one and going forward needs one after it; with 3 entries and the index at 3,
            ' First and Undo are enabled and Redo and Last are disabled.
            If CPInternalQueries.Count > 0 Then
                FormMain.MainForm.MenuEditGotoFirst.Enabled = mvarCurrentHistoryIndex > 1
                FormMain.MainForm.MenuEditUndo.Enabled = mvarCurrentHistoryIndex > 1
                FormMain.MainForm.MenuEditRedo.Enabled = mvarCurrentHistoryIndex < CPInternalQueries.Count
                FormMain.MainForm.MenuEditGotoLast.Enabled = mvarCurrentHistoryIndex < CPInternalQueries.Count
            End If
        End Sub

        ''' <summary>
        ''' The four moves only compute a target index; MoveTo rejects anything outside 1 to Count,
        ''' so MovePrevious on the first entry and MoveNext on the last do nothing.
        ''' </summary>
        Friend Sub MoveFirst()
            MoveTo(1)
        End Sub

        Friend Sub MovePrevious()
            MoveTo(mvarCurrentHistoryIndex - 1)
        End Sub

        Friend Sub MoveNext()
            MoveTo(mvarCurrentHistoryIndex + 1)
        End Sub

        Friend Sub MoveLast()
            MoveTo(CPInternalQueries.Count)
        End Sub

        ''' <summary>
        ''' Puts history entry MyIndex (1-based) back into the user section, saves and reloads the page.
        ''' </summary>
        Private Sub MoveTo(ByVal MyIndex As Integer)
            If MyIndex < 1 OrElse MyIndex > CPInternalQueries.Count OrElse mvarUserNode Is Nothing Then Exit Sub
            mvarCurrentHistoryIndex = MyIndex
            ' Converts the 1-based history position to the list's 0-based index.
            mvarCurrentHistory = CPInternalQueries(MyIndex - 1)
            ' The entry is written back and saved, and only then is the page cleared and reread
            ' from mvarFileName, so the rebuilt page shows the restored user section; MoveTo
            ' itself calls no RecordChanges, so moving adds no entries.
            mvarUserNode.InnerXml = mvarCurrentHistory.InnerXML
            OnSaveDocument()
            ClearPage()
            ReadStartPageConfiguration(mvarFileName)
            ValidateConfiguration()
            UpdateHistoryMenus()
        End Sub

        Public ReadOnly Property Username() As String
            Get
                Dim strUserName As String = ""
                Try
                    ' Reads the first User element under Root/Users, which need not belong to the
                    ' current user; if the document, the element or its name attribute is missing,
                    ' the exception goes to Ostalo.E and an empty string is returned.
                    Dim UserNode As XmlNode = mvarDocument.SelectSingleNode("//Root/Users/User")
                    strUserName = UserNode.Attributes("name").InnerText
                Catch ex As Exception
                    Ostalo.E(ex)
                End Try
                Return strUserName
            End Get
        End Property

        Public ReadOnly Property AccountName() As String
            Get
                Dim strAccountName As String = ""
                Try
                    ' Same lookup as Username, reading the account attribute instead.
                    Dim UserNode As XmlNode = mvarDocument.SelectSingleNode("//Root/Users/User")
                    strAccountName = UserNode.Attributes("account").InnerText
                Catch ex As Exception
                    Ostalo.E(ex)
                End Try
                Return strAccountName
            End Get
        End Property

        Public Sub New(ByRef MyFormStartPage As FormStartPage)

            mvarFormStartPage = MyFormStartPage

            mvarMachineName = MyFormStartPage.SolutionClient.MachineName
            mvarUserName = MyFormStartPage.SolutionClient.UserName
            mvarDomainName = MyFormStartPage.SolutionClient.DomainName
            mvarAccountName = MyFormStartPage.SolutionClient.AccountName

            mvarFirstPass = True

            ' Loads the default configuration; mvarFirstPass stays True across this load and the
            ' report save below.
            ReadStartPageConfiguration()
            ValidateConfiguration()
            ' The report groups are written once as the page shows them (a new default page holds
            ' empty ones), so a later save of an unchanged page records no change to ask about.
            If mvarDocument IsNot Nothing Then SaveReport(False)

            mvarFirstPass = False

            ' Records the loaded user section as the first history entry, the state SaveStartPage
            ' restores when changes are discarded.
            RecordChanges(True)

            ' RecordChanges already sets the index when it records; this line also covers a load
            ' with no user node, where the index becomes the current count.
            mvarCurrentHistoryIndex = Me.CPInternalQueries.Count

        End Sub

        Public Sub New(ByRef MyFormStartPage As FormStartPage, ByVal MyFileName As String)

            mvarFormStartPage = MyFormStartPage

            mvarMachineName = MyFormStartPage.SolutionClient.MachineName
            mvarUserName = MyFormStartPage.SolutionClient.UserName
            mvarDomainName = MyFormStartPage.SolutionClient.DomainName
            mvarAccountName = MyFormStartPage.SolutionClient.AccountName

            mvarFirstPass = True
            ' MyFireEvent is False, so a file that fails the user check shows no dialogs and the
            ' page falls back to the default configuration.
            InitialiseDocument(MyFileName, False)

            mvarFirstPass = False

            RecordChanges(True)

            mvarCurrentHistoryIndex = Me.CPInternalQueries.Count

        End Sub


        Public Sub New(ByRef MyFormStartPage As FormStartPage, ByVal MyFileName As String, ByVal Kiki As String)

            mvarFormStartPage = MyFormStartPage

            mvarMachineName = MyFormStartPage.SolutionClient.MachineName
            mvarUserName = MyFormStartPage.SolutionClient.UserName
            mvarDomainName = MyFormStartPage.SolutionClient.DomainName
            mvarAccountName = MyFormStartPage.SolutionClient.AccountName

            mvarFirstPass = True

            MyFileName = "Pero11"
            ' The default configuration is loaded and recorded first, so it becomes history entry
            ' 1.
            ReadStartPageConfiguration()
            ValidateConfiguration()

            mvarFirstPass = False

            RecordChanges(True)

            mvarCurrentHistoryIndex = Me.CPInternalQueries.Count


            MyFileName = "Pero1"

            ' InitialiseDocument_Moj then tries the file named Pero1 without dialogs, and the
            ' second RecordChanges appends its user section as a further entry that undo can step
            ' back from.
            InitialiseDocument_Moj(MyFileName, False)

            mvarFirstPass = False

            RecordChanges(True)

            mvarCurrentHistoryIndex = Me.CPInternalQueries.Count


        End Sub

        ''' <summary>
        ''' Setting this to "True" or "False" makes IsControlPanelReadOnly return that value without
        ''' checking the file.
        ''' </summary>
        Public Property IsReadOnlyPanel_str() As String
            Get
                Return strIsReadOnlyPanel_str
            End Get
            Set(ByVal value As String)
                strIsReadOnlyPanel_str = value
            End Set
        End Property

        Public Property IsReadOnlyPanel() As Boolean
            Get
                Return mvarIsReadOnlyPanel
            End Get
            Set(ByVal value As Boolean)
                mvarIsReadOnlyPanel = value
            End Set
        End Property

        Public Property IsInitialized() As Boolean
            Get
                Return mvarIsInitialized
            End Get
            Set(ByVal value As Boolean)
                mvarIsInitialized = value
            End Set
        End Property

        ''' <summary>
        ''' Loads MyFilename when its Users section passes the user check and otherwise falls back,
        ''' with MyFireEvent choosing between asking the user and silently loading the default
        ''' configuration. A file counts as valid when it has at least one User element whose first
        ''' two attributes are named name and account, whether or not that element belongs to the
        ''' current user.
        ''' </summary>
        Private Sub InitialiseDocument(ByVal MyFilename As String, Optional ByVal MyFireEvent As Boolean = False)

            Dim strError As String
            Dim CPXMLContentString As String

            Dim strUserXmlSnathotCheck As String = ""
            Dim IsCurrentUserReadOnly As Boolean

            Dim MyCubePlayerXmlDocument As CubePlayerXmlDocument
            Dim MyErrorInfo As VirtualErrorInfoBase
            Dim XmlNodeLista As System.Xml.XmlNodeList

            Dim ReadOnlyUserNode As XmlNode
            Dim UserNode As XmlNode
            Dim ParentOfUserNode As XmlNode

            Dim bIsValid As Boolean

            Try

                bIsValid = False
                IsCurrentUserReadOnly = False

                ' A readable, non-empty file goes on to the XML check below; a read error or empty
                ' content jumps straight to CheckIsValid with bIsValid False, which leads to the
                ' failure handling.
                If System.IO.File.Exists(MyFilename) = True Then
                    MyErrorInfo = Nothing

                    CPXMLContentString = ReadFile(MyFilename, MyErrorInfo)

                    If MyErrorInfo Is Nothing AndAlso CPXMLContentString <> "" Then
                        bIsValid = True
                    Else
                        GoTo CheckIsValid
                    End If

                End If

                ' Validity is decided only by the User scan, so the flag set by the read above is
                ' reset here. When the file does not exist, execution still reaches Load, and any
                ' exception raised from there on is swallowed by the empty Catch, so the fallback
                ' at the end runs.
                bIsValid = False
                UserNode = Nothing

                'provjerava da li u read only-u user section postoji 
                MyCubePlayerXmlDocument = New CubePlayerXmlDocument()
                ' With no resolver, external resources referenced by the XML are not fetched while
                ' loading.
                MyCubePlayerXmlDocument.XmlResolver = Nothing
                MyCubePlayerXmlDocument.Load(MyFilename)

                XmlNodeLista = MyCubePlayerXmlDocument.GetElementsByTagName("Root")


                If XmlNodeLista.Count > 0 Then
                    ReadOnlyUserNode = XmlNodeLista.Item(0) 'prvo njegovo root dijete s imenima: Users, Connections, Workspaces, ReportGroup
                    If ReadOnlyUserNode.Name = "Root" Then
                        If Not ReadOnlyUserNode.ChildNodes Is Nothing Then
                            If ReadOnlyUserNode.ChildNodes.Count > 0 Then

                                ' Only the first child of Root is searched for User elements, so
                                ' the Users element has to come before the other sections.
                                ParentOfUserNode = ReadOnlyUserNode.ChildNodes(0)

                                If Not ParentOfUserNode.ChildNodes Is Nothing Then
                                    If ParentOfUserNode.ChildNodes.Count > 0 Then

                                        ' For Each assigns each child to the outer UserNode
                                        ' variable, so after an Exit For it still refers to the
                                        ' matched User element that the test at CheckIsValid
                                        ' relies on.
                                        For Each UserNode In ParentOfUserNode.ChildNodes
                                            If UserNode.Name.Equals("User") = True Then
                                                If UserNode.Attributes.Count > 0 Then
                                                    ' Attributes are matched by position: the first must
                                                    ' be named name and the second account.
                                                    If UserNode.Attributes(0).Name.Equals("name") = True AndAlso UserNode.Attributes(1).Name.Equals("account") = True Then

                                                        ' Keeps the inner XML of the last User element
                                                        ' checked; the Yes branch of the dialog below writes
                                                        ' it into the current user node.
                                                        strUserXmlSnathotCheck = UserNode.InnerXml

                                                        ' A case-insensitive match on both name and account
                                                        ' stops the scan; any other well-formed User element
                                                        ' marks the panel read-only but still counts as
                                                        ' valid. The flag is never reset, so with User
                                                        ' elements for A and then B and the current user B,
                                                        ' the scan stops at B with the flag already True.
                                                        If UserNode.Attributes(0).Value.ToUpper.Equals(mvarUserName.ToUpper) = True AndAlso UserNode.Attributes(1).Value.ToUpper.Equals(mvarAccountName.ToUpper) = True Then
                                                            bIsValid = True
                                                            Exit For
                                                        Else
                                                            IsCurrentUserReadOnly = True
                                                            bIsValid = True
                                                        End If

                                                    End If
                                                End If
                                            End If
                                        Next

                                        ' The read-only decision is cached only when the Users
                                        ' element has children; IsControlPanelReadOnly then
                                        ' returns it without rereading the file.
                                        If IsCurrentUserReadOnly = True Then
                                            IsReadOnlyPanel_str = "True"
                                        Else
                                            IsReadOnlyPanel_str = "False"
                                        End If

                                    End If
                                End If

                            End If
                        End If
                    End If
                End If

CheckIsValid:

                If bIsValid = True Then
                    ' A matching user and a read-only one both load the page; read-only status is
                    ' recorded only in IsReadOnlyPanel_str.
                    If Not UserNode Is Nothing Then
                        ClearPage()

                        ' The content read at the top is parsed directly. Within this method
                        ' mvarFileName changes only on this success path, so the failure branches
                        ' below still see the previously loaded file.
                        If MyErrorInfo Is Nothing AndAlso CPXMLContentString <> "" Then
                            mvarFileName = MyFilename
                            ReadStartPageXML(CPXMLContentString)
                        Else
                            CreateStartPageConfigurationFile()
                        End If

                        ValidateConfiguration()

                        ' CPConfiguration.ControlPanel is the path that IsControlPanelReadOnly and
                        ' SaveStartPage later read.
                        FormMain.MainForm.CPConfiguration.ControlPanel = MyFilename
                        Exit Sub

                    End If

                End If

            Catch ex As Exception


            End Try

            ' Failure handling: with MyFireEvent the user sees an error naming mvarUserName, then
            ' a Yes/No question.
            If MyFireEvent = True Then


                strError = My.Resources.CubePlayerLocalization.Z00149_CP_IS_NOT_VALID & vbCrLf
                strError = strError & My.Resources.CubePlayerLocalization.Z00149_BECAUSE & " : " & mvarUserName

                MessageBox.Show(strError, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

                strError = My.Resources.CubePlayerLocalization.Z00149_THIS_OPERATION & vbCrLf
                strError = strError & My.Resources.CubePlayerLocalization.Z00149_WILL_LOAD & "." & vbCrLf
                strError = strError & My.Resources.CubePlayerLocalization.Z00149_CONTINUE & "?"

                Dim result As DialogResult
                result = MessageBox.Show(strError, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                Select Case result
                    Case DialogResult.Yes


                        ' Yes copies the last User section seen in the rejected file into the
                        ' current user node, saves it and reloads the previous file; this needs a
                        ' current file that still exists.
                        If mvarFileName <> "" AndAlso System.IO.File.Exists(mvarFileName) = True Then

                            mvarUserNode.InnerXml = strUserXmlSnathotCheck

                            If TestingSave = True Then
                                OnSaveDocument()
                            Else
                                mvarDocument.Save(mvarFileName)
                            End If

                            ' ControlPanel is emptied while the page is rebuilt and set back to
                            ' the file afterwards.
                            FormMain.MainForm.CPConfiguration.ControlPanel = ""
                            ClearPage()

                            ReadStartPageConfiguration(mvarFileName)
                            ValidateConfiguration()
                            FormMain.MainForm.CPConfiguration.ControlPanel = mvarFileName
                            Exit Sub

                        End If

                    Case DialogResult.No

                        ' No reloads the previous file unchanged.
                        If mvarFileName <> "" AndAlso System.IO.File.Exists(mvarFileName) = True Then

                            FormMain.MainForm.CPConfiguration.ControlPanel = ""

                            ClearPage()
                            ReadStartPageConfiguration(mvarFileName)
                            ValidateConfiguration()

                            FormMain.MainForm.CPConfiguration.ControlPanel = mvarFileName
                            Exit Sub

                        End If
                End Select

            End If

            ' Reached when MyFireEvent is False, or when no current file exists after either
            ' answer: the panel path is cleared and the default configuration is loaded.
            FormMain.MainForm.CPConfiguration.ControlPanel = ""

            ReadStartPageConfiguration()
            ValidateConfiguration()

        End Sub

        ''' <summary>
        ''' Works like InitialiseDocument, with these differences. On success it rereads MyFilename
        ''' through ReadStartPageConfiguration and passes it to SaveControlPanel. It does not set
        ''' IsReadOnlyPanel_str itself. Before the XML check it calls
        ''' CreateStartPageConfigurationFile_Moj with the fixed name Pero1.
        ''' </summary>
        Private Sub InitialiseDocument_Moj(ByVal MyFilename As String, Optional ByVal MyFireEvent As Boolean = False)

            Dim strUserXmlSnathotCheck As String = ""
            Dim IsCurrentUserReadOnly As Boolean

            Dim MyCubePlayerXmlDocument As CubePlayerXmlDocument
            Dim MyErrorInfo As VirtualErrorInfoBase
            Dim XmlNodeLista As System.Xml.XmlNodeList

            Dim ReadOnlyUserNode As XmlNode
            Dim UserNode As XmlNode
            Dim ParentOfUserNode As XmlNode

            Dim bIsValid As Boolean


            Try

                bIsValid = False
                IsCurrentUserReadOnly = False

                If System.IO.File.Exists(MyFilename) = True Then

                    Dim CPXMLContentString As String
                    MyErrorInfo = Nothing

                    CPXMLContentString = ReadFile(MyFilename, MyErrorInfo)

                    ' As in InitialiseDocument, a read error or empty content skips the User scan
                    ' and ends in the failure handling.
                    If MyErrorInfo Is Nothing AndAlso CPXMLContentString <> "" Then
                        bIsValid = True
                    Else
                        GoTo CheckIsValid
                    End If

                End If

                bIsValid = False

                ' Reached only when the file is missing or was read without error, because a
                ' failed read jumps past this call.
                CreateStartPageConfigurationFile_Moj("Pero1")

                UserNode = Nothing

                'provjerava da li u read only-u user section postoji 
                MyCubePlayerXmlDocument = New CubePlayerXmlDocument()
                MyCubePlayerXmlDocument.XmlResolver = Nothing
                MyCubePlayerXmlDocument.Load(MyFilename)

                XmlNodeLista = MyCubePlayerXmlDocument.GetElementsByTagName("Root")


                If XmlNodeLista.Count > 0 Then
                    ReadOnlyUserNode = XmlNodeLista.Item(0) 'prvo njegovo root dijete s imenima: Users, Connections, Workspaces, ReportGroup
                    If ReadOnlyUserNode.Name = "Root" Then
                        If Not ReadOnlyUserNode.ChildNodes Is Nothing Then
                            If ReadOnlyUserNode.ChildNodes.Count > 0 Then

                                ParentOfUserNode = ReadOnlyUserNode.ChildNodes(0)

                                If Not ParentOfUserNode.ChildNodes Is Nothing Then
                                    If ParentOfUserNode.ChildNodes.Count > 0 Then

                                        For Each UserNode In ParentOfUserNode.ChildNodes
                                            If UserNode.Name.Equals("User") = True Then
                                                If UserNode.Attributes.Count > 0 Then
                                                    If UserNode.Attributes(0).Name.Equals("name") = True AndAlso UserNode.Attributes(1).Name.Equals("account") = True Then

                                                        strUserXmlSnathotCheck = UserNode.InnerXml

                                                        If UserNode.Attributes(0).Value.ToUpper.Equals(mvarUserName.ToUpper) = True AndAlso UserNode.Attributes(1).Value.ToUpper.Equals(mvarAccountName.ToUpper) = True Then
                                                            bIsValid = True
                                                            Exit For
                                                        Else
                                                            IsCurrentUserReadOnly = True
                                                            bIsValid = True
                                                        End If

                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If

                            End If
                        End If
                    End If
                End If

CheckIsValid:

                If bIsValid = True Then
                    If Not UserNode Is Nothing Then
                        ClearPage()
                        ' ReadStartPageConfiguration sets mvarFileName to MyFilename, so later
                        ' history moves and failure branches reread this file.
                        ReadStartPageConfiguration(MyFilename)

                        ValidateConfiguration()

                        ' The validated panel is passed to SaveControlPanel before ControlPanel is
                        ' pointed at it.
                        SaveControlPanel(MyFilename, True, True, Nothing, Nothing)

                        FormMain.MainForm.CPConfiguration.ControlPanel = MyFilename
                        Exit Sub

                    End If

                End If

            Catch ex As Exception


            End Try

            ' Failure handling matches InitialiseDocument: dialogs appear only when MyFireEvent is
            ' True, otherwise the default configuration is loaded.
            If MyFireEvent = True Then

                Dim strError As String

                strError = My.Resources.CubePlayerLocalization.Z00149_CP_IS_NOT_VALID & vbCrLf
                strError = strError & My.Resources.CubePlayerLocalization.Z00149_BECAUSE & " : " & mvarUserName

                MessageBox.Show(strError, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

                strError = My.Resources.CubePlayerLocalization.Z00149_THIS_OPERATION & vbCrLf
                strError = strError & My.Resources.CubePlayerLocalization.Z00149_WILL_LOAD & "." & vbCrLf
                strError = strError & My.Resources.CubePlayerLocalization.Z00149_CONTINUE & "?"

                Dim result As DialogResult
                result = MessageBox.Show(strError, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                Select Case result
                    Case DialogResult.Yes

                        If mvarFileName <> "" AndAlso System.IO.File.Exists(mvarFileName) = True Then

                            mvarUserNode.InnerXml = strUserXmlSnathotCheck

                            If TestingSave = True Then
                                OnSaveDocument()
                            Else
                                mvarDocument.Save(mvarFileName)
                            End If

                            FormMain.MainForm.CPConfiguration.ControlPanel = ""
                            ClearPage()

                            ReadStartPageConfiguration(mvarFileName)
                            ValidateConfiguration()
                            FormMain.MainForm.CPConfiguration.ControlPanel = mvarFileName
                            Exit Sub

                        End If

                    Case DialogResult.No

                        If mvarFileName <> "" AndAlso System.IO.File.Exists(mvarFileName) = True Then

                            FormMain.MainForm.CPConfiguration.ControlPanel = ""

                            ClearPage()
                            ReadStartPageConfiguration(mvarFileName)
                            ValidateConfiguration()

                            FormMain.MainForm.CPConfiguration.ControlPanel = mvarFileName
                            Exit Sub

                        End If
                End Select

            End If

            FormMain.MainForm.CPConfiguration.ControlPanel = ""

            ReadStartPageConfiguration()
            ValidateConfiguration()

        End Sub

        Private Sub ReadStartPageConfiguration(ByVal MyFilename As String)

            Try

                ' The previous document is dropped first, so a file that exists but is unreadable
                ' or empty leaves mvarDocument Nothing, and Username and AccountName then return
                ' empty strings.
                If Not mvarDocument Is Nothing Then mvarDocument = Nothing

                ' Set before the existence check, so mvarFileName names the requested file even
                ' when nothing could be loaded from it.
                mvarFileName = MyFilename

                ' A missing file is created from scratch. An existing file that cannot be read, or
                ' is empty, loads nothing. Exceptions are reported.
                If System.IO.File.Exists(mvarFileName) = True Then

                    Dim CPXMLContentString As String
                    Dim MyErrorInfo As VirtualErrorInfoBase = Nothing

                    CPXMLContentString = ReadFile(mvarFileName, MyErrorInfo)

                    If MyErrorInfo Is Nothing AndAlso CPXMLContentString <> "" Then
                        ReadStartPageXML(CPXMLContentString)
                    End If

                Else

                    CreateStartPageConfigurationFile()

                End If

            Catch ex As Exception
                Ostalo.E(ex)

            End Try

        End Sub

        ''' <summary>
        ''' Returns "True" or "False" as text for the panel named by CPConfiguration.ControlPanel
        ''' and caches the answer in strIsReadOnlyPanel_str. The panel is read-only when it lies
        ''' under a master catalog or when the User scan meets a section belonging to another user.
        ''' </summary>
        Private Function IsControlPanelReadOnly(ByVal Filename As String, ByRef ErrorInfo As VirtualErrorInfoBase, ByVal IsReadOnlyS As String) As String

            Dim strUserXmlSnathotCheck As String = ""
            Dim IsValidCurrentUserReadOnlyPanel As Boolean

            Dim MyCubePlayerXmlDocument As CubePlayerXmlDocument
            Dim XmlNodeLista As System.Xml.XmlNodeList

            Dim ReadOnlyUserNode As XmlNode
            Dim UserNode As XmlNode
            Dim ParentOfUserNode As XmlNode

            Dim ControlPanelfilename As String
            Dim bIsValid As Boolean = False
            Dim MyErrorInfo As VirtualErrorInfoBase

            ControlPanelfilename = FormMain.MainForm.CPConfiguration.ControlPanel

            IsValidCurrentUserReadOnlyPanel = False

            Try

                ' A decision cached by an earlier call or by InitialiseDocument is returned
                ' without touching the file.
                If (strIsReadOnlyPanel_str.ToUpper = "False".ToUpper) Or (strIsReadOnlyPanel_str.ToUpper = "True".ToUpper) Then
                    Return strIsReadOnlyPanel_str
                End If

                ' Outside the Reporting edition, a panel whose path starts with any master catalog
                ' path, compared ignoring case, is read-only.
                If Not (FormMain.MainForm.ProductEdition = License.ProductLevelEnum.Reporting) Then

                    For Each Item As String In FormMain.MainForm.CPConfiguration.MasterCatalogs
                        If ControlPanelfilename.ToUpper().StartsWith(Item.ToUpper()) Then
                            strIsReadOnlyPanel_str = "True"
                            Return "True"
                        End If
                    Next

                End If

                ' A read error or empty content jumps to CheckIsValid with the read-only flag
                ' still False, so such a file counts as not read-only.
                If System.IO.File.Exists(ControlPanelfilename) = True Then
                    MyErrorInfo = Nothing

                    Dim CPXMLContentString As String = ReadFile(ControlPanelfilename, MyErrorInfo)

                    If MyErrorInfo Is Nothing AndAlso CPXMLContentString <> "" Then
                        bIsValid = True
                    Else
                        GoTo CheckIsValid
                    End If

                End If

                ' Any exception while loading or scanning is swallowed, and the result is whatever
                ' the flag held at that point; a file that cannot be loaded therefore yields
                ' "False".
                bIsValid = False
                UserNode = Nothing

                'provjerava da li u read only-u user section postoji 
                MyCubePlayerXmlDocument = New CubePlayerXmlDocument()
                MyCubePlayerXmlDocument.XmlResolver = Nothing
                MyCubePlayerXmlDocument.Load(ControlPanelfilename)

                XmlNodeLista = MyCubePlayerXmlDocument.GetElementsByTagName("Root")


                If XmlNodeLista.Count > 0 Then
                    ReadOnlyUserNode = XmlNodeLista.Item(0) 'prvo njegovo root dijete s imenima: Users, Connections, Workspaces, ReportGroup
                    If ReadOnlyUserNode.Name = "Root" Then
                        If Not ReadOnlyUserNode.ChildNodes Is Nothing Then
                            If ReadOnlyUserNode.ChildNodes.Count > 0 Then

                                ParentOfUserNode = ReadOnlyUserNode.ChildNodes(0)

                                If Not ParentOfUserNode.ChildNodes Is Nothing Then
                                    If ParentOfUserNode.ChildNodes.Count > 0 Then

                                        For Each UserNode In ParentOfUserNode.ChildNodes
                                            If UserNode.Name.Equals("User") = True Then
                                                If UserNode.Attributes.Count > 0 Then
                                                    If UserNode.Attributes(0).Name.Equals("name") = True AndAlso UserNode.Attributes(1).Name.Equals("account") = True Then

                                                        strUserXmlSnathotCheck = UserNode.InnerXml

                                                        If UserNode.Attributes(0).Value.ToUpper.Equals(mvarUserName.ToUpper) = True AndAlso UserNode.Attributes(1).Value.ToUpper.Equals(mvarAccountName.ToUpper) = True Then
                                                            bIsValid = True
                                                            Exit For
                                                        Else
                                                            IsValidCurrentUserReadOnlyPanel = True
                                                            bIsValid = True
                                                        End If

                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If

                            End If
                        End If
                    End If
                End If

            Catch ex As Exception


            End Try

CheckIsValid:

            ' Every path that reaches here caches its answer, so later calls return it at the
            ' check at the top.
            If IsValidCurrentUserReadOnlyPanel = True Then
                strIsReadOnlyPanel_str = "True"
                Return "True"
            Else
                strIsReadOnlyPanel_str = "False"
                Return "False"
            End If

        End Function

        ''' <summary>
        ''' Runs only when edits were recorded beyond the first history entry. An editable panel
        ''' asks whether to keep the changes and, on No, restores entry 0 and saves; a read-only
        ''' panel restores entry 0 and saves without asking, so its edits are not kept. Answering
        ''' Yes leaves the current state as it is.
        ''' </summary>
        Friend Sub SaveStartPage()

            Dim skipsave As Boolean
            Dim CPReadOnlyResult As String
            Dim MyErrorInfoRead As VirtualErrorInfoBase
            Dim ControlPanelfilename As String
            Dim strmessage As String = ""
            Dim setSave As String
            Dim setSaveResult As DialogResult = DialogResult.No


            Try
                If Me.CPInternalQueries.Count > 1 Then

                    MyErrorInfoRead = Nothing
                    ControlPanelfilename = FormMain.MainForm.CPConfiguration.ControlPanel
                    CPReadOnlyResult = "False"
                    skipsave = False

                    CPReadOnlyResult = IsControlPanelReadOnly(ControlPanelfilename, MyErrorInfoRead, CPReadOnlyResult)

                    If CPReadOnlyResult = "False" Then

                        strmessage = My.Resources.CubePlayerLocalization.MESSAGE_CONTROL_PANEL_CHANGE_SAVE

                        ' The localized message marks its line breaks with plus signs.
                        strmessage = Replace(strmessage, "+", vbCrLf)

                        setSaveResult = MessageBox.Show(strmessage, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question)


                        If setSaveResult = DialogResult.No Then
                            setSave = ""
                            setSave = Me.CPInternalQueries(0).InnerXML

                            ' An empty snapshot or a missing user node skips both the restore and
                            ' the save.
                            If Not setSave = "" AndAlso Not mvarUserNode Is Nothing Then
                                mvarUserNode.InnerXml = setSave

                                If TestingSave = True Then
                                    OnSaveDocument()
                                Else
                                    mvarDocument.Save(mvarFileName)
                                End If
                            End If

                        End If

                    Else
                        setSave = ""
                        setSave = Me.CPInternalQueries(0).InnerXML

                        If Not setSave = "" AndAlso Not mvarUserNode Is Nothing Then
                            mvarUserNode.InnerXml = setSave

                            If TestingSave = True Then
                                OnSaveDocument()
                            Else
                                mvarDocument.Save(mvarFileName)
                            End If
                        End If

                    End If

                End If

            Catch ex As Exception
                ' Any error is shown to the user instead of being rethrown.
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

    End Class
End Namespace
