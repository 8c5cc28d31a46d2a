''' <summary>
''' SetStyle stores a style string under a name, and GetStyle reads it back by that name.
''' </summary>
Public Interface IStyle

#Region " Methods "

    ''' <summary>
    ''' Set Query table style
    ''' </summary>
    ''' <param name="styleName"></param>
    ''' <param name="style"></param>
    ''' <remarks></remarks>
    Sub SetStyle(ByVal styleName As String, ByVal style As String)

    ''' <summary>
    ''' Get Query table style
    ''' </summary>
    ''' <param name="styleName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetStyle(ByVal styleName As String) As String

#End Region

End Interface
