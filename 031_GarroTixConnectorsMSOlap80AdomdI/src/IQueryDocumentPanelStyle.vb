''' <summary>
''' Document panel contract; the panel type can be read and written.
''' </summary>
Public Interface IQueryDocumentPanelStyle

#Region " Properties "

    ''' <summary>
    ''' Gets the Query Panel Type.
    ''' </summary>
    ''' <value></value>
    ''' <returns>Document Panel Type</returns>
    ''' <remarks></remarks>
    Property QueryDocumentType() As QueryPanelTypeEnum

#End Region

End Interface
