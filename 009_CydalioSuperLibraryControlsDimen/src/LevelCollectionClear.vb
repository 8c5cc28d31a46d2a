''' <summary>
''' Callback signature with no arguments, named for clearing a level collection.
''' </summary>
Public Delegate Sub LevelCollectionClear()
