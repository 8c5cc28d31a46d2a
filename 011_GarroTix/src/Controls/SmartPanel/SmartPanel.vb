' Defines a double-buffered panel that belongs to a SmartPanelViewer, and the design-time designer
' that manages a viewer's panels. The designer keeps the viewer's SmartPanels list in step with
' the design surface. It adds panels through a verb inside a designer transaction, drops a panel
' from the list when that panel is deleted, and destroys every listed panel when the viewer itself
' is deleted. Each list change is wrapped in component-change notifications so the designer host
' records it. The designer also forwards mouse moves and left-button presses that land on a panel
' to the viewer, so the viewer reacts to the mouse while being designed; handlers hooked in
' Initialize are unhooked in Dispose.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design

Namespace Controls.SmartPanel

Public Class SmartPanel : Inherits System.Windows.Forms.Panel

    Protected mvarSmartPanelViewer As SmartPanelViewer
    Protected mvarPanelPercent As Decimal
    Private mvarLag As Integer
    Public Event LagChanged As LagChangedHandler

    ''' <summary>
    ''' All painting goes through the control's own paint handling, double-buffered to avoid
    ''' flicker; the viewer link starts empty and lag at zero, while the percentage keeps the
    ''' Decimal default of zero.
    ''' </summary>
    Public Sub New()
        Me.SetStyle(Windows.Forms.ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(Windows.Forms.ControlStyles.UserPaint, True)
        Me.SetStyle(Windows.Forms.ControlStyles.OptimizedDoubleBuffer, True)
        Me.BackColor = Color.FromArgb(193, 219, 255)
        mvarSmartPanelViewer = Nothing
        mvarLag = 0
    End Sub

    Public Sub New(ByVal MySmartPanelViewer As SmartPanelViewer)
        ' Chains to the parameterless constructor so the styles and colour are applied before the
        ' viewer link is set.
        Me.New()
        mvarSmartPanelViewer = MySmartPanelViewer
    End Sub

    <System.ComponentModel.Browsable(False)> _
    Public Property SmartPanelViewer() As SmartPanelViewer
        Get
            Return mvarSmartPanelViewer
        End Get
        Set(ByVal Value As SmartPanelViewer)
            mvarSmartPanelViewer = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property PanelPercent() As Decimal
        Get
            Return mvarPanelPercent
        End Get
        Set(ByVal Value As Decimal)
            mvarPanelPercent = Value
            ' Every assignment raises LagChanged with the new percentage, even when the value is
            ' unchanged; setting Lag below raises nothing.
            RaiseEvent LagChanged(mvarPanelPercent)
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property Lag() As Integer
        Get
            Return mvarLag
        End Get
        Set(ByVal value As Integer)
            mvarLag = value
        End Set
    End Property

End Class

Friend Class SmartPanelDesigner : Inherits ControlDesigner

    Private mvarOwner As SmartPanelViewer

    Public Overrides Sub Initialize(ByVal component As System.ComponentModel.IComponent)
        MyBase.Initialize(component)

        ' The designed component is stored as the owning SmartPanelViewer, and every other member
        ' reads its SmartPanels list, so this designer works only on a viewer.
        mvarOwner = component

        Dim selSvc As ISelectionService = GetService(GetType(ISelectionService))
        Dim origSvc As IComponentChangeService = GetService(GetType(IComponentChangeService))

        AddHandler selSvc.SelectionChanged, AddressOf OnSelectionChanged
        AddHandler origSvc.ComponentRemoving, AddressOf OnComponentRemoving
    End Sub

    Private Sub OnSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        mvarOwner.OnSelectionChanged(e)
    End Sub

    Private Sub OnComponentRemoving(ByVal sender As Object, ByVal e As System.ComponentModel.Design.ComponentEventArgs)
        Dim origSvc As IComponentChangeService = GetService(GetType(IComponentChangeService))
        Dim designer As IDesignerHost = GetService(GetType(IDesignerHost))

        ' A deleted panel that is in the viewer's list is taken out between changing and changed
        ' notifications, and the method ends; a panel not in the list falls through to the owner
        ' check.
        If TypeOf e.Component Is SmartPanel Then
            Dim panel As SmartPanel = e.Component
            If mvarOwner.SmartPanels.Contains(panel) Then
                origSvc.OnComponentChanging(mvarOwner, Nothing)
                mvarOwner.SmartPanels.Remove(panel)
                origSvc.OnComponentChanged(mvarOwner, Nothing, Nothing, Nothing)
                Exit Sub
            End If
        End If

        If e.Component Is mvarOwner Then
            Dim iX As Integer
            ' When the viewer itself is deleted, its panels are removed and destroyed from the
            ' last index down, so a removal never shifts an item still to be visited; each removal
            ' gets its own changing/changed pair.
            For iX = mvarOwner.SmartPanels.Count - 1 To 0 Step -1
                Dim panel As SmartPanel = mvarOwner.SmartPanels(iX)
                origSvc.OnComponentChanging(mvarOwner, Nothing)
                mvarOwner.SmartPanels.Remove(panel)
                designer.DestroyComponent(panel)
                origSvc.OnComponentChanged(mvarOwner, Nothing, Nothing, Nothing)
            Next
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Dim selSvc As ISelectionService = GetService(GetType(ISelectionService))
        Dim origSvc As IComponentChangeService = GetService(GetType(IComponentChangeService))

        RemoveHandler selSvc.SelectionChanged, AddressOf OnSelectionChanged
        RemoveHandler origSvc.ComponentRemoving, AddressOf OnComponentRemoving

        MyBase.Dispose(disposing)
    End Sub

    Public Overrides ReadOnly Property AssociatedComponents() As System.Collections.ICollection
        Get
            ' Ties the viewer's panels to it, so designer operations on the viewer, such as
            ' copying, carry its panels along.
            Return mvarOwner.SmartPanels
        End Get
    End Property

    Public Overrides ReadOnly Property Verbs() As DesignerVerbCollection
        Get
            ' A new collection is built on each read, offering one verb that runs OnAddTab.
            Dim verbCollection As New DesignerVerbCollection()
            verbCollection.Add(New DesignerVerb("&Add Panel", AddressOf OnAddTab))
            Return verbCollection
        End Get
    End Property

    Private Sub OnAddTab(ByVal sender As Object, ByVal e As EventArgs)
        Dim designer As IDesignerHost = GetService(GetType(IDesignerHost))
        Dim origSvc As IComponentChangeService = GetService(GetType(IComponentChangeService))

        Dim dt As DesignerTransaction = designer.CreateTransaction("Add Button")

        ' The host creates and sites the new panel inside the transaction; it is then appended to
        ' the viewer's list with change notifications before the commit.
        Dim panel As SmartPanel = designer.CreateComponent(GetType(SmartPanel))

        origSvc.OnComponentChanging(mvarOwner, Nothing)
        mvarOwner.SmartPanels.Add(panel)
        origSvc.OnComponentChanged(mvarOwner, Nothing, Nothing, Nothing)
        dt.Commit()
    End Sub

    ''' <summary>
    ''' Receives a screen point and converts it into each panel's client coordinates; returning True
    ''' makes the designer hand the mouse to the control instead of treating it as a design drag.
    ''' </summary>
    Protected Overrides Function GetHitTest(ByVal point As Point) As Boolean
        For Each panel As SmartPanel In mvarOwner.SmartPanels
            If panel.ClientRectangle.Contains(panel.PointToClient(point)) Then Return True
        Next
        Return False
    End Function

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' 512 is WM_MOUSEMOVE and 513 is WM_LBUTTONDOWN; a hit on a panel goes to the viewer's own
        ' handlers, while any other message or a miss goes to the base designer.
        Select Case m.Msg
            Case 512
                ' Keeps the low 32 bits of lParam so CInt cannot overflow on 64-bit. The low word
                ' is x and the high word y: for &H140032, x = (&H140032 << 16) >> 16 = 50 and y =
                ' 20; the arithmetic shifts sign-extend, so a low word of &HFFFF gives x = -1.
                Dim lParam As Integer = CInt((m.LParam.ToInt64() << 32) >> 32)
                Dim ptClient As New Point((lParam << 16) >> 16, lParam >> 16)
                ' The point is taken as viewer client coordinates and turned into screen
                ' coordinates for GetHitTest.
                Dim ptScreen As Point = mvarOwner.PointToScreen(ptClient)
                If GetHitTest(ptScreen) Then
                    ' Left is reported only when wParam is exactly 1, so holding Shift, Ctrl or
                    ' another button while moving reports None; the button-down case below tests
                    ' just the lowest bit.
                    If m.WParam.ToInt32() = 1 Then
                        mvarOwner.DoMouseMove(New MouseEventArgs(MouseButtons.Left, 1, ptClient.X, ptClient.Y, 0))
                    Else
                        mvarOwner.DoMouseMove(New MouseEventArgs(MouseButtons.None, 1, ptClient.X, ptClient.Y, 0))
                    End If
                Else
                    MyBase.WndProc(m)
                End If
            Case 513
                Dim lParam As Integer = CInt((m.LParam.ToInt64() << 32) >> 32)
                Dim ptClient As New Point((lParam << 16) >> 16, lParam >> 16)
                Dim ptScreen As Point = mvarOwner.PointToScreen(ptClient)
                If GetHitTest(ptScreen) Then
                    If (m.WParam.ToInt32() And 1) = 1 Then
                        mvarOwner.DoMouseDown(New MouseEventArgs(MouseButtons.Left, 1, ptClient.X, ptClient.Y, 0))
                    Else
                        mvarOwner.DoMouseDown(New MouseEventArgs(MouseButtons.None, 1, ptClient.X, ptClient.Y, 0))
                    End If
                Else
                    MyBase.WndProc(m)
                End If
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

End Class

End Namespace
