' A scrollable control that keeps a SuperTree reference and paints itself, double-buffered.
Imports System.ComponentModel

Public Class SuperTreeContainer
    Inherits ScrollableControl

#Region " Members "
    Private mvarPopupTree As SuperTree
#End Region

#Region " Properties "
    ''' <summary>
    ''' Hidden from the property grid, and setting it only stores the reference.
    ''' </summary>
    <Browsable(False)> Public Property SuperTree() As SuperTree
        Get
            Return mvarPopupTree
        End Get
        Set(ByVal value As SuperTree)
            mvarPopupTree = value
        End Set
    End Property
#End Region

#Region " Constructor "
    Sub New()
        ' These three styles send all painting through the control's own code into a buffer.
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        InitializeComponent()
    End Sub
#End Region

End Class
