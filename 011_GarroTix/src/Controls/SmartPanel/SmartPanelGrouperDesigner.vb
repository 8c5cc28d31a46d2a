' Design-time behaviour for a SmartPanelGrouper. It listens to the designer host's selection and
' component-removal notifications and keeps the grouper's SmartPanelGroups and each viewer's
' SmartPanels lists in step when items are deleted on the design surface. It also offers a verb
' that creates a new SmartPanelViewer and adds it. Mouse moves and left-button presses that land
' on a viewer become DoMouseMove/DoMouseDown calls on the grouper instead of design-surface drags.
' Initialize must run first, since it sets the owner that every other member reads, and Dispose
' unhooks the handlers Initialize attached.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.Design
Imports System.Drawing.Design

Namespace Controls.SmartPanel
Friend Class SmartPanelGrouperDesigner
    Inherits ControlDesigner

    ''' <summary>
    ''' The grouper being designed; it is set once in Initialize and read by every other member.
    ''' </summary>
    Dim mvarOwner As SmartPanelGrouper

#Region "Intialization and Disposing"


    Public Overrides Sub Initialize(ByVal component As System.ComponentModel.IComponent)

        MyBase.Initialize(component)

        mvarOwner = CType(component, SmartPanelGrouper)
        Dim ss As ISelectionService = CType(GetService(GetType(ISelectionService)), ISelectionService)
        Dim cs As IComponentChangeService = CType(GetService(GetType(IComponentChangeService)), IComponentChangeService)

        ' The same handlers are removed in Dispose, so the services do not keep calling into a
        ' disposed designer.
        AddHandler ss.SelectionChanged, AddressOf OnSelectionChanged
        AddHandler cs.ComponentRemoving, AddressOf OnComponentRemoving

    End Sub

    Private Sub OnSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' Selection changes anywhere on the design surface are forwarded to the grouper, whichever
        ' component was selected.
        mvarOwner.OnSelectionChanged(e)

    End Sub

    Private Sub OnComponentRemoving(ByVal sender As Object, ByVal e As ComponentEventArgs)
        Dim cs As IComponentChangeService = CType(GetService(GetType(IComponentChangeService)), IComponentChangeService)
        Dim dh As IDesignerHost = CType(GetService(GetType(IDesignerHost)), IDesignerHost)

        ' The cases are checked in order and each exits after handling. A deleted panel therefore
        ' only updates its viewer's list, and a deleted viewer only updates the grouper's list.
        If TypeOf e.Component Is SmartPanel Then
            Dim mySmartPanel As SmartPanel = CType(e.Component, SmartPanel)
            Dim mySmartPanelViewer As SmartPanelViewer = mySmartPanel.SmartPanelViewer

            If mySmartPanelViewer.SmartPanels.Contains(mySmartPanel) Then
                ' The changing/changed pair brackets the list edit so the host records it, for
                ' example for undo and code serialization.
                cs.OnComponentChanging(mySmartPanelViewer, Nothing)
                mySmartPanelViewer.SmartPanels.Remove(mySmartPanel)
                cs.OnComponentChanged(mySmartPanelViewer, Nothing, Nothing, Nothing)
                Exit Sub
            End If
        End If
        If TypeOf e.Component Is SmartPanelViewer Then
            Dim myViewer As SmartPanelViewer = CType(e.Component, SmartPanelViewer)
            If mvarOwner.SmartPanelGroups.Contains(myViewer) Then
                cs.OnComponentChanging(mvarOwner, Nothing)
                mvarOwner.SmartPanelGroups.Remove(myViewer)
                cs.OnComponentChanged(mvarOwner, Nothing, Nothing, Nothing)
                Exit Sub
            End If
        End If
        If e.Component Is mvarOwner Then
            ' When the grouper itself is deleted, its viewers are destroyed too. The loop runs
            ' backwards so removing item i does not shift the items still to be visited. Each
            ' viewer leaves the list before DestroyComponent, so the ComponentRemoving raised for
            ' that viewer re-enters this handler, finds it no longer contained and does nothing
            ' more.
            For i As Integer = mvarOwner.SmartPanelGroups.Count - 1 To 0 Step -1
                Dim o As SmartPanelViewer = mvarOwner.SmartPanelGroups(i)
                cs.OnComponentChanging(mvarOwner, Nothing)
                mvarOwner.SmartPanelGroups.Remove(o)
                dh.DestroyComponent(o)
                cs.OnComponentChanged(mvarOwner, Nothing, Nothing, Nothing)
            Next
        End If

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        Dim ss As ISelectionService = CType(GetService(GetType(ISelectionService)), ISelectionService)
        Dim cs As IComponentChangeService = CType(GetService(GetType(IComponentChangeService)), IComponentChangeService)

        RemoveHandler ss.SelectionChanged, AddressOf OnSelectionChanged
        RemoveHandler cs.ComponentRemoving, AddressOf OnComponentRemoving

        MyBase.Dispose(disposing)

    End Sub

#End Region
#Region "Encapsulated Components"

    ''' <summary>
    ''' Exposing the viewers here makes the designer treat them as part of the grouper, for example
    ''' when the grouper is copied.
    ''' </summary>
    Public Overrides ReadOnly Property AssociatedComponents() As System.Collections.ICollection

        Get
            Return mvarOwner.SmartPanelGroups
        End Get

    End Property

#End Region
#Region "Verbs"

    Public Overrides ReadOnly Property Verbs() As System.ComponentModel.Design.DesignerVerbCollection

        Get
            ' A new collection is built on every read, and its one verb calls OnAddTab.
            Dim col As New DesignerVerbCollection

            col.Add(New DesignerVerb("&Add Panel Viewer", AddressOf OnAddTab))

            Return col
        End Get

    End Property

    Private Sub OnAddTab(ByVal sender As Object, ByVal e As EventArgs)

        Dim dh As IDesignerHost = CType(GetService(GetType(IDesignerHost)), IDesignerHost)
        Dim cs As IComponentChangeService = CType(GetService(GetType(IComponentChangeService)), IComponentChangeService)

        ' The transaction makes creating the viewer and adding it to the list one undoable step.
        ' CreateComponent sites the new viewer in the host, which gives it a designer and a name.
        Dim t As DesignerTransaction = dh.CreateTransaction("Add Button")
        Dim j As SmartPanelViewer = CType(dh.CreateComponent(GetType(SmartPanelViewer)), SmartPanelViewer)

        cs.OnComponentChanging(mvarOwner, Nothing)
        mvarOwner.SmartPanelGroups.Add(j)
        cs.OnComponentChanged(mvarOwner, Nothing, Nothing, Nothing)

        t.Commit()

    End Sub

#End Region
#Region "Mouse Properties"

    ''' <summary>
    ''' Takes a screen point, as the WndProc cases supply it, and converts it to the grouper's
    ''' client coordinates before testing it against each viewer's Bounds. True means the point lies
    ''' on a viewer.
    ''' </summary>
    Protected Overrides Function GetHitTest(ByVal point As Point) As Boolean

        point = mvarOwner.PointToClient(point)

        For Each a As SmartPanelViewer In mvarOwner.SmartPanelGroups
            Dim rc As Rectangle = a.Bounds

            If rc.Contains(point) Then
                Return True
            End If
        Next

        Return False

    End Function

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        Dim coords As Integer
        Dim mousepoint As Point

        Select Case m.Msg
            Case 512  'WM_MOUSEMOVE
                ' The low 32 bits of LParam hold the client point, with X in the low word and Y in
                ' the high word, both signed. Shifting left then right by 16 sign-extends the low
                ' word, so an LParam of 0x0014FFFB gives X = -5 and Y = 20.
                coords = CInt((m.LParam.ToInt64() << 32) >> 32)
                mousepoint = New Point((coords << 16) >> 16, coords >> 16)
                Dim oScreenPoint As Point = mvarOwner.PointToScreen(mousepoint)
                If GetHitTest(oScreenPoint) Then
                    ' When a viewer is hit, the message goes to the grouper as a mouse move and is
                    ' not passed to the base designer; WParam equal to 1 means only the left
                    ' button is held.
                    If m.WParam.ToInt32() = 1 Then
                        mvarOwner.DoMouseMove(New MouseEventArgs(MouseButtons.Left, 1, mousepoint.X, mousepoint.Y, 0))
                    Else
                        mvarOwner.DoMouseMove(New MouseEventArgs(MouseButtons.None, 1, mousepoint.X, mousepoint.Y, 0))
                    End If
                Else
                    MyBase.WndProc(m)
                End If
            Case 513  'WM_LBUTTONDOWN
                coords = CInt((m.LParam.ToInt64() << 32) >> 32)
                mousepoint = New Point((coords << 16) >> 16, coords >> 16)
                Dim oScreenPoint As Point = mvarOwner.PointToScreen(mousepoint)
                If GetHitTest(oScreenPoint) Then
                    ' Only the left-button bit of WParam is tested, so other buttons or keys held
                    ' at the same time do not change the result.
                    If (m.WParam.ToInt32() And 1) = 1 Then
                        mvarOwner.DoMouseDown(New MouseEventArgs(MouseButtons.Left, 1, mousepoint.X, mousepoint.Y, 0))
                    Else
                        mvarOwner.DoMouseDown(New MouseEventArgs(MouseButtons.None, 1, mousepoint.X, mousepoint.Y, 0))
                    End If
                Else
                    MyBase.WndProc(m)
                End If
            Case Else
                MyBase.WndProc(m)
        End Select

    End Sub

#End Region
End Class
End Namespace
