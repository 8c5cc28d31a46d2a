Option Explicit On 

Imports System.Windows.Forms.Design
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Drawing2D

Namespace Controls.ControlBase


    '''-----------------------------------------------------------------------------
    ''' Class:	SuperHeaderControlDesigner
    ''' 
    ''' <summary>
    ''' SuperHeaderControl designer
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    '''----------------------------------------------------------------------------- 
    Friend Class SuperHeaderControlDesigner
        Inherits ControlDesigner

#Region " Private Data members "

        Private mvarOwner As SuperHeaderControl

#End Region

#Region "Constructor and destructor"

        ''' <summary>
        ''' Both handlers hooked here are unhooked in Dispose, so the two places must stay paired.
        ''' </summary>
        Public Overrides Sub Initialize(ByVal component As System.ComponentModel.IComponent)

            MyBase.Initialize(component)

            Dim mvarSelService As ISelectionService
            Dim mvarCCService As IComponentChangeService

            mvarOwner = CType(component, SuperHeaderControl)

            mvarSelService = CType(GetService(GetType(ISelectionService)), ISelectionService)
            mvarCCService = CType(GetService(GetType(IComponentChangeService)), IComponentChangeService)

            AddHandler mvarSelService.SelectionChanged, AddressOf OnSelectionChanged
            AddHandler mvarCCService.ComponentRemoving, AddressOf OnComponentRemoving

        End Sub

        Private Sub OnSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)

            mvarOwner.OnSelectionChanged(e)

        End Sub

        Private Sub OnComponentRemoving(ByVal sender As Object, ByVal e As ComponentEventArgs)

            Dim mvarChangeService As IComponentChangeService
            Dim mvarDesignerHost As IDesignerHost
            Dim mvarIndex As Integer
            Dim mvarSuperHeader As SuperHeader

            mvarChangeService = CType(GetService(GetType(IComponentChangeService)), IComponentChangeService)
            mvarDesignerHost = CType(GetService(GetType(IDesignerHost)), IDesignerHost)

            ' A single header being deleted is dropped from the owner's collection inside change
            ' notifications, so undo and serialization see the change.
            If TypeOf e.Component Is SuperHeader Then

                mvarSuperHeader = CType(e.Component, SuperHeader)

                If mvarOwner.SuperHeaders.Contains(mvarSuperHeader) Then

                    mvarChangeService.OnComponentChanging(mvarOwner, Nothing)
                    mvarOwner.SuperHeaders.Remove(mvarSuperHeader)
                    mvarChangeService.OnComponentChanged(mvarOwner, Nothing, Nothing, Nothing)

                    Return

                End If

            End If

            ' Deleting the owner destroys every header with it. The loop runs backwards because
            ' Remove shifts the indexes of the later items.
            If e.Component Is mvarOwner Then

                For mvarIndex = mvarOwner.SuperHeaders.Count - 1 To 0 Step -1

                    mvarSuperHeader = mvarOwner.SuperHeaders(mvarIndex)

                    mvarChangeService.OnComponentChanging(mvarOwner, Nothing)
                    mvarOwner.SuperHeaders.Remove(mvarSuperHeader)
                    ' DestroyComponent raises ComponentRemoving again for this header. It has
                    ' already left the collection, so the Contains check above fails and nothing
                    ' is removed twice.
                    mvarDesignerHost.DestroyComponent(mvarSuperHeader)
                    mvarChangeService.OnComponentChanged(mvarOwner, Nothing, Nothing, Nothing)

                Next

            End If

        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)

            Dim mvarSelService As ISelectionService
            Dim mvarCCService As IComponentChangeService

            mvarSelService = CType(GetService(GetType(ISelectionService)), ISelectionService)
            mvarCCService = CType(GetService(GetType(IComponentChangeService)), IComponentChangeService)

            RemoveHandler mvarSelService.SelectionChanged, AddressOf OnSelectionChanged
            RemoveHandler mvarCCService.ComponentRemoving, AddressOf OnComponentRemoving

            MyBase.Dispose(disposing)

        End Sub

#End Region

#Region " Public properties "

        ''' <summary>
        ''' Returning the headers makes the designer treat them as part of the owner, for example
        ''' when copying it.
        ''' </summary>
        Public Overrides ReadOnly Property AssociatedComponents() As System.Collections.ICollection
            Get

                Return mvarOwner.SuperHeaders

            End Get
        End Property


#End Region

#Region "Designer verbs"

        Public Overrides ReadOnly Property Verbs() As DesignerVerbCollection
            Get

                Dim mvarVerbs As DesignerVerbCollection

                mvarVerbs = New DesignerVerbCollection

                mvarVerbs.Add(New DesignerVerb("&Add SuperHeader", AddressOf Me.OnAddTab))

                Return mvarVerbs

            End Get

        End Property

        Private Sub OnAddTab(ByVal sender As Object, ByVal e As EventArgs)

            Dim mvarDesignerHost As IDesignerHost
            Dim mvarChangeService As IComponentChangeService
            Dim mvarSuperHeader As SuperHeader
            Dim mvarTransaction As DesignerTransaction

            mvarDesignerHost = CType(GetService(GetType(IDesignerHost)), IDesignerHost)
            mvarChangeService = CType(GetService(GetType(IComponentChangeService)), IComponentChangeService)

            ' The transaction makes component creation and the collection change one undo step,
            ' shown under this name.
            mvarTransaction = mvarDesignerHost.CreateTransaction("Add Button")

            ' The header is created through the host so it joins the container and is serialized
            ' with the form.
            mvarSuperHeader = CType(mvarDesignerHost.CreateComponent(GetType(SuperHeader)), SuperHeader)

            mvarChangeService.OnComponentChanging(mvarOwner, Nothing)
            mvarOwner.SuperHeaders.Add(mvarSuperHeader)
            mvarChangeService.OnComponentChanged(mvarOwner, Nothing, Nothing, Nothing)

            mvarTransaction.Commit()

        End Sub

#End Region

#Region " Implementation"

        ''' <summary>
        ''' The designer passes screen coordinates, so the point is converted to owner client
        ''' coordinates before testing DrawBounds. True sends the mouse input to the control instead
        ''' of the designer's own selection handling.
        ''' </summary>
        Protected Overrides Function GetHitTest(ByVal point As Point) As Boolean
            ' Figure out if the point is over a header. If it is, return 
            ' true, otherwise, return false.

            Dim mvarSuperHeader As SuperHeader

            point = mvarOwner.PointToClient(point)

            For Each mvarSuperHeader In mvarOwner.SuperHeaders
                If mvarSuperHeader.DrawBounds.Contains(point) Then
                    Return True
                End If
            Next

            Return False

        End Function

        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

            Select Case m.Msg

                Case &H200 ' WM_MOUSEMOVE
                    ' If WM_MOUSEMOVE is received when the mouse is over the headers
                    ' then don't pass it on as usual but generate the 
                    ' corresponding MouseEventArgs for it and pass it to the SuperHeaderControl.
                    ' Then process it in SuperHeaderControl.DoMouseMove replicating the same 
                    ' functionality in the runtime.

                    ' If this is not done then Designer will still work correctly and
                    ' we will get the same functionality as a control at runtime but the
                    ' problem will be a flicker occurs as the mouse moves on the 
                    ' headers since the Designer intercepts the WM_MOUSEMOVE and 
                    ' repaints the control as part of the normal processing.

                    Dim mvarNum As Integer
                    Dim mvarLocation As Drawing.Point
                    Dim mvarPoint As Drawing.Point

                    mvarNum = CInt((m.LParam.ToInt64() << 32) >> 32)
                    ' The low word of LParam is X and the high word is Y, in client coordinates.
                    ' For example, 1310768 (&H140030) gives X 48 and Y 20.
                    mvarLocation = New Drawing.Point((mvarNum << 16) >> 16, mvarNum >> 16)
                    ' This is converted back to screen coordinates only because GetHitTest expects
                    ' them.
                    mvarPoint = mvarOwner.PointToScreen(mvarLocation)

                    If GetHitTest(mvarPoint) Then
                        ' Swallow the WM_MOUSEMOVE and handle it ourselves using the 
                        ' correct View.

                        If m.WParam.ToInt32() = 1 Then
                            ' Mouse button down is something in WParam.
                            mvarOwner.DoMouseMove(New MouseEventArgs(MouseButtons.Left, 1, mvarLocation.X, mvarLocation.Y, 0))
                        Else
                            ' Only a WParam of exactly 1 maps to the left button. Any other
                            ' key-state combination is sent as MouseButtons.None.
                            mvarOwner.DoMouseMove(New MouseEventArgs(MouseButtons.None, 1, mvarLocation.X, mvarLocation.Y, 0))
                        End If

                    Else
                        ' Away from the headers the base designer keeps its normal selection and
                        ' drag behaviour.
                        MyBase.WndProc(m)
                    End If

                Case &H201 ' WM_LBUTTONDOWN
                    ' If WM_LBUTTONDOWN is received when the mouse is over a header,
                    ' generate the corresponding MouseEventArgs for it and pass it to 
                    ' the SuperHeaderControl.
                    Dim mvarNum As Integer
                    Dim mvarLocation As Drawing.Point
                    Dim mvarPoint As Drawing.Point

                    mvarNum = CInt((m.LParam.ToInt64() << 32) >> 32)
                    ' The decoding is the same as for WM_MOUSEMOVE above.
                    mvarLocation = New Drawing.Point((mvarNum << 16) >> 16, mvarNum >> 16)
                    mvarPoint = mvarOwner.PointToScreen(mvarLocation)

                    If GetHitTest(mvarPoint) Then
                        ' Swallow the WM_LBUTTONDOWN and handle it ourselves using the 
                        ' correct View.

                        If (m.WParam.ToInt32() And 1) = 1 Then
                            ' Mouse button down is something in WParam.
                            mvarOwner.DoMouseDown(New MouseEventArgs(MouseButtons.Left, 1, mvarLocation.X, mvarLocation.Y, 0))
                        Else
                            mvarOwner.DoMouseDown(New MouseEventArgs(MouseButtons.None, 1, mvarLocation.X, mvarLocation.Y, 0))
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
