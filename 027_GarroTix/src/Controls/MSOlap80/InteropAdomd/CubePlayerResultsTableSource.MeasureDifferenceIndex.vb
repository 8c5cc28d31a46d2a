' Handles a context-menu command that adds a difference-index calculated measure to a cube player
' table and runs the resulting query. The clicked menu item carries the hierarchy along which the
' index is taken, and its owner item carries the measure, either as a QueryTableParserMember or as
' an ADOMD client Member. After validating both, the handler picks the query state to start from:
' a QueryTableResult rebuilt from a stored base MDX when table operations exist, otherwise the
' current one. It then builds a WITH clause holding a named set extracted from the measure's axis,
' plus a calculated member dividing each value by the previous one in that set. It rewrites the
' measure axis so the new member sits right after its source measure, assembles the full
' pipe-delimited MDX, records a QueryHistory entry and hands the text to ExecuteInternalQuery.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Strings
Imports GarroTix.WinForms


Namespace Controls.MSOlap80.InteropAdomd
	Partial Public Class CubePlayerResultsTableSource
		Inherits CubePlayerTableSource

#Region "Difference Index Logic                                                                                                                  "
		''' <summary>
		''' Every failed check below leaves silently through Exit Sub, so a menu item wired to this
		''' handler with an unexpected sender or Tag does nothing instead of raising an error.
		''' </summary>
		Protected NotOverridable Overrides Sub OnMeasureDifferenceIndex(ByVal sender As Object, ByVal e As System.EventArgs)
			Dim strMeasureUniqueName As String = ""
			Dim strMeasureCaption As String = ""
			Dim strAggregation As String = ""
			' AxisIndexUndefined marks that neither owner-tag branch produced an axis, and it is
			' tested again after the Select.
			Dim iTableAxisIndex As TableAxisIndexEnum = TableAxisIndexEnum.AxisIndexUndefined

			If sender Is Nothing Then
				Exit Sub
			End If

			' Comparing GetType with IsNot is an exact type match, so a class derived from
			' ToolStripMenuItem is rejected; the Heirarchy and owner Tag checks below work the
			' same way.
			If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then
				Exit Sub
			End If

			Dim oToolStripMenuItemCaller As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

			If oToolStripMenuItemCaller Is Nothing Then
				Exit Sub
			End If

			If oToolStripMenuItemCaller.Tag Is Nothing Then
				Exit Sub
			End If

			' The item's own Tag is the hierarchy the index runs along; it is read again only once
			' its unique name is needed for DIMENSION_| and the named set.
			If oToolStripMenuItemCaller.Tag.GetType IsNot GetType(Heirarchy) Then
				Exit Sub
			End If

			' The owner item, one menu level up, carries the measure the user chose.
			If oToolStripMenuItemCaller.OwnerItem Is Nothing Then
				Exit Sub
			End If
			If oToolStripMenuItemCaller.OwnerItem.Tag Is Nothing Then
				Exit Sub
			End If

			Dim oHeirarchy As Heirarchy = Nothing

			Try
				Select Case True
					' Only measure members pass, because the member's level must exist and be a
					' measure level; oHeirarchy therefore ends up as the measure's own hierarchy,
					' not the hierarchy from the item's Tag.
					Case oToolStripMenuItemCaller.OwnerItem.Tag.GetType Is GetType(QueryTableParserMember)
						Dim oQueryTableParserMember As QueryTableParserMember = CType(oToolStripMenuItemCaller.OwnerItem.Tag, QueryTableParserMember)

						If oQueryTableParserMember Is Nothing Then
							Exit Sub
						End If

						If oQueryTableParserMember.Level Is Nothing Then
							Exit Sub
						End If

						If Not (oQueryTableParserMember.Level.IsMeasureLevel) Then
							Exit Sub
						End If

						strMeasureUniqueName = oQueryTableParserMember.UniqueName
						strMeasureCaption = oQueryTableParserMember.Caption
						oHeirarchy = oQueryTableParserMember.Level.Heirarchy
						iTableAxisIndex = oQueryTableParserMember.TableAxisIndex
					' For a raw ADOMD member, the level is looked up in the selected cube by the
					' member's LevelName, and the axis comes from GetTableAxisIndex.
					Case oToolStripMenuItemCaller.OwnerItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
						Dim oMember As Microsoft.AnalysisServices.AdomdClient.Member = CType(oToolStripMenuItemCaller.OwnerItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)

						If oMember Is Nothing Then
							Exit Sub
						End If

						Dim oLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing

						oLevel = QueryTableResult.SelectedCube.LevelFromUniqueName(oMember.LevelName)

						If oLevel Is Nothing Then
							Exit Sub
						End If

						If Not (oLevel.IsMeasureLevel) Then
							Exit Sub
						End If

						strMeasureUniqueName = oMember.UniqueName
						strMeasureCaption = oMember.Caption
						oHeirarchy = oLevel.Heirarchy
						iTableAxisIndex = GetTableAxisIndex(oMember)
					Case Else
						Exit Sub
				End Select

				' Either branch can leave a value unset or empty, so all four results are checked
				' before any MDX is built.
				If oHeirarchy Is Nothing Then
					Exit Sub
				End If

				If strMeasureUniqueName = "" Then
					Exit Sub
				End If

				If strMeasureCaption = "" Then
					Exit Sub
				End If

				If iTableAxisIndex = TableAxisIndexEnum.AxisIndexUndefined Then
					Exit Sub
				End If

				' When IsItDesigner is true, the command is forwarded to DesignerCommandClick with
				' the "DiffIndex" key, the measure unique name and caption, and no query runs.
				' IsItDesigner is set to False before forwarding, and an exception there goes to
				' Orion.Utility.E instead of reaching the outer Try.
				CheckForDesigner()
				If IsItDesigner Then
					Try
						IsItDesigner = False
						DesignerCommandClick(sender, Nothing, "DiffIndex", False, strMeasureUniqueName, Nothing, "", strMeasureCaption, Nothing, Nothing)
					Catch ex As Exception
						Orion.Utility.E(ex)
					End Try

					Exit Sub
				End If
				Dim oQueryTableResult As QueryTableResult = Nothing

				' With table operations present and a base MDX stored in the style, a new
				' QueryTableResult is built from that base using the current cube, axis
				' hierarchies, display mode and operations list. Measures whose caption contains
				' SUMA_STRING or AVG_STRING are not copied into it.
				If QueryTableResult.TableOperationsList.Count > 0 AndAlso _
					 Not (String.IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) Then
					Dim strBaseMdx As String = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

					oQueryTableResult = New QueryTableResult(QueryTableResult.SelectedCube, strBaseMdx, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
					oQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
					oQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList

					' An exception while copying measures is swallowed, leaving oQueryTableResult
					' with whichever measures were added before it.
					Try
						For Each oMeasure As QueryMeasure In QueryTableResult.QueryMeasures
							If Not (oMeasure.MeasureCaption.Contains(CubePlayerResultsTableSource.SUMA_STRING) OrElse _
											oMeasure.MeasureCaption.Contains(CubePlayerResultsTableSource.AVG_STRING)) Then
								oQueryTableResult.QueryMeasures.Add(oMeasure)
							End If
						Next
					Catch ex As Exception
					End Try
				Else
					' Otherwise the live QueryTableResult is used directly, so every later read of
					' axes, clauses and measures sees the current table.
					oQueryTableResult = QueryTableResult
				End If

				' The member body sits between quote tokens. Each placeholder ends in a pipe, so
				' replacing SET_| with [S] turns "SET_|.Item" into "[S].Item" with no separator
				' left behind.
				strAggregation &= "'|"

				' Rank is 1-based and Item is 0-based, so Item(Rank-1) is the current member and
				' Item(Rank-2) the one before it. The result is the current value over the
				' previous one, or NULL when the previous value is 0. Example: the current member
				' is third in the set, so Rank is 3, and values 150 over 100 give 1.50 under the
				' '#,0.00' format.
				strAggregation &= "IIF((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)=0,NULL,|"
				strAggregation &= "(((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|)/|"
				strAggregation &= "(SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|))))|"

				strAggregation &= "'|"

				strAggregation &= ",FORMAT_STRING='#,0.00'|"
				' MEASURE_| is filled at once, while DIMENSION_| and SET_| wait until the
				' hierarchy and set names are known.
				strAggregation = Replace(strAggregation, "MEASURE_|", strMeasureUniqueName)

				' The new member's caption is the source caption plus " Diff-I".
				' GetMemberUniqueName turns it into a unique name under [Measures] for
				' oQueryTableResult, and from here on strMeasureCaption holds that unique name.
				strMeasureCaption &= " Diff-I"
				strMeasureCaption = GetMemberUniqueName("[Measures]", strMeasureCaption, oQueryTableResult)
				If strMeasureCaption = "" Then
					Exit Sub
				End If

				Dim strHeirarchyUniqueName As String = ""
				' DIMENSION_| takes the hierarchy from the clicked item's Tag, whose CurrentMember
				' is ranked within the set.
				strHeirarchyUniqueName = CType(oToolStripMenuItemCaller.Tag, Heirarchy).UniqueName
				If strHeirarchyUniqueName = "" Then
					Exit Sub
				End If

				strAggregation = Replace(strAggregation, "DIMENSION_|", strHeirarchyUniqueName)

				Dim strWith As String = ""
				Dim strAxisUniqueName As String = ""
				' The named set extracts the index hierarchy from the axis the measure sits on:
				' Axis(0) for columns, Axis(1) for rows. Any other axis value leaves both the set
				' name and strWith empty; strQueryXAxis then stays empty and ends the command.
				Select Case iTableAxisIndex
					Case TableAxisIndexEnum.Column
						strAxisUniqueName &= "CubePlayerColumnDifferenceSet"
						strAxisUniqueName = GetSetUniqueName(strAxisUniqueName, oQueryTableResult)
						If strAxisUniqueName = "" Then
							Exit Sub
						End If
						strWith &= "SET|" & strAxisUniqueName & "|"
						strWith &= "AS|"
						strWith &= "'|"
						strWith &= "Extract ( Axis(0) , " & strHeirarchyUniqueName & ")|"
						strWith &= "'|"
					Case TableAxisIndexEnum.Row
						strAxisUniqueName &= "CubePlayerRowDifferenceSet"
						strAxisUniqueName = GetSetUniqueName(strAxisUniqueName, oQueryTableResult)
						If strAxisUniqueName = "" Then
							Exit Sub
						End If
						strWith &= "SET|" & strAxisUniqueName & "|"
						strWith &= "AS|"
						strWith &= "'|"
						strWith &= "Extract ( Axis(1) , " & strHeirarchyUniqueName & ")|"
						strWith &= "'|"
				End Select

				' SET_| appears three times in the body, and Replace fills every occurrence.
				strAggregation = Replace(strAggregation, "SET_|", strAxisUniqueName)

				' The finished text reads MEMBER|name|AS|'|body|'|,FORMAT_STRING='#,0.00'| in the
				' pipe-delimited form used by every fragment here.
				strAggregation = "MEMBER|" & strMeasureCaption & "|AS|" & strAggregation

				Dim strQueryRows As String = ""
				Dim strQueryColumns As String = ""
				Dim strQueryRowsDimensionProperties As String = ""
				Dim strQueryColumnsDimensionProperties As String = ""
				Dim strNewWith As String = ""
				Dim CPStringsExtractDimension As New CPStrings

				' Axis 0 is columns and axis 1 is rows. Each axis gives its set text without
				' dimension properties, and its DIMENSION PROPERTIES list is kept separately to be
				' re-added after the axis text.
				If oQueryTableResult.QueryAxisObjects.Count > 0 Then
					strQueryColumns = oQueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
					strQueryColumnsDimensionProperties &= oQueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(True)
				End If

				If oQueryTableResult.QueryAxisObjects.Count > 1 Then
					strQueryRows = oQueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
					strQueryRowsDimensionProperties &= oQueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(True)
				End If

				' The calculated member is inserted right after its source measure: with measures
				' A, B, C and B chosen, the list becomes A,|B,|B-index,|C. If the source measure
				' is not in QueryMeasures, the new member is never listed and so does not appear
				' on the axis.
				Dim strMeasureNames As String = ""
				For Each oQueryMeasure As QueryMeasure In oQueryTableResult.QueryMeasures
					If Not (strMeasureNames = "") Then
						strMeasureNames &= ",|"
					End If
					strMeasureNames &= oQueryMeasure.MeasureName

					If oQueryMeasure.MeasureName.Equals(strMeasureUniqueName) Then
						strMeasureNames &= ",|"
						strMeasureNames &= strMeasureCaption
					End If
				Next

				Dim strQueryXAxis As String = ""
				Dim strQueryYAxis As String = ""
				' The axis holding the measure is rebuilt with the expanded measure list, while
				' the other axis is copied unchanged with its NON EMPTY flag and dimension
				' properties.
				Select Case iTableAxisIndex
					Case TableAxisIndexEnum.Column
						If Not (strQueryRows = "") Then
							strQueryYAxis = ""
							If oQueryTableResult.IsNonEmptyDefinedOnRow Then
								strQueryYAxis &= "NON EMPTY|"
							End If
							strQueryYAxis &= strQueryRows & "|"
							If Not (strQueryRowsDimensionProperties = "") Then
								strQueryYAxis &= "DIMENSION PROPERTIES|"
								strQueryYAxis &= strQueryRowsDimensionProperties & "|"
							End If
						End If

						' ExtractColumnDimensions fills oCPStringsExtract with names that are
						' compared against oHeirarchy.UniqueName. The position of the match
						' decides where the {measures} set goes in the CrossJoin, and every other
						' position is produced by GetExtractString.
						If Not (strQueryColumns = "") AndAlso _
									 Not (strMeasureNames = "") Then
							Dim oCPStringsExtract As New CPStrings
							oQueryTableResult.ExtractColumnDimensions(oCPStringsExtract, True)
							strQueryXAxis = ""
							If Not (oCPStringsExtract Is Nothing) AndAlso _
								 oCPStringsExtract.Count > 0 Then
								If oQueryTableResult.IsNonEmptyDefinedOnColumn Then
									strQueryXAxis &= "NON EMPTY|"
								End If
								' With a single entry, the axis is only the measure set.
								Select Case oCPStringsExtract.Count
									Case 1
										strQueryXAxis &= "{|"
										strQueryXAxis &= strMeasureNames & "|"
										strQueryXAxis &= "}|"
									' With two entries, the measure set takes the matching
									' position and the other entry is extracted. If nothing
									' matches, the search ends at index 2, which is not 0, so the
									' measure set goes second.
									Case 2
										strQueryXAxis &= "CrossJoin|"
										strQueryXAxis &= "(|"

										Dim iCurrentDimensionIndex As Integer
										For iCurrentDimensionIndex = 0 To oCPStringsExtract.Count - 1
											If oCPStringsExtract(iCurrentDimensionIndex).Equals(oHeirarchy.UniqueName) Then
												Exit For
											End If
										Next

										If iCurrentDimensionIndex = 0 Then
											strQueryXAxis &= "{|"
											strQueryXAxis &= strMeasureNames & "|"
											strQueryXAxis &= "}|"

											strQueryXAxis &= ",|"
											strQueryXAxis &= oQueryTableResult.QueryAxisObjects(0).GetExtractString(oCPStringsExtract(oCPStringsExtract.Count - 1))
										Else
											strQueryXAxis &= oQueryTableResult.QueryAxisObjects(0).GetExtractString(oCPStringsExtract(0))

											strQueryXAxis &= ",|"
											strQueryXAxis &= "{|"
											strQueryXAxis &= strMeasureNames & "|"
											strQueryXAxis &= "}|"
										End If

										strQueryXAxis &= ")|"
									' With three or more entries, the nesting depends on whether
									' the measure hierarchy sits first, last or in between.
									Case Is > 2
										Dim iCurrentDimensionIndex As Integer
										For iCurrentDimensionIndex = 0 To oCPStringsExtract.Count - 1
											If oCPStringsExtract(iCurrentDimensionIndex).Equals(oHeirarchy.UniqueName) Then
												Exit For
											End If
										Next

										Dim strAux As String = ""

										' First position: the measure set is crossed with one
										' GetExtractString call over all remaining names joined by
										' commas.
										If True = (iCurrentDimensionIndex = 0) Then
											strQueryXAxis &= "CrossJoin|" 'Nº1
											strQueryXAxis &= "(|" 'Nº1

											strQueryXAxis &= "{|" 'Nº1.1
											strQueryXAxis &= strMeasureNames & "|"
											strQueryXAxis &= "}|" 'Nº1.1

											strQueryXAxis &= ",|" 'Nº1

											For iCurrentDimensionIndex2 As Integer = 1 To oCPStringsExtract.Count - 1
												If Not (strAux = "") Then
													strAux &= ","
												End If
												strAux &= oCPStringsExtract(iCurrentDimensionIndex2)
											Next

											strQueryXAxis &= oQueryTableResult.QueryAxisObjects(0).GetExtractString(strAux)

											strQueryXAxis &= ")|" 'Nº1
										ElseIf True = (iCurrentDimensionIndex = oCPStringsExtract.Count - 1) Then
											strQueryXAxis &= "CrossJoin|" 'Anterior
											strQueryXAxis &= "(|" 'Anterior

											For iCurrentDimensionIndex2 As Integer = 0 To oCPStringsExtract.Count - 2
												If Not (strAux = "") Then
													strAux &= ","
												End If
												strAux &= oCPStringsExtract(iCurrentDimensionIndex2)
											Next

											strQueryXAxis &= oQueryTableResult.QueryAxisObjects(0).GetExtractString(strAux)

											strQueryXAxis &= ",|" 'Anterior

											strQueryXAxis &= "{|" 'Anterior.1
											strQueryXAxis &= strMeasureNames & "|"
											strQueryXAxis &= "}|" 'Anterior.1

											strQueryXAxis &= ")|" 'Anterior
										Else 'ActualX
											Dim strAdd2 As String = ""
											strAdd2 &= "CrossJoin|" 'ActualX
											strAdd2 &= "(|" 'ActualX

											strAdd2 &= oQueryTableResult.QueryAxisObjects(0).GetExtractString(oCPStringsExtract(0))
											strAdd2 &= ",|" 'ActualX

											If iCurrentDimensionIndex = 1 Then
												strAdd2 &= "{|" 'ActualX.2
												strAdd2 &= strMeasureNames & "|"
												strAdd2 &= "}|" 'ActualX.2
											Else
												strAdd2 &= oQueryTableResult.QueryAxisObjects(0).GetExtractString(oCPStringsExtract(1))
											End If

											strAdd2 &= ")|" 'ActualX

											Dim iCurrentDimensionIndex3 As Integer = oCPStringsExtract.Count - 3
											If iCurrentDimensionIndex3 >= 0 Then
												For iCurrentDimensionIndexClosingParentesis As Integer = 2 To oCPStringsExtract.Count - 1
													strQueryXAxis &= "CrossJoin|" 'ActualX
													strQueryXAxis &= "(|" 'ActualX.2
												Next

												strQueryXAxis &= strAdd2

												For iCurrentDimensionIndex4 As Integer = 2 To oCPStringsExtract.Count - 1
													Dim strYxisMember As String
													strYxisMember = oCPStringsExtract(iCurrentDimensionIndex4)

													strQueryXAxis &= ",|" 'ActualX.2

													If strYxisMember.Equals(oHeirarchy.UniqueName) Then
														strQueryXAxis &= "{|" 'ActualX.2.1
														strQueryXAxis &= strMeasureNames & "|"
														strQueryXAxis &= "}|" 'ActualX.2.1
													Else
														strQueryXAxis &= oQueryTableResult.QueryAxisObjects(0).GetExtractString(strYxisMember)
													End If

													strQueryXAxis &= ")|" 'ActualX.2
												Next
											End If
										End If
								End Select

								' Dimension properties are appended only after a non-empty rebuilt
								' axis.
								If Not (strQueryXAxis = "") AndAlso _
											Not (strQueryColumnsDimensionProperties = "") Then
									strQueryXAxis &= "DIMENSION PROPERTIES|"
									strQueryXAxis &= strQueryColumnsDimensionProperties & "|"
								End If
							End If
						End If


					' The row case mirrors the column case with the axes swapped: columns are
					' copied as they are and the row axis, index 1, receives the measure set. A
					' row measure still needs a non-empty column axis, because an empty
					' strQueryXAxis ends the command.
					Case TableAxisIndexEnum.Row
						If Not (strQueryColumns = "") Then
							strQueryXAxis = ""
							If oQueryTableResult.IsNonEmptyDefinedOnColumn Then
								strQueryXAxis &= "NON EMPTY|"
							End If
							strQueryXAxis &= strQueryColumns & "|"
							If Not (strQueryColumnsDimensionProperties = "") Then
								strQueryXAxis &= "DIMENSION PROPERTIES|"
								strQueryXAxis &= strQueryColumnsDimensionProperties & "|"
							End If
						End If

						If Not (strQueryRows = "") AndAlso _
									 Not (strMeasureNames = "") Then
							Dim oCPStringsExtract As New CPStrings
							oQueryTableResult.ExtractRowDimensions(oCPStringsExtract, True)
							strQueryYAxis = ""
							If Not (oCPStringsExtract Is Nothing) AndAlso _
								 oCPStringsExtract.Count > 0 Then
								If oQueryTableResult.IsNonEmptyDefinedOnRow Then
									strQueryYAxis &= "NON EMPTY|"
								End If
								Select Case oCPStringsExtract.Count
									Case 1
										strQueryYAxis &= "{|"
										strQueryYAxis &= strMeasureNames & "|"
										strQueryYAxis &= "}|"
									Case 2
										strQueryYAxis &= "CrossJoin|"
										strQueryYAxis &= "(|"

										Dim iCurrentDimensionIndex As Integer
										For iCurrentDimensionIndex = 0 To oCPStringsExtract.Count - 1
											If oCPStringsExtract(iCurrentDimensionIndex).Equals(oHeirarchy.UniqueName) Then
												Exit For
											End If
										Next

										If iCurrentDimensionIndex = 0 Then
											strQueryYAxis &= "{|"
											strQueryYAxis &= strMeasureNames & "|"
											strQueryYAxis &= "}|"

											strQueryYAxis &= ",|"
											strQueryYAxis &= oQueryTableResult.QueryAxisObjects(1).GetExtractString(oCPStringsExtract(oCPStringsExtract.Count - 1))
										Else
											strQueryYAxis &= oQueryTableResult.QueryAxisObjects(1).GetExtractString(oCPStringsExtract(0))

											strQueryYAxis &= ",|"
											strQueryYAxis &= "{|"
											strQueryYAxis &= strMeasureNames & "|"
											strQueryYAxis &= "}|"
										End If

										strQueryYAxis &= ")|"
									Case Is > 2
										Dim iCurrentDimensionIndex As Integer
										For iCurrentDimensionIndex = 0 To oCPStringsExtract.Count - 1
											If oCPStringsExtract(iCurrentDimensionIndex).Equals(oHeirarchy.UniqueName) Then
												Exit For
											End If
										Next

										Dim strAux As String = ""

										If True = (iCurrentDimensionIndex = 0) Then
											strQueryYAxis &= "CrossJoin|" 'Nº1
											strQueryYAxis &= "(|" 'Nº1

											strQueryYAxis &= "{|" 'Nº1.1
											strQueryYAxis &= strMeasureNames & "|"
											strQueryYAxis &= "}|" 'Nº1.1

											strQueryYAxis &= ",|" 'Nº1

											For iCurrentDimensionIndex2 As Integer = 1 To oCPStringsExtract.Count - 1
												If Not (strAux = "") Then
													strAux &= ","
												End If
												strAux &= oCPStringsExtract(iCurrentDimensionIndex2)
											Next

											strQueryYAxis &= oQueryTableResult.QueryAxisObjects(1).GetExtractString(strAux)

											strQueryYAxis &= ")|" 'Nº1
										ElseIf True = (iCurrentDimensionIndex = oCPStringsExtract.Count - 1) Then
											strQueryYAxis &= "CrossJoin|" 'Anterior
											strQueryYAxis &= "(|" 'Anterior

											For iCurrentDimensionIndex2 As Integer = 0 To oCPStringsExtract.Count - 2
												If Not (strAux = "") Then
													strAux &= ","
												End If
												strAux &= oCPStringsExtract(iCurrentDimensionIndex2)
											Next

											strQueryYAxis &= oQueryTableResult.QueryAxisObjects(1).GetExtractString(strAux)

											strQueryYAxis &= ",|" 'Anterior

											strQueryYAxis &= "{|" 'Anterior.1
											strQueryYAxis &= strMeasureNames & "|"
											strQueryYAxis &= "}|" 'Anterior.1

											strQueryYAxis &= ")|" 'Anterior
										Else 'ActualX
											Dim strAdd2 As String = ""
											strAdd2 &= "CrossJoin|" 'ActualX
											strAdd2 &= "(|" 'ActualX

											strAdd2 &= oQueryTableResult.QueryAxisObjects(1).GetExtractString(oCPStringsExtract(0))
											strAdd2 &= ",|" 'ActualX

											If iCurrentDimensionIndex = 1 Then
												strAdd2 &= "{|" 'ActualX.2
												strAdd2 &= strMeasureNames & "|"
												strAdd2 &= "}|" 'ActualX.2
											Else
												strAdd2 &= oQueryTableResult.QueryAxisObjects(1).GetExtractString(oCPStringsExtract(1))
											End If

											strAdd2 &= ")|" 'ActualX

											Dim iCurrentDimensionIndex3 As Integer = oCPStringsExtract.Count - 3
											If iCurrentDimensionIndex3 >= 0 Then
												For iCurrentDimensionIndexClosingParentesis As Integer = 2 To oCPStringsExtract.Count - 1
													strQueryYAxis &= "CrossJoin|" 'ActualX
													strQueryYAxis &= "(|" 'ActualX.2
												Next

												strQueryYAxis &= strAdd2

												For iCurrentDimensionIndex4 As Integer = 2 To oCPStringsExtract.Count - 1
													Dim strYxisMember As String
													strYxisMember = oCPStringsExtract(iCurrentDimensionIndex4)

													strQueryYAxis &= ",|" 'ActualX.2

													If strYxisMember.Equals(oHeirarchy.UniqueName) Then
														strQueryYAxis &= "{|" 'ActualX.2.1
														strQueryYAxis &= strMeasureNames & "|"
														strQueryYAxis &= "}|" 'ActualX.2.1
													Else
														strQueryYAxis &= oQueryTableResult.QueryAxisObjects(1).GetExtractString(strYxisMember)
													End If

													strQueryYAxis &= ")|" 'ActualX.2
												Next
											End If
										End If
								End Select

								If Not (strQueryYAxis = "") AndAlso _
											Not (strQueryRowsDimensionProperties = "") Then
									strQueryYAxis &= "DIMENSION PROPERTIES|"
									strQueryYAxis &= strQueryRowsDimensionProperties & "|"
								End If
							End If
						End If
				End Select

				' The SELECT always needs an axis 0 text, so without it nothing is run.
				If strQueryXAxis = "" Then
					Exit Sub
				End If

				' Existing definitions come first, then the named set, then the calculated member
				' that ranks over that set. WITH| is written only once, by whichever part comes
				' first.
				Dim strMdx As String = ""
				If Not (oQueryTableResult.WithClause = "") Then
					strMdx &= "WITH|" & oQueryTableResult.WithClause & "|"
				End If

				If Not (strWith = "") Then
					If strMdx = "" Then
						strMdx &= "WITH|"
					End If
					strMdx &= strWith & "|"
				End If

				If Not (strNewWith = "") Then
					If strMdx = "" Then
						strMdx &= "WITH|"
					End If
					strMdx &= strNewWith & "|"
				End If

				If Not (strAggregation = "") Then
					If strMdx = "" Then
						strMdx &= "WITH|"
					End If
					strMdx &= strAggregation & "|"
				End If

				If Not (strMdx = "") Then
					' GetWithMdx receives the whole pipe-delimited WITH text before SELECT is
					' appended.
					strMdx = GetWithMdx(strMdx)
				End If

				strMdx &= "SELECT|"
				strMdx &= strQueryXAxis & "|"
				strMdx &= "ON AXIS(0)|"

				If Not (strQueryYAxis = "") Then
					strMdx &= ",|"
					strMdx &= strQueryYAxis & "|"
					strMdx &= "ON AXIS(1)|"
				End If

				' FROM and WHERE come from the chosen query state, so a rebuilt result supplies
				' its own cube name and slicer.
				strMdx &= "FROM|"

				strMdx &= oQueryTableResult.CubeName & "|"
				If Not (oQueryTableResult.WhereClause = "") Then
					strMdx &= "WHERE|" & oQueryTableResult.WhereClause
				End If

				' The cell properties clause is added after OptimizeMdxCommand, separated by blank
				' lines, so it does not pass through that routine.
				strMdx = CommonRoutines.OptimizeMdxCommand(strMdx)

				If Not (oQueryTableResult.CellPropertiesClause = "") Then
					strMdx &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & oQueryTableResult.CellPropertiesClause
				End If

				If Not (mvarQueryInternalBase Is Nothing) Then
					mvarQueryInternalBase = Nothing
				End If
				' A new QueryHistory of type DifferentialComparison replaces any earlier internal
				' base. ShortName strips [Measures], dots and brackets, so [Measures].[Unit Sales]
				' becomes Unit Sales, and the friendly name is the localized title followed by
				' (Unit Sales).
				mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DifferentialComparison)
				mvarQueryInternalBase.ShortName = Replace(strMeasureUniqueName, "[Measures]", "")
				mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, ".", "")
				mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "[", "")
				mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "]", "")
				mvarQueryInternalBase.ItemUniqueName = strMeasureUniqueName
				mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MEASURE_DIFFERENCE_CALCULATIONS & "(" & mvarQueryInternalBase.ShortName & ")"
				' When table operations are present, the new MDX is stored as the base, both in
				' the style and in TableOperationsBaseMDX, before
				' AdditionalRowsAndColumnsCalculation extends it. A later command that rebuilds
				' from the base therefore starts from this query.
				If TestingMod_SumAndAverage Then
					If oQueryTableResult.TableOperationsList.Count > 0 Then
						Me.IQueryTableStyle.SetValue("TableOperationsBaseMDX", strMdx)
						Me.TableOperationsBaseMDX = strMdx
						strMdx = AdditionalRowsAndColumnsCalculation(sender, e, oQueryTableResult, strMdx)
					End If
				End If
				' Execution is skipped only if AdditionalRowsAndColumnsCalculation returned an
				' empty string.
				If Not (strMdx = "") Then
					ExecuteInternalQuery(strMdx, False)
				End If
			Catch ex As Exception
				Orion.Utility.E(ex)
			End Try

		End Sub
#End Region

	End Class

End Namespace
