' Fills a C1FlexGrid from the ADOMD cellset held by the query result. Axis captions go into the
' fixed rows and columns, and data values go into the scrollable area. The column axis is written
' first, then the row axis, and then the top-left corner is labelled from whatever sits in the
' first data row. Data cells follow along a path chosen by axis count, server type, KPI settings
' and MeasuresAxisPosition, while each QueryMeasure counts its cells and picks value-based styles.
' Measure counters are reset before the cells and averages computed after them, header merging is
' enabled last, and any exception becomes mvarLastError raised as a LastError property change.
Option Strict On
Option Explicit On

Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1FlexGrid
Imports Microsoft.AnalysisServices.AdomdClient


Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
	Partial Public Class QueryTableResult
		Inherits QueryResult
		Implements ITableResult

#Region " - - - PROCEDURES - - - "

#Region " - - - DISPLAY WITH MERGING: OPEN IN EXCEL - - - "

		''' <summary>
		''' The grid is changed in place through the reference. The results mode is stored only
		''' after the fill, and the two KPI image lists are used only on the SQL Server 2008
		''' Analysis Services path, where both must be supplied for status and trend images to
		''' appear.
		''' </summary>
		Private Sub DisplaySimpleCellset_Excel(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyResultsModeEnum As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum = GridResultsModeEnum.ResultsPerMeasure, Optional ByRef MyImageList16KPI As System.Windows.Forms.ImageList = Nothing, Optional ByRef MyImageList32KPI As System.Windows.Forms.ImageList = Nothing)

			' Holds the starting tick count; the end of the method overwrites it with the elapsed
			' time.
			mvarQueryDisplayTime = Now.Ticks

			Try

				' Repainting stays off while thousands of cells are written; this method does not
				' switch Redraw back on.
				MyGridControl.Redraw = False

				' Resets the last sorted column to -1 because the grid contents are about to be
				' rebuilt.
				mvarLastSortedCol = -1

				Call PrepareFastGrid(MyGridControl)

				' Each named style is fetched once and reused for every cell. Column-axis captions
				' take TableRowHeaderStyle, row-axis captions take TableColumnHeaderStyle, and
				' data cells start from DataStyle.
				Dim TableRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle = Me.StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
				Dim TableColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle = Me.StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
				Dim DataStyle As C1.Win.C1FlexGrid.CellStyle = Me.StyleData(MyGridControl, "DataStyle")

				' Emptied so the list holds only entries from this fill; each member with
				' properties on a non-measure level adds one below.
				Me.CPTableMemberProperties.Clear()


				' Row-axis captions start at this column, whereas column-axis captions start at
				' mvarFixedColumnCount.
				Dim iFirstColIndex As Integer = GridColumnNumberCorrection


				Dim MyGrid As C1.Win.C1FlexGrid.C1FlexGrid = MyGridControl
				With MyGrid
					.Redraw = False

					Call PrepareFastGridForDisplay(MyGridControl)

					If Not (Me.mvarColumnAxis Is Nothing) Then
						' Level cache shared across every position of the column axis. It is
						' looked up again only when a member's level name differs from the cached
						' level, so runs of members on one level cost one lookup.
						Dim oLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing

						' A positive TableRowHeaderLength turns on caption truncation; zero or
						' less takes the branch that writes full captions.
						If Me.TableRowHeaderLength > 0 Then

							Dim iColIndex As Integer = Me.mvarFixedColumnCount
							Dim iRowIndex As Integer

							' Each position becomes one grid column, and its members stack
							' downward from GridRowNumberCorrection.
							For Each oPosition As Position In Me.mvarColumnAxis.Positions

								iRowIndex = 0 + GridRowNumberCorrection
								For Each oMember As Microsoft.AnalysisServices.AdomdClient.Member In oPosition.Members
									' With a limit of 5, "Beverages" (9 characters) becomes
									' "Bever..."; Min never shortens further, since the length
									' already exceeds the limit.
									If oMember.Caption.Length > Me.TableRowHeaderLength Then
										.Item(iRowIndex, iColIndex) = String.Concat(oMember.Caption.Substring(0, System.Math.Min(Me.TableRowHeaderLength, oMember.Caption.Length)), "...")
									Else
										.Item(iRowIndex, iColIndex) = oMember.Caption
									End If
									.SetCellStyle(iRowIndex, iColIndex, TableRowHeaderStyle)
									' The Member object is kept behind the cell, so later lookups
									' get the member itself rather than the possibly truncated
									' caption.
									.SetUserData(iRowIndex, iColIndex, oMember)

									' Only members that carry properties trigger a level lookup
									' and a CPTableMemberProperty entry.
									If Not oMember.MemberProperties Is Nothing AndAlso oMember.MemberProperties.Count > 0 Then
										If oLevel Is Nothing Then
											oLevel = Me.mvarSelectedCube.LevelFromUniqueName(oMember.LevelName)
										Else
											If Not oLevel.UniqueName.Equals(oMember.LevelName) Then
												oLevel = Me.mvarSelectedCube.LevelFromUniqueName(oMember.LevelName)
											End If
										End If
										' Members on a measure level, or whose level can't be
										' resolved, get no CPTableMemberProperty entry, but their
										' property values are still written below.
										If Not oLevel Is Nothing AndAlso Not oLevel.IsMeasureLevel Then
											Dim TMP_MP As New CPTableMemberProperty(oMember, oLevel)
											TMP_MP.ExtractMemberProperty()
											CPTableMemberProperties.Add(TMP_MP)
										End If

										' Property values go in the rows directly under the
										' member. A member at row r with two properties fills r+1
										' and r+2, and the two increments below move the next
										' member to r+3.
										For iMP As Integer = 0 To oMember.MemberProperties.Count - 1
											.Item(iRowIndex + iMP + 1, iColIndex) = String.Concat(CStr(oMember.MemberProperties(iMP).Value), " (MP)")
											.SetCellStyle(iRowIndex + iMP + 1, iColIndex, TableRowHeaderStyle)
											.SetUserData(iRowIndex + iMP + 1, iColIndex, oMember.MemberProperties(iMP))
										Next iMP
										iRowIndex += oMember.MemberProperties.Count
									End If

									iRowIndex += 1

								Next oMember

								iColIndex += 1
							Next

						Else

							' Same layout as the truncating branch, writing each caption in full.
							Dim iColIndex As Integer = Me.mvarFixedColumnCount
							Dim iRowIndex As Integer

							For Each oPosition As Position In Me.mvarColumnAxis.Positions

								iRowIndex = 0 + GridRowNumberCorrection
								For Each oMember As Microsoft.AnalysisServices.AdomdClient.Member In oPosition.Members
									.Item(iRowIndex, iColIndex) = oMember.Caption
									.SetCellStyle(iRowIndex, iColIndex, TableRowHeaderStyle)
									.SetUserData(iRowIndex, iColIndex, oMember)

									If Not oMember.MemberProperties Is Nothing AndAlso oMember.MemberProperties.Count > 0 Then
										If oLevel Is Nothing Then
											oLevel = Me.mvarSelectedCube.LevelFromUniqueName(oMember.LevelName)
										Else
											If Not oLevel.UniqueName.Equals(oMember.LevelName) Then
												oLevel = Me.mvarSelectedCube.LevelFromUniqueName(oMember.LevelName)
											End If
										End If
										If Not oLevel Is Nothing AndAlso Not oLevel.IsMeasureLevel Then
											Dim TMP_MP As New CPTableMemberProperty(oMember, oLevel)
											TMP_MP.ExtractMemberProperty()
											CPTableMemberProperties.Add(TMP_MP)
										End If

										For iMP As Integer = 0 To oMember.MemberProperties.Count - 1
											.Item(iRowIndex + iMP + 1, iColIndex) = String.Concat(CStr(oMember.MemberProperties(iMP).Value), " (MP)")
											.SetCellStyle(iRowIndex + iMP + 1, iColIndex, TableRowHeaderStyle)
											.SetUserData(iRowIndex + iMP + 1, iColIndex, oMember.MemberProperties(iMP))
										Next iMP
										iRowIndex += oMember.MemberProperties.Count
									End If

									iRowIndex += 1
								Next oMember

								iColIndex += 1
							Next
						End If
					End If

					' Row-axis positions each become one grid row starting at mvarFixedRowCount,
					' with members laid out rightward from iFirstColIndex and their own level
					' cache.
					If Not (Me.mvarRowAxis Is Nothing) Then
						Dim oLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
						If Me.TableColumnHeaderLength > 0 Then
							Dim iRowIndex As Integer = mvarFixedRowCount
							Dim iColIndex As Integer

							For Each oPosition As Position In Me.mvarRowAxis.Positions

								iColIndex = iFirstColIndex
								For Each oMember As Microsoft.AnalysisServices.AdomdClient.Member In oPosition.Members
									' Truncation here uses TableColumnHeaderLength, the limit
									' paired with the row axis.
									If oMember.Caption.Length > Me.TableColumnHeaderLength Then
										.Item(iRowIndex, iColIndex) = String.Concat(oMember.Caption.Substring(0, System.Math.Min(Me.TableColumnHeaderLength, oMember.Caption.Length)), "...")
									Else
										.Item(iRowIndex, iColIndex) = oMember.Caption
									End If
									.SetCellStyle(iRowIndex, iColIndex, TableColumnHeaderStyle)
									.SetUserData(iRowIndex, iColIndex, oMember)

									If Not oMember.MemberProperties Is Nothing AndAlso oMember.MemberProperties.Count > 0 Then
										If oLevel Is Nothing Then
											oLevel = Me.mvarSelectedCube.LevelFromUniqueName(oMember.LevelName)
										Else
											If Not oLevel.UniqueName.Equals(oMember.LevelName) Then
												oLevel = Me.mvarSelectedCube.LevelFromUniqueName(oMember.LevelName)
											End If
										End If
										If Not oLevel Is Nothing AndAlso Not oLevel.IsMeasureLevel Then
											Dim TMP_MP As New CPTableMemberProperty(oMember, oLevel)
											TMP_MP.ExtractMemberProperty()
											CPTableMemberProperties.Add(TMP_MP)
										End If

										For iMP As Integer = 0 To oMember.MemberProperties.Count - 1
											' Row-axis property values go in the columns to the
											' right of the member, written as the raw value
											' without the " (MP)" suffix used on the column axis.
											.Item(iRowIndex, iColIndex + iMP + 1) = oMember.MemberProperties(iMP).Value
											.SetCellStyle(iRowIndex, iColIndex + iMP + 1, TableColumnHeaderStyle)
											.SetUserData(iRowIndex, iColIndex + iMP + 1, oMember.MemberProperties(iMP))
										Next iMP
										' A member at column c with three properties fills c+1 to
										' c+3, and the next member lands at c+4.
										iColIndex += oMember.MemberProperties.Count
									End If

									iColIndex += 1
								Next oMember

								iRowIndex += 1
							Next

						Else

							Dim iRowIndex As Integer = Me.mvarFixedRowCount
							Dim iColIndex As Integer

							For Each oPosition As Position In Me.mvarRowAxis.Positions

								iColIndex = iFirstColIndex
								For Each oMember As Microsoft.AnalysisServices.AdomdClient.Member In oPosition.Members
									.Item(iRowIndex, iColIndex) = oMember.Caption
									.SetCellStyle(iRowIndex, iColIndex, TableColumnHeaderStyle)
									.SetUserData(iRowIndex, iColIndex, oMember)

									If Not oMember.MemberProperties Is Nothing AndAlso oMember.MemberProperties.Count > 0 Then
										If oLevel Is Nothing Then
											oLevel = Me.mvarSelectedCube.LevelFromUniqueName(oMember.LevelName)
										Else
											If Not oLevel.UniqueName.Equals(oMember.LevelName) Then
												oLevel = Me.mvarSelectedCube.LevelFromUniqueName(oMember.LevelName)
											End If
										End If
										If Not oLevel Is Nothing AndAlso Not oLevel.IsMeasureLevel Then
											Dim TMP_MP As New CPTableMemberProperty(oMember, oLevel)
											TMP_MP.ExtractMemberProperty()
											CPTableMemberProperties.Add(TMP_MP)
										End If

										For iMP As Integer = 0 To oMember.MemberProperties.Count - 1
											' This branch writes an empty string for a property
											' with no value; the truncating branch above assigns
											' the value as it is.
											If oMember.MemberProperties(iMP).Value Is Nothing Then
												.Item(iRowIndex, iColIndex + iMP + 1) = ""
											Else
												.Item(iRowIndex, iColIndex + iMP + 1) = oMember.MemberProperties(iMP).Value
											End If
											.SetCellStyle(iRowIndex, iColIndex + iMP + 1, TableColumnHeaderStyle)
											.SetUserData(iRowIndex, iColIndex + iMP + 1, oMember.MemberProperties(iMP))
										Next iMP
										iColIndex += oMember.MemberProperties.Count
									End If

									iColIndex += 1
								Next oMember

								iRowIndex += 1
							Next
						End If

						' Corner labels are written only when the grid has both fixed columns and
						' fixed rows.
						If Me.FixedColumnCount > 0 AndAlso Me.FixedRowCount > 0 Then
							Dim MyParentHeirarchyUniqueName As String = ""

							If Not .Rows Is Nothing AndAlso .Rows.Fixed >= 1 AndAlso (Not .Cols Is Nothing AndAlso Me.FixedColumnCount > 0) Then
								For i As Integer = 0 To Me.FixedColumnCount - 1
									' Reads the first scrollable row, which holds the first
									' row-axis position. The GetType Is test matches only objects
									' of exactly the Member type.
									If Not .GetUserData(.Rows.Fixed, i) Is Nothing AndAlso .GetUserData(.Rows.Fixed, i).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
										Dim sMemberX As Microsoft.AnalysisServices.AdomdClient.Member = CType(.GetUserData(.Rows.Fixed, i), Microsoft.AnalysisServices.AdomdClient.Member)
										MyParentHeirarchyUniqueName = mvarSelectedCube.GetParentHeirarchyUniqueName(sMemberX)

										' Brackets are stripped for display, so "[Time]" shows as
										' "Time", and the result is then truncated by
										' TableColumnHeaderLength.
										MyParentHeirarchyUniqueName = Replace(MyParentHeirarchyUniqueName, "[", "")
										MyParentHeirarchyUniqueName = Replace(MyParentHeirarchyUniqueName, "]", "")
										If Me.TableColumnHeaderLength > 0 Then
											If MyParentHeirarchyUniqueName.Length > Me.TableColumnHeaderLength Then
												MyParentHeirarchyUniqueName = String.Concat(MyParentHeirarchyUniqueName.Substring(0, System.Math.Min(Me.TableColumnHeaderLength, MyParentHeirarchyUniqueName.Length)), "...")
											End If
										End If
										' The label goes into the last fixed row, above that
										' header column. The user data is the Hierarchy resolved
										' from the unstripped name, which is fetched again for
										' that lookup.
										.Item(.Rows.Fixed - 1, i) = MyParentHeirarchyUniqueName
										.SetUserData(.Rows.Fixed - 1, i, mvarSelectedCube.HeirarchyFromUniqueName(mvarSelectedCube.GetParentHeirarchyUniqueName(sMemberX)))
									ElseIf Not .GetUserData(.Rows.Fixed, i) Is Nothing AndAlso .GetUserData(.Rows.Fixed, i).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty) Then
										Dim sMemberPropertyX As Microsoft.AnalysisServices.AdomdClient.MemberProperty = CType(.GetUserData(.Rows.Fixed, i), Microsoft.AnalysisServices.AdomdClient.MemberProperty)
										' Property columns are labelled with the property name
										' plus " (MP)", and the MemberProperty itself stays as the
										' cell's user data.
										MyParentHeirarchyUniqueName = String.Concat(sMemberPropertyX.Name, " (MP)")
										If Me.TableColumnHeaderLength > 0 Then
											If MyParentHeirarchyUniqueName.Length > Me.TableColumnHeaderLength Then
												MyParentHeirarchyUniqueName = String.Concat(MyParentHeirarchyUniqueName.Substring(0, System.Math.Min(Me.TableColumnHeaderLength, MyParentHeirarchyUniqueName.Length)), "...")
											End If
										End If
										.Item(.Rows.Fixed - 1, i) = MyParentHeirarchyUniqueName
										.SetUserData(.Rows.Fixed - 1, i, sMemberPropertyX)
									End If
								Next i
							End If
						End If	' - - - - Me.FixedColumnCount > 0 - - - - -
					End If

					' Chooses once which cell property to show; the same choice is passed to
					' GetCellValue for every data cell.
					Dim sIndicatorInfo As String = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CellPropertyRoutines.GetCellPropertyToDisplay(Me.mvarCellSet)
					Dim MyQueryMeasure As QueryMeasure = Nothing

					' Per-measure cell counts restart before any cell is visited, so counts and
					' later averages reflect only this fill.
					If Not Me.QueryMeasures Is Nothing AndAlso Me.QueryMeasures.Count > 0 Then
						For Each MyQueryMeasure In Me.QueryMeasures
							MyQueryMeasure.ResetCellCount()
						Next MyQueryMeasure
						Call MeasuresPrepare()
					End If


					' With no axes the cellset holds a single value, which goes into cell (0,0)
					' whatever the fixed counts are.
					If mvarCellSet.Axes.Count = 0 Then
						.Item(0, 0) = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CellPropertyRoutines.GetCellValue(mvarCellSet(0), sIndicatorInfo)

					ElseIf mvarCellSet.Axes.Count = 1 Then

						' With one axis, cells are read by column ordinal alone, so every grid row
						' repeats the same sequence of cells.
						Dim iRowIndex As Integer = mvarFixedRowCount
						Dim iColIndex As Integer
						Dim oCell As Cell

						For iRowCount As Integer = 0 To Me.mvarRowCount - 1
							iColIndex = Me.mvarFixedColumnCount
							For iColCount As Integer = 0 To Me.mvarColumnCount - 1
								oCell = mvarCellSet(iColCount)
								.Item(iRowIndex, iColIndex) = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CellPropertyRoutines.GetCellValue(oCell, sIndicatorInfo)

								Try
									If Not oCell.Value Is Nothing Then

									End If
								Catch

								End Try

								' The measure is resolved from the grid position for each cell. It
								' is counted even when the value is empty, but its data type is
								' prepared only from non-empty values.
								MyQueryMeasure = Nothing
								MyQueryMeasure = Me.GetFastQueryMeasure(MyGridControl, iRowIndex, iColIndex)
								If Not oCell Is Nothing AndAlso Not oCell.Value Is Nothing Then
									If Not MyQueryMeasure Is Nothing Then
										MyQueryMeasure.PrepareMeasureDataType(oCell)
									End If
								End If
								If Not MyQueryMeasure Is Nothing Then
									MyQueryMeasure.IncreaseTrueCellCount()
								End If

								.SetCellStyle(iRowIndex, iColIndex, DataStyle)
								.SetUserData(iRowIndex, iColIndex, oCell)

								iColIndex += 1
							Next iColCount
							iRowIndex += 1
						Next iRowCount
					Else
						' Two or more axes: the fill path depends on the server type of the
						' selected cube.
						Select Case Me.mvarSelectedCube.ServerType
							Case Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.AnalysisServices, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.AdomdClientService, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.AdomdClientServiceLocal, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.AdomdClientServiceHTTP
								Dim iRowIndex As Integer = mvarFixedRowCount
								Dim iColIndex As Integer
								Dim oCell As Cell
								Dim oMeasureStyle As C1.Win.C1FlexGrid.CellStyle

								For iRowCount As Integer = 0 To Me.mvarRowCount - 1
									iColIndex = Me.mvarFixedColumnCount
									For iColCount As Integer = 0 To Me.mvarColumnCount - 1
										' Each cell starts from DataStyle, is replaced by the
										' measure's "<caption>_MeasureStyle" style when the grid
										' has one, and can then be replaced again by a value-based
										' style.
										oMeasureStyle = DataStyle
										' The first index is the column-axis position and the
										' second the row-axis position, matching the loop
										' counters.
										oCell = CellSet.Cells(iColCount, iRowCount)

										.Item(iRowIndex, iColIndex) = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CellPropertyRoutines.GetCellValue(oCell, sIndicatorInfo)

										If Not oCell Is Nothing Then
											MyQueryMeasure = Nothing
											MyQueryMeasure = Me.GetFastQueryMeasure(MyGridControl, iRowIndex, iColIndex)
											If Not MyQueryMeasure Is Nothing Then
												If Not .Styles(String.Concat(MyQueryMeasure.MeasureCaption, "_MeasureStyle")) Is Nothing Then
													oMeasureStyle = .Styles(String.Concat(MyQueryMeasure.MeasureCaption, "_MeasureStyle"))
												End If
												MyQueryMeasure.IncreaseTrueCellCount()
												Try
													If Not oCell.Value Is Nothing Then

													End If
												Catch

												End Try
												If Not oCell.Value Is Nothing Then
													MyQueryMeasure.PrepareMeasureDataType(oCell)

													' For numeric measures, Applayable on the value as a
													' Double decides whether GetMeasureStyle replaces
													' the style. A value such as "N/A" fails IsNumeric
													' and marks the measure as failed instead.
													If MyQueryMeasure.IsNumeric Then
														If IsNumeric(oCell.Value) Then
															If MyQueryMeasure.Applayable(CDbl(oCell.Value)) Then
																oMeasureStyle = Me.GetMeasureStyle(MyGridControl, MyQueryMeasure, CDbl(oCell.Value))
															End If
														Else
															MyQueryMeasure.IsFailedMeasure = True
														End If
													End If

												ElseIf MyQueryMeasure.IsExceptionDefined AndAlso MyQueryMeasure.ExcludeEmptyCells = False Then
													' An empty cell gets the "<caption>_MINIMUM" style
													' only when an exception is defined and empty cells
													' are not excluded.
													If Not .Styles(String.Concat(MyQueryMeasure.MeasureCaption, "_MINIMUM")) Is Nothing Then
														oMeasureStyle = .Styles(String.Concat(MyQueryMeasure.MeasureCaption, "_MINIMUM"))
													End If
												End If
											End If
										End If
										.SetCellStyle(iRowIndex, iColIndex, oMeasureStyle)
										.SetUserData(iRowIndex, iColIndex, oCell)

										iColIndex += 1
									Next iColCount
									iRowIndex += 1
								Next iRowCount
							Case Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MicrosoftSQL2008SSAS
								' The KPI path runs only with KPIs defined and both image lists
								' supplied; otherwise the MeasuresAxisPosition paths below handle
								' the cells.
								If Me.IsKPIdefined AndAlso Not MyImageList16KPI Is Nothing AndAlso Not MyImageList32KPI Is Nothing Then
									Dim iRowIndex As Integer = mvarFixedRowCount
									Dim iColIndex As Integer
									Dim oCell As Cell
									Dim oMeasureStyle As C1.Win.C1FlexGrid.CellStyle
									Dim iStatusIndex As Integer
									Dim iTrendIndex As Integer

									For iRowCount As Integer = 0 To Me.mvarRowCount - 1
										iColIndex = Me.mvarFixedColumnCount
										For iColCount As Integer = 0 To Me.mvarColumnCount - 1
											oMeasureStyle = DataStyle
											oCell = CellSet.Cells(iColCount, iRowCount)

											.Item(iRowIndex, iColIndex) = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CellPropertyRoutines.GetCellValue(oCell, sIndicatorInfo)

											If Not oCell Is Nothing Then
												MyQueryMeasure = Nothing
												MyQueryMeasure = Me.GetFastQueryMeasure(MyGridControl, iRowIndex, iColIndex)
												If Not MyQueryMeasure Is Nothing Then
													If Not .Styles(String.Concat(MyQueryMeasure.MeasureCaption, "_MeasureStyle")) Is Nothing Then
														oMeasureStyle = .Styles(String.Concat(MyQueryMeasure.MeasureCaption, "_MeasureStyle"))
													End If
													MyQueryMeasure.IncreaseTrueCellCount()
													Try
														If Not oCell.Value Is Nothing Then

														End If
													Catch

													End Try
													If Not oCell.Value Is Nothing Then
														MyQueryMeasure.PrepareMeasureDataType(oCell)

														If MyQueryMeasure.IsNumeric Then
															If Not MyQueryMeasure.KPI Is Nothing Then
																' Comparing each flag to the True constant checks
																' status before trend, so a measure flagged as both
																' shows the status image.
																Const NT_Once As Boolean = True
																If NT_Once = MyQueryMeasure.IsKPIStatus Then
																	' The value is converted to an Integer to pick an
																	' image index. A result of -1 means no image exists,
																	' and the raw value is shown instead.
																	iStatusIndex = Me.GetStatusIndex32(MyQueryMeasure.KPI, CInt(oCell.Value))
																	If iStatusIndex <> -1 Then
																		.Item(iRowIndex, iColIndex) = ""
																		.SetCellImage(iRowIndex, iColIndex, MyImageList32KPI.Images.Item(iStatusIndex))
																		' The alignment is set on the style object itself,
																		' so every cell sharing that CellStyle, including
																		' those with DataStyle or the measure style, centres
																		' its image.
																		oMeasureStyle.ImageAlign = ImageAlignEnum.CenterCenter
																	Else
																		.Item(iRowIndex, iColIndex) = oCell.Value
																	End If

																ElseIf NT_Once = MyQueryMeasure.IsKPITrend Then
																	iTrendIndex = Me.GetTrendIndex32(MyQueryMeasure.KPI, CInt(oCell.Value))
																	If iTrendIndex <> -1 Then
																		.Item(iRowIndex, iColIndex) = ""
																		.SetCellImage(iRowIndex, iColIndex, MyImageList32KPI.Images.Item(iTrendIndex))
																		oMeasureStyle.ImageAlign = ImageAlignEnum.CenterCenter
																	Else
																		.Item(iRowIndex, iColIndex) = oCell.Value
																	End If
																Else
																	' A KPI measure that is neither status nor trend
																	' shows its raw value without a value-based style.
																	.Item(iRowIndex, iColIndex) = oCell.Value
																End If
															Else
																' Numeric measures without a KPI follow the same
																' value-style rules as the other server types.
																If MyQueryMeasure.IsNumeric Then
																	If IsNumeric(oCell.Value) Then
																		If MyQueryMeasure.Applayable(CDbl(oCell.Value)) Then
																			oMeasureStyle = Me.GetMeasureStyle(MyGridControl, MyQueryMeasure, CDbl(oCell.Value))
																		End If
																	Else
																		MyQueryMeasure.IsFailedMeasure = True
																	End If
																End If
															End If
														End If

													ElseIf MyQueryMeasure.IsExceptionDefined AndAlso MyQueryMeasure.ExcludeEmptyCells = False Then
														If Not .Styles(String.Concat(MyQueryMeasure.MeasureCaption, "_MINIMUM")) Is Nothing Then
															oMeasureStyle = .Styles(String.Concat(MyQueryMeasure.MeasureCaption, "_MINIMUM"))
														End If
													End If
												End If
											End If
											.SetCellStyle(iRowIndex, iColIndex, oMeasureStyle)
											.SetUserData(iRowIndex, iColIndex, oCell)

											iColIndex += 1
										Next iColCount
										iRowIndex += 1
									Next iRowCount

								ElseIf Me.MeasuresAxisPosition <> 0 Then
									' A nonzero MeasuresAxisPosition uses a row-by-row fill with
									' the same per-cell rules as the first server-type case.
									Dim iRowIndex As Integer = mvarFixedRowCount
									Dim iColIndex As Integer
									Dim oCell As Cell
									Dim oMeasureStyle As C1.Win.C1FlexGrid.CellStyle

									For iRowCount As Integer = 0 To Me.mvarRowCount - 1
										iColIndex = Me.mvarFixedColumnCount
										For iColCount As Integer = 0 To Me.mvarColumnCount - 1
											oMeasureStyle = DataStyle
											oCell = CellSet.Cells(iColCount, iRowCount)

											.Item(iRowIndex, iColIndex) = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CellPropertyRoutines.GetCellValue(oCell, sIndicatorInfo)

											If Not oCell Is Nothing Then
												MyQueryMeasure = Nothing
												MyQueryMeasure = Me.GetFastQueryMeasure(MyGridControl, iRowIndex, iColIndex)
												If Not MyQueryMeasure Is Nothing Then
													If Not .Styles(String.Concat(MyQueryMeasure.MeasureCaption, "_MeasureStyle")) Is Nothing Then
														oMeasureStyle = .Styles(String.Concat(MyQueryMeasure.MeasureCaption, "_MeasureStyle"))
													End If
													MyQueryMeasure.IncreaseTrueCellCount()
													Try
														If Not oCell.Value Is Nothing Then

														End If
													Catch

													End Try
													If Not oCell.Value Is Nothing Then
														MyQueryMeasure.PrepareMeasureDataType(oCell)
														If MyQueryMeasure.IsNumeric Then
															If IsNumeric(oCell.Value) Then
																If MyQueryMeasure.Applayable(CDbl(oCell.Value)) Then
																	oMeasureStyle = Me.GetMeasureStyle(MyGridControl, MyQueryMeasure, CDbl(oCell.Value))
																End If
															Else
																MyQueryMeasure.IsFailedMeasure = True
															End If
														End If
													ElseIf MyQueryMeasure.IsExceptionDefined AndAlso MyQueryMeasure.ExcludeEmptyCells = False Then
														If Not .Styles(String.Concat(MyQueryMeasure.MeasureCaption, "_MINIMUM")) Is Nothing Then
															oMeasureStyle = .Styles(String.Concat(MyQueryMeasure.MeasureCaption, "_MINIMUM"))
														End If
													End If
												End If
											End If
											.SetCellStyle(iRowIndex, iColIndex, oMeasureStyle)
											.SetUserData(iRowIndex, iColIndex, oCell)

											iColIndex += 1
										Next iColCount
										iRowIndex += 1
									Next iRowCount

								Else
									' When MeasuresAxisPosition is 0, the fill goes column by
									' column, and the measure is resolved once per column from the
									' first data row at mvarFixedRowCount.
									Dim iColIndex As Integer = Me.mvarFixedColumnCount
									For iColCount As Integer = 0 To Me.mvarColumnCount - 1
										Dim iRowIndex As Integer = mvarFixedRowCount
										Dim oCell As Cell
										Dim oMeasureStyle As C1.Win.C1FlexGrid.CellStyle
										Dim oColumnStyle As C1.Win.C1FlexGrid.CellStyle

										MyQueryMeasure = Nothing
										MyQueryMeasure = Me.GetFastQueryMeasure(MyGridControl, iRowIndex, iColIndex)
										oMeasureStyle = DataStyle
										If Not MyQueryMeasure Is Nothing Then
											If Not .Styles(String.Concat(MyQueryMeasure.MeasureCaption, "_MeasureStyle")) Is Nothing Then
												oMeasureStyle = .Styles(String.Concat(MyQueryMeasure.MeasureCaption, "_MeasureStyle"))
											End If
										End If
										' oColumnStyle keeps the column's base style, so each row
										' restarts from it before any value-based style is
										' applied.
										oColumnStyle = oMeasureStyle
										If Not MyQueryMeasure Is Nothing Then
											For iRowCount As Integer = 0 To Me.mvarRowCount - 1
												oMeasureStyle = oColumnStyle
												oCell = CellSet.Cells(iColCount, iRowCount)
												.Item(iRowIndex, iColIndex) = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CellPropertyRoutines.GetCellValue(oCell, sIndicatorInfo)

												If Not oCell Is Nothing Then
													MyQueryMeasure.IncreaseTrueCellCount()
													Try
														If Not oCell.Value Is Nothing Then

														End If
													Catch

													End Try
													If Not oCell.Value Is Nothing Then
														MyQueryMeasure.PrepareMeasureDataType(oCell)
														If MyQueryMeasure.IsNumeric Then
															If IsNumeric(oCell.Value) Then
																If MyQueryMeasure.Applayable(CDbl(oCell.Value)) Then
																	oMeasureStyle = Me.GetMeasureStyle(MyGridControl, MyQueryMeasure, CDbl(oCell.Value))
																End If
															Else
																MyQueryMeasure.IsFailedMeasure = True
															End If
														End If
													ElseIf MyQueryMeasure.IsExceptionDefined AndAlso MyQueryMeasure.ExcludeEmptyCells = False Then
														If Not .Styles(String.Concat(MyQueryMeasure.MeasureCaption, "_MINIMUM")) Is Nothing Then
															oMeasureStyle = .Styles(String.Concat(MyQueryMeasure.MeasureCaption, "_MINIMUM"))
														End If
													End If
												End If
												.SetCellStyle(iRowIndex, iColIndex, oMeasureStyle)
												.SetUserData(iRowIndex, iColIndex, oCell)

												iRowIndex += 1
											Next iRowCount
										Else
											' A column with no resolved measure gets the base
											' style for every cell, with no counting or data-type
											' preparation.
											For iRowCount As Integer = 0 To Me.mvarRowCount - 1
												oCell = CellSet.Cells(iColCount, iRowCount)
												.Item(iRowIndex, iColIndex) = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CellPropertyRoutines.GetCellValue(oCell, sIndicatorInfo)

												.SetCellStyle(iRowIndex, iColIndex, oMeasureStyle)
												.SetUserData(iRowIndex, iColIndex, oCell)

												iRowIndex += 1
											Next iRowCount
										End If
										iColIndex += 1
									Next iColCount
								End If

						End Select
					End If

					' Averages are computed only after every cell has been counted, and only for
					' numeric measures.
					If Not Me.QueryMeasures Is Nothing Then
						For Each MyQueryMeasure In Me.QueryMeasures
							If MyQueryMeasure.IsNumeric Then
								MyQueryMeasure.MeasureAverageValueCalculate()
							End If
						Next MyQueryMeasure
					End If

					' The top-left block of fixed rows and fixed columns takes
					' TableRowHeaderStyle, which is assigned only if the block's style differs
					' from it.
					If .Rows.Fixed > 0 AndAlso Me.FixedColumnCount > 0 Then
						Dim MyCellRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, Me.FixedColumnCount - 1)
						If Not MyCellRange.StyleNew.Equals(TableRowHeaderStyle) Then MyCellRange.Style = TableRowHeaderStyle
					End If

					' Sorting is turned off before header merging is enabled.
					.AllowSorting = AllowSortingEnum.None

					Call AllowMerge(MyGridControl)

					Dim iMergeColIndex As Integer = GridColumnNumberCorrection
					' With user groups, merging starts one column earlier; for example, a
					' correction of 1 gives a start of 0.
					If Me.DoIHaveUserGroups Then iMergeColIndex -= 1

					' - - - - - Columns - - - - -
					For iGroupCounter As Integer = iMergeColIndex To Me.FixedColumnCount - 1
						' Every fixed column from the start index onward may merge equal adjacent
						' captions.
						CType(.Cols.Item(iGroupCounter), C1.Win.C1FlexGrid.RowCol).AllowMerging = True
					Next iGroupCounter

					' - - - - - Rows - - - - -
					For iGroupCounter As Integer = GridRowNumberCorrection To .Rows.Fixed - 1
						' Every fixed row from GridRowNumberCorrection onward may merge, so
						' repeated column-axis captions join across positions.
						CType(.Rows.Item(iGroupCounter), C1.Win.C1FlexGrid.RowCol).AllowMerging = True
					Next iGroupCounter

				End With

			Catch ex As Exception
				' Any exception in the fill, which may leave the grid partly written, is stored as
				' a non-critical error and announced through the LastError property change.
				mvarLastError = New ApplicationError(ErrorTypeEnum.Non_Critical_Error, ErrorSeverityEnum.Error, ex, "QueryResult")
				Call OnPropertyChanged(PropertyEnum.LastError, CObj(mvarLastError))
			End Try

			' These resets, the mode assignment and the timing run whether or not the fill threw.
			mvarSumRowCount = 0
			mvarSumColumnCount = 0
			mvarResultsMode = MyResultsModeEnum
			' A tick is 100 nanoseconds, so dividing the difference by 10,000,000 gives seconds;
			' for example, 30,000,000 ticks gives 3.
			mvarQueryDisplayTime = (Now.Ticks - mvarQueryDisplayTime) / 10000000

		End Sub

#End Region

#End Region
	End Class
End Namespace
