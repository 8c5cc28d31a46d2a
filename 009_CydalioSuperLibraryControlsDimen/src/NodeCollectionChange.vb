''' <summary>
''' Callback signature that takes an integer index and a SuperNode value.
''' </summary>
Public Delegate Sub NodeCollectionChange(ByVal MyIndex As Integer, ByVal MyValue As SuperNode)
