Option Explicit On
Option Strict On

''' <summary>
''' Base of the typed collections of the object model. CollectionBase supplies Count and the inner
''' List; each collection reports its own type name through ModuleName.
''' </summary>
Public Class BaseCollectionObject
    Inherits CollectionBase

    Public Overridable ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.FullName
        End Get
    End Property

    ''' <summary>
    ''' Position of the object in the list by reference, or -1 when it is absent.
    ''' </summary>
    Protected Overridable Function IndexOf(ByVal MyValue As Object) As Integer
        Return List.IndexOf(MyValue)
    End Function

End Class
