' Builds display captions for a query parameter by running small single-cell MDX queries against
' the parameter's cube, and shows formatted parameter errors. GetCaptions resolves the parameter
' in steps. Member-property parameters take the caption of a matching level property. Other types
' first ask the cube for the unique name of the expression's first member, then try a dimension, a
' hierarchy or GetLevelsFromParameter. List and range types also fetch each element's name through
' GetCaptionStringByCellSet. The resolved object is returned and, when qp.CurrentCaption is empty,
' also turned into that caption.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Utility


Partial Public Class DialogSelectQueryParameters_2
	Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
	Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

#Region "Variables"
	''' <summary>
	''' Upper limit on elements whose names are fetched one at a time, since each name costs a
	''' separate cube query.
	''' </summary>
	Private Const MaxCaptions As Integer = 20
#End Region

	''' <summary>
	''' Returns Nothing when the cube can't be reached. Otherwise it returns a caption string, a
	''' dimension, hierarchy or level object, or the raw current value, typed as Object because no
	''' return type is declared.
	''' </summary>
	Public Function GetCaptions(ByVal qp As QueryParameter)

		Dim c As Cube = Nothing
		Try
			' A failure reaching the cube through Parent is passed to Ostalo.E and leaves c
			' Nothing, so the method returns Nothing below.
			c = qp.Parent.Cube
		Catch ex As Exception
			Ostalo.E(ex)
		End Try
		Dim Parameter As String = qp.MdxParameterCurrentValue
		' arName starts as the raw current value, is replaced by each better match found, and is
		' the fallback result.
		Dim arName As Object = Parameter


		If c Is Nothing Then
			Return Nothing
		ElseIf qp.MdxParameterItemType = MdxMemberPropertyExpression Then
			'Namesto uniquenamea za property vzeto drugo ime, da se ne pomejsa kaj 

			Dim lvl As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = c.GetLevelFromString(qp.MdxParameterMemberPropertyLevelName)
			Dim lp As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelProperty = Nothing
			If lvl Is Nothing Then Return arName
			For Each l As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelProperty In lvl.LevelProperties
				' The property is chosen by matching its unique name against the parameter's
				' default value, not its current value.
				If l.UniqueName = qp.MdxParameterDefaultValue Then
					lp = l : Exit For
				End If
			Next
			If lp Is Nothing Then Return arName

			If String.IsNullOrEmpty(qp.CurrentCaption) Then _
			  qp.CurrentCaption = lp.Caption.ToString()
			' Returns the property caption, whether or not CurrentCaption was already set.
			Return lp.Caption
		ElseIf qp.MdxParameterItemType = MdxUserDomainNameExpression Then
			' User domain name, member name and user name parameters skip the cube lookups and go
			' straight to caption assignment, with arName still the raw current value.
			GoTo NextStep
		ElseIf qp.MdxParameterItemType = MdxMemberNameExpression Then
			GoTo NextStep
		ElseIf qp.MdxParameterItemType = MdxUserNameExpression Then
			GoTo NextStep
		End If

		'NOTE
		'MdxMemberValueExpression = 6
		'MdxMemberValueListExpression = 7
		'MdxMemberValueRangeExpression = 8
		'MdxMemberListExpression = 9

		Dim qs As String = ""
		' For example, Parameter {[Time].[2001]} and cube Sales give a query whose one cell holds
		' the unique name of the set's first member. Doubled braces emit literal braces through
		' String.Format.
		qs = String.Format("" & _
		  "with member [Measures].[ElementX] as " & _
		   "'head( {{ {0} }}, 1).Item(0).UniqueName' " & _
		  "select {{ [Measures].[ElementX] }} on axis(0) " & _
		  "from [{1}]", _
		  Parameter, c.Name)
		Try
			Dim cst As CellSet = c.ExecuteCellSet(qs)

			If cst IsNot Nothing Then
				If cst.Axes IsNot Nothing Then
					If cst.Axes.Count >= 0 Then
						If cst.Axes(0).Positions IsNot Nothing Then
							If cst.Axes(0).Positions(0).Members(0) IsNot Nothing Then

								Try
									If cst.Cells(0).Value IsNot Nothing Then
										' Parameter now holds the resolved unique name used by the
										' dimension and hierarchy lookups; an empty cell leaves
										' the original expression.
										Parameter = cst.Cells(0).Value.ToString()
									Else
									End If
								Catch ex As AdomdErrorResponseException
									If ex.ErrorCode = &HC10A0006 Then
										'nonunique name
										Return Parameter
									Else
										Ostalo.E(ex)
									End If
								End Try

								cst = Nothing
							End If
						End If
					End If
				End If
			End If

		Catch ex As Exception
			Ostalo.E(ex)
		End Try


		'Дали е димензија
		Dim found As Object = c.GetDimensionFromString(Parameter)
		If found IsNot Nothing Then _
		  arName = found
		Dim uname As String
		Dim hierarchy As IBaseOlapElement = Nothing
		' A hierarchy match replaces any dimension match found just above.
		found = c.HeirarchyFromUniqueName(Parameter)
		If found IsNot Nothing Then
			hierarchy = CType(found, IBaseOlapElement)
			uname = hierarchy.UniqueName
		End If

		If found IsNot Nothing Then
			arName = found
		Else
			'Ako more nesto drugo
			found = GetLevelsFromParameter(qp)
			If found IsNot Nothing Then _
			  arName = found

			uname = Parameter

			' Parameter goes back to the original expression, so the count query runs over the
			' whole set rather than the first member's name.
			Parameter = qp.MdxParameterCurrentValue

			If (qp.MdxParameterItemType = MdxMemberValueRangeExpression Or _
			  qp.MdxParameterItemType = MdxMemberListExpression Or _
			  qp.MdxParameterItemType = MdxMemberValueListExpression) Then

				' Asks the cube how many elements the expression yields, which decides how many
				' names to fetch.
				Dim countQuery As String = String.Format("" & _
				  "with  member [Measures].[ElementCount] as " & _
				   "'count( {{ {0} }} )' " & _
				  "select {{ [Measures].[ElementCount] }} on axis(0) " & _
				  "from [{1}]", _
				   Parameter, c.Name)

				Try
					Dim cst As CellSet = c.ExecuteCellSet(countQuery)

					If cst IsNot Nothing Then
						If cst.Axes IsNot Nothing Then
							If cst.Axes.Count >= 0 Then
								If cst.Axes(0).Positions IsNot Nothing Then
									If cst.Axes(0).Positions(0).Members(0) IsNot Nothing Then

										Dim Count As Integer = Convert.ToInt32(cst.Cells(0).Value)

										Dim Caption As String = ""


										'Ja zima celosnata lista
										If Count <= MaxCaptions Then
											Dim i As Integer
											i = 0 : Dim captions As String = ""
											' Passing i + 1 makes head take i + 1 elements and
											' Item(i) pick the last of them. For example, Count 3
											' fetches positions 1, 2 and 3 and joins the three
											' names with newlines.
											For i = 0 To Count - 1
												Caption = GetCaptionStringByCellSet(qp, i + 1)
												captions += Caption
												If i < Count - 1 Then captions += vbNewLine
											Next
											arName = captions
											' If every fetched name came back empty, the raw
											' expression is shown instead.
											If arName.ToString() = String.Empty Then _
											  arName = Parameter
										Else
											'Ako ima pogolem od dozvoleniot broj..obicno kje go fati ova
											'Ako ima pogolem broj elementi
											Dim i, AddCount As Integer : i = 0
											Dim captions As String = ""
											' Only the first twenty names are fetched. With Count
											' 25, the text ends with a line starting "... 5"
											' followed by the localized more-elements text.
											For i = 0 To 19
												Caption = GetCaptionStringByCellSet(qp, i + 1)
												captions += Caption
												If i < 19 Then captions += vbNewLine
											Next
											AddCount = Count - MaxCaptions
											captions += vbNewLine & "... " & AddCount.ToString() & " " & My.Resources.CubePlayerLocalization.Z00049_MORE_ELEMENTS

											arName = captions

										End If

										cst = Nothing
									End If
								End If
							End If
						End If
					End If
				Catch ex As Exception
					Ostalo.E(ex)
				End Try

			End If

		End If

NextStep:


		' Forces a full collection and waits for finalizers after the cell-set work, before the
		' caption is composed.
		GC.Collect() : GC.WaitForPendingFinalizers()

		If String.IsNullOrEmpty(qp.CurrentCaption) Then
			' A single item becomes the caption directly. More than four items give the first plus
			' "and N more elements" (6 items give "X and 5 more elements"). Zero to four items are
			' joined by newlines, so zero leaves an empty caption.
			If TypeOf arName Is IList Then
				Dim colleciton As IList = CType(arName, IList)
				If colleciton.Count = 1 Then
					qp.CurrentCaption = colleciton(0).ToString()
				ElseIf colleciton.Count > 4 Then
					qp.CurrentCaption = colleciton(0).ToString() & " and " & (colleciton.Count - 1).ToString() & " more elements"
				Else
					Dim idx As Integer = 0
					qp.CurrentCaption = ""
					For Each o As Object In colleciton
						qp.CurrentCaption += o.ToString()
						If idx < colleciton.Count - 1 Then qp.CurrentCaption += vbNewLine
						idx += 1
					Next
				End If
			Else
				qp.CurrentCaption = arName.ToString()
			End If
		End If

		Return arName
	End Function

	Private Function GetFirstMemberByCellset() As String
		Return ""
	End Function

	''' <summary>
	''' Fetches the Name property of the element at the 1-based index in the parameter's set with
	''' one single-cell query. A missing cell, null value or read error yields an empty string, and
	''' query failures also go to Ostalo.E.
	''' </summary>
	Private Function GetCaptionStringByCellSet(ByVal qp As QueryParameter,
	  Optional ByVal index As Integer = 1) As String

		Dim qs As String = ""
		Dim qsTemplate As String = "" & _
				 "with member [Measures].[ElementCaption] as " & _
				  "'head( {{ {0} }}, {2}).Item({3}).properties(""Name"")' " & _
				 "select {{ [Measures].[ElementCaption] }} on axis(0) " & _
				 "from [{1}]"

		' Placeholder 0 is the expression, 1 the cube, 2 the count handed to head, and 3 the
		' zero-based Item position of that last element.
		qs = String.Format(qsTemplate, qp.MdxParameterCurrentValue, qp.Parent.Cube.Name, index, index - 1)
		Dim pn As String = ""


		Try
			Dim ce As CellSet = qp.Parent.Cube.ExecuteCellSet(qs)
			If ce IsNot Nothing Then
				If ce.Axes IsNot Nothing Then
					If ce.Axes.Count >= 0 Then
						If ce.Axes(0).Positions IsNot Nothing Then

							Try
								If ce.Cells(0) Is Nothing Or ce.Cells(0).Value Is Nothing Then
									pn = ""
								Else
									pn = ce.Cells(0).Value.ToString()
								End If
							Catch ex As Exception
								pn = ""
							End Try
						End If
					End If
				End If

				ce = Nothing

				GC.Collect()
			End If

		Catch ex As Exception
			Ostalo.E(ex)
		End Try


		Return pn
	End Function

	''' <summary>
	''' Appends the parameter name and default value, each indented on its own line, to the given
	''' text and shows it modally over this dialog.
	''' </summary>
	Public Sub ErrorMessage(ByVal ErrorString As String,
	  Optional ByVal ParameterName As String = "",
	  Optional ByVal ParameterDefaultValue As String = "",
	  Optional ByVal MySender As String = "",
	  Optional ByVal CanContinue As Boolean = True)

		'Объединето во една функција само
		ErrorString += My.Resources.CubePlayerLocalization.Z00048_PARAMETER_NAME
		ErrorString += vbNewLine & "               " & ParameterName & vbNewLine
		ErrorString += My.Resources.CubePlayerLocalization.Z00048_PARAMETER_DEFAULT_VALUE
		ErrorString += vbNewLine & "               " & ParameterDefaultValue
		ErrorString += vbNewLine
		ErrorString += vbNewLine
		' CanContinue adds the localized continue note and uses an information icon; otherwise the
		' box shows an error icon.
		If CanContinue Then _
		  ErrorString += My.Resources.CubePlayerLocalization.Z00048_YOU_MAY_CONTINUE : _
		  MessageBox.Show(Me, ErrorString, "CubePlayer", MessageBoxButtons.OK, _
		  MessageBoxIcon.Information) _
		Else _
		  MessageBox.Show(Me, ErrorString, "CubePlayer", MessageBoxButtons.OK, _
			MessageBoxIcon.Error)


	End Sub

End Class
