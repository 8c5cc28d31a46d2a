' Keeps the row and column function lists of an XML query document (QueryDocument) and reads the
' row members back into parser objects. Each axis element holds a QueryAxisMembers container and a
' QueryAxisFunctions container. AddRowFunctions and AddColumnFunctions empty the function
' container and save to ItemFile. They then store the incoming functions in mvarRowParserFunctions
' or mvarColumnParserFunctions, write each one as CDATA-filled elements, and save again.
' GetRowMembers fills the cached mvarRowParserObjects from the row members container, trying
' GetMember and then ReconstructMember. UniqueName values of members neither can resolve go into
' MissingMembers.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports System.Xml
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Partial Public Class QueryDesigner
	Inherits QueryBase
	Implements ILocalization

#Region "Variables"

#End Region

#Region "Public functions"
	''' <summary>
	''' Hands the element to Client.ErrorReconstructMessage and returns its text unchanged.
	''' </summary>
	Private Function ReconstructMessage(ByVal myElement As XmlElement) As String
		Dim mvarReconstructMessage As String = ""
		mvarReconstructMessage = Client.ErrorReconstructMessage(myElement)
		Return mvarReconstructMessage
	End Function
	''' <summary>
	''' Reports through Client.ErrorMessage under the fixed key "ReconstructErrorMessageDesigner",
	''' passing the source label and the offending element; both arguments default to an empty
	''' string and Nothing.
	''' </summary>
	Private Sub ReconstructErrorMessage(Optional ByVal SourceString As String = "", Optional ByVal myElement As XmlElement = Nothing)
		Client.ErrorMessage("ReconstructErrorMessageDesigner", SourceString, myElement)
	End Sub
	''' <summary>
	''' Builds three lines: LocalText, SourceString, then the exception message. For example
	''' GetErrorMessage(ex, "MissingMembers", "row area") shows "MissingMembers", "row area" and
	''' ex.Message in a modal error box titled "CubePlayer", and returns only after the user clicks
	''' OK.
	''' </summary>
	Public Sub GetErrorMessage(ByVal ex As Exception, Optional ByVal LocalText As String = "", Optional ByVal SourceString As String = "")
		Dim mvarGetErrorMessage As String = ""
		mvarGetErrorMessage = LocalText
		mvarGetErrorMessage += vbNewLine
		mvarGetErrorMessage += SourceString
		mvarGetErrorMessage += vbNewLine
		mvarGetErrorMessage += ex.Message
		System.Windows.Forms.MessageBox.Show(mvarGetErrorMessage, "CubePlayer", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
	End Sub
	''' <summary>
	''' Only a QueryAxisMember element counts; the value of its first UniqueName attribute is added
	''' to MissingMembers. Other elements, or ones without that attribute, add nothing, and repeated
	''' calls for the same member add it again.
	''' </summary>
	Public Sub ItIsMissingMember(ByVal myelement As XmlElement)
		If myelement.Name.Equals("QueryAxisMember") = True Then
			If myelement.Attributes.Count > 0 Then
				Dim myAttribute As XmlAttribute
				For Each myAttribute In myelement.Attributes
					If myAttribute.Name.Equals("UniqueName") = True Then MissingMembers.Add(myAttribute.Value) : Exit For
				Next
			End If
		End If
	End Sub
	''' <summary>
	''' Replaces the row axis functions in the document with the given list. The containers are made
	''' sure to exist, emptied and saved, and only then is the new list stored and written out. The
	''' argument is passed ByRef but is only read.
	''' </summary>
	Public Sub AddRowFunctions(ByRef MyParserFunctions As ParserFunctions)
		If QueryDocument Is Nothing Then Exit Sub
		Dim myParserFunction As ParserFunction
		Dim myParserFunction2 As ParserFunction
		Dim myParserFunctionParameter As ParserFunctionParameter
		Dim myChild As XmlElement
		Dim myChild2 As XmlElement
		Dim myChildFieldAxis As XmlElement
		Dim myCData As XmlCDataSection
		Dim FieldName As String
		Dim QueryAxisFunctionParameters As XmlElement
		Dim mvarItemRowAxis_QueryAxisMembers As XmlElement = Nothing
		Dim mvarItemRowAxis_QueryAxisFunctions As XmlElement = Nothing
		' Without a cached row axis a new QueryRowAxis with both empty containers is created, kept
		' in mvarItemRowAxis and appended to the document root.
		If mvarItemRowAxis Is Nothing Then
			mvarItemRowAxis = QueryDocument.CreateElement("QueryRowAxis")
			mvarItemRowAxis_QueryAxisMembers = QueryDocument.CreateElement("QueryAxisMembers")
			mvarItemRowAxis_QueryAxisFunctions = QueryDocument.CreateElement("QueryAxisFunctions")
			mvarItemRowAxis.AppendChild(mvarItemRowAxis_QueryAxisMembers)
			mvarItemRowAxis.AppendChild(mvarItemRowAxis_QueryAxisFunctions)
			QueryDocument.DocumentElement.AppendChild(mvarItemRowAxis)
		Else
			' Only an axis named QueryRowAxis is scanned. Otherwise both locals stay Nothing and
			' fresh containers are appended to that element below. The loop variable is an
			' XmlElement, so every child has to be an element for the cast to succeed, and if a
			' container name repeats, the last one wins.
			If mvarItemRowAxis.Name.Equals("QueryRowAxis") = True Then
				If mvarItemRowAxis.ChildNodes IsNot Nothing Then
					If mvarItemRowAxis.ChildNodes.Count > 0 Then
						For Each myChild In mvarItemRowAxis.ChildNodes
							FieldName = myChild.Name
							If FieldName = "QueryAxisMembers" Then
								mvarItemRowAxis_QueryAxisMembers = myChild
							ElseIf FieldName = "QueryAxisFunctions" Then
								mvarItemRowAxis_QueryAxisFunctions = myChild
							End If
						Next
					End If
				End If
			End If
		End If
		' After these two checks both containers always exist, whatever the axis held before.
		If mvarItemRowAxis_QueryAxisMembers Is Nothing Then
			mvarItemRowAxis_QueryAxisMembers = QueryDocument.CreateElement("QueryAxisMembers")
			mvarItemRowAxis.AppendChild(mvarItemRowAxis_QueryAxisMembers)
		End If
		If mvarItemRowAxis_QueryAxisFunctions Is Nothing Then
			mvarItemRowAxis_QueryAxisFunctions = QueryDocument.CreateElement("QueryAxisFunctions")
			mvarItemRowAxis.AppendChild(mvarItemRowAxis_QueryAxisFunctions)
		Else
			' XmlElement.RemoveAll drops every child and attribute, so earlier functions are
			' replaced wholesale rather than merged.
			If mvarItemRowAxis_QueryAxisFunctions.ChildNodes Is Nothing = False Then
				If mvarItemRowAxis_QueryAxisFunctions.ChildNodes.Count > 0 Then
					mvarItemRowAxis_QueryAxisFunctions.RemoveAll()
				End If
			End If
		End If
		' Saving here persists the emptied list. A Nothing or empty argument therefore returns
		' after leaving the file with no row functions.
		QueryDocument.Save(ItemFile)
		If Me.mvarRowParserFunctions Is Nothing = False Then mvarRowParserFunctions.Clear()
		If MyParserFunctions Is Nothing Then Exit Sub
		If MyParserFunctions.Count <= 0 Then Exit Sub
		' Each input function is passed through Clone, and only results that are not Nothing are
		' kept in mvarRowParserFunctions.
		For Each myParserFunction2 In MyParserFunctions
			myParserFunction = myParserFunction2.Clone
			If myParserFunction Is Nothing = False Then mvarRowParserFunctions.Add(myParserFunction)
		Next
		If Me.mvarRowParserFunctions Is Nothing Then Exit Sub
		If mvarRowParserFunctions.Count <= 0 Then Exit Sub
		For Each myParserFunction In Me.mvarRowParserFunctions
			' Each function becomes one QueryAxisFunction with seven CDATA children in a fixed
			' order. FunctionWithExpression takes its text from WithExpression. Boolean and
			' numeric values go through XmlConvert.ToString, so True is written as "true"
			' regardless of culture.
			myChild = QueryDocument.CreateElement("QueryAxisFunction")
			myChild2 = QueryDocument.CreateElement("FunctionIsLocal")
			myCData = QueryDocument.CreateCDataSection(XmlConvert.ToString(myParserFunction.FunctionIsLocal))
			myChild2.AppendChild(myCData)
			myChild.AppendChild(myChild2)
			myChild2 = QueryDocument.CreateElement("FunctionItemName")
			myCData = QueryDocument.CreateCDataSection(myParserFunction.FunctionItemName)
			myChild2.AppendChild(myCData)
			myChild.AppendChild(myChild2)
			myChild2 = QueryDocument.CreateElement("FunctionName")
			myCData = QueryDocument.CreateCDataSection(myParserFunction.FunctionName)
			myChild2.AppendChild(myCData)
			myChild.AppendChild(myChild2)
			myChild2 = QueryDocument.CreateElement("FunctionStandardOrder")
			myCData = QueryDocument.CreateCDataSection(XmlConvert.ToString(myParserFunction.FunctionStandardOrder))
			myChild2.AppendChild(myCData)
			myChild.AppendChild(myChild2)
			myChild2 = QueryDocument.CreateElement("FunctionExpression")
			myCData = QueryDocument.CreateCDataSection(myParserFunction.FunctionExpression)
			myChild2.AppendChild(myCData)
			myChild.AppendChild(myChild2)
			myChild2 = QueryDocument.CreateElement("FunctionWithExpression")
			myCData = QueryDocument.CreateCDataSection(myParserFunction.WithExpression)
			myChild2.AppendChild(myCData)
			myChild.AppendChild(myChild2)
			myChild2 = QueryDocument.CreateElement("FunctionHelperExpression")
			myCData = QueryDocument.CreateCDataSection(myParserFunction.FunctionHelperExpression)
			myChild2.AppendChild(myCData)
			myChild.AppendChild(myChild2)
			' Count is never below zero, so any function whose parameter collection exists gets a
			' QueryAxisFunctionParameters element, even if it is empty. Only a Nothing collection
			' leaves it out.
			If myParserFunction.FunctionParameters Is Nothing = False Then
				If myParserFunction.FunctionParameters.Count >= 0 Then
					QueryAxisFunctionParameters = QueryDocument.CreateElement("QueryAxisFunctionParameters")
					' Each parameter becomes a QueryAxisFunctionParameter with seven CDATA fields.
					' The connector, numeric flag, operator and numeric value are converted
					' through XmlConvert.ToString.
					For Each myParserFunctionParameter In myParserFunction.FunctionParameters
						myChildFieldAxis = QueryDocument.CreateElement("QueryAxisFunctionParameter")
						myChild2 = QueryDocument.CreateElement("ParameterExpressionConnector")
						myCData = QueryDocument.CreateCDataSection(XmlConvert.ToString(myParserFunctionParameter.ParameterExpressionConnector))
						myChild2.AppendChild(myCData)
						myChildFieldAxis.AppendChild(myChild2)

						myChild2 = QueryDocument.CreateElement("ParameterExpression")
						myCData = QueryDocument.CreateCDataSection(myParserFunctionParameter.ParameterExpression)
						myChild2.AppendChild(myCData)
						myChildFieldAxis.AppendChild(myChild2)

						myChild2 = QueryDocument.CreateElement("ParameterIsNumeric")
						myCData = QueryDocument.CreateCDataSection(XmlConvert.ToString(myParserFunctionParameter.ParameterIsNumeric))
						myChild2.AppendChild(myCData)
						myChildFieldAxis.AppendChild(myChild2)

						myChild2 = QueryDocument.CreateElement("ParameterOperator")
						myCData = QueryDocument.CreateCDataSection(XmlConvert.ToString(myParserFunctionParameter.ParameterOperator))
						myChild2.AppendChild(myCData)
						myChildFieldAxis.AppendChild(myChild2)

						myChild2 = QueryDocument.CreateElement("ParameterValueNumeric")
						myCData = QueryDocument.CreateCDataSection(XmlConvert.ToString(myParserFunctionParameter.ParameterValueNumeric))
						myChild2.AppendChild(myCData)
						myChildFieldAxis.AppendChild(myChild2)

						myChild2 = QueryDocument.CreateElement("ParameterValueExpression")
						myCData = QueryDocument.CreateCDataSection(myParserFunctionParameter.ParameterValueExpression)
						myChild2.AppendChild(myCData)
						myChildFieldAxis.AppendChild(myChild2)

						myChild2 = QueryDocument.CreateElement("ParameterMembersExpression")
						myCData = QueryDocument.CreateCDataSection(myParserFunctionParameter.ParameterMembersExpression)
						myChild2.AppendChild(myCData)
						myChildFieldAxis.AppendChild(myChild2)

						QueryAxisFunctionParameters.AppendChild(myChildFieldAxis)
					Next
					myChild.AppendChild(QueryAxisFunctionParameters)
				End If
			End If
			' Functions are appended in the order of mvarRowParserFunctions, so that order is the
			' document order.
			mvarItemRowAxis_QueryAxisFunctions.AppendChild(myChild)
		Next
		' The second save writes the rebuilt list; without it only the emptied container from the
		' first save would be on disk.
		QueryDocument.Save(ItemFile)
	End Sub
	''' <summary>
	''' Same steps as AddRowFunctions, but on QueryColumnAxis through mvarItemColumnAxis and
	''' mvarColumnParserFunctions. The element names and field order match, so a change to one
	''' layout has to be made in both methods.
	''' </summary>
	Public Sub AddColumnFunctions(ByRef MyParserFunctions As ParserFunctions)
		If QueryDocument Is Nothing Then Exit Sub
		Dim myParserFunction As ParserFunction
		Dim myParserFunction2 As ParserFunction
		Dim myParserFunctionParameter As ParserFunctionParameter
		Dim myChild As XmlElement
		Dim myChild2 As XmlElement
		Dim myChildFieldAxis As XmlElement
		Dim myCData As XmlCDataSection
		Dim FieldName As String
		Dim QueryAxisFunctionParameters As XmlElement
		Dim mvarItemColumnAxis_QueryAxisMembers As XmlElement = Nothing
		Dim mvarItemColumnAxis_QueryAxisFunctions As XmlElement = Nothing
		' A missing column axis is created with both containers and appended to the document root,
		' as for the row axis.
		If mvarItemColumnAxis Is Nothing Then
			mvarItemColumnAxis = QueryDocument.CreateElement("QueryColumnAxis")
			mvarItemColumnAxis_QueryAxisMembers = QueryDocument.CreateElement("QueryAxisMembers")
			mvarItemColumnAxis_QueryAxisFunctions = QueryDocument.CreateElement("QueryAxisFunctions")
			mvarItemColumnAxis.AppendChild(mvarItemColumnAxis_QueryAxisMembers)
			mvarItemColumnAxis.AppendChild(mvarItemColumnAxis_QueryAxisFunctions)
			QueryDocument.DocumentElement.AppendChild(mvarItemColumnAxis)
		Else
			If mvarItemColumnAxis.Name.Equals("QueryColumnAxis") = True Then
				If mvarItemColumnAxis.ChildNodes Is Nothing = False Then
					If mvarItemColumnAxis.ChildNodes.Count > 0 Then
						For Each myChild In mvarItemColumnAxis.ChildNodes
							FieldName = myChild.Name
							If FieldName = "QueryAxisMembers" Then
								mvarItemColumnAxis_QueryAxisMembers = myChild
							ElseIf FieldName = "QueryAxisFunctions" Then
								mvarItemColumnAxis_QueryAxisFunctions = myChild
							End If
						Next
					End If
				End If
			End If
		End If
		If mvarItemColumnAxis_QueryAxisMembers Is Nothing Then
			mvarItemColumnAxis_QueryAxisMembers = QueryDocument.CreateElement("QueryAxisMembers")
			mvarItemColumnAxis.AppendChild(mvarItemColumnAxis_QueryAxisMembers)
		End If
		' Existing column functions are removed entirely before the new list is written.
		If mvarItemColumnAxis_QueryAxisFunctions Is Nothing Then
			mvarItemColumnAxis_QueryAxisFunctions = QueryDocument.CreateElement("QueryAxisFunctions")
			mvarItemColumnAxis.AppendChild(mvarItemColumnAxis_QueryAxisFunctions)
		Else
			If mvarItemColumnAxis_QueryAxisFunctions.ChildNodes Is Nothing = False Then
				If mvarItemColumnAxis_QueryAxisFunctions.ChildNodes.Count > 0 Then
					mvarItemColumnAxis_QueryAxisFunctions.RemoveAll()
				End If
			End If
		End If
		' Persists the emptied column list, so a Nothing or empty argument clears the saved column
		' functions.
		QueryDocument.Save(ItemFile)
		If Me.mvarColumnParserFunctions Is Nothing = False Then mvarColumnParserFunctions.Clear()
		If MyParserFunctions Is Nothing Then Exit Sub
		If MyParserFunctions.Count <= 0 Then Exit Sub
		' Only non-Nothing clones enter mvarColumnParserFunctions.
		For Each myParserFunction2 In MyParserFunctions
			myParserFunction = myParserFunction2.Clone
			If myParserFunction Is Nothing = False Then mvarColumnParserFunctions.Add(myParserFunction)
		Next
		If mvarColumnParserFunctions Is Nothing Then Exit Sub
		If mvarColumnParserFunctions.Count <= 0 Then Exit Sub
		For Each myParserFunction In Me.mvarColumnParserFunctions
			' Writes the same seven function fields, in the same order, as the row version.
			myChild = QueryDocument.CreateElement("QueryAxisFunction")
			myChild2 = QueryDocument.CreateElement("FunctionIsLocal")
			myCData = QueryDocument.CreateCDataSection(XmlConvert.ToString(myParserFunction.FunctionIsLocal))
			myChild2.AppendChild(myCData)
			myChild.AppendChild(myChild2)
			myChild2 = QueryDocument.CreateElement("FunctionItemName")
			myCData = QueryDocument.CreateCDataSection(myParserFunction.FunctionItemName)
			myChild2.AppendChild(myCData)
			myChild.AppendChild(myChild2)
			myChild2 = QueryDocument.CreateElement("FunctionName")
			myCData = QueryDocument.CreateCDataSection(myParserFunction.FunctionName)
			myChild2.AppendChild(myCData)
			myChild.AppendChild(myChild2)
			myChild2 = QueryDocument.CreateElement("FunctionStandardOrder")
			myCData = QueryDocument.CreateCDataSection(XmlConvert.ToString(myParserFunction.FunctionStandardOrder))
			myChild2.AppendChild(myCData)
			myChild.AppendChild(myChild2)
			myChild2 = QueryDocument.CreateElement("FunctionExpression")
			myCData = QueryDocument.CreateCDataSection(myParserFunction.FunctionExpression)
			myChild2.AppendChild(myCData)
			myChild.AppendChild(myChild2)
			myChild2 = QueryDocument.CreateElement("FunctionWithExpression")
			myCData = QueryDocument.CreateCDataSection(myParserFunction.WithExpression)
			myChild2.AppendChild(myCData)
			myChild.AppendChild(myChild2)
			myChild2 = QueryDocument.CreateElement("FunctionHelperExpression")
			myCData = QueryDocument.CreateCDataSection(myParserFunction.FunctionHelperExpression)
			myChild2.AppendChild(myCData)
			myChild.AppendChild(myChild2)
			' As for rows, an existing but empty parameter collection still yields an empty
			' QueryAxisFunctionParameters element.
			If myParserFunction.FunctionParameters Is Nothing = False Then
				If myParserFunction.FunctionParameters.Count >= 0 Then
					QueryAxisFunctionParameters = QueryDocument.CreateElement("QueryAxisFunctionParameters")
					For Each myParserFunctionParameter In myParserFunction.FunctionParameters
						myChildFieldAxis = QueryDocument.CreateElement("QueryAxisFunctionParameter")
						myChild2 = QueryDocument.CreateElement("ParameterExpressionConnector")
						myCData = QueryDocument.CreateCDataSection(XmlConvert.ToString(myParserFunctionParameter.ParameterExpressionConnector))
						myChild2.AppendChild(myCData)
						myChildFieldAxis.AppendChild(myChild2)

						myChild2 = QueryDocument.CreateElement("ParameterExpression")
						myCData = QueryDocument.CreateCDataSection(myParserFunctionParameter.ParameterExpression)
						myChild2.AppendChild(myCData)
						myChildFieldAxis.AppendChild(myChild2)

						myChild2 = QueryDocument.CreateElement("ParameterIsNumeric")
						myCData = QueryDocument.CreateCDataSection(XmlConvert.ToString(myParserFunctionParameter.ParameterIsNumeric))
						myChild2.AppendChild(myCData)
						myChildFieldAxis.AppendChild(myChild2)

						myChild2 = QueryDocument.CreateElement("ParameterOperator")
						myCData = QueryDocument.CreateCDataSection(XmlConvert.ToString(myParserFunctionParameter.ParameterOperator))
						myChild2.AppendChild(myCData)
						myChildFieldAxis.AppendChild(myChild2)

						myChild2 = QueryDocument.CreateElement("ParameterValueNumeric")
						myCData = QueryDocument.CreateCDataSection(XmlConvert.ToString(myParserFunctionParameter.ParameterValueNumeric))
						myChild2.AppendChild(myCData)
						myChildFieldAxis.AppendChild(myChild2)

						myChild2 = QueryDocument.CreateElement("ParameterValueExpression")
						myCData = QueryDocument.CreateCDataSection(myParserFunctionParameter.ParameterValueExpression)
						myChild2.AppendChild(myCData)
						myChildFieldAxis.AppendChild(myChild2)

						myChild2 = QueryDocument.CreateElement("ParameterMembersExpression")
						myCData = QueryDocument.CreateCDataSection(myParserFunctionParameter.ParameterMembersExpression)
						myChild2.AppendChild(myCData)
						myChildFieldAxis.AppendChild(myChild2)

						QueryAxisFunctionParameters.AppendChild(myChildFieldAxis)
					Next
					myChild.AppendChild(QueryAxisFunctionParameters)
				End If
			End If
			mvarItemColumnAxis_QueryAxisFunctions.AppendChild(myChild)
		Next
		' Saves the rebuilt column functions.
		QueryDocument.Save(ItemFile)
	End Sub
	''' <summary>
	''' Returns the row members as a cached ParserObjects. The collection is created on first use,
	''' and a collection that already has entries is returned as it is, so the XML is read only
	''' while it is empty. A missing Cube, axis or members container returns the empty collection.
	''' </summary>
	Public Function GetRowMembers() As ParserObjects
		Dim mvarParserObjectEnum As ParserObjectEnum = -1
		Dim mvarParserObject As ParserObject
		Dim mvarXMLChild As XmlElement
		Dim myElement As XmlElement
		Dim srcString As String
		' The label "row area" goes to every error report from this method.
		srcString = "row area"
		Dim mvarXMLElement As XmlElement = Nothing
		If mvarRowParserObjects Is Nothing Then
			mvarRowParserObjects = New ParserObjects(True, True)
		End If
		If Cube Is Nothing = True Then Return mvarRowParserObjects
		If mvarRowParserObjects.Count > 0 Then Return mvarRowParserObjects
		If mvarItemRowAxis Is Nothing Then Return mvarRowParserObjects
		If mvarItemRowAxis.ChildNodes Is Nothing Then Return mvarRowParserObjects
		If mvarItemRowAxis.ChildNodes.Count <= 0 Then Return mvarRowParserObjects
		' Only the first QueryAxisMembers child of the row axis is read.
		For Each myElement In mvarItemRowAxis.ChildNodes
			If myElement.Name.Equals("QueryAxisMembers") Then
				mvarXMLElement = myElement
				Exit For
			End If
		Next
		If mvarXMLElement Is Nothing Then Return mvarRowParserObjects
		If mvarXMLElement.ChildNodes Is Nothing Then Return mvarRowParserObjects
		If mvarXMLElement.ChildNodes.Count <= 0 Then Return mvarRowParserObjects
		For Each mvarXMLChild In mvarXMLElement.ChildNodes
			mvarParserObject = Nothing
			' A Nothing child, or one without attributes, ends the method with Nothing rather than
			' the collection. Members added before that point stay cached, so the next call
			' returns that partial collection.
			If mvarXMLChild Is Nothing Then Return Nothing
			If mvarXMLChild.Attributes.Count <= 0 Then Return Nothing
			' GetMember is tried first, and any member it resolves is added and tagged AXIS0 as a
			' row member.
			mvarParserObject = GetMember(mvarXMLChild)
			If mvarParserObject Is Nothing = False Then
				mvarRowParserObjects.Add(mvarParserObject)
				mvarParserObject.AxisIndexEnum = AxisIndexEnum.AXIS0
			Else
				Try
					If True = True Then
						' ReconstructMember is the fallback. If it also yields Nothing, the error
						' goes to Client and the UniqueName is recorded in MissingMembers, and the
						' loop moves on to the next member.
						mvarParserObject = ReconstructMember(mvarXMLChild, srcString)
						If mvarParserObject Is Nothing = False Then
							mvarRowParserObjects.Add(mvarParserObject)
							mvarParserObject.AxisIndexEnum = AxisIndexEnum.AXIS0
						Else
							ReconstructErrorMessage(srcString, mvarXMLChild)
							ItIsMissingMember(mvarXMLChild)
						End If
					Else
						ItIsMissingMember(mvarXMLChild)
					End If
				Catch Ex As Exception
					GetErrorMessage(Ex, "MissingMembers", srcString)
				End Try
			End If
		Next
		' Returns the cached collection, including members that were reconstructed.
		Return mvarRowParserObjects
	End Function
#End Region

End Class
