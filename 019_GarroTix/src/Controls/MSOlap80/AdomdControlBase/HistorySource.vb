' Backs a history list control whose header, menu and tooltip flags are kept in base-class fields
' and whose caption is the SHTitle text. Changing ShowHeaders calls the overridden Recalculate.
' That override lays out through the base class and then widens the first list column to fill the
' list view.
Imports System.Runtime.InteropServices
Imports GarroTix.Common
Namespace Controls.MSOlap80.AdomdControlBase

    Partial Public Class HistorySource

        Public Sub New()
            MyBase.New()

            InitializeComponent()
            PrepareIcons()

        End Sub

        Public Overridable Property ShowHeaders() As Boolean
            Get
                Return MyBase.mvarShowHeaders
            End Get
            Set(ByVal Value As Boolean)
                If MyBase.mvarShowHeaders <> Value Then
                    MyBase.mvarShowHeaders = Value
                    Me.Recalculate()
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
                Return MyBase.mvarShowTooltip
            End Get
            Set(ByVal Value As Boolean)
                MyBase.mvarShowTooltip = Value
            End Set
        End Property


        Public Overridable Property Caption() As String
            Get
                Return Me.SHTitle.Text
            End Get
            Set(ByVal Value As String)
                Me.SHTitle.Text = Value
            End Set
        End Property

        Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
            ' The argument is ignored and the stored header flag is passed instead, so every
            ' caller gets the current ShowHeaders setting whatever it passes.
            MyBase.Recalculate(Me.mvarShowHeaders)

            ' This is skipped when the list view is missing or has no columns; for a
            ' 300-pixel-wide list, column 0 becomes 300 wide.
            If Not Me.ListViewControl Is Nothing AndAlso Me.ListViewControl.Columns.Count > 0 Then
                Me.ListViewControl.Columns(0).Width = Me.ListViewControl.Width
            End If
        End Sub

        Protected Overridable Sub PrepareIcons()
        End Sub
        Protected Overridable Sub PreparePopupMenu()

        End Sub
        Protected Overridable Sub InitialiseControlState()
        End Sub

    End Class
End Namespace
