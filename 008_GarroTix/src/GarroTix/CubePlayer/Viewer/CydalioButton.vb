' Swaps a borderless flat button's Image to match three flags: hover, pressed and Checked. Every
' image setter, the Checked setter and each mouse override updates a flag or an image and then
' calls ShowStateImage. ShowStateImage picks the picture from the current flags, so the shown
' image always follows the latest state change.
Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' A flat button that shows img_back normally, img_on while the mouse is over it and img_click
''' while it is pressed (or while it is Checked). An image left as Nothing keeps the button's own
''' Image.
''' </summary>
Public Class CydalioButton
    Inherits System.Windows.Forms.Button

    Private mvarImgBack As Image
    Private mvarImgOn As Image
    Private mvarImgClick As Image
    Private mvarChecked As Boolean
    Private mvarHover As Boolean
    Private mvarPressed As Boolean

    ''' <summary>
    ''' A flat style with no border leaves only the image and the text visible.
    ''' </summary>
    Public Sub New()
        Me.FlatStyle = FlatStyle.Flat
        Me.FlatAppearance.BorderSize = 0
    End Sub

    Public Property Checked() As Boolean
        Get
            Return mvarChecked
        End Get
        Set(ByVal value As Boolean)
            mvarChecked = value
            ShowStateImage()
        End Set
    End Property

    Public Property ImageMargin As Padding
    Public Property TextMargin As Padding

    Public Property img_back() As Image
        Get
            Return mvarImgBack
        End Get
        Set(ByVal value As Image)
            mvarImgBack = value
            ShowStateImage()
        End Set
    End Property

    Public Property img_on() As Image
        Get
            Return mvarImgOn
        End Get
        Set(ByVal value As Image)
            mvarImgOn = value
            ShowStateImage()
        End Set
    End Property

    Public Property img_click() As Image
        Get
            Return mvarImgClick
        End Get
        Set(ByVal value As Image)
            mvarImgClick = value
            ShowStateImage()
        End Set
    End Property

    Private Sub ShowStateImage()
        Dim stateImage As Image = mvarImgBack
        If mvarHover AndAlso mvarImgOn IsNot Nothing Then stateImage = mvarImgOn
        ' The pressed-or-checked image wins over the hover image. Hovering over a Checked button
        ' with all three images set shows img_click; with img_click left as Nothing it shows
        ' img_on.
        If (mvarPressed OrElse mvarChecked) AndAlso mvarImgClick IsNot Nothing Then stateImage = mvarImgClick
        ' When the chosen image is Nothing, the previous Image stays. So with img_back left as
        ' Nothing, leaving the button after a hover keeps img_on showing.
        If stateImage IsNot Nothing Then Me.Image = stateImage
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        mvarHover = True
        ShowStateImage()
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        mvarHover = False
        ' Leaving also ends the pressed state, so the click image stays only while Checked is
        ' True.
        mvarPressed = False
        ShowStateImage()
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        mvarPressed = True
        ShowStateImage()
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        mvarPressed = False
        ShowStateImage()
        MyBase.OnMouseUp(e)
    End Sub

End Class

End Namespace
