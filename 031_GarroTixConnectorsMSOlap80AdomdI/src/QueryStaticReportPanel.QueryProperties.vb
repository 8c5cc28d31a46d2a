' Exposes a report panel's query settings as properties that read and write nodes of an XML query
' document, which the mvar element fields point at. Getters read either the first attribute of an
' element, which must be named "name" or "value", or the first child CDATA section, and fall back
' to "" or 0 when a node is missing or shaped differently. Setters write to the same nodes and
' most then call QueryStaticReport.SaveDocument, so each change is persisted at once. The style
' setters create their element under mvarItemRoot when it is absent. DefaultQueryMeasure walks the
' measure axis element and builds a QueryMeasure from the first member that has both a caption and
' a unique name.
Imports System.Xml

Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Utility

Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Partial Public Class QueryStaticReportPanel
	Inherits BaseObject
	Implements IQueryTableStyle
	Implements IQueryDisplayMode
	Implements IQueryStaticReportPanelStyle
	Implements IQueryGraphStyle

#Region " Private Members "

#End Region

#Region " AXIS "
	''' <summary>
	''' Returns the stored axis element itself rather than a copy of it, so a caller that edits it
	''' edits the query document.
	''' </summary>
	Public ReadOnly Property ItemColumnAxis() As XmlElement
		Get
			Return mvarItemColumnAxis
		End Get
	End Property

	Public ReadOnly Property ItemFilterAxis() As XmlElement
		Get
			Return mvarItemFilterAxis
		End Get
	End Property

	Public ReadOnly Property ItemDataAxis() As XmlElement
		Get
			Return mvarItemDataAxis
		End Get
	End Property

#End Region

	''' <summary>
	''' The getter reads only the CDATA node; mvarMdxCommand is written by the setter but never read
	''' here.
	''' </summary>
	Public Property MdxCommand() As String
		Get

			Dim strResult As String = ""

			' A missing CDATA node and an empty one both give "", so a caller cannot tell an unset
			' command from a blank one.
			If mvarItemMdxCommandCData Is Nothing Then
				Return strResult
			End If

			If mvarItemMdxCommandCData.Value = "" Then
				Return strResult
			End If

			strResult = mvarItemMdxCommandCData.Value

			Return strResult

		End Get
		Set(ByVal Value As String)

			' Assumes mvarItemMdxCommandCData is already bound to a node, because the setter never
			' creates one.
			mvarMdxCommand = Value
			mvarItemMdxCommandCData.Value = Value

			' The document is saved on every assignment, so setting several properties in a row
			' saves once per property.
			Me.QueryStaticReport.SaveDocument()

		End Set
	End Property

	''' <summary>
	''' Reads only attribute index 0, which must be named "name": for &lt;Server id="1"
	''' name="X"/&gt; the result is "".
	''' </summary>
	Public Property ServerName() As String
		Get

			Dim strResult As String = ""

			If mvarItemServer Is Nothing Then
				Return ""
			End If

			If mvarItemServer.Attributes.Count <= 0 Then
				Return ""
			End If

			If mvarItemServer.Attributes(0).Name <> "name" Then
				Return ""
			End If

			strResult = mvarItemServer.Attributes(0).Value

			Return strResult

		End Get
		Set(ByVal Value As String)

			' SetAttribute updates an existing "name" attribute or adds one. The getter still sees
			' it only if it ends up as the element's first attribute.
			mvarItemServer.SetAttribute("name", Value)
			Me.QueryStaticReport.SaveDocument()

		End Set
	End Property

	''' <summary>
	''' Same rule as ServerName, applied to the database element: only a first attribute named
	''' "name" counts, and anything else gives "".
	''' </summary>
	Public Property DatabaseName() As String
		Get
			Dim strResult As String = ""

			If mvarItemDatabase Is Nothing Then
				Return ""
			End If

			If mvarItemDatabase.Attributes.Count <= 0 Then
				Return ""
			End If

			If mvarItemDatabase.Attributes(0).Name <> "name" Then
				Return ""
			End If

			strResult = mvarItemDatabase.Attributes(0).Value

			Return strResult

		End Get
		Set(ByVal Value As String)

			' Assumes mvarItemDatabase is set, because the setter does not create the element.
			mvarItemDatabase.SetAttribute("name", Value)
			Me.QueryStaticReport.SaveDocument()

		End Set
	End Property

	''' <summary>
	''' Same first-attribute "name" rule, applied to the cube element.
	''' </summary>
	Public Property CubeName() As String
		Get
			Dim strResult As String = ""

			If mvarItemCube Is Nothing Then
				Return ""
			End If

			If mvarItemCube.Attributes.Count <= 0 Then
				Return ""
			End If

			If mvarItemCube.Attributes(0).Name <> "name" Then
				Return ""
			End If

			strResult = mvarItemCube.Attributes(0).Value

			Return strResult

		End Get
		Set(ByVal Value As String)

			mvarItemCube.SetAttribute("name", Value)
			Me.QueryStaticReport.SaveDocument()

		End Set
	End Property

	''' <summary>
	''' Same first-attribute "name" rule, applied to the data source info element. Its setter also
	''' saves the document straight away.
	''' </summary>
	Public Property DataSourceInfo() As String
		Get
			Dim strResult As String = ""

			If mvarItemDataSourceInfo Is Nothing Then
				Return ""
			End If

			If mvarItemDataSourceInfo.Attributes.Count <= 0 Then
				Return ""
			End If

			If mvarItemDataSourceInfo.Attributes(0).Name <> "name" Then
				Return ""
			End If

			strResult = mvarItemDataSourceInfo.Attributes(0).Value

			Return strResult

		End Get
		Set(ByVal Value As String)
			mvarItemDataSourceInfo.SetAttribute("name", Value)
			Me.QueryStaticReport.SaveDocument()
		End Set
	End Property

	Public ReadOnly Property QueryStaticReportGroup() As QueryStaticReportGroup
		Get
			Return mvarQueryStaticReportGroup
		End Get
	End Property

	''' <summary>
	''' Reaches the report through the owning group, so mvarQueryStaticReportGroup must be assigned
	''' before this or any saving setter is used.
	''' </summary>
	Public ReadOnly Property QueryStaticReport() As QueryStaticReport
		Get
			Return mvarQueryStaticReportGroup.QueryStaticReport
		End Get
	End Property

	''' <summary>
	''' Unlike QueryStaticReport, this checks for a missing report and returns Nothing instead of
	''' dereferencing it.
	''' </summary>
	Public ReadOnly Property Client() As Client
		Get
			If Me.QueryStaticReport Is Nothing Then
				Return Nothing
			End If

			Return Me.QueryStaticReport.Client
		End Get
	End Property

	''' <summary>
	''' Builds a QueryMeasure from the measure axis XML, expected as QueryMeasureAxis &gt;
	''' QueryAxisMembers &gt; QueryAxisMember &gt; MemberUniqueName / MemberCaption, each holding a
	''' CDATA value. Returns Nothing when any level is missing or no member is complete.
	''' </summary>
	Public ReadOnly Property DefaultQueryMeasure() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
		Get

			' This checks the report's document, but the axis data itself comes from
			' mvarItemMeasureAxis.
			If Me.QueryStaticReport.QueryDocument Is Nothing Then
				Return Nothing
			End If

			If mvarItemMeasureAxis Is Nothing Then
				Return Nothing
			End If

			' The field must point at an element named exactly "QueryMeasureAxis"; the comparison
			' is case-sensitive.
			If mvarItemMeasureAxis.Name.Equals("QueryMeasureAxis") = False Then
				Return Nothing
			End If

			If mvarItemMeasureAxis.ChildNodes Is Nothing Then
				Return Nothing
			End If

			If mvarItemMeasureAxis.ChildNodes.Count <= 0 Then
				Return Nothing
			End If

			Dim objItemQueryAxisMembers As XmlElement = Nothing

			Dim objNode As XmlElement

			' Each QueryAxisMembers match overwrites the previous one, so if several exist the
			' last one is used.
			For Each objNode In mvarItemMeasureAxis.ChildNodes

				Select Case (objNode.Name)

					Case ("QueryAxisMembers")

						objItemQueryAxisMembers = objNode

				End Select

			Next

			If objItemQueryAxisMembers Is Nothing Then
				Return Nothing
			End If

			If objItemQueryAxisMembers.ChildNodes Is Nothing Then
				Return Nothing
			End If

			If objItemQueryAxisMembers.ChildNodes.Count <= 0 Then
				Return Nothing
			End If

			' Members are tried in document order. Children with any other name, and
			' QueryAxisMember elements with no children, are skipped.
			For Each objNode In objItemQueryAxisMembers.ChildNodes

				If objNode.Name.Equals("QueryAxisMember") = True Then

					If objNode.ChildNodes.Count > 0 Then

						Dim strMemberCaption As String = ""
						Dim strMemberUniqueName As String = ""

						Dim objItemNode1 As XmlElement
						Dim objItemCData As XmlCDataSection

						For Each objItemNode1 In objNode.ChildNodes

							Select Case (objItemNode1.Name)

								Case ("MemberUniqueName")

									If objItemNode1.ChildNodes Is Nothing Then
										strMemberUniqueName = ""
									End If

									If objItemNode1.ChildNodes.Count <= 0 Then
										strMemberUniqueName = ""
									End If

									' Only a CDATA section as the first child is accepted. A plain
									' text child leaves the name "", and the member is then
									' rejected.
									If objItemNode1.ChildNodes.Count > 0 AndAlso objItemNode1.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
										objItemCData = CType(objItemNode1.ChildNodes(0), Xml.XmlCDataSection)
										strMemberUniqueName = objItemCData.Value
									End If

								Case ("MemberCaption")

									If objItemNode1.ChildNodes Is Nothing Then
										strMemberCaption = ""
									End If

									If objItemNode1.ChildNodes.Count <= 0 Then
										strMemberCaption = ""
									End If

									' Extract Caption
									If objItemNode1.ChildNodes.Count > 0 AndAlso objItemNode1.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
										objItemCData = CType(objItemNode1.ChildNodes(0), Xml.XmlCDataSection)
										strMemberCaption = objItemCData.Value
									End If

							End Select

						Next

						' A member counts only when both the caption and the unique name are
						' non-empty. Otherwise the loop moves on to the next member.
						Dim blnResult As Boolean = True

						If strMemberCaption = "" Then
							blnResult = False
						End If

						If strMemberUniqueName = "" Then
							blnResult = False
						End If

						If blnResult Then

							Dim objResult As New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure

							' Only the caption is cleaned up. MeasureName keeps the full unique
							' name, for example "[Measures].[Sales]" as the name with "Sales" as
							' the caption.
							objResult.MeasureCaption = ExtractMeasureCaption(strMemberCaption)
							objResult.MeasureName = strMemberUniqueName

							Return objResult

						End If

					End If

				End If

			Next

			' Reached when no member had both values, including when every member lacked one of
			' the two child elements.
			Return Nothing

		End Get
	End Property

	''' <summary>
	''' Turns an MDX measure name into a display caption by removing text instead of parsing it.
	''' "[Measures].[Sales Amount]" becomes "Sales Amount".
	''' </summary>
	Private Function ExtractMeasureCaption(ByVal MyMeasure As String) As String
		Dim strResult As String = MyMeasure

		' The order matters: "[Measures]" is removed first, and then every dot and bracket
		' anywhere in the string. So "[Measures].[Unit.Price]" becomes "UnitPrice". Replace
		' compares case-sensitively by default, so "[measures].[Sales]" becomes "measuresSales".
		strResult = Replace(MyMeasure, "[Measures]", "")
		strResult = Replace(strResult, ".", "")
		strResult = Replace(strResult, "[", "")
		strResult = Replace(strResult, "]", "")

		Return strResult

	End Function


	''' <summary>
	''' The getter returns the cached field, not the attribute, so it reflects only values set
	''' through this property.
	''' </summary>
	Public Property Lag() As Integer
		Get
			Return mvarLag
		End Get
		Set(ByVal Value As Integer)
			' The field is updated before the XML write, so the getter returns the new value even
			' if the write fails.
			mvarLag = Value

			Try

				' Any exception from the attribute write is swallowed. No SaveDocument call
				' follows here.
				mvarItemRoot.SetAttribute("Lag", mvarLag.ToString)

			Catch ex As Exception

			End Try

		End Set
	End Property

	''' <summary>
	''' Read from the first attribute, which must be named "value". Missing, misnamed, null or blank
	''' values give 0.
	''' </summary>
	Public Property QueryTableRowHeaderLength() As Integer Implements IQueryTableStyle.QueryTableRowHeaderLength
		Get

			If mvarItemQueryTableRowHeaderLength Is Nothing Then
				Return 0
			End If

			If mvarItemQueryTableRowHeaderLength.Attributes.Count <= 0 Then
				Return 0
			End If

			If mvarItemQueryTableRowHeaderLength.Attributes(0).Name <> "value" Then
				Return 0
			End If

			If mvarItemQueryTableRowHeaderLength.Attributes(0).Value Is Nothing Then
				Return 0
			End If

			If mvarItemQueryTableRowHeaderLength.Attributes(0).Value.Trim = "" Then
				Return 0
			End If

			' Returning the attribute string relies on implicit conversion to Integer. "12" gives
			' 12, and a value such as "abc" throws on conversion and is caught, giving 0.
			Try
				Return mvarItemQueryTableRowHeaderLength.Attributes(0).Value
			Catch ex As Exception
				Return 0
			End Try

		End Get
		Set(ByVal Value As Integer)

			' Assumes the element exists; the setter writes the integer as text into "value" and
			' saves.
			mvarItemQueryTableRowHeaderLength.SetAttribute("value", Value.ToString)

			Me.QueryStaticReport.SaveDocument()

		End Set
	End Property

	''' <summary>
	''' Follows the same rules as the row header length: first attribute "value", 0 for anything
	''' unusable, and conversion failures caught.
	''' </summary>
	Public Property QueryTableColumnHeaderLength() As Integer Implements IQueryTableStyle.QueryTableColumnHeaderLength
		Get

			If mvarItemQueryTableColumnHeaderLength Is Nothing Then
				Return 0
			End If

			If mvarItemQueryTableColumnHeaderLength.Attributes.Count <= 0 Then
				Return 0
			End If

			If mvarItemQueryTableColumnHeaderLength.Attributes(0).Name <> "value" Then
				Return 0
			End If

			If mvarItemQueryTableColumnHeaderLength.Attributes(0).Value Is Nothing Then
				Return 0
			End If

			If mvarItemQueryTableColumnHeaderLength.Attributes(0).Value.Trim = "" Then
				Return 0
			End If

			Try
				Return mvarItemQueryTableColumnHeaderLength.Attributes(0).Value
			Catch ex As Exception
				Return 0
			End Try

		End Get
		Set(ByVal Value As Integer)

			mvarItemQueryTableColumnHeaderLength.SetAttribute("value", Value.ToString)

			Me.QueryStaticReport.SaveDocument()

		End Set
	End Property

	''' <summary>
	''' Style text stored as a CDATA section that is the first child of the QuerySubtotalStyle
	''' element.
	''' </summary>
	Public Property QuerySubtotalStyle() As String Implements IQueryTableStyle.QuerySubtotalStyle
		Get
			Dim strResult As String = ""

			If mvarItemQuerySubtotalStyle Is Nothing Then
				Return strResult
			End If

			If mvarItemQuerySubtotalStyle.ChildNodes Is Nothing Then
				Return strResult
			End If

			If mvarItemQuerySubtotalStyle.ChildNodes.Count <= 0 Then
				Return strResult
			End If

			Dim objItemCData As XmlCDataSection

			' Any first child other than CDATA, such as plain text, is treated as no style and
			' gives "".
			If mvarItemQuerySubtotalStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				objItemCData = mvarItemQuerySubtotalStyle.ChildNodes(0)
				strResult = objItemCData.Value
			End If

			' Trimmed on read only, so "  bold " is stored as given but returned as "bold".
			Return strResult.Trim

		End Get
		Set(ByVal Value As String)

			' Case 1: there is no element yet, so one named after the property is created,
			' appended under mvarItemRoot, filled with a CDATA child and saved.
			If mvarItemQuerySubtotalStyle Is Nothing Then
				mvarItemQuerySubtotalStyle = Me.QueryStaticReport.QueryDocument.CreateElement("QuerySubtotalStyle")
				mvarItemRoot.AppendChild(mvarItemQuerySubtotalStyle)

				Dim objItemCData As XmlCDataSection

				objItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
				mvarItemQuerySubtotalStyle.AppendChild(objItemCData)

				Me.QueryStaticReport.SaveDocument()

			Else

				' Case 2: the element exists but has no children, so a CDATA child is added and
				' the document is saved.
				If mvarItemQuerySubtotalStyle.ChildNodes Is Nothing Or mvarItemQuerySubtotalStyle.ChildNodes.Count <= 0 Then

					Dim objItemCData As XmlCDataSection

					objItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
					mvarItemQuerySubtotalStyle.AppendChild(objItemCData)

					Me.QueryStaticReport.SaveDocument()

				Else

					' Case 3: the value is overwritten only when the first child is CDATA.
					' Otherwise nothing is changed and no save happens.
					If mvarItemQuerySubtotalStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then

						Dim objItemCData As XmlCDataSection

						objItemCData = mvarItemQuerySubtotalStyle.ChildNodes(0)
						objItemCData.Value = Value

						Me.QueryStaticReport.SaveDocument()

					End If

				End If
			End If

		End Set
	End Property

	''' <summary>
	''' Same CDATA-backed pattern as QuerySubtotalStyle, using the QueryAverageBottomStyle element:
	''' trimmed on read, created under mvarItemRoot on first write.
	''' </summary>
	Public Property QueryAverageBottomStyle() As String Implements IQueryTableStyle.QueryAverageBottomStyle
		Get
			Dim strResult As String = ""

			If mvarItemQueryAverageBottomStyle Is Nothing Then
				Return strResult
			End If

			If mvarItemQueryAverageBottomStyle.ChildNodes Is Nothing Then
				Return strResult
			End If

			If mvarItemQueryAverageBottomStyle.ChildNodes.Count <= 0 Then
				Return strResult
			End If

			Dim objItemCData As XmlCDataSection

			If mvarItemQueryAverageBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				objItemCData = mvarItemQueryAverageBottomStyle.ChildNodes(0)
				strResult = objItemCData.Value
			End If

			Return strResult.Trim

		End Get
		Set(ByVal Value As String)

			' The new element is cached in the field, so later reads and writes reuse it instead
			' of creating another one.
			If mvarItemQueryAverageBottomStyle Is Nothing Then
				mvarItemQueryAverageBottomStyle = Me.QueryStaticReport.QueryDocument.CreateElement("QueryAverageBottomStyle")
				mvarItemRoot.AppendChild(mvarItemQueryAverageBottomStyle)

				Dim objItemCData As XmlCDataSection

				objItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryAverageBottomStyle.AppendChild(objItemCData)

				Me.QueryStaticReport.SaveDocument()

			Else

				If mvarItemQueryAverageBottomStyle.ChildNodes Is Nothing Or mvarItemQueryAverageBottomStyle.ChildNodes.Count <= 0 Then

					Dim objItemCData As XmlCDataSection

					objItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
					mvarItemQueryAverageBottomStyle.AppendChild(objItemCData)

					Me.QueryStaticReport.SaveDocument()

				Else

					If mvarItemQueryAverageBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then

						Dim objItemCData As XmlCDataSection

						objItemCData = mvarItemQueryAverageBottomStyle.ChildNodes(0)
						objItemCData.Value = Value

						Me.QueryStaticReport.SaveDocument()

					End If

				End If
			End If

		End Set
	End Property

	''' <summary>
	''' CDATA-backed style for the QueryAverageRightBottomStyle element, with the same three-way
	''' setter: create, fill an empty element, or overwrite existing CDATA.
	''' </summary>
	Public Property QueryAverageRightBottomStyle() As String Implements IQueryTableStyle.QueryAverageRightBottomStyle
		Get
			Dim strResult As String = ""

			If mvarItemQueryAverageRightBottomStyle Is Nothing Then
				Return strResult
			End If

			If mvarItemQueryAverageRightBottomStyle.ChildNodes Is Nothing Then
				Return strResult
			End If

			If mvarItemQueryAverageRightBottomStyle.ChildNodes.Count <= 0 Then
				Return strResult
			End If

			Dim objItemCData As XmlCDataSection

			If mvarItemQueryAverageRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				objItemCData = mvarItemQueryAverageRightBottomStyle.ChildNodes(0)
				strResult = objItemCData.Value
			End If

			Return strResult.Trim

		End Get
		Set(ByVal Value As String)

			If mvarItemQueryAverageRightBottomStyle Is Nothing Then
				mvarItemQueryAverageRightBottomStyle = Me.QueryStaticReport.QueryDocument.CreateElement("QueryAverageRightBottomStyle")
				mvarItemRoot.AppendChild(mvarItemQueryAverageRightBottomStyle)

				Dim objItemCData As XmlCDataSection

				objItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryAverageRightBottomStyle.AppendChild(objItemCData)

				Me.QueryStaticReport.SaveDocument()

			Else

				If mvarItemQueryAverageRightBottomStyle.ChildNodes Is Nothing Or mvarItemQueryAverageRightBottomStyle.ChildNodes.Count <= 0 Then

					Dim objItemCData As XmlCDataSection

					objItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
					mvarItemQueryAverageRightBottomStyle.AppendChild(objItemCData)

					Me.QueryStaticReport.SaveDocument()

				Else

					If mvarItemQueryAverageRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then

						Dim objItemCData As XmlCDataSection

						objItemCData = mvarItemQueryAverageRightBottomStyle.ChildNodes(0)
						objItemCData.Value = Value

						Me.QueryStaticReport.SaveDocument()

					End If

				End If
			End If

		End Set
	End Property

	''' <summary>
	''' CDATA-backed style for the QueryAverageRightStyle element. An unset or non-CDATA value reads
	''' as "".
	''' </summary>
	Public Property QueryAverageRightStyle() As String Implements IQueryTableStyle.QueryAverageRightStyle
		Get
			Dim strResult As String = ""

			If mvarItemQueryAverageRightStyle Is Nothing Then
				Return strResult
			End If

			If mvarItemQueryAverageRightStyle.ChildNodes Is Nothing Then
				Return strResult
			End If

			If mvarItemQueryAverageRightStyle.ChildNodes.Count <= 0 Then
				Return strResult
			End If

			Dim objItemCData As XmlCDataSection

			If mvarItemQueryAverageRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				objItemCData = mvarItemQueryAverageRightStyle.ChildNodes(0)
				strResult = objItemCData.Value
			End If

			Return strResult.Trim

		End Get
		Set(ByVal Value As String)

			If mvarItemQueryAverageRightStyle Is Nothing Then
				mvarItemQueryAverageRightStyle = Me.QueryStaticReport.QueryDocument.CreateElement("QueryAverageRightStyle")
				mvarItemRoot.AppendChild(mvarItemQueryAverageRightStyle)

				Dim objItemCData As XmlCDataSection

				objItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryAverageRightStyle.AppendChild(objItemCData)

				Me.QueryStaticReport.SaveDocument()

			Else

				If mvarItemQueryAverageRightStyle.ChildNodes Is Nothing Or mvarItemQueryAverageRightStyle.ChildNodes.Count <= 0 Then

					Dim objItemCData As XmlCDataSection

					objItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
					mvarItemQueryAverageRightStyle.AppendChild(objItemCData)

					Me.QueryStaticReport.SaveDocument()

				Else

					If mvarItemQueryAverageRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then

						Dim objItemCData As XmlCDataSection

						objItemCData = mvarItemQueryAverageRightStyle.ChildNodes(0)
						objItemCData.Value = Value

						Me.QueryStaticReport.SaveDocument()

					End If

				End If
			End If

		End Set
	End Property

	''' <summary>
	''' CDATA-backed style for the QueryDifferenceBottomStyle element, following the same read and
	''' write rules as the other style properties.
	''' </summary>
	Public Property QueryDifferenceBottomStyle() As String Implements IQueryTableStyle.QueryDifferenceBottomStyle
		Get
			Dim strResult As String = ""

			If mvarItemQueryDifferenceBottomStyle Is Nothing Then
				Return strResult
			End If

			If mvarItemQueryDifferenceBottomStyle.ChildNodes Is Nothing Then
				Return strResult
			End If

			If mvarItemQueryDifferenceBottomStyle.ChildNodes.Count <= 0 Then
				Return strResult
			End If

			Dim objItemCData As XmlCDataSection

			If mvarItemQueryDifferenceBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				objItemCData = mvarItemQueryDifferenceBottomStyle.ChildNodes(0)
				strResult = objItemCData.Value
			End If

			Return strResult.Trim

		End Get
		Set(ByVal Value As String)

			If mvarItemQueryDifferenceBottomStyle Is Nothing Then
				mvarItemQueryDifferenceBottomStyle = Me.QueryStaticReport.QueryDocument.CreateElement("QueryDifferenceBottomStyle")
				mvarItemRoot.AppendChild(mvarItemQueryDifferenceBottomStyle)

				Dim objItemCData As XmlCDataSection

				objItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryDifferenceBottomStyle.AppendChild(objItemCData)

				Me.QueryStaticReport.SaveDocument()

			Else

				If mvarItemQueryDifferenceBottomStyle.ChildNodes Is Nothing Or mvarItemQueryDifferenceBottomStyle.ChildNodes.Count <= 0 Then

					Dim objItemCData As XmlCDataSection

					objItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
					mvarItemQueryDifferenceBottomStyle.AppendChild(objItemCData)

					Me.QueryStaticReport.SaveDocument()

				Else

					If mvarItemQueryDifferenceBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then

						Dim objItemCData As XmlCDataSection

						objItemCData = mvarItemQueryDifferenceBottomStyle.ChildNodes(0)
						objItemCData.Value = Value

						Me.QueryStaticReport.SaveDocument()

					End If

				End If
			End If

		End Set
	End Property

	''' <summary>
	''' CDATA-backed style for the QueryDifferenceRightBottomStyle element, the last of the style
	''' properties with the same pattern.
	''' </summary>
	Public Property QueryDifferenceRightBottomStyle() As String Implements IQueryTableStyle.QueryDifferenceRightBottomStyle
		Get
			Dim strResult As String = ""

			If mvarItemQueryDifferenceRightBottomStyle Is Nothing Then
				Return strResult
			End If

			If mvarItemQueryDifferenceRightBottomStyle.ChildNodes Is Nothing Then
				Return strResult
			End If

			If mvarItemQueryDifferenceRightBottomStyle.ChildNodes.Count <= 0 Then
				Return strResult
			End If

			Dim objItemCData As XmlCDataSection

			If mvarItemQueryDifferenceRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				objItemCData = mvarItemQueryDifferenceRightBottomStyle.ChildNodes(0)
				strResult = objItemCData.Value
			End If

			Return strResult.Trim

		End Get
		Set(ByVal Value As String)

			' As in the other style setters, creating the element depends on both
			' QueryStaticReport.QueryDocument and mvarItemRoot being available.
			If mvarItemQueryDifferenceRightBottomStyle Is Nothing Then
				mvarItemQueryDifferenceRightBottomStyle = Me.QueryStaticReport.QueryDocument.CreateElement("QueryDifferenceRightBottomStyle")
				mvarItemRoot.AppendChild(mvarItemQueryDifferenceRightBottomStyle)

				Dim objItemCData As XmlCDataSection

				objItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryDifferenceRightBottomStyle.AppendChild(objItemCData)

				Me.QueryStaticReport.SaveDocument()

			Else

				If mvarItemQueryDifferenceRightBottomStyle.ChildNodes Is Nothing Or mvarItemQueryDifferenceRightBottomStyle.ChildNodes.Count <= 0 Then

					Dim objItemCData As XmlCDataSection

					objItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
					mvarItemQueryDifferenceRightBottomStyle.AppendChild(objItemCData)

					Me.QueryStaticReport.SaveDocument()

				Else

					If mvarItemQueryDifferenceRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then

						Dim objItemCData As XmlCDataSection

						objItemCData = mvarItemQueryDifferenceRightBottomStyle.ChildNodes(0)
						objItemCData.Value = Value

						Me.QueryStaticReport.SaveDocument()

					End If

				End If
			End If

		End Set
	End Property


End Class
