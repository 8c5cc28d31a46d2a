' Collects the current user's configuration pieces into one grouped list, lets the user delete
' entries, and writes the result to an XML export file or reads such a file back. m_Load runs as
' the callback of a ConfigurationLoad dialog. Its check boxes decide which parts of
' CPConfiguration.spm-cfg and the other .spm-cfg files, and which control panel files, become list
' items. Each item's Group gives its kind, its Text is the shown value and its Tag carries XML.
' m_Save writes the items group by group under a Root element, and m_Open and m_OpenSingle rebuild
' the list from that layout. Three pieces of state are shared: mvarFilename (empty until a file is
' chosen), mvarDefaultMasterCatalog (the item shown bold and written as the default), and the
' Changed property, which keeps the save controls and the window title in step.
Option Explicit On
Imports System.Xml
Imports System.Windows.Forms
Imports System.IO
Imports GarroTix.CubePlayer.Viewer.ModuleMain
Imports GarroTix.CubePlayer.Viewer

Namespace GarroTix.Utility.Configuration.Forms
Public Class Configuration
    ''' <summary>
    ''' Target file of Save. An empty string means no file has been chosen, so Save goes through
    ''' m_SaveAs and the title shows the new-configuration caption. m_Load clears it, while m_SaveAs
    ''' and m_Open set it.
    ''' </summary>
    Private mvarFilename As String = ""
    ''' <summary>
    ''' Backing field of Changed. FormClosing reads it directly after a save attempt to find out
    ''' whether that save finished.
    ''' </summary>
    Private mvarChanged As Boolean
    ''' <summary>
    ''' The master catalog item that counts as the default. m_Save compares items with it by
    ''' reference, not by text, so it must be one of the ListViewItem objects actually in
    ''' DataCtl.Items.
    ''' </summary>
    Private mvarDefaultMasterCatalog As ListViewItem = Nothing

    ''' <summary>
    ''' Groups are registered first because every loader later looks them up with
    ''' DataCtl.Groups(name). Assigning an item to a group name that was never added would give it a
    ''' null group, and the Group.Name checks in m_Save would then fail.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Each group is added with the same string as key and header, and that string comes from
        ' Main.GetConfigurationGroupTypeName. Loaders and m_Save both find groups through that
        ' string, so the name mapping must stay stable.
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.Designer), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.Designer))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.MasterCatalog), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.MasterCatalog))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.Location), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.Location))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.ControlPanelDefault), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.ControlPanelDefault))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.ControlPanel), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.ControlPanel))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.ExcelFilePath), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.ExcelFilePath))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.DocumentationFilePath), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.DocumentationFilePath))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.DesignerSetting), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.DesignerSetting))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.Connection), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.Connection))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.CubeView), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.CubeView))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.Localization), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.Localization))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.VisualStyle), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.VisualStyle))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.ToolTips), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.ToolTips))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.RibbonMinimized), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.RibbonMinimized))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.QatBelowRibbon), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.QatBelowRibbon))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.QatMenus), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.QatMenus))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.CPDockingWindows), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.CPDockingWindows))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.ToolTips), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.ToolTips))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.GraphSchema), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.GraphSchema))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.DefaultGraphSchema), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.DefaultGraphSchema))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.TableStyle), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.TableStyle))
        DataCtl.Groups.Add(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.GraphStyle), Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.GraphStyle))

        ' The window icon and menu images are borrowed from the main form. The numbers index its
        ' shared 16-pixel image list, so reordering that list changes these images.
        Me.Icon = CType(FormMain.MainForm, Form).Icon
        Me.LoadMenu.Image = ModuleMain.mainForm.ImageList16.Images(175)
        Me.OpenMenu.Image = ModuleMain.mainForm.ImageList16.Images(19)
        Me.SaveMenu.Image = ModuleMain.mainForm.ImageList16.Images(21)
        Me.SaveAsMenu.Image = ModuleMain.mainForm.ImageList16.Images(22)
        Me.DataCtl.SmallImageList = ModuleMain.mainForm.ImageList16

        ' Captions come from the localization resources, with "..." added to the commands that
        ' open a further dialog.
        Me.LoadCtl.Text = My.Resources.CubePlayerLocalization.Z00134_CONFIG_LOAD + "..."
        Me.LoadMenu.Text = My.Resources.CubePlayerLocalization.Z00134_CONFIG_LOAD + "..."
        Me.LoadMenu.ToolTipText = My.Resources.CubePlayerLocalization.Z00134_CONFIG_LOAD + "..."
        Me.OpenCtl.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_OPEN
        Me.OpenMenu.ToolTipText = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_OPEN
        Me.SaveAsCtl.Text = My.Resources.CubePlayerLocalization.LABEL_SAVE_AS + "..."
        Me.SaveAsMenu.ToolTipText = My.Resources.CubePlayerLocalization.LABEL_SAVE_AS + "..."
        Me.SaveMenu.ToolTipText = My.Resources.CubePlayerLocalization.Z00134_SAVE
        Me.DataCtl.Columns(0).Text = My.Resources.CubePlayerLocalization.Z00114_NAME
        Me.DataDeleteCtl.Text = My.Resources.CubePlayerLocalization.Z00134_DELETE + "..."

        ' Setting the property instead of the field runs the setter. That disables every save
        ' control, sets the delete button from the (empty) selection, and shows the
        ' new-configuration title because mvarFilename is still empty.
        Changed = False
    End Sub

    ''' <summary>
    ''' Every change to the flag also refreshes the UI. Save and Save As on both the buttons and the
    ''' menu follow the flag, and the delete button follows the current selection. The title uses
    ''' the file name only; for example, after opening C:\cfg\team.xml it reads "team.xml - "
    ''' followed by the localized configuration caption.
    ''' </summary>
    Public Property Changed() As Boolean
        Get
            Return mvarChanged
        End Get
        Set(ByVal value As Boolean)
            mvarChanged = value
            DataDeleteCtl.Enabled = (DataCtl.SelectedItems.Count > 0)
            SaveCtl.Enabled = mvarChanged
            SaveAsCtl.Enabled = mvarChanged
            SaveMenu.Enabled = mvarChanged
            SaveAsMenu.Enabled = mvarChanged
            If mvarFilename = "" Then
                Me.Text = My.Resources.CubePlayerLocalization.Z00134_CONFIG_NEW
            Else
                Me.Text = (New FileInfo(mvarFilename)).Name + " - " + My.Resources.CubePlayerLocalization.Z00134_CONFIG
            End If
        End Set
    End Property

    ''' <summary>
    ''' Callback that ConfigurationLoad invokes with itself as argument. It rebuilds the list from
    ''' the live configuration files, one section per checked box. Each section reloads its file
    ''' from disk on its own and adds nothing if the file is missing or has no document element.
    ''' Because the filename is cleared and Changed ends as True, the loaded set counts as a new,
    ''' unsaved configuration.
    ''' </summary>
    Private Sub m_Load(ByVal Dialog As ConfigurationLoad)
        Dim tempFile As String = ""
        ' Local copy of the chosen default master catalog. Later sections reset the field, and the
        ' field is restored from this copy just before the method returns.
        Dim defaultMasterCatalog As ListViewItem = Nothing

        ' Clearing the filename makes the next Save ask for a path, so the loaded data can never
        ' overwrite a previously opened export by accident.
        mvarFilename = ""
        DataCtl.Items.Clear()

        ' Master catalogs come from the MasterCatalogs list under Configuration, plus the single
        ' MasterCatalog value that names the current default.
        If Dialog.MasterCatalogsCtl.Checked Then
            If File.Exists(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg") Then
                mvarDefaultMasterCatalog = Nothing
                Dim xmlDoc As XmlDocument = New XmlDocument
                xmlDoc.Load(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg")
                Dim rootNode As XmlNode = xmlDoc.DocumentElement
                If Not rootNode Is Nothing Then
                    Dim userNode As XmlNode = Main.GetUserNode(rootNode)
                    Dim masterCatalogsNode As XmlNode = Main.GetNode(Main.GetNode(userNode, "Configuration"), "MasterCatalogs")
                    ' Children with empty text are skipped. For every other child, the path is
                    ' first rewritten to placeholder form and then captured, so both the shown
                    ' text and the Tag markup carry the placeholder version.
                    For Each node As XmlNode In masterCatalogsNode.ChildNodes
                        If node.InnerText <> "" Then
                            tempFile = CheckIfMyDocumentFolderCPfolder(node.InnerText)
                            ' Writing the normalized path into the node's first child (its text or
                            ' CDATA) is what makes the InnerText and OuterXml read right after it
                            ' return the rewritten value instead of the path on disk.
                            node.ChildNodes(0).Value = tempFile
                            Dim data As ListViewItem = New ListViewItem(node.InnerText)
                            data.Tag = node.OuterXml
                            data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.MasterCatalog))
                            data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.MasterCatalog)
                            ' Each added catalog becomes the provisional default in turn, so if no
                            ' MasterCatalog value matches, the last listed catalog stays the
                            ' default.
                            mvarDefaultMasterCatalog = data
                            DataCtl.Items.Add(data)
                        End If
                    Next
                    ' The single MasterCatalog value is normalized the same way before comparing,
                    ' because the list texts were normalized when added. For example, a raw
                    ' client-folder path matches an item that shows
                    ' "||U||N||CP||CLI||\Catalogs\main".
                    Dim masterCatalogNode As XmlNode = Main.GetNode(Main.GetNode(userNode, "Configuration"), "MasterCatalog")
                    If masterCatalogNode.InnerText <> "" Then
                        Dim notListed As Boolean = True
                        For Each li As ListViewItem In DataCtl.Items
                            If li.Text = CheckIfMyDocumentFolderCPfolder(masterCatalogNode.InnerText) Then
                                ' A listed catalog equal to the configured default becomes the
                                ' default item, and no duplicate entry is added.
                                mvarDefaultMasterCatalog = li
                                notListed = False
                                Exit For
                            End If
                        Next
                        ' A default that is not among the listed catalogs is added as an extra
                        ' catalog item and made the default, so a configured default always shows
                        ' up in the list.
                        If notListed Then
                            tempFile = CheckIfMyDocumentFolderCPfolder(masterCatalogNode.InnerText)
                            masterCatalogNode.ChildNodes(0).Value = tempFile
                            Dim data As ListViewItem = New ListViewItem(masterCatalogNode.InnerText)
                            data.Tag = masterCatalogNode.OuterXml
                            data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.MasterCatalog))
                            data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.MasterCatalog)
                            mvarDefaultMasterCatalog = data
                            DataCtl.Items.Add(data)
                        End If
                    End If
                    If Not mvarDefaultMasterCatalog Is Nothing Then
                        ' The default is marked with a bold copy of its current font. That bold
                        ' font is the only visual sign of the default in the list.
                        mvarDefaultMasterCatalog.Font = New Font(mvarDefaultMasterCatalog.Font, FontStyle.Bold)
                        defaultMasterCatalog = mvarDefaultMasterCatalog
                    End If
                End If
            End If
        End If
        ' The Excel path is accepted only when the element's first child is a CDATA section; any
        ' other layout adds no item. A non-empty value is normalized. An empty value falls back to
        ' the client-folder placeholder followed by "\MyExcelDocuments".
        If Dialog.CheckBoxExcelFilePath.Checked Then
            If File.Exists(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg") Then
                mvarDefaultMasterCatalog = Nothing
                Dim xmlDoc As XmlDocument = New XmlDocument
                xmlDoc.Load(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg")
                Dim rootNode As XmlNode = xmlDoc.DocumentElement
                If Not rootNode Is Nothing Then
                    Dim userNode As XmlNode = Main.GetUserNode(rootNode)
                    Dim mainNode As XmlNode = Main.GetNode(Main.GetNode(userNode, "Configuration"), "ExcelFilePath")
                    Dim tmptext As String = ""
                    If mainNode.ChildNodes.Count > 0 AndAlso mainNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                        Dim cdatanode As XmlCDataSection = CType(mainNode.ChildNodes(0), XmlCDataSection)
                        If Not cdatanode.Value.Equals(String.Empty) Then
                            tempFile = CheckIfMyDocumentFolderCPfolder(cdatanode.Value)
                            tmptext = tempFile
                        Else
                            tmptext = "||U||N||CP||CLI||"
                            tmptext = tmptext + "\MyExcelDocuments"
                        End If
                        If tmptext <> "" Then
                            Dim data As ListViewItem = New ListViewItem(tmptext)
                            ' The Tag keeps the whole element markup as read. m_Save, however,
                            ' writes this single-valued section from the item text, not from the
                            ' Tag.
                            data.Tag = mainNode.OuterXml
                            data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.ExcelFilePath))
                            data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.ExcelFilePath)
                            DataCtl.Items.Add(data)
                        End If
                    End If
                End If
            End If
        End If
        ' The repository location follows the same CDATA rule. Its empty fallback is built on the
        ' player-folder placeholder, not the client one, which gives
        ' "||U||N||CP||\LocalRepository".
        If Dialog.CheckBoxCubePlayerSettings.Checked Then
            If File.Exists(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg") Then
                Dim xmlDoc As XmlDocument = New XmlDocument
                xmlDoc.Load(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg")
                Dim rootNode As XmlNode = xmlDoc.DocumentElement
                If Not rootNode Is Nothing Then
                    Dim userNode As XmlNode = Main.GetUserNode(rootNode)
                    Dim mainNode As XmlNode = Main.GetNode(Main.GetNode(userNode, "Configuration"), "Location")
                    Dim strText As String = ""
                    If mainNode.ChildNodes.Count > 0 AndAlso mainNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                        Dim cdatanode As XmlCDataSection = CType(mainNode.ChildNodes(0), XmlCDataSection)
                        If Not cdatanode.Value.Equals(String.Empty) Then
                            tempFile = CheckIfMyDocumentFolderCPfolder(cdatanode.Value)
                            strText = tempFile
                        Else
                            strText = "||U||N||CP||"
                            strText += "\LocalRepository"
                        End If
                        If Not strText = "" Then
                            Dim data As ListViewItem = New ListViewItem(strText)
                            data.Tag = mainNode.OuterXml
                            data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.Location))
                            data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.Location)
                            DataCtl.Items.Add(data)
                        End If
                    End If
                End If
            End If
        End If
        ' Unlike the Excel path, this section checks for a missing element and missing children
        ' before reading the CDATA. An absent DocumentationFilePath element therefore adds nothing
        ' instead of failing.
        If Dialog.CheckBoxDocumentationFilePath.Checked Then
            If File.Exists(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg") Then
                mvarDefaultMasterCatalog = Nothing
                Dim xmlDoc As XmlDocument = New XmlDocument
                xmlDoc.Load(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg")
                Dim rootNode As XmlNode = xmlDoc.DocumentElement
                If Not rootNode Is Nothing Then
                    Dim userNode As XmlNode = Main.GetUserNode(rootNode)
                    Dim DocumentationFilePathNode As XmlNode = Main.GetNode(Main.GetNode(userNode, "Configuration"), "DocumentationFilePath")
                    Dim tmptext As String = ""
                    If Not DocumentationFilePathNode Is Nothing AndAlso Not DocumentationFilePathNode.ChildNodes Is Nothing AndAlso DocumentationFilePathNode.ChildNodes.Count > 0 AndAlso DocumentationFilePathNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                        Dim cdatanode As XmlCDataSection = CType(DocumentationFilePathNode.ChildNodes(0), XmlCDataSection)
                        If Not cdatanode.Value.Equals(String.Empty) Then
                            tempFile = CheckIfMyDocumentFolderCPfolder(cdatanode.Value)
                            tmptext = tempFile
                        Else
                            tmptext = "||U||N||CP||CLI||"
                            tmptext = tmptext + "\Documentation"
                        End If
                        If tmptext <> "" Then
                            Dim data As ListViewItem = New ListViewItem(tmptext)
                            data.Tag = DocumentationFilePathNode.OuterXml
                            data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.DocumentationFilePath))
                            data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.DocumentationFilePath)
                            DataCtl.Items.Add(data)
                        End If
                    End If
                End If
            End If
        End If
        ' The default graph schema value is kept verbatim without path normalization, since it is
        ' a name rather than a path. Empty CDATA falls back to "Red Sky".
        If Dialog.CheckBoxDocumentationFilePath.Checked Then
            If File.Exists(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg") Then
                Dim xmlDoc As XmlDocument = New XmlDocument
                xmlDoc.Load(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg")
                Dim rootNode As XmlNode = xmlDoc.DocumentElement
                If Not rootNode Is Nothing Then
                    Dim userNode As XmlNode = Main.GetUserNode(rootNode)
                    Dim defaultGraphSchemaNode As XmlNode = Main.GetNode(Main.GetNode(userNode, "Configuration"), "DefaultGraphSchema")
                    Dim tmptext As String = ""
                    If Not defaultGraphSchemaNode Is Nothing AndAlso Not defaultGraphSchemaNode.ChildNodes Is Nothing AndAlso defaultGraphSchemaNode.ChildNodes.Count > 0 AndAlso defaultGraphSchemaNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                        Dim cDataNode As XmlCDataSection = CType(defaultGraphSchemaNode.ChildNodes(0), XmlCDataSection)
                        If Not cDataNode.Value.Equals(String.Empty) Then
                            tmptext = cDataNode.Value
                        Else
                            tmptext = "Red Sky"
                        End If
                        If tmptext <> "" Then
                            Dim data As ListViewItem = New ListViewItem(tmptext)
                            data.Tag = defaultGraphSchemaNode.OuterXml
                            data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.DefaultGraphSchema))
                            data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.DefaultGraphSchema)
                            DataCtl.Items.Add(data)
                        End If
                    End If
                End If
            End If
        End If

        If Dialog.CheckBoxControlPanelDefault.Checked Then
            If File.Exists(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg") Then
                mvarDefaultMasterCatalog = Nothing
                Dim xmlDoc As XmlDocument = New XmlDocument
                xmlDoc.Load(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg")
                Dim rootNode As XmlNode = xmlDoc.DocumentElement
                If Not rootNode Is Nothing Then

                    Dim userNode As XmlNode = Main.GetUserNode(rootNode)
                    Dim controlPanelNode As XmlNode = Main.GetNode(Main.GetNode(userNode, "Configuration"), "ControlPanel")
                    Dim tempText As String = ""
                    If controlPanelNode.ChildNodes.Count > 0 AndAlso controlPanelNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                        Dim cdatanode As XmlCDataSection = CType(controlPanelNode.ChildNodes(0), XmlCDataSection)
                        If Not cdatanode.Value.Equals(String.Empty) Then
                            tempFile = CheckIfMyDocumentFolderCPfolder(cdatanode.Value)
                            tempText = tempFile
                        Else
                            tempText = "||U||N||CP||"
                            tempText += "\LocalRepository\ControlPanel\" + Environment.UserName.ToString + ".controlPanel-cfg"
                        End If
                        If Not tempText = "" Then
                            Dim data As ListViewItem = New ListViewItem(tempText)
                            data.Tag = controlPanelNode.OuterXml
                            data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.ControlPanelDefault))
                            data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.ControlPanelDefault)
                            DataCtl.Items.Add(data)
                        End If
                    End If
                End If
            End If
        End If
        ' The Designer element is read directly under the user node, not under Configuration.
        ' Empty CDATA leaves the text empty, so no Designer item is added and there is no
        ' fallback.
        If Dialog.CheckBoxCubePlayerSettings.Checked Then
            If File.Exists(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg") Then
                mvarDefaultMasterCatalog = Nothing
                Dim xmlDoc As XmlDocument = New XmlDocument
                xmlDoc.Load(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg")
                Dim rootNode As XmlNode = xmlDoc.DocumentElement
                If Not rootNode Is Nothing Then
                    Dim userNode As XmlNode = Main.GetUserNode(rootNode)
                    Dim designerNode As XmlNode = Main.GetNode(userNode, "Designer")
                    Dim strText As String = ""
                    If Not designerNode Is Nothing AndAlso Not designerNode.ChildNodes Is Nothing AndAlso designerNode.ChildNodes.Count > 0 AndAlso designerNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                        Dim cDataNode As XmlCDataSection = CType(designerNode.ChildNodes(0), XmlCDataSection)
                        If Not cDataNode.Value.Equals(String.Empty) Then
                            strText = cDataNode.Value
                        Else
                            strText = ""
                        End If
                        If Not strText = "" Then
                            Dim data As ListViewItem = New ListViewItem(strText)
                            data.Tag = designerNode.OuterXml
                            data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.Designer))
                            data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.Designer)
                            DataCtl.Items.Add(data)
                        End If
                    End If
                End If
            End If
        End If
        ' The localization name is used as stored, and empty CDATA becomes "Default".
        If Dialog.CheckBoxCubePlayerSettings.Checked Then
            If File.Exists(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg") Then
                mvarDefaultMasterCatalog = Nothing
                Dim xmlDoc As XmlDocument = New XmlDocument
                xmlDoc.Load(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg")
                Dim rootNode As XmlNode = xmlDoc.DocumentElement
                If Not rootNode Is Nothing Then
                    Dim userNode As XmlNode = Main.GetUserNode(rootNode)
                    Dim localizationNode As XmlNode = Main.GetNode(Main.GetNode(userNode, "Configuration"), "Localization")
                    Dim strText As String = ""
                    If localizationNode.ChildNodes.Count > 0 AndAlso localizationNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                        Dim cdatanode As XmlCDataSection = CType(localizationNode.ChildNodes(0), XmlCDataSection)
                        If Not cdatanode.Value.Equals(String.Empty) Then
                            strText = cdatanode.Value
                        Else
                            strText = "Default"
                        End If
                        If Not strText = "" Then
                            Dim data As ListViewItem = New ListViewItem(strText)
                            data.Tag = localizationNode.OuterXml
                            data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.Localization))
                            data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.Localization)
                            DataCtl.Items.Add(data)
                        End If
                    End If
                End If
            End If
        End If
        ' The visual style name is used as stored, and empty CDATA falls back to "Office2007Blue".
        If Dialog.CheckBoxCubePlayerSettings.Checked Then
            If File.Exists(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg") Then
                mvarDefaultMasterCatalog = Nothing
                Dim xmlDoc As XmlDocument = New XmlDocument
                xmlDoc.Load(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg")
                Dim rootNode As XmlNode = xmlDoc.DocumentElement
                If Not rootNode Is Nothing Then
                    Dim userNode As XmlNode = Main.GetUserNode(rootNode)
                    Dim controlPanelNode As XmlNode = Main.GetNode(Main.GetNode(userNode, "Configuration"), "VisualStyle")
                    Dim strText As String = ""
                    If controlPanelNode.ChildNodes.Count > 0 AndAlso controlPanelNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                        Dim cdatanode As XmlCDataSection = CType(controlPanelNode.ChildNodes(0), XmlCDataSection)
                        If Not cdatanode.Value.Equals(String.Empty) Then
                            strText = cdatanode.Value
                        Else
                            strText = "Office2007Blue"
                        End If
                        If Not strText = "" Then
                            Dim data As ListViewItem = New ListViewItem(strText)
                            data.Tag = controlPanelNode.OuterXml
                            data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.VisualStyle))
                            data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.VisualStyle)
                            DataCtl.Items.Add(data)
                        End If
                    End If
                End If
            End If
        End If
        ' Empty CDATA falls back to the text "false", which is stored as a string like the other
        ' values.
        If Dialog.CheckBoxCubePlayerSettings.Checked Then
            If File.Exists(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg") Then
                mvarDefaultMasterCatalog = Nothing
                Dim xmlDoc As XmlDocument = New XmlDocument
                xmlDoc.Load(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg")
                Dim rootNode As XmlNode = xmlDoc.DocumentElement
                If Not rootNode Is Nothing Then
                    Dim userNode As XmlNode = Main.GetUserNode(rootNode)
                    Dim qatBelowribbonNode As XmlNode = Main.GetNode(Main.GetNode(userNode, "Configuration"), "QatBelowRibbon")
                    Dim strText As String = ""
                    If qatBelowribbonNode.ChildNodes.Count > 0 AndAlso qatBelowribbonNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                        Dim cdatanode As XmlCDataSection = CType(qatBelowribbonNode.ChildNodes(0), XmlCDataSection)
                        If Not cdatanode.Value.Equals(String.Empty) Then
                            strText = cdatanode.Value
                        Else
                            strText = "false"
                        End If
                        If Not strText = "" Then
                            Dim data As ListViewItem = New ListViewItem(strText)
                            data.Tag = qatBelowribbonNode.OuterXml
                            data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.QatBelowRibbon))
                            data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.QatBelowRibbon)
                            DataCtl.Items.Add(data)
                        End If
                    End If
                End If
            End If
        End If
        ' The quick-access menu list is one semicolon-separated string of menu names. Empty CDATA
        ' falls back to the built-in list shown here, which ends with a trailing semicolon.
        If Dialog.CheckBoxCubePlayerSettings.Checked Then
            If File.Exists(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg") Then
                mvarDefaultMasterCatalog = Nothing
                Dim xmlDoc As XmlDocument = New XmlDocument
                xmlDoc.Load(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg")
                Dim rootNode As XmlNode = xmlDoc.DocumentElement
                If Not rootNode Is Nothing Then
                    Dim userNode As XmlNode = Main.GetUserNode(rootNode)
                    Dim qatMenusNode As XmlNode = Main.GetNode(Main.GetNode(userNode, "Configuration"), "QatMenus")
                    Dim strText As String = ""
                    If qatMenusNode.ChildNodes.Count > 0 AndAlso qatMenusNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                        Dim cdatanode As XmlCDataSection = CType(qatMenusNode.ChildNodes(0), XmlCDataSection)
                        If Not cdatanode.Value.Equals(String.Empty) Then
                            strText = cdatanode.Value
                        Else
                            strText = "MenuFileSave;MenuFileSaveAs;MenuEditUndo;MenuEditRedo;MenuFilePrintPrint;MenuGraph2DDisplay;MenuWindowsNewDocument;MenuFileRun;MenuEditRefresh;"
                        End If
                        If Not strText = "" Then
                            Dim data As ListViewItem = New ListViewItem(strText)
                            data.Tag = qatMenusNode.OuterXml
                            data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.QatMenus))
                            data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.QatMenus)
                            DataCtl.Items.Add(data)
                        End If
                    End If
                End If
            End If
        End If
        ' Empty CDATA falls back to the text "false".
        If Dialog.CheckBoxCubePlayerSettings.Checked Then
            If File.Exists(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg") Then
                mvarDefaultMasterCatalog = Nothing
                Dim xmlDoc As XmlDocument = New XmlDocument
                xmlDoc.Load(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg")
                Dim rootNode As XmlNode = xmlDoc.DocumentElement
                If Not rootNode Is Nothing Then
                    Dim userNode As XmlNode = Main.GetUserNode(rootNode)
                    Dim ribbonMinimized As XmlNode = Main.GetNode(Main.GetNode(userNode, "Configuration"), "RibbonMinimized")
                    Dim strText As String = ""
                    If ribbonMinimized.ChildNodes.Count > 0 AndAlso ribbonMinimized.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                        Dim cdatanode As XmlCDataSection = CType(ribbonMinimized.ChildNodes(0), XmlCDataSection)
                        If Not cdatanode.Value.Equals(String.Empty) Then
                            strText = cdatanode.Value
                        Else
                            strText = "false"
                        End If
                        If Not strText = "" Then
                            Dim data As ListViewItem = New ListViewItem(strText)
                            data.Tag = ribbonMinimized.OuterXml
                            data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.RibbonMinimized))
                            data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.RibbonMinimized)
                            DataCtl.Items.Add(data)
                        End If
                    End If
                End If
            End If
        End If
        ' ToolTips is read from the element's first attribute instead of its content. An element
        ' without attributes adds no item, and m_Save and m_OpenSingle keep to the same attribute
        ' form.
        If Dialog.CheckBoxCubePlayerSettings.Checked Then
            If File.Exists(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg") Then
                mvarDefaultMasterCatalog = Nothing
                Dim xmlDoc As XmlDocument = New XmlDocument
                xmlDoc.Load(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg")
                Dim rootNode As XmlNode = xmlDoc.DocumentElement
                If Not rootNode Is Nothing Then
                    Dim userNode As XmlNode = Main.GetUserNode(rootNode)
                    Dim toolTipsNode As XmlNode = Main.GetNode(Main.GetNode(userNode, "Configuration"), "ToolTips")
                    Dim strText As String = ""
                    If Not toolTipsNode Is Nothing AndAlso Not toolTipsNode.Attributes Is Nothing AndAlso toolTipsNode.Attributes.Count > 0 Then
                        If Not toolTipsNode.Attributes(0).Value Is Nothing Then
                            strText = toolTipsNode.Attributes(0).Value
                        Else
                            strText = "false"
                        End If
                        If Not strText = "" Then
                            Dim data As ListViewItem = New ListViewItem(strText)
                            data.Tag = toolTipsNode.OuterXml
                            data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.ToolTips))
                            data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.ToolTips)
                            DataCtl.Items.Add(data)
                        End If
                    End If
                End If
            End If
        End If
        ' An item is added only when the element has exactly four child nodes. Their Value strings
        ' are joined in order. Text and CDATA children add their content, while element children
        ' have no Value and add nothing.
        If Dialog.CheckBoxCubePlayerSettings.Checked Then
            If File.Exists(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg") Then
                mvarDefaultMasterCatalog = Nothing
                Dim xmlDoc As XmlDocument = New XmlDocument
                xmlDoc.Load(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg")
                Dim rootNode As XmlNode = xmlDoc.DocumentElement
                If Not rootNode Is Nothing Then

                    Dim userNode As XmlNode = Main.GetUserNode(rootNode)
                    Dim cpDockingWindowsNode As XmlNode = Main.GetNode(Main.GetNode(userNode, "Configuration"), "CPDockingWindows")
                    Dim strText As String = ""
                    If Not cpDockingWindowsNode Is Nothing AndAlso Not cpDockingWindowsNode.ChildNodes Is Nothing AndAlso cpDockingWindowsNode.ChildNodes.Count = 4 Then
                        Dim tmpValue As String = ""
                        For Each node As XmlNode In cpDockingWindowsNode.ChildNodes
                            tmpValue += node.Value
                        Next


                        ' When nothing was gathered, the list shows the default four-option
                        ' markup, which is held as plain text.
                        If Not String.IsNullOrEmpty(tmpValue) Then
                            strText = tmpValue
                        Else
                            strText = "<Workspace value=""TRUE"" /><Registered value=""TRUE"" /><DWOptions value=""WSAboveRS"" /><SaveWindowLayout value=""FALSE"" />"
                        End If
                        If Not strText = "" Then
                            Dim data As ListViewItem = New ListViewItem(strText)
                            data.Tag = cpDockingWindowsNode.OuterXml
                            data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.CPDockingWindows))
                            data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.CPDockingWindows)
                            DataCtl.Items.Add(data)
                        End If
                    End If
                End If
            End If
        End If

        ' All query designer settings travel as one item with a fixed label. Its Tag carries the
        ' whole QueryDesigner element, and this section has no existence check on the node before
        ' OuterXml is read.
        If Dialog.DesignerSettingsCtl.Checked Then
            If File.Exists(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg") Then
                Dim xmlDoc As XmlDocument = New XmlDocument
                xmlDoc.Load(Main.CubePlayerClientFolder + "\CPConfiguration.spm-cfg")
                Dim rootNode As XmlNode = xmlDoc.DocumentElement
                If Not rootNode Is Nothing Then
                    Dim userNode As XmlNode = Main.GetUserNode(rootNode)
                    Dim designerSettingsNode As XmlNode = Main.GetNode(Main.GetNode(userNode, "Configuration"), "QueryDesigner")
                    Dim data As ListViewItem = New ListViewItem("Designer Settings")
                    data.Tag = designerSettingsNode.OuterXml
                    data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.DesignerSetting))
                    data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.DesignerSetting)
                    DataCtl.Items.Add(data)
                End If
            End If
        End If

        ' Connections come from a separate file. Each child of RegisteredConnections becomes an
        ' item named by the text of its DisplayName child, and its Tag carries the full connection
        ' markup.
        If Dialog.RegisteredConnectionsCtl.Checked Then
            If File.Exists(Main.CubePlayerClientFolder + "\RegisteredConnections.spm-cfg") Then
                Dim xmlDoc As XmlDocument = New XmlDocument
                xmlDoc.Load(Main.CubePlayerClientFolder + "\RegisteredConnections.spm-cfg")
                Dim rootNode As XmlNode = xmlDoc.DocumentElement
                If Not rootNode Is Nothing Then
                    Dim userNode As XmlNode = Main.GetUserNode(rootNode)
                    Dim registeredConnectionsNode As XmlNode = Main.GetNode(userNode, "RegisteredConnections")
                    For Each node As XmlNode In registeredConnectionsNode.ChildNodes
                        Dim data As ListViewItem = New ListViewItem(Main.GetNode(node, "DisplayName").InnerText)
                        data.Tag = node.OuterXml
                        data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.Connection))
                        data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.Connection)
                        DataCtl.Items.Add(data)
                    Next
                End If
            End If
        End If

        ' Control panels are the files found in the player folder's repository, not the client
        ' folder. Every file there is parsed as XML and its document element becomes the Tag. A
        ' file that cannot be parsed throws from Load and ends m_Load early, so the dialog close
        ' and Changed update at the end are not reached.
        If Dialog.ControlPanelsCtl.Checked Then
            If System.IO.Directory.Exists(Main.CubePlayerFolder + "\LocalRepository\ControlPanel") Then
                Dim DirectoryDefault As DirectoryInfo = New System.IO.DirectoryInfo(Main.CubePlayerFolder + "\LocalRepository\ControlPanel")
                For Each file As FileInfo In DirectoryDefault.GetFiles()
                    Dim data As ListViewItem = New ListViewItem(Main.GetFileName(file))
                    Dim root As XmlDocument = New XmlDocument
                    root.Load(file.FullName)
                    data.Tag = root.DocumentElement.OuterXml
                    data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.ControlPanel))
                    data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.ControlPanel)
                    DataCtl.Items.Add(data)
                Next
            End If
        End If

        ' Each table style child must carry a name attribute, which becomes the item text. A child
        ' without one makes the attribute lookup return Nothing and the Value read throw.
        If Dialog.TableStylesCtl.Checked Then
            If File.Exists(Main.CubePlayerClientFolder + "\RegisteredTableStyles.spm-cfg") Then
                Dim xmlDoc As XmlDocument = New XmlDocument
                xmlDoc.Load(Main.CubePlayerClientFolder + "\RegisteredTableStyles.spm-cfg")
                Dim rootNode As XmlNode = xmlDoc.DocumentElement
                If Not rootNode Is Nothing Then
                    Dim userNode As XmlNode = Main.GetUserNode(rootNode)
                    Dim queryTableStylesNode As XmlNode = Main.GetNode(userNode, "QueryTableStyles")
                    For Each node As XmlNode In queryTableStylesNode.ChildNodes
                        Dim data As ListViewItem = New ListViewItem(node.Attributes("name").Value)
                        data.Tag = node.OuterXml
                        data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.TableStyle))
                        data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.TableStyle)
                        DataCtl.Items.Add(data)
                    Next
                End If
            End If
        End If
        ' Graph styles come from their own file, spelled exactly as shown. Each child of
        ' CPGraph2DSettings is named by its name attribute.
        If Dialog.GraphStylesCtl.Checked Then
            If File.Exists(Main.CubePlayerClientFolder + "\RegisteredGraphSetings.spm-cfg") Then
                Dim xmlDoc As XmlDocument = New XmlDocument
                xmlDoc.Load(Main.CubePlayerClientFolder + "\RegisteredGraphSetings.spm-cfg")
                Dim rootNode As XmlNode = xmlDoc.DocumentElement
                If Not rootNode Is Nothing Then
                    Dim userNode As XmlNode = Main.GetUserNode(rootNode)
                    Dim cpGraph2DSettingsNode As XmlNode = Main.GetNode(userNode, "CPGraph2DSettings")
                    For Each node As XmlNode In cpGraph2DSettingsNode.ChildNodes
                        Dim data As ListViewItem = New ListViewItem(node.Attributes("name").Value)
                        data.Tag = node.OuterXml
                        data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.GraphStyle))
                        data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.GraphStyle)
                        DataCtl.Items.Add(data)
                    Next
                End If
            End If
        End If

        ' Cube views sit seven levels below RegisteredServers, and only nodes at the seventh level
        ' become items. The label joins the name attributes of levels one, three, five and seven
        ' with dots; for example, levels named S1, Sales, Cube and View give "S1.Sales.Cube.View".
        ' Levels two, four and six are only walked through.
        If Dialog.CubeViewsCtl.Checked Then
            If File.Exists(Main.CubePlayerClientFolder + "\RegisteredCubeViews.spm-cfg") Then
                Dim xmlDoc As XmlDocument = New XmlDocument
                xmlDoc.Load(Main.CubePlayerClientFolder + "\RegisteredCubeViews.spm-cfg")
                Dim rootNode As XmlNode = xmlDoc.DocumentElement
                If Not rootNode Is Nothing Then
                    Dim registeredServerNode As XmlNode = Main.GetNode(rootNode, "RegisteredServers")
                    For Each node As XmlNode In registeredServerNode.ChildNodes
                        For Each node2 As XmlNode In node.ChildNodes
                            For Each node3 As XmlNode In node2.ChildNodes
                                For Each node4 As XmlNode In node3.ChildNodes
                                    For Each node5 As XmlNode In node4.ChildNodes
                                        For Each node6 As XmlNode In node5.ChildNodes
                                            For Each node7 As XmlNode In node6.ChildNodes
                                                Dim data As ListViewItem = New ListViewItem(node.Attributes("name").Value + "." + node3.Attributes("name").Value + "." + node5.Attributes("name").Value + "." + node7.Attributes("name").Value)
                                                data.Tag = node7.OuterXml
                                                data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.CubeView))
                                                data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.CubeView)
                                                DataCtl.Items.Add(data)
                                            Next
                                        Next
                                    Next
                                Next
                            Next
                        Next
                    Next
                End If
            End If
        End If

        ' Restores the default found in the master catalog section, because the later sections
        ' cleared the field.
        mvarDefaultMasterCatalog = defaultMasterCatalog
        Dialog.Close()
        ' Marks the freshly loaded set as unsaved, which enables Save and Save As and shows the
        ' new-configuration title.
        Changed = True
    End Sub

    ''' <summary>
    ''' Replaces a known installation prefix with a placeholder so the stored path does not depend
    ''' on where the folders are. The match ignores case, and the client folder is tried first. For
    ''' example, with the client folder C:\CP\Client, the input c:\cp\client\Docs becomes
    ''' "||U||N||CP||CLI||\Docs".
    ''' </summary>
    Private Function CheckIfMyDocumentFolderCPfolder(ByVal foldername As String) As String
        Dim tmpstring As String = ""
        Try
            ' Because the client folder is checked before the player folder, a path that starts
            ' with both gets the client placeholder.
            If foldername.ToUpper.StartsWith(Main.CubePlayerClientFolder.ToUpper) Then
                tmpstring = foldername.Substring(Main.CubePlayerClientFolder.Length, foldername.Length - Main.CubePlayerClientFolder.Length)
                tmpstring = "||U||N||CP||CLI||" + tmpstring
                Return tmpstring
            ElseIf foldername.ToUpper.StartsWith(Main.CubePlayerFolder.ToUpper) Then
                tmpstring = foldername.Substring(Main.CubePlayerFolder.Length, foldername.Length - Main.CubePlayerFolder.Length)
                tmpstring = "||U||N||CP||" + tmpstring
                Return tmpstring
            Else
                ' Paths outside both folders are returned unchanged, so the stored value is still
                ' an absolute path.
                Return foldername
            End If
        Catch ex As Exception
            Return foldername
        End Try
    End Function

    ''' <summary>
    ''' The file is saved only when the dialog returns OK. On cancel, the filename and the Changed
    ''' flag stay as they were, and FormClosing relies on that to keep the form open.
    ''' </summary>
    Private Sub m_SaveAs()
        Dim Dialog As SaveFileDialog = New SaveFileDialog

        ' Offers XML files with an "all files" fallback. The dialog does not add an extension of
        ' its own here, so the chosen name is used as typed.
        Dialog.Filter = "XML Files (*.xml)| *.xml| All Files (*.*) | *.*"

        If Dialog.ShowDialog() = DialogResult.OK Then
            mvarFilename = Dialog.FileName
            m_Save()
        End If
    End Sub

    ''' <summary>
    ''' Builds a new document from the list alone, so nothing from a previously opened file survives
    ''' unless it is still an item. The declaration names Windows-1250, and XmlDocument.Save uses
    ''' that encoding when writing to the file. Sections are written in the fixed order below, and
    ''' m_Open reads them by name.
    ''' </summary>
    Private Sub m_Save()
        Dim xmlDoc As XmlDocument = New XmlDocument
        Dim xmlDeclaration As XmlNode = xmlDoc.CreateXmlDeclaration("1.0", "Windows-1250", Nothing)
        xmlDoc.AppendChild(xmlDeclaration)

        Dim root As XmlNode = xmlDoc.CreateElement("Root")
        xmlDoc.AppendChild(root)

        ' The default catalog is recorded as a default attribute holding its text. Each catalog
        ' becomes a MasterCatalog child keyed by its name, and its Tag markup is parsed into it as
        ' child content. m_Open later compares the inner MasterCatalog text with that attribute.
        Dim mainNode = Main.GetNode(root, "MasterCatalogs")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.MasterCatalog) Then
                If data Is mvarDefaultMasterCatalog Then
                    Dim attr As XmlAttribute = Main.GetAttribute(mainNode, "default")
                    attr.Value = data.Text
                End If
                Dim node = Main.GetNode(mainNode, "MasterCatalog", "name", data.Text)
                ' Assigning InnerXml parses the Tag string, so the Tag must hold well-formed
                ' markup. The catalog items from m_Load and m_Open both do.
                node.InnerXml = CType(data.Tag, String)
            End If
        Next
        ' Single-valued sections write only the first item of their group and then stop, so any
        ' further items of that kind are dropped from the file.
        mainNode = Main.GetNode(root, "ExcelFilePath")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.ExcelFilePath) Then
                Dim node = Main.GetNode(mainNode, "ExcelFilePath", "name", "ExcelFilePath")
                node.InnerText = ""
                ' The item text is parsed as XML content. A value containing "<" or "&" therefore
                ' changes the markup or makes the assignment throw, while a plain path such as
                ' "||U||N||CP||CLI||\MyExcelDocuments" is stored as text.
                node.InnerXml = data.Text
                Exit For
            End If
        Next

        mainNode = Main.GetNode(root, "DocumentationFilePath")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.DocumentationFilePath) Then
                Dim node = Main.GetNode(mainNode, "DocumentationFilePath", "name", "DocumentationFilePath")
                node.InnerXml = data.Text
                Exit For
            End If
        Next

        mainNode = Main.GetNode(root, "Location")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.Location) Then
                Dim node = Main.GetNode(mainNode, "Location", "name", "Location")
                node.InnerXml = data.Text
                Exit For
            End If
        Next
        mainNode = Main.GetNode(root, "DefaultGraphSchema")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.DefaultGraphSchema) Then
                Dim node = Main.GetNode(mainNode, "DefaultGraphSchema", "name", "DefaultGraphSchema")
                node.InnerXml = data.Text
                Exit For
            End If
        Next
        mainNode = Main.GetNode(root, "VisualStyle")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.VisualStyle) Then
                Dim node = Main.GetNode(mainNode, "VisualStyle", "name", "VisualStyle")
                node.InnerXml = data.Text
                Exit For
            End If
        Next
        mainNode = Main.GetNode(root, "QatMenus")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.QatMenus) Then
                Dim node = Main.GetNode(mainNode, "QatMenus", "name", "QatMenus")
                node.InnerXml = data.Text
                Exit For
            End If
        Next
        mainNode = Main.GetNode(root, "CPDockingWindows")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.CPDockingWindows) Then
                Dim node = Main.GetNode(mainNode, "CPDockingWindows", "name", "CPDockingWindows")
                node.InnerXml = data.Text
                Exit For
            End If
        Next
        ' ToolTips is stored as a value attribute on the section itself with no child element.
        ' m_OpenSingle falls back to that attribute when the section has no children.
        mainNode = Main.GetNode(root, "ToolTips")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.ToolTips) Then
                Main.GetAttribute(mainNode, "value").Value = data.Text
                Exit For
            End If
        Next
        mainNode = Main.GetNode(root, "QatBelowRibbon")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.QatBelowRibbon) Then
                Dim node = Main.GetNode(mainNode, "QatBelowRibbon", "name", "QatBelowRibbon")
                node.InnerXml = data.Text
                Exit For
            End If
        Next
        mainNode = Main.GetNode(root, "Localization")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.Localization) Then
                Dim node = Main.GetNode(mainNode, "Localization", "name", "Localization")
                node.InnerXml = data.Text
                Exit For
            End If
        Next
        mainNode = Main.GetNode(root, "RibbonMinimized")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.RibbonMinimized) Then
                Dim node = Main.GetNode(mainNode, "RibbonMinimized", "name", "RibbonMinimized")
                node.InnerXml = data.Text
                Exit For
            End If
        Next
        mainNode = Main.GetNode(root, "CPDockingWindows")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.CPDockingWindows) Then
                Dim node = Main.GetNode(mainNode, "CPDockingWindows", "name", "CPDockingWindows")
                node.InnerXml = data.Text
                Exit For
            End If
        Next
        mainNode = Main.GetNode(root, "ControlPanel")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.ControlPanelDefault) Then
                Dim node = Main.GetNode(mainNode, "ControlPanel", "name", "ControlPanel")
                node.InnerText = ""
                node.InnerXml = data.Text
                Exit For
            End If
        Next
        mainNode = Main.GetNode(root, "Designer")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.Designer) Then
                Dim node = Main.GetNode(mainNode, "Designer", "name", "Designer")
                node.InnerText = ""
                node.InnerXml = data.Text
                Exit For
            End If
        Next
        ' Multi-valued sections write every item of their group as a child keyed by the item's
        ' text. Each child receives the Tag markup as its content.
        mainNode = Main.GetNode(root, "DesignerSettings")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.DesignerSetting) Then
                Dim node As XmlNode = Main.GetNode(mainNode, "DesignerSetting", "name", data.Text)
                node.InnerXml = CType(data.Tag, String)
            End If
        Next

        mainNode = Main.GetNode(root, "Connections")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.Connection) Then
                Dim node = Main.GetNode(mainNode, "Connection", "name", data.Text)
                node.InnerXml = CType(data.Tag, String)
            End If
        Next

        ' Each control panel entry also gets an extension attribute, which records the file
        ' extension of the repository files it came from.
        mainNode = Main.GetNode(root, "ControlPanels")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.ControlPanel) Then
                Dim node = Main.GetNode(mainNode, "ControlPanel", "name", data.Text)
                Dim attr As XmlAttribute = Main.GetAttribute(node, "extension")
                attr.Value = "controlPanel-cfg"
                node.InnerXml = CType(data.Tag, String)
            End If
        Next

        mainNode = Main.GetNode(root, "TableStyles")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.TableStyle) Then
                Dim node As XmlNode = Main.GetNode(mainNode, "TableStyle", "name", data.Text)
                node.InnerXml = CType(data.Tag, String)
            End If
        Next

        mainNode = Main.GetNode(root, "GraphStyles")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.GraphStyle) Then
                Dim node As XmlNode = Main.GetNode(mainNode, "GraphStyle", "name", data.Text)
                node.InnerXml = CType(data.Tag, String)
            End If
        Next

        mainNode = Main.GetNode(root, "CubeViews")
        For Each data As ListViewItem In DataCtl.Items
            If data.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.CubeView) Then
                Dim node As XmlNode = Main.GetNode(mainNode, "CubeView", "name", data.Text)
                node.InnerXml = CType(data.Tag, String)
            End If
        Next

        ' The file is written first. Only after that does Changed become False, so a failed write
        ' leaves the form marked as unsaved.
        xmlDoc.Save(mvarFilename)
        ' Resetting the flag disables the save controls and puts the saved file name into the
        ' title.
        Changed = False
    End Sub

    ''' <summary>
    ''' Replaces the whole list with the contents of an export file written by m_Save. Cancelling
    ''' the dialog leaves the list and the filename untouched.
    ''' </summary>
    Private Sub m_Open()
        Dim Dialog As OpenFileDialog = New OpenFileDialog
        With Dialog
            .Filter = "XML Files (*.xml)| *.xml| All Files (*.*) | *.*"

            If .ShowDialog() = DialogResult.OK Then
                mvarDefaultMasterCatalog = Nothing
                DataCtl.Items.Clear()

                Dim xmlDoc As XmlDocument = New XmlDocument
                ' With no resolver, loading does not fetch external DTDs or other resources named
                ' in the chosen file.
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(.FileName)

                Dim rootNode As XmlNode = xmlDoc.DocumentElement
                If Not rootNode Is Nothing Then
                    ' Each catalog child's name attribute becomes the item text, and its inner
                    ' markup becomes the Tag, which matches what m_Save parsed in. A catalog whose
                    ' inner MasterCatalog text equals the default attribute becomes the bold
                    ' default; with a default of "||U||N||CP||CLI||\Catalogs\main", the child
                    ' holding that path is the one marked.
                    Dim mainNode = Main.GetNode(rootNode, "MasterCatalogs")
                    Dim default_value As String = Main.GetAttribute(mainNode, "default").Value
                    For Each node As XmlNode In mainNode.ChildNodes
                        Dim data As ListViewItem = New ListViewItem(node.Attributes("name").Value)
                        data.Tag = node.InnerXml
                        data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.MasterCatalog))
                        data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.MasterCatalog)
                        If Main.GetNode(node, "MasterCatalog").InnerText = default_value Then
                            mvarDefaultMasterCatalog = data
                            mvarDefaultMasterCatalog.Font = New Font(data.Font, FontStyle.Bold)
                        End If
                        DataCtl.Items.Add(data)
                    Next

                    ' The single-valued sections are read in this order, and that order is also
                    ' the order they appear in the list.
                    m_OpenSingle(rootNode, "ExcelFilePath", Main.ConfigurationTypeEnum.ExcelFilePath)
                    m_OpenSingle(rootNode, "DocumentationFilePath", Main.ConfigurationTypeEnum.DocumentationFilePath)
                    m_OpenSingle(rootNode, "Location", Main.ConfigurationTypeEnum.Location)
                    m_OpenSingle(rootNode, "DefaultGraphSchema", Main.ConfigurationTypeEnum.DefaultGraphSchema)
                    m_OpenSingle(rootNode, "VisualStyle", Main.ConfigurationTypeEnum.VisualStyle)
                    m_OpenSingle(rootNode, "QatMenus", Main.ConfigurationTypeEnum.QatMenus)
                    m_OpenSingle(rootNode, "CPDockingWindows", Main.ConfigurationTypeEnum.CPDockingWindows)
                    m_OpenSingle(rootNode, "ToolTips", Main.ConfigurationTypeEnum.ToolTips)
                    m_OpenSingle(rootNode, "QatBelowRibbon", Main.ConfigurationTypeEnum.QatBelowRibbon)
                    m_OpenSingle(rootNode, "Localization", Main.ConfigurationTypeEnum.Localization)
                    m_OpenSingle(rootNode, "RibbonMinimized", Main.ConfigurationTypeEnum.RibbonMinimized)
                    m_OpenSingle(rootNode, "ControlPanel", Main.ConfigurationTypeEnum.ControlPanelDefault)
                    m_OpenSingle(rootNode, "Designer", Main.ConfigurationTypeEnum.Designer)

                    ' Multi-valued sections are read back as one item per child, named by its name
                    ' attribute, with the child's inner markup as the Tag. This is the reverse of
                    ' what m_Save writes.
                    mainNode = Main.GetNode(rootNode, "DesignerSettings")
                    For Each node As XmlNode In mainNode.ChildNodes
                        Dim data As ListViewItem = New ListViewItem(node.Attributes("name").Value)
                        data.Tag = node.InnerXml
                        data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.DesignerSetting))
                        data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.DesignerSetting)
                        DataCtl.Items.Add(data)
                    Next

                    mainNode = Main.GetNode(rootNode, "Connections")
                    For Each node As XmlNode In mainNode.ChildNodes
                        Dim data As ListViewItem = New ListViewItem(node.Attributes("name").Value)
                        data.Tag = node.InnerXml
                        data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.Connection))
                        data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.Connection)
                        DataCtl.Items.Add(data)
                    Next

                    mainNode = Main.GetNode(rootNode, "ControlPanels")
                    For Each node As XmlNode In mainNode.ChildNodes
                        Dim data As ListViewItem = New ListViewItem(node.Attributes("name").Value)
                        data.Tag = node.InnerXml
                        data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.ControlPanel))
                        data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.ControlPanel)
                        DataCtl.Items.Add(data)
                    Next

                    mainNode = Main.GetNode(rootNode, "TableStyles")
                    For Each node As XmlNode In mainNode.ChildNodes
                        Dim data As ListViewItem = New ListViewItem(node.Attributes("name").Value)
                        data.Tag = node.InnerXml
                        data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.TableStyle))
                        data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.TableStyle)
                        DataCtl.Items.Add(data)
                    Next

                    mainNode = Main.GetNode(rootNode, "GraphStyles")
                    For Each node As XmlNode In mainNode.ChildNodes
                        Dim data As ListViewItem = New ListViewItem(node.Attributes("name").Value)
                        data.Tag = node.InnerXml
                        data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.GraphStyle))
                        data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.GraphStyle)
                        DataCtl.Items.Add(data)
                    Next

                    mainNode = Main.GetNode(rootNode, "CubeViews")
                    For Each node As XmlNode In mainNode.ChildNodes
                        Dim data As ListViewItem = New ListViewItem(node.Attributes("name").Value)
                        data.Tag = node.InnerXml
                        data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.CubeView))
                        data.ImageIndex = Main.GetConfigurationImageIndex(Main.ConfigurationTypeEnum.CubeView)
                        DataCtl.Items.Add(data)
                    Next

                End If
                ' The opened file becomes the Save target, and the unchanged state shows its name
                ' in the title.
                mvarFilename = .FileName
                Changed = False
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reads back the first entry of a single-valued section written by m_Save. ToolTips is
    ''' written as the section's value attribute instead of a child.
    ''' </summary>
    Private Sub m_OpenSingle(ByVal rootNode As XmlNode, ByVal sectionName As String, ByVal typeValue As Main.ConfigurationTypeEnum)
        ' The section is expected to exist; m_Save always writes every section name read here.
        Dim sectionNode As XmlNode = Main.GetNode(rootNode, sectionName)
        Dim text As String = Nothing
        If sectionNode.HasChildNodes Then
            ' The first child is the value element written by m_Save, and its inner markup is the
            ' stored text, so only the first entry of a section is recovered.
            text = sectionNode.FirstChild.InnerXml
        ElseIf Not sectionNode.Attributes("value") Is Nothing Then
            text = sectionNode.Attributes("value").Value
        End If
        ' A section with no child and no value attribute adds no item. Here the Tag is the same
        ' text rather than element markup, which is harmless because m_Save writes these sections
        ' from the item text.
        If Not text Is Nothing Then
            Dim data As ListViewItem = New ListViewItem(text)
            data.Tag = text
            data.Group = DataCtl.Groups(Main.GetConfigurationGroupTypeName(typeValue))
            data.ImageIndex = Main.GetConfigurationImageIndex(typeValue)
            DataCtl.Items.Add(data)
        End If
    End Sub

    ''' <summary>
    ''' Import is handed to Main.Import with the chosen file and does not touch the list. Changed is
    ''' then set to False, which disables saving and refreshes the title.
    ''' </summary>
    Private Sub m_Import()
        Dim Dialog As OpenFileDialog = New OpenFileDialog
        With Dialog
            If .ShowDialog() = DialogResult.OK Then
                Dim ConfigMain As Main = New Main
                ConfigMain.Import(.FileName)
                Changed = False
            End If
        End With
    End Sub

#Region "Controls Procedures"
    ''' <summary>
    ''' The load dialog is shown modeless, owned by this form, and receives m_Load as its callback.
    ''' It is centered over this form; for example, a form at left 100 and width 800 with a 400-wide
    ''' dialog puts the dialog at left 300. The position is assigned both before and after Show.
    ''' </summary>
    Private Sub LoadCtl_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LoadCtl.Click
        With New ConfigurationLoad(AddressOf m_Load)
            .Location = New Point(Me.Left + CInt((Me.Width - .Width) / 2), Me.Top + CInt((Me.Height - .Height) / 2))
            .Show(Me)
            .Location = New Point(Me.Left + CInt((Me.Width - .Width) / 2), Me.Top + CInt((Me.Height - .Height) / 2))
        End With
    End Sub

    ''' <summary>
    ''' Asks once for all selected items, joining their names with "', '" (for example "A', 'B") for
    ''' the localized question. Only a Yes removes them and marks the configuration as changed.
    ''' </summary>
    Private Sub DataDeleteCtl_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DataDeleteCtl.Click
        Dim Names As String
        Dim Temp As ListViewItem
        If DataCtl.SelectedItems.Count > 0 Then
            Names = ""
            For Each Temp In DataCtl.SelectedItems
                If Names.Length > 0 Then
                    Names &= "', '"
                End If
                Names &= Temp.Text
            Next
            If MessageBox.Show(String.Format(My.Resources.CubePlayerLocalization.Z00133_DELETE_QUESTION_NAMES, Names), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                For Each Temp In DataCtl.SelectedItems
                    Temp.Remove()
                Next
                Changed = True
            End If
        End If
    End Sub

    Private Sub OpenCtl_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpenCtl.Click
        m_Open()
    End Sub

    ''' <summary>
    ''' With no file chosen yet, Save behaves like Save As, so the user is asked for a path the
    ''' first time.
    ''' </summary>
    Private Sub SaveCtl_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveCtl.Click
        If mvarFilename = "" Then
            m_SaveAs()
        Else
            m_Save()
        End If
    End Sub

    Private Sub SaveAsCtl_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveAsCtl.Click
        m_SaveAs()
    End Sub

    Private Sub ImportCtl_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ImportCtl.Click
        m_Import()
    End Sub

    ''' <summary>
    ''' Same modeless, centered load dialog as the button, reached from the menu.
    ''' </summary>
    Private Sub LoadMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LoadMenu.Click
        With New ConfigurationLoad(AddressOf m_Load)
            .Location = New Point(Me.Left + CInt((Me.Width - .Width) / 2), Me.Top + CInt((Me.Height - .Height) / 2))
            .Show(Me)
            .Location = New Point(Me.Left + CInt((Me.Width - .Width) / 2), Me.Top + CInt((Me.Height - .Height) / 2))
        End With
    End Sub

    Private Sub OpenMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpenMenu.Click
        m_Open()
    End Sub

    ''' <summary>
    ''' Menu copy of the Save button's routing between m_SaveAs and m_Save.
    ''' </summary>
    Private Sub SaveMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveMenu.Click
        If mvarFilename = "" Then
            m_SaveAs()
        Else
            m_Save()
        End If
    End Sub

    Private Sub SaveAsMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveAsMenu.Click
        m_SaveAs()
    End Sub


#End Region

    ''' <summary>
    ''' Keeps the delete button in step with the selection between changes of the Changed flag,
    ''' which also sets it.
    ''' </summary>
    Private Sub DataCtl_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DataCtl.SelectedIndexChanged
        DataDeleteCtl.Enabled = DataCtl.SelectedItems.Count > 0
    End Sub

    ''' <summary>
    ''' With unsaved changes, the user chooses Yes (save, then close), No (close without saving) or
    ''' Cancel (stay open).
    ''' </summary>
    Private Sub Configuration_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            Dim Result As DialogResult
            If mvarChanged Then
                Result = MessageBox.Show(My.Resources.CubePlayerLocalization.Z00133_SAVE_CHANGES_QUESTION, Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                If Result = DialogResult.Yes Then
                    If mvarFilename = "" Then
                        m_SaveAs()
                    Else
                        m_Save()
                    End If
                    ' Closing is cancelled when the save did not finish, for example when Save As
                    ' was dismissed, because Changed then stays True.
                    e.Cancel = mvarChanged
                ElseIf Result = DialogResult.Cancel Then
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
        End Try
    End Sub

    Private Sub Configuration_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles MyBase.KeyPress
        ' Escape closes the form through Close, so the unsaved-changes prompt in FormClosing still
        ' runs.
        If e.KeyChar = ChrW(Keys.Escape) Then
            Close()
        End If
    End Sub
End Class
End Namespace
