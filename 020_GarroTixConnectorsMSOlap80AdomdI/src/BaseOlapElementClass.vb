''' <summary>
''' Base of the objects that stand for an OLAP element (server, database, cube, dimension,
''' hierarchy, level, member, measure, set). Adds a caption and the element's hierarchy to
''' BaseObject; an element outside any hierarchy (a server, a cube) has none.
''' </summary>
Public Class BaseOlapElement
    Inherits BaseObject
    Implements IHierarchy

    Protected mvarCaption As String = String.Empty

    Public Overridable Property Caption() As String Implements IOlapElementStyle.Caption
        Get
            Return mvarCaption
        End Get
        Set(ByVal Value As String)
            mvarCaption = Value
        End Set
    End Property

    Public Overridable ReadOnly Property Heirarchy() As Heirarchy Implements IHierarchy.Heirarchy
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' True when both elements lie in the same hierarchy, compared by its unique name.
    ''' </summary>
    Public Overridable Function IsSameHierarchy(ByVal otherElement As IBaseOlapElement) As Boolean Implements IBaseOlapElement.IsSameHierarchy
        If otherElement Is Nothing Then Return False
        Dim mine As Heirarchy = Me.Heirarchy
        Dim other As IHierarchy = TryCast(otherElement, IHierarchy)
        If mine Is Nothing OrElse other Is Nothing OrElse other.Heirarchy Is Nothing Then Return False
        Return String.Equals(mine.UniqueName, other.Heirarchy.UniqueName, StringComparison.OrdinalIgnoreCase)
    End Function
End Class
