''' <summary>
''' How an OLAP element is shown: its caption. IBaseOlapElement inherits it.
''' </summary>
Public Interface IOlapElementStyle
    Property Caption() As String
End Interface

''' <summary>
''' Marks a list of OLAP elements (OlapElementList). No member of it is called.
''' </summary>
Public Interface IOlapElementList
End Interface
