Namespace Connectors.MSOlap80.AdomdInterop.Query

    ''' <summary>
    ''' The query that owns the axis parts (WithParent, ColumnsParent, RowsParent, PagesParent):
    ''' each part keeps it as its WithParent.
    ''' </summary>
    <Serializable()> _
    Public Class BaseUQuery
    End Class

    ''' <summary>
    ''' Base of the query parts (ItemsParts): a part is made with the name of its component.
    ''' </summary>
    <Serializable()> _
    Public Class BaseObject

        Public Sub New(ByVal componentName As String)
            Me.ComponentName = componentName
        End Sub

        Public Property ComponentName() As String

    End Class

    Partial Public Class ItemsParts

        Public Sub New(ByVal componentName As String)
            MyBase.New(componentName)
        End Sub

    End Class

End Namespace
