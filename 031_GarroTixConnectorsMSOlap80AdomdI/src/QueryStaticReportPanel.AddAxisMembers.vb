Option Explicit On

Imports Microsoft.AnalysisServices.AdomdClient

Imports Microsoft.Win32

Imports System
Imports System.Xml
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.CodeDom
Imports System.Resources
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.Data.SqlTypes
Imports GarroTixAdomdConstants
Imports GarroTixCommonDefinitions
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Common.Licensing
Imports GarroTix.MiniGraph.GraphInterfaces

Partial Public Class QueryStaticReportPanel
	Inherits BaseObject
	Implements IQueryTableStyle
	Implements IQueryDisplayMode
	Implements IQueryStaticReportPanelStyle
	Implements IQueryGraphStyle

#Region " Class Variables "

#End Region

#Region " Class Methods "

	Public Sub AddDefaultMeasure(ByRef MyMember As QueryMeasure)

		REM -- Hmmm - We always need to add the QueryAxisMembers or this will not work

		Dim MyAxisMembers As XmlElement
		Dim MyItemAxisMember As XmlElement
		Dim MyItemTemp As XmlElement
		Dim MyItemCData As XmlCDataSection

		If Me.QueryStaticReport.QueryDocument Is Nothing Then Exit Sub
		If mvarItemMeasureAxis Is Nothing Then Exit Sub
		' The field must hold the QueryMeasureAxis element itself; any other element makes
		' this call a silent no-op.
		If mvarItemMeasureAxis.Name.Equals("QueryMeasureAxis") = False Then Exit Sub

		REM -- We will add the elements to the XMLNODE first - then save the entire node
		REM -- This allows us to add an entire data structure without having to rebuild it

		REM -- mvarItemMeasureAxis is the root of the Measure Axis - we need to find the QueryAxisMembers tag
		REM -- The structure will be as follows :
		REM -- <QueryMeasureAxis Nodes = n>
		REM -- <QueryAxisMembers Nodes = n>
		REM -- <QueryAxisMember>
		REM -- <Member Caption>Content</Member Caption>

		If mvarItemMeasureAxis.ChildNodes Is Nothing Then Exit Sub
		If mvarItemMeasureAxis.ChildNodes.Count <= 0 Then Exit Sub

		MyAxisMembers = Nothing
		For Each MyItemTemp In mvarItemMeasureAxis.ChildNodes
			If MyItemTemp.Name.Equals("QueryAxisMembers") Then
				' Only the first QueryAxisMembers child is used; any later one is ignored.
				MyAxisMembers = MyItemTemp
				Exit For
			End If
		Next

		' When the axis has no QueryAxisMembers child the call does nothing. The container is
		' never created here.
		If MyAxisMembers Is Nothing Then Exit Sub

		' The element names written here, including the HeirarchyName spelling, make up the
		' saved layout format. Renaming one changes what is stored.
		MyItemAxisMember = Me.QueryStaticReport.QueryDocument.CreateElement("QueryAxisMember")
		' The default measure is always placed at row 0, column 0 and stores only its name and
		' caption.
		MyItemAxisMember.SetAttribute("Row", "0")
		MyItemAxisMember.SetAttribute("Column", "0")

		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("MemberUniqueName")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.MeasureName)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("MemberCaption")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.MeasureCaption)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		' The member element is fully built before this append, so the document only ever
		' gains a complete QueryAxisMember.
		MyAxisMembers.AppendChild(MyItemAxisMember)

	End Sub

	REM *** Column

	Public Sub AddColumnMember(ByRef MyMember As Microsoft.AnalysisServices.AdomdClient.Member, ByRef MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level, ByVal MyRow As Integer, ByVal MyColumn As Integer, Optional ByVal MyFullName As String = "")

		Dim MyAxisMembers As XmlElement
		Dim MyItemAxisMember As XmlElement
		Dim MyItemTemp As XmlElement
		Dim MyItemCData As XmlCDataSection
		Dim MyMemberPropertyNames As String
		Dim MyMemberPropertyNamesCaption As String
		Dim MyMemberPropertyNamesUniqueName As String
		Dim MyMemberPropertyName As String
		Dim MyMemberPropertyValue As String
		Dim MyMemberPropertyUniqueName As String


		If Me.QueryStaticReport.QueryDocument Is Nothing Then Exit Sub

		If mvarItemColumnAxis Is Nothing Then Exit Sub
		' The guards exit quietly instead of throwing, so a column axis that is not set up
		' simply records nothing.
		If mvarItemColumnAxis.Name.Equals("QueryColumnAxis") = False Then Exit Sub

		REM -- We will add the elements to the XMLNODE first - then save the entire node
		REM -- This allows us to add an entire data structure without having to rebuild it

		REM -- mvarItemAxis is the root of the Column Axis - we need to find the QueryAxisMembers tag
		REM -- The structure will be as follows :
		REM -- <QueryColumnAxis Nodes = n>
		REM -- <QueryAxisMembers Nodes = n>
		REM -- <QueryAxisMember>
		REM -- <Member Caption>Content</Member Caption>

		If mvarItemColumnAxis.ChildNodes Is Nothing Then Exit Sub
		If mvarItemColumnAxis.ChildNodes.Count <= 0 Then Exit Sub

		MyAxisMembers = Nothing
		For Each MyItemTemp In mvarItemColumnAxis.ChildNodes
			If MyItemTemp.Name.Equals("QueryAxisMembers") Then
				MyAxisMembers = MyItemTemp
				Exit For
			End If
		Next

		If MyAxisMembers Is Nothing Then Exit Sub
		' Every dimension, hierarchy and level field below is read from MyLevel, so without it
		' nothing is written.
		If MyLevel Is Nothing Then Exit Sub

		MyItemAxisMember = Me.QueryStaticReport.QueryDocument.CreateElement("QueryAxisMember")
		' XmlConvert writes the integers without culture formatting, so the Row and Column
		' attributes read back the same on any locale.
		MyItemAxisMember.SetAttribute("Row", XmlConvert.ToString(MyRow))
		MyItemAxisMember.SetAttribute("Column", XmlConvert.ToString(MyColumn))

		REM -- Dimension Name
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("DimensionName")
		' CDATA keeps brackets, ampersands and angle brackets in MDX names as they are,
		' without entity escaping.
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyLevel.Dimension.Name)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Dimension Unique Name
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("DimensionUniqueName")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyLevel.Dimension.UniqueName)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Hierarchy Name
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("HeirarchyName")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyLevel.Heirarchy.Name)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Hierarchy Unique Name
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("HeirarchyUniqueName")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyLevel.HierarchyUniqueName)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Level Unique Name
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("LevelUniqueName")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyLevel.UniqueName)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Level Caption
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("LevelCaption")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyLevel.Caption)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Level Depth
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("LevelDepth")
		' The depth comes from the member, while the other level fields come from MyLevel.
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(XmlConvert.ToString(MyMember.LevelDepth))
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Member Unique Name
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("MemberUniqueName")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.UniqueName)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Member Caption
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("MemberCaption")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.Caption)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- 4.0.0.4
		REM -- Member FullName

		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("MemberFullName")
		' In Visual Basic a Nothing string compares equal to "", so both a missing and an
		' empty full name are stored as "*".
		If MyFullName = "" Then
			REM - Insert a wildcard
			MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection("*")
		Else
			MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyFullName)
		End If
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		MyMemberPropertyNamesCaption = ""
		MyMemberPropertyNames = ""
		MyMemberPropertyNamesUniqueName = ""
		' MPNUM and MPUN are written only when the member has properties. A member without
		' them gets neither element, not an empty pair.
		If Not MyMember.MemberProperties Is Nothing AndAlso MyMember.MemberProperties.Count > 0 Then
			REM -- 
			REM -- MPNUM = Member Property Number
			REM -- MPUN = Member Property UNIQUE NAME
			REM -- 
			MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("MPNUM")
			' MPNUM holds the property count, which is also the number of records packed into
			' MPUN.
			MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.MemberProperties.Count.ToString)
			MyItemTemp.AppendChild(MyItemCData)
			MyItemAxisMember.AppendChild(MyItemTemp)
			MyMemberPropertyNames = ""
			MyMemberPropertyNamesUniqueName = ""
			For MyIndex As Integer = 0 To MyMember.MemberProperties.Count - 1
				' An empty or missing name or unique name is written as "*" so no field
				' between the pipes is ever empty.
				If Not String.IsNullOrEmpty(MyMember.MemberProperties(MyIndex).Name) Then
					MyMemberPropertyName = MyMember.MemberProperties(MyIndex).Name
				Else
					MyMemberPropertyName = "*"
				End If
				If Not String.IsNullOrEmpty(MyMember.MemberProperties(MyIndex).UniqueName) Then
					MyMemberPropertyUniqueName = MyMember.MemberProperties(MyIndex).UniqueName
				Else
					MyMemberPropertyUniqueName = "*"
				End If
				REM -- Settign this value will give me an internal MSOLAP exception - Catch it
				Try
					' Reading Value can throw inside the provider, so any exception, a Nothing
					' or an empty value is stored as "*". That keeps every record at three
					' fields.
					If Not String.IsNullOrEmpty(CStr(MyMember.MemberProperties(MyIndex).Value)) Then
						MyMemberPropertyValue = CStr(MyMember.MemberProperties(MyIndex).Value)
					Else
						MyMemberPropertyValue = "*"
					End If
				Catch ex As Exception
					MyMemberPropertyValue = "*"
				End Try

				' Each property adds name, four pipes, value, four pipes, unique name, then
				' eight pipes as a record break. The Substring just below cuts the last eight
				' pipes. For two properties ("Color", "Red", "[P].[Color]") and ("Size",
				' empty, empty) the result is
				' "Color||||Red||||[P].[Color]||||||||Size||||*||||*". The loop only runs with
				' at least one property, and every record is longer than eight characters, so
				' the cut never goes out of range.
				MyMemberPropertyNames &= MyMemberPropertyName & "||||" & MyMemberPropertyValue & "||||" & MyMemberPropertyUniqueName & "||||||||"
			Next MyIndex
			REM -- 
			REM -- Get Rid of the last trailing ||!!!!
			REM -- 
			MyMemberPropertyNames = MyMemberPropertyNames.Substring(0, (MyMemberPropertyNames.Length - 8))
			REM --
			REM -- Create the Items !!
			REM --
			MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("MPUN")
			MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyMemberPropertyNames)
			MyItemTemp.AppendChild(MyItemCData)
			MyItemAxisMember.AppendChild(MyItemTemp)
		End If

		REM -- Add the Item
		MyAxisMembers.AppendChild(MyItemAxisMember)

	End Sub

	''' <summary>
	''' The row counterpart of AddColumnMember. It writes the same elements in the same order
	''' under QueryRowAxis.
	''' </summary>
	Public Sub AddRowMember(ByRef MyMember As Microsoft.AnalysisServices.AdomdClient.Member, ByRef MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level, ByVal MyRow As Integer, ByVal MyColumn As Integer, Optional ByVal MyFullName As String = "")
		Dim MyAxisMembers As XmlElement
		Dim MyItemAxisMember As XmlElement
		Dim MyItemTemp As XmlElement
		Dim MyItemCData As XmlCDataSection
		Dim MyMemberPropertyNames As String
		Dim MyMemberPropertyNamesCaption As String
		Dim MyMemberPropertyNamesUniqueName As String
		Dim MyMemberPropertyName As String
		Dim MyMemberPropertyValue As String
		Dim MyMemberPropertyUniqueName As String

		If Me.QueryStaticReport.QueryDocument Is Nothing Then Exit Sub

		If mvarItemRowAxis Is Nothing Then Exit Sub
		' The same quiet exits apply to the row axis: no document, no QueryRowAxis element or
		' no QueryAxisMembers child means nothing is added.
		If mvarItemRowAxis.Name.Equals("QueryRowAxis") = False Then Exit Sub

		REM -- We will add the elements to the XMLNODE first - then save the entire node
		REM -- This allows us to add an entire data structure without having to rebuild it

		REM -- mvarItemAxis is the root of the Row Axis - we need to find the QueryAxisMembers tag
		REM -- The structure will be as follows :
		REM -- <QueryRowAxis Nodes = n>
		REM -- <QueryAxisMembers Nodes = n>
		REM -- <QueryAxisMember>
		REM -- <Member Caption>Content</Member Caption>

		If mvarItemRowAxis.ChildNodes Is Nothing Then Exit Sub
		If mvarItemRowAxis.ChildNodes.Count <= 0 Then Exit Sub

		MyAxisMembers = Nothing
		For Each MyItemTemp In mvarItemRowAxis.ChildNodes
			If MyItemTemp.Name.Equals("QueryAxisMembers") Then
				MyAxisMembers = MyItemTemp
				Exit For
			End If
		Next

		If MyAxisMembers Is Nothing Then Exit Sub
		If MyLevel Is Nothing Then Exit Sub

		MyItemAxisMember = Me.QueryStaticReport.QueryDocument.CreateElement("QueryAxisMember")
		MyItemAxisMember.SetAttribute("Row", XmlConvert.ToString(MyRow))
		MyItemAxisMember.SetAttribute("Column", XmlConvert.ToString(MyColumn))

		REM -- Dimension Name
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("DimensionName")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyLevel.Dimension.Name)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Dimension Unique Name
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("DimensionUniqueName")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyLevel.Dimension.UniqueName)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Hierarchy Name
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("HeirarchyName")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyLevel.Heirarchy.Name)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Hierarchy Unique Name
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("HeirarchyUniqueName")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyLevel.HierarchyUniqueName)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Level Unique Name
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("LevelUniqueName")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyLevel.UniqueName)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Level Caption
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("LevelCaption")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyLevel.Caption)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Level Depth
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("LevelDepth")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(XmlConvert.ToString(MyMember.LevelDepth))
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Member Unique Name
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("MemberUniqueName")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.UniqueName)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Member Caption
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("MemberCaption")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.Caption)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- 4.0.0.4
		REM -- Member FullName
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("MemberFullName")
		If MyFullName = "" Then
			REM - Insert a wildcard
			MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection("*")
		Else
			MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyFullName)
		End If
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Member Properties Support - Version 4.0.0.4
		REM -- Setting this allows linked Members to be added to row sets with an ancestor relationship.
		MyMemberPropertyNames = ""
		MyMemberPropertyNamesCaption = ""
		If Not MyMember.MemberProperties Is Nothing AndAlso MyMember.MemberProperties.Count > 0 Then
			REM -- 
			REM -- MPNUM = Member Property Number
			REM -- MPUN = Member Property UNIQUE NAME
			REM -- 
			MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("MPNUM")
			MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.MemberProperties.Count.ToString)
			MyItemTemp.AppendChild(MyItemCData)
			MyItemAxisMember.AppendChild(MyItemTemp)
			MyMemberPropertyNames = ""
			MyMemberPropertyNamesUniqueName = ""
			MyMemberPropertyNamesCaption = ""
			For MyIndex As Integer = 0 To MyMember.MemberProperties.Count - 1
				If Not String.IsNullOrEmpty(MyMember.MemberProperties(MyIndex).Name) Then
					MyMemberPropertyName = MyMember.MemberProperties(MyIndex).Name
				Else
					MyMemberPropertyName = "*"
				End If
				If Not String.IsNullOrEmpty(MyMember.MemberProperties(MyIndex).UniqueName) Then
					MyMemberPropertyUniqueName = MyMember.MemberProperties(MyIndex).UniqueName
				Else
					MyMemberPropertyUniqueName = "*"
				End If
				REM -- Settign this value will give me an internal MSOLAP exception - Catch it
				Try
					' As in the column version, a value that throws, is Nothing or is empty
					' becomes "*" so the record keeps its three fields.
					If Not String.IsNullOrEmpty(CStr(MyMember.MemberProperties(MyIndex).Value)) Then
						MyMemberPropertyValue = CStr(MyMember.MemberProperties(MyIndex).Value)
					Else
						MyMemberPropertyValue = "*"
					End If
				Catch ex As Exception
					MyMemberPropertyValue = "*"
				End Try

				' Same record layout as the column version: name||||value||||unique name, with
				' records split by eight pipes. The trailing eight are cut just below, so the
				' row and column strings can be read back by the same split.
				MyMemberPropertyNames &= MyMemberPropertyName & "||||" & MyMemberPropertyValue & "||||" & MyMemberPropertyUniqueName & "||||||||"
			Next MyIndex
			REM -- 
			REM -- Get Rid of the last trailing ||!!!!
			REM -- 
			MyMemberPropertyNames = MyMemberPropertyNames.Substring(0, (MyMemberPropertyNames.Length - 8))
			REM --
			REM -- Create the Items !!
			REM --
			MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("MPUN")
			MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyMemberPropertyNames)
			MyItemTemp.AppendChild(MyItemCData)
			MyItemAxisMember.AppendChild(MyItemTemp)
		End If

		REM -- Add the Item
		MyAxisMembers.AppendChild(MyItemAxisMember)

	End Sub

	''' <summary>
	''' This overload is for members from the query parser. Row and column default to 0, and the
	''' names are taken from the member, or from its Level when one is set.
	''' </summary>
	Public Sub AddColumnMember(ByRef MyMember As QueryTableParserMember, Optional ByVal MyRow As Integer = 0, Optional ByVal MyColumn As Integer = 0)

		Dim MyAxisMembers As XmlElement
		Dim MyItemAxisMember As XmlElement
		Dim MyItemTemp As XmlElement
		Dim MyItemCData As XmlCDataSection
		Dim MyHierarchyName As String
		Dim MyDimensionName As String
		Dim MyMemberPropertyNames As String
		Dim MyMemberPropertyNamesCaption As String

		If Me.QueryStaticReport.QueryDocument Is Nothing Then Exit Sub

		If mvarItemColumnAxis Is Nothing Then Exit Sub
		If mvarItemColumnAxis.Name.Equals("QueryColumnAxis") = False Then Exit Sub

		REM -- We will add the elements to the XMLNODE first - then save the entire node
		REM -- This allows us to add an entire data structure without having to rebuild it

		REM -- mvarItemAxis is the root of the Column Axis - we need to find the QueryAxisMembers tag
		REM -- The structure will be as follows :
		REM -- <QueryColumnAxis Nodes = n>
		REM -- <QueryAxisMembers Nodes = n>
		REM -- <QueryAxisMember>
		REM -- <Member Caption>Content</Member Caption>

		If mvarItemColumnAxis.ChildNodes Is Nothing Then Exit Sub
		If mvarItemColumnAxis.ChildNodes.Count <= 0 Then Exit Sub

		MyAxisMembers = Nothing
		For Each MyItemTemp In mvarItemColumnAxis.ChildNodes
			If MyItemTemp.Name.Equals("QueryAxisMembers") Then
				MyAxisMembers = MyItemTemp
				Exit For
			End If
		Next

		If MyAxisMembers Is Nothing Then Exit Sub

		MyItemAxisMember = Me.QueryStaticReport.QueryDocument.CreateElement("QueryAxisMember")
		MyItemAxisMember.SetAttribute("Row", XmlConvert.ToString(MyRow))
		MyItemAxisMember.SetAttribute("Column", XmlConvert.ToString(MyColumn))

		REM -- Dimension Name
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("DimensionName")

		REM -- Populate the Variables first
		MyHierarchyName = MyMember.HierarchyUniqueName
		' These defaults apply when the member has no Level. Both the dimension and hierarchy
		' display names then fall back to the unique names.
		MyDimensionName = MyMember.DimensionUniqueName
		REM --
		REM -- 4.0.7.5 - Move to Strip the Bracket if the Dimension is Flat
		REM --
		If Not MyMember.Level Is Nothing Then
			' A hierarchy whose Name equals its UniqueName is treated as flat. Its display
			' name is then the Caption, or the Name with brackets stripped when the Caption is
			' empty, so "[Time]" becomes "Time". Only the HeirarchyName text changes, because
			' HeirarchyUniqueName below is always taken from the member itself.
			If CType(MyMember.Level.Heirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name.Equals(CType(MyMember.Level.Heirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then
				If Not CType(MyMember.Level.Heirarchy, BaseOlapElement).Caption.Equals("") Then
					MyHierarchyName = CType(MyMember.Level.Heirarchy, BaseOlapElement).Caption
				Else
					MyHierarchyName = Replace(CType(MyMember.Level.Heirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name, "[", "")
					MyHierarchyName = Replace(MyHierarchyName, "]", "")
				End If
			Else
				MyHierarchyName = CType(MyMember.Level.Heirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
			End If
			' With a Level, the dimension display name comes from the level's dimension, not
			' from DimensionUniqueName.
			MyDimensionName = CType(MyMember.Level.Dimension, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
		End If

		' The DimensionName element was created before the names were worked out. Its content
		' is attached only now, so the name used is the one chosen above.
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyDimensionName)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Dimension Unique Name
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("DimensionUniqueName")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.DimensionUniqueName)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Hierarchy Name
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("HeirarchyName")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyHierarchyName)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Hierarchy Unique Name
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("HeirarchyUniqueName")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.HierarchyUniqueName)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Level Unique Name
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("LevelUniqueName")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.LevelUniqueName)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Level Caption
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("LevelCaption")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.LevelCaption)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Level Depth
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("LevelDepth")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(XmlConvert.ToString(MyMember.LevelDepth))
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Member Unique Name
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("MemberUniqueName")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.UniqueName)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- Member Caption
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("MemberCaption")
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.Caption)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		REM -- 4.0.0.4
		REM -- Member FullName
		MyItemTemp = Me.QueryStaticReport.QueryDocument.CreateElement("MemberFullName")
		' This overload writes FullName as given, with no "*" substitution. It also writes no
		' MPNUM or MPUN elements.
		MyItemCData = Me.QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.FullName)
		MyItemTemp.AppendChild(MyItemCData)
		MyItemAxisMember.AppendChild(MyItemTemp)

		MyMemberPropertyNames = ""
		MyMemberPropertyNamesCaption = ""

		REM -- Add the Item
		MyAxisMembers.AppendChild(MyItemAxisMember)

	End Sub

#End Region

End Class
