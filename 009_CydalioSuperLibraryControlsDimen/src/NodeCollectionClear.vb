''' <summary>
''' Callback signature with no arguments, named for clearing a node collection.
''' </summary>
Public Delegate Sub NodeCollectionClear()
