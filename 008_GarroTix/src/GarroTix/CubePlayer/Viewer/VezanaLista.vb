Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Kind of an element in the MDX IntelliSense tree.
''' </summary>
Public Enum TipElementa
    Dimension
    Hierarchy
    Level
    Member
End Enum

''' <summary>
''' A node of the MDX IntelliSense tree (a linked list of the cube's dimensions, hierarchies,
''' levels and members): its display name (Naziv), its unique name (Kljuè), its kind (Tip) and
''' its children by key.
''' </summary>
Public Class VezanaLista

    Private ReadOnly mvarChildren As New Dictionary(Of String, VezanaLista)

    Public Sub New(ByVal MyNaziv As String, ByVal MyKljuc As String, ByVal MyTip As TipElementa)
        Naziv = MyNaziv
        Kljuè = MyKljuc
        Tip = MyTip
    End Sub

    Public Property Naziv As String
    Public Property Kljuè As String
    Public Property Tip As TipElementa

    Public ReadOnly Property Children() As Dictionary(Of String, VezanaLista)
        Get
            Return mvarChildren
        End Get
    End Property

    ''' <summary>
    ''' The first element under MyStart (itself included, depth first) whose unique name is
    ''' MyKey, compared without case; Nothing when there is none.
    ''' </summary>
    Public Function FindElement(ByVal MyStart As VezanaLista, ByVal MyKey As String) As VezanaLista
        If MyStart Is Nothing OrElse MyKey Is Nothing Then Return Nothing
        If String.Equals(MyStart.Kljuè, MyKey, StringComparison.OrdinalIgnoreCase) Then Return MyStart
        For Each child As VezanaLista In MyStart.Children.Values
            Dim found As VezanaLista = FindElement(child, MyKey)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

End Class

End Namespace
