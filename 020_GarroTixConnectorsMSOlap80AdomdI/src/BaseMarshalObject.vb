' Base class for objects that are passed between application domains by reference. It holds the
' same identifying metadata as the other base classes, plus settable Name and UniqueName values.
' The ObjectID comes from GuidHelper.GetGUID in a field initializer, so it is fixed for each
' instance. It also overrides the remoting lease so that proxies do not expire.
Option Strict On
Option Explicit On
Imports Microsoft.VisualBasic
Imports System

Public Class BaseMarshalObject
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Set once per instance and never reassigned, because ObjectID has no setter.
    ''' </summary>
    Protected mvarObjectID As String = GarroTix.Strings.GuidHelper.GetGUID(False, True)
    Protected mvarShortTooltip As String = ""
    Protected mvarLongTooltip As String = ""
    Protected mvarName As String = ""
    Protected mvarUniqueName As String = ""

    Overridable ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.BaseObject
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
            Return "GarroTix.Connectors.MSOlap80.AdomdInterop.Server"
        End Get
    End Property

    Overridable ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    Overridable Property Name() As String
        Get
            Return Me.mvarName
        End Get
        Set(ByVal Value As String)
            Me.mvarName = Value
        End Set
    End Property

    Overridable Property UniqueName() As String
        Get
            Return Me.mvarUniqueName
        End Get
        Set(ByVal Value As String)
            Me.mvarUniqueName = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets the default lease from MarshalByRefObject, then changes it only while the lease is
    ''' still in the Initial state; after that its properties can no longer be set.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Dim mvarLease As System.Runtime.Remoting.Lifetime.ILease = CType(MyBase.InitializeLifetimeService(), System.Runtime.Remoting.Lifetime.ILease)
        If mvarLease.CurrentState = System.Runtime.Remoting.Lifetime.LeaseState.Initial Then
            ' An initial lease time of TimeSpan.Zero means the lease never expires, so the remote
            ' object stays alive until its application domain is unloaded.
            mvarLease.InitialLeaseTime = TimeSpan.Zero
        End If
        Return mvarLease
    End Function

End Class
