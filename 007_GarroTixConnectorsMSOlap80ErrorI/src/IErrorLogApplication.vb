''' <summary>
''' The Application target passes the whole queue to AddQueueMembers when IsOperational, and its
''' events request a flush or detach the queue.
''' </summary>
Public Interface IErrorLogApplication
    Event RequestQueueMembers()
    Event UnregisterListener()

    ReadOnly Property IsOperational() As Boolean
    ReadOnly Property QueueLength() As Integer

    Function AddQueueMembers(ByVal Queue As Queue) As Boolean
    Function WriteLog() As Boolean
End Interface
