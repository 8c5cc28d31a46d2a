Imports System.ComponentModel

''' <summary>
''' One row of an ABCAnalysisControl: the nodes laid out side by side in it, the MDX that filled
''' it, the members a drill-down from it starts from and the levels it can drill down to. Each
''' node added or removed is reported through PropertyChanged, so the control wires and lays it
''' out.
''' </summary>
<DesignTimeVisible(False), ToolboxItem(False)> Public Class ABCAnalysisLevel
    Inherits Component

    Public Delegate Sub PropChangeHandler(ByVal MyLevel As ABCAnalysisLevel, ByVal MyProperty As [Property], ByVal MyValue As Object)
    Public Event PropertyChanged As PropChangeHandler

    Protected mvarLevelType As LevelTypeEnum
    Protected mvarABCAnalysisControl As ABCAnalysisControl
    Protected mvarABCAnalysisNodes As ABCAnalysisNodes
    Protected mvarABCAnalysisDescendantLevels As ABCAnalysisDescendantLevels
    Protected mvarABCDrilldownMembers As ABCAnalysisMembers
    Protected mvarMdxCommand As String = ""

    Public Sub New()
        mvarABCAnalysisNodes = New ABCAnalysisNodes(Me)
        mvarABCAnalysisDescendantLevels = New ABCAnalysisDescendantLevels(Me)
    End Sub

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> Public ReadOnly Property ABCAnalysisNodes() As ABCAnalysisNodes
        Get
            Return mvarABCAnalysisNodes
        End Get
    End Property

    Public ReadOnly Property ABCAnalysisDescendantLevels() As ABCAnalysisDescendantLevels
        Get
            Return mvarABCAnalysisDescendantLevels
        End Get
    End Property

    ''' <summary>
    ''' The members a drill-down from this level's nodes keeps in its query; Nothing until set.
    ''' </summary>
    Public Property ABCDrilldownMembers() As ABCAnalysisMembers
        Get
            Return mvarABCDrilldownMembers
        End Get
        Set(ByVal value As ABCAnalysisMembers)
            mvarABCDrilldownMembers = value
        End Set
    End Property

    Public Property MdxCommand() As String
        Get
            Return mvarMdxCommand
        End Get
        Set(ByVal value As String)
            mvarMdxCommand = value
        End Set
    End Property

    Public Property LevelType() As LevelTypeEnum
        Get
            Return mvarLevelType
        End Get
        Set(ByVal value As LevelTypeEnum)
            mvarLevelType = value
            OnPropertyChanged([Property].LevelType, value)
        End Set
    End Property

    ''' <summary>
    ''' Bounds and DrawBounds are set by the control's layout and painting and raise no event.
    ''' </summary>
    <Browsable(False)> Public Property Bounds() As Rectangle
    <Browsable(False)> Public Property DrawBounds() As Rectangle

    <Browsable(False)> Public Property ABCAnalysisControl() As ABCAnalysisControl
        Get
            Return mvarABCAnalysisControl
        End Get
        Set(ByVal value As ABCAnalysisControl)
            mvarABCAnalysisControl = value
            For Each myNode As ABCAnalysisNode In mvarABCAnalysisNodes
                myNode.ABCAnalysisControl = value
            Next
        End Set
    End Property

    Protected Overridable Sub OnPropertyChanged(ByVal MyProperty As [Property], ByVal MyValue As Object)
        RaiseEvent PropertyChanged(Me, MyProperty, MyValue)
    End Sub

    ''' <summary>
    ''' Called by the node collection as nodes join and leave this level.
    ''' </summary>
    Friend Sub OnNodeChange(ByVal MyProperty As [Property], ByVal MyNode As ABCAnalysisNode)
        If MyProperty = [Property].ItemInserted Then
            MyNode.ABCAnalysisLevel = Me
            MyNode.ABCAnalysisControl = mvarABCAnalysisControl
        End If
        OnPropertyChanged(MyProperty, MyNode)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then OnPropertyChanged([Property].Destroyed, Nothing)
        MyBase.Dispose(disposing)
    End Sub

    Public Enum [Property]
        Destroyed
        ItemInserting
        ItemInserted
        ItemRemoving
        ItemRemoved
        LevelType
        LevelUseMeasures
    End Enum
End Class

''' <summary>
''' The levels of an ABCAnalysisControl, top to bottom: the root level first, then one level per
''' drill-down. Each change raises the collection events the control listens to.
''' </summary>
Public Class ABCAnalysisLevels
    Inherits CollectionBase

    Public Event Clearing As LevelCollectionClear
    Public Event Cleared As LevelCollectionClear
    Public Event Inserting As LevelCollectionChange
    Public Event Inserted As LevelCollectionChange
    Public Event Removing As LevelCollectionChange
    Public Event Removed As LevelCollectionChange

    Private mvarABCAnalysisControl As ABCAnalysisControl

    Public Sub New(ByVal MyABCAnalysisControl As ABCAnalysisControl)
        mvarABCAnalysisControl = MyABCAnalysisControl
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As ABCAnalysisLevel
        Get
            Return CType(List(Index), ABCAnalysisLevel)
        End Get
    End Property

    Public Function Add(ByVal Value As ABCAnalysisLevel) As Integer
        Return List.Add(Value)
    End Function

    Public Sub Insert(ByVal Index As Integer, ByVal Value As ABCAnalysisLevel)
        List.Insert(Index, Value)
    End Sub

    Public Sub Remove(ByVal Value As ABCAnalysisLevel)
        List.Remove(Value)
    End Sub

    Public Function IndexOf(ByVal Value As ABCAnalysisLevel) As Integer
        Return List.IndexOf(Value)
    End Function

    Public Function Contains(ByVal Value As ABCAnalysisLevel) As Boolean
        Return List.Contains(Value)
    End Function

    Protected Overrides Sub OnClear()
        RaiseEvent Clearing()
    End Sub

    Protected Overrides Sub OnClearComplete()
        RaiseEvent Cleared()
    End Sub

    Protected Overrides Sub OnInsert(ByVal Index As Integer, ByVal Value As Object)
        RaiseEvent Inserting(Index, CType(Value, ABCAnalysisLevel))
    End Sub

    Protected Overrides Sub OnInsertComplete(ByVal Index As Integer, ByVal Value As Object)
        RaiseEvent Inserted(Index, CType(Value, ABCAnalysisLevel))
    End Sub

    Protected Overrides Sub OnRemove(ByVal Index As Integer, ByVal Value As Object)
        RaiseEvent Removing(Index, CType(Value, ABCAnalysisLevel))
    End Sub

    Protected Overrides Sub OnRemoveComplete(ByVal Index As Integer, ByVal Value As Object)
        RaiseEvent Removed(Index, CType(Value, ABCAnalysisLevel))
    End Sub
End Class

''' <summary>
''' The nodes of one level, left to right. A node added here belongs to the level and its control.
''' </summary>
Public Class ABCAnalysisNodes
    Inherits CollectionBase

    Private mvarABCAnalysisLevel As ABCAnalysisLevel

    Public Sub New(ByVal MyABCAnalysisLevel As ABCAnalysisLevel)
        mvarABCAnalysisLevel = MyABCAnalysisLevel
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As ABCAnalysisNode
        Get
            Return CType(List(Index), ABCAnalysisNode)
        End Get
    End Property

    Public Function Add(ByVal Value As ABCAnalysisNode) As Integer
        Return List.Add(Value)
    End Function

    Public Sub Remove(ByVal Value As ABCAnalysisNode)
        List.Remove(Value)
    End Sub

    Public Function IndexOf(ByVal Value As ABCAnalysisNode) As Integer
        Return List.IndexOf(Value)
    End Function

    Protected Overrides Sub OnInsert(ByVal Index As Integer, ByVal Value As Object)
        mvarABCAnalysisLevel.OnNodeChange(ABCAnalysisLevel.Property.ItemInserting, CType(Value, ABCAnalysisNode))
    End Sub

    Protected Overrides Sub OnInsertComplete(ByVal Index As Integer, ByVal Value As Object)
        mvarABCAnalysisLevel.OnNodeChange(ABCAnalysisLevel.Property.ItemInserted, CType(Value, ABCAnalysisNode))
    End Sub

    Protected Overrides Sub OnRemove(ByVal Index As Integer, ByVal Value As Object)
        mvarABCAnalysisLevel.OnNodeChange(ABCAnalysisLevel.Property.ItemRemoving, CType(Value, ABCAnalysisNode))
    End Sub

    Protected Overrides Sub OnRemoveComplete(ByVal Index As Integer, ByVal Value As Object)
        mvarABCAnalysisLevel.OnNodeChange(ABCAnalysisLevel.Property.ItemRemoved, CType(Value, ABCAnalysisNode))
    End Sub
End Class
