''' <summary>
''' Declaration for StartupEvent Arguments Handler
''' </summary>
''' <param name="sender"></param>
''' <param name="eventArgs"></param>
''' <remarks></remarks>
Public Delegate Sub StartUpEventArgsHandler(ByVal sender As Object, ByVal eventArgs As StartUpEventArgs)
