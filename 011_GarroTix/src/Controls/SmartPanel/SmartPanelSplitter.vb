' Provides a ResizeBar used as a splitter in the SmartPanel controls, drawing its own border and
' grip. OnPaint draws a shaded edge chosen by the Dock side, then calls PaintGripRectangle, which
' centres a grip icon picked by the resize Direction. The icons are read from embedded resources
' on every property read. Each instance carries a GUID string generated once in its constructor.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports CubesPlayer.ResizeBar
Imports System.Drawing.Imaging
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Controls.SmartPanel
<ToolboxItem(False)> _
Public Class SmartPanelSplitter
    Inherits ResizeBar

    ''' <summary>
    ''' Brace-free uppercase GUID text from GetGUID, fixed for the life of the instance.
    ''' </summary>
    Private mvarUniqueId As String
    Public Sub New(ByVal resizeDirection As Direction, ByVal resizeSource As IResizeSource)
        MyBase.New(resizeDirection, resizeSource)

        mvarUniqueId = GetGUID()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim baseColor As Color = Me.BackColor

        ' Draw bands of color to give

        ' the appearance that one of the edges is shadowed

        Select Case Me.Dock
            ' Right and Bottom docks get two darker lines on the outer edge, while Left and Top
            ' get one light line one pixel in. Other dock values draw no edge, but the grip is
            ' still painted.
            Case DockStyle.Right
                Dim darkPen As New Pen(ControlPaint.Dark(baseColor))
                Dim darkdarkPen As New Pen(ControlPaint.DarkDark(baseColor))
                ' With Width 6, the dark line is at x = 4 and the darker one at x = 5, the last
                ' column.
                e.Graphics.DrawLine(darkPen, Width - 2, 0, Width - 2, Height)
                e.Graphics.DrawLine(darkdarkPen, Width - 1, 0, Width - 1, Height)
                darkPen.Dispose()
                darkdarkPen.Dispose()
            Case DockStyle.Left
                Dim myPen As New Pen(ControlPaint.LightLight(baseColor))
                e.Graphics.DrawLine(myPen, 1, 0, 1, Height)
                myPen.Dispose()
            Case DockStyle.Bottom
                Dim darkPen As New Pen(ControlPaint.Dark(baseColor))
                Dim darkdarkPen As New Pen(ControlPaint.DarkDark(baseColor))

                e.Graphics.DrawLine(darkPen, 0, Height - 2, Width, Height - 2)
                e.Graphics.DrawLine(darkdarkPen, 0, Height - 1, Width, Height - 1)
                darkPen.Dispose()
                darkdarkPen.Dispose()
            Case DockStyle.Top
                Dim myPen As New Pen(ControlPaint.LightLight(baseColor))
                e.Graphics.DrawLine(myPen, 0, 1, Width, 1)
                myPen.Dispose()
            Case Else
        End Select

        Me.PaintGripRectangle(e.Graphics)
    End Sub

    ''' <summary>
    ''' The grip is drawn only when its icon loaded; a Nothing icon ends the method without drawing.
    ''' </summary>
    Private Sub PaintGripRectangle(ByVal gfx As Graphics)

        Select Case MyBase.Direction
            Case Direction.Vertical
                Dim gripIcon As Icon = Me.VerticalIcon
                If gripIcon Is Nothing Then
                    Exit Sub
                End If
                ' Centres the icon, with the vertical grip shifted one pixel right. For Width 6,
                ' Height 100 and a 4 by 16 icon, X = CInt(3 - 2) + 1 = 2 and Y = 50 - 8 = 42. CInt
                ' rounds halves to the nearest even number, so odd sizes can move the icon by a
                ' pixel.
                Dim gripRect As Rectangle = New Rectangle(CInt(Me.Width / 2 - CInt(gripIcon.Width / 2)) + 1, CInt(Me.Height / 2) - CInt(gripIcon.Height / 2), gripIcon.Width, gripIcon.Height)
                gfx.DrawIcon(gripIcon, gripRect)
                ' Each read of VerticalIcon builds a new Icon, so this copy is disposed once
                ' drawn.
                gripIcon.Dispose()

            Case Direction.Horizontal
                Dim gripIcon As Icon = Me.HorizontalIcon
                If gripIcon Is Nothing Then
                    Exit Sub
                End If
                Dim gripRect As Rectangle = New Rectangle(CInt(Me.Width / 2 - CInt(gripIcon.Width / 2)), CInt(Me.Height / 2) - CInt(gripIcon.Height / 2), gripIcon.Width, gripIcon.Height)
                gfx.DrawIcon(gripIcon, gripRect)
                gripIcon.Dispose()

            Case Else
        End Select
    End Sub

    Public ReadOnly Property UniqueId() As String
        Get
            Return mvarUniqueId
        End Get
    End Property

    ''' <summary>
    ''' Any exception while loading the resource is caught and Nothing is returned, which
    ''' PaintGripRectangle treats as no grip to draw.
    ''' </summary>
    Public ReadOnly Property HorizontalIcon() As Icon
        Get
            Dim ico As Icon = Nothing
            Try
                ' Use the Assembly that contains the object SmartPanelGrouper
                Dim a As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly

                Dim IStream As IO.Stream = a.GetManifestResourceStream("Grip2003_H.ico")
                ico = New Icon(IStream)

            Catch ex As Exception

            End Try
            Return ico
        End Get
    End Property

    Public ReadOnly Property VerticalIcon() As Icon
        Get
            Dim ico As Icon = Nothing
            Try
                ' Use the Assembly that contains the object SmartPanelGrouper
                Dim a As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly

                Dim IStream As IO.Stream = a.GetManifestResourceStream("Grip2003_V.ico")
                ico = New Icon(IStream)

            Catch ex As Exception

            End Try
            Return ico
        End Get
    End Property

    Private Function GetGUID(Optional ByVal KeepParenthesis As Boolean = False, Optional ByVal AddUnderscorePrefix As Boolean = False) As String
        ' Format "B" gives the 36-character hyphenated GUID inside braces, 38 characters in all,
        ' here upper-cased.
        GetGUID = System.Guid.NewGuid.ToString("B").ToUpper
        If Not KeepParenthesis Then
            ' The two Mid$ calls drop the first and last characters, the braces, leaving the 36
            ' between them. The constructor uses the defaults, so UniqueId has neither braces nor
            ' underscore.
            GetGUID = Mid$(GetGUID, 2)
            GetGUID = Mid$(GetGUID, 1, Len(GetGUID) - 1)
        End If
        If AddUnderscorePrefix Then
            GetGUID = "_" & GetGUID
        End If
    End Function

End Class
End Namespace
