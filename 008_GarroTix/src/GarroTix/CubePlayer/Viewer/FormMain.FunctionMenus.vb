' Rebuilds two ribbon drop-down menus from the current query result: one for the column axis and
' one for the row axis, each listing the axis's non-measure hierarchies as buttons.
' PrepareFunctionMenus first clears and disables both menus. It then fills the column menu from
' QueryResult.CPColumnQueryHierarchies, and after that the row menu from CPRowQueryHierarchies.
' Each menu is enabled only if it ends up with at least one item. Every button stores either its
' hierarchy or QueryResult.SelectedCube in Tag and sends clicks to OnMenuColumnFunctionClicked or
' OnMenuRowFunctionClicked, depending on its axis. Because both menus are emptied at the start,
' calling the method again after the result changes replaces the buttons rather than adding to
' them.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Forms
Imports GarroTix.Orion
Imports GarroTix.WinForms
Imports GarroTix.Orion.Applications
Imports GarroTix.ReportingServices
Imports GarroTix.Utility.Interchange
Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.Dimensions
Imports GarroTix.Connectors.MSOlap80.ControlBase
Imports GarroTix.Connectors.MSOlap80.QueryContext
Imports GarroTix.ApplicationModules.ABCAnalysis
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryDesigner
Imports GarroTix.Connectors.MSOlap80.ControlBase.QueryContextSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContextSource

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits MainFormBase
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization
    Implements IApplication
    Implements GarroTix.Orion.Core.IParticle


    'généré par le concepteur Windows Form
#Region "Composants Windows Form"

#End Region

    ''' <summary>
    ''' Handles columns first and rows second in one pass. The early exits for a missing or empty
    ''' column axis end the whole Sub, so in those cases the row menu also stays empty and disabled,
    ''' even when row hierarchies exist.
    ''' </summary>
    Private Sub PrepareFunctionMenus()
        Dim hierarchy As Heirarchy
        Dim aMenu As C1.Win.C1Ribbon.RibbonButton
        Dim tmpLabel As String
        Dim LeafDimensionColumnCount As Integer
        Dim LeafDimensionRowCount As Integer

        ' Clearing comes before any exit, so buttons from an earlier query result never survive,
        ' even when the new result is missing or empty.
        ToolButtonTableFunctionColumn.Items.Clear()
        ToolButtonTableFunctionRow.Items.Clear()

        ' Both menus start disabled and are switched on further down only once they hold items, so
        ' an early exit leaves them unusable rather than showing empty lists.
        ToolButtonTableFunctionColumn.Enabled = False
        ToolButtonTableFunctionRow.Enabled = False

        ' A missing QueryResult, a missing column collection or an empty column collection ends
        ' the method here, before the row menu is considered.
        If QueryResult Is Nothing Then Exit Sub
        If QueryResult.CPColumnQueryHierarchies Is Nothing Then Exit Sub

        If QueryResult.CPColumnQueryHierarchies.Count <= 0 Then Exit Sub
        tmpLabel = ""

        ' Counts only non-measure hierarchies, because measure hierarchies never get a button. For
        ' example, a column axis holding [Measures] and [Product] gives a count of 1 and takes the
        ' Case 1 branch.
        LeafDimensionColumnCount = 0

        For Each hierarchy In QueryResult.CPColumnQueryHierarchies
            If hierarchy.IsMeasureHierarchy = False Then
                LeafDimensionColumnCount += 1
            End If
        Next

        ' A count of 0 (an axis holding only measure hierarchies) falls to Case Else, which adds
        ' nothing, so the column menu stays disabled.
        Select Case LeafDimensionColumnCount
            Case 1
                aMenu = Nothing
                For Each hierarchy In QueryResult.CPColumnQueryHierarchies
                    ' Resetting on every pass matters: a measure hierarchy assigns nothing below,
                    ' and without this reset the check before Items.Add would add the previous
                    ' hierarchy's button a second time.
                    aMenu = Nothing

                    If hierarchy.IsMeasureHierarchy = False Then

                        ' A hierarchy whose unique name equals its dimension's unique name is
                        ' labelled with the dimension name, and its icon depends on the dimension
                        ' kind. Any other hierarchy is labelled with its own unique name, and its
                        ' icon depends on the server type and origin.
                        If hierarchy.UniqueName.Equals(hierarchy.Dimension.UniqueName) Then
                            ' This Select on a Boolean picks an icon in order: standard dimensions
                            ' get the standard-hierarchy icon, then time dimensions get the time
                            ' icon, then measure dimensions get the measure icon. Anything else
                            ' also gets the standard-hierarchy icon.
                            Select Case hierarchy.Dimension.IsStandardDimension
                                Case True
                                    aMenu = New C1.Win.C1Ribbon.RibbonButton(hierarchy.Dimension.Name, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionStandardHierarchy))
                                    AddHandler aMenu.Click, AddressOf Me.OnMenuColumnFunctionClicked
                                Case Else
                                    If hierarchy.Dimension.IsTimeDimension Then
                                        aMenu = New C1.Win.C1Ribbon.RibbonButton(hierarchy.Dimension.Name, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionTimeHierarchy))
                                        AddHandler aMenu.Click, AddressOf Me.OnMenuColumnFunctionClicked
                                    Else
                                        If hierarchy.Dimension.IsMeasureDimension Then
                                            aMenu = New C1.Win.C1Ribbon.RibbonButton(hierarchy.Dimension.Name, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionMeasureHierarchy))
                                            AddHandler aMenu.Click, AddressOf Me.OnMenuColumnFunctionClicked
                                        Else
                                            aMenu = New C1.Win.C1Ribbon.RibbonButton(hierarchy.Dimension.Name, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionStandardHierarchy))
                                            AddHandler aMenu.Click, AddressOf Me.OnMenuColumnFunctionClicked
                                        End If
                                    End If
                            End Select

                        Else
                            ' Builds a label by removing every bracket from the unique name. For
                            ' example, "[Time].[Calendar]" becomes "Time.Calendar". Brackets
                            ' inside member names are removed as well, because Replace strips all
                            ' of them.
                            tmpLabel = ""
                            tmpLabel = hierarchy.UniqueName

                            tmpLabel = Replace(tmpLabel, "[", "")
                            tmpLabel = Replace(tmpLabel, "]", "")

                            ' Only hierarchies from stOlapServer look at HierarchyOrigin to pick a
                            ' cohort, time or standard level icon. Hierarchies from any other
                            ' server type always get the generic level icon.
                            If hierarchy.ServerType = OlapServerType.stOlapServer Then

                                Select Case hierarchy.HierarchyOrigin
                                    Case HierarchyOriginEnum.Cohort
                                        aMenu = New C1.Win.C1Ribbon.RibbonButton(tmpLabel, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionCohortLevel))
                                        AddHandler aMenu.Click, AddressOf Me.OnMenuColumnFunctionClicked
                                    Case HierarchyOriginEnum.Time
                                        aMenu = New C1.Win.C1Ribbon.RibbonButton(tmpLabel, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionTimeLevel))
                                        AddHandler aMenu.Click, AddressOf Me.OnMenuColumnFunctionClicked

                                    Case HierarchyOriginEnum.Standard
                                        aMenu = New C1.Win.C1Ribbon.RibbonButton(tmpLabel, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionStandardLevel))
                                        AddHandler aMenu.Click, AddressOf Me.OnMenuColumnFunctionClicked
                                    ' An unrecognised origin falls back to the same standard-level
                                    ' icon used for HierarchyOriginEnum.Standard.
                                    Case Else
                                        aMenu = New C1.Win.C1Ribbon.RibbonButton(tmpLabel, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionStandardLevel))
                                        AddHandler aMenu.Click, AddressOf Me.OnMenuColumnFunctionClicked
                                End Select

                            Else
                                aMenu = New C1.Win.C1Ribbon.RibbonButton(tmpLabel, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionLevel))
                                AddHandler aMenu.Click, AddressOf Me.OnMenuColumnFunctionClicked
                            End If

                        End If
                    End If

                    ' Every non-measure hierarchy reaches this point with a button, because each
                    ' branch above creates one. The button keeps a reference to its hierarchy in
                    ' Tag.
                    If Not aMenu Is Nothing Then
                        aMenu.Tag = hierarchy
                        ToolButtonTableFunctionColumn.Items.Add(aMenu)
                    End If

                Next hierarchy

                ' When the column axis holds exactly one hierarchy and it produced the only
                ' button, that button's Tag is replaced with the selected cube. For example,
                ' columns of just [Product] give Tag = SelectedCube. Columns of [Product] and
                ' [Measures] give Count = 2, so the button keeps the Product hierarchy.
                If ToolButtonTableFunctionColumn.Items.Count = 1 AndAlso QueryResult.CPColumnQueryHierarchies.Count = 1 Then
                    ToolButtonTableFunctionColumn.Items(0).Tag = QueryResult.SelectedCube
                End If

            ' With two or more non-measure hierarchies, the same label and icon rules as Case 1
            ' apply, but there is no Tag swap. Instead, an extra "Axis" entry is appended after
            ' the per-hierarchy buttons.
            Case Is > 1
                For Each hierarchy In QueryResult.CPColumnQueryHierarchies
                    ' This reset stops a measure hierarchy from re-adding the previous iteration's
                    ' button.
                    aMenu = Nothing

                    If hierarchy.IsMeasureHierarchy = False Then

                        If hierarchy.UniqueName.Equals(hierarchy.Dimension.UniqueName) Then
                            Select Case hierarchy.Dimension.IsStandardDimension
                                Case True
                                    aMenu = New C1.Win.C1Ribbon.RibbonButton(hierarchy.Dimension.Name, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionStandardHierarchy))
                                    AddHandler aMenu.Click, AddressOf Me.OnMenuColumnFunctionClicked
                                Case Else
                                    If hierarchy.Dimension.IsTimeDimension Then
                                        aMenu = New C1.Win.C1Ribbon.RibbonButton(hierarchy.Dimension.Name, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionTimeHierarchy))
                                        AddHandler aMenu.Click, AddressOf Me.OnMenuColumnFunctionClicked
                                    Else
                                        If hierarchy.Dimension.IsMeasureDimension Then
                                            aMenu = New C1.Win.C1Ribbon.RibbonButton(hierarchy.Dimension.Name, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionMeasureHierarchy))
                                            AddHandler aMenu.Click, AddressOf Me.OnMenuColumnFunctionClicked
                                        Else
                                            aMenu = New C1.Win.C1Ribbon.RibbonButton(hierarchy.Dimension.Name, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionStandardHierarchy))
                                            AddHandler aMenu.Click, AddressOf Me.OnMenuColumnFunctionClicked
                                        End If
                                    End If
                            End Select

                        Else
                            ' Uses the same bracket stripping as the single-hierarchy case, so the
                            ' label text is the same for a given hierarchy whichever branch runs.
                            tmpLabel = ""

                            tmpLabel = hierarchy.UniqueName

                            tmpLabel = Replace(tmpLabel, "[", "")
                            tmpLabel = Replace(tmpLabel, "]", "")

                            ' Icon selection matches the Case 1 rules: origin-based icons for
                            ' stOlapServer, and the generic level icon for any other server type.
                            If hierarchy.ServerType = OlapServerType.stOlapServer Then
                                Select Case hierarchy.HierarchyOrigin
                                    Case HierarchyOriginEnum.Cohort
                                        aMenu = New C1.Win.C1Ribbon.RibbonButton(tmpLabel, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionCohortLevel))
                                        AddHandler aMenu.Click, AddressOf Me.OnMenuColumnFunctionClicked
                                    Case HierarchyOriginEnum.Time
                                        aMenu = New C1.Win.C1Ribbon.RibbonButton(tmpLabel, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionTimeLevel))
                                        AddHandler aMenu.Click, AddressOf Me.OnMenuColumnFunctionClicked

                                    Case HierarchyOriginEnum.Standard
                                        aMenu = New C1.Win.C1Ribbon.RibbonButton(tmpLabel, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionStandardLevel))
                                        AddHandler aMenu.Click, AddressOf Me.OnMenuColumnFunctionClicked
                                    Case Else
                                        aMenu = New C1.Win.C1Ribbon.RibbonButton(tmpLabel, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionStandardLevel))
                                        AddHandler aMenu.Click, AddressOf Me.OnMenuColumnFunctionClicked
                                End Select

                            Else
                                aMenu = New C1.Win.C1Ribbon.RibbonButton(tmpLabel, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionLevel))
                                AddHandler aMenu.Click, AddressOf Me.OnMenuColumnFunctionClicked
                            End If
                        End If
                    End If

                    ' The button is added only when this iteration created one, with its hierarchy
                    ' in Tag.
                    If Not aMenu Is Nothing Then
                        aMenu.Tag = hierarchy
                        ToolButtonTableFunctionColumn.Items.Add(aMenu)
                    End If

                Next
                ' Adds a separator and then an "Axis" button with no image. It shares the column
                ' click handler and carries the selected cube in Tag instead of a hierarchy, which
                ' marks it as covering the whole axis.
                If ToolButtonTableFunctionColumn.Items.Count > 1 Then
                    aMenu = New C1.Win.C1Ribbon.RibbonButton("Axis", Nothing)
                    AddHandler aMenu.Click, AddressOf Me.OnMenuColumnFunctionClicked
                    aMenu.Tag = QueryResult.SelectedCube
                    ToolButtonTableFunctionColumn.Items.Add(New C1.Win.C1Ribbon.RibbonSeparator)
                    ToolButtonTableFunctionColumn.Items.Add(aMenu)
                End If
            Case Else
        End Select


        ' The column menu is enabled only when it ended up with at least one item. This is
        ' independent of the row menu handled below.
        If ToolButtonTableFunctionColumn.Items.Count > 0 Then ToolButtonTableFunctionColumn.Enabled = True

        ' Row processing runs only after the column checks above passed. A missing or empty row
        ' collection exits here, leaving the row menu cleared and disabled while the column menu
        ' keeps whatever state was just set.
        If QueryResult.CPRowQueryHierarchies Is Nothing Then Exit Sub
        If QueryResult.CPRowQueryHierarchies.Count <= 0 Then Exit Sub

        ' Uses the same non-measure count as for columns to choose between the single-hierarchy
        ' branch, the multi-hierarchy branch, and no buttons at all.
        LeafDimensionRowCount = 0

        For Each hierarchy In QueryResult.CPRowQueryHierarchies
            If hierarchy.IsMeasureHierarchy = False Then
                LeafDimensionRowCount += 1
            End If
        Next

        ' The row branches repeat the column logic but wire OnMenuRowFunctionClicked and fill
        ' ToolButtonTableFunctionRow. Any change to labels, icons or Tag rules has to be made in
        ' all four copies to keep the two axes consistent.
        Select Case LeafDimensionRowCount
            Case 1
                aMenu = Nothing
                For Each hierarchy In QueryResult.CPRowQueryHierarchies
                    ' This reset keeps a measure hierarchy on the row axis from re-adding the
                    ' prior button.
                    aMenu = Nothing

                    If hierarchy.IsMeasureHierarchy = False Then
                        ' Dimension-level hierarchies on rows are labelled with the dimension
                        ' name, and their icon is chosen by standard, time or measure dimension
                        ' kind, as for columns.
                        If hierarchy.UniqueName.Equals(hierarchy.Dimension.UniqueName) Then
                            Select Case hierarchy.Dimension.IsStandardDimension
                                Case True
                                    aMenu = New C1.Win.C1Ribbon.RibbonButton(hierarchy.Dimension.Name, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionStandardHierarchy))
                                    AddHandler aMenu.Click, AddressOf Me.OnMenuRowFunctionClicked
                                Case Else
                                    If hierarchy.Dimension.IsTimeDimension Then
                                        aMenu = New C1.Win.C1Ribbon.RibbonButton(hierarchy.Dimension.Name, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionTimeHierarchy))
                                        AddHandler aMenu.Click, AddressOf Me.OnMenuRowFunctionClicked
                                    Else
                                        If hierarchy.Dimension.IsMeasureDimension Then
                                            aMenu = New C1.Win.C1Ribbon.RibbonButton(hierarchy.Dimension.Name, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionMeasureHierarchy))
                                            AddHandler aMenu.Click, AddressOf Me.OnMenuRowFunctionClicked
                                        Else
                                            aMenu = New C1.Win.C1Ribbon.RibbonButton(hierarchy.Dimension.Name, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionStandardHierarchy))
                                            AddHandler aMenu.Click, AddressOf Me.OnMenuRowFunctionClicked
                                        End If
                                    End If
                            End Select

                        Else
                            ' Removes all square brackets from the unique name for the row label.
                            ' For example, "[Geography].[City]" becomes "Geography.City".
                            tmpLabel = ""
                            tmpLabel = hierarchy.UniqueName


                            tmpLabel = Replace(tmpLabel, "[", "")
                            tmpLabel = Replace(tmpLabel, "]", "")

                            ' For rows, only stOlapServer hierarchies use their origin to choose
                            ' the icon, and unknown origins fall back to the standard level icon.
                            If hierarchy.ServerType = OlapServerType.stOlapServer Then
                                Select Case hierarchy.HierarchyOrigin
                                    Case HierarchyOriginEnum.Cohort
                                        aMenu = New C1.Win.C1Ribbon.RibbonButton(tmpLabel, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionCohortLevel))
                                        AddHandler aMenu.Click, AddressOf Me.OnMenuRowFunctionClicked
                                    Case HierarchyOriginEnum.Time
                                        aMenu = New C1.Win.C1Ribbon.RibbonButton(tmpLabel, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionTimeLevel))
                                        AddHandler aMenu.Click, AddressOf Me.OnMenuRowFunctionClicked

                                    Case HierarchyOriginEnum.Standard
                                        aMenu = New C1.Win.C1Ribbon.RibbonButton(tmpLabel, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionStandardLevel))
                                        AddHandler aMenu.Click, AddressOf Me.OnMenuRowFunctionClicked
                                    Case Else
                                        aMenu = New C1.Win.C1Ribbon.RibbonButton(tmpLabel, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionStandardLevel))
                                        AddHandler aMenu.Click, AddressOf Me.OnMenuRowFunctionClicked
                                End Select

                            Else
                                aMenu = New C1.Win.C1Ribbon.RibbonButton(tmpLabel, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionLevel))
                                AddHandler aMenu.Click, AddressOf Me.OnMenuRowFunctionClicked
                            End If

                        End If
                    End If

                    ' Adds the row button with its hierarchy in Tag, just as the column branch
                    ' does.
                    If Not aMenu Is Nothing Then
                        aMenu.Tag = hierarchy
                        ToolButtonTableFunctionRow.Items.Add(aMenu)
                    End If

                Next hierarchy

                ' A row axis whose only hierarchy produced the only button gets the selected cube
                ' in Tag instead of the hierarchy. If a measure hierarchy also sits on rows, Count
                ' is 2 and no swap happens.
                If ToolButtonTableFunctionRow.Items.Count = 1 AndAlso QueryResult.CPRowQueryHierarchies.Count = 1 Then
                    ToolButtonTableFunctionRow.Items(0).Tag = QueryResult.SelectedCube
                End If

            ' Two or more non-measure row hierarchies each get a button, followed by an "Axis"
            ' entry.
            Case Is > 1
                For Each hierarchy In QueryResult.CPRowQueryHierarchies
                    aMenu = Nothing

                    If hierarchy.IsMeasureHierarchy = False Then
                        If hierarchy.UniqueName.Equals(hierarchy.Dimension.UniqueName) Then
                            Select Case hierarchy.Dimension.IsStandardDimension
                                Case True
                                    aMenu = New C1.Win.C1Ribbon.RibbonButton(hierarchy.Dimension.Name, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionStandardHierarchy))
                                    AddHandler aMenu.Click, AddressOf Me.OnMenuRowFunctionClicked
                                Case Else
                                    If hierarchy.Dimension.IsTimeDimension Then
                                        aMenu = New C1.Win.C1Ribbon.RibbonButton(hierarchy.Dimension.Name, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionTimeHierarchy))
                                        AddHandler aMenu.Click, AddressOf Me.OnMenuRowFunctionClicked
                                    Else
                                        If hierarchy.Dimension.IsMeasureDimension Then
                                            aMenu = New C1.Win.C1Ribbon.RibbonButton(hierarchy.Dimension.Name, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionMeasureHierarchy))
                                            AddHandler aMenu.Click, AddressOf Me.OnMenuRowFunctionClicked
                                        Else
                                            aMenu = New C1.Win.C1Ribbon.RibbonButton(hierarchy.Dimension.Name, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionStandardHierarchy))
                                            AddHandler aMenu.Click, AddressOf Me.OnMenuRowFunctionClicked
                                        End If
                                    End If
                            End Select

                        Else
                            tmpLabel = ""
                            tmpLabel = hierarchy.UniqueName

                            tmpLabel = Replace(tmpLabel, "[", "")
                            tmpLabel = Replace(tmpLabel, "]", "")

                            If hierarchy.ServerType = OlapServerType.stOlapServer Then
                                Select Case hierarchy.HierarchyOrigin
                                    Case HierarchyOriginEnum.Cohort
                                        aMenu = New C1.Win.C1Ribbon.RibbonButton(tmpLabel, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionCohortLevel))
                                        AddHandler aMenu.Click, AddressOf Me.OnMenuRowFunctionClicked
                                    Case HierarchyOriginEnum.Time
                                        aMenu = New C1.Win.C1Ribbon.RibbonButton(tmpLabel, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionTimeLevel))
                                        AddHandler aMenu.Click, AddressOf Me.OnMenuRowFunctionClicked

                                    Case HierarchyOriginEnum.Standard
                                        aMenu = New C1.Win.C1Ribbon.RibbonButton(tmpLabel, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionStandardLevel))
                                        AddHandler aMenu.Click, AddressOf Me.OnMenuRowFunctionClicked
                                    Case Else
                                        aMenu = New C1.Win.C1Ribbon.RibbonButton(tmpLabel, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionStandardLevel))
                                        AddHandler aMenu.Click, AddressOf Me.OnMenuRowFunctionClicked
                                End Select

                            Else
                                aMenu = New C1.Win.C1Ribbon.RibbonButton(tmpLabel, Me.ImageList16Olap.Images(DimensionImageType.dtDimensionLevel))
                                AddHandler aMenu.Click, AddressOf Me.OnMenuRowFunctionClicked
                            End If

                        End If
                    End If

                    If Not aMenu Is Nothing Then
                        aMenu.Tag = hierarchy
                        ToolButtonTableFunctionRow.Items.Add(aMenu)
                    End If

                Next hierarchy
                ' Adds a separator and an image-less "Axis" button tagged with the selected cube.
                ' Its click is handled by the same row handler as the per-hierarchy buttons.
                If ToolButtonTableFunctionRow.Items.Count > 1 Then
                    aMenu = New C1.Win.C1Ribbon.RibbonButton("Axis", Nothing)
                    AddHandler aMenu.Click, AddressOf Me.OnMenuRowFunctionClicked
                    aMenu.Tag = QueryResult.SelectedCube

                    ToolButtonTableFunctionRow.Items.Add(New C1.Win.C1Ribbon.RibbonSeparator)
                    ToolButtonTableFunctionRow.Items.Add(aMenu)

                End If

            Case Else
        End Select

        ' The row menu is enabled only if at least one button was added. An axis holding only
        ' measure hierarchies leaves it disabled.
        If ToolButtonTableFunctionRow.Items.Count > 0 Then ToolButtonTableFunctionRow.Enabled = True
    End Sub

End Class
End Namespace
