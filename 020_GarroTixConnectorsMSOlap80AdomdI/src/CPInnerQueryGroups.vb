''' <summary>
''' Holds CPInnerQueryGroup items that can be found by name, tied to the Cube given to the
''' constructor. Add appends a group and returns its index. When name checking is requested and a
''' group with that name already exists, Add returns the existing group's index instead of
''' appending. Lookups scan in list order with a case-sensitive Name comparison and stop at the
''' first match. Database, Server and Client are all read through the stored Cube.
''' </summary>
Public Class CPInnerQueryGroups
    Inherits List(Of CPInnerQueryGroup)

    Private mvarCube As Cube

    Public Sub New(ByRef MyCube As Cube)
        mvarCube = MyCube
    End Sub

    ''' <summary>
    ''' Example: with groups "A" and "B", adding "B" with MyCheckUniqueName True leaves Count at 2
    ''' and returns 1; with False it appends a duplicate and returns 2.
    ''' </summary>
    Public Overloads Function Add(ByVal MyCategory As CPInnerQueryGroup, ByVal MyCheckUniqueName As Boolean) As Integer
        If MyCheckUniqueName Then
            If Not CheckingExistingItem(MyCategory) Then
                ' Inserting at Count appends, so Count - 1 afterwards is the new item's index.
                MyBase.Insert(Count, MyCategory)
                Return Count - 1
            Else
                Return FindIndex(Function(g) g.Name.Equals(MyCategory.Name))
            End If
        End If

        MyBase.Insert(Count, MyCategory)

        Return Count - 1
    End Function

    Public Overloads Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Not MyBase.Count > 0 Then Return False
        For MyCounter As Integer = 0 To MyBase.Count - 1
            Dim MyTempQuery As CPInnerQueryGroup = CType(Me(MyCounter), CPInnerQueryGroup)
            If MyTempQuery.Name.Equals(Key) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Overloads Function CheckingExistingItem(ByVal MyCategory As CPInnerQueryGroup) As Boolean
        If MyBase.Count <= 0 Then
            Return False
        End If
        For MyCounter As Integer = 0 To MyBase.Count - 1
            Dim MyTempQuery As CPInnerQueryGroup = CType(Me(MyCounter), CPInnerQueryGroup)
            If MyTempQuery.Name.Equals(MyCategory.Name) Then
                Return True
            End If
        Next
        Return False
    End Function

    Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As CPInnerQueryGroup
        Get
            ' Returns Nothing both for an empty list and for an unmatched name, so callers must
            ' check for Nothing.
            If Count <= 0 Then Return Nothing
            For MyCounter As Integer = 0 To MyBase.Count - 1
                Dim myTempQuery As CPInnerQueryGroup = MyBase.Item(MyCounter)
                If myTempQuery.Name.Equals(Mykey) Then
                    Return myTempQuery
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarCube
        End Get
    End Property

    Public ReadOnly Property Database() As Database
        Get
            ' If the constructor received Nothing, this and the next two properties throw
            ' NullReferenceException.
            Return Cube.Database
        End Get
    End Property

    Public ReadOnly Property Server() As Server
        Get
            Return Cube.Server
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return Cube.Client
        End Get
    End Property

End Class
