Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

''' <summary>
''' How a query's results are shown: the display mode of its members and the layout of its
''' table results.
''' </summary>
Public Interface IQueryDisplayMode
    Property QueryDisplayMode() As DisplayModeEnum
    Property QueryTableResultsMode() As GridResultsModeEnum
End Interface
