''' <summary>
''' ABCAnalysisFilterMember.
''' </summary>
''' <remarks>Contains information for ABCAnalysis filter members.</remarks>
Public Class ABCAnalysisFilterMember
    Inherits ABCAnalysisBaseObject

    ''' <summary>
    ''' Owning analysis parameter. The client and group properties are read through it.
    ''' </summary>
    Dim mvarABCAnalysisParameter As ABCAnalysisParameter
    Dim mvarLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
    Dim mvarCaption As String
    ''' <summary>
    ''' Construct an ABCAnalysisFilterMember object.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub New(ByRef MyABCAnalysisParameter As ABCAnalysisParameter)
        ' The caption starts out empty rather than Nothing.
        MyBase.new()
        mvarObjectType = ObjectTypeEnum.ABCAnalysis_FilterMember
        mvarABCAnalysisParameter = MyABCAnalysisParameter
        mvarCaption = String.Empty
    End Sub
    ''' <summary>
    ''' Clone the filter member.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Clone() As ABCAnalysisFilterMember
        ' The clone shares the same parameter owner. Each field is copied as it stands.
        Clone = New ABCAnalysisFilterMember(mvarABCAnalysisParameter)
        ' The Level property has no side effects, so a member with no level can be cloned.
        Clone.Level = mvarLevel
        Clone.Caption = mvarCaption
        Clone.Name = mvarName
        Clone.UniqueName = mvarUniqueName
    End Function

#Region "Other Properties"
    ''' <summary>
    ''' Return the ABCAnalysisParameters.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property ABCAnalysisParameter() As ABCAnalysisParameter
        Get
            ABCAnalysisParameter = mvarABCAnalysisParameter
        End Get
    End Property
    ''' <summary>
    ''' Return the ABC analysis client.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property ABCAnalysisClient() As ABCAnalysisClient
        Get
            ' The owning parameter must not be Nothing when this is read.
            ABCAnalysisClient = mvarABCAnalysisParameter.ABCAnalysisClient
        End Get
    End Property
    ''' <summary>
    ''' Return the ABC analysis group.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property ABCAnalysisGroup() As ABCAnalysisGroup
        Get
            ABCAnalysisGroup = mvarABCAnalysisParameter.ABCAnalysisGroup
        End Get
    End Property
    ''' <summary>
    ''' Returns the module name of ABCAnalysisFilterMember.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            ModuleName = Me.GetType.FullName
        End Get
    End Property
    ''' <summary>
    ''' Return or set the caption of the filter member.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Caption() As String
        Get
            Caption = mvarCaption
        End Get
        Set(ByVal Value As String)
            mvarCaption = Value
        End Set
    End Property
    ''' <summary>
    ''' Return or set the level of the ABCAnalysisFilterMember.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Friend Property Level() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
        Get
            Return mvarLevel
        End Get
        Set(ByVal Value As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
            mvarLevel = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the heirarchyUniqueName of the ABCAnalysisFilterMember.
    ''' </summary>
    ''' <value>Dimension heirarchy unique name.</value>
    ''' <remarks></remarks>
    Friend ReadOnly Property HeirarchyUniqueName() As String
        Get
            ' The result is empty when either the level or its hierarchy is missing, so callers
            ' can compare it without checking for Nothing.
            If Level Is Nothing Then
                Return String.Empty
            ElseIf Level.Heirarchy Is Nothing Then
                Return String.Empty
            Else
                Return Level.Heirarchy.UniqueName
            End If
        End Get
    End Property
#End Region
End Class
