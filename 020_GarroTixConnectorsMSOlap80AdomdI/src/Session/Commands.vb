' Keeps the Command objects of one session in a list and finds them by position or by CommandID.
' Name returns the session ID given to the constructor and cannot change afterward.
Namespace Session

    ''' <summary>
    ''' The commands of one session, named by its session ID, found by command ID.
    ''' </summary>
    Public Class Commands
        Inherits CollectionBase

        Private ReadOnly mvarName As String

        Public Sub New(ByVal SessionID As String)
            mvarName = SessionID
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return mvarName
            End Get
        End Property

        Public Function Add(ByVal MyCommand As Command) As Integer
            Return List.Add(MyCommand)
        End Function

        Public Sub Remove(ByVal MyCommand As Command)
            List.Remove(MyCommand)
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Command
            Get
                Return CType(List(Index), Command)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal CommandID As String) As Command
            Get
                For Each oCommand As Command In List
                    ' Add does not reject a repeated CommandID, so only the first command with
                    ' that ID is ever returned.
                    If oCommand.CommandID = CommandID Then Return oCommand
                Next
                Return Nothing
            End Get
        End Property
    End Class

End Namespace
