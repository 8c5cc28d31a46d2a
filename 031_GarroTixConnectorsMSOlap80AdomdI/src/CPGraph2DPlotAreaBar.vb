' Keeps five bar-chart settings in memory and mirrors them into one CDATA section under the given
' XML element, as a semicolon-separated key:value string. On construction it finds or creates that
' CDATA, reads any stored values with ParseString, then writes the full string back with
' BuildString and saves through the shared setting object. Each setter that changes a value
' rewrites the CDATA and saves again, so a change made through a property reaches the XML at once.
' BuildString and ParseString use the same five keys.
Imports System.Xml

Public Class CPGraph2DPlotAreaBar
	' Variables
	Private mvarAppearance As Integer = 0
	Private mvarClusterOverlap As Integer = 0
	Private mvarClusterWidth As Integer = 85
	Private mvarMultirow As Boolean = False
	Private mvarIs100Percent As Boolean = False
	Private mvarItemRoot As XmlElement
	Private mvarCPGraph2DSetting As CPGraph2DSetting
	''' <summary>
	''' CDATA node that holds the serialised string; it is Nothing until InitialiseDocument finds or
	''' creates it, and SaveDocument skips the rewrite while it is Nothing.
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
	Public Property Appearance As Integer
		Get
			Appearance = Me.mvarAppearance
		End Get
		Set(ByVal value As Integer)
			' Set value to variable, if different
			If (Me.mvarAppearance <> value) Then
				Me.mvarAppearance = value
				Me.SaveDocument()
			End If
		End Set
	End Property
	Public Property ClusterOverlap As Integer
		Get
			Return Me.mvarClusterOverlap
		End Get
		Set(ByVal value As Integer)
			' Set value to variable, if different
			If (Me.mvarClusterOverlap <> value) Then
				Me.mvarClusterOverlap = value
				Me.SaveDocument()
			End If
		End Set
	End Property
	Public Property ClusterWidth As Integer
		Get
			Return Me.mvarClusterWidth
		End Get
		Set(ByVal value As Integer)
			' Set value to variable, if different
			If (Me.mvarClusterWidth <> value) Then
				Me.mvarClusterWidth = value
				Me.SaveDocument()
			End If
		End Set
	End Property
	Public Property Multirow As Boolean
		Get
			Return Me.mvarMultirow
		End Get
		Set(ByVal value As Boolean)
			' Set value to variable, if different
			If (Me.mvarMultirow <> value) Then
				Me.mvarMultirow = value
				Me.SaveDocument()
			End If
		End Set
	End Property
	Public Property Is100Percent As Boolean
		Get
			Return Me.mvarIs100Percent
		End Get
		Set(ByVal value As Boolean)
			' Set value to variable, if different
			If (Me.mvarIs100Percent <> value) Then
				Me.mvarIs100Percent = value
				Me.SaveDocument()
			End If
		End Set
	End Property

	''' <summary>
	''' Writes every key in a fixed order using XmlConvert, so booleans come out as lowercase true
	''' or false. With the defaults the result is
	''' Appearance:0;ClusterOverlap:0;ClusterWidth:85;Multirow:false;Is100Percent:false;
	''' </summary>
	Public Function BuildString() As String
		Dim Result As String = ""
		Result &= "Appearance:" & XmlConvert.ToString(Me.Appearance) & ";"
		Result &= "ClusterOverlap:" & XmlConvert.ToString(Me.ClusterOverlap) & ";"
		Result &= "ClusterWidth:" & XmlConvert.ToString(Me.ClusterWidth) & ";"
		Result &= "Multirow:" & XmlConvert.ToString(Me.Multirow) & ";"
		Result &= "Is100Percent:" & XmlConvert.ToString(Me.Is100Percent) & ";"
		Return Result
	End Function

	''' <summary>
	''' Starts from the current values, so keys absent from the string keep them. It writes to the
	''' fields only after the whole string has parsed, so a bad number or boolean, or a Nothing
	''' string, throws inside the Try and leaves all five fields unchanged. Fields are set directly,
	''' so nothing rewrites the CDATA and no save follows.
	''' </summary>
	Public Sub ParseString(ByVal MyString As String)
		' Define temp variables
		Dim mvarAppearance As Integer = Me.Appearance
		Dim mvarClusterOverlap As Integer = Me.ClusterOverlap
		Dim mvarClusterWidth As Integer = Me.ClusterWidth
		Dim mvarMultirow As Boolean = Me.Multirow
		Dim mvarIs100Percent As Boolean = Me.Is100Percent
		Try
			Dim aryLine() As String = MyString.Split(";"c)
			If aryLine Is Nothing Then Exit Sub
			If aryLine.Length <= 0 Then Exit Sub
			For intCt As Integer = aryLine.GetLowerBound(0) To aryLine.GetUpperBound(0)
				If aryLine(intCt) <> "" Then
					' Each segment goes to the first case whose key appears anywhere in it, and an
					' empty value after the key keeps the current value. Example:
					' 'ClusterWidth:90;Multirow:1' gives ClusterWidth 90 and Multirow True,
					' because XmlConvert.ToBoolean accepts 1.
					Select Case True
						Case aryLine(intCt).Contains("Appearance:")
							aryLine(intCt) = aryLine(intCt).Replace("Appearance:", "")
							aryLine(intCt) = aryLine(intCt).Replace(";", "")
							If aryLine(intCt) <> "" Then mvarAppearance = XmlConvert.ToInt32(aryLine(intCt))
						Case aryLine(intCt).Contains("ClusterOverlap:")
							aryLine(intCt) = aryLine(intCt).Replace("ClusterOverlap:", "")
							aryLine(intCt) = aryLine(intCt).Replace(";", "")
							If aryLine(intCt) <> "" Then mvarClusterOverlap = XmlConvert.ToInt32(aryLine(intCt))
						Case aryLine(intCt).Contains("ClusterWidth:")
							aryLine(intCt) = aryLine(intCt).Replace("ClusterWidth:", "")
							aryLine(intCt) = aryLine(intCt).Replace(";", "")
							If aryLine(intCt) <> "" Then mvarClusterWidth = XmlConvert.ToInt32(aryLine(intCt))
						Case aryLine(intCt).Contains("Multirow:")
							aryLine(intCt) = aryLine(intCt).Replace("Multirow:", "")
							aryLine(intCt) = aryLine(intCt).Replace(";", "")
							If aryLine(intCt) <> "" Then mvarMultirow = XmlConvert.ToBoolean(aryLine(intCt))
						Case aryLine(intCt).Contains("Is100Percent:")
							aryLine(intCt) = aryLine(intCt).Replace("Is100Percent:", "")
							aryLine(intCt) = aryLine(intCt).Replace(";", "")
							If aryLine(intCt) <> "" Then mvarIs100Percent = XmlConvert.ToBoolean(aryLine(intCt))
					End Select
				End If
			Next intCt
			Me.mvarAppearance = mvarAppearance
			Me.mvarClusterOverlap = mvarClusterOverlap
			Me.mvarClusterWidth = mvarClusterWidth
			Me.mvarMultirow = mvarMultirow
			Me.mvarIs100Percent = mvarIs100Percent
		Catch ex As Exception
		End Try
	End Sub
	''' <summary>
	''' Only the first child node counts, and only if its exact type is XmlCDataSection. Otherwise a
	''' new CDATA built from the defaults is appended after any existing children, and parsing it
	''' changes nothing.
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
		' This closing save rewrites the CDATA in its full form, so a stored 'ClusterWidth:90;'
		' becomes the five-key string with the other defaults filled in.
		Me.SaveDocument()
	End Sub

	''' <summary>
	''' Called by the setters and by initialisation: it refreshes the CDATA text from the fields,
	''' then asks the shared setting object to save.
	''' </summary>
	Private Sub SaveDocument()
		If Not Me.mvarMdxCommandCData Is Nothing Then Me.mvarMdxCommandCData.Value = Me.BuildString
		Me.CPGraph2DSetting.SaveDocument()
	End Sub

End Class
