' Keeps Member objects in an OlapElementList and finds them through predicate methods passed to
' Find and FindIndex. Because a predicate receives only the element, the key it compares against
' is stored beforehand in mvarN or mvarUN, so each lookup writes that field right before
' searching. Add with checking and AddMember rely on this: the duplicate check leaves mvarUN set,
' and the following FindIndex reuses it to return the existing member's position.
Imports GarroTix.Connectors.MSOlap80.ADOMDConstants.Server

Public Class Members
    Inherits OlapElementList(Of Member)

    Private mvarLevel As Level
    Private mvarParentMember As Member
    Private mvarHeirarchy As Heirarchy

    Public Sub New(ByRef MyHeirarchy As Heirarchy)
        MyBase.New()
        mvarHeirarchy = MyHeirarchy
    End Sub


    Public Sub New(ByRef MyLevel As Level, ByRef MyParentMember As Member)
        MyBase.New()
        mvarLevel = MyLevel
        mvarParentMember = MyParentMember
    End Sub

    Public Sub New(ByRef MyParentMember As Member)
        mvarParentMember = MyParentMember
    End Sub

    ''' <summary>
    ''' With MyCheckUniqueName False the member is appended even if its UniqueName is already
    ''' present; with True a duplicate is not inserted and its existing index is returned instead,
    ''' e.g. 0 when the first element already has that UniqueName.
    ''' </summary>
    Public Overloads Function Add(ByVal MyCategory As Member, ByVal MyCheckUniqueName As Boolean) As Integer
        If MyCheckUniqueName Then
            If Not CheckingExistingItem(DirectCast(MyCategory, IBaseOlapElement)) Then
                Me.Insert(Me.Count, DirectCast(MyCategory, IBaseOlapElement))
                Return Me.Count - 1
            Else
                Return Me.FindIndex(AddressOf FindByUniqueName)
            End If
        Else
            Me.Insert(Me.Count, DirectCast(MyCategory, IBaseOlapElement))
            Return Me.Count - 1
        End If

    End Function

    Public Function AddMember(ByVal m As IBaseOlapElement) As Integer
        If Not CheckingExistingItem(m) Then
            Me.Insert(Me.Count, m)
            Return Me.Count - 1
        Else
            Return Me.FindIndex(AddressOf FindByUniqueName)
        End If
    End Function

    ''' <summary>
    ''' Returns False for an empty list without touching mvarUN; otherwise matches UniqueName
    ''' exactly and case-sensitively through FindByUniqueName.
    ''' </summary>
    Public Overloads Function CheckingExistingItem(ByVal uniqueName As String) As Boolean
        Dim currentMember As IBaseOlapElement = Nothing

        If Me.Count > 0 Then
            mvarUN = uniqueName
            currentMember = Me.Find(AddressOf FindByUniqueName)
        End If
        Return Not currentMember Is Nothing
    End Function

    Private Overloads Function CheckingExistingItem(ByVal MyCategory As IBaseOlapElement) As Boolean
        Dim existingMember As IBaseOlapElement = Nothing

        If Me.Count > 0 Then
            mvarUN = MyCategory.UniqueName
            existingMember = Me.Find(AddressOf FindByUniqueName)
        End If
        Return Not existingMember Is Nothing
    End Function

    Private Function FindByName(ByVal m As IBaseOlapElement) As Boolean
        If m.Name.Equals(mvarN) Then Return True
        Return False
    End Function

    Private Function FindByUniqueName(ByVal m As IBaseOlapElement) As Boolean
        If m.UniqueName.Equals(mvarUN) Then Return True
        Return False
    End Function


    ''' <summary>
    ''' Lookup by Name: on an empty list the result is Nothing, otherwise the first element whose
    ''' Name equals the key, cast back to Member.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Mykey As String) As Member
        Get
            Dim currentMember As IBaseOlapElement = Nothing

            If Me.Count > 0 Then
                mvarN = Mykey
                currentMember = Me.Find(AddressOf FindByName)
            End If
            Return DirectCast(currentMember, Member)
        End Get
    End Property

    Public ReadOnly Property ItemByUniqueName(ByVal Mykey As String) As Member
        Get
            Dim currentMember As IBaseOlapElement = Nothing

            If Me.Count > 0 Then
                mvarUN = Mykey
                currentMember = Me.Find(AddressOf FindByUniqueName)
            End If
            Return DirectCast(currentMember, Member)
        End Get
    End Property

    Public ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.Members
        End Get
    End Property

    Public ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    ''' <summary>
    ''' Hold the key for FindByName and FindByUniqueName between the assignment and the Find call;
    ''' their values persist after the lookup ends.
    ''' </summary>
    Private mvarN As String
    Private mvarUN As String


End Class
