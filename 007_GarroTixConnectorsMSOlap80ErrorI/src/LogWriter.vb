Imports System.Threading

Partial Public Class ErrorLogQueue
    Partial Private Class LogWriter
        ''' <summary>
        ''' Starts the background write unless one is already waiting. The thread waits Interval
        ''' seconds, or less once the queue holds AUTO_WRITE_QUEUE_LENGTH entries, then writes the
        ''' queue to its target.
        ''' </summary>
        Public Sub RunThread()
            If IsAlive Then Exit Sub
            mvarIsCancelled = False
            mvarThread = New Thread(AddressOf WriteAfterInterval)
            mvarThread.IsBackground = True
            mvarThread.Start()
        End Sub

        Private Sub WriteAfterInterval()
            Dim waited As Long = 0
            While waited < mvarParent.Interval AndAlso mvarParent.ErrorQueue.Count < AUTO_WRITE_QUEUE_LENGTH
                Thread.Sleep(1000)
                waited += 1
            End While
            mvarParent.WriteQueuedMessages()
        End Sub
    End Class
End Class
