''' <summary>
''' Mouse data for a level: the level, its bounds and the point, with the mouse event's values.
''' </summary>
Public Class SuperLevelMouseEventArgs
    Inherits MouseEventArgs

    ''' <summary>
    ''' The level and bounds are whatever the raiser passed. Nothing here checks that the point lies
    ''' within the bounds.
    ''' </summary>
    Private mvarSuperLevel As SuperLevel
    Private mvarBounds As Rectangle
    Private mvarPoint As Point

    Public Sub New(ByVal e As MouseEventArgs, ByVal MySuperLevel As SuperLevel, ByVal MyBounds As Rectangle, ByVal MyPoint As Point)
        ' Button, clicks, X, Y and delta are copied from the original event. X and Y therefore
        ' stay in that event's coordinates, while SuperLevelPoint holds the separate point the
        ' caller supplied.
        MyBase.New(e.Button, e.Clicks, e.X, e.Y, e.Delta)
        mvarSuperLevel = MySuperLevel
        mvarBounds = MyBounds
        mvarPoint = MyPoint
    End Sub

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

''' <summary>
''' A scroll bar's move: the new and old positions.
''' </summary>
Public Class ScrollPositionChangedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' The new value comes first, then the old. Passing them in the other order reverses the
    ''' reported direction of the scroll.
    ''' </summary>
    Public Sub New(ByVal NewValue As Integer, ByVal OldValue As Integer)
        Me.NewValue = NewValue
        Me.OldValue = OldValue
    End Sub

    ''' <summary>
    ''' Read-only auto properties, assigned only by the constructor.
    ''' </summary>
    Public ReadOnly Property NewValue As Integer
    Public ReadOnly Property OldValue As Integer
End Class

''' <summary>
''' Property-grid editor of SuperNode.ImageIndex: previews the node's image list entry.
''' </summary>
Friend Class SuperNodeIconEditor
    Inherits System.Drawing.Design.UITypeEditor

    ''' <summary>
    ''' Captured in GetEditStyle and reused by PaintValue. The preview therefore shows the image
    ''' list of the node last passed to GetEditStyle, and nothing is painted before that call.
    ''' </summary>
    Private mvarImageList As ImageList

    Public Overrides Function GetPaintValueSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        If context IsNot Nothing AndAlso TypeOf context.Instance Is SuperNode Then mvarImageList = CType(context.Instance, SuperNode).ImageList
        Return MyBase.GetEditStyle(context)
    End Function

    Public Overrides Sub PaintValue(ByVal e As System.Drawing.Design.PaintValueEventArgs)
        ' Nothing is drawn without a list or for a value that is not an Integer.
        If mvarImageList Is Nothing OrElse Not TypeOf e.Value Is Integer Then Return
        Dim myIndex As Integer = CInt(e.Value)
        ' Out-of-range indexes are skipped. For example, -1, or 3 with three images (valid indexes
        ' 0 to 2), draws nothing.
        If myIndex >= 0 AndAlso myIndex < mvarImageList.Images.Count Then e.Graphics.DrawImage(mvarImageList.Images(myIndex), e.Bounds)
    End Sub
End Class
