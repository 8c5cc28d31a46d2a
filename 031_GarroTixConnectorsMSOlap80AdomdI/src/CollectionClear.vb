''' <summary>
''' Callback signature, with no arguments, for a collection being cleared.
''' </summary>
Public Delegate Sub CollectionClear()
