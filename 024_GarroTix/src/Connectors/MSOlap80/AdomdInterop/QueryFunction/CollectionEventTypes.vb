' Declares two delegate signatures: an indexed change that carries a value, and a clear.
Option Explicit On 
Namespace Connectors.MSOlap80.AdomdInterop.QueryFunction

Public Delegate Sub CollectionChange(ByVal MyIndex As Integer, ByVal MyValue As Object)
Public Delegate Sub CollectionClear()

End Namespace
