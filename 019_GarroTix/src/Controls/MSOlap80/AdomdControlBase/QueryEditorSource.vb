' Builds a titled rich-text MDX query editor, exposing its query text, caption and display
' switches as overridable properties. The constructor runs the designer setup first, then two icon
' hooks that are empty here for subclasses to fill.
Imports System.Windows.Forms
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Namespace Controls.MSOlap80.AdomdControlBase
Public Class QueryEditorSource
    Inherits BaseHeaderRichTextBox
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        PrepareHeaderIcons()
        PrepareIcons()

    End Sub
    Protected Overridable Sub PrepareHeaderIcons()
    End Sub
    Protected Overridable Sub PrepareIcons()
    End Sub
    Protected Overridable Sub PreparePopupMenu()
    End Sub

    Public Overridable Property ShowHeaders() As Boolean
        Get
            Return mvarShowHeaders
        End Get
        Set(ByVal vNewValue As Boolean)
            ' Setting the same value is ignored, so Recalculate runs only when the flag actually
            ' flips.
            If mvarShowHeaders <> vNewValue Then
                mvarShowHeaders = vNewValue
                Recalculate()
            End If
        End Set
    End Property
    Public Overridable Property ShowMenu() As Boolean
        Get
            Return mvarShowMenu
        End Get
        Set(ByVal vNewValue As Boolean)
            mvarShowMenu = vNewValue
        End Set
    End Property
    Public Overridable Property ShowToolTip() As Boolean
        Get
            Return mvarShowTooltip
        End Get
        Set(ByVal vNewValue As Boolean)
            mvarShowTooltip = vNewValue
        End Set
    End Property


    ''' <summary>
    ''' There is no separate field: the caption is whatever the SHTitle control's Text holds.
    ''' </summary>
    Public Overridable Property Caption() As String
        Get
            Return Me.SHTitle.Text
        End Get
        Set(ByVal Value As String)
            Me.SHTitle.Text = Value
        End Set
    End Property

    Public Overridable Property MdxCommand() As String
        Get
            Return Me.MdxQueryEditor.Text
        End Get
        Set(ByVal Value As String)
            ' Clearing first makes the assignment always a change from empty text, even when Value
            ' equals what the editor already shows.
            Me.MdxQueryEditor.Text = ""
            Me.MdxQueryEditor.Text = Value
        End Set
    End Property

End Class
End Namespace
