' Keeps the child RepositoryFolder objects that InitializeFolder creates for each subdirectory, in
' the order GetDirectories returns them. Reads by index or by folder name are public, while
' changes are Friend and so limited to this assembly. The CollectionBase hooks below let a value
' through only when its runtime type name is exactly RepositoryFolder.
Option Explicit On
Public Class RepositoryFolders
    Inherits CollectionBase

    Default Public Property Item(ByVal Index As Integer) As RepositoryFolder
        Get
            Return CType(List(Index), RepositoryFolder)
        End Get
        Set(ByVal Value As RepositoryFolder)
            List(Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Searches linearly on each folder's directory name, and the first match wins. A missing name
    ''' throws a plain Exception instead of returning Nothing, so a name must be known to exist or
    ''' the lookup wrapped in a handler.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Name As String) As RepositoryFolder
        Get
            Dim Enum1 As System.Collections.IEnumerator = List.GetEnumerator()
            While Enum1.MoveNext()
                Dim File1 As RepositoryFolder = CType(Enum1.Current, RepositoryFolder)
                If File1.Name = Name Then Return File1
            End While
            Throw New Exception("Name '" & Name & "' could not be found in the collection")
        End Get
    End Property

    ''' <summary>
    ''' Returns the appended folder's index; InitializeFolder uses it to grow the tree.
    ''' </summary>
    Friend Function Add(ByVal Value As RepositoryFolder) As Integer
        Return (List.Add(Value))
    End Function

    Public Function IndexOf(ByVal Value As RepositoryFolder) As Integer
        Return (List.IndexOf(Value))
    End Function

    Friend Sub Insert(ByVal Index As Integer, ByVal Value As RepositoryFolder)
        List.Insert(Index, Value)
    End Sub

    Friend Sub Remove(ByVal Value As RepositoryFolder)
        List.Remove(Value)
    End Sub

    Public Function Contains(ByVal Value As RepositoryFolder) As Boolean
        Return (List.Contains(Value))
    End Function

    Protected Overrides Sub OnInsert(ByVal Index As Integer, ByVal Value As Object)
        ' The type's Name string is compared, not the type itself: a subclass fails, and Nothing
        ' fails earlier at GetType with a NullReferenceException.
        If Value.GetType().Name <> "RepositoryFolder" Then
            Throw New ArgumentException("Value must be of type GarroTix.Compatibility.RepositoryFolder.", "Value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal Index As Integer, ByVal Value As Object)
        If Value.GetType().Name <> "RepositoryFolder" Then
            Throw New ArgumentException("Value must be of type GarroTix.Compatibility.RepositoryFolder.", "Value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal Index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If newValue.GetType().Name <> "RepositoryFolder" Then
            Throw New ArgumentException("newValue must be of type GarroTix.Compatibility.RepositoryFolder.", "newValue")
        End If
    End Sub

    Protected Overrides Sub OnValidate(ByVal Value As Object)
        If Value.GetType().Name <> "RepositoryFolder" Then
            Throw New ArgumentException("Value must be of type GarroTix.Compatibility.RepositoryFolder.")
        End If
    End Sub
End Class
