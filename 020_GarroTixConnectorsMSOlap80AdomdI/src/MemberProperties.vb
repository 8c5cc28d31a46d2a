' Keeps an ordered list of MemberProperty objects for one Member, in the same shape as the
' level-property collection. Add refuses a second entry with an equal Name, and items are found by
' position, by Name or by unique name. Unlike the level version, the unique-name lookup compares
' each item's stored UniqueName case-insensitively whatever the hierarchy type. The context
' properties, from Level up to Client, read through the Member given to the constructor on each
' call, so that member must be set before any of them is used.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
''' -----------------------------------------------------------------------------
''' Project	 : ZenlaTo
''' Class	 : Cube.MemberProperties
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' 	Collection of member properties
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class MemberProperties
    Inherits BaseCollectionObject
    ''' <summary>
    ''' Owning member; only this reference is stored, and every context property goes through it.
    ''' </summary>
    Private mvarMember As Member
    Sub New(ByRef MyMember As Member)
        mvarMember = MyMember
    End Sub
    ''' <summary>
    ''' Appends only when no item has an equal Name (case-sensitive); the return is then the new
    ''' last index, e.g. 0 for the first item. On a clash nothing is added and IndexOf on the passed
    ''' object gives the result.
    ''' </summary>
    Public Overloads Function Add(ByVal MyCategory As MemberProperty) As Integer
        If CheckingExistingItem(MyCategory.Name) = False Then
            Me.Insert(List.Count, MyCategory)
            'return the index of the item inserted
            Return List.Count - 1
        Else
            Return IndexOf(MyCategory)
        End If
    End Function
    ''' <summary>
    ''' No duplicate check here; only Add keeps Names unique.
    ''' </summary>
    Public Overloads Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As MemberProperty)
        List.Insert(MyIndex, MyCategory)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Integer) As MemberProperty
        Get
            ' The cast throws InvalidCastException for any stored item that is not a
            ' MemberProperty.
            Return CType(List.Item(Index), MemberProperty)
        End Get
    End Property
    ''' <summary>
    ''' Linear scan returning the first item whose Name matches; Nothing when none does or the list
    ''' is empty.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyNetworkName As String) As MemberProperty
        Get
            Dim MyCurrentMemberProperty As MemberProperty
            Dim MyCollection As IEnumerator
            MyCollection = List.GetEnumerator
            While MyCollection.MoveNext
                MyCurrentMemberProperty = CType(MyCollection.Current, MemberProperty)
                If MyCurrentMemberProperty.Name = MyNetworkName Then
                    Return MyCurrentMemberProperty
                End If
            End While
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Case-insensitive through ToUpper on both sides, e.g. [Customers].[City] matches
    ''' [CUSTOMERS].[city]. Each stored UniqueName and the argument must be non-Nothing.
    ''' </summary>
    Public ReadOnly Property ItembyUniqueName(ByVal MyNetworkName As String) As MemberProperty
        Get
            Dim MyCurrentMemberProperty As MemberProperty
            Dim MyCollection As IEnumerator
            MyCollection = List.GetEnumerator
            While MyCollection.MoveNext
                MyCurrentMemberProperty = CType(MyCollection.Current, MemberProperty)
                If MyCurrentMemberProperty.UniqueName.ToUpper.Equals(MyNetworkName.ToUpper) = True Then
                    Return MyCurrentMemberProperty
                End If
            End While
            Return Nothing
        End Get
    End Property
    Public Sub Remove(ByVal Category As MemberProperty)
        List.Remove(Category)
    End Sub
    Public Function Contains(ByVal Category As MemberProperty) As Boolean
        Return List.Contains(Category)
    End Function
    ''' <summary>
    ''' Ordinal, case-sensitive Name match, unlike the case-insensitive unique-name lookup. An empty
    ''' list returns False at once.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim index As Integer
        Dim MyLinkedCategory As MemberProperty

        If Count <= 0 Then Return False
        For index = 0 To (Count - 1)
            ' Calls the integer default property, so the cast to MemberProperty is applied to each
            ' item here too.
            MyLinkedCategory = Me.Item(index)
            If MyLinkedCategory.Name.Equals(Key) Then
                Return True
            End If
        Next
        Return False
    End Function
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.MemberProperties
        End Get
    End Property

    ''' <summary>
    ''' Runtime type name, so a derived collection reports its own.
    ''' </summary>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    Public ReadOnly Property Member() As Member
        Get
            Return mvarMember
        End Get
    End Property
    ''' <summary>
    ''' Each context property reads through the stored member on every call and throws if that
    ''' member is Nothing.
    ''' </summary>
    Public ReadOnly Property Level() As Level
        Get
            Return mvarMember.Level
        End Get
    End Property
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	Return the heirarchy value for the member
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property Heirarchy() As Heirarchy
        Get
            Return mvarMember.Heirarchy
        End Get
    End Property
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	Return the dimension value for the member
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property Dimension() As Dimension
        Get
            Return mvarMember.Dimension
        End Get
    End Property
    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarMember.Cube
        End Get
    End Property
    Public ReadOnly Property Database() As Database
        Get
            Return mvarMember.Database
        End Get
    End Property
    Public ReadOnly Property Server() As Server
        Get
            Return mvarMember.Server
        End Get
    End Property
    Public ReadOnly Property Client() As Client
        Get
            Return mvarMember.Client
        End Get
    End Property
End Class
