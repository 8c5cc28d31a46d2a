''' <summary>
''' The constructors of a group nested in another group, and of the collections a group owns:
''' each keeps the client of the parent and the owning group.
''' </summary>
Partial Public Class ABCAnalysisGroup

    ''' <summary>
    ''' Wraps one "ABCGroup" element below MyParentGroup.
    ''' </summary>
    Public Sub New(ByRef MyParentGroup As ABCAnalysisGroup, ByVal MyItemRoot As System.Xml.XmlElement)
        Me.New(MyParentGroup.ABCAnalysisClient, MyItemRoot)
        mvarABCAnalysisGroup = MyParentGroup
    End Sub

End Class

Partial Public Class ABCAnalysisGroups

    Public Sub New(ByRef MyABCAnalysisGroup As ABCAnalysisGroup)
        Me.New(MyABCAnalysisGroup.ABCAnalysisClient)
        mvarABCAnalysisGroup = MyABCAnalysisGroup
    End Sub

End Class

Partial Public Class ABCAnalysisParameters

    Public Sub New(ByRef MyABCAnalysisGroup As ABCAnalysisGroup)
        Me.New(MyABCAnalysisGroup.ABCAnalysisClient)
        mvarABCAnalysisGroup = MyABCAnalysisGroup
    End Sub

End Class

Partial Public Class ABCAnalysisParameter

    ''' <summary>
    ''' Wraps one "ABCParameter" element of MyABCAnalysisGroup.
    ''' </summary>
    Public Sub New(ByRef MyABCAnalysisGroup As ABCAnalysisGroup, ByVal MyItemRoot As System.Xml.XmlElement)
        Me.New(MyABCAnalysisGroup.ABCAnalysisClient, MyItemRoot)
        mvarABCAnalysisGroup = MyABCAnalysisGroup
    End Sub

End Class
