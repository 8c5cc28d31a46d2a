' Wraps a header panel for query settings, exposing display switches backed by inherited fields
' and a caption read from and written to SHTitle. ShowHeaders calls Recalculate only when its
' value differs, while ShowMenu and ShowToolTip just store the flag.
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Controls.MSOlap80.AdomdControlBase
Public Class QuerySettingSource
    Inherits BaseHeaderPanel

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    Public Overridable Property ShowHeaders() As Boolean
        Get
            Return mvarShowHeaders
        End Get
        Set(ByVal vNewValue As Boolean)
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
    ''' With no access modifier this property defaults to Public, but unlike its siblings it cannot
    ''' be overridden.
    ''' </summary>
    Property Caption() As String
        Get
            Return SHTitle.Text
        End Get
        Set(ByVal Value As String)
            SHTitle.Text = Value
        End Set
    End Property
End Class
End Namespace
