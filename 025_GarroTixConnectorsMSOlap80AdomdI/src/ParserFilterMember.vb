Option Explicit On
Option Strict On

''' <summary>
''' Nasconde un membro su cui è applicato un filtro
''' </summary>
Public Class ParserFilterMember
    ''' <summary>
    ''' All three values are fixed at construction. The class has no setters, so a different member
    ''' needs a new instance.
    ''' </summary>
    Public ReadOnly Property HierarchyUniqueName As String
        Get
            Return mvarHierarchyUniqueName
        End Get
    End Property
    Public ReadOnly Property UniqueName As String
        Get
            Return mvarUniqueName
        End Get
    End Property
    Public ReadOnly Property FilterMemberExpression As String
        Get
            Return mvarFilterMemberExpression
        End Get
    End Property

    Private mvarHierarchyUniqueName As String
    Private mvarUniqueName As String
    Private mvarFilterMemberExpression As String
    ''' <summary>
    ''' Crea un nuovo membro coinvolto in un filtro
    ''' </summary>
    Public Sub New(ByVal MyHierarchyUniqueName As String, ByVal MyUniqueName As String, ByVal MyFilterMemberExpression As String)
        ' Arguments are stored as given, with no check for Nothing or empty text.
        mvarHierarchyUniqueName = MyHierarchyUniqueName
        mvarUniqueName = MyUniqueName
        mvarFilterMemberExpression = MyFilterMemberExpression
    End Sub


End Class
