' Shows a list of items in a popup that draws its own one-pixel border, and closes once an item is
' picked by click or Enter, leaving that item's text in SelectedItem. A caller can set
' SelectedItem before showing the form so the matching item is preselected and scrolled into view
' on load. Two event-argument classes carry the popup form, and for cancelling also a cursor
' location and a Cancel flag that handlers can set.
Option Strict Off
Option Explicit On 
Imports System.ComponentModel

Namespace Dialogs.MSOlap80.InteropAdomd
    Public Class DialogPopup

        Public Sub New()
            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

        End Sub

#Region " Draw Border "
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)
            Dim rect As New Rectangle(Me.ClientRectangle.Location, Me.ClientRectangle.Size)
            ' DrawRectangle covers Width+1 by Height+1 pixels, so shrinking by one keeps the right
            ' and bottom edges visible; a 100x50 client area gives a 99x49 rect drawn over columns
            ' 0 to 99.
            rect.Width -= 1
            rect.Height -= 1
            e.Graphics.DrawRectangle(System.Drawing.SystemPens.ControlDark, rect)
        End Sub
#End Region

        ''' <summary>
        ''' Starts empty, so on load no item matches unless one has empty text.
        ''' </summary>
        Private m_selectedItem As String = ""

#Region " Select Item "
        Private Sub OnselectItem()
            ' Clicking empty space selects nothing, so the form stays open and SelectedItem keeps
            ' its earlier value.
            If (ListViewControl.SelectedItems.Count > 0) Then
                SelectedItem = ListViewControl.Items(ListViewControl.SelectedIndices(0)).Text
                Close()
            End If
        End Sub
#End Region

#Region " SelectedItem "
        Public Property SelectedItem() As String
            Get
                Return m_selectedItem
            End Get
            Set(ByVal Value As String)
                m_selectedItem = Value
            End Set
        End Property
#End Region

#Region " ListView Control Events "
        Private Sub OnListViewControl(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.Click
            OnselectItem()
        End Sub
        Private Sub OnListViewControlKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListViewControl.KeyDown
            If e.KeyCode = Keys.Enter Then OnselectItem()
        End Sub
#End Region

#Region " Form Load "
        Private Sub OnFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' Only the first item whose text equals SelectedItem exactly, case included, is
            ' selected; with no match nothing is selected.
            For Each anItem As ListViewItem In ListViewControl.Items
                If anItem.Text.Equals(SelectedItem) Then
                    anItem.Selected = True
                    anItem.EnsureVisible()
                    Exit For
                End If
            Next
        End Sub

#End Region

    End Class

    Public Class PopupClosedEventArgs
        Inherits EventArgs

        Private m_popup As Form = Nothing
        Public ReadOnly Property Popup() As Form
            Get
                Return m_popup
            End Get
        End Property
        Public Sub New(ByVal popup As Form)
            m_popup = popup
        End Sub
    End Class

    Public Class PopupCancelEventArgs
        Inherits EventArgs

        Private m_cancel As Boolean = False
        Private m_popup As Form = Nothing
        Private location As Point
        Public Sub New(ByVal popup As Form, ByVal location As Point)
            m_popup = popup
            Me.location = location
            ' Cancel starts False, so the action proceeds unless a handler sets it.
            m_cancel = False
        End Sub
        Public ReadOnly Property Popup() As Form
            Get
                Return m_popup
            End Get
        End Property
        Public ReadOnly Property CursorLocation() As Point
            Get
                Return location
            End Get
        End Property
        Public Property Cancel() As Boolean
            Get
                Return m_cancel
            End Get
            Set(ByVal Value As Boolean)
                m_cancel = Value
            End Set
        End Property
    End Class
End Namespace
