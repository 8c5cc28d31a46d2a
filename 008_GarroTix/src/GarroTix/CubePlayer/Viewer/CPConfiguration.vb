' Loads and keeps one Windows user's CubePlayer settings, stored as CDATA text and attributes in
' an XML file under the Documents folder. The constructor resolves the file and reads it. It uses
' the user's existing file, or copies one found beside the assembly, or writes a default;
' ReadConfigurationXML then finds or adds the User block matching this user's name and account.
' ReadConfigurationItems caches each setting element and its text in fields, adding missing
' elements so later writes have a target. Setters edit the cached element and save the whole
' document at once, so they depend on the read having succeeded first. The working-directory
' properties only hold values in memory.
Imports System.IO
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.Constants.EnumNames
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Common.Files

Imports System.Text
Imports Garrotix.Orion.Core

Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class CPConfiguration

#Region "Class Constants"
        ''' <summary>
        ''' The same file name is used in the per-user folder and, when that copy is missing, in the
        ''' folder of the running assembly.
        ''' </summary>
        Private Const REGISTERED_CUBEPLAYER_CONFIGURATION_FILENAME As String = "CPConfiguration.spm-cfg"
        ''' <summary>
        ''' The element under each User that holds all settings; ReadConfigurationXML sets
        ''' IsValidDocument by comparing the chosen root node's name with this.
        ''' </summary>
        Private Const CP_CONFIGURTION As String = "Configuration"
        ''' <summary>
        ''' Holds the root folder as CDATA text; the default file writes it with an empty CDATA, so
        ''' an empty root folder means no local repository is chosen yet.
        ''' </summary>
        Private Const CP_CONFIGURTION_LOCATION As String = "Location"
        Private Const CP_GRAPH_DEFAULT_SCHEMA As String = "DefaultGraphSchema"
        ''' <summary>
        ''' The default file creates this element, and ReadConfigurationItems fetches it or adds it
        ''' when missing.
        ''' </summary>
        Private Const CP_GRAPH_SCHEMAS As String = "GraphSchemas"
        Private Const CP_LOCALIZATION As String = "Localization"
        ' The names the configuration dialog (GarroTix.Utility.Configuration) reads as well.
        Private Const CP_EXCEL_FILE_PATH As String = "ExcelFilePath"
        Private Const CP_DOCUMENTATION_FILE_PATH As String = "DocumentationFilePath"
        Private Const CP_MINIGRAPH_FILE_PATH As String = "MiniGraphFilePath"
        Private Const CP_HELP_FILE_PATH As String = "HelpFilePath"
        ''' <summary>
        ''' The stored text is turned into a VisualStyle only when it names a defined member of that
        ''' enum.
        ''' </summary>
        Private Const CP_VISUAL_STYLE As String = "VisualStyle"
        ''' <summary>
        ''' Read back as True only when the text is "true" in any letter case; any other text, or
        ''' none, reads as False.
        ''' </summary>
        Private Const CP_QAT_BELOW_RIBBON As String = "QatBelowRibbon"
        Private Const CP_CATALOG As String = "Catalog"
        Private Const CP_TOOLTIPS As String = "ToolTips"
        ''' <summary>
        ''' Parent of four child elements (Workspace, Registered, DWOptions, SaveWindowLayout) that
        ''' keep their values in attributes.
        ''' </summary>
        Private Const CP_DOCKING_WINDOWS As String = "CPDockingWindows"
        ''' <summary>
        ''' Parent of the query designer's option elements, which also keep their values in
        ''' attributes.
        ''' </summary>
        Private Const CP_QUERY_DESIGNER As String = "QueryDesigner"
#End Region

#Region "Class Variables"
        ''' <summary>
        ''' Full path set by ReadConfigurationFile; every setter saves the whole document back to
        ''' this path.
        ''' </summary>
        Private mvarConfigurationFileName As String
        ''' <summary>
        ''' The loaded document that all setters change. It stays Nothing when reading fails,
        ''' because every read step swallows its errors.
        ''' </summary>
        Private mvarConfigurationDocument As CubePlayerXmlDocument
        ''' <summary>
        ''' The User element whose name and account attributes match this Windows user; the
        ''' serialized Designer settings are read from its Designer child.
        ''' </summary>
        Private mvarConfigurationUserNode As XmlNode
        ''' <summary>
        ''' The first child of the user node. New setting elements created by setters are appended
        ''' here.
        ''' </summary>
        Private mvarConfigurationRootNode As XmlElement
        ''' <summary>
        ''' Cached GraphDefaultSchema element; Nothing until the file has one or the
        ''' GraphDefaultColorSchemaName setter creates it.
        ''' </summary>
        Private mvarGraphDefaultColorSchema As XmlElement

        ''' <summary>
        ''' Cached Localization element; SelectedLanguage reads its first CDATA child and its setter
        ''' writes to it.
        ''' </summary>
        Private mvarLocalization As XmlElement
        ''' <summary>
        ''' Matched case-sensitively against the User element's name attribute.
        ''' </summary>
        Private mvarUserName As String
        Private mvarAccountName As String
        ''' <summary>
        ''' True only when the first child of the user block is named Configuration.
        ''' </summary>
        Private mvarIsValidDocument As Boolean
        ''' <summary>
        ''' Text of the Location CDATA. When it is non-empty, the constructor derives the working
        ''' directories from it.
        ''' </summary>
        Private mvarRootFolder As String
        ' The working directories are empty, not Nothing, until a default local repository (the
        ' Location) sets them: their users then fall back to the client's own folders.
        Private mvarWorkspaceDirectory As String = String.Empty
        Private mvarDashBoardDirectory As String = String.Empty
        Private mvarDynamicDocumentDirectory As String = String.Empty
        Private mvarStaticReportDirectory As String = String.Empty
        Private mvarEditorsDirectory As String = String.Empty
        Private mvarDesignersDirectory As String = String.Empty
        Private mvarABCAnalysisDirectory As String = String.Empty
        Private mvarControlPanelDirectory As String = String.Empty
        ''' <summary>
        ''' Reset to "" at the start of ReadConfigurationItems, so it stays empty when the file has
        ''' no GraphDefaultSchema element.
        ''' </summary>
        Private mvarGraphDefaultColorSchemaName As String
        ''' <summary>
        ''' Cached Location element that the RootFolder setter edits in place.
        ''' </summary>
        Private mvarItemRootFolder As XmlElement
        ''' <summary>
        ''' True when the Localization CDATA was non-empty at load. While it is False, the first
        ''' IsLocalized read shows the language dialog.
        ''' </summary>
        Private mvarIsLocalized As Boolean
        ''' <summary>
        ''' Replaced by the deserialized object when the user block has a Designer element;
        ''' otherwise it keeps the instance made in the constructor.
        ''' </summary>
        Public Designer As DesignerConfiguration
#End Region

#Region "Class Constructor"
        ''' <summary>
        ''' Reads the current Windows user's block of CPConfiguration.spm-cfg under Documents,
        ''' writing a default file first when there is none.
        ''' </summary>
        Public Sub New()
            ' The user name and account built here identify which User block of the shared file
            ' belongs to this session.
            mvarUserName = System.Environment.UserName
            mvarAccountName = System.Environment.UserDomainName & "\" & System.Environment.UserName
            ' Created before the file is read, so Designer is never Nothing even when there is no
            ' Designer element or deserializing it fails.
            Designer = New DesignerConfiguration()
            ' The save dialogs compare these folders with String.Empty: unset ones read as empty.
            mvarDashBoardDirectory = "" : mvarDynamicDocumentDirectory = "" : mvarStaticReportDirectory = "" : mvarControlPanelDirectory = "" : mvarDesignersDirectory = ""
            ' Failures inside the read are swallowed. After a failed read the document, node and
            ' folder fields stay unset, and the constructor returns normally.
            ReadConfigurationFile()
            ' The default local repository chosen earlier gives the working directories again.
            If Not String.IsNullOrEmpty(mvarRootFolder) Then InitailiseWorkingDirectories()
        End Sub
#End Region

#Region "Class Functions (Private)"
        ''' <summary>
        ''' Returns the folder when it already exists. Otherwise it asks whether to create it and
        ''' returns Nothing when the user declines or creation fails. The type string picks the
        ''' label shown: "excel", "documentation", "mg" or "help"; any other value keeps the local
        ''' repository label.
        ''' </summary>
        Private Function CheckFolderAndCreate(ByVal fullPath As String, type As String) As DirectoryInfo
            Dim MyString As String = My.Resources.CubePlayerLocalization.Z00139_LOCAL_REPOSITORY
            If IsValidRootFolder(fullPath) = True Then
                Return New DirectoryInfo(fullPath)
            Else
                If type = "excel" Then
                    MyString = My.Resources.CubePlayerLocalization.Z00140_EXCEL_FILE_PATH
                ElseIf type = "documentation" Then
                    MyString = My.Resources.CubePlayerLocalization.Z00140_DOCUMENTATION_FILE_PATH
                ElseIf type = "mg" Then
                    MyString = "MiniGraph folder"
                ElseIf type = "help" Then
                    MyString = "Help folder"
                End If

                ' The leading runs of spaces are part of the message text and only space out the
                ' lines of the dialog.
                If MessageBox.Show("                                            " & MyString & ":" & vbCrLf & vbCrLf & "                                                      " & fullPath & vbCrLf & vbCrLf & _
                                   "                                            " & My.Resources.CubePlayerLocalization.Z00139_LOCAL_REPOSITORY_1 & ". " & vbCrLf & vbCrLf & _
                                   "                                            " & My.Resources.CubePlayerLocalization.Z00139_LOCAL_REPOSITORY_2 & "?" & _
                                   "                                            ", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    Try
                        ' CreateDirectory also creates any missing parent folders of the path.
                        Directory.CreateDirectory(fullPath)
                        Return New DirectoryInfo(fullPath)
                    Catch ex As Exception
                        ' After the error is shown, control leaves the Try and reaches the final
                        ' Return Nothing.
                        MessageBox.Show("                                            " & MyString & ":" & vbCrLf & vbCrLf & "                                          " & fullPath & vbCrLf & vbCrLf & _
                                           "                                          " & My.Resources.CubePlayerLocalization.Z00139_LOCAL_REPOSITORY_CREATE_ERROR & "." & vbCrLf & vbCrLf & _
                           ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                Else
                    Return Nothing
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Create default configuration
        ''' </summary>
        Private Sub CreateConfigurationFile()
            ' Any exception here is swallowed, so a failed default file leaves the object unloaded
            ' and the constructor carries on.
            Try
                Dim MyDocument As New CubePlayerXmlDocument
                Dim MyDeclaration As XmlDeclaration
                Dim MyRootElement As XmlElement
                Dim MySimpleElement As XmlElement
                Dim MyCDataSection As XmlCDataSection

                MyDeclaration = MyDocument.CreateXmlDeclaration("1.0", "UTF-16", "")
                MyRootElement = MyDocument.CreateElement("Root")
                MyDocument.AppendChild(MyRootElement)
                ' InsertBefore places the declaration ahead of Root, so it becomes the document's
                ' first node.
                MyDocument.InsertBefore(MyDeclaration, MyRootElement)

                'Users node
                Dim MyUsersNode As XmlElement = MyDocument.CreateElement("Users")
                MyRootElement.AppendChild(MyUsersNode)
                'User
                Dim MyUserNode As XmlElement = MyDocument.CreateElement("User")
                'name attribute
                MyUserNode.SetAttribute("name", mvarUserName)
                'account attribute
                MyUserNode.SetAttribute("account", mvarAccountName)
                MyUsersNode.AppendChild(MyUserNode)

                Dim MyConfigurationNode As XmlElement
                'Configuration
                MyConfigurationNode = MyDocument.CreateElement(CP_CONFIGURTION)
                MyUserNode.AppendChild(MyConfigurationNode)
                '************************
                'Rad sa generalim postavkama
                '************************
                'Location

                MySimpleElement = MyDocument.CreateElement(CP_CONFIGURTION_LOCATION)
                MyConfigurationNode.AppendChild(MySimpleElement)

                MyCDataSection = MyDocument.CreateCDataSection("")

                MySimpleElement.AppendChild(MyCDataSection)
                '************************
                'Rad sa specificnim postavkama
                '************************
                'Adding Workspaces Configuration node
                MySimpleElement = MyDocument.CreateElement("QueryWorkspaces")
                MyConfigurationNode.AppendChild(MySimpleElement)
                'Adding DashBoard Configuration node
                MySimpleElement = MyDocument.CreateElement("QueryDashBoards")
                MyConfigurationNode.AppendChild(MySimpleElement)
                'Adding Dynamic Document Configuration node
                MySimpleElement = MyDocument.CreateElement("QueryDynamicDocuments")
                MyConfigurationNode.AppendChild(MySimpleElement)
                'Adding Static Report Configuration node
                MySimpleElement = MyDocument.CreateElement("QueryStaticReports")
                MyConfigurationNode.AppendChild(MySimpleElement)
                'Adding Graph Schemas Collection
                MySimpleElement = MyDocument.CreateElement(CP_GRAPH_SCHEMAS)
                MyConfigurationNode.AppendChild(MySimpleElement)

                ' False makes the writer overwrite any file already at the path; the text encoding
                ' comes from EncodingUtility.
                Dim sw As New StreamWriter(mvarConfigurationFileName, False, EncodingUtility.GetDefaultCubePlayerEncoding)
                Try
                    MyDocument.Save(sw)
                Finally
                    ' Finally closes the writer even when Save throws, so the file handle is not
                    ' left open before the outer Catch swallows the error.
                    If sw IsNot Nothing Then sw.Close()
                End Try

                'Reading again input file
                Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
                ' The saved file is read back and parsed, so a fresh default goes through the same
                ' path as an existing file. That parse adds the remaining elements and saves the
                ' file again.
                Dim MyReadFile As String = ReadFile(mvarConfigurationFileName, MyErrorInfo)

                'Reading XML informations from document stream
                ReadConfigurationXML(MyReadFile)
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Read configuration form file
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ReadConfigurationFile()
            ' Errors anywhere in resolving, copying or reading the file are swallowed, leaving the
            ' configuration unloaded.
            Try
                Dim ln As Integer
                ' The file lives at Personal\GarroTix.CubePlayer.Client\CPConfiguration.spm-cfg,
                ' one per Windows user profile; the folder is created first so the save has
                ' somewhere to go.
                Dim MyPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)

                MyPath += "\GarroTix.CubePlayer.Client"
                Dim Fi As New DirectoryInfo(MyPath)
                ' The per-user folder is created only when missing; Create on an existing folder
                ' is never reached.
                If Fi.Exists = False Then Fi.Create()

                MyPath += "\"

                MyPath += REGISTERED_CUBEPLAYER_CONFIGURATION_FILENAME
                mvarConfigurationFileName = MyPath

                ' Three sources are tried in order: the user's own file, then a copy from the
                ' assembly folder, then a generated default.
                If IO.File.Exists(mvarConfigurationFileName) = True Then
                    Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
                    Dim MyReadFile As String = ReadFile(mvarConfigurationFileName, MyErrorInfo)

                    ' On a read error or empty text nothing is parsed. The document fields stay
                    ' Nothing and the file on disk is left untouched.
                    If MyErrorInfo IsNot Nothing OrElse MyReadFile = "" Then
                        'Upravo nije poajmio
                    Else
                        'Reading XML informations from document stream
                        ReadConfigurationXML(MyReadFile)
                    End If
                Else
                    MyPath = System.Reflection.Assembly.GetExecutingAssembly().CodeBase

                    ln = MyPath.LastIndexOf("///")
                    If ln > 0 Then
                        MyPath = MyPath.Substring(ln + 3)
                    Else
                        ln = MyPath.LastIndexOf("//")
                        If ln > 0 Then
                            MyPath = MyPath.Substring(ln + 2)
                        End If
                    End If

                    ' The folder part of the assembly path, as returned by Filenames.FolderName,
                    ' is joined with the configuration file name.
                    MyPath = Filenames.FolderName(MyPath) + "\" + REGISTERED_CUBEPLAYER_CONFIGURATION_FILENAME

                    If System.IO.File.Exists(MyPath) = True Then
                        ' File.Copy does not overwrite, which is fine here because the per-user
                        ' file was just found to be missing. The copy is then read like a user
                        ' file.
                        File.Copy(MyPath, mvarConfigurationFileName)
                        Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
                        Dim MyReadFile As String = ReadFile(mvarConfigurationFileName, MyErrorInfo)

                        If MyErrorInfo IsNot Nothing OrElse MyReadFile = "" Then

                        Else
                            'Reading XML informations from document stream
                            ReadConfigurationXML(MyReadFile)
                        End If
                    Else
                        ' With no user file and no shipped copy, a default file is written, read
                        ' back and parsed.
                        CreateConfigurationFile()
                    End If
                End If

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Reading configuration from xml data
        ''' </summary>
        Private Sub ReadConfigurationXML(ByVal XMLData As String)
            ' Any failure, including malformed XML from LoadXml, is swallowed. The document may
            ' then be partly loaded and is not saved.
            Try

                Dim MyUserNode As XmlNode
                Dim MyUsersNode As XmlNode
                Dim MyUsersNodes As XmlNodeList
                Dim MyCi As XmlElement

                mvarConfigurationDocument = New CubePlayerXmlDocument
                mvarConfigurationDocument.LoadXml(XMLData)

                ' GetElementsByTagName searches the whole document, and the first element named
                ' Root is used.
                MyUsersNodes = mvarConfigurationDocument.GetElementsByTagName("Root")

                If MyUsersNodes.Count <= 0 Then Return

                Dim MyRootNode As XmlNode = MyUsersNodes.Item(0)

                If MyRootNode.Name <> "Root" Then Return
                If MyRootNode.ChildNodes Is Nothing Then Return
                If MyRootNode.ChildNodes.Count <= 0 Then Return

                ' Root's first child is taken as the Users container without checking its name.
                MyUsersNode = MyRootNode.ChildNodes.Item(0)

                If MyUsersNode.ChildNodes Is Nothing Then Return
                If MyUsersNode.ChildNodes.Count <= 0 Then Return

                For Each MyUserNode In MyUsersNode.ChildNodes
                    If MyUserNode.Name = "User" Then
                        ' A match needs at least two attributes, with name in position 0 and
                        ' account in position 1; the same attributes in another order do not
                        ' match.
                        If MyUserNode.Attributes.Count > 1 Then
                            If (MyUserNode.Attributes(0).Name = "name" AndAlso MyUserNode.Attributes(1).Name = "account") Then
                                ' Equals compares case-sensitively. A user whose name or domain
                                ' differs only in case gets a new User block appended.
                                If MyUserNode.Attributes(0).Value.Equals(mvarUserName) AndAlso MyUserNode.Attributes(1).Value.Equals(mvarAccountName) Then
                                    mvarConfigurationUserNode = MyUserNode
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next


                ' When no block matches, a new User with an empty Configuration is appended beside
                ' the other users' blocks, which are kept.
                If mvarConfigurationUserNode Is Nothing Then
                    'Create Configuration User and Root element
                    'User
                    MyCi = mvarConfigurationDocument.CreateElement("User")
                    'name attribute
                    MyCi.SetAttribute("name", mvarUserName)
                    'account attribute
                    MyCi.SetAttribute("account", mvarAccountName)
                    MyUsersNode.AppendChild(MyCi)

                    'Configuration
                    mvarConfigurationRootNode = mvarConfigurationDocument.CreateElement(CP_CONFIGURTION)
                    MyCi.AppendChild(mvarConfigurationRootNode)
                    mvarConfigurationUserNode = MyCi
                Else
                    ' A user block with no children gets a new Configuration element. One with
                    ' children takes its first child as the root node, whatever its name.
                    If mvarConfigurationUserNode.ChildNodes Is Nothing Then
                        'Create Configuration Root element
                        mvarConfigurationRootNode = mvarConfigurationDocument.CreateElement(CP_CONFIGURTION)
                        mvarConfigurationUserNode.AppendChild(mvarConfigurationRootNode)
                    End If
                    If mvarConfigurationUserNode.ChildNodes.Count <= 0 Then
                        'Create Configuration Root element
                        mvarConfigurationRootNode = mvarConfigurationDocument.CreateElement(CP_CONFIGURTION)
                        mvarConfigurationUserNode.AppendChild(mvarConfigurationRootNode)
                    End If
                    If mvarConfigurationRootNode Is Nothing Then
                        mvarConfigurationRootNode = mvarConfigurationUserNode.ChildNodes(0)
                    End If
                End If

                ' The validity flag is only recorded. Reading goes on either way, using whatever
                ' element was taken as the root.
                If mvarConfigurationRootNode.Name.Equals(CP_CONFIGURTION) = False Then
                    mvarIsValidDocument = False
                Else
                    mvarIsValidDocument = True
                End If

                ' ReadConfigurationItems adds any missing setting elements, so the save below
                ' writes them into the file.
                ReadConfigurationItems()

                Try
                    ' The Designer element's first child holds Base64 text of a
                    ' DesignerConfiguration serialized by Orion.Poly. A decode or deserialize
                    ' failure is logged and Designer keeps its default.
                    Dim MyNode As XmlNode = mvarConfigurationUserNode.SelectSingleNode("Designer")
                    If MyNode IsNot Nothing AndAlso MyNode.ChildNodes IsNot Nothing AndAlso MyNode.ChildNodes.Count > 0 Then
                        Dim MyBytes As Byte() = System.Convert.FromBase64String(MyNode.ChildNodes(0).Value)
                        Designer = Orion.Poly.DeserializeObject(Of DesignerConfiguration)(MyBytes)
                    End If
                Catch ex As Exception
                    GarroTix.Utility.Ostalo.E(ex)
                End Try

                ' The file is written back each time it is read, so elements added during the read
                ' persist from the first load onward.
                mvarConfigurationDocument.Save(mvarConfigurationFileName)
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Takes each setting element of the user's Configuration node into the field its property
        ''' reads, with the cached value of the CDATA settings. The docking-window and designer
        ''' options keep their value in an attribute of a child element; those elements are added
        ''' empty when missing, so their setters have an element to write to.
        ''' </summary>
        Private Sub ReadConfigurationItems()
            ' The catalog and schema code compares these with String.Empty, so unset ones read as
            ' empty.
            mvarCatalogFolder = ""
            mvarMasterCatalogFolder = ""
            mvarGraphDefaultColorSchemaName = ""
            ' The configuration file dialog reads these settings from the first CDATA of their
            ' element, so they are added empty when missing (an empty value reads as the default).
            For Each MyName As String In New String() {CP_CONTROL_PANEL, CP_LOCALIZATION, CP_VISUAL_STYLE, CP_QAT_BELOW_RIBBON, CP_QAT_MENUS, CP_RIBBON_MINIMIZED, CP_EXCEL_FILE_PATH}
                ' The element was just checked to be missing, so GetOrAddElement always creates it
                ' here, and an empty CDATA is then appended as its value.
                If mvarConfigurationRootNode.SelectSingleNode(MyName) Is Nothing Then GetOrAddElement(mvarConfigurationRootNode, MyName).AppendChild(mvarConfigurationDocument.CreateCDataSection(""))
            Next
            ' Every child element is visited in document order. When two elements share a name,
            ' the later one replaces the earlier in the cached fields.
            For Each MyNode As XmlNode In mvarConfigurationRootNode.ChildNodes
                Dim MyElement As XmlElement = TryCast(MyNode, XmlElement)
                If MyElement Is Nothing Then Continue For
                Dim MyText As String = ""
                ' Only a CDATA first child counts as the value; a plain text or other first node
                ' leaves MyText empty.
                If MyElement.ChildNodes.Count > 0 AndAlso TypeOf MyElement.ChildNodes(0) Is XmlCDataSection Then MyText = MyElement.ChildNodes(0).Value
                Select Case MyElement.Name
                    Case CP_CONFIGURTION_LOCATION : mvarItemRootFolder = MyElement : mvarRootFolder = MyText
                    ' An empty Localization value counts as not localized, which makes IsLocalized
                    ' ask for the language.
                    Case CP_LOCALIZATION : mvarLocalization = MyElement : mvarIsLocalized = MyText <> ""
                    Case CP_GRAPH_DEFAULT_SCHEMA : mvarGraphDefaultColorSchema = MyElement : mvarGraphDefaultColorSchemaName = MyText
                    Case CP_EXCHANGE_SERVER : mvarItemExchangeServer = MyElement : mvarExchangeServer = MyText
                    Case CP_CONTROL_PANEL : mvarItemControlPanel = MyElement : mvarControlPanel = MyText
                    ' "True" and "TRUE" both read as True; "1", "yes" or empty text read as False.
                    Case CP_RIBBON_MINIMIZED : mvarItemRibbonMinimized = MyElement : mvarRibbonMinimized = (MyText.ToUpper() = "TRUE")
                    Case CP_QAT_BELOW_RIBBON : mvarItemQatBelowRibbon = MyElement : mvarQatBelowRibbon = (MyText.ToUpper() = "TRUE")
                    Case CP_VISUAL_STYLE
                        mvarItemVisualStyle = MyElement
                        ' Enum.IsDefined compares the text to member names case-sensitively. Text
                        ' that matches no member, including empty text, leaves mvarVisualStyle
                        ' unchanged.
                        If [Enum].IsDefined(GetType(VisualStyle), MyText) Then mvarVisualStyle = CType([Enum].Parse(GetType(VisualStyle), MyText), VisualStyle)
                    Case CP_EXCEL_FILE_PATH : mvarItemExcelFilePath = MyElement : mvarExcelFilePath = MyText
                    Case CP_DOCUMENTATION_FILE_PATH : mvarItemDocumentationFilePath = MyElement : mvarDocumentationFilePath = MyText
                    Case CP_MINIGRAPH_FILE_PATH : mvarItemMiniGraphFilePath = MyElement : mvarMiniGraphFilePath = MyText
                    Case CP_HELP_FILE_PATH : mvarItemHelpFilePath = MyElement : mvarHelpFilePath = MyText
                    Case CP_CATALOG : mvarItemCatalog = MyElement : mvarCatalogFolder = MyText
                    Case CP_MASTER_CATALOG : mvarItemMasterCatalog = MyElement : mvarMasterCatalogFolder = MyText
                    Case CP_MASTER_CATALOGS : mvarItemMasterCatalogs = MyElement
                    Case CP_LOCAL_REPOSITORIES : mvarItemLocalRepositories = MyElement
                    Case CP_QAT_MENUS : mvarItemQatMenus = MyElement
                    ' EditorFont is matched by a literal name and only its element is cached; its
                    ' text is not read here.
                    Case "EditorFont" : mvarItemEditorFont = MyElement
                End Select
            Next

            ' The user's graph schemas are read from their element, and the tool tips setting
            ' keeps its value in an attribute of its element.
            mvarGraphColorSchemas = GetOrAddElement(mvarConfigurationRootNode, CP_GRAPH_SCHEMAS)
            mvarItemToolTips = GetOrAddElement(mvarConfigurationRootNode, CP_TOOLTIPS)
            ' The catalog folders' paths, as the two location dialogs set them.
            InitailiseCatalogDirectories()
            InitailiseMasterCatalogDirectories()

            ' Missing docking-window and designer elements are created empty here. They reach the
            ' file through the save at the end of ReadConfigurationXML.
            Dim MyWindows As XmlElement = GetOrAddElement(mvarConfigurationRootNode, CP_DOCKING_WINDOWS)
            mvarItemDWWorkspace = GetOrAddElement(MyWindows, "Workspace")
            mvarItemDWRegistered = GetOrAddElement(MyWindows, "Registered")
            mvarItemDWOptions = GetOrAddElement(MyWindows, "DWOptions")
            mvarItemDWSave = GetOrAddElement(MyWindows, "SaveWindowLayout")

            Dim MyDesigner As XmlElement = GetOrAddElement(mvarConfigurationRootNode, CP_QUERY_DESIGNER)
            mvarItemDiscardEmptyRows = GetOrAddElement(MyDesigner, "DiscardEmptyRows")
            mvarItemDiscardEmptyColumns = GetOrAddElement(MyDesigner, "DiscardEmptyColumns")
            mvarItemAllowOnlyDistinctMembers = GetOrAddElement(MyDesigner, "AllowOnlyDistinctMembers")
            mvarItemMeasureInColumn = GetOrAddElement(MyDesigner, "MeasureInColumn")
            mvarItemAutoExecution = GetOrAddElement(MyDesigner, "AutoExecution")
            mvarItemNonEmptyCrossJoin = GetOrAddElement(MyDesigner, "NonEmptyCrossJoin")
            mvarItemTableDisplayMode = GetOrAddElement(MyDesigner, "TableDisplayMode")
            mvarItemTableResultsDisplay = GetOrAddElement(MyDesigner, "TableResultsDisplay")
        End Sub

        ''' <summary>
        ''' Returns the first child matching MyName as an XPath step. When there is none, or the
        ''' match is not an element, a new element is appended at the end of the parent. MyName must
        ''' therefore be a valid XML name.
        ''' </summary>
        Private Function GetOrAddElement(ByVal MyParent As XmlElement, ByVal MyName As String) As XmlElement
            Dim MyElement As XmlElement = TryCast(MyParent.SelectSingleNode(MyName), XmlElement)
            If MyElement Is Nothing Then
                MyElement = mvarConfigurationDocument.CreateElement(MyName)
                MyParent.AppendChild(MyElement)
            End If
            Return MyElement
        End Function

        ''' <summary>
        ''' Read configuration file from folder
        ''' </summary>
        Private Function ReadFile(ByVal Filename As String, ByRef ErrorInfo As VirtualErrorInfoBase) As String
            ' The splash text is set only during the startup sequence, through FormMain.MainForm.
            If FormMain.MainForm.IsItStartUpSequence Then FormMain.MainForm.mySplashScreen.InfoText = "Reading configuration ..."
            'Reading XML informations from document stream
            Dim MyReadFile As String = Nothing
            Try
                ' An exception becomes ErrorInfo and Nothing is returned. In Visual Basic a
                ' Nothing string compares equal to "", so callers' empty-text check also covers a
                ' failed read.
                MyReadFile = EncodingUtility.ReadFile(Filename)
            Catch ex As Exception
                ErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(ErrorTypeEnum.OlapError, ErrorSeverityEnum.Error, ex, "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution")
            End Try
            Return MyReadFile
        End Function

        ''' <summary>
        ''' Return System.Drawing.Color from MyNode or returns default color
        ''' </summary>
        ''' <param name="MyNode">Node that come from XML configuration stream</param>
        ''' <param name="MyOk">Sucess</param>
        ''' <returns>System.Drawing.Color</returns>
        Private Function GetColorByNode(ByVal MyNode As XmlNode, ByRef MyOk As Boolean) As System.Drawing.Color
            ' The CDATA value is an integer read with XmlConvert.ToInt32 and turned into a Color
            ' as an OLE color, whose low byte is red. For example, "255" gives pure red.
            Try
                MyOk = False
                Dim MyCData As XmlCDataSection
                ' Return Nothing from a function returning a Color structure yields the default
                ' Color, Color.Empty, with MyOk still False.
                If MyNode.ChildNodes Is Nothing Then Return Nothing
                If MyNode.ChildNodes.Count <= 0 Then Return Nothing

                If MyNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                    MyCData = CType(MyNode.ChildNodes(0), XmlCDataSection)
                    ' Empty text returns Color.Empty with MyOk False. Non-integer text makes
                    ' ToInt32 throw, which the Catch turns into the same result.
                    If Not MyCData.Value.Equals(String.Empty) Then
                        Dim MyColor As System.Drawing.Color = System.Drawing.ColorTranslator.FromOle(XmlConvert.ToInt32(MyCData.Value))
                        MyOk = True
                        Return MyColor
                    End If
                End If
            Catch ex As Exception

            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Is Valid Root folder or not
        ''' </summary>
        ''' <param name="MyString"></param>
        ''' <returns></returns>
        Private Function IsValidRootFolder(ByVal MyString As String) As Boolean
            ' The DirectoryInfo constructor throws for an empty string or invalid path characters;
            ' the Catch turns those into False.
            Try
                Dim Di As New IO.DirectoryInfo(MyString)
                If Di.Exists Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The file must exist, and its extension is compared after ToUpper on both sides. For
        ''' example, "a.ControlPanel-CFG" passes while "a.xml" fails.
        ''' </summary>
        Private Function IsValidControlPanelFile(ByVal MyString As String) As Boolean
            Try
                Dim Di As New IO.FileInfo(MyString)
                If Di.Exists Then
                    If Di.Extension.ToUpper.Equals(".controlPanel-cfg".ToUpper) Then
                        Return True
                    End If
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function
#End Region

#Region "Class Properties (Public)"
        Public Property SelectedLanguage() As LanguageEnum
            Get
                Dim MyReturn As String = String.Empty

                ' A missing Localization element, an empty one, or text that matches no language
                ' name all read back as Default.
                If mvarLocalization Is Nothing Then Return LanguageEnum.[Default]
                If mvarLocalization.ChildNodes Is Nothing Then Return LanguageEnum.[Default]
                If mvarLocalization.ChildNodes.Count <= 0 Then Return LanguageEnum.[Default]

                ' The type is checked by its full name string, which accepts only an
                ' XmlCDataSection; a text node first reads as empty, and so as Default.
                If mvarLocalization.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                    Dim MyCdata As XmlCDataSection = mvarLocalization.ChildNodes(0)
                    MyReturn = MyCdata.Value
                End If

                If MyReturn.Equals(String.Empty) Then Return LanguageEnum.[Default]
                ' Stored text is compared case-insensitively with the languages' first declared
                ' names, which the setter writes (Mono's ToString may give another name of the
                ' value), so a stored value reads back as the same language.
                Dim MyString As String = MyReturn.ToUpper()
                If MyString = DeclaredName(LanguageEnum.[Default]).ToUpper() Then
                    Return LanguageEnum.[Default]
                ElseIf MyString = DeclaredName(LanguageEnum.English).ToUpper() Then
                    Return LanguageEnum.English
                ElseIf MyString = DeclaredName(LanguageEnum.[Default]).ToUpper() Then
                    Return LanguageEnum.[Default]
                ElseIf MyString = DeclaredName(LanguageEnum.German).ToUpper() Then
                    Return LanguageEnum.German
                ElseIf MyString = DeclaredName(LanguageEnum.French).ToUpper() Then
                    Return LanguageEnum.French
                ElseIf MyString = DeclaredName(LanguageEnum.Spanish).ToUpper() Then
                    Return LanguageEnum.Spanish
                Else
                    Return LanguageEnum.[Default]
                End If
            End Get
            Set(ByVal Value As LanguageEnum)
                Dim MyCdata As XmlCDataSection

                ' The setter handles three cases and saves at once in each: no element creates one
                ' with a CDATA, an empty element gets a CDATA, and a CDATA first child is
                ' overwritten.
                If mvarLocalization Is Nothing Then
                    mvarLocalization = mvarConfigurationDocument.CreateElement(CP_LOCALIZATION)
                    mvarConfigurationRootNode.AppendChild(mvarLocalization)
                    ' The text stored is DeclaredName of the value, the same name the getter
                    ' compares against.
                    MyCdata = mvarConfigurationDocument.CreateCDataSection(DeclaredName(Value))
                    mvarLocalization.AppendChild(MyCdata)
                    mvarConfigurationDocument.Save(mvarConfigurationFileName)
                Else
                    If mvarLocalization.ChildNodes Is Nothing Or mvarLocalization.ChildNodes.Count <= 0 Then
                        MyCdata = mvarConfigurationDocument.CreateCDataSection(DeclaredName(Value))
                        mvarLocalization.AppendChild(MyCdata)
                        mvarConfigurationDocument.Save(mvarConfigurationFileName)
                    Else
                        ' When the first child is not a CDATA, nothing is written or saved.
                        If mvarLocalization.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                            MyCdata = mvarLocalization.ChildNodes(0)
                            MyCdata.Value = DeclaredName(Value)
                            mvarConfigurationDocument.Save(mvarConfigurationFileName)
                        End If
                    End If
                End If
            End Set
        End Property

        Public ReadOnly Property IsLocalized() As Boolean
            Get
                ' The first read asks for the language in a modal dialog and stores the choice, or
                ' Default if the dialog is cancelled; later reads on this instance return
                ' True without asking.
                If mvarIsLocalized = False Then
                    'Ask for language
                    Dim MyDialogRef As New DialogLocalization
                    Dim Ls As LanguageEnum = LanguageEnum.[Default]
                    ' The dialog is modal. Unless DialogOk is True, the stored language is
                    ' Default.
                    MyDialogRef.ShowDialog()
                    If MyDialogRef.DialogOk = True Then
                        Ls = MyDialogRef.SelectedLanguae
                    End If
                    MyDialogRef.Close()
                    MyDialogRef.Dispose()

                    ' The property setter writes the language to the file. The flag is then set,
                    ' so later reads return True without showing the dialog again.
                    Me.SelectedLanguage = Ls
                    mvarIsLocalized = True
                End If

                Return mvarIsLocalized
            End Get
        End Property

        Public ReadOnly Property IsValidDocument() As Boolean
            Get
                Return mvarIsValidDocument
            End Get
        End Property

        ''' <summary>
        ''' Returns the cached name, which is "" when the file had no GraphDefaultSchema element.
        ''' </summary>
        Public Property GraphDefaultColorSchemaName() As String
            Get
                Return mvarGraphDefaultColorSchemaName
            End Get
            Set(ByVal value As String)
                Dim MyCdata As XmlCDataSection

                ' Same three cases as the language setter: create the element with a CDATA, add a
                ' CDATA to an empty element, or overwrite a CDATA first child. Each case saves
                ' immediately.
                If mvarGraphDefaultColorSchema Is Nothing Then
                    mvarGraphDefaultColorSchema = mvarConfigurationDocument.CreateElement(CP_GRAPH_DEFAULT_SCHEMA)
                    mvarConfigurationRootNode.AppendChild(mvarGraphDefaultColorSchema)
                    MyCdata = mvarConfigurationDocument.CreateCDataSection(value)
                    mvarGraphDefaultColorSchema.AppendChild(MyCdata)
                    mvarConfigurationDocument.Save(mvarConfigurationFileName)
                    mvarGraphDefaultColorSchemaName = value
                Else
                    If mvarGraphDefaultColorSchema.ChildNodes Is Nothing Or mvarGraphDefaultColorSchema.ChildNodes.Count <= 0 Then
                        MyCdata = mvarConfigurationDocument.CreateCDataSection(value)
                        mvarGraphDefaultColorSchema.AppendChild(MyCdata)
                        mvarConfigurationDocument.Save(mvarConfigurationFileName)
                        mvarGraphDefaultColorSchemaName = value
                    Else
                        If mvarGraphDefaultColorSchema.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                            MyCdata = mvarGraphDefaultColorSchema.ChildNodes(0)
                            MyCdata.Value = value
                            mvarConfigurationDocument.Save(mvarConfigurationFileName)
                        End If
                        ' The cached name is updated even when the first child is not a CDATA and
                        ' nothing was saved, so the getter then returns a value the file does not
                        ' hold.
                        mvarGraphDefaultColorSchemaName = value
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Changing the root folder rewrites the Location CDATA and saves. The setter does not call
        ''' InitailiseWorkingDirectories, so the working-directory fields keep their earlier values.
        ''' </summary>
        Public Property RootFolder() As String
            Get
                Return mvarRootFolder
            End Get
            Set(ByVal value As String)
                Dim MyCdata As XmlCDataSection

                If mvarItemRootFolder Is Nothing Then
                    mvarItemRootFolder = mvarConfigurationDocument.CreateElement(CP_CONFIGURTION_LOCATION)
                    mvarConfigurationRootNode.AppendChild(mvarItemRootFolder)
                    MyCdata = mvarConfigurationDocument.CreateCDataSection(value)
                    mvarItemRootFolder.AppendChild(MyCdata)
                    mvarConfigurationDocument.Save(mvarConfigurationFileName)
                    mvarRootFolder = value
                Else
                    If mvarItemRootFolder.ChildNodes Is Nothing Or mvarItemRootFolder.ChildNodes.Count <= 0 Then
                        MyCdata = mvarConfigurationDocument.CreateCDataSection(value)
                        mvarItemRootFolder.AppendChild(MyCdata)
                        mvarConfigurationDocument.Save(mvarConfigurationFileName)
                        mvarRootFolder = value
                    Else
                        ' The type is matched by full name, as in SelectedLanguage. Only a CDATA
                        ' first child is overwritten, but mvarRootFolder takes the new value in
                        ' every branch.
                        If mvarItemRootFolder.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                            MyCdata = mvarItemRootFolder.ChildNodes(0)
                            MyCdata.Value = value
                            mvarConfigurationDocument.Save(mvarConfigurationFileName)
                        End If
                        mvarRootFolder = value
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' This and the other folder properties below only store the value in memory. They are
        ''' never written to the configuration file.
        ''' </summary>
        Public Property ControlPanelDirectory() As String
            Get
                Return mvarControlPanelDirectory
            End Get
            Set(ByVal value As String)
                mvarControlPanelDirectory = value
            End Set
        End Property


        ''' <summary>
        ''' Empty until the working directories are derived from a non-empty root folder at
        ''' construction, or until a caller sets it.
        ''' </summary>
        Public Property DashBoardDirectory() As String
            Get
                Return mvarDashBoardDirectory
            End Get
            Set(ByVal Value As String)
                mvarDashBoardDirectory = Value
            End Set
        End Property

        Public Property DynamicDocumentDirectory() As String
            Get
                Return mvarDynamicDocumentDirectory
            End Get
            Set(ByVal Value As String)
                mvarDynamicDocumentDirectory = Value
            End Set
        End Property


        Public Property StaticReportDirectory() As String
            Get
                Return mvarStaticReportDirectory
            End Get
            Set(ByVal Value As String)
                mvarStaticReportDirectory = Value
            End Set
        End Property

        ''' <summary>
        ''' Starts as String.Empty from its field initializer. Callers treat empty as "no workspace
        ''' folder chosen".
        ''' </summary>
        Public Property WorkspaceDirectory() As String
            Get
                Return mvarWorkspaceDirectory
            End Get
            Set(ByVal Value As String)
                mvarWorkspaceDirectory = Value
            End Set
        End Property

        Public Property EditorsDirectory() As String
            Get
                Return mvarEditorsDirectory
            End Get
            Set(ByVal Value As String)
                mvarEditorsDirectory = Value
            End Set
        End Property

        Public Property DesignersDirectory() As String
            Get
                Return mvarDesignersDirectory
            End Get
            Set(ByVal Value As String)
                mvarDesignersDirectory = Value
            End Set
        End Property

        ''' <summary>
        ''' Like the other folders, it starts empty and is lost when the instance ends unless a
        ''' caller keeps it elsewhere.
        ''' </summary>
        Public Property ABCAnalysisDirectory() As String
            Get
                Return mvarABCAnalysisDirectory
            End Get
            Set(ByVal Value As String)
                mvarABCAnalysisDirectory = Value
            End Set
        End Property
#End Region


    End Class

End Namespace
