' Exposes header, menu and tooltip switches on a tab control, each backed by a field inherited
' from BaseHeaderTab. Only a change to ShowHeaders triggers Recalculate.
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Controls.MSOlap80.AdomdControlBase
Public Class QueryDesignPropertySource
    Inherits BaseHeaderTab
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub
    Public Overridable Property ShowHeaders() As Boolean
        Get
            Return mvarShowHeaders
        End Get
        Set(ByVal vNewValue As Boolean)
            ' Assigning the current value is ignored, so Recalculate runs only on a real change.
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
            ' The flag is only stored; nothing here redraws or rebuilds anything.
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
End Class
End Namespace
