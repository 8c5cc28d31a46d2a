' Imports an exported configuration XML file into the current Windows user's local CubePlayer
' settings. Import resets its state and makes sure both folders under the user's Documents folder
' exist. Six gather methods then compare each section of the source with the matching node in the
' local .spm-cfg documents, or with the files in the control panel folder, and queue one CopyEntry
' per item in mvarToCopy and each document to save in mvarDestinationFiles. m_CopyEntry works
' through the queue one entry at a time, asks through a non-modal CopyReplaceDialog about entries
' marked as conflicts, and is called back by that dialog. Once the queue is empty it saves every
' queued document, refreshes the main form and shuts the application down. The shared GetNode,
' GetAttribute and GetUserNode helpers find a node or create it, so any lookup also adds missing
' nodes to the source or destination tree.
Namespace GarroTix.Utility.Configuration
''' <summary>
''' The queue and the flags live on the instance across dialog callbacks, so a second Import on the
''' same instance while the dialog is still waiting clears the pending queue.
''' </summary>
Public Class Main

	''' <summary>
	''' Member names double as XML element names: m_CopyEntry parses toCopy.Source.Name back into
	''' this enum with Enum.Parse. Renaming a member makes any source element with the old name
	''' throw ArgumentException there.
	''' </summary>
	Public Enum ConfigurationTypeEnum
		MasterCatalog
		DesignerSetting
		DocumentationFilePath
		Connection
		ControlPanel
		LocalRepository
		TableStyle
		GraphStyle
		CubeView
		ExcelFilePath
		CPDockingWindows
		VisualStyle
		QatMenus
		ControlPanelDefault


        Designer
        RibbonMinimized

        ToolTips

		ExchangeServer
		QatBelowRibbon


        Localization
        GraphSchema
        DefaultGraphSchema
        Location
    End Enum

    ''' <summary>
    ''' Documents, each paired with its target path, to be saved only after the last queued copy has
    ''' been handled; the gather methods fill it and m_CopyEntry saves it.
    ''' </summary>
    Private mvarDestinationFiles As New List(Of Classes.DocumentEntry)
	''' <summary>
	''' FIFO queue of pending copies: m_CopyEntry always takes item 0 and removes it when done, so
	''' the order of the gather calls in Import is the order in which entries are handled and
	''' prompted.
	''' </summary>
	Private mvarToCopy As New List(Of Classes.CopyEntry)

	''' <summary>
	''' These flags are set by m_CopyEntry after a committed copy, keyed by the source element name,
	''' and are read once the queue is empty to decide which parts of the main form to refresh.
	''' </summary>
	Private mvarMasterCatalogChanged As Boolean = False
	Private mvarDesignerSettingsChanged As Boolean
	Private mvarConnectionsChanged As Boolean
	Private mvarControlPanelsChanged As Boolean
	Private mvarTableStylesChanged As Boolean
	Private mvarGraphStylesChanged As Boolean
	Private mvarCubeViewsChanged As Boolean
	Private mvarExcelFilePathChanged As Boolean
	Private mvarDocumentationFilePathChanged As Boolean
	Private mvarDesignerChanged As Boolean = False
    Private mvarControlPanelDefaultChanged As Boolean = False


	''' <summary>
	''' Both paths are built once, in the shared initializer, from the user's Personal (Documents)
	''' folder. The client folder receives the .spm-cfg documents; the other folder holds
	''' LocalRepository\ControlPanel.
	''' </summary>
	Private Shared mvarCubePlayerFolder As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) & "\GarroTix.CubePlayer"
	Private Shared mvarCubePlayerClientFolder As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) & "\GarroTix.CubePlayer.Client"

	Public Shared ReadOnly Property CubePlayerFolder() As String
		Get
			Return mvarCubePlayerFolder
		End Get
	End Property

	Public Shared ReadOnly Property CubePlayerClientFolder() As String
		Get
			Return mvarCubePlayerClientFolder
		End Get
	End Property


	''' <summary>
	''' Returns the member name, which is also the XML element name used in the export, e.g.
	''' ConfigurationTypeEnum.CubeView gives "CubeView"; Enum.GetName returns Nothing for a value
	''' outside the enum.
	''' </summary>
	Public Shared Function GetConfigurationTypeKey(ByVal Type As ConfigurationTypeEnum) As String
		Return [Enum].GetName(GetType(Main.ConfigurationTypeEnum), Type)
	End Function

	''' <summary>
	''' Plural, localized captions for whole groups. LocalRepository and ExchangeServer have no case
	''' and fall to the empty string, as would any member added later without a case here.
	''' </summary>
	Public Shared Function GetConfigurationGroupTypeName(ByVal Type As ConfigurationTypeEnum) As String
		Select Case Type
			Case ConfigurationTypeEnum.MasterCatalog : Return My.Resources.CubePlayerLocalization.Z00134_MASTER_CATALOGS
			Case ConfigurationTypeEnum.DesignerSetting : Return My.Resources.CubePlayerLocalization.Z00134_DESIGNER_SETTINGS
			Case ConfigurationTypeEnum.Connection : Return My.Resources.CubePlayerLocalization.Z00134_CONNECTIONS
			Case ConfigurationTypeEnum.ControlPanel : Return My.Resources.CubePlayerLocalization.Z00134_CONTROL_PANELS
			Case ConfigurationTypeEnum.TableStyle : Return My.Resources.CubePlayerLocalization.Z00134_TABLE_STYLES
			Case ConfigurationTypeEnum.GraphStyle : Return My.Resources.CubePlayerLocalization.Z00134_GRAPH_STYLES
			Case ConfigurationTypeEnum.CubeView : Return My.Resources.CubePlayerLocalization.Z00133_CUBE_VIEWS
			Case ConfigurationTypeEnum.ExcelFilePath : Return My.Resources.CubePlayerLocalization.Z00140_EXCEL_FILE_PATH
			Case ConfigurationTypeEnum.DocumentationFilePath : Return My.Resources.CubePlayerLocalization.Z00140_DOCUMENTATION_FILE_PATH

			Case ConfigurationTypeEnum.Designer : Return My.Resources.CubePlayerLocalization.Z00111_CP_CONFIG
			Case ConfigurationTypeEnum.ControlPanelDefault : Return My.Resources.CubePlayerLocalization.Z00140_CONTRO_PANEL_DEFAULT

            Case ConfigurationTypeEnum.Localization : Return My.Resources.CubePlayerLocalization.MAIN_MENU_TOP_LOCALIZATION
            Case ConfigurationTypeEnum.QatMenus : Return My.Resources.CubePlayerLocalization.ELEMENT_QAT_TOOLTIP
            Case ConfigurationTypeEnum.QatBelowRibbon : Return My.Resources.CubePlayerLocalization.Z00140_QAT_BELOW_RIBBON
            Case ConfigurationTypeEnum.VisualStyle : Return My.Resources.CubePlayerLocalization.MENU_STYLES
            Case ConfigurationTypeEnum.RibbonMinimized : Return My.Resources.CubePlayerLocalization.Z00140_RIBBON_MINIMIZED
            Case ConfigurationTypeEnum.CPDockingWindows : Return My.Resources.CubePlayerLocalization.Z00140_DOCKING_WINDOWS
            Case ConfigurationTypeEnum.ToolTips : Return My.Resources.CubePlayerLocalization.Z00140_SHOW_TOOLTIPS

            Case ConfigurationTypeEnum.GraphSchema : Return My.Resources.CubePlayerLocalization.MAIN_MENU_TOOLS_CONFIGURATION_GRAPH_SCHEMA

            Case ConfigurationTypeEnum.DefaultGraphSchema : Return My.Resources.CubePlayerLocalization.Z00140_GRAPH_SCHEMA_DEFAULT

            ' Only this caption gets a fixed, untranslated " default" suffix appended to the
            ' localized resource text.
            Case ConfigurationTypeEnum.Location : Return My.Resources.CubePlayerLocalization.MAIN_MENU_TOOLS_CONFIGURATION_LOCAL_REPOSITORY & " default"
            Case Else : Return ""
		End Select
	End Function

	''' <summary>
	''' Singular captions exist for seven item kinds only; every other type returns "", so the
	''' conflict dialog's type line then shows just the localized "Type: " prefix.
	''' </summary>
	Public Shared Function GetConfigurationTypeName(ByVal Type As ConfigurationTypeEnum) As String
		Select Case Type
			Case ConfigurationTypeEnum.MasterCatalog : Return My.Resources.CubePlayerLocalization.Z00043_MASTER_CATALOG
			Case ConfigurationTypeEnum.DesignerSetting : Return My.Resources.CubePlayerLocalization.Z00134_DESIGNER_SETTING
			Case ConfigurationTypeEnum.Connection : Return My.Resources.CubePlayerLocalization.Z00134_CONNECTION
			Case ConfigurationTypeEnum.ControlPanel : Return My.Resources.CubePlayerLocalization.Z00134_CONTROL_PANEL
			Case ConfigurationTypeEnum.TableStyle : Return My.Resources.CubePlayerLocalization.Z00134_TABLE_STYLE
			Case ConfigurationTypeEnum.GraphStyle : Return My.Resources.CubePlayerLocalization.Z00134_GRAPH_STYLE
            Case ConfigurationTypeEnum.CubeView : Return My.Resources.CubePlayerLocalization.Z00133_CUBE_VIEW

			Case Else : Return ""
		End Select
	End Function

	''' <summary>
	''' Needs mainForm and its ImageList16 to be loaded already; an index past the end of the list
	''' makes the image collection indexer throw.
	''' </summary>
	Public Shared Function GetConfigurationImage(ByVal Type As ConfigurationTypeEnum) As Image
        Return GarroTix.CubePlayer.Viewer.ModuleMain.mainForm.ImageList16.Images(GetConfigurationImageIndex(Type))
    End Function

    ''' <summary>
    ''' Fixed positions in the main form's 16-pixel image list. GraphStyle, GraphSchema and
    ''' DefaultGraphSchema share 98, and any unlisted type falls to 120, the same image as
    ''' ControlPanelDefault.
    ''' </summary>
    Public Shared Function GetConfigurationImageIndex(ByVal Type As ConfigurationTypeEnum) As Integer
        Select Case Type
            Case ConfigurationTypeEnum.MasterCatalog : Return 203
            Case ConfigurationTypeEnum.DesignerSetting : Return 6
            Case ConfigurationTypeEnum.Connection : Return 141
            Case ConfigurationTypeEnum.ControlPanel : Return 108
            Case ConfigurationTypeEnum.TableStyle : Return 47
            Case ConfigurationTypeEnum.GraphStyle : Return 98
            Case ConfigurationTypeEnum.CubeView : Return 123
            Case ConfigurationTypeEnum.ExcelFilePath : Return 115
            Case ConfigurationTypeEnum.DocumentationFilePath : Return 102
            Case ConfigurationTypeEnum.ControlPanelDefault : Return 120

            Case ConfigurationTypeEnum.Designer : Return 168
            Case ConfigurationTypeEnum.GraphSchema : Return 98
            Case ConfigurationTypeEnum.DefaultGraphSchema : Return 98
            Case ConfigurationTypeEnum.Location : Return 164
            Case ConfigurationTypeEnum.ToolTips : Return 180
            Case Else : Return 120
        End Select
    End Function

    ''' <summary>
    ''' Converts an element name to its display name, e.g. "Connection" gives the Z00134_CONNECTION
    ''' text and "ToolTips" gives "". Enum.Parse is case-sensitive here and throws for a name that
    ''' is not a member.
    ''' </summary>
    Public Shared Function GetConfigurationNameFromKey(ByVal Name As String) As String
        Return GetConfigurationTypeName(CType([Enum].Parse(GetType(ConfigurationTypeEnum), Name), ConfigurationTypeEnum))
    End Function
    ''' <summary>
    ''' Entry point: the gather methods only queue work, and nothing is written until m_CopyEntry
    ''' has drained the queue.
    ''' </summary>
    Public Sub Import(ByVal Filename As String)

Dim doc As New System.Xml.XmlDocument

        ' Cleared so that commits from an earlier import on this instance do not trigger a refresh
        ' in this one.
        mvarMasterCatalogChanged = False
        mvarDesignerSettingsChanged = False
        mvarConnectionsChanged = False
        mvarControlPanelsChanged = False
        mvarTableStylesChanged = False
        mvarGraphStylesChanged = False
        mvarCubeViewsChanged = False
        mvarExcelFilePathChanged = False
        mvarDocumentationFilePathChanged = False


        ' Loading comes before clearing the queues, so a missing or malformed file throws out of
        ' Import and leaves the previous queues untouched.
        doc.Load(Filename)
        mvarDestinationFiles.Clear()
        mvarToCopy.Clear()

        ' Both folders must exist before gathering: control panel files go under the first, and
        ' the queued documents are later saved into the second.
        If Not IO.Directory.Exists(mvarCubePlayerFolder) Then IO.Directory.CreateDirectory(mvarCubePlayerFolder)
		If Not IO.Directory.Exists(mvarCubePlayerClientFolder) Then IO.Directory.CreateDirectory(mvarCubePlayerClientFolder)

		' m_GatherConfiguration runs first because it replaces the folder placeholders in
		' Source.InnerXml, and the later gather methods read that rewritten document. Only
		' m_GatherConfiguration catches errors per section; an exception in the other five, such
		' as a source item without a name attribute, leaves Import before anything is copied or
		' saved.
		m_GatherConfiguration(doc)
		m_GatherConnections(doc)
        m_GatherControlPanels(doc)
		m_GatherTableStyles(doc)
		m_GatherGraphStyles(doc)
    	m_GatherCubeViews(doc)

        ' Starts the chain with no dialog and an Unknown choice, so the first conflicting entry
        ' opens the dialog. With nothing queued, nothing is saved and the application is not shut
        ' down.
        If mvarToCopy.Count > 0 Then m_CopyEntry(New Forms.CopyReplaceDialog.CopyReplaceDialogResult(Nothing, Forms.CopyReplaceDialog.CopyReplaceEnum.Unknown, False))
    End Sub


    ''' <summary>
    ''' Handles the single-valued settings. The master catalog list and each setting section follow
    ''' the same steps: take the source value, compare it with the stored node, queue a CopyEntry
    ''' when they differ, and also write the new value into the stored node at once. Because GetNode
    ''' creates missing nodes, destParent is never Nothing here. Each section has its own Try, so a
    ''' failing section shows a message and the next one still runs.
    ''' </summary>
    Private Sub m_GatherConfiguration(ByVal Source As System.Xml.XmlDocument)

Dim fn As String = mvarCubePlayerClientFolder & "\CPConfiguration.spm-cfg"
Dim liChanged As Boolean
Dim configChanged As Boolean = False

' Starts as the main form's live configuration document, so loading the file below reloads the
' settings the form is using in memory.
Dim destDoc As System.Xml.XmlDocument = GarroTix.CubePlayer.Viewer.ModuleMain.mainForm.CPConfiguration.ConfigurationDocument
Dim destRoot As System.Xml.XmlNode
Dim xml_decl As System.Xml.XmlNode


Dim cpConfigurationNode As System.Xml.XmlNode
Dim configurationNode As System.Xml.XmlNode

Dim destParent As System.Xml.XmlNode
Dim sourceParent As System.Xml.XmlNode
Dim toCopy As Classes.CopyEntry

Dim sourceElement As System.Xml.XmlNode
Dim destinationElement As System.Xml.XmlNode
Dim xmlList As String

Dim i As Integer


    ' When the file is missing, a new document with a declaration and an empty Root is used
    ' instead, and it is not attached to the main form.
    If IO.File.Exists(fn) Then
        destDoc.Load(fn)
        destRoot = destDoc.DocumentElement
    Else
        destDoc = New System.Xml.XmlDocument
        xml_decl = destDoc.CreateXmlDeclaration("1.0", "Windows-1250", Nothing)
        destDoc.AppendChild(xml_decl)
        destRoot = destDoc.CreateElement("Root")
        destDoc.AppendChild(destRoot)
    End If


    ' The longer token is replaced first because the shorter one is its prefix: replacing
    ' "||U||N||CP||" first would turn "||U||N||CP||CLI||" into the CubePlayer folder followed by
    ' "CLI||". Setting InnerXml reparses the whole source document, which is why no source node
    ' reference is taken before these two lines.
    If Source.InnerXml.Contains("||U||N||CP||CLI||") Then Source.InnerXml = Source.InnerXml.Replace("||U||N||CP||CLI||", CubePlayerClientFolder)
    If Source.InnerXml.Contains("||U||N||CP||") Then Source.InnerXml = Source.InnerXml.Replace("||U||N||CP||", CubePlayerFolder)


    cpConfigurationNode = GetUserNode(destRoot)
	configurationNode = GetNode(cpConfigurationNode, "Configuration")
	destParent = GetNode(configurationNode, "MasterCatalogs")
	' GetNode also works on the source document, so a section missing from the export is added
	' there empty and the loop below simply does not run.
	sourceParent = GetNode(Source.DocumentElement, "MasterCatalogs")

	liChanged = False

	' Collects the OuterXml of each source catalog's first child, for comparison with the
	' InnerText of the stored MasterCatalogs node below.
	xmlList = ""

	Try
		' Each source catalog is checked against the stored catalogs by InnerText, and a CopyEntry
		' is queued for it whenever destinationElement is still Nothing after that scan.
		For Each sourceElement In sourceParent.ChildNodes
			destinationElement = Nothing
			xmlList &= sourceElement.ChildNodes(0).OuterXml
			For Each masterCatalogNode As System.Xml.XmlNode In destParent.ChildNodes
				If masterCatalogNode.InnerText = sourceElement.InnerText Then Exit For
			Next
			If destinationElement Is Nothing Then
				toCopy = New Classes.CopyEntry(sourceElement, destParent, destinationElement, False)
				mvarToCopy.Add(toCopy)
				liChanged = True
				configChanged = True
			End If
		Next

		' Both are found or created by GetNode; xmlLastUsedNode is the same node as destParent,
		' because both come from the same GetNode call on configurationNode.
		Dim xmlLastUsedNode As System.Xml.XmlNode = GetNode(configurationNode, "MasterCatalogs")
		Dim xmlUsedNode As System.Xml.XmlNode = GetNode(configurationNode, "MasterCatalog")

		If xmlLastUsedNode.InnerText <> xmlList Then
			liChanged = True
			configChanged = True

			' Children are removed from the last index down, so a removal never shifts a child
			' that has not been visited yet; with three children, indexes 2, 1 and 0 are removed
			' in turn.
			For i = xmlLastUsedNode.ChildNodes.Count - 1 To 0 Step -1
				xmlLastUsedNode.RemoveChild(xmlLastUsedNode.ChildNodes(i))
			Next


			' Only the first source catalog's text is written (For Each with an immediate Exit
			' For). A freshly created MasterCatalog node has no child, so it is left unchanged.
			If xmlUsedNode IsNot Nothing AndAlso xmlUsedNode.ChildNodes(0) IsNot Nothing Then
				For Each sourceElement In sourceParent.ChildNodes
					xmlUsedNode.ChildNodes(0).Value = sourceElement.InnerText
					Exit For
				Next
			End If
		End If
	Catch ex As Exception
		' The error is reported and the method goes on with the next section; anything queued
		' before the failure stays queued.
		MessageBox.Show("Gathering information for >Master Catalog< failed" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
	End Try

        ' The next nine sections store a single text value as the first child of a node under
        ' Configuration; ExcelFilePath sets the pattern that the others repeat.
        destParent = GetNode(configurationNode, "ExcelFilePath")
        sourceParent = GetNode(Source.DocumentElement, "ExcelFilePath")

    'Osetrenie aby sme nepadli.
        Try
            ' XmlNodeList returns Nothing for an index past the end, so an empty section leaves
            ' sourceElement Nothing and the whole section is skipped below.
            sourceElement = sourceParent.ChildNodes(0)
        Catch ex As Exception

        End Try

    'Ak ne je ulozeny prazdny configuracny subor
        liChanged = False
        ' liChanged is reset for each section; only configChanged decides whether the document is
        ' saved.
        destinationElement = Nothing
        Try

            If sourceElement IsNot Nothing Then
                ' Equal texts mean no copy. Otherwise the entry is queued without a destination
                ' item, and m_CopyEntry later writes Source.InnerText into the first child of the
                ' ExcelFilePath node.
                If destParent.InnerText = sourceParent.InnerText Then destinationElement = destParent
                If destinationElement Is Nothing Then
                    toCopy = New Classes.CopyEntry(sourceElement, destParent, destinationElement, False)
                    mvarToCopy.Add(toCopy)
                    liChanged = True
                    configChanged = True
                End If

	            Dim xmlLastUsedNode1 As System.Xml.XmlNode = GetNode(configurationNode, "ExcelFilePath")

	            ' The stored node is updated directly as well, but only with non-empty text, so an
	            ' export with an empty path never clears a stored one. A node with no child first
	            ' gets a CDATA section, whose value is then set. GetAttribute adds the named
	            ' attribute to the source node when it is absent.
	            If xmlLastUsedNode1.InnerText <> sourceParent.InnerText AndAlso Not String.IsNullOrEmpty(sourceParent.InnerText) Then
		            If xmlLastUsedNode1.ChildNodes(0) Is Nothing Then
			            Dim xmlNew As System.Xml.XmlNode = destDoc.CreateCDataSection(GetAttribute(sourceParent, "ExcelFilePath").Value)
			            xmlLastUsedNode1.AppendChild(xmlNew)
			            xmlLastUsedNode1.ChildNodes(0).Value = sourceParent.InnerText
		            Else
			            xmlLastUsedNode1.ChildNodes(0).Value = sourceParent.InnerText
		            End If
		            liChanged = True
		            configChanged = True
	            End If
            End If
        Catch ex As Exception
            MessageBox.Show("Gathering information for >Excel< failed" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Same steps as ExcelFilePath, for the default graph schema value.
        destParent = GetNode(configurationNode, "DefaultGraphSchema")
        sourceParent = GetNode(Source.DocumentElement, "DefaultGraphSchema")

        'Ak sme nepadli.
        Try
            sourceElement = sourceParent.ChildNodes(0)
        Catch ex As Exception

        End Try

        'Ak ne je ulozeny prazdny configuracny subor
        liChanged = False
        destinationElement = Nothing
        Try

            If sourceElement IsNot Nothing Then
                If destParent.InnerText = sourceParent.InnerText Then destinationElement = destParent
                If destinationElement Is Nothing Then
                    toCopy = New Classes.CopyEntry(sourceElement, destParent, destinationElement, False)
                    mvarToCopy.Add(toCopy)
                    liChanged = True
                    configChanged = True
                End If

                Dim xmlLastUsedNode11 As System.Xml.XmlNode = GetNode(configurationNode, "DefaultGraphSchema")

                ' Non-empty source text only; xmlLastUsedNode11 is the same node as destParent.
                If xmlLastUsedNode11.InnerText <> sourceParent.InnerText AndAlso Not String.IsNullOrEmpty(sourceParent.InnerText) Then
                    If xmlLastUsedNode11.ChildNodes(0) Is Nothing Then
                        Dim xmlNew As System.Xml.XmlNode = destDoc.CreateCDataSection(GetAttribute(sourceParent, "DefaultGraphSchema").Value)
                        xmlLastUsedNode11.AppendChild(xmlNew)
                        xmlLastUsedNode11.ChildNodes(0).Value = sourceParent.InnerText
                    Else
                        xmlLastUsedNode11.ChildNodes(0).Value = sourceParent.InnerText
                    End If
                    liChanged = True
                    configChanged = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Gathering information for >Default graph schema< failed" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Same steps again, for the documentation path.
        destParent = GetNode(configurationNode, "DocumentationFilePath")
        sourceParent = GetNode(Source.DocumentElement, "DocumentationFilePath")

        Try
            sourceElement = sourceParent.ChildNodes(0)
        Catch ex As Exception

        End Try


        'Ak ne je ulozeny prazdny configuracny subor
        liChanged = False
        destinationElement = Nothing
        Try

            If sourceElement IsNot Nothing Then
                If destParent.InnerText = sourceParent.InnerText Then destinationElement = destParent
                If destinationElement Is Nothing Then
                    toCopy = New Classes.CopyEntry(sourceElement, destParent, destinationElement, False)
                    mvarToCopy.Add(toCopy)
                    liChanged = True
                    configChanged = True
                End If

                Dim xmlLastUsedNode As System.Xml.XmlNode = GetNode(configurationNode, "DocumentationFilePath")

                ' A new CDATA child is created only when the stored node has none; otherwise the
                ' existing first child's value is overwritten.
                If xmlLastUsedNode.InnerText <> sourceParent.InnerText AndAlso Not String.IsNullOrEmpty(sourceParent.InnerText) Then
                    If xmlLastUsedNode.ChildNodes(0) Is Nothing Then
                        Dim xmlNew As System.Xml.XmlNode = destDoc.CreateCDataSection(GetAttribute(sourceParent, "DocumentationFilePath").Value)
                        xmlLastUsedNode.AppendChild(xmlNew)
                        xmlLastUsedNode.ChildNodes(0).Value = sourceParent.InnerText
                    Else
                        xmlLastUsedNode.ChildNodes(0).Value = sourceParent.InnerText
                    End If
                    liChanged = True
                    configChanged = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Gathering information for >Documentation< failed" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


        ' Same steps, for the localization value.
        destParent = GetNode(configurationNode, "Localization")
        sourceParent = GetNode(Source.DocumentElement, "Localization")

        'Osetrenie aby sme nepadli.
        Try
            sourceElement = sourceParent.ChildNodes(0)
        Catch ex As Exception

        End Try

        'Ak ne je ulozeny prazdny configuracny subor
        liChanged = False
        destinationElement = Nothing
        Try

            If sourceElement IsNot Nothing Then
                If destParent.InnerText = sourceParent.InnerText Then destinationElement = destParent
                If destinationElement Is Nothing Then
                    toCopy = New Classes.CopyEntry(sourceElement, destParent, destinationElement, False)
                    mvarToCopy.Add(toCopy)
                    liChanged = True
                    configChanged = True
                End If

                Dim xmlLastUsedNode1 As System.Xml.XmlNode = GetNode(configurationNode, "Localization")

                If xmlLastUsedNode1.InnerText <> sourceParent.InnerText AndAlso Not String.IsNullOrEmpty(sourceParent.InnerText) Then
                    If xmlLastUsedNode1.ChildNodes(0) Is Nothing Then
                        Dim xmlNew As System.Xml.XmlNode = destDoc.CreateCDataSection(GetAttribute(sourceParent, "Localization").Value)
                        xmlLastUsedNode1.AppendChild(xmlNew)
                        xmlLastUsedNode1.ChildNodes(0).Value = sourceParent.InnerText
                    Else
                        xmlLastUsedNode1.ChildNodes(0).Value = sourceParent.InnerText
                    End If
                    liChanged = True
                    configChanged = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Gathering information for >Localization< failed" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


        ' Tooltips are stored in an attribute, not as text. sourceElement is the section node
        ' itself, and since GetNode never returns Nothing, the attribute-count checks decide
        ' whether anything happens.
        destParent = GetNode(configurationNode, "ToolTips")
        sourceParent = GetNode(Source.DocumentElement, "ToolTips")

        'Osetrenie aby sme nepadli.
        Try
            sourceElement = sourceParent
        Catch ex As Exception

        End Try

        'Ak ne je ulozeny prazdny configuracny subor
        liChanged = False
        destinationElement = Nothing
        Try
            If sourceElement IsNot Nothing AndAlso sourceParent.Attributes IsNot Nothing AndAlso sourceParent.Attributes.Count > 0 Then

                ' Only the first attributes of the stored and source nodes are compared; a stored
                ' node without attributes always leads to a queued copy.
                If (destParent IsNot Nothing AndAlso destParent.Attributes IsNot Nothing AndAlso destParent.Attributes.Count > 0) AndAlso (sourceParent.Attributes IsNot Nothing AndAlso sourceParent.Attributes.Count > 0) AndAlso destParent.Attributes(0).Value = sourceParent.Attributes(0).Value Then destinationElement = destParent
                If destinationElement Is Nothing Then
                    toCopy = New Classes.CopyEntry(sourceElement, destParent, destinationElement, False)
                    mvarToCopy.Add(toCopy)
                    liChanged = True
                    configChanged = True
                End If

                Dim xmlLastUsedNode As System.Xml.XmlNode = GetNode(configurationNode, "ToolTips")

                ' The source's first attribute is compared with and copied to the value attribute that
                ' CPConfiguration reads (made here when the setting was never stored).
                If GetAttribute(xmlLastUsedNode, "value").Value <> sourceParent.Attributes(0).Value AndAlso Not String.IsNullOrEmpty(sourceParent.Attributes(0).Value) Then
                    GetAttribute(xmlLastUsedNode, "value").Value = sourceParent.Attributes(0).Value
                    liChanged = True
                    configChanged = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Gathering information for >Tooltips< failed" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try



        ' The docking layout is kept as whole child markup rather than one value.
        destParent = GetNode(configurationNode, "CPDockingWindows")
        sourceParent = GetNode(Source.DocumentElement, "CPDockingWindows")

    'Osetrenie aby sme nepadli.
    Try
        ' An empty section (the export writes one when no docking layout was listed) imports
        ' nothing, as an empty section of the others does.
        sourceElement = If(sourceParent.HasChildNodes, sourceParent, Nothing)
    Catch ex As Exception

    End Try

    'Ak ne je ulozeny prazdny configuracny subor
    liChanged = False
    destinationElement = Nothing
        Try

            If sourceElement IsNot Nothing Then
                If destParent.InnerXml.ToUpper = sourceParent.InnerXml.ToUpper Then destinationElement = destParent
                If destinationElement Is Nothing Then
                    toCopy = New Classes.CopyEntry(sourceElement, destParent, destinationElement, False)
                    mvarToCopy.Add(toCopy)
                    liChanged = True
                    configChanged = True
                End If

                Dim xmlLastUsedNode As System.Xml.XmlNode = GetNode(configurationNode, "CPDockingWindows")

                If xmlLastUsedNode.InnerXml <> sourceParent.InnerXml AndAlso Not String.IsNullOrEmpty(sourceParent.InnerXml) Then
                    ' Assigning InnerXml parses the source markup into the destination document
                    ' and replaces all existing children.
                    xmlLastUsedNode.InnerXml = sourceParent.InnerXml
                    liChanged = True
                    configChanged = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Gathering information for >Docking windows< failed" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


        ' QAT menus use the same text-value steps as ExcelFilePath.
        destParent = GetNode(configurationNode, "QatMenus")
        sourceParent = GetNode(Source.DocumentElement, "QatMenus")

    'Osetrenie aby sme nepadli.
    Try
        sourceElement = sourceParent.ChildNodes(0)
    Catch ex As Exception

    End Try

    'Ak ne je ulozeny prazdny configuracny subor
    liChanged = False
    destinationElement = Nothing
        Try

            If sourceElement IsNot Nothing Then
                If destParent.InnerText = sourceParent.InnerText Then destinationElement = destParent
                If destinationElement Is Nothing Then
                    toCopy = New Classes.CopyEntry(sourceElement, destParent, destinationElement, False)
                    mvarToCopy.Add(toCopy)
                    liChanged = True
                    configChanged = True
                End If

                Dim xmlLastUsedNode As System.Xml.XmlNode = GetNode(configurationNode, "QatMenus")

                If xmlLastUsedNode.InnerText <> sourceParent.InnerText AndAlso Not String.IsNullOrEmpty(sourceParent.InnerText) Then
                    If xmlLastUsedNode.ChildNodes(0) Is Nothing Then
                        Dim xmlNew As System.Xml.XmlNode = destDoc.CreateCDataSection(GetAttribute(sourceParent, "QatMenus").Value)
                        xmlLastUsedNode.AppendChild(xmlNew)
                        xmlLastUsedNode.ChildNodes(0).Value = sourceParent.InnerText
                    Else
                        xmlLastUsedNode.ChildNodes(0).Value = sourceParent.InnerText
                    End If
                    liChanged = True
                    configChanged = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Gathering information for >QAT menues< failed" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


        ' Same steps, for the ribbon-minimized flag.
        destParent = GetNode(configurationNode, "RibbonMinimized")
        sourceParent = GetNode(Source.DocumentElement, "RibbonMinimized")

    'Osetrenie aby sme nepadli.
    Try
        sourceElement = sourceParent.ChildNodes(0)
    Catch ex As Exception

    End Try

    'Ak ne je ulozeny prazdny configuracny subor
    liChanged = False
    destinationElement = Nothing
        Try

            If sourceElement IsNot Nothing Then
                If destParent.InnerText = sourceParent.InnerText Then destinationElement = destParent
                If destinationElement Is Nothing Then
                    toCopy = New Classes.CopyEntry(sourceElement, destParent, destinationElement, False)
                    mvarToCopy.Add(toCopy)
                    liChanged = True
                    configChanged = True
                End If

                Dim xmlLastUsedNode As System.Xml.XmlNode = GetNode(configurationNode, "RibbonMinimized")

                If xmlLastUsedNode.InnerText <> sourceParent.InnerText AndAlso Not String.IsNullOrEmpty(sourceParent.InnerText) Then
                    If xmlLastUsedNode.ChildNodes(0) Is Nothing Then
                        Dim xmlNew As System.Xml.XmlNode = destDoc.CreateCDataSection(GetAttribute(sourceParent, "RibbonMinimized").Value)
                        xmlLastUsedNode.AppendChild(xmlNew)
                        xmlLastUsedNode.ChildNodes(0).Value = sourceParent.InnerText
                    Else
                        xmlLastUsedNode.ChildNodes(0).Value = sourceParent.InnerText
                    End If
                    liChanged = True
                    configChanged = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Gathering information for >Ribbon minimized< failed" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


        ' Same steps, for the QAT position.
        destParent = GetNode(configurationNode, "QatBelowRibbon")
        sourceParent = GetNode(Source.DocumentElement, "QatBelowRibbon")

    'Osetrenie aby sme nepadli.
    Try
        sourceElement = sourceParent.ChildNodes(0)
    Catch ex As Exception

    End Try

    'Ak ne je ulozeny prazdny configuracny subor
    liChanged = False
    destinationElement = Nothing
        Try

            If sourceElement IsNot Nothing Then
                If destParent.InnerText = sourceParent.InnerText Then destinationElement = destParent
                If destinationElement Is Nothing Then
                    toCopy = New Classes.CopyEntry(sourceElement, destParent, destinationElement, False)
                    mvarToCopy.Add(toCopy)
                    liChanged = True
                    configChanged = True
                End If

                Dim xmlLastUsedNode As System.Xml.XmlNode = GetNode(configurationNode, "QatBelowRibbon")

                If xmlLastUsedNode.InnerText <> sourceParent.InnerText AndAlso Not String.IsNullOrEmpty(sourceParent.InnerText) Then
                    If xmlLastUsedNode.ChildNodes(0) Is Nothing Then
                        Dim xmlNew As System.Xml.XmlNode = destDoc.CreateCDataSection(GetAttribute(sourceParent, "QatBelowRibbon").Value)
                        xmlLastUsedNode.AppendChild(xmlNew)
                        xmlLastUsedNode.ChildNodes(0).Value = sourceParent.InnerText
                    Else
                        xmlLastUsedNode.ChildNodes(0).Value = sourceParent.InnerText
                    End If
                    liChanged = True
                    configChanged = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Gathering information for >Ribbon minimized< failed" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


        ' Same steps, for the visual style.
        destParent = GetNode(configurationNode, "VisualStyle")
        sourceParent = GetNode(Source.DocumentElement, "VisualStyle")

    'Osetrenie aby sme nepadli.
    Try
        sourceElement = sourceParent.ChildNodes(0)
    Catch ex As Exception

    End Try

    'Ak ne je ulozeny prazdny configuracny subor
    liChanged = False
    destinationElement = Nothing
        Try

            If sourceElement IsNot Nothing Then
                If destParent.InnerText = sourceParent.InnerText Then destinationElement = destParent
                If destinationElement Is Nothing Then
                    toCopy = New Classes.CopyEntry(sourceElement, destParent, destinationElement, False)
                    mvarToCopy.Add(toCopy)
                    liChanged = True
                    configChanged = True
                End If

                Dim xmlLastUsedNode As System.Xml.XmlNode = GetNode(configurationNode, "VisualStyle")

                If xmlLastUsedNode.InnerText <> sourceParent.InnerText AndAlso Not String.IsNullOrEmpty(sourceParent.InnerText) Then
                    If xmlLastUsedNode.ChildNodes(0) Is Nothing Then
                        Dim xmlNew As System.Xml.XmlNode = destDoc.CreateCDataSection(GetAttribute(sourceParent, "VisualStyle").Value)
                        xmlLastUsedNode.AppendChild(xmlNew)
                        xmlLastUsedNode.ChildNodes(0).Value = sourceParent.InnerText
                    Else
                        xmlLastUsedNode.ChildNodes(0).Value = sourceParent.InnerText
                    End If
                    liChanged = True
                    configChanged = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Gathering information for >Visual style< failed" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


        ' Same steps, for the control panel value; m_CopyEntry later handles the ControlPanel node
        ' by overwriting its first child, as it does for the paths.
        destParent = GetNode(configurationNode, "ControlPanel")
        sourceParent = GetNode(Source.DocumentElement, "ControlPanel")

    'Osetrenie aby sme nepadli.
    Try
        sourceElement = sourceParent.ChildNodes(0)
    Catch ex As Exception

    End Try

    'Ak ne je ulozeny prazdny configuracny subor
    liChanged = False
    destinationElement = Nothing
        Try

            If sourceElement IsNot Nothing Then
                If destParent.InnerText = sourceParent.InnerText Then destinationElement = destParent
                If destinationElement Is Nothing Then
                    toCopy = New Classes.CopyEntry(sourceElement, destParent, destinationElement, False)
                    mvarToCopy.Add(toCopy)
                    liChanged = True
                    configChanged = True
                End If

                Dim xmlLastUsedNode As System.Xml.XmlNode = GetNode(configurationNode, "ControlPanel")

                If xmlLastUsedNode.InnerText <> sourceParent.InnerText AndAlso Not String.IsNullOrEmpty(sourceParent.InnerText) Then
                    If xmlLastUsedNode.ChildNodes(0) Is Nothing Then
                        Dim xmlNew As System.Xml.XmlNode = destDoc.CreateCDataSection(GetAttribute(sourceParent, "DocumentationFilePath").Value)
                        xmlLastUsedNode.AppendChild(xmlNew)
                        xmlLastUsedNode.ChildNodes(0).Value = sourceParent.InnerText
                    Else
                        xmlLastUsedNode.ChildNodes(0).Value = sourceParent.InnerText
                    End If
                    liChanged = True
                    configChanged = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Gathering information for >Control panel< failed" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' This value sits directly under the user node, not under Configuration, so both lookups
        ' here use cpConfigurationNode.
        destParent = GetNode(cpConfigurationNode, "Designer")
        sourceParent = GetNode(Source.DocumentElement, "Designer")

    'Osetrenie aby sme nepadli.
    Try
        sourceElement = sourceParent.ChildNodes(0)
    Catch ex As Exception

    End Try

    'Ak ne je ulozeny prazdny configuracny subor
    liChanged = False
    destinationElement = Nothing
        Try

            If sourceElement IsNot Nothing Then
                If destParent.InnerText = sourceParent.InnerText Then destinationElement = destParent
                If destinationElement Is Nothing Then
                    toCopy = New Classes.CopyEntry(sourceElement, destParent, destinationElement, False)
                    mvarToCopy.Add(toCopy)
                    liChanged = True
                    configChanged = True
                End If

                Dim xmlLastUsedNode As System.Xml.XmlNode = GetNode(cpConfigurationNode, "Designer")

                If xmlLastUsedNode.InnerText <> sourceParent.InnerText AndAlso Not String.IsNullOrEmpty(sourceParent.InnerText) Then
                    If xmlLastUsedNode.ChildNodes(0) Is Nothing Then
                        Dim xmlNew As System.Xml.XmlNode = destDoc.CreateCDataSection(GetAttribute(sourceParent, "Designer").Value)
                        xmlLastUsedNode.AppendChild(xmlNew)
                        xmlLastUsedNode.ChildNodes(0).Value = sourceParent.InnerText
                    Else
                        xmlLastUsedNode.ChildNodes(0).Value = sourceParent.InnerText
                    End If
                    liChanged = True
                    configChanged = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Gathering information for >CubePlayer config node< failed" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


        ' DesignerSettings is queued as a whole when the section has any children. Only its first
        ' child is used, QueryDesigner is created if missing so the entry always has a destination
        ' item, and the last constructor argument is True here, unlike every other entry.
        destParent = configurationNode
        sourceParent = GetNode(Source.DocumentElement, "DesignerSettings")

        Try
            If sourceParent.ChildNodes.Count > 0 Then
                sourceElement = sourceParent.ChildNodes(0)
                destinationElement = GetNode(destParent, "QueryDesigner")

                toCopy = New Classes.CopyEntry(sourceElement, destParent, destinationElement, True)
                mvarToCopy.Add(toCopy)
                liChanged = True
                configChanged = True
            End If
        Catch ex As Exception
            MessageBox.Show("Gathering information for >Designer configuration< failed" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' The document is queued for saving only when at least one section changed; saving happens
        ' in m_CopyEntry after the queue is empty.
        If configChanged Then mvarDestinationFiles.Add(New Classes.DocumentEntry(destDoc, fn))
    End Sub

    ''' <summary>
    ''' Every source connection is queued. The destination item is the stored connection whose
    ''' DisplayName text equals the source name attribute, or Nothing; m_ConnectionNewName is
    ''' attached for a keep-both rename.
    ''' </summary>
    Private Sub m_GatherConnections(ByVal Source As System.Xml.XmlDocument)

        Dim fn As String = mvarCubePlayerClientFolder & "\RegisteredConnections.spm-cfg"
        Dim liChanged As Boolean

        Dim destDoc As New System.Xml.XmlDocument
        Dim destRoot As System.Xml.XmlNode
        Dim xml_decl As System.Xml.XmlNode
        Dim cpConfigurationNode As System.Xml.XmlNode
        Dim xmlRegistredConnectionsNode As System.Xml.XmlNode
        Dim sourceParent As System.Xml.XmlNode
        Dim sourceElement As System.Xml.XmlNode
        Dim destinationElement As System.Xml.XmlNode

        Dim toCopy As Classes.CopyEntry

        If IO.File.Exists(fn) Then
            destDoc.Load(fn)
            destRoot = destDoc.DocumentElement
        Else
            xml_decl = destDoc.CreateXmlDeclaration("1.0", "Windows-1250", Nothing)
            destDoc.AppendChild(xml_decl)
            destRoot = destDoc.CreateElement("Root")
            destDoc.AppendChild(destRoot)
        End If
        cpConfigurationNode = GetUserNode(destRoot)
        xmlRegistredConnectionsNode = GetNode(cpConfigurationNode, "RegisteredConnections")
        sourceParent = GetNode(Source.DocumentElement, "Connections")

        liChanged = False

        For Each sourceElement In sourceParent.ChildNodes
            destinationElement = Nothing
            For Each connectionNode As System.Xml.XmlNode In xmlRegistredConnectionsNode.ChildNodes
                ' GetNode adds an empty DisplayName to any stored connection that lacks one. A
                ' source connection without a name attribute throws NullReferenceException, which
                ' is not caught here.
                If GetNode(connectionNode, "DisplayName").InnerText = sourceElement.Attributes("name").Value Then
                    destinationElement = connectionNode
                    Exit For
                End If
            Next
            toCopy = New Classes.CopyEntry(sourceElement, xmlRegistredConnectionsNode, destinationElement, False)
            toCopy.NewNameCallBack = AddressOf m_ConnectionNewName
            mvarToCopy.Add(toCopy)
            liChanged = True
        Next

        ' liChanged is True exactly when the source listed at least one connection.
        If liChanged Then mvarDestinationFiles.Add(New Classes.DocumentEntry(destDoc, fn))

    End Sub

    ''' <summary>
    ''' Control panels are files, not nodes: each entry's destination collection is the folder's
    ''' DirectoryInfo and its item is the existing file with the same name and extension. No
    ''' DocumentEntry is queued, because m_CopyNode2File writes each file during m_CopyEntry.
    ''' </summary>
    Private Sub m_GatherControlPanels(ByVal Source As System.Xml.XmlDocument)

        If Not IO.Directory.Exists(mvarCubePlayerFolder & "\LocalRepository") Then IO.Directory.CreateDirectory(mvarCubePlayerFolder & "\LocalRepository")

        Dim xmlFolder As IO.DirectoryInfo
        Dim folderPath As String
        If IO.Directory.Exists(mvarCubePlayerFolder & "\LocalRepository\ControlPanel") Then
            xmlFolder = New IO.DirectoryInfo(mvarCubePlayerFolder & "\LocalRepository\ControlPanel")
        Else
            xmlFolder = IO.Directory.CreateDirectory(mvarCubePlayerFolder & "\LocalRepository\ControlPanel")
        End If
        folderPath = mvarCubePlayerFolder & "\LocalRepository\ControlPanel"

        Dim cpNode As System.Xml.XmlNode
        Dim sourceParent As System.Xml.XmlNode = GetNode(Source.DocumentElement, "ControlPanels")
        Dim destinationFile As IO.FileInfo
        Dim toCopy As Classes.CopyEntry

        ' Files are matched on name plus "." plus the extension attribute, e.g. name "Sales" with
        ' extension "x" matches a file Sales.x.
        For Each cpNode In sourceParent.ChildNodes
            destinationFile = Nothing
            For Each file As IO.FileInfo In xmlFolder.GetFiles()
                If file.Name = cpNode.Attributes("name").Value & "." & cpNode.Attributes("extension").Value Then
                    destinationFile = file
                    Exit For
                End If
            Next
            toCopy = New Classes.CopyEntry(cpNode, xmlFolder, destinationFile, False)
            toCopy.NewNameCallBack = AddressOf m_ControlPanelNewName
            mvarToCopy.Add(toCopy)
        Next

    End Sub

    ''' <summary>
    ''' Table styles are matched by the name attribute of the stored QueryTableStyles children;
    ''' unmatched styles are queued with no destination item.
    ''' </summary>
    Private Sub m_GatherTableStyles(ByVal Source As System.Xml.XmlDocument)

        Dim fn As String = mvarCubePlayerClientFolder & "\RegisteredTableStyles.spm-cfg"
        Dim liChanged As Boolean

        Dim destDoc As New System.Xml.XmlDocument
        Dim destRoot As System.Xml.XmlNode
        Dim xml_decl As System.Xml.XmlNode
        Dim cpConfigurationNode As System.Xml.XmlNode
        Dim xmlRegisteredQueryTableStylesNode As System.Xml.XmlNode
        Dim sourceParent As System.Xml.XmlNode
        Dim sourceElement As System.Xml.XmlNode
        Dim destinationElement As System.Xml.XmlNode

        Dim toCopy As Classes.CopyEntry

        If IO.File.Exists(fn) Then
            destDoc.Load(fn)
            destRoot = destDoc.DocumentElement
        Else
            xml_decl = destDoc.CreateXmlDeclaration("1.0", "Windows-1250", Nothing)
            destDoc.AppendChild(xml_decl)
            destRoot = destDoc.CreateElement("Root")
            destDoc.AppendChild(destRoot)
        End If
        cpConfigurationNode = GetUserNode(destRoot)
        xmlRegisteredQueryTableStylesNode = GetNode(cpConfigurationNode, "QueryTableStyles")
        sourceParent = GetNode(Source.DocumentElement, "TableStyles")

        liChanged = False

        For Each sourceElement In sourceParent.ChildNodes
            destinationElement = Nothing
            For Each queryTableStyleNode As System.Xml.XmlNode In xmlRegisteredQueryTableStylesNode.ChildNodes
                If queryTableStyleNode.Attributes("name").Value = sourceElement.Attributes("name").Value Then
                    destinationElement = queryTableStyleNode
                    Exit For
                End If
            Next
            toCopy = New Classes.CopyEntry(sourceElement, xmlRegisteredQueryTableStylesNode, destinationElement, False)
            toCopy.NewNameCallBack = AddressOf m_TableStyleNewName
            mvarToCopy.Add(toCopy)
            liChanged = True
        Next

        If liChanged Then mvarDestinationFiles.Add(New Classes.DocumentEntry(destDoc, fn))

    End Sub

    ''' <summary>
    ''' Same steps as table styles, under CPGraph2DSettings.
    ''' </summary>
    Private Sub m_GatherGraphStyles(ByVal Source As System.Xml.XmlDocument)

        Dim fn As String = mvarCubePlayerClientFolder & "\RegisteredGraphSetings.spm-cfg"
        Dim liChanged As Boolean

        Dim destDoc As New System.Xml.XmlDocument
        Dim destRoot As System.Xml.XmlNode
        Dim xml_decl As System.Xml.XmlNode
        Dim cpConfigurationNode As System.Xml.XmlNode
        Dim xmlRegisteredGraphStylesNode As System.Xml.XmlNode
        Dim sourceParent As System.Xml.XmlNode
        Dim sourceElement As System.Xml.XmlNode
        Dim destinationElement As System.Xml.XmlNode

        Dim toCopy As Classes.CopyEntry

        If IO.File.Exists(fn) Then
            destDoc.Load(fn)
            destRoot = destDoc.DocumentElement
        Else
            xml_decl = destDoc.CreateXmlDeclaration("1.0", "Windows-1250", Nothing)
            destDoc.AppendChild(xml_decl)
            destRoot = destDoc.CreateElement("Root")
            destDoc.AppendChild(destRoot)
        End If

        cpConfigurationNode = GetUserNode(destRoot)
        xmlRegisteredGraphStylesNode = GetNode(cpConfigurationNode, "CPGraph2DSettings")
        sourceParent = GetNode(Source.DocumentElement, "GraphStyles")

        liChanged = False

        For Each sourceElement In sourceParent.ChildNodes
            destinationElement = Nothing
            ' There is no Exit For here, so with duplicate stored names the last match becomes the
            ' destination item.
            For Each graphStyleNode As System.Xml.XmlNode In xmlRegisteredGraphStylesNode.ChildNodes
                If graphStyleNode.Attributes("name").Value = sourceElement.Attributes("name").Value Then
                    destinationElement = graphStyleNode
                End If
            Next
            toCopy = New Classes.CopyEntry(sourceElement, xmlRegisteredGraphStylesNode, destinationElement, False)
            toCopy.NewNameCallBack = AddressOf m_GraphStyleNewName
            mvarToCopy.Add(toCopy)
            liChanged = True
        Next

        If liChanged Then mvarDestinationFiles.Add(New Classes.DocumentEntry(destDoc, fn))

    End Sub

    ''' <summary>
    ''' Cube views are not stored under the user node: the RegisteredServers tree hangs directly off
    ''' Root, and each view is placed by splitting its name on dots.
    ''' </summary>
    Private Sub m_GatherCubeViews(ByVal Source As System.Xml.XmlDocument)

        Dim fn As String = mvarCubePlayerClientFolder & "\RegisteredCubeViews.spm-cfg"
        Dim liChanged As Boolean

        Dim tNames() As String
        Dim cubeViewName As String

        Dim CubeViewsStoredViews As System.Xml.XmlNode = Nothing

        Dim destDoc As New System.Xml.XmlDocument
        Dim destRoot As System.Xml.XmlNode
        Dim xml_decl As System.Xml.XmlNode
        Dim xmlRegisteredCubeViewsNode As System.Xml.XmlNode
        Dim sourceParent As System.Xml.XmlNode
        Dim sourceElement As System.Xml.XmlNode
        Dim destinationElement As System.Xml.XmlNode

        Dim toCopy As Classes.CopyEntry

        If IO.File.Exists(fn) Then
            destDoc.Load(fn)
            destRoot = destDoc.DocumentElement
        Else
            xml_decl = destDoc.CreateXmlDeclaration("1.0", "Windows-1250", Nothing)
            destDoc.AppendChild(xml_decl)
            destRoot = destDoc.CreateElement("Root")
            destDoc.AppendChild(destRoot)
        End If
        xmlRegisteredCubeViewsNode = GetNode(destRoot, "RegisteredServers")
        sourceParent = GetNode(Source.DocumentElement, "CubeViews")

        liChanged = False

        For Each sourceElement In sourceParent.ChildNodes
            cubeViewName = sourceElement.Attributes("name").Value
            tNames = cubeViewName.Split("."c)
            ' For "S1.DB.Sales.MyView" the path is
            ' Server[name=S1]/Databases/Database[name=DB]/Cubes/Cube[name=Sales]/CubeViews;
            ' GetNode creates each missing level and matches attribute values ignoring case. A
            ' name with fewer than four parts throws IndexOutOfRangeException, and parts after the
            ' fourth are ignored.
            CubeViewsStoredViews = GetNode(GetNode(GetNode(GetNode(GetNode(GetNode(xmlRegisteredCubeViewsNode, "Server", "name", tNames(0)), "Databases"), "Database", "name", tNames(1)), "Cubes"), "Cube", "name", tNames(2)), "CubeViews")
            destinationElement = Nothing
            For Each queryResultNode As System.Xml.XmlNode In CubeViewsStoredViews.ChildNodes
                ' The stored view is matched on the fourth part only, e.g. "MyView".
                If queryResultNode.Attributes("name").Value = tNames(3) Then
                    destinationElement = queryResultNode
                    Exit For
                End If
            Next
            toCopy = New Classes.CopyEntry(sourceElement, CubeViewsStoredViews, destinationElement, False)
            toCopy.NewNameCallBack = AddressOf m_CubeViewNewName
            mvarToCopy.Add(toCopy)
            liChanged = True
        Next

        If liChanged Then mvarDestinationFiles.Add(New Classes.DocumentEntry(destDoc, fn))

    End Sub

    ''' <summary>
    ''' Handles the head of the queue, then calls itself for the next entry or waits for the dialog.
    ''' The dialog calls back with the user's choice, so control returns here once per decision; the
    ''' entry stays at the head until a choice other than Unknown arrives.
    ''' </summary>
    Private Sub m_CopyEntry(ByVal e As Forms.CopyReplaceDialog.CopyReplaceDialogResult)


        ' Item(0) throws on an empty queue; Import and the recursion below only call this while
        ' Count > 0.
        Dim toCopy As Classes.CopyEntry = mvarToCopy.Item(0)
        Dim destParent, sourceParent As System.Xml.XmlNode

        Dim commitChanges As Boolean = False
        Dim closeDialog As Boolean = False

        If toCopy.Conflict Then
            Select Case e.Result
                ' ImportNode makes a deep copy owned by the destination document, which
                ' ReplaceChild requires, and the copy takes the old item's position. For folder
                ' destinations the existing file is overwritten in place.
                Case Forms.CopyReplaceDialog.CopyReplaceEnum.Replace
                    'Replace old with new
                    If TypeOf toCopy.DestinationCollection Is System.Xml.XmlNode Then
                        destParent = CType(toCopy.DestinationCollection, System.Xml.XmlNode)
                        sourceParent = destParent.OwnerDocument.ImportNode(toCopy.Source.ChildNodes(0), True)
                        destParent.ReplaceChild(sourceParent, CType(toCopy.DestinationItem, System.Xml.XmlNode))
                    ElseIf TypeOf toCopy.DestinationCollection Is System.IO.DirectoryInfo Then
                        m_CopyNode2File(toCopy.Source, CType(toCopy.DestinationItem, System.IO.FileInfo).FullName)
                    Else
                        Throw New Exception(My.Resources.CubePlayerLocalization.Z00134_CONFIG_INVALID_TYPE)
                    End If
                    commitChanges = True
                ' Nothing is committed, but the entry is still removed from the queue below.
                Case Forms.CopyReplaceDialog.CopyReplaceEnum.DontCopy
                    'do nothing
                Case Forms.CopyReplaceDialog.CopyReplaceEnum.KeepBoth
                    'add as new
                    toCopy.NewName()
                    ' The renamed source is added next to the existing item instead of replacing
                    ' it. For files, the path comes from the name and extension attributes and is
                    ' checked by m_FileInFolder.
                    If TypeOf toCopy.DestinationCollection Is System.Xml.XmlNode Then
                        destParent = CType(toCopy.DestinationCollection, System.Xml.XmlNode)
                        sourceParent = destParent.OwnerDocument.ImportNode(toCopy.Source.ChildNodes(0), True)
                        destParent.AppendChild(sourceParent)
                    ElseIf TypeOf toCopy.DestinationCollection Is System.IO.DirectoryInfo Then
                        m_CopyNode2File(toCopy.Source, m_FileInFolder(CType(toCopy.DestinationCollection, System.IO.DirectoryInfo), toCopy.Source.Attributes("name").Value & "." & toCopy.Source.Attributes("extension").Value))
                    Else
                        Throw New Exception(My.Resources.CubePlayerLocalization.Z00134_CONFIG_INVALID_TYPE)
                    End If
                    commitChanges = True
                ' Unknown choice: the dialog is filled for this entry and the method returns
                ' without removing it.
                Case Else
                    ' The count includes the current entry and any queued after it, e.g. 3 with
                    ' two more conflicts waiting.
                    Dim conflicts As Integer = 0
                    Dim entry As Classes.CopyEntry
                    For Each entry In mvarToCopy
                        If entry.Conflict Then conflicts += 1
                    Next

                    If e.Dialog Is Nothing Then
                        e.Dialog = New Forms.CopyReplaceDialog
                        ' Shown non-modally with the main form as owner, so this call returns and
                        ' work resumes only through the callback.
                        e.Dialog.Show(GarroTix.CubePlayer.Viewer.FormMain.MainForm)
                    End If

                    Dim qText As String = My.Resources.CubePlayerLocalization.Z00040_NAME & ": " & toCopy.Source.Attributes("name").Value
                    ' The source element name must be an enum member, e.g. "Connection"; otherwise
                    ' Enum.Parse throws ArgumentException.
                    Dim tName As String = My.Resources.CubePlayerLocalization.Z00068_TYPE & ": " & GetConfigurationTypeName(CType([Enum].Parse(GetType(ConfigurationTypeEnum), toCopy.Source.Name), ConfigurationTypeEnum))
                    Dim img As Image = GetConfigurationImage(CType([Enum].Parse(GetType(ConfigurationTypeEnum), toCopy.Source.Name), ConfigurationTypeEnum))

                    With e.Dialog
                        .RemainingConflicts = conflicts
                        .CallBack = AddressOf m_CopyEntry

                        .ReplaceCtl.ItemImage = img
                        .ReplaceCtl.Line1 = qText
                        .ReplaceCtl.Line2 = tName

                        .DontCopyCtl.ItemImage = img
                        .DontCopyCtl.Line1 = qText
                        .DontCopyCtl.Line2 = tName

                        .KeepBothFilesCtl.ItemImage = img
                        .KeepBothFilesCtl.Line1 = qText
                        .KeepBothFilesCtl.Line2 = tName
                    End With
                    ' Returning keeps the entry at index 0 for the callback.
                    Return
            End Select
        Else
            ' Entries without a conflict are applied directly.
            If TypeOf toCopy.DestinationCollection Is System.Xml.XmlNode Then
                destParent = CType(toCopy.DestinationCollection, System.Xml.XmlNode)

                Try
                    ' ToolTips and GraphSchemas import the whole source node; every other node
                    ' imports only the source's first child.
                    If destParent.Name = "ToolTips" Then
                        sourceParent = destParent.OwnerDocument.ImportNode(toCopy.Source, True)
                    ElseIf destParent.Name = "GraphSchemas" Then
                        sourceParent = destParent.OwnerDocument.ImportNode(toCopy.Source, True)
                    Else
                        sourceParent = destParent.OwnerDocument.ImportNode(toCopy.Source.ChildNodes(0), True)
                    End If

                    ' For these nodes only the value of the existing first child is overwritten; a
                    ' node without a child throws NullReferenceException, which the Catch below
                    ' reports.
                    If (destParent.Name = "ExcelFilePath" Or destParent.Name = "DocumentationFilePath" Or destParent.Name = "Location" Or destParent.Name = "ControlPanel") Then
                        destParent.ChildNodes(0).Value = toCopy.Source.InnerText

                    ElseIf destParent.Name = "CPDockingWindows" Then

                        ' The destination's children are replaced by the content of the imported
                        ' copy.
                        destParent.InnerXml = sourceParent.InnerXml

                    ElseIf destParent.Name = "ToolTips" Then

                        ' Both nodes need at least one attribute; the first one is copied by
                        ' position, not by name.
                        destParent.Attributes(0).Value = sourceParent.Attributes(0).Value

                    ElseIf destParent.Name = "GraphSchemas" Then

                        ' GetNode finds or creates GraphSchema; appending a node that already has
                        ' this parent moves it to the end rather than adding a second one.
                        Dim gs As System.Xml.XmlNode = GetNode(destParent, "GraphSchema")

                        gs.InnerXml = sourceParent.InnerXml
                        destParent.AppendChild(gs)


                    Else
                        ' With no matched item the copy is appended; otherwise it replaces the
                        ' match in place.
                        If toCopy.DestinationItem Is Nothing Then
                            destParent.AppendChild(sourceParent)
                        Else
                            destParent.ReplaceChild(sourceParent, CType(toCopy.DestinationItem, System.Xml.XmlNode))
                        End If
                    End If

                Catch ex As Exception
                    ' The message names the destination element and shows any inner exception;
                    ' commitChanges is still set afterwards.
                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z00141_IMPORT_CONGIG & "." + vbCrLf + vbCrLf + My.Resources.CubePlayerLocalization.Z00141_CONFIG_ELEMENT & ":          " & destParent.Name + vbCrLf + vbCrLf + ex.Message + vbCrLf + vbCrLf + If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ""), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            ElseIf TypeOf toCopy.DestinationCollection Is System.IO.DirectoryInfo Then
                ' The file name here is the name attribute plus ".spm-cfg"; the extension
                ' attribute is not used on this path.
                m_CopyNode2File(toCopy.Source, m_FileInFolder(CType(toCopy.DestinationCollection, System.IO.DirectoryInfo), toCopy.Source.Attributes("name").Value & ".spm-cfg"))
            Else
                Throw New Exception(My.Resources.CubePlayerLocalization.Z00134_CONFIG_INVALID_TYPE)
            End If
            commitChanges = True
        End If

        ' Maps the source element name to its flag. Types not listed, such as ToolTips, set
        ' nothing, and a name that is not an enum member throws here.
        If commitChanges Then
            Select Case CType([Enum].Parse(GetType(ConfigurationTypeEnum), toCopy.Source.Name), ConfigurationTypeEnum)
                Case ConfigurationTypeEnum.MasterCatalog : mvarMasterCatalogChanged = True
                Case ConfigurationTypeEnum.Connection : mvarConnectionsChanged = True
                Case ConfigurationTypeEnum.DesignerSetting : mvarDesignerSettingsChanged = True
                Case ConfigurationTypeEnum.ControlPanel : mvarControlPanelsChanged = True
                Case ConfigurationTypeEnum.TableStyle : mvarTableStylesChanged = True
                Case ConfigurationTypeEnum.GraphStyle : mvarGraphStylesChanged = True
                Case ConfigurationTypeEnum.CubeView : mvarCubeViewsChanged = True
                Case ConfigurationTypeEnum.ExcelFilePath : mvarExcelFilePathChanged = True
                Case ConfigurationTypeEnum.ControlPanelDefault : mvarControlPanelDefaultChanged = True
                Case ConfigurationTypeEnum.DocumentationFilePath : mvarDocumentationFilePathChanged = True
                Case ConfigurationTypeEnum.Designer : mvarDesignerChanged = True
            End Select
        End If

        ' Removing the handled entry puts the next one at index 0.
        mvarToCopy.Remove(toCopy)
        ' The last entry is done: close any dialog, save every queued document, refresh the main
        ' form and exit.
        If mvarToCopy.Count = 0 Then
            If Not e.Dialog Is Nothing Then e.Dialog.Close()

            Dim destDocument As Classes.DocumentEntry
            For Each destDocument In mvarDestinationFiles
                destDocument.Save()
            Next

            ' Only master catalog, designer settings and control panel commits reset the main
            ' form's configuration; control panel menus are rebuilt only after control panel
            ' commits.
            If mvarMasterCatalogChanged Or mvarDesignerSettingsChanged Or mvarControlPanelsChanged Then GarroTix.CubePlayer.Viewer.FormMain.MainForm.ResetConfiguration()
            If mvarControlPanelsChanged Then GarroTix.CubePlayer.Viewer.ModuleMain.mainForm.PrepareControlPanelMenus()

            ' The flag is set before OnLicenceChnageExit is called, so the exit path sees it.
            GarroTix.CubePlayer.Viewer.ModuleMain.mainForm.ShutDownWithNoMesage = True
            GarroTix.CubePlayer.Viewer.ModuleMain.mainForm.OnLicenceChnageExit(True)

        Else
            ' With DoThisForAll the same choice is passed on, so later conflicts get it without a
            ' prompt. Each entry handled without the dialog adds one nested call, e.g. 500 such
            ' entries nest 500 deep.
            If e.DoThisForAll Then
                m_CopyEntry(e)
            Else
                ' The choice is reset to Unknown but the open dialog is reused for the next
                ' conflict.
                m_CopyEntry(New Forms.CopyReplaceDialog.CopyReplaceDialogResult(e.Dialog, Forms.CopyReplaceDialog.CopyReplaceEnum.Unknown, False))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds a full path for FileName inside Folder, and accepts it only if its directory is
    ''' exactly that folder, ignoring case. For folder D:\Repo\ControlPanel, "a.x" gives
    ''' D:\Repo\ControlPanel\a.x, while "..\a.x" resolves to D:\Repo and "sub\a.x" to a deeper
    ''' folder, and both throw ArgumentException. A rooted FileName replaces the folder in
    ''' Path.Combine and is rejected the same way.
    ''' </summary>
    Private Shared Function m_FileInFolder(ByVal Folder As System.IO.DirectoryInfo, ByVal FileName As String) As String

        ' Trailing separators are trimmed because GetDirectoryName returns a path without one, and
        ' the strings would otherwise never compare equal.
        Dim folderPath As String = IO.Path.GetFullPath(Folder.FullName).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar)
        Dim fullPath As String = IO.Path.GetFullPath(IO.Path.Combine(folderPath, FileName))

        If Not String.Equals(IO.Path.GetDirectoryName(fullPath), folderPath, StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException("Invalid file name: " & FileName)
        End If

        Return fullPath
    End Function

    ''' <summary>
    ''' Writes the source node's children as a standalone XML file with a Windows-1250 declaration.
    ''' The children must form exactly one root element, or setting InnerXml throws XmlException.
    ''' </summary>
    Private Sub m_CopyNode2File(ByVal Source As System.Xml.XmlNode, ByVal Destination As String)

        Dim output As New System.Xml.XmlDocument
        output.InnerXml = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "Windows-1250" & Chr(34) & "?>" & Source.InnerXml

        ' The indexer returns the first child element named Users, or Nothing when there is none.
        Dim usersNode As System.Xml.XmlNode = output.DocumentElement("Users")
        If usersNode IsNot Nothing Then
            Dim userNode As System.Xml.XmlNode
            For Each userNode In usersNode.ChildNodes
                userNode.Attributes("name").Value = System.Environment.UserName
                userNode.Attributes("account").Value = System.Environment.UserDomainName & "\" & System.Environment.UserName
            Next
        End If

        ' Save overwrites an existing file at Destination.
        output.Save(Destination)
    End Sub

    ''' <summary>
    ''' Picks the lowest number i, starting at 1, for which neither a file "&lt;name&gt; Copy
    ''' i.&lt;ext&gt;" in the folder nor a source sibling named "&lt;name&gt; Copy i" exists. With
    ''' files Sales Copy 1.x and Sales Copy 2.x and a sibling named Sales Copy 3, the result is
    ''' "Sales Copy 4".
    ''' </summary>
    Private Shared Sub m_ControlPanelNewName(ByVal Entry As Classes.CopyEntry)

        Dim xmlNew As System.Xml.XmlNode

        ' The file list is read once, so files created while the loop runs are not seen.
        Dim files As IO.FileInfo() = CType(Entry.DestinationCollection, IO.DirectoryInfo).GetFiles()
        Dim xmlSourceNodeAttributeName As String = Entry.Source.Attributes("name").Value & " Copy "
        Dim xmlSourceNodeAttributeExtension As String = Entry.Source.Attributes("extension").Value

        Dim i As Integer = 1
        Dim liEnd As Boolean = False

        ' After each increment the scan starts again from the first file, so every candidate is
        ' checked against all files and all siblings.
        Do Until liEnd
            liEnd = True
            For Each file As IO.FileInfo In files
                If file.Name = xmlSourceNodeAttributeName & i & "." & xmlSourceNodeAttributeExtension Then
                    liEnd = False
                    i = i + 1
                    Exit For
                End If
            Next

            If liEnd Then
                For Each xmlNew In Entry.Source.ParentNode.ChildNodes
                    If xmlNew.Attributes("name").Value = xmlSourceNodeAttributeName & i Then
                        liEnd = False
                        i = i + 1
                        Exit For
                    End If
                Next
            End If

        Loop

        ' Only the name attribute changes; the extension stays, and it is used later to build the
        ' file path.
        Entry.Source.Attributes("name").Value = xmlSourceNodeAttributeName & i

    End Sub

    ''' <summary>
    ''' Same numbering as for control panels, but stored connections are checked by their
    ''' DisplayName text; GetNode adds an empty DisplayName to a stored connection that lacks one.
    ''' </summary>
    Private Shared Sub m_ConnectionNewName(ByVal Entry As Classes.CopyEntry)

    Dim xmlParent As System.Xml.XmlNode = CType(Entry.DestinationCollection, System.Xml.XmlNode)
    Dim xmlSourceNodeAttributeName As String = Entry.Source.Attributes("name").Value & " Copy "
    Dim xmlNew As System.Xml.XmlNode

    Dim i As Integer = 1
    Dim liEnd As Boolean

    Do Until liEnd
        liEnd = True

        For Each xmlNew In xmlParent.ChildNodes
            If GetNode(xmlNew, "DisplayName").InnerText = xmlSourceNodeAttributeName & i Then
                liEnd = False
                i = i + 1
                Exit For
            End If
        Next

        If liEnd Then
            For Each xmlNew In Entry.Source.ParentNode.ChildNodes
                If xmlNew.Attributes("name").Value = xmlSourceNodeAttributeName & i Then
                    liEnd = False
                    i = i + 1
                    Exit For
                End If
            Next
        End If

    Loop

    ' Sets both the name attribute and the inner DisplayName, the two values that
    ' m_GatherConnections compares.
    m_SetConnectionName(Entry.Source, xmlSourceNodeAttributeName & i)

    End Sub


    ''' <summary>
    ''' GetNode creates RegisteredConnection and DisplayName in the source node when they are
    ''' missing, so the name always lands somewhere.
    ''' </summary>
    Private Shared Sub m_SetConnectionName(ByVal Node As System.Xml.XmlNode, ByVal Name As String)

    Node.Attributes("name").Value = Name
    GetNode(GetNode(Node, "RegisteredConnection"), "DisplayName").InnerText = Name

    End Sub

    ''' <summary>
    ''' Stored styles and source siblings are both checked by name attribute, e.g. "Blue Copy 1" is
    ''' taken, so "Blue Copy 2" is tried next.
    ''' </summary>
    Private Shared Sub m_TableStyleNewName(ByVal Entry As Classes.CopyEntry)

        Dim xmlParent As System.Xml.XmlNode = CType(Entry.DestinationCollection, System.Xml.XmlNode)
        Dim xmlSourceNodeAttributeName As String = Entry.Source.Attributes("name").Value & " Copy "
        Dim xmlNew As System.Xml.XmlNode

        Dim i As Integer = 1
        Dim liEnd As Boolean

        Do Until liEnd
            liEnd = True

            For Each xmlNew In xmlParent.ChildNodes
                If xmlNew.Attributes("name").Value = xmlSourceNodeAttributeName & i Then
                    liEnd = False
                    i = i + 1
                    Exit For
                End If
            Next

            If liEnd Then
                For Each xmlNew In Entry.Source.ParentNode.ChildNodes
                    If xmlNew.Attributes("name").Value = xmlSourceNodeAttributeName & i Then
                        liEnd = False
                        i = i + 1
                        Exit For
                    End If
                Next
            End If

        Loop

        m_SetTableStyleName(Entry.Source, xmlSourceNodeAttributeName & i)

    End Sub

    ''' <summary>
    ''' The inner QueryTableStyle element carries the name too; both must match, since stored styles
    ''' are matched by name in m_GatherTableStyles.
    ''' </summary>
    Private Shared Sub m_SetTableStyleName(ByVal Node As System.Xml.XmlNode, ByVal Name As String)

        Node.Attributes("name").Value = Name
        GetNode(Node, "QueryTableStyle").Attributes("name").Value = Name

    End Sub

    ''' <summary>
    ''' Same numbering as table styles, applied to graph settings.
    ''' </summary>
    Private Shared Sub m_GraphStyleNewName(ByVal Entry As Classes.CopyEntry)

        Dim xmlParent As System.Xml.XmlNode = CType(Entry.DestinationCollection, System.Xml.XmlNode)
        Dim xmlSourceNodeAttributeName As String = Entry.Source.Attributes("name").Value & " Copy "
        Dim xmlNew As System.Xml.XmlNode

        Dim i As Integer = 1
        Dim liEnd As Boolean

        Do Until liEnd
            liEnd = True

            For Each xmlNew In xmlParent.ChildNodes
                If xmlNew.Attributes("name").Value = xmlSourceNodeAttributeName & i Then
                    liEnd = False
                    i = i + 1
                    Exit For
                End If
            Next

            If liEnd Then
                For Each xmlNew In Entry.Source.ParentNode.ChildNodes
                    If xmlNew.Attributes("name").Value = xmlSourceNodeAttributeName & i Then
                        liEnd = False
                        i = i + 1
                        Exit For
                    End If
                Next
            End If

        Loop

        m_SetGraphStyleName(Entry.Source, xmlSourceNodeAttributeName & i)

    End Sub

    ''' <summary>
    ''' Renames the wrapper and its inner CPGraph2DSetting element together.
    ''' </summary>
    Private Shared Sub m_SetGraphStyleName(ByVal Node As System.Xml.XmlNode, ByVal Name As String)

        Node.Attributes("name").Value = Name
        GetNode(Node, "CPGraph2DSetting").Attributes("name").Value = Name

    End Sub

    ''' <summary>
    ''' Only the view part gets the suffix: "S1.DB.Sales.MyView" becomes "S1.DB.Sales.MyView Copy 1"
    ''' when that name is free. Stored views are compared by their plain name, and source siblings
    ''' by the fourth dot-separated part of theirs.
    ''' </summary>
    Private Shared Sub m_CubeViewNewName(ByVal Entry As Classes.CopyEntry)

        Dim xmlParent As System.Xml.XmlNode = CType(Entry.DestinationCollection, System.Xml.XmlNode)
        Dim sourceName As String = Entry.Source.Attributes("name").Value
        Dim sourceArray() As String = sourceName.Split("."c)
        ' A name with fewer than four dot-separated parts throws IndexOutOfRangeException here.
        Dim xmlSourceNodeAttributeName As String = sourceArray(3) & " Copy "
        Dim xmlNew As System.Xml.XmlNode

        Dim i As Integer = 1
        Dim liEnd As Boolean

        Do Until liEnd
            liEnd = True

            For Each xmlNew In xmlParent.ChildNodes
                If xmlNew.Attributes("name").Value = xmlSourceNodeAttributeName & i Then
                    liEnd = False
                    i = i + 1
                    Exit For
                End If
            Next

            If liEnd Then
                For Each xmlNew In Entry.Source.ParentNode.ChildNodes
                    Dim siblingName As String = xmlNew.Attributes("name").Value
                    ' Every sibling name must also have at least four parts, or this split throws.
                    If siblingName.Split("."c)(3) = xmlSourceNodeAttributeName & i Then
                        liEnd = False
                        i = i + 1
                        Exit For
                    End If
                Next
            End If

        Loop

        ' The server, database and cube parts are kept unchanged, so the view stays in the same
        ' CubeViews node.
        m_SetCubeViewName(Entry.Source, sourceArray(0) & "." & sourceArray(1) & "." & sourceArray(2) & "." & xmlSourceNodeAttributeName & i)

    End Sub

    Private Shared Sub m_SetCubeViewName(ByVal Node As System.Xml.XmlNode, ByVal Name As String)

        Node.Attributes("name").Value = Name
        ' The inner CubeView element stores only the view part, the same value m_GatherCubeViews
        ' matches on.
        GetNode(Node, "CubeView").Attributes("name").Value = Name.Split("."c)(3)

    End Sub

    ''' <summary>
    ''' Strips the last extension: "a.b.c" gives "a.b". A name with no dot, or whose only dot is at
    ''' index 0 such as ".cfg", is returned unchanged.
    ''' </summary>
    Public Shared Function GetFileName(ByVal FileInfo As IO.FileInfo) As String

    Dim liDotIndex As Integer

        liDotIndex = FileInfo.Name.LastIndexOf(".")
        If liDotIndex > 0 Then
            Return FileInfo.Name.Substring(0, liDotIndex)
        Else
            Return FileInfo.Name
        End If
    End Function

    ''' <summary>
    ''' Returns the first child with this name and, when AttrbuteName is given, an attribute value
    ''' equal ignoring case, so "s1" matches "S1". When none matches, it creates the element with
    ''' that attribute, appends it and returns it. It never returns Nothing, but it adds a child
    ''' even where the caller only meant to read. Parent must belong to a document, because the
    ''' document node itself has no OwnerDocument.
    ''' </summary>
    Public Shared Function GetNode(ByVal Parent As System.Xml.XmlNode, ByVal Name As String, Optional ByVal AttrbuteName As String = "", Optional ByVal Attributevalue As String = "") As System.Xml.XmlNode

    Dim newNode As System.Xml.XmlNode
    Dim attribute As System.Xml.XmlAttribute

        For Each newNode In Parent.ChildNodes
            If newNode.Name = Name Then
                If AttrbuteName = "" Then
                    Return newNode
                Else
                    attribute = newNode.Attributes(AttrbuteName)
                    If attribute IsNot Nothing Then
                        ' ToLower on both sides makes the match case-insensitive; an empty
                        ' AttrbuteName skips the attribute test and ignores Attributevalue.
                        If attribute.Value.ToLower = Attributevalue.ToLower() Then Return newNode
                    End If
                End If
            End If
        Next

        newNode = Parent.OwnerDocument.CreateElement(Name)
        If AttrbuteName <> "" Then

            attribute = Parent.OwnerDocument.CreateAttribute(AttrbuteName)
            attribute.Value = Attributevalue
            newNode.Attributes.Append(attribute)
        End If

        Parent.AppendChild(newNode)

        Return newNode

    End Function

    ''' <summary>
    ''' Finds the attribute or appends a new one with an empty value, so callers can read or assign
    ''' Value without a null check. Node must be an element; other node kinds have no attribute
    ''' collection.
    ''' </summary>
    Public Shared Function GetAttribute(ByVal Node As System.Xml.XmlNode, ByVal AttributeName As String) As System.Xml.XmlAttribute

    Dim R As System.Xml.XmlAttribute

        R = Node.Attributes(AttributeName)
        If R Is Nothing Then
            R = Node.OwnerDocument.CreateAttribute(AttributeName)
            Node.Attributes.Append(R)
        End If
        Return R
    End Function

    Public Shared Function GetUserNode(ByVal Parent As System.Xml.XmlNode) As System.Xml.XmlNode

        Return GetNode(GetNode(Parent, "Users", "", ""), "User", "account", System.Environment.UserDomainName & "\" & System.Environment.UserName)

    End Function


End Class
End Namespace
