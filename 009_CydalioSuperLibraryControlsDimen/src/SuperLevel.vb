' A SuperLevel keeps one row's caption, tag, type and deletion flag, and owns a SuperNodes
' collection created with the level as its owner. SuperNodes calls back into that level. An
' inserted node gets its level and tree set and is announced through PropertyChanged, while a
' removal or a clear only asks the tree to redraw. The tree reference flows downward: setting
' SuperTree on a level pushes it to the nodes already held, and OnNodeAdded gives it to nodes
' added later, so a node gets the tree whichever comes first. SuperLevels is a typed list of
' levels whose CollectionBase hooks raise a before and an after event for each clear, insert and
' remove.
Imports System.ComponentModel

''' <summary>
''' One row of a SuperTree: a caption and the nodes laid out side by side in it. Adding a node
''' raises PropertyChanged with Property.SuperNode, so the tree wires the node and lays it out.
''' </summary>
<DesignTimeVisible(False), ToolboxItem(False)> Public Class SuperLevel
    Inherits Component

    ''' <summary>
    ''' The handler receives the level, the property that changed and the new value, which is the
    ''' new caption, the new tag or the node just added.
    ''' </summary>
    Public Delegate Sub PropChangeHandler(ByVal MyLevel As SuperLevel, ByVal MyProperty As [Property], ByVal MyValue As Object)
    Public Event PropertyChanged As PropChangeHandler

    Protected mvarCaption As String = ""
    Protected mvarTag As Object
    Protected mvarLevelType As SuperLevelTypeEnum
    Protected mvarCanBeDeleted As Boolean
    ''' <summary>
    ''' Stays Nothing until a tree is assigned. Until then, nodes are added without a tree and
    ''' removals trigger no redraw.
    ''' </summary>
    Protected mvarSuperTree As SuperTree
    Protected mvarSuperNodes As SuperNodes

    Public Sub New()
        ' The collection is created once, with this level as its owner, so its hooks can call
        ' OnNodeAdded and OnNodesChanged. SuperNodes has no setter, so this collection is never
        ' replaced.
        mvarSuperNodes = New SuperNodes(Me)
    End Sub

    Public Sub New(ByVal Container As IContainer)
        ' The parameterless constructor runs first so the node collection exists before the
        ' container takes the component. The container then disposes the level together with its
        ' other components.
        MyClass.New()
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Content visibility makes the designer write out the nodes inside the collection, because the
    ''' property itself cannot be assigned.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> Public ReadOnly Property SuperNodes() As SuperNodes
        Get
            Return mvarSuperNodes
        End Get
    End Property

    Public Property Caption() As String
        Get
            Return mvarCaption
        End Get
        Set(ByVal value As String)
            ' The field is stored before the event is raised, so handlers that read Caption see
            ' the new value. The event is raised even when the value is unchanged.
            mvarCaption = value
            OnPropertyChanged([Property].Caption, value)
        End Set
    End Property

    Public Property Tag() As Object
        Get
            Return mvarTag
        End Get
        Set(ByVal value As Object)
            mvarTag = value
            OnPropertyChanged([Property].Tag, value)
        End Set
    End Property

    Public Property LevelType() As SuperLevelTypeEnum
        Get
            Return mvarLevelType
        End Get
        Set(ByVal value As SuperLevelTypeEnum)
            ' LevelType and CanBeDeleted change silently: no PropertyChanged is raised for them.
            mvarLevelType = value
        End Set
    End Property

    Public Property CanBeDeleted() As Boolean
        Get
            Return mvarCanBeDeleted
        End Get
        Set(ByVal value As Boolean)
            mvarCanBeDeleted = value
        End Set
    End Property

    ''' <summary>
    ''' Bounds, DrawBounds and Index are set by the tree's layout and raise no event.
    ''' </summary>
    <Browsable(False)> Public Property Bounds() As Rectangle
    <Browsable(False)> Public Property DrawBounds() As Rectangle
    <Browsable(False)> Public Property Index() As Integer

    <Browsable(False)> Public Property SuperTree() As SuperTree
        Get
            Return mvarSuperTree
        End Get
        Set(ByVal value As SuperTree)
            ' Only nodes already in the collection are updated here. Setting Nothing detaches all
            ' of them from the tree.
            mvarSuperTree = value
            For Each myNode As SuperNode In mvarSuperNodes
                myNode.SuperTree = value
            Next
        End Set
    End Property

    ''' <summary>
    ''' An override that does not call this base method stops the PropertyChanged event for every
    ''' property.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal MyProperty As [Property], ByVal MyValue As Object)
        RaiseEvent PropertyChanged(Me, MyProperty, MyValue)
    End Sub

    ''' <summary>
    ''' Called by the node collection when a node joins this level.
    ''' </summary>
    Friend Sub OnNodeAdded(ByVal MyNode As SuperNode)
        ' The level and tree are set before the event is raised, so the tree's handler receives a
        ' node that is already attached. A level without a tree passes Nothing here, and the
        ' SuperTree setter fills it in later.
        MyNode.SuperLevel = Me
        MyNode.SuperTree = mvarSuperTree
        OnPropertyChanged([Property].SuperNode, MyNode)
    End Sub

    Friend Sub OnNodesChanged()
        ' Removals and clears raise no PropertyChanged; they only redraw, and a level without a
        ' tree does nothing.
        If Not mvarSuperTree Is Nothing Then mvarSuperTree.Redraw()
    End Sub

    ''' <summary>
    ''' This class itself raises only Caption, Tag and SuperNode.
    ''' </summary>
    Public Enum [Property]
        Bounds
        SuperNode
        DefineParentMultiCode
        MultiCodeButtonBounds
        MultiCodeButtonImagePosition
        Caption
        Tag
    End Enum
End Class

''' <summary>
''' The levels of a SuperTree, top to bottom. Each change raises the collection events the tree
''' listens to.
''' </summary>
Public Class SuperLevels
    Inherits CollectionBase

    ''' <summary>
    ''' Clearing and Cleared carry no arguments. A clear raises no Removing or Removed per level, so
    ''' listeners must handle Cleared on its own.
    ''' </summary>
    Public Event Clearing As LevelCollectionClear
    Public Event Cleared As LevelCollectionClear
    Public Event Inserting As LevelCollectionChange
    Public Event Inserted As LevelCollectionChange
    Public Event Removing As LevelCollectionChange
    Public Event Removed As LevelCollectionChange

    Private mvarSuperTree As SuperTree

    Public Sub New(ByVal MySuperTree As SuperTree)
        mvarSuperTree = MySuperTree
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As SuperLevel
        Get
            Return CType(List(Index), SuperLevel)
        End Get
    End Property

    Public Function Add(ByVal Value As SuperLevel) As Integer
        ' Returns the new level's index, which is the last position.
        Return List.Add(Value)
    End Function

    Public Sub AddRange(ByVal Values() As SuperLevel)
        ' Levels are added one at a time, so each raises its own Inserting and Inserted. An
        ' exception partway through leaves the earlier levels in the list.
        For Each myLevel As SuperLevel In Values
            Add(myLevel)
        Next
    End Sub

    Public Sub Insert(ByVal Index As Integer, ByVal Value As SuperLevel)
        List.Insert(Index, Value)
    End Sub

    Public Sub Remove(ByVal Value As SuperLevel)
        List.Remove(Value)
    End Sub

    Public Function IndexOf(ByVal Value As SuperLevel) As Integer
        Return List.IndexOf(Value)
    End Function

    Public Function Contains(ByVal Value As SuperLevel) As Boolean
        Return List.Contains(Value)
    End Function

    Protected Overrides Sub OnClear()
        RaiseEvent Clearing()
    End Sub

    Protected Overrides Sub OnClearComplete()
        RaiseEvent Cleared()
    End Sub

    Protected Overrides Sub OnInsert(ByVal Index As Integer, ByVal Value As Object)
        ' Runs before the level is in the list. An exception from a handler aborts the insert.
        RaiseEvent Inserting(Index, CType(Value, SuperLevel))
    End Sub

    Protected Overrides Sub OnInsertComplete(ByVal Index As Integer, ByVal Value As Object)
        RaiseEvent Inserted(Index, CType(Value, SuperLevel))
    End Sub

    Protected Overrides Sub OnRemove(ByVal Index As Integer, ByVal Value As Object)
        ' The level is still in the list at Index when this is raised.
        RaiseEvent Removing(Index, CType(Value, SuperLevel))
    End Sub

    Protected Overrides Sub OnRemoveComplete(ByVal Index As Integer, ByVal Value As Object)
        RaiseEvent Removed(Index, CType(Value, SuperLevel))
    End Sub
End Class

''' <summary>
''' The nodes of one level, left to right. A node added here belongs to the level and its tree.
''' </summary>
Public Class SuperNodes
    Inherits CollectionBase

    Private mvarSuperLevel As SuperLevel

    ''' <summary>
    ''' The owner must not be Nothing, since the insert, remove and clear hooks all call into it.
    ''' </summary>
    Public Sub New(ByVal MySuperLevel As SuperLevel)
        mvarSuperLevel = MySuperLevel
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As SuperNode
        Get
            Return CType(List(Index), SuperNode)
        End Get
    End Property

    Public Function Add(ByVal Value As SuperNode) As Integer
        Return List.Add(Value)
    End Function

    Public Sub AddRange(ByVal Values() As SuperNode)
        For Each myNode As SuperNode In Values
            Add(myNode)
        Next
    End Sub

    Public Sub Insert(ByVal Index As Integer, ByVal Value As SuperNode)
        List.Insert(Index, Value)
    End Sub

    Public Sub Remove(ByVal Value As SuperNode)
        List.Remove(Value)
    End Sub

    ''' <summary>
    ''' Removes the node and disposes it.
    ''' </summary>
    Public Sub Remove_Clear(ByVal Value As SuperNode)
        List.Remove(Value)
        ' Dispose runs after the removal hooks have asked for a redraw. The node should not be
        ' added again afterwards.
        Value.Dispose()
    End Sub

    Public Function IndexOf(ByVal Value As SuperNode) As Integer
        Return List.IndexOf(Value)
    End Function

    Public Function Contains(ByVal Value As SuperNode) As Boolean
        Return List.Contains(Value)
    End Function

    Protected Overrides Sub OnInsertComplete(ByVal Index As Integer, ByVal Value As Object)
        ' Add, AddRange and Insert all end here, so every added node is attached and announced.
        ' Removal does not clear a node's SuperLevel or SuperTree.
        mvarSuperLevel.OnNodeAdded(CType(Value, SuperNode))
    End Sub

    Protected Overrides Sub OnRemoveComplete(ByVal Index As Integer, ByVal Value As Object)
        mvarSuperLevel.OnNodesChanged()
    End Sub

    Protected Overrides Sub OnClearComplete()
        ' A clear gives one redraw for the whole collection, not one per node.
        mvarSuperLevel.OnNodesChanged()
    End Sub
End Class
