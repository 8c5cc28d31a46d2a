' Member of an OLAP dimension level. It carries the member's key, caption, flags, children
' cardinality, calculation expression, measure group, display folder and format string. The
' dimension, hierarchy and level names are not stored here; each read follows the Level reference.
' The parameterless constructor leaves Level unset, so those derived properties need the level
' constructor or a subclass that sets mvarLevel. Several string getters turn Nothing into "" on
' read, so callers get an empty string instead of Nothing.
Option Strict On
Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports GarroTix.Utility.Objects

Public Class BaseMember
    Inherits BaseOlapElement
    Implements IHasMemberProperties

#Region " Class Varibles Decalarations "

    ''' <summary>
    ''' Defaults to Member, but the public setter lets a caller retag the element with another
    ''' OlapType.
    ''' </summary>
    Protected mvarOlapType As OlapType = OlapType.Member
    Protected mvarMemberKey As String = ""
    Protected mvarMemberIsPlaceholder As Boolean = False
    Protected mvarMemberIsData As Boolean = False
    Protected mvarMemberCaption As String = ""
    Protected mvarMemberChildrenCardinality As Integer = -1                 'MdsetColChildrenCardinality=CARD_UNDEFINED = -1
    Protected mvarMemberDefault As Boolean = False
    Protected mvarMemberExpression As String = ""
    Protected mvarMeasureGroupName As String = ""
    Protected mvarDisplayFolder As String = ""
    ''' <summary>
    ''' Stays Nothing when the parameterless constructor is used; every Level-derived property below
    ''' then throws NullReferenceException.
    ''' </summary>
    Protected mvarLevel As Level
    Protected mvarFormatString As String = ""

#End Region

#Region " Class Constructors and Destructors "

    ''' <summary>
    ''' MyLevel is passed ByRef but only read; the field keeps the same Level object the caller
    ''' passed.
    ''' </summary>
    Public Sub New(ByRef MyLevel As Level)
        MyBase.New()
        Me.mvarLevel = MyLevel
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Class Properties "

    Public Overridable ReadOnly Property Level() As Level
        Get
            Return Me.mvarLevel
        End Get
    End Property

    ''' <summary>
    ''' Walks Level, then Heirarchy, then Dimension on each read, so a Nothing at any step raises
    ''' NullReferenceException instead of returning "".
    ''' </summary>
    Public Overridable ReadOnly Property DimensionUniqueName() As String
        Get
            Return Me.Level.Heirarchy.Dimension.UniqueName
        End Get
    End Property

    Public Overridable ReadOnly Property HierarchyUniqueName() As String
        Get
            Return Me.Level.Heirarchy.UniqueName
        End Get
    End Property

    Public Overridable ReadOnly Property LevelDepth() As Integer
        Get
            Return Me.Level.Depth
        End Get
    End Property

    ''' <summary>
    ''' Returns the level's UniqueName, the same value LevelUniqueName returns.
    ''' </summary>
    Public Overridable ReadOnly Property LevelName() As String
        Get
            Return Me.Level.UniqueName
        End Get
    End Property

    Public Overridable ReadOnly Property LevelUniqueName() As String
        Get
            Return Me.Level.UniqueName
        End Get
    End Property

    Public Overridable Property MeasureGroupName() As String
        Get
            ' Replaces Nothing with "" in the field itself, so the getter never returns Nothing,
            ' even after the setter has been given Nothing.
            If Me.mvarMeasureGroupName Is Nothing Then Me.mvarMeasureGroupName = ""
            Return Me.mvarMeasureGroupName
        End Get
        Set(ByVal Value As String)
            Me.mvarMeasureGroupName = Value
        End Set
    End Property

#End Region

#Region " Class Properties which do not depend on dimension type "

    Public Overridable Property OlapType() As OlapType
        Get
            Return Me.mvarOlapType
        End Get
        Set(ByVal Value As OlapType)
            Me.mvarOlapType = Value
        End Set
    End Property

    Public Overridable Property MemberKey() As String
        Get
            Return Me.mvarMemberKey
        End Get
        Set(ByVal Value As String)
            Me.mvarMemberKey = Value
        End Set
    End Property

    Public Overridable Property MemberIsPlaceholder() As Boolean
        Get
            Return Me.mvarMemberIsPlaceholder
        End Get
        Set(ByVal Value As Boolean)
            Me.mvarMemberIsPlaceholder = Value
        End Set
    End Property

    Public Overridable Property MemberIsData() As Boolean
        Get
            Return Me.mvarMemberIsData
        End Get
        Set(ByVal Value As Boolean)
            Me.mvarMemberIsData = Value
        End Set
    End Property

    Public Overridable Property MemberCaption() As String
        Get
            If Me.mvarMemberCaption Is Nothing Then Me.mvarMemberCaption = ""
            Return Me.mvarMemberCaption
        End Get
        Set(ByVal Value As String)
            Me.mvarMemberCaption = Value
            ' Also writes mvarCaption, inherited from BaseOlapElement, so the base caption follows
            ' the member caption; the getter reads only mvarMemberCaption.
            Me.mvarCaption = Value
        End Set
    End Property

    Public Overridable Property MemberChildrenCardinality() As Integer
        Get
            Return Me.mvarMemberChildrenCardinality
        End Get
        Set(ByVal Value As Integer)
            Me.mvarMemberChildrenCardinality = Value
        End Set
    End Property

    Public Overridable Property MemberDefault() As Boolean
        Get
            Return Me.mvarMemberDefault
        End Get
        Set(ByVal Value As Boolean)
            Me.mvarMemberDefault = Value
        End Set
    End Property

    Public Overridable Property MemberExpression() As String
        Get
            If Me.mvarMemberExpression Is Nothing Then Me.mvarMemberExpression = ""
            Return Me.mvarMemberExpression
        End Get
        Set(ByVal Value As String)
            Me.mvarMemberExpression = Value
        End Set
    End Property

    ''' <summary>
    ''' A member counts as calculated whenever its expression is non-empty; the value is not
    ''' trimmed, so an expression of " " gives True.
    ''' </summary>
    Public Overridable ReadOnly Property IsCalculatedMember() As Boolean
        Get
            ' Normalises Nothing to "" first, so the comparison below never sees Nothing.
            If Me.mvarMemberExpression Is Nothing Then Me.mvarMemberExpression = ""
            If Me.mvarMemberExpression = "" Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public Overridable Property DisplayFolder() As String
        Get
            If Me.mvarDisplayFolder Is Nothing Then Me.mvarDisplayFolder = ""
            Return Me.mvarDisplayFolder
        End Get
        Set(ByVal Value As String)
            Me.mvarDisplayFolder = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other string getters, this one does not normalise, so it returns Nothing if
    ''' Nothing was assigned.
    ''' </summary>
    Public Overridable Property FormatString() As String
        Get
            Return Me.mvarFormatString
        End Get
        Set(ByVal Value As String)
            Me.mvarFormatString = Value
        End Set
    End Property

    ''' <summary>
    ''' Always True, whatever properties the member has.
    ''' </summary>
    Public ReadOnly Property HasMemberProperties() As Boolean Implements Utility.Objects.IHasMemberProperties.HasMemberProperties
        Get
            Return True
        End Get
    End Property

#End Region

End Class
