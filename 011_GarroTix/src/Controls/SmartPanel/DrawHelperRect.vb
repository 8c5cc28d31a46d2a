' Holds the position, size, name and far edges of a rectangle as plain values. Each property reads
' and writes its own backing field with no checks. X2 and Y2 are stored on their own and are never
' computed from X + W or Y + H, so whoever sets the position or size must also set them if they
' are to agree. The Category and Description attributes group every member under Layout in a
' property grid.
Imports System.ComponentModel
Namespace Controls.SmartPanel
  Public Class DrawHelperRect
    ' Declare variables for private member variables and reference properties for X,Y, and Size.
    Private P_X As Integer = 0
    Private P_Y As Integer = 0
    Private P_H As Integer = 0
    Private P_W As Integer = 0
    Private P_Name As String = ""
    Private P_X2 As Integer = 0
    Private P_Y2 As Integer = 0
    ''' <summary>
    ''' The constructor does nothing; all starting state comes from the field initializers above.
    ''' </summary>
    <Category("Layout"), Description("The constructor of the controlinfo class.")> _
    Public Sub New()

    End Sub
    <Category("Layout"), Description("The left location of the fake control.")> _
    Public Property X() As Integer
      Get
        Return (Me.P_X)
      End Get
      Set(ByVal Value As Integer)
        Me.P_X = Value
      End Set
    End Property
    <Category("Layout"), Description("The top location of the fake control.")> _
    Public Property Y() As Integer
      Get
        Return (Me.P_Y)
      End Get
      Set(ByVal Value As Integer)
        Me.P_Y = Value
      End Set
    End Property
    <Category("Layout"), Description("The height of the fake control.")> _
    Public Property H() As Integer
      Get
        Return (Me.P_H)
      End Get
      Set(ByVal Value As Integer)
        Me.P_H = Value
      End Set
    End Property
    <Category("Layout"), Description("The width of the fake control.")> _
    Public Property W() As Integer
      Get
        Return (Me.P_W)
      End Get
      Set(ByVal Value As Integer)
        Me.P_W = Value
      End Set
    End Property
    <Category("Layout"), Description("The name of the fake control.")> _
    Public Property Name() As String
      Get
        Return (Me.P_Name)
      End Get
      Set(ByVal Value As String)
        Me.P_Name = Value
      End Set
    End Property
    ''' <summary>
    ''' Setting X or W does not touch this value: with X = 10 and W = 5, X2 stays 0 until it is set
    ''' to 15.
    ''' </summary>
    <Category("Layout"), Description("The left + width of the fake control.")> _
    Public Property X2() As Integer
      Get
        Return (Me.P_X2)
      End Get
      Set(ByVal Value As Integer)
        Me.P_X2 = Value
      End Set
    End Property
    ''' <summary>
    ''' Like X2, this is independent storage, and changing Y or H leaves it unchanged.
    ''' </summary>
    <Category("Layout"), Description("The top + height of the fake control.")> _
    Public Property Y2() As Integer
      Get
        Return (Me.P_Y2)
      End Get
      Set(ByVal Value As Integer)
        Me.P_Y2 = Value
      End Set
    End Property
  End Class
End Namespace
