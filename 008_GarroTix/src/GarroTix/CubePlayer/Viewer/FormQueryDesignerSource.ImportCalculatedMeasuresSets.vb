' Imports a saved local calculated measure or set into the current cube. The user first picks a
' catalog folder in DialogImportFromMasterCatalog, then picks a file in that folder. The file's
' XML supplies a display name, the server, database and cube it came from, and an MDX formula,
' which go into an editor dialog. If the file's origin differs from the target's, ServerDBCube
' asks the user what to do. A value is returned only when the editor reports DialogOk. The chosen
' folder is written back to the caller through ByRef MyLocation.
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.WinForms
Imports GarroTix.Utility


Namespace GarroTix.CubePlayer.Viewer
	Partial Public Class FormQueryDesignerSource
		Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource

		''' <summary>
		''' Returns the imported Measure for MyMeasureGroup, or Nothing if the user cancels at any
		''' step, the file is empty or lacks a Measure element, or an error occurs. The measure is
		''' produced by DialogCalculatedMeasureEditor, either shown to the user or saved directly.
		''' </summary>
		Private Function ImportLocalCalculatedMeasure(ByRef MyMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup, ByRef MyLocation As String) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
			Dim Result As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = Nothing
			Dim CalculatedMeasureMdxFormula As String = ""
			Dim CalculatedMeasureDisplayString As String = ""
			Dim FileName As String = ""

			Dim DialogImportFromMasterCatalog As DialogImportFromMasterCatalog = New DialogImportFromMasterCatalog(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CatalogItemTypeEnum.LocalCalculatedMeasure)
			DialogImportFromMasterCatalog.ShowDialog()
			' Only OK stores the folder and only Cancel ends the import. Any other dialog result
			' skips both, so the caller's incoming MyLocation is used as the start folder.
			If DialogImportFromMasterCatalog.DialogResult = System.Windows.Forms.DialogResult.OK Then
				Dim diagResult = 0
				MyLocation = DialogImportFromMasterCatalog.ItemFolder
			ElseIf DialogImportFromMasterCatalog.DialogResult = System.Windows.Forms.DialogResult.Cancel Then
				DialogImportFromMasterCatalog.Dispose()
				Return Nothing
			End If
			DialogImportFromMasterCatalog.Dispose()

			Try
				' A location that is Nothing or empty ends the import before the file picker
				' opens.
				If MyLocation Is Nothing Then
					Return Result
				ElseIf MyLocation = "" Then
					Return Result
				End If

				Dim openFileDialog As New System.Windows.Forms.OpenFileDialog()
				openFileDialog.Filter = "Local Calculated Measure (.measure-cfg)|*.measure-cfg"
				openFileDialog.Multiselect = False
				openFileDialog.InitialDirectory = MyLocation
				' If the user closes the picker without choosing, FileName stays "", and the next
				' check returns Nothing.
				If openFileDialog.ShowDialog(Me) = DialogResult.OK Then
					FileName = openFileDialog.FileName
				End If
				If FileName = "" Then
					Return Result
				End If

				Dim CalculatedMeasureDialog As GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCalculatedMeasureEditor = Nothing
				Try
					Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
					Dim MyOlapLevel As Level = Nothing
					Dim FileContent As String = Connectors.MSOlap80.AdomdInterop.Solutions.XMLHelper.ReadFile(FileName, MyErrorInfo)

					' An empty read is reported as an invalid file and ends the import, so LoadXml
					' never sees an empty string.
					If FileContent = "" Then Ostalo.Msg(Me, Nothing, Ostalo.MsgType.Error_Invalid_File, FileName) : Return Nothing

					Dim XmlDoc As Garrotix.Orion.Core.CubePlayerXmlDocument = New Garrotix.Orion.Core.CubePlayerXmlDocument()
					XmlDoc.LoadXml(FileContent)

					Dim SetItems As XmlNodeList
					' GetElementsByTagName searches every descendant, and only the first Measure
					' found is imported. An element with no children is rejected as unusable.
					SetItems = XmlDoc.GetElementsByTagName("Measure")
					If SetItems.Count <= 0 Then Return Nothing

					Dim SetItem As XmlNode = SetItems.Item(0)
					If SetItem.Name <> "Measure" Then Return Nothing

					If SetItem.ChildNodes.Count <= 0 Then Return Nothing

					Dim Server As XmlNode = SetItem.SelectSingleNode("Server")
					Dim Database As XmlNode = SetItem.SelectSingleNode("Database")
					Dim Cube As XmlNode = SetItem.SelectSingleNode("Cube")
					Dim MyServer As String = ""
					Dim MyDatabase As String = ""
					Dim MyCube As String = ""

					' Every child is cast to XmlElement, so a comment or text node among them
					' fails the cast and ends in the error message below. If a tag appears twice,
					' the last one wins, and tags that are absent leave their "" defaults.
					' Comments is read past without being used.
					For Each node As XmlElement In SetItem.ChildNodes
						Select Case node.Name
							Case "DisplayName"
								CalculatedMeasureDisplayString = ReadXmlCDataSection(node)
							Case "Server"
								Server = SetItem.SelectSingleNode("Server")
								MyServer = Server.InnerText
							Case "Database"
								Database = SetItem.SelectSingleNode("Database")
								MyDatabase = Database.InnerText
							Case "Cube"
								Cube = SetItem.SelectSingleNode("Cube")
								MyCube = Cube.InnerText
							Case "MdxCommand"
								CalculatedMeasureMdxFormula = ReadXmlCDataSection(node)
							Case "Comments"

						End Select
					Next

					' The name is settled before the editor is built, so the editor and the
					' duplicate check below both use the checked name.
					CalculatedMeasureDisplayString = InnerOuterNameCheck(CalculatedMeasureDisplayString, FileName, ".measure-cfg")

					' The editor is created and initialised before the origin comparison, so each
					' branch below only has to show it, save through it or discard it.
					CalculatedMeasureDialog = New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCalculatedMeasureEditor(MyMeasureGroup, CalculatedMeasureDisplayString, CalculatedMeasureMdxFormula)
					CalculatedMeasureDialog.ImageList16 = Me.ImageList16
					CalculatedMeasureDialog.ImageList16Olap = Me.ImageList16Olap

					CalculatedMeasureDialog.InitialiseControlState()

					Dim Srvr As String = ""
					Dim Dbase As String = ""
					Dim Cbe As String = ""
					If Not MyServer Is Nothing Then
						Srvr = MyServer
					End If
					If Not MyDatabase Is Nothing Then
						Dbase = MyDatabase
					End If
					If Not MyCube Is Nothing Then
						Cbe = MyCube
					End If
					Dim ServerName As String = ""
					Dim DatabaseName As String = ""
					Dim CubeName As String = ""

					' With no measure group the target names stay "". A file with any non-empty
					' origin then always triggers the ServerDBCube prompt, while a file whose
					' origin is entirely empty goes straight to the editor.
					If Not MyMeasureGroup Is Nothing Then
						ServerName = MyMeasureGroup.Server.NetworkName
						DatabaseName = DirectCast(MyMeasureGroup.Database, Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
						CubeName = MyMeasureGroup.Cube.Name
					End If

					' The comparison ignores case, so a file from "SRV1/Sales/Cube" matches a
					' target of "srv1/sales/cube" and opens the editor without a prompt. A
					' mismatch in any one of the three names is enough to ask.
					If Srvr.ToLower <> ServerName.ToLower OrElse Dbase.ToLower <> DatabaseName.ToLower OrElse Cbe.ToLower <> CubeName.ToLower Then
						Dim Answer As DialogResult = ServerDBCube(Srvr, Dbase, Cbe, ServerName, DatabaseName, CubeName)
						' Only Yes and No are handled. Any other answer leaves Result as Nothing,
						' and Finally disposes the editor.
						Select Case Answer
							Case System.Windows.Forms.DialogResult.Yes
								Dim ElementExists As Boolean = False
								If Not MyMeasureGroup Is Nothing Then
									' Each measure whose name equals the imported display name
									' raises its own warning. One match is enough to route the
									' import through the visible editor so the user can rename it.
									For Each calculatedMeasure As Measure In MyMeasureGroup.Measures
										If calculatedMeasure.Name = CalculatedMeasureDisplayString Then
											ElementExists = True
											System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00053_ELEMENT_EXISTS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
										End If
									Next
								End If
								If ElementExists Then
									CalculatedMeasureDialog.ShowDialog()
								Else
									' With no name clash the save handler runs directly without
									' showing the editor. DialogOk, as set by that handler,
									' decides whether a measure comes back.
									CalculatedMeasureDialog.OnTSButtonSave(Nothing, EventArgs.Empty)
								End If
								' The variable is cleared after Dispose, so the Finally block does
								' not dispose the editor a second time.
								If Not CalculatedMeasureDialog Is Nothing Then
									If CalculatedMeasureDialog.DialogOk Then Result = CalculatedMeasureDialog.Measure
									CalculatedMeasureDialog.Close()
									CalculatedMeasureDialog.Dispose()
									CalculatedMeasureDialog = Nothing
								End If
							Case System.Windows.Forms.DialogResult.No
								CalculatedMeasureDialog.Close()
								CalculatedMeasureDialog.Dispose()
								CalculatedMeasureDialog = Nothing
						End Select
					Else
						CalculatedMeasureDialog.ShowDialog()
						If Not CalculatedMeasureDialog Is Nothing Then
							If CalculatedMeasureDialog.DialogOk Then Result = CalculatedMeasureDialog.Measure
							CalculatedMeasureDialog.Close()
							CalculatedMeasureDialog.Dispose()
							CalculatedMeasureDialog = Nothing
						End If
					End If
				Catch ex As Exception
					' Parsing, dialog and save errors are shown to the user, and the function
					' returns Nothing.
					MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
					Return Nothing
				Finally
					If Not CalculatedMeasureDialog Is Nothing Then CalculatedMeasureDialog.Dispose()
				End Try
			Catch ex As Exception

			End Try

			' Exceptions from the folder checks and the file picker are caught silently above, and
			' Result is still Nothing when that happens.
			Return Result
		End Function

		''' <summary>
		''' Same flow as ImportLocalCalculatedMeasure, but for .localset-cfg files holding a Set
		''' element. The target is MyHeirarchy and DialogCalculatedSetEditor is the editor. It
		''' returns that editor's LocalCalculatedSet, or Nothing under the same conditions.
		''' </summary>
		Private Function ImportLocalCalculatedSet(ByRef MyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy, ByRef MyLocation As String) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet
			Dim Result As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet
			Dim CalculatedSetMdxFormula As String = ""
			Dim CalculatedSetDisplayString As String = ""
			Dim FileName As String = ""

			Result = Nothing
			' The catalog dialog is opened for local calculated sets, so the folder it returns
			' belongs to set files, not measure files.
			Dim DialogImportFromMasterCatalog As DialogImportFromMasterCatalog = New DialogImportFromMasterCatalog(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CatalogItemTypeEnum.LocalCalculatedSet)
			DialogImportFromMasterCatalog.ShowDialog()

			If DialogImportFromMasterCatalog.DialogResult = System.Windows.Forms.DialogResult.OK Then
				Dim diagResult = 0
				MyLocation = DialogImportFromMasterCatalog.ItemFolder
			ElseIf DialogImportFromMasterCatalog.DialogResult = System.Windows.Forms.DialogResult.Cancel Then
				DialogImportFromMasterCatalog.Dispose()
				Return Nothing
			End If
			DialogImportFromMasterCatalog.Dispose()

			Try
				If MyLocation Is Nothing Then
					Return Result
				ElseIf MyLocation = "" Then
					Return Result
				End If

				Dim openFileDialog As New System.Windows.Forms.OpenFileDialog()
				openFileDialog.Filter = "Local Calculated Set (.localset-cfg)|*.localset-cfg"
				openFileDialog.Multiselect = False
				openFileDialog.InitialDirectory = MyLocation
				If openFileDialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
					FileName = openFileDialog.FileName
				End If
				If FileName = "" Then
					Return Result
				End If
				Dim CalculatedSetDialog As GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCalculatedSetEditor = Nothing
				Try
					Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
					Dim MyOlapLevel As Level = Nothing
					Dim FileContent As String = Connectors.MSOlap80.AdomdInterop.Solutions.XMLHelper.ReadFile(FileName, MyErrorInfo)

					If FileContent = "" Then Ostalo.Msg(Me, Nothing, Ostalo.MsgType.Error_Invalid_File, FileName) : Return Nothing

					Dim XmlDoc As Garrotix.Orion.Core.CubePlayerXmlDocument = New Garrotix.Orion.Core.CubePlayerXmlDocument()
					XmlDoc.LoadXml(FileContent)

					Dim SetItems As XmlNodeList
					' Only the first Set element anywhere in the document is imported. A Set with
					' no children ends the import.
					SetItems = XmlDoc.GetElementsByTagName("Set")
					If SetItems.Count <= 0 Then Return Nothing
					Dim SetItem As XmlNode = SetItems.Item(0)
					If SetItem.Name <> "Set" Then Return Nothing
					If SetItem.ChildNodes.Count <= 0 Then Return Nothing

					Dim Server As XmlNode = SetItem.SelectSingleNode("Server")
					Dim Database As XmlNode = SetItem.SelectSingleNode("Database")
					Dim Cube As XmlNode = SetItem.SelectSingleNode("Cube")
					Dim MyServer As String = ""
					Dim MyDatabase As String = ""
					Dim MyCube As String = ""

					For Each node As XmlElement In SetItem.ChildNodes
						Select Case node.Name
							Case "DisplayName"
								CalculatedSetDisplayString = ReadXmlCDataSection(node)
							Case "Server"
								Server = SetItem.SelectSingleNode("Server")
								MyServer = Server.InnerText
							Case "Database"
								Database = SetItem.SelectSingleNode("Database")
								MyDatabase = Database.InnerText
							Case "Cube"
								Cube = SetItem.SelectSingleNode("Cube")
								MyCube = Cube.InnerText
							' Dimension and Hierarchy are recognised, but the target hierarchy
							' comes from the caller, not from the file.
							Case "Dimension"
								' nothing to read
							Case "Hierarchy"
								' nothing to read
							Case "MdxCommand"
								CalculatedSetMdxFormula = ReadXmlCDataSection(node)
							Case "Comments"

						End Select
					Next

					CalculatedSetDisplayString = InnerOuterNameCheck(CalculatedSetDisplayString, FileName, ".localset-cfg")

					CalculatedSetDialog = New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCalculatedSetEditor(MyHeirarchy, CalculatedSetDisplayString, CalculatedSetMdxFormula)
					CalculatedSetDialog.ImageList16 = Me.ImageList16
					CalculatedSetDialog.ImageList16Olap = Me.ImageList16Olap

					CalculatedSetDialog.InitialiseControlState()

					Dim Srvr As String = ""
					Dim Dbase As String = ""
					Dim Cbe As String = ""
					If Not MyServer Is Nothing Then
						Srvr = MyServer
					End If
					If Not MyDatabase Is Nothing Then
						Dbase = MyDatabase
					End If
					If Not MyCube Is Nothing Then
						Cbe = MyCube
					End If

					Dim ServerName As String = ""
					Dim DatabaseName As String = ""
					Dim CubeName As String = ""

					' With no hierarchy the target names stay "", so any non-empty origin in the
					' file leads to the ServerDBCube prompt.
					If Not MyHeirarchy Is Nothing Then
						ServerName = MyHeirarchy.Server.NetworkName
						DatabaseName = DirectCast(MyHeirarchy.Database, Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
						CubeName = MyHeirarchy.Cube.Name
					End If

					If Srvr.ToLower <> ServerName.ToLower OrElse Dbase.ToLower <> DatabaseName.ToLower OrElse Cbe.ToLower <> CubeName.ToLower Then
						Dim Answer As DialogResult = ServerDBCube(Srvr, Dbase, Cbe, ServerName, DatabaseName, CubeName)
						Select Case Answer
							Case System.Windows.Forms.DialogResult.Yes
								Dim ElementExists As Boolean = False
								If Not MyHeirarchy Is Nothing Then
									' The duplicate check compares against the hierarchy's
									' existing local calculated sets, and each clash shows its own
									' warning. Any clash sends the import through the visible
									' editor instead of a direct save.
									For Each s As LocalCalculatedSet In MyHeirarchy.LocalCalculatedSets
										If s.Name = CalculatedSetDisplayString Then
											ElementExists = True
											System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00053_ELEMENT_EXISTS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
										End If
									Next
								End If
								If ElementExists Then
									CalculatedSetDialog.ShowDialog()
								Else
									' Saving without showing the editor relies on the save handler
									' to set DialogOk and LocalCalculatedSet.
									CalculatedSetDialog.OnTSButtonSave(Nothing, EventArgs.Empty)
								End If
								If Not CalculatedSetDialog Is Nothing Then
									If CalculatedSetDialog.DialogOk Then Result = CalculatedSetDialog.LocalCalculatedSet
									CalculatedSetDialog.Close()
									CalculatedSetDialog.Dispose()
									CalculatedSetDialog = Nothing
								End If
							Case System.Windows.Forms.DialogResult.No
								' Declining the origin mismatch discards the editor, and the
								' function returns Nothing.
								CalculatedSetDialog.Close()
								CalculatedSetDialog.Dispose()
								CalculatedSetDialog = Nothing

						End Select
					Else
						CalculatedSetDialog.ShowDialog()
						If Not CalculatedSetDialog Is Nothing Then
							If CalculatedSetDialog.DialogOk Then Result = CalculatedSetDialog.LocalCalculatedSet
							CalculatedSetDialog.Close()
							CalculatedSetDialog.Dispose()
							CalculatedSetDialog = Nothing
						End If
					End If
				Catch ex As Exception
					MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
					Return Nothing
				Finally
					' This only acts when a branch left the editor alive, such as after an
					' exception or an unhandled prompt answer.
					If Not CalculatedSetDialog Is Nothing Then CalculatedSetDialog.Dispose()
				End Try
			Catch ex As Exception

			End Try

			' Result is non-Nothing only when a branch above read LocalCalculatedSet from an
			' editor whose DialogOk was set.
			Return Result
		End Function


	End Class
End Namespace
