' Adds design-time behavior to SuperTabControl. Initialize subscribes to selection and
' component-removal notifications; selection changes are forwarded to the control, and removals
' keep SuperTabPages in step with what the designer deletes. An Add Tab verb creates pages inside
' a designer transaction. GetHitTest and WndProc pass mouse moves and left clicks over tabs to the
' control, so tabs work on the design surface. Dispose removes the handlers Initialize added, so
' the two must stay paired.
Imports System.Drawing.Design
Imports System.ComponentModel.Design
Imports System.ComponentModel

Namespace Controls.ControlBase
Class SuperTabControlDesigner
    Inherits System.Windows.Forms.Design.ControlDesigner

    Private mvarOwner As SuperTabControl

#Region "Overridable Methods"

    Public Overrides Sub Initialize(ByVal component As System.ComponentModel.IComponent)
        Dim SelectionService As ISelectionService
        Dim ChangeService As IComponentChangeService
        MyBase.Initialize(component)

        ' The component must be a SuperTabControl, since the implicit conversion throws for
        ' anything else, and every later member relies on mvarOwner.
        mvarOwner = component

        SelectionService = GetService(GetType(ISelectionService))
        ChangeService = GetService(GetType(IComponentChangeService))

        AddHandler SelectionService.SelectionChanged, AddressOf OnSelectionChanged
        AddHandler ChangeService.ComponentRemoving, AddressOf OnComponentRemoving

    End Sub

    Private Sub OnSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        mvarOwner.OnSelectionChanged(e)
    End Sub

    Private Sub OnComponentRemoving(ByVal sender As Object, ByVal e As ComponentEventArgs)
        Dim mvarChangeService As IComponentChangeService = GetService(GetType(IComponentChangeService))
        Dim mvarHostService As IDesignerHost = GetService(GetType(IDesignerHost))

        If TypeOf (e.Component) Is SuperTabPage Then
            Dim aPage As SuperTabPage = e.Component

            ' The deleted page is removed between OnComponentChanging and OnComponentChanged, so
            ' the designer records the change to the control's collection.
            If mvarOwner.SuperTabPages.Contains(aPage) Then
                mvarChangeService.OnComponentChanging(mvarOwner, Nothing)
                mvarOwner.SuperTabPages.Remove(aPage)
                mvarChangeService.OnComponentChanged(mvarOwner, Nothing, Nothing, Nothing)
            End If

        ElseIf e.Component Is mvarOwner Then
            Dim i As Integer
            ' The loop walks backwards because each Remove shifts later pages down; with three
            ' pages it visits 2, 1, 0, each time taking the last page left, and DestroyComponent
            ' then removes that page from the designer host.
            For i = mvarOwner.SuperTabPages.Count - 1 To 0 Step -1
                Dim aPage As SuperTabPage = mvarOwner.SuperTabPages(i)
                mvarChangeService.OnComponentChanging(mvarOwner, Nothing)
                mvarOwner.SuperTabPages.Remove(aPage)
                mvarHostService.DestroyComponent(aPage)
                mvarChangeService.OnComponentChanged(mvarOwner, Nothing, Nothing, Nothing)
            Next
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Dim SelectionService As ISelectionService
        Dim ChangeService As IComponentChangeService

        SelectionService = GetService(GetType(ISelectionService))
        ChangeService = GetService(GetType(IComponentChangeService))

        RemoveHandler SelectionService.SelectionChanged, AddressOf OnSelectionChanged
        RemoveHandler ChangeService.ComponentRemoving, AddressOf OnComponentRemoving
        MyBase.Dispose(disposing)
    End Sub


    Public Overrides ReadOnly Property AssociatedComponents() As System.Collections.ICollection
        Get
            Return mvarOwner.SuperTabPages
        End Get
    End Property

    Public Overrides ReadOnly Property Verbs() As System.ComponentModel.Design.DesignerVerbCollection
        Get
            Dim myList As DesignerVerbCollection

            myList = New DesignerVerbCollection

            myList.Add(New DesignerVerb("&Add Tab", New EventHandler(AddressOf OnAddTab)))

            Return myList
        End Get
    End Property


    Private Sub OnAddTab(ByVal sender As Object, ByVal e As EventArgs)
        Dim aPageContainer As IDesignerHost
        Dim ChangeService As IComponentChangeService
        Dim aPage As SuperTabPage
        Dim aTransaction As DesignerTransaction

        aPageContainer = GetService(GetType(IDesignerHost))
        ChangeService = GetService(GetType(IComponentChangeService))
        ' The page creation and the collection change share one transaction, so the designer
        ' treats them as one undoable step once Commit runs.
        aTransaction = aPageContainer.CreateTransaction("Add Button")

        aPage = aPageContainer.CreateComponent(GetType(SuperTabPage))

        ChangeService.OnComponentChanging(mvarOwner, Nothing)
        mvarOwner.SuperTabPages.Add(aPage)
        ChangeService.OnComponentChanged(mvarOwner, Nothing, Nothing, Nothing)
        aTransaction.Commit()
    End Sub

    ''' <summary>
    ''' The point arrives in screen coordinates and is converted to client coordinates before each
    ''' page's DrawBounds is tested; True means the point is over a tab.
    ''' </summary>
    Protected Overrides Function GetHitTest(ByVal point As System.Drawing.Point) As Boolean
        Dim aTab As SuperTabPage
        Dim myRect As Rectangle

        point = mvarOwner.PointToClient(point)

        For Each aTab In mvarOwner.SuperTabPages
            myRect = aTab.DrawBounds()
            If myRect.Contains(point) Then Return True
        Next

        Return False
    End Function

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Dim pt As Integer
        Dim xyPoint As Point
        Dim pScreen As Point

        Const WM_MOUSEMOVE As Integer = &H200
        Const WM_LBUTTONDOWN As Integer = &H201

        Select Case m.Msg
            Case WM_MOUSEMOVE
                ' Shifting left then right by 32 keeps the low 32 bits of lParam with their sign,
                ' so the conversion to Integer cannot overflow.
                pt = CInt((m.LParam.ToInt64() << 32) >> 32)
                ' lParam packs x in the low 16 bits and y in the high 16 bits, each signed. For
                ' example, x=30 and y=5 give 5*65536+30 = 327710.
                xyPoint = New Point((pt << 16) >> 16, pt >> 16)
                ' Negative values survive the unpacking: x=-2 and y=5 give pt = 393214, which
                ' yields -2 and 5; the point is then made a screen point because GetHitTest
                ' expects one.
                pScreen = mvarOwner.PointToScreen(xyPoint)
                If GetHitTest(pScreen) Then 'handle by ourselves
                    ' The move is reported as the left button only when wParam is exactly 1,
                    ' MK_LBUTTON alone; if Shift, Ctrl or another button is also held, it is
                    ' passed as None.
                    If m.WParam.ToInt32 = 1 Then
                        mvarOwner.DoMouseMove(New MouseEventArgs(MouseButtons.Left, 1, xyPoint.X, xyPoint.Y, 0))
                    Else
                        mvarOwner.DoMouseMove(New MouseEventArgs(MouseButtons.None, 1, xyPoint.X, xyPoint.Y, 0))
                    End If
                Else
                    ' Points outside every tab keep the standard designer handling.
                    MyBase.WndProc(m)
                End If
            Case WM_LBUTTONDOWN
                pt = CInt((m.LParam.ToInt64() << 32) >> 32)
                xyPoint = New Point((pt << 16) >> 16, pt >> 16)
                pScreen = mvarOwner.PointToScreen(xyPoint)
                If GetHitTest(pScreen) Then
                    ' Here only the MK_LBUTTON bit is tested, so other held keys do not change the
                    ' button reported.
                    If (m.WParam.ToInt32 And 1) = 1 Then
                        mvarOwner.DoMouseDown(New MouseEventArgs(MouseButtons.Left, 1, xyPoint.X, xyPoint.Y, 0))
                    Else
                        mvarOwner.DoMouseDown(New MouseEventArgs(MouseButtons.None, 1, xyPoint.X, xyPoint.Y, 0))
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
