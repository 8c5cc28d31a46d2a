''' <summary>
''' Holds a query's two-dimensional chart settings. These cover the chart kind and the 3D rotation,
''' elevation, depth and shading as integers. On/off flags cover labels, legend, outline, stacking,
''' inversion, gridlines, hatching, gradients and each axis. It also holds cluster width and overlap
''' and a schema name, and GetColorSchema looks up a color schema by name.
''' </summary>
Public Interface IQueryGraphStyle

#Region " Properties "

    ReadOnly Property CPGraph2DSetting As CPGraph2DSetting
    ''' <summary>
    ''' The chart kind is a plain Integer, so the interface itself allows any value.
    ''' </summary>
    Property QueryGraph2DType As Integer
    Property Show3DRotation As Integer
    Property Show3DElevation As Integer
    Property Show3DDepth As Integer
    Property LastMeasure As String
    Property ShowStacked As Boolean
    Property ShowLabels As Boolean
    Property ShowLegend As Boolean
    Property ShowOutline As Boolean
    Property ShowLabelsY As Boolean
    Property ShowLabelsX As Boolean
    Property ShowInverted As Boolean
    ''' <summary>
    ''' Show3DShading is an Integer, so it is set by number rather than turned on or off like
    ''' Show3D.
    ''' </summary>
    Property Show3DShading As Integer
    Property Show3D As Boolean
    Property Offset As Integer
    Property GridLinesAxisY As Boolean
    Property GridLinesAxisX As Boolean
    Property DrawHatched As Boolean
    Property DrawGradient As Boolean
    Property ClusterWidth As Integer
    Property ClusterOverlap As Integer
    Property AxisYVisible As Boolean
    Property AxisYReversed As Boolean
    Property AxisXVisible As Boolean
    Property AxisXReversed As Boolean
    Property SchemaName As String

#End Region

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
