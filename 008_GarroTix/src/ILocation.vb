''' <summary>
''' Locateable
''' </summary>
Public Interface ILocation
    ''' <summary>
    ''' Gets or sets the Location
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Location() As String
End Interface
