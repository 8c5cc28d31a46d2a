''' <summary>
''' Layout panel contract pairing a panel type with an MDX command string; both can be set.
''' </summary>
Public Interface IQueryLayoutPanelStyle

#Region " Properties "

    ''' <summary>
    ''' Gets the QueryLayout Panel Type.
    ''' </summary>
    ''' <value></value>
    ''' <returns>Layout Panel Type</returns>
    ''' <remarks></remarks>
    Property QueryPanelType() As QueryPanelTypeEnum

    ''' <summary>
    ''' Gets the MDX command
    ''' </summary>
    ''' <value></value>
    ''' <returns>String as MDX command</returns>
    ''' <remarks></remarks>
    Property MdxCommand() As String

#End Region

End Interface
