' Stacks SuperLevels as rows down an inner SuperTreeContainer, each row a line of equal-width
' SuperNodes, and paints, scrolls and hit-tests them. Setters and level-collection events call
' Recalculate, which sizes nodes and levels from SuperNodeSize and assigns Bounds in layout
' coordinates. Invalidate then runs the container paint handler, which picks the levels in view,
' sets their DrawBounds and draws their nodes. Mouse and drag handlers find the level and node
' under the pointer from those Bounds, DrawBounds and the last paint's level range, then raise
' events. DragOver keeps the dragged format name for DragDrop, and BuildString and ParseString
' round-trip four appearance settings.
Imports System.Xml
Imports System.Drawing.Drawing2D

Public Class SuperTree

    ''' <summary>
    ''' Signature of PropertyChanged. DragDrop raises it with the target SuperNode as MySender,
    ''' ItemDropped, and the dropped object. That object is passed as a call expression, so a
    ''' handler that assigns to MyData does not change anything the tree holds.
    ''' </summary>
    Public Delegate Sub PropertyChangeHandler(ByVal MySender As Object, ByVal MyProperty As PropertyEnum, ByRef MyData As Object)
    Public Event PropertyChanged As PropertyChangeHandler
    Public Enum PropertyEnum
        ''' <summary>
        ''' The value this class raises, from the drag-drop handler, after a drop on a connection or
        ''' solution node.
        ''' </summary>
        ItemDropped = 0
        ''' <summary>
        ''' No particular property: the start page passes it with the data dropped on its nodes.
        ''' </summary>
        UNDEFINED = 1
    End Enum

    ''' <summary>
    ''' Sizes 0 to 11 each pick a bold font in DefineNodeSize and a node width, spacing and shadow
    ''' in Recalculate. Small, Medium and Large use widths 120, 160 and 200. The W10 sizes keep
    ''' those widths but leave only 1 pixel between nodes and between levels.
    ''' </summary>
    Public Enum SuperNodeSizeEnum
        ' Short names of the three plain sizes. They stand first: of two names for one value,
        ' ToString gives the one declared last, so saved strings keep the NodeSize names.
        Small = 0
        Medium = 1
        Large = 2
        NodeSizeSmall = 0
        NodeSizeMedium = 1
        NodeSizeLarge = 2
        NodeSizeW10Small = 3
        NodeSizeW10Medium = 4
        NodeSizeW10Large = 5
        ''' <summary>
        ''' High and HighExtra add 10 and 15 to the half-height that Recalculate doubles, against 5
        ''' for the plain W10 sizes and 1 for the three sizes above.
        ''' </summary>
        NodeSizeW10SmallHigh = 6
        NodeSizeW10MediumHigh = 7
        NodeSizeW10LargeHigh = 8
        NodeSizeW10SmallHighExtra = 9
        NodeSizeW10MediumHighExtra = 10
        NodeSizeW10LargeHighExtra = 11
    End Enum

    ''' <summary>
    ''' Background of the container. OnSuperTreeContainerPaint fills it with these colours only when
    ''' mvarGradientMode is not None; with None that handler paints no fill of its own.
    ''' </summary>
    Protected mvarBackColour1 As Color
    Protected mvarBackColour2 As Color
    Protected mvarGradientMode As SuperLinearGradientMode

    ''' <summary>
    ''' Pixel height of the bold font chosen in DefineNodeSize. DrawSuperNodeText subtracts half of
    ''' it to place single-line captions, and DefineNodeSize compares it with the image height to
    ''' set the gap fields below.
    ''' </summary>
    Protected mvarTextHeight As Integer
    ''' <summary>
    ''' The image slot is fixed at 16 by 16 in the constructor, and Recalculate builds the node
    ''' height around mvarImageHeight rather than around the images actually drawn.
    ''' </summary>
    Protected mvarImageHeight As Integer
    Protected mvarImageWidth As Integer
    ''' <summary>
    ''' Extra space above and below the image, so that a text line taller than the image still fits.
    ''' DefineNodeSize splits the difference between the two heights across top and bottom.
    ''' </summary>
    Protected mvarImageGapTopExtra As Integer
    Protected mvarImageGapBottomExtra As Integer
    Protected mvarImageGapLeftExtra As Integer
    Protected mvarImageGapRightExtra As Integer

    Protected mvarLevelHeight As Integer    'Specifies the height of a SuperLevel.
    Protected mvarNodeHeight As Integer     'Specifies the height of a SuperNode.
    Protected mvarNodeWidth As Integer      'Specifies the width of a SuperNode.
    Protected mvarNodeHSpace As Integer     'Specifies the horizontal space between SuperNodes.
    Protected mvarNodeVSpace As Integer     'Specifies the vertical space between SuperLevels.
    ''' <summary>
    ''' Added to the node width, node height and level height in Recalculate when mvarIncludeShadow
    ''' is set. It is 2 for the Small sizes and 0 for all others.
    ''' </summary>
    Protected mvarNodeShadowDepth As Integer 'Specifies the depth of a shadow in pixels.

    Protected mvarSuperNodeSize As SuperNodeSizeEnum
    ''' <summary>
    ''' Owned collection, created once in the constructor with this tree as owner. Its change events
    ''' drive the layout through the handlers in the Level collection region.
    ''' </summary>
    Protected mvarSuperLevels As SuperLevels    'A collection of Superlevels
    Protected mvarRecalculate As Boolean
    ''' <summary>
    ''' True from the constructor. It adds the shadow depth in Recalculate, and it makes
    ''' DrawSuperNode use its coloured branch with a rectangle 2 pixels smaller instead of the plain
    ''' fill.
    ''' </summary>
    Protected mvarIncludeShadow As Boolean
    ''' <summary>
    ''' Data format name chosen by the last DragOver over a connection or solution node, or empty.
    ''' DragDrop fetches the dropped object with it, so a drop relies on a preceding DragOver.
    ''' </summary>
    Protected mvarFormatString As String

    ''' <summary>
    ''' Inclusive indexes of the first and last levels in view, written by each paint. When the tree
    ''' is scrolled, the press and move hit tests walk only this range, so they see the levels of
    ''' the last painted frame. A StartLevel greater than EndLevel means no level is in view.
    ''' </summary>
    Protected mvarStartLevel As Integer         'This is the start level to draw
    Protected mvarEndLevel As Integer           'This is the end level to draw

    ''' <summary>
    ''' The mouse handlers raise the node events with the node's DrawBounds and the pointer in
    ''' container coordinates. They raise the level events with the level's layout Bounds.
    ''' </summary>
    Public Event SuperNodeClick(ByVal MySender As Object, ByVal e As SuperNodeClickEventArgs)
    Public Event SuperNodeMouseDown(ByVal MySender As Object, ByVal e As SuperNodeMouseEventArgs)
    Public Event SuperNodeMouseUp(ByVal MySender As Object, ByVal e As SuperNodeMouseEventArgs)
    Public Event SuperNodeMouseMove(ByVal MySender As Object, ByVal e As SuperNodeMouseEventArgs)
    Public Event SuperNodeDragOver(ByVal MySender As Object, ByVal e As SuperNodeDragEventArgs)
    Public Event SuperNodeDragDrop(ByVal MySender As Object, ByVal e As SuperNodeDragEventArgs)

    Public Event SuperLevelClick(ByVal MySender As Object, ByVal e As SuperLevelClickEventArgs)
    Public Event SuperLevelMouseDown(ByVal MySender As Object, ByVal e As SuperLevelMouseEventArgs)
    Public Event SuperLevelMouseUp(ByVal MySender As Object, ByVal e As SuperLevelMouseEventArgs)
    Public Event SuperLevelMouseMove(ByVal MySender As Object, ByVal e As SuperLevelMouseEventArgs)
    Public Event SuperLevelDragOver(ByVal MySender As Object, ByVal e As SuperLevelDragEventArgs)
    Public Event SuperLevelDragDrop(ByVal MySender As Object, ByVal e As SuperLevelDragEventArgs)

    ''' <summary>
    ''' InitializeComponent must run first because it creates SuperTreeContainerControl, which the
    ''' following lines wire to this tree. Layout fields such as mvarNodeWidth stay zero until the
    ''' first Recalculate, which a resize, a level insertion or a changed appearance property
    ''' triggers.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()

        mvarFormatString = ""
        mvarIncludeShadow = True

        ' Gives the container its back-reference. The paint handler is attached here with
        ' AddHandler, while the mouse and drag handlers use Handles clauses.
        Me.SuperTreeContainerControl.SuperTree = Me
        AddHandler Me.SuperTreeContainerControl.Paint, New PaintEventHandler(AddressOf OnSuperTreeContainerPaint)

        Me.mvarImageHeight = 16
        Me.mvarImageWidth = 16
        Me.mvarImageGapTopExtra = 0
        Me.mvarImageGapBottomExtra = 0
        Me.mvarImageGapLeftExtra = 2
        Me.mvarImageGapRightExtra = 2

        ' Set before DefineNodeSize reads it at the end of the constructor.
        Me.mvarSuperNodeSize = SuperNodeSizeEnum.NodeSizeSmall

        ' Both gradient colours take the BackColor in effect at this point. DefineBackColor
        ' changes the base BackColor at the end of the constructor, so they do not pick up that
        ' later colour.
        Me.mvarBackColour1 = Me.BackColor
        Me.mvarBackColour2 = Me.BackColor
        Me.mvarGradientMode = SuperLinearGradientMode.None

        ' The handlers pair up: the Clearing and Removing handlers detach levels, while the
        ' Inserted, Cleared and Removed handlers run Recalculate and repaint.
        Me.mvarSuperLevels = New SuperLevels(Me)
        AddHandler Me.mvarSuperLevels.Clearing, New LevelCollectionClear(AddressOf OnClearingLevels)
        AddHandler Me.mvarSuperLevels.Cleared, New LevelCollectionClear(AddressOf OnClearedLevels)
        AddHandler Me.mvarSuperLevels.Inserting, New LevelCollectionChange(AddressOf OnInsertingLevel)
        AddHandler Me.mvarSuperLevels.Inserted, New LevelCollectionChange(AddressOf OnInsertedLevel)
        AddHandler Me.mvarSuperLevels.Removing, New LevelCollectionChange(AddressOf OnRemovingLevel)
        AddHandler Me.mvarSuperLevels.Removed, New LevelCollectionChange(AddressOf OnRemovedLevel)

        ' Runs with the default NodeSizeSmall, so the control font becomes the bold form of its
        ' current font at the same size, and the image gaps are set from that font's height.
        Me.DefineNodeSize()
        Me.DefineBackColor(Color.FromArgb(193, 219, 255))
    End Sub

    ''' <summary>
    ''' Read-only view of mvarFormatString for handlers of PropertyChanged.
    ''' </summary>
    Public ReadOnly Property FormatString() As String
        Get
            Return Me.mvarFormatString
        End Get
    End Property

    ''' <summary>
    ''' Content visibility makes the designer serialize the levels inside the collection instead of
    ''' assigning a collection, which fits a property without a setter.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Category("SuperTree")> _
    Public ReadOnly Property SuperLevels() As SuperLevels
        Get
            Return Me.mvarSuperLevels
        End Get
    End Property

    ''' <summary>
    ''' The setter re-lays out and repaints only on a real change. It does not call DefineNodeSize,
    ''' so the font and mvarTextHeight keep the values from the last DefineNodeSize call, while
    ''' widths and spacing follow the new size.
    ''' </summary>
    Public Overridable Property SuperNodeSize() As SuperNodeSizeEnum
        Get
            Return Me.mvarSuperNodeSize
        End Get
        Set(ByVal Value As SuperNodeSizeEnum)
            If Not Me.mvarSuperNodeSize = Value Then
                Me.mvarSuperNodeSize = Value
                Me.Recalculate()
                Me.Invalidate(True)
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SuperTreeContainer() As SuperTreeContainer
        Get
            Return Me.SuperTreeContainerControl
        End Get
    End Property

    ''' <summary>
    ''' Changing either colour re-runs Recalculate and repaints this control and its children.
    ''' Color.Equals also compares the colour's name, so setting a named colour to its unnamed ARGB
    ''' twin still counts as a change.
    ''' </summary>
    Public Property BackColor1() As Color
        Get
            Return Me.mvarBackColour1
        End Get
        Set(ByVal Value As Color)
            If Not Me.mvarBackColour1.Equals(Value) Then
                Me.mvarBackColour1 = Value
                Me.Recalculate()
                Me.Invalidate(True)
            End If
        End Set
    End Property

    Public Property BackColor2() As Color
        Get
            Return Me.mvarBackColour2
        End Get
        Set(ByVal Value As Color)
            If Not Me.mvarBackColour2.Equals(Value) Then
                Me.mvarBackColour2 = Value
                Me.Recalculate()
                Me.Invalidate(True)
            End If
        End Set
    End Property

    Public Property GradientMode() As SuperLinearGradientMode
        Get
            Return Me.mvarGradientMode
        End Get
        Set(ByVal Value As SuperLinearGradientMode)
            If Not Me.mvarGradientMode = Value Then
                Me.mvarGradientMode = Value
                Me.Recalculate()
                Me.Invalidate(True)
            End If
        End Set
    End Property

#Region "Level collection"

    ''' <summary>
    ''' Clears the back-reference of every level before the collection is emptied. The count test
    ''' skips the loop when the collection is already empty.
    ''' </summary>
    Protected Overridable Sub OnClearingLevels()
        If (Me.mvarSuperLevels.Count > 0) Then
            For Each myLevel As SuperLevel In Me.mvarSuperLevels
                Me.RemoveSuperLevel(myLevel)
            Next
        End If
    End Sub

    Protected Overridable Sub OnClearedLevels()
        Me.Recalculate()
        Me.Invalidate(True)
    End Sub

    ''' <summary>
    ''' Does nothing beyond the null test, leaving overrides a place to act before a level joins.
    ''' </summary>
    Protected Overridable Sub OnInsertingLevel(ByVal MyIndex As Integer, ByVal MyLevel As SuperLevel)
        If MyLevel Is Nothing Then Exit Sub
    End Sub

    ''' <summary>
    ''' Hooks the level's changes, so nodes the level later reports get hooked in
    ''' OnLevelPropertyChanged. It then gives the level this tree as owner and re-lays out
    ''' everything, since an insertion at any index shifts the Y and Index of each later level.
    ''' </summary>
    Protected Overridable Sub OnInsertedLevel(ByVal MyIndex As Integer, ByVal MyLevel As SuperLevel)
        If MyLevel Is Nothing Then Exit Sub

        AddHandler MyLevel.PropertyChanged, New SuperLevel.PropChangeHandler(AddressOf OnLevelPropertyChanged)

        Me.AddSuperLevel(MyLevel)
        Me.Recalculate()
        Me.Invalidate(True)
    End Sub

    Protected Overridable Sub OnRemovingLevel(ByVal MyIndex As Integer, ByVal MyLevel As SuperLevel)
        If MyLevel Is Nothing Then Exit Sub

        ' RemoveHandler with a fresh delegate finds the one added in OnInsertedLevel, because
        ' delegates compare equal when they name the same method on the same object.
        RemoveHandler MyLevel.PropertyChanged, New SuperLevel.PropChangeHandler(AddressOf OnLevelPropertyChanged)

        Me.RemoveSuperLevel(MyLevel)
    End Sub

    ''' <summary>
    ''' Layout runs here, after the removal, so the removed level no longer takes a row and the
    ''' levels below it move up by one level height plus spacing.
    ''' </summary>
    Protected Overridable Sub OnRemovedLevel(ByVal MyIndex As Integer, ByVal MyLevel As SuperLevel)
        If MyLevel Is Nothing Then Exit Sub
        Me.Recalculate()
        Me.Invalidate(True)
    End Sub

#End Region

    ''' <summary>
    ''' Called through the handler that OnLevelPropertyChanged attaches to each node. ImageIndex,
    ''' HeaderBounds and Bounds changes re-run the whole layout before repainting. Colour, font,
    ''' caption, text-bounds and image-position changes repaint only the node's Bounds area,
    ''' children included. Tag, Navigate, FromPath, ImageBounds and HeaderLevels do nothing.
    ''' </summary>
    Protected Overridable Sub OnNodePropertyChanged(ByVal MyNode As SuperNode, ByVal MyProperty As SuperNode.Property, ByVal MyValue As Object)
        Select Case MyProperty
            Case SuperNode.Property.ImageIndex
                Me.Recalculate()
                Me.SuperTreeContainerControl.Invalidate(MyNode.Bounds, True)

            Case SuperNode.Property.Tag

            Case SuperNode.Property.Navigate

            Case SuperNode.Property.Caption
                Me.SuperTreeContainerControl.Invalidate(MyNode.Bounds, True)

            Case SuperNode.Property.TextBounds
                Me.SuperTreeContainerControl.Invalidate(MyNode.Bounds, True)

            Case SuperNode.Property.BackColor1
                Me.SuperTreeContainerControl.Invalidate(MyNode.Bounds, True)

            Case SuperNode.Property.FromPath

            Case SuperNode.Property.BackColor2
                Me.SuperTreeContainerControl.Invalidate(MyNode.Bounds, True)

            Case SuperNode.Property.GradientMode
                Me.SuperTreeContainerControl.Invalidate(MyNode.Bounds, True)

            Case SuperNode.Property.ImageBounds

            Case SuperNode.Property.HeaderBounds
                Me.Recalculate()
                Me.SuperTreeContainerControl.Invalidate(MyNode.Bounds, True)

            Case SuperNode.Property.Bounds
                Me.Recalculate()
                Me.SuperTreeContainerControl.Invalidate(MyNode.Bounds, True)

            Case SuperNode.Property.HeaderLevels

            Case SuperNode.Property.BorderColor
                Me.SuperTreeContainerControl.Invalidate(MyNode.Bounds, True)

            Case SuperNode.Property.ForeColor
                Me.SuperTreeContainerControl.Invalidate(MyNode.Bounds, True)

            Case SuperNode.Property.Font
                Me.SuperTreeContainerControl.Invalidate(MyNode.Bounds, True)

            Case SuperNode.Property.ImagePosition
                Me.SuperTreeContainerControl.Invalidate(MyNode.Bounds, True)
        End Select
    End Sub

    ''' <summary>
    ''' Repaints one node's Bounds area, optionally after a full re-layout. The scroll position is
    ''' saved as the negated scroll bar values, the same non-positive form that OnMouseWheel and the
    ''' paint handler use. It is put back after Recalculate, which sets CustomScrollArea to zero
    ''' before the new size. Any exception there is swallowed, so the invalidation still happens.
    ''' </summary>
    Public Sub Redraw(ByVal MyNode As SuperNode, Optional ByVal MyRecalculate As Boolean = False)
        If MyRecalculate Then
            Try
                Dim myPoint As Point = New Point()

                ' Both bars must exist. Otherwise the saved point stays (0, 0) and is not written
                ' back.
                If Not Me.mvarHScroll Is Nothing AndAlso Not Me.mvarVScroll Is Nothing Then myPoint = New Point(-Me.mvarHScroll.Value, -Me.mvarVScroll.Value)

                Me.Recalculate()

                If Not Me.mvarHScroll Is Nothing AndAlso Not Me.mvarVScroll Is Nothing Then Me.CustomScrollPosition = myPoint
            Catch ex As Exception
                'Move on
            End Try
        End If
        Me.SuperTreeContainerControl.Invalidate(MyNode.Bounds, True)
    End Sub

    ''' <summary>
    ''' Whole-control redraw. Unlike the node overload it re-lays out by default.
    ''' </summary>
    Public Sub Redraw(Optional ByVal MyRecalculate As Boolean = True)
        If MyRecalculate Then Me.Recalculate()
        Me.Invalidate(True)
    End Sub

    ''' <summary>
    ''' Only the SuperNode notification acts. The node carried in MyValue gets OnNodePropertyChanged
    ''' hooked, the layout is redone, and the level's area is repainted. The test compares the exact
    ''' runtime type, so a value of a class derived from SuperNode is ignored. The other cases
    ''' change nothing.
    ''' </summary>
    Protected Overridable Sub OnLevelPropertyChanged(ByVal MyLevel As SuperLevel, ByVal MyProperty As SuperLevel.Property, ByVal MyValue As Object)
        If MyLevel Is Nothing Then Exit Sub

        Select Case MyProperty
        Case SuperLevel.Property.Bounds

        Case SuperLevel.Property.SuperNode
            If Not MyValue.GetType Is GetType(SuperNode) Then Exit Sub
            Dim myNode As SuperNode = CType(MyValue, SuperNode)
            AddHandler myNode.PropertyChanged, New SuperNode.PropChangeHandler(AddressOf OnNodePropertyChanged)
            Me.Recalculate()
            Me.SuperTreeContainerControl.Invalidate(MyLevel.Bounds, True)

        Case SuperLevel.Property.DefineParentMultiCode
            If Not MyValue.GetType Is GetType(SuperNode) Then Exit Sub

        Case SuperLevel.Property.MultiCodeButtonBounds
            If Not MyValue.GetType Is GetType(SuperNode) Then Exit Sub

        Case SuperLevel.Property.MultiCodeButtonImagePosition
            If Not MyValue.GetType Is GetType(SuperNode) Then Exit Sub

        Case SuperLevel.Property.Caption

        Case SuperLevel.Property.Tag

        End Select
    End Sub

    ''' <summary>
    ''' Overridable hook for the control's own BackColor. It does not touch the two gradient
    ''' colours.
    ''' </summary>
    Protected Overridable Sub DefineBackColor(ByVal MyBackColor As Color)
        MyBase.BackColor = MyBackColor
    End Sub

    ''' <summary>
    ''' Picks a bold font from the size preset, stores it as the control font and derives the image
    ''' gaps from its height. The Small sizes keep the base point size, Medium and W10Medium add 2,
    ''' and MediumHigh, MediumHighExtra and all the Large sizes add 4. Any failure, such as a font
    ''' that cannot be created, is swallowed and leaves the earlier font and gaps.
    ''' </summary>
    Protected Overridable Sub DefineNodeSize()
        Try
            Dim myFont As Font = New Font(MyBase.Font.FontFamily, MyBase.Font.Size, FontStyle.Bold, GraphicsUnit.Point)
            Select Case Me.mvarSuperNodeSize
            Case SuperNodeSizeEnum.NodeSizeSmall
                myFont = New Font(MyBase.Font.FontFamily, MyBase.Font.Size, FontStyle.Bold, GraphicsUnit.Point)
            Case SuperNodeSizeEnum.NodeSizeW10Small
                myFont = New Font(MyBase.Font.FontFamily, MyBase.Font.Size, FontStyle.Bold, GraphicsUnit.Point)
            Case SuperNodeSizeEnum.NodeSizeW10SmallHigh
                myFont = New Font(MyBase.Font.FontFamily, MyBase.Font.Size, FontStyle.Bold, GraphicsUnit.Point)
            Case SuperNodeSizeEnum.NodeSizeW10SmallHighExtra
                myFont = New Font(MyBase.Font.FontFamily, MyBase.Font.Size, FontStyle.Bold, GraphicsUnit.Point)

            Case SuperNodeSizeEnum.NodeSizeMedium
                myFont = New Font(MyBase.Font.FontFamily, MyBase.Font.Size + 2, FontStyle.Bold, GraphicsUnit.Point)
            Case SuperNodeSizeEnum.NodeSizeW10Medium
                myFont = New Font(MyBase.Font.FontFamily, MyBase.Font.Size + 2, FontStyle.Bold, GraphicsUnit.Point)
            Case SuperNodeSizeEnum.NodeSizeW10MediumHigh
                myFont = New Font(MyBase.Font.FontFamily, MyBase.Font.Size + 4, FontStyle.Bold, GraphicsUnit.Point)
            Case SuperNodeSizeEnum.NodeSizeW10MediumHighExtra
                myFont = New Font(MyBase.Font.FontFamily, MyBase.Font.Size + 4, FontStyle.Bold, GraphicsUnit.Point)

            Case SuperNodeSizeEnum.NodeSizeLarge
                myFont = New Font(MyBase.Font.FontFamily, MyBase.Font.Size + 4, FontStyle.Bold, GraphicsUnit.Point)
            Case SuperNodeSizeEnum.NodeSizeW10Large
                myFont = New Font(MyBase.Font.FontFamily, MyBase.Font.Size + 4, FontStyle.Bold, GraphicsUnit.Point)
            Case SuperNodeSizeEnum.NodeSizeW10LargeHigh
                myFont = New Font(MyBase.Font.FontFamily, MyBase.Font.Size + 4, FontStyle.Bold, GraphicsUnit.Point)
            Case SuperNodeSizeEnum.NodeSizeW10LargeHighExtra
                myFont = New Font(MyBase.Font.FontFamily, MyBase.Font.Size + 4, FontStyle.Bold, GraphicsUnit.Point)
            End Select

            'Get the text height
            If Not myFont Is Nothing Then
                MyBase.Font = myFont
            Else
                myFont = MyBase.Font
            End If

            ' Font.Height is the font's line spacing in pixels, which is what the gap calculation
            ' compares with the 16-pixel image.
            Me.mvarTextHeight = myFont.Height
            ' When the image is at least as tall as the text, no padding is needed. Otherwise the
            ' difference is split, with CInt rounding half to even. Text 19 with image 16 gives 3,
            ' so the top is CInt(1.5) = 2 and the bottom 1. Text 21 gives 5, so the top is
            ' CInt(2.5) = 2 and the bottom 3.
            If (Me.mvarImageHeight >= Me.mvarTextHeight) Then
                mvarImageGapTopExtra = 0
                mvarImageGapBottomExtra = 0
            Else
                Dim myTotalExtra As Integer = (Me.mvarTextHeight - mvarImageHeight)
                mvarImageGapTopExtra = CInt(myTotalExtra / 2)
                mvarImageGapBottomExtra = myTotalExtra - mvarImageGapTopExtra
            End If
        Catch ex As Exception
            'Move on
        End Try
    End Sub

    ''' <summary>
    ''' Derives sizes from the preset, then places every level and node in layout coordinates and
    ''' sets the scroll area. Half a node's height is 1 + top gap + image height + bottom gap + the
    ''' preset's level shadow, and the level height is twice that plus 4. For NodeSizeSmall with no
    ''' gaps: 1 + 16 + 1 = 18, node height 36, level height 40. With the shadow, the width is 122
    ''' and the level height 42, so levels sit at Y 0, 52 and 104 with 10 pixels of spacing.
    ''' </summary>
    Protected Overridable Sub Recalculate()
        ' Cleared first, so an empty tree ends with no scroll area: the early exits below return
        ' before the real size is set.
        Me.CustomScrollArea = New System.Drawing.Size(0, 0)
        Dim myLevelShadowHeight As Integer = 1
        Dim myImageCenterHeight As Integer = 1
        myImageCenterHeight += mvarImageGapTopExtra
        myImageCenterHeight += mvarImageHeight
        myImageCenterHeight += mvarImageGapBottomExtra

        Select Case Me.mvarSuperNodeSize
        Case SuperNodeSizeEnum.NodeSizeSmall
            Me.mvarNodeWidth = 120
            Me.mvarNodeHSpace = 6
            Me.mvarNodeVSpace = 10
            Me.mvarNodeShadowDepth = 2
            myLevelShadowHeight = 1
        Case SuperNodeSizeEnum.NodeSizeMedium
            Me.mvarNodeWidth = 160
            Me.mvarNodeHSpace = 8
            Me.mvarNodeVSpace = 12
            Me.mvarNodeShadowDepth = 0
            myLevelShadowHeight = 1
        Case SuperNodeSizeEnum.NodeSizeLarge
            Me.mvarNodeWidth = 200
            Me.mvarNodeHSpace = 10
            Me.mvarNodeVSpace = 14
            Me.mvarNodeShadowDepth = 0
            myLevelShadowHeight = 1
        Case SuperNodeSizeEnum.NodeSizeW10Small
            Me.mvarNodeWidth = 120
            Me.mvarNodeHSpace = 1
            Me.mvarNodeVSpace = 1
            Me.mvarNodeShadowDepth = 2
            myLevelShadowHeight = 5
        Case SuperNodeSizeEnum.NodeSizeW10Medium
            Me.mvarNodeWidth = 160
            Me.mvarNodeHSpace = 1
            Me.mvarNodeVSpace = 1
            Me.mvarNodeShadowDepth = 0
            myLevelShadowHeight = 5
        Case SuperNodeSizeEnum.NodeSizeW10Large
            Me.mvarNodeWidth = 200
            Me.mvarNodeHSpace = 1
            Me.mvarNodeVSpace = 1
            Me.mvarNodeShadowDepth = 0
            myLevelShadowHeight = 5
        Case SuperNodeSizeEnum.NodeSizeW10SmallHigh
            Me.mvarNodeWidth = 120
            Me.mvarNodeHSpace = 1
            Me.mvarNodeVSpace = 1
            Me.mvarNodeShadowDepth = 2
            myLevelShadowHeight = 10
        Case SuperNodeSizeEnum.NodeSizeW10MediumHigh
            Me.mvarNodeWidth = 160
            Me.mvarNodeHSpace = 1
            Me.mvarNodeVSpace = 1
            Me.mvarNodeShadowDepth = 0
            myLevelShadowHeight = 10
        Case SuperNodeSizeEnum.NodeSizeW10LargeHigh
            Me.mvarNodeWidth = 200
            Me.mvarNodeHSpace = 1
            Me.mvarNodeVSpace = 1
            Me.mvarNodeShadowDepth = 0
            myLevelShadowHeight = 10
        Case SuperNodeSizeEnum.NodeSizeW10SmallHighExtra
            Me.mvarNodeWidth = 120
            Me.mvarNodeHSpace = 1
            Me.mvarNodeVSpace = 1
            Me.mvarNodeShadowDepth = 2
            myLevelShadowHeight = 15
        Case SuperNodeSizeEnum.NodeSizeW10MediumHighExtra
            Me.mvarNodeWidth = 160
            Me.mvarNodeHSpace = 1
            Me.mvarNodeVSpace = 1
            Me.mvarNodeShadowDepth = 0
            myLevelShadowHeight = 15
        Case SuperNodeSizeEnum.NodeSizeW10LargeHighExtra
            Me.mvarNodeWidth = 200
            Me.mvarNodeHSpace = 1
            Me.mvarNodeVSpace = 1
            Me.mvarNodeShadowDepth = 0
            myLevelShadowHeight = 15
        End Select

        myImageCenterHeight += myLevelShadowHeight

        ' Holds half the level height, meaning the half node height plus 2.
        Dim myLevelWidth As Integer
        myLevelWidth += myImageCenterHeight
        myLevelWidth += 2

        ' Node rectangles do not use mvarNodeHeight. RecalculateSuperNodes gives each node the
        ' level height minus 2.
        Me.mvarNodeHeight = myImageCenterHeight * 2
        Me.mvarLevelHeight = myLevelWidth * 2

        If Me.mvarIncludeShadow Then
            Me.mvarNodeWidth += Me.mvarNodeShadowDepth
            Me.mvarNodeHeight += Me.mvarNodeShadowDepth
            Me.mvarLevelHeight += Me.mvarNodeShadowDepth
        End If

        If mvarSuperLevels Is Nothing Then Exit Sub
        If Me.mvarSuperLevels.Count <= 0 Then Exit Sub

        Dim myY As Integer = 0
        ' Every level gets the same width, either the widest row's or the control's, so levels
        ' form uniform rows.
        Dim myLevelWidth2 As Integer = Me.GetRequiredWidth

        Dim myIndex As Integer = 0

        For Each myLevel As SuperLevel In mvarSuperLevels
            Dim myRectangle As Rectangle = New Rectangle(0, myY, myLevelWidth2, Me.mvarLevelHeight)
            myLevel.Bounds = myRectangle
            ' A rectangle with negative size contains no point. Until the next paint sets real
            ' DrawBounds, this level and its nodes cannot be hit by the tests that use DrawBounds.
            myLevel.DrawBounds = New Rectangle(-1, -1, -999, -999)
            myLevel.Index = myIndex

            Me.RecalculateSuperNodes(myLevel)

            myY += (mvarLevelHeight + Me.mvarNodeVSpace)
            myIndex += 1
        Next

        ' The height includes the spacing after the last level, so three Small levels with shadow
        ' give 3 × 52 = 156.
        Me.CustomScrollArea = New System.Drawing.Size(myLevelWidth2, myY)
    End Sub

    ''' <summary>
    ''' Lays the level's nodes left to right from the level's X, 1 pixel below its top and 2 pixels
    ''' shorter, so each node keeps a pixel free above and below. With the Small preset and shadow,
    ''' node X runs 0, 128, 256 (width 122 plus spacing 6). Index records each node's position in
    ''' its level.
    ''' </summary>
    Protected Sub RecalculateSuperNodes(ByVal MyLevel As SuperLevel)
        If MyLevel.SuperNodes Is Nothing Then Exit Sub
        If MyLevel.SuperNodes.Count <= 0 Then Exit Sub

        Dim myLevelBounds As Rectangle = MyLevel.Bounds
        Dim myX As Integer = myLevelBounds.X
        Dim myY As Integer = myLevelBounds.Y + 1

        Dim myIndex As Integer = 0
        For Each mySuperNode As SuperNode In MyLevel.SuperNodes
            Dim myRectangle As Rectangle = New Rectangle(myX, myY, Me.mvarNodeWidth, myLevelBounds.Height - 2)
            mySuperNode.Bounds = myRectangle
            mySuperNode.DrawBounds = New Rectangle(-1, -1, -999, -999)
            mySuperNode.Index = myIndex

            myX += (Me.mvarNodeWidth + Me.mvarNodeHSpace)
            myIndex += 1
        Next
    End Sub

    ''' <summary>
    ''' Width of the widest row, counting the spacing after its last node, but never less than the
    ''' control's width. Five Small nodes with shadow need 5 × 128 = 640 pixels. It returns the
    ''' control width when there are no levels.
    ''' </summary>
    Protected Overridable Function GetRequiredWidth() As Integer
        If mvarSuperLevels Is Nothing Then
            Return (Me.Width)
        End If

        If mvarSuperLevels.Count <= 0 Then
            Return (Me.Width)
        End If

        Dim myWidth As Integer = Me.Width

        For Each mylevel As SuperLevel In mvarSuperLevels
            If mylevel.SuperNodes.Count > 0 Then
                If myWidth < (mylevel.SuperNodes.Count * (Me.mvarNodeWidth + Me.mvarNodeHSpace)) Then
                    myWidth = (mylevel.SuperNodes.Count * (Me.mvarNodeWidth + Me.mvarNodeHSpace))
                End If
            End If
        Next

        Return myWidth
    End Function

    ''' <summary>
    ''' Back-reference, set when a level is inserted and cleared when it is removed or the
    ''' collection is cleared.
    ''' </summary>
    Protected Overridable Sub AddSuperLevel(ByVal MyLevel As SuperLevel)
        If MyLevel Is Nothing Then Exit Sub
        MyLevel.SuperTree = Me
    End Sub

    Protected Overridable Sub RemoveSuperLevel(ByVal MyLevel As SuperLevel)
        If MyLevel Is Nothing Then Exit Sub
        MyLevel.SuperTree = Nothing
    End Sub

    ''' <summary>
    ''' Fills each node's layout Bounds with the InactiveCaptionText system colour, with no border,
    ''' text or image.
    ''' </summary>
    Protected Overridable Sub DrawNodes(ByVal MyLevel As SuperLevel, ByVal e As System.Windows.Forms.PaintEventArgs)
        If MyLevel.SuperNodes Is Nothing Then Exit Sub
        If MyLevel.SuperNodes.Count <= 0 Then Exit Sub

        Dim myBrush As SolidBrush = New SolidBrush(System.Drawing.SystemColors.InactiveCaptionText)
        If Not myBrush Is Nothing Then
            For Each mySuperNode As SuperNode In MyLevel.SuperNodes
                e.Graphics.FillRectangle(myBrush, mySuperNode.Bounds)
            Next
            myBrush.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' The control width is the floor of GetRequiredWidth, so a resize can widen or narrow every
    ''' level and has to re-run the layout.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        Me.Recalculate()
        Me.Invalidate(True)
    End Sub

    ''' <summary>
    ''' Scrolls only vertically, by a fixed step per wheel event. The position is non-positive: 0 is
    ''' the top and -MaximumVScroll the bottom. A delta smaller than one notch (120) is ignored, and
    ''' a larger delta still moves a single step.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        MyBase.OnMouseWheel(e)

        Try
            If e.Delta >= 120 OrElse e.Delta <= -120 Then
                Dim myPoint As Point = Me.CustomScrollPosition
                ' The step is the system's wheel lines times 6 pixels, in the delta's direction.
                ' With 3 lines, a turn toward the user moves from Y 0 to -18, and a turn away
                ' moves back up.
                Dim myY As Integer = myPoint.Y + ((SystemInformation.MouseWheelScrollLines * 6 * (Math.Sign(e.Delta))))

                If myY > 0 Then 'disallow scrolling up above original origin
                    myY = 0
                End If

                If myY < -Me.MaximumVScroll Then 'disallow scrolling below original bottom
                    myY = -Me.MaximumVScroll
                End If

                Me.CustomScrollPosition = New Point(myPoint.X, myY)
            End If
        Catch ex As Exception
            'Move along
        End Try
    End Sub

    ''' <summary>
    ''' Two hit-test paths. At scroll (0, 0) it walks every level using DrawBounds, which are then
    ''' container coordinates. Otherwise it walks the last painted range and converts the pointer to
    ''' layout coordinates by subtracting the non-positive scroll position. Each node under the
    ''' pointer raises SuperNodeMouseDown. The level event goes out only when no node was hit and
    ''' the level has at least one node.
    ''' </summary>
    Protected Overridable Sub OnSuperTreeContainerMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SuperTreeContainerControl.MouseDown
        If mvarSuperLevels Is Nothing Then Exit Sub
        If mvarSuperLevels.Count <= 0 Then Exit Sub

        Dim myNodeFound As Boolean = False

        If Me.CustomScrollPosition = New Point(0, 0) Then
            For Each mySuperLevel As SuperLevel In mvarSuperLevels
                myNodeFound = False
                If mySuperLevel.DrawBounds.Contains(e.X, e.Y) Then
                    If Not mySuperLevel.SuperNodes Is Nothing Then
                        If mySuperLevel.SuperNodes.Count > 0 Then
                            For Each mySuperNode As SuperNode In mySuperLevel.SuperNodes
                                If mySuperNode.DrawBounds.Contains(e.X, e.Y) Then
                                    'Raise the node pressed event
                                    RaiseEvent SuperNodeMouseDown(Me, New SuperNodeMouseEventArgs(e, mySuperNode, mySuperNode.DrawBounds, New Point(e.X, e.Y)))
                                    myNodeFound = True
                                End If
                            Next
                            If Not myNodeFound Then RaiseEvent SuperLevelMouseDown(Me, New SuperLevelMouseEventArgs(e, mySuperLevel, mySuperLevel.Bounds, New Point(e.X, e.Y)))
                        End If
                    End If
                End If
            Next
        Else
            Dim myPoint As Point = Me.CustomScrollPosition
            ' If StartLevel exceeds EndLevel after the last paint, the loop is skipped.
            For myIndex As Integer = Me.mvarStartLevel To Me.mvarEndLevel
                myNodeFound = False
                Dim mySuperLevel As SuperLevel = mvarSuperLevels(myIndex)
                If Not mySuperLevel Is Nothing Then
                    ' Scrolled to (0, -100), a press at container Y 30 is tested at layout Y 130,
                    ' which lies in the third Small level (104 to 146).
                    If mySuperLevel.DrawBounds.Contains(e.X - myPoint.X, e.Y - myPoint.Y) Then
                        If Not mySuperLevel.SuperNodes Is Nothing Then
                            If mySuperLevel.SuperNodes.Count > 0 Then
                                For Each mySuperNode As SuperNode In mySuperLevel.SuperNodes
                                    If mySuperNode.Bounds.Contains(e.X - myPoint.X, e.Y - myPoint.Y) Then
                                        'Raise the node pressed event
                                        RaiseEvent SuperNodeMouseDown(Me, New SuperNodeMouseEventArgs(e, mySuperNode, mySuperNode.DrawBounds, New Point(e.X, e.Y)))
                                        myNodeFound = True
                                    End If
                                Next
                                If Not myNodeFound Then RaiseEvent SuperLevelMouseDown(Me, New SuperLevelMouseEventArgs(e, mySuperLevel, mySuperLevel.Bounds, New Point(e.X, e.Y)))
                            End If
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The pointer is compared as given with layout Bounds and node DrawBounds. The first level
    ''' containing the point is used. The first node there raises SuperNodeMouseUp and ends the
    ''' search; otherwise the level event is raised, even for a level without nodes.
    ''' </summary>
    Protected Overridable Sub OnSuperTreeContainerMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SuperTreeContainerControl.MouseUp
        If mvarSuperLevels Is Nothing Then Exit Sub
        If mvarSuperLevels.Count <= 0 Then Exit Sub

        Dim myLevelFound As Boolean = False
        Dim mySuperLevel As SuperLevel = Nothing
        ' For Each over an outer variable leaves it holding the last level when nothing matches,
        ' so the flag rather than the variable tells whether a level was found.
        For Each mySuperLevel In mvarSuperLevels
            If mySuperLevel.Bounds.Contains(e.X, e.Y) Then
                myLevelFound = True
                Exit For
            End If
        Next

        If Not myLevelFound Then Exit Sub

        If Not mySuperLevel Is Nothing Then
            If Not mySuperLevel.SuperNodes Is Nothing Then
                If mySuperLevel.SuperNodes.Count > 0 Then
                    For Each mySuperNode As SuperNode In mySuperLevel.SuperNodes
                        If mySuperNode.DrawBounds.Contains(e.X, e.Y) Then
                            'Raise the node pressed event
                            RaiseEvent SuperNodeMouseUp(Me, New SuperNodeMouseEventArgs(e, mySuperNode, mySuperNode.DrawBounds, New Point(e.X, e.Y)))
                            Exit Sub
                        End If
                    Next
                End If
            End If
            'Raise the level pressed event
            RaiseEvent SuperLevelMouseUp(Me, New SuperLevelMouseEventArgs(e, mySuperLevel, mySuperLevel.Bounds, New Point(e.X, e.Y)))
        End If
    End Sub

    ''' <summary>
    ''' Same two paths as the press handler, but it also sets the container cursor. The cursor is
    ''' reset to Default on every move, then set to Hand over a node that has a Tag or is a
    ''' connection, project or solution group. In the scrolled path levels are tested by Bounds,
    ''' which equal DrawBounds for every level the last paint drew.
    ''' </summary>
    Protected Overridable Sub OnSuperTreeContainerMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SuperTreeContainerControl.MouseMove
        Me.SuperTreeContainerControl.Cursor = Cursors.Default
        If mvarSuperLevels Is Nothing Then Exit Sub
        If mvarSuperLevels.Count <= 0 Then Exit Sub

        Dim myNodeFound As Boolean = False

        If Me.CustomScrollPosition = New Point(0, 0) Then
            For Each mySuperLevel As SuperLevel In mvarSuperLevels
                myNodeFound = False
                If mySuperLevel.DrawBounds.Contains(e.X, e.Y) Then
                    If Not mySuperLevel.SuperNodes Is Nothing Then
                        If mySuperLevel.SuperNodes.Count > 0 Then
                            For Each mySuperNode As SuperNode In mySuperLevel.SuperNodes
                                If mySuperNode.DrawBounds.Contains(e.X, e.Y) Then
                                    If Not mySuperNode.Tag Is Nothing Then
                                        Me.SuperTreeContainerControl.Cursor = System.Windows.Forms.Cursors.Hand
                                    Else
                                        Select Case mySuperNode.SuperNodeType
                                        Case SuperNodeTypeEnum.ConnectionGroup, SuperNodeTypeEnum.ProjectGroup, SuperNodeTypeEnum.SolutionGroup
                                            Me.SuperTreeContainerControl.Cursor = System.Windows.Forms.Cursors.Hand
                                        End Select
                                    End If

                                    RaiseEvent SuperNodeMouseMove(Me, New SuperNodeMouseEventArgs(e, mySuperNode, mySuperNode.DrawBounds, New Point(e.X, e.Y)))
                                    myNodeFound = True
                                End If
                            Next
                            If Not myNodeFound Then RaiseEvent SuperLevelMouseMove(Me, New SuperLevelMouseEventArgs(e, mySuperLevel, mySuperLevel.Bounds, New Point(e.X, e.Y)))
                        End If
                    End If
                End If
            Next
        Else
            Dim myPoint As Point = Me.CustomScrollPosition
            For myIndex As Integer = Me.mvarStartLevel To Me.mvarEndLevel
                myNodeFound = False
                Dim mySuperLevel As SuperLevel = mvarSuperLevels(myIndex)
                If Not mySuperLevel Is Nothing Then
                    If mySuperLevel.Bounds.Contains(e.X - myPoint.X, e.Y - myPoint.Y) Then
                        If Not mySuperLevel.SuperNodes Is Nothing Then
                            If mySuperLevel.SuperNodes.Count > 0 Then
                                For Each mySuperNode As SuperNode In mySuperLevel.SuperNodes
                                    If mySuperNode.Bounds.Contains(e.X - myPoint.X, e.Y - myPoint.Y) Then
                                        If Not mySuperNode.Tag Is Nothing Then
                                            Me.SuperTreeContainerControl.Cursor = System.Windows.Forms.Cursors.Hand
                                        Else
                                            Select Case mySuperNode.SuperNodeType
                                            Case SuperNodeTypeEnum.ConnectionGroup, SuperNodeTypeEnum.ProjectGroup, SuperNodeTypeEnum.SolutionGroup
                                                Me.SuperTreeContainerControl.Cursor = System.Windows.Forms.Cursors.Hand
                                            End Select
                                        End If
                                        'Raise the node pressed event
                                        RaiseEvent SuperNodeMouseMove(Me, New SuperNodeMouseEventArgs(e, mySuperNode, mySuperNode.DrawBounds, New Point(e.X, e.Y)))
                                        myNodeFound = True
                                    End If
                                Next
                                If Not myNodeFound Then RaiseEvent SuperLevelMouseMove(Me, New SuperLevelMouseEventArgs(e, mySuperLevel, mySuperLevel.Bounds, New Point(e.X, e.Y)))
                            End If
                        End If
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Decides the drop effect for the node under the pointer. The event's screen coordinates are
    ''' converted to container coordinates but not shifted by the scroll position; the level is
    ''' found by Bounds and the node by DrawBounds. ConnectionItem refuses the drop, and the group
    ''' and extra nodes accept only the listed format names. Other node types, bare levels and empty
    ''' space leave the effect as it is.
    ''' </summary>
    Protected Overridable Sub OnSuperTreeContainerDragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles SuperTreeContainerControl.DragOver
        If mvarSuperLevels Is Nothing Then Exit Sub
        If mvarSuperLevels.Count <= 0 Then Exit Sub

        Dim myLevelFound As Boolean = False
        Dim mySuperLevel As SuperLevel = Nothing
        For Each mySuperLevel In mvarSuperLevels
            If mySuperLevel.Bounds.Contains(Me.SuperTreeContainerControl.PointToClient(New Point(e.X, e.Y))) Then
                myLevelFound = True
                Exit For
            End If
        Next

        If Not myLevelFound Then Exit Sub

        If Not mySuperLevel Is Nothing Then
            If Not mySuperLevel.SuperNodes Is Nothing Then
                If mySuperLevel.SuperNodes.Count > 0 Then
                    For Each mySuperNode As SuperNode In mySuperLevel.SuperNodes
                        If mySuperNode.DrawBounds.Contains(Me.SuperTreeContainerControl.PointToClient(New Point(e.X, e.Y))) Then
                            Select Case mySuperNode.SuperNodeType
                            Case SuperNodeTypeEnum.ConnectionItem
                                e.Effect = DragDropEffects.None
                                Exit Sub
                            Case SuperNodeTypeEnum.ConnectionGroup, SuperNodeTypeEnum.ConnectionItemExtra
                                ' The data must carry exactly one format. With several formats the
                                ' handler leaves at once, after mvarFormatString has been cleared.
                                ' With none, the joined string stays empty and Case Else refuses.
                                ' A single name is stored for DragDrop even when it is not one of
                                ' those accepted.
                                Dim myFormats() As String = e.Data.GetFormats
                                Dim myFormatString As String = ""
                                mvarFormatString = ""
                                If Not myFormats Is Nothing Then
                                    If myFormats.Length > 1 Then Exit Sub
                                    For myIndex As Integer = myFormats.GetLowerBound(0) To myFormats.GetUpperBound(0)
                                        myFormatString &= myFormats(myIndex)
                                    Next
                                    mvarFormatString = myFormatString
                                    Select Case myFormatString
                                    Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection"
                                        e.Effect = DragDropEffects.Copy
                                    Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project"
                                        e.Effect = DragDropEffects.Copy
                                    Case Else
                                        e.Effect = DragDropEffects.None
                                    End Select
                                End If
                            Case SuperNodeTypeEnum.SolutionGroup, SuperNodeTypeEnum.NetworkingGridProjectItem
                                ' Same single-format rule as above, with three accepted names for
                                ' solution groups and project items.
                                Dim myFormats() As String = e.Data.GetFormats
                                Dim myFormatString As String = ""
                                mvarFormatString = ""
                                If Not myFormats Is Nothing Then
                                    If myFormats.Length > 1 Then Exit Sub
                                    For myIndex As Integer = myFormats.GetLowerBound(0) To myFormats.GetUpperBound(0)
                                        myFormatString &= myFormats(myIndex)
                                    Next
                                    mvarFormatString = myFormatString
                                    Select Case myFormatString
                                    Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution"
                                        e.Effect = DragDropEffects.Copy
                                    Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard"
                                        e.Effect = DragDropEffects.Copy
                                    Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport"
                                        e.Effect = DragDropEffects.Copy
                                    Case Else
                                        e.Effect = DragDropEffects.None
                                    End Select
                                End If
                            End Select
                            Exit Sub
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the level and node as DragOver does. A drop on a connection or solution node raises
    ''' PropertyChanged with the node as sender, ItemDropped, and the object fetched by the format
    ''' name DragOver stored. A ConnectionItem or any other node type ends the search silently. A
    ''' drop inside a level but on no node raises SuperLevelDragDrop.
    ''' </summary>
    Protected Overridable Sub OnSuperTreeContainerDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles SuperTreeContainerControl.DragDrop
        If mvarSuperLevels Is Nothing Then Exit Sub
        If mvarSuperLevels.Count <= 0 Then Exit Sub

        Dim myLevelFound As Boolean = False
        Dim mySuperLevel As SuperLevel = Nothing
        For Each mySuperLevel In mvarSuperLevels
            If mySuperLevel.Bounds.Contains(Me.SuperTreeContainerControl.PointToClient(New Point(e.X, e.Y))) Then
                myLevelFound = True
                Exit For
            End If
        Next

        If Not myLevelFound Then Exit Sub

        If Not mySuperLevel Is Nothing Then
            If Not mySuperLevel.SuperNodes Is Nothing Then
                If mySuperLevel.SuperNodes.Count > 0 Then
                    For Each mySuperNode As SuperNode In mySuperLevel.SuperNodes
                        If mySuperNode.DrawBounds.Contains(Me.SuperTreeContainerControl.PointToClient(New Point(e.X, e.Y))) Then

                            Select Case mySuperNode.SuperNodeType
                            Case SuperNodeTypeEnum.ConnectionItem
                                Exit Sub
                            Case SuperNodeTypeEnum.ConnectionGroup, SuperNodeTypeEnum.ConnectionItemExtra
                                ' An empty name means the last DragOver found no format or more
                                ' than one, so nothing is fetched or raised.
                                If Not Me.mvarFormatString = "" Then
                                    RaiseEvent PropertyChanged(mySuperNode, PropertyEnum.ItemDropped, e.Data.GetData(Me.mvarFormatString))
                                End If
                            Case SuperNodeTypeEnum.SolutionGroup, SuperNodeTypeEnum.NetworkingGridProjectItem
                                If Not Me.mvarFormatString = "" Then
                                    RaiseEvent PropertyChanged(mySuperNode, PropertyEnum.ItemDropped, e.Data.GetData(Me.mvarFormatString))
                                End If
                            End Select
                            Exit Sub
                        End If
                    Next
                End If
            End If
            'Raise the level drop event
            RaiseEvent SuperLevelDragDrop(Me, New SuperLevelDragEventArgs(e, mySuperLevel, mySuperLevel.Bounds, New Point(e.X, e.Y)))
        End If
    End Sub

    ''' <summary>
    ''' Walks the levels of the last painted range, rebuilding each level's on-screen top from
    ''' mvarAbsoluteDrawRect and the level spacing. It sets the Hand cursor when a node slot matches
    ''' that node's DrawBounds. It stops at the first level whose scrolled top lies below the
    ''' pointer, and it only ever sets Hand, never Default.
    ''' </summary>
    Private Sub CheckMouseMoveOnLevel(ByVal e As MouseEventArgs)
        Dim myX As Integer = Me.mvarAbsoluteDrawRect.X
        Dim myY As Integer = Me.mvarAbsoluteDrawRect.Y

        Dim myCustomPosition As Point = Me.CustomScrollPosition

        'Looking for a level
        Dim mySuperLevel As SuperLevel = mvarSuperLevels(Me.mvarStartLevel)

        If Not mySuperLevel Is Nothing Then
            ' If the first level in view starts above the visible top, the walk starts from that
            ' level's scrolled top instead.
            If mySuperLevel.Bounds.Y < myY Then
                myY = mySuperLevel.Bounds.Y + myCustomPosition.Y
            End If
        End If

        For myIndex As Integer = Me.mvarStartLevel To Me.mvarEndLevel
            mySuperLevel = mvarSuperLevels(myIndex)

            'Leave if this level is deeper than the mousemove point
            If mySuperLevel.Bounds.Top + myCustomPosition.Y > e.Y Then Exit Sub

            Dim myAbsoluteDrawRect As Rectangle = New Rectangle(0, myY, Me.mvarAbsoluteDrawRect.Width, mvarLevelHeight)

            ' The level counts as on screen when its DrawBounds contains the scroll X and the
            ' rebuilt top. Node slots then step across by node width plus spacing, as in
            ' RecalculateSuperNodes.
            If mySuperLevel.DrawBounds.Contains(myCustomPosition.X, myAbsoluteDrawRect.Y) Then
                'The absoluteDrawRect of the superLevel is the same as the absoluteDrawRect of the tree (if made visible)
                myX = myAbsoluteDrawRect.X
                Dim myNodeY As Integer = myAbsoluteDrawRect.Y + 1

                If mySuperLevel.SuperNodes.Count > 0 Then
                    Dim mySuperNode As SuperNode
                    For Each mySuperNode In mySuperLevel.SuperNodes
                        Dim myDrawRect As Rectangle = New Rectangle(myX, myNodeY, Me.mvarNodeWidth, myAbsoluteDrawRect.Height - 2)
                        If mySuperNode.DrawBounds.Contains(myDrawRect.X, myDrawRect.Y) Then
                            Me.SuperTreeContainer.Cursor = System.Windows.Forms.Cursors.Hand
                            Exit Sub
                        End If
                        myX += (Me.mvarNodeWidth + Me.mvarNodeHSpace)
                    Next
                End If
            End If
            myY += (mvarLevelHeight + Me.mvarNodeVSpace)
        Next
    End Sub

    ''' <summary>
    ''' Nodes are drawn starting 10 pixels right of the level's left edge and 1 pixel below its top.
    ''' Each node's DrawBounds, stored here for the hit tests, is therefore its Bounds moved 10
    ''' pixels right. Each slot advances by node width plus spacing, matching the layout.
    ''' </summary>
    Protected Overridable Sub DrawSuperNodes(ByVal MySuperLevel As SuperLevel, ByVal MyLevelBound As Rectangle, ByVal e As System.Windows.Forms.PaintEventArgs)
        If MySuperLevel.SuperNodes Is Nothing Then Exit Sub
        If MySuperLevel.SuperNodes.Count <= 0 Then Exit Sub

        Dim myBrush As SolidBrush = New SolidBrush(System.Drawing.SystemColors.InactiveCaptionText)
        Dim myX As Integer = MyLevelBound.X + 10
        Dim myY As Integer = MyLevelBound.Y + 1

        If Not myBrush Is Nothing Then
            For Each mySuperNode As SuperNode In MySuperLevel.SuperNodes
                Dim myDrawRect As Rectangle = New Rectangle(myX, myY, Me.mvarNodeWidth, MyLevelBound.Height - 2)
                mySuperNode.DrawBounds = myDrawRect
                Me.DrawSuperNode(mySuperNode, myDrawRect, e)
                myX += (Me.mvarNodeWidth + Me.mvarNodeHSpace)
            Next
            myBrush.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Draws one node in layer order: fill, border, caption, then the image when ImageBounds has
    ''' width. With the shadow option, the node is drawn 2 pixels narrower and shorter at the slot's
    ''' top-left, so a 122 × 40 slot gives 120 × 38, and the fill uses the node's colours and
    ''' gradient mode. Without the shadow option, the whole slot is filled with the
    ''' InactiveCaptionText system colour.
    ''' </summary>
    Protected Overridable Sub DrawSuperNode(ByVal MySuperNode As SuperNode, ByVal MyNodeBound As Rectangle, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim myBrush As Brush = New SolidBrush(System.Drawing.SystemColors.InactiveCaptionText)
        Dim myBrush2 As SolidBrush = New SolidBrush(Color.Silver)
        Dim myBrush3 As SolidBrush = New SolidBrush(Color.Gainsboro)

        If Me.mvarIncludeShadow Then
            Dim myNodeBound1 As Rectangle = New Rectangle(MyNodeBound.X, MyNodeBound.Y, MyNodeBound.Width - 2, MyNodeBound.Height - 2)
            Dim myNodeBound2 As Rectangle = New Rectangle(MyNodeBound.X + 1, MyNodeBound.Y + 1, MyNodeBound.Width - 2, MyNodeBound.Height - 2)
            Dim myNodeBound3 As Rectangle = New Rectangle(MyNodeBound.X + 2, MyNodeBound.Y + 2, MyNodeBound.Width - 2, MyNodeBound.Height - 2)

            If MySuperNode.GradientMode = SuperLinearGradientMode.ToCenter Then
                myBrush = Me.GetToCenterBrush(myNodeBound1, MySuperNode.BackColor1, MySuperNode.BackColor2)
            ElseIf Not MySuperNode.GradientMode = SuperLinearGradientMode.None Then
                ' The cast keeps the numeric value, so each SuperLinearGradientMode member other
                ' than None and ToCenter is drawn as the LinearGradientMode with the same number.
                myBrush = New LinearGradientBrush(myNodeBound1, MySuperNode.BackColor1, MySuperNode.BackColor2, CType(MySuperNode.GradientMode, LinearGradientMode))
            Else
                myBrush = New SolidBrush(MySuperNode.BackColor1)
            End If

            e.Graphics.FillRectangle(myBrush, myNodeBound1)
            Me.DrawSuperNodeBorder(MySuperNode, myNodeBound1, e)
            Me.DrawSuperNodeText(MySuperNode, myNodeBound1, e)
            If MySuperNode.ImageBounds.Width > 0 Then Me.DrawSuperNodeImage(MySuperNode, myNodeBound1, e)
        Else
            e.Graphics.FillRectangle(myBrush, MyNodeBound)
            Me.DrawSuperNodeBorder(MySuperNode, MyNodeBound, e)
            Me.DrawSuperNodeText(MySuperNode, MyNodeBound, e)
            If MySuperNode.ImageBounds.Width > 0 Then Me.DrawSuperNodeImage(MySuperNode, MyNodeBound, e)
        End If

        If Not myBrush Is Nothing Then myBrush.Dispose()
        If Not myBrush2 Is Nothing Then myBrush2.Dispose()
        If Not myBrush3 Is Nothing Then myBrush3.Dispose()
    End Sub

    ''' <summary>
    ''' Alternative node painter that draws a rounded rectangle with corner arcs of 10-pixel
    ''' diameter (radius 5), filled with a gradient and outlined. Caption and image then go in the
    ''' full rectangle. It switches the Graphics to anti-aliasing and leaves it that way for later
    ''' drawing in the same paint.
    ''' </summary>
    Protected Overridable Sub DrawSuperNode1(ByVal MySuperNode As SuperNode, ByVal MyNodeBound As Rectangle, ByVal e As System.Windows.Forms.PaintEventArgs)
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias

        Dim myBrush As LinearGradientBrush
        Dim myPath As GraphicsPath = New GraphicsPath()
        Dim myX As Integer = MyNodeBound.Left
        Dim myY As Integer = MyNodeBound.Top
        Dim myWidth As Integer = MyNodeBound.Width
        Dim myHeight As Integer = MyNodeBound.Height
        Dim my2Radial As Integer = 10
        Dim myRadial As Integer = 5

        ' Arcs and edges go clockwise from the top-left corner, each edge starting 5 pixels in
        ' from a corner where the previous arc ends. CloseFigure joins the last edge to the first
        ' arc.
        myPath.AddArc(myX, myY, my2Radial, my2Radial, 180, 90)
        myPath.AddLine(myX + myRadial, myY, myX + myWidth - myRadial, myY)
        myPath.AddArc(myX + myWidth - my2Radial, myY, my2Radial, my2Radial, 270, 90)
        myPath.AddLine(myX + myWidth, myY + myRadial, myX + myWidth, myY + myHeight - myRadial)
        myPath.AddArc(myX + myWidth - my2Radial, myY + myHeight - my2Radial, my2Radial, my2Radial, 0, 90)
        myPath.AddLine(myX + myWidth - myRadial, myY + myHeight, myX + myRadial, myY + myHeight)
        myPath.AddArc(myX, myY + myHeight - my2Radial, my2Radial, my2Radial, 90, 90)
        myPath.AddLine(myX, myY + myHeight - myRadial, myX, myY + myRadial)
        myPath.CloseFigure()

        Dim myBoundRect As Rectangle = MyNodeBound
        myBoundRect.Inflate(-1, -1)

        If MyNodeBound.Width = 0 Then myBoundRect.Width += 1
        If MyNodeBound.Height = 0 Then myBoundRect.Height += 1

        ' With mode None, the brush is vertical with a triangular blend peaking at the top edge at
        ' half strength. At the top BackColor2 is mixed in by half, fading to pure BackColor1 at
        ' the bottom.
        If MySuperNode.GradientMode = SuperLinearGradientMode.None Then
            myBrush = New LinearGradientBrush(myBoundRect, MySuperNode.BackColor1, MySuperNode.BackColor2, LinearGradientMode.Vertical)
            myBrush.SetBlendTriangularShape(0, 0.5)
        Else
            myBrush = New LinearGradientBrush(myBoundRect, MySuperNode.BackColor1, MySuperNode.BackColor2, CType(MySuperNode.GradientMode, LinearGradientMode))
        End If

        e.Graphics.FillPath(myBrush, myPath)
        myBrush.Dispose()

        'Draw the border
        If MySuperNode.BorderColor.Equals(Color.Empty) Then
            ' An empty BorderColor means the node has no colour of its own, so the ActiveCaption
            ' system colour is used, as in DrawSuperNodeBorder.
            Using myPen As Pen = New Pen(Color.FromKnownColor(KnownColor.ActiveCaption))
                e.Graphics.DrawPath(myPen, myPath)
            End Using
        Else
            Using myPen As Pen = New Pen(MySuperNode.BorderColor)
                e.Graphics.DrawPath(myPen, myPath)
            End Using
        End If
        myPath.Dispose()

        Me.DrawSuperNodeText(MySuperNode, MyNodeBound, e)
        If MySuperNode.ImageBounds.Width > 0 Then Me.DrawSuperNodeImage(MySuperNode, MyNodeBound, e)
    End Sub

    ''' <summary>
    ''' Second alternative painter: fills and outlines the shape from GetPath with a plain vertical
    ''' gradient or the node's own gradient, then draws caption and image in the node rectangle.
    ''' Like DrawSuperNode1, it leaves anti-aliasing on.
    ''' </summary>
    Protected Overridable Sub DrawSuperNode2(ByVal MySuperNode As SuperNode, ByVal MyNodeBound As Rectangle, ByVal e As System.Windows.Forms.PaintEventArgs)
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias

        Dim myBrush As LinearGradientBrush
        Dim myPath As GraphicsPath = Me.GetPath(MyNodeBound)

        Dim myBoundRect As Rectangle = MyNodeBound
        ' LinearGradientBrush rejects a rectangle with zero width or height, so a zero side is
        ' widened to 1 pixel.
        If MyNodeBound.Width = 0 Then myBoundRect.Width += 1
        If MyNodeBound.Height = 0 Then myBoundRect.Height += 1

        If MySuperNode.GradientMode = SuperLinearGradientMode.None Then
            myBrush = New LinearGradientBrush(myBoundRect, MySuperNode.BackColor1, MySuperNode.BackColor2, LinearGradientMode.Vertical)
        Else
            myBrush = New LinearGradientBrush(myBoundRect, MySuperNode.BackColor1, MySuperNode.BackColor2, CType(MySuperNode.GradientMode, LinearGradientMode))
        End If

        e.Graphics.FillPath(myBrush, myPath)
        myBrush.Dispose()

        'Draw the border
        If MySuperNode.BorderColor.Equals(Color.Empty) Then
            Using myPen As Pen = New Pen(Color.FromKnownColor(KnownColor.ActiveCaption))
                e.Graphics.DrawPath(myPen, myPath)
            End Using
        Else
            Using myPen As Pen = New Pen(MySuperNode.BorderColor)
                e.Graphics.DrawPath(myPen, myPath)
            End Using
        End If
        myPath.Dispose()

        Me.DrawSuperNodeText(MySuperNode, myBoundRect, e)
        If MySuperNode.ImageBounds.Width > 0 Then Me.DrawSuperNodeImage(MySuperNode, myBoundRect, e)
    End Sub

    ''' <summary>
    ''' Builds one open figure of four joined line segments along the node's top-left corner, top
    ''' edge and right side. GDI+ fills an open figure as if its ends were joined.
    ''' </summary>
    Protected Overridable Function GetPath(ByVal MyNodeBound As Rectangle) As GraphicsPath
        Dim myPath As GraphicsPath = New GraphicsPath()
        myPath.AddLine(MyNodeBound.Left, MyNodeBound.Top + 4, MyNodeBound.Left + 4, MyNodeBound.Top + 2)
        myPath.AddLine(MyNodeBound.Left, MyNodeBound.Top, MyNodeBound.Right - 3, MyNodeBound.Top)
        myPath.AddLine(MyNodeBound.Right - 1, MyNodeBound.Top + 2, MyNodeBound.Right - 1, MyNodeBound.Bottom + 1)
        myPath.AddLine(MyNodeBound.Right - 1, MyNodeBound.Bottom + 2, MyNodeBound.Right - 1, MyNodeBound.Bottom + 1)
        Return myPath
    End Function

    ''' <summary>
    ''' Overridable shape hooks: AddShape adds an ellipse inscribed in the rectangle to a path, and
    ''' DrawShape outlines such an ellipse on the given Graphics.
    ''' </summary>
    Protected Overridable Sub AddShape(ByVal MyPath As GraphicsPath, ByVal MyRect As Rectangle)
        MyPath.AddEllipse(MyRect)
    End Sub

    Protected Overridable Sub DrawShape(ByVal MyPath As Graphics, ByVal MyPen As Pen, ByVal MyRect As Rectangle)
        MyPath.DrawEllipse(MyPen, MyRect)
    End Sub

    ''' <summary>
    ''' DrawRectangle with a 1-pixel pen covers Width + 1 by Height + 1 pixels, so 1 is taken off
    ''' each side to keep the outline inside the node's rectangle. An empty BorderColor falls back
    ''' to the ActiveCaption system colour.
    ''' </summary>
    Protected Overridable Sub DrawSuperNodeBorder(ByVal MySuperNode As SuperNode, ByVal MyNodeBound As Rectangle, ByVal e As System.Windows.Forms.PaintEventArgs)
        If MySuperNode.BorderColor.Equals(Color.Empty) Then
            Using myPen As Pen = New Pen(Color.FromKnownColor(KnownColor.ActiveCaption))
                e.Graphics.DrawRectangle(myPen, MyNodeBound.X, MyNodeBound.Y, MyNodeBound.Width - 1, MyNodeBound.Height - 1)
            End Using
        Else
            Using myPen As Pen = New Pen(MySuperNode.BorderColor)
                e.Graphics.DrawRectangle(myPen, MyNodeBound.X, MyNodeBound.Y, MyNodeBound.Width - 1, MyNodeBound.Height - 1)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Uses the node's font and colour over the control's when they are set, with Nothing and
    ''' Color.Empty meaning unset. CalculateHeaderBounds gets the drawn rectangle before TextBounds
    ''' is read. The caption is then centred on one line in the whole rectangle if TextBounds has a
    ''' zero side. A caption wider than TextBounds is wrapped inside it; otherwise it is drawn on
    ''' one line placed from the node top. An empty caption draws nothing.
    ''' </summary>
    Protected Overridable Sub DrawSuperNodeText(ByVal MySuperNode As SuperNode, ByVal MyNodeBound As Rectangle, ByVal e As System.Windows.Forms.PaintEventArgs)
        If MySuperNode.Caption.Length = 0 Then Exit Sub

        Dim myForeColor As Color = MyBase.ForeColor
        Dim myFont As Font = MyBase.Font
        If Not MySuperNode.Font Is Nothing Then myFont = MySuperNode.Font
        If Not MySuperNode.ForeColor.Equals(Color.Empty) Then myForeColor = MySuperNode.ForeColor

        Dim myBrush As SolidBrush = New SolidBrush(myForeColor)
        Dim myStringFormat As StringFormat = New StringFormat
        MySuperNode.CalculateHeaderBounds(MyNodeBound)

        If MySuperNode.TextBounds.Width = 0 Or MySuperNode.TextBounds.Height = 0 Then

            myStringFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
            myStringFormat.Trimming = StringTrimming.EllipsisCharacter
            myStringFormat.Alignment = StringAlignment.Center
            myStringFormat.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.None
            myStringFormat.LineAlignment = StringAlignment.Center
            e.Graphics.DrawString(MySuperNode.Caption, myFont, myBrush, MyNodeBound, myStringFormat)

            myBrush.Dispose()
        Else
            Dim mySize As SizeF = e.Graphics.MeasureString(MySuperNode.Caption, myFont)
            Dim myDrawBounds As RectangleF
            ' CInt rounds the measured width, so a caption a fraction of a pixel wider than
            ' TextBounds, such as 100.4 against 100, still counts as fitting.
            If CInt(mySize.Width) > MySuperNode.TextBounds.Width Then
                'Write on two lines with word wrap
                myStringFormat.FormatFlags = StringFormatFlags.NoClip
                myStringFormat.Alignment = StringAlignment.Center
                myStringFormat.Trimming = StringTrimming.EllipsisCharacter
                myStringFormat.LineAlignment = StringAlignment.Center

                ' The wrapping box sits 5 pixels below the top of TextBounds and is 2 pixels
                ' narrower and 7 shorter. It is centred both ways, with ellipsis trimming for text
                ' that still does not fit.
                myDrawBounds = New RectangleF(CSng(MySuperNode.TextBounds.X), CSng(MySuperNode.TextBounds.Y + 5), CSng(MySuperNode.TextBounds.Width - 2), CSng(MySuperNode.TextBounds.Height - 7))
            Else
                myStringFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
                myStringFormat.Trimming = StringTrimming.EllipsisCharacter
                myStringFormat.Alignment = StringAlignment.Center
                myStringFormat.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.None

                ' The text box top is the node top plus half the text area's height minus half the
                ' font height, with CInt rounding half to even. TextBounds height 40 and font
                ' height 13 give 20 - CInt(6.5) = 20 - 6, so the top is 14 below the node top. The
                ' box keeps its default top alignment.
                Dim myy As Integer = MyNodeBound.Y + CInt(MySuperNode.TextBounds.Height / 2) - CInt(mvarTextHeight / 2)

                myDrawBounds = New RectangleF(MySuperNode.TextBounds.X, myy, MySuperNode.TextBounds.Width, MySuperNode.TextBounds.Height)
            End If
            e.Graphics.DrawString(MySuperNode.Caption, myFont, myBrush, myDrawBounds, myStringFormat)

            myBrush.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Draws from the node's Image when one is set, and that Image must be a Bitmap for the cast.
    ''' Otherwise it draws from the node's ImageList at ImageIndex, where -1 means no image. Only
    ''' Left and MiddleLeft draw: the image goes at ImageBounds.X, centred on half the ImageBounds
    ''' height from the node top. For height 40 and a 16-pixel image that is 20 - 8 = 12 below the
    ''' top.
    ''' </summary>
    Protected Overridable Sub DrawSuperNodeImage(ByVal MySuperNode As SuperNode, ByVal MyNodeBound As Rectangle, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim y As Integer
        If Not MySuperNode.Image Is Nothing Then
            ' A new Bitmap is built from the image for each draw and disposed by Using, so the
            ' node's own image is left as it was.
            Using Bmp As Bitmap = New Bitmap(CType(MySuperNode.Image, Bitmap))
                Select Case MySuperNode.ImagePosition
                Case ImagePosition.Left, ImagePosition.MiddleLeft
                    y = MyNodeBound.Y + CInt(MySuperNode.ImageBounds.Height / 2) - CInt(Bmp.Height / 2)
                    e.Graphics.DrawImage(Bmp, MySuperNode.ImageBounds.X, y)
                Case ImagePosition.MiddleRight

                Case ImagePosition.Right

                End Select
            End Using
        ElseIf Not (MySuperNode.ImageIndex = -1) Then
            ' ImageIndex must be a valid index into the node's ImageList here.
            Using Bmp As Bitmap = New Bitmap(MySuperNode.ImageList.Images.Item(MySuperNode.ImageIndex))
                Select Case MySuperNode.ImagePosition
                Case ImagePosition.Left, ImagePosition.MiddleLeft
                    y = MyNodeBound.Y + CInt(MySuperNode.ImageBounds.Height / 2) - CInt(Bmp.Height / 2)
                    e.Graphics.DrawImage(Bmp, MySuperNode.ImageBounds.X, y)
                Case ImagePosition.MiddleRight

                Case ImagePosition.Right

                End Select
            End Using
        End If
    End Sub

#Region "Navigating through the class"
    ''' <summary>
    ''' The visible part of the layout in layout coordinates, written by each paint and read by
    ''' CheckMouseMoveOnLevel. At scroll (0, -100) with a 300 × 200 container it is (0, 100, 300,
    ''' 200).
    ''' </summary>
    Private mvarAbsoluteDrawRect As Rectangle

    ''' <summary>
    ''' Paints the container: the background in BackColor1 and BackColor2, then the nodes of the
    ''' levels in view. The drawing is shifted by CustomScrollPosition, so the DrawBounds set here
    ''' are layout coordinates: the container's own at scroll (0, 0), and the scrolled hit tests
    ''' subtract the position first. mvarAbsoluteDrawRect is the part of the layout in view, and
    ''' mvarStartLevel to mvarEndLevel the levels it crosses (an empty range when none).
    ''' </summary>
    Protected Overridable Sub OnSuperTreeContainerPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim myPosition As Point = Me.CustomScrollPosition
        Dim myClient As Rectangle = Me.SuperTreeContainerControl.ClientRectangle
        ' A gradient brush needs a non-empty rectangle, so a zero-sized container skips the fill.
        If Not Me.mvarGradientMode = SuperLinearGradientMode.None AndAlso myClient.Width > 0 AndAlso myClient.Height > 0 Then
            Dim myBrush As Brush
            If Me.mvarGradientMode = SuperLinearGradientMode.ToCenter Then
                myBrush = Me.GetToCenterBrush(myClient, Me.mvarBackColour1, Me.mvarBackColour2)
            Else
                myBrush = New LinearGradientBrush(myClient, Me.mvarBackColour1, Me.mvarBackColour2, CType(Me.mvarGradientMode, LinearGradientMode))
            End If
            e.Graphics.FillRectangle(myBrush, myClient)
            myBrush.Dispose()
        End If

        ' With Small levels 42 high every 52 pixels, scrolled to (0, -100) with a 200-pixel-high
        ' container, the top edge 100 falls in the gap after level 1 (52 to 94). The bottom edge
        ' 300 falls in level 5 (260 to 302).
        Me.mvarAbsoluteDrawRect = New Rectangle(-myPosition.X, -myPosition.Y, myClient.Width, myClient.Height)
        Me.GetLevelRangeFromAbsoluteRectangle(Me.mvarAbsoluteDrawRect, Me.mvarStartLevel, Me.mvarEndLevel)
        ' An edge in the gap between two levels, or past the last one, gives -1: the range then
        ' starts at the first level below the top edge and ends at the last one above the bottom.
        If Me.mvarStartLevel = -1 Then
            ' In that example the loop settles on index 2, the lowest index with a Y greater than
            ' 100. With no such level the start stays at Count, which leaves the range empty.
            Me.mvarStartLevel = Me.mvarSuperLevels.Count
            For myIndex As Integer = Me.mvarSuperLevels.Count - 1 To 0 Step -1
                If Me.mvarSuperLevels(myIndex).Bounds.Y > Me.mvarAbsoluteDrawRect.Y Then Me.mvarStartLevel = myIndex
            Next
        End If
        If Me.mvarEndLevel = -1 Then
            For myIndex As Integer = 0 To Me.mvarSuperLevels.Count - 1
                ' The last index whose top is not below the bottom edge wins. If none qualifies,
                ' EndLevel stays -1 and nothing is drawn.
                If Me.mvarSuperLevels(myIndex).Bounds.Y <= Me.mvarAbsoluteDrawRect.Bottom Then Me.mvarEndLevel = myIndex
            Next
        End If

        ' Translating by the non-positive scroll position moves layout coordinates up and left
        ' onto the container. Saving the state first lets Restore undo the translation for any
        ' painting after this handler.
        Dim myState As Drawing2D.GraphicsState = e.Graphics.Save()
        e.Graphics.TranslateTransform(myPosition.X, myPosition.Y)
        For myIndex As Integer = Me.mvarStartLevel To Me.mvarEndLevel
            Dim mySuperLevel As SuperLevel = Me.mvarSuperLevels(myIndex)
            ' Levels in view get DrawBounds equal to their Bounds. Other levels keep whatever they
            ' had from the last layout or paint.
            mySuperLevel.DrawBounds = mySuperLevel.Bounds
            Me.DrawSuperNodes(mySuperLevel, mySuperLevel.Bounds, e)
        Next
        e.Graphics.Restore(myState)
    End Sub

    ''' <summary>
    ''' The SuperLinearGradientMode.ToCenter brush: BackColor1 at the top and bottom edges, blending
    ''' to BackColor2 in the middle.
    ''' </summary>
    Private Function GetToCenterBrush(ByVal MyRectangle As Rectangle, ByVal MyColor1 As Color, ByVal MyColor2 As Color) As LinearGradientBrush
        Dim myBrush As New LinearGradientBrush(MyRectangle, MyColor1, MyColor2, LinearGradientMode.Vertical)
        myBrush.SetBlendTriangularShape(0.5!)
        Return myBrush
    End Function

    ''' <summary>
    ''' Maps the top and bottom edges of the visible rectangle to level indexes. Each is -1 when its
    ''' edge falls in a gap or beyond every level, and the paint handler fills in those cases.
    ''' </summary>
    Private Sub GetLevelRangeFromAbsoluteRectangle(ByVal MyAbsoluteRectangle As Rectangle, ByRef MyStartLevel As Integer, ByRef MyEndLevel As Integer)
        If mvarSuperLevels Is Nothing Then MyStartLevel = -1
        If mvarSuperLevels.Count <= 0 Then MyEndLevel = -1

        MyStartLevel = Me.GetLevelAtPoint(MyAbsoluteRectangle.Y)
        MyEndLevel = Me.GetLevelAtPoint(MyAbsoluteRectangle.Bottom)
    End Sub

    ''' <summary>
    ''' Returns the index of the first level whose vertical span holds the value, with the Bottom
    ''' edge included. With Small levels, 100 gives -1 and 94 gives 1. Only Y is compared, so each
    ''' level counts as spanning every width.
    ''' </summary>
    Private Function GetLevelAtPoint(ByVal MyPoint As Integer) As Integer
        If mvarSuperLevels Is Nothing Then Return -1
        If mvarSuperLevels.Count <= 0 Then Return -1

        Dim myIndex As Integer = -1

        For Each mySuperLevel As SuperLevel In mvarSuperLevels
            If MyPoint >= mySuperLevel.Bounds.Y AndAlso MyPoint <= mySuperLevel.Bounds.Bottom Then
                myIndex = mvarSuperLevels.IndexOf(mySuperLevel)
                Return myIndex
            End If
        Next

        Return myIndex
    End Function

    ''' <summary>
    ''' Point form using Rectangle.Contains, which excludes the right and bottom edges. Unlike the
    ''' Integer form, a point on a level's Bottom line is outside that level, and X must also fall
    ''' within the level's width.
    ''' </summary>
    Private Function GetLevelAtPoint(ByVal MyPoint As Point) As Integer
        If mvarSuperLevels Is Nothing Then Return -1
        If mvarSuperLevels.Count <= 0 Then Return -1

        Dim myIndex As Integer = -1

        For Each mySuperLevel As SuperLevel In mvarSuperLevels
            If mySuperLevel.Bounds.Contains(MyPoint) Then
                myIndex = mvarSuperLevels.IndexOf(mySuperLevel)
                Return (myIndex)
            End If
        Next

        Return myIndex
    End Function
#End Region

#Region "XML Serialization"

    ''' <summary>
    ''' Writes the four appearance settings as name:value pairs, each ended by Chr(59), the
    ''' semicolon that ParseString splits on. Colours go through ColorTranslator.ToOle as integers,
    ''' which keeps red, green and blue but not alpha. The enums are written by their ToString
    ''' names.
    ''' </summary>
    Public Function BuildString() As String
        Dim myString As String = ""

        myString &= "BackColor1:" & ColorTranslator.ToOle(Me.BackColor1).ToString & Chr(59)
        myString &= "BackColor2:" & ColorTranslator.ToOle(Me.BackColor2).ToString & Chr(59)
        myString &= "GradientMode:" & Me.GradientMode.ToString & Chr(59)
        myString &= "SuperNodeSize:" & Me.SuperNodeSize.ToString & Chr(59)

        Return myString
    End Function

    ''' <summary>
    ''' Reads settings written by BuildString, starting from the current values so that a missing or
    ''' unrecognised entry keeps its setting. Keys are found as a substring anywhere in an item, and
    ''' names are matched case-insensitively against each member's ToString. For example,
    ''' "BackColor1:255;GradientMode:vertical;" sets BackColor1 to OLE colour 255, pure red, and the
    ''' mode to Vertical, keeping BackColor2 and the size. The input string is returned unchanged.
    ''' </summary>
    Public Function ParseString(ByVal MyString As String) As String
        Dim myBackColor1 As Color = Me.BackColor1()
        Dim myBackColor2 As Color = Me.BackColor2()
        Dim myGradientMode As SuperLinearGradientMode = Me.GradientMode()
        Dim mySuperNodeSize As SuperNodeSizeEnum = Me.SuperNodeSize()

        Dim myItems() As String = MyString.Split(New Char() {CChar(";")})

        If myItems Is Nothing Then Return MyString
        If myItems.Length <= 0 Then Return MyString

        Try
            For myIndex As Integer = myItems.GetLowerBound(0) To myItems.GetUpperBound(0)
                If Not myItems(myIndex) = "" Then
                    ' Select Case True takes the first Case whose test is true, so each item is
                    ' handled by at most one key.
                    Select Case True
                    Case myItems(myIndex).Contains("BackColor1:")
                        myItems(myIndex) = myItems(myIndex).Replace("BackColor1:", "")
                        myItems(myIndex) = myItems(myIndex).Replace(";", "")
                        ' XmlConvert.ToInt32 parses invariant digits and throws on anything else.
                        ' The exception lands in the Catch before the assignments at the end, so
                        ' one bad entry discards every setting in the string.
                        If Not myItems(myIndex) = "" Then myBackColor1 = ColorTranslator.FromOle(XmlConvert.ToInt32(myItems(myIndex)))
                    Case myItems(myIndex).Contains("BackColor2:")
                        myItems(myIndex) = myItems(myIndex).Replace("BackColor2:", "")
                        myItems(myIndex) = myItems(myIndex).Replace(";", "")
                        If Not myItems(myIndex) = "" Then myBackColor2 = ColorTranslator.FromOle(XmlConvert.ToInt32(myItems(myIndex)))
                    Case myItems(myIndex).Contains("GradientMode:")
                        myItems(myIndex) = myItems(myIndex).Replace("GradientMode:", "")
                        myItems(myIndex) = myItems(myIndex).Replace(";", "")
                        If Not myItems(myIndex) = "" Then
                            Dim myValue As String = myItems(myIndex).ToUpper
                            If myValue = SuperLinearGradientMode.BackwardDiagonal.ToString.ToUpper Then
                                myGradientMode = SuperLinearGradientMode.BackwardDiagonal
                            ElseIf myValue = SuperLinearGradientMode.ForwardDiagonal.ToString.ToUpper Then
                                myGradientMode = SuperLinearGradientMode.ForwardDiagonal
                            ElseIf myValue = SuperLinearGradientMode.Horizontal.ToString.ToUpper Then
                                myGradientMode = SuperLinearGradientMode.Horizontal
                            ElseIf myValue = SuperLinearGradientMode.None.ToString.ToUpper Then
                                myGradientMode = SuperLinearGradientMode.None
                            ElseIf myValue = SuperLinearGradientMode.Vertical.ToString.ToUpper Then
                                myGradientMode = SuperLinearGradientMode.Vertical
                            ElseIf myValue = SuperLinearGradientMode.ToCenter.ToString.ToUpper Then
                                myGradientMode = SuperLinearGradientMode.ToCenter
                            End If
                        End If
                    Case myItems(myIndex).Contains("SuperNodeSize:")
                        myItems(myIndex) = myItems(myIndex).Replace("SuperNodeSize:", "")
                        myItems(myIndex) = myItems(myIndex).Replace(";", "")
                        If Not myItems(myIndex) = "" Then
                            Dim myValue As String = myItems(myIndex).ToUpper
                            If myValue = SuperNodeSizeEnum.NodeSizeLarge.ToString.ToUpper Then
                                mySuperNodeSize = SuperNodeSizeEnum.NodeSizeLarge
                            ElseIf myValue = SuperNodeSizeEnum.NodeSizeMedium.ToString.ToUpper Then
                                mySuperNodeSize = SuperNodeSizeEnum.NodeSizeMedium
                            ElseIf myValue = SuperNodeSizeEnum.NodeSizeSmall.ToString.ToUpper Then
                                mySuperNodeSize = SuperNodeSizeEnum.NodeSizeSmall
                            ElseIf myValue = SuperNodeSizeEnum.NodeSizeW10Large.ToString.ToUpper Then
                                mySuperNodeSize = SuperNodeSizeEnum.NodeSizeW10Large
                            ElseIf myValue = SuperNodeSizeEnum.NodeSizeW10Medium.ToString.ToUpper Then
                                mySuperNodeSize = SuperNodeSizeEnum.NodeSizeW10Medium
                            ElseIf myValue = SuperNodeSizeEnum.NodeSizeW10Small.ToString.ToUpper Then
                                mySuperNodeSize = SuperNodeSizeEnum.NodeSizeW10Small
                            ElseIf myValue = SuperNodeSizeEnum.NodeSizeW10LargeHigh.ToString.ToUpper Then
                                mySuperNodeSize = SuperNodeSizeEnum.NodeSizeW10LargeHigh
                            ElseIf myValue = SuperNodeSizeEnum.NodeSizeW10MediumHigh.ToString.ToUpper Then
                                mySuperNodeSize = SuperNodeSizeEnum.NodeSizeW10MediumHigh
                            ElseIf myValue = SuperNodeSizeEnum.NodeSizeW10SmallHigh.ToString.ToUpper Then
                                mySuperNodeSize = SuperNodeSizeEnum.NodeSizeW10SmallHigh
                            ElseIf myValue = SuperNodeSizeEnum.NodeSizeW10LargeHighExtra.ToString.ToUpper Then
                                mySuperNodeSize = SuperNodeSizeEnum.NodeSizeW10LargeHighExtra
                            ElseIf myValue = SuperNodeSizeEnum.NodeSizeW10MediumHighExtra.ToString.ToUpper Then
                                mySuperNodeSize = SuperNodeSizeEnum.NodeSizeW10MediumHighExtra
                            ElseIf myValue = SuperNodeSizeEnum.NodeSizeW10SmallHighExtra.ToString.ToUpper Then
                                mySuperNodeSize = SuperNodeSizeEnum.NodeSizeW10SmallHighExtra
                            End If
                        End If
                    End Select
                End If
            Next

            ' The fields are written directly rather than through the property setters, so no
            ' layout, repaint or DefineNodeSize call follows. A caller that wants the new look has
            ' to call Redraw.
            mvarBackColour1 = myBackColor1
            mvarBackColour2 = myBackColor2
            mvarGradientMode = myGradientMode
            mvarSuperNodeSize = mySuperNodeSize

        Catch ex As Exception
            'Move along
        End Try
        Return MyString
    End Function
#End Region

End Class
