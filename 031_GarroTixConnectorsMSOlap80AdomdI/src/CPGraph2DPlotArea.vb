' Binds a plot-area XML element to five settings objects, one for each child element named after a
' type: style, 3D view, bar, pie and fill style. The constructor stores the element and the shared
' CPGraph2DSetting, then InitialiseDocument makes sure each child element exists, wraps each one
' in its object, and asks the setting object to save. Every child object gets the same setting
' object, and the bar, pie and fill-style classes here save through it when their values change.
' The read-only properties only return the objects built during construction.
Imports System.Xml

Public Class CPGraph2DPlotArea
	' Variables
	Private mvarItemRoot As XmlElement
	''' <summary>
	''' Shared setting object: it is passed to every child object and asked to save once
	''' initialisation ends.
	''' </summary>
	Private mvarCPGraph2DSetting As CPGraph2DSetting
	Private mvarCPGraph2DStyle As CPGraph2DStyle
	Private mvarCPGraph2DPlotAreaView3D As CPGraph2DPlotAreaView3D
	Private mvarCPGraph2DPlotAreaBar As CPGraph2DPlotAreaBar
	Private mvarCPGraph2DPlotAreaPie As CPGraph2DPlotAreaPie
	Private mvarCPGraph2DPlotAreaFillStyle As CPGraph2DPlotAreaFillStyle
	' Methods
	Public Sub New(ByRef MyCPGraph2DSetting As CPGraph2DSetting, ByVal MyItemRoot As XmlElement)
		Me.mvarItemRoot = MyItemRoot
		Me.mvarCPGraph2DSetting = MyCPGraph2DSetting
		Me.mvarCPGraph2DStyle = Nothing
		Me.mvarCPGraph2DPlotAreaView3D = Nothing
		Me.mvarCPGraph2DPlotAreaBar = Nothing
		Me.mvarCPGraph2DPlotAreaPie = Nothing
		Me.mvarCPGraph2DPlotAreaFillStyle = Nothing
		Me.InitialiseDocument()
	End Sub
	''' <summary>
	''' Builds the five child objects in three passes. For an empty root that has an owner document,
	''' it first appends one element per type. It then walks the children and wraps each element
	''' whose name matches a type name. Last, any type still without an object gets a newly appended
	''' element. Example: a root holding only a CPGraph2DPlotAreaBar element keeps that bar, then
	''' gains Style, View3D, Pie and FillStyle elements after it, in that order.
	''' </summary>
	Private Sub InitialiseDocument()
		Try
			Dim mvarItemNode As XmlElement
			' CreateElement needs the owner document, so with no owner document nothing is created
			' and every type not found among the children stays Nothing.
			If ((Me.mvarItemRoot.ChildNodes.Count <= 0) AndAlso (Not Me.mvarItemRoot.OwnerDocument Is Nothing)) Then
				mvarItemNode = Me.mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DStyle).Name)
				Me.mvarItemRoot.AppendChild(mvarItemNode)
				mvarItemNode = Me.mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DPlotAreaView3D).Name)
				Me.mvarItemRoot.AppendChild(mvarItemNode)
				mvarItemNode = Me.mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DPlotAreaBar).Name)
				Me.mvarItemRoot.AppendChild(mvarItemNode)
				mvarItemNode = Me.mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DPlotAreaPie).Name)
				Me.mvarItemRoot.AppendChild(mvarItemNode)
				mvarItemNode = Me.mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DPlotAreaFillStyle).Name)
				Me.mvarItemRoot.AppendChild(mvarItemNode)
			End If
			If (Me.mvarItemRoot.ChildNodes.Count > 0) Then
				Dim mvarNodeName As String
				' Text, comment and other non-element nodes are skipped, and elements with unknown
				' names are ignored; if two children share a type name, the object built from the
				' later one replaces the earlier.
				For Each mvarChildNode As XmlNode In Me.mvarItemRoot.ChildNodes
					mvarItemNode = TryCast(mvarChildNode, XmlElement)
					If (mvarItemNode Is Nothing) Then Continue For
					mvarNodeName = mvarItemNode.Name
					If (mvarNodeName = GetType(CPGraph2DStyle).Name) Then
						Me.mvarCPGraph2DStyle = New CPGraph2DStyle(Me.CPGraph2DSetting, mvarItemNode, "")
					ElseIf (mvarNodeName = GetType(CPGraph2DPlotAreaView3D).Name) Then
						Me.mvarCPGraph2DPlotAreaView3D = New CPGraph2DPlotAreaView3D(Me.CPGraph2DSetting, mvarItemNode)
					ElseIf (mvarNodeName = GetType(CPGraph2DPlotAreaBar).Name) Then
						Me.mvarCPGraph2DPlotAreaBar = New CPGraph2DPlotAreaBar(Me.CPGraph2DSetting, mvarItemNode)
					ElseIf (mvarNodeName = GetType(CPGraph2DPlotAreaPie).Name) Then
						Me.mvarCPGraph2DPlotAreaPie = New CPGraph2DPlotAreaPie(Me.CPGraph2DSetting, mvarItemNode)
					ElseIf (mvarNodeName = GetType(CPGraph2DPlotAreaFillStyle).Name) Then
						Me.mvarCPGraph2DPlotAreaFillStyle = New CPGraph2DPlotAreaFillStyle(Me.CPGraph2DSetting, mvarItemNode)
					End If
				Next mvarChildNode
			End If
			' Fallback for a root that already had children but lacked this one; the new element
			' goes after the existing children, and the same pattern repeats for each type below.
			If ((Me.mvarCPGraph2DStyle Is Nothing) AndAlso (Not Me.mvarItemRoot.OwnerDocument Is Nothing)) Then
				mvarItemNode = Me.mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DStyle).Name)
				Me.mvarItemRoot.AppendChild(mvarItemNode)
				Me.mvarCPGraph2DStyle = New CPGraph2DStyle(Me.CPGraph2DSetting, mvarItemNode, "")
			End If
			If ((Me.mvarCPGraph2DPlotAreaView3D Is Nothing) AndAlso (Not Me.mvarItemRoot.OwnerDocument Is Nothing)) Then
				mvarItemNode = Me.mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DPlotAreaView3D).Name)
				Me.mvarItemRoot.AppendChild(mvarItemNode)
				Me.mvarCPGraph2DPlotAreaView3D = New CPGraph2DPlotAreaView3D(Me.CPGraph2DSetting, mvarItemNode)
			End If
			If ((Me.mvarCPGraph2DPlotAreaBar Is Nothing) AndAlso (Not Me.mvarItemRoot.OwnerDocument Is Nothing)) Then
				mvarItemNode = Me.mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DPlotAreaBar).Name)
				Me.mvarItemRoot.AppendChild(mvarItemNode)
				Me.mvarCPGraph2DPlotAreaBar = New CPGraph2DPlotAreaBar(Me.CPGraph2DSetting, mvarItemNode)
			End If
			If ((Me.mvarCPGraph2DPlotAreaPie Is Nothing) AndAlso (Not Me.mvarItemRoot.OwnerDocument Is Nothing)) Then
				mvarItemNode = Me.mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DPlotAreaPie).Name)
				Me.mvarItemRoot.AppendChild(mvarItemNode)
				Me.mvarCPGraph2DPlotAreaPie = New CPGraph2DPlotAreaPie(Me.CPGraph2DSetting, mvarItemNode)
			End If
			If ((Me.mvarCPGraph2DPlotAreaFillStyle Is Nothing) AndAlso (Not Me.mvarItemRoot.OwnerDocument Is Nothing)) Then
				mvarItemNode = Me.mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DPlotAreaFillStyle).Name)
				Me.mvarItemRoot.AppendChild(mvarItemNode)
				Me.mvarCPGraph2DPlotAreaFillStyle = New CPGraph2DPlotAreaFillStyle(Me.CPGraph2DSetting, mvarItemNode)
			End If
		Catch ex As Exception
		End Try
		' This call sits outside the Try, so the save still happens when building a child failed
		' part-way; an error thrown by the save itself is not caught here.
		Me.CPGraph2DSetting.SaveDocument()
	End Sub

	' Properties
	Public ReadOnly Property CPGraph2DSetting As CPGraph2DSetting
		Get
			Return Me.mvarCPGraph2DSetting
		End Get
	End Property
	''' <summary>
	''' These properties return the objects built at construction; one is Nothing only when its
	''' element was missing and the root had no owner document, or when initialisation stopped on an
	''' error before reaching it.
	''' </summary>
	Public ReadOnly Property CPGraph2DStyle As CPGraph2DStyle
		Get
			Return Me.mvarCPGraph2DStyle
		End Get
	End Property
	Public ReadOnly Property CPGraph2DPlotAreaView3D As CPGraph2DPlotAreaView3D
		Get
			Return Me.mvarCPGraph2DPlotAreaView3D
		End Get
	End Property
	Public ReadOnly Property CPGraph2DPlotAreaBar As CPGraph2DPlotAreaBar
		Get
			Return Me.mvarCPGraph2DPlotAreaBar
		End Get
	End Property
	Public ReadOnly Property CPGraph2DPlotAreaPie As CPGraph2DPlotAreaPie
		Get
			Return Me.mvarCPGraph2DPlotAreaPie
		End Get
	End Property
	Public ReadOnly Property CPGraph2DPlotAreaFillStyle As CPGraph2DPlotAreaFillStyle
		Get
			Return Me.mvarCPGraph2DPlotAreaFillStyle
		End Get
	End Property

End Class
