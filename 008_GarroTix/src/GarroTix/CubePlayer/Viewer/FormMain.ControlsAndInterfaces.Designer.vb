Imports GarroTix.Adomd.Server.MSOlap80.Library
Imports GarroTix.Utility.Management
Imports GarroTix.Checks.MSOlap80.Library
Imports GarroTix.Connectors.MSOlap80.Library
Imports System.ComponentModel
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.ReportingServices
Imports GarroTix.Common.Tooltips
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.Utility
Imports C1.C1Preview
Imports GarroTix.ABCAnalysis
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.Constants.ParserBase

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits MainFormBase
    Implements ILocalization, GarroTix.Orion.Applications.IApplication, GarroTix.Orion.Core.IParticle

#Region "Component dichiarations"
#End Region

    Friend WithEvents MenuConfigImport As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RBExecute1 As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents MenuEditRefresh1 As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator371 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents ToolButtonCreateLocalCube1 As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonToggleButtonPareto As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RibbonSeparator70 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RibbonToggleButtonStDev As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RibbonSeparator71 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents SBPanelSpacer As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator72 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents SBPanelValue As C1.Win.C1Ribbon.RibbonLabel

    ''' <summary>
    ''' Shared by every FormMain instance and Nothing until something assigns it, so code reading it
    ''' must handle Nothing.
    ''' </summary>
    Friend Shared MainForm As FormMain = Nothing

#Region "Value to VB.NET"

    ''' <summary>
    ''' The docked panels are WithEvents, so event handlers follow whatever instance the field
    ''' currently holds. Replacing a panel object moves its Handles-bound handlers with it.
    ''' </summary>
    Friend WithEvents DCProjectExplorer As DockContentRegisteredObjects
    Friend WithEvents DCFunctionsExplorer As DockContentFunctionExplorer
    Friend WithEvents DCWorkspaceExplorer As DockContentWorkspaceExplorer
    Friend WithEvents DCStartPage As FormStartPage
    Friend WithEvents DCFilterExplorer As FormQueryFilterSource
    Friend WithEvents DCCommentExplorer As FormQueryCommentSource
    Friend WithEvents DCABCDesignerData As FormDCABCDesignerData
    Friend WithEvents mvarControlQueryMdxCommandSource As QueryMdxCommandSource
    Friend WithEvents DCCubeExplorer As DockContentCubeExplorer


    ''' <summary>
    ''' Data field used to manage as command
    ''' </summary>
    Friend WithEvents DCDesignerDataSource As DockContentDesignerData

    ''' <summary>
    ''' Data field used to manage as command
    ''' </summary>
    Friend WithEvents DCDesignerMeasureSource As DockContentSetFunctions

    Friend WithEvents DCMemberPropertyExplorer As DockContentMemberProperty
    Friend WithEvents DCQueryEditorExplorer As DockContentMDXCommand
    Friend WithEvents DCQuerySettingsTableExplorer As DockContentTableStyle
    Friend WithEvents DCQuerySettingsGraph2DExplorer As DockContentGraph2DStyle
    Friend WithEvents DCABCGraph2DSegments As DockContentABCGraph2DSegments
    Friend WithEvents DCABCGraph2DPareto As DockContentABCGraph2DPareto
    Friend WithEvents DCFindReplace As DockContentFindReplace
    Friend WithEvents DCDummyLeft As DockDummyContentLeft
    Friend WithEvents DCDummyBottom As DockDummyContentBottom
#End Region
#Region "IParticle Impl eventi"
    ''' <summary>
    ''' Required by IParticle. Nothing shown in this class raises it.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements GarroTix.Orion.Core.IParticle.PropertyChanged
#End Region

#Region "IAppDocParent impl"

#End Region

#Region "IAppDoc"

    ''' <summary>
    ''' Because this is WithEvents, assigning a new dispatcher detaches Handles-bound handlers from
    ''' the old one and attaches them to the new one.
    ''' </summary>
    Public WithEvents cmdDispatcher As CommandDispatcher
    Public WithEvents docManager As GarroTix.Utility.Management.DocumentManager


    ''' <summary>
    ''' Defaults to False. The setter only stores the value, so PropertyChanged is not raised when
    ''' ForceExit changes.
    ''' </summary>
    Private mvarForceExit As Boolean
    Public Property ForceExit() As Boolean Implements GarroTix.Orion.Applications.IAppDoc.ForceExit
        Get
            Return mvarForceExit
        End Get
        Set(ByVal value As Boolean)
            mvarForceExit = value
        End Set
    End Property

#End Region

End Class
End Namespace
