Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
  ' DisplayModeEnum stands in the query context project's QueryEnums.vb, with this file's members.
  ' GridResultsModeEnum stands in the solutions project's QueryContextEnumerations.vb, with this file's members.
End Namespace
