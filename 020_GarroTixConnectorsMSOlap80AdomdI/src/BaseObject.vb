' Base class that implements IBaseObject with identifying metadata: object type, ID, tooltips,
' names, a WITH MEMBER expression and a display type. Each instance takes its ObjectID from
' GuidHelper.GetGUID in a field initializer. Every property is overridable, and the read-only ones
' can only be changed by subclasses through the protected fields.
Option Strict On
Option Explicit On
Imports Microsoft.VisualBasic
Imports System

Public Class BaseObject
    Implements IBaseObject

    ''' <summary>
    ''' Assigned once per instance; ObjectID has no setter, so it never changes after construction.
    ''' </summary>
    Protected mvarObjectID As String = GarroTix.Strings.GuidHelper.GetGUID(False, True)
    ''' <summary>
    ''' String fields start as String.Empty, so their getters return "" until they are set.
    ''' </summary>
    Protected mvarShortTooltip As String = String.Empty
    Protected mvarLongTooltip As String = String.Empty
    Protected mvarName As String = String.Empty
    Protected mvarUniqueName As String = String.Empty
    Protected mvarWithMemberExpression As String = String.Empty

    Overridable ReadOnly Property ObjectType() As ObjectTypeEnum Implements IBaseObject.ObjectType
        Get
            Return ObjectTypeEnum.BaseObject
        End Get
    End Property

    Overridable ReadOnly Property ObjectID() As String Implements IBaseObject.ObjectID
        Get
            Return Me.mvarObjectID
        End Get
    End Property

    Overridable ReadOnly Property ShortTooltip() As String Implements IBaseObject.ShortTooltip
        Get
            Return Me.mvarShortTooltip
        End Get
    End Property

    Overridable ReadOnly Property LongTooltip() As String Implements IBaseObject.LongTooltip
        Get
            Return Me.mvarLongTooltip
        End Get
    End Property

    Overridable ReadOnly Property AssemblyName() As String Implements IBaseObject.AssemblyName
        Get
            ' Returns a constant string that does not depend on the subclass.
            Return "ZenlaTo"
        End Get
    End Property

    Overridable ReadOnly Property ModuleName() As String Implements IBaseObject.ModuleName
        Get
            ' Uses the runtime type, so each subclass reports its own class name.
            Return Me.GetType.Name
        End Get
    End Property

    Overridable Property Name() As String Implements IBaseObject.Name
        Get
            Return Me.mvarName
        End Get
        Set(ByVal Value As String)
            Me.mvarName = Value
        End Set
    End Property

    Overridable Property UniqueName() As String Implements IBaseObject.UniqueName
        Get
            Return Me.mvarUniqueName
        End Get
        Set(ByVal Value As String)
            Me.mvarUniqueName = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only here; only a subclass can fill it, by writing mvarWithMemberExpression.
    ''' </summary>
    Overridable ReadOnly Property WithMemberExpression() As String Implements IBaseObject.WithMemberExpression
        Get
            Return Me.mvarWithMemberExpression
        End Get
    End Property

    Overridable Property DisplayType() As String Implements IBaseObject.DisplayType
        Get
            Return Me.varDisplayType
        End Get
        Set(ByVal Value As String)
            Me.varDisplayType = Value
        End Set
    End Property
    ''' <summary>
    ''' Backs DisplayType; unlike the other string fields it has no initializer, so DisplayType
    ''' returns Nothing until it is set.
    ''' </summary>
    Protected varDisplayType As String

End Class
