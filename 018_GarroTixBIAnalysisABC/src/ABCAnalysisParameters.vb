' Holds ABCAnalysisParameter objects in the base class's List, tied to the client passed at
' construction, and treats names as unique regardless of case. Add appends only when no existing
' item has the same upper-cased name. The string indexer uses the same case-insensitive
' comparison.
Option Strict On
Option Explicit On

Partial Public Class ABCAnalysisParameters
    Inherits ABCAnalysisBaseCollectionObject

    Private mvarABCAnalysisClient As ABCAnalysisClient
    Private mvarABCAnalysisGroup As ABCAnalysisGroup

    ''' <summary>
    ''' Keeps the client reference, tags the object type for the base class and leaves the group
    ''' unset.
    ''' </summary>
    Public Sub New(ByRef MyABCAnalysisClient As ABCAnalysisClient)
        mvarABCAnalysisClient = MyABCAnalysisClient
        mvarObjectType = ObjectTypeEnum.ABCAnalysis_Parameters
        mvarABCAnalysisGroup = Nothing
    End Sub


    ''' <summary>
    ''' A new item is appended, so after insertion its index is Count - 1; with two items held, the
    ''' new one lands at index 2.
    ''' </summary>
    Public Function Add(ByVal MyCategory As ABCAnalysisParameter) As Integer
        If Not CheckingExistingItem(MyCategory.Name) Then
            Call Insert(List.Count, MyCategory)
            Return List.Count - 1
        End If
        ' A same-named item already exists, so nothing is inserted and IndexOf of the passed
        ' object is returned.
        Return IndexOf(MyCategory)
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ABCAnalysisParameter)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As ABCAnalysisParameter
        Get
            Return CType(List.Item(Index), ABCAnalysisParameter)
        End Get
    End Property

    ''' <summary>
    ''' Scans in list order and returns the first item whose name matches ignoring case, or Nothing
    ''' when none matches.
    ''' </summary>
    Public Default ReadOnly Property Item(ByVal MyNetworkName As String) As ABCAnalysisParameter
        Get
            Dim itemEnumerator As System.Collections.IEnumerator = List.GetEnumerator()
            Do While itemEnumerator.MoveNext()
                If CType(itemEnumerator.Current, ABCAnalysisParameter).Name.ToUpper().Equals(MyNetworkName.ToUpper()) Then
                    Return CType(itemEnumerator.Current, ABCAnalysisParameter)
                End If
            Loop

            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As ABCAnalysisParameter)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As ABCAnalysisParameter) As Boolean
        Return List.Contains(Category)
    End Function

    ''' <summary>
    ''' Compares upper-cased names, so "Sales" and "SALES" count as the same key.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        Dim i As Integer
        For i = 0 To Count - 1
            Dim obj As ABCAnalysisParameter = Me.Item(i)
            If obj.Name.ToUpper().Equals(Key.ToUpper()) Then Return True
        Next
        Return False
    End Function

    Public ReadOnly Property ABCAnalysisClient() As ABCAnalysisClient
        Get
            Return mvarABCAnalysisClient
        End Get
    End Property

    ''' <summary>
    ''' The constructor initialises this to Nothing.
    ''' </summary>
    Public ReadOnly Property ABCAnalysisGroup() As ABCAnalysisGroup
        Get
            Return mvarABCAnalysisGroup
        End Get
    End Property


    ''' <summary>
    ''' Uses the runtime type, so a derived class reports its own full name.
    ''' </summary>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType().FullName
        End Get
    End Property
End Class
