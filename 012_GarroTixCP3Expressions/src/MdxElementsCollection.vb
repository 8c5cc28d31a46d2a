' Stores Expression objects under string keys that are lowercased on every add, lookup and
' membership test, so keys match regardless of case. Enumerating the collection yields only the
' stored expressions, without their keys.
Option Explicit On

Imports System.Collections.Generic

Public Class MdxElementsCollection
    Implements IEnumerable(Of Expression)

    Private mvarDictionary As New Dictionary(Of String, Expression)

    Public Function Contains(ByVal Key As String) As Boolean

        Return mvarDictionary.ContainsKey(Key.ToLower)

    End Function
    Public Sub Add(ByVal Item As Expression, ByVal Key As String)

        ' Keys that differ only in case collide here, and Dictionary.Add throws ArgumentException
        ' on such a duplicate.
        mvarDictionary.Add(Key.ToLower, Item)

    End Sub

    Default Public ReadOnly Property Item(ByVal Key As String) As Expression
        Get
            ' A missing key throws KeyNotFoundException rather than returning Nothing, so check
            ' Contains first.
            Return mvarDictionary.Item(Key.ToLower)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return mvarDictionary.Count
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of GarroTix.CP3.Expressions.Expression) Implements System.Collections.Generic.IEnumerable(Of GarroTix.CP3.Expressions.Expression).GetEnumerator
        Return mvarDictionary.Values.GetEnumerator()
    End Function


    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mvarDictionary.Values.GetEnumerator()
    End Function
End Class
