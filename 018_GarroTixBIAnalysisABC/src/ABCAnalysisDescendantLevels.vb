Option Strict On
''' <summary>
''' Collection of ABCAnalysisDescendantLevels.
''' </summary>
''' <remarks>Contains information for ABCAnalysisDescendantLevels.</remarks>
Public Class ABCAnalysisDescendantLevels
    Inherits ABCAnalysisBaseCollectionObject


    ''' <summary>
    ''' Owning ABC analysis level. The parameter, client and group properties go through it.
    ''' </summary>
    Dim mvarABCAnalysisLevel As ABCAnalysisLevel
    ''' <summary>
    ''' Construct a ABCAnalysisDescendantLevels object.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub New(ByRef MyABCAnalysisLevel As ABCAnalysisLevel)
        MyBase.New()
        mvarObjectType = ObjectTypeEnum.ABCAnalysis_DescendantLevels
        mvarABCAnalysisLevel = MyABCAnalysisLevel
    End Sub
    ''' <summary>
    ''' Insert the ABCAnalysisDescendantLevel into the collection.
    ''' </summary>
    ''' <param name="MyCategory">ABCAnalysisDescendantLevel object.</param>
    ''' <returns>The index of the ABCAnalysisDescendantLevel object.</returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal MyCategory As ABCAnalysisDescendantLevel) As Integer
        ' Duplicates are found by UniqueName, ignoring case. A new item is always appended, so its
        ' index is Count - 1.
        If Not (CheckingExistingItem(MyCategory.UniqueName)) Then
            Insert(List.Count, MyCategory)
            Add = List.Count - 1
        Else
            ' For an existing key, the index of the passed object is returned and nothing is
            ' added.
            Add = IndexOf(MyCategory)
        End If
    End Function

    ''' <summary>
    ''' Inserts the ABCAnalysisDescendantLevel into the collection.
    ''' </summary>
    ''' <param name="MyIndex"></param>
    ''' <param name="MyCategory">ABCAnalysisDescendantLevel object.</param>
    ''' <remarks></remarks>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ABCAnalysisDescendantLevel)
        ' Insert does no duplicate check, so only Add keeps unique names unique.
        List.Insert(MyIndex, MyCategory)
    End Sub

    ''' <summary>
    ''' Indexer.
    ''' </summary>
    ''' <param name="Index">An integer value indicates the index.</param>
    ''' <value>ABCAnalysisDescendantLevel object.</value>
    ''' <remarks></remarks>
    Public ReadOnly Property Item(ByVal Index As Integer) As ABCAnalysisDescendantLevel
        Get
            Item = CType(List(Index), ABCAnalysisDescendantLevel)
        End Get
    End Property
    ''' <summary>
    ''' Indexer.
    ''' </summary>
    ''' <param name="MyNetworkName">A string indicates the network name.</param>
    ''' <value>ABCAnalysisDescendantLevel object.</value>
    ''' <remarks></remarks>
    Public ReadOnly Property Item(ByVal MyNetworkName As String) As ABCAnalysisDescendantLevel
        Get
            ' This matches on UniqueName, not a network name, ignoring case. The first match wins,
            ' and Nothing is returned when there is none.
            Dim MyEnumerator As System.Collections.IEnumerator = List.GetEnumerator
            Dim MyABCAnalysisDescendantLevel As ABCAnalysisDescendantLevel
            While MyEnumerator.MoveNext
                MyABCAnalysisDescendantLevel = CType(MyEnumerator.Current, ABCAnalysisDescendantLevel)
                If MyABCAnalysisDescendantLevel.UniqueName.ToUpper.Equals(MyNetworkName.ToUpper) Then
                    Item = MyABCAnalysisDescendantLevel
                    Exit Property
                End If
            End While
            Item = Nothing
        End Get
    End Property
    ''' <summary>
    ''' Removes the specified ABCAnalysisDescendantLevel object.
    ''' </summary>
    ''' <param name="Category">ABCAnalysisDescendantLevel object.</param>
    ''' <remarks></remarks>
    Public Sub Remove(ByVal Category As ABCAnalysisDescendantLevel)
        ' Removing an object that is not in the list leaves the list unchanged.
        List.Remove(Category)
    End Sub
    ''' <summary>
    ''' Return True if the ABCAnalysisDescendantLevel is found in the collection; Otherwise, False.
    ''' </summary>
    ''' <param name="Category">ABCAnalysisDescendantLevel object.</param>
    ''' <returns>If the Category argument exists in the ABCAnalysisDescendantLevels, return True.</returns>
    ''' <remarks></remarks>
    Public Function Contains(ByVal Category As ABCAnalysisDescendantLevel) As Boolean
        Contains = List.Contains(Category)
    End Function

    ''' <summary>
    ''' Each item's UniqueName is compared with Key after converting both to upper case. An empty
    ''' collection returns False.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        'This function checks for an existing key.

        Dim I As Integer
        Dim MyABCAnalysisDescendantLevel As ABCAnalysisDescendantLevel
        Dim UpperBound As Integer

        'First estalishes that a collection exists
        If Not (Count > 0) Then Return False

        UpperBound = Count - 1

        For I = 0 To UpperBound
            MyABCAnalysisDescendantLevel = Item(I)

            ' Key must not be Nothing, because it is converted to upper case.
            If MyABCAnalysisDescendantLevel.UniqueName.ToUpper.Equals(Key.ToUpper) Then
                'Key already exists
                Return True
            End If

        Next

        Return False

    End Function
#Region " Other Properties "
    ''' <summary>
    ''' Return the ABCAnalysisParameters.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property ABCAnalysisParameter() As ABCAnalysisParameter
        Get
            ' The owning level and its control must both be set before this is read.
            ABCAnalysisParameter = mvarABCAnalysisLevel.ABCAnalysisControl.ABCAnalysisParameter
        End Get
    End Property
    ''' <summary>
    ''' Return the ABC analysis client.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property ABCAnalysisClient() As ABCAnalysisClient
        Get
            ABCAnalysisClient = mvarABCAnalysisLevel.ABCAnalysisControl.ABCAnalysisParameter.ABCAnalysisClient
        End Get
    End Property
    ''' <summary>
    ''' Return the ABC analysis group.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property ABCAnalysisGroup() As ABCAnalysisGroup
        Get
            ABCAnalysisGroup = mvarABCAnalysisLevel.ABCAnalysisControl.ABCAnalysisParameter.ABCAnalysisGroup
        End Get
    End Property
    ''' <summary>
    ''' Returns the module name of ABCAnalysisDescendantLevels.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType().FullName
        End Get
    End Property

#End Region
End Class
