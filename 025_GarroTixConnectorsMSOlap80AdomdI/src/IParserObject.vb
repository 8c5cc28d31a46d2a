' Declares what a parser object exposes: its type and ID, the unique names of its dimension,
' hierarchy, levels and measure group, its display name and validity, its level depth and
' calculated flag, an untyped ServerObject, its ParserObjects, and a Clone that returns the
' concrete ParserObject type.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Public Interface IParserObject

    ''' <summary>
    ''' This is the only settable member, and it uses the server's AxisIndexEnum type rather than
    ''' ParserAxisIndex.
    ''' </summary>
    Property AxisIndexEnum() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.AxisIndexEnum
    ReadOnly Property ObjectType() As ParserObjectEnum
    ReadOnly Property ObjectID() As String
    ReadOnly Property DimensionUniqueName() As String
    ReadOnly Property HierarchyUniqueName() As String
    ReadOnly Property LevelUniqueName() As String
    ReadOnly Property FirstLevelUniqueName() As String
    ReadOnly Property LastLevelUniqueName() As String
    ReadOnly Property UniqueName() As String
    ReadOnly Property DisplayName() As String
    ReadOnly Property IsValidObject() As Boolean
    ReadOnly Property LevelDepth() As Integer
    ReadOnly Property IsCalculated() As Boolean
    ReadOnly Property ParserObjects() As ParserObjects
    ReadOnly Property ServerObject() As Object
    ReadOnly Property MeasureGroupUniqueName() As String
    Function Clone() As ParserObject

End Interface
