''' <summary>
''' Callback signature that carries an index and a value when a collection changes.
''' </summary>
Public Delegate Sub CollectionChange(ByVal MyIndex As Integer, ByVal MyValue As Object)
