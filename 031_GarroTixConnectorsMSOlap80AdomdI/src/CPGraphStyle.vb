' Holds the display options of one graph as separate fields exposed through IQueryGraphStyle,
' along with the CPGraph2DSetting passed in at construction. Each property reads and writes only
' its own private field, so no property affects another and the order of assignments does not
' matter. Callers fill the style through the setters and read it back through this class or
' through the interface. The color schema and the setting have no setter and are read through
' GetColorSchema and the CPGraph2DSetting property. Option Strict On requires exact types in every
' assignment in this file, with no implicit narrowing.
Option Explicit On
Option Strict On

''' <summary>
''' Plain holder of graph style values. The setters only store the value, never touch the linked
''' CPGraph2DSetting and never save, so persisting a style is up to the caller. Until set, Booleans
''' are False, Integers 0 and Strings Nothing.
''' </summary>
Public Class CPGraphStyle
    Implements IQueryGraphStyle

    ''' <summary>
    ''' The setting is only stored, and Nothing is accepted.
    ''' </summary>
    Public Sub New(ByVal graph2DSetting As CPGraph2DSetting)
        ' No check for Nothing is made, so a style built with Nothing returns Nothing from the
        ' CPGraph2DSetting property for its whole life.
        mvarCPGraph2DSetting = graph2DSetting
    End Sub

    ''' <summary>
    ''' Each field from here to mvarQueryStyleType_Graph backs exactly one property and is used
    ''' nowhere else in this class, so a read always returns the last value assigned through that
    ''' property.
    ''' </summary>
    Private mvarAxisXReversed As Boolean
    Private mvarAxisXVisible As Boolean
    Private mvarAxisYReversed As Boolean
    Private mvarAxisYVisible As Boolean
    Private mvarClusterOverlap As Integer
    Private mvarClusterWidth As Integer
    Private mvarDrawGradient As Boolean
    Private mvarDrawHatched As Boolean
    Private mvarGridLinesAxisX As Boolean
    Private mvarGridLinesAxisY As Boolean
    ''' <summary>
    ''' LastMeasure and SchemaName are stored with no trimming, validation or null check, and
    ''' whatever reference is assigned is returned unchanged.
    ''' </summary>
    Private mvarLastMeasure As String
    Private mvarOffset As Integer
    Private mvarQueryGraph2DType As Integer
    Private mvarSchemaName As String
    Private mvarShow3D As Boolean
    Private mvarShow3DDepth As Integer
    Private mvarShow3DElevation As Integer
    Private mvarShow3DRotation As Integer
    Private mvarShow3DShading As Integer
    Private mvarShowInverted As Boolean
    Private mvarShowLabels As Boolean
    Private mvarShowLabelsX As Boolean
    Private mvarShowLabelsY As Boolean
    Private mvarShowLegend As Boolean
    Private mvarShowOutline As Boolean
    Private mvarShowStacked As Boolean
    Private mvarQueryStyleType_Graph As String

    ''' <summary>
    ''' Neither field has a setter, so callers cannot replace either one through this class.
    ''' </summary>
    Private mvarColorSchema As QueryGraphColorSchema
    Private mvarCPGraph2DSetting As CPGraph2DSetting

#Region "IQueryGraphStyle"
    Public Property AxisXReversed() As Boolean Implements IQueryGraphStyle.AxisXReversed
        Get
            Return mvarAxisXReversed
        End Get
        Set(ByVal Value As Boolean)
            ' The reversed and visible flags are independent, so an axis can be hidden and still
            ' marked reversed, and changing one never alters the other.
            mvarAxisXReversed = Value
        End Set
    End Property

    Public Property AxisXVisible() As Boolean Implements IQueryGraphStyle.AxisXVisible
        Get
            Return mvarAxisXVisible
        End Get
        Set(ByVal Value As Boolean)
            mvarAxisXVisible = Value
        End Set
    End Property

    Public Property AxisYReversed() As Boolean Implements IQueryGraphStyle.AxisYReversed
        Get
            Return mvarAxisYReversed
        End Get
        Set(ByVal Value As Boolean)
            mvarAxisYReversed = Value
        End Set
    End Property

    Public Property AxisYVisible() As Boolean Implements IQueryGraphStyle.AxisYVisible
        Get
            Return mvarAxisYVisible
        End Get
        Set(ByVal Value As Boolean)
            mvarAxisYVisible = Value
        End Set
    End Property

    ''' <summary>
    ''' No range is enforced on ClusterOverlap, ClusterWidth, Offset or the 3D values, so any
    ''' Integer, negative ones included, is stored as given.
    ''' </summary>
    Public Property ClusterOverlap() As Integer Implements IQueryGraphStyle.ClusterOverlap
        Get
            Return mvarClusterOverlap
        End Get
        Set(ByVal Value As Integer)
            ' For example, assigning -20 and then reading ClusterOverlap returns -20. Any clamping
            ' is left to the code that reads the value.
            mvarClusterOverlap = Value
        End Set
    End Property

    Public Property ClusterWidth() As Integer Implements IQueryGraphStyle.ClusterWidth
        Get
            Return mvarClusterWidth
        End Get
        Set(ByVal Value As Integer)
            mvarClusterWidth = Value
        End Set
    End Property

    Public Property DrawGradient() As Boolean Implements IQueryGraphStyle.DrawGradient
        Get
            Return mvarDrawGradient
        End Get
        Set(ByVal Value As Boolean)
            ' DrawGradient and DrawHatched are not mutually exclusive here, so both can be True at
            ' once. Which one wins is decided by whatever consumes the style.
            mvarDrawGradient = Value
        End Set
    End Property

    Public Property DrawHatched() As Boolean Implements IQueryGraphStyle.DrawHatched
        Get
            Return mvarDrawHatched
        End Get
        Set(ByVal Value As Boolean)
            mvarDrawHatched = Value
        End Set
    End Property

    Public Property GridLinesAxisX() As Boolean Implements IQueryGraphStyle.GridLinesAxisX
        Get
            Return mvarGridLinesAxisX
        End Get
        Set(ByVal Value As Boolean)
            ' Grid line flags are separate from AxisXVisible and AxisYVisible, so grid lines can
            ' be on while the matching axis is off.
            mvarGridLinesAxisX = Value
        End Set
    End Property

    Public Property GridLinesAxisY() As Boolean Implements IQueryGraphStyle.GridLinesAxisY
        Get
            Return mvarGridLinesAxisY
        End Get
        Set(ByVal value As Boolean)
            mvarGridLinesAxisY = value
        End Set
    End Property

    Public Property LastMeasure() As String Implements IQueryGraphStyle.LastMeasure
        Get
            Return mvarLastMeasure
        End Get
        Set(ByVal Value As String)
            mvarLastMeasure = Value
        End Set
    End Property

    Public Property Offset() As Integer Implements IQueryGraphStyle.Offset
        Get
            Return mvarOffset
        End Get
        Set(ByVal Value As Integer)
            ' Offset is returned exactly as stored, with no sign or range adjustment.
            mvarOffset = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept as a plain Integer, so any value is accepted without a check against known graph types.
    ''' </summary>
    Public Property QueryGraph2DType() As Integer Implements IQueryGraphStyle.QueryGraph2DType
        Get
            Return mvarQueryGraph2DType
        End Get
        Set(ByVal Value As Integer)
            mvarQueryGraph2DType = Value
        End Set
    End Property

    Public Property SchemaName() As String Implements IQueryGraphStyle.SchemaName
        Get
            Return mvarSchemaName
        End Get
        Set(ByVal Value As String)
            mvarSchemaName = Value
        End Set
    End Property

    ''' <summary>
    ''' Turning Show3D on or off does not reset the four Show3D Integer values below. They keep
    ''' their last assigned numbers, so re-enabling 3D brings back the earlier depth, elevation,
    ''' rotation and shading.
    ''' </summary>
    Public Property Show3D() As Boolean Implements IQueryGraphStyle.Show3D
        Get
            Return mvarShow3D
        End Get
        Set(ByVal Value As Boolean)
            mvarShow3D = Value
        End Set
    End Property

    Public Property Show3DDepth() As Integer Implements IQueryGraphStyle.Show3DDepth
        Get
            Return mvarShow3DDepth
        End Get
        Set(ByVal Value As Integer)
            ' As with the other 3D values, a depth of 0 is a valid stored value and is
            ' indistinguishable from never having been set.
            mvarShow3DDepth = Value
        End Set
    End Property

    Public Property Show3DElevation() As Integer Implements IQueryGraphStyle.Show3DElevation
        Get
            Return mvarShow3DElevation
        End Get
        Set(ByVal Value As Integer)
            mvarShow3DElevation = Value
        End Set
    End Property

    Public Property Show3DRotation() As Integer Implements IQueryGraphStyle.Show3DRotation
        Get
            Return mvarShow3DRotation
        End Get
        Set(ByVal Value As Integer)
            mvarShow3DRotation = Value
        End Set
    End Property

    Public Property Show3DShading() As Integer Implements IQueryGraphStyle.Show3DShading
        Get
            Return mvarShow3DShading
        End Get
        Set(ByVal Value As Integer)
            mvarShow3DShading = Value
        End Set
    End Property

    Public Property ShowInverted() As Boolean Implements IQueryGraphStyle.ShowInverted
        Get
            Return mvarShowInverted
        End Get
        Set(ByVal Value As Boolean)
            mvarShowInverted = Value
        End Set
    End Property

    ''' <summary>
    ''' ShowLabels is kept apart from ShowLabelsX and ShowLabelsY. Setting it does not change either
    ''' axis flag, and no combined value is computed.
    ''' </summary>
    Public Property ShowLabels() As Boolean Implements IQueryGraphStyle.ShowLabels
        Get
            Return mvarShowLabels
        End Get
        Set(ByVal Value As Boolean)
            mvarShowLabels = Value
        End Set
    End Property

    Public Property ShowLabelsX() As Boolean Implements IQueryGraphStyle.ShowLabelsX
        Get
            Return mvarShowLabelsX
        End Get
        Set(ByVal Value As Boolean)
            mvarShowLabelsX = Value
        End Set
    End Property

    Public Property ShowLabelsY() As Boolean Implements IQueryGraphStyle.ShowLabelsY
        Get
            Return mvarShowLabelsY
        End Get
        Set(ByVal value As Boolean)
            mvarShowLabelsY = value
        End Set
    End Property

    Public Property ShowLegend() As Boolean Implements IQueryGraphStyle.ShowLegend
        Get
            Return mvarShowLegend
        End Get
        Set(ByVal Value As Boolean)
            mvarShowLegend = Value
        End Set
    End Property

    Public Property ShowOutline() As Boolean Implements IQueryGraphStyle.ShowOutline
        Get
            Return mvarShowOutline
        End Get
        Set(ByVal Value As Boolean)
            mvarShowOutline = Value
        End Set
    End Property

    ''' <summary>
    ''' ShowStacked and ShowInverted are plain flags with no interplay, so any combination of the
    ''' two can be stored.
    ''' </summary>
    Public Property ShowStacked() As Boolean Implements IQueryGraphStyle.ShowStacked
        Get
            Return mvarShowStacked
        End Get
        Set(ByVal Value As Boolean)
            mvarShowStacked = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike every other property in this region, this one has no Implements clause. Code holding
    ''' only an IQueryGraphStyle cannot reach it and needs a CPGraphStyle reference.
    ''' </summary>
    Public Property QueryStyleType_Graph() As String
        Get
            Return mvarQueryStyleType_Graph
        End Get
        Set(ByVal value As String)
            mvarQueryStyleType_Graph = value
        End Set
    End Property

    ''' <summary>
    ''' The result does not depend on MySchemaName: every call returns the same stored schema
    ''' object.
    ''' </summary>
    Public Function GetColorSchema(Optional ByVal MySchemaName As String = "") As QueryGraphColorSchema Implements IQueryGraphStyle.GetColorSchema
        ' The optional argument lets callers omit the name. Either way, the value returned is
        ' mvarColorSchema, and this method is its only reader.
        Return mvarColorSchema
    End Function

#End Region


    ''' <summary>
    ''' Read-only, so a style stays tied to the one setting it was created with.
    ''' </summary>
    Public ReadOnly Property CPGraph2DSetting As CPGraph2DSetting Implements IQueryGraphStyle.CPGraph2DSetting
        Get
            ' Returns the value stored by New, since nothing in this class reassigns
            ' mvarCPGraph2DSetting afterwards.
            Return mvarCPGraph2DSetting
        End Get
    End Property

End Class
