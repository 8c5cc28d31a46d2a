' Stores ten colors for a gradient scheme, in pairs for the inside top and bottom, the fill top
' and bottom, and the border; it does no drawing itself. Either constructor sets all ten, the
' parameterless one to Color.Empty, and each color is then read and written through a plain
' property. Dispose resets every color to Color.Empty and marks the object disposed, but the
' properties keep working afterwards because nothing checks the disposed flag.
Namespace Controls.ControlBase
Public Class SuperGradientColors
    Implements IDisposable
#Region "Constructors"
    ''' <summary>
    ''' Every color starts as Color.Empty, so IsEmpty is True for each until a value is set.
    ''' </summary>
    Sub New()
        mvarInsideTop1 = Color.Empty
        mvarInsideTop2 = Color.Empty
        mvarInsideBottom1 = Color.Empty
        mvarInsideBottom2 = Color.Empty
        mvarFillTop1 = Color.Empty
        mvarFillTop2 = Color.Empty
        mvarFillBottom1 = Color.Empty
        mvarFillBottom2 = Color.Empty
        mvarBorder1 = Color.Empty
        mvarBorder2 = Color.Empty
    End Sub
    ''' <summary>
    ''' The arguments follow the field order: inside top pair, inside bottom pair, fill top pair,
    ''' fill bottom pair, border pair.
    ''' </summary>
    Sub New(ByVal MyInsideTop1 As Color, ByVal MyInsideTop2 As Color, ByVal MyInsideBottom1 As Color, ByVal MyInsideBottom2 As Color, _
            ByVal MyFillTop1 As Color, ByVal MyFillTop2 As Color, ByVal MyFillBottom1 As Color, ByVal MyFillBottom2 As Color, _
            ByVal MyBorder1 As Color, ByVal MyBorder2 As Color)
        mvarInsideTop1 = MyInsideTop1
        mvarInsideTop2 = MyInsideTop2
        mvarInsideBottom1 = MyInsideBottom1
        mvarInsideBottom2 = MyInsideBottom2
        mvarFillTop1 = MyFillTop1
        mvarFillTop2 = MyFillTop2
        mvarFillBottom1 = MyFillBottom1
        mvarFillBottom2 = MyFillBottom2
        mvarBorder1 = MyBorder1
        mvarBorder2 = MyBorder2
    End Sub


#End Region

#Region "Private Data Members"
    ''' <summary>
    ''' Color is an immutable value type, so changing a Color obtained from a property never changes
    ''' the stored one.
    ''' </summary>
    Private mvarInsideTop1 As Color
    Private mvarInsideTop2 As Color
    Private mvarInsideBottom1 As Color
    Private mvarInsideBottom2 As Color
    Private mvarFillTop1 As Color
    Private mvarFillTop2 As Color
    Private mvarFillBottom1 As Color
    Private mvarFillBottom2 As Color
    Private mvarBorder1 As Color
    Private mvarBorder2 As Color
#End Region

#Region " Properties "
    ''' <summary>
    ''' The setters accept any color, including Color.Empty, with no validation or change
    ''' notification.
    ''' </summary>
    Property InsideTop1() As Color
        Get
            Return mvarInsideTop1
        End Get
        Set(ByVal Value As Color)
            mvarInsideTop1 = Value
        End Set
    End Property


    Property InsideTop2() As Color
        Get
            Return mvarInsideTop2
        End Get
        Set(ByVal Value As Color)
            mvarInsideTop2 = Value
        End Set
    End Property

    Property InsideBottom1() As Color
        Get
            Return mvarInsideBottom1
        End Get
        Set(ByVal Value As Color)
            mvarInsideBottom1 = Value
        End Set
    End Property

    Property InsideBottom2() As Color
        Get
            Return mvarInsideBottom2
        End Get
        Set(ByVal Value As Color)
            mvarInsideBottom2 = Value
        End Set
    End Property

    Property FillTop1() As Color
        Get
            Return mvarFillTop1
        End Get
        Set(ByVal Value As Color)
            mvarFillTop1 = Value
        End Set
    End Property

    Property FillTop2() As Color
        Get
            Return mvarFillTop2
        End Get
        Set(ByVal Value As Color)
            mvarFillTop2 = Value
        End Set
    End Property

    Property FillBottom1() As Color
        Get
            Return mvarFillBottom1
        End Get
        Set(ByVal Value As Color)
            mvarFillBottom1 = Value
        End Set
    End Property

    Property FillBottom2() As Color
        Get
            Return mvarFillBottom2
        End Get
        Set(ByVal Value As Color)
            mvarFillBottom2 = Value
        End Set
    End Property

    Property Border1() As Color
        Get
            Return mvarBorder1
        End Get
        Set(ByVal Value As Color)
            mvarBorder1 = Value
        End Set
    End Property

    Property Border2() As Color
        Get
            Return mvarBorder2
        End Get
        Set(ByVal Value As Color)
            mvarBorder2 = Value
        End Set
    End Property

#End Region

#Region " IDisposable Support"
    ''' <summary>
    ''' The first Dispose call sets this to True, so later calls skip the reset.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The colors are reset only on the first call and only when disposing is True; a
        ' Dispose(False) call still marks the object disposed, so a later Dispose() leaves the
        ' colors as they were.
        If Not Me.disposedValue Then
            If disposing Then
                Try
                    mvarInsideTop1 = Color.Empty
                    mvarInsideTop2 = Color.Empty
                    mvarInsideBottom1 = Color.Empty
                    mvarInsideBottom2 = Color.Empty

                    mvarFillTop1 = Color.Empty
                    mvarFillTop2 = Color.Empty
                    mvarFillBottom1 = Color.Empty
                    mvarFillBottom2 = Color.Empty

                    mvarBorder1 = Color.Empty
                    mvarBorder2 = Color.Empty

                Catch Ex As Exception
                End Try
            End If
        End If
        Me.disposedValue = True
    End Sub

#End Region

#Region " IDisposable Support"
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' This tells the runtime not to run a finalizer for this object, because the disposing
        ' path has already run.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
End Namespace
