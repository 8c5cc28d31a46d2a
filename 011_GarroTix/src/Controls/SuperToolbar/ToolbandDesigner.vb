' Supplies design-time behaviour for ToolBand by listening to the designer's selection and
' component-removal services. It keeps the band's Buttons collection consistent when a button or
' the band itself is deleted. It also offers an Add Button verb that creates a sited ToolButton
' inside a designer transaction. Every collection change is bracketed by OnComponentChanging and
' OnComponentChanged so the designer records it for undo and serialization. Mouse moves over
' button rectangles are forwarded to the band, and the handlers attached in Initialize are
' detached in Dispose.
Imports System.Design
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design

Namespace Controls.SuperToolbar
    Friend Class ToolbandDesigner
        Inherits ControlDesigner
        Public Overloads Overrides Sub Initialize(ByVal component As IComponent)
            MyBase.Initialize(component)
            ' Initialize must run first, because every other member dereferences MyControl.
            MyControl = CType(component, ToolBand)
            Dim sel_serv As ISelectionService = CType(GetService(GetType(ISelectionService)), ISelectionService)
            Dim comp_serv As IComponentChangeService = CType(GetService(GetType(IComponentChangeService)), IComponentChangeService)
            AddHandler sel_serv.SelectionChanged, AddressOf OnSelectionChanged

            ' Watch for components being deleted.
            AddHandler comp_serv.ComponentRemoving, AddressOf OnComponentRemoving
        End Sub


        ' Pass SelectionChanged events to the toolband.
        Private Sub OnSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
            MyControl.OnSelectionChanged(e)
        End Sub

        ' Handle component removal.
        Private Sub OnComponentRemoving(ByVal sender As Object, ByVal e As ComponentEventArgs)
            Dim comp_serv As IComponentChangeService = CType(GetService(GetType(IComponentChangeService)), IComponentChangeService)
            Dim designer_host As IDesignerHost = CType(GetService(GetType(IDesignerHost)), IDesignerHost)
            ' See if the component is one of our buttons.
            If TypeOf (e.Component) Is ToolButton Then
                Dim btn As ToolButton = CType(e.Component, ToolButton)
                ' Only buttons in this band's collection are removed here; buttons belonging to
                ' other bands pass through untouched.
                If MyControl.Buttons.Contains(btn) Then
                    comp_serv.OnComponentChanging(MyControl, Nothing)
                    MyControl.Buttons.Remove(btn)
                    comp_serv.OnComponentChanged(MyControl, Nothing, Nothing, Nothing)
                End If
            ElseIf e.Component Is MyControl Then
                ' We're being deleted. Destroy our associated buttons.
                For i As Integer = MyControl.Buttons.Count - 1 To 0 Step -1
                    Dim btn As ToolButton = MyControl.Buttons(i)
                    comp_serv.OnComponentChanging(MyControl, Nothing)
                    MyControl.Buttons.Remove(btn)
                    designer_host.DestroyComponent(btn)
                    comp_serv.OnComponentChanged(MyControl, Nothing, Nothing, Nothing)
                Next
            End If
        End Sub


        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Dim s_serv As ISelectionService = CType(GetService(GetType(ISelectionService)), ISelectionService)
            Dim c_serv As IComponentChangeService = CType(GetService(GetType(IComponentChangeService)), IComponentChangeService)
            ' Removes the same handlers that Initialize added, so the services stop calling into
            ' this designer.
            RemoveHandler s_serv.SelectionChanged, AddressOf OnSelectionChanged
            RemoveHandler c_serv.ComponentRemoving, AddressOf OnComponentRemoving
            MyBase.Dispose(disposing)
        End Sub

        Public Overloads Overrides ReadOnly Property AssociatedComponents() As ICollection
            Get
                ' Exposing the buttons as associated components lets designer operations on the
                ' band, such as copy, include them.
                Return MyControl.Buttons
            End Get
        End Property

        Public Overloads Overrides ReadOnly Property Verbs() As DesignerVerbCollection
            Get
                Dim verbs_collection As New DesignerVerbCollection()
                verbs_collection.Add(New DesignerVerb("&Add Button", New EventHandler(AddressOf OnAddButton)))
                Return verbs_collection
            End Get
        End Property

        Private Sub OnAddButton(ByVal sender As Object, ByVal e As EventArgs)
            Dim designer_host As IDesignerHost = CType(GetService(GetType(IDesignerHost)), IDesignerHost)
            Dim comp_serv As IComponentChangeService = CType(GetService(GetType(IComponentChangeService)), IComponentChangeService)
            ' The transaction makes the creation and the collection add a single undo unit, and
            ' CreateComponent sites the button in the container so it is serialized.
            Dim transaction As DesignerTransaction = designer_host.CreateTransaction("Add Button")

            Dim btn As ToolButton = CType(designer_host.CreateComponent(GetType(ToolButton)), ToolButton)
            comp_serv.OnComponentChanging(MyControl, Nothing)
            MyControl.Buttons.Add(btn)
            comp_serv.OnComponentChanged(MyControl, Nothing, Nothing, Nothing)
            transaction.Commit()
        End Sub

        Protected Overrides Function GetHitTest(ByVal point As System.Drawing.Point) As Boolean
            ' The designer passes a screen point; returning True hands the mouse to the control
            ' itself for any point over a button.
            point = MyControl.PointToClient(point)
            For Each btn As ToolButton In MyControl.Buttons
                Dim r As Rectangle = btn.Bounds
                If r.Contains(point) Then Return True
            Next btn
            Return False
        End Function

        Protected Overrides Sub WndProc(ByRef m As Message)
            Select Case m.Msg
                Case &H200     'WM_MOUSEMOVE
                    Dim lParam As IntPtr = m.LParam
                    Dim i As Integer = lParam.ToInt32
                    ' The low word is x and the high word is y. For x 10 and y 20, lParam is
                    ' 1310730, so 1310730 Mod 65536 = 10 and 1310730 \ 65536 = 20.
                    Dim p As New Point(i Mod 65536, i \ 65536)
                    ' Converted to screen coordinates only because GetHitTest expects them and
                    ' converts back.
                    Dim screenPoint As Point = MyControl.PointToScreen(p)
                    If GetHitTest(screenPoint) Then
                        Dim wParam As IntPtr = m.WParam
                        ' Only a wParam of exactly 1 (left button, no other key flags) counts as a
                        ' left drag; any other flag combination reports no button, and a handled
                        ' move is not passed to the base designer.
                        If wParam.ToInt32 = &H1 Then
                            MyControl.DoMouseMove(New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0))
                        Else
                            MyControl.DoMouseMove(New MouseEventArgs(MouseButtons.None, 1, p.X, p.Y, 0))
                        End If
                    Else
                        MyBase.WndProc(m)
                    End If
                Case Else
                    MyBase.WndProc(m)
            End Select
        End Sub


        Private MyControl As ToolBand
    End Class
End Namespace
