' Keeps an ordered list of LevelProperty objects for one Level and finds them by position, by Name
' or by unique name. Add refuses a second entry whose Name already appears. The unique-name lookup
' depends on the level's hierarchy. In a parent-child hierarchy the key is built from the
' hierarchy unique name and the property Name; otherwise each item's stored UniqueName is
' compared. Every context property, and so that lookup too, reads through the Level given to the
' constructor, which must therefore be set.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
''' -----------------------------------------------------------------------------
''' Project	 : ZenlaTo
''' Class	 : Cube.LevelProperties
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' 	Collection of LevelProperty objects
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class LevelProperties
    Inherits BaseCollectionObject
    ''' <summary>
    ''' The owning level. The context properties below read through it on every call rather than
    ''' caching anything.
    ''' </summary>
    Private mvarLevel As Level
    Sub New(ByRef MyLevel As Level)
        mvarLevel = MyLevel
    End Sub
    ''' <summary>
    ''' Appends at the end only when no item has an equal Name (case-sensitive, via
    ''' CheckingExistingItem). After an append the new last index is returned, e.g. 3 items before
    ''' gives 3. On a name clash nothing is inserted and the result comes from IndexOf for the
    ''' object passed in.
    ''' </summary>
    Public Overloads Function Add(ByVal MyCategory As LevelProperty) As Integer
        If CheckingExistingItem(MyCategory.Name) = False Then
            Me.Insert(List.Count, MyCategory)
            'return the index of the item inserted
            Return List.Count - 1
        Else
            Return IndexOf(MyCategory)
        End If
    End Function

    ''' <summary>
    ''' Writes straight to the list with no name check, so the uniqueness that Add keeps applies
    ''' only to items added through Add.
    ''' </summary>
    Public Overloads Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As LevelProperty)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As LevelProperty
        Get
            Return List.Item(Index)
        End Get
    End Property
    ''' <summary>
    ''' Linear scan returning the first item whose Name matches; Nothing when there is no match or
    ''' the list is empty.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyNetworkName As String) As LevelProperty
        Get
            For Each lp As LevelProperty In List
                If lp.Name = MyNetworkName Then
                    Return lp
                End If
            Next
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property ItemByUniqueName(ByVal MyNetworkName As String) As LevelProperty
        Get
            Dim MyCurrentLevelProperty As LevelProperty
            Dim MyCollection As IEnumerator
            Dim MyLevelPropertyNetworkName As String = ""

            MyCollection = List.GetEnumerator
            ' Parent-child case: the key is rebuilt as hierarchy unique name plus the bracketed
            ' Name, e.g. [Employees] and Title give [Employees].[Title]. Both sides are
            ' upper-cased, so case does not matter.
            If Heirarchy.IsParentChildHierarchy = True Then
                While MyCollection.MoveNext
                    MyCurrentLevelProperty = MyCollection.Current
                    MyLevelPropertyNetworkName = MyCurrentLevelProperty.HierarchyUniqueName & ".[" & MyCurrentLevelProperty.Name & "]"
                    If MyLevelPropertyNetworkName.ToUpper.Equals(MyNetworkName.ToUpper) = True Then
                        Return MyCurrentLevelProperty
                    End If
                End While
            Else
                ' Other hierarchies compare each item's stored UniqueName, also upper-cased, so
                ' each item's UniqueName and the argument must be non-Nothing.
                While MyCollection.MoveNext
                    MyCurrentLevelProperty = MyCollection.Current
                    If MyCurrentLevelProperty.UniqueName.ToUpper.Equals(MyNetworkName.ToUpper) = True Then
                        Return MyCurrentLevelProperty
                    End If
                End While
            End If
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As LevelProperty)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As LevelProperty) As Boolean
        Return List.Contains(Category)
    End Function

    ''' <summary>
    ''' Ordinal, case-sensitive match on Name. An empty list returns False before looping, and each
    ''' stored Name must be non-Nothing for Equals to be called on it.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim index As Integer
        Dim MyLinkedCategory As LevelProperty

        If Count <= 0 Then Return False
        For index = 0 To (Count - 1)
            MyLinkedCategory = Me.Item(index)
            If MyLinkedCategory.Name.Equals(Key) Then
                Return True
            End If
        Next
        Return False
    End Function
#Region " Properties "
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.LevelProperties
        End Get
    End Property

    ''' <summary>
    ''' Uses the runtime type, so a derived collection reports its own class name.
    ''' </summary>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    Public ReadOnly Property Level() As Level
        Get
            Return mvarLevel
        End Get
    End Property
    Public ReadOnly Property Heirarchy() As Heirarchy
        Get
            Return mvarLevel.Heirarchy
        End Get
    End Property
    Public ReadOnly Property Dimension() As Dimension
        Get
            Return mvarLevel.Dimension
        End Get
    End Property
    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarLevel.Cube
        End Get
    End Property
    Public ReadOnly Property Database() As Database
        Get
            Return mvarLevel.Database
        End Get
    End Property
    Public ReadOnly Property Server() As Server
        Get
            Return mvarLevel.Server
        End Get
    End Property
    Public ReadOnly Property Client() As Client
        Get
            Return mvarLevel.Client
        End Get
    End Property
#End Region
End Class
