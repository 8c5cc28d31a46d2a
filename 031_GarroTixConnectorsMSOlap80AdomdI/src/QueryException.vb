''' <summary>
''' Describes an exception rule for query cells as five ExceptionStyle slots addressed by
''' ExceptionStyleType, plus a flag for excluding empty cells. The Max and Min properties are
''' shortcuts into slots 3 and 1, so they and the Style indexer read and change the same objects.
''' IsValidDocument accepts the rule only when both names are set and neither bound is marked null.
''' </summary>
<Serializable()> _
Public Class QueryException
    Inherits BaseObject
    <Serializable()> _
    Public Class ExceptionStyle
        Public Style As String = ""
        Public Value As Double = 0
        ''' <summary>
        ''' Kept apart from Value because a Double cannot be Nothing; a new slot is not null and
        ''' holds 0.
        ''' </summary>
        Public IsNull As Boolean = False
    End Class

    Public Enum ExceptionStyleType
        Unknown = 0
        MINIMUM = 1
        Between = 2
        MAXIMUM = 3
    End Enum

    Private emptyCells As Boolean

    Public Sub New()
        exceptionStyles = New System.Collections.Generic.List(Of ExceptionStyle)
        ' The loop runs for j = 0 to 4 and creates five slots, so each enum value 0 to 3 has one;
        ' slot 4 is not used by the members here.
        Dim j As Integer = 0
        Do
            exceptionStyles.Add(New ExceptionStyle())
            j += 1
        Loop While (j <= 4)

    End Sub

    Private exceptionStyles As System.Collections.Generic.List(Of ExceptionStyle)

    ''' <summary>
    ''' The named Max and Min properties and the Style indexer share these slot objects: max
    ''' reads slot 3 (MAXIMUM) and min reads slot 1 (MINIMUM).
    ''' </summary>
    Private ReadOnly Property max As ExceptionStyle
        Get
            Return Me.exceptionStyles(3)
        End Get
    End Property

    Private ReadOnly Property min As ExceptionStyle
        Get
            Return Me.exceptionStyles(1)
        End Get
    End Property

    ''' <summary>
    ''' The enum is cast to its number and used as the list index, e.g. Between reads slot 2; a
    ''' number outside 0 to 4 throws.
    ''' </summary>
    Default Public Property Style(ByVal type As ExceptionStyleType) As ExceptionStyle
        Get
            Return Me.exceptionStyles(CInt(type))
        End Get
        Set(ByVal Value As ExceptionStyle)
            Me.exceptionStyles(CInt(type)) = Value
        End Set
    End Property


    Public Property MaxStyle() As String
        Get
            Return Me.max.Style
        End Get
        Set(ByVal value As String)
            Me.max.Style = value
        End Set
    End Property

    Public Property MinStyle() As String
        Get
            Return Me.min.Style
        End Get
        Set(ByVal value As String)
            Me.min.Style = value
        End Set
    End Property

    Public Property MaxValue() As Double
        Get
            Return Me.max.Value
        End Get
        Set(ByVal Value As Double)
            Me.max.Value = Value
        End Set
    End Property


    Public Property MinValue() As Double
        Get
            Return Me.min.Value
        End Get
        Set(ByVal Value As Double)
            Me.min.Value = Value
        End Set
    End Property


    Public Property IsMaxValueNull() As Boolean
        Get
            Return Me.max.IsNull
        End Get
        Set(ByVal Value As Boolean)
            Me.max.IsNull = Value
        End Set
    End Property


    Public Property IsMinValueNull() As Boolean
        Get
            Return Me.min.IsNull
        End Get
        Set(ByVal Value As Boolean)
            Me.min.IsNull = Value
        End Set
    End Property


    Public Property ExcludeEmptyCells() As Boolean
        Get
            Return Me.emptyCells
        End Get
        Set(ByVal Value As Boolean)
            Me.emptyCells = Value
        End Set
    End Property

    Public Overrides ReadOnly Property IsValidDocument As Boolean
        Get
            ' A rule whose bounds are both 0 still passes, as long as neither null flag is set.
            If ItemUniqueName = "" Then Return False
            If ItemName = "" Then Return False
            If IsMaxValueNull = True Then Return False
            If IsMinValueNull = True Then Return False
            Return True
        End Get
    End Property
End Class
