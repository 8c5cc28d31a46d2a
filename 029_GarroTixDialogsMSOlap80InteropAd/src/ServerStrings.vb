' Holds a string collection nested in the dialog class, with lookup that ignores case and returns
' the stored string in its own casing, beside Remove, Contains and IndexOf, which use the list's
' own equality. An enum marks whether the dialog adds or edits. ComboItem pairs a tag string with
' a local string and shows the local string as its text.
#Region " Imports "


#End Region

#Region " Server strings "

Partial Public Class DialogCreateQueryParameter
    Inherits Forms.FormBase.DialogPopupBaseNoTab
    Implements Connectors.MSOlap80.Constants.ILocalization

#Region " ServerStrings "

    Partial Private Class ServerStrings
        Inherits CollectionBase

#Region " Default instance property "

        ''' <summary>
        ''' Scans every entry and compares upper-cased forms, so key "abc" finds a stored "ABC" and
        ''' returns "ABC"; it returns Nothing when the collection is empty or no entry matches.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Mykey As String) As String
            Get
                If Me.Count <= 0 Then
                    Return Nothing
                End If

                For i As Integer = 0 To Count - 1
                    Dim strTmp As String = CStr(List.Item(i))
                    If strTmp.ToUpper.Equals(Mykey.ToUpper) Then
                        Return strTmp
                    End If
                Next
                Return Nothing
            End Get
        End Property

#End Region

#Region " Core operations "
        Public Sub Remove(ByVal Category As String)
            List.Remove(Category)
        End Sub

        ''' <summary>
        ''' Unlike Item, these three match case exactly, so Contains("abc") is False when only "ABC"
        ''' is stored.
        ''' </summary>
        Public Function Contains(ByVal Category As String) As Boolean
            Return List.Contains(Category)
        End Function

        Public Function IndexOf(ByVal Category As String) As Integer
            Return List.IndexOf(Category)
        End Function

#End Region

#Region " Validation "

        ''' <summary>
        ''' Uses the same case-insensitive scan as Item but reports only whether a match exists.
        ''' </summary>
        Private Function CheckingExistingItem(ByVal Key As String) As Boolean
            If Count <= 0 Then
                Return False
            End If

            For i As Integer = 0 To Count - 1
                Dim strTmp As String = CStr(List.Item(i))
                If strTmp.ToUpper.Equals(Key.ToUpper) Then
                    Return True
                End If
            Next
            Return False
        End Function

#End Region

    End Class

#End Region

#Region "EDIT MODE ENUM"
    ''' <summary>
    ''' Add is fixed at 0 and Edit at 1.
    ''' </summary>
    Public Enum EditModeEnum As Integer
        EditModeAdd = 0
        EditModeEdit = 1
    End Enum
#End Region

End Class

#End Region

#Region " ComboItem "

Public Class ComboItem

    Private mvarTag As String
    Private mvarLocalString As String

    Public Sub New(ByVal tagString As String, ByVal localString As String)
        mvarTag = ""
        mvarLocalString = ""
        Me.Tag = tagString
        Me.LocalName = localString
    End Sub

    Public Property Tag() As String
        Get
            Return mvarTag
        End Get
        Set(ByVal Value As String)
            mvarTag = Value
        End Set
    End Property

    Public Property LocalName() As String
        Get
            Return mvarLocalString
        End Get
        Set(ByVal Value As String)
            mvarLocalString = Value
        End Set
    End Property

    ''' <summary>
    ''' The combo box shows LocalName, while Tag stays on the item for code that reads it.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return mvarLocalString
    End Function

End Class

#End Region
