' Immutable event data that carries the clicked SuperHeader plus the X and Y values given by
' whoever raises the event; all three are fixed in the constructor and exposed only through
' read-only properties.
Namespace Controls.ControlBase
Public Class SuperHeaderClickEventArgs
    Inherits System.EventArgs

    Private mvarSuperHeader As SuperHeader
    Private mvarX As Integer
    Private mvarY As Integer

    Public Sub New(ByVal MySuperHeader As SuperHeader, ByVal MyX As Integer, ByVal MyY As Integer)
        mvarSuperHeader = MySuperHeader
        mvarX = MyX
        mvarY = MyY
    End Sub

    ReadOnly Property Header() As SuperHeader
        Get
            Return mvarSuperHeader
        End Get
    End Property
    ReadOnly Property X() As Integer
        Get
            Return mvarX
        End Get
    End Property
    ReadOnly Property Y() As Integer
        Get
            Return mvarY
        End Get
    End Property
End Class
End Namespace
