' Produces new GUID strings, optionally without their braces or with a leading underscore, and
' provides a serializable list that accepts only String values. The list forwards its typed
' members to CollectionBase's inner List, which runs the type checks before each change.
Imports System
Namespace Strings

    <Serializable()> Public Class GuidHelper


        Public Shared Function GetGUID(Optional ByVal KeepParenthesis As Boolean = False, Optional ByVal AddUnderscorePrefix As Boolean = False) As String

            ' Format "B" yields the 38-character braced form, which is uppercased here.
            Dim newGUID As String = System.Guid.NewGuid.ToString("B").ToUpper

            If Not KeepParenthesis Then
                ' Mid is 1-based, so Mid(s, 2) drops the opening brace (38 to 37 characters), and
                ' the next line's Mid(s, 1, Len - 1) drops the closing one (37 to 36).
                newGUID = Mid(newGUID, 2)
                newGUID = Mid(newGUID, 1, Len(newGUID) - 1)
            End If

            If AddUnderscorePrefix Then
                ' With the prefix the result is 37 characters without braces, or 39 with them.
                newGUID = "_" & newGUID
            End If

            Return newGUID

        End Function

    End Class

    <Serializable()> Public Class StringCollection
        Inherits System.Collections.CollectionBase

        Default Public Property Item(ByVal index As Integer) As String
            Get
                ' The Object from the list is converted to String implicitly, which relies on
                ' Option Strict being off.
                Return List(index)
            End Get

            Set(ByVal Value As String)
                List(index) = Value
            End Set
        End Property


        Public Function Add(ByVal Value As String) As Integer
            Return List.Add(Value)
        End Function

        Public Function IndexOf(ByVal Value As String) As Integer
            Return List.IndexOf(Value)
        End Function

        Public Sub Insert(ByVal index As Integer, ByVal Value As String)
            List.Insert(index, Value)
        End Sub

        Public Sub Remove(ByVal Value As String)
            List.Remove(Value)
        End Sub

        Public Function Contains(ByVal Value As String) As Boolean
            Return List.Contains(Value)
        End Function

        Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal Value As Object)
            ' Nothing cannot be stored, because GetType on it throws a NullReferenceException
            ' before the comparison.
            If Value.GetType.Name <> "String" Then
                Throw New ArgumentException("Value must be of type String.", "Value")
            End If
        End Sub

        Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal Value As Object)
            If Value.GetType.Name <> "String" Then
                Throw New ArgumentException("Value must be of type String.", "Value")
            End If
        End Sub

        Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
            If newValue.GetType.Name <> "String" Then
                Throw New ArgumentException("newValue must be of type String.", "newValue")
            End If

        End Sub

        ''' <summary>
        ''' CollectionBase runs this before each insert, set and remove, ahead of the matching hook
        ''' above.
        ''' </summary>
        Protected Overrides Sub OnValidate(ByVal Value As Object)
            If Value.GetType.Name <> "String" Then
                Throw New ArgumentException("Value must be of type String.")
            End If
        End Sub

    End Class


End Namespace
