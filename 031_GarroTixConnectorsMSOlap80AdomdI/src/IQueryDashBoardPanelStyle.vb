''' <summary>
''' Dashboard panel contract; the panel type can be read and written.
''' </summary>
Public Interface IQueryDashBoardPanelStyle

#Region " Properties "

    ''' <summary>
    ''' Gets the Query Panel Type.
    ''' </summary>
    ''' <value></value>
    ''' <returns>Dashboard Panel Type</returns>
    ''' <remarks></remarks>
    Property QueryDashBoardPanelType As QueryPanelTypeEnum
    Property TableOperationsBaseMDX As String
    Property TableOperationsListPacked As String

#End Region

End Interface
