' Turns the hierarchies on the row and column axes into lists of unique names, display captions or
' one comma-separated expression of names. The source depends on mvarDisplayMode: the axis-set
' modes read CPRowQueryHierarchies and CPColumnQueryHierarchies, manual mode reads the hierarchies
' of mvarTableRowParser and mvarTableColumnParser, and ExtractRowDimensions also reads the ADOMD
' row axis in result-set mode. The ByRef list parameters are created when Nothing and then
' appended to, never cleared, so names already in a caller's list stay ahead of the new ones.
' Every method except ExtractDimensions swallows exceptions, keeping whatever was gathered before
' the failure.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.UI

Imports GarroTix.Diagnostics
Imports GarroTix.Strings
Imports GarroTix.Extensions

Partial Public Class QueryResult
	Inherits BaseObject
	Implements IDisposable, IQueryMeasures

#Region " Properties "

	' debugging and performance vars
	' end debugging performance vars

#End Region

#Region " Methods "

	''' <summary>
	''' Appends one caption per row hierarchy. The caption is the dimension name alone when the
	''' hierarchy's unique name equals its dimension's unique name; otherwise it is
	''' Dimension.Hierarchy, so a hierarchy Calendar of dimension Date gives "Date.Calendar".
	''' Measure hierarchies are skipped unless MyIncludeMeasureHirarchy is True. Display modes not
	''' handled below add nothing.
	''' </summary>
	Public Overridable Sub ExtractRowDimensionCaptions(ByRef MyRowHeirarchies As CPStrings, Optional ByVal MyIncludeMeasureHirarchy As Boolean = False)
		' Because the parameter is ByRef, a list created here replaces the caller's Nothing
		' variable, so the caller always gets a list back.
		If MyRowHeirarchies Is Nothing Then MyRowHeirarchies = New CPStrings
		Try

			Select Case mvarDisplayMode
				Case DisplayModeEnum.dmPivot_AxisSet, DisplayModeEnum.dmPivot_AxisAttributeSet
					If Me.CPRowQueryHierarchies Is Nothing OrElse Me.CPRowQueryHierarchies.Count <= 0 Then Exit Sub
					For Each hier As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In Me.CPRowQueryHierarchies
						If MyIncludeMeasureHirarchy Then
							If hier.UniqueName <> hier.Dimension.UniqueName Then
								MyRowHeirarchies.Add(hier.Dimension.Name & "." & hier.Name)
							Else
								MyRowHeirarchies.Add(hier.Dimension.Name)
							End If
						Else
							If Not hier.IsMeasureHierarchy Then
								If hier.UniqueName <> hier.Dimension.UniqueName Then
									MyRowHeirarchies.Add(hier.Dimension.Name & "." & hier.Name)
								Else
									MyRowHeirarchies.Add(hier.Dimension.Name)
								End If
							End If
						End If
					Next
				Case DisplayModeEnum.dmPivot_manual
					If Not Me.mvarTableRowParser Is Nothing Then
						If Not Me.mvarTableRowParser.Hierarchies Is Nothing Then
							If Me.mvarTableRowParser.Hierarchies.Count > 0 Then
								' Captions come from the parser's stored names, but the measure
								' test reads PHier.Heirarchy. If that is Nothing, the exception
								' reaches the empty Catch and the remaining hierarchies are not
								' added.
								For Each PHier As QueryTableParserHeirarchy In Me.mvarTableRowParser.Hierarchies
									If MyIncludeMeasureHirarchy Then
										If PHier.HiearchyUniqueName <> PHier.DimensionUniqueName Then
											MyRowHeirarchies.Add(PHier.DimensionName & "." & PHier.HiearchyName)
										Else
											MyRowHeirarchies.Add(PHier.DimensionName)
										End If
									Else
										If Not PHier.Heirarchy.IsMeasureHierarchy Then
											If PHier.HiearchyUniqueName <> PHier.DimensionUniqueName Then
												MyRowHeirarchies.Add(PHier.DimensionName & "." & PHier.HiearchyName)
											Else
												MyRowHeirarchies.Add(PHier.DimensionName)
											End If
										End If
									End If
								Next
							End If
						End If
					End If
			End Select
		Catch ex As Exception

		End Try
	End Sub
	''' <summary>
	''' Returns the unique names of the non-measure hierarchies on the rows (rows True) or on the
	''' columns (rows False), joined with ", ". A failure returns the text built up to that point.
	''' </summary>
	Public Function ExtractColumnExtractExpression(ByVal rows As Boolean) As String
		Dim ColumnHeirarchies As New GarroTix.Strings.CPStrings
		If ColumnHeirarchies Is Nothing Then ColumnHeirarchies = New CPStrings

		ExtractColumnExtractExpression = ""

		Try

			Dim MyArrayData As CPQueryHierarchies

			Select Case mvarDisplayMode
				Case DisplayModeEnum.dmPivot_AxisSet, DisplayModeEnum.dmPivot_AxisAttributeSet
					' In the axis-set modes, rows only picks which query hierarchy collection is
					' read.
					If rows Then
						MyArrayData = Me.CPRowQueryHierarchies
					Else
						MyArrayData = Me.CPColumnQueryHierarchies
					End If
					' Exit Select rather than Exit Function, so an empty source still reaches the
					' fallback below.
					If MyArrayData Is Nothing OrElse MyArrayData.Count <= 0 Then Exit Select
					For Each hier As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In MyArrayData
						If Not hier.IsMeasureHierarchy Then
							ColumnHeirarchies.Add(hier.UniqueName)
						End If
					Next
				Case DisplayModeEnum.dmPivot_manual
					If rows Then
						If Not Me.mvarTableRowParser Is Nothing Then
							If Not Me.mvarTableRowParser.Hierarchies Is Nothing Then
								If Me.mvarTableRowParser.Hierarchies.Count > 0 Then
									For Each PHier As QueryTableParserHeirarchy In Me.mvarTableRowParser.Hierarchies
										If Not PHier.Heirarchy.IsMeasureHierarchy Then
											ColumnHeirarchies.Add(PHier.HiearchyUniqueName)
										End If
									Next
								End If
							End If
						End If
					Else
						If Not Me.mvarTableColumnParser Is Nothing Then
							If Not Me.mvarTableColumnParser.Hierarchies Is Nothing Then
								If Me.mvarTableColumnParser.Hierarchies.Count > 0 Then
									For Each PHier As QueryTableParserHeirarchy In Me.mvarTableColumnParser.Hierarchies
										If Not PHier.Heirarchy.IsMeasureHierarchy Then
											ColumnHeirarchies.Add(PHier.HiearchyUniqueName)
										End If
									Next
								End If
							End If
						End If
					End If
			End Select
			' When nothing was found, the column query hierarchies are used even if rows is True.
			' Here measures are left out by the unique name "[Measures]" rather than by
			' IsMeasureHierarchy.
			If ColumnHeirarchies.Count = 0 Then
				If Not Me.CPColumnQueryHierarchies Is Nothing AndAlso Me.CPColumnQueryHierarchies.Count > 0 Then
					For Each hier As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In Me.CPColumnQueryHierarchies
						If hier.UniqueName <> "[Measures]" Then
							ColumnHeirarchies.Add(hier.UniqueName)
						End If
					Next
				End If
			End If
			' Each name is followed by ", ", and the last two characters are then cut off. For
			' example, "[A]" and "[B]" give "[A], [B], " and then "[A], [B]".
			Dim part As String
			For Each part In ColumnHeirarchies
				ExtractColumnExtractExpression = ExtractColumnExtractExpression & part & ", "
			Next part

			' With no names the length check fails, so nothing is cut.
			If ExtractColumnExtractExpression.Length > 2 Then
				ExtractColumnExtractExpression = ExtractColumnExtractExpression.Substring(0, ExtractColumnExtractExpression.Length - 2)
			End If
		Catch ex As Exception

		End Try
	End Function
	''' <summary>
	''' Column counterpart of ExtractRowDimensionCaptions, using the same caption rule and the same
	''' measure filter. In manual mode the captions come from mvarTableColumnParser.
	''' </summary>
	Public Overridable Sub ExtractColumnDimensionCaptions(ByRef MyColumnHeirarchies As CPStrings, Optional ByVal MyIncludeMeasureHirarchy As Boolean = False)

		If MyColumnHeirarchies Is Nothing Then MyColumnHeirarchies = New CPStrings

		Try


			Select Case mvarDisplayMode
				Case DisplayModeEnum.dmPivot_AxisSet, DisplayModeEnum.dmPivot_AxisAttributeSet
					If Me.CPColumnQueryHierarchies Is Nothing OrElse Me.CPColumnQueryHierarchies.Count <= 0 Then Exit Sub
					For Each hier As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In Me.CPColumnQueryHierarchies
						If MyIncludeMeasureHirarchy Then
							If hier.UniqueName <> hier.Dimension.UniqueName Then
								MyColumnHeirarchies.Add(hier.Dimension.Name & "." & hier.Name)
							Else
								MyColumnHeirarchies.Add(hier.Dimension.Name)
							End If
						Else
							If Not hier.IsMeasureHierarchy Then
								If hier.UniqueName <> hier.Dimension.UniqueName Then
									MyColumnHeirarchies.Add(hier.Dimension.Name & "." & hier.Name)
								Else
									MyColumnHeirarchies.Add(hier.Dimension.Name)
								End If
							End If
						End If
					Next
				Case DisplayModeEnum.dmPivot_manual
					' Any missing link in the parser chain ends the call with the list unchanged.
					If Me.mvarTableColumnParser Is Nothing OrElse Me.mvarTableColumnParser.Hierarchies Is Nothing OrElse Me.mvarTableColumnParser.Hierarchies.Count <= 0 Then Exit Sub
					For Each PHier As QueryTableParserHeirarchy In Me.mvarTableColumnParser.Hierarchies
						If MyIncludeMeasureHirarchy Then
							If PHier.HiearchyUniqueName <> PHier.DimensionUniqueName Then
								MyColumnHeirarchies.Add(PHier.DimensionName & "." & PHier.HiearchyName)
							Else
								MyColumnHeirarchies.Add(PHier.DimensionName)
							End If
						Else
							If Not PHier.Heirarchy.IsMeasureHierarchy Then
								If PHier.HiearchyUniqueName <> PHier.DimensionUniqueName Then
									MyColumnHeirarchies.Add(PHier.DimensionName & "." & PHier.HiearchyName)
								Else
									MyColumnHeirarchies.Add(PHier.DimensionName)
								End If
							End If
						End If
					Next
			End Select
		Catch ex As Exception

		End Try
	End Sub
	''' <summary>
	''' Appends hierarchy unique names instead of captions. Besides the two sources the caption
	''' methods use, dmPivot_ResultSet reads the hierarchies of the ADOMD row axis set directly.
	''' </summary>
	Public Overridable Sub ExtractRowDimensions(ByRef MyRowHeirarchies As CPStrings, Optional ByVal MyIncludeMeasureHirarchy As Boolean = False)
		If MyRowHeirarchies Is Nothing Then MyRowHeirarchies = New CPStrings
		Try
			Select Case mvarDisplayMode
				Case DisplayModeEnum.dmPivot_AxisAttributeSet, DisplayModeEnum.dmPivot_AxisSet
					' from query results
					If Me.CPRowQueryHierarchies Is Nothing OrElse Me.CPRowQueryHierarchies.Count <= 0 Then Exit Sub
					For Each rowHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In Me.CPRowQueryHierarchies
						If MyIncludeMeasureHirarchy Then
							MyRowHeirarchies.Add(rowHierarchy.UniqueName)
						Else
							If Not rowHierarchy.IsMeasureHierarchy Then
								MyRowHeirarchies.Add(rowHierarchy.UniqueName)
							End If
						End If
					Next rowHierarchy
				Case DisplayModeEnum.dmPivot_manual
					If Me.mvarTableRowParser Is Nothing OrElse Me.mvarTableRowParser.Hierarchies Is Nothing OrElse Me.mvarTableRowParser.Hierarchies.Count <= 0 Then Exit Sub
					For Each PHier As QueryTableParserHeirarchy In Me.mvarTableRowParser.Hierarchies
						If MyIncludeMeasureHirarchy Then
							MyRowHeirarchies.Add(PHier.HiearchyUniqueName)
						Else
							If Not PHier.Heirarchy.IsMeasureHierarchy Then
								MyRowHeirarchies.Add(PHier.HiearchyUniqueName)
							End If
						End If
					Next
				Case DisplayModeEnum.dmPivot_ResultSet
					' Each object from the selected cube down to the hierarchy collection is
					' checked in turn, and a missing one ends the call with nothing added.
					If mvarSelectedCube Is Nothing Then Exit Sub
					If mvarRowAxis Is Nothing Then Exit Sub
					If mvarRowAxis.Set Is Nothing Then Exit Sub
					If mvarRowAxis.Set.Hierarchies Is Nothing Then Exit Sub
					If mvarRowAxis.Set.Hierarchies.Count <= 0 Then Exit Sub
					For Each rowHier As Microsoft.AnalysisServices.AdomdClient.Hierarchy In mvarRowAxis.Set.Hierarchies
						If MyIncludeMeasureHirarchy Then
							MyRowHeirarchies.Add(rowHier.UniqueName)
						Else
							' In result-set mode a hierarchy counts as a measure when its parent
							' dimension's DimensionType is Measure.
							If rowHier.ParentDimension.DimensionType <> Microsoft.AnalysisServices.AdomdClient.DimensionTypeEnum.Measure Then
								MyRowHeirarchies.Add(rowHier.UniqueName)
							End If
						End If
					Next
			End Select
		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' Appends column hierarchy unique names from the source chosen by mvarDisplayMode. It has no
	''' result-set case. If the list is still empty afterwards, it falls back to
	''' CPColumnQueryHierarchies in any mode.
	''' </summary>
	Public Overridable Sub ExtractColumnDimensions(ByRef MyColumnHeirarchies As CPStrings, Optional ByVal MyIncludeMeasureHirarchy As Boolean = False)

		If MyColumnHeirarchies Is Nothing Then MyColumnHeirarchies = New CPStrings

		Try

			' is the extraction based on what is stored from query results?
			Select Case mvarDisplayMode
				' The source checks use Exit Select, not Exit Sub, so the fallback below still
				' runs when a source is empty.
				Case DisplayModeEnum.dmPivot_AxisSet, DisplayModeEnum.dmPivot_AxisAttributeSet
					' from query results
					If Me.CPColumnQueryHierarchies Is Nothing OrElse Me.CPColumnQueryHierarchies.Count <= 0 Then Exit Select
					For Each hierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In Me.CPColumnQueryHierarchies
						If MyIncludeMeasureHirarchy Then
							MyColumnHeirarchies.Add(hierarchy.UniqueName)
						Else
							If Not hierarchy.IsMeasureHierarchy Then
								MyColumnHeirarchies.Add(hierarchy.UniqueName)
							End If
						End If
					Next hierarchy
				Case DisplayModeEnum.dmPivot_manual
					' from the query table parser
					If Me.mvarTableColumnParser Is Nothing OrElse Me.mvarTableColumnParser.Hierarchies Is Nothing OrElse Me.mvarTableColumnParser.Hierarchies.Count <= 0 Then Exit Select
					For Each PHier As QueryTableParserHeirarchy In Me.mvarTableColumnParser.Hierarchies
						If MyIncludeMeasureHirarchy Then
							MyColumnHeirarchies.Add(PHier.HiearchyUniqueName)
						Else
							If Not PHier.Heirarchy.IsMeasureHierarchy Then
								MyColumnHeirarchies.Add(PHier.HiearchyUniqueName)
							End If
						End If
					Next
			End Select
			' fall back to the query result columns if nothing was found above
			If MyColumnHeirarchies.Count = 0 Then
				' The fallback tests MyColumnHeirarchies itself, so a caller's list that already
				' holds entries suppresses it even when nothing was added above. Without
				' MyIncludeMeasureHirarchy, measures are left out by the name "[Measures]".
				If Not Me.CPColumnQueryHierarchies Is Nothing AndAlso Me.CPColumnQueryHierarchies.Count > 0 Then
					' put the dimensions here
					For Each chier As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In Me.CPColumnQueryHierarchies
						If MyIncludeMeasureHirarchy Then
							MyColumnHeirarchies.Add(chier.UniqueName)
						Else
							If chier.UniqueName <> "[Measures]" Then
								MyColumnHeirarchies.Add(chier.UniqueName)
							End If
						End If
					Next
				End If
			End If
		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' Fills both lists in one call, columns first. It uses the same sources as
	''' ExtractColumnDimensions and ExtractRowDimensions, but has no fallback and no result-set
	''' case. A missing column source does not stop the rows from being read, because only the row
	''' part leaves the Select early.
	''' </summary>
	Public Overridable Sub ExtractDimensions(ByRef MyRowHeirarchies As CPStrings, ByRef MyColumnHeirarchies As CPStrings, _
											  Optional ByVal MyIncludeMeasureHirarchy As Boolean = False)
		If MyRowHeirarchies Is Nothing Then MyRowHeirarchies = New CPStrings
		If MyColumnHeirarchies Is Nothing Then MyColumnHeirarchies = New CPStrings
		Try
			' is the extraction based on what is stored from query results?
			Select Case mvarDisplayMode
				Case DisplayModeEnum.dmPivot_AxisSet, DisplayModeEnum.dmPivot_AxisAttributeSet
					' dimensions from cols.
					If Not Me.CPColumnQueryHierarchies Is Nothing AndAlso Me.CPColumnQueryHierarchies.Count > 0 Then
						For Each CHier As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In Me.CPColumnQueryHierarchies
							If MyIncludeMeasureHirarchy Then
								MyColumnHeirarchies.Add(CHier.UniqueName)
							Else
								If Not CHier.IsMeasureHierarchy Then
									MyColumnHeirarchies.Add(CHier.UniqueName)
								End If
							End If
						Next
					End If
					If Me.CPRowQueryHierarchies Is Nothing OrElse Me.CPRowQueryHierarchies.Count <= 0 Then Exit Select
					For Each rHier As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In Me.CPRowQueryHierarchies
						If MyIncludeMeasureHirarchy Then
							MyRowHeirarchies.Add(rHier.UniqueName)
						Else
							If Not rHier.IsMeasureHierarchy Then
								MyRowHeirarchies.Add(rHier.UniqueName)
							End If
						End If
					Next
				Case DisplayModeEnum.dmPivot_manual
					' dimensions from cols.
					If Not Me.mvarTableColumnParser Is Nothing AndAlso Not Me.mvarTableColumnParser.Hierarchies Is Nothing AndAlso Me.mvarTableColumnParser.Hierarchies.Count > 0 Then
						For Each PHier As QueryTableParserHeirarchy In Me.mvarTableColumnParser.Hierarchies
							If MyIncludeMeasureHirarchy Then
								MyColumnHeirarchies.Add(PHier.HiearchyUniqueName)
							Else
								If Not PHier.Heirarchy.IsMeasureHierarchy Then
									MyColumnHeirarchies.Add(PHier.HiearchyUniqueName)
								End If
							End If
						Next
					End If
					If Me.mvarTableRowParser Is Nothing OrElse Me.mvarTableRowParser.Hierarchies Is Nothing OrElse Me.mvarTableRowParser.Hierarchies.Count <= 0 Then Exit Select
					For Each PHier As QueryTableParserHeirarchy In Me.mvarTableRowParser.Hierarchies
						If MyIncludeMeasureHirarchy Then
							MyRowHeirarchies.Add(PHier.HiearchyUniqueName)
						Else
							If Not PHier.Heirarchy.IsMeasureHierarchy Then
								MyRowHeirarchies.Add(PHier.HiearchyUniqueName)
							End If
						End If
					Next
			End Select
		Catch ex As Exception
			' Unlike the other extract methods, failures reach the caller. Throw without an
			' argument keeps the original stack trace, and either list may already hold names
			' added before the failure.
			Throw
		End Try
	End Sub

#End Region

End Class
