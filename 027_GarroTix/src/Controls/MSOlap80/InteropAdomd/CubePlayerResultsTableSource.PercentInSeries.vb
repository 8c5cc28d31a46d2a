' Handles a context-menu click on a measure by building and running an MDX query that adds, for
' each measure in the current result, a calculated "% Series" member giving each cell's share of a
' total over an axis set. The clicked measure comes from the menu item's Tag, which is either a
' parsed query member or an ADOMD Member. Its hierarchy and axis then choose which axis set
' supplies the total and where the measures set goes in the cross joins. The query is assembled
' from "|"-separated fragments, passed through GetWithMdx and OptimizeMdxCommand, and recorded in
' mvarQueryInternalBase. It is then run with ExecuteInternalQuery, optionally after
' AdditionalRowsAndColumnsCalculation rewrites it.
#Region "Imports"

Imports System.Runtime.InteropServices

Imports CubesPlayer
Imports GarroTix.WinForms
Imports CubesPlayer.Utility
Imports GarroTix.AdomdConstants
Imports GarroTix.Utility.FastDate
Imports GarroTix.Utility.Common
Imports GarroTix.Orion.Core.Utility.Common
Imports GarroTix.CommonDefinitions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Strings
Imports GarroTix.Common.Tooltips


#End Region 'Imports

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsTableSource
	Inherits CubePlayerTableSource

#Region "Internal Calculation"

#Region "Percent"

#Region "In Series"

	''' <summary>
	''' Event handler for the "percent in series" menu command. Any unusable sender, tag or query
	''' state makes it return silently without running a query, and any exception thrown during the
	''' build is shown to the user in a message box.
	''' </summary>
	Protected NotOverridable Overrides Sub OnPercentInSeries(ByVal sender As Object, ByVal e As System.EventArgs)

		Dim UName As String = ""
		Dim ACaption As String = ""
		Dim UChildren As String = ""
		Dim TableAxisIndex As QueryContext.TableAxisIndexEnum = QueryContext.TableAxisIndexEnum.AxisIndexUndefined
		Dim CHeirarchy As Server.Heirarchy = Nothing

		If sender Is Nothing Then
			Return
		End If

		' The check compares exact types, so a subclass of ToolStripMenuItem is rejected here and
		' the command does nothing.
		If Not sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
			Return
		End If

		Dim MnuItem As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)

		If MnuItem Is Nothing Then
			Return
		End If

		If MnuItem.Tag Is Nothing Then
			Return
		End If

		Try

			' The first exact-type match on the Tag wins. A Tag of any other type leaves UName,
			' CHeirarchy and TableAxisIndex at their defaults, so the guards after the base query
			' is chosen return.
			Select Case True

				Case MnuItem.Tag.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
					'Here I have clicked on a primary member

					Dim QueryMember As QueryContext.QueryTableParserMember = CType(MnuItem.Tag, QueryContext.QueryTableParserMember)

					If QueryMember Is Nothing Then
						Return
					End If

					If QueryMember.Level Is Nothing Then
						Return
					End If

					' Only measures can be turned into percent-in-series members; clicks on
					' members of other levels are ignored.
					If Not QueryMember.Level.IsMeasureLevel Then
						Return
					End If

					UName = QueryMember.UniqueName
					ACaption = QueryMember.Caption

					CHeirarchy = QueryMember.Level.Heirarchy
					TableAxisIndex = QueryMember.TableAxisIndex

				Case MnuItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
					'Here I have clicked on a parent measures

					Dim QueryAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member = CType(MnuItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)

					If QueryAdomdMember Is Nothing Then
						Return
					End If

					Dim QueryMemberLevel As Server.Level = Nothing

					' The ADOMD member carries only a level name, so the level, and through it the
					' hierarchy, is resolved from the selected cube.
					QueryMemberLevel = QueryTableResult.SelectedCube.LevelFromUniqueName(QueryAdomdMember.LevelName)

					If QueryMemberLevel Is Nothing Then
						Return
					End If

					If Not QueryMemberLevel.IsMeasureLevel Then
						Return
					End If

					UName = QueryAdomdMember.UniqueName
					ACaption = QueryAdomdMember.Caption

					CHeirarchy = QueryMemberLevel.Heirarchy
					' Unlike the parsed member, an ADOMD member does not carry its table axis, so
					' the axis is looked up from the member.
					TableAxisIndex = GetTableAxisIndex(QueryAdomdMember)

			End Select

			Dim U2 As String = ""
			Dim Caption2 As String = ""

			Dim CalculationStageQueryMdx As String = ""
			Dim CalculationStageQueryResult As QueryContext.QueryTableResult

			' When table operations exist and a base MDX was stored by an earlier run, the
			' calculation is built from that stored query instead of the displayed one. The stored
			' key is written near the end of this method.
			If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then

				CalculationStageQueryMdx = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

				CalculationStageQueryResult = New QueryContext.QueryTableResult(QueryTableResult.SelectedCube, _
				                                                                CalculationStageQueryMdx, _
				                                                                QueryTableResult.CPRowQueryHierarchies, _
				                                                                QueryTableResult.CPColumnQueryHierarchies, _
				                                                                False)
				CalculationStageQueryResult.DisplayMode = QueryTableResult.DisplayMode

				' Carrying the operations list over keeps
				' CalculationStageQueryResult.TableOperationsList.Count above zero, which the
				' sum-and-average step near the end tests.
				CalculationStageQueryResult.TableOperationsList = QueryTableResult.TableOperationsList

				Try
					Dim AdomdMeasure As QueryContext.QueryMeasure

					' Measures whose captions contain SUMA_STRING or AVG_STRING are skipped, so no
					' percent member is built for them.
					For Each AdomdMeasure In QueryTableResult.QueryMeasures
						If Not (AdomdMeasure.MeasureCaption.Contains(SUMA_STRING) OrElse AdomdMeasure.MeasureCaption.Contains(AVG_STRING)) Then
							CalculationStageQueryResult.QueryMeasures.Add(AdomdMeasure)
						End If
					Next
				Catch ex As Exception
				End Try
			Else
				' Without stored table operations, the live result is both the source of the axes
				' and the target of the percent members.
				CalculationStageQueryResult = QueryTableResult
			End If

			' These guards come after the base is chosen but before any MDX is built. A missing
			' hierarchy, name, caption or axis from the tag handling aborts the command.
			If CHeirarchy Is Nothing Then
				Return
			End If

			If UName = "" Then
				Return
			End If

			If ACaption = "" Then
				Return
			End If

			If TableAxisIndex = QueryContext.TableAxisIndexEnum.AxisIndexUndefined Then
				Return
			End If

			Dim QueryRowString As String = ""
			Dim QueryColumnString As String = ""
			Dim QueryColumnPropertiesNoDimensionPropertiesString As String = ""

			Dim SetsString As String = ""

			' Axis 0 is the column axis. Its set text becomes the named column set, and its
			' dimension-properties list is kept in SetsString for the columns clause.
			If CalculationStageQueryResult.QueryAxisObjects.Count > 0 Then
				QueryColumnPropertiesNoDimensionPropertiesString =
					CalculationStageQueryResult.QueryAxisObjects(0).NoDimensionPropertiesString
				SetsString &=
					CalculationStageQueryResult.QueryAxisObjects(0).DimensionPropertiesString(True)
			End If

			' Despite its name, QueryColumnString receives the row axis's dimension-properties
			' list. It is later appended after the rows' DIMENSION PROPERTIES keyword.
			If CalculationStageQueryResult.QueryAxisObjects.Count > 1 Then
				QueryRowString = CalculationStageQueryResult.QueryAxisObjects(1).NoDimensionPropertiesString
				QueryColumnString &= CalculationStageQueryResult.QueryAxisObjects(1).DimensionPropertiesString(True)
			End If

			' Without a column axis there is nothing to divide, so no query is built.
			If QueryColumnPropertiesNoDimensionPropertiesString = "" Then
				Return
			End If

			Dim WithString As String = ""
			Dim CPStrings As New CPStrings

			Dim TotalTupleString As String = ""
			Dim CurrentMemberTotalSetString As String = ""

			Dim WithRowSetString As String = ""
			Dim WithColSetString As String = ""

			' A named row set is declared only when the result has a row axis. GetSetUniqueName
			' turns the base name into the name actually used, and an empty answer aborts.
			If QueryRowString <> "" Then
				CurrentMemberTotalSetString &= "CubePlayerRowSet"
				CurrentMemberTotalSetString = GetSetUniqueName(CurrentMemberTotalSetString, CalculationStageQueryResult)
				If CurrentMemberTotalSetString = "" Then Return
				WithRowSetString &= "SET|"
				WithRowSetString &= CurrentMemberTotalSetString & "|"
				WithRowSetString &= "AS|"
				WithRowSetString &= "'|"
				WithRowSetString &= QueryRowString & "|"
				WithRowSetString &= "'|"
			End If

			U2 = ""

			' The column set is always declared. Its name U2 is the total set when the clicked
			' measure lies on the columns.
			U2 &= "CubePlayerColumnSet"
			U2 = GetSetUniqueName(U2, CalculationStageQueryResult)

			If U2 = "" Then
				Return
			End If

			WithColSetString &= "SET|"
			WithColSetString &= U2 & "|"
			WithColSetString &= "AS|"
			WithColSetString &= "'|"
			WithColSetString &= QueryColumnPropertiesNoDimensionPropertiesString & "|"
			WithColSetString &= "'|"

			' TotalTupleString is a tuple template built from the opposite axis's hierarchies.
			' Each one gets .CurrentMember, except the clicked measure's hierarchy, which is left
			' as the MEASURE_| placeholder. With hierarchies [Measures] and [Time] on that axis it
			' becomes "(MEASURE_|,[Time].CurrentMember)".
			Select Case TableAxisIndex

				Case QueryContext.TableAxisIndexEnum.taiRows

					'I am setting the current member for all dimensions except the one that we drill down

					CPStrings = New CPStrings

					CalculationStageQueryResult.ExtractColumnDimensions(CPStrings, True)

					' With only one hierarchy the tuple is not built here and the fallback below
					' supplies "(MEASURE_|)".
					If Not CPStrings Is Nothing AndAlso CPStrings.Count > 1 Then

						Dim CPTempStrings As New CPStrings


						For I As Integer = 0 To CPStrings.Count - 1
							If TotalTupleString <> "" Then
								TotalTupleString &= ","
							End If
							If Not CHeirarchy.UniqueName.Equals(CPStrings(I)) Then
								TotalTupleString &= CPStrings(I) & ".CurrentMember"
								CPTempStrings.Add(CPStrings(I))
							Else
								TotalTupleString &= "MEASURE_|"
							End If
						Next

						If TotalTupleString <> "" Then
							TotalTupleString = "(" & TotalTupleString & ")"
						End If
					End If

				Case QueryContext.TableAxisIndexEnum.taiColumns

					CPStrings = New CPStrings

					CalculationStageQueryResult.ExtractRowDimensions(CPStrings, True)

					If Not CPStrings Is Nothing AndAlso CPStrings.Count > 1 Then

						Dim CPTempStrings As New CPStrings

						For I As Integer = 0 To CPStrings.Count - 1
							If TotalTupleString <> "" Then
								TotalTupleString &= ","
							End If
							If Not CHeirarchy.UniqueName.Equals(CPStrings(I)) Then
								TotalTupleString &= CPStrings(I) & ".CurrentMember"
								CPTempStrings.Add(CPStrings(I))
							Else
								TotalTupleString &= "MEASURE_|"
							End If
						Next

						If TotalTupleString <> "" Then
							TotalTupleString = "(" & TotalTupleString & ")"
						End If
					End If

			End Select

			' The fallback makes the tuple just the measure itself, so the numerator is the plain
			' measure value at the current cell.
			If TotalTupleString = "" Then
				TotalTupleString = "(MEASURE_|)"
			End If

			Dim CurrentMeasuresString As String = ""

			Dim MemberMeasuresString As String = ""

			' Each measure contributes two entries to CurrentMeasuresString, the original and its
			' "% Series" member, so the two appear side by side on the measures axis. Each also
			' contributes one MEMBER definition to UChildren.
			For Each AdomdMeasure As QueryContext.QueryMeasure In CalculationStageQueryResult.QueryMeasures

				If CurrentMeasuresString <> "" Then
					CurrentMeasuresString &= ",|"
				End If

				CurrentMeasuresString &= AdomdMeasure.MeasureName

				Caption2 = AdomdMeasure.MeasureCaption
				Caption2 &= " % Series"

				' GetMemberUniqueName builds the calculated member's name under [Measures] from
				' the caption. An empty result for any measure aborts the whole command, even if
				' earlier members were already built.
				Caption2 = GetMemberUniqueName("[Measures]", Caption2, CalculationStageQueryResult)

				If Caption2 = "" Then
					Return
				End If

				CurrentMeasuresString &= ",|"
				CurrentMeasuresString &= Caption2

				MemberMeasuresString = ""


				MemberMeasuresString &= "'|"

				' The template divides the cell's tuple value by the sum of the measure over the
				' total set. For a cell of 50 against a set total of 200 it yields 0.25, shown as
				' 25% by the PERCENT format string. A zero total or a zero cell gives NULL instead
				' of a division.
				MemberMeasuresString &= "IIF(SUM(TOTAL_SET_|,MEASURE_|)<>0,IIF(TUPLE_| = 0,NULL,TUPLE_| / SUM(TOTAL_SET_|,MEASURE_|)),NULL)"

				MemberMeasuresString &= "'|"
				MemberMeasuresString &= ",FORMAT_STRING='PERCENT'|"

				' The only difference between the axes is the total set. A measure on the rows
				' divides by the row set, while a measure on the columns divides by the column set
				' U2.
				Select Case TableAxisIndex
					Case QueryContext.TableAxisIndexEnum.taiRows

						MemberMeasuresString = Replace(MemberMeasuresString, _
						                               "MEASURE_|", _
						                               AdomdMeasure.MeasureName)

						MemberMeasuresString = Replace(MemberMeasuresString, _
						                               "TOTAL_SET_|", _
						                               CurrentMemberTotalSetString)

						' The inner Replace fills the measure into the tuple template first. The
						' outer Replace then puts that finished tuple into the TUPLE_|
						' placeholders.
						MemberMeasuresString = _
						 Replace(MemberMeasuresString, "TUPLE_|", _
						          Replace(TotalTupleString, "MEASURE_|", _
						                   AdomdMeasure.MeasureName))


					Case QueryContext.TableAxisIndexEnum.taiColumns

						MemberMeasuresString = Replace(MemberMeasuresString, _
						                               "MEASURE_|", _
						                               AdomdMeasure.MeasureName)

						MemberMeasuresString = Replace(MemberMeasuresString, _
						                               "TOTAL_SET_|", _
						                               U2)

						MemberMeasuresString = _
						 Replace(MemberMeasuresString, "TUPLE_|", _
						          Replace(TotalTupleString, "MEASURE_|", _
						                   AdomdMeasure.MeasureName))
				End Select

				' Each definition becomes "MEMBER name AS 'expression',FORMAT_STRING='PERCENT'",
				' and the definitions are joined with "|" for the WITH clause.
				MemberMeasuresString = "MEMBER|" & Caption2 & "|AS|" & MemberMeasuresString

				If UChildren <> "" Then
					UChildren &= "|"
				End If

				UChildren &= MemberMeasuresString

			Next

			Dim QueryColumnsString As String = ""
			Dim QueryRowsString As String = ""

			' The axis holding the clicked measure is rebuilt around the measures set. The other
			' axis is replaced by its named set, so both axes keep the base query's members.
			Select Case TableAxisIndex

				Case QueryContext.TableAxisIndexEnum.taiRows
					'Here I will select from previous rowset
					If QueryRowString <> "" Then
						'Here I will suffice any eventual filtering in the columns
						'This for cases when I am only adding one member level

						QueryRowsString = ""

						' NON EMPTY is kept only if the base query used it on this axis, so empty
						' rows stay visible or hidden as before.
						If CalculationStageQueryResult.IsNonEmptyDefinedOnRow Then QueryRowsString &= "NON EMPTY|"

						QueryRowsString &= CurrentMemberTotalSetString

						If QueryColumnString <> "" Then
							QueryRowsString &= "DIMENSION PROPERTIES|" & QueryColumnString & "|"
						End If
					End If

					' Without columns or calculated measures the rebuilt column axis would be
					' empty, so the command stops.
					If QueryColumnPropertiesNoDimensionPropertiesString = "" OrElse CurrentMeasuresString = "" Then
						Return
					End If

					Dim QueryColumnStrings As New CPStrings
					CalculationStageQueryResult.ExtractColumnDimensions(QueryColumnStrings, True)

					QueryColumnsString = ""

					If Not QueryColumnStrings Is Nothing AndAlso QueryColumnStrings.Count > 0 Then

						If CalculationStageQueryResult.IsNonEmptyDefinedOnColumn Then QueryColumnsString &= "NON EMPTY|"

						' The measures set takes the place of the clicked hierarchy in the cross
						' join, and each other hierarchy is rebuilt with GetExtractString from
						' axis 0.
						Select Case QueryColumnStrings.Count

							Case 1
								QueryColumnsString &= "{|" & CurrentMeasuresString & "|" & "}|"

							Case 2
								'Here I have just one more column with respect to the drill downed one
								QueryColumnsString &= "CrossJoin|"
								QueryColumnsString &= "(|"

								Dim T As Integer

								' If the clicked hierarchy is not on the axis, the loop ends with
								' T equal to Count, which takes the branch that puts the measures
								' last.
								For T = 0 To QueryColumnStrings.Count - 1
									If QueryColumnStrings(T).Equals(CHeirarchy.UniqueName) Then
										Exit For
									End If
								Next

								If T = 0 Then
									QueryColumnsString &= "{|" & CurrentMeasuresString & "|" & "}|"
									QueryColumnsString &= ",|"
									QueryColumnsString &= CalculationStageQueryResult.QueryAxisObjects(0).GetExtractString _
									(QueryColumnStrings(QueryColumnStrings.Count - 1))
								Else
									QueryColumnsString &= CalculationStageQueryResult.QueryAxisObjects(0).GetExtractString(QueryColumnStrings(0))
									QueryColumnsString &= ",|"
									QueryColumnsString &= "{|" & CurrentMeasuresString & "|" & "}|"
								End If

								QueryColumnsString &= ")|"

							Case Is > 2
								'Here I have just one more column with respect to the drill downed one

								Dim T As Integer

								For T = 0 To QueryColumnStrings.Count - 1
									If QueryColumnStrings(T).Equals(CHeirarchy.UniqueName) Then
										Exit For
									End If
								Next

								Dim M As String = ""
								Dim ExtractString As String = ""


								Select Case True

									' With the clicked hierarchy first, the remaining hierarchies
									' are passed together, comma-joined, to a single
									' GetExtractString call and cross joined after the measures.
									Case T = 0

										QueryColumnsString &= "CrossJoin|"
										QueryColumnsString &= "(|"
										QueryColumnsString &= "{|" & CurrentMeasuresString & "|" & "}|"
										QueryColumnsString &= ",|"

										For J As Integer = 1 To QueryColumnStrings.Count - 1
											If M <> "" Then
												M &= ","
											End If
											M &= QueryColumnStrings(J)
										Next

										QueryColumnsString &= CalculationStageQueryResult.QueryAxisObjects(0).GetExtractString(M)
										QueryColumnsString &= ")|"

									' With the clicked hierarchy last, all the preceding
									' hierarchies are extracted together and the measures set is
									' cross joined after them.
									Case T = QueryColumnStrings.Count - 1

										QueryColumnsString &= "CrossJoin|"
										QueryColumnsString &= "(|"

										For J As Integer = 0 To QueryColumnStrings.Count - 2
											If M <> "" Then
												M &= ","
											End If
											M &= QueryColumnStrings(J)
										Next

										QueryColumnsString &= CalculationStageQueryResult.QueryAxisObjects(0).GetExtractString(M)
										QueryColumnsString &= ",|"
										QueryColumnsString &= "{|" & CurrentMeasuresString & "|" & "}|"
										QueryColumnsString &= ")|"

									' For a middle position the cross joins nest to the left. With
									' hierarchies A, B, M, D and M clicked (T = 2), the opening
									' CrossJoins wrap N = CrossJoin(A, B), then M's measures set,
									' then D. This yields CrossJoin(CrossJoin(CrossJoin(A, B),
									' {measures}), D).
									Case Else

										Dim N As String = ""
										N = ""
										N &= "CrossJoin|"
										N &= "("
										N &= "|" & CalculationStageQueryResult.QueryAxisObjects(0).GetExtractString(QueryColumnStrings(0))
										N &= ",|"

										Select Case True

											Case T = 1
												N &= "{|" & CurrentMeasuresString & "|" & "}|"
											Case Else
												N &= CalculationStageQueryResult.QueryAxisObjects(0).GetExtractString(QueryColumnStrings(1))

										End Select

										N &= ")|"

										If QueryColumnStrings.Count - 3 >= 0 Then
											' One opening "CrossJoin(" is emitted per hierarchy
											' from index 2 onward. The second loop closes each one
											' with ",item)", so the parentheses balance.
											For K As Integer = 2 To QueryColumnStrings.Count - 1
												QueryColumnsString &= "CrossJoin|"
												QueryColumnsString &= "(|"
											Next

											QueryColumnsString &= N

											For K As Integer = 2 To QueryColumnStrings.Count - 1
												ExtractString = QueryColumnStrings(K)
												QueryColumnsString &= ",|"

												If ExtractString.Equals(CHeirarchy.UniqueName) Then
													QueryColumnsString &= "{|" & CurrentMeasuresString & "|" & "}|"
												Else
													QueryColumnsString &= CalculationStageQueryResult.QueryAxisObjects(0).GetExtractString(ExtractString)
												End If

												QueryColumnsString &= ")|"
											Next

										End If

								End Select

							Case Else

								'Here I will not get to this

						End Select

						' The column axis keeps the dimension properties the base query requested
						' on its columns.
						If QueryColumnsString <> "" AndAlso SetsString <> "" Then
							QueryColumnsString &= "DIMENSION PROPERTIES|"
							QueryColumnsString &= SetsString & "|"
						End If

					End If

				' This mirrors the rows case with the axes swapped: the columns become the named
				' column set, and the rows are rebuilt around the measures set from axis 1.
				Case QueryContext.TableAxisIndexEnum.taiColumns
					'Here I will select from previous rowset
					If QueryColumnPropertiesNoDimensionPropertiesString <> "" Then
						'Here I will suffice any eventual filtering in the columns
						'This for cases when I am only changing one member at a time

						QueryColumnsString = ""

						If CalculationStageQueryResult.IsNonEmptyDefinedOnColumn Then QueryColumnsString &= "NON EMPTY|"

						QueryColumnsString &= U2

						If SetsString <> "" Then
							QueryColumnsString &= "DIMENSION PROPERTIES|" & SetsString & "|"
						End If
					End If

					' The rows are rebuilt only when the base query had a row axis; otherwise the
					' query has columns only.
					If Not (QueryRowString = "" OrElse CurrentMeasuresString = "") Then

						Dim QueryRowStrings As New CPStrings

						CalculationStageQueryResult.ExtractRowDimensions(QueryRowStrings, True)

						QueryRowsString = ""

						If Not QueryRowStrings Is Nothing AndAlso QueryRowStrings.Count > 0 Then

							If CalculationStageQueryResult.IsNonEmptyDefinedOnRow _
								Then QueryRowsString &= "NON EMPTY|"

							Select Case QueryRowStrings.Count

								Case 1
									QueryRowsString &= "{|" & CurrentMeasuresString & "|" & "}|"

								Case 2
									'Here I have just one more column with respect to the drill downed one
									QueryRowsString &= "CrossJoin|"
									QueryRowsString &= "(|"

									Dim T As Integer

									For T = 0 To QueryRowStrings.Count - 1
										If QueryRowStrings(T).Equals(CHeirarchy.UniqueName) Then
											Exit For
										End If
									Next

									If T = 0 Then
										QueryRowsString &= "{|" & CurrentMeasuresString & "|" & "}|"
										QueryRowsString &= ",|"
										QueryRowsString &= CalculationStageQueryResult.QueryAxisObjects(1).GetExtractString(QueryRowStrings(QueryRowStrings.Count - 1))
									Else
										QueryRowsString &= CalculationStageQueryResult.QueryAxisObjects(1).GetExtractString(QueryRowStrings(0))
										QueryRowsString &= ",|"
										QueryRowsString &= "{|" & CurrentMeasuresString & "|" & "}|"
									End If

									QueryRowsString &= ")|"

								Case Is > 2
									'Here I have just one more column with respect to the drill downed one

									Dim T As Integer

									For T = 0 To QueryRowStrings.Count - 1
										If QueryRowStrings(T).Equals(CHeirarchy.UniqueName) Then
											Exit For
										End If
									Next

									Dim M As String = ""
									Dim ExtractString As String = ""

									Select Case True

										Case T = 0

											QueryRowsString &= "CrossJoin|"
											QueryRowsString &= "(|"
											QueryRowsString &= "{|" & CurrentMeasuresString & "|" & "}|"
											QueryRowsString &= ",|"

											For J As Integer = 1 To QueryRowStrings.Count - 1
												If M <> "" Then
													M &= ","
												End If
												M &= QueryRowStrings(J)
											Next

											QueryRowsString &= CalculationStageQueryResult.QueryAxisObjects(1).GetExtractString(M)
											QueryRowsString &= ")|"

										Case T = QueryRowStrings.Count - 1

											QueryRowsString &= "CrossJoin|"
											QueryRowsString &= "(|"

											For J As Integer = 0 To QueryRowStrings.Count - 2
												If M <> "" Then
													M &= ","
												End If
												M &= QueryRowStrings(J)
											Next

											QueryRowsString &= CalculationStageQueryResult.QueryAxisObjects(1).GetExtractString(M)
											QueryRowsString &= ",|"
											QueryRowsString &= "{|" & CurrentMeasuresString & "|" & "}|"
											QueryRowsString &= ")|"

										Case Else

											Dim N As String = ""

											N = ""
											N &= "CrossJoin|"
											N &= "("
											N &= "|" & CalculationStageQueryResult.QueryAxisObjects(1).GetExtractString(QueryRowStrings(0))
											N &= ",|"

											Select Case True

												Case T = 1
													N &= "{|" & CurrentMeasuresString & "|" & "}|"
												Case Else
													N &= CalculationStageQueryResult.QueryAxisObjects(1).GetExtractString(QueryRowStrings(1))

											End Select

											N &= ")|"

											If QueryRowStrings.Count - 3 >= 0 Then

												For K As Integer = 2 To QueryRowStrings.Count - 1
													QueryRowsString &= "CrossJoin|"
													QueryRowsString &= "(|"
												Next

												QueryRowsString &= N

												For K As Integer = 2 To QueryRowStrings.Count - 1
													ExtractString = QueryRowStrings(K)
													QueryRowsString &= ",|"

													If ExtractString.Equals(CHeirarchy.UniqueName) Then
														QueryRowsString &= "{|" & CurrentMeasuresString & "|" & "}|"
													Else
														QueryRowsString &= CalculationStageQueryResult.QueryAxisObjects(1).GetExtractString(ExtractString)
													End If

													QueryRowsString &= ")|"
												Next


											End If

									End Select

								Case Else
									'Here I will never get to this

							End Select


							' The row axis's own dimension-properties list, held in
							' QueryColumnString, is reattached here.
							If QueryRowsString <> "" AndAlso QueryColumnString <> "" Then
								QueryRowsString &= "DIMENSION PROPERTIES|"
								QueryRowsString &= QueryColumnString & "|"
							End If
						End If

					End If

			End Select

			' A query without a column axis cannot be sent, so nothing is executed.
			If QueryColumnsString = "" Then
				Return
			End If

			Dim QueryString As String = ""

			' The base query's WITH clause comes first, then the row and column sets, and then the
			' calculated members, so the sets are declared before the members that sum over them.
			If CalculationStageQueryResult.WithClause <> "" Then
				QueryString &= "WITH|" & CalculationStageQueryResult.WithClause & "|"
			End If

			If WithRowSetString <> "" Then
				If QueryString = "" Then QueryString &= "WITH|"
				QueryString &= WithRowSetString & "|"
			End If

			If WithColSetString <> "" Then
				If QueryString = "" Then QueryString &= "WITH|"
				QueryString &= WithColSetString & "|"
			End If

			If WithString <> "" Then
				If QueryString = "" Then QueryString &= "WITH|"
				QueryString &= WithString & "|"
			End If

			If UChildren <> "" Then
				If QueryString = "" Then QueryString &= "WITH|"
				QueryString &= UChildren & "|"
			End If

			If QueryString <> "" Then
				' Only the WITH part goes through GetWithMdx; SELECT, FROM and WHERE are appended
				' afterwards.
				QueryString = GetWithMdx(QueryString)
			End If

			QueryString &= "SELECT|"
			QueryString &= QueryColumnsString & "|"
			QueryString &= "ON AXIS(0)|"


			If QueryRowsString <> "" Then
				QueryString &= ",|"
				QueryString &= QueryRowsString & "|"
				QueryString &= "ON AXIS(1)|"
			End If

			QueryString &= "FROM|"
			QueryString &= CalculationStageQueryResult.CubeName & "|"

			If CalculationStageQueryResult.WhereClause <> "" Then
				QueryString &= "WHERE|" & CalculationStageQueryResult.WhereClause
			End If

			' OptimizeMdxCommand sees the whole query except CELL PROPERTIES. That clause is
			' appended afterwards with CRLF separators rather than "|".
			QueryString = QueryContext.CommonRoutines.OptimizeMdxCommand(QueryString)

			If CalculationStageQueryResult.CellPropertiesClause <> "" Then
				QueryString &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf _
				 & CalculationStageQueryResult.CellPropertiesClause
			End If

			' Each run replaces the previous internal history entry with one tagged as a
			' percent-in-series calculation.
			If mvarQueryInternalBase IsNot Nothing Then
				mvarQueryInternalBase = Nothing
			End If

			mvarQueryInternalBase = New Solutions.QueryHistory(mvarQueryHistories.Parent, Solutions.InternalDrillTypeEnum.idtMeasurePercentInSeriesCalculation)
			' ShortName strips "[Measures]", dots and brackets, so "[Measures].[Sales Amount]"
			' becomes "Sales Amount". This is also shown inside FriendlyName.
			mvarQueryInternalBase.ShortName = Replace(UName, "[Measures]", "")
			mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, ".", "")
			mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "[", "")
			mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "]", "")
			mvarQueryInternalBase.ItemUniqueName = UName
			mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MEASURE_PERCENT_IN_SERIES_CALCULATIONS & "(" & mvarQueryInternalBase.ShortName & ")"

			'Here I have requested the adding of the SumAndAverage calculation
			If TestingMod_SumAndAverage Then
				' The query built before table operations are applied is stored as
				' TableOperationsBaseMDX, which the check near the start reads on later runs.
				' AdditionalRowsAndColumnsCalculation then returns the query that is actually
				' executed.
				If CalculationStageQueryResult.TableOperationsList.Count > 0 Then
					IQueryTableStyle.SetValue("TableOperationsBaseMDX", QueryString)
					TableOperationsBaseMDX = QueryString
					QueryString = AdditionalRowsAndColumnsCalculation(sender, e, _
					                                                  CalculationStageQueryResult, _
					                                                  QueryString)
				End If
			End If

			' An empty string from the sum-and-average step skips execution instead of sending an
			' empty command.
			If QueryString <> "" Then
				ExecuteInternalQuery(QueryString, False)
			End If

		Catch ex As Exception
			' Any failure in building or running the query ends here: the message is shown and no
			' query is executed.
			System.Windows.Forms.MessageBox.Show(ex.Message)
		End Try

	End Sub

#End Region 'In Series

#End Region 'Percent


#End Region 'Internal Calculation

End Class
End Namespace
