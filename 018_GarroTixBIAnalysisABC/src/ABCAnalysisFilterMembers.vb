''' <summary>
''' Collection of ABCAnalysisFilterMembers.
''' </summary>
''' <remarks>Contains information for ABCAnalysisFilterMembers.</remarks>
Public Class ABCAnalysisFilterMembers
    Inherits ABCAnalysisBaseCollectionObject

    ''' <summary>
    ''' Owning analysis parameter, shared by every member added here.
    ''' </summary>
    Dim mvarABCAnalysisParameter As ABCAnalysisParameter
    ''' <summary>
    ''' Construct a ABCAnalysisFilterMembers object.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub New(ByRef MyABCAnalysisParameter As ABCAnalysisParameter)
        MyBase.New()
        mvarObjectType = ObjectTypeEnum.ABCAnalysis_FilterMembers
        mvarABCAnalysisParameter = MyABCAnalysisParameter
    End Sub

    ''' <summary>
    ''' Insert an ABCAnalysisFilterMember  object into the collection.
    ''' </summary>
    ''' <param name="MyCategory">ABCAnalysisFilterMember object.</param>
    ''' <returns>Return the index of the ABCAnalysisFilterMember object.</returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal MyCategory As ABCAnalysisFilterMember) As Integer
        ' Duplicates are found by exact, case-sensitive UniqueName. A new member is always
        ' appended, so its index is Count - 1.
        If Not (CheckingExistingItem(MyCategory)) Then
            Insert(List.Count, MyCategory)
            Add = List.Count - 1
        Else
            ' For a duplicate, the index of the passed object is returned and nothing is added.
            Add = IndexOf(MyCategory)
        End If
    End Function
    ''' <summary>
    ''' Inserts a ABCAnalysisFilterMember object into the collection.
    ''' </summary>
    ''' <param name="MyIndex"></param>
    ''' <param name="MyCategory">ABCAnalysisFilterMember object.</param>
    ''' <remarks></remarks>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ABCAnalysisFilterMember)
        ' Insert does no duplicate check, so only Add keeps unique names unique.
        List.Insert(MyIndex, MyCategory)
    End Sub

#Region "Properties and Methods"
    ''' <summary>
    ''' Indexer.
    ''' </summary>
    ''' <param name="Index">An integer value indicates the index.</param>
    ''' <value>ABCAnalysisFilterMember object.</value>
    ''' <remarks></remarks>
    Public ReadOnly Property Item(ByVal Index As Integer) As ABCAnalysisFilterMember
        Get
            Item = CType(List(Index), ABCAnalysisFilterMember)
        End Get
    End Property
    ''' <summary>
    ''' Indexer.
    ''' </summary>
    ''' <param name="MyNetworkName">A string value indicates the network name.</param>
    ''' <value>ABCAnalysisFilterMember object.</value>
    ''' <remarks></remarks>
    Public ReadOnly Property Item(ByVal MyNetworkName As String) As ABCAnalysisFilterMember
        Get
            ' This matches on Name, not UniqueName, ignoring case. Two members with different
            ' unique names can share a Name, and the first one found is returned. Nothing is
            ' returned when there is no match.
            Dim MyEnumerator As System.Collections.IEnumerator = List.GetEnumerator
            Dim MyABCAnalysisFilterMember As ABCAnalysisFilterMember
            While MyEnumerator.MoveNext
                MyABCAnalysisFilterMember = CType(MyEnumerator.Current, ABCAnalysisFilterMember)
                If MyABCAnalysisFilterMember.Name.ToUpper.Equals(MyNetworkName.ToUpper) Then
                    Item = MyABCAnalysisFilterMember
                    Exit Property
                End If
            End While
            Item = Nothing
        End Get
    End Property
    ''' <summary>
    ''' Removes the specified ABCAnalysisFilterMember object.
    ''' </summary>
    ''' <param name="Category">ABCAnalysisFilterMember object.</param>
    ''' <remarks></remarks>
    Public Sub Remove(ByVal Category As ABCAnalysisFilterMember)
        List.Remove(Category)
    End Sub
    ''' <summary>
    ''' Return True if the ABCAnalysisFilterMember is found in the collection; Otherwise, False.
    ''' </summary>
    ''' <param name="Category">ABCAnalysisFilterMember object.</param>
    ''' <returns>If the Category argument exists in the ABCAnalysisFilterMembers, return True.</returns>
    ''' <remarks></remarks>
    Public Function Contains(ByVal Category As ABCAnalysisFilterMember) As Boolean
        Contains = List.Contains(Category)
    End Function
    ''' <summary>
    ''' This matches on Name ignoring case, the same rule as the string indexer, and returns False
    ''' for an empty collection.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        'This function checks for an existing key.

        Dim I As Integer
        Dim MyABCAnalysisFilterMember As ABCAnalysisFilterMember
        Dim UpperBound As Integer

        'First estalishes that a collection exists
        If Not (Count > 0) Then Return False

        UpperBound = Count - 1

        For I = 0 To UpperBound
            MyABCAnalysisFilterMember = Item(I)
            If MyABCAnalysisFilterMember.Name.ToUpper.Equals(Key.ToUpper) Then
                'Key already exists
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' This matches on UniqueName with a case-sensitive String.Equals. Add uses this rule, so
    ''' members whose unique names differ only in case are both kept.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal MyCategory As ABCAnalysisFilterMember) As Boolean
        'This function checks for an existing item by its unique name.

        Dim I As Integer
        Dim MyABCAnalysisFilterMember As ABCAnalysisFilterMember
        Dim UpperBound As Integer

        'First estalishes that a collection exists
        If Not (Count > 0) Then Return False

        UpperBound = Count - 1

        For I = 0 To UpperBound
            MyABCAnalysisFilterMember = Item(I)

            ' Both unique names must not be Nothing, because Equals is called on the stored one.
            If MyABCAnalysisFilterMember.UniqueName.Equals(MyCategory.UniqueName) Then
                'Key already exists
                Return True
            End If
        Next
        Return False
    End Function
#End Region

#Region "Other Properties and Methods"
    ''' <summary>
    ''' Return the ABCAnalysisParameters.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property ABCAnalysisParameter() As ABCAnalysisParameter
        Get
            ' The owning parameter must not be Nothing for the client and group properties.
            ABCAnalysisParameter = mvarABCAnalysisParameter
        End Get
    End Property
    ''' <summary>
    ''' Return the ABC analysis client.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property ABCAnalysisClient() As ABCAnalysisClient
        Get
            ABCAnalysisClient = mvarABCAnalysisParameter.ABCAnalysisClient
        End Get
    End Property
    ''' <summary>
    ''' Return the ABC analysis group.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property ABCAnalysisGroup() As ABCAnalysisGroup
        Get
            Return mvarABCAnalysisParameter.ABCAnalysisGroup
        End Get
    End Property
    ''' <summary>
    ''' Returns the module name of ABCAnalysisFilterMembers.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.FullName
        End Get
    End Property
#End Region
End Class
