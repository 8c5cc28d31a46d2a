' Lets a query's table results mode be read and set as a GridResultsModeEnum value.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Public Interface IQueryResultsMode

#Region " Properties "

  Property QueryTableResultsMode() As GridResultsModeEnum

#End Region

End Interface
