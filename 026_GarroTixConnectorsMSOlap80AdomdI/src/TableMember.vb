' Pairs an ADOMD.NET Member with its Server.Level and table axis, and exposes them through
' ITableMember. One constructor takes the three values directly, and the other copies them from a
' QueryTableParserMember's Member, Level and TableAxisIndex at construction.
Option Explicit On
Option Strict On


Public Class TableMember : Implements ITableMember


    Private mvarMember As Microsoft.AnalysisServices.AdomdClient.Member
    Private mvarLevel As Server.Level
    Private mvarTableAxis As TableAxisIndexEnum

    Public Sub New(ByRef MyMember As Microsoft.AnalysisServices.AdomdClient.Member, ByRef MyLevel As Server.Level, ByVal MyTableAxis As TableAxisIndexEnum)

        mvarMember = MyMember
        mvarLevel = MyLevel
        mvarTableAxis = MyTableAxis

    End Sub

    ''' <summary>
    ''' The axis enum value is copied, so later changes to the parser member's axis do not reach
    ''' this object.
    ''' </summary>
    Public Sub New(ByRef MyMember As QueryTableParserMember)

        mvarMember = MyMember.Member
        mvarLevel = MyMember.Level
        mvarTableAxis = MyMember.TableAxisIndex

    End Sub

    Public ReadOnly Property Level() As Server.Level Implements ITableMember.Level
        Get
            Return mvarLevel
        End Get
    End Property

    Public ReadOnly Property Member() As Microsoft.AnalysisServices.AdomdClient.Member Implements ITableMember.Member
        Get
            Return mvarMember
        End Get
    End Property

    ''' <summary>
    ''' This is the only settable property; the member and level stay as the constructor set them.
    ''' </summary>
    Public Property TableAxis() As TableAxisIndexEnum Implements ITableMember.TableAxis
        Get
            Return mvarTableAxis
        End Get

        Set(ByVal value As TableAxisIndexEnum)
            mvarTableAxis = value
        End Set
    End Property

End Class
