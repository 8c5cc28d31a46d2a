' Paints a header strip inside the rectangle given by DrawBounds and holds the settings that drive
' that painting. InvokePaint is the entry point. With a SuperHeaderType other than SHT_None, it
' picks a ten-colour SuperGradientColors set for that type and hands it to DrawHeader, which fills
' nested areas inset one pixel at a time and then draws the image, text and busy mark. With
' SHT_None, it fills a rounded or square outline from GetGraphicsPath and then draws the border,
' image and text. Property setters raise PropertyChanged only on a real change, and disposal tears
' down the lazily created popup menu through CleanupAll.
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Namespace Controls.ControlBase
Partial Public Class SuperHeader
    Inherits SuperComponent

#Region "Private Variables"
    ''' <summary>
    ''' Ids carried as the MyProperty integer of PropertyChanged so a listener can tell which
    ''' setting changed; the setters below pass these values through OnPropertyChanged.
    ''' </summary>
    Public Enum HeaderPropertyEnum
        ImagePosition = 31
        Indent = 32
        HeaderType = 331
        ShowBusy = 441
    End Enum

    ''' <summary>
    ''' Signature of PropertyChanged: the header that changed, one HeaderPropertyEnum value as an
    ''' Integer, and the previous value, which the ShowBusy and HeaderType setters send as Nothing.
    ''' </summary>
    Public Delegate Sub PropChangeHandler(ByVal MyHeader As SuperHeader, ByVal MyProperty As Integer, ByVal MyOldValue As Object)

    ''' <summary>
    ''' Raised only from OnPropertyChanged, and only after a setter has seen a value that differs
    ''' from the stored one.
    ''' </summary>
    Public Event PropertyChanged As PropChangeHandler

    ''' <summary>
    ''' Designer container created in InitializeComponent and disposed in Dispose.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ' Ret in lieu of button
    Protected mvarIndent As Integer
    ''' <summary>
    ''' True from every constructor shown; the setter reports each flip under the ImagePosition id.
    ''' </summary>
    Protected mvarImagePositionLeft As Boolean
    ''' <summary>
    ''' DrawBounds is the rectangle all painting works within; the image and text rectangles give
    ''' the X and height that DrawPicture and DrawText centre against, and a zero width on either
    ''' skips that part of the paint.
    ''' </summary>
    Protected mvarImageBounds, mvarTextBounds, mvarDrawBounds, mvarBusyBounds As Rectangle

    ' Tooltip
    Private mvarToolTip As String
    ''' <summary>
    ''' Created on the first read of PopupMenu and torn down by CleanupAll, which sets it back to
    ''' Nothing.
    ''' </summary>
    Private WithEvents mvarPopupMenu As ContextMenuStrip
    ''' <summary>
    ''' Chooses the paint route in InvokePaint: SHT_None takes the path-based fill, every other
    ''' value goes through DrawHeader with a colour set.
    ''' </summary>
    Private mvarSuperHeaderType As SuperHeaderTypeEnum
    ''' <summary>
    ''' When True, the DrawHeader overload that takes a colour set calls DrawBusy after the image
    ''' and text.
    ''' </summary>
    Private mvarShowBusy As Boolean
#End Region

#Region "Constructor"
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub
    ''' <summary>
    ''' Designer constructor: it builds the header through the parameterless constructor, then
    ''' registers it with the container so that disposing the container also disposes this header.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        Me.New()
        ' A null container is accepted; the header is then simply not registered anywhere.
        If container IsNot Nothing Then
            container.Add(Me)
        End If
    End Sub
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        ' Defaults: image on the left, no indent, empty tooltip, and header type SHT_None, so
        ' InvokePaint takes the path-based route until a type is chosen.
        MyBase.New()
        InitializeComponent()
        mvarImagePositionLeft = True
        mvarIndent = 0
        mvarToolTip = ""
        mvarSuperHeaderType = SuperHeaderTypeEnum.SHT_None
    End Sub
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base class is disposed even if cleanup throws; the menu
        ' cleanup runs first, while the menu field is still set.
        Try
            If disposing Then
                ' Managed objects such as the popup menu are released only on explicit disposal;
                ' when disposing is False they are left alone.
                CleanupAll()
                If components IsNot Nothing Then components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    ''' <summary>
    ''' Text and font go to the base constructor; the header fields get the same defaults as the
    ''' parameterless constructor, with ShowBusy explicitly off.
    ''' </summary>
    Public Sub New(ByVal MyText As String, ByVal MyFont As Font)
        MyBase.new(MyText, MyFont)
        mvarImagePositionLeft = True
        mvarIndent = 0
        mvarToolTip = ""
        mvarShowBusy = False
        mvarSuperHeaderType = SuperHeaderTypeEnum.SHT_None
    End Sub
    ''' <summary>
    ''' Same as the text-and-font constructor, except that the image is also passed to the base
    ''' class.
    ''' </summary>
    Public Sub New(ByVal MyText As String, ByVal MyFont As Font, ByVal MyImage As Image)
        MyBase.new(MyText, MyFont, MyImage)
        mvarImagePositionLeft = True
        mvarIndent = 0
        mvarToolTip = ""
        mvarShowBusy = False
        mvarSuperHeaderType = SuperHeaderTypeEnum.SHT_None
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Hidden from the property grid. A change raises ShowBusy with Nothing as the old value; only
    ''' the colour-set DrawHeader overload reads this flag.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property ShowBusy() As Boolean
        Get
            Return mvarShowBusy
        End Get
        Set(ByVal Value As Boolean)
            ' Assigning the current value returns without an event, so setting True twice raises
            ' the event only once.
            If mvarShowBusy <> Value Then
                mvarShowBusy = Value

                OnPropertyChanged(HeaderPropertyEnum.ShowBusy, Nothing)
            End If
        End Set
    End Property
    <System.ComponentModel.Description("Position of the image ,either left or right")> _
    <System.ComponentModel.Category("SuperHeader")> Public Property ImagePositionLeft() As Boolean
        Get
            Return mvarImagePositionLeft
        End Get
        Set(ByVal Value As Boolean)
            If mvarImagePositionLeft <> Value Then
                mvarImagePositionLeft = Value

                ' Not Value is the previous value, because this line is reached only when the
                ' boolean flipped; setting False after True reports True as the old value.
                OnPropertyChanged(HeaderPropertyEnum.ImagePosition, Not Value)
            End If
        End Set
    End Property
    <System.ComponentModel.Description("determines the position of text and image from left or right.")> _
    <System.ComponentModel.Category("SuperHeader")> Public Property Indent() As Integer
        Get
            Return mvarIndent
        End Get
        Set(ByVal Value As Integer)
            If mvarIndent <> Value Then
                Dim MyOldValue As Integer
                MyOldValue = mvarIndent
                mvarIndent = Value

                ' Reports the old indent: going from 0 to 10 raises Indent with MyOldValue 0.
                OnPropertyChanged(HeaderPropertyEnum.Indent, MyOldValue)
            End If
        End Set
    End Property
    <System.ComponentModel.Description("determines the position of text and image from left or right.")> _
    <System.ComponentModel.Category("SuperHeader")> Public Property SuperHeaderType() As SuperHeaderTypeEnum
        Get
            Return mvarSuperHeaderType
        End Get
        Set(ByVal Value As SuperHeaderTypeEnum)
            If mvarSuperHeaderType <> Value Then
                mvarSuperHeaderType = Value

                ' Changing the type switches InvokePaint between the colour-set route and the path
                ' route; the event carries Nothing as the old value.
                OnPropertyChanged(HeaderPropertyEnum.HeaderType, Nothing)
            End If
        End Set
    End Property

    ' Read only bound
    Public ReadOnly Property Busybounds() As Rectangle
        Get
            ' Returns the stored busy rectangle; there is no setter, so callers can only read it.
            Return mvarBusyBounds
        End Get
    End Property

    ' Read Write drawbounds
    Public Property DrawBounds() As Rectangle
        Get
            Return mvarDrawBounds
        End Get
        Set(ByVal Value As Rectangle)
            ' No change check and no PropertyChanged here: every assignment stores the rectangle
            ' and runs CalculateHeaderBounds, even when the new value equals the old one.
            mvarDrawBounds = Value
            CalculateHeaderBounds()
        End Set
    End Property

    ' Context Menu
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property PopupMenu() As ContextMenuStrip
        Get
            ' Lazy creation means a read of PopupMenu always yields a menu, so cleanup code tests
            ' the field rather than this property to avoid creating a menu just to dispose it.
            If mvarPopupMenu Is Nothing Then
                mvarPopupMenu = New ContextMenuStrip
            End If
            Return mvarPopupMenu
        End Get
    End Property

    ' ToolTip
    Public Property ToolTip() As String
        Get
            Return mvarToolTip
        End Get
        Set(ByVal Value As String)
            ' Stored as given; nothing in this class draws or reads it.
            mvarToolTip = Value
        End Set
    End Property
#End Region

#Region "Private Sub Routines and Functions"
    ''' <summary>
    ''' Every setter in this class calls this; it forwards the property id and old value unchanged
    ''' to PropertyChanged subscribers.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal MyProperty As Integer, ByVal MyOldValue As Object)
        RaiseEvent PropertyChanged(Me, MyProperty, MyOldValue)
    End Sub
    ''' <summary>
    ''' Caps the corner radius: the result is the smallest of Curvature, Width/2 and Height/2, or 0
    ''' when corner curving is off. With Curvature 20 and 30x16 draw bounds, 20 exceeds 15, so the
    ''' curve takes the converted 15; then 15 exceeds 8, so it ends at the converted 8.
    ''' </summary>
    Protected Overrides ReadOnly Property adjustedCurve() As Integer
        Get
            Dim MyCurve As Integer = 0

            ' Are our corners curved?
            If mvarCurveMode <> CornerCurveMode.None Then

                ''''''''''''''''''''''''''''''''''''''
                ' Theory:
                ' return the smallest number from : Curve, width/2, height/2
                ' ensures that ellipsis shapes occur correctly for control shape
                ''''''''''''''''''''''''''''''''''''''

                ' then half the smallest size measurement
                If mvarCurvature > mvarDrawBounds.Width / 2 Then
                    MyCurve = DoubleToInt(mvarDrawBounds.Width / 2)
                Else
                    MyCurve = mvarCurvature
                End If

                ' then half the smallest size measurement
                If MyCurve > mvarDrawBounds.Height / 2 Then
                    MyCurve = DoubleToInt(mvarDrawBounds.Height / 2)
                End If
            End If

            ' GetGraphicsPath doubles this value to get the square box each curved corner arc is
            ' drawn in.
            Return MyCurve
        End Get
    End Property
    ''' <summary>
    ''' Paint entry point. Non-SHT_None types go through DrawHeader with a fixed colour set per
    ''' type; SHT_None fills the GetGraphicsPath shape with the back colours, draws the border, then
    ''' the image and text.
    ''' </summary>
    Public Overrides Sub InvokePaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' custom super header ? paint the gradient
        If SuperHeaderType <> SuperHeaderTypeEnum.SHT_None Then
            Dim MyRectangle As Rectangle = mvarDrawBounds

            If mvarDrawBounds.Width = 0 Then MyRectangle.Width += 1
            If mvarDrawBounds.Height = 0 Then MyRectangle.Height += 1

            ' Each case builds a SuperGradientColors from ten colours and disposes it when
            ' DrawHeader returns. The SHT_MetroSilver case has no body, so that type paints
            ' nothing in this method.
            Select Case SuperHeaderType
                Case SuperHeaderTypeEnum.SHT_MaterialDesign
                    ' Leave bitmap alone
                    Using MySGC As New SuperGradientColors(Color.AliceBlue, Color.AliceBlue, _
                                                              Color.AliceBlue, Color.AliceBlue, _
                                                              Color.AliceBlue, Color.AliceBlue, _
                                                              Color.AliceBlue, Color.AliceBlue, _
                                                              Color.AliceBlue, Color.AliceBlue)
                        DrawHeader(e, MySGC)
                    End Using

                Case SuperHeaderTypeEnum.SHT_MaterialDesign2
                    ' Leave bitmap alone
                    Using MySGC As New SuperGradientColors(Color.FromArgb(112, 112, 112), Color.FromArgb(112, 112, 112), _
                                                              Color.FromArgb(112, 112, 112), Color.FromArgb(112, 112, 112), _
                                                              Color.FromArgb(112, 112, 112), Color.FromArgb(112, 112, 112), _
                                                              Color.FromArgb(112, 112, 112), Color.FromArgb(112, 112, 112), _
                                                              Color.FromArgb(112, 112, 112), Color.FromArgb(112, 112, 112))
                        DrawHeader(e, MySGC)
                    End Using

                Case SuperHeaderTypeEnum.SHT_MaterialDark
                    ' Leave bitmap alone
                    Using MySGC As New SuperGradientColors(Color.FromArgb(242, 242, 242), Color.FromArgb(242, 242, 242), _
                                                              Color.FromArgb(242, 242, 242), Color.FromArgb(242, 242, 242), _
                                                              Color.FromArgb(242, 242, 242), Color.FromArgb(242, 242, 242), _
                                                              Color.FromArgb(242, 242, 242), Color.FromArgb(242, 242, 242), _
                                                              Color.FromArgb(242, 242, 242), Color.FromArgb(242, 242, 242))
                        DrawHeader(e, MySGC)
                    End Using

                Case SuperHeaderTypeEnum.SHT_MetroBlue
                    ' Leave bitmap alone
                    Using MySGC As New SuperGradientColors(Color.FromArgb(0, 128, 250), Color.FromArgb(0, 128, 250), _
                                                              Color.FromArgb(0, 128, 250), Color.FromArgb(0, 128, 250), _
                                                              Color.FromArgb(0, 128, 250), Color.FromArgb(0, 128, 250), _
                                                              Color.FromArgb(0, 128, 250), Color.FromArgb(0, 128, 250), _
                                                              Color.FromArgb(0, 128, 250), Color.FromArgb(0, 128, 250))
                        DrawHeader(e, MySGC)
                    End Using

                Case SuperHeaderTypeEnum.SHT_MetroRed
                    ' Leave bitmap alone
                    Using MySGC As New SuperGradientColors(Color.FromArgb(255, 0, 0), Color.FromArgb(255, 0, 0), _
                                                              Color.FromArgb(255, 0, 0), Color.FromArgb(255, 0, 0), _
                                                              Color.FromArgb(255, 0, 0), Color.FromArgb(255, 0, 0), _
                                                              Color.FromArgb(255, 0, 0), Color.FromArgb(255, 0, 0), _
                                                              Color.FromArgb(255, 0, 0), Color.FromArgb(255, 0, 0))
                        DrawHeader(e, MySGC)
                    End Using

                Case SuperHeaderTypeEnum.SHT_MetroSilver

                Case SuperHeaderTypeEnum.SHT_None
                    ' Leave bitmap alone
                    Using MySGC As New SuperGradientColors(Color.LightGoldenrodYellow, Color.LightGoldenrodYellow, _
                                                              Color.LightGoldenrodYellow, Color.LightGoldenrodYellow, _
                                                              Color.LightGoldenrodYellow, Color.LightGoldenrodYellow, _
                                                              Color.LightGoldenrodYellow, Color.LightGoldenrodYellow, _
                                                              Color.LightGoldenrodYellow, Color.LightGoldenrodYellow)
                        DrawHeader(e, MySGC)
                    End Using

                Case SuperHeaderTypeEnum.SHT_NormalYellow
                    ' Leave bitmap alone
                    Using MySGC As New SuperGradientColors(Color.FromArgb(249, 231, 6), Color.FromArgb(249, 231, 6), _
                                                              Color.FromArgb(249, 231, 6), Color.FromArgb(249, 231, 6), _
                                                              Color.FromArgb(249, 231, 6), Color.FromArgb(249, 231, 6), _
                                                              Color.FromArgb(249, 231, 6), Color.FromArgb(249, 231, 6), _
                                                              Color.FromArgb(249, 231, 6), Color.FromArgb(249, 231, 6))
                        DrawHeader(e, MySGC)
                    End Using

                Case SuperHeaderTypeEnum.SHT_Maroon
                    ' Leave bitmap alone
                    Using MySGC As New SuperGradientColors(Color.FromArgb(128, 64, 64), Color.FromArgb(128, 64, 64), _
                                                              Color.FromArgb(128, 64, 64), Color.FromArgb(128, 64, 64), _
                                                              Color.FromArgb(128, 64, 64), Color.FromArgb(128, 64, 64), _
                                                              Color.FromArgb(128, 64, 64), Color.FromArgb(128, 64, 64), _
                                                              Color.FromArgb(128, 64, 64), Color.FromArgb(128, 64, 64))
                        DrawHeader(e, MySGC)
                    End Using

                Case SuperHeaderTypeEnum.SHT_MintGreen
                    ' Leave bitmap alone
                    Using MySGC As New SuperGradientColors(Color.FromArgb(150, 201, 201), Color.FromArgb(150, 201, 201), _
                                                              Color.FromArgb(150, 201, 201), Color.FromArgb(150, 201, 201), _
                                                              Color.FromArgb(150, 201, 201), Color.FromArgb(150, 201, 201), _
                                                              Color.FromArgb(150, 201, 201), Color.FromArgb(150, 201, 201), _
                                                              Color.FromArgb(150, 201, 201), Color.FromArgb(150, 201, 201))
                        DrawHeader(e, MySGC)
                    End Using

                Case SuperHeaderTypeEnum.SHT_Green
                    ' Leave bitmap alone
                    Using MySGC As New SuperGradientColors(Color.FromArgb(0, 202, 0), Color.FromArgb(0, 202, 0), _
                                                              Color.FromArgb(0, 202, 0), Color.FromArgb(0, 202, 0), _
                                                              Color.FromArgb(0, 202, 0), Color.FromArgb(0, 202, 0), _
                                                              Color.FromArgb(0, 202, 0), Color.FromArgb(0, 202, 0), _
                                                              Color.FromArgb(0, 202, 0), Color.FromArgb(0, 202, 0))
                        DrawHeader(e, MySGC)
                    End Using

                ' The cases above pass one colour ten times, while this one and the ones below
                ' pass distinct colours, so the layers DrawHeader paints from the set are no
                ' longer all one shade.
                Case SuperHeaderTypeEnum.SHT_NormalOlive
                    ' Leave bitmap alone
                    Using MySGC As New SuperGradientColors(Color.FromArgb(240, 230, 140), Color.FromArgb(215, 196, 28), _
                                                              Color.FromArgb(245, 239, 180), Color.FromArgb(221, 224, 0), _
                                                              Color.FromArgb(255, 255, 221), Color.FromArgb(189, 183, 107), _
                                                              Color.FromArgb(166, 159, 74), Color.FromArgb(187, 181, 104), _
                                                              Color.FromArgb(160, 188, 228), Color.FromArgb(121, 153, 194))
                        DrawHeader(e, MySGC)
                    End Using

                Case SuperHeaderTypeEnum.SHT_NormalBlue
                    ' Leave bitmap alone
                    Using MySGC As New SuperGradientColors(Color.FromArgb(176, 196, 222), Color.FromArgb(128, 159, 202), _
                                                              Color.FromArgb(198, 213, 232), Color.FromArgb(207, 219, 235), _
                                                              Color.FromArgb(237, 241, 248), Color.FromArgb(70, 130, 180), _
                                                              Color.FromArgb(60, 113, 155), Color.FromArgb(70, 131, 181), _
                                                              Color.FromArgb(160, 188, 228), Color.FromArgb(121, 153, 194))
                        DrawHeader(e, MySGC)
                    End Using

                Case SuperHeaderTypeEnum.SHT_NormalSilver
                    ' Leave bitmap alone
                    Using MySGC As New SuperGradientColors(Color.FromArgb(228, 228, 228), Color.FromArgb(196, 196, 196), _
                                                              Color.FromArgb(216, 216, 216), Color.FromArgb(221, 221, 221), _
                                                              Color.FromArgb(244, 244, 244), Color.FromArgb(205, 205, 205), _
                                                              Color.FromArgb(192, 192, 192), Color.FromArgb(197, 197, 197), _
                                                              Color.FromArgb(160, 188, 228), Color.FromArgb(121, 153, 194))
                        DrawHeader(e, MySGC)
                    End Using

                Case SuperHeaderTypeEnum.SHT_NormalSlate
                    ' Leave bitmap alone
                    Using MySGC As New SuperGradientColors(Color.FromArgb(224, 224, 224), Color.FromArgb(153, 153, 153), _
                                                              Color.FromArgb(178, 178, 178), Color.FromArgb(187, 187, 187), _
                                                              Color.FromArgb(239, 239, 239), Color.FromArgb(98, 98, 98), _
                                                              Color.FromArgb(89, 89, 89), Color.FromArgb(106, 106, 106), _
                                                              Color.FromArgb(160, 188, 228), Color.FromArgb(121, 153, 194))
                        DrawHeader(e, MySGC)
                    End Using

            End Select
        Else
            ' Path route: anti-aliasing smooths the curved corners of the outline built by
            ' GetGraphicsPath.
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias

            ' The same path is used for the fill and the border, and it is disposed only after
            ' both are done.
            Dim MyPath As GraphicsPath = GetGraphicsPath()

            ' Rect should not be 0 height
            Dim MyRect As Rectangle = mvarDrawBounds

            ' A LinearGradientBrush cannot be built on a rectangle with zero width or height, so a
            ' zero side is bumped to 1 for the brush only; the path itself still follows
            ' DrawBounds.
            If mvarDrawBounds.Width = 0 Then MyRect.Width += 1
            If mvarDrawBounds.Height = 0 Then MyRect.Height += 1

            ' fill shape
            Dim MyBrush As LinearGradientBrush

            ' With no gradient mode, the brush gets BackColour1 at both ends, which gives a solid
            ' fill; Vertical is passed only because the constructor needs some mode.
            If mvarGradientMode = LinearGradientMode.None Then
                MyBrush = New LinearGradientBrush(MyRect, mvarBackColour1, mvarBackColour1, LinearGradientMode.Vertical)
            Else
                MyBrush = New LinearGradientBrush(MyRect, mvarBackColour1, mvarBackColour2, mvarGradientMode)
            End If

            ' FillPath fills the outline rather than the whole bounds, so pixels outside curved
            ' corners are left untouched.
            e.Graphics.FillPath(MyBrush, MyPath)
            MyBrush.Dispose()

            ' draw border if required
            Select Case mvarBorderStyle

                ' The pen is centred on the path; GetGraphicsPath has already pulled the path in
                ' by half the border width, so the stroke stays within the bounds.
                Case BorderStyle.FixedSingle
                    Dim MyPen As New Pen(mvarBorderColour, CSng(mvarBorderWidth))
                    e.Graphics.DrawPath(MyPen, MyPath)
                    MyPen.Dispose()

                Case BorderStyle.Fixed3D
                    ' For Fixed3D, GetGraphicsPath returns a square rectangle, and the 3D border
                    ' is drawn over DrawBounds by DrawBorder3D.
                    DrawBorder3D(e.Graphics, mvarDrawBounds)

                Case BorderStyle.None

            End Select

            ' Clean up
            MyBrush.Dispose()
            MyPath.Dispose()

            ' The image is drawn before the text, so the text lands on top where they overlap; a
            ' zero-width image or text rectangle skips that step.
            If mvarImageBounds.Width > 0 Then
                DrawPicture(e.Graphics)
            End If

            ' draw text
            If mvarTextBounds.Width > 0 Then
                DrawText(e.Graphics)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the outline used for the fill and the border. FixedSingle and None use adjustedCurve
    ''' for rounded corners, and FixedSingle also insets the outline by half the border width. Any
    ''' exception in the building falls back to the plain DrawBounds rectangle.
    ''' </summary>
    Protected Overrides Function GetGraphicsPath() As GraphicsPath
        Dim MyPath As GraphicsPath = New GraphicsPath

        ' Fixed3D returns before any curve work, so 3D headers are always square.
        If mvarBorderStyle = BorderStyle.Fixed3D Then
            MyPath.AddRectangle(mvarDrawBounds)
            Return MyPath
        End If

        Try
            Dim MyCurve As Integer = 0
            Dim MyBounds As Rectangle = mvarDrawBounds

            Dim MyBorder As Integer = 0

            Select Case mvarBorderStyle
                Case BorderStyle.FixedSingle
                    If mvarBorderWidth > 1 Then
                        ' Only border widths over 1 inset the path; a width of 4 gives an inset
                        ' taken from 4/2 on every side.
                        MyBorder = DoubleToInt(BorderWidth / 2)
                    End If
                    MyCurve = adjustedCurve

                Case BorderStyle.None
                    MyCurve = adjustedCurve

            End Select

            ' are we drawing a simple retangle or curved corners?
            If MyCurve = 0 Then
                ' simple rectangle - just return
                MyPath.AddRectangle(Rectangle.Inflate(MyBounds, -MyBorder, -MyBorder))
            Else

                ' The path is built from the width and height alone, starting at MyBorder, and is
                ' then moved to the bounds' X and Y.
                Dim w, h As Integer

                ' saftey margin, to ensure that bordering does not go outside of shape
                w = MyBounds.Width - 1 - MyBorder
                ' Example with DrawBounds (10,5,100,40), inset 2 and curve 8: w = 97 and h = 37,
                ' so a curved top-right corner gets a 16x16 arc box at (81,2), and after the
                ' translate below it lands at (91,7).
                h = MyBounds.Height - 1 - MyBorder

                Dim ArcWidth As Integer = 1

                ' Top Right
                If (mvarCurveMode And CornerCurveMode.TopRight) <> 0 Then
                    ArcWidth = MyCurve * 2
                Else
                    ' A corner whose flag is not set in the curve mode gets a 1-pixel arc, which
                    ' draws as a practically square corner while keeping the four-arc figure
                    ' intact.
                    ArcWidth = 1
                End If
                ' Arcs go clockwise from the top right (start 270) through the bottom right,
                ' bottom left and top left; the path joins consecutive arcs with straight edges,
                ' and CloseFigure adds the last edge.
                MyPath.AddArc(w - ArcWidth, MyBorder, ArcWidth, ArcWidth, 270, 90)


                ' Bottom Right
                If (mvarCurveMode And CornerCurveMode.BottomRight) <> 0 Then
                    ArcWidth = MyCurve * 2
                Else
                    ArcWidth = 1
                End If
                MyPath.AddArc(w - ArcWidth, h - ArcWidth, ArcWidth, ArcWidth, 0, 90)

                ' Bottom Left
                If (mvarCurveMode And CornerCurveMode.BottomLeft) <> 0 Then
                    ArcWidth = MyCurve * 2
                Else
                    ArcWidth = 1
                End If
                MyPath.AddArc(MyBorder, h - ArcWidth, ArcWidth, ArcWidth, 90, 90)

                ' Top Left

                If (mvarCurveMode And CornerCurveMode.TopLeft) <> 0 Then
                    ArcWidth = MyCurve * 2
                Else
                    ArcWidth = 1
                End If
                MyPath.AddArc(MyBorder, MyBorder, ArcWidth, ArcWidth, 180, 90)

                MyPath.CloseFigure()
                ' The matrix lives only for the transform; the path keeps the moved points after
                ' it is disposed.
                Using MyMatrix As New Matrix()
                    MyMatrix.Translate(MyBounds.X, MyBounds.Y)
                    MyPath.Transform(MyMatrix)
                End Using
            End If

        Catch ex As Exception
            ' probably small borders and small width/height size
            ' just make a simple rectangular polygon
            MyPath.AddRectangle(mvarDrawBounds)
            Return MyPath
        End Try

        Return MyPath
    End Function

    ''' <summary>
    ''' Draws mvarText in the font and fore colour on one line, trimmed with an ellipsis when it
    ''' overflows the text width, and shows '&amp;' as a plain character.
    ''' </summary>
    Protected Overrides Sub DrawText(ByVal g As System.Drawing.Graphics)
        Dim MyFont As Font = mvarFont
        Dim MyColour As Color = mvarForeColor
        Dim MyBrush As SolidBrush = New SolidBrush(MyColour)

        Dim MyStringFormat As New StringFormat

        ' format string to not show '&' as special characters
        MyStringFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
        MyStringFormat.Trimming = StringTrimming.EllipsisCharacter
        MyStringFormat.Alignment = StringAlignment.Near
        MyStringFormat.HotkeyPrefix = Drawing.Text.HotkeyPrefix.None
        Dim r As RectangleF

        ' The vertical centre is measured from DrawBounds.Y, not from the text rectangle's Y. With
        ' DrawBounds.Y 10, text rectangle height 24 and text height 14, the top is 10 + 12 - 7 =
        ' 15. CInt rounds halves to even, so 7.5 becomes 8.
        Dim MyTop As Integer = mvarDrawBounds.Y + _
                CInt((mvarTextBounds.Height / 2)) - _
                CInt((mvarTextHeight / 2))

        ' Draw the string in the middle
        r = New RectangleF(mvarTextBounds.X, MyTop, mvarTextBounds.Width, mvarTextBounds.Height)
        ' Only X, width and height come from the text rectangle; the layout box starts at the
        ' centred top computed above.
        g.DrawString(mvarText, MyFont, MyBrush, r, MyStringFormat)

        ' The brush and the string format are created on every call, so both are freed here on
        ' every paint.
        MyBrush.Dispose()
        MyStringFormat.Dispose()
    End Sub

    ''' <summary>
    ''' Draws the image at the image rectangle's X, centred vertically against the header. A set
    ''' image takes priority over the image list; with no image and ImageIndex -1, nothing is drawn.
    ''' </summary>
    Protected Overrides Sub DrawPicture(ByVal g As System.Drawing.Graphics)
        Dim MyTop As Integer
        If mvarImage IsNot Nothing Then
            ' We have a picture
            Using bm As Bitmap = New Bitmap(mvarImage)
                ' With DrawBounds.Y 0, an image rectangle 32 high and a bitmap 16 high, the top is
                ' 0 + 16 - 8 = 8.
                MyTop = mvarDrawBounds.Y + _
                    CInt(mvarImageBounds.Height / 2) - _
                    CInt(bm.Height / 2)

                g.DrawImage(bm, mvarImageBounds.X, MyTop)
            End Using
        Else
            If ImageIndex = -1 Then
                Exit Sub
            End If
            ' Any index other than -1 is looked up in the image list exactly as given.
            Using bm As Bitmap = New Bitmap(mvarImageList.Images(ImageIndex))
                MyTop = mvarDrawBounds.Y + _
                CInt(mvarImageBounds.Height / 2) - _
                CInt(bm.Height / 2)

                g.DrawImage(bm, mvarImageBounds.X, MyTop)
            End Using
        End If
    End Sub
#End Region

#Region "Drawheader"
    ''' <summary>
    ''' Draws the header from the control's own back colours: BackColour1 and BackColour2 alternate
    ''' across the eight layer slots, and the last two slots take fixed colours. It paints an inner
    ''' band inset by one pixel and a fill area inset by two, each split into top and bottom halves,
    ''' then draws the image and text.
    ''' </summary>
    Friend Sub DrawHeader(ByVal e As System.Windows.Forms.PaintEventArgs)
        '**********************
        ' Draw the gradient
        '**********************
        Dim MyRectangle As Rectangle = mvarDrawBounds

        Dim MySGC As New SuperGradientColors(mvarBackColour1, mvarBackColour2, _
                                        mvarBackColour2, mvarBackColour1, _
                                        mvarBackColour1, mvarBackColour2, _
                                        mvarBackColour2, mvarBackColour1, _
                                        Color.FromArgb(160, 188, 228), _
                                        Color.FromArgb(121, 153, 194))

        ' A zero side becomes 1 so the gradient brushes below can be built.
        If MyRectangle.Width = 0 Then MyRectangle.Width += 1
        If MyRectangle.Height = 0 Then MyRectangle.Height += 1

        ' Create the inner panel of the others
        MyRectangle.Inflate(-1, -1)

        ' inside colors
        ' # Subtract 1 as we need the "JOIN" in the middle
        Dim TopHeight As Integer = CInt(MyRectangle.Height / 2)

        ' drop down area
        Dim MyRectTop As Rectangle = New Rectangle(MyRectangle.X, MyRectangle.Y, MyRectangle.Width, TopHeight)
        ' The bottom half takes whatever the top leaves. For 100x40 bounds the inset is 98x38,
        ' giving halves of 19 and 19; an inset height of 37 gives CInt(18.5) = 18 on top and 19
        ' below, since CInt rounds halves to even.
        Dim MyRectBottom As Rectangle = New Rectangle(MyRectangle.X, MyRectangle.Y + TopHeight, MyRectangle.Width, _
                                                       MyRectangle.Height - TopHeight)


        ' Inflate to join the mid points
        Dim MyRT As Rectangle = MyRectTop
        Dim MyRB As Rectangle = MyRectBottom

        ' Each half sits inside a brush box one pixel larger on every side, so the fill never
        ' reaches the edge where the gradient starts repeating.
        MyRT.Inflate(1, 1)
        MyRB.Inflate(1, 1)

        ' Fill shapes
        Dim MyBrushTop, MyBrushBottom As LinearGradientBrush

        ' With no gradient mode, both halves use Vertical gradients between their colour pair;
        ' otherwise the control's mode is used for both halves.
        If mvarGradientMode = LinearGradientMode.None Then
            MyBrushTop = New LinearGradientBrush(MyRT, MySGC.InsideTop1, MySGC.InsideTop2, LinearGradientMode.Vertical)
            MyBrushBottom = New LinearGradientBrush(MyRB, MySGC.InsideBottom1, _
                                                    MySGC.InsideBottom2, LinearGradientMode.Vertical)

            e.Graphics.FillRectangle(MyBrushTop, MyRectTop)
            e.Graphics.FillRectangle(MyBrushBottom, MyRectBottom)

            MyBrushTop.Dispose()
            MyBrushBottom.Dispose()
        Else
            MyBrushTop = New LinearGradientBrush(MyRT, MySGC.InsideTop1, MySGC.InsideTop2, mvarGradientMode)
            MyBrushBottom = New LinearGradientBrush(MyRB, MySGC.InsideBottom1, _
                                                    MySGC.InsideBottom2, mvarGradientMode)

            e.Graphics.FillRectangle(MyBrushTop, MyRectTop)
            e.Graphics.FillRectangle(MyBrushBottom, MyRectBottom)

            MyBrushTop.Dispose()
            MyBrushBottom.Dispose()
        End If

        ' The halves are rebuilt from the same inset rectangle, so the fill brushes below span the
        ' same boxes as the inside brushes did.
        TopHeight = CInt(MyRectangle.Height / 2)

        ' drop down area
        MyRectTop = New Rectangle(MyRectangle.X, MyRectangle.Y, MyRectangle.Width, TopHeight)
        MyRectBottom = New Rectangle(MyRectangle.X, MyRectangle.Y + TopHeight, MyRectangle.Width, _
                                     MyRectangle.Height - TopHeight)

        ' Inflate to join the mid points
        MyRT = MyRectTop
        MyRB = MyRectBottom

        MyRT.Inflate(1, 1)
        MyRB.Inflate(1, 1)

        ' Fill shapes
        If mvarGradientMode = LinearGradientMode.None Then
            MyBrushTop = New LinearGradientBrush(MyRT, MySGC.FillTop1, MySGC.FillTop2, LinearGradientMode.Vertical)
            MyBrushBottom = New LinearGradientBrush(MyRB, MySGC.FillBottom1, MySGC.FillBottom2, LinearGradientMode.Vertical)

            ' Create the inner panel of the others
            MyRectangle.Inflate(-1, -1)

            ' The brushes stay sized to the first inset while the fill area shrinks one more
            ' pixel: from 98x38 the fill becomes 96x36 with 18-pixel halves, leaving a one-pixel
            ' ring of the inside colours around it.
            TopHeight = CInt(MyRectangle.Height / 2)

            ' drop down area
            MyRectTop = New Rectangle(MyRectangle.X, MyRectangle.Y, MyRectangle.Width, TopHeight)
            MyRectBottom = New Rectangle(MyRectangle.X, MyRectangle.Y + TopHeight, MyRectangle.Width, MyRectangle.Height - TopHeight)

            e.Graphics.FillRectangle(MyBrushTop, MyRectTop)
            e.Graphics.FillRectangle(MyBrushBottom, MyRectBottom)

            MyBrushTop.Dispose()
            MyBrushBottom.Dispose()
        Else
            MyBrushTop = New LinearGradientBrush(MyRT, MySGC.FillTop1, MySGC.FillTop2, mvarGradientMode)
            MyBrushBottom = New LinearGradientBrush(MyRB, MySGC.FillBottom1, MySGC.FillBottom2, mvarGradientMode)

            ' Create the inner panel of the others
            MyRectangle.Inflate(-1, -1)

            TopHeight = CInt(MyRectangle.Height / 2)

            ' drop down area
            MyRectTop = New Rectangle(MyRectangle.X, MyRectangle.Y, MyRectangle.Width, TopHeight)
            MyRectBottom = New Rectangle(MyRectangle.X, MyRectangle.Y + TopHeight, MyRectangle.Width, MyRectangle.Height - TopHeight)

            e.Graphics.FillRectangle(MyBrushTop, MyRectTop)
            e.Graphics.FillRectangle(MyBrushBottom, MyRectBottom)

            MyBrushTop.Dispose()
            MyBrushBottom.Dispose()
        End If

        ' draw image as appropriate
        If mvarImageBounds.Width > 0 Then
            ' The image and text are drawn after every layer, so they sit on top of all the fills.
            DrawPicture(e.Graphics)
        End If

        ' draw text
        If mvarTextBounds.Width > 0 Then
            DrawText(e.Graphics)
        End If
    End Sub

    ''' <summary>
    ''' Same layering as the other DrawHeader, but the colours come from the passed set, and the
    ''' whole bounds is first filled with the back colours. Three nested areas show: an outer
    ''' one-pixel frame, the inside band and the fill. When ShowBusy is set, DrawBusy runs last.
    ''' </summary>
    Friend Sub DrawHeader(ByVal e As PaintEventArgs, ByRef MySGC As SuperGradientColors)
        '**********************
        ' Draw the gradient
        '**********************
        Dim MyRectangle As Rectangle = mvarDrawBounds
        If MyRectangle.Width = 0 Then MyRectangle.Width += 1
        If MyRectangle.Height = 0 Then MyRectangle.Height += 1

        ' This first fill covers the full bounds; the inset layers below paint over everything
        ' except its outermost pixel.
        If mvarGradientMode = LinearGradientMode.None Then
            Using MyBrush As LinearGradientBrush = New LinearGradientBrush(MyRectangle, mvarBackColour1, mvarBackColour1, LinearGradientMode.Vertical)
                e.Graphics.FillRectangle(MyBrush, MyRectangle)
            End Using
        Else
            Using MyBrush As LinearGradientBrush = New LinearGradientBrush(MyRectangle, mvarBackColour1, mvarBackColour2, mvarGradientMode)
                e.Graphics.FillRectangle(MyBrush, MyRectangle)
            End Using
        End If

        ' Create the inner panel of the others
        MyRectangle.Inflate(-1, -1)

        ' inside colors
        ' # Subtract 1 as we need the "JOIN" in the middle that's why 1 is deducted from top size
        Dim TopHeight As Integer = CInt(MyRectangle.Height / 2)

        ' drop down area
        Dim MyRectTop As Rectangle = New Rectangle(MyRectangle.X, MyRectangle.Y, MyRectangle.Width, TopHeight)
        ' With 100x41 bounds the inset is 98x39; CInt(19.5) rounds to even, giving 20, so the top
        ' half is 20 high and the bottom half 19.
        Dim MyRectBottom As Rectangle = New Rectangle(MyRectangle.X, MyRectangle.Y + TopHeight, MyRectangle.Width, _
                                                       MyRectangle.Height - TopHeight)

        ' Inflate to join the mid points
        Dim MyRT As Rectangle = MyRectTop
        Dim MyRB As Rectangle = MyRectBottom

        MyRT.Inflate(1, 1)
        MyRB.Inflate(1, 1)

        ' Fill shapes
        Dim MyBrushTop, MyBrushBottom As LinearGradientBrush

        ' Inside layer: the InsideTop colours on the top half and the InsideBottom colours on the
        ' bottom half, each sized to its enlarged brush box.
        If mvarGradientMode = LinearGradientMode.None Then
            MyBrushTop = New LinearGradientBrush(MyRT, MySGC.InsideTop1, MySGC.InsideTop2, LinearGradientMode.Vertical)
            MyBrushBottom = New LinearGradientBrush(MyRB, MySGC.InsideBottom1, MySGC.InsideBottom2, LinearGradientMode.Vertical)

            e.Graphics.FillRectangle(MyBrushTop, MyRectTop)
            e.Graphics.FillRectangle(MyBrushBottom, MyRectBottom)

            MyBrushTop.Dispose()
            MyBrushBottom.Dispose()
        Else
            MyBrushTop = New LinearGradientBrush(MyRT, MySGC.InsideTop1, MySGC.InsideTop2, _
                                                 mvarGradientMode)
            MyBrushBottom = New LinearGradientBrush(MyRB, MySGC.InsideBottom1, _
                                                    MySGC.InsideBottom2, _
                                                    mvarGradientMode)

            e.Graphics.FillRectangle(MyBrushTop, MyRectTop)
            e.Graphics.FillRectangle(MyBrushBottom, MyRectBottom)

            MyBrushTop.Dispose()
            MyBrushBottom.Dispose()
        End If

        ' inside colors
        ' # Subtract 1 as we need the "JOIN" in the middle that's why 1 is deducted from top size
        TopHeight = CInt(MyRectangle.Height / 2)

        ' drop down area
        MyRectTop = New Rectangle(MyRectangle.X, MyRectangle.Y, MyRectangle.Width, TopHeight)
        MyRectBottom = New Rectangle(MyRectangle.X, MyRectangle.Y + TopHeight, MyRectangle.Width, _
                                                       MyRectangle.Height - TopHeight)

        ' Inflate to join the mid points
        MyRT = MyRectTop
        MyRB = MyRectBottom

        MyRT.Inflate(1, 1)
        MyRB.Inflate(1, 1)

        ' Fill shapes
        If mvarGradientMode = LinearGradientMode.None Then
            ' Fill layer: the FillTop and FillBottom brushes are built on the one-pixel-inset
            ' halves before the area shrinks again.
            MyBrushTop = New LinearGradientBrush(MyRT, MySGC.FillTop1, MySGC.FillTop2, LinearGradientMode.Vertical)
            MyBrushBottom = New LinearGradientBrush(MyRB, MySGC.FillBottom1, MySGC.FillBottom2, LinearGradientMode.Vertical)

            ' Create the inner panel of the others
            MyRectangle.Inflate(-1, -1)

            ' inside colors
            ' # Subtract 1 as we need the "JOIN" in the middle that's why 1 is deducted from top size
            TopHeight = CInt(MyRectangle.Height / 2)
            ' From 98x39 the fill area becomes 96x37, and CInt(18.5) gives halves of 18 on top and
            ' 19 below.
            MyRectTop = New Rectangle(MyRectangle.X, MyRectangle.Y, MyRectangle.Width, TopHeight)
            MyRectBottom = New Rectangle(MyRectangle.X, MyRectangle.Y + TopHeight, MyRectangle.Width, MyRectangle.Height - TopHeight)

            e.Graphics.FillRectangle(MyBrushTop, MyRectTop)
            e.Graphics.FillRectangle(MyBrushBottom, MyRectBottom)

            MyBrushTop.Dispose()
            MyBrushBottom.Dispose()
        Else
            MyBrushTop = New LinearGradientBrush(MyRT, MySGC.FillTop1, MySGC.FillTop2, _
                                                 mvarGradientMode)
            MyBrushBottom = New LinearGradientBrush(MyRB, MySGC.FillBottom1, MySGC.FillBottom2, _
                                                    mvarGradientMode)

            ' Create the inner panel of the others
            MyRectangle.Inflate(-1, -1)

            ' inside colors
            ' # Subtract 1 as we need the "JOIN" in the middle that's why 1 is deducted from top size
            TopHeight = CInt(MyRectangle.Height / 2)
            MyRectTop = New Rectangle(MyRectangle.X, MyRectangle.Y, MyRectangle.Width, TopHeight)
            MyRectBottom = New Rectangle(MyRectangle.X, MyRectangle.Y + TopHeight, MyRectangle.Width, MyRectangle.Height - TopHeight)

            e.Graphics.FillRectangle(MyBrushTop, MyRectTop)
            e.Graphics.FillRectangle(MyBrushBottom, MyRectBottom)

            MyBrushTop.Dispose()
            MyBrushBottom.Dispose()
        End If

        ' draw image as appropriate
        If mvarImageBounds.Width > 0 Then
            DrawPicture(e.Graphics)
        End If

        ' draw text
        If mvarTextBounds.Width > 0 Then
            DrawText(e.Graphics)
        End If
        ' The busy mark is drawn last, over the image and text.
        If ShowBusy = True Then
            DrawBusy(e.Graphics)
        End If
    End Sub
#End Region

#Region "Internal Routines"

    ''' <summary>
    ''' Maps an index from 0 to 3 to a colour for the current header type. Types whose case is
    ''' empty, and any index outside 0 to 3, leave MyColor at its default, Color.Empty.
    ''' </summary>
    Private Function GetButtonColor(ByVal MyColorIndex As Integer) As Color
        Dim MyColor As Color
        Select Case SuperHeaderType
            Case SuperHeaderTypeEnum.SHT_MaterialDesign
                If MyColorIndex = 0 Then MyColor = Color.FromArgb(227, 239, 255)      ' center
                If MyColorIndex = 1 Then MyColor = Color.FromArgb(196, 221, 255)      ' bottom
                If MyColorIndex = 2 Then MyColor = Color.FromArgb(173, 209, 255)      ' top
                If MyColorIndex = 3 Then MyColor = Color.FromArgb(193, 219, 255)      ' outline

            Case SuperHeaderTypeEnum.SHT_MaterialDesign2
                If MyColorIndex = 0 Then MyColor = Color.FromArgb(227, 239, 255)      ' center
                If MyColorIndex = 1 Then MyColor = Color.FromArgb(196, 221, 255)      ' bottom
                If MyColorIndex = 2 Then MyColor = Color.FromArgb(173, 209, 255)      ' top
                If MyColorIndex = 3 Then MyColor = Color.FromArgb(193, 219, 255)      ' outline

            Case SuperHeaderTypeEnum.SHT_MaterialDark
                If MyColorIndex = 0 Then MyColor = Color.FromArgb(227, 239, 255)      ' center
                If MyColorIndex = 1 Then MyColor = Color.FromArgb(196, 221, 255)      ' bottom
                If MyColorIndex = 2 Then MyColor = Color.FromArgb(173, 209, 255)      ' top
                If MyColorIndex = 3 Then MyColor = Color.FromArgb(193, 219, 255)      ' outline

            Case SuperHeaderTypeEnum.SHT_MetroBlue
                If MyColorIndex = 0 Then MyColor = Color.FromArgb(255, 217, 170)      ' center
                If MyColorIndex = 1 Then MyColor = Color.FromArgb(255, 187, 109)      ' bottom
                If MyColorIndex = 2 Then MyColor = Color.FromArgb(255, 171, 63)     ' top
                If MyColorIndex = 3 Then MyColor = Color.FromArgb(254, 225, 123)      ' outline

            Case SuperHeaderTypeEnum.SHT_MetroRed
                If MyColorIndex = 0 Then MyColor = Color.LightCoral                     ' center
                If MyColorIndex = 1 Then MyColor = Color.White                     ' bottom
                If MyColorIndex = 2 Then MyColor = Color.Honeydew                      ' top
                If MyColorIndex = 3 Then MyColor = Color.Firebrick                     ' outline

            Case SuperHeaderTypeEnum.SHT_MetroSilver

            Case SuperHeaderTypeEnum.SHT_None     ' center
                If MyColorIndex = 0 Then MyColor = Color.FromArgb(255, 254, 228)
                ' bottom
                If MyColorIndex = 1 Then MyColor = Color.FromArgb(255, 232, 166)
                ' top
                If MyColorIndex = 2 Then MyColor = Color.FromArgb(255, 215, 103)
                ' outline
                If MyColorIndex = 3 Then MyColor = Color.FromArgb(255, 230, 159)

            Case SuperHeaderTypeEnum.SHT_NormalYellow
                If MyColorIndex = 0 Then MyColor = Color.FromArgb(255, 217, 170)      ' center
                If MyColorIndex = 1 Then MyColor = Color.FromArgb(255, 187, 109)      ' bottom
                If MyColorIndex = 2 Then MyColor = Color.FromArgb(255, 171, 63)     ' top
                If MyColorIndex = 3 Then MyColor = Color.FromArgb(254, 225, 123)      ' outline

            Case SuperHeaderTypeEnum.SHT_Maroon

            Case SuperHeaderTypeEnum.SHT_MintGreen
                If MyColorIndex = 0 Then MyColor = Color.Honeydew           ' inside bottom 1
                If MyColorIndex = 1 Then MyColor = Color.MediumSeaGreen     ' insdie bottom 2
                If MyColorIndex = 2 Then MyColor = Color.Honeydew           ' inside top 1
                If MyColorIndex = 3 Then MyColor = Color.DarkSeaGreen       ' inside top 2

            Case SuperHeaderTypeEnum.SHT_Green
                If MyColorIndex = 0 Then MyColor = Color.FromArgb(255, 217, 170)      ' center
                If MyColorIndex = 1 Then MyColor = Color.FromArgb(255, 187, 109)      ' bottom
                If MyColorIndex = 2 Then MyColor = Color.FromArgb(255, 171, 63)     ' top
                If MyColorIndex = 3 Then MyColor = Color.FromArgb(254, 225, 123)      ' outline

            Case SuperHeaderTypeEnum.SHT_NormalOlive

        End Select
        ' The result is whatever the matching case assigned, or Color.Empty when no branch set it.
        Return MyColor
    End Function


#End Region

#Region "Cleanup"
    ''' <summary>
    ''' Releases the popup menu: it detaches handlers and clears tags through RemoveHandlersForMenu,
    ''' clears the items, disposes the menu and sets the field to Nothing so a later PopupMenu read
    ''' creates a fresh one. It reads the field directly, so no menu is created just to be
    ''' destroyed, and it swallows any exception so Dispose can continue.
    ''' </summary>
    Public Sub CleanupAll()
        Try
            If mvarPopupMenu IsNot Nothing Then
                If mvarPopupMenu.Items.Count > 0 Then
                    ' Handlers are removed while the items are still in the menu, before Clear
                    ' drops them.
                    RemoveHandlersForMenu()
                    mvarPopupMenu.Items.Clear()
                End If

                ' Disposal runs even when the menu had no items, as long as the field was set.
                mvarPopupMenu.Dispose()
                mvarPopupMenu = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Has no body; it is the delegate that RemoveHandlersForMenuItem detaches from the Click
    ''' events of items with sub-items.
    ''' </summary>
    Private Sub RemoveMenuItemHandler(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Walks the top-level items: it clears each Tag and recurses into items whose exact type is
    ''' ToolStripMenuItem and that have sub-items. It uses the PopupMenu property, which does not
    ''' create a menu here because CleanupAll calls this only when the field is set.
    ''' </summary>
    Private Sub RemoveHandlersForMenu()
        Try
            If PopupMenu IsNot Nothing AndAlso PopupMenu.Items.Count > 0 Then
                For Each MyToolStripItem As ToolStripItem In PopupMenu.Items
                    ' GetType with Is compares exact types, so classes derived from
                    ' ToolStripMenuItem are not recursed into.
                    If MyToolStripItem.[GetType]() Is GetType(ToolStripMenuItem) Then
                        If DirectCast(MyToolStripItem, ToolStripMenuItem).DropDownItems.Count > 0 Then
                            Me.RemoveHandlersForMenuItem(DirectCast(MyToolStripItem, ToolStripMenuItem))
                        End If
                    End If
                    If MyToolStripItem.Tag IsNot Nothing Then
                        MyToolStripItem.Tag = Nothing
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first: children and their sub-menus are handled before this item's Click handler is
    ''' detached and its Tag cleared. Only items with sub-items arrive here, so leaf items just have
    ''' their Tag cleared by the caller's loop.
    ''' </summary>
    Private Sub RemoveHandlersForMenuItem(ByRef MyMenuItem As ToolStripMenuItem)
        Try
            If MyMenuItem.DropDownItems.Count > 0 Then
                For Each MyToolStripItem As ToolStripItem In MyMenuItem.DropDownItems
                    If MyToolStripItem.[GetType]() Is GetType(ToolStripMenuItem) Then
                        If DirectCast(MyToolStripItem, ToolStripMenuItem).DropDownItems.Count > 0 Then
                            Me.RemoveHandlersForMenuItem(DirectCast(MyToolStripItem, ToolStripMenuItem))
                        End If
                    End If
                    If MyToolStripItem.Tag IsNot Nothing Then
                        MyToolStripItem.Tag = Nothing
                    End If
                Next
                ' RemoveHandler for a delegate that was never added has no effect, so items that
                ' never had it attached pass through unchanged.
                RemoveHandler MyMenuItem.Click, AddressOf RemoveMenuItemHandler
                If MyMenuItem.Tag IsNot Nothing Then
                    MyMenuItem.Tag = Nothing
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Class
End Namespace
