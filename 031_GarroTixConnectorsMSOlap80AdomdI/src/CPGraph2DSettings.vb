' Holds graph settings in a list keyed by ItemName, compared without regard to case. Add can
' append unconditionally or skip a setting whose name is already present. The string indexer and
' CheckingExistingItem both scan in list order, so with repeated names the first one wins.
Option Explicit On
Option Strict On

Public Class CPGraph2DSettings
    Inherits List(Of CPGraph2DSetting)

    ''' <summary>
    ''' Inserting at Count appends, so the returned index is the new last position. With the check
    ''' on, a name clash adds nothing and returns IndexOf. That is -1 when a different object holds
    ''' the name: a list holding "Default" returns -1 for a new object named "DEFAULT".
    ''' </summary>
    Public Overloads Function Add(ByVal MyCategory As CPGraph2DSetting, ByVal MyCheckUniqueName As Boolean) As Integer
        If (MyCheckUniqueName = True) Then
            If CheckingExistingItem(MyCategory) = False Then
                Insert(Me.Count, MyCategory)
                Return Count - 1
            Else
                Return Me.IndexOf(MyCategory)
            End If
        Else
            Insert(Me.Count, MyCategory)
            Return Count - 1
        End If
    End Function

    ''' <summary>
    ''' Unnamed settings all read as "", so any two of them count as duplicates.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal MyCategory As CPGraph2DSetting) As Boolean

        If (Count <= 0) Then
            Return False
        End If

        For i As Integer = 0 To Count - 1

            Dim Category As CPGraph2DSetting = CType(Me(i), CPGraph2DSetting)

            If Category.ItemName.ToUpper.Equals(MyCategory.ItemName.ToUpper) = True Then
                Return True
            End If
        Next

        Return False

    End Function

    Public Function CheckingExistingItem(ByVal Key As String) As Boolean

        If (Count <= 0) Then
            Return False
        End If

        For i As Integer = 0 To Count - 1

            Dim Category As CPGraph2DSetting = CType(Me(i), CPGraph2DSetting)

            If Category.ItemName.ToUpper.Equals(Key.ToUpper) = True Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Adds a name lookup next to the inherited integer indexer and returns the first match,
    ''' ignoring case, or Nothing when none matches.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As CPGraph2DSetting
        Get

            If (Count <= 0) Then
                Return Nothing
            End If

            For i As Integer = 0 To Count - 1

                Dim Category As CPGraph2DSetting = CType(Me(i), CPGraph2DSetting)

                If Category.ItemName.ToUpper.Equals(Mykey.ToUpper) = True Then
                    Return Category
                End If
            Next

            Return Nothing

        End Get
    End Property

End Class
