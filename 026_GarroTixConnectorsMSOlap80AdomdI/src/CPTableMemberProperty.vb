''' <summary>
''' The member properties of one result member, read from the cell set, with the level they
''' belong to.
''' </summary>
Public Class CPTableMemberProperty

    Private mvarMember As Microsoft.AnalysisServices.AdomdClient.Member
    Private mvarLevel As Server.Level
    Private mvarQueryMemberProperties As New QueryMemberProperties

    Public Sub New(ByVal MyMember As Microsoft.AnalysisServices.AdomdClient.Member, ByVal MyLevel As Server.Level)
        mvarMember = MyMember
        mvarLevel = MyLevel
    End Sub

    Public ReadOnly Property Member() As Microsoft.AnalysisServices.AdomdClient.Member
        Get
            Return mvarMember
        End Get
    End Property

    Public ReadOnly Property Level() As Server.Level
        Get
            Return mvarLevel
        End Get
    End Property

    Public ReadOnly Property QueryMemberProperties() As QueryMemberProperties
        Get
            Return mvarQueryMemberProperties
        End Get
    End Property

    ''' <summary>
    ''' Fills QueryMemberProperties from the member's properties in the cell set.
    ''' </summary>
    Public Sub ExtractMemberProperty()
        mvarQueryMemberProperties.Clear()
        If mvarMember Is Nothing OrElse mvarMember.MemberProperties Is Nothing Then Exit Sub
        For Each MyProperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty In mvarMember.MemberProperties
            mvarQueryMemberProperties.Add(New QueryMemberProperty(mvarLevel, MyProperty.UniqueName, MyProperty.Name, Convert.ToString(MyProperty.Value)))
        Next
    End Sub

End Class

''' <summary>
''' The member properties of a result, one entry per member unique name.
''' </summary>
Public Class CPTableMemberProperties
    Inherits List(Of CPTableMemberProperty)

    ''' <summary>
    ''' A member already present keeps its first entry.
    ''' </summary>
    Public Overloads Sub Add(ByVal MyItem As CPTableMemberProperty)
        If MyItem Is Nothing OrElse MyItem.Member Is Nothing Then Exit Sub
        If Me.Item(MyItem.Member.UniqueName) Is Nothing Then MyBase.Add(MyItem)
    End Sub

    ''' <summary>
    ''' The entry of the member with this unique name, or Nothing.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal MyUniqueName As String) As CPTableMemberProperty
        Get
            For Each MyItem As CPTableMemberProperty In Me
                If MyItem.Member IsNot Nothing AndAlso MyItem.Member.UniqueName = MyUniqueName Then Return MyItem
            Next
            Return Nothing
        End Get
    End Property

End Class
