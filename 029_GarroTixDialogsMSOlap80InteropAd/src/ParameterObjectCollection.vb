' Holds objects in an ordered list and keeps a parallel array that maps string keys to list
' positions, so an item can be fetched by position or by key. Add appends an item together with a
' key, making a GUID string when none is given. Insert and Remove shift the stored positions so
' each key keeps pointing at its own item. Lookup by key scans the key array in order and returns
' the first match.
Option Strict Off
Option Explicit On


Friend Class ParameterObjectCollection
    Inherits System.Collections.CollectionBase

    ''' <summary>
    ''' Pairs one key with the list position of the item it names; Value is a zero-based index into
    ''' List.
    ''' </summary>
    Private Class InternalCollectionObject
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'Class attributes
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Private mvarValue As Integer
        Private mvarKey As String
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'Class constructor
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Friend Sub New()
            mvarValue = 0
            mvarKey = ""
        End Sub
        Friend Sub New(ByVal Value As Integer, ByVal Key As String)
            mvarValue = Value
            mvarKey = Key
        End Sub
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'Class properties
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Friend Property Value() As Integer
            Get
                Value = mvarValue
            End Get
            Set(ByVal Value As Integer)
                mvarValue = Value
            End Set
        End Property

        Friend Property Key() As String
            Get
                Key = mvarKey
            End Get
            Set(ByVal Value As String)
                mvarKey = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Gains one entry per successful Add and is Nothing until the first Add or after the last
    ''' keyed item is removed; items placed by Insert get no entry here.
    ''' </summary>
    Private mvarValues() As InternalCollectionObject


    ''' <summary>
    ''' Gives each unkeyed Add a fresh key, so such calls do not collide with one another.
    ''' </summary>
    Private Function GetGUID() As String
        Dim myGUID As System.Guid = System.Guid.NewGuid
        GetGUID = myGUID.ToString
        myGUID = Nothing
    End Function

    ''' <summary>
    ''' Scans the stored items, not the key array: only items whose type name is String are compared
    ''' to Key, by ordinal case-sensitive equality, and the first match ends the scan.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim index As Integer
        Dim varItem As Object
        Dim varItemTypeName As String
        Dim blnFound As Boolean = False
        CheckingExistingItem = False
        If (Me.Count > 0) Then
            For index = 0 To Me.Count - 1
                varItem = Me.Item(index)
                varItemTypeName = TypeName(varItem)
                If (varItemTypeName = "String") Then
                    blnFound = CStr(varItem).Equals(Key)
                    If (blnFound = True) Then
                        CheckingExistingItem = True
                        Exit For
                    End If
                End If
            Next index
        End If
    End Function

    Public Sub New()
        MyBase.New()
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As Object
        Get
            Item = List.Item(Index)
        End Get
    End Property

    ''' <summary>
    ''' A String argument is matched against keys and an Integer is used as a position; any other
    ''' type, or a key that is not found, yields Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Object) As Object
        Get
            Dim varType As String = TypeName(Index)
            Dim varCollItem As InternalCollectionObject
            If (varType = "String") Then
                If Not mvarValues Is Nothing Then
                    If mvarValues.Length > 0 Then
                        For Each varCollItem In mvarValues
                            If (varCollItem.Key.Equals(Index) = True) Then
                                Item = List.Item(varCollItem.Value)
                                Exit Property
                            End If
                        Next varCollItem
                    End If
                End If
            ElseIf (varType = "Integer") Then
                Item = List.Item(CInt(Index))
            End If
        End Get
    End Property

    Public Function Add(ByVal Category As Object) As Integer
        Dim _Key As String = GetGUID()
        Add = Add(Category, _Key)
    End Function

    ''' <summary>
    ''' When the duplicate check finds a match, nothing is stored and the function returns 0, the
    ''' Integer default, which is also a valid position.
    ''' </summary>
    Public Function Add(ByVal Category As Object, ByVal Key As String) As Integer
        If CheckingExistingItem(Key) = False Then
            If mvarValues Is Nothing Then
                ReDim mvarValues(0)
                mvarValues(0) = New InternalCollectionObject

                ' List.Count read before the insert is the position the new item will take, e.g. 3
                ' when three items are already stored.
                mvarValues(0).Value = List.Count
                mvarValues(0).Key = Key
            Else
                Dim currentLen As Integer = mvarValues.Length
                ' ReDim Preserve with the old length as the upper bound adds exactly one slot and
                ' keeps the existing entries.
                ReDim Preserve mvarValues(currentLen)
                mvarValues(currentLen) = New InternalCollectionObject

                mvarValues(currentLen).Value = List.Count
                mvarValues(currentLen).Key = Key
            End If
            List.Insert(List.Count, Category)
            Add = List.Count - 1
        Else
            'Duplicate of key
        End If
    End Function

    Public Sub Insert(ByVal Index As Integer, ByVal Category As Object)
        List.Insert(Index, Category)
        If Not mvarValues Is Nothing Then
            For Each varKeyItem As InternalCollectionObject In mvarValues
                ' Every keyed position at or after the insertion point moves up by one: with keys
                ' at 0, 1 and 2, inserting at 1 leaves them at 0, 2 and 3.
                If varKeyItem.Value >= Index Then varKeyItem.Value += 1
            Next varKeyItem
        End If
    End Sub

    Public Sub Remove(ByVal Category As Object)
        ' The position must be read before removal, because afterwards the item can no longer be
        ' found; only the first equal item is removed.
        Dim removedIndex As Integer = List.IndexOf(Category)
        List.Remove(Category)
        If removedIndex >= 0 AndAlso Not mvarValues Is Nothing Then
            Dim kept As New System.Collections.Generic.List(Of InternalCollectionObject)
            For Each varKeyItem As InternalCollectionObject In mvarValues
                ' Entries after the removed position move down by one, the entry pointing at it is
                ' dropped, and earlier entries stay: removing position 1 from keys at 0, 1 and 2
                ' leaves 0 and 1.
                If varKeyItem.Value > removedIndex Then
                    varKeyItem.Value -= 1
                    kept.Add(varKeyItem)
                ElseIf varKeyItem.Value < removedIndex Then
                    kept.Add(varKeyItem)
                End If
            Next varKeyItem
            If kept.Count > 0 Then
                mvarValues = kept.ToArray()
            Else
                ' Going back to Nothing lets the next Add rebuild the array from a single slot.
                mvarValues = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Compares items, not keys, using the list's own equality; IndexOf below does the same.
    ''' </summary>
    Public Function Contains(ByVal Category As Object) As Boolean
        Contains = List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As Object) As Integer
        IndexOf = List.IndexOf(Category)
    End Function

End Class
