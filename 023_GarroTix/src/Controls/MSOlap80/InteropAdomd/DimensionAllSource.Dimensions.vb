' Fills a tree view under a cube node with the cube's dimensions, KPIs, named sets and inner
' queries. The selected cube view decides which visible dimensions are collected, and the display
' mode decides how they are grouped. Standard, Time and All modes build nodes from the collected
' list. Measures mode reads the cube's whole dimension collection instead. Each new dimension node
' gets that dimension as its Tag and is then handed to AddHierarchies, AddHierarchyGroups or
' AddMeasureGroups, depending on the server type. Failures are caught per item and shown in
' message boxes, so one bad dimension does not stop the rest.
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.Constants
Imports System.Collections.Generic

Namespace Controls.MSOlap80.InteropAdomd

#Region "DimensionAllSource"
	Partial Public Class DimensionAllSource
		Inherits DimensionSource
		Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization
#Region "Methods"


#Region "Creating Nodes"

		''' <summary>
		''' It is used to add the Dimensions/MeasureGroups - Timedimensions - Measures - Folders with Measures/KPI's and NamedSet 
		''' Folders into  Tree according to DisplayMode
		''' </summary>
		''' <param name="MyCubeNode">StandardNode. It will contain icons of Dimension</param>
		Protected Overrides Sub AddDimensions(ByVal MyCubeNode As VisibilitySupportedNode)
			' strSource holds the unique name or view entry being processed, so each error message
			' can name the item that failed. It keeps its last assigned value until it is set
			' again.
			Dim strSource As String = ""
			Dim MyDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension
			Dim MyNode, StandardNode, TimeNode, measureNode, NamedSetTag As TreeNode
			Dim DimensionCollection As List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
			Dim CubeDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MeasureGroupDimension
			' This outer Try catches only what the inner Try blocks do not. Its message leaves out
			' the inner exception.
			Try

				' If the dimension collection is Nothing or empty, the method ends before the root
				' node text is changed and before any node is added.
				If mvarCube.Dimensions Is Nothing Then
					Exit Sub
				End If

				If mvarCube.Dimensions.Count <= 0 Then Exit Sub
				' This list holds the visible dimensions chosen by the cube view. The Standard,
				' Time and All modes read only from it.
				DimensionCollection = New List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
				' The root text joins the cube name with the database and server texts. For a cube
				' named Sales on database Db and server Srv, the text becomes "Sales (Db, Srv)".
				Me.TreeViewControl.Nodes(0).Text = Cube.Name & " (" & SHDatabase.Text & ", " & SHServer.Text & ")"
				'Fills the Node With Standard Dimension.
				If mvarSelectedCubeView.Type = CubeView.CubeViewTypeEnum.Cube Then
					' A Cube-type view takes every visible dimension in cube order. An exception
					' ends this loop early, and the method goes on with the dimensions collected
					' so far.
					Try
						For Each MyDimension In Cube.Dimensions
							strSource = MyDimension.UniqueName
							If Not MyDimension Is Nothing AndAlso MyDimension.IsVisible Then DimensionCollection.Add(MyDimension)

						Next
					Catch ex As Exception
						MessageBox.Show("Add - Dimension - CubeView (Type Cube)" & vbCrLf & "Adding > " & strSource & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & If(ex.InnerException Is Nothing, "", ex.InnerException.Message), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
					End Try
				ElseIf mvarSelectedCubeView.Type = CubeView.CubeViewTypeEnum.MeasureGroup Then
					' A MeasureGroup view looks up the measure group named by the view and checks
					' each link of the chain for Nothing. If the group is missing, a warning is
					' shown and the list stays empty. The Standard and Time modes then add
					' nothing, and All mode adds only its four empty group nodes plus named sets.
					Try
						If Not Cube Is Nothing AndAlso Not Cube.MeasureGroups Is Nothing AndAlso Not Cube.MeasureGroups(mvarSelectedCubeView.Name) Is Nothing AndAlso Not Cube.MeasureGroups(mvarSelectedCubeView.Name).Dimensions Is Nothing Then
							For Each CubeDimension In Cube.MeasureGroups(mvarSelectedCubeView.Name).Dimensions
								' Only dimensions that are set and visible are kept. strSource is
								' updated only for those, so an error on a skipped entry reports
								' the last kept name.
								If Not CubeDimension.Dimension Is Nothing AndAlso CubeDimension.Dimension.IsVisible Then
									strSource = CubeDimension.Dimension.UniqueName
									DimensionCollection.Add(CubeDimension.Dimension)
								End If

							Next
						Else
							MessageBox.Show("Not available > " & mvarSelectedCubeView.Name, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
						End If
					Catch ex As Exception
						MessageBox.Show("Add - Dimension - CubeView (Type MeasureGroup)" & vbCrLf & "Adding > " & strSource & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & If(ex.InnerException Is Nothing, "", ex.InnerException.Message), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
					End Try
				Else
					' Every other view type, UserDefined included, supplies a list of dimension
					' names that are looked up by key in the cube. Names that resolve to Nothing,
					' or to an invisible dimension, are skipped. The order follows the view's
					' list.
					Try
						strSource = ""
						For Each Dimension As String In mvarSelectedCubeView.Dimenions
							strSource = Dimension
							If Not Cube.Dimensions(Dimension) Is Nothing Then
								If (Cube.Dimensions(Dimension).IsVisible) Then DimensionCollection.Add(Cube.Dimensions(Dimension))
							End If
						Next
					Catch ex As Exception
						MessageBox.Show("Add - Dimension - CubeView (Type Else)" & vbCrLf & "Adding > " & strSource & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & If(ex.InnerException Is Nothing, "", ex.InnerException.Message), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
					End Try
				End If

				'Dimension adding according to selected Display Mode
				Select Case mvarDisplayMode
					' Sorting is turned off, so nodes appear in the order they are added.
					Case DimensionSource.DisplayModeEnum.Standard
						Me.TreeViewControl.Sorted = False
						If mvarSelectedCubeView.Type <> CubeView.CubeViewTypeEnum.UserDefined Then
							For Each MyDimension In DimensionCollection
								' The Try sits inside the loop, so a failing dimension shows its
								' message and the loop moves on to the next one.
								Try
									If MyDimension.IsStandardDimension Then
										strSource = MyDimension.UniqueName
										' Virtual standard dimensions get image index 8 and the
										' others get 6. All mode uses the same indexes.
										If MyDimension.IsVirtual Then
											MyNode = New TreeNode(MyDimension.Name, 8, 8)
											MyNode.Tag = MyDimension
										Else
											MyNode = New TreeNode(MyDimension.Name, 6, 6)
											MyNode.Tag = MyDimension
										End If

										' The caption replaces the name as node text only when it
										' is non-empty and differs from the name. For Name "Prod"
										' and Caption "Products", the node shows "Products". The
										' Tag is still the dimension.
										If Not MyDimension.Caption = "" AndAlso Not (MyDimension.Name.Equals(MyDimension.Caption)) Then
											MyNode.Text = MyDimension.Caption
										End If

										MyCubeNode.AddNode(MyNode)

										' ESSBASE dimensions get hierarchy groups instead of
										' hierarchies. Server types not listed here get no child
										' nodes. Hierarchies are only loaded when the count is
										' above zero.
										Select Case MyDimension.ServerType
											Case OlapServerType.MSOLAPServer_2005
												If MyDimension.Heirarchies.Count > 0 Then
													AddHierarchies(MyNode)
												End If
											Case OlapServerType.MSOLAPServer_2000
												If MyDimension.Heirarchies.Count > 0 Then
													AddHierarchies(MyNode)
												End If
											Case OlapServerType.MONDRIAN
												If MyDimension.Heirarchies.Count > 0 Then
													AddHierarchies(MyNode)
												End If
											Case OlapServerType.ORACLE
												If MyDimension.Heirarchies.Count > 0 Then
													AddHierarchies(MyNode)
												End If
											Case OlapServerType.ESSBASE
												If MyDimension.Heirarchies.Count > 0 Then
													AddHierarchyGroups(MyNode)
												End If
										End Select
									End If
								Catch ex As Exception
									MessageBox.Show("Add - Dimension - CubeView (case Standard)" & vbCrLf & "Adding > " & strSource & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & If(ex.InnerException Is Nothing, "", ex.InnerException.Message), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
								End Try
							Next

						Else
							' For a UserDefined view, the outer loop runs over the view's entries,
							' so node order follows that list. The inner loop finds the first
							' collected standard dimension that matches each entry.
							For Each Dimension As String In SelectedCubeView.Dimenions
								For Each MyDimension In DimensionCollection
									Try
										If MyDimension.IsStandardDimension Then
											' The entry matches either the caption or the name. For
											' example, the entry "product" matches a dimension
											' named "PRODUCT" with no caption. An empty caption or
											' name is not compared.
											If (MyDimension.Caption <> "" AndAlso Dimension.ToUpper() = MyDimension.Caption.ToUpper()) OrElse (MyDimension.Name <> "" AndAlso Dimension.ToUpper() = MyDimension.Name.ToUpper()) Then
												strSource = MyDimension.UniqueName
												If MyDimension.IsVirtual Then
													MyNode = New TreeNode(MyDimension.Name, 8, 8)
													MyNode.Tag = MyDimension
												Else
													MyNode = New TreeNode(MyDimension.Name, 6, 6)
													MyNode.Tag = MyDimension
												End If

												If Not MyDimension.Caption = "" AndAlso Not (MyDimension.Name.Equals(MyDimension.Caption)) Then
													MyNode.Text = MyDimension.Caption
												End If

												MyCubeNode.AddNode(MyNode)

												Select Case MyDimension.ServerType
													Case OlapServerType.MSOLAPServer_2005
														If MyDimension.Heirarchies.Count > 0 Then
															AddHierarchies(MyNode)
														End If
													Case OlapServerType.MSOLAPServer_2000
														If MyDimension.Heirarchies.Count > 0 Then
															AddHierarchies(MyNode)
														End If
													Case OlapServerType.MONDRIAN
														If MyDimension.Heirarchies.Count > 0 Then
															AddHierarchies(MyNode)
														End If
													Case OlapServerType.ORACLE
														If MyDimension.Heirarchies.Count > 0 Then
															AddHierarchies(MyNode)
														End If
													Case OlapServerType.ESSBASE
														If MyDimension.Heirarchies.Count > 0 Then
															AddHierarchyGroups(MyNode)
														End If
												End Select
												' Exit For leaves only the inner loop, so each entry
												' adds at most one node. An entry listed twice in
												' the view adds the same dimension twice.
												Exit For
											End If
										End If
									Catch ex As Exception
										' An exception here skips the Exit For, so the inner loop
										' keeps checking later dimensions for the same entry.
										MessageBox.Show("Add - Dimension - CubeView (case Standard)" & vbCrLf & "Adding > " & strSource & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & If(ex.InnerException Is Nothing, "", ex.InnerException.Message), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
									End Try
								Next
							Next

						End If
					' Both branches of Time mode walk DimensionCollection in the same way. For a
					' UserDefined view, that list already follows the view's order from the
					' collection step.
					Case DimensionSource.DisplayModeEnum.Time
						Me.TreeViewControl.Sorted = False
						If mvarSelectedCubeView.Type <> CubeView.CubeViewTypeEnum.UserDefined Then

							'Fills Time Dimension Node
							For Each MyDimension In DimensionCollection
								Try
									If MyDimension.IsTimeDimension Then
										strSource = MyDimension.UniqueName
										' Time nodes always show the dimension Name with image 9.
										' Captions are not applied here, unlike in Standard mode.
										MyNode = New TreeNode(MyDimension.Name, 9, 9)
										MyNode.Tag = MyDimension

										MyCubeNode.AddNode(MyNode)

										Select Case MyDimension.ServerType
											Case OlapServerType.MSOLAPServer_2005
												If MyDimension.Heirarchies.Count > 0 Then
													AddHierarchies(MyNode)
												End If
											Case OlapServerType.MSOLAPServer_2000
												If MyDimension.Heirarchies.Count > 0 Then
													AddHierarchies(MyNode)
												End If
											Case OlapServerType.MONDRIAN
												If MyDimension.Heirarchies.Count > 0 Then
													AddHierarchies(MyNode)
												End If
											Case OlapServerType.ORACLE
												If MyDimension.Heirarchies.Count > 0 Then
													AddHierarchies(MyNode)
												End If
											Case OlapServerType.ESSBASE
												If MyDimension.Heirarchies.Count > 0 Then
													AddHierarchyGroups(MyNode)
												End If
										End Select
									End If
								Catch ex As Exception
									MessageBox.Show("Add - Dimension - CubeView (case Time)" & vbCrLf & "Adding > " & strSource & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & If(ex.InnerException Is Nothing, "", ex.InnerException.Message), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
								End Try
							Next
						Else

							' Same as the non-UserDefined branch above: every collected time
							' dimension gets a node and its children.
							For Each MyDimension In DimensionCollection
								Try
									If MyDimension.IsTimeDimension Then
										strSource = MyDimension.UniqueName
										MyNode = New TreeNode(MyDimension.Name, 9, 9)
										MyNode.Tag = MyDimension

										MyCubeNode.AddNode(MyNode)

										Select Case MyDimension.ServerType
											Case OlapServerType.MSOLAPServer_2005
												If MyDimension.Heirarchies.Count > 0 Then
													AddHierarchies(MyNode)
												End If
											Case OlapServerType.MSOLAPServer_2000
												If MyDimension.Heirarchies.Count > 0 Then
													AddHierarchies(MyNode)
												End If
											Case OlapServerType.MONDRIAN
												If MyDimension.Heirarchies.Count > 0 Then
													AddHierarchies(MyNode)
												End If
											Case OlapServerType.ORACLE
												If MyDimension.Heirarchies.Count > 0 Then
													AddHierarchies(MyNode)
												End If
											Case OlapServerType.ESSBASE
												If MyDimension.Heirarchies.Count > 0 Then
													AddHierarchyGroups(MyNode)
												End If
										End Select
									End If
								Catch ex As Exception
									MessageBox.Show("Add - Dimension - CubeView (case Time)" & vbCrLf & "Adding > " & strSource & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & If(ex.InnerException Is Nothing, "", ex.InnerException.Message), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
								End Try
							Next
						End If

					' Measures mode sorts the tree and walks mvarCube.Dimensions directly, not
					' DimensionCollection. The cube view and IsVisible therefore do not filter
					' measure dimensions here.
					Case DimensionSource.DisplayModeEnum.Measures
						Me.TreeViewControl.Sorted = True
						For Each MyDimension In mvarCube.Dimensions
							Try
								strSource = MyDimension.UniqueName
								If MyDimension.IsMeasureDimension Then
									' Measure nodes use VisibilitySupportedNode with image 10.
									' Like the other modes, they always show the Name.
									MyNode = New VisibilitySupportedNode(MyDimension.Name, 10, 10)
									MyNode.Tag = MyDimension
									MyCubeNode.AddNode(MyNode)
									Select Case MyDimension.ServerType
										Case OlapServerType.MSOLAPServer_2005
											If MyDimension.Heirarchies.Count > 0 Then
												AddHierarchies(MyNode)
											End If
										Case OlapServerType.MSOLAPServer_2000
											If MyDimension.Heirarchies.Count > 0 Then
												AddHierarchies(MyNode)
											End If
										Case OlapServerType.MONDRIAN
											If MyDimension.Heirarchies.Count > 0 Then
												AddHierarchies(MyNode)
											End If
										Case OlapServerType.ORACLE
											If MyDimension.Heirarchies.Count > 0 Then
												AddHierarchies(MyNode)
											End If
										Case OlapServerType.ESSBASE
											If MyDimension.Heirarchies.Count > 0 Then
												' ESSBASE measure dimensions get measure groups, not
												' hierarchies.
												AddMeasureGroups(MyNode)
											End If
									End Select
								End If
							Catch ex As Exception
								MessageBox.Show("Add - Dimension - CubeView (case Measures)" & vbCrLf & "Adding > " & strSource & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & If(ex.InnerException Is Nothing, "", ex.InnerException.Message), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
							End Try
						Next

					' KPIs mode does not set Sorted, so the tree keeps whatever sort setting an
					' earlier call left. The NamedSets mode behaves the same way.
					Case DimensionSource.DisplayModeEnum.KPIs
						Try
							' KPIs are added only when the server is neither MSOLAPServer_2000 nor
							' MONDRIAN, which have none. For those two, this mode leaves the cube
							' node empty.
							If mvarCube.ServerType <> OlapServerType.MSOLAPServer_2000 AndAlso
							   mvarCube.ServerType <> OlapServerType.MONDRIAN Then
								AddKPIs(MyCubeNode)
							End If


						Catch ex As Exception
							MessageBox.Show("Add - Dimension - CubeView (case KPIs)" & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & If(ex.InnerException Is Nothing, "", ex.InnerException.Message), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
						End Try

					Case DimensionSource.DisplayModeEnum.NamedSets
						Try
							'Creates NamedSet Destinations.
							NamedSetTag = New TreeNode(My.Resources.CubePlayerLocalization.Z00002_NAMED_SETS)
							NamedSetTag.Tag = mvarCube.DefaultNamedSetGroups
							MyCubeNode.AddNode(NamedSetTag)
							AddNamedSetGroups(NamedSetTag)
							' The inner-queries node is added for every server type except
							' MSOLAPServer_2005. It is given no Tag.
							If mvarCube.ServerType <> OlapServerType.MSOLAPServer_2005 Then
								' This node gets its children from AddInnerQueryGroups right after
								' it is attached.
								Dim TreeNodeInnerQuery As New TreeNode(My.Resources.CubePlayerLocalization.Z00002_INNER_QUERIES)

								MyCubeNode.AddNode(TreeNodeInnerQuery)
								AddInnerQueryGroups(TreeNodeInnerQuery)
							End If
						Catch ex As Exception
							MessageBox.Show("Add - Dimension - CubeView (case NamedSet)" & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & If(ex.InnerException Is Nothing, "", ex.InnerException.Message), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
						End Try

					' All mode adds four group nodes in a fixed order: standard, time, measure,
					' named sets. Their headings, except the named-set one, are fixed English
					' text.
					Case DimensionSource.DisplayModeEnum.All
						StandardNode = New TreeNode("Standard Dimensions")
						TimeNode = New TreeNode("Time Dimensions")
						measureNode = New TreeNode("Measure Dimensions")
						NamedSetTag = New TreeNode(My.Resources.CubePlayerLocalization.Z00002_NAMED_SETS)

						Me.TreeViewControl.Sorted = False
						MyCubeNode.AddNode(StandardNode)
						MyCubeNode.AddNode(TimeNode)
						MyCubeNode.AddNode(measureNode)
						MyCubeNode.AddNode(NamedSetTag)

						' Each of the three dimension group Tags holds the cube's whole Dimensions
						' collection, not the filtered DimensionCollection.
						StandardNode.Tag = mvarCube.Dimensions
						TimeNode.Tag = mvarCube.Dimensions
						measureNode.Tag = mvarCube.Dimensions
						NamedSetTag.Tag = mvarCube.DefaultNamedSetGroups

						' The standard, time and measure checks are separate Ifs. A dimension with
						' more than one flag set therefore appears under each matching group.
						For Each MyDimension In DimensionCollection
							Try
								strSource = MyDimension.UniqueName
								' Unlike Standard mode, captions are not applied here, so standard
								' nodes always show the Name.
								If MyDimension.IsStandardDimension Then
									If MyDimension.IsVirtual Then
										MyNode = New TreeNode(MyDimension.Name, 8, 8)
									Else
										MyNode = New TreeNode(MyDimension.Name, 6, 6)
									End If
									MyNode.Tag = MyDimension
									' Dimension nodes are added to the group node's Nodes
									' collection, while the group nodes were attached to the cube
									' node with AddNode.
									StandardNode.Nodes.Add(MyNode)

									' The cases are listed in a different order from Standard
									' mode, but they map each server type the same way.
									Select Case MyDimension.ServerType
										Case OlapServerType.MSOLAPServer_2000
											If MyDimension.Heirarchies.Count > 0 Then
												AddHierarchies(MyNode)
											End If
										Case OlapServerType.MONDRIAN
											If MyDimension.Heirarchies.Count > 0 Then
												AddHierarchies(MyNode)
											End If
										Case OlapServerType.ORACLE
											If MyDimension.Heirarchies.Count > 0 Then
												AddHierarchies(MyNode)
											End If
										Case OlapServerType.MSOLAPServer_2005
											If MyDimension.Heirarchies.Count > 0 Then
												AddHierarchies(MyNode)
											End If
										Case OlapServerType.ESSBASE
											If MyDimension.Heirarchies.Count > 0 Then
												AddHierarchyGroups(MyNode)
											End If
									End Select
								End If
								' Time dimensions use image 9 here, as in Time mode.
								If MyDimension.IsTimeDimension Then
									MyNode = New TreeNode(MyDimension.Name, 9, 9)
									MyNode.Tag = MyDimension
									TimeNode.Nodes.Add(MyNode)

									Select Case MyDimension.ServerType
										Case OlapServerType.MSOLAPServer_2000
											If MyDimension.Heirarchies.Count > 0 Then
												AddHierarchies(MyNode)
											End If
										Case OlapServerType.MONDRIAN
											If MyDimension.Heirarchies.Count > 0 Then
												AddHierarchies(MyNode)
											End If
										Case OlapServerType.ORACLE
											If MyDimension.Heirarchies.Count > 0 Then
												AddHierarchies(MyNode)
											End If
										Case OlapServerType.MSOLAPServer_2005
											If MyDimension.Heirarchies.Count > 0 Then
												AddHierarchies(MyNode)
											End If
										Case OlapServerType.ESSBASE
											If MyDimension.Heirarchies.Count > 0 Then
												AddHierarchyGroups(MyNode)
											End If

									End Select
								End If
								' Measure dimensions here come from the filtered
								' DimensionCollection, unlike in Measures mode. The cube view and
								' visibility therefore do limit them.
								If MyDimension.IsMeasureDimension Then
									MyNode = New VisibilitySupportedNode(MyDimension.Name, 10, 10)
									MyNode.Tag = MyDimension
									measureNode.Nodes.Add(MyNode)
									Select Case MyDimension.ServerType
										Case OlapServerType.MSOLAPServer_2000
											If MyDimension.Heirarchies.Count > 0 Then
												AddHierarchies(MyNode)
											End If
										Case OlapServerType.MONDRIAN
											If MyDimension.Heirarchies.Count > 0 Then
												AddHierarchies(MyNode)
											End If
										Case OlapServerType.ORACLE
											If MyDimension.Heirarchies.Count > 0 Then
												AddHierarchies(MyNode)
											End If
										Case OlapServerType.MSOLAPServer_2005
											If MyDimension.Heirarchies.Count > 0 Then
												AddHierarchies(MyNode)
											End If
										Case OlapServerType.ESSBASE
											If MyDimension.Heirarchies.Count > 0 Then
												' ESSBASE measure dimensions get measure groups,
												' matching Measures mode.
												AddMeasureGroups(MyNode)
											End If
									End Select
								End If
							Catch ex As Exception
								' One Try covers all three checks. An exception in the standard
								' part skips the time and measure parts for that dimension.
								MessageBox.Show("Add - Dimension - CubeView (case All nodes)" & vbCrLf & "Adding > " & strSource & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & If(ex.InnerException Is Nothing, "", ex.InnerException.Message), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
							End Try
						Next
						' Named set groups are filled only after every dimension is placed. All
						' mode adds no inner-query node.
						AddNamedSetGroups(NamedSetTag)
				End Select
			Catch ex As Exception
				' Only the outer exception's message is shown here. The inner exception is not
				' included.
				MessageBox.Show("Add Dimension - CubeView" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
			End Try

		End Sub
#End Region

#End Region
	End Class
#End Region
End Namespace
