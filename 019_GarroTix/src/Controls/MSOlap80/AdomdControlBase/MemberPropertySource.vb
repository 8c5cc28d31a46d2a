' Backs a member-property list view built on BaseHeaderListView, with header, menu and tooltip
' flags and a caption. Reading ShowToolTip pulls the flag from the hosting main form when there is
' one. In that case the form's setting overwrites any value set here.
Imports GarroTix.Controls.ControlBase

Namespace Controls.MSOlap80.AdomdControlBase
Partial Public Class MemberPropertySource
    Inherits BaseHeaderListView

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    Public Overridable Property ShowHeaders() As Boolean
        Get
            Return MyBase.mvarShowHeaders
        End Get
        Set(ByVal Value As Boolean)
            If MyBase.mvarShowHeaders <> Value Then
                MyBase.mvarShowHeaders = Value
                ' Calls the base implementation directly, so no override of Recalculate in this
                ' class or a derived one runs.
                MyBase.Recalculate()
            End If
        End Set
    End Property

    Public Overridable Property ShowMenu() As Boolean
        Get
            Return MyBase.mvarShowMenu
        End Get
        Set(ByVal Value As Boolean)
            MyBase.mvarShowMenu = Value
        End Set
    End Property


    Public Overridable Property ShowToolTip() As Boolean
        Get
            If Not Me.TopLevelControl Is Nothing Then
                ' Only a form whose immediate base type is MainFormBase matches; a form derived
                ' further down does not, and then the last stored value is returned.
                If Me.TopLevelControl.GetType().BaseType Is GetType(GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase) Then
                    MyBase.mvarShowTooltip = DirectCast(Me.TopLevelControl, GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase).ShowToolTip
                End If
            End If
            Return MyBase.mvarShowTooltip
        End Get
        Set(ByVal Value As Boolean)
            MyBase.mvarShowTooltip = Value
        End Set
    End Property
    Public Property Caption() As String
        Get
            Return Me.SHTitle.Text
        End Get
        Set(ByVal Value As String)
            Me.SHTitle.Text = Value
        End Set
    End Property

    Public Overridable Sub PreparePopupMenu()

    End Sub
    Public Overridable Sub InitialiseControlState()

    End Sub

End Class
End Namespace
