''' <summary>
'''   All AdomdInterop.Server objects pertaining to OLAP elements have the BaseOlapElement interface implemented indirectly. 
'''  The interface provides easy access through general methods and properties, wether the object refers to an OLAP element or an empty. It also allows to compare elements generically with the IsEqual method and check if objects pertain to the same hierarchy.
''' </summary>
Public Interface IBaseOlapElement
    Inherits IOlapElementStyle
    Inherits IBaseObject

    ''' <summary>
    ''' Declared on the shared base interface, so any two elements can be compared without
    ''' knowing their concrete type. The rule for a match lies in each implementation.
    ''' </summary>
    Function IsSameHierarchy(ByVal otherElement As IBaseOlapElement) As Boolean

End Interface
