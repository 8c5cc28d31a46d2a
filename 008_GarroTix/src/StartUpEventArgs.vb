''' <summary>
''' Declaration for StartupEvent Arguments Handler
''' </summary>
''' <param name="sender"></param>
''' <param name="eventArgs"></param>
''' <remarks></remarks>
Public Delegate Sub StartUpEventArgsHandler(ByVal sender As Object, ByVal eventArgs As StartUpEventArgs)

''' <summary>
''' Arguments of the start-up event.
''' </summary>
Public Class StartUpEventArgs
    Inherits EventArgs
End Class
