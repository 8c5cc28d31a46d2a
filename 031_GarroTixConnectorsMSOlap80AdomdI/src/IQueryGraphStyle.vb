''' <summary>
''' Graph style contract. The schema name defaults to an empty string, so callers may omit it.
''' </summary>
Public Interface IQueryGraphStyle

#Region " Methods "

    ''' <summary>
    ''' Get Color Schema with input name if exists, else return color schema with tag "Default".
    ''' </summary>
    ''' <param name="MySchemaName"></param>
    ''' <returns>QueryGraphColorSchema as Query Graph Color Schema</returns>
    ''' <remarks></remarks>
    Function GetColorSchema(Optional ByVal MySchemaName As String = "") As QueryGraphColorSchema

#End Region

End Interface
