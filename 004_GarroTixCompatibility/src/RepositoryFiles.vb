' Holds the RepositoryFile objects that a RepositoryFolder builds from its configuration list, and
' accepts only values whose runtime type is named RepositoryFile. Outside code can read by
' position or by name, search, and test membership. Adding, inserting and removing are Friend, so
' only this assembly can change the list. CollectionBase sends every insert, remove and set
' through the hooks below, which reject a wrongly typed value before the list changes.
Option Explicit On
Public Class RepositoryFiles
    Inherits System.Collections.CollectionBase

    Default Public Property Item(ByVal Index As Integer) As RepositoryFile
        Get
            Return (CType(List(Index), RepositoryFile))
        End Get
        Set(ByVal Value As RepositoryFile)
            List(Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Scans in list order and returns the first file whose Name equals the argument under VB's =
    ''' operator, so with duplicate names only the earliest can be reached; an empty list or no
    ''' match throws.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Name As String) As RepositoryFile
        Get
            Dim Enum1 As System.Collections.IEnumerator = List.GetEnumerator()
            While Enum1.MoveNext()
                Dim File1 As RepositoryFile = CType(Enum1.Current, RepositoryFile)
                If File1.Name = Name Then Return File1
            End While
            Throw New Exception("Name '" & Name & "' could not be found in the collection")
        End Get
    End Property

    ''' <summary>
    ''' Returns the index at which the file was appended.
    ''' </summary>
    Friend Function Add(ByVal Value As RepositoryFile) As Integer
        Return (List.Add(Value))
    End Function

    Public Function IndexOf(ByVal Value As RepositoryFile) As Integer
        Return (List.IndexOf(Value))
    End Function

    Friend Sub Insert(ByVal Index As Integer, ByVal Value As RepositoryFile)
        List.Insert(Index, Value)
    End Sub

    Friend Sub Remove(ByVal Value As RepositoryFile)
        List.Remove(Value)
    End Sub

    Public Function Contains(ByVal Value As RepositoryFile) As Boolean
        Return (List.Contains(Value))
    End Function

    Protected Overrides Sub OnInsert(ByVal Index As Integer, ByVal Value As Object)
        ' Only the simple type name is compared, so a subclass of RepositoryFile is rejected, and
        ' a Nothing value fails at GetType with a NullReferenceException.
        If Value.GetType().Name <> "RepositoryFile" Then
            Throw New ArgumentException("Value must be of type GarroTix.Compatibility.RepositoryFile.", "Value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal Index As Integer, ByVal Value As Object)
        If Value.GetType().Name <> "RepositoryFile" Then
            Throw New ArgumentException("Value must be of type GarroTix.Compatibility.RepositoryFile.", "Value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal Index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If newValue.GetType().Name <> "RepositoryFile" Then
            Throw New ArgumentException("newValue must be of type GarroTix.Compatibility.RepositoryFile.", "newValue")
        End If
    End Sub

    Protected Overrides Sub OnValidate(ByVal Value As Object)
        If Value.GetType().Name <> "RepositoryFile" Then
            Throw New ArgumentException("Value must be of type GarroTix.Compatibility.RepositoryFile.")
        End If
    End Sub

End Class
