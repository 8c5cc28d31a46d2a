' Holds one QueryResult passed in at construction and exposes it read-only, reporting itself to
' the BaseObject framework as the QueryDrillUp object type.
Imports MSOnt = GarroTix.Connectors.MSOlap80.AdomdInterop
Imports ClientOlap = Microsoft.AnalysisServices.AdomdClient

Public Class QueryDrillUp

    Inherits BaseObject

#Region " Declarations "
    Private mvarQueryResult As QueryResult
#End Region

#Region " Constructors "
    Public Sub New(ByRef MyQueryResult As QueryResult)
        mvarQueryResult = MyQueryResult
    End Sub

#End Region

#Region " Properties "

    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryDrillUp
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            ' Uses the runtime type, so a subclass would report its own class name instead.
            Return Me.GetType.Name
        End Get
    End Property

    Public ReadOnly Property QueryResult() As QueryResult
        Get
            Return mvarQueryResult
        End Get
    End Property

#End Region


#Region " Methods "

#End Region


#Region " Methods (Set) "

#End Region


End Class
