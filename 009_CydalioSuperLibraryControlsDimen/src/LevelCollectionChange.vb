''' <summary>
''' Callback signature that takes an integer index and a SuperLevel value.
''' </summary>
Public Delegate Sub LevelCollectionChange(ByVal MyIndex As Integer, ByVal MyValue As SuperLevel)
