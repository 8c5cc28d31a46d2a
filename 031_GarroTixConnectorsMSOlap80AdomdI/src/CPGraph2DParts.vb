' Keeps graph settings inside an XML element as "Key:value;" text in a CDATA section, which is
' parsed once into a dictionary when a part is built. Typed getters read through GetValue and fall
' back to the caller's default when a key is missing or its text does not parse. Setters turn the
' value into invariant text, rebuild the whole CDATA from the dictionary and ask the owning
' setting to save. Header, footer and legend parts create child elements named after their
' sub-part types and build a sub-part on each, so one setting tree maps to nested elements. The
' title is the one value held in an attribute instead of the pairs.
Imports System.Xml

''' <summary>
''' Base of the graph setting parts that keep their values like the bar and fill settings: as
''' "Key:value;" pairs in a CDATA section that is the first child of the part's element. A part
''' whose element has no CDATA yet starts from its default text, and every change is written back
''' to the section and saved through the owning CPGraph2DSetting.
''' </summary>
Public MustInherit Class CPGraph2DPart
    ''' <summary>
    ''' The element this part reads and writes; composite parts hang their sub-part elements under
    ''' it.
    ''' </summary>
    Private mvarItemRoot As XmlElement
    ''' <summary>
    ''' Owner asked to save after every effective change; when Nothing, changes stay only in the
    ''' in-memory document.
    ''' </summary>
    Private mvarCPGraph2DSetting As CPGraph2DSetting
    ''' <summary>
    ''' Mirror of mvarValues in the document; when it is Nothing, values live only in the dictionary
    ''' and are never written.
    ''' </summary>
    Private mvarCData As XmlCDataSection
    ''' <summary>
    ''' Parsed pairs, the only source for reads; the CDATA text is regenerated from it on each
    ''' write.
    ''' </summary>
    Private mvarValues As New Dictionary(Of String, String)

    Protected Sub New(ByRef MyCPGraph2DSetting As CPGraph2DSetting, ByVal MyItemRoot As XmlElement, ByVal MyDefaultString As String)
        mvarCPGraph2DSetting = MyCPGraph2DSetting
        mvarItemRoot = MyItemRoot
        ' Only the first child is checked, so a CDATA placed after another node is not found and a
        ' new one is put in front.
        If mvarItemRoot.ChildNodes.Count > 0 AndAlso TypeOf mvarItemRoot.ChildNodes(0) Is XmlCDataSection Then
            mvarCData = CType(mvarItemRoot.ChildNodes(0), XmlCDataSection)
        ElseIf mvarItemRoot.OwnerDocument IsNot Nothing Then
            ' The default text goes into the document but is not saved here; for example
            ' "Hatch:2;" would make Hatch read 2 before any setter runs.
            mvarCData = mvarItemRoot.OwnerDocument.CreateCDataSection(MyDefaultString)
            ' Prepending keeps the section first even when ChildElement later appends sub-part
            ' elements, which the check above relies on at the next load.
            mvarItemRoot.PrependChild(mvarCData)
        End If
        ' Whether found or created, the section's text seeds the dictionary.
        If mvarCData IsNot Nothing Then ParseString(mvarCData.Value)
    End Sub

    ''' <summary>
    ''' Exposed so subclasses such as CPGraph2DTitle can save after writing outside the pairs.
    ''' </summary>
    Public ReadOnly Property CPGraph2DSetting As CPGraph2DSetting
        Get
            Return mvarCPGraph2DSetting
        End Get
    End Property

    ''' <summary>
    ''' Used by CPGraph2DTitle to keep its text as an attribute of this element.
    ''' </summary>
    Public ReadOnly Property ItemRoot As XmlElement
        Get
            Return mvarItemRoot
        End Get
    End Property

    ''' <summary>
    ''' Each key is written as "Key:value;" in the dictionary's enumeration order, e.g. Depth=10 and
    ''' Enabled=true give "Depth:10;Enabled:true;"; an empty dictionary gives "".
    ''' </summary>
    Public Function BuildString() As String
        Dim Result As String = ""
        For Each MyPair As KeyValuePair(Of String, String) In mvarValues
            Result &= MyPair.Key & ":" & MyPair.Value & ";"
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Keys not in the text keep their values; a pair without a colon is skipped.
    ''' </summary>
    Public Sub ParseString(ByVal MyString As String)
        If MyString Is Nothing Then Exit Sub
        ' A trailing ";" leaves an empty piece, which has no colon and is skipped.
        For Each MyPart As String In MyString.Split(";"c)
            Dim MyIndex As Integer = MyPart.IndexOf(":"c)
            ' Only the first colon splits, so "Font:a:b" stores "a:b" under Font; a piece starting
            ' with ":" has an empty key and is skipped, and a repeated key keeps its last value.
            If MyIndex > 0 Then mvarValues(MyPart.Substring(0, MyIndex)) = MyPart.Substring(MyIndex + 1)
        Next
    End Sub

    Protected Function GetValue(ByVal MyKey As String, ByVal MyDefault As String) As String
        Dim MyValue As String = Nothing
        ' Returns the stored text even when it is empty; the typed getters then fall back because
        ' parsing fails or they test for "".
        If mvarValues.TryGetValue(MyKey, MyValue) Then Return MyValue
        Return MyDefault
    End Function

    Protected Sub SetValue(ByVal MyKey As String, ByVal MyValue As String)
        ' In VB, Nothing = "" is True, so for an absent key and a value of "" the first test alone
        ' would skip the write; ContainsKey makes a new key always stored. An unchanged existing
        ' value returns early with no rewrite and no save.
        If GetValue(MyKey, Nothing) = MyValue AndAlso mvarValues.ContainsKey(MyKey) Then Exit Sub
        mvarValues(MyKey) = MyValue
        ' The text is rebuilt from the dictionary, so the spacing and order of the text first
        ' loaded are not kept.
        If mvarCData IsNot Nothing Then mvarCData.Value = BuildString()
        ' Each effective change saves once, so setting several properties in a row saves several
        ' times.
        If mvarCPGraph2DSetting IsNot Nothing Then mvarCPGraph2DSetting.SaveDocument()
    End Sub

    Protected Function GetInteger(ByVal MyKey As String, ByVal MyDefault As Integer) As Integer
        Dim MyValue As Integer
        ' NumberStyles.Integer allows surrounding spaces and a leading sign but no decimal point:
        ' " -3 " gives -3, while "2.0" or a value beyond Integer.MaxValue gives MyDefault.
        If Integer.TryParse(GetValue(MyKey, ""), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, MyValue) Then Return MyValue
        Return MyDefault
    End Function

    Protected Sub SetInteger(ByVal MyKey As String, ByVal MyValue As Integer)
        ' XmlConvert writes culture-independent digits, matching the invariant parse in
        ' GetInteger.
        SetValue(MyKey, XmlConvert.ToString(MyValue))
    End Sub

    Protected Function GetSingle(ByVal MyKey As String, ByVal MyDefault As Single) As Single
        Dim MyValue As Single
        ' Float with the invariant culture accepts "0.5" and "1.5E2" (150) but not "0,5", which
        ' falls back to MyDefault.
        If Single.TryParse(GetValue(MyKey, ""), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, MyValue) Then Return MyValue
        Return MyDefault
    End Function

    Protected Sub SetSingle(ByVal MyKey As String, ByVal MyValue As Single)
        ' Invariant text such as "0.25", so the value reads back through GetSingle on any machine
        ' culture.
        SetValue(MyKey, XmlConvert.ToString(MyValue))
    End Sub

    Protected Function GetBoolean(ByVal MyKey As String, ByVal MyDefault As Boolean) As Boolean
        Dim MyValue As Boolean
        ' Boolean.TryParse ignores case, so both the "true"/"false" that SetBoolean writes and
        ' "True" parse; any other text gives MyDefault.
        If Boolean.TryParse(GetValue(MyKey, ""), MyValue) Then Return MyValue
        Return MyDefault
    End Function

    Protected Sub SetBoolean(ByVal MyKey As String, ByVal MyValue As Boolean)
        SetValue(MyKey, XmlConvert.ToString(MyValue))
    End Sub

    ''' <summary>
    ''' Colours are stored as their HTML text, such as "White" or "#FF8000".
    ''' </summary>
    Protected Function GetColor(ByVal MyKey As String, ByVal MyDefault As Color) As Color
        Dim MyValue As String = GetValue(MyKey, "")
        ' An empty or missing value returns the default without calling FromHtml.
        If MyValue = "" Then Return MyDefault
        Try
            ' Unrecognised text makes FromHtml throw, caught below so one bad entry does not break
            ' reading.
            Return ColorTranslator.FromHtml(MyValue)
        Catch ex As Exception
            Return MyDefault
        End Try
    End Function

    Protected Sub SetColor(ByVal MyKey As String, ByVal MyValue As Color)
        ' ToHtml writes a named colour by name and others as "#RRGGBB", so alpha is not stored and
        ' such a colour reads back opaque.
        SetValue(MyKey, ColorTranslator.ToHtml(MyValue))
    End Sub

    ''' <summary>
    ''' Fonts are stored as their invariant text, such as "Tahoma, 8pt". The text cannot hold
    ''' a ";" or ":", which font texts do not contain.
    ''' </summary>
    Protected Function GetFont(ByVal MyKey As String, ByVal MyDefault As Font) As Font
        Dim MyValue As String = GetValue(MyKey, "")
        If MyValue = "" Then Return MyDefault
        Try
            ' Each read builds a new Font, and a missing value returns the caller's default
            ' object; the caller owns whatever Font it gets.
            Return CType(New FontConverter().ConvertFromInvariantString(MyValue), Font)
        Catch ex As Exception
            Return MyDefault
        End Try
    End Function

    Protected Sub SetFont(ByVal MyKey As String, ByVal MyValue As Font)
        ' Size and style are part of the text, e.g. "Tahoma, 8pt, style=Bold", which passes
        ' through the ";" split intact.
        SetValue(MyKey, New FontConverter().ConvertToInvariantString(MyValue))
    End Sub

    ''' <summary>
    ''' Returns the child element named after the part type, appending it when it is missing.
    ''' </summary>
    Protected Function ChildElement(ByVal MyType As Type) As XmlElement
        ' Matching is by the type's short name only, e.g. GetType(CPGraph2DStyle) looks for a
        ' CPGraph2DStyle element, and the first such element wins; the CDATA is passed over by the
        ' element check.
        For Each MyNode As XmlNode In mvarItemRoot.ChildNodes
            If MyNode.Name = MyType.Name AndAlso TypeOf MyNode Is XmlElement Then Return CType(MyNode, XmlElement)
        Next
        ' Appended after the CDATA, keeping it first; nothing is saved here.
        Dim MyElement As XmlElement = mvarItemRoot.OwnerDocument.CreateElement(MyType.Name)
        mvarItemRoot.AppendChild(MyElement)
        Return MyElement
    End Function
End Class

''' <summary>
''' Colours, font, border, fill and alignment of one graph element. The integer values are the
''' chart's border, gradient, hatch, alignment and rotation codes.
''' </summary>
Public Class CPGraph2DStyle
    Inherits CPGraph2DPart

    ''' <summary>
    ''' MyDefaultString lets each owner choose the starting pairs; the composite parts below pass
    ''' "", as does CP_STYLE.
    ''' </summary>
    Public Sub New(ByRef MyCPGraph2DSetting As CPGraph2DSetting, ByVal MyItemRoot As XmlElement, ByVal MyDefaultString As String)
        MyBase.New(MyCPGraph2DSetting, MyItemRoot, MyDefaultString)
    End Sub

    Public Property BackColor1 As Color
        Get
            Return GetColor("BackColor1", Color.White)
        End Get
        Set(ByVal value As Color)
            SetColor("BackColor1", value)
        End Set
    End Property

    Public Property BackColor2 As Color
        Get
            Return GetColor("BackColor2", Color.White)
        End Get
        Set(ByVal value As Color)
            SetColor("BackColor2", value)
        End Set
    End Property

    Public Property ForeColor As Color
        Get
            Return GetColor("ForeColor", Color.Black)
        End Get
        Set(ByVal value As Color)
            SetColor("ForeColor", value)
        End Set
    End Property

    Public Property BorderColor As Color
        Get
            Return GetColor("BorderColor", Color.Black)
        End Get
        Set(ByVal value As Color)
            SetColor("BorderColor", value)
        End Set
    End Property

    Public Property Font As Font
        Get
            ' Without a stored font, a new 8pt Tahoma is created on every read.
            Return GetFont("Font", New Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point))
        End Get
        Set(ByVal value As Font)
            SetFont("Font", value)
        End Set
    End Property

    Public Property BorderStyle As Integer
        Get
            Return GetInteger("BorderStyle", 0)
        End Get
        Set(ByVal value As Integer)
            SetInteger("BorderStyle", value)
        End Set
    End Property

    Public Property BorderWidth As Integer
        Get
            Return GetInteger("BorderWidth", 1)
        End Get
        Set(ByVal value As Integer)
            SetInteger("BorderWidth", value)
        End Set
    End Property

    Public Property Gradient As Integer
        Get
            Return GetInteger("Gradient", 0)
        End Get
        Set(ByVal value As Integer)
            SetInteger("Gradient", value)
        End Set
    End Property

    Public Property Hatch As Integer
        Get
            ' Hatch alone defaults to -1 here, while Vertical and BorderWidth default to 1 and the
            ' other codes to 0.
            Return GetInteger("Hatch", -1)
        End Get
        Set(ByVal value As Integer)
            SetInteger("Hatch", value)
        End Set
    End Property

    Public Property Horizontal As Integer
        Get
            Return GetInteger("Horizontal", 0)
        End Get
        Set(ByVal value As Integer)
            SetInteger("Horizontal", value)
        End Set
    End Property

    Public Property Vertical As Integer
        Get
            Return GetInteger("Vertical", 1)
        End Get
        Set(ByVal value As Integer)
            SetInteger("Vertical", value)
        End Set
    End Property

    Public Property Rotation As Integer
        Get
            Return GetInteger("Rotation", 0)
        End Get
        Set(ByVal value As Integer)
            SetInteger("Rotation", value)
        End Set
    End Property
End Class

''' <summary>
''' Whether the plot area is drawn in 3D, and its depth, elevation, rotation and shading.
''' </summary>
Public Class CPGraph2DPlotAreaView3D
    Inherits CPGraph2DPart

    Public Sub New(ByRef MyCPGraph2DSetting As CPGraph2DSetting, ByVal MyItemRoot As XmlElement)
        ' Starts from no pairs, so each getter returns its literal default until it is set.
        MyBase.New(MyCPGraph2DSetting, MyItemRoot, "")
    End Sub

    Public Property Enabled As Boolean
        Get
            Return GetBoolean("Enabled", False)
        End Get
        Set(ByVal value As Boolean)
            SetBoolean("Enabled", value)
        End Set
    End Property

    Public Property Depth As Integer
        Get
            Return GetInteger("Depth", 10)
        End Get
        Set(ByVal value As Integer)
            SetInteger("Depth", value)
        End Set
    End Property

    Public Property Elevation As Integer
        Get
            Return GetInteger("Elevation", 0)
        End Get
        Set(ByVal value As Integer)
            SetInteger("Elevation", value)
        End Set
    End Property

    ''' <summary>
    ''' Kept in this part's own section, so it is independent of CPGraph2DStyle.Rotation.
    ''' </summary>
    Public Property Rotation As Integer
        Get
            Return GetInteger("Rotation", 0)
        End Get
        Set(ByVal value As Integer)
            SetInteger("Rotation", value)
        End Set
    End Property

    Public Property Shading As Integer
        Get
            Return GetInteger("Shading", 0)
        End Get
        Set(ByVal value As Integer)
            SetInteger("Shading", value)
        End Set
    End Property
End Class

''' <summary>
''' The light, shadow, colour and edge effects of the graph's first visual effects style.
''' </summary>
Public Class CPGraph2DVisualEffects
    Inherits CPGraph2DPart

    Public Sub New(ByRef MyCPGraph2DSetting As CPGraph2DSetting, ByVal MyItemRoot As XmlElement)
        MyBase.New(MyCPGraph2DSetting, MyItemRoot, "")
    End Sub

    Public Property Enabled As Boolean
        Get
            Return GetBoolean("Enabled", False)
        End Get
        Set(ByVal value As Boolean)
            SetBoolean("Enabled", value)
        End Set
    End Property

    Public Property Angle As Integer
        Get
            Return GetInteger("Angle", 0)
        End Get
        Set(ByVal value As Integer)
            SetInteger("Angle", value)
        End Set
    End Property

    Public Property Gradient As Integer
        Get
            Return GetInteger("Gradient", 0)
        End Get
        Set(ByVal value As Integer)
            SetInteger("Gradient", value)
        End Set
    End Property

    Public Property Shape As Integer
        Get
            Return GetInteger("Shape", 0)
        End Get
        Set(ByVal value As Integer)
            SetInteger("Shape", value)
        End Set
    End Property

    Public Property Rounding As Integer
        Get
            Return GetInteger("Rounding", 0)
        End Get
        Set(ByVal value As Integer)
            SetInteger("Rounding", value)
        End Set
    End Property

    Public Property Width As Integer
        Get
            Return GetInteger("Width", 0)
        End Get
        Set(ByVal value As Integer)
            SetInteger("Width", value)
        End Set
    End Property

    ''' <summary>
    ''' Single values default to 0 and are stored through SetSingle as invariant text.
    ''' </summary>
    Public Property Brightness As Single
        Get
            Return GetSingle("Brightness", 0)
        End Get
        Set(ByVal value As Single)
            SetSingle("Brightness", value)
        End Set
    End Property

    Public Property Saturation As Single
        Get
            Return GetSingle("Saturation", 0)
        End Get
        Set(ByVal value As Single)
            SetSingle("Saturation", value)
        End Set
    End Property

    Public Property HueShift As Single
        Get
            Return GetSingle("HueShift", 0)
        End Get
        Set(ByVal value As Single)
            SetSingle("HueShift", value)
        End Set
    End Property

    Public Property Focus As Single
        Get
            Return GetSingle("Focus", 0)
        End Get
        Set(ByVal value As Single)
            SetSingle("Focus", value)
        End Set
    End Property

    Public Property Intensity As Single
        Get
            Return GetSingle("Intensity", 0)
        End Get
        Set(ByVal value As Single)
            SetSingle("Intensity", value)
        End Set
    End Property

    Public Property Scale As Single
        Get
            Return GetSingle("Scale", 0)
        End Get
        Set(ByVal value As Single)
            SetSingle("Scale", value)
        End Set
    End Property

    Public Property Shift As Single
        Get
            Return GetSingle("Shift", 0)
        End Get
        Set(ByVal value As Single)
            SetSingle("Shift", value)
        End Set
    End Property

    Public Property Size As Single
        Get
            Return GetSingle("Size", 0)
        End Get
        Set(ByVal value As Single)
            SetSingle("Size", value)
        End Set
    End Property

    Public Property Offset As Single
        Get
            Return GetSingle("Offset", 0)
        End Get
        Set(ByVal value As Single)
            SetSingle("Offset", value)
        End Set
    End Property

    Public Property Transparency As Single
        Get
            Return GetSingle("Transparency", 0)
        End Get
        Set(ByVal value As Single)
            SetSingle("Transparency", value)
        End Set
    End Property

    Public Property Soft As Single
        Get
            Return GetSingle("Soft", 0)
        End Get
        Set(ByVal value As Single)
            SetSingle("Soft", value)
        End Set
    End Property
End Class

''' <summary>
''' The text of a header or footer, whether it shows, and where (the chart's compass code).
''' </summary>
Public Class CPGraph2DTitle
    Inherits CPGraph2DPart

    Public Sub New(ByRef MyCPGraph2DSetting As CPGraph2DSetting, ByVal MyItemRoot As XmlElement)
        MyBase.New(MyCPGraph2DSetting, MyItemRoot, "")
    End Sub

    Public Property Enabled As Boolean
        Get
            Return GetBoolean("Enabled", False)
        End Get
        Set(ByVal value As Boolean)
            SetBoolean("Enabled", value)
        End Set
    End Property

    ''' <summary>
    ''' Kept in the element's Title attribute, not in the pairs, so it may hold ";" and ":".
    ''' </summary>
    Public Property Title As String
        Get
            ' GetAttribute returns "" when the attribute is absent, so an unset title reads as
            ' empty, not Nothing.
            Return ItemRoot.GetAttribute("Title")
        End Get
        Set(ByVal value As String)
            ' Unlike SetValue, this writes and saves even when the title is unchanged.
            ItemRoot.SetAttribute("Title", value)
            If CPGraph2DSetting IsNot Nothing Then CPGraph2DSetting.SaveDocument()
        End Set
    End Property

    Public Property Compass As Integer
        Get
            Return GetInteger("Compass", 0)
        End Get
        Set(ByVal value As Integer)
            SetInteger("Compass", value)
        End Set
    End Property
End Class

''' <summary>
''' Whether the legend shows, where (compass code), its orientation code and series order.
''' </summary>
Public Class CPGraph2DLegendProperty
    Inherits CPGraph2DPart

    Public Sub New(ByRef MyCPGraph2DSetting As CPGraph2DSetting, ByVal MyItemRoot As XmlElement)
        MyBase.New(MyCPGraph2DSetting, MyItemRoot, "")
    End Sub

    Public Property Enabled As Boolean
        Get
            Return GetBoolean("Enabled", False)
        End Get
        Set(ByVal value As Boolean)
            SetBoolean("Enabled", value)
        End Set
    End Property

    Public Property Compass As Integer
        Get
            Return GetInteger("Compass", 0)
        End Get
        Set(ByVal value As Integer)
            SetInteger("Compass", value)
        End Set
    End Property

    Public Property Orientation As Integer
        Get
            Return GetInteger("Orientation", 0)
        End Get
        Set(ByVal value As Integer)
            SetInteger("Orientation", value)
        End Set
    End Property

    Public Property Reversed As Boolean
        Get
            Return GetBoolean("Reversed", False)
        End Get
        Set(ByVal value As Boolean)
            SetBoolean("Reversed", value)
        End Set
    End Property
End Class

''' <summary>
''' A header or footer: its style and its title, each kept in a child element.
''' </summary>
Public MustInherit Class CPGraph2DTitledPart
    Inherits CPGraph2DPart

    Private mvarCPGraph2DStyle As CPGraph2DStyle
    Private mvarCPGraph2DTitle As CPGraph2DTitle

    ''' <summary>
    ''' The base call runs first, so this element's CDATA becomes its first child before the style
    ''' and title elements are appended.
    ''' </summary>
    Protected Sub New(ByRef MyCPGraph2DSetting As CPGraph2DSetting, ByVal MyItemRoot As XmlElement)
        MyBase.New(MyCPGraph2DSetting, MyItemRoot, "")
        ' Both sub-parts share the owner setting, so a change to either saves the same document.
        mvarCPGraph2DStyle = New CPGraph2DStyle(MyCPGraph2DSetting, ChildElement(GetType(CPGraph2DStyle)), "")
        mvarCPGraph2DTitle = New CPGraph2DTitle(MyCPGraph2DSetting, ChildElement(GetType(CPGraph2DTitle)))
    End Sub

    Public ReadOnly Property CPGraph2DStyle As CPGraph2DStyle
        Get
            Return mvarCPGraph2DStyle
        End Get
    End Property

    Public ReadOnly Property CPGraph2DTitle As CPGraph2DTitle
        Get
            Return mvarCPGraph2DTitle
        End Get
    End Property
End Class

''' <summary>
''' Same child layout as CPGraph2DFooter; which element it wraps depends on the caller.
''' </summary>
Public Class CPGraph2DHeader
    Inherits CPGraph2DTitledPart

    Public Sub New(ByRef MyCPGraph2DSetting As CPGraph2DSetting, ByVal MyItemRoot As XmlElement)
        MyBase.New(MyCPGraph2DSetting, MyItemRoot)
    End Sub
End Class

Public Class CPGraph2DFooter
    Inherits CPGraph2DTitledPart

    Public Sub New(ByRef MyCPGraph2DSetting As CPGraph2DSetting, ByVal MyItemRoot As XmlElement)
        MyBase.New(MyCPGraph2DSetting, MyItemRoot)
    End Sub
End Class

''' <summary>
''' The legend: its style and its placement, each kept in a child element.
''' </summary>
Public Class CPGraph2DLegend
    Inherits CPGraph2DPart

    Private mvarCPGraph2DStyle As CPGraph2DStyle
    Private mvarCPGraph2DLegendProperty As CPGraph2DLegendProperty

    ''' <summary>
    ''' Same order as in CPGraph2DTitledPart: the CDATA comes first, then the style and legend
    ''' property elements, each created only when missing.
    ''' </summary>
    Public Sub New(ByRef MyCPGraph2DSetting As CPGraph2DSetting, ByVal MyItemRoot As XmlElement)
        MyBase.New(MyCPGraph2DSetting, MyItemRoot, "")
        mvarCPGraph2DStyle = New CPGraph2DStyle(MyCPGraph2DSetting, ChildElement(GetType(CPGraph2DStyle)), "")
        mvarCPGraph2DLegendProperty = New CPGraph2DLegendProperty(MyCPGraph2DSetting, ChildElement(GetType(CPGraph2DLegendProperty)))
    End Sub

    Public ReadOnly Property CPGraph2DStyle As CPGraph2DStyle
        Get
            Return mvarCPGraph2DStyle
        End Get
    End Property

    Public ReadOnly Property CPGraph2DLegendProperty As CPGraph2DLegendProperty
        Get
            Return mvarCPGraph2DLegendProperty
        End Get
    End Property
End Class

''' <summary>
''' Default texts of the graph parts.
''' </summary>
Public Module CPGraph2DDefaults
    ''' <summary>
    ''' The starting text of a data label's style: no pairs, so every value has its default.
    ''' </summary>
    Public Const CP_STYLE As String = ""
End Module
