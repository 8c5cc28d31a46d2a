' Wraps a Windows Forms ToolTip and gives it fixed starting delays of 1000 ms before showing, 2000
' ms between reshows and 3000 ms on screen. The delays and colors are exposed as properties that
' pass straight through to the ToolTip. Every parameterized constructor first runs the
' parameterless one, then sets the title, balloon style, colors where given, and the target
' control. Text is attached to a control only when ToolTipText is set while Control is assigned.
' The instance owns the ToolTip and releases it on Dispose.
Imports System.Windows.Forms
Imports System.Drawing
Public Class Tooltips1
    Implements IDisposable
#Region " Local variable(s) to hold property value(s) "
    Private mvarToolTipControl As ToolTip   'local copy
    Private mvarControl As Control          'local copy
    Private mvarToolTipText As String = ""  'local copy
#End Region

#Region " Property Procedures "

    ''' <summary>
    ''' Every other constructor starts from the delays set here; Control starts as Nothing, so
    ''' ToolTipText only stores text until a control is assigned.
    ''' </summary>
    Public Sub New()
        'Create Default Values for tooltip
        mvarToolTipControl = New ToolTip
        mvarToolTipControl.InitialDelay = 1000
        mvarToolTipControl.ReshowDelay = 2000
        mvarToolTipControl.AutoPopDelay = 3000
        mvarToolTipControl.IsBalloon = False
        mvarControl = Nothing
    End Sub

    Public Sub New(ByVal ParentHandle As Control, ByVal Text As String, _
                    ByVal BaloonStyle As Boolean)
        ' MyClass.New runs this class's parameterless constructor first, so the ToolTip exists and
        ' has its default delays before the values below are applied.
        MyClass.New()
        ' The Text argument becomes the ToolTipTitle, the heading of the popup; the body text for
        ' the control comes only from ToolTipText.
        mvarToolTipControl.ToolTipTitle = Text
        mvarToolTipControl.IsBalloon = BaloonStyle
        mvarControl = ParentHandle
    End Sub

    Public Sub New(ByVal ParentHandle As Control, ByVal Text As String, _
                    ByVal BaloonStyle As Boolean, ByVal MaxWidth As Integer)
        MyClass.New()
        mvarToolTipControl.ToolTipTitle = Text
        mvarToolTipControl.IsBalloon = BaloonStyle
        mvarControl = ParentHandle
    End Sub

    Public Sub New(ByVal ParentHandle As Control, ByVal Text As String, _
            ByVal BaloonStyle As Boolean, ByVal MaxWidth As Integer, _
                        ByVal UsingVbCrLf As Boolean)
        MyClass.New()
        mvarToolTipControl.IsBalloon = BaloonStyle
        'Setup the Tooltip object with values to alter default values.
        mvarToolTipControl.ToolTipTitle = Text
        mvarControl = ParentHandle
    End Sub

    Public Sub New(ByVal ParentHandle As Control, ByVal Text As String, _
        ByVal BaloonStyle As Boolean, ByVal MaxWidth As Integer, _
        ByVal UsingVbCrLf As Boolean, ByVal TooltipBackColor As Color, _
        ByVal TooltipTextColor As Color)
        MyClass.New()
        'Setup the Tooltip object with values to alter default values.
        mvarToolTipControl.ToolTipTitle = Text
        ' These colors go straight onto the ToolTip, the same members that TextColor and BackColor
        ' read and write later.
        mvarToolTipControl.BackColor = TooltipBackColor
        mvarToolTipControl.ForeColor = TooltipTextColor
        mvarToolTipControl.IsBalloon = BaloonStyle
        mvarControl = ParentHandle
    End Sub

    Public Property AutomaticDelay() As Integer
        Get
            AutomaticDelay = mvarToolTipControl.AutomaticDelay
        End Get
        Set(ByVal Value As Integer)
            ' Each setter writes only when the value differs. Setting AutomaticDelay on a ToolTip
            ' also recalculates the other three delays: 500 gives InitialDelay 500, AutoPopDelay
            ' 5000 and ReshowDelay 100, overriding the constructor defaults.
            If mvarToolTipControl.AutomaticDelay <> Value Then
                mvarToolTipControl.AutomaticDelay = Value
            End If
        End Set
    End Property

    Public Property InitialDelay() As Integer
        Get
            InitialDelay = mvarToolTipControl.InitialDelay
        End Get
        Set(ByVal Value As Integer)
            If mvarToolTipControl.InitialDelay <> Value Then
                mvarToolTipControl.InitialDelay = Value
            End If
        End Set
    End Property

    Public Property ReshowDelay() As Integer
        Get
            ReshowDelay = mvarToolTipControl.ReshowDelay
        End Get
        Set(ByVal Value As Integer)
            If mvarToolTipControl.ReshowDelay <> Value Then
                mvarToolTipControl.ReshowDelay = Value
            End If
        End Set
    End Property

    Public Property AutoPopDelay() As Integer
        Get
            AutoPopDelay = mvarToolTipControl.AutoPopDelay
        End Get
        Set(ByVal Value As Integer)
            If mvarToolTipControl.AutoPopDelay <> Value Then
                mvarToolTipControl.AutoPopDelay = Value
            End If
        End Set
    End Property

    Public ReadOnly Property ToolTipControl() As ToolTip
        Get
            ' Returns the wrapped ToolTip itself, so changes made through it affect this instance.
            ToolTipControl = mvarToolTipControl
        End Get
    End Property

    Public Property ToolTipText() As String
        Get
            ToolTipText = mvarToolTipText
        End Get
        Set(ByVal Value As String)
            ' The text is stored, and then it is pushed to the control on every set, even when it
            ' is unchanged. Active is switched off and back on around SetToolTip.
            If Not mvarToolTipText.Equals(Value) Then
                mvarToolTipText = Value
            End If
            If Not Control Is Nothing Then
                ToolTipControl.Active = False
                ToolTipControl.SetToolTip(Control, mvarToolTipText)
                ToolTipControl.Active = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stores the text without calling SetToolTip, so nothing changes on screen from this call
    ''' alone.
    ''' </summary>
    Public Sub SetToolTiptext(ByVal MyText As String)
        If Not mvarToolTipText.Equals(MyText) Then
            mvarToolTipText = MyText
        End If
    End Sub

    Public Property TextColor() As Color
        Get
            TextColor = ToolTipControl.ForeColor
        End Get
        Set(ByVal Value As Color)
            If Not ToolTipControl.ForeColor.Equals(Value) Then
                ToolTipControl.ForeColor = Value
            End If
        End Set
    End Property

    Public Property BackColor() As Color
        Get
            BackColor = ToolTipControl.BackColor
        End Get
        Set(ByVal Value As Color)
            If Not ToolTipControl.BackColor.Equals(Value) Then
                ToolTipControl.BackColor = Value
            End If
        End Set
    End Property


    ''' <summary>
    ''' Assigning a control does not register any text; that happens in the ToolTipText setter. A
    ''' previously assigned control keeps whatever tooltip it was already given.
    ''' </summary>
    Public Property Control() As System.Windows.Forms.Control
        Get
            Control = mvarControl
        End Get
        Set(ByVal Value As Control)
            mvarControl = Value
        End Set
    End Property

#End Region

#Region " IDisposable Implementation "

    ' IDisposable
    Private disposedValue As Boolean = False ' To detect redundant calls

    ''' <summary>
    ''' Only the disposing path releases the ToolTip. After that, any member that reaches
    ''' mvarToolTipControl meets Nothing. The flag is set on every call, so a second Dispose does
    ''' nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If mvarToolTipControl IsNot Nothing Then
                    mvarToolTipControl.Dispose()
                    mvarToolTipControl = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Cleanup has already run through Dispose(True), so the runtime is told not to finalize
        ' this instance.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#End Region

End Class
