Namespace Global.CubesPlayer.ResizeBar

    ''' <summary>
    ''' The way a resize bar runs: a Vertical bar is dragged sideways, a Horizontal one up and down.
    ''' </summary>
    Public Enum Direction
        Horizontal
        Vertical
    End Enum

    ''' <summary>
    ''' What a resize bar resizes: told how far the bar was dragged when the mouse is released.
    ''' </summary>
    Public Interface IResizeSource
        Sub ResizeBarMoved(ByVal MyBar As ResizeBar, ByVal MyDelta As Integer)
    End Interface

    ''' <summary>
    ''' A bar between two resizable areas. Dragging it with the left button reports the distance
    ''' (across the bar) to its IResizeSource when the button is released.
    ''' </summary>
    Public Class ResizeBar
        Inherits Control

        Private mvarDirection As Direction
        Private ReadOnly mvarResizeSource As IResizeSource
        Private mvarDragStart As Point
        Private mvarDragging As Boolean

        Public Sub New(ByVal resizeDirection As Direction, ByVal resizeSource As IResizeSource)
            MyBase.New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            mvarResizeSource = resizeSource
            Me.Direction = resizeDirection
        End Sub

        Public Property Direction() As Direction
            Get
                Return mvarDirection
            End Get
            Set(ByVal Value As Direction)
                mvarDirection = Value
                Cursor = If(Value = Direction.Vertical, Cursors.VSplit, Cursors.HSplit)
                Invalidate()
            End Set
        End Property

        Public ReadOnly Property ResizeSource() As IResizeSource
            Get
                Return mvarResizeSource
            End Get
        End Property

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button = MouseButtons.Left Then
                mvarDragging = True
                mvarDragStart = PointToScreen(e.Location)
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If Not mvarDragging Then Exit Sub
            mvarDragging = False
            Dim endPoint As Point = PointToScreen(e.Location)
            Dim delta As Integer = If(mvarDirection = Direction.Vertical, endPoint.X - mvarDragStart.X, endPoint.Y - mvarDragStart.Y)
            If delta <> 0 AndAlso Not mvarResizeSource Is Nothing Then mvarResizeSource.ResizeBarMoved(Me, delta)
        End Sub

    End Class

    ''' <summary>
    ''' Takes controls and hosted forms out of their parents.
    ''' </summary>
    Public NotInheritable Class ControlHelper

        Private Sub New()
        End Sub

        Public Shared Sub Remove(ByVal MyControls As Control.ControlCollection, ByVal MyControl As Control)
            If MyControls Is Nothing OrElse MyControl Is Nothing Then Exit Sub
            If MyControls.Contains(MyControl) Then MyControls.Remove(MyControl)
        End Sub

        Public Shared Sub RemoveForm(ByVal MyParent As Control, ByVal MyForm As Form)
            If MyParent Is Nothing OrElse MyForm Is Nothing Then Exit Sub
            Remove(MyParent.Controls, MyForm)
            If MyForm.Parent Is MyParent Then MyForm.Parent = Nothing
        End Sub

    End Class

End Namespace
