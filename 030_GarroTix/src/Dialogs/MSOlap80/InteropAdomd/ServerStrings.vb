' Keeps a list of strings without case-insensitive duplicates. Add appends a string only if no
' stored entry matches it ignoring case, and returns its index. Remove, Contains and IndexOf defer
' to the underlying list's exact comparison.
Option Explicit On
Option Strict On

Namespace Dialogs.MSOlap80.InteropAdomd
Public Class ServerStrings
    Inherits System.Collections.CollectionBase
    Public Function Add(ByVal MyCategory As String) As Integer
        ' Strings starting with "ORACLE:" in any case go through Add_Oracle, which performs the
        ' same duplicate check and append.
        If MyCategory.ToUpper.StartsWith("ORACLE:") = True Then Return Add_Oracle(MyCategory)
        If Me.CheckingExistingItem(MyCategory) = False Then
            Me.Insert(Me.List.Count, MyCategory)
            Return List.Count - 1
        Else
            ' For example, with "Srv1" stored at 0, Add("SRV1") finds "Srv1" through the string
            ' indexer, and IndexOf returns 0. Nothing is inserted.
            Return Me.IndexOf(Me.Item(MyCategory))
        End If
    End Function

    Private Function Add_Oracle(ByVal MyCategory As String) As Integer
        If Me.CheckingExistingItem(MyCategory) = False Then
            Me.Insert(Me.List.Count, MyCategory)
            Return List.Count - 1
        Else
            Return Me.IndexOf(Me.Item(MyCategory))
        End If
    End Function
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As String)
        List.Insert(MyIndex, MyCategory)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Integer) As String
        Get
            Return CStr(List.Item(Index))
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal Mykey As String) As String
        Get
            ' Returns the first entry equal to Mykey ignoring case, or Nothing when none matches
            ' or the list is empty.
            If Count <= 0 Then Return Nothing
            Dim _i_index As Integer
            Dim _tmp_string As String
            For _i_index = 0 To Count - 1 '0 based collection
                _tmp_string = Me.Item(_i_index)
                ' ToUpper uses the current culture, so matching follows its casing rules.
                If _tmp_string.ToUpper.Equals(Mykey.ToUpper) = True Then Return _tmp_string
            Next _i_index
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The match is case-sensitive, so Remove("SRV1") leaves "Srv1" in place.
    ''' </summary>
    Public Sub Remove(ByVal Category As String)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As String) As Boolean
        Return List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As String) As Integer
        Return List.IndexOf(Category)
    End Function
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        Dim _i_index As Integer
        Dim _tmp_string As String
        For _i_index = 0 To Count - 1 '0 based collection
            _tmp_string = Me.Item(_i_index)
            If _tmp_string.ToUpper.Equals(Key.ToUpper) = True Then Return True
        Next _i_index
        Return False
    End Function
End Class
End Namespace
