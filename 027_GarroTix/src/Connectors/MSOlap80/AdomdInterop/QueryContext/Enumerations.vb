Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
  ' DisplayModeEnum stands in part 026 (QueryEnums.vb), with this file's members.
  ' GridResultsModeEnum stands in part 031 (QueryContextEnumerations.vb), with this file's members.
End Namespace
