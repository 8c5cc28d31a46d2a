' Holds one node's caption, numbers, colours, font and image settings, together with the SuperTree
' and SuperLevel the node belongs to. It raises PropertyChanged when most of these change. Each
' change-tracked setter compares the new value with the stored one, stores it, and passes a
' [Property] member and the earlier value through OnPropertyChanged to the event.
' CalculateHeaderBounds must run with the node's rectangle before ImageBounds and TextBounds hold
' layout; it asks HasImage whether to carve out an image area. BuildString writes the font,
' colours and gradient mode as semicolon-separated key:value pairs, and ParseString reads that
' format back into the fields.
Imports System.ComponentModel

<DesignTimeVisible(False), ToolboxItem(False)> Partial Public Class SuperNode
    Inherits Component

    ''' <summary>
    ''' Designer constructor: it runs the parameterless constructor first, so the defaults and the
    ''' components container exist, and then adds the node to the given container so that disposing
    ''' the container disposes the node. Container must not be Nothing, or Add fails.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' The designer container is disposed only when disposing is True. Any exception from that is
    ''' swallowed, and the Finally block makes sure the base Dispose still runs.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Catch ex As Exception

        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#Region "Events and Delegates ..."
    ''' <summary>
    ''' MyPage is the node that changed and MyProperty names what changed. MyOldValue carries the
    ''' value before the change for every setter except Caption, which passes the new caption
    ''' instead.
    ''' </summary>
    Public Delegate Sub PropChangeHandler(ByVal MyPage As SuperNode, ByVal MyProperty As [Property], ByVal MyOldValue As Object)
    Public Event PropertyChanged As PropChangeHandler
#End Region

#Region "Member Variables ..."
    Protected mvarCaption As String
    Protected mvarValue As Double
    Protected mvarPercentage As Double
    ''' <summary>
    ''' Owning tree and level, set by the two-argument constructor or by the SuperTree and
    ''' SuperLevel properties. Clone gives the copy the same references.
    ''' </summary>
    Protected mvarSuperTree As SuperTree
    Protected mvarSuperLevel As SuperLevel
    ''' <summary>
    ''' Stored only through Bounds; CalculateHeaderBounds lays out from the rectangle passed to it,
    ''' not from this field.
    ''' </summary>
    Protected mvarBounds As Rectangle
    Protected mvarDrawBounds As Rectangle
    ''' <summary>
    ''' Written by CalculateHeaderBounds or copied by Clone; left empty when the node has no image.
    ''' </summary>
    Protected mvarImageBounds As Rectangle
    Protected mvarTextBounds As Rectangle
    Protected mvarBorderColor As Color                 'The node border colour
    Protected mvarBackColour1 As Color                 'Back colour of node
    Protected mvarBackColour2 As Color                 'Back colour of node
    Protected mvarShadowColor1 As Color
    Protected mvarShadowColor2 As Color
    Protected mvarTextColor As Color                    'Text color of node
    Protected mvarGradientMode As SuperLinearGradientMode
    Protected mvarFont As Font
    Protected mvarForeColor As Color                    'Text color of node
    Protected mvarImage As Image
    Protected mvarImageList As ImageList
    Protected mvarTag As Object
    Protected mvarImageIndex As Integer                'The index of the image to use to draw this node. -1 for no image
    Protected mvarImagePosition As ImagePosition      'The position of the image relative to the text
    Protected mvarIndent As Integer                    'The indent (in pixels) to apply to this node's image and text
    Protected mvarSuperNodeType As SuperNodeTypeEnum
    Protected mvarToolTip As String
    Protected mvarCanBeDeleted As Boolean
    Protected mvarBoldSelected As Boolean
    Protected mvarIsVirtual As Boolean         'Whether node is virtual
    Protected mvarIndex As Integer
#End Region

#Region "Constructors, Initializers and Cloners ..."

    ''' <summary>
    ''' A node of no tree yet, with the plain style that ParseString falls back to: Tahoma 8, window
    ''' colours, no gradient and no image. Caption and Font are never Nothing, as their setters
    ''' require.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        mvarCaption = ""
        mvarToolTip = ""
        mvarFont = New Font("Tahoma", 8)
        mvarBackColour1 = SystemColors.Window
        mvarBackColour2 = SystemColors.Window
        mvarGradientMode = SuperLinearGradientMode.None
        mvarImageIndex = -1
    End Sub

    ''' <summary>
    ''' Runs the parameterless constructor for the defaults, then stores tree and level. Neither
    ''' ByRef argument is assigned, so the caller's variables stay unchanged.
    ''' </summary>
    Public Sub New(ByRef MySuperTree As SuperTree, ByRef MySuperLevel As SuperLevel)
        MyClass.New()
        mvarSuperTree = MySuperTree
        mvarSuperLevel = MySuperLevel
    End Sub

    ''' <summary>
    ''' Copies fields directly, so no PropertyChanged fires. Font, Image, ImageList and Tag are
    ''' shared with the original, not duplicated. Value, Percentage, Bounds, DrawBounds, IsVirtual
    ''' and Index are not copied and start at their defaults.
    ''' </summary>
    Public Function Clone() As SuperNode
        Dim NewSuperNode As New SuperNode(mvarSuperTree, mvarSuperLevel)
        NewSuperNode.mvarCaption = mvarCaption
        NewSuperNode.mvarBackColour1 = mvarBackColour1
        NewSuperNode.mvarBackColour2 = mvarBackColour2
        NewSuperNode.mvarBorderColor = mvarBorderColor
        NewSuperNode.mvarTextColor = mvarTextColor
        NewSuperNode.mvarGradientMode = mvarGradientMode
        NewSuperNode.mvarFont = mvarFont
        NewSuperNode.mvarForeColor = mvarForeColor
        NewSuperNode.mvarImage = mvarImage
        NewSuperNode.mvarImageList = mvarImageList
        NewSuperNode.mvarTag = mvarTag
        NewSuperNode.mvarImageIndex = mvarImageIndex
        NewSuperNode.mvarImagePosition = mvarImagePosition
        NewSuperNode.mvarIndent = mvarIndent
        NewSuperNode.mvarImageBounds = mvarImageBounds
        NewSuperNode.mvarTextBounds = mvarTextBounds
        NewSuperNode.mvarSuperNodeType = mvarSuperNodeType
        NewSuperNode.mvarToolTip = mvarToolTip
        NewSuperNode.mvarCanBeDeleted = mvarCanBeDeleted
        NewSuperNode.mvarBoldSelected = mvarBoldSelected
        Return NewSuperNode
    End Function

#End Region

#Region "Properties ..."
    ''' <summary>
    ''' Bounds and DrawBounds only store the rectangle; neither raises PropertyChanged.
    ''' </summary>
    <Browsable(False)> Public Property Bounds() As Rectangle
        Get
            Return mvarBounds
        End Get
        Set(ByVal value As Rectangle)
            If Not mvarBounds.Equals(value) Then
                mvarBounds = value
            End If
        End Set
    End Property

    <Browsable(False)> Public Property DrawBounds() As Rectangle
        Get
            Return mvarDrawBounds
        End Get
        Set(ByVal value As Rectangle)
            If Not mvarDrawBounds.Equals(value) Then
                mvarDrawBounds = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' CanBeDeleted, ToolTip, Tag, IsVirtual, Index, SuperTree and SuperLevel are plain stores that
    ''' raise no event.
    ''' </summary>
    Public Property CanBeDeleted() As Boolean
        Get
            Return mvarCanBeDeleted
        End Get
        Set(ByVal value As Boolean)
            mvarCanBeDeleted = value
        End Set
    End Property

    Public Property ToolTip() As String
        Get
            Return mvarToolTip
        End Get
        Set(ByVal value As String)
            mvarToolTip = value
        End Set
    End Property

    Public Property Caption() As String
        Get
            Return mvarCaption
        End Get
        Set(ByVal value As String)
            ' mvarCaption must not be Nothing for this comparison to run; the constructors set it
            ' to an empty string.
            If Not mvarCaption.Equals(value) Then
                mvarCaption = value
                ' Unlike the other setters, this passes the new caption, not the old one, as
                ' MyOldValue.
                OnPropertyChanged([Property].Caption, value)
            End If
        End Set
    End Property

    Public Property Value() As Double
        Get
            Return mvarValue
        End Get
        Set(ByVal value As Double)
            ' Double.Equals treats NaN as equal to NaN and 0.0 as equal to -0.0, so setting either
            ' pair a second time raises no event.
            If Not mvarValue.Equals(value) Then
                ' Boxed before the field is overwritten, so handlers receive the previous number.
                Dim OldValue As Object = mvarValue
                mvarValue = value
                OnPropertyChanged([Property].Value, OldValue)
            End If
        End Set
    End Property

    Public Property Percentage() As Double
        Get
            Return mvarPercentage
        End Get
        Set(ByVal value As Double)
            If Not mvarPercentage.Equals(value) Then
                Dim OldValue As Object = mvarPercentage
                mvarPercentage = value
                OnPropertyChanged([Property].Percentage, OldValue)
            End If
        End Set
    End Property

    Public Property BackColor1() As Color
        Get
            Return mvarBackColour1
        End Get
        Set(ByVal value As Color)
            ' Color.Equals compares the known-colour identity and name as well as the ARGB value.
            ' Replacing SystemColors.Window with an ARGB colour of the same shade still counts as
            ' a change.
            If Not mvarBackColour1.Equals(value) Then
                Dim OldValue As Object = mvarBackColour1
                mvarBackColour1 = value
                OnPropertyChanged([Property].BackColor1, OldValue)
            End If
        End Set
    End Property
    Public Property BackColor2() As Color
        Get
            Return mvarBackColour2
        End Get
        Set(ByVal value As Color)
            If Not mvarBackColour2.Equals(value) Then
                Dim OldValue As Object = mvarBackColour2
                mvarBackColour2 = value
                OnPropertyChanged([Property].BackColor2, OldValue)
            End If
        End Set
    End Property

    Public Property GradientMode() As SuperLinearGradientMode
        Get
            Return mvarGradientMode
        End Get
        Set(ByVal value As SuperLinearGradientMode)
            If Not mvarGradientMode = value Then
                Dim OldValue As Object = mvarGradientMode
                mvarGradientMode = value
                OnPropertyChanged([Property].GradientMode, OldValue)
            End If
        End Set
    End Property
    Public Property BorderColor() As Color
        Get
            Return mvarBorderColor
        End Get
        Set(ByVal value As Color)
            If Not mvarBorderColor.Equals(value) Then
                Dim OldValue As Object = mvarBorderColor
                mvarBorderColor = value
                OnPropertyChanged([Property].BorderColor, OldValue)
            End If
        End Set
    End Property

    Public Property Font() As Font
        Get
            Return mvarFont
        End Get
        Set(ByVal value As Font)
            ' Font.Equals compares family, size, style and unit. An equal but distinct Font object
            ' is therefore not stored and raises no event.
            If Not mvarFont.Equals(value) Then
                Dim OldValue As Object = mvarFont
                mvarFont = value
                OnPropertyChanged([Property].Font, OldValue)
            End If
        End Set
    End Property
    Public Property ForeColor() As Color
        Get
            Return mvarForeColor
        End Get
        Set(ByVal Value As Color)
            If Not mvarForeColor.Equals(Value) Then
                Dim OldValue As Object = mvarForeColor
                mvarForeColor = Value
                OnPropertyChanged([Property].ForeColor, OldValue)
            End If
        End Set
    End Property

    Public Property ImageList() As ImageList
        Get
            Return mvarImageList
        End Get
        Set(ByVal value As ImageList)
            ' Nothing is ignored, so the list cannot be cleared here. Any other value raises the
            ' event, even when it is the list already held.
            If Not value Is Nothing Then
                Dim OldValue As Object = mvarImageList
                mvarImageList = value
                OnPropertyChanged([Property].ImageList, OldValue)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The designer shows the index through ImageIndexConverter and SuperNodeIconEditor, and treats
    ''' -1 as the default.
    ''' </summary>
    <DefaultValue(GetType(Integer), "-1"), TypeConverterAttribute(GetType(System.Windows.Forms.ImageIndexConverter)), Editor(GetType(SuperNodeIconEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property ImageIndex() As Integer
        Get
            Return mvarImageIndex
        End Get
        Set(ByVal value As Integer)
            ' HasImage treats any index of -1 or below as no image from the list.
            If Not mvarImageIndex = value Then
                Dim OldValue As Integer = mvarImageIndex
                mvarImageIndex = value
                OnPropertyChanged([Property].ImageIndex, OldValue)
            End If
        End Set
    End Property

    Public Property Image() As Image
        Get
            Return mvarImage
        End Get
        Set(ByVal value As Image)
            ' There is no comparison here, so every set raises the event, including setting the
            ' same image or Nothing.
            Dim OldValue As Image = mvarImage
            mvarImage = value
            OnPropertyChanged([Property].Image, OldValue)
        End Set
    End Property

    Public Property Tag() As Object
        Get
            Return mvarTag
        End Get
        Set(ByVal value As Object)
            mvarTag = value
        End Set
    End Property

    Public Property ImagePosition() As ImagePosition
        Get
            Return mvarImagePosition
        End Get
        Set(ByVal value As ImagePosition)
            If Not mvarImagePosition = value Then
                ' The old value is boxed as an Integer, not as an ImagePosition, so handlers
                ' comparing it with ImagePosition members must convert it.
                Dim OldValue As Integer = mvarImagePosition
                mvarImagePosition = value
                OnPropertyChanged([Property].ImagePosition, OldValue)
            End If
        End Set
    End Property

    Public Property Indent() As Integer
        Get
            Return mvarIndent
        End Get
        Set(ByVal value As Integer)
            If Not mvarIndent = value Then
                Dim OldValue As Integer = mvarIndent
                mvarIndent = value
                OnPropertyChanged([Property].Indent, OldValue)
            End If
        End Set
    End Property

    Public Property BoldSelected() As Boolean
        Get
            Return mvarBoldSelected
        End Get
        Set(ByVal value As Boolean)
            If Not mvarBoldSelected = value Then
                Dim OldValue As Boolean = mvarBoldSelected
                mvarBoldSelected = value
                OnPropertyChanged([Property].BoldSelected, OldValue)
            End If
        End Set
    End Property

    Public Property SuperNodeType() As SuperNodeTypeEnum
        Get
            Return mvarSuperNodeType
        End Get
        Set(ByVal value As SuperNodeTypeEnum)
            ' A type change raises no event; [Property] has no member for it.
            If mvarSuperNodeType <> value Then
                mvarSuperNodeType = value
            End If
        End Set
    End Property

    Public Property IsVirtual() As Boolean
        Get
            Return mvarIsVirtual
        End Get
        Set(ByVal Value As Boolean)
            mvarIsVirtual = Value
        End Set
    End Property

    Public Property Index() As Integer
        Get
            Return mvarIndex
        End Get
        Set(ByVal Value As Integer)
            mvarIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' Overridable so that a derived node can react to changes. An override that does not call this
    ''' base version stops PropertyChanged from being raised.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal MyProperty As [Property], ByVal MyOldValue As Object)
        RaiseEvent PropertyChanged(Me, MyProperty, MyOldValue)
    End Sub

    <Browsable(False)> Public Property SuperTree() As SuperTree
        Get
            Return mvarSuperTree
        End Get
        Set(ByVal value As SuperTree)
            mvarSuperTree = value
        End Set
    End Property
    <Browsable(False)> Public Property SuperLevel() As SuperLevel
        Get
            Return mvarSuperLevel
        End Get
        Set(ByVal value As SuperLevel)
            mvarSuperLevel = value
        End Set
    End Property

    Friend ReadOnly Property ImageBounds() As Rectangle
        Get
            Return mvarImageBounds
        End Get
    End Property
    Friend ReadOnly Property TextBounds() As Rectangle
        Get
            Return mvarTextBounds
        End Get
    End Property

    ''' <summary>
    ''' A directly set Image wins regardless of the list. Otherwise the node needs a non-empty
    ''' ImageList and an index of 0 or more. The index is not compared with Count, so a list of 3
    ''' images with ImageIndex 5 still returns True.
    ''' </summary>
    Friend Overridable Function HasImage() As Boolean
        If Not Image Is Nothing Then Return True
        If ImageList Is Nothing Then Return False
        If ImageList.Images Is Nothing Then Return False
        If ImageList.Images.Count <= 0 Then Return False
        If ImageIndex <= -1 Then Return False
        If ImageIndex >= 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Splits the node's bound, after the indent, into the image and text areas. The image keeps
    ''' a 2-pixel gap on each side and lies at the side ImagePosition names; the text takes the
    ''' rest, or the whole area when there is no image.
    ''' </summary>
    Friend Sub CalculateHeaderBounds(ByVal MyNodeBound As Rectangle)
        ' The indent shifts the area right and narrows it, and Math.Max keeps the width at zero or
        ' more when the indent exceeds it. Example: bound (10,0,100,20) with indent 16 gives an
        ' area of (26,0,84,20).
        Dim myArea As Rectangle = New Rectangle(MyNodeBound.X + mvarIndent, MyNodeBound.Y, Math.Max(0, MyNodeBound.Width - mvarIndent), MyNodeBound.Height)
        mvarImageBounds = Rectangle.Empty
        mvarTextBounds = myArea
        If Not HasImage() Then Exit Sub

        ' Starts from the list's image size and uses the direct Image's own size when one is set.
        Dim myImageSize As Size = ImageList.ImageSize
        If Not Image Is Nothing Then myImageSize = Image.Size
        ' Each dimension is capped at the area minus the 4 pixels of gaps. Example: a 16x16 image
        ' in an 84x20 area stays 16x16; in a 10x20 area its width becomes 6.
        Dim myWidth As Integer = Math.Min(myImageSize.Width, Math.Max(0, myArea.Width - 4))
        Dim myHeight As Integer = Math.Min(myImageSize.Height, Math.Max(0, myArea.Height - 4))
        Select Case mvarImagePosition
            Case ImagePosition.Top
                ' With area (26,0,84,20) and height 16, the image is (26,2,84,16) and the text is
                ' (26,20,84,0), so the text can end up with zero height.
                mvarImageBounds = New Rectangle(myArea.X, myArea.Y + 2, myArea.Width, myHeight)
                mvarTextBounds = New Rectangle(myArea.X, myArea.Y + myHeight + 4, myArea.Width, myArea.Height - myHeight - 4)
            Case ImagePosition.Bottom
                ' The image ends 2 pixels above the area's bottom, and the text keeps the top part
                ' minus the image and both gaps.
                mvarImageBounds = New Rectangle(myArea.X, myArea.Bottom - myHeight - 2, myArea.Width, myHeight)
                mvarTextBounds = New Rectangle(myArea.X, myArea.Y, myArea.Width, myArea.Height - myHeight - 4)
            Case ImagePosition.Right, ImagePosition.MiddleRight
                ' Right and MiddleRight lay out the same way: the image is full height, 2 pixels
                ' in from the right edge, and the text is narrowed by the image width plus 4.
                mvarImageBounds = New Rectangle(myArea.Right - myWidth - 2, myArea.Y, myWidth, myArea.Height)
                mvarTextBounds = New Rectangle(myArea.X, myArea.Y, myArea.Width - myWidth - 4, myArea.Height)
            ' Left and every other position value land here. With area (26,0,84,20) and width 16,
            ' the image is (28,0,16,20) and the text is (46,0,64,20), leaving 2 pixels after the
            ' image.
            Case Else
                mvarImageBounds = New Rectangle(myArea.X + 2, myArea.Y, myWidth, myArea.Height)
                mvarTextBounds = New Rectangle(myArea.X + myWidth + 4, myArea.Y, myArea.Width - myWidth - 4, myArea.Height)
        End Select
    End Sub

#End Region

#Region "String Append and Parse ..."

    ''' <summary>
    ''' A default node yields text that begins
    ''' "FontFamily:Tahoma;FontSize:8;FontStyle:Regular;GraphicsUnit:Point;". ColorTranslator.ToOle
    ''' keeps no alpha, so a translucent colour reads back opaque. A combined style such as "Bold,
    ''' Italic" is written as it is, but ParseString matches only single style names. Caption, image
    ''' and layout settings are not included.
    ''' </summary>
    Public Function BuildString() As String
        Dim BuildStr As String = ""
        BuildStr &= "FontFamily:" & Font.FontFamily.Name & ";"
        BuildStr &= "FontSize:" & Font.Size.ToString & ";"
        BuildStr &= "FontStyle:" & Font.Style.ToString & ";"
        BuildStr &= "GraphicsUnit:" & Font.Unit.ToString & ";"
        BuildStr &= "BackColor1:" & Drawing.ColorTranslator.ToOle(BackColor1).ToString & ";"
        BuildStr &= "BackColor2:" & Drawing.ColorTranslator.ToOle(BackColor2).ToString & ";"
        BuildStr &= "ForeColor:" & Drawing.ColorTranslator.ToOle(ForeColor).ToString & ";"
        BuildStr &= "BorderColor:" & Drawing.ColorTranslator.ToOle(BorderColor).ToString & ";"
        BuildStr &= "GradientMode:" & GradientMode.ToString & ";"
        Return BuildStr
    End Function

    ''' <summary>
    ''' Splits on ";" and sends each non-empty piece to the first Case whose key it contains. Values
    ''' are collected in locals, and the node's fields change only once the loop has finished.
    ''' </summary>
    Public Function ParseString(ByVal MyString As String) As String
        ' MyString must not be Nothing; Split runs outside the Try, so the error reaches the
        ' caller.
        Dim ResultString() As String = MyString.Split(";"c)
        Dim StrVal As String
        'Defaults:
        Dim FontFamily As String = "Tahoma"
        Dim FontSize As Integer = 8
        Dim FontStyle As System.Drawing.FontStyle = Font.Style
        Dim MyGraphicsUnit As GraphicsUnit = Font.Unit
        Dim MyBackColor1 As Color = BackColor1
        Dim MyBackColor2 As Color = BackColor2
        Dim MyBorderColor As Color = BorderColor
        Dim MyForeColor As Color = ForeColor
        Dim MyGradientMode As SuperLinearGradientMode = GradientMode

        If ResultString Is Nothing Then Return MyString
        If ResultString.Length <= 0 Then Return MyString

        Try

            For Counter As Integer = ResultString.GetLowerBound(0) To ResultString.GetUpperBound(0)
                If ResultString(Counter) <> "" Then
                    Select Case True

#Region "Font special conditions ..."
                        Case ResultString(Counter).Contains("FontFamily:")
                            ResultString(Counter) = ResultString(Counter).Replace("FontFamily:", "")
                            ResultString(Counter) = ResultString(Counter).Replace(";", "")
                            If ResultString(Counter) <> "" Then
                                FontFamily = ResultString(Counter)
                            End If

                        Case ResultString(Counter).Contains("FontSize:")
                            ResultString(Counter) = ResultString(Counter).Replace("FontSize:", "")
                            ResultString(Counter) = ResultString(Counter).Replace(";", "")
                            If ResultString(Counter) <> "" Then
                                ' CInt rounds to a whole number: 8.25 becomes 8, and 8.5 also
                                ' becomes 8 under banker's rounding. BuildString writes the size
                                ' in the writer's culture (8,25 or 8.25): either separator is the
                                ' decimal point, whatever the reader's culture.
                                FontSize = CInt(Double.Parse(ResultString(Counter).Replace(","c, "."c), Globalization.CultureInfo.InvariantCulture))
                            End If

                        ' Matched case-insensitively against single style names only. Any other
                        ' text, including a combined style, keeps the current font's style.
                        Case ResultString(Counter).Contains("FontStyle:")
                            ResultString(Counter) = ResultString(Counter).Replace("FontStyle:", "")
                            ResultString(Counter) = ResultString(Counter).Replace(";", "")
                            If ResultString(Counter) <> "" Then
                                StrVal = ResultString(Counter).ToUpper
                                If StrVal = System.Drawing.FontStyle.Bold.ToString.ToUpper Then
                                    FontStyle = System.Drawing.FontStyle.Bold
                                ElseIf StrVal = System.Drawing.FontStyle.Italic.ToString.ToUpper Then
                                    FontStyle = System.Drawing.FontStyle.Italic
                                ElseIf StrVal = System.Drawing.FontStyle.Regular.ToString.ToUpper Then
                                    FontStyle = System.Drawing.FontStyle.Regular
                                ElseIf StrVal = System.Drawing.FontStyle.Strikeout.ToString.ToUpper Then
                                    FontStyle = System.Drawing.FontStyle.Strikeout
                                ElseIf StrVal = System.Drawing.FontStyle.Underline.ToString.ToUpper Then
                                    FontStyle = System.Drawing.FontStyle.Underline
                                End If
                            End If

                        ' Matched case-insensitively; an unrecognised unit name keeps the current
                        ' font's unit.
                        Case ResultString(Counter).Contains("GraphicsUnit:")
                            ResultString(Counter) = ResultString(Counter).Replace("GraphicsUnit:", "")
                            ResultString(Counter) = ResultString(Counter).Replace(";", "")
                            If ResultString(Counter) <> "" Then
                                StrVal = ResultString(Counter).ToUpper
                                If StrVal = System.Drawing.GraphicsUnit.Display.ToString.ToUpper Then
                                    MyGraphicsUnit = System.Drawing.GraphicsUnit.Display
                                ElseIf StrVal = System.Drawing.GraphicsUnit.Document.ToString.ToUpper Then
                                    MyGraphicsUnit = System.Drawing.GraphicsUnit.Document
                                ElseIf StrVal = System.Drawing.GraphicsUnit.Inch.ToString.ToUpper Then
                                    MyGraphicsUnit = System.Drawing.GraphicsUnit.Inch
                                ElseIf StrVal = System.Drawing.GraphicsUnit.Millimeter.ToString.ToUpper Then
                                    MyGraphicsUnit = System.Drawing.GraphicsUnit.Millimeter
                                ElseIf StrVal = System.Drawing.GraphicsUnit.Pixel.ToString.ToUpper Then
                                    MyGraphicsUnit = System.Drawing.GraphicsUnit.Pixel
                                ElseIf StrVal = System.Drawing.GraphicsUnit.Point.ToString.ToUpper Then
                                    MyGraphicsUnit = System.Drawing.GraphicsUnit.Point
                                ElseIf StrVal = System.Drawing.GraphicsUnit.World.ToString.ToUpper Then
                                    MyGraphicsUnit = System.Drawing.GraphicsUnit.World
                                End If
                            End If
#End Region

#Region "Color ..."
                        Case ResultString(Counter).Contains("BackColor1:")
                            ResultString(Counter) = ResultString(Counter).Replace("BackColor1:", "")
                            ResultString(Counter) = ResultString(Counter).Replace(";", "")
                            If ResultString(Counter) <> "" Then
                                ' XmlConvert.ToInt32 accepts only a plain invariant integer, and
                                ' any other text throws and abandons the whole parse. Example:
                                ' "BackColor1:255" gives an OLE value with red in its low byte,
                                ' which is pure red.
                                MyBackColor1 = Drawing.ColorTranslator.FromOle(Xml.XmlConvert.ToInt32(ResultString(Counter)))
                            End If

                        Case ResultString(Counter).Contains("BackColor2:")
                            ResultString(Counter) = ResultString(Counter).Replace("BackColor2:", "")
                            ResultString(Counter) = ResultString(Counter).Replace(";", "")
                            If ResultString(Counter) <> "" Then
                                MyBackColor2 = Drawing.ColorTranslator.FromOle(Xml.XmlConvert.ToInt32(ResultString(Counter)))
                            End If

                        Case ResultString(Counter).Contains("ForeColor:")
                            ResultString(Counter) = ResultString(Counter).Replace("ForeColor:", "")
                            ResultString(Counter) = ResultString(Counter).Replace(";", "")
                            If ResultString(Counter) <> "" Then
                                MyForeColor = Drawing.ColorTranslator.FromOle(Xml.XmlConvert.ToInt32(ResultString(Counter)))
                            End If

                        Case ResultString(Counter).Contains("BorderColor:")
                            ResultString(Counter) = ResultString(Counter).Replace("BorderColor:", "")
                            ResultString(Counter) = ResultString(Counter).Replace(";", "")
                            If ResultString(Counter) <> "" Then
                                MyBorderColor = Drawing.ColorTranslator.FromOle(Xml.XmlConvert.ToInt32(ResultString(Counter)))
                            End If
                        ' Matched case-insensitively; an unknown name keeps the current gradient
                        ' mode.
                        Case ResultString(Counter).Contains("GradientMode:")
                            ResultString(Counter) = ResultString(Counter).Replace("GradientMode:", "")
                            ResultString(Counter) = ResultString(Counter).Replace(";", "")
                            If ResultString(Counter) <> "" Then
                                StrVal = ResultString(Counter).ToUpper
                                If StrVal = SuperLinearGradientMode.BackwardDiagonal.ToString.ToUpper Then
                                    MyGradientMode = SuperLinearGradientMode.BackwardDiagonal
                                ElseIf StrVal = SuperLinearGradientMode.ForwardDiagonal.ToString.ToUpper Then
                                    MyGradientMode = SuperLinearGradientMode.ForwardDiagonal
                                ElseIf StrVal = SuperLinearGradientMode.Horizontal.ToString.ToUpper Then
                                    MyGradientMode = SuperLinearGradientMode.Horizontal
                                ElseIf StrVal = SuperLinearGradientMode.None.ToString.ToUpper Then
                                    MyGradientMode = SuperLinearGradientMode.None
                                ElseIf StrVal = SuperLinearGradientMode.Vertical.ToString.ToUpper Then
                                    MyGradientMode = SuperLinearGradientMode.Vertical
                                ElseIf StrVal = SuperLinearGradientMode.ToCenter.ToString.ToUpper Then
                                    MyGradientMode = SuperLinearGradientMode.ToCenter
                                End If
                            End If
#End Region
                    End Select
                End If
            Next Counter


            ' The fields are written directly, so no PropertyChanged fires. An exception anywhere
            ' before this point leaves the font, colours and gradient exactly as they were.
            Dim MyFont As New Font(FontFamily, FontSize, FontStyle, MyGraphicsUnit)
            mvarFont = MyFont
            mvarBackColour1 = MyBackColor1
            mvarBackColour2 = MyBackColor2
            mvarForeColor = MyForeColor
            mvarBorderColor = MyBorderColor
            mvarGradientMode = MyGradientMode

        Catch err As Exception

        End Try

        ' The input is returned unchanged whether or not anything was applied, so callers cannot
        ' learn from it whether the parse succeeded.
        Return MyString

    End Function
#End Region

#Region "Enumerations ..."
    ''' <summary>
    ''' Names the changed property in PropertyChanged. No setter in this class raises ShadowColor1,
    ''' ShadowColor2, Tag, Navigate, TextBounds, FromPath, ImageBounds, HeaderBounds, Bounds or
    ''' HeaderLevels.
    ''' </summary>
    Public Enum [Property]
        Caption
        Value
        Percentage
        BackColor1
        BackColor2
        GradientMode
        BorderColor
        ShadowColor1
        ShadowColor2
        Font
        ForeColor
        ImageList
        ImageIndex
        Image
        ImagePosition
        Indent
        BoldSelected
        Tag
        Navigate
        TextBounds
        FromPath
        ImageBounds
        HeaderBounds
        Bounds
        HeaderLevels
    End Enum
#End Region

End Class
