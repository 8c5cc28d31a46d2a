Namespace Dialogs.MSOlap80.InteropAdomd
''' <summary>
''' Sub delegate: handlers return nothing, so results must travel through e.
''' </summary>
Public Delegate Sub PopupClosedEventHandler(ByVal sender As Object, ByVal e As PopupClosedEventArgs)

'PopupClosedEventHandler event delegate
'Delegate to handles popup Closed event
'Raise on whenever Popup close. Send with it PopupClosedEventsArgs
'See PopupClosedEventsArgs Help to see its functionality 
End Namespace
