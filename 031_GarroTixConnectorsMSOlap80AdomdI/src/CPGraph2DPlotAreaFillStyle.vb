' Holds two fill-style values, Alpha and Boxed, and stores them as a key:value string in one CDATA
' section under the given element. Construction finds or creates the CDATA, parses it, then
' rewrites it and saves. A setter that changes a value does the same rewrite and save through the
' shared setting object.
Imports System.Xml

Public Class CPGraph2DPlotAreaFillStyle
	' Variables
	Private mvarAlpha As Integer = 255
	Private mvarBoxed As Boolean = False
	Private mvarItemRoot As XmlElement
	Private mvarCPGraph2DSetting As CPGraph2DSetting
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
	Public Property Alpha As Integer
		Get
			Return Me.mvarAlpha
		End Get
		Set(ByVal value As Integer)
			' Set value to variable, if different
			If (Me.mvarAlpha <> value) Then
				Me.mvarAlpha = value
				Me.SaveDocument()
			End If
		End Set
	End Property
	Public Property Boxed As Boolean
		Get
			Return Me.mvarBoxed
		End Get
		Set(ByVal value As Boolean)
			' Set value to variable, if different
			If (Me.mvarBoxed <> value) Then
				Me.mvarBoxed = value
				Me.SaveDocument()
			End If
		End Set
	End Property

	Public Function BuildString() As String
		Dim Result As String = ""
		Result &= "Alpha:" & XmlConvert.ToString(Me.Alpha) & ";"
		Result &= "Boxed:" & XmlConvert.ToString(Me.Boxed) & ";"
		Return Result
	End Function

	''' <summary>
	''' Keys that are missing or empty in the string keep their current values. A conversion error
	''' or a Nothing string is swallowed and leaves both fields as they were, because they are
	''' assigned only after the loop. Fields are set directly, so no save follows.
	''' </summary>
	Public Sub ParseString(ByVal MyString As String)
		' Define temp variables
		Dim mvarAlpha As Integer = Me.Alpha
		Dim mvarBoxed As Boolean = Me.Boxed
		Try
			Dim aryLine() As String = MyString.Split(";"c)
			If aryLine Is Nothing Then Exit Sub
			If aryLine.Length <= 0 Then Exit Sub
			For intCt As Integer = aryLine.GetLowerBound(0) To aryLine.GetUpperBound(0)
				If aryLine(intCt) <> "" Then
					' A segment is matched by the first key it contains, so 'Boxed:true;Alpha:128'
					' sets Alpha to 128 and Boxed to True whatever the order.
					Select Case True
						Case aryLine(intCt).Contains("Alpha:")
							aryLine(intCt) = aryLine(intCt).Replace("Alpha:", "")
							aryLine(intCt) = aryLine(intCt).Replace(";", "")
							If aryLine(intCt) <> "" Then mvarAlpha = XmlConvert.ToInt32(aryLine(intCt))
						Case aryLine(intCt).Contains("Boxed:")
							aryLine(intCt) = aryLine(intCt).Replace("Boxed:", "")
							aryLine(intCt) = aryLine(intCt).Replace(";", "")
							If aryLine(intCt) <> "" Then mvarBoxed = XmlConvert.ToBoolean(aryLine(intCt))
					End Select
				End If
			Next intCt
			Me.mvarAlpha = mvarAlpha
			Me.mvarBoxed = mvarBoxed
		Catch ex As Exception
		End Try
	End Sub
	''' <summary>
	''' Reuses the first child only if it is exactly an XmlCDataSection; otherwise it appends a
	''' fresh one holding the defaults. The SaveDocument after the Try runs even when parsing
	''' failed, and it writes the full two-key form back.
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
		Me.SaveDocument()
	End Sub

	''' <summary>
	''' Refreshes the CDATA text from the fields, then asks the shared setting object to save.
	''' </summary>
	Private Sub SaveDocument()
		If Not Me.mvarMdxCommandCData Is Nothing Then Me.mvarMdxCommandCData.Value = Me.BuildString
		Me.CPGraph2DSetting.SaveDocument()
	End Sub

End Class
