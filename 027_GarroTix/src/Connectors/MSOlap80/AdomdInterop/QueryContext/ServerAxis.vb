Namespace Connectors.MSOlap80.AdomdInterop.Server
    ''' <summary>
    ''' The two table axes by the MDX axis ordinal, as the result menus compare a member's
    ''' TableAxisIndex with them (the same numbers as TableAxisIndexEnum).
    ''' </summary>
    Public Enum Axis
        Cols = 0
        Rows = 1
    End Enum
End Namespace
