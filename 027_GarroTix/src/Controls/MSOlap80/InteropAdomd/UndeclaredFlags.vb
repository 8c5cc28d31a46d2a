' Fields the files read or set without declaring them. Nothing sets the two flags, so they keep
' their False default and the paths they guard stay off.

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource
        ''' <summary>
        ''' Routes the order and hierarchize submenu clicks to the query designer when True.
        ''' </summary>
        Private mvarSubMenuEvents As Boolean
    End Class

    Partial Public Class CubePlayerStaticReportGraph2DSource
        ''' <summary>
        ''' The chart last asked to be drawn; cleared when the graph data is rebuilt.
        ''' </summary>
        Private DrawMyChart As String = ""
    End Class

End Namespace

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryStaticResult
        ''' <summary>
        ''' Builds the graphs through the ADOMD path (PrepareGraphData_Static_ADOMD) when True.
        ''' </summary>
        Private t2000Grafik As Boolean
    End Class

End Namespace
