''' <summary>
''' An element that lies in a hierarchy (level, member, measure, named set, calculated member):
''' callers take the hierarchy through it to compare or place elements.
''' </summary>
Public Interface IHierarchy
    Inherits IBaseOlapElement
    ReadOnly Property Heirarchy() As Heirarchy
End Interface
