' Holds the hierarchies of one dimension with unique names and lookup by index or exact name.
' Cube, Database, Server and Client are read through the owning dimension instead of being stored.
Imports System.Collections.Generic
Imports Microsoft.AnalysisServices.AdomdClient
Imports AdomdInteropPlus = Microsoft.AnalysisServices
Public Class Heirarchies
  Inherits BaseCollectionObject
  Private mvarDimension As Dimension
  Sub New(ByRef MyDimension As Dimension)
    mvarDimension = MyDimension
  End Sub

  ''' <summary>
  ''' Adds only names not yet present (exact, case-sensitive) and returns the new index. A name
  ''' already present adds nothing and returns the base IndexOf of the passed object, which compares
  ''' objects, not names.
  ''' </summary>
  Overloads Function Add(ByVal MyCategory As Heirarchy) As Integer
    If CheckingExistingItem(MyCategory.Name) = False Then
      Insert(List.Count, MyCategory)
      Return List.Count - 1
    Else
      Return MyBase.IndexOf(MyCategory)
    End If
  End Function
  Overloads Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Heirarchy)
    List.Insert(MyIndex, MyCategory)
  End Sub
  Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As Heirarchy
    Get
      Return List.Item(Index)
    End Get
  End Property
  ''' <summary>
  ''' Returns the first hierarchy whose Name equals the argument exactly, or Nothing when none does.
  ''' </summary>
  Default Public Overloads ReadOnly Property Item(ByVal MyNetworkName As String) As Heirarchy
    Get
      For Each Heirarchy As Heirarchy In List
        If Heirarchy.Name = MyNetworkName Then
          Return Heirarchy
        End If
      Next
      Return Nothing
    End Get
  End Property
  Overloads Sub Remove(ByVal Category As Heirarchy)
    List.Remove(Category)
  End Sub
  Function Contains(ByVal Category As Heirarchy) As Boolean
    Return List.Contains(Category)
  End Function
  ''' <summary>
  ''' Linear name scan through the index indexer; an empty collection gives False without looping.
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
      Return ObjectTypeEnum.Heirarchies
    End Get
  End Property
  Public Overrides ReadOnly Property ModuleName As String
    Get
      Return Me.GetType.Name
    End Get
  End Property
  Public ReadOnly Property Dimension As Dimension
    Get
      Return mvarDimension
    End Get
  End Property
  ''' <summary>
  ''' Each context property goes through the dimension at call time, so it reflects whatever that
  ''' dimension currently reports.
  ''' </summary>
  Public ReadOnly Property Cube As Cube
    Get
      Return mvarDimension.Cube
    End Get
  End Property
  Public ReadOnly Property Database As Database
    Get
      Return mvarDimension.Database
    End Get
  End Property
  Public ReadOnly Property Server As Server
    Get
      Return mvarDimension.Server
    End Get
  End Property
  Public ReadOnly Property Client As Client
    Get
      Return mvarDimension.Client
    End Get
  End Property

End Class
