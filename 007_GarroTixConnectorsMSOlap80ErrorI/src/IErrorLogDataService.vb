''' <summary>
''' Persists queued entries for the Database target.
''' </summary>
Public Interface IErrorLogDataService
    ''' <summary>
    ''' ErrorLogQueue calls only this method. The write counts as done, and the queue is cleared,
    ''' only when it returns True and leaves ErrorInfo Nothing.
    ''' </summary>
    Function WriteErrorMessages(ByVal ConnectString As String, ByVal UserID As String, ByVal ErrorQueue As Queue, _
                                ByRef ErrorInfo As IErrorInfoBase) As Boolean
    Function WriteInformationalMessages(ByVal ConnectString As String, ByVal UserID As String, ByVal InformationQueue As Queue, _
                                        ByRef ErrorInfo As IErrorInfoBase) As Boolean
    Function WriteCustomMessages(ByVal ConnectString As String, ByVal UserID As String, ByVal InformationQueue As Queue, _
                                 ByRef ErrorInfo As IErrorInfoBase) As Boolean
End Interface
