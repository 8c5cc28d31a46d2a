' Base for the single, non-collection objects: each instance gets an identifier from GuidHelper at
' creation. Its type, tooltip, assembly and module properties are overridable so subclasses can
' report their own values.
Option Explicit On
Option Strict On


Public Class BaseObject


    Protected mvarObjectID As String = GarroTix.Strings.GuidHelper.GetGUID(False, True)
    Protected mvarShortTooltip As String = ""
    Protected mvarLongTooltip As String = ""


    Public Sub New()

    End Sub

    Public Overridable ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.BaseObject
        End Get
    End Property

    Public Overridable ReadOnly Property ObjectID() As String
        Get
            Return mvarObjectID
        End Get
    End Property

    Public Overridable ReadOnly Property ShortTooltip() As String
        Get
            Return mvarShortTooltip
        End Get
    End Property

    Public Overridable ReadOnly Property LongTooltip() As String
        Get
            Return mvarLongTooltip
        End Get
    End Property

    Public Overridable ReadOnly Property AssemblyName() As String
        Get
            Return "FenviRia"
        End Get
    End Property

    Public Overridable ReadOnly Property ModuleName() As String
        Get
            ' This is the short type name without the namespace, while BaseCollectionObject
            ' returns the full name.
            Return Me.GetType.Name
        End Get
    End Property

    ''' <summary>
    ''' Does nothing in this class; because it is Overridable, a subclass can supply its own cleanup
    ''' and callers can call it on any BaseObject.
    ''' </summary>
    Public Overridable Sub CleanupALL()

    End Sub

End Class
