''' <summary>
''' Keeps members in a generic List with a case-insensitive name indexer. Add defers to
''' CheckingExistingItem, which as written always returns False, so every member is appended unless
''' a derived class overrides that check.
''' </summary>
Public Class ParserMembers
    Inherits List(Of ParserMember)

    ''' <summary>
    ''' Shadows hides the base Add only for calls made through a ParserMembers reference; calls
    ''' through List(Of ParserMember) bypass the check.
    ''' </summary>
    Public Shadows Sub Add(ByVal MyCategory As ParserMember)
        If Not CheckingExistingItem(MyCategory.UniqueName) Then
            Insert(Me.Count, MyCategory)
        End If
    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As ParserMember
        Get
            Dim Category As ParserMember

            If Me.Count <= 0 Then
                Return Nothing
            Else
                For Each Category In Me
                    If Category.UniqueName.ToUpper.Equals(Mykey.ToUpper) Then
                        Return Category
                    End If
                Next
            End If
            Return Nothing
        End Get
    End Property

    Public Overridable Function CheckingExistingItem(ByVal Mykey As String) As Boolean
        If Count <= 0 Then Return False
        Return False
    End Function

End Class
