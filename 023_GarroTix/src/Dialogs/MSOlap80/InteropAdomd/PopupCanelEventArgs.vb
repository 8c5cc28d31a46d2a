Namespace Dialogs.MSOlap80.InteropAdomd
''' <summary>
''' Sub delegate: handlers return nothing, so results must travel through e.
''' </summary>
Public Delegate Sub PopupCancelEventHandler(ByVal sender As Object, ByVal e As PopupCancelEventArgs)

'PopupCancelEventHandler event delegate
'Delegate to handles popup cancel event
'Raise on whenever Popup cancel. Send with it PopupCancelEventsArgs
'See PopupCancelEventsArgs Help to see its functionality 
End Namespace
