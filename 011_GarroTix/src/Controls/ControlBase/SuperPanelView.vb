' Paints a Windows Forms panel from a background gradient, an optional image and a text caption,
' and can save and restore that look as a short string. DoPaint fills the drawing bounds itself
' only when no corner curve is set; otherwise the base class paints. DrawPanelHeader paints a
' layered two-tone header from a SuperGradientColors set, while DrawPanelImage and DrawPanelText
' place content inside the image and text bounds. DefinePanelFont records the panel font and
' derives the text height and image gaps from it, and the PanelFont setter and ParseString both
' use it. BuildString writes font, colors and gradient mode as key:value pairs, and ParseString
' reads them back and repaints.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design
Imports C1.Win.C1Ribbon
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Drawing.Imaging
Imports System.Drawing.Design

Namespace Controls.ControlBase
''' <summary>SuperPanelView class</summary>
Public Class SuperPanelView

    ''' <summary>
    ''' Font for the caption; DefinePanelFont keeps mvarTextHeight and the image gaps in step with
    ''' it.
    ''' </summary>
    Protected mvarPanelFont As Font 'Local copy
    Protected mvarPanelForeColor As Color 'Local copy
    Protected mvarPanelText As String 'Local copy
    Protected mvarPanelBackgroundImage As Image 'Local copy
    Protected mvarImagePositionLeft As Boolean 'Local copy
    ''' <summary>
    ''' Pixel height of mvarPanelFont, copied by DefinePanelFont and used to centre one line of text
    ''' in DrawPanelText.
    ''' </summary>
    Protected mvarTextHeight As Integer 'Local copy
    Protected mvarImageHeight As Integer 'Local copy
    Protected mvarImageWidth As Integer 'Local copy
    ''' <summary>
    ''' Extra space above and below the image when the text is taller than the image, so both fit
    ''' one row height; both are zero when the image is at least as tall as the text.
    ''' </summary>
    Protected mvarImageGapTopExtra As Integer 'Local copy
    Protected mvarImageGapBottomExtra As Integer 'Local copy
    Protected mvarImageGapLeftExtra As Integer 'Local copy
    Protected mvarImageGapRightExtra As Integer 'Local copy
    Protected mvarImageAlign As ContentAlignment
    Protected mvarTextAlign As ContentAlignment
    Protected mvarSuperGradientColors As SuperGradientColors

#Region "Constructor"

    ''' <summary>Creates an instance of the <see cref="SuperPanelView" /> class.</summary>
    Public Sub New()
        ' Required control designer support
        InitializeComponent()

        ' -1 means no image list entry; HasImage and DrawPanelImage both treat it as no image.
        mvarImageIndex = -1
        mvarImageAlign = ContentAlignment.MiddleCenter
        mvarTextAlign = ContentAlignment.TopLeft
        mvarImagePositionLeft = True
        mvarPanelText = ""
        mvarSuperGradientColors = Nothing
        mvarPanelBackgroundImage = Nothing

        ' Goes through DefinePanelFont rather than assigning mvarPanelFont so the text height and
        ' image gaps are computed for the default font too.
        Dim MyPanelFont As Font = _
        New Font("Tahoma", 8, FontStyle.Bold, GraphicsUnit.Point)
        DefinePanelFont(MyPanelFont)

    End Sub

#End Region

    ''' <summary>
    ''' Any property change reported through this hook repaints the whole control.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal MyProperty As Integer, ByVal MyOldValue As Object)
        Invalidate()
    End Sub

    ''' <summary>
    ''' The base call comes first so Resize handlers run, then a repaint is queued because the fill
    ''' depends on the control's bounds.
    ''' </summary>
    Protected Overloads Overrides Sub OnResize(ByVal eventargs As System.EventArgs)
        MyBase.OnResize(eventargs)
        Invalidate()
    End Sub

    ' DoPaint de panel
    Public Overrides Sub DoPaint(ByVal e As PaintEventArgs)


        If CurveMode <> CornerCurveMode.None Then        'Check for corner style
            MyBase.DoPaint(e)
        Else
            Dim myRect As Rectangle = mvarDrawBounds          'Get the drawing bounds

            ' A LinearGradientBrush cannot be built from a rectangle with zero width or height, so
            ' an empty bound is widened to one pixel before the brush is created.
            If myRect.Width = 0 Then
                myRect.Width += 1
            End If

            If myRect.Height = 0 Then
                myRect.Height += 1
            End If

            ' Clipping to the drawing bounds keeps the fill from spilling past them.
            e.Graphics.SetClip(myRect)

            'Set the region to the shape no 1 extra pixel edge
            If mvarGradientMode = LinearGradientMode.None Then
                ' With the gradient mode None the brush runs from BackColour1 to the same color,
                ' which gives a solid fill, so the Vertical direction has no visible effect.
                Using LGradientBrush As New LinearGradientBrush(myRect, mvarBackColour1, mvarBackColour1, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    e.Graphics.FillRectangle(LGradientBrush, myRect)
                End Using
            Else
                ' The gradient mode is cast to the GDI+ enum by value, so its non-None values must
                ' line up with System.Drawing.Drawing2D.LinearGradientMode.
                Using LGradientBrush As New LinearGradientBrush(myRect, mvarBackColour1, mvarBackColour2, CType(mvarGradientMode, System.Drawing.Drawing2D.LinearGradientMode))
                    e.Graphics.FillRectangle(LGradientBrush, myRect)
                End Using
            End If
        End If

    End Sub

    ''' <summary>
    ''' Stores the font and splits any height difference between a shorter image and the text into
    ''' top and bottom gaps. Example: text height 13 and image height 10 give a delta of 3; CType
    ''' rounds 1.5 to the even value 2, so the top gap is 2 and the bottom gap, taken as the
    ''' remainder, is 1, and the two always add up to the delta.
    ''' </summary>
    Protected Overridable Sub DefinePanelFont(ByVal MyPanelFont As Font)

        mvarPanelFont = MyPanelFont
        mvarTextHeight = MyPanelFont.Height
        If mvarImageHeight < mvarTextHeight Then
            Dim ImageDelta As Integer
            ImageDelta = mvarTextHeight - mvarImageHeight
            mvarImageGapTopExtra = CType(ImageDelta / 2, Integer)
            mvarImageGapBottomExtra = ImageDelta - mvarImageGapTopExtra
        Else
            mvarImageGapTopExtra = 0
            mvarImageGapBottomExtra = 0
        End If

    End Sub

    ''' <summary>
    ''' Draws the Image property if set, otherwise the ImageList entry at ImageIndex, and nothing
    ''' when ImageIndex is -1. The picture is copied to a Bitmap that is disposed after drawing, and
    ''' it is centred against the top of the drawing bounds: with bounds Y 0, image bounds height 24
    ''' and a 16 pixel image, topy is 0 + 12 - 8 = 4.
    ''' </summary>
    Protected Overridable Sub DrawPanelImage(ByVal g As Graphics)
        If Not mvarImage Is Nothing Then
            Using mybmp As New Bitmap(mvarImage) 'Image
                Dim topy As Integer = mvarDrawBounds.Y + CInt(mvarImageBounds.Height() / 2) - CInt(mybmp.Height() / 2)
                g.DrawImage(mybmp, mvarImageBounds.X, topy)
            End Using
        ElseIf ImageIndex = -1 Then
            Exit Sub
        Else
            ' This branch needs mvarImageList set and ImageIndex inside its range, otherwise the
            ' Images lookup throws.
            Using mybmp As New Bitmap(mvarImageList.Images(ImageIndex))
                Dim topy As Integer = mvarDrawBounds.Y + CInt(mvarImageBounds.Height() / 2) - CInt(mybmp.Height() / 2)
                g.DrawImage(mybmp, mvarImageBounds.X, topy)
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Draws mvarPanelText in the panel font and color inside the text bounds. Text that fits is
    ''' left-aligned and centred vertically on mvarTextHeight; text wider than the bounds is instead
    ''' centred both ways in the full text rectangle, where it can wrap onto several lines.
    ''' </summary>
    Protected Overridable Sub DrawPanelText(ByVal g As Graphics)

        Dim mvarFont As Font = mvarPanelFont
        Dim mvarColor As Color = mvarPanelForeColor

        Dim mysb As New SolidBrush(mvarColor)
        Dim mysf As New StringFormat()

        ' NoClip lets glyphs that overrun the rectangle still be drawn rather than cut off.
        mysf.FormatFlags = StringFormatFlags.NoClip
        mysf.Trimming = StringTrimming.None
        mysf.Alignment = StringAlignment.Near
        mysf.LineAlignment = StringAlignment.Near

        ' With Show, an ampersand marks the next character as a hot key: that character is drawn
        ' underlined and the ampersand itself is not shown.
        mysf.HotkeyPrefix = HotkeyPrefix.Show

        Dim longitudString As SizeF = g.MeasureString(mvarPanelText, mvarFont)

        Dim posY As Integer
        If CInt(longitudString.Width) > mvarTextBounds.Width Then
            posY = mvarTextBounds.Y
            mysf.Alignment = StringAlignment.Center
            mysf.LineAlignment = StringAlignment.Center

        Else
            ' Example: draw bounds Y 0, text bounds height 20 and text height 13 give 0 + 10 - 6 =
            ' 4, because CInt rounds 6.5 to the even value 6.
            posY = mvarDrawBounds.Y + CInt(mvarTextBounds.Height() / 2) - CInt(mvarTextHeight / 2)
        End If

        Dim mysRect As New RectangleF(mvarTextBounds.X, posY, mvarTextBounds.Width, mvarTextBounds.Height)
        g.DrawString(mvarPanelText, mvarFont, mysb, mysRect, mysf)

        mysb.Dispose()
        mysf.Dispose()

    End Sub

#Region "Propiedades Publicas"
    ''' <summary> 
    ''' The font used to paint the panel text.
    ''' </summary>
    <Category("SuperPanel"), Description("The text color used to paint the control.")> _
    Public Property PanelFont() As Font
        Get
            Return mvarPanelFont
        End Get
        Set(ByVal value As Font)
            ' Only a font that differs by Equals triggers work; DefinePanelFont then stores it and
            ' recomputes the text height and image gaps before the repaint.
            If Not mvarPanelFont.Equals(value) Then
                Dim OldVal As Object = mvarPanelFont
                mvarPanelFont = value

                DefinePanelFont(value)
                Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The text color used to paint the control.
    ''' </summary>
    <Category("SuperPanel"), Description("The text color used to paint the control."), DefaultValue(GetType(Color), "ControlText")> _
    Public Property PanelForeColor() As Color
        Get
            Return mvarPanelForeColor
        End Get
        Set(ByVal value As Color)
            ' Color.Equals also compares whether a color is named, so a named color and an unnamed
            ' one with the same ARGB value count as a change and repaint.
            If Not mvarPanelForeColor.Equals(value) Then
                Dim OldVal As Object = mvarPanelForeColor
                mvarPanelForeColor = value
                Invalidate()
            End If
        End Set
    End Property

    Public Property PanelBackgroundImage() As Image
        Get
            Return mvarPanelBackgroundImage
        End Get
        Set(ByVal value As Image)
            ' Assigning Nothing leaves the current image in place, and no repaint is requested
            ' either way.
            If value IsNot Nothing Then
                mvarPanelBackgroundImage = value
            End If
        End Set
    End Property

    Public Property ImageAlign() As ContentAlignment
        Get
            Return mvarImageAlign
        End Get
        Set(ByVal value As ContentAlignment)
            ' Repaints only when the alignment actually changes.
            If mvarImageAlign <> value Then
                mvarImageAlign = value
                Invalidate()
            End If
        End Set
    End Property

    Public Overridable Property TextAlign() As ContentAlignment
        Get
            Return Me.mvarTextAlign
        End Get
        Set(ByVal value As ContentAlignment)
            If Me.mvarTextAlign <> value Then
                Me.mvarTextAlign = value
                Me.Invalidate()
            End If
        End Set
    End Property

<Category("SuperPanel"), Description("Position of the image ,either left or right")> _
    Public Property ImagePositionLeft() As Boolean
        Get
            Return mvarImagePositionLeft
        End Get
        Set(ByVal value As Boolean)
            If mvarImagePositionLeft <> value Then
                mvarImagePositionLeft = value
                Invalidate()
            End If
        End Set
    End Property

    Public Property PanelText() As String
        Get
            Return mvarPanelText
        End Get
        Set(ByVal value As String)
            ' This setter repaints on every assignment, even when the text is unchanged.
            mvarPanelText = value
            Invalidate()
        End Set
    End Property

    Public Property SuperGradientColors() As SuperGradientColors
        Get
            Return mvarSuperGradientColors
        End Get
        Set(ByVal value As SuperGradientColors)
            ' Only stores the value; no repaint is requested.
            mvarSuperGradientColors = value
        End Set
    End Property

#End Region

#Region "Propiedades Generales"

    ''' <summary>
    ''' Test if either the Image or Images propertys have been set.
    ''' </summary>
    Friend Function HasImage() As Boolean

        ' Image takes precedence over the image list; without it, an image exists only when an
        ' ImageList is set and ImageIndex is zero or more.
        If Not Image Is Nothing Then
            Return True
        End If

        If ImageList Is Nothing Then
            Return False
        End If

        If ImageIndex <= -1 Then
            Return False
        End If

        If ImageIndex >= 0 Then
            Return True
        End If

        Return False

    End Function


    ''' <summary>
    ''' Paints a header in three layers: the drawing bounds filled with the back colors, then a
    ''' rectangle one pixel in, split into halves filled with the Inside colors, then one two pixels
    ''' in, split again and filled with the Fill colors. Example: bounds 20 tall at Y 0 give Inside
    ''' halves at Y 1 and 10, each 9 tall, and Fill halves at Y 2 and 10, each 8 tall, so the Inside
    ''' colors remain as a one-pixel frame. MySGC is only read and must not be Nothing.
    ''' </summary>
    Friend Sub DrawPanelHeader(ByVal e As PaintEventArgs, ByRef MySGC As SuperGradientColors)
        Dim myRectUpper As Rectangle
        Dim myRectLower As Rectangle
        Dim myRect As Rectangle = mvarDrawBounds
        Dim myGap As Integer

        If myRect.Width = 0 Then
            myRect.Width += 1
        End If

        If myRect.Height = 0 Then
            myRect.Height += 1
        End If

        If mvarGradientMode = LinearGradientMode.None Then
            Using LGradientBrush As New LinearGradientBrush(myRect, mvarBackColour1, mvarBackColour1, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                e.Graphics.FillRectangle(LGradientBrush, myRect)
            End Using
        Else
            Using LGradientBrush As New LinearGradientBrush(myRect, mvarBackColour1, mvarBackColour2, CType(mvarGradientMode, System.Drawing.Drawing2D.LinearGradientMode))
                e.Graphics.FillRectangle(LGradientBrush, myRect)
            End Using
        End If


        ' Shrinks one pixel on every side; the outer fill left around it forms the header's
        ' border.
        myRect.Inflate(-1, -1)

        ' CType rounds halves to even, so for odd heights the spare pixel can land in either half:
        ' height 17 gives halves of 8 and 9, height 19 gives 10 and 9.
        myGap = CType(myRect.Height / 2, Integer)
        myRectUpper = New Rectangle(myRect.X, myRect.Y, myRect.Width, myGap)
        myRectLower = New Rectangle(myRect.X, myRect.Y + myGap, myRect.Width, myRect.Height - myGap)


        'Draw the inside shape
        Dim myNewRectUpper As Rectangle = myRectUpper
        Dim myNewRectLower As Rectangle = myRectLower

        ' The brush rectangles grow one pixel each way while the fills use the unexpanded halves,
        ' so the gradient ends fall just outside the painted area.
        myNewRectUpper.Inflate(1, 1)
        myNewRectLower.Inflate(1, 1)

        If mvarGradientMode = LinearGradientMode.None Then
            Dim EndBrush1 As New LinearGradientBrush(myNewRectUpper, MySGC.InsideTop1, MySGC.InsideTop2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
            Dim EndBrush2 As New LinearGradientBrush(myNewRectLower, MySGC.InsideBottom1, MySGC.InsideBottom2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
            e.Graphics.FillRectangle(EndBrush1, myRectUpper)
            e.Graphics.FillRectangle(EndBrush2, myRectLower)
            EndBrush1.Dispose()
            EndBrush2.Dispose()
        Else
            Dim EndBrush1 As New LinearGradientBrush(myNewRectUpper, MySGC.InsideTop1, MySGC.InsideTop2, CType(mvarGradientMode, System.Drawing.Drawing2D.LinearGradientMode))
            Dim EndBrush2 As New LinearGradientBrush(myNewRectLower, MySGC.InsideBottom1, MySGC.InsideBottom2, CType(mvarGradientMode, System.Drawing.Drawing2D.LinearGradientMode))
            e.Graphics.FillRectangle(EndBrush1, myRectUpper)
            e.Graphics.FillRectangle(EndBrush2, myRectLower)
            EndBrush1.Dispose()
            EndBrush2.Dispose()
        End If

        ' myRect is unchanged since the last split, so these are the same halves as above; the
        ' Fill brushes are sized from them before myRect shrinks again.
        myGap = CType(myRect.Height / 2, Integer)
        myRectUpper = New Rectangle(myRect.X, myRect.Y, myRect.Width, myGap)
        myRectLower = New Rectangle(myRect.X, myRect.Y + myGap, myRect.Width, myRect.Height - myGap)


        Dim myNewRect As Rectangle = myRectUpper
        myNewRectLower = myRectLower

        myNewRect.Inflate(1, 1)        'Make the gradient slightly biger so it look smoother when painted.
        myNewRectLower.Inflate(1, 1)

        If mvarGradientMode = LinearGradientMode.None Then
            Dim MyFillBrush1 As New LinearGradientBrush(myNewRect, MySGC.FillTop1, MySGC.FillTop2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
            Dim MyFillBrush2 As New LinearGradientBrush(myNewRectLower, MySGC.FillBottom1, MySGC.FillBottom2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
            'Redefine the upper and lower parts if they were smaller and flattened 
            myRect.Inflate(-1, -1)
            ' The Fill brushes were sized from the previous halves, so they extend two pixels
            ' beyond these smaller fill areas on each side.
            myGap = CType(myRect.Height / 2, Integer)
            myRectUpper = New Rectangle(myRect.X, myRect.Y, myRect.Width, myGap)
            myRectLower = New Rectangle(myRect.X, myRect.Y + myGap, myRect.Width, myRect.Height - myGap)

            e.Graphics.FillRectangle(MyFillBrush1, myRectUpper)
            e.Graphics.FillRectangle(MyFillBrush2, myRectLower)
            MyFillBrush1.Dispose()
            MyFillBrush2.Dispose()
        Else
            Dim MyFillBrush1 As New LinearGradientBrush(myNewRect, MySGC.FillTop1, MySGC.FillTop2, CType(mvarGradientMode, System.Drawing.Drawing2D.LinearGradientMode))
            Dim MyFillBrush2 As New LinearGradientBrush(myNewRectLower, MySGC.FillBottom1, MySGC.FillBottom2, CType(mvarGradientMode, System.Drawing.Drawing2D.LinearGradientMode))
            'Redefine the upper and lower parts if they were smaller and flattened 
            myRect.Inflate(-1, -1)
            myGap = CType(myRect.Height / 2, Integer)
            myRectUpper = New Rectangle(myRect.X, myRect.Y, myRect.Width, myGap)
            myRectLower = New Rectangle(myRect.X, myRect.Y + myGap, myRect.Width, myRect.Height - myGap)

            e.Graphics.FillRectangle(MyFillBrush1, myRectUpper)
            e.Graphics.FillRectangle(MyFillBrush2, myRectLower)
            MyFillBrush1.Dispose()
            MyFillBrush2.Dispose()
        End If

    End Sub


#End Region

    ''' <summary>
    ''' Serializes the panel font, both back colors, the panel fore color and the gradient mode as
    ''' key:value pairs each ended by a semicolon, in the form ParseString reads.
    ''' </summary>
    Public Function BuildString() As String

        Dim Result As String = ""

        'FontFamily:Tahoma;FontSize:8.25;FontStyle:Bold;GraphicsUnit:Point;

        Result = Result & "FontFamily:" & PanelFont.FontFamily.Name & ";"
        ' Size.ToString and the CSng that reads it back both use the current culture, so the
        ' decimal separator depends on the machine.
        Result = Result & "FontSize:" & PanelFont.Size.ToString() & ";"
        ' FontStyle.ToString writes a comma-separated list for combined flags, which ParseString
        ' accepts.
        Result = Result & "FontStyle:" & PanelFont.Style.ToString() & ";"
        Result = Result & "GraphicsUnit:" & PanelFont.Unit.ToString() & ";"

        ' ColorTranslator.ToOle keeps only red, green and blue, or a system color reference, so
        ' alpha does not survive the round trip.
        Result = Result & "BackColor1:" & ColorTranslator.ToOle(BackColor1).ToString() & ";"
        Result = Result & "BackColor2:" & ColorTranslator.ToOle(BackColor2).ToString() & ";"

        Result = Result & "ForeColor:" & ColorTranslator.ToOle(PanelForeColor).ToString() & ";"

        Result = Result & "GradientMode:" & GradientMode.ToString() & ";"

        Return Result

    End Function

    ''' <summary>
    ''' Applies a string in the BuildString format to the panel and returns the input unchanged; the
    ''' effect is the new font, colors and gradient mode plus a repaint. Keys may come in any order.
    ''' Example: "FontSize:9;GradientMode:Vertical;" splits into three parts, skips the empty last
    ''' one, and gives a Tahoma 9 font with a vertical gradient.
    ''' </summary>
    Public Function ParseString(ByVal MyString As String) As String

        ' MyString must not be Nothing, since Split runs before the Try.
        Dim MyParts() As String = MyString.Split(";"c)
        Dim TempString As String
        Dim CountIn As Integer
        If MyParts Is Nothing Then
            Return MyString
        End If

        If MyParts.Length <= 0 Then
            Return MyString
        End If
        ' Defaults for missing keys: Tahoma at size 8, the style and unit of the control's Font
        ' rather than PanelFont, the current back colors and gradient mode, and ForeColor rather
        ' than PanelForeColor.
        Dim FontFamilyName As String = "Tahoma"
        Dim FontSize As Single = 8
        Dim FontStyleEnum As FontStyle = Font.Style
        Dim MyGraphicUnit As GraphicsUnit = Font.Unit
        ' These locals shadow the properties of the same names, so Me. is needed to read the
        ' current values.
        Dim BackColor1 As Color = Me.BackColor1
        Dim BackColor2 As Color = Me.BackColor2
        Dim PanelForeColor As Color = Me.ForeColor
        Dim GradientMode As LinearGradientMode = Me.GradientMode

        ' All values are gathered into locals and applied only after the loop, so any parse or
        ' Font error jumps to the empty Catch and leaves the panel as it was.
        Try
            'Parser
            For CountIn = MyParts.GetLowerBound(0) To MyParts.GetUpperBound(0)

                ' Empty parts, such as the one after the final semicolon, are skipped.
                If MyParts(CountIn) <> "" Then

                    'Analize Result
                    Select Case True
                        ' Select Case True takes the first case whose key appears anywhere in the
                        ' part, and a repeated key overrides the earlier one.
                        Case MyParts(CountIn).Contains("FontFamily:")
                            MyParts(CountIn) = MyParts(CountIn).Replace("FontFamily:", "")
                            MyParts(CountIn) = MyParts(CountIn).Replace(";", "")
                            If MyParts(CountIn) <> "" Then
                                FontFamilyName = MyParts(CountIn)
                            End If

                        Case MyParts(CountIn).Contains("FontSize:")
                            MyParts(CountIn) = MyParts(CountIn).Replace("FontSize:", "")
                            MyParts(CountIn) = MyParts(CountIn).Replace(";", "")
                            If MyParts(CountIn) <> "" Then
                                ' CSng keeps the fractional part, so the 8.25 size that BuildString
                                ' writes comes back as 8.25.
                                FontSize = CSng(MyParts(CountIn))
                            End If
                        Case MyParts(CountIn).Contains("FontStyle:")
                            MyParts(CountIn) = MyParts(CountIn).Replace("FontStyle:", "")
                            MyParts(CountIn) = MyParts(CountIn).Replace(";", "")
                            If MyParts(CountIn) <> "" Then
                                TempString = MyParts(CountIn).ToUpper

                                ' A single style matches one of these. A combined value such as
                                ' "Bold, Italic" is read as a set of flags.
                                If TempString = FontStyle.Bold.ToString().ToUpper Then
                                    FontStyleEnum = FontStyle.Bold
                                ElseIf TempString = FontStyle.Italic.ToString().ToUpper Then
                                    FontStyleEnum = FontStyle.Italic
                                ElseIf TempString = FontStyle.Regular.ToString().ToUpper Then
                                    FontStyleEnum = FontStyle.Regular
                                ElseIf TempString = FontStyle.Strikeout.ToString().ToUpper Then
                                    FontStyleEnum = FontStyle.Strikeout
                                ElseIf TempString = FontStyle.Underline.ToString().ToUpper Then
                                    FontStyleEnum = FontStyle.Underline
                                ElseIf TempString.Contains(",") Then
                                    ' Enum.Parse with ignoreCase True accepts the upper-cased
                                    ' list; a value with no comma that matches no single style
                                    ' keeps the previous style.
                                    FontStyleEnum = CType([Enum].Parse(GetType(FontStyle), TempString, True), FontStyle)
                                End If
                            End If
                        Case MyParts(CountIn).Contains("GraphicsUnit:")
                            MyParts(CountIn) = MyParts(CountIn).Replace("GraphicsUnit:", "")
                            MyParts(CountIn) = MyParts(CountIn).Replace(";", "")
                            If MyParts(CountIn) <> "" Then
                                TempString = MyParts(CountIn).ToUpper

                                ' A unit name that matches none of these leaves the unit
                                ' unchanged.
                                If TempString = GraphicsUnit.Display.ToString().ToUpper Then
                                    MyGraphicUnit = GraphicsUnit.Display
                                ElseIf TempString = GraphicsUnit.Document.ToString().ToUpper Then
                                    MyGraphicUnit = GraphicsUnit.Document
                                ElseIf TempString = GraphicsUnit.Inch.ToString().ToUpper Then
                                    MyGraphicUnit = GraphicsUnit.Inch
                                ElseIf TempString = GraphicsUnit.Millimeter.ToString().ToUpper Then
                                    MyGraphicUnit = GraphicsUnit.Millimeter
                                ElseIf TempString = GraphicsUnit.Pixel.ToString().ToUpper Then
                                    MyGraphicUnit = GraphicsUnit.Pixel
                                ElseIf TempString = GraphicsUnit.Point.ToString().ToUpper Then
                                    MyGraphicUnit = GraphicsUnit.Point
                                ElseIf TempString = GraphicsUnit.World.ToString().ToUpper Then
                                    MyGraphicUnit = GraphicsUnit.World
                                End If
                            End If

                        Case MyParts(CountIn).Contains("BackColor1:")
                            MyParts(CountIn) = MyParts(CountIn).Replace("BackColor1:", "")
                            MyParts(CountIn) = MyParts(CountIn).Replace(";", "")
                            If MyParts(CountIn) <> "" Then
                                ' XmlConvert.ToInt32 reads the number independent of culture and
                                ' throws on bad text, which abandons the whole parse.
                                BackColor1 = ColorTranslator.FromOle(System.Xml.XmlConvert.ToInt32(MyParts(CountIn)))
                            End If

                        Case MyParts(CountIn).Contains("BackColor2:")
                            MyParts(CountIn) = MyParts(CountIn).Replace("BackColor2:", "")
                            MyParts(CountIn) = MyParts(CountIn).Replace(";", "")
                            If MyParts(CountIn) <> "" Then
                                BackColor2 = ColorTranslator.FromOle(System.Xml.XmlConvert.ToInt32(MyParts(CountIn)))
                            End If

                        Case MyParts(CountIn).Contains("ForeColor:")
                            MyParts(CountIn) = MyParts(CountIn).Replace("ForeColor:", "")
                            MyParts(CountIn) = MyParts(CountIn).Replace(";", "")
                            If MyParts(CountIn) <> "" Then
                                PanelForeColor = ColorTranslator.FromOle(System.Xml.XmlConvert.ToInt32(MyParts(CountIn)))
                            End If

                        Case MyParts(CountIn).Contains("GradientMode:")
                            MyParts(CountIn) = MyParts(CountIn).Replace("GradientMode:", "")
                            MyParts(CountIn) = MyParts(CountIn).Replace(";", "")
                            If MyParts(CountIn) <> "" Then
                                TempString = MyParts(CountIn).ToUpper

                                ' An unrecognised mode name keeps the current gradient mode.
                                If TempString = LinearGradientMode.BackwardDiagonal.ToString().ToUpper Then
                                    GradientMode = LinearGradientMode.BackwardDiagonal
                                ElseIf TempString = LinearGradientMode.ForwardDiagonal.ToString().ToUpper Then
                                    GradientMode = LinearGradientMode.ForwardDiagonal
                                ElseIf TempString = LinearGradientMode.Horizontal.ToString().ToUpper Then
                                    GradientMode = LinearGradientMode.Horizontal
                                ElseIf TempString = LinearGradientMode.None.ToString().ToUpper Then
                                    GradientMode = LinearGradientMode.None
                                ElseIf TempString = LinearGradientMode.Vertical.ToString().ToUpper Then
                                    GradientMode = LinearGradientMode.Vertical
                                End If
                            End If
                    End Select
                End If

            Next

            'Composition of string
            Dim MyFont As New Font(FontFamilyName, FontSize, FontStyleEnum, MyGraphicUnit)

            ' DefinePanelFont stores the font and refreshes mvarTextHeight and the image gaps for
            ' it.
            DefinePanelFont(MyFont)
            ' These fields are written directly, not through the property setters, so only the
            ' Invalidate below repaints.
            mvarBackColour1 = BackColor1
            mvarBackColour2 = BackColor2
            mvarPanelForeColor = PanelForeColor
            mvarGradientMode = GradientMode

            'Redraws the panel
            Invalidate()


        Catch ex As Exception
        End Try

        ' The same string comes back whether or not parsing succeeded, so callers cannot tell the
        ' outcome from the result.
        Return MyString

    End Function

End Class
End Namespace
