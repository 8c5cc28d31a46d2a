' Represents one property of an OLAP level. It keeps its own Name and UniqueName and takes every
' piece of context from the Level passed to the constructor, including the dimension, hierarchy
' and level unique names. Nothing is copied from the level: these values are read through it on
' each call, so they follow it and throw if it is Nothing. The level-property collection relies on
' Name for its duplicate check, and in parent-child hierarchies it joins HierarchyUniqueName with
' Name to match unique names.
Option Strict On
Option Explicit On 
Imports GarroTixCommonDefinitions
Imports GarroTixFileLibrary
Imports GarroTixCommonErrorInfo
Imports GarroTix.Utility
Imports Microsoft.VisualBasic
Imports System
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants

''' -----------------------------------------------------------------------------
''' Project	 : ZenlaTo
''' Class	 : Cube.LevelProperty
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' 	Lists the available properties for the level.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class LevelProperty
    Inherits BaseOlapElement
    Private mvarLevel As Level
    '************************************************************************************************************************************
    '*  Public constructors, destructors, operators, properties
    '************************************************************************************************************************************
#Region " Properties "
    ''' <summary>
    ''' The inherited name fields start as empty strings, so the Name and UniqueName comparisons
    ''' made by the owning collection never meet Nothing on a fresh object.
    ''' </summary>
    Sub New(ByRef MyLevel As Level)
        mvarLevel = MyLevel
        mvarName = ""
        mvarCaption = ""
        mvarUniqueName = ""
    End Sub
#End Region
#Region " Properties "
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.LevelProperty
        End Get
    End Property

    Public ReadOnly Property Level() As Level
        Get
            Return mvarLevel
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	Return the heirarchy value for the level
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides ReadOnly Property Heirarchy() As Heirarchy
        Get
            ' Overrides the base hierarchy with the owning level's. The collection's unique-name
            ' lookup reads this to decide between its parent-child and plain matching.
            Return mvarLevel.Heirarchy
        End Get
    End Property
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	Return the dimension value for the level
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property Dimension() As Dimension
        Get
            Return mvarLevel.Dimension
        End Get
    End Property

    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarLevel.Cube
        End Get
    End Property
    Public ReadOnly Property Database() As Database
        Get
            Return mvarLevel.Database
        End Get
    End Property
    Public ReadOnly Property Server() As Server
        Get
            Return mvarLevel.Server
        End Get
    End Property
    Public ReadOnly Property Client() As Client
        Get
            Return mvarLevel.Client
        End Get
    End Property
#End Region
#Region " Private Variables Properties "
    Public Overrides Property Name() As String
        Get
            Return mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property
    ''' <summary>
    ''' This and the next two unique names are looked up through the context properties on every
    ''' read, so each first goes through the owning level.
    ''' </summary>
    Public ReadOnly Property DimensionUniqueName() As String
        Get
            Return Dimension.UniqueName
        End Get
    End Property
    Public ReadOnly Property HierarchyUniqueName() As String
        Get
            Return Heirarchy.UniqueName
        End Get
    End Property
    Public ReadOnly Property LevelUniqueName() As String
        Get
            Return Level.UniqueName
        End Get
    End Property
    ''' <summary>
    ''' Set independently and never derived from Name or LevelUniqueName. Outside parent-child
    ''' hierarchies, the collection's unique-name lookup finds this item only by this value.
    ''' </summary>
    Public Overrides Property UniqueName() As String
        Get
            Return mvarUniqueName
        End Get
        Set(ByVal Value As String)
            mvarUniqueName = Value
        End Set
    End Property
#End Region
End Class
