' Provides a dimension tree for the query designer. It builds on DimensionAllSource using the
' designer's cube and keeps the designer for the designer's own commands. ResetPopupMenu turns off
' the popup menu's items, touching some items only in the display modes that use them. The
' double-click handler reads the same Enabled flags to decide whether a node can be added to
' measures or whether to warn instead. IsMasterLicense reads the licence from the parent form when
' one is set.
Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1FlexGrid
Imports GarroTix.Orion
Imports GarroTix.CubesPlayer.Common
Imports GarroTix.Common
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDimensionSource
    Inherits DimensionAllSource

    Private WithEvents MenuExport As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' With this constructor mvarQueryDesigner stays Nothing, and the tree uses only the base
    ''' defaults.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()

    End Sub

    ''' <summary>
    ''' A tree over the designer's cube; the settings go to DimensionAllSource as for the other
    ''' dimension sources, and the designer is kept for the designer's own commands.
    ''' </summary>
    Public Sub New(ByRef MyQueryDesigner As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner, Optional ByVal MyDisplayMode As DimensionSource.DisplayModeEnum = 0, Optional ByVal MyDisplayDepth As DimensionSource.DisplayDepthEnum = 2, Optional ByVal MyShowHeaders As Boolean = True, Optional ByVal MyShowMenu As Boolean = True, Optional ByVal MyShowTooltip As Boolean = True, Optional ByVal MyIncludeHierarchyCache As Boolean = False, Optional ByVal MyIncludeHierarchyMemberDefinitions As Boolean = False, Optional ByVal MyIncludeHierarchySetDefinitions As Boolean = False)
        ' The designer's Cube is read before anything else, so a designer of Nothing fails here
        ' before any state is set.
        MyBase.New(MyQueryDesigner.Cube, MyDisplayMode, MyDisplayDepth, MyShowHeaders, MyShowMenu, MyShowTooltip, MyIncludeHierarchyCache, MyIncludeHierarchyMemberDefinitions, MyIncludeHierarchySetDefinitions)
        Me.InitializeComponent()
        ' The designer is stored after InitializeComponent, so component setup cannot see it yet.
        mvarQueryDesigner = MyQueryDesigner
    End Sub

    ''' <summary>
    ''' Sets every item listed here to disabled and re-enables none of them, so an item counts as
    ''' available only once it is turned on again afterwards.
    ''' </summary>
    Friend Sub ResetPopupMenu()
        menuCut.Enabled = False
        menuCopy.Enabled = False
        menuPaste.Enabled = False
        menuDelete.Enabled = False
        menuProperties.Enabled = False
        menuRefresh.Enabled = False
        menuSearchMembers.Enabled = False
        menuOlapAddToRows.Enabled = False
        menuOlapAddToColumns.Enabled = False
        menuOlapAddToFilter.Enabled = False
        menuOlapAddToMeasures.Enabled = False
        menuOlapAddToMemberProperties.Enabled = False
        menuClearRows.Enabled = False
        menuClearColumns.Enabled = False
        menuClearFilter.Enabled = False
        menuClearMeasures.Enabled = False
        menuClearMemberProperties.Enabled = False
        menuClearCache.Enabled = False
        menuClearMember.Enabled = False
        MenuExportLocal.Enabled = False
        MenuExportMaster.Enabled = False
        MenuImportLocal.Enabled = False
        MenuImportMaster.Enabled = False

        menuOlapAddMembers.Enabled = False
        menuOlapAddMembersToRows.Enabled = False
        menuOlapAddMembersToColumns.Enabled = False
        menuOlapAddMembersToFilter.Enabled = False

        ' menuEdit may not exist, so it is checked for Nothing before being disabled.
        If (Not menuEdit Is Nothing) Then
            menuEdit.Enabled = False
        End If

        ' Mode-specific items change only in their own mode. In NamedSet mode, for example, the
        ' calculated member and set items keep whatever state they had.
        If mvarDisplayMode = DimensionSource.DisplayModeEnum.ComboDimension Then
            If (Not menuCreateMeasureGroup Is Nothing) Then menuCreateMeasureGroup.Enabled = False
            If (Not menuCreateMeasure Is Nothing) Then menuCreateMeasure.Enabled = False
        End If
        If mvarDisplayMode = DimensionSource.DisplayModeEnum.ComboKPI Then
            If (Not menuViewKPIs Is Nothing) Then menuViewKPIs.Enabled = False
        End If

        ' Both Dimension and ComboUDM modes carry the calculated member and set items. They are
        ' used without a Nothing check.
        If mvarDisplayMode = DimensionSource.DisplayModeEnum.Dimension Or mvarDisplayMode = DimensionSource.DisplayModeEnum.ComboUDM Then
            menuCreateCalculatedMember.Enabled = False
            menuCreateCalculatedSet.Enabled = False
        End If

        If mvarDisplayMode = DimensionSource.DisplayModeEnum.NamedSet Then
            If (Not menuCreateNamedSetGroup Is Nothing) Then menuCreateNamedSetGroup.Enabled = False
            If (Not menuCreateNamedSet Is Nothing) Then menuCreateNamedSet.Enabled = False
            If (Not MenuCreateInnerQueryGroup Is Nothing) Then MenuCreateInnerQueryGroup.Enabled = False
            If (Not MenuCreateInnerQuery Is Nothing) Then MenuCreateInnerQuery.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Acts only for a tagged node in ComboDimension mode. Any other double-click does nothing
    ''' here.
    ''' </summary>
    Protected Overrides Sub OnTreeViewControlDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub
        If mvarDisplayMode <> DimensionSource.DisplayModeEnum.ComboDimension Then Exit Sub
        ' The event is raised before the menu flags are checked, so listeners hear about the
        ' double-click even when no add follows.
        RaiseEvent PropertyChanged(Me, PropertyEnum.AddToMeasuresDblClick, mvarSelectedNode.Tag)
        ' With all four add items disabled, a container node (Dimension, Cube or
        ' MeasureDisplayFolder) is ignored silently. Any other node gets the already-exists
        ' warning.
        If menuOlapAddToColumns.Enabled = False AndAlso menuOlapAddToFilter.Enabled = False AndAlso menuOlapAddToMeasures.Enabled = False AndAlso menuOlapAddToRows.Enabled = False Then
            If Not (TypeOf (mvarSelectedNode.Tag) Is Connectors.MSOlap80.AdomdInterop.Server.Dimension _
                OrElse TypeOf (mvarSelectedNode.Tag) Is Connectors.MSOlap80.AdomdInterop.Server.Cube _
                OrElse TypeOf (mvarSelectedNode.Tag) Is Connectors.MSOlap80.AdomdInterop.Server.MeasureDisplayFolder) Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z0015_ERROR_OBJECT_EXISTS, _
                                                "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Else
            ' Runs the add-to-measures handler directly, as if that menu item had been clicked.
            OnMenuOlapAddToMeasures(menuOlapAddToMeasures, System.EventArgs.Empty)
        End If
    End Sub


    ''' <summary>
    ''' Returns False when no parent form is attached, so a tree without a form behaves as
    ''' non-master.
    ''' </summary>
    Private ReadOnly Property IsMasterLicense() As Boolean
        Get
            If Not CPParentForm Is Nothing Then
                Return CPParentForm.IsMasterLicence
            End If
            Return False
        End Get
    End Property


End Class
End Namespace
