' Callback shapes: one takes an index and a ParserObject, the other takes nothing.
Option Explicit On

Public Delegate Sub CollectionChange(ByVal MyIndex As Integer, ByVal MyObject As ParserObject)
Public Delegate Sub CollectionClear()
