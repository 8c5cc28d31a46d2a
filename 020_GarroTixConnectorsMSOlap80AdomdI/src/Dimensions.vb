' Holds the dimensions of one cube and keeps their names unique on Add. Lookup works by position,
' by exact name or by the ADOMD unique name. Cube, Database, Server and Client are taken from the
' owning cube.
Imports System.Collections.Generic
Imports Microsoft.AnalysisServices.AdomdClient
Imports AdomdInteropPlus = Microsoft.AnalysisServices

Public Class Dimensions
  Inherits BaseCollectionObject
  Private mvarCube As Cube
  Sub New(ByRef MyCube As Cube)
    mvarCube = MyCube
  End Sub

  ''' <summary>
  ''' When no dimension has this Name (exact, case-sensitive), the item is appended and its new
  ''' index returned. For a duplicate nothing is added and the base IndexOf of the passed object is
  ''' returned.
  ''' </summary>
  Overloads Function Add(ByVal MyCategory As Dimension) As Integer
    If CheckingExistingItem(MyCategory.Name) = False Then
      Insert(List.Count, MyCategory)
      Return List.Count - 1
    Else
      Return MyBase.IndexOf(MyCategory)
    End If
  End Function
  Overloads Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Dimension)
    List.Insert(MyIndex, MyCategory)
  End Sub
  Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As Dimension
    Get
      Return List.Item(Index)
    End Get
  End Property
  ''' <summary>
  ''' Returns the first dimension whose Name equals the argument exactly and case-sensitively, or
  ''' Nothing.
  ''' </summary>
  Default Public Overloads ReadOnly Property Item(ByVal MyNetworkName As String) As Dimension
    Get
      For Each Dimension As Dimension In List
        If Dimension.Name = MyNetworkName Then
          Return Dimension
        End If
      Next
      Return Nothing
    End Get
  End Property
  Overloads Sub Remove(ByVal Category As Dimension)
    List.Remove(Category)
  End Sub
  Function Contains(ByVal Category As Dimension) As Boolean
    Return List.Contains(Category)
  End Function
  ''' <summary>
  ''' Linear scan through the index indexer; an empty collection returns False at once.
  ''' </summary>
  Private Function CheckingExistingItem(ByVal Key As String) As Boolean
    Dim i As Integer
    If Count <= 0 Then
      Return False
    Else
      For i = 0 To Count - 1
        If Me.Item(i).Name.Equals(Key) Then
          Return True
        End If
      Next
    End If
    Return False
  End Function
  Public Overrides ReadOnly Property ObjectType As ObjectTypeEnum
    Get
      Return ObjectTypeEnum.Dimensions
    End Get
  End Property
  Public Overrides ReadOnly Property ModuleName As String
    Get
      Return Me.GetType.Name
    End Get
  End Property
  Public ReadOnly Property Cube As Cube
    Get
      Return mvarCube
    End Get
  End Property
  ''' <summary>
  ''' Database, Server and Client are read through the owning cube on each call rather than stored
  ''' here.
  ''' </summary>
  Public ReadOnly Property Database As Database
    Get
      Return mvarCube.Database
    End Get
  End Property
  Public ReadOnly Property Server As Server
    Get
      Return mvarCube.Server
    End Get
  End Property
  Public ReadOnly Property Client As Client
    Get
      Return mvarCube.Client
    End Get
  End Property
  ''' <summary>
  ''' Matches on the UniqueName of each item's AdomdDimension, so every item scanned needs that set.
  ''' Returns the first match or Nothing.
  ''' </summary>
  Public Function FindByUniqueName(ByVal UniqueName As String) As Dimension
    For Each Dimension As Dimension In List
      If Dimension.AdomdDimension.UniqueName = UniqueName Then
        Return Dimension
      End If
    Next
    Return Nothing
  End Function

End Class
