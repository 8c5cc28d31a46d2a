' Declares four serializable ItemsParts subclasses: WithParent, ColumnsParent, RowsParent and
' PagesParent. Each one is built the same way: the component name goes to the base constructor,
' and the given query is stored as the inherited WithParent back-reference.
Namespace Connectors.MSOlap80.AdomdInterop.Query

    <Serializable()> _
    Partial Public Class WithParent
        Inherits ItemsParts

        Public Sub New(ByVal componentName As String, ByVal parent As BaseUQuery)
            MyBase.New(componentName)
            ' Inside the class named WithParent, Me.WithParent still resolves to the inherited
            ' property, not to the type.
            Me.WithParent = parent

        End Sub

    End Class


    <Serializable()> _
    Partial Public Class ColumnsParent
        Inherits ItemsParts

        Public Sub New(ByVal componentName As String, ByVal parent As BaseUQuery)
            MyBase.New(componentName)
            Me.WithParent = parent
        End Sub

    End Class


    <Serializable()> _
    Partial Public Class RowsParent
        Inherits ItemsParts

        Public Sub New(ByVal componentName As String, ByVal parent As BaseUQuery)
            MyBase.New(componentName)
            Me.WithParent = parent
        End Sub


    End Class
    <Serializable()> _
    Partial Public Class PagesParent
        Inherits ItemsParts

        Public Sub New(ByVal componentName As String, ByVal parent As BaseUQuery)
            MyBase.New(componentName)
            Me.WithParent = parent

        End Sub

    End Class

End Namespace
