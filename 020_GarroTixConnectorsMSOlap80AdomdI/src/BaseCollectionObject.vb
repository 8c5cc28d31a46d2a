' Base class for CollectionBase collections that exposes identifying metadata. Each instance takes
' its ObjectID from GuidHelper.GetGUID when it is created. All properties are overridable and
' read-only, so a subclass can change what it reports but callers cannot change it. IndexOf lets
' subclasses search the inner list.
Option Strict On
Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections

Public Class BaseCollectionObject
    Inherits CollectionBase

    ''' <summary>
    ''' The field initializer runs once for each instance, before any constructor body, and there is
    ''' no setter, so ObjectID stays fixed for the object's lifetime.
    ''' </summary>
    Protected mvarObjectID As String = GarroTix.Strings.GuidHelper.GetGUID(False, True)
    Protected mvarShortTooltip As String = ""
    Protected mvarLongTooltip As String = ""

    Overridable ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.BaseCollection
        End Get
    End Property

    Overridable ReadOnly Property ModuleName() As String
        Get
            ' Returns the runtime type name, so each subclass reports its own class name without
            ' an override.
            Return Me.GetType.Name
        End Get
    End Property

    Overridable ReadOnly Property ObjectID() As String
        Get
            Return Me.mvarObjectID
        End Get
    End Property

    Overridable ReadOnly Property ShortTooltip() As String
        Get
            Return Me.mvarShortTooltip
        End Get
    End Property

    Overridable ReadOnly Property LongTooltip() As String
        Get
            Return Me.mvarLongTooltip
        End Get
    End Property

    Overridable ReadOnly Property AssemblyName() As String
        Get
            Return "ZenlaTo"
        End Get
    End Property

    ''' <summary>
    ''' Uses List.IndexOf, which compares with Equals and returns -1 when no item matches.
    ''' </summary>
    Protected Overridable Function IndexOf(ByVal MyValue As Object) As Integer
        Return Me.List.IndexOf(MyValue)
    End Function

End Class
