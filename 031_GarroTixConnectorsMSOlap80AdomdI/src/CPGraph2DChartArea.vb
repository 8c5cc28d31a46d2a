' Stores a 2D chart's area, axis and label settings inside an XML document. CPGraph2DChartArea and
' CPGraph2DChartLabel are containers: each makes sure its element holds named child elements and
' wraps each child in its own object. CPGraph2DChartAreaAxis and CPGraph2DLabelProperty keep their
' options as one "Key:value;" string in a CDATA child. They parse that string when constructed and
' rewrite it whenever an option changes. Every class persists through the shared
' CPGraph2DSetting's SaveDocument. All set-up runs inside the constructors, so an object is ready,
' or left partly empty on error, as soon as New returns.
Option Explicit On
Option Strict On


Imports GarroTix.Common.Licensing
Imports GarroTix.Utility
Imports GarroTixFileLibrary

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Defs

''' <summary>
''' Wraps one chart-area element and makes sure it has a style child plus X and Y axis children,
''' each wrapped in an object that edits that child in place.
''' </summary>
Public Class CPGraph2DChartArea
#Region "private variables"
    ''' <summary>
    ''' The element this object owns; its children are created, looked up by name and handed to the
    ''' child wrappers.
    ''' </summary>
    Private mvarItemRoot As Xml.XmlElement
    ''' <summary>
    ''' Shared settings object passed to every child wrapper; its SaveDocument is what persists
    ''' changes.
    ''' </summary>
    Private mvarCPGraph2DSetting As CPGraph2DSetting

    Private mvarCPGraph2DStyle As CPGraph2DStyle
    ''' <summary>
    ''' Both axes use the same class and are told apart only by the "X" or "Y" suffix on the element
    ''' name, giving "CPGraph2DChartAreaAxisX" and "CPGraph2DChartAreaAxisY".
    ''' </summary>
    Private mvarCPGraph2DChartAreaAxisX As CPGraph2DChartAreaAxis
    Private mvarCPGraph2DChartAreaAxisY As CPGraph2DChartAreaAxis
#End Region
#Region "public methods"
    ''' <summary>
    ''' The setting and element are stored before InitialiseDocument runs, since it reads both; a
    ''' Nothing element makes the first ChildNodes access throw, which is swallowed and leaves all
    ''' three child properties Nothing.
    ''' </summary>
    Public Sub New(ByRef MyCPGraph2DSetting As CPGraph2DSetting, ByVal MyItemRoot As Xml.XmlElement)

        MyBase.New()

        mvarItemRoot = MyItemRoot

        mvarCPGraph2DSetting = MyCPGraph2DSetting

        mvarCPGraph2DStyle = Nothing
        mvarCPGraph2DChartAreaAxisX = Nothing
        mvarCPGraph2DChartAreaAxisY = Nothing

        ' Initialise Document
        InitialiseDocument()

    End Sub
#End Region
#Region "private methods"
    ''' <summary>
    ''' Builds or reconnects the child wrappers in three passes: seed an empty element with all
    ''' three children, bind a wrapper to each recognised child, then create any child still
    ''' missing. The whole body sits in a Try that discards exceptions, and the final save runs
    ''' after it whatever happened.
    ''' </summary>
    Private Sub InitialiseDocument()
        Dim n As Xml.XmlElement

        ' Initialise Document
        Try

            ' Create XmlElement for each instance
            If mvarItemRoot.ChildNodes.Count <= 0 AndAlso _
                Not mvarItemRoot.OwnerDocument Is Nothing Then

                ' Seeding happens only when the element has no children at all; an element holding
                ' only some children, or unrelated ones, is left to the later passes.
                n = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DStyle).Name)
                mvarItemRoot.AppendChild(n)

                n = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DChartAreaAxis).Name & "X")
                mvarItemRoot.AppendChild(n)

                n = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DChartAreaAxis).Name & "Y")
                mvarItemRoot.AppendChild(n)

            End If

            ' Children are matched on exact element name, so unrecognised elements are ignored; if
            ' two children share a name, the later one wins because its wrapper overwrites the
            ' field.
            If mvarItemRoot.ChildNodes.Count > 0 Then

                For Each nNode As Xml.XmlNode In mvarItemRoot.ChildNodes
                    ' TryCast rather than CType, so text, comment or other non-element nodes give
                    ' Nothing and are skipped instead of throwing.
                    n = TryCast(nNode, Xml.XmlElement)
                    If n Is Nothing Then Continue For

                    Select Case n.Name
                        Case GetType(CPGraph2DStyle).Name
                            ' The area style is built with an empty third argument, unlike the
                            ' label style, which receives CP_STYLE.
                            mvarCPGraph2DStyle = New CPGraph2DStyle(Me.CPGraph2DSetting, n, "")
                        Case GetType(CPGraph2DChartAreaAxis).Name & "X"
                            mvarCPGraph2DChartAreaAxisX = New CPGraph2DChartAreaAxis(Me.CPGraph2DSetting, n)
                        Case GetType(CPGraph2DChartAreaAxis).Name & "Y"
                            mvarCPGraph2DChartAreaAxisY = New CPGraph2DChartAreaAxis(Me.CPGraph2DSetting, n)
                    End Select

                Next nNode

            End If

            ' Fallback for children still absent after the scan, such as an element holding only
            ' some of the three; new elements are appended at the end, so child order can differ
            ' from seeding order. Skipped when there is no owner document, which leaves the
            ' property Nothing.
            If mvarCPGraph2DStyle Is Nothing AndAlso Not mvarItemRoot.OwnerDocument Is Nothing Then

                n = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DStyle).Name)
                mvarItemRoot.AppendChild(n)
                mvarCPGraph2DStyle = New CPGraph2DStyle(Me.CPGraph2DSetting, n, "")

            End If

            If mvarCPGraph2DChartAreaAxisX Is Nothing AndAlso Not mvarItemRoot.OwnerDocument Is Nothing Then

                n = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DChartAreaAxis).Name & "X")
                mvarItemRoot.AppendChild(n)
                mvarCPGraph2DChartAreaAxisX = New CPGraph2DChartAreaAxis(Me.CPGraph2DSetting, n)

            End If

            If mvarCPGraph2DChartAreaAxisY Is Nothing AndAlso Not mvarItemRoot.OwnerDocument Is Nothing Then

                n = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DChartAreaAxis).Name & "Y")
                mvarItemRoot.AppendChild(n)
                mvarCPGraph2DChartAreaAxisY = New CPGraph2DChartAreaAxis(Me.CPGraph2DSetting, n)

            End If

        Catch ex As Exception

        End Try

        ' Save Document
        Me.CPGraph2DSetting.SaveDocument()

    End Sub
#End Region
#Region "public properties"
    Public ReadOnly Property CPGraph2DSetting() As CPGraph2DSetting
        Get
            Return mvarCPGraph2DSetting
        End Get
    End Property

    ''' <summary>
    ''' May be Nothing when InitialiseDocument could not create or bind the element, so check before
    ''' use.
    ''' </summary>
    Public ReadOnly Property CPGraph2DStyle() As CPGraph2DStyle
        Get
            Return mvarCPGraph2DStyle
        End Get
    End Property

    Public ReadOnly Property CPGraph2DChartAreaAxisX() As CPGraph2DChartAreaAxis
        Get
            Return mvarCPGraph2DChartAreaAxisX
        End Get
    End Property

    Public ReadOnly Property CPGraph2DChartAreaAxisY() As CPGraph2DChartAreaAxis
        Get
            Return mvarCPGraph2DChartAreaAxisY
        End Get
    End Property
#End Region
End Class

''' <summary>
''' Holds one axis's display options in a single CDATA text child of its element, in the form
''' "Key:value;". The string is read once during construction, and each changed property rewrites
''' the whole string and saves through the shared setting.
''' </summary>
Public Class CPGraph2DChartAreaAxis
#Region "private variables"
    ''' <summary>
    ''' These defaults apply when the element has no stored string and when a key is missing from
    ''' it; a new element gets
    ''' "AnnotationRotation:0;Compass:1;GridMajor:true;GridMinor:true;Reversed:false;Visible:true;Scrollbar:false;".
    ''' </summary>
    Private mvarAnnotationRotation As Integer = 0
    Private mvarCompass As Integer = 1
    Private mvarGridMajor As Boolean = True
    Private mvarGridMinor As Boolean = True
    Private mvarReversed As Boolean = False
    Private mvarVisible As Boolean = True
    Private mvarScrollbar As Boolean = False

    Private mvarItemRoot As Xml.XmlElement
    Private mvarCPGraph2DSetting As CPGraph2DSetting
    ''' <summary>
    ''' Once set, this node is reused and its Value overwritten on every save, so the element never
    ''' gains a second string.
    ''' </summary>
    Private mvarMdxCommandCData As Xml.XmlCDataSection
#End Region
#Region "public methods"
    Public Sub New(ByRef MyCPGraph2DSetting As CPGraph2DSetting, ByVal MyItemRoot As Xml.XmlElement)

        MyBase.New()

        mvarItemRoot = MyItemRoot

        mvarCPGraph2DSetting = MyCPGraph2DSetting
        mvarMdxCommandCData = Nothing

        ' Initialise Document
        InitialiseDocument()

    End Sub

    ''' <summary>
    ''' Writes every option in a fixed order, each ended by ";". XmlConvert keeps numbers
    ''' culture-invariant and writes Booleans as lowercase "true" or "false", the same format
    ''' ParseString reads back.
    ''' </summary>
    Public Function BuildString() As String
        Dim mvarReturn As String = ""

        mvarReturn &= "AnnotationRotation:" & Xml.XmlConvert.ToString(Me.AnnotationRotation) & ";"
        mvarReturn &= "Compass:" & Xml.XmlConvert.ToString(Me.Compass) & ";"
        mvarReturn &= "GridMajor:" & Xml.XmlConvert.ToString(Me.GridMajor) & ";"
        mvarReturn &= "GridMinor:" & Xml.XmlConvert.ToString(Me.GridMinor) & ";"
        mvarReturn &= "Reversed:" & Xml.XmlConvert.ToString(Me.Reversed) & ";"
        mvarReturn &= "Visible:" & Xml.XmlConvert.ToString(Me.Visible) & ";"
        mvarReturn &= "Scrollbar:" & Xml.XmlConvert.ToString(Me.Scrollbar) & ";"

        Return mvarReturn

    End Function

    ''' <summary>
    ''' Parses a "Key:value;" string over the current values: missing keys keep their values,
    ''' unknown keys are ignored and a repeated key takes its last value. Results go to locals and
    ''' reach the fields only after the loop, so one bad value such as "Compass:abc", or a Nothing
    ''' string, leaves every field unchanged. Fields are set directly rather than through the
    ''' setters, so nothing is saved here.
    ''' </summary>
    Public Sub ParseString(ByVal MyString As String)
        Dim mvarArray As String()
        Dim mvarCounter As Integer
        Dim mvarUpperBound As Integer
        Dim mvarUseSql As Boolean

        ' Starting from the current values is what lets absent keys keep them.
        Dim mvarAnnotationRotation As Integer = Me.AnnotationRotation
        Dim mvarCompass As Integer = Me.Compass
        Dim mvarGridMajor As Boolean = Me.GridMajor
        Dim mvarGridMinor As Boolean = Me.GridMinor
        Dim mvarReversed As Boolean = Me.Reversed
        Dim mvarVisible As Boolean = Me.Visible
        Dim mvarScrollbar As Boolean = Me.Scrollbar

        Try

            ' Splitting removes every ";", so "Compass:3;" gives "Compass:3" plus a trailing empty
            ' token, which the empty check below skips.
            mvarArray = MyString.Split(CChar(";"c))

            If mvarArray Is Nothing Then Return
            If mvarArray.Length <= 0 Then Return

            mvarUpperBound = mvarArray.GetUpperBound(0)

            For mvarCounter = mvarArray.GetLowerBound(0) To mvarUpperBound

                If Not mvarArray(mvarCounter) = "" Then

                    mvarUseSql = True

                    ' Select Case on True runs the first Case whose Contains test is True, so each
                    ' token is handled by at most one key; matching is by substring, so the key
                    ' need not start the token.
                    Select Case mvarUseSql

                        Case mvarArray(mvarCounter).Contains("AnnotationRotation:")

                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace("AnnotationRotation:", "")
                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace(";", "")
                            ' An empty value such as "AnnotationRotation:" keeps the current
                            ' value; "AnnotationRotation:90" sets 90.
                            If Not mvarArray(mvarCounter) = "" Then mvarAnnotationRotation = Xml.XmlConvert.ToInt32(mvarArray(mvarCounter))

                        Case mvarArray(mvarCounter).Contains("Compass:")

                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace("Compass:", "")
                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace(";", "")
                            If Not mvarArray(mvarCounter) = "" Then mvarCompass = Xml.XmlConvert.ToInt32(mvarArray(mvarCounter))

                        Case mvarArray(mvarCounter).Contains("GridMajor:")

                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace("GridMajor:", "")
                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace(";", "")
                            ' XmlConvert.ToBoolean accepts "true", "false", "1" and "0"; anything
                            ' else throws and aborts the whole parse.
                            If Not mvarArray(mvarCounter) = "" Then mvarGridMajor = Xml.XmlConvert.ToBoolean(mvarArray(mvarCounter))

                        Case mvarArray(mvarCounter).Contains("GridMinor:")

                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace("GridMinor:", "")
                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace(";", "")
                            If Not mvarArray(mvarCounter) = "" Then mvarGridMinor = Xml.XmlConvert.ToBoolean(mvarArray(mvarCounter))

                        Case mvarArray(mvarCounter).Contains("Reversed:")

                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace("Reversed:", "")
                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace(";", "")
                            If Not mvarArray(mvarCounter) = "" Then mvarReversed = Xml.XmlConvert.ToBoolean(mvarArray(mvarCounter))

                        Case mvarArray(mvarCounter).Contains("Visible:")

                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace("Visible:", "")
                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace(";", "")
                            If Not mvarArray(mvarCounter) = "" Then mvarVisible = Xml.XmlConvert.ToBoolean(mvarArray(mvarCounter))

                        Case mvarArray(mvarCounter).Contains("Scrollbar:")

                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace("Scrollbar:", "")
                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace(";", "")
                            If Not mvarArray(mvarCounter) = "" Then mvarScrollbar = Xml.XmlConvert.ToBoolean(mvarArray(mvarCounter))

                    End Select

                End If

            Next mvarCounter

            ' Reached only when every token converted; for example, "Visible:false;Compass:2" sets
            ' Compass to 2 and Visible to False and copies the other five back unchanged.
            Me.mvarAnnotationRotation = mvarAnnotationRotation
            Me.mvarCompass = mvarCompass
            Me.mvarGridMajor = mvarGridMajor
            Me.mvarGridMinor = mvarGridMinor
            Me.mvarReversed = mvarReversed
            Me.mvarVisible = mvarVisible
            Me.mvarScrollbar = mvarScrollbar

        Catch ex As Exception

        End Try

    End Sub
#End Region
#Region "private methods"
    ''' <summary>
    ''' An existing CDATA is reused only if it is the element's first child; otherwise a new one
    ''' holding the defaults is appended and parsed, which simply reloads those defaults. The
    ''' closing SaveDocument rewrites the stored string in BuildString's form, filling in any keys
    ''' the old string lacked.
    ''' </summary>
    Private Sub InitialiseDocument()

        ' Initialise Document
        Try

            If mvarItemRoot.ChildNodes.Count > 0 Then
                ' This is an exact type test, so a first child that is plain text or an element is
                ' not taken as the stored string.
                If mvarItemRoot.ChildNodes(0).GetType Is GetType(Xml.XmlCDataSection) Then
                    mvarMdxCommandCData = CType(mvarItemRoot.ChildNodes(0), Xml.XmlCDataSection)
                End If
            End If

            If mvarMdxCommandCData Is Nothing AndAlso Not mvarItemRoot.OwnerDocument Is Nothing Then

                mvarMdxCommandCData = mvarItemRoot.OwnerDocument.CreateCDataSection(BuildString)
                mvarItemRoot.AppendChild(mvarMdxCommandCData)

            End If

            ' This is Nothing only when there was no CDATA and no owner document to create one;
            ' the object then keeps its defaults, and saves leave the XML untouched.
            If Not mvarMdxCommandCData Is Nothing Then

                ' CommandString
                ParseString(mvarMdxCommandCData.Value)

            End If


        Catch ex As Exception

        End Try

        ' Save Document
        SaveDocument()

    End Sub

    ''' <summary>
    ''' Refreshes the CDATA text from the current fields before asking the shared setting to
    ''' persist, so the saved string always matches the properties.
    ''' </summary>
    Private Sub SaveDocument()

        If Not mvarMdxCommandCData Is Nothing Then mvarMdxCommandCData.Value = BuildString()

        Me.CPGraph2DSetting.SaveDocument()

    End Sub
#End Region
#Region "public properties"
    Public ReadOnly Property CPGraph2DSetting() As CPGraph2DSetting
        Get
            Return mvarCPGraph2DSetting
        End Get
    End Property

    ''' <summary>
    ''' Each setter saves only on a real change, so assigning the same value does nothing, while
    ''' setting several options in a row saves once per change.
    ''' </summary>
    Public Property AnnotationRotation() As Integer
        Get
            Return mvarAnnotationRotation
        End Get
        Set(ByVal MyValue As Integer)
            If Not mvarAnnotationRotation = MyValue Then
                mvarAnnotationRotation = MyValue
                SaveDocument()
            End If
        End Set
    End Property

    ''' <summary>
    ''' There is no range check here; any integer is stored and written as is.
    ''' </summary>
    Public Property Compass() As Integer
        Get
            Return mvarCompass
        End Get
        Set(ByVal MyValue As Integer)
            If Not mvarCompass = MyValue Then
                mvarCompass = MyValue
                SaveDocument()
            End If
        End Set
    End Property

    Public Property GridMajor() As Boolean
        Get
            Return mvarGridMajor
        End Get
        Set(ByVal MyValue As Boolean)
            If Not mvarGridMajor = MyValue Then
                mvarGridMajor = MyValue
                SaveDocument()
            End If
        End Set
    End Property

    Public Property GridMinor() As Boolean
        Get
            Return mvarGridMinor
        End Get
        Set(ByVal MyValue As Boolean)
            If Not mvarGridMinor = MyValue Then
                mvarGridMinor = MyValue
                SaveDocument()
            End If
        End Set
    End Property

    Public Property Reversed() As Boolean
        Get
            Return mvarReversed
        End Get
        Set(ByVal MyValue As Boolean)
            If Not mvarReversed = MyValue Then
                mvarReversed = MyValue
                SaveDocument()
            End If
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return mvarVisible
        End Get
        Set(ByVal MyValue As Boolean)
            If Not mvarVisible = MyValue Then
                mvarVisible = MyValue
                SaveDocument()
            End If
        End Set
    End Property

    Public Property Scrollbar() As Boolean
        Get
            Return mvarScrollbar
        End Get
        Set(ByVal MyValue As Boolean)
            If Not mvarScrollbar = MyValue Then
                mvarScrollbar = MyValue
                SaveDocument()
            End If
        End Set
    End Property
#End Region
End Class

''' <summary>
''' Wraps a chart-label element and makes sure it has a style child and a label-property child,
''' using the same seed, bind and fill passes as CPGraph2DChartArea.
''' </summary>
Public Class CPGraph2DChartLabel
#Region "private variables"
    Private mvarItemRoot As Xml.XmlElement
    Private mvarCPGraph2DSetting As CPGraph2DSetting

    Private mvarCPGraph2DStyle As CPGraph2DStyle
    Private mvarCPGraph2DlabelProperty As CPGraph2DLabelProperty
#End Region
#Region "public methods"
    Public Sub New(ByRef MyCPGraph2DSetting As CPGraph2DSetting, ByVal MyItemRoot As Xml.XmlElement)

        MyBase.New()

        mvarItemRoot = MyItemRoot

        mvarCPGraph2DSetting = MyCPGraph2DSetting

        mvarCPGraph2DStyle = Nothing
        mvarCPGraph2DlabelProperty = Nothing

        ' Initialise Document
        InitialiseDocument()

    End Sub
#End Region
#Region "private method"
    ''' <summary>
    ''' Seeds an empty element with both children, binds wrappers by element name, then creates
    ''' whatever is still missing. Exceptions are swallowed, and the shared setting is saved
    ''' afterwards regardless.
    ''' </summary>
    Private Sub InitialiseDocument()
        Dim n As Xml.XmlElement

        ' Initialise Document
        Try

            ' Create XmlElement for each instance
            If mvarItemRoot.ChildNodes.Count <= 0 AndAlso _
                Not mvarItemRoot.OwnerDocument Is Nothing Then

                n = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DStyle).Name)
                mvarItemRoot.AppendChild(n)

                n = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DLabelProperty).Name)
                mvarItemRoot.AppendChild(n)

            End If

            If mvarItemRoot.ChildNodes.Count > 0 Then

                For Each nNode As Xml.XmlNode In mvarItemRoot.ChildNodes
                    n = TryCast(nNode, Xml.XmlElement)
                    If n Is Nothing Then Continue For

                    Select Case n.Name
                        Case GetType(CPGraph2DStyle).Name
                            ' Both the bind path and the fill path pass CP_STYLE, so a label style
                            ' always gets the same preset string whether its element is new or
                            ' existing.
                            mvarCPGraph2DStyle = New CPGraph2DStyle(Me.CPGraph2DSetting, n, CP_STYLE)
                        Case GetType(CPGraph2DLabelProperty).Name
                            mvarCPGraph2DlabelProperty = New CPGraph2DLabelProperty(Me.CPGraph2DSetting, n)
                    End Select

                Next nNode

            End If

            If mvarCPGraph2DStyle Is Nothing AndAlso Not mvarItemRoot.OwnerDocument Is Nothing Then

                n = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DStyle).Name)
                mvarItemRoot.AppendChild(n)
                mvarCPGraph2DStyle = New CPGraph2DStyle(Me.CPGraph2DSetting, n, CP_STYLE)

            End If

            If mvarCPGraph2DlabelProperty Is Nothing AndAlso Not mvarItemRoot.OwnerDocument Is Nothing Then

                n = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DLabelProperty).Name)
                mvarItemRoot.AppendChild(n)
                mvarCPGraph2DlabelProperty = New CPGraph2DLabelProperty(Me.CPGraph2DSetting, n)

            End If

        Catch ex As Exception

        End Try

        ' Save Document
        Me.CPGraph2DSetting.SaveDocument()

    End Sub

    ''' <summary>
    ''' Preset style string in the "Key:value;" form, handed to every label's CPGraph2DStyle.
    ''' </summary>
    Private Const CP_STYLE As String = "BackColor1:11974253;BackColor2:16119285;FontFamily:Tahoma;FontSize:8;FontStyle:Regular;GraphicsUnit:Point;ForeColor:0;BorderColor:11829830;BorderWidth:1;Gradient:3;Hatch:-1;Horizontal:0;Vertical:0;Rotation:0;BorderStyle:3;"

#End Region
#Region "public properties"
    Public ReadOnly Property CPGraph2DSetting() As CPGraph2DSetting
        Get
            Return mvarCPGraph2DSetting
        End Get
    End Property

    Public ReadOnly Property CPGraph2DStyle() As CPGraph2DStyle
        Get
            Return mvarCPGraph2DStyle
        End Get
    End Property

    Public ReadOnly Property CPGraph2DLabelProperty() As CPGraph2DLabelProperty
        Get
            Return mvarCPGraph2DlabelProperty
        End Get
    End Property
#End Region
End Class

''' <summary>
''' Holds four label options in one CDATA string on its element, using the same load-on-construct
''' and rewrite-on-change scheme as CPGraph2DChartAreaAxis.
''' </summary>
Public Class CPGraph2DLabelProperty
#Region "private variables"
    ''' <summary>
    ''' A new element's stored string from these defaults is
    ''' "Compass:10;Offset:10;Enabled:false;Connected:true;".
    ''' </summary>
    Private mvarCompass As Integer = 10
    Private mvarConnected As Boolean = True
    Private mvarOffset As Integer = 10
    Private mvarEnabled As Boolean = False

    Private mvarItemRoot As Xml.XmlElement
    Private mvarCPGraph2DSetting As CPGraph2DSetting
    Private mvarMdxCommandCData As Xml.XmlCDataSection
#End Region
#Region "public methods"
    Public Sub New(ByRef MyCPGraph2DSetting As CPGraph2DSetting, ByVal MyItemRoot As Xml.XmlElement)

        MyBase.New()

        mvarItemRoot = MyItemRoot

        mvarCPGraph2DSetting = MyCPGraph2DSetting
        mvarMdxCommandCData = Nothing

        ' Initialise Document
        InitialiseDocument()

    End Sub

    ''' <summary>
    ''' Key order here differs from the field order, but ParseString finds keys by name, so order
    ''' does not matter when reading back.
    ''' </summary>
    Public Function BuildString() As String
        Dim mvarReturn As String = ""

        mvarReturn &= "Compass:" & Xml.XmlConvert.ToString(Me.Compass) & ";"
        mvarReturn &= "Offset:" & Xml.XmlConvert.ToString(Me.Offset) & ";"
        mvarReturn &= "Enabled:" & Xml.XmlConvert.ToString(Me.Enabled) & ";"
        mvarReturn &= "Connected:" & Xml.XmlConvert.ToString(Me.Connected) & ";"

        Return mvarReturn

    End Function

    ''' <summary>
    ''' Follows the same rules as the axis parser: missing keys keep current values, the last
    ''' duplicate wins, and any conversion error leaves all four fields unchanged. The starting
    ''' Compass value comes through the clamping getter, so an out-of-range field is normalised even
    ''' when the string has no Compass key.
    ''' </summary>
    Public Sub ParseString(ByVal MyString As String)
        Dim mvarArray As String()
        Dim mvarCounter As Integer
        Dim mvarUpperBound As Integer
        Dim mvarUseSql As Boolean

        Dim mvarCompass As Integer = Me.Compass
        Dim mvarEnabled As Boolean = Me.Enabled
        Dim mvarOffset As Integer = Me.Offset
        Dim mvarConnected As Boolean = Me.Connected

        Try

            mvarArray = MyString.Split(CChar(";"c))

            If mvarArray Is Nothing Then Return
            If mvarArray.Length <= 0 Then Return

            mvarUpperBound = mvarArray.GetUpperBound(0)

            For mvarCounter = mvarArray.GetLowerBound(0) To mvarUpperBound

                If Not mvarArray(mvarCounter) = "" Then

                    mvarUseSql = True

                    ' None of the four keys contains another, so the order of these Cases does not
                    ' change which one handles a token.
                    Select Case mvarUseSql

                        Case mvarArray(mvarCounter).Contains("Compass:")

                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace("Compass:", "")
                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace(";", "")
                            If Not mvarArray(mvarCounter) = "" Then mvarCompass = Xml.XmlConvert.ToInt32(mvarArray(mvarCounter))

                        Case mvarArray(mvarCounter).Contains("Offset:")

                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace("Offset:", "")
                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace(";", "")
                            If Not mvarArray(mvarCounter) = "" Then mvarOffset = Xml.XmlConvert.ToInt32(mvarArray(mvarCounter))

                        Case mvarArray(mvarCounter).Contains("Enabled:")

                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace("Enabled:", "")
                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace(";", "")
                            If Not mvarArray(mvarCounter) = "" Then mvarEnabled = Xml.XmlConvert.ToBoolean(mvarArray(mvarCounter))

                        Case mvarArray(mvarCounter).Contains("Connected:")

                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace("Connected:", "")
                            mvarArray(mvarCounter) = mvarArray(mvarCounter).Replace(";", "")
                            If Not mvarArray(mvarCounter) = "" Then mvarConnected = Xml.XmlConvert.ToBoolean(mvarArray(mvarCounter))

                    End Select

                End If

            Next mvarCounter

            ' Compass is stored raw, so "Compass:25" puts 25 in the field, and the getter then
            ' reads it back as 10.
            Me.mvarCompass = mvarCompass
            Me.mvarOffset = mvarOffset
            Me.mvarEnabled = mvarEnabled
            Me.mvarConnected = mvarConnected

        Catch ex As Exception

        End Try

    End Sub
#End Region
#Region "private methods"
    ''' <summary>
    ''' As with the axis, only a first-child CDATA is reused; otherwise a default string is appended
    ''' and parsed, and the closing save rewrites it in canonical form.
    ''' </summary>
    Private Sub InitialiseDocument()

        ' Initialise Document
        Try

            If mvarItemRoot.ChildNodes.Count > 0 Then
                If mvarItemRoot.ChildNodes(0).GetType Is GetType(Xml.XmlCDataSection) Then
                    mvarMdxCommandCData = CType(mvarItemRoot.ChildNodes(0), Xml.XmlCDataSection)
                End If
            End If

            If mvarMdxCommandCData Is Nothing AndAlso Not mvarItemRoot.OwnerDocument Is Nothing Then

                mvarMdxCommandCData = mvarItemRoot.OwnerDocument.CreateCDataSection(BuildString)
                mvarItemRoot.AppendChild(mvarMdxCommandCData)

            End If

            If Not mvarMdxCommandCData Is Nothing Then

                ' CommandString
                ParseString(mvarMdxCommandCData.Value)

            End If


        Catch ex As Exception

        End Try

        ' Save Document
        SaveDocument()

    End Sub

    ''' <summary>
    ''' BuildString reads Compass through its getter, so the saved string always holds the clamped
    ''' value, for example 10 for a stored 25.
    ''' </summary>
    Private Sub SaveDocument()

        If Not mvarMdxCommandCData Is Nothing Then mvarMdxCommandCData.Value = BuildString()

        Me.CPGraph2DSetting.SaveDocument()

    End Sub
#End Region
#Region "public properties"
    Public ReadOnly Property CPGraph2DSetting() As CPGraph2DSetting
        Get
            Return mvarCPGraph2DSetting
        End Get
    End Property

    ''' <summary>
    ''' The range 0 to 10 is enforced on read, not on write. The setter stores any integer, while
    ''' the getter clamps it and writes the clamped value back to the field without saving; for
    ''' example, set -3 and read 0.
    ''' </summary>
    Public Property Compass() As Integer
        Get
            If mvarCompass < 0 Then
                mvarCompass = 0
            End If
            If mvarCompass > 10 Then
                mvarCompass = 10
            End If
            Return mvarCompass
        End Get
        Set(ByVal MyValue As Integer)
            ' The comparison uses the raw field, so setting 10 while the field holds 15 counts as
            ' a change and saves.
            If Not mvarCompass = MyValue Then
                mvarCompass = MyValue
                SaveDocument()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Offset has no range check and is stored and saved as given.
    ''' </summary>
    Public Property Offset() As Integer
        Get
            Return mvarOffset
        End Get
        Set(ByVal MyValue As Integer)
            If Not mvarOffset = MyValue Then
                mvarOffset = MyValue
                SaveDocument()
            End If
        End Set
    End Property

    Public Property Enabled() As Boolean
        Get
            Return mvarEnabled
        End Get
        Set(ByVal MyValue As Boolean)
            If Not mvarEnabled = MyValue Then
                mvarEnabled = MyValue
                SaveDocument()
            End If
        End Set
    End Property

    Public Property Connected() As Boolean
        Get
            Return mvarConnected
        End Get
        Set(ByVal MyValue As Boolean)
            If Not mvarConnected = MyValue Then
                mvarConnected = MyValue
                SaveDocument()
            End If
        End Set
    End Property
#End Region
End Class
