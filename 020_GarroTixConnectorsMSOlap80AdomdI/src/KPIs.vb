''' <summary>
''' Keeps the KPIs of one cube, which may be reached through a KPI group, in insertion order and
''' admits each name only once. Both constructors set the owning cube, and Database, Server and
''' Client are all read through it, so the cube reference has to be present for those properties to
''' work. ShortTooltip builds a summary text from that chain on its first read and keeps it.
''' </summary>
Public Class KPIs
    Inherits BaseCollectionObject

#Region " Variables "

    Private mvarCube As Cube
    Private mvarKPIGroup As KPIGroup

#End Region 'Variables

#Region " Constructors, Finalize "

    Public Sub New(ByRef MyCube As Cube)
        MyBase.New()
        mvarCube = MyCube

    End Sub

    ''' <summary>
    ''' The cube is taken from the group here, so KPIGroup must not be Nothing. The group itself is
    ''' kept as well.
    ''' </summary>
    Public Sub New(ByRef KPIGroup As KPIGroup)
        MyBase.New()
        mvarKPIGroup = KPIGroup
        mvarCube = mvarKPIGroup.Cube
    End Sub

#End Region 'Constructors, Finalize

#Region " Methods "

    ''' <summary>
    ''' Duplicates are found by exact, case-sensitive Name, so "Sales" and "sales" are both stored.
    ''' For a duplicate nothing is inserted, and the result comes from IndexOf for the passed
    ''' object.
    ''' </summary>
    Public Function Add(ByVal MyCategory As KPI) As Integer
        If CheckingExistingItem(MyCategory.Name) = False Then
            Insert(List.Count, MyCategory)
            Return CInt(List.Count - 1)
        Else
            Return CInt(IndexOf(MyCategory))
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As KPI)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Public ReadOnly Property Item(ByVal Index As Integer) As KPI
        Get
            Return CType(List(Index), KPI)
        End Get
    End Property

    ''' <summary>
    ''' Returns the first KPI whose Name equals the key under the = operator, or Nothing when none
    ''' matches.
    ''' </summary>
    Public ReadOnly Property Item(ByVal MyNetworkName As String) As KPI
        Get
            For Each MyItem As KPI In List
                If MyItem.Name = MyNetworkName Then
                    Return CType(MyItem, KPI)
                End If
            Next

            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As KPI)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As KPI) As Boolean
        Return List.Contains(Category)
    End Function

    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim i As Integer
        Dim tmpItem As KPI

        If Count <= 0 Then Return False
        For i = 0 To Count - 1
            tmpItem = Me.Item(i)
            If tmpItem.Name.Equals(Key) Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

#Region " Override Properties "
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.KPIs
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property
#End Region

#Region " Properties "

    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarCube
        End Get
    End Property

    ''' <summary>
    ''' Reads through the cube, so on a collection built without a cube this fails with a null
    ''' reference.
    ''' </summary>
    Public ReadOnly Property Database() As Database
        Get
            Return mvarCube.Database
        End Get
    End Property

    Public ReadOnly Property Server() As Server
        Get
            Return mvarCube.Server
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return mvarCube.Client
        End Get
    End Property

    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            ' The text is built only while the cached value is empty, so the KPI count it captures
            ' is the one at the first read, and later Add or Remove calls do not change it. For a
            ' cube with 3 KPIs the last line reads "KPIs: 3", with no line break after it.
            If mvarShortTooltip.Equals(String.Empty) Then
                mvarShortTooltip &= "Server name: " & Server.DisplayName & vbNewLine
                mvarShortTooltip &= "Database name: " & Database.Name & vbNewLine
                mvarShortTooltip &= "Cube name: " & Cube.Name & vbNewLine
                mvarShortTooltip &= "KPIs: " & Count.ToString
            End If

            Return mvarShortTooltip
        End Get
    End Property

    Public Overrides ReadOnly Property LongTooltip() As String
        Get
            If mvarLongTooltip.Equals(String.Empty) Then

            End If

            Return mvarLongTooltip
        End Get
    End Property

#End Region

End Class
