' Opens the calculated-member editor dialog, either to create a local calculated member from a
' hierarchy or a local calculated set, or to edit an existing one. Each helper first gives the
' dialog this control's two image lists and initialises it. It then shows the dialog modally,
' reads a result only when DialogOk is set, and closes and disposes the dialog. An event-args
' class carries a CubeView. A comparer orders tree nodes: measure-group nodes by group type first,
' then nodes with children ahead of leaves, then by node text.
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Imports GarroTix.Constants
Imports GarroTix.Extensions

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Imports GarroTix.Connectors.MSOlap80.Constants

Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

Namespace Controls.MSOlap80.InteropAdomd

  Partial Public Class DimensionAllSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.DimensionSource
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

#Region " Accessory Functions "

    ''' <summary>
    ''' Returns Nothing when the user cancels, otherwise the member the dialog built. The image
    ''' lists are assigned before InitialiseControlState, and the designer flag is set after it,
    ''' just before the modal ShowDialog call.
    ''' </summary>
    Protected Overridable Function CreateLocalCalculatedMember(ByRef MyHeirarchy As Heirarchy) As LocalCalculatedMember

      Dim item As LocalCalculatedMember = Nothing

      Dim dialog As DialogCalculatedMemberEditor = New DialogCalculatedMemberEditor(MyHeirarchy)

      dialog.ImageList16 = Me.ImageList16
      dialog.ImageList16Olap = Me.ImageList16Olap

      dialog.InitialiseControlState()

      dialog.IsItDesignerCall = True

      dialog.ShowDialog()

      If Not dialog Is Nothing AndAlso dialog.DialogOk Then
        item = dialog.LocalCalculatedMember
      End If

      dialog.Close()
      dialog.Dispose()
      dialog = Nothing

      Return item

    End Function
    ''' <summary>
    ''' Same flow as the hierarchy overload, but the dialog is seeded from a local calculated set
    ''' instead.
    ''' </summary>
    Protected Overridable Function CreateLocalCalculatedMember(ByRef MyItem As LocalCalculatedSet) As LocalCalculatedMember

      Dim item As LocalCalculatedMember = Nothing

      Dim dialog As DialogCalculatedMemberEditor = New DialogCalculatedMemberEditor(MyItem)

      dialog.ImageList16 = Me.ImageList16
      dialog.ImageList16Olap = Me.ImageList16Olap

      dialog.InitialiseControlState()

      dialog.IsItDesignerCall = True

      dialog.ShowDialog()

      If Not dialog Is Nothing AndAlso dialog.DialogOk Then
        item = dialog.LocalCalculatedMember
      End If

      dialog.Close()
      dialog.Dispose()
      dialog = Nothing

      Return item

    End Function

    ''' <summary>
    ''' Returns False without opening a dialog if the member or its Heirarchy is Nothing. Unlike the
    ''' create helpers, this one never sets IsItDesignerCall. The result only says whether the user
    ''' confirmed with OK, and nothing is read back from the dialog here.
    ''' </summary>
    Protected Overridable Function EditLocalCalculatedMember(ByRef MyLocalCalculatedMember As LocalCalculatedMember) As Boolean

      If MyLocalCalculatedMember Is Nothing Then Return False
      If MyLocalCalculatedMember.Heirarchy Is Nothing Then Return False

      Dim bolResult As Boolean = False

      Dim dialog As DialogCalculatedMemberEditor = New DialogCalculatedMemberEditor(MyLocalCalculatedMember)

      dialog.ImageList16 = Me.ImageList16
      dialog.ImageList16Olap = Me.ImageList16Olap

      dialog.InitialiseControlState()

      dialog.ShowDialog()

      If Not dialog Is Nothing Then
        If dialog.DialogOk Then
          bolResult = True
        End If
      End If

      dialog.Close()
      dialog.Dispose()
      dialog = Nothing

      Return bolResult

    End Function

#End Region


#Region " Events "

    ' OnCubeViewChangedHandler is declared once, in DimensionAllSource.vb.

#End Region


#Region "CPCubeView Changed Event Args"

    ''' <summary>
    ''' Argument for cube-view change notifications. The CubeView is fixed in the constructor and
    ''' only exposed read-only.
    ''' </summary>
    Public Class CubeViewChangedEventArgs
      Inherits System.EventArgs

      Private mvarCubeView As CubeView

      Public Sub New(ByVal Item As CubeView)

        mvarCubeView = Item

      End Sub

      Public ReadOnly Property CubeView() As CubeView
        Get
          Return mvarCubeView
        End Get
      End Property

    End Class

#End Region

  End Class

#Region " Treeview Sorter "

  Public Class TreeViewNodeSorter
    Implements System.Collections.IComparer

    Private mvarSort As Boolean

    Public Sub New()
      mvarSort = False
    End Sub

    Public Property Sort() As Boolean
      Get
        Return mvarSort
      End Get
      Set(ByVal Value As Boolean)
        mvarSort = Value
      End Set
    End Property

    ''' <summary>
    ''' Both arguments are cast to TreeNode, so any other object type throws InvalidCastException.
    ''' When either node has no Tag, int keeps its default of 0 and the two nodes compare as equal.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

      Dim int As Integer

      Dim treenodeX As TreeNode = DirectCast(x, TreeNode)
      Dim treenodeY As TreeNode = DirectCast(y, TreeNode)

      If Not treenodeX.Tag Is Nothing AndAlso Not treenodeY.Tag Is Nothing Then

        ' This is an exact type match, so a subclass of CPMeasureGroup falls through to the
        ' generic children-first branch.
        If treenodeX.Tag.GetType Is GetType(CPMeasureGroup) AndAlso treenodeY.Tag.GetType Is GetType(CPMeasureGroup) Then

          Dim cpgx, cpgy As CPMeasureGroup

          cpgx = DirectCast(treenodeX.Tag, CPMeasureGroup)
          cpgy = DirectCast(treenodeY.Tag, CPMeasureGroup)

          If (cpgx.MeasureGroupType = MeasureGroupEnum.UserDefinedGroup AndAlso cpgy.MeasureGroupType = MeasureGroupEnum.UserDefinedGroup) Or _
             (cpgx.MeasureGroupType = MeasureGroupEnum.DefaultGroup AndAlso cpgy.MeasureGroupType = MeasureGroupEnum.DefaultGroup) Then

            ' Nodes with children sort before leaf nodes. For example, a group with two child
            ' nodes against an empty group gives -1. Ties go to the TreeNode overload below rather
            ' than recursing, because the arguments are typed TreeNode.
            If treenodeX.Nodes.Count > 0 Then
              If treenodeY.Nodes.Count > 0 Then
                int = Compare(treenodeX, treenodeY)
              Else
                int = -1
              End If
            Else
              If treenodeY.Nodes.Count > 0 Then
                int = 1
              Else
                int = Compare(treenodeX, treenodeY)
              End If
            End If

          Else

            ' Default measure groups sort ahead of user-defined measure groups.
            If cpgx.MeasureGroupType = MeasureGroupEnum.DefaultGroup AndAlso cpgy.MeasureGroupType = MeasureGroupEnum.UserDefinedGroup Then
              int = -1
            ElseIf cpgx.MeasureGroupType = MeasureGroupEnum.UserDefinedGroup AndAlso cpgy.MeasureGroupType = MeasureGroupEnum.DefaultGroup Then
              int = 1
            Else
              ' Any other pairing, such as a group type that is neither default nor user-defined,
              ' yields -1 whatever the order, so such pairs are never reported equal.
              int = -1
            End If

          End If

        Else

          ' Tags that are not measure groups follow the same rule: nodes with children first, then
          ' by text.
          If treenodeX.Nodes.Count > 0 Then
            If treenodeY.Nodes.Count > 0 Then
              int = Compare(treenodeX, treenodeY)
            Else
              int = -1
            End If
          Else
            If treenodeY.Nodes.Count > 0 Then
              int = 1
            Else
              int = Compare(treenodeX, treenodeY)
            End If
          End If

        End If

      Else

      End If

      Return int

    End Function


    Public Function Compare(ByVal x As TreeNode, ByVal y As TreeNode) As Integer

      ' Current-culture comparison of the node captions. For example, "Alpha" against "Beta" gives
      ' a negative value.
      Return x.Text.CompareTo(y.Text)

    End Function


  End Class

#End Region

End Namespace
