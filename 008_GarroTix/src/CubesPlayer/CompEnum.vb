Namespace CubesPlayer.ComputerPicker

''' <summary>
''' Lists the network for the computer picker: without arguments the domains (workgroups), with
''' a server type and a domain the computers of that domain. There is no network browse service
''' here, so the list is the one this machine knows of itself: its own domain and its own name.
''' </summary>
Public Class CompEnum

    Public Enum ServerType
        DomainServerType
        WorkstationServerType
    End Enum

    ''' <summary>One entry of the list.</summary>
    Public Class NetworkComputers
        Private ReadOnly mvarName As String

        Public Sub New(ByVal MyName As String)
            mvarName = MyName
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return mvarName
            End Get
        End Property
    End Class

    Private ReadOnly mvarItems As New List(Of NetworkComputers)

    Public Sub New()
        mvarItems.Add(New NetworkComputers(System.Environment.UserDomainName))
    End Sub

    Public Sub New(ByVal MyServerType As ServerType, ByVal MyDomainName As String)
        If String.Equals(MyDomainName, System.Environment.UserDomainName, StringComparison.OrdinalIgnoreCase) Then
            mvarItems.Add(New NetworkComputers(System.Environment.MachineName))
        End If
    End Sub

    Public ReadOnly Property Length() As Integer
        Get
            Return mvarItems.Count
        End Get
    End Property

    Public ReadOnly Property Item(ByVal MyIndex As Integer) As NetworkComputers
        Get
            Return mvarItems(MyIndex)
        End Get
    End Property

End Class

End Namespace
