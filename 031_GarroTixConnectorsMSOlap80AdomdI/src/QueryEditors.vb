' Keeps the QueryEditor objects of one Solution in a list, with lookup by position or by ItemName,
' and reads Project and Client through the owning solution on each call. Add keeps names unique by
' asking CheckingExistingItem before appending, while Insert itself does no such check.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants

Public Class QueryEditors
    Inherits BaseCollectionObject
    Private mvarSolution As Solution
    Public Sub New(ByRef MySolution As Solution)
        mvarSolution = MySolution
    End Sub
    Default Public Shadows ReadOnly Property Item(ByVal MyIndex As Integer) As QueryEditor
        Get
            Return CType(List.Item(MyIndex), QueryEditor)
        End Get
    End Property
    ''' <summary>
    ''' Linear scan with VB string equality; the first editor with that name is returned, Nothing
    ''' when there is none.
    ''' </summary>
    Default Public Shadows ReadOnly Property Item(ByVal MyItemName As String) As QueryEditor
        Get
            Dim mvarSearchObject As QueryEditor
            For Each mvarSearchObject In List
                If mvarSearchObject.ItemName = MyItemName Then Return mvarSearchObject
            Next
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property Solution As Solution
        Get
            Return mvarSolution
        End Get
    End Property
    Public ReadOnly Property Project As Project
        Get
            Return mvarSolution.Project
        End Get
    End Property
    Public ReadOnly Property Client As Client
        Get
            Return mvarSolution.Client
        End Get
    End Property
    ''' <summary>
    ''' With a new name the editor is appended and its index is Count - 1, e.g. 2 for a third item;
    ''' with a name already present nothing is added and MyBase.IndexOf of the passed editor is
    ''' returned.
    ''' </summary>
    Public Function Add(ByVal MyCategory As QueryEditor) As Integer
        If CheckingExistingItem(MyCategory.ItemName) = False Then
            Call Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else : Return MyBase.IndexOf(MyCategory)
        End If
    End Function
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryEditor)
        List.Insert(MyIndex, MyCategory)
    End Sub
    Public Sub Remove(ByVal MyCategory As QueryEditor)
        List.Remove(MyCategory)
    End Sub
    Public Shadows Function Contains(ByVal MyCategory As QueryEditor) As Boolean
        Return MyBase.List.Contains(MyCategory)
    End Function
    ''' <summary>
    ''' Uses String.Equals, which is ordinal and case-sensitive, so "Sales" and "sales" count as
    ''' different names; an empty list returns False at once.
    ''' </summary>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim mvarCounter As Integer
        If Count <= 0 Then Return False
        For mvarCounter = 0 To Count - 1
            If Item(mvarCounter).ItemName.Equals(Key) = True Then Return True
        Next
        Return False
    End Function
End Class
