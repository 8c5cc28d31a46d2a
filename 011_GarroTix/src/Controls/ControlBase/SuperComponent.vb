' Holds the appearance state of a design-time component: background colours and gradient, border,
' corner curvature, font, text and image. Nearly every property setter stores the new value and
' then calls the overridable OnPropertyChanged with a PropertyEnum code and the old value. The
' base class ignores that call, and its drawing hooks are empty, so derived classes supply the
' painting. DefineHeaderFont links the font height to the vertical image gaps, and GetTextHeight
' adds those gaps up. Because of that link, constructors must set the image size before they apply
' a font.
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports GarroTix.Controls
Imports System.Windows.Forms
Imports System.ComponentModel

Namespace Controls.ControlBase

    <DesignTimeVisible(False), ToolboxItem(False)> Public Class SuperComponent

        Inherits Component

        Protected Const DEFAULT_DISPLAY_TEXT As String = "SuperComponent"
        Protected Const DEFAULT_DISPLAY_TEXT_LENGTH As Integer = 4096

#Region " Property Enumeration "

        ''' <summary>
        ''' Codes passed as Integer to OnPropertyChanged to say which property changed. Members
        ''' without an explicit value count on from the previous one, so BackColor1 to CurveMode are
        ''' 0 to 7, Font to Text are 11 to 13, and ImageList to Image are 21 to 23.
        ''' </summary>
        Public Enum PropertyEnum As Integer
            BackColor1
            BackColor2
            GradientMode
            BorderStyle
            BorderColor
            BorderWidth
            Curvature
            CurveMode
            Font = 11
            ForeColor
            Text
            ImageList = 21
            ImageIndex
            Image
        End Enum

#End Region

#Region " Declarations "

#Region " Special Declarations to allow Component to be used in a Designer "

#End Region

#Region " Regular Declarations "

#Region " Colors "

        ''' <summary>
        ''' Start and end colours of the background; a derived painter can blend them using
        ''' mvarGradientMode.
        ''' </summary>
        Protected mvarBackColour1 As Color = SystemColors.Control
        Protected mvarBackColour2 As Color = SystemColors.Control

        Protected mvarGradientMode As LinearGradientMode = LinearGradientMode.None

        Protected mvarBorderStyle As BorderStyle = BorderStyle.None
        Protected mvarBorderColour As Color = SystemColors.WindowFrame
        Protected mvarBorderWidth As Integer = 1

        ''' <summary>
        ''' Corner radius for rounded drawing, with 0 meaning square corners; mvarCurveMode chooses
        ''' which corners it applies to.
        ''' </summary>
        Protected mvarCurvature As Integer = 0
        Protected mvarCurveMode As CornerCurveMode = CornerCurveMode.All

#End Region

#Region " Font Styles "

        Protected mvarFont As Font
        Protected mvarForeColor As Color

        Protected mvarText As String

#End Region

        Protected mvarImage As Image
        Protected mvarImageList As ImageList
        Protected mvarTag As Object
        Protected mvarImageIndex As Integer

        ''' <summary>
        ''' Pixel height of the current font, set only by DefineHeaderFont and compared there
        ''' against mvarImageHeight.
        ''' </summary>
        Protected mvarTextHeight As Integer
        Protected mvarImageHeight As Integer
        Protected mvarImageWidth As Integer
        ''' <summary>
        ''' Padding in pixels around the image. The constructors set all four to 2, and
        ''' DefineHeaderFont then overwrites the top and bottom values, so only left and right keep
        ''' 2.
        ''' </summary>
        Protected mvarImageGapTopExtra As Integer
        Protected mvarImageGapBottomExtra As Integer
        Protected mvarImageGapLeftExtra As Integer
        Protected mvarImageGapRightExtra As Integer

#End Region

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Designer path: builds the object through the parameterless constructor, then registers
        ''' it with the container so that it is disposed along with the form.
        ''' </summary>
        Sub New(ByVal Container As IContainer)
            MyClass.New()

            'Required for Windows.Forms Class Composition Designer support
            Container.Add(Me)
        End Sub

        Sub New()
            MyBase.New()

            'This call is required by the Component Designer.
            InitializeComponent()

            'Add any initialization after the InitComponent() call
            mvarImageIndex = -1
            ' The image size has to be set before DefineHeaderFont runs at the end, because that
            ' method compares the text height with mvarImageHeight.
            mvarImageHeight = 16
            mvarImageWidth = 16
            mvarImageGapLeftExtra = 2
            mvarImageGapRightExtra = 2
            mvarImageGapTopExtra = 2
            mvarImageGapBottomExtra = 2

            mvarText = DEFAULT_DISPLAY_TEXT
            mvarForeColor = SystemColors.ControlText
            mvarImage = Nothing
            mvarImageList = Nothing
            mvarTag = Nothing

            ' Default header font of 8-point Tahoma. DefineHeaderFont stores it and recalculates
            ' the top and bottom image gaps.
            Dim l_Font As Font = New Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point)
            DefineHeaderFont(l_Font)
        End Sub

        ''' <summary>
        ''' Same setup as the parameterless constructor, but with caller-supplied text and font.
        ''' MyFont must not be Nothing, because DefineHeaderFont reads its Height.
        ''' </summary>
        Sub New(ByVal MyText As String, ByVal MyFont As Font)
            'This call is required by the Component Designer.
            InitializeComponent()

            'Add any initialization after the InitComponent() call
            mvarImageIndex = -1
            mvarImageHeight = 16
            mvarImageWidth = 16
            mvarImageGapLeftExtra = 2
            mvarImageGapRightExtra = 2
            mvarImageGapTopExtra = 2
            mvarImageGapBottomExtra = 2

            mvarText = MyText
            mvarForeColor = SystemColors.ControlText
            mvarImage = Nothing
            mvarImageList = Nothing
            mvarTag = Nothing

            DefineHeaderFont(MyFont)
        End Sub

        ''' <summary>
        ''' Like the text-and-font constructor, and also stores an explicit image, which HasImage
        ''' then prefers over any image list entry.
        ''' </summary>
        Sub New(ByVal MyText As String, ByVal MyFont As Font, ByVal MyImage As Image)
            'This call is required by the Component Designer.
            InitializeComponent()

            'Add any initialization after the InitComponent() call
            mvarImageIndex = -1
            mvarImageHeight = 16
            mvarImageWidth = 16
            mvarImageGapLeftExtra = 2
            mvarImageGapRightExtra = 2
            mvarImageGapTopExtra = 2
            mvarImageGapBottomExtra = 2

            mvarText = MyText
            mvarForeColor = SystemColors.ControlText
            mvarImage = MyImage
            mvarImageList = Nothing
            mvarTag = Nothing

            DefineHeaderFont(MyFont)
        End Sub

        'Component overrides dispose to clean up the component list.
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Any exception from disposing the designer container is swallowed, and the Finally
            ' block still runs the base Dispose.
            Try
                If disposing Then
                    If Not (components Is Nothing) Then
                        components.Dispose()
                    End If
                End If
            Catch e As Exception
                'Ignore any exception errors
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

#End Region

#Region " Component Designer generated code "

        'Required by the Component Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Component Designer
        'It can be modified using the Component Designer. Do not modify it
        'using the Code Editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            components = New System.ComponentModel.Container()
        End Sub

#End Region

#Region " Functional Procedures "

        ''' <summary>
        ''' Stores the font and centres the image vertically against the text height. When the image
        ''' is at least as tall as the text, both gaps are 0. Otherwise the difference is split, and
        ''' CInt rounds half to even. For a text height of 21 and an image height of 16, the extra
        ''' is 5, CInt(2.5) gives 2 at the top and 3 at the bottom. For an extra of 7, CInt(3.5)
        ''' gives 4 at the top and 3 at the bottom.
        ''' </summary>
        Protected Overridable Sub DefineHeaderFont(ByVal MyHeaderFont As Font)
            mvarFont = MyHeaderFont
            mvarTextHeight = MyHeaderFont.Height

            If mvarImageHeight >= mvarTextHeight Then
                mvarImageGapTopExtra = 0
                mvarImageGapBottomExtra = 0
            Else
                Dim Extra As Integer = mvarTextHeight - mvarImageHeight
                mvarImageGapTopExtra = CInt(Extra / 2)
                mvarImageGapBottomExtra = Extra - mvarImageGapTopExtra
            End If
        End Sub

        ''' <summary>
        ''' Floors a Double by formatting it as text and parsing that text as a Decimal. Both steps
        ''' use the current culture, so they agree with each other. For example, 2.7 gives 2 and
        ''' -2.5 gives -3. NaN or infinity cannot be parsed as a Decimal, so Parse throws, and a
        ''' result outside the Integer range makes ToInt32 throw OverflowException.
        ''' </summary>
        Protected Overridable Function DoubleToInt(ByVal value As Double) As Integer
            Return Decimal.ToInt32(Decimal.Floor(Decimal.Parse(value.ToString, System.Globalization.NumberStyles.Float)))
        End Function

        ''' <summary>
        ''' Draws a sunken edge two pixels thick: dark lines on the top and left, light lines on the
        ''' bottom and right. The right and bottom lines use Right - 1 and Bottom - 1 as
        ''' coordinates.
        ''' </summary>
        Protected Overridable Sub DrawBorder3D(ByVal MyGraphics As Graphics, ByVal MyRectangle As Rectangle)
            'Here we draw a 3D border. Note that the unit capable of drawing it is the MyGraphics drawing surface

            MyGraphics.SmoothingMode = SmoothingMode.Default

            'Draw the outside border
            MyGraphics.DrawLine(SystemPens.ControlDark, MyRectangle.X, MyRectangle.Y, MyRectangle.Right - 1, MyRectangle.Y)
            ' Rectangle.Right and Rectangle.Bottom are one pixel past the last column and row, so
            ' the outer ring sits at Right - 1 and Bottom - 1 and the inner ring sits one pixel
            ' further in.
            MyGraphics.DrawLine(SystemPens.ControlDark, MyRectangle.X, MyRectangle.Y, MyRectangle.X, MyRectangle.Bottom - 1)

            '2nd border
            MyGraphics.DrawLine(SystemPens.ControlDarkDark, MyRectangle.X + 1, MyRectangle.Y + 1, MyRectangle.Right - 1, MyRectangle.Y + 1)
            MyGraphics.DrawLine(SystemPens.ControlDarkDark, MyRectangle.X + 1, MyRectangle.Y + 1, MyRectangle.X + 1, MyRectangle.Bottom - 1)

            '3rd border
            MyGraphics.DrawLine(SystemPens.ControlLight, MyRectangle.X + 1, MyRectangle.Bottom - 2, MyRectangle.Right - 2, MyRectangle.Bottom - 2)
            MyGraphics.DrawLine(SystemPens.ControlLight, MyRectangle.Right - 2, MyRectangle.Y + 1, MyRectangle.Right - 2, MyRectangle.Bottom - 2)

            'ditto
            MyGraphics.DrawLine(SystemPens.ControlLightLight, MyRectangle.X, MyRectangle.Bottom - 1, MyRectangle.Right - 1, MyRectangle.Bottom - 1)
            MyGraphics.DrawLine(SystemPens.ControlLightLight, MyRectangle.Right - 1, MyRectangle.Y, MyRectangle.Right - 1, MyRectangle.Bottom - 1)
        End Sub

        ''' <summary>
        ''' Paint hook that does nothing in the base class; derived components override it to draw
        ''' themselves.
        ''' </summary>
        Public Overridable Sub InvokePaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        End Sub

        ''' <summary>
        ''' The base returns Nothing, so any caller that clips or fills with the path must allow for
        ''' having no shape.
        ''' </summary>
        Protected Overridable Function GetGraphicsPath() As GraphicsPath
            Return Nothing
        End Function

        ''' <summary>
        ''' Empty drawing hooks. Overrides decide where the image and text go, using the fields
        ''' above.
        ''' </summary>
        Protected Overridable Sub DrawPicture(ByVal g As Graphics)
        End Sub

        Protected Overridable Sub DrawText(ByVal g As Graphics)
        End Sub

#End Region

#Region " Properties "

#Region " Colors "

        <DefaultValue(GetType(Color), "Control")> _
        <Category("SuperComponent")> _
        <Description("The primary background color used to display text and graphics in the control.")> _
        Public Property BackColor1() As Color
            Get
                Return mvarBackColour1
            End Get
            Set(ByVal Value As Color)
                ' Setter pattern used by most properties: compare with the current value, and only
                ' on a real change store the new value and pass the boxed old value to
                ' OnPropertyChanged. Assigning an equal colour raises nothing.
                If mvarBackColour1.Equals(Value) = False Then
                    Dim l_MyOldValue As Object = mvarBackColour1
                    mvarBackColour1 = Value
                    OnPropertyChanged(PropertyEnum.BackColor1, l_MyOldValue)
                End If
            End Set
        End Property

        <Category("SuperComponent")> _
        <Description("The secondary background color used to paint the control.")> _
        <DefaultValue(GetType(Color), "Control")> _
        Public Property BackColor2() As Color
            Get
                Return mvarBackColour2
            End Get
            Set(ByVal Value As Color)
                If mvarBackColour2.Equals(Value) = False Then
                    Dim l_MyOldValue As Object = mvarBackColour2
                    mvarBackColour2 = Value
                    OnPropertyChanged(PropertyEnum.BackColor2, l_MyOldValue)
                End If
            End Set
        End Property

        <Category("SuperComponent")> _
        <DefaultValue(GetType(LinearGradientMode), "None")> _
        <Description("The gradient direction used to paint the control.")> _
        Public Property GradientMode() As LinearGradientMode
            Get
                Return mvarGradientMode
            End Get
            Set(ByVal Value As LinearGradientMode)
                If mvarGradientMode <> Value Then
                    Dim l_MyOldValue As Object = mvarGradientMode
                    mvarGradientMode = Value
                    OnPropertyChanged(PropertyEnum.GradientMode, l_MyOldValue)
                End If
            End Set
        End Property

        <Category("SuperComponent")> _
        <Description("The border style used to paint the control.")> _
        <DefaultValue(GetType(BorderStyle), "None")> _
        Public Property BorderStyle() As BorderStyle
            Get
                Return mvarBorderStyle
            End Get
            Set(ByVal Value As BorderStyle)
                If mvarBorderStyle <> Value Then
                    Dim l_MyOldValue As Object = mvarBorderStyle
                    mvarBorderStyle = Value
                    OnPropertyChanged(PropertyEnum.BorderStyle, l_MyOldValue)
                End If
            End Set
        End Property

        <Category("SuperComponent")> _
        <Description("The border color used to paint the control.")> _
        <DefaultValue(GetType(Color), "WindowFrame")> _
        Public Property BorderColor() As Color
            Get
                Return mvarBorderColour
            End Get
            Set(ByVal Value As Color)
                If mvarBorderColour.Equals(Value) = False Then
                    Dim l_MyOldValue As Object = mvarBorderColour
                    mvarBorderColour = Value
                    OnPropertyChanged(PropertyEnum.BorderColor, l_MyOldValue)
                End If
            End Set
        End Property

        <Category("SuperComponent")> _
        <Description("The width of the border used to paint the control.")> _
        <DefaultValue(1)> _
        Public Property BorderWidth() As Integer
            Get
                Return mvarBorderWidth
            End Get
            Set(ByVal Value As Integer)
                If mvarBorderWidth <> Value Then
                    Dim l_MyOldValue As Object = mvarBorderWidth
                    mvarBorderWidth = Value
                    OnPropertyChanged(PropertyEnum.BorderWidth, l_MyOldValue)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Unlike the other appearance properties, this one appears in the designer's Appearance
        ''' category.
        ''' </summary>
        <Category("Appearance")> _
        <Description("The radius of the curve used to paint the corners of the control.")> _
        <DefaultValue(0)> _
        Public Property Curvature() As Integer
            Get
                Return mvarCurvature
            End Get
            Set(ByVal Value As Integer)
                If mvarCurvature <> Value Then
                    Dim l_MyOldValue As Object = mvarCurvature
                    mvarCurvature = Value
                    OnPropertyChanged(PropertyEnum.Curvature, l_MyOldValue)
                End If
            End Set
        End Property

        <Category("Appearance")> _
        <Description("The style of the curves to be drawn on the control.")> _
        <DefaultValue(GetType(CornerCurveMode), "All")> _
        Public Property CurveMode() As CornerCurveMode
            Get
                Return mvarCurveMode
            End Get
            Set(ByVal Value As CornerCurveMode)
                If mvarCurveMode <> Value Then
                    Dim l_MyOldValue As Object = mvarCurveMode
                    mvarCurveMode = Value
                    OnPropertyChanged(PropertyEnum.CurveMode, l_MyOldValue)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Equals is called on the current font, so mvarFont has to be set, which every constructor
        ''' does. DefineHeaderFont stores the font again and recalculates the text height and image
        ''' gaps before the change is reported, so a handler already sees the new layout values.
        ''' </summary>
        Public Property Font() As Font
            Get
                Return mvarFont
            End Get
            Set(ByVal Value As Font)
                If mvarFont.Equals(Value) = False Then
                    Dim l_MyOldValue As Object = mvarFont
                    mvarFont = Value
                    DefineHeaderFont(Value)
                    OnPropertyChanged(PropertyEnum.Font, l_MyOldValue)
                End If
            End Set
        End Property

        <Category("SuperComponent")> _
        <Description("The text color used to paint the control.")> _
        <DefaultValue(GetType(Color), "ControlText")> _
        Public Property ForeColor() As Color
            Get
                Return mvarForeColor
            End Get
            Set(ByVal Value As Color)
                If mvarForeColor.Equals(Value) = False Then
                    Dim l_MyOldValue As Object = mvarForeColor
                    mvarForeColor = Value
                    OnPropertyChanged(PropertyEnum.ForeColor, l_MyOldValue)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Assigning Nothing is ignored: the current list stays, and no change is reported. Any
        ''' non-Nothing value is reported, even if it is the same list.
        ''' </summary>
        Public Property ImageList() As ImageList
            Get
                Return mvarImageList
            End Get
            Set(ByVal Value As ImageList)
                If Value Is Nothing = False Then
                    Dim l_MyOldValue As Object = mvarImageList
                    mvarImageList = Value
                    OnPropertyChanged(PropertyEnum.ImageList, l_MyOldValue)
                End If
            End Set
        End Property

        ''' <summary>
        ''' No equality check here: every assignment reports a change, even when the text is the
        ''' same.
        ''' </summary>
        Public Property Text() As String
            Get
                Return mvarText
            End Get
            Set(ByVal Value As String)
                Dim l_MyOldValue As String = mvarText

                mvarText = Value
                OnPropertyChanged(PropertyEnum.Text, l_MyOldValue)
            End Set
        End Property

        ''' <summary>
        ''' In the designer, the custom editor and ImageIndexConverter let the index be chosen from
        ''' ImageList. -1 means no list image is selected, which HasImage checks.
        ''' </summary>
        <Editor(GetType(SuperComponentIconEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        TypeConverter(GetType(System.Windows.Forms.ImageIndexConverter)), _
        DefaultValue(-1)> _
        Public Property ImageIndex() As Integer
            Get
                Return mvarImageIndex
            End Get
            Set(ByVal Value As Integer)
                If mvarImageIndex <> Value Then
                    Dim l_MyOldValue As Integer = mvarImageIndex
                    mvarImageIndex = Value
                    OnPropertyChanged(PropertyEnum.ImageIndex, l_MyOldValue)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Like Text, every assignment is reported. An explicit image takes precedence over
        ''' ImageList and ImageIndex in HasImage.
        ''' </summary>
        Public Property Image() As Image
            Get
                Return mvarImage
            End Get
            Set(ByVal Value As Image)
                Dim l_MyOldValue As Image = mvarImage
                mvarImage = Value
                OnPropertyChanged(PropertyEnum.Image, l_MyOldValue)
            End Set
        End Property

        ''' <summary>
        ''' Free user data with no change notification, unlike the visual properties.
        ''' </summary>
        Public Property Tag() As Object
            Get
                Return mvarTag
            End Get
            Set(ByVal Value As Object)
                mvarTag = Value
            End Set
        End Property

#End Region

#End Region

#Region " Events "

        ''' <summary>
        ''' Curve radius used by derived drawing code; the base always returns 0.
        ''' </summary>
        Protected Overridable ReadOnly Property adjustedCurve() As Integer
            Get
                Return 0
            End Get
        End Property

        'Base class property change support
        Protected Overridable Sub OnPropertyChanged(ByVal MyProperty As Integer, ByVal MyOldValue As Object)
        End Sub

        ''' <summary>
        ''' Total height of one header row in pixels. It adds 1 for the top border, the top gap, the
        ''' image height, the bottom gap and two more pixels, then wraps that in one pixel above and
        ''' one below. With both gaps at 0 and an image height of 16, the result is 1 + 0 + 16 + 0 +
        ''' 1 + 1 = 19, and then 1 + 19 + 1 = 21. The font is counted only through the gaps set by
        ''' DefineHeaderFont.
        ''' </summary>
        Friend Overridable Function GetTextHeight() As Integer
            Dim TextHeight As Integer

            TextHeight = 1 'top border
            TextHeight = TextHeight + mvarImageGapTopExtra
            TextHeight = TextHeight + mvarImageHeight
            TextHeight = TextHeight + mvarImageGapBottomExtra
            TextHeight = TextHeight + 1 'bottom separator
            TextHeight = TextHeight + 1

            Dim l_TextHeight As Integer
            l_TextHeight = 1
            l_TextHeight = l_TextHeight + TextHeight
            l_TextHeight = l_TextHeight + 1 'Bottom border

            Return l_TextHeight
        End Function

        ''' <summary>
        ''' The explicit Image wins. Otherwise an image exists only when there is an ImageList and
        ''' the index is 0 or more. The index is not checked against the number of images in the
        ''' list.
        ''' </summary>
        Friend Overridable Function HasImage() As Boolean
            If Image IsNot Nothing Then
                'Explicit image
                Return True
            ElseIf ImageList Is Nothing Then
                'No image list, so no image
                Return False
            ElseIf ImageIndex <= -1 Then
                'No image selected
                Return False
            ElseIf ImageIndex >= 0 Then
                'Image off imagelist selected
                Return True
            End If

            Return False
        End Function

#End Region

    End Class

End Namespace
