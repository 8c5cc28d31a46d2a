' Stores snapshots of a control panel as XML strings with an optional position, in a typed list
' that treats two snapshots with identical XML text as the same entry. Add checks for an existing
' entry by exact InnerXML match before appending, and the string indexer and CheckingExistingItem
' use the same match.
Imports GarroTix.Strings
Imports C1.Win.C1Ribbon


Namespace GarroTix.CubePlayer.Viewer

   Public Class ControlPanelHistory

      ''' <summary>
      ''' Stays -1 unless given to the constructor or set; nothing here sets it from the list
      ''' position.
      ''' </summary>
      Private mvarIndex As Integer = -1
      Private mvarInnerXML As String = ""

      Public Sub New()
      End Sub

      Public Sub New(ByVal MyInnerXML As String)
         Me.New()
         mvarInnerXML = MyInnerXML
      End Sub

      Public Sub New(ByVal MyInnerXML As String, ByVal MyIndex As Integer)
         Me.New()
         mvarIndex = MyIndex
         mvarInnerXML = MyInnerXML
      End Sub

      Public Property Index() As Integer
         Get
            Index = mvarIndex
         End Get
         Set(ByVal Value As Integer)
            mvarIndex = Value
         End Set
      End Property

      Public Property InnerXML() As String
         Get
            InnerXML = mvarInnerXML
         End Get
         Set(ByVal Value As String)
            mvarInnerXML = Value
         End Set
      End Property

   End Class

   Public Class ControlPanelHistories
      Inherits System.Collections.CollectionBase

      Sub New()
         MyBase.New()

      End Sub

      ''' <summary>
      ''' With MyCheck, a snapshot whose XML exactly equals an existing one is not added, and the
      ''' existing entry's index is returned. Adding "&lt;a/&gt;" twice returns 0 both times and
      ''' Count stays 1. The comparison is ordinal, so any difference in whitespace or case creates
      ''' a new entry.
      ''' </summary>
      Public Function Add(ByVal MyCategory As ControlPanelHistory, Optional ByVal MyCheck As Boolean = True) As Integer
         If MyCheck Then
            If Not CheckingExistingItem(MyCategory.InnerXML) Then
               Insert(List.Count, MyCategory)

               Return List.Count - 1
            Else
               Return IndexOf(Item(MyCategory.InnerXML))
            End If
         Else
            Insert(List.Count, MyCategory)

            Return List.Count - 1
         End If
      End Function


      Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ControlPanelHistory)
         List.Insert(MyIndex, MyCategory)
      End Sub

      Default Overloads ReadOnly Property Item(ByVal Index As Integer) As ControlPanelHistory
         Get
            Item = CType(List.Item(Index), ControlPanelHistory)
         End Get
      End Property

      ''' <summary>
      ''' Linear scan for the first entry with exactly this XML; returns Nothing when none matches
      ''' or the list is empty.
      ''' </summary>
      Default Overloads ReadOnly Property Item(ByVal Mykey As String) As ControlPanelHistory
         Get

            If Count <= 0 Then Return Nothing

            For ItemIndex As Integer = 0 To Count - 1
               Dim ItemReturned As ControlPanelHistory = Item(ItemIndex)

               If ItemReturned.InnerXML.Equals(Mykey) Then Return ItemReturned
            Next

            Return Nothing
         End Get
      End Property

      Public Sub Remove(ByVal Category As ControlPanelHistory)
         List.Remove(Category)
      End Sub

      Public Function Contains(ByVal Category As ControlPanelHistory) As Boolean
         Contains = List.Contains(Category)
      End Function

      Public Function IndexOf(ByVal Category As ControlPanelHistory) As Integer
         IndexOf = List.IndexOf(Category)
      End Function

      Friend Function CheckingExistingItem(ByVal Key As String) As Boolean
         If Count <= 0 Then Return False

         For ItemIndex As Integer = 0 To Count - 1
            Dim ItemReturned As ControlPanelHistory = Item(ItemIndex)

            If ItemReturned.InnerXML.Equals(Key) Then Return True
         Next

         Return False
      End Function

   End Class

End Namespace
