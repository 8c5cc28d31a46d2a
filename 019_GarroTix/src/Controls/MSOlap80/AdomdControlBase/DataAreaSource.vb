' A header-and-list-view control whose caption is the text of the SHTitle header item. Its
' Recalculate override lays out the headers using the stored ShowHeaders flag, then stretches the
' first list column to the list's width. ShowHeaders triggers that layout on change, and
' ShowToolTip takes the hosting form's setting when the form derives directly from MainFormBase.
Option Explicit On
Option Strict On
Option Infer On

Imports GarroTix.Forms.MSOlap80.AdomdControlBase

Namespace Controls.MSOlap80.AdomdControlBase

    Public Class DataAreaSource
        Inherits BaseHeaderListView

        Public Sub New()
            MyBase.New()
            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call

        End Sub

#Region " EXPORTED members Interface "

#Region " Properties "
        Public Overridable Property ShowHeaders() As Boolean
            Get
                Return mvarShowHeaders
            End Get
            Set(ByVal Value As Boolean)
                If mvarShowHeaders = Value Then Exit Property
                mvarShowHeaders = Value
                Recalculate(True)
            End Set
        End Property


        Public Overridable Property ShowMenu() As Boolean
            Get
                Return mvarShowMenu
            End Get
            Set(ByVal Value As Boolean)
                mvarShowMenu = Value
            End Set
        End Property

        Public Overridable Property ShowToolTip() As Boolean
            Get
                If Not Me.TopLevelControl Is Nothing Then
                    If Me.TopLevelControl.GetType.BaseType Is GetType(MainFormBase) Then
                        mvarShowTooltip = CType(Me.TopLevelControl, MainFormBase).ShowToolTip
                    End If
                End If
                Return mvarShowTooltip
            End Get
            Set(ByVal Value As Boolean)
                mvarShowTooltip = Value
            End Set
        End Property

        ''' <summary>
        ''' No backing field; the value lives in SHTitle.Text.
        ''' </summary>
        Public Overridable Property Caption() As String
            Get
                Return SHTitle.Text
            End Get
            Set(ByVal Value As String)
                SHTitle.Text = Value
            End Set
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' The argument is ignored and the base always receives mvarShowHeaders, so
        ''' Recalculate(False) still shows headers when the field is True. Afterwards column 0 is
        ''' set to the list's width, e.g. a 300-pixel list gives a 300-pixel column; this is skipped
        ''' when there is no list or no column.
        ''' </summary>
        Protected Overloads Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
            ' re-show the headers
            MyBase.Recalculate(mvarShowHeaders)

            ' Formating headers
            If Not ListViewControl Is Nothing Then
                If ListViewControl.Columns.Count > 0 Then ListViewControl.Columns(0).Width = ListViewControl.Width
            End If

        End Sub

        ''' <summary>
        ''' Both this and InitialiseControlState are empty and overridable, so calling them on this
        ''' class does nothing.
        ''' </summary>
        Public Overridable Sub PreparePopupMenu()

        End Sub
        Public Overridable Sub InitialiseControlState()


        End Sub

#End Region

#End Region

    End Class

End Namespace
