' Recovers, for a cell of a FlexGrid result, the header objects stored as user data in its fixed
' rows (column headers, rows 0 to Rows.Fixed-1) and in its leading columns (row headers, columns 0
' to mvarFixedColumnCount-1), and draws KPI status or trend images into cells. The "Full" lookups
' read QueryTableParserMember objects and tell measures apart by the level name
' "[Measures].[MeasuresLevel]". The "Fast" lookups read AdomdClient Member objects and classify
' them by asking mvarSelectedCube for their level. Column headers are always read before row
' headers. The measure hierarchy name is cached lazily in mvarMeasuresHUn.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdConstants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryParsing
Imports System.Windows.Forms

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
	Partial Public Class QueryTableResult
		Inherits QueryResult
		Implements ITableResult

#Region "Public: Set Structure"

		''' <summary>
		''' Select Case True tests status before trend, so a measure flagged as both is drawn as
		''' status. An image index of -1 means no image, and the raw cell value is shown instead.
		''' mystyle is passed ByVal but CellStyle is a class, so setting ImageAlign changes the
		''' style object the caller holds.
		''' </summary>
		Private Sub SetKPI(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByRef myQueryMeasure As QueryMeasure, ByRef mycell As Microsoft.AnalysisServices.AdomdClient.Cell, ByRef MyImageList32KPI As ImageList, ByVal mystyle As C1.Win.C1FlexGrid.CellStyle, myGridColumn As Integer, myGridRow As Integer)
			Dim mypicture As Integer
			Dim mypictureText As Integer
			Try
				Select Case True
					Case (myQueryMeasure.IsKPIStatus = True)
						mypicture = GetStatusIndex32(myQueryMeasure.KPI, CInt(mycell.Value))
						If Not mypicture = -1 Then
							' Text is blanked so that only the image shows in the cell.
							ThisGrid(myGridRow, myGridColumn) = ""
							ThisGrid.SetCellImage(myGridRow, myGridColumn, MyImageList32KPI.Images(mypicture))
							mystyle.ImageAlign = ImageAlignEnum.LeftCenter
						Else
							ThisGrid(myGridRow, myGridColumn) = mycell.Value
						End If
					Case (myQueryMeasure.IsKPITrend = True)
						mypictureText = GetTrendIndex32(myQueryMeasure.KPI, CInt(mycell.Value))
						If Not mypictureText = -1 Then
							ThisGrid(myGridRow, myGridColumn) = ""
							ThisGrid.SetCellImage(myGridRow, myGridColumn, MyImageList32KPI.Images(mypictureText))
							mystyle.ImageAlign = ImageAlignEnum.LeftCenter
						Else
							ThisGrid(myGridRow, myGridColumn) = mycell.Value
						End If
					Case Else
						ThisGrid(myGridRow, myGridColumn) = mycell.Value

				End Select
			Catch ex As Exception
				' A failed conversion or image lookup is passed to Utility.E and not rethrown, so
				' the cell keeps whatever was written before the failure.
				GarroTix.Orion.Utility.E(ex)

			End Try
		End Sub

		''' <summary>
		''' Adds to the running display time, while DisplayTime_SetValue below overwrites it.
		''' </summary>
		Public Sub DisplayTime_AddValue(ByVal QueryDisplayTime As Double) Implements ITableResult.DisplayTime_AddValue
			mvarQueryDisplayTime += QueryDisplayTime
		End Sub

		Public Sub DisplayTime_SetValue(ByVal QueryDisplayTime As Double) Implements ITableResult.DisplayTime_SetValue
			mvarQueryDisplayTime = QueryDisplayTime
		End Sub

		''' <summary>
		''' Joins the UniqueName of every Member or QueryTableParserMember found in the column's
		''' fixed rows, top to bottom, with "||". For example, headers [H1].[a] and [H2].[b] give
		''' "[H1].[a]||[H2].[b]".
		''' </summary>
		Public Function GetFastMembersSubTotals(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, Optional ByRef MyMeasureElements As QueryAdomdCellMembers = Nothing) As String Implements ITableResult.GetFastMembersSubTotals

			Dim mystring As String = ""

			Dim myCMember As Microsoft.AnalysisServices.AdomdClient.Member
			Dim myCell As New QueryAdomdCellMembers
			Dim myCellTM As New QueryTableParserMembers
			Dim myTM As QueryTableParserMember
			Try

				With MyGridControl
					If .Rows.Fixed > 0 Then
						For i As Integer = 0 To .Rows.Fixed - 1
							If Not .GetUserData(i, MyColumn) Is Nothing AndAlso .GetUserData(i, MyColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then

								myCMember = .GetUserData(i, MyColumn)
								mystring = mystring & myCMember.UniqueName & "||"

							ElseIf Not .GetUserData(i, MyColumn) Is Nothing AndAlso .GetUserData(i, MyColumn).GetType Is GetType(QueryTableParserMember) Then

								myTM = .GetUserData(i, MyColumn)
								mystring = mystring & myTM.UniqueName & "||"

							End If

						Next

						' Drops the trailing "||". When no header object was found the string is
						' empty, Substring throws, and the empty Catch makes the method return ""
						' at 94.
						mystring = mystring.Substring(0, mystring.Length - 2)

						Return mystring
					End If
				End With

			Catch ex As Exception

			End Try

			Return mystring
		End Function

		''' <summary>
		''' Column headers are gathered first, then row headers. A non-measure member is kept only
		''' when its hierarchy differs from the last kept one, so for the sequence H1 year, H1
		''' month, H2 city only year and city survive. A later H1 member after H2 would be kept
		''' again. tmpHierarchy is not reset between the two loops.
		''' </summary>
		Public Function GetFullMembers(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, Optional ByRef MyMeasureElements As QueryTableParserMembers = Nothing) As QueryTableParserMembers Implements ITableResult.GetFullMembers

			Dim mystring As String = ""
			Dim myTM As QueryTableParserMember
			Dim tmpHierarchy As String = ""
			Dim myCellTM As New QueryTableParserMembers

			Try
				With MyGridControl
					'Come dal Pivot Return Result
					If .Rows.Fixed > 0 Then
						For i As Integer = 0 To .Rows.Fixed - 1
							If Not .GetUserData(i, MyColumn) Is Nothing AndAlso .GetUserData(i, MyColumn).GetType Is GetType(QueryTableParserMember) Then

								myTM = .GetUserData(i, MyColumn)

								' ToUpper on both sides makes the measures-level test
								' case-insensitive.
								If Not myTM.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then

									If tmpHierarchy <> myTM.HierarchyUniqueName Then
										tmpHierarchy = myTM.HierarchyUniqueName
										myCellTM.Add(myTM)
									End If
								Else

									' The measure collection is created on demand, and because the
									' parameter is ByRef the caller receives the new instance.
									If MyMeasureElements Is Nothing Then MyMeasureElements = New QueryTableParserMembers
									MyMeasureElements.Add(myTM)

								End If

							End If
						Next

					End If

					' The row-header span comes from mvarFixedColumnCount, not from the grid's own
					' fixed column count.
					If mvarFixedColumnCount > 0 Then
						For i As Integer = 0 To mvarFixedColumnCount - 1
							If Not .GetUserData(MyRow, i) Is Nothing AndAlso .GetUserData(MyRow, i).GetType Is GetType(QueryTableParserMember) Then

								myTM = .GetUserData(MyRow, i)

								If Not myTM.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then

									If tmpHierarchy <> myTM.HierarchyUniqueName Then
										tmpHierarchy = myTM.HierarchyUniqueName
										myCellTM.Add(myTM)
									End If
								Else

									If MyMeasureElements Is Nothing Then MyMeasureElements = New QueryTableParserMembers
									MyMeasureElements.Add(myTM)

								End If

							End If

						Next
					End If

				End With

			Catch ex As Exception

			End Try

			Return myCellTM
		End Function

		''' <summary>
		''' Column-only variant of GetFullMembers. Measure members are skipped instead of being
		''' collected, and the same consecutive-hierarchy rule applies.
		''' </summary>
		Public Function GetFullMembersCol(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyColumn As Integer) As QueryTableParserMembers Implements ITableResult.GetFullMembersCol

			Dim mystring As String = ""
			Dim myTM As QueryTableParserMember
			Dim tmpHierarchy As String = ""
			Dim myCellTM As New QueryTableParserMembers

			Try
				With MyGridControl
					'Come dal Pivot Return Result
					If .Rows.Fixed > 0 Then
						For i As Integer = 0 To .Rows.Fixed - 1
							If Not .GetUserData(i, MyColumn) Is Nothing AndAlso .GetUserData(i, MyColumn).GetType Is GetType(QueryTableParserMember) Then

								myTM = .GetUserData(i, MyColumn)

								If Not myTM.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then

									If tmpHierarchy <> myTM.HierarchyUniqueName Then
										tmpHierarchy = myTM.HierarchyUniqueName
										myCellTM.Add(myTM)
									End If
								End If

							End If
						Next

					End If

				End With

			Catch ex As Exception

			End Try

			Return myCellTM
		End Function

		''' <summary>
		''' Row-only variant that scans the first mvarFixedColumnCount columns of MyRow and skips
		''' measure members.
		''' </summary>
		Public Function GetFullMembersRow(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer) As QueryTableParserMembers Implements ITableResult.GetFullMembersRow

			Dim mystring As String = ""
			Dim myTM As QueryTableParserMember
			Dim tmpHierarchy As String = ""
			Dim myCellTM As New QueryTableParserMembers

			Try
				With MyGridControl
					If mvarFixedColumnCount > 0 Then
						For i As Integer = 0 To mvarFixedColumnCount - 1
							If Not .GetUserData(MyRow, i) Is Nothing AndAlso .GetUserData(MyRow, i).GetType Is GetType(QueryTableParserMember) Then

								myTM = .GetUserData(MyRow, i)

								If Not myTM.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then

									If tmpHierarchy <> myTM.HierarchyUniqueName Then
										tmpHierarchy = myTM.HierarchyUniqueName
										myCellTM.Add(myTM)
									End If
								End If

							End If

						Next
					End If

				End With

			Catch ex As Exception

			End Try

			Return myCellTM
		End Function

		''' <summary>
		''' Walks the fixed rows bottom-up, so the innermost header of each hierarchy wins. For
		''' example, rows [H1].[y], [H1].[y].[q], [H2].[c] give "[H2].[c]||[H1].[y].[q]". Measure
		''' members are not filtered out here.
		''' </summary>
		Public Function GetFullMembersSubTotals(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, Optional ByRef MyMeasureElements As QueryAdomdCellMembers = Nothing) As String Implements ITableResult.GetFullMembersSubTotals

			Dim mystring As String = ""
			Dim myTM As QueryTableParserMember
			Dim tmpHierarchy As String = ""
			Dim myCellTM As New QueryTableParserMembers

			Try
				With MyGridControl
					'Come dal Pivot Return Result
					If .Rows.Fixed > 0 Then
						For i As Integer = .Rows.Fixed - 1 To 0 Step -1
							If Not .GetUserData(i, MyColumn) Is Nothing AndAlso .GetUserData(i, MyColumn).GetType Is GetType(QueryTableParserMember) Then

								myTM = .GetUserData(i, MyColumn)

								If tmpHierarchy <> myTM.HierarchyUniqueName Then
									mystring = mystring & myTM.UniqueName & "||"
									tmpHierarchy = myTM.HierarchyUniqueName
								End If

							End If
						Next

						' Same trimming as above. An empty result makes Substring throw, and the
						' method then returns "".
						mystring = mystring.Substring(0, mystring.Length - 2)

						Return mystring
					End If
				End With

			Catch ex As Exception

			End Try

			'Return the received string with member tags.
			Return mystring
		End Function

#Region "MEMBER TAGGING (Fast)"

		''' <summary>
		''' In SetGridStyle mode one extra leading column is scanned for row headers. That extra
		''' column is only reached when mvarFixedColumnCount is above zero, because the guard at 315
		''' tests the unadjusted count.
		''' </summary>
		Public Function GetFastDrillDownElements(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, Optional ByRef MyMeasureElements As QueryAdomdCellMembers = Nothing) As QueryAdomdCellMembers
			Dim myrealFixedColumnCount As Integer = mvarFixedColumnCount
			If ResultsMode = GridResultsModeEnum.SetGridStyle Then
				myrealFixedColumnCount += 1
			End If

			Dim myCMember As Microsoft.AnalysisServices.AdomdClient.Member
			Dim myCell As New QueryAdomdCellMembers
			Try

				With MyGridControl
					If .Rows.Fixed > 0 Then
						For i As Integer = 0 To .Rows.Fixed - 1
							If Not .GetUserData(i, MyColumn) Is Nothing AndAlso .GetUserData(i, MyColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then

								myCMember = .GetUserData(i, MyColumn)

								' mvarSelectedCube must be set. Otherwise the
								' NullReferenceException is swallowed and only the members
								' gathered so far are returned.
								Dim mylevel As Server.Level = mvarSelectedCube.GetLevelFromString(myCMember.LevelName)
								' An unknown level stops the whole column-header scan, while the
								' row-header loop below only skips that member.
								If mylevel Is Nothing Then Exit For

								If Not mylevel.Heirarchy.IsMeasureHierarchy Then

									myCell.Add(myCMember)

								Else

									If MyMeasureElements Is Nothing Then MyMeasureElements = New QueryAdomdCellMembers
									MyMeasureElements.Add(myCMember)

								End If

							End If

						Next
					End If

					If mvarFixedColumnCount > 0 Then
						For i As Integer = 0 To myrealFixedColumnCount - 1
							If Not .GetUserData(MyRow, i) Is Nothing AndAlso .GetUserData(MyRow, i).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then

								myCMember = .GetUserData(MyRow, i)

								Dim mylevel As Server.Level = mvarSelectedCube.GetLevelFromString(myCMember.LevelName)
								If mylevel Is Nothing Then Continue For

								If Not mylevel.Heirarchy.IsMeasureHierarchy Then

									myCell.Add(myCMember)

								Else

									If MyMeasureElements Is Nothing Then MyMeasureElements = New QueryAdomdCellMembers
									MyMeasureElements.Add(myCMember)

								End If

							End If

						Next
					End If

				End With

			Catch ex As Exception

			End Try

			Return myCell
		End Function

		''' <summary>
		''' Column-only drill-down lookup. Measure members and members whose level the cube cannot
		''' resolve are left out.
		''' </summary>
		Public Function GetFastDrillDownColumnElements(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyColumn As Integer) As QueryAdomdCellMembers
			Dim myCMember As Microsoft.AnalysisServices.AdomdClient.Member
			Dim myCell As New QueryAdomdCellMembers
			Try

				With MyGridControl
					If .Rows.Fixed > 0 Then
						'Come dal Pivot Return Result
						For i As Integer = 0 To .Rows.Fixed - 1
							If Not .GetUserData(i, MyColumn) Is Nothing AndAlso .GetUserData(i, MyColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then

								myCMember = .GetUserData(i, MyColumn)

								Dim mylevel As Server.Level = mvarSelectedCube.GetLevelFromString(myCMember.LevelName)
								If mylevel Is Nothing Then Continue For
								If Not mylevel.Heirarchy.IsMeasureHierarchy Then

									myCell.Add(myCMember)

								End If
							End If
						Next
					End If
				End With

			Catch ex As Exception

			End Try

			Return myCell
		End Function

		''' <summary>
		''' Row-only drill-down lookup over mvarFixedColumnCount columns. Unlike
		''' GetFastDrillDownElements, it adds no extra column in SetGridStyle mode.
		''' </summary>
		Public Function GetFastDrillDownRowElements(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer) As QueryAdomdCellMembers
			Dim myCMember As Microsoft.AnalysisServices.AdomdClient.Member
			Dim myCell As New QueryAdomdCellMembers
			Try

				With MyGridControl
					If mvarFixedColumnCount > 0 Then
						For i As Integer = 0 To mvarFixedColumnCount - 1
							If Not .GetUserData(MyRow, i) Is Nothing AndAlso .GetUserData(MyRow, i).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then

								myCMember = .GetUserData(MyRow, i)

								Dim mylevel As Server.Level = mvarSelectedCube.GetLevelFromString(myCMember.LevelName)
								If mylevel Is Nothing Then Continue For
								If Not mylevel.Heirarchy.IsMeasureHierarchy Then

									myCell.Add(myCMember)

								End If
							End If

						Next
					End If
				End With

			Catch ex As Exception

			End Try

			Return myCell
		End Function

#End Region

#Region "QUERY MEASURE (Fast)"

		''' <summary>
		''' Returns the unique name of the first dimension of type adDimMeasures and also stores it
		''' through the measuresHUn setter. When no such dimension exists it returns "" and leaves
		''' the cache untouched.
		''' </summary>
		Private Function FindMeasureHierarchyUniqueName(ByVal c As Cube) As String

			For Each dimensione As Server.Dimension In c.Dimensions
				If dimensione.DimensionType = Server.DimensionTypeEnum.adDimMeasures Then

					measuresHUn = dimensione.UniqueName

					Return dimensione.UniqueName

				End If
			Next

			Return ""

		End Function

		''' <summary>
		''' The getter fills the cache on first use when a cube is selected and falls back to
		''' "[Measures]". If the cube has no measures dimension, the search is repeated on every
		''' read.
		''' </summary>
		Private Property measuresHUn As String

			Get

				'Cerca, se non trova lo calcola e lo assegna come proprieta'
				If String.IsNullOrEmpty(mvarMeasuresHUn) AndAlso Not mvarSelectedCube Is Nothing Then
					FindMeasureHierarchyUniqueName(mvarSelectedCube)
				End If

				'Ritorna
				If String.IsNullOrEmpty(mvarMeasuresHUn) Then
					Return "[Measures]"
				Else
					Return mvarMeasuresHUn
				End If

			End Get
			Set(value As String)

				mvarMeasuresHUn = value

			End Set
		End Property

		''' <summary>
		''' Pivot results are handled by GetFastQueryMeasure_Pivot. With no measures the result is
		''' Nothing, and with exactly one measure that measure is returned whatever the cell.
		''' Otherwise column headers are searched before row headers, and the first member on the
		''' measures level that names a known QueryMeasure wins. There is no Try block, so
		''' exceptions reach the caller.
		''' </summary>
		Public Function GetFastQueryMeasure(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer) As QueryMeasure Implements ITableResult.GetFastQueryMeasure

			If IsPivotTable Then
				Return GetFastQueryMeasure_Pivot(MyGridControl, MyRow, MyColumn)
			End If

			Dim myCMember As Microsoft.AnalysisServices.AdomdClient.Member
			Dim myQueryMeasure As QueryMeasure = Nothing

			If Me.QueryMeasures Is Nothing Then
				Return myQueryMeasure
			ElseIf Me.QueryMeasures.Count <= 0 Then
				Return myQueryMeasure
			ElseIf Me.QueryMeasures.Count = 1 Then
				Return Me.QueryMeasures(0) ' Questa e' solo una contromisura, ok, ma e' probabilmente la misura commutata da una misura di tipo mdx!!
			End If

			With MyGridControl
				If .Rows.Fixed > 0 Then
					For i As Integer = 0 To .Rows.Fixed - 1
						If Not .GetUserData(i, MyColumn) Is Nothing AndAlso .GetUserData(i, MyColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then

							myCMember = .GetUserData(i, MyColumn)

							' Measures are recognised by level name alone, case-insensitively,
							' without asking the cube as the drill-down methods do.
							If myCMember.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then

								' A lookup that yields Nothing lets the search continue with the
								' next header.
								myQueryMeasure = Me.QueryMeasures(myCMember.UniqueName)

								If Not myQueryMeasure Is Nothing Then
									Return myQueryMeasure
								End If

							End If

						End If
					Next
				End If

				If mvarFixedColumnCount > 0 Then
					For i As Integer = 0 To mvarFixedColumnCount - 1
						If Not .GetUserData(MyRow, i) Is Nothing AndAlso .GetUserData(MyRow, i).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then

							myCMember = .GetUserData(MyRow, i)

							If myCMember.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then

								myQueryMeasure = Me.QueryMeasures(myCMember.UniqueName)

								If Not myQueryMeasure Is Nothing Then
									Return myQueryMeasure
								End If

							End If

						End If

					Next
				End If

			End With

			' Nothing is returned when no header names a known measure.
			Return myQueryMeasure
		End Function

#End Region


#End Region

	End Class
End Namespace
