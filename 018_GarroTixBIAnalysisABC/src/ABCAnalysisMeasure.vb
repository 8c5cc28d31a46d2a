' Wraps an ADOMD server Measure on behalf of an ABC analysis parameter, reading the client and the
' group through the owning parameter. Setting Measure copies its Name and UniqueName into the base
' object's fields. Level returns Nothing when there is no measure or the measure has no level.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Public Class ABCAnalysisMeasure
    Inherits ABCAnalysisBaseObject

#Region " Local Members"

    Private mvarABCAnalysisParameter As ABCAnalysisParameter
    Private mvarMeasure As Measure

#End Region

    Public Sub New(ByRef MyABCAnalysisParameter As ABCAnalysisParameter)
        MyBase.New()

        mvarObjectType = ObjectTypeEnum.ABCAnalysis_Measure
        mvarABCAnalysisParameter = MyABCAnalysisParameter
    End Sub

    Public ReadOnly Property ABCAnalysisParameter() As ABCAnalysisParameter
        Get
            ABCAnalysisParameter = mvarABCAnalysisParameter
        End Get
    End Property

    ''' <summary>
    ''' ABCAnalysisClient and ABCAnalysisGroup both delegate to the parameter passed to the
    ''' constructor, so that parameter must not be Nothing.
    ''' </summary>
    Public ReadOnly Property ABCAnalysisClient() As ABCAnalysisClient
        Get
            ABCAnalysisClient = mvarABCAnalysisParameter.ABCAnalysisClient
        End Get
    End Property

    Public ReadOnly Property ABCAnalysisGroup() As ABCAnalysisGroup
        Get
            ABCAnalysisGroup = mvarABCAnalysisParameter.ABCAnalysisGroup
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            ModuleName = Me.GetType.FullName
        End Get
    End Property

    ''' <summary>
    ''' Name and UniqueName are copied only when a measure is assigned, so they reflect the measure
    ''' assigned most recently.
    ''' </summary>
    Friend Property Measure() As Measure
        Get
            Measure = mvarMeasure
        End Get
        Set(ByVal MyMeasure As Measure)
            mvarMeasure = MyMeasure
            mvarName = CType(mvarMeasure, BaseObject).Name
            mvarUniqueName = CType(mvarMeasure, BaseObject).UniqueName
        End Set
    End Property

    Friend ReadOnly Property Level() As Level
        Get
            If mvarMeasure Is Nothing Then Exit Property

            If mvarMeasure.Level Is Nothing Then Exit Property

            Level = mvarMeasure.Level

        End Get
    End Property
End Class
