' Records OLAP hierarchies and filter members in the query XML document held by QueryStaticReport,
' under the axis elements kept in mvarItemColumnAxis, mvarItemRowAxis and mvarItemFilterAxis. The
' three hierarchy methods follow the same path. Each checks that its axis element has the expected
' name and at least one child, then finds or creates a QueryAxisHeirarchies container under it. It
' then appends one QueryAxisHeirarchy holding names, an optional level list and, on the column and
' row axes, a member-properties count, and saves the document unless told not to. AddFilterMember
' instead appends a QueryAxisMember to an existing QueryAxisMembers element and does not save. The
' document and the axis fields must be set before any call; otherwise each method returns without
' changing anything.
Option Explicit On
Option Strict On
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports Garrotix.Orion.Core
#Region "Olap Query Static Reports Panels"
Partial Public Class QueryStaticReportPanel
	Inherits BaseObject
#Region "Table Report Properties"
	Implements IQueryTableStyle, IQueryDisplayMode
#End Region
#Region "IQueryStaticReportPanelStyle"
	Implements IQueryStaticReportPanelStyle
#End Region
#Region "Table Report Properties"
	Implements IQueryGraphStyle
#End Region


#Region "Query Panel Variables"
#End Region
#Region "Query Panel Constructors"
#End Region
	''' <summary>
	''' Appends one hierarchy entry to the column axis on each call, with no duplicate check, so
	''' adding the same hierarchy twice yields two QueryAxisHeirarchy elements. Passing False for
	''' MySaveDocument lets a caller add several hierarchies and save once at the end. MyHeirarchy
	''' is only read, so passing it ByRef does not change the caller's variable.
	''' </summary>
	Sub AddColumnHeirarchies(ByRef MyHeirarchy As Heirarchy, Optional ByVal MySaveDocument As Boolean = True)
		' Every failed precondition ends the method silently, with no exception and no save, so a
		' caller cannot tell an ignored call from a successful one.
		If MyHeirarchy Is Nothing Then Exit Sub
		If QueryStaticReport.QueryDocument Is Nothing Then Exit Sub

		If mvarItemColumnAxis Is Nothing Then Exit Sub
		' The field must point at the QueryColumnAxis element itself; any other element is left
		' untouched.
		If Not (mvarItemColumnAxis.Name.Equals("QueryColumnAxis")) Then Exit Sub
		If mvarItemColumnAxis.ChildNodes Is Nothing Then Exit Sub
		' An axis element with no children at all makes the method return, so the
		' QueryAxisHeirarchies container is only ever created under an axis that already has some
		' child.
		If mvarItemColumnAxis.ChildNodes.Count <= 0 Then Exit Sub
		Dim ItemAxisHeirarchies As XmlElement = Nothing
		Dim ItemList As XmlElement
		' Each child up to the match is converted to XmlElement by the loop, so the axis is
		' expected to hold element children only.
		For Each ItemList In mvarItemColumnAxis.ChildNodes
			' The first QueryAxisHeirarchies child wins; any later ones with the same name are
			' ignored.
			If ItemList.Name.Equals("QueryAxisHeirarchies") Then
				ItemAxisHeirarchies = ItemList
				Exit For
			End If
		Next
		' The container is created lazily and appended as the last child of the axis, so the next
		' call finds it and reuses it.
		If ItemAxisHeirarchies Is Nothing Then
			ItemAxisHeirarchies = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("QueryAxisHeirarchies")
			mvarItemColumnAxis.AppendChild(ItemAxisHeirarchies)
		End If
		' Every node is created through QueryDocument cast to XmlDocument, because
		' XmlNode.AppendChild only accepts nodes created by the document that owns the target,
		' here the axis element.
		Dim ItemAxisHeirarchy As XmlElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("QueryAxisHeirarchy")
		Dim ItemNameElement As XmlElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("HeirarchyName")
		' Names go into CDATA sections, so brackets, ampersands and angle brackets in hierarchy
		' names are stored verbatim without entity escaping.
		Dim ItemNameData As XmlCDataSection = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(MyHeirarchy.Name)
		ItemNameElement.AppendChild(ItemNameData)
		ItemAxisHeirarchy.AppendChild(ItemNameElement)
		ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("HeirarchyUniqueName")
		ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(MyHeirarchy.UniqueName)
		ItemNameElement.AppendChild(ItemNameData)
		ItemAxisHeirarchy.AppendChild(ItemNameElement)

		ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("MPcount")
		ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(MyHeirarchy.MemberPropertiesCount.ToString)
		ItemNameElement.AppendChild(ItemNameData)
		ItemAxisHeirarchy.AppendChild(ItemNameElement)
		' The hierarchy is attached before its levels are built; since the same node reference is
		' kept, levels appended later still appear inside it in the document.
		ItemAxisHeirarchies.AppendChild(ItemAxisHeirarchy)
		' QueryAxisLevels is written only when the hierarchy has at least one level, so code
		' reading the document must allow for a QueryAxisHeirarchy with no QueryAxisLevels child.
		If MyHeirarchy.Levels.Count > 0 Then
			Dim ItemAxisLevels As XmlElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("QueryAxisLevels")
			ItemAxisHeirarchy.AppendChild(ItemAxisLevels)
			Dim ItemLevel As Level
			Dim ItemAxisLevel As XmlElement
			' Levels are written in the order the Levels collection enumerates them, one
			' QueryAxisLevel per level.
			For Each ItemLevel In MyHeirarchy.Levels
				ItemAxisLevel = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("QueryAxisLevel")

				ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("LevelUniqueName")
				ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(ItemLevel.UniqueName)
				ItemNameElement.AppendChild(ItemNameData)
				ItemAxisLevel.AppendChild(ItemNameElement)

				ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("LevelCaption")
				ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(ItemLevel.Caption)
				ItemNameElement.AppendChild(ItemNameData)
				ItemAxisLevel.AppendChild(ItemNameElement)

				ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("LevelDepth")
				' XmlConvert.ToString gives culture-invariant text for the depth, so a level at
				' depth 2 is stored as the CDATA text 2.
				ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(XmlConvert.ToString(ItemLevel.Depth))
				ItemNameElement.AppendChild(ItemNameData)
				ItemAxisLevel.AppendChild(ItemNameElement)
				' Each level element is attached only after its three children are filled in.
				ItemAxisLevels.AppendChild(ItemAxisLevel)
			Next
		End If
		' Saving happens only after the whole entry, levels included, is in the document.
		If MySaveDocument Then QueryStaticReport.SaveDocument()
	End Sub
	''' <summary>
	''' Same steps and the same output shape as AddColumnHeirarchies, including MPcount, but written
	''' under mvarItemRowAxis, which must be the QueryRowAxis element.
	''' </summary>
	Sub AddRowHeirarchies(ByRef MyHeirarchy As Heirarchy, Optional ByVal MySaveDocument As Boolean = True)
		If MyHeirarchy Is Nothing Then Exit Sub
		If QueryStaticReport.QueryDocument Is Nothing Then Exit Sub

		If mvarItemRowAxis Is Nothing Then Exit Sub
		If Not (mvarItemRowAxis.Name.Equals("QueryRowAxis")) Then Exit Sub
		If mvarItemRowAxis.ChildNodes Is Nothing Then Exit Sub
		' As on the column axis, a row axis element with no children makes the method return
		' before any container is created.
		If mvarItemRowAxis.ChildNodes.Count <= 0 Then Exit Sub
		Dim ItemAxisHeirarchies As XmlElement = Nothing
		Dim ItemList As XmlElement
		For Each ItemList In mvarItemRowAxis.ChildNodes
			If ItemList.Name.Equals("QueryAxisHeirarchies") Then
				ItemAxisHeirarchies = ItemList
				Exit For
			End If
		Next
		If ItemAxisHeirarchies Is Nothing Then
			ItemAxisHeirarchies = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("QueryAxisHeirarchies")
			mvarItemRowAxis.AppendChild(ItemAxisHeirarchies)
		End If
		Dim ItemAxisHeirarchy As XmlElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("QueryAxisHeirarchy")
		Dim ItemNameElement As XmlElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("HeirarchyName")
		Dim ItemNameData As XmlCDataSection = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(MyHeirarchy.Name)
		ItemNameElement.AppendChild(ItemNameData)
		ItemAxisHeirarchy.AppendChild(ItemNameElement)
		ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("HeirarchyUniqueName")
		ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(MyHeirarchy.UniqueName)
		ItemNameElement.AppendChild(ItemNameData)
		ItemAxisHeirarchy.AppendChild(ItemNameElement)

		ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("MPcount")
		ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(MyHeirarchy.MemberPropertiesCount.ToString)
		ItemNameElement.AppendChild(ItemNameData)
		ItemAxisHeirarchy.AppendChild(ItemNameElement)
		' Attached before the optional level list, for the same reason as on the column axis.
		ItemAxisHeirarchies.AppendChild(ItemAxisHeirarchy)
		If MyHeirarchy.Levels.Count > 0 Then
			Dim ItemAxisLevels As XmlElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("QueryAxisLevels")
			ItemAxisHeirarchy.AppendChild(ItemAxisLevels)
			Dim ItemLevel As Level
			Dim ItemAxisLevel As XmlElement
			For Each ItemLevel In MyHeirarchy.Levels
				ItemAxisLevel = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("QueryAxisLevel")

				ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("LevelUniqueName")
				ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(ItemLevel.UniqueName)
				ItemNameElement.AppendChild(ItemNameData)
				ItemAxisLevel.AppendChild(ItemNameElement)

				ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("LevelCaption")
				ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(ItemLevel.Caption)
				ItemNameElement.AppendChild(ItemNameData)
				ItemAxisLevel.AppendChild(ItemNameElement)

				ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("LevelDepth")
				ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(XmlConvert.ToString(ItemLevel.Depth))
				ItemNameElement.AppendChild(ItemNameData)
				ItemAxisLevel.AppendChild(ItemNameElement)
				ItemAxisLevels.AppendChild(ItemAxisLevel)
			Next
		End If
		' Pass False for MySaveDocument to batch several row additions and save once.
		If MySaveDocument Then QueryStaticReport.SaveDocument()
	End Sub
	''' <summary>
	''' Same steps as the column and row methods, written under mvarItemFilterAxis, which must be
	''' the QueryFilterAxis element. Its entries carry no MPcount element.
	''' </summary>
	Sub AddFilterHeirarchies(ByRef MyHeirarchy As Heirarchy, Optional ByVal MySaveDocument As Boolean = True)
		If MyHeirarchy Is Nothing Then Exit Sub
		If QueryStaticReport.QueryDocument Is Nothing Then Exit Sub

		If mvarItemFilterAxis Is Nothing Then Exit Sub
		If Not (mvarItemFilterAxis.Name.Equals("QueryFilterAxis")) Then Exit Sub
		If mvarItemFilterAxis.ChildNodes Is Nothing Then Exit Sub
		If mvarItemFilterAxis.ChildNodes.Count <= 0 Then Exit Sub
		Dim ItemAxisHeirarchies As XmlElement = Nothing
		Dim ItemList As XmlElement
		For Each ItemList In mvarItemFilterAxis.ChildNodes
			If ItemList.Name.Equals("QueryAxisHeirarchies") Then
				ItemAxisHeirarchies = ItemList
				Exit For
			End If
		Next
		If ItemAxisHeirarchies Is Nothing Then
			ItemAxisHeirarchies = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("QueryAxisHeirarchies")
			mvarItemFilterAxis.AppendChild(ItemAxisHeirarchies)
		End If
		Dim ItemAxisHeirarchy As XmlElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("QueryAxisHeirarchy")
		Dim ItemNameElement As XmlElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("HeirarchyName")
		Dim ItemNameData As XmlCDataSection = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(MyHeirarchy.Name)
		ItemNameElement.AppendChild(ItemNameData)
		ItemAxisHeirarchy.AppendChild(ItemNameElement)
		ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("HeirarchyUniqueName")
		ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(MyHeirarchy.UniqueName)
		ItemNameElement.AppendChild(ItemNameData)
		ItemAxisHeirarchy.AppendChild(ItemNameElement)
		' Only HeirarchyName and HeirarchyUniqueName precede the level list here, so readers of
		' filter-axis hierarchies must not expect a member-properties count.
		ItemAxisHeirarchies.AppendChild(ItemAxisHeirarchy)
		If MyHeirarchy.Levels.Count > 0 Then
			Dim ItemAxisLevels As XmlElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("QueryAxisLevels")
			ItemAxisHeirarchy.AppendChild(ItemAxisLevels)
			Dim ItemLevel As Level
			Dim ItemAxisLevel As XmlElement
			For Each ItemLevel In MyHeirarchy.Levels
				ItemAxisLevel = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("QueryAxisLevel")

				ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("LevelUniqueName")
				ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(ItemLevel.UniqueName)
				ItemNameElement.AppendChild(ItemNameData)
				ItemAxisLevel.AppendChild(ItemNameElement)

				ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("LevelCaption")
				ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(ItemLevel.Caption)
				ItemNameElement.AppendChild(ItemNameData)
				ItemAxisLevel.AppendChild(ItemNameElement)

				ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("LevelDepth")
				ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(XmlConvert.ToString(ItemLevel.Depth))
				ItemNameElement.AppendChild(ItemNameData)
				ItemAxisLevel.AppendChild(ItemNameElement)
				ItemAxisLevels.AppendChild(ItemAxisLevel)
			Next
		End If
		If MySaveDocument Then QueryStaticReport.SaveDocument()
	End Sub
	''' <summary>
	''' MyMember and its Dimension, Heirarchy and Level are dereferenced without checks, so all four
	''' must be set. The method never calls SaveDocument, so the caller must save to persist the new
	''' member.
	''' </summary>
	Sub AddFilterMember(ByRef MyMember As QueryTableFilter)
		If QueryStaticReport.QueryDocument Is Nothing Then Exit Sub
		If mvarItemFilterAxis Is Nothing Then Exit Sub
		If Not (mvarItemFilterAxis.Name.Equals("QueryFilterAxis")) Then Exit Sub
		If mvarItemFilterAxis.ChildNodes Is Nothing Then Exit Sub
		' A filter axis element with no children makes the method return before the member
		' container is searched.
		If mvarItemFilterAxis.ChildNodes.Count <= 0 Then Exit Sub
		Dim ItemAxisMembers As XmlElement = Nothing
		Dim ItemList As XmlElement
		For Each ItemList In mvarItemFilterAxis.ChildNodes
			If ItemList.Name.Equals("QueryAxisMembers") Then
				ItemAxisMembers = ItemList
				Exit For
			End If
		Next
		' Unlike the hierarchy methods, this one does not create its container; if no
		' QueryAxisMembers child exists, the member is dropped without error.
		If ItemAxisMembers Is Nothing Then Exit Sub
		Dim ItemAxisMember As XmlElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("QueryAxisMember")
		' Row and Column are always written as 0 through XmlConvert, so every filter member added
		' here carries position attributes 0 and 0.
		ItemAxisMember.SetAttribute("Row", XmlConvert.ToString(0))
		ItemAxisMember.SetAttribute("Column", XmlConvert.ToString(0))


		Dim ItemNameElement As XmlElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("DimensionName")
		Dim ItemNameData As XmlCDataSection = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(MyMember.Dimension.Name)
		ItemNameElement.AppendChild(ItemNameData)
		ItemAxisMember.AppendChild(ItemNameElement)
		ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("DimensionUniqueName")
		ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(MyMember.Dimension.UniqueName)
		ItemNameElement.AppendChild(ItemNameData)
		ItemAxisMember.AppendChild(ItemNameElement)
		ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("HeirarchyName")
		ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(MyMember.Heirarchy.Name)
		ItemNameElement.AppendChild(ItemNameData)
		ItemAxisMember.AppendChild(ItemNameElement)
		ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("HeirarchyUniqueName")
		ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(MyMember.Heirarchy.UniqueName)
		ItemNameElement.AppendChild(ItemNameData)
		ItemAxisMember.AppendChild(ItemNameElement)
		ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("LevelUniqueName")
		ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(MyMember.Level.UniqueName)
		ItemNameElement.AppendChild(ItemNameData)
		ItemAxisMember.AppendChild(ItemNameElement)
		ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("LevelCaption")
		ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(MyMember.Level.Caption)
		ItemNameElement.AppendChild(ItemNameData)
		ItemAxisMember.AppendChild(ItemNameElement)
		ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("LevelDepth")
		' Depth is written through XmlConvert, giving invariant text as on the hierarchy levels.
		ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(XmlConvert.ToString(MyMember.Level.Depth))
		ItemNameElement.AppendChild(ItemNameData)
		ItemAxisMember.AppendChild(ItemNameElement)
		ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("MemberUniqueName")
		ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(MyMember.UniqueName)
		ItemNameElement.AppendChild(ItemNameData)
		ItemAxisMember.AppendChild(ItemNameElement)
		ItemNameElement = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("MemberCaption")
		ItemNameData = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateCDataSection(MyMember.Caption)
		ItemNameElement.AppendChild(ItemNameData)
		ItemAxisMember.AppendChild(ItemNameElement)
		' The member is attached only once it is complete and goes after any members already in
		' the container, so insertion order is kept.
		ItemAxisMembers.AppendChild(ItemAxisMember)
	End Sub
End Class
#End Region
