''' <summary>
''' ABCAnalysisDescendantLevel.
''' </summary>
''' <remarks>Contains information for ABCAnalysisDescendantLevel.</remarks>
Public Class ABCAnalysisDescendantLevel
    Inherits ABCAnalysisBaseObject

    ''' <summary>
    ''' Owning ABC analysis level; the parameter, client and group properties are all reached
    ''' through it, so it must not be Nothing.
    ''' </summary>
    Dim mvarABCAnalysisLevel As ABCAnalysisLevel
    ''' <summary>
    ''' Server level picked as the descendant level. It stays Nothing until the Level property is
    ''' set.
    ''' </summary>
    Dim mvarLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level

    ''' <summary>
    ''' Construct a ABCAnalysisDescendantLevel object.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub New(ByRef MyABCAnalysisLevel As ABCAnalysisLevel)
        mvarABCAnalysisLevel = MyABCAnalysisLevel
        mvarLevel = Nothing
    End Sub

    ''' <summary>
    ''' Clone this level.
    ''' </summary>
    ''' <param name="MyABCAnalysisLevel"></param>
    ''' <remarks></remarks>
    Public Function Clone(ByRef MyABCAnalysisLevel As ABCAnalysisLevel) As ABCAnalysisDescendantLevel
        ' The clone gets the level passed in as its owner, not this object's owner.
        Clone = New ABCAnalysisDescendantLevel(MyABCAnalysisLevel)
        ' This goes through the Level setter, which copies Name and UniqueName, or clears them
        ' when no level is set.
        Clone.Level = mvarLevel
    End Function

#Region "Other Properties"
    ''' <summary>
    ''' Return the ABCAnalysisLevel.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property ABCAnalysisLevel() As ABCAnalysisLevel
        Get
            ABCAnalysisLevel = mvarABCAnalysisLevel
        End Get
    End Property
    ''' <summary>
    ''' Return the level caption.
    ''' </summary>
    ''' <value>Caption of the level.</value>
    ''' <remarks>This property is read-only.</remarks>
    Public ReadOnly Property Caption() As String
        Get
            'Function returns caption of the related level
            If mvarLevel Is Nothing Then
                ' With no level set, the caption is empty rather than Nothing.
                Caption = String.Empty
            Else
                Caption = mvarLevel.Caption
            End If
        End Get
    End Property
    ''' <summary>
    ''' Return the dimension heirarchy of the level.
    ''' </summary>
    ''' <value>Dimension heirarchy name.</value>
    ''' <remarks>This property is read-only.</remarks>
    Public ReadOnly Property HeirarchyName() As String
        Get
            Dim MyHeirarchyName As String = String.Empty
            'If the related level is nothing...
            If mvarLevel Is Nothing Then
                Return MyHeirarchyName
                'If the name of the heirarchy is the same as its uniquename...
            ElseIf mvarLevel.Heirarchy.Name.Equals(mvarLevel.Heirarchy.UniqueName) Then
                'If the caption of the heirarchy is not equal to empty...
                If Not mvarLevel.Heirarchy.Caption.Equals("") Then
                    'It returns the caption of the heirarchy.
                    MyHeirarchyName = mvarLevel.Heirarchy.Caption
                Else
                    'Else returns the name of the heirarchy without the square brackets.
                    MyHeirarchyName = Replace(mvarLevel.Heirarchy.Name, "[", "")
                    ' With both brackets stripped, a name such as "[Time]" becomes "Time".
                    MyHeirarchyName = Replace(MyHeirarchyName, "]", "")
                End If
            Else
                ' Only the brackets are removed and the dots stay, so "[Customer].[Region]"
                ' becomes "Customer.Region".
                MyHeirarchyName = Replace(mvarLevel.Heirarchy.UniqueName, "[", "")
                MyHeirarchyName = Replace(MyHeirarchyName, "]", "")
            End If
            Return MyHeirarchyName
        End Get
    End Property
    ''' <summary>
    ''' Returns the dimension heirarchy unique name of the level.
    ''' </summary>
    ''' <value>Dimension heirarchy unique name.</value>
    ''' <remarks>This property is read-only.</remarks>
    Public ReadOnly Property HeirarchyUniqueName() As String
        Get
            ' This returns the unique name unchanged, brackets included, and is empty when the
            ' level or its hierarchy is missing.
            If mvarLevel Is Nothing Then
                'If the related level is nothing, the function returns empty string.
                Return String.Empty
            ElseIf mvarLevel.Heirarchy Is Nothing Then
                'If the heirarchy of the related level is nothing, the function returns empty string.
                Return String.Empty
            Else
                'Else the function returns the uniquename of the dimension heirarchy.
                Return mvarLevel.Heirarchy.UniqueName
            End If
        End Get
    End Property
    ''' <summary>
    ''' Return or set the level of the descendant level.
    ''' </summary>
    ''' <value>Level of the descendant level.</value>
    ''' <remarks></remarks>
    Public Property Level() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
        Get
            Level = mvarLevel
        End Get
        Set(ByVal Value As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
            mvarLevel = Value
            ' Name and UniqueName are copied from the level here, or cleared when Value is Nothing.
            ' The collection's duplicate check uses the copied UniqueName.
            If Value Is Nothing Then
                mvarName = String.Empty
                mvarUniqueName = String.Empty
            Else
                mvarName = Value.Name
                mvarUniqueName = Value.UniqueName
            End If
        End Set
    End Property
    ''' <summary>
    ''' Return the ABCAnalysisParameters.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property ABCAnalysisParameter() As ABCAnalysisParameter
        Get
            ' The owning level and its control must both be set before this is read.
            ABCAnalysisParameter = mvarABCAnalysisLevel.ABCAnalysisControl.ABCAnalysisParameter
        End Get
    End Property
    ''' <summary>
    ''' Return the ABC analysis client.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property ABCAnalysisClient() As ABCAnalysisClient
        Get
            ABCAnalysisClient = mvarABCAnalysisLevel.ABCAnalysisControl.ABCAnalysisParameter.ABCAnalysisClient
        End Get
    End Property
    ''' <summary>
    ''' Return the ABC analysis group.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property ABCAnalysisGroup() As ABCAnalysisGroup
        Get
            ABCAnalysisGroup = mvarABCAnalysisLevel.ABCAnalysisControl.ABCAnalysisParameter.ABCAnalysisGroup
        End Get
    End Property
    ''' <summary>
    ''' Returns the module name of ABCAnalysisDescendantLevel.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            ' The full type name includes the namespace.
            ModuleName = Me.GetType.FullName
        End Get
    End Property
#End Region

End Class
