' Holds three pie-chart integers, InnerRadius, Offset and Start, all defaulting to 0, and keeps
' them as a semicolon-separated key:value string in one CDATA section under the given element. On
' construction it reuses or creates that CDATA, parses any stored values, then rewrites the full
' string and saves through the shared setting object. After that, each setter that changes a value
' repeats the rewrite and save, while ParseString alone only updates the fields.
Imports System.Xml

Public Class CPGraph2DPlotAreaPie
	' Variables
	Private mvarInnerRadius As Integer = 0
	Private mvarOffset As Integer = 0
	Private mvarStart As Integer = 0
	Private mvarItemRoot As XmlElement
	Private mvarCPGraph2DSetting As CPGraph2DSetting
	''' <summary>
	''' CDATA node holding the serialised values; it stays Nothing if there is no reusable first
	''' child and no owner document, and then saves skip the rewrite.
	''' </summary>
	Private mvarMdxCommandCData As XmlCDataSection
	' Methods
	Public Sub New(ByRef MyCPGraph2DSetting As CPGraph2DSetting, ByVal MyItemRoot As XmlElement)
		Me.mvarItemRoot = MyItemRoot
		Me.mvarCPGraph2DSetting = MyCPGraph2DSetting
		Me.mvarMdxCommandCData = Nothing
		Me.InitialiseDocument()
	End Sub
	' Properties
	Public ReadOnly Property CPGraph2DSetting As CPGraph2DSetting
		Get
			Return Me.mvarCPGraph2DSetting
		End Get
	End Property
	''' <summary>
	''' Only a changed value triggers a rewrite and save; Offset and Start follow the same rule.
	''' </summary>
	Public Property InnerRadius As Integer
		Get
			Return Me.mvarInnerRadius
		End Get
		Set(ByVal value As Integer)
			' Set value to variable, if different
			If (Me.mvarInnerRadius <> value) Then
				Me.mvarInnerRadius = value
				Me.SaveDocument()
			End If
		End Set
	End Property
	Public Property Offset As Integer
		Get
			Return Me.mvarOffset
		End Get
		Set(ByVal value As Integer)
			' Set value to variable, if different
			If (Me.mvarOffset <> value) Then
				Me.mvarOffset = value
				Me.SaveDocument()
			End If
		End Set
	End Property
	Public Property Start As Integer
		Get
			Return Me.mvarStart
		End Get
		Set(ByVal value As Integer)
			' Set value to variable, if different
			If (Me.mvarStart <> value) Then
				Me.mvarStart = value
				Me.SaveDocument()
			End If
		End Set
	End Property

	''' <summary>
	''' Uses a fixed key order, so the defaults yield InnerRadius:0;Offset:0;Start:0;
	''' </summary>
	Public Function BuildString() As String
		Dim Result As String = ""
		Result &= "InnerRadius:" & XmlConvert.ToString(Me.InnerRadius) & ";"
		Result &= "Offset:" & XmlConvert.ToString(Me.Offset) & ";"
		Result &= "Start:" & XmlConvert.ToString(Me.Start) & ";"
		Return Result
	End Function

	''' <summary>
	''' Starts from the current values and assigns the fields only after every segment has parsed,
	''' so one bad value, or a Nothing string, leaves all three unchanged. It does not save.
	''' </summary>
	Public Sub ParseString(ByVal MyString As String)
		' Define temp variables
		Dim mvarInnerRadius As Integer = Me.InnerRadius
		Dim mvarOffset As Integer = Me.Offset
		Dim mvarStart As Integer = Me.Start
		Try
			Dim aryLine() As String = MyString.Split(";"c)
			If aryLine Is Nothing Then Exit Sub
			If aryLine.Length <= 0 Then Exit Sub
			For intCt As Integer = aryLine.GetLowerBound(0) To aryLine.GetUpperBound(0)
				If aryLine(intCt) <> "" Then
					' The first matching key wins. For example, 'Start:90;InnerRadius:40' sets
					' Start to 90 and InnerRadius to 40, and Offset keeps its current value. A
					' value such as '1.5' fails ToInt32 and discards the whole parse.
					Select Case True
						Case aryLine(intCt).Contains("InnerRadius:")
							aryLine(intCt) = aryLine(intCt).Replace("InnerRadius:", "")
							aryLine(intCt) = aryLine(intCt).Replace(";", "")
							If aryLine(intCt) <> "" Then mvarInnerRadius = XmlConvert.ToInt32(aryLine(intCt))
						Case aryLine(intCt).Contains("Offset:")
							aryLine(intCt) = aryLine(intCt).Replace("Offset:", "")
							aryLine(intCt) = aryLine(intCt).Replace(";", "")
							If aryLine(intCt) <> "" Then mvarOffset = XmlConvert.ToInt32(aryLine(intCt))
						Case aryLine(intCt).Contains("Start:")
							aryLine(intCt) = aryLine(intCt).Replace("Start:", "")
							aryLine(intCt) = aryLine(intCt).Replace(";", "")
							If aryLine(intCt) <> "" Then mvarStart = XmlConvert.ToInt32(aryLine(intCt))
					End Select
				End If
			Next intCt
			Me.mvarInnerRadius = mvarInnerRadius
			Me.mvarOffset = mvarOffset
			Me.mvarStart = mvarStart
		Catch ex As Exception
		End Try
	End Sub
	''' <summary>
	''' Only an exact XmlCDataSection as the first child is reused; otherwise a CDATA built from the
	''' defaults is appended and parsed back without any effect.
	''' </summary>
	Private Sub InitialiseDocument()
		Try
			If (Me.mvarItemRoot.ChildNodes.Count > 0) Then
				If (Me.mvarItemRoot.ChildNodes(0).GetType Is GetType(XmlCDataSection)) Then Me.mvarMdxCommandCData = CType(Me.mvarItemRoot.ChildNodes(0), XmlCDataSection)
			End If
			If ((Me.mvarMdxCommandCData Is Nothing) AndAlso (Not Me.mvarItemRoot.OwnerDocument Is Nothing)) Then
				Me.mvarMdxCommandCData = Me.mvarItemRoot.OwnerDocument.CreateCDataSection(Me.BuildString)
				Me.mvarItemRoot.AppendChild(Me.mvarMdxCommandCData)
			End If
			If (Not Me.mvarMdxCommandCData Is Nothing) Then Me.ParseString(Me.mvarMdxCommandCData.Value)
		Catch ex As Exception
		End Try
		' Runs even after a swallowed error, and writes the normalised three-key string back to
		' the CDATA.
		Me.SaveDocument()
	End Sub

	''' <summary>
	''' Refreshes the CDATA from the fields, then asks the shared setting object to save.
	''' </summary>
	Private Sub SaveDocument()
		If Not Me.mvarMdxCommandCData Is Nothing Then Me.mvarMdxCommandCData.Value = Me.BuildString
		Me.CPGraph2DSetting.SaveDocument()
	End Sub

End Class
