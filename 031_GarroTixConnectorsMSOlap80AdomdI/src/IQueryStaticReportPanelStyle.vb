''' <summary>
''' Static report panel contract; the panel type can be read and written.
''' </summary>
Public Interface IQueryStaticReportPanelStyle

#Region " Properties "

    ''' <summary>
    ''' Gets the Query Panel Type.
    ''' </summary>
    ''' <value></value>
    ''' <returns>StaticReport Panel Type</returns>
    ''' <remarks></remarks>
    Property QueryStaticReportType() As QueryPanelTypeEnum

#End Region

End Interface
