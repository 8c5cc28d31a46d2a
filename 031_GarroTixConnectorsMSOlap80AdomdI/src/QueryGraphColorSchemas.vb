''' <summary>
''' Keeps an ordered list of QueryGraphColorSchema objects keyed by ItemName. Add checks the name
''' through CheckingExistingItem before appending, so names stay unique for schemas added that way,
''' while Insert writes directly and skips the check. Lookup by index casts the stored entry, and
''' lookup by name returns the first match or Nothing.
''' </summary>
Public Class QueryGraphColorSchemas
    Inherits BaseCollectionObject

    Public Sub New()

    End Sub 'New


    ''' <summary>
    ''' Appends at the end and returns the new index. When the name is already present, it adds
    ''' nothing and returns IndexOf for the passed object instead.
    ''' </summary>
    Public Function Add(ByVal MyCategory As QueryGraphColorSchema) As Integer
        If CheckingExistingItem(MyCategory.ItemName) = False Then
            Insert(List.Count, MyCategory)
            Return (List.Count - 1)
        Else
            Return IndexOf(MyCategory)
        End If
    End Function 'Add

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryGraphColorSchema)
        List.Insert(MyIndex, MyCategory)
    End Sub 'Insert

    Public Sub Remove(ByVal MyCategory As QueryGraphColorSchema)
        List.Remove(MyCategory)
    End Sub 'Remove

    Public Function Contains(ByVal MyCategory As QueryGraphColorSchema) As Boolean
        Return List.Contains(MyCategory)
    End Function 'Contains


    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryGraphColorSchemas
        End Get
    End Property 'ObjectType

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As QueryGraphColorSchema
        Get
            Return CType(List.Item(MyIndex), QueryGraphColorSchema)
        End Get
    End Property 'Item

    Default Public ReadOnly Property Item(ByVal MyItemName As String) As QueryGraphColorSchema
        Get
            For Each ColorSchema As QueryGraphColorSchema In List
                If ColorSchema.ItemName = MyItemName Then
                    Return ColorSchema
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Compares names with String.Equals, which is ordinal and case-sensitive, so "Default" and
    ''' "default" count as different names.
    ''' </summary>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim intIndex As Integer
        Dim ColorSchema As QueryGraphColorSchema

        If Count <= 0 Then
            Return False
        End If

        For intIndex = 0 To Count - 1
            ColorSchema = Item(intIndex)
            If ColorSchema.ItemName.Equals(Key) Then
                Return True
            End If
        Next
        Return False
    End Function

End Class 'QueryGraphColorSchemas
