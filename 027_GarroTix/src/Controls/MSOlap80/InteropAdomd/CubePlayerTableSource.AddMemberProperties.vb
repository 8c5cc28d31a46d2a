' Builds and runs MDX queries that add member properties to the cube player's result grid.
' AddMemberProperties takes a list of measures and turns it into an MDX set, which can be nested
' CrossJoins with the default members of the other hierarchies on the measures' axis.
' QueryTableResult then splices that set into the current query through a Union; when no measures
' are specified, it builds an added-dimension query instead. AddMemberProperties_26 rewrites the
' dimension-properties list of one axis, replacing the entries of a given hierarchy with a
' supplied string, and asks QueryTableResult for the rewritten query. Both paths end the same way:
' the MDX is optimized, a new QueryHistory of drill type Element_Property is stored in
' mvarQueryInternalBase, and ExecuteInternalQuery runs it.
Imports GarroTix.Common.Enumerations
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
	Inherits CubePlayerBaseSource
	Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "Query Grid Set"
	''' <summary>
	''' Returns without running anything when the list is Nothing or empty, when a user-defined
	''' filter exists on the first query measure, or when no MDX could be built. Items are cast to
	''' Measure while the set is built, so the list must hold Measure objects. In the later pass
	''' only items whose runtime type is exactly Measure are used.
	''' </summary>
	Protected Overridable Sub AddMemberProperties(ByRef MyArrayList As System.Collections.ArrayList)
		If MyArrayList Is Nothing Then Return
		If MyArrayList.Count <= 0 Then Return
		' A user-defined filter keyed by the first query measure's name blocks the whole
		' operation. QueryMeasures(0) is read here, so at least one query measure must exist
		' whenever MeasureInFilter is set.
		If QueryTableResult.MeasureInFilter AndAlso _
			QueryTableResult.QueryTableFilters IsNot Nothing AndAlso _
			QueryTableResult.QueryTableFilters.Count > 0 Then
			Dim MyMeasureFilter As QueryTableFilter = QueryTableResult.QueryTableFilters.Item(QueryTableResult.QueryMeasures(0).MeasureName)
			If Not (MyMeasureFilter Is Nothing) AndAlso MyMeasureFilter.IsUserDefined Then
				Return
			End If
		End If
		' Starts at 0, and only the row case below assigns y_Row. The column case and the
		' no-measure branch therefore pass this initial value on.
		Dim MyTableAxisIndex As QueryContext.TableAxisIndexEnum = 0
		Dim mySelStr, WithClause, mdxToReturn, MeasureStr, DefaultMembers, MeasureNames As String
		MeasureNames = ""
		WithClause = ""
		mdxToReturn = ""
		MeasureStr = ""
		DefaultMembers = ""
		Dim MeasureArray, myMeasureUniqueNames As String
		myMeasureUniqueNames = ""
		MeasureArray = ""
		If Not QueryTableResult.MeasureNotSpecified Then
			' Position 0 builds the set for the column axis from CPColumnQueryHierarchies, and
			' position 1 builds it for rows from CPRowQueryHierarchies.
			Select Case QueryTableResult.MeasuresAxisPosition
				Case 0
					If QueryTableResult.QueryAxisObjects.Count > 0 Then
						' Joins the unique names with commas, each one prefixed by a line break;
						' for example, [A] and [B] give CRLF[A] followed by CRLF,[B].
						For imem As Integer = 0 To MyArrayList.Count - 1
							If imem = 0 Then
								myMeasureUniqueNames += vbCrLf & CType(MyArrayList(imem), Measure).UniqueName
							Else
								myMeasureUniqueNames += vbCrLf & "," & CType(MyArrayList(imem), Measure).UniqueName
							End If
						Next
						Dim MeasureHIerarchyCount As Integer = QueryTableResult.CPColumnQueryHierarchies.Count
						' With a single hierarchy on the axis, the set is the collected measures
						' followed by every query measure name, all wrapped in braces.
						If MeasureHIerarchyCount = 1 Then
							Dim InCrossJoin As Boolean = False
							DefaultMembers = myMeasureUniqueNames
							InCrossJoin = False
							' Set to True whenever any unique name was collected.
							If DefaultMembers <> "" Then
								InCrossJoin = True
							End If
							Dim myMeasure As QueryMeasure
							For Each myMeasure In QueryTableResult.QueryMeasures
								DefaultMembers += vbCrLf & "," & myMeasure.MeasureName
							Next
							' The first character of the leading separator is stripped only when
							' no unique name was collected.
							If InCrossJoin = False Then
								DefaultMembers = DefaultMembers.Substring(1, DefaultMembers.Length - 1)
							End If
							DefaultMembers = "{" & vbCrLf & DefaultMembers & vbCrLf & "}"
						ElseIf MeasureHIerarchyCount = 2 Then
							myMeasureUniqueNames = "{" & vbCrLf & myMeasureUniqueNames & vbCrLf & "}"
							DefaultMembers = "CrossJoin(" & vbCrLf
							Dim thisHierarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = QueryTableResult.CPColumnQueryHierarchies(0)
							If thisHierarchy.IsMeasureHierarchy Then
								DefaultMembers += myMeasureUniqueNames & vbCrLf & "," & QueryTableResult.CPColumnQueryHierarchies(1).DefaultMember
							Else
								DefaultMembers += QueryTableResult.CPColumnQueryHierarchies(0).DefaultMember & vbCrLf & "," & myMeasureUniqueNames
							End If
							DefaultMembers += ")"
						ElseIf MeasureHIerarchyCount > 2 Then
							myMeasureUniqueNames = "{" & vbCrLf & myMeasureUniqueNames & vbCrLf & "}"
							For ii As Integer = 0 To MeasureHIerarchyCount - 2
								DefaultMembers += "CrossJoin(" & vbCrLf
								Dim thisHierarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = QueryTableResult.CPColumnQueryHierarchies(ii)
								If thisHierarchy.IsMeasureHierarchy Then
									DefaultMembers += myMeasureUniqueNames & vbCrLf & ","
								Else
									DefaultMembers += thisHierarchy.DefaultMember & vbCrLf & ","
								End If
							Next
							With QueryTableResult.CPColumnQueryHierarchies(MeasureHIerarchyCount - 1)
								If .IsMeasureHierarchy Then
									DefaultMembers += myMeasureUniqueNames & vbCrLf
								Else
									DefaultMembers += .DefaultMember & vbCrLf
								End If
							End With
							For i As Integer = 0 To MeasureHIerarchyCount - 2
								DefaultMembers += vbCrLf & ")"
							Next
						End If
					End If
				' Same construction for rows, but it needs at least two axis objects and joins the
				' unique names without line breaks.
				Case 1
					If QueryTableResult.QueryAxisObjects.Count > 1 Then
						For imem As Integer = 0 To MyArrayList.Count - 1
							If imem = 0 Then
								myMeasureUniqueNames += CType(MyArrayList(imem), Measure).UniqueName
							Else
								myMeasureUniqueNames += "," & CType(MyArrayList(imem), Measure).UniqueName
							End If
						Next
						Dim MeasureHIerarchyCount As Integer = QueryTableResult.CPRowQueryHierarchies.Count
						If MeasureHIerarchyCount = 1 Then
							Dim InCrossJoin As Boolean = False
							DefaultMembers = myMeasureUniqueNames
							InCrossJoin = False
							If DefaultMembers <> "" Then
								InCrossJoin = True
							End If
							Dim myMeasure As QueryMeasure
							For Each myMeasure In QueryTableResult.QueryMeasures
								DefaultMembers += vbCrLf & "," & myMeasure.MeasureName
							Next
							If InCrossJoin = False Then
								DefaultMembers = DefaultMembers.Substring(1, DefaultMembers.Length - 1)
							End If
							DefaultMembers = "{" & vbCrLf & DefaultMembers & vbCrLf & "}"
						ElseIf MeasureHIerarchyCount = 2 Then
							myMeasureUniqueNames = "{" & vbCrLf & myMeasureUniqueNames & vbCrLf & "}"
							DefaultMembers = "CrossJoin(" & vbCrLf
							Dim thisHierarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = QueryTableResult.CPRowQueryHierarchies(0)
							If thisHierarchy.IsMeasureHierarchy Then
								DefaultMembers += myMeasureUniqueNames & vbCrLf & "," & QueryTableResult.CPRowQueryHierarchies(1).DefaultMember
							Else
								DefaultMembers += QueryTableResult.CPRowQueryHierarchies(0).DefaultMember & vbCrLf & "," & myMeasureUniqueNames
							End If
							DefaultMembers += ")"
						ElseIf MeasureHIerarchyCount > 2 Then
							myMeasureUniqueNames = "{" & vbCrLf & myMeasureUniqueNames & vbCrLf & "}"
							For ii As Integer = 0 To MeasureHIerarchyCount - 2
								DefaultMembers += "CrossJoin(" & vbCrLf
								Dim thisHierarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = QueryTableResult.CPRowQueryHierarchies(ii)
								If thisHierarchy.IsMeasureHierarchy Then
									DefaultMembers += myMeasureUniqueNames & vbCrLf & ","
								Else
									DefaultMembers += thisHierarchy.DefaultMember & vbCrLf & ","
								End If
							Next
							With QueryTableResult.CPRowQueryHierarchies(MeasureHIerarchyCount - 1)
								If .IsMeasureHierarchy Then
									DefaultMembers += myMeasureUniqueNames & vbCrLf
								Else
									DefaultMembers += .DefaultMember & vbCrLf
								End If
							End With
							For i As Integer = 0 To MeasureHIerarchyCount - 2
								DefaultMembers += vbCrLf & ")"
							Next
						End If
					End If
					' Assigned outside the inner If, so the row axis is chosen even when
					' DefaultMembers stays empty.
					MyTableAxisIndex = QueryContext.TableAxisIndexEnum.y_Row
			End Select
			' Returns here when the axis had too few axis objects, its hierarchy count was 0, or
			' the position matched neither case.
			If String.IsNullOrEmpty(DefaultMembers) Then Return
			Dim MyMeasure4MemberProperty As Object
			' GetType Is compares exact runtime types, so subclasses of Measure are skipped. Names
			' are joined with ",|" and WITH member expressions with "|", so two measures with
			' expressions X and Y give X|Y.
			For Each MyMeasure4MemberProperty In MyArrayList
				If MyMeasure4MemberProperty.GetType() Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) Then
					If Not String.IsNullOrEmpty(MeasureNames) Then MeasureNames = MeasureNames & ",|"
					MeasureNames = MeasureNames & CType(MyMeasure4MemberProperty, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).UniqueName
					If Not String.IsNullOrEmpty(WithClause) Then WithClause = WithClause & "|"
					WithClause = WithClause & CType(MyMeasure4MemberProperty, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).WithMemberExpression
				End If
			Next

			Dim additionDefaultMember As String = ""
			Select Case MyTableAxisIndex
				Case QueryContext.TableAxisIndexEnum.x_Column
					Dim thisArray As New CPStrings
					QueryTableResult.ExtractColumnDimensions(thisArray, True)
					' The measure set is unioned with the axis's existing set without dimension
					' properties (axis object 0 for columns, 1 for rows). GetInsertUnionMDX then
					' splices that union into the query, together with the extracted column
					' dimensions.
					additionDefaultMember = "Union" & vbCrLf & "(" & vbCrLf & DefaultMembers & vbCrLf & ",{" & vbCrLf & QueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString & "}" & vbCrLf & ")"
					mdxToReturn = QueryTableResult.GetInsertUnionMDX(mvarCurrentCube.MeasureHeirarchy, thisArray, additionDefaultMember, WithClause, QueryContext.TableAxisIndexEnum.x_Column, True, True)
				Case QueryContext.TableAxisIndexEnum.y_Row
					Dim thisArray As New CPStrings
					QueryTableResult.ExtractRowDimensions(thisArray, True)
					additionDefaultMember = "Union" & vbCrLf & "(" & vbCrLf & DefaultMembers & vbCrLf & ",{" & vbCrLf & QueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString & "}" & vbCrLf & ")"
					mdxToReturn = QueryTableResult.GetInsertUnionMDX(mvarCurrentCube.MeasureHeirarchy, thisArray, additionDefaultMember, WithClause, QueryContext.TableAxisIndexEnum.y_Row, True, True)
			End Select
		Else
			' Passed as the last argument of GetAddDimensionMdx.
			Dim CreateCubeString As Integer = 1

			Dim MyMeasure As Object
			For Each MyMeasure In MyArrayList
				If MyMeasure.GetType() Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) Then
					If Not String.IsNullOrEmpty(MeasureNames) Then MeasureNames = MeasureNames & ",|"
					MeasureNames = MeasureNames & CType(MyMeasure, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).UniqueName
					If Not String.IsNullOrEmpty(WithClause) Then WithClause = WithClause & "|"
					WithClause = WithClause & CType(MyMeasure, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).WithMemberExpression
				End If
			Next

			' No Measure items in the list means there is nothing to add.
			If String.IsNullOrEmpty(MeasureNames) Then Return
			mdxToReturn = QueryTableResult.GetAddDimensionMdx(mvarCurrentCube.MeasureHeirarchy, MeasureNames, WithClause, MyTableAxisIndex, False, CreateCubeString)
		End If
		If String.IsNullOrEmpty(mdxToReturn) Then Return

		' After optimization, a fresh QueryHistory replaces mvarQueryInternalBase before
		' execution, so the executed query carries the member-properties labels.
		mdxToReturn = QueryContext.CommonRoutines.OptimizeMdxCommand(mdxToReturn)
		mvarQueryInternalBase = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.Element_Property)
		mvarQueryInternalBase.ShortName = "Member Properties"
		mvarQueryInternalBase.ItemUniqueName = "[Member Properties]"
		mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0006_MEMBER_PROPERTIES
		ExecuteInternalQuery(mdxToReturn, QueryTableResult.IsExceptionDefined)
	End Sub

	''' <summary>
	''' Rebuilds the dimension-properties list of axis MyAxis ("0" for columns, "1" for rows). Every
	''' existing property not starting with Hhname is kept and MP26 is appended, all joined by "||".
	''' The same user-defined measure-filter check as in AddMemberProperties runs first.
	''' </summary>
	Private Sub AddMemberProperties_26(ByRef MyArrayList As System.Collections.ArrayList, ByVal MP26 As String, ByVal Hhname As String, ByVal MyAxis As String)

		If QueryTableResult.MeasureInFilter AndAlso _
			QueryTableResult.QueryTableFilters IsNot Nothing AndAlso _
			QueryTableResult.QueryTableFilters.Count > 0 Then
			Dim MyMeasureFilter As QueryTableFilter = QueryTableResult.QueryTableFilters.Item(QueryTableResult.QueryMeasures(0).MeasureName)
			If Not (MyMeasureFilter Is Nothing) AndAlso MyMeasureFilter.IsUserDefined Then
				Return
			End If
		End If
		Dim MyTableAxisIndex As QueryContext.TableAxisIndexEnum = 0
		Dim mySelStr, WithClause, mdxToReturn, MeasureStr, DefaultMembers, MeasureNames As String
		MeasureNames = ""
		WithClause = ""
		mdxToReturn = ""
		MeasureStr = ""
		DefaultMembers = ""
		Dim MeasureArray, myMeasureUniqueNames As String
		myMeasureUniqueNames = ""
		MeasureArray = ""

		' Any other MyAxis value leaves the axis index at 0 and DefaultMembers empty.
		Select Case MyAxis
			Case "1"
				If QueryTableResult.QueryAxisObjects.Count > 0 Then
					Dim MeasureHIerarchyCount As Integer = QueryTableResult.CPColumnQueryHierarchies.Count
					Dim ddd As String = ""
					If Not QueryTableResult.QueryAxisObjects(1) Is Nothing Then
						If Not QueryTableResult.QueryAxisObjects(1).DimensionProperties Is Nothing Then
							If QueryTableResult.QueryAxisObjects(1).DimensionProperties.Count > 0 Then
								For Each s As String In QueryTableResult.QueryAxisObjects(1).DimensionProperties
									' Properties of hierarchy Hhname are dropped so that MP26 can
									' replace them. For example, properties [A].[x] and [B].[y]
									' with Hhname [A] and MP26 [A].[z] give [B].[y]||[A].[z]. An
									' empty Hhname matches every string under String.StartsWith,
									' so all existing properties would be dropped.
									If s.StartsWith(Hhname) Then
									Else
										If ddd = "" Then
											ddd += s
										Else
											ddd += "||" & s
										End If
									End If
								Next
							End If
							' If nothing was kept, the list is MP26 alone; an empty MP26 is never
							' appended.
							If ddd = "" Then
								ddd += MP26
							Else
								If MP26 <> "" Then
									ddd += "||" & MP26
								End If
							End If
							DefaultMembers = ddd
						End If
					End If
					' Assigned even when the axis object or its property list is Nothing, in which
					' case an empty list is passed on.
					MyTableAxisIndex = QueryContext.TableAxisIndexEnum.y_Row
				End If
			Case "0"
				If QueryTableResult.QueryAxisObjects.Count > 0 Then
					Dim MeasureHIerarchyCount As Integer = QueryTableResult.CPColumnQueryHierarchies.Count
					Dim ddd As String = ""
					If Not QueryTableResult.QueryAxisObjects(0) Is Nothing Then
						If Not QueryTableResult.QueryAxisObjects(0).DimensionProperties Is Nothing Then
							If QueryTableResult.QueryAxisObjects(0).DimensionProperties.Count > 0 Then
								For Each s As String In QueryTableResult.QueryAxisObjects(0).DimensionProperties
									If s.StartsWith(Hhname) Then
									Else
										If ddd = "" Then
											ddd += s
										Else
											ddd += "||" & s
										End If
									End If
								Next
							End If

							If ddd = "" Then
								ddd += MP26
							Else
								If MP26 <> "" Then
									ddd += "||" & MP26
								End If
							End If
							DefaultMembers = ddd
						End If
					End If
					MyTableAxisIndex = QueryContext.TableAxisIndexEnum.x_Column
				End If

		End Select
		' The existing query's WITH clause is reused here, rather than rebuilt from measure
		' expressions as AddMemberProperties does.
		WithClause = QueryTableResult.WithClause
		Dim additionalDimProps As String = ""
		Select Case MyTableAxisIndex
			Case QueryContext.TableAxisIndexEnum.x_Column
				Dim thisArray As New CPStrings
				QueryTableResult.ExtractColumnDimensions(thisArray, True)
				additionalDimProps = DefaultMembers
				' GetInsertAddMemberProperties receives the rebuilt list and the extracted column
				' dimensions; the row case below does the same with the row dimensions.
				mdxToReturn = QueryTableResult.GetInsertAddMemberProperties(mvarCurrentCube.MeasureHeirarchy, thisArray, additionalDimProps, WithClause, QueryContext.TableAxisIndexEnum.x_Column, True, True)
			Case QueryContext.TableAxisIndexEnum.y_Row
				Dim thisArray As New CPStrings
				QueryTableResult.ExtractRowDimensions(thisArray, True)
				additionalDimProps = DefaultMembers
				mdxToReturn = QueryTableResult.GetInsertAddMemberProperties(mvarCurrentCube.MeasureHeirarchy, thisArray, additionalDimProps, WithClause, QueryContext.TableAxisIndexEnum.y_Row, True, True)
		End Select
		' An empty result runs nothing. Otherwise the query is optimized, labelled and executed
		' exactly as in AddMemberProperties.
		If String.IsNullOrEmpty(mdxToReturn) Then
		Else

			mdxToReturn = QueryContext.CommonRoutines.OptimizeMdxCommand(mdxToReturn)
			mvarQueryInternalBase = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.Element_Property)
			mvarQueryInternalBase.ShortName = "Member Properties"
			mvarQueryInternalBase.ItemUniqueName = "[Member Properties]"
			mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0006_MEMBER_PROPERTIES
			ExecuteInternalQuery(mdxToReturn, QueryTableResult.IsExceptionDefined)
		End If
	End Sub
#End Region
End Class
End Namespace
