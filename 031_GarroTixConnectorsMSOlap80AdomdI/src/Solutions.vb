' Keeps an ordered list of Solution objects tied to one Project, refusing to append a solution
' whose ItemName already appears. Lookups by name are linear, case-sensitive scans over the list.
' Client is read through the stored project.
Option Explicit On
Public Class Solutions
    Inherits BaseCollectionObject
    Private mvarProject As Project
    ''' <summary>
    ''' Stores the project reference that Client and Project read from; Client needs it to be
    ''' non-Nothing.
    ''' </summary>
    Public Sub New(ByRef MyProject As Project)
        mvarProject = MyProject
    End Sub
    Public Function Add(ByVal MyCategory As Solution) As Integer
        ' ItemName is compared with String.Equals, which is case-sensitive, so "A" and "a" both
        ' get added.
        If Not CheckingExistingItem(MyCategory.ItemName) Then
            ' Inserting at List.Count appends, so a list of 3 items puts the new one at index 3.
            Call Insert(List.Count, MyCategory)
            Add = List.Count - 1
        Else
            ' For a duplicate name, returns IndexOf for the object passed in rather than searching
            ' by name.
            Add = IndexOf(MyCategory)
        End If
    End Function
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Solution)
        List.Insert(MyIndex, MyCategory)
    End Sub
    Public Sub Remove(ByVal MyCategory As Solution)
        List.Remove(MyCategory)
    End Sub
    Public Function Contains(ByVal MyCategory As Solution) As Boolean
        Contains = List.Contains(MyCategory)
    End Function
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        ' An empty collection answers False without scanning.
        If Me.Count <= 0 Then
            CheckingExistingItem = False
        Else
            Dim MyIndex As Integer
            Dim MySolution As Solution
            For MyIndex = 0 To Count - 1
                MySolution = Me.Item(MyIndex)
                If MySolution.ItemName.Equals(Key) Then
                    ' Stops at the first matching name.
                    CheckingExistingItem = True : Exit Function
                End If
            Next
            CheckingExistingItem = False
        End If
    End Function
#Region " Properties "
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            ObjectType = ObjectTypeEnum.Solutions
        End Get
    End Property
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            ModuleName = Me.GetType.Name
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As Solution
        Get
            Item = CType(List.Item(MyIndex), Solution)
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal MyItemName As String) As Solution
        Get
            Dim MySolution As Solution
            ' Returns the first solution whose ItemName matches, or Nothing when none does.
            For Each MySolution In Me.List
                If MySolution.ItemName.Equals(MyItemName) Then
                    Return MySolution
                End If
            Next
            Return Nothing
        End Get
    End Property
    ReadOnly Property Client() As Client
        Get
            ' Passes through the project's Client, giving Nothing when the project has none.
            If Not (mvarProject.Client Is Nothing) Then
                Return mvarProject.Client
            Else
                Return Nothing
            End If
        End Get
    End Property
    ReadOnly Property Project() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project
        Get
            Return mvarProject
        End Get
    End Property
#End Region
End Class
