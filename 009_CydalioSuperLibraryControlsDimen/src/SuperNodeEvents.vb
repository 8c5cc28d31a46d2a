' Event argument classes pair a SuperNode or SuperLevel with a rectangle and a point supplied by
' whoever raises the event. The click variants carry only those three values. The drag and mouse
' variants also copy every field of an existing DragEventArgs or MouseEventArgs into their base
' class, so handlers see the original input data too. All added fields are set once in the
' constructor and exposed read-only.
#Region "SuperNode Events ..."
''' <summary>
''' Derives from plain EventArgs, so it carries no mouse button, click count or coordinates beyond
''' the point it is given.
''' </summary>
Public Class SuperNodeClickEventArgs
	Inherits EventArgs
	''''''''''''''''''''''''''''''''''''''''
	Private mvarSuperNode As SuperNode
	Private mvarBounds As Rectangle
	Private mvarPoint As Point
	''''''''''''''''''''''''''''''''''''''''
	Public Sub New(ByVal MySuperNode As SuperNode, ByVal MyBounds As Rectangle, ByVal MyPoint As Point)
		MyBase.New()
		mvarSuperNode = MySuperNode
		mvarBounds = MyBounds
		mvarPoint = MyPoint
	End Sub
	''''''''''''''''''''''''''''''''''''''''
	Public ReadOnly Property SuperNode() As SuperNode
		Get
			Return mvarSuperNode
		End Get
	End Property
	Public ReadOnly Property Bounds() As Rectangle
		Get
			Return mvarBounds
		End Get
	End Property
	Public ReadOnly Property SuperNodePoint() As Point
		Get
			Return mvarPoint
		End Get
	End Property
End Class
''' <summary>
''' Same shape as the node click arguments, but for a level.
''' </summary>
Public Class SuperLevelClickEventArgs
	Inherits EventArgs
	''''''''''''''''''''''''''''''''''''''''
	Private mvarSuperLevel As SuperLevel
	Private mvarBounds As Rectangle
	Private mvarPoint As Point
	''''''''''''''''''''''''''''''''''''''''
	Public Sub New(ByVal MySuperLevel As SuperLevel, ByVal MyBounds As Rectangle, ByVal MyPoint As Point)
		MyBase.New()
		mvarSuperLevel = MySuperLevel
		mvarBounds = MyBounds
		mvarPoint = MyPoint
	End Sub
	''''''''''''''''''''''''''''''''''''''''
	Public ReadOnly Property SuperLevel() As SuperLevel
		Get
			Return mvarSuperLevel
		End Get
	End Property
	Public ReadOnly Property Bounds() As Rectangle
		Get
			Return mvarBounds
		End Get
	End Property
	Public ReadOnly Property SuperLevelPoint() As Point
		Get
			Return mvarPoint
		End Get
	End Property
End Class
Public Class SuperNodeDragEventArgs
	Inherits DragEventArgs
	''''''''''''''''''''''''''''''''''''''''
	Private mvarSuperNode As SuperNode
	Private mvarBounds As Rectangle
	Private mvarPoint As Point
	''''''''''''''''''''''''''''''''''''''''
	Public Sub New(ByVal e As DragEventArgs, ByVal MySuperNode As SuperNode, ByVal MyBounds As Rectangle, ByVal MyPoint As Point)
		' The base is a new object built from e's values. A handler that sets Effect here changes
		' only this copy, and the raiser must copy it back to e for the drag to see it. e must not
		' be Nothing.
		MyBase.New(e.Data, e.KeyState, e.X, e.Y, e.AllowedEffect, e.Effect)
		mvarSuperNode = MySuperNode
		mvarBounds = MyBounds
		mvarPoint = MyPoint
	End Sub
	''''''''''''''''''''''''''''''''''''''''
	Public ReadOnly Property SuperNode() As SuperNode
		Get
			Return mvarSuperNode
		End Get
	End Property
	Public ReadOnly Property Bounds() As Rectangle
		Get
			Return mvarBounds
		End Get
	End Property
	Public ReadOnly Property SuperNodePoint() As Point
		Get
			Return mvarPoint
		End Get
	End Property
End Class
Public Class SuperNodeMouseEventArgs
	Inherits MouseEventArgs
	''''''''''''''''''''''''''''''''''''''''
	Private mvarSuperNode As SuperNode
	Private mvarBounds As Rectangle
	Private mvarPoint As Point
	''''''''''''''''''''''''''''''''''''''''
	Public Sub New(ByVal e As MouseEventArgs, ByVal MySuperNode As SuperNode, ByVal MyBounds As Rectangle, ByVal MyPoint As Point)
		' Copies button, click count, X, Y and wheel delta from e, which must not be Nothing.
		MyBase.New(e.Button, e.Clicks, e.X, e.Y, e.Delta)
		mvarSuperNode = MySuperNode
		mvarBounds = MyBounds
		mvarPoint = MyPoint
	End Sub
	''' <summary>
	''' Takes the same five mouse values one by one, for raising the event without an existing
	''' MouseEventArgs.
	''' </summary>
	Public Sub New(ByVal MyButton As System.Windows.Forms.MouseButtons, ByVal MyClicks As Integer, ByVal MyX As Integer, ByVal MyY As Integer, ByVal MyDelta As Integer, ByVal MySuperNode As SuperNode, ByVal MyBounds As Rectangle, ByVal MyPoint As Point)
		MyBase.New(MyButton, MyClicks, MyX, MyY, MyDelta)
		mvarSuperNode = MySuperNode
		mvarBounds = MyBounds
		mvarPoint = MyPoint
	End Sub
	''''''''''''''''''''''''''''''''''''''''
	Public ReadOnly Property SuperNode() As SuperNode
		Get
			Return mvarSuperNode
		End Get
	End Property
	Public ReadOnly Property Bounds() As Rectangle
		Get
			Return mvarBounds
		End Get
	End Property
	Public ReadOnly Property SuperNodePoint() As Point
		Get
			Return mvarPoint
		End Get
	End Property
End Class
Public Class SuperLevelDragEventArgs
	Inherits DragEventArgs
	''''''''''''''''''''''''''''''''''''''''
	Private mvarSuperLevel As SuperLevel
	Private mvarBounds As Rectangle
	Private mvarPoint As Point
	''''''''''''''''''''''''''''''''''''''''
	Public Sub New(ByVal e As DragEventArgs, ByVal MySuperLevel As SuperLevel, ByVal MyBounds As Rectangle, ByVal MyPoint As Point)
		' Like the node drag arguments, this builds a separate copy of e, so an Effect set by a
		' handler stays on the copy unless the raiser copies it back.
		MyBase.New(e.Data, e.KeyState, e.X, e.Y, e.AllowedEffect, e.Effect)
		mvarSuperLevel = MySuperLevel
		mvarBounds = MyBounds
		mvarPoint = MyPoint
	End Sub
	''''''''''''''''''''''''''''''''''''''''
	Public ReadOnly Property SuperLevel() As SuperLevel
		Get
			Return mvarSuperLevel
		End Get
	End Property
	Public ReadOnly Property Bounds() As Rectangle
		Get
			Return mvarBounds
		End Get
	End Property
	''' <summary>
	''' Returns the point passed as MyPoint, under the same SuperNodePoint name the node variants
	''' use.
	''' </summary>
	Public ReadOnly Property SuperNodePoint() As Point
		Get
			Return mvarPoint
		End Get
	End Property
End Class
#End Region
