' Keeps a set of viewer settings (ribbon toolbar position, visual style, several file paths and
' the catalog folders) both in private fields and as child elements of the configuration XML root,
' and saves the file after each write. Every writable property uses the same setter pattern:
' create the element with a CDATA child on first use, fill an element that has no children, or
' overwrite an existing CDATA child (for some paths, also a legacy text node), then update the
' cached field. The documentation path setter first removes duplicate entries stored for the
' current user. InitailiseCatalogDirectories builds the catalog subfolder paths from CatalogFolder
' and creates any folder that does not exist yet.
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.Constants.EnumNames
Imports C1.Win.C1Ribbon

Namespace GarroTix.CubePlayer.Viewer

	Partial Public Class CPConfiguration

		''' <summary>
		''' Cached value returned by the getter; in this file only the setter below assigns it, and
		''' it is assigned after the XML has been updated and saved.
		''' </summary>
		Private mvarQatBelowRibbon As Boolean
		''' <summary>
		''' Element that stores this setting in the configuration document; when it is Nothing, the
		''' setter creates a new element and keeps the reference here for later writes.
		''' </summary>
		Private mvarItemQatBelowRibbon As XmlElement
		Public Property QatBelowRibbon() As Boolean
			Get
				Return mvarQatBelowRibbon
			End Get
			Set(ByVal Value As Boolean)
				' First write: the element is created and appended as the last child of the
				' configuration root, so later writes reuse it instead of adding another element.
				If mvarItemQatBelowRibbon Is Nothing Then
					'adding to configuration file
					mvarItemQatBelowRibbon = mvarConfigurationDocument.CreateElement(CP_QAT_BELOW_RIBBON)
					mvarConfigurationRootNode.AppendChild(mvarItemQatBelowRibbon)
					Dim mvarXMLCDataSection As XmlCDataSection = _
										mvarConfigurationDocument.CreateCDataSection(XmlConvert.ToString(Value))
					mvarItemQatBelowRibbon.AppendChild(mvarXMLCDataSection)
					' The whole document is saved on every set, so each property assignment writes
					' the configuration file to disk.
					mvarConfigurationDocument.Save(mvarConfigurationFileName)
					mvarQatBelowRibbon = Value
				ElseIf mvarItemQatBelowRibbon.ChildNodes Is Nothing _
					Or mvarItemQatBelowRibbon.ChildNodes.Count <= 0 Then
					'node exists but empty
					Dim mvarXMLCDataSection As XmlCDataSection = _
										mvarConfigurationDocument.CreateCDataSection(XmlConvert.ToString(Value))
					mvarItemQatBelowRibbon.AppendChild(mvarXMLCDataSection)
					mvarConfigurationDocument.Save(mvarConfigurationFileName)
					mvarQatBelowRibbon = Value
				Else
					'node exists and initialized
					If mvarItemQatBelowRibbon.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
						'value is stored as CDataSection
						Dim mvarXMLCDataSection As XmlCDataSection = _
										CType(mvarItemQatBelowRibbon.ChildNodes(0), XmlCDataSection)
						mvarXMLCDataSection.Value = XmlConvert.ToString(Value)
						mvarConfigurationDocument.Save(mvarConfigurationFileName)

					End If

					mvarQatBelowRibbon = Value
				End If

			End Set
		End Property

		''' <summary>
		''' Cached visual style; the setter writes it to XML as text, not as its numeric value.
		''' </summary>
		Private mvarVisualStyle As VisualStyle
		''' <summary>
		''' Element holding the visual style; created on first set when it is Nothing.
		''' </summary>
		Private mvarItemVisualStyle As XmlElement
		Public Property VisualStyle() As VisualStyle
			Get
				Return mvarVisualStyle
			End Get
			Set(ByVal Value As VisualStyle)
				If mvarItemVisualStyle Is Nothing Then
					'adding to configuration file
					mvarItemVisualStyle = mvarConfigurationDocument.CreateElement(CP_VISUAL_STYLE)
					mvarConfigurationRootNode.AppendChild(mvarItemVisualStyle)
					Dim mvarXMLCDataSection As XmlCDataSection = _
										mvarConfigurationDocument.CreateCDataSection(DeclaredName(Value))
					mvarItemVisualStyle.AppendChild(mvarXMLCDataSection)
					mvarConfigurationDocument.Save(mvarConfigurationFileName)
					mvarVisualStyle = Value
				ElseIf mvarItemVisualStyle.ChildNodes Is Nothing _
						Or mvarItemVisualStyle.ChildNodes.Count <= 0 Then
					'node exists but empty
					Dim mvarXMLCDataSection As XmlCDataSection = _
										mvarConfigurationDocument.CreateCDataSection(DeclaredName(Value))
					mvarItemVisualStyle.AppendChild(mvarXMLCDataSection)
					mvarConfigurationDocument.Save(mvarConfigurationFileName)
					mvarVisualStyle = Value
				Else
					'node exists and initialized
					If mvarItemVisualStyle.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
						'value is stored as CDataSection
						Dim mvarXMLCDataSection As XmlCDataSection = _
										CType(mvarItemVisualStyle.ChildNodes(0), XmlCDataSection)
						mvarXMLCDataSection.Value = DeclaredName(Value)
						mvarConfigurationDocument.Save(mvarConfigurationFileName)
					End If

					mvarVisualStyle = Value
				End If
			End Set
		End Property

		''' <summary>
		''' Cached Excel file path, written to the file as a CDATA section.
		''' </summary>
		Private mvarExcelFilePath As String
		''' <summary>
		''' Element for the Excel path; Nothing means the next set will create it under the
		''' configuration root.
		''' </summary>
		Private mvarItemExcelFilePath As XmlElement
		Public Property ExcelFilePath() As String
			Get
				Return mvarExcelFilePath
			End Get
			Set(ByVal Value As String)
				' A Nothing or empty Value still produces a CDATA node; CreateCDataSection accepts
				' either, so an empty path is saved as an empty section.
				If mvarItemExcelFilePath Is Nothing Then
					'adding to configuration file
					mvarItemExcelFilePath = mvarConfigurationDocument.CreateElement(CP_EXCEL_FILE_PATH)
					mvarConfigurationRootNode.AppendChild(mvarItemExcelFilePath)
					Dim mvarXMLCDataSection As XmlCDataSection = _
										mvarConfigurationDocument.CreateCDataSection(Value)
					mvarItemExcelFilePath.AppendChild(mvarXMLCDataSection)
					mvarConfigurationDocument.Save(mvarConfigurationFileName)
					mvarExcelFilePath = Value
				ElseIf mvarItemExcelFilePath.ChildNodes Is Nothing _
						Or mvarItemExcelFilePath.ChildNodes.Count <= 0 Then
					'node exists but empty
					Dim mvarXMLCDataSection As XmlCDataSection = _
										mvarConfigurationDocument.CreateCDataSection(Value)
					mvarItemExcelFilePath.AppendChild(mvarXMLCDataSection)
					mvarConfigurationDocument.Save(mvarConfigurationFileName)
					mvarExcelFilePath = Value
				Else
					'node exists and initialized
					If mvarItemExcelFilePath.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
						'value is stored as CDataSection
						Dim mvarXMLCDataSection As XmlCDataSection = _
										CType(mvarItemExcelFilePath.ChildNodes(0), XmlCDataSection)
						mvarXMLCDataSection.Value = Value
						mvarConfigurationDocument.Save(mvarConfigurationFileName)
					ElseIf mvarItemExcelFilePath.ChildNodes(0).GetType Is GetType(XmlText) Then
						'in backward compatibility mode, value is stored as XmlText
						Try
							Dim mvarText As String = mvarItemExcelFilePath.ChildNodes(0).InnerText
							Dim mvarNodeItem As XmlNode = mvarItemExcelFilePath.ChildNodes(0)
							mvarNodeItem.Value = Value
							' This check always passes because the branch is only reached when a
							' first child exists; removal runs from the last index down to 1, so
							' the indexes still to visit stay valid. Example: children [Text,
							' Comment, Text] lose index 2 and then index 1, leaving only the
							' updated text node.
							If mvarItemExcelFilePath.ChildNodes.Count > 0 Then
								Try
									' Any failure while removing the extra nodes is ignored, and
									' the save below still runs with whatever children remain.
									For mvarIndex As Integer = mvarItemExcelFilePath.ChildNodes.Count - 1 To 1 Step -1
										mvarItemExcelFilePath.RemoveChild(mvarItemExcelFilePath.ChildNodes(mvarIndex))
									Next
								Catch mvarEx As Exception
								End Try
							End If

							' The save happens only after the text is replaced and the extra nodes
							' are removed, so the file never shows the half-updated element.
							mvarConfigurationDocument.Save(mvarConfigurationFileName)
						Catch ex As Exception
							Throw
						End Try

					End If
					' This assignment is skipped when the legacy rewrite above fails.
					mvarExcelFilePath = Value
				End If
			End Set
		End Property

		''' <summary>
		''' Cached documentation file path.
		''' </summary>
		Private mvarDocumentationFilePath As String
		''' <summary>
		''' Element for the documentation path; the normal create, fill or overwrite logic below
		''' uses it once the duplicate pruning has finished.
		''' </summary>
		Private mvarItemDocumentationFilePath As XmlElement
		Public Property DocumentationFilePath() As String
			Get
				Return mvarDocumentationFilePath
			End Get
			Set(ByVal value As String)
				' The pruning works on the document exposed by mainForm.CPConfiguration, not
				' directly on mvarConfigurationDocument, which the writes further down use.
				Dim mvarFileName As String = mvarConfigurationFileName
				Dim mvarDocument As XmlDocument = mainForm.CPConfiguration.ConfigurationDocument
				Dim mvarDeclarationNode As XmlNode
				Dim mvarRootNode As XmlNode
				' An exception anywhere in this pruning block is discarded, so the normal write of
				' the value always follows.
				Try
					' If the file does not exist, a new in-memory document with an XML declaration
					' and an empty Root element is built; it has no Users node, so the loops below
					' match nothing, and this new document is not saved here.
					If System.IO.File.Exists(mvarFileName) Then
						mvarRootNode = mvarDocument.DocumentElement
					Else
						mvarDocument = New XmlDocument()
						mvarDeclarationNode = mvarDocument.CreateXmlDeclaration _
												("1.0", "Windows-1250", Nothing)
						mvarDocument.AppendChild(mvarDeclarationNode)
						mvarRootNode = mvarDocument.CreateElement("Root")
						mvarDocument.AppendChild(mvarRootNode)
					End If
					Dim mvarUserNode As XmlNode
					' Inside this loop the loop variable hides the field of the same name; after
					' the loop the name refers to the field again.
					For Each mvarDocumentationFilePath As XmlNode In mvarDocument.ChildNodes
						If mvarDocumentationFilePath.Name = "Root" Then
							mvarUserNode = mvarDocumentationFilePath
							For Each mvarConfiguration As XmlNode In mvarDocumentationFilePath.ChildNodes
								If mvarConfiguration.Name = "Users" Then
									mvarUserNode = mvarConfiguration
									For Each mvarUser As XmlNode In mvarConfiguration.ChildNodes
										' A user element is matched only by the value of its first
										' attribute, compared with mvarUserName; elements without
										' attributes are skipped.
										If Not (mvarUser.Attributes Is Nothing) AndAlso (mvarUser.Attributes.Count > 0) Then
											If mvarUser.Attributes(0).Value = mvarUserName Then
												' The counter is created once per matched user and
												' keeps adding across every configuration child of
												' that user.
												Dim mvarCallculationCount As Integer = 0
												For Each mvarNode As XmlNode In mvarUser.ChildNodes
													If mvarNode.Name = CP_CONFIGURTION Then
														For Each mvarDirectory As XmlNode In mvarNode.ChildNodes
															If (mvarDirectory.Name = CP_DOCUMENTATION_FILE_PATH) Then
																mvarCallculationCount += 1
															End If
														Next
														' Duplicates are pruned only when more than one
														' documentation path entry has been counted.
														' Example: children [A, Doc, B, Doc, Doc] give a
														' count of 3; the backward scan keeps the Doc at
														' index 4 and removes the ones at indexes 3 and 1.
														If mvarCallculationCount > 1 Then
															Dim mvarIsFirst As Integer = 0
															' Scanning from the end keeps the last matching
															' entry and lets nodes be removed without moving the
															' indexes that are still to be visited.
															For mvarindex As Integer = mvarNode.ChildNodes.Count - 1 To 0 Step -1
																If (mvarNode.ChildNodes(mvarindex).Name = CP_DOCUMENTATION_FILE_PATH) Then
																	If mvarIsFirst = 0 Then
																		mvarIsFirst += 1
																	Else
																		mvarNode.RemoveChild(mvarNode.ChildNodes(mvarindex))
																	End If
																End If
															Next
														End If
													End If
												Next
											End If
										End If
									Next
								End If
							Next
						End If
					Next
				Catch ex As Exception

				End Try

				' Normal write path, the same as for the other settings: create, fill an empty
				' element, or overwrite the first child.
				If mvarItemDocumentationFilePath Is Nothing Then
					'adding to configuration file
					mvarItemDocumentationFilePath = mvarConfigurationDocument.CreateElement(CP_DOCUMENTATION_FILE_PATH)
					mvarConfigurationRootNode.AppendChild(mvarItemDocumentationFilePath)
					Dim mvarXMLCDataSection As XmlCDataSection = _
										mvarConfigurationDocument.CreateCDataSection(value)
					mvarItemDocumentationFilePath.AppendChild(mvarXMLCDataSection)
					mvarConfigurationDocument.Save(mvarConfigurationFileName)
					mvarDocumentationFilePath = value
				ElseIf mvarItemDocumentationFilePath.ChildNodes Is Nothing _
						Or mvarItemDocumentationFilePath.ChildNodes.Count <= 0 Then
					'node exists but empty
					Dim mvarXMLCDataSection As XmlCDataSection = _
										mvarConfigurationDocument.CreateCDataSection(value)
					mvarItemDocumentationFilePath.AppendChild(mvarXMLCDataSection)
					mvarConfigurationDocument.Save(mvarConfigurationFileName)
					mvarDocumentationFilePath = value
				Else
					'node exists and initialized
					If mvarItemDocumentationFilePath.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
						'value is stored as CDataSection
						Dim mvarXMLCDataSection As XmlCDataSection = _
										CType(mvarItemDocumentationFilePath.ChildNodes(0), XmlCDataSection)
						mvarXMLCDataSection.Value = value
						mvarConfigurationDocument.Save(mvarConfigurationFileName)
					ElseIf mvarItemDocumentationFilePath.ChildNodes(0).GetType Is GetType(XmlText) Then
						'in backward compatibility mode, value is stored as XmlText
						Dim mvarNodeItem As XmlNode = _
										mvarItemDocumentationFilePath.ChildNodes(0)
						' In this legacy text branch only the first text node is overwritten;
						' other child nodes are not removed, unlike the Excel, mini graph and help
						' path setters.
						mvarNodeItem.Value = value
						mvarConfigurationDocument.Save(mvarConfigurationFileName)
					End If

					mvarDocumentationFilePath = value
				End If
			End Set
		End Property

		''' <summary>
		''' Cached mini graph file path.
		''' </summary>
		Private mvarMiniGraphFilePath As String
		''' <summary>
		''' Element for the mini graph path; created on first set when it is Nothing.
		''' </summary>
		Private mvarItemMiniGraphFilePath As XmlElement
		Public Property MiniGraphFilePath() As String
			Get
				Return mvarMiniGraphFilePath
			End Get
			Set(ByVal Value As String)
				' First write creates the element under the configuration root with a CDATA child
				' and saves at once.
				If mvarItemMiniGraphFilePath Is Nothing Then
					'adding to configuration file
					mvarItemMiniGraphFilePath = mvarConfigurationDocument.CreateElement(CP_MINIGRAPH_FILE_PATH)
					mvarConfigurationRootNode.AppendChild(mvarItemMiniGraphFilePath)
					Dim mvarXMLCDataSection As XmlCDataSection = _
										mvarConfigurationDocument.CreateCDataSection(Value)
					mvarItemMiniGraphFilePath.AppendChild(mvarXMLCDataSection)
					mvarConfigurationDocument.Save(mvarConfigurationFileName)
					mvarMiniGraphFilePath = Value
				ElseIf mvarItemMiniGraphFilePath.ChildNodes Is Nothing _
						Or mvarItemMiniGraphFilePath.ChildNodes.Count <= 0 Then
					'node exists but empty
					Dim mvarXMLCDataSection As XmlCDataSection = _
										mvarConfigurationDocument.CreateCDataSection(Value)
					mvarItemMiniGraphFilePath.AppendChild(mvarXMLCDataSection)
					mvarConfigurationDocument.Save(mvarConfigurationFileName)
					mvarMiniGraphFilePath = Value
				Else
					'node exists and initialized
					If mvarItemMiniGraphFilePath.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
						'value is stored as CDataSection
						Dim mvarXMLCDataSection As XmlCDataSection = _
										CType(mvarItemMiniGraphFilePath.ChildNodes(0), XmlCDataSection)
						mvarXMLCDataSection.Value = Value
						mvarConfigurationDocument.Save(mvarConfigurationFileName)
					ElseIf mvarItemMiniGraphFilePath.ChildNodes(0).GetType Is GetType(XmlText) Then
						'in backward compatibility mode, value is stored as XmlText
						Try
							Dim mvarText As String = mvarItemMiniGraphFilePath.ChildNodes(0).InnerText
							Dim mvarNodeItem As XmlNode = mvarItemMiniGraphFilePath.ChildNodes(0)
							mvarNodeItem.Value = Value
							' As in the Excel path setter, the loop keeps only the first child
							' after its text is replaced; errors during removal are ignored, and
							' other errors are rethrown before the field is updated.
							If mvarItemMiniGraphFilePath.ChildNodes.Count > 0 Then
								Try
									For mvarIndex As Integer = mvarItemMiniGraphFilePath.ChildNodes.Count - 1 To 1 Step -1
										mvarItemMiniGraphFilePath.RemoveChild(mvarItemMiniGraphFilePath.ChildNodes(mvarIndex))
									Next
								Catch mvarEx As Exception
								End Try
							End If

							mvarConfigurationDocument.Save(mvarConfigurationFileName)
						Catch ex As Exception
							Throw
						End Try

					End If
					mvarMiniGraphFilePath = Value
				End If
			End Set
		End Property

		''' <summary>
		''' Cached help file path.
		''' </summary>
		Private mvarHelpFilePath As String
		''' <summary>
		''' Element for the help path; created on first set when it is Nothing.
		''' </summary>
		Private mvarItemHelpFilePath As XmlElement
		Public Property HelpFilePath() As String
			Get
				Return mvarHelpFilePath
			End Get
			Set(ByVal Value As String)
				If mvarItemHelpFilePath Is Nothing Then
					'adding to configuration file
					mvarItemHelpFilePath = mvarConfigurationDocument.CreateElement(CP_HELP_FILE_PATH)
					mvarConfigurationRootNode.AppendChild(mvarItemHelpFilePath)
					Dim mvarXMLCDataSection As XmlCDataSection = _
										mvarConfigurationDocument.CreateCDataSection(Value)
					mvarItemHelpFilePath.AppendChild(mvarXMLCDataSection)
					mvarConfigurationDocument.Save(mvarConfigurationFileName)
					mvarHelpFilePath = Value
				ElseIf mvarItemHelpFilePath.ChildNodes Is Nothing _
						Or mvarItemHelpFilePath.ChildNodes.Count <= 0 Then
					'node exists but empty
					Dim mvarXMLCDataSection As XmlCDataSection = _
										mvarConfigurationDocument.CreateCDataSection(Value)
					mvarItemHelpFilePath.AppendChild(mvarXMLCDataSection)
					mvarConfigurationDocument.Save(mvarConfigurationFileName)
					mvarHelpFilePath = Value
				Else
					'node exists and initialized
					If mvarItemHelpFilePath.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
						'value is stored as CDataSection
						Dim mvarXMLCDataSection As XmlCDataSection = _
										CType(mvarItemHelpFilePath.ChildNodes(0), XmlCDataSection)
						mvarXMLCDataSection.Value = Value
						mvarConfigurationDocument.Save(mvarConfigurationFileName)
					ElseIf mvarItemHelpFilePath.ChildNodes(0).GetType Is GetType(XmlText) Then
						'in backward compatibility mode, value is stored as XmlText
						Try
							Dim mvarText As String = mvarItemHelpFilePath.ChildNodes(0).InnerText
							Dim mvarNodeItem As XmlNode = mvarItemHelpFilePath.ChildNodes(0)
							mvarNodeItem.Value = Value
							' Same legacy cleanup: the first text node gets the new value, the
							' later siblings are removed from the end, and then the document is
							' saved.
							If mvarItemHelpFilePath.ChildNodes.Count > 0 Then
								Try
									For mvarIndex As Integer = mvarItemHelpFilePath.ChildNodes.Count - 1 To 1 Step -1
										mvarItemHelpFilePath.RemoveChild(mvarItemHelpFilePath.ChildNodes(mvarIndex))
									Next
								Catch mvarEx As Exception
								End Try
							End If

							mvarConfigurationDocument.Save(mvarConfigurationFileName)
						Catch ex As Exception
							Throw
						End Try

					End If
					' Reached after any of the inner branches, including a first child that is
					' neither CDATA nor text, so the cached value can differ from what the file
					' holds.
					mvarHelpFilePath = Value
				End If
			End Set
		End Property

		''' <summary>
		''' Root catalog folder. InitailiseCatalogDirectories reads it and requires it to be
		''' non-Nothing, because it calls Equals on it.
		''' </summary>
		Private mvarCatalogFolder As String
		''' <summary>
		''' Element for the catalog folder; created on first set when it is Nothing.
		''' </summary>
		Private mvarItemCatalog As XmlElement
		Public Property CatalogFolder() As String
			Get
				Return mvarCatalogFolder
			End Get
			Set(ByVal Value As String)
				' Setting this property does not rebuild the derived catalog paths; they keep
				' their old values until InitailiseCatalogDirectories runs again.
				If mvarItemCatalog Is Nothing Then
					'adding to configuration file
					mvarItemCatalog = mvarConfigurationDocument.CreateElement(CP_CATALOG)
					mvarConfigurationRootNode.AppendChild(mvarItemCatalog)
					Dim mvarXMLCDataSection As XmlCDataSection = _
										mvarConfigurationDocument.CreateCDataSection(Value)
					mvarItemCatalog.AppendChild(mvarXMLCDataSection)
					mvarConfigurationDocument.Save(mvarConfigurationFileName)
					mvarCatalogFolder = Value
				ElseIf mvarItemCatalog.ChildNodes Is Nothing _
						Or mvarItemCatalog.ChildNodes.Count <= 0 Then
					'node exists but empty
					Dim mvarXMLCDataSection As XmlCDataSection = _
										mvarConfigurationDocument.CreateCDataSection(Value)
					mvarItemCatalog.AppendChild(mvarXMLCDataSection)
					mvarConfigurationDocument.Save(mvarConfigurationFileName)
					mvarCatalogFolder = Value
				Else
					'node exists and initialized
					If mvarItemCatalog.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
						'value is stored as CDataSection
						Dim mvarXMLCDataSection As XmlCDataSection = _
										CType(mvarItemCatalog.ChildNodes(0), XmlCDataSection)
						' The type test above compares the full type name as a string, which
						' matches the same exact type as the GetType test used in the other
						' setters.
						mvarXMLCDataSection.Value = Value
						mvarConfigurationDocument.Save(mvarConfigurationFileName)
					End If
					mvarCatalogFolder = Value
				End If
			End Set
		End Property

		''' <summary>
		''' This field and the read-only properties that follow hold folders derived from
		''' CatalogFolder; in this file only InitailiseCatalogDirectories assigns them, and they are
		''' empty strings when CatalogFolder is empty.
		''' </summary>
		Private mvarCataLogGraph As String
		Public ReadOnly Property CataLogGraph() As String
			Get
				Return mvarCataLogGraph
			End Get
		End Property

		Private mvarCataLogGraphSetting As String
		Public ReadOnly Property CataLogGraphSetting() As String
			Get
				Return mvarCataLogGraphSetting
			End Get
		End Property

		Private mvarCataLogTableStyle As String
		Public ReadOnly Property CataLogTableStyle() As String
			Get
				Return mvarCataLogTableStyle
			End Get
		End Property

		Private mvarCataLogDesigner As String
		Public ReadOnly Property CataLogDesigner() As String
			Get
				Return mvarCataLogDesigner
			End Get
		End Property

		Private mvarCataLogABC As String
		Public ReadOnly Property CataLogABC() As String
			Get
				Return mvarCataLogABC
			End Get
		End Property

		Private mvarCataLogStaticReport As String
		Public ReadOnly Property CataLogStaticReport() As String
			Get
				Return mvarCataLogStaticReport
			End Get
		End Property

		Private mvarCataLogDynDoc As String
		Public ReadOnly Property CataLogDynDoc() As String
			Get
				Return mvarCataLogDynDoc
			End Get
		End Property

		Private mvarCatalogControlPanel As String
		Public ReadOnly Property CataLogControlPanel() As String
			Get
				Return mvarCatalogControlPanel
			End Get
		End Property

		Private mvarCataLogDashboard As String
		Public ReadOnly Property CataLogDashboard() As String
			Get
				Return mvarCataLogDashboard
			End Get
		End Property

		Private mvarCataLogNamedSets As String
		Public ReadOnly Property CataLogNamedSets() As String
			Get
				Return mvarCataLogNamedSets
			End Get
		End Property

		Private mvarCataLogLocalSets As String
		Public ReadOnly Property CataLogLocalSets() As String
			Get
				Return mvarCataLogLocalSets
			End Get
		End Property

		Private mvarCataLogMembers As String
		Public ReadOnly Property CataLogMembers() As String
			Get
				Return mvarCataLogMembers
			End Get
		End Property

		Private mvarCataLogMeasures As String
		Public ReadOnly Property CataLogMeasures() As String
			Get
				Return mvarCataLogMeasures
			End Get
		End Property

		Private mvarCubePlayerStyles As String
		Public ReadOnly Property CubePlayerStyles() As String
			Get
				Return mvarCubePlayerStyles
			End Get
		End Property

		Private mvarCubePlayerObjects As String
		Public ReadOnly Property CubePlayerObjects() As String
			Get
				Return mvarCubePlayerObjects
			End Get
		End Property

		Private mvarCalculatedObjects As String
		Public ReadOnly Property CalculatedObjects() As String
			Get
				Return mvarCalculatedObjects
			End Get
		End Property

		''' <summary>
		''' Rebuilds all sixteen derived catalog paths from mvarCatalogFolder and creates each
		''' folder that is missing. All paths are cleared first, so an empty catalog folder leaves
		''' every derived path as an empty string.
		''' </summary>
		Friend Sub InitailiseCatalogDirectories()
			mvarCalculatedObjects = ""
			mvarCubePlayerObjects = ""
			mvarCubePlayerStyles = ""
			mvarCataLogMeasures = ""
			mvarCataLogMembers = ""
			mvarCataLogLocalSets = ""
			mvarCataLogNamedSets = ""
			mvarCataLogDashboard = ""
			mvarCataLogDynDoc = ""
			mvarCataLogStaticReport = ""
			mvarCataLogABC = ""
			mvarCataLogDesigner = ""
			mvarCatalogControlPanel = ""
			mvarCataLogTableStyle = ""
			mvarCataLogGraph = ""
			mvarCataLogGraphSetting = ""

			' An empty folder skips all path building and folder creation; a Nothing folder would
			' throw here instead.
			If mvarCatalogFolder.Equals(String.Empty) Then
			Else
				' The three first-level paths are joined with a backslash. Example: "C:\Cat" gives
				' "C:\Cat\Calculated Objects", "C:\Cat\CubePlayer Objects" and "C:\Cat\CubePlayer
				' Styles".
				mvarCalculatedObjects = mvarCatalogFolder & "\Calculated Objects"
				mvarCubePlayerObjects = mvarCatalogFolder & "\CubePlayer Objects"
				mvarCubePlayerStyles = mvarCatalogFolder & "\CubePlayer Styles"

				Dim mvarDirInfo As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(mvarCatalogFolder)
				Dim mvarSubDirInfo As System.IO.DirectoryInfo
				' When the root is missing, it and its three subfolders are created, and the paths
				' are replaced with the absolute FullName values. A relative folder such as "Cat"
				' therefore yields absolute paths here, but stays relative when the root already
				' exists.
				If Not mvarDirInfo.Exists Then
					mvarDirInfo.Create()
					mvarSubDirInfo = mvarDirInfo.CreateSubdirectory("Calculated Objects")
					mvarCalculatedObjects = mvarSubDirInfo.FullName
					mvarSubDirInfo = mvarDirInfo.CreateSubdirectory("CubePlayer Objects")
					mvarCubePlayerObjects = mvarSubDirInfo.FullName
					mvarSubDirInfo = mvarDirInfo.CreateSubdirectory("CubePlayer Styles")
					mvarCubePlayerStyles = mvarSubDirInfo.FullName
				Else
					' The root already exists, so each first-level subfolder is created only if it
					' is missing; the concatenated paths are kept as they are.
					mvarDirInfo = New System.IO.DirectoryInfo(mvarCalculatedObjects)
					If Not mvarDirInfo.Exists Then
						mvarDirInfo.Create()
					End If

					mvarDirInfo = New System.IO.DirectoryInfo(mvarCubePlayerObjects)
					If Not mvarDirInfo.Exists Then
						mvarDirInfo.Create()
					End If

					mvarDirInfo = New System.IO.DirectoryInfo(mvarCubePlayerStyles)
					If Not mvarDirInfo.Exists Then
						mvarDirInfo.Create()
					End If
				End If

				' Leaf paths are built from the first-level paths computed above, so this must
				' follow them. Example: "C:\Cat\Calculated Objects\Measures".
				mvarCataLogMeasures = mvarCalculatedObjects & "\Measures"
				mvarCataLogMembers = mvarCalculatedObjects & "\Members"
				mvarCataLogLocalSets = mvarCalculatedObjects & "\LocalSets"
				mvarCataLogNamedSets = mvarCalculatedObjects & "\NamedSets"

				mvarCataLogDashboard = mvarCubePlayerObjects & "\Dashboards"
				mvarCataLogDynDoc = mvarCubePlayerObjects & "\DynamicDocuments"
				mvarCataLogStaticReport = mvarCubePlayerObjects & "\StaticReports"
				mvarCataLogABC = mvarCubePlayerObjects & "\ABC"
				mvarCataLogDesigner = mvarCubePlayerObjects & "\Designers"
				mvarCatalogControlPanel = mvarCubePlayerObjects & "\ControlPanel"

				mvarCataLogTableStyle = mvarCubePlayerStyles & "\Table Styles"
				mvarCataLogGraph = mvarCubePlayerStyles & "\Graph Styles"
				mvarCataLogGraphSetting = mvarCubePlayerStyles & "\Graph Settings"

				' Each of the thirteen leaf folders is created only if it is missing; Create also
				' builds any missing parent folders.
				mvarDirInfo = New System.IO.DirectoryInfo(mvarCataLogMeasures)
				If Not mvarDirInfo.Exists Then
					mvarDirInfo.Create()
				End If
				mvarDirInfo = New System.IO.DirectoryInfo(mvarCataLogMembers)
				If Not mvarDirInfo.Exists Then
					mvarDirInfo.Create()
				End If
				mvarDirInfo = New System.IO.DirectoryInfo(mvarCataLogLocalSets)
				If Not mvarDirInfo.Exists Then
					mvarDirInfo.Create()
				End If
				mvarDirInfo = New System.IO.DirectoryInfo(mvarCataLogNamedSets)
				If Not mvarDirInfo.Exists Then
					mvarDirInfo.Create()
				End If

				mvarDirInfo = New System.IO.DirectoryInfo(mvarCataLogDashboard)
				If Not mvarDirInfo.Exists Then
					mvarDirInfo.Create()
				End If
				mvarDirInfo = New System.IO.DirectoryInfo(mvarCataLogDynDoc)
				If Not mvarDirInfo.Exists Then
					mvarDirInfo.Create()
				End If
				mvarDirInfo = New System.IO.DirectoryInfo(mvarCataLogStaticReport)
				If Not mvarDirInfo.Exists Then
					mvarDirInfo.Create()
				End If
				mvarDirInfo = New System.IO.DirectoryInfo(mvarCataLogABC)
				If Not mvarDirInfo.Exists Then
					mvarDirInfo.Create()
				End If
				mvarDirInfo = New System.IO.DirectoryInfo(mvarCataLogDesigner)
				If Not mvarDirInfo.Exists Then
					mvarDirInfo.Create()
				End If
				mvarDirInfo = New System.IO.DirectoryInfo(mvarCatalogControlPanel)
				If Not mvarDirInfo.Exists Then
					mvarDirInfo.Create()
				End If

				mvarDirInfo = New System.IO.DirectoryInfo(mvarCataLogTableStyle)
				If Not mvarDirInfo.Exists Then
					mvarDirInfo.Create()
				End If
				mvarDirInfo = New System.IO.DirectoryInfo(mvarCataLogGraph)
				If Not mvarDirInfo.Exists Then
					mvarDirInfo.Create()
				End If
				mvarDirInfo = New System.IO.DirectoryInfo(mvarCataLogGraphSetting)
				If Not mvarDirInfo.Exists Then
					mvarDirInfo.Create()
				End If
			End If

		End Sub

		''' <summary>
		''' Cached master catalog folder, stored in XML in the same way as CatalogFolder.
		''' </summary>
		Private mvarMasterCatalogFolder As String
		''' <summary>
		''' Element for the master catalog folder; created on first set when it is Nothing.
		''' </summary>
		Private mvarItemMasterCatalog As XmlElement
		Public Property MasterCatalogFolder() As String
			Get
				Return mvarMasterCatalogFolder
			End Get
			Set(ByVal Value As String)
				' Setting this writes only the folder itself; none of the master catalog paths
				' below are recomputed by this setter.
				If mvarItemMasterCatalog Is Nothing Then
					'adding to configuration file
					mvarItemMasterCatalog = mvarConfigurationDocument.CreateElement(CP_MASTER_CATALOG)
					mvarConfigurationRootNode.AppendChild(mvarItemMasterCatalog)
					Dim mvarXMLCDataSection As XmlCDataSection = _
										mvarConfigurationDocument.CreateCDataSection(Value)
					mvarItemMasterCatalog.AppendChild(mvarXMLCDataSection)
					mvarConfigurationDocument.Save(mvarConfigurationFileName)
					mvarMasterCatalogFolder = Value
				ElseIf mvarItemMasterCatalog.ChildNodes Is Nothing _
						Or mvarItemMasterCatalog.ChildNodes.Count <= 0 Then
					'node exists but empty
					Dim mvarXMLCDataSection As XmlCDataSection = _
										mvarConfigurationDocument.CreateCDataSection(Value)
					mvarItemMasterCatalog.AppendChild(mvarXMLCDataSection)
					mvarConfigurationDocument.Save(mvarConfigurationFileName)
					mvarMasterCatalogFolder = Value
				Else
					'node exists and initialized
					If mvarItemMasterCatalog.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
						'value is stored as CDataSection
						Dim mvarXMLCDataSection As XmlCDataSection = _
										CType(mvarItemMasterCatalog.ChildNodes(0), XmlCDataSection)
						' Only a CDATA first child is overwritten; any other first node leaves the
						' file unchanged while the field is still updated.
						mvarXMLCDataSection.Value = Value
						mvarConfigurationDocument.Save(mvarConfigurationFileName)
					End If

					mvarMasterCatalogFolder = Value
				End If
			End Set
		End Property

		''' <summary>
		''' This field and the read-only master paths that follow are only read in this file;
		''' nothing shown here assigns them.
		''' </summary>
		Private mvarMasterCataLogGraph As String
		Public ReadOnly Property MasterCataLogGraph() As String
			Get
				Return mvarMasterCataLogGraph
			End Get
		End Property

		Private mvarMasterCataLogGraphSetting As String
		Public ReadOnly Property MasterCataLogGraphSetting() As String
			Get
				Return mvarMasterCataLogGraphSetting
			End Get
		End Property

		Private mvarMasterCataLogTableStyle As String
		Public ReadOnly Property MasterCataLogTableStyle() As String
			Get
				Return mvarMasterCataLogTableStyle
			End Get
		End Property

		Private mvarMasterCataLogDesigner As String
		Public ReadOnly Property MasterCataLogDesigner() As String
			Get
				Return mvarMasterCataLogDesigner
			End Get
		End Property

		Private mvarMasterCataLogABC As String
		Public ReadOnly Property MasterCataLogABC() As String
			Get
				Return mvarMasterCataLogABC
			End Get
		End Property

		Private mvarMasterCataLogStaticReport As String
		Public ReadOnly Property MasterCataLogStaticReport() As String
			Get
				Return mvarMasterCataLogStaticReport
			End Get
		End Property

		Private mvarMasterCataLogDynDoc As String
		Public ReadOnly Property MasterCataLogDynDoc() As String
			Get
				Return mvarMasterCataLogDynDoc
			End Get
		End Property

		Private mvarMasterCataLogDashboard As String
		Public ReadOnly Property MasterCataLogDashboard() As String
			Get
				Return mvarMasterCataLogDashboard
			End Get
		End Property

		Private mvarMasterCataLogNamedSets As String
		Public ReadOnly Property MasterCataLogNamedSets() As String
			Get
				Return mvarMasterCataLogNamedSets
			End Get
		End Property

		Private mvarMasterCataLogLocalSets As String
		Public ReadOnly Property MasterCataLogLocalSets() As String
			Get
				Return mvarMasterCataLogLocalSets
			End Get
		End Property

		Private mvarMasterCataLogMembers As String
		Public ReadOnly Property MasterCataLogMembers() As String
			Get
				Return mvarMasterCataLogMembers
			End Get
		End Property

		Private mvarMasterCataLogMeasures As String
		Public ReadOnly Property MasterCataLogMeasures() As String
			Get
				Return mvarMasterCataLogMeasures
			End Get
		End Property

		''' <summary>
		''' Master counterpart of CubePlayerStyles, exposed read-only like the other master paths.
		''' </summary>
		Private mvarMasterCubePlayerStyles As String
		Public ReadOnly Property MasterCubePlayerStyles() As String
			Get
				Return mvarMasterCubePlayerStyles
			End Get
		End Property

	End Class

End Namespace
