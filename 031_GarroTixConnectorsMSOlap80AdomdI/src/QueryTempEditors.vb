' Keeps the QueryTempEditor objects of one Solution in a list, looked up by position or by
' ItemName, and reads Project and Client from that solution on each call. Add appends only when
' CheckingExistingItem finds no editor with the same name; Insert and Remove change the list
' directly without any name check.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants

Public Class QueryTempEditors
    Inherits BaseCollectionObject
    Private mvarSolution As Solution
    Public Sub New(ByRef MySolution As Solution)
        mvarSolution = MySolution
    End Sub
    Default Public Shadows ReadOnly Property Item(ByVal MyIndex As Integer) As QueryTempEditor
        Get
            Return CType(List.Item(MyIndex), QueryTempEditor)
        End Get
    End Property
    ''' <summary>
    ''' Scans in list order with VB string equality and returns the first match, or Nothing when no
    ''' editor has that name.
    ''' </summary>
    Default Public Shadows ReadOnly Property Item(ByVal MyItemName As String) As QueryTempEditor
        Get
            Dim mvarSearchObject As QueryTempEditor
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
    ''' A new name is appended and its index returned, e.g. 1 for a second editor; a name already
    ''' present adds nothing and returns MyBase.IndexOf of the passed editor.
    ''' </summary>
    Public Function Add(ByVal MyCategory As QueryTempEditor) As Integer
        If CheckingExistingItem(MyCategory.ItemName) = False Then
            Call Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else : Return MyBase.IndexOf(MyCategory)
        End If
    End Function
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryTempEditor)
        List.Insert(MyIndex, MyCategory)
    End Sub
    Public Sub Remove(ByVal MyCategory As QueryTempEditor)
        List.Remove(MyCategory)
    End Sub
    Public Shadows Function Contains(ByVal MyCategory As QueryTempEditor) As Boolean
        Return MyBase.List.Contains(MyCategory)
    End Function
    ''' <summary>
    ''' Compares names with String.Equals, an ordinal and case-sensitive test; an empty list returns
    ''' False without looping.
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
