' Declares the three members a static report view exposes: its table style, its static result, and
' a settable TableResult typed as ITableResult so shared table code can work with the report
' through that interface.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    ''' <summary>
    ''' A static report view: its table style and static result.
    ''' </summary>
    Public Interface IQueryStaticResult
        ReadOnly Property IQueryTableStyle() As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryTableStyle
        ReadOnly Property QueryStaticResult() As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryStaticResult
        Property TableResult() As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult
    End Interface
End Namespace
