' Turns tuple strings from the query into collections the designer uses. One routine splits
' bracketed member lists into a dictionary of distinct elements. The other resolves "||"-separated
' hierarchy names against the cube and places them on an axis collection, keeping each tuple's
' hierarchies together and in their given order.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Ribbon
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.WinForms

Namespace Forms.MSOlap80.InteropAdomd
	Partial Public Class FormQueryDesignerSource
		Inherits FormQueryResultsSource

		''' <summary>
		''' Returns False only when the list is empty, and then the dictionary is left untouched;
		''' otherwise it returns True whatever the entries contain. Each element is stored as both
		''' key and value, so an element repeated across tuples is kept once.
		''' </summary>
		Private Function TupleMeasuresExtract(ByVal TuplesListMEasures As List(Of String), ByRef tupleXMeasures As Dictionary(Of String, String)) As Boolean
			Dim TupleXMeasuresExtractOK As Boolean = False
			If TuplesListMEasures.Count > 0 Then
				Dim MeasureElementUniqueName As String
				Dim TupleMeasureElement As String
				Dim MeaasuresArray As String()
				TupleXMeasuresExtractOK = True
				For Each MeasureElementUniqueName In TuplesListMEasures
					If Not String.IsNullOrEmpty(MeasureElementUniqueName) Then
						' Drops the first seven characters, then strips one surrounding brace
						' pair; the closing brace is removed only when an opening one was found.
						MeasureElementUniqueName = MeasureElementUniqueName.Substring(7, MeasureElementUniqueName.Length - 7)
						If MeasureElementUniqueName.StartsWith("{") Then
							MeasureElementUniqueName = MeasureElementUniqueName.Substring(1, MeasureElementUniqueName.Length - 1)
							If MeasureElementUniqueName.EndsWith("}") Then
								MeasureElementUniqueName = MeasureElementUniqueName.Substring(0, MeasureElementUniqueName.Length - 1)
							End If
						End If
						' The separator goes between the two brackets, so each split piece keeps
						' its own brackets: after the prefix, "{[Measures].[A], [Measures].[B]}"
						' yields "[Measures].[A]" and "[Measures].[B]".
						MeasureElementUniqueName = MeasureElementUniqueName.Replace("], [", "]\€\€\€[")
						MeaasuresArray = Split(MeasureElementUniqueName, "\€\€\€")
						If MeaasuresArray.Length > 0 Then
							For Each TupleMeasureElement In MeaasuresArray
								If Not tupleXMeasures.ContainsKey(TupleMeasureElement) Then
									tupleXMeasures.Add(TupleMeasureElement, TupleMeasureElement)
								End If
							Next
						End If
					End If
				Next
			End If
			Return TupleXMeasuresExtractOK
		End Function

		''' <summary>
		''' On the set of current axes
		''' </summary>
		''' <param name="ListOfHierarchies">The hierarchies extracted by the Lookup Tuples Holder</param>
		''' <param name="CPcolrow">The CP positions Collection of Heirarchies or Measures on a target axis of the current query (usually axis columns or rows)</param>
		Private Sub TupleHierarchiesExtract(ByVal ListOfHierarchies As List(Of String), ByRef CPcolrow As CPQueryHierarchies)

			If ListOfHierarchies.Count > 0 Then


				Dim tmphierarchy As Server.Heirarchy
				Dim allLevelsSequence As Boolean = False
				For Each hTupleSlice As String In ListOfHierarchies
					Dim hTupleSliceSplit As String() = Split(hTupleSlice, "||")
					If hTupleSliceSplit.Length > 0 Then
						'Check the first item of the current tuple (hierarchy list)
						tmphierarchy = mvarQueryDesigner.Cube.HeirarchyFromUniqueName(hTupleSliceSplit(0))
						' When the tuple's first hierarchy resolves and is new to the axis, the
						' whole tuple is appended in order, skipping empty, unknown or already
						' placed names.
						If Not (tmphierarchy Is Nothing) AndAlso Not CPcolrow.Contains(tmphierarchy) Then
							For Each hName As String In hTupleSliceSplit
								If Not String.IsNullOrEmpty(hName) Then
									tmphierarchy = mvarQueryDesigner.Cube.HeirarchyFromUniqueName(hName)
									If Not (tmphierarchy Is Nothing) AndAlso Not CPcolrow.Contains(tmphierarchy) Then
										CPcolrow.Add(tmphierarchy)
									End If
								End If
							Next
						Else
							'Find the position of the first item of the sequence in the existing tuple hierarchies sequence. 
							Dim firstItemIndex As Integer = 0
							Dim AllLevelsSequenceMatches As Boolean = False
							Dim i As Integer
							' Otherwise the first name is looked up on the axis; if it is absent,
							' the insertion point becomes the last position, so the rest of the
							' tuple is appended at the end.
							For i = 0 To CPcolrow.Count - 1 Step 1
								If CPcolrow.Item(i).UniqueName = hTupleSliceSplit(0) Then
									AllLevelsSequenceMatches = True
									Exit For
								End If
								firstItemIndex = firstItemIndex + 1
							Next
							If Not AllLevelsSequenceMatches Then
								firstItemIndex = CPcolrow.Count - 1
							End If
							'Insert the elements right after the first one of the sequence
							For j As Integer = hTupleSliceSplit.Length - 1 To 1 Step -1
								tmphierarchy = mvarQueryDesigner.Cube.HeirarchyFromUniqueName(hTupleSliceSplit(j))
								If Not (tmphierarchy Is Nothing) AndAlso Not CPcolrow.Contains(tmphierarchy) Then
									CPcolrow.Insert(firstItemIndex + 1, tmphierarchy)
								End If
							Next
						End If
					End If


				Next
			End If
		End Sub

	End Class
End Namespace
