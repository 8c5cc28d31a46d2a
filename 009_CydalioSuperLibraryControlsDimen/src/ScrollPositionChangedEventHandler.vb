''' <summary>
''' Event handler signature that takes a sender and ScrollPositionChangedEventArgs.
''' </summary>
Public Delegate Sub ScrollPositionChangedEventHandler(sender as Object, e As ScrollPositionChangedEventArgs)
