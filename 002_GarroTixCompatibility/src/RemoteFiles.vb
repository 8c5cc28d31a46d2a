' Holds RemoteFile objects in an ordered list, read by position or looked up by filename. Adding,
' inserting and removing are Friend, so only code in the same assembly can change the contents.
' Other callers can read, replace by index, search and test membership. Every change passes
' through type-name checks that reject any object whose runtime class is not named RemoteFile.
Imports System.Runtime.InteropServices

<ProgId("RemoteFiles_NET.RemoteFiles")> _
Public Class RemoteFiles
    Inherits System.Collections.CollectionBase

    Default Public Property Item(ByVal Index As Integer) As RemoteFile
        Get
            Return CType(Me.List(Index), RemoteFile)
        End Get
        Set(ByVal value As RemoteFile)
            Me.List(Index) = value
        End Set
    End Property
    ''' <summary>
    ''' This is a linear scan that returns the first file whose Filename equals Name. If none
    ''' matches, it throws a plain Exception naming the filename rather than returning Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Name As String) As RemoteFile
        Get
            For Each tmpFile As RemoteFile In List
                If tmpFile.Filename = Name Then
                    Return tmpFile
                End If
            Next
            Dim tmpErrorMessage As String = "Filename '" & Name & "' could not be found in the collection"
            Throw New Exception(tmpErrorMessage)
        End Get
    End Property

    Friend Function Add(ByVal Value As RemoteFile) As Integer
        Return List.Add(Value)
    End Function

    Public Function IndexOf(ByVal Value As RemoteFile) As Integer
        Return List.IndexOf(Value)
    End Function

    Friend Sub Insert(ByVal Index As Integer, ByVal Value As RemoteFile)
        List.Insert(Index, Value)
    End Sub
    Friend Sub Remove(ByVal Value As RemoteFile)
        List.Remove(Value)
    End Sub
    Public Function Contains(ByVal Value As RemoteFile) As Boolean
        Return List.Contains(Value)
    End Function

    Protected Overrides Sub OnInsert(ByVal Index As Integer, ByVal Value As Object)
        ' The check compares only the runtime type's simple name, so a class derived from
        ' RemoteFile is rejected because its own name differs.
        If Value.GetType.Name <> "RemoteFile" Then
            Throw New ArgumentException("Value must be of type RemoteFile.", "Value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal Index As Integer, ByVal Value As Object)
        If Value.GetType.Name <> "RemoteFile" Then
            Throw New ArgumentException("Value must be of type RemoteFile.", "Value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal Index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If newValue.GetType.Name <> "RemoteFile" Then
            Throw New ArgumentException("newValue must be of type RemoteFile.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls OnValidate before its insert, set and remove hooks, so this same
    ''' type-name test runs ahead of OnInsert, OnSet and OnRemove.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal Value As Object)
        If Value.GetType.Name <> "RemoteFile" Then
            Throw New ArgumentException("Value must be of type RemoteFile.")
        End If
    End Sub


End Class
