' Holds one box of an ABC analysis chart, with its caption, value, percentage, formatted texts,
' style, image and the rectangles its parts are drawn in. Most setters compare the new value with
' the stored one and raise PropertyChanged through OnPropertyChanged, so a listener can redraw.
' CreateInstance makes a styled node: it picks gradient colours from a node type and then applies
' a "Key:value;" style string through ParseString, and BuildString writes that same format.
' CalculateNodeBounds must run on the node's rectangle before the Friend bounds properties mean
' anything. ShortToolTip is built from Tag the first time it is read and then kept.
Option Explicit On 
Option Strict On

Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Xml
Imports GarroTix.BIAnalysis.Common.Definitions
Imports GarroTix.BIAnalysis.ABC.Controls.DragDrop
Imports GarroTix.BIAnalysis.Common.Tooltips
Imports GarroTix.Connectors.MSOLAP80.GarroTixAdomdInterop

<System.ComponentModel.ToolboxItem(False), System.ComponentModel.DesignTimeVisible(False)> _
Partial Public Class ABCAnalysisNode
    Inherits System.ComponentModel.Component

#Region " Component Designer generated code "

    ''' <summary>
    ''' Chains to the parameterless constructor so every default is set, then adds the node to the
    ''' container, which disposes it along with the container.
    ''' </summary>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The designer container is disposed only on an explicit Dispose (disposing True), not
        ' during finalization, when other managed objects may already be gone.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        'CODEGEN: This method call is required by the Component Designer
        'Do not modify it using the code editor.
    End Sub

#End Region

#Region " Members "

    ''' <summary>
    ''' Raised only from OnPropertyChanged. Listeners get the node, the Property value and one extra
    ''' argument, which is the old value for the style setters but the new value for Caption, Value,
    ''' Percentage, the formatted texts and NodeType.
    ''' </summary>
    Public Event PropertyChanged As PropChangeHandler
    Protected mvarCaption As String
    ''' <summary>
    ''' Raw number. Nothing in this class derives mvarFormattedValue or mvarFormattedPercentage from
    ''' it, so callers must set both.
    ''' </summary>
    Protected mvarValue As Double
    Protected mvarPercentage As Double
    Protected mvarFormattedValue As String
    Protected mvarFormattedPercentage As String
    Protected mvarABCAnalysisControl As ABCAnalysisControl
    Protected mvarABCAnalysisLevel As ABCAnalysisLevel
    ''' <summary>
    ''' Bounds and DrawBounds are only stored here. Their setters raise no event.
    ''' </summary>
    Protected mvarBounds As Rectangle
    Protected mvarDrawBounds As Rectangle
    ''' <summary>
    ''' The four part rectangles are written only by CalculateNodeBounds and stay Empty until it
    ''' runs.
    ''' </summary>
    Protected mvarImageBounds As Rectangle
    Protected mvarTextBounds As Rectangle
    Protected mvarValueBounds As Rectangle
    Protected mvarPercentageBounds As Rectangle
    Protected mvarBorderColor As Color
    Protected mvarBackColour1 As Color
    Protected mvarBackColour2 As Color
    Protected mvarShadowColor1 As Color
    Protected mvarShadowColor2 As Color
    Protected mvarTextColor As Color
    Protected mvarGradientMode As LinearGradientMode
    Protected mvarFont As Font
    Protected mvarForeColor As Color
    Protected mvarImage As Image
    Protected mvarImageList As ImageList
    ''' <summary>
    ''' ShortToolTip builds its text from this when it holds an ABCAnalysisMember.
    ''' </summary>
    Protected mvarTag As Object
    ''' <summary>
    ''' -1 means no image list entry; HasImage treats any negative index as no image.
    ''' </summary>
    Protected mvarImageIndex As Integer
    Protected mvarImagePosition As ImagePosition
    ''' <summary>
    ''' Pixels that shift the upper half (image and caption) right in CalculateNodeBounds. The lower
    ''' half is not indented.
    ''' </summary>
    Protected mvarIndent As Integer
    Protected mvarBoldSelected As Boolean
    ''' <summary>
    ''' CreateInstance uses a node type only to choose colours. The type stored here changes through
    ''' the NodeType property.
    ''' </summary>
    Protected mvarNodeType As NodeTypeEnum
    Protected mvarNodeSubType As NodeTypeEnum
    ''' <summary>
    ''' Empty means not built yet, so ShortToolTip builds it again on the next read.
    ''' </summary>
    Protected mvarShortToolTip As String
    Protected mvarLongToolTip As String
    Protected mvarParentNode As ABCAnalysisNode

#End Region

#Region " Construction code "

    ''' <summary>
    ''' A node of no control yet, with the plain style that ParseString falls back to: Tahoma 8,
    ''' window colours, no gradient and no image. Caption, the formatted texts and Font are never
    ''' Nothing, as the drawing and the setters require.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        mvarCaption = ""
        mvarFormattedValue = ""
        mvarFormattedPercentage = ""
        mvarShortToolTip = ""
        mvarLongToolTip = ""
        ' Matches the family and size that ParseString falls back to when a style string omits
        ' them.
        mvarFont = New Font("Tahoma", 8)
        mvarBackColour1 = SystemColors.Window
        mvarBackColour2 = SystemColors.Window
        mvarGradientMode = LinearGradientMode.None
        mvarImageIndex = -1
    End Sub


    ''' <summary>
    ''' Both arguments are ByRef but only read. The node keeps references to the caller's control
    ''' and level, and the caller's variables are left unchanged.
    ''' </summary>
    Public Sub New(ByRef MyABCAnalysisControl As ABCAnalysisControl, _
                   ByRef MyABCAnalysisLevel As ABCAnalysisLevel)
        ' MyClass.New runs this class's parameterless constructor, so the text, font and colour
        ' defaults are in place before the links are stored.
        MyClass.New()

        mvarABCAnalysisControl = MyABCAnalysisControl
        mvarABCAnalysisLevel = MyABCAnalysisLevel
        mvarNodeType = NodeTypeEnum.None
        mvarParentNode = Nothing
        mvarNodeSubType = NodeTypeEnum.None

    End Sub

    ''' <summary>
    ''' Does not use Me. It makes a fresh node that has no control or level and keeps NodeType None,
    ''' because MyNodeType only picks colours. Fields are written directly, so no PropertyChanged
    ''' fires. Example: ("BackColor1:Transparent;", TotalMember) gives Transparent over Honeydew
    ''' with a vertical gradient. A type outside the four cases keeps the Window colours but still
    ''' gets the vertical gradient.
    ''' </summary>
    Friend Function CreateInstance(ByVal MyProperty As String, ByVal MyNodeType As NodeTypeEnum) As ABCAnalysisNode
        Dim MyNode As New ABCAnalysisNode

        MyNode.mvarGradientMode = LinearGradientMode.Vertical
        Select Case MyNodeType
            Case NodeTypeEnum.InterLevelMember
                MyNode.mvarBackColour1 = Color.Goldenrod
                MyNode.mvarBackColour2 = Color.Gold
            Case NodeTypeEnum.IntraLevelMember
                MyNode.mvarBackColour1 = Color.Gold
                MyNode.mvarBackColour2 = Color.Goldenrod
            Case NodeTypeEnum.GrandTotalMember
                MyNode.mvarBackColour1 = Color.LightSteelBlue
                MyNode.mvarBackColour2 = Color.WhiteSmoke
            Case NodeTypeEnum.TotalMember
                MyNode.mvarBackColour1 = Color.DarkSeaGreen
                MyNode.mvarBackColour2 = Color.Honeydew

        End Select
        ' ParseString starts from the colours set above, so keys missing from the string keep the
        ' type's colours. Nothing and "" skip parsing altogether.
        If Not MyProperty Is Nothing Then
            If MyProperty <> "" Then
                MyNode.ParseString(MyProperty)
            End If
        End If
        Return (MyNode)

    End Function

#End Region

#Region " Properties "

    Public Property ParentNode() As ABCAnalysisNode
        Get
            Return mvarParentNode
        End Get
        Set(ByVal Value As ABCAnalysisNode)
            mvarParentNode = Value
        End Set
    End Property

    Public Property NodeSubType() As NodeTypeEnum
        Get
            Return mvarNodeSubType
        End Get
        Set(ByVal Value As NodeTypeEnum)
            mvarNodeSubType = Value
        End Set
    End Property

    Public Property NodeType() As NodeTypeEnum
        Get
            Return mvarNodeType
        End Get
        Set(ByVal Value As NodeTypeEnum)
            ' Raises only on a real change. The event carries the new type, not the old one.
            If Not mvarNodeType = Value Then
                mvarNodeType = Value
                OnPropertyChanged([Property].NodeType, Value)
            End If
        End Set
    End Property

    Public Property FormattedValue() As String
        Get
            Return mvarFormattedValue
        End Get
        Set(ByVal Value As String)
            ' String.Equals is ordinal and case-sensitive, so "1,000" replaced by "1,000 " still
            ' raises an event. The event carries the new text.
            If Not mvarFormattedValue.Equals(Value) Then
                mvarFormattedValue = Value
                OnPropertyChanged([Property].FormattedValue, Value)
            End If
        End Set
    End Property

    Public Property FormattedPercentage() As String
        Get
            Return mvarFormattedPercentage
        End Get
        Set(ByVal Value As String)
            If Not mvarFormattedPercentage.Equals(Value) Then
                mvarFormattedPercentage = Value
                OnPropertyChanged([Property].FormattedPercentage, Value)
            End If
        End Set
    End Property

    <Browsable(False)> _
    Public Property Bounds() As Rectangle
        Get
            Return mvarBounds
        End Get
        Set(ByVal Value As Rectangle)
            ' Stores the rectangle without raising an event. The caller recomputes the part
            ' rectangles through CalculateNodeBounds.
            If Not mvarBounds.Equals(Value) Then
                mvarBounds = Value
            End If
        End Set
    End Property

    <Browsable(False)> _
    Public Property DrawBounds() As Rectangle
        Get
            Return mvarDrawBounds
        End Get
        Set(ByVal Value As Rectangle)
            If Not mvarDrawBounds.Equals(Value) Then
                mvarDrawBounds = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Fills the tooltip cache directly. A non-empty string stops ShortToolTip from building its
    ''' own text, and "" lets it build from Tag again on the next read.
    ''' </summary>
    Friend Sub SetShortToolTIp(ByVal MyString As String)
        mvarShortToolTip = MyString
    End Sub

    Public ReadOnly Property ShortToolTip() As String
        Get
            ' Builds the text only while the cache is empty, and only when Tag's exact type is
            ' ABCAnalysisMember, so a derived type does not count. The value and percentage are
            ' captured at build time, and later changes to them or to Tag do not refresh the
            ' cached text until the cache is cleared.
            If mvarShortToolTip = String.Empty Then
                If Tag Is Nothing Then
                    Return (mvarShortToolTip)
                End If
                If Not Tag.GetType Is GetType(ABCAnalysisMember) Then
                    Return (mvarShortToolTip)
                End If
                Try
                    ' The spaces after each label line up the colons in the tooltip. Lines are
                    ' joined with vbNewLine, and the last line has no trailing break.
                    mvarShortToolTip = mvarShortToolTip & "Member name           : " & CType(Tag, ABCAnalysisMember).Caption & Constants.vbNewLine
                    mvarShortToolTip = mvarShortToolTip & "Level name               : " & CType(Tag, ABCAnalysisMember).Level.Caption & Constants.vbNewLine
                    mvarShortToolTip = mvarShortToolTip & "Member value           : " & FormattedValue & Constants.vbNewLine
                    mvarShortToolTip = mvarShortToolTip & "Member percentage : " & FormattedPercentage & Constants.vbNewLine
                    mvarShortToolTip = mvarShortToolTip & "Active hierarchy        : " & CType(Tag, ABCAnalysisMember).HeirarchyName
                Catch ex As Exception
                    ' On any exception the partly built text is thrown away, so the next read
                    ' tries again from empty.
                    mvarShortToolTip = String.Empty
                End Try
            End If
            Return (mvarShortToolTip)
        End Get
    End Property

    Public ReadOnly Property LongToolTip() As String
        Get
            Return (mvarLongToolTip)
        End Get
    End Property

    Public Property Caption() As String
        Get
            Return mvarCaption
        End Get
        Set(ByVal Value As String)
            ' Ordinal, case-sensitive comparison. The event carries the new caption.
            If Not mvarCaption.Equals(Value) Then
                mvarCaption = Value
                OnPropertyChanged([Property].Caption, Value)
            End If
        End Set
    End Property

    Public Property Value() As Double
        Get
            Return (mvarValue)
        End Get
        Set(ByVal Value As Double)
            ' Double.Equals treats NaN as equal to NaN, unlike =, so setting NaN twice raises only
            ' once. The event carries the new value.
            If Not mvarValue.Equals(Value) Then
                mvarValue = Value
                OnPropertyChanged([Property].Value, Value)
            End If
        End Set
    End Property

    Public Property Percentage() As Double
        Get
            Return (mvarPercentage)
        End Get
        Set(ByVal Value As Double)
            If Not mvarPercentage.Equals(Value) Then
                mvarPercentage = Value
                ' mvarPercentage is read after the assignment, so listeners get the new percentage
                ' here.
                OnPropertyChanged([Property].Percentage, mvarPercentage)
            End If
        End Set
    End Property

    Public Property BackColor1() As Color
        Get
            Return mvarBackColour1
        End Get
        Set(ByVal Value As Color)
            ' Color.Equals also compares how the colour was made, so Color.Red and
            ' Color.FromArgb(255, 0, 0) count as different and raise an event even though their
            ' ARGB matches. The old colour goes to listeners.
            If Not mvarBackColour1.Equals(Value) Then
                Dim lObj As Object = mvarBackColour1
                mvarBackColour1 = Value
                OnPropertyChanged([Property].BackColor1, lObj)
            End If
        End Set
    End Property

    Public Property BackColor2() As Color
        Get
            Return mvarBackColour2
        End Get
        Set(ByVal Value As Color)
            If Not mvarBackColour2.Equals(Value) Then
                Dim lObj As Object = mvarBackColour2
                mvarBackColour2 = Value
                OnPropertyChanged([Property].BackColor2, lObj)
            End If
        End Set
    End Property

    Public Property GradientMode() As LinearGradientMode
        Get
            Return mvarGradientMode
        End Get
        Set(ByVal Value As LinearGradientMode)
            ' The old mode is boxed before being overwritten so that listeners receive it.
            If Not mvarGradientMode = Value Then
                Dim lObj As Object = mvarGradientMode
                mvarGradientMode = Value
                OnPropertyChanged([Property].GradientMode, lObj)
            End If
        End Set
    End Property

    Public Property BorderColor() As Color
        Get
            Return mvarBorderColor
        End Get
        Set(ByVal Value As Color)
            If Not mvarBorderColor.Equals(Value) Then
                Dim lObj As Object = mvarBorderColor
                mvarBorderColor = Value
                OnPropertyChanged([Property].BorderColor, lObj)
            End If
        End Set
    End Property

    Public Property Font() As System.Drawing.Font
        Get
            Return mvarFont
        End Get
        Set(ByVal Value As System.Drawing.Font)
            ' Font.Equals compares family, size, style and unit, so assigning an equal new Font
            ' raises no event and keeps the stored instance.
            If Not mvarFont.Equals(Value) Then
                Dim lObject As Object = mvarFont
                mvarFont = Value
                OnPropertyChanged([Property].Font, lObject)
            End If
        End Set
    End Property

    Public Property ForeColor() As Color
        Get
            Return mvarForeColor
        End Get
        Set(ByVal Value As Color)
            If Not mvarForeColor.Equals(Value) Then
                Dim lObject As Object = mvarForeColor
                mvarForeColor = Value
                OnPropertyChanged([Property].ForeColor, lObject)
            End If
        End Set
    End Property

    Public Property ImageList() As System.Windows.Forms.ImageList
        Get
            Return mvarImageList
        End Get
        Set(ByVal Value As System.Windows.Forms.ImageList)
            ' Assigning Nothing is ignored and raises nothing. Any other assignment raises an
            ' event, even re-assigning the same list, and passes the previous list.
            If Not Value Is Nothing Then
                Dim lObj As Object = mvarImageList
                mvarImageList = Value
                OnPropertyChanged([Property].ImageList, lObj)
            End If
        End Set
    End Property

    ''' <summary>
    ''' ImageIndexConverter lists the indexes in the designer, and DefaultValue -1 keeps the "no
    ''' image" index out of serialized code. The setter passes the old index.
    ''' </summary>
    <Editor(GetType(SuperNodeIconEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    TypeConverter(GetType(System.Windows.Forms.ImageIndexConverter)), DefaultValue(GetType(Integer), "-1")> _
    Public Property ImageIndex() As Integer
        Get
            Return mvarImageIndex
        End Get
        Set(ByVal Value As Integer)
            If Not mvarImageIndex = Value Then
                Dim lInt As Integer = mvarImageIndex
                mvarImageIndex = Value
                OnPropertyChanged([Property].ImageIndex, lInt)
            End If
        End Set
    End Property

    Public Property Image() As System.Drawing.Image
        Get
            Return mvarImage
        End Get
        Set(ByVal Value As System.Drawing.Image)
            ' No equality check: every assignment raises, even the same image again or Nothing
            ' over Nothing.
            Dim lImage As Image = mvarImage
            mvarImage = Value
            OnPropertyChanged([Property].Image, lImage)
        End Set
    End Property

    Public Property Tag() As Object
        Get
            Return mvarTag
        End Get
        Set(ByVal Value As Object)
            ' Raises no event and does not clear the cached short tooltip, so text built from an
            ' earlier Tag stays until SetShortToolTIp("") is called.
            mvarTag = Value
        End Set
    End Property

    Public Property ImagePosition() As ImagePosition
        Get
            Return mvarImagePosition
        End Get
        Set(ByVal Value As ImagePosition)
            If Not mvarImagePosition = Value Then
                ' The old position is passed as Int32 rather than as the enum, so listeners must
                ' unbox it as an Integer.
                Dim lImagePosition As Int32 = CType(mvarImagePosition, Int32)
                mvarImagePosition = Value
                OnPropertyChanged([Property].ImagePosition, lImagePosition)
            End If
        End Set
    End Property

    Public Property Indent() As Integer
        Get
            Return mvarIndent
        End Get
        Set(ByVal Value As Integer)
            If Not mvarIndent = Value Then
                Dim lInt As Integer = mvarIndent
                mvarIndent = Value
                OnPropertyChanged([Property].Indent, lInt)
            End If
        End Set
    End Property

    Public Property BoldSelected() As Boolean
        Get
            Return mvarBoldSelected
        End Get
        Set(ByVal Value As Boolean)
            If Not mvarBoldSelected = Value Then
                Dim lBool As Boolean = mvarBoldSelected
                mvarBoldSelected = Value
                OnPropertyChanged([Property].BoldSelected, lBool)
            End If
        End Set
    End Property

    Protected Overridable Sub OnPropertyChanged(ByVal MyProperty As [Property], _
                                                ByVal MyOldValue As Object)
        ' Overridable hook that every raising setter goes through. With no handlers attached,
        ' RaiseEvent does nothing.
        RaiseEvent PropertyChanged(Me, MyProperty, MyOldValue)
    End Sub

    Public Property ABCAnalysisControl() As ABCAnalysisControl
        Get
            Return mvarABCAnalysisControl
        End Get
        Set(ByVal Value As ABCAnalysisControl)
            ' The control and level links change silently, with no PropertyChanged.
            mvarABCAnalysisControl = Value
        End Set
    End Property

    Public Property ABCAnalysisLevel() As ABCAnalysisLevel
        Get
            Return mvarABCAnalysisLevel
        End Get
        Set(ByVal Value As ABCAnalysisLevel)
            mvarABCAnalysisLevel = Value
        End Set
    End Property

    ''' <summary>
    ''' Valid only after CalculateNodeBounds. Otherwise it holds the value from the last
    ''' calculation, or Empty.
    ''' </summary>
    Friend ReadOnly Property ImageBounds() As Rectangle
        Get
            Return (mvarImageBounds)
        End Get
    End Property

    Friend ReadOnly Property TextBounds() As Rectangle
        Get
            Return (mvarTextBounds)
        End Get
    End Property

    Friend ReadOnly Property ValueBounds() As Rectangle
        Get
            Return (mvarValueBounds)
        End Get
    End Property

    Friend ReadOnly Property PercentageBounds() As Rectangle
        Get
            Return (mvarPercentageBounds)
        End Get
    End Property

    ''' <summary>
    ''' A directly assigned Image wins. Otherwise it needs a list with at least one image and a
    ''' non-negative index. The index is not compared with the list's Count.
    ''' </summary>
    Friend Overridable Function HasImage() As Boolean
        'check if there is an image
        If Not Image Is Nothing Then
            Return (True)
        End If
        If ImageList Is Nothing Then
            Return (False)
        End If
        If ImageList.Images Is Nothing Then
            Return (False)
        End If
        If ImageList.Images.Count <= 0 Then
            Return (False)
        End If
        If ImageIndex <= -1 Then
            Return (False)
        End If
        If ImageIndex >= 0 Then
            Return (True)
        End If
        Return (False)
    End Function

    ''' <summary>
    ''' Splits the node's face as its border draws it: the upper half holds the image, at the side
    ''' ImagePosition names, and the caption after the indent; the lower half holds the value in its
    ''' left 65% and the percentage in the rest.
    ''' </summary>
    Friend Sub CalculateNodeBounds(ByVal MyNodeBound As Rectangle)
        ' Example: bounds (10,20,200,41) with indent 8. myHalf is 20 and the top becomes
        ' (18,20,192,20). The value width is CInt(130) = 130, so value is (10,40,130,21) and
        ' percentage is (140,40,70,21). The lower half gets the odd pixel of height.
        Dim myHalf As Integer = MyNodeBound.Height \ 2
        ' Max(0, …) keeps the width from going negative when the indent is wider than the node.
        Dim myTop As New Rectangle(MyNodeBound.X + mvarIndent, MyNodeBound.Y, System.Math.Max(0, MyNodeBound.Width - mvarIndent), myHalf)
        ' CInt rounds to even, so a width of 10 gives 6.5 → 6 pixels for the value and 4 for the
        ' percentage.
        Dim myValueWidth As Integer = CInt(MyNodeBound.Width * 0.65)
        mvarValueBounds = New Rectangle(MyNodeBound.X, MyNodeBound.Y + myHalf, myValueWidth, MyNodeBound.Height - myHalf)
        mvarPercentageBounds = New Rectangle(MyNodeBound.X + myValueWidth, MyNodeBound.Y + myHalf, MyNodeBound.Width - myValueWidth, MyNodeBound.Height - myHalf)
        ' Reset before the early exit so that a node which has lost its image gets no leftover
        ' image rectangle and its caption takes the whole upper half.
        mvarImageBounds = Rectangle.Empty
        mvarTextBounds = myTop
        If Not HasImage() Then Exit Sub

        Dim myImageWidth As Integer = ImageList.ImageSize.Width
        ' A directly assigned Image's own width overrides the list's image size, in line with
        ' HasImage's priority.
        If Not Image Is Nothing Then myImageWidth = Image.Width
        ' Leaves 4 pixels for the 2-pixel margin and 2-pixel gap. Example: top width 192 with a
        ' 16-pixel image on the left gives image (20,20,16,20) and text (38,20,172,20).
        myImageWidth = System.Math.Min(myImageWidth, System.Math.Max(0, myTop.Width - 4))
        If mvarImagePosition = ImagePosition.Right Then
            mvarImageBounds = New Rectangle(myTop.Right - myImageWidth - 2, myTop.Y, myImageWidth, myTop.Height)
            mvarTextBounds = New Rectangle(myTop.X, myTop.Y, myTop.Width - myImageWidth - 4, myTop.Height)
        Else
            mvarImageBounds = New Rectangle(myTop.X + 2, myTop.Y, myImageWidth, myTop.Height)
            mvarTextBounds = New Rectangle(myTop.X + myImageWidth + 4, myTop.Y, myTop.Width - myImageWidth - 4, myTop.Height)
        End If
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Writes only the font, the four colours and the gradient, in the key order ParseString reads.
    ''' Colours go out as OLE integers, so a system colour such as Window keeps its system-colour
    ''' code and FromOle turns it back. The word Transparent, which ParseString accepts, is never
    ''' written. FontSize uses the current culture, as CSng does when reading it back.
    ''' </summary>
    Public Function BuildString() As String
        Dim MyStr As String = ""

        MyStr = MyStr & "FontFamily:" & Me.Font.FontFamily.Name & ";"
        MyStr = MyStr & "FontSize:" & Me.Font.Size.ToString & ";"
        MyStr = MyStr & "FontStyle:" & Me.Font.Style.ToString & ";"
        MyStr = MyStr & "GraphicsUnit:" & Me.Font.Unit.ToString & ";"
        MyStr = MyStr & "BackColor1:" & ColorTranslator.ToOle(Me.BackColor1).ToString & ";"
        MyStr = MyStr & "BackColor2:" & ColorTranslator.ToOle(Me.BackColor2).ToString & ";"
        MyStr = MyStr & "ForeColor:" & ColorTranslator.ToOle(Me.ForeColor).ToString & ";"
        MyStr = MyStr & "BorderColor:" & ColorTranslator.ToOle(Me.BorderColor).ToString & ";"
        MyStr = MyStr & "GradientMode:" & Me.GradientMode.ToString & ";"
        Return MyStr
    End Function

    ''' <summary>
    ''' Starts from the node's current style, except the family and size, which fall back to Tahoma
    ''' 8. Returns the input unchanged whatever happens. The fields are written directly, so no
    ''' PropertyChanged is raised.
    ''' </summary>
    Public Function ParseString(ByVal MyString As String) As String
        Dim MyFontFamilyString As String = "Tahoma"
        Dim MyFontSize As Single = 8
        Dim MyFontStyle As FontStyle = Me.Font.Style
        Dim MyGraphicsUnit As GraphicsUnit = Me.Font.Unit
        Dim MyBackColor1 As Color = Me.BackColor1
        Dim MyBackColor2 As Color = Me.BackColor2
        Dim MyBorderColor As Color = Me.BorderColor
        Dim MyForeColor As Color = Me.ForeColor
        Dim MyGradientMode As LinearGradientMode = Me.GradientMode

        ' Splitting on ';' removes every separator, so the Replace(";", "") calls below change
        ' nothing. An empty segment, such as the one after a trailing ';', is skipped.
        Dim MyStrings() As String = MyString.Split(New Char() {";"c})
        If MyStrings Is Nothing Then
            Return (MyString)
        End If
        If MyStrings.Length <= 0 Then
            Return (MyString)
        End If
        Try
            Dim MyFontStyleString, MyGraphicsUnitString, MyLinearGradientMode As String
            Dim i As Integer
            For i = MyStrings.GetLowerBound(0) To MyStrings.GetUpperBound(0)
                If MyStrings(i) <> vbNullString Then
                    ' The first key found anywhere in a segment wins, tested in this fixed order.
                    ' The key text is then removed from the segment.
                    Select Case True
                        Case MyStrings(i).Contains("FontFamily:")
                            MyStrings(i) = MyStrings(i).Replace("FontFamily:", "")
                            MyStrings(i) = MyStrings(i).Replace(";", "")
                            If MyStrings(i) <> vbNullString Then
                                MyFontFamilyString = MyStrings(i)
                            End If
                        Case MyStrings(i).Contains("FontSize:")
                            MyStrings(i) = MyStrings(i).Replace("FontSize:", "")
                            MyStrings(i) = MyStrings(i).Replace(";", "")
                            If MyStrings(i) <> vbNullString Then
                                MyFontSize = CSng(MyStrings(i))
                            End If
                        Case MyStrings(i).Contains("FontStyle:")
                            MyStrings(i) = MyStrings(i).Replace("FontStyle:", "")
                            MyStrings(i) = MyStrings(i).Replace(";", "")
                            If MyStrings(i) <> vbNullString Then
                                ' Only single style names match, case-insensitively. A combination
                                ' such as "Bold, Italic", which Style.ToString writes for combined
                                ' styles, matches none and keeps the current style.
                                MyFontStyleString = MyStrings(i).ToUpper
                                If MyFontStyleString = FontStyle.Bold.ToString.ToUpper Then
                                    MyFontStyle = FontStyle.Bold
                                ElseIf MyFontStyleString = FontStyle.Italic.ToString.ToUpper Then
                                    MyFontStyle = FontStyle.Italic
                                ElseIf MyFontStyleString = FontStyle.Regular.ToString.ToUpper Then
                                    MyFontStyle = FontStyle.Regular
                                ElseIf MyFontStyleString = FontStyle.Strikeout.ToString.ToUpper Then
                                    MyFontStyle = FontStyle.Strikeout
                                ElseIf MyFontStyleString = FontStyle.Underline.ToString.ToUpper Then
                                    MyFontStyle = FontStyle.Underline
                                End If
                            End If
                        Case MyStrings(i).Contains("GraphicsUnit:")
                            MyStrings(i) = MyStrings(i).Replace("GraphicsUnit:", "")
                            MyStrings(i) = MyStrings(i).Replace(";", "")
                            If MyStrings(i) <> vbNullString Then
                                MyGraphicsUnitString = MyStrings(i).ToUpper
                                If MyGraphicsUnitString = GraphicsUnit.Display.ToString.ToUpper Then
                                    MyGraphicsUnit = GraphicsUnit.Display
                                ElseIf MyGraphicsUnitString = GraphicsUnit.Document.ToString.ToUpper Then
                                    MyGraphicsUnit = GraphicsUnit.Document
                                ElseIf MyGraphicsUnitString = GraphicsUnit.Inch.ToString.ToUpper Then
                                    MyGraphicsUnit = GraphicsUnit.Inch
                                ElseIf MyGraphicsUnitString = GraphicsUnit.Millimeter.ToString.ToUpper Then
                                    MyGraphicsUnit = GraphicsUnit.Millimeter
                                ElseIf MyGraphicsUnitString = GraphicsUnit.Pixel.ToString.ToUpper Then
                                    MyGraphicsUnit = GraphicsUnit.Pixel
                                ElseIf MyGraphicsUnitString = GraphicsUnit.Point.ToString.ToUpper Then
                                    MyGraphicsUnit = GraphicsUnit.Point
                                ElseIf MyGraphicsUnitString = GraphicsUnit.World.ToString.ToUpper Then
                                    MyGraphicsUnit = GraphicsUnit.World
                                End If
                            End If
                        Case MyStrings(i).Contains("BackColor1:")
                            MyStrings(i) = MyStrings(i).Replace("BackColor1:", "")
                            MyStrings(i) = MyStrings(i).Replace(";", "")
                            If MyStrings(i) <> vbNullString Then
                                ' "Transparent" is accepted in any case. Anything else must be an
                                ' integer in XmlConvert's culture-independent format, or the
                                ' exception ends the parse.
                                If MyStrings(i).ToUpper = "TRANSPARENT" Then
                                    MyBackColor1 = Color.Transparent
                                Else
                                    MyBackColor1 = ColorTranslator.FromOle(XmlConvert.ToInt32(MyStrings(i)))

                                End If
                            End If
                        Case MyStrings(i).Contains("BackColor2:")
                            MyStrings(i) = MyStrings(i).Replace("BackColor2:", "")
                            MyStrings(i) = MyStrings(i).Replace(";", "")
                            If MyStrings(i) <> vbNullString Then
                                If MyStrings(i).ToUpper = "TRANSPARENT" Then
                                    MyBackColor2 = Color.Transparent
                                Else
                                    MyBackColor2 = ColorTranslator.FromOle(XmlConvert.ToInt32(MyStrings(i)))
                                End If
                            End If
                        Case MyStrings(i).Contains("ForeColor:")
                            MyStrings(i) = MyStrings(i).Replace("ForeColor:", "")
                            MyStrings(i) = MyStrings(i).Replace(";", "")
                            If MyStrings(i) <> vbNullString Then
                                If MyStrings(i).ToUpper = "TRANSPARENT" Then
                                    MyForeColor = Color.Transparent
                                Else
                                    MyForeColor = ColorTranslator.FromOle(XmlConvert.ToInt32(MyStrings(i)))
                                End If
                            End If
                        Case MyStrings(i).Contains("BorderColor:")
                            MyStrings(i) = MyStrings(i).Replace("BorderColor:", "")
                            MyStrings(i) = MyStrings(i).Replace(";", "")
                            If MyStrings(i) <> vbNullString Then
                                If MyStrings(i).ToUpper = "TRANSPARENT" Then
                                    MyBorderColor = Color.Transparent
                                Else
                                    MyBorderColor = ColorTranslator.FromOle(XmlConvert.ToInt32(MyStrings(i)))
                                End If
                            End If
                        Case MyStrings(i).Contains("GradientMode:")
                            MyStrings(i) = MyStrings(i).Replace("GradientMode:", "")
                            MyStrings(i) = MyStrings(i).Replace(";", "")
                            If MyStrings(i) <> vbNullString Then
                                ' An unrecognised mode name leaves the current gradient in place
                                ' rather than failing.
                                MyLinearGradientMode = MyStrings(i).ToUpper
                                If MyLinearGradientMode = LinearGradientMode.BackwardDiagonal.ToString.ToUpper Then
                                    MyGradientMode = LinearGradientMode.BackwardDiagonal
                                ElseIf MyLinearGradientMode = LinearGradientMode.ForwardDiagonal.ToString.ToUpper Then
                                    MyGradientMode = LinearGradientMode.ForwardDiagonal
                                ElseIf MyLinearGradientMode = LinearGradientMode.Horizontal.ToString.ToUpper Then
                                    MyGradientMode = LinearGradientMode.Horizontal
                                ElseIf MyLinearGradientMode = LinearGradientMode.None.ToString.ToUpper Then
                                    MyGradientMode = LinearGradientMode.None
                                ElseIf MyLinearGradientMode = LinearGradientMode.Vertical.ToString.ToUpper Then
                                    MyGradientMode = LinearGradientMode.Vertical
                                End If
                            End If
                    End Select
                End If
            Next
            ' Assignment happens only after every segment has parsed. A bad number or a failing
            ' Font constructor jumps to the Catch, and none of the keys are applied, not even the
            ' valid ones.
            Dim MyFont As New Font(MyFontFamilyString, MyFontSize, MyFontStyle, MyGraphicsUnit)
            mvarFont = MyFont
            mvarBackColour1 = MyBackColor1
            mvarBackColour2 = MyBackColor2
            mvarForeColor = MyForeColor
            mvarBorderColor = MyBorderColor
            mvarGradientMode = MyGradientMode
        Catch ex As Exception

        End Try

        Return MyString
    End Function
#End Region

#Region " Types "

    ''' <summary>
    ''' MyPage is the node whose property changed. MyOldValue depends on the property, as the
    ''' setters show.
    ''' </summary>
    Public Delegate Sub PropChangeHandler(ByVal MyPage As ABCAnalysisNode, ByVal MyProperty As [Property], ByVal MyOldValue As Object)

    ''' <summary>
    ''' Identifies the changed property in PropertyChanged. The setters here raise 0–6 and 9–19;
    ''' ShadowColor1, ShadowColor2 and NodeSubType are never raised by this class.
    ''' </summary>
    Public Enum [Property] As Integer
        Caption = 0
        Value = 1
        Percentage = 2
        BackColor1 = 3
        BackColor2 = 4
        GradientMode = 5
        BorderColor = 6
        ShadowColor1 = 7
        ShadowColor2 = 8
        Font = 9
        ForeColor = 10
        ImageList = 11
        ImageIndex = 12
        Image = 13
        ImagePosition = 14
        Indent = 15
        BoldSelected = 16
        FormattedValue = 17
        FormattedPercentage = 18
        NodeType = 19
        ' The other changes the control redraws for.
        ImageKey = 20
        HorizontalTextAlign = 21
        VerticalTextAlign = 22
        NodeSubType = 23
        Tooltip = 24
        ValueFormat = 25
    End Enum

#End Region

End Class
