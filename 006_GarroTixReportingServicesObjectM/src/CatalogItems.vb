' An ArrayList of CatalogItem objects tied to a parent Server or CatalogItem. The indexers and the
' name lookup cast stored entries back to CatalogItem, and removing an entry also deletes it on
' the report server reached through that parent. The parent must be assigned before Remove or
' Refresh can reach a server; with any other parent, only the local list changes.
Imports System.Collections.ObjectModel
Public Class CatalogItems
    Inherits ArrayList

#Region " Member Variables "
    ''' <summary>
    ''' Typed as Object so that either a Server or a CatalogItem can own the list; Remove and
    ''' Refresh choose their server call by testing its type.
    ''' </summary>
    Private mvarParent As Object
#End Region

#Region " Properties "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets a reference to the parent Server or CatalogItem.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Friend Property Parent() As Object
        Get
            Return mvarParent
        End Get
        Set(ByVal value As Object)
            mvarParent = value
        End Set
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As CatalogItem
        Get
            Return CType(MyBase.Item(Index), CatalogItem)
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal Name As String) As CatalogItem
        Get
            ' A name that is not found gives -1, and the ArrayList indexer then throws
            ' ArgumentOutOfRangeException instead of returning Nothing.
            Dim i As Integer = IndexOf(Name)
            Return Item(i)
        End Get
    End Property
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Searches for the specified CatalogItem and returns the zero-based index of the 
    ''' first occurrence within the entire parent collection.
    ''' </summary>
    ''' <param name="Name">The name of the CatalogItem to locate.</param>
    ''' -----------------------------------------------------------------------------
    Public Overloads Function IndexOf(ByVal Name As String) As Integer
        Dim myIndex As Integer = -1
        ' Linear scan that stops at the first entry whose Name equals the argument; an empty list
        ' or no match leaves -1.
        For Each iCatalogItem As CatalogItem In Me
            If iCatalogItem.Name = Name Then
                myIndex = MyBase.IndexOf(iCatalogItem)
                Exit For
            End If
        Next

        Return myIndex
    End Function
#End Region

#Region " Methods "
    Public Overrides Sub Remove(ByVal obj As Object)
        ' Routes the base-class Remove into the typed overload so that every removal also deletes
        ' on the server; an object that is not a CatalogItem fails the cast.
        Remove(CType(obj, CatalogItem))
    End Sub
    Public Overloads Sub Remove(ByVal Item As CatalogItem)
        MyBase.Remove(Item)

        ' -- remove the item from the server
        If TypeOf mvarParent Is Server Then
            ' Under a Server parent the item sits at the root, so its path is "/" plus its name;
            ' for example, "Sales" becomes "/Sales".
            CType(mvarParent, Server).DeleteItem("/" & Item.Name)
        ElseIf TypeOf mvarParent Is CatalogItem Then
            CType(mvarParent, CatalogItem).Server.DeleteItem(Item.Catalogitem.Path)
        End If
    End Sub
    Public Sub Refresh()
        ' After this the list holds only a single EmptyItem placeholder.
        Me.Clear()
        Me.Add(New EmptyItem)

        Dim myItemCount As Integer
        If TypeOf mvarParent Is Server Then
            ' Server.CatalogItems calls ListChildren on the server whenever its own list is empty.
            myItemCount = CType(mvarParent, Server).CatalogItems.Count
        ElseIf TypeOf mvarParent Is CatalogItem Then
            ' A CatalogItem parent is read as a Folder here, so the parent must be a Folder for
            ' this cast to succeed.
            myItemCount = (CType(mvarParent, Folder)).CatalogItems.Count
        End If

    End Sub

    Friend Class EmptyItem
        Inherits CatalogItem
    End Class

#End Region
End Class
