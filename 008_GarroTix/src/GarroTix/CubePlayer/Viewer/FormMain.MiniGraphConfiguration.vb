' Keeps each measure's ribbon group and its mini graph configuration in step, one group per
' measure, found by the measure name in its Tag. The gallery handler is the entry point: static
' report windows go to the _Static handler, other windows first reset the grid to plain query
' results and then call MiniGraph_Reconfigure. MiniGraph_SetMenuState writes a configuration into
' the group's buttons, and the FromMenu functions read the same buttons back into a configuration.
' Both sides rely on one fixed item layout: gallery at 0, toggles for min/max Y, merge rows, merge
' columns, stack, invert and grayscale at 2 to 7, and size, scale and values at 8 to 10.
Imports GarroTix.Forms.MSOlap80.ControlBase
Imports mdl = GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports SwitchConstants = GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Forms.Base
Imports C1.Win.C1Preview
Imports GarroTix.Utility
Imports GarroTix.Orion.Applications
Imports GarroTix.Orion.Core
Imports GarroTix.Orion
Imports GarroTix.Utility.Extensions
Imports System.IO.Path
Imports System.Collections.Generic
Imports GarroTixFileLibrary
Imports GarroTix.Utility.Odbc
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.Constants
Imports System.Security.Principal
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.Providers
Imports C1.Win.C1Ribbon
Imports System.ComponentModel
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain

    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
    Implements SwitchConstants.ILocalization
    Implements GarroTix.Orion.Applications.IApplication
    Implements GarroTix.Orion.Core.IParticle

#Region " Variables "
    '============================================================================================
    '-- Ribbon form few tabs :) 
    '============================================================================================
    Private varBlockMGLoadDefaults As Boolean
#End Region

    ''' <summary>
    ''' Takes two kinds of sender: a String holding a group tag, for an initialization run, or the
    ''' RibbonGallery the user picked from. Any other sender only gets the results reset below and
    ''' nothing else.
    ''' </summary>
    Public Sub MiniGraph_MenuGaleryIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try
            ' Static report windows get the untouched sender and arguments, so none of the reset
            ' or reconfigure work below runs for them.
            If IsItStatic Then

                MiniGraph_MenuGaleryIndexChanged_Static(sender, e)

            Else

                Dim GColor As C1.Win.C1Ribbon.RibbonGallery = Nothing
                Dim varGroupMenuTag As String = ""
                Dim ribbonGroup As C1.Win.C1Ribbon.RibbonGroup

                ' A string sender rebuilds the whole mini graph menu first, then stands in for a
                ' click on that group's gallery.
                If TypeOf sender Is String Then

                    ' It is initialize run ......
                    MiniGraph_InitializeMenu()

                    ' Re assign
                    For Each ribbonGroup In RTMeasures.Groups
                        ' Groups without a Tag are skipped, and the first group whose Tag text
                        ' equals the string wins. If none matches, sender stays a String, and the
                        ' tail below resets the results but reconfigures nothing.
                        If Not ribbonGroup.Tag Is Nothing Then
                            If ribbonGroup.Tag.ToString = sender.ToString Then
                                ' Swaps in item 0, the gallery, so the shared tail below treats it
                                ' like a gallery event, but without a picked kind.
                                sender = ribbonGroup.Items(0)
                                Exit For
                            End If
                        End If
                    Next

                ElseIf TypeOf sender Is C1.Win.C1Ribbon.RibbonGallery Then

                    GColor = CType(sender, C1.Win.C1Ribbon.RibbonGallery)
                    Dim varTag As String = ""

                    ' The selected gallery item's Tag carries the kind string, passed on as the
                    ' third argument. With no selected item this throws and ends in the Catch.
                    varTag = CType(GColor.SelectedItem, RibbonItem).Tag.ToString

                    varGroupMenuTag = CType(GColor, RibbonItem).Group.Tag.ToString ' because of number measures

                    ' Mini graphs are drawn on the plain results (QueryResults, as SetMiniGraph
                    ' asks): only another view is reset to them, which drops every measure's graph.
                    If Not CType(ActiveCubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).ResultsMode = GridResultsModeEnum.QueryResults Then
                        OnMenuTableResultsDisplayQueryResults(Me, New System.EventArgs())
                    End If
                    ' The second argument is left at its default and only the kind is passed; the
                    ' group tag picks the measure.
                    MiniGraph_Reconfigure(varGroupMenuTag, , varTag)

                    ' Returning here keeps the tail below from reconfiguring the same group a
                    ' second time without the kind.
                    Exit Sub

                End If

                ' Same reset as in the gallery branch, reached here after an initialization run or
                ' with an unrecognised sender.
                If Not CType(ActiveCubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).ResultsMode = GridResultsModeEnum.QueryResults Then
                    OnMenuTableResultsDisplayQueryResults(Me, New System.EventArgs())
                End If

                ' Only true when the tag lookup above found a group whose item 0 is a gallery.
                If TypeOf sender Is C1.Win.C1Ribbon.RibbonGallery Then

                    GColor = CType(sender, C1.Win.C1Ribbon.RibbonGallery)
                    varGroupMenuTag = CType(GColor, RibbonItem).Group.Tag.ToString ' because of number measures
                    ' Reconfigures with the measure's tag alone, so no new kind is applied on an
                    ' initialization run.
                    MiniGraph_Reconfigure(varGroupMenuTag)
                End If

            End If

        Catch ex As Exception
            ' Every exception from either path, including a missing Tag or selected item, is
            ' handed to Ostalo.E rather than raised to the ribbon.
            Ostalo.E(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True unless some measure has a Display whose MiniGraphType is not NA. Measures with
    ''' no Display are ignored, and an empty collection gives True.
    ''' </summary>
    Private Function MiniGraph_CheckIfAllNumberic(ByVal qms As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures) As Boolean
        Dim result As Boolean = True
        Dim qm As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
        For Each qm In qms
            If Not qm.Display Is Nothing Then
                ' The first measure carrying a real mini graph type settles the answer, so the
                ' loop stops there.
                If Not qm.Display.MiniGraphType = MiniGraph.MiniGraphType.NA Then
                    result = False
                    Exit For
                End If
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Pushes one measure's configuration into its ribbon group. A Nothing configuration leaves
    ''' every toggle unpressed and disabled, because all the defaults below are False.
    ''' </summary>
    Public Sub MiniGraph_SetMenuState(ByVal measureName As String, ByVal measureConfiguration As MiniGraph.IMiniGraphConfiguration)
        Dim varRibbonGroup As RibbonGroup = MiniGraph_FindGroup(measureName)
        Dim varCurrentGalary As RibbonGallery = varRibbonGroup.Items(0)
        Dim varCurrentGraphTypeStr As String = Nothing

        ' The group stays disabled until every item has been set, and is enabled again at the end.
        varRibbonGroup.Enabled = False

        'Default States
        Dim state_pack_cfg As Boolean = False
        Dim state_min_max_y As Boolean = False
        Dim state_merge_rows As Boolean = False
        Dim state_merge_columns As Boolean = False
        Dim state_stack As Boolean = False
        Dim state_invert As Boolean = False

        Dim state_min_max_y_enabled As Boolean = False
        Dim state_merge_rows_enabled As Boolean = False
        Dim state_merge_columns_enabled As Boolean = False
        Dim state_stack_enabled As Boolean = False
        Dim state_invert_enabled As Boolean = False
        Dim state_grayscale As Boolean = False
        Dim state_grayscale_enabled As Boolean = False
        Dim state_size_enabled As Boolean = False
        Dim state_scale_enabled As Boolean = False
        Dim state_values_enabled As Boolean = False

        ' The preset toggle is pressed only when AKString is exactly "MGPreset"; the configuration
        ' plays no part in it.
        If AKString = "MGPreset" Then
            state_pack_cfg = True
        End If
        ' Matches a configuration that exists, has no version above 0 and has type NA, which the
        ' code treats as a new mini graph. Stamping version 1 makes later reads take MergeColumns
        ' as stored, and here it is forced to False.
        If Not (measureConfiguration Is Nothing OrElse measureConfiguration.GetValue(Of Integer)("version") > 0 OrElse measureConfiguration.MiniGraphType <> MiniGraph.MiniGraphType.NA) Then
            'Set version so that default MergeColumns it will be used
            measureConfiguration.SetValue("version", 1)
            measureConfiguration.MergeColumns = False
        End If

        ' Same test as above. Once the version stamp reads back as 1 it fails, so even a new
        ' configuration falls through to the ElseIf and is loaded.
        If Not (measureConfiguration Is Nothing OrElse measureConfiguration.GetValue(Of Integer)("version") > 0 OrElse measureConfiguration.MiniGraphType <> MiniGraph.MiniGraphType.NA) Then
            'Don't change menu
        ElseIf Not measureConfiguration Is Nothing Then
            ' The kind string stored under "cp_graph_type" decides which controls the Select below
            ' disables. If it was never set it is Nothing and takes Case Else.
            varCurrentGraphTypeStr = measureConfiguration.GetValue(Of String)("cp_graph_type")

            state_min_max_y = measureConfiguration.GetValue(Of Boolean)("min_max_y")
            state_merge_rows = measureConfiguration.MergeRows

            ' Any configuration with a version above 0 uses its stored MergeColumns. An
            ' unversioned Line graph, say, reaches the Else and also uses it, while an unversioned
            ' NA one gets False.
            If measureConfiguration.GetValue(Of Integer)("version") > 0 Then
                state_merge_columns = measureConfiguration.MergeColumns
            ElseIf measureConfiguration.MiniGraphType = MiniGraph.MiniGraphType.NA Then ' This is new mini graph
                state_merge_columns = False
            Else
                state_merge_columns = measureConfiguration.MergeColumns
            End If

            state_stack = measureConfiguration.Stacked
            state_invert = measureConfiguration.Inverted
            state_grayscale = measureConfiguration.Grayscale

            ' Every control starts enabled once a configuration exists, and the Select only turns
            ' some off. An unlisted kind therefore leaves all nine enabled.
            state_min_max_y_enabled = True
            state_merge_rows_enabled = True
            state_merge_columns_enabled = True
            state_stack_enabled = True
            state_invert_enabled = True
            state_grayscale_enabled = True
            state_size_enabled = True
            state_scale_enabled = True
            state_values_enabled = True

            ' For example, "numeric" turns off min/max Y, stack, invert, grayscale and scale,
            ' while the merges, values and size stay on. "pin" turns off only stack.
            Select Case varCurrentGraphTypeStr
                Case "data_bar", "data_bar_percent"
                    state_min_max_y_enabled = False
                    state_merge_rows_enabled = True
                    state_merge_columns_enabled = True
                    state_stack_enabled = False
                    state_invert_enabled = False
                Case "bar_horizontal"
                    state_min_max_y_enabled = False
                    state_stack_enabled = False
                    state_invert_enabled = False
                Case "numeric"
                    state_min_max_y_enabled = False
                    state_merge_rows_enabled = True
                    state_merge_columns_enabled = True
                    state_stack_enabled = False
                    state_invert_enabled = False
                    state_grayscale_enabled = False
                    state_scale_enabled = False
                    state_values_enabled = True
                Case "pin"
                    state_stack_enabled = False
                Case Else
            End Select

        End If

        ' Items 2 to 7 are toggle buttons that get both a pressed and an enabled state, so this
        ' layout must match the indexes the FromMenu functions read.
        CType(varRibbonGroup.Items(2), C1.Win.C1Ribbon.RibbonToggleButton).Pressed = state_min_max_y
        CType(varRibbonGroup.Items(2), C1.Win.C1Ribbon.RibbonItem).Enabled = state_min_max_y_enabled ' Min / max Y

        CType(varRibbonGroup.Items(3), C1.Win.C1Ribbon.RibbonToggleButton).Pressed = state_merge_rows
        CType(varRibbonGroup.Items(3), C1.Win.C1Ribbon.RibbonItem).Enabled = state_merge_rows_enabled ' Merge rows

        CType(varRibbonGroup.Items(4), C1.Win.C1Ribbon.RibbonToggleButton).Pressed = state_merge_columns
        CType(varRibbonGroup.Items(4), C1.Win.C1Ribbon.RibbonItem).Enabled = state_merge_columns_enabled ' Merge columns  

        CType(varRibbonGroup.Items(5), C1.Win.C1Ribbon.RibbonToggleButton).Pressed = state_stack
        CType(varRibbonGroup.Items(5), C1.Win.C1Ribbon.RibbonItem).Enabled = state_stack_enabled ' Stack

        CType(varRibbonGroup.Items(6), C1.Win.C1Ribbon.RibbonToggleButton).Pressed = state_invert
        CType(varRibbonGroup.Items(6), C1.Win.C1Ribbon.RibbonItem).Enabled = state_invert_enabled ' Invert

        CType(varRibbonGroup.Items(7), C1.Win.C1Ribbon.RibbonToggleButton).Pressed = state_grayscale
        CType(varRibbonGroup.Items(7), C1.Win.C1Ribbon.RibbonItem).Enabled = state_grayscale_enabled ' Grayscale

        ' Items 8 to 10 are only enabled or disabled here. Item 1 is never touched by this method.
        CType(varRibbonGroup.Items(8), C1.Win.C1Ribbon.RibbonItem).Enabled = state_size_enabled ' Size
        CType(varRibbonGroup.Items(9), C1.Win.C1Ribbon.RibbonItem).Enabled = state_scale_enabled ' Scale
        CType(varRibbonGroup.Items(10), C1.Win.C1Ribbon.RibbonItem).Enabled = state_values_enabled ' Values

        'This is save default as Preset state
        varBlockMGLoadDefaults = True
        rbtMGLoadDefaults.Pressed = state_pack_cfg
        varBlockMGLoadDefaults = False

        varRibbonGroup.Enabled = True
    End Sub

    ''' <summary>
    ''' Same work as MiniGraph_SetMenuState for static report windows. The one difference is that
    ''' the "numeric" kind also disables the Size item.
    ''' </summary>
    Public Sub MiniGraph_SetMenuState_Static(ByVal measureName As String, ByVal measureConfiguration As MiniGraph.IMiniGraphConfiguration)
        Dim varRibbonGroup As RibbonGroup = MiniGraph_FindGroup(measureName)
        Dim varCurrentGalary As RibbonGallery = varRibbonGroup.Items(0)
        Dim varCurrentGraphTypeStr As String = Nothing

        ' The group is disabled while its items are rewritten and enabled again at the end, just
        ' as in the non-static method.
        varRibbonGroup.Enabled = False

        'Default States
        Dim state_pack_cfg As Boolean = False
        Dim state_min_max_y As Boolean = False
        Dim state_merge_rows As Boolean = False
        Dim state_merge_columns As Boolean = False
        Dim state_stack As Boolean = False
        Dim state_invert As Boolean = False

        Dim state_min_max_y_enabled As Boolean = False
        Dim state_merge_rows_enabled As Boolean = False
        Dim state_merge_columns_enabled As Boolean = False
        Dim state_stack_enabled As Boolean = False
        Dim state_invert_enabled As Boolean = False
        Dim state_grayscale As Boolean = False
        Dim state_grayscale_enabled As Boolean = False
        Dim state_size_enabled As Boolean = False
        Dim state_scale_enabled As Boolean = False
        Dim state_values_enabled As Boolean = False

        If AKString = "MGPreset" Then
            state_pack_cfg = True
        End If
        ' A new NA configuration is stamped with version 1 and MergeColumns False, exactly as in
        ' the non-static method.
        If Not (measureConfiguration Is Nothing OrElse measureConfiguration.GetValue(Of Integer)("version") > 0 OrElse measureConfiguration.MiniGraphType <> MiniGraph.MiniGraphType.NA) Then
            'Set version so that default MergeColumns it will be used
            measureConfiguration.SetValue("version", 1)
            measureConfiguration.MergeColumns = False
        End If

        If Not (measureConfiguration Is Nothing OrElse measureConfiguration.GetValue(Of Integer)("version") > 0 OrElse measureConfiguration.MiniGraphType <> MiniGraph.MiniGraphType.NA) Then
            'Don't change menu
        ElseIf Not measureConfiguration Is Nothing Then
            varCurrentGraphTypeStr = measureConfiguration.GetValue(Of String)("cp_graph_type")

            state_min_max_y = measureConfiguration.GetValue(Of Boolean)("min_max_y")
            state_merge_rows = measureConfiguration.MergeRows

            If measureConfiguration.GetValue(Of Integer)("version") > 0 Then
                state_merge_columns = measureConfiguration.MergeColumns
            ElseIf measureConfiguration.MiniGraphType = MiniGraph.MiniGraphType.NA Then ' This is new mini graph
                state_merge_columns = False
            Else
                state_merge_columns = measureConfiguration.MergeColumns
            End If

            state_stack = measureConfiguration.Stacked
            state_invert = measureConfiguration.Inverted
            state_grayscale = measureConfiguration.Grayscale

            state_min_max_y_enabled = True
            state_merge_rows_enabled = True
            state_merge_columns_enabled = True
            state_stack_enabled = True
            state_invert_enabled = True
            state_grayscale_enabled = True
            state_size_enabled = True
            state_scale_enabled = True
            state_values_enabled = True

            Select Case varCurrentGraphTypeStr
                Case "data_bar", "data_bar_percent"
                    state_min_max_y_enabled = False
                    state_merge_rows_enabled = True
                    state_merge_columns_enabled = True
                    state_stack_enabled = False
                    state_invert_enabled = False
                Case "bar_horizontal"
                    state_min_max_y_enabled = False
                    state_stack_enabled = False
                    state_invert_enabled = False
                Case "numeric"
                    state_min_max_y_enabled = False
                    state_merge_rows_enabled = True
                    state_merge_columns_enabled = True
                    state_stack_enabled = False
                    state_invert_enabled = False
                    state_grayscale_enabled = False
                    ' Only in the static variant does "numeric" turn off Size (item 8).
                    state_size_enabled = False
                    state_scale_enabled = False
                    state_values_enabled = True
                Case "pin"
                    state_stack_enabled = False
                Case Else
            End Select

        End If

        CType(varRibbonGroup.Items(2), C1.Win.C1Ribbon.RibbonToggleButton).Pressed = state_min_max_y
        CType(varRibbonGroup.Items(2), C1.Win.C1Ribbon.RibbonItem).Enabled = state_min_max_y_enabled ' Min / max Y

        CType(varRibbonGroup.Items(3), C1.Win.C1Ribbon.RibbonToggleButton).Pressed = state_merge_rows
        CType(varRibbonGroup.Items(3), C1.Win.C1Ribbon.RibbonItem).Enabled = state_merge_rows_enabled ' Merge rows

        CType(varRibbonGroup.Items(4), C1.Win.C1Ribbon.RibbonToggleButton).Pressed = state_merge_columns
        CType(varRibbonGroup.Items(4), C1.Win.C1Ribbon.RibbonItem).Enabled = state_merge_columns_enabled ' Merge columns  

        CType(varRibbonGroup.Items(5), C1.Win.C1Ribbon.RibbonToggleButton).Pressed = state_stack
        CType(varRibbonGroup.Items(5), C1.Win.C1Ribbon.RibbonItem).Enabled = state_stack_enabled ' Stack

        CType(varRibbonGroup.Items(6), C1.Win.C1Ribbon.RibbonToggleButton).Pressed = state_invert
        CType(varRibbonGroup.Items(6), C1.Win.C1Ribbon.RibbonItem).Enabled = state_invert_enabled ' Invert

        CType(varRibbonGroup.Items(7), C1.Win.C1Ribbon.RibbonToggleButton).Pressed = state_grayscale
        CType(varRibbonGroup.Items(7), C1.Win.C1Ribbon.RibbonItem).Enabled = state_grayscale_enabled ' Grayscale

        CType(varRibbonGroup.Items(8), C1.Win.C1Ribbon.RibbonItem).Enabled = state_size_enabled ' Size
        CType(varRibbonGroup.Items(9), C1.Win.C1Ribbon.RibbonItem).Enabled = state_scale_enabled ' Scale
        CType(varRibbonGroup.Items(10), C1.Win.C1Ribbon.RibbonItem).Enabled = state_values_enabled ' Values

        'This is save default as Preset state
        varBlockMGLoadDefaults = True
        ' varBlockMGLoadDefaults is True only around this assignment, mirroring the non-static
        ' method.
        rbtMGLoadDefaults.Pressed = state_pack_cfg
        varBlockMGLoadDefaults = False

        varRibbonGroup.Enabled = True
    End Sub

    ''' <summary>
    ''' Hands the arguments straight to the shared MiniGraphConfigurator.CreateDefault and returns a
    ''' fresh configuration.
    ''' </summary>
    Public Function MiniGraph_CreateMiniGraphConfiguration_Default(ByVal measureName As String, ByVal cmd_graphType As String, ByVal MeasureMax As Double, ByVal MeasureMin As Double) As MiniGraph.IMiniGraphConfiguration
        Dim defaultConfigurator As New MiniGraphConfigurator
        Return MiniGraphConfigurator.CreateDefault(measureName, cmd_graphType, MeasureMax, MeasureMin)
    End Function

    ''' <summary>
    ''' Passes the existing configuration and saved chart text on to
    ''' MiniGraphConfigurator.CreateDefault_Only.
    ''' </summary>
    Private Function MiniGraph_CreateMiniGraphConfiguration_Default_Only(ByVal OldCfg As MiniGraph.IMiniGraphConfiguration, ByVal measureName As String, ByVal cmd_graphType As String, ByVal MeasureMax As Double, ByVal MeasureMin As Double, Optional ByVal savedGraphSettings As String = Nothing) As MiniGraph.IMiniGraphConfiguration
        Dim defaultConfigurator As New MiniGraphConfigurator
        Return MiniGraphConfigurator.CreateDefault_Only(OldCfg, measureName, cmd_graphType, MeasureMax, MeasureMin, savedGraphSettings)
    End Function

    ''' <summary>
    ''' Builds a fresh default configuration and then overlays it with the pressed states of toggles
    ''' 2 to 7 in the measure's group. It does not set the kind or Key itself.
    ''' </summary>
    Public Function MiniGraph_CreateMiniGraphConfiguration_FromMenu(ByVal measureName As String, ByVal cmd_graphType As String, ByVal MeasureMax As Double, ByVal MeasureMin As Double, Optional ByVal savedGraphSettings As String = Nothing) As MiniGraph.IMiniGraphConfiguration
        Dim cfg As MiniGraph.IMiniGraphConfiguration = MiniGraph_CreateMiniGraphConfiguration_Default(measureName, cmd_graphType, MeasureMax, MeasureMin)
        Dim RG As C1.Win.C1Ribbon.RibbonGroup = MiniGraph_FindGroup(measureName)

        Dim min_max_y As Boolean = False
        Dim miniGraphMergeRowsBtn As Boolean = False
        Dim miniGraphMergeColumnsBtn As Boolean = False
        Dim stack As Boolean = False
        Dim invert As Boolean = False
        Dim Grayscale As Boolean = False
        Dim single_serie_negative_points_in_red As Boolean = True

        ' These indexes must match the ones MiniGraph_SetMenuState writes, or a round trip would
        ' swap settings.
        min_max_y = CType(RG.Items(2), C1.Win.C1Ribbon.RibbonToggleButton).Pressed
        miniGraphMergeRowsBtn = CType(RG.Items(3), C1.Win.C1Ribbon.RibbonToggleButton).Pressed
        miniGraphMergeColumnsBtn = CType(RG.Items(4), C1.Win.C1Ribbon.RibbonToggleButton).Pressed
        stack = CType(RG.Items(5), C1.Win.C1Ribbon.RibbonToggleButton).Pressed
        invert = CType(RG.Items(6), C1.Win.C1Ribbon.RibbonToggleButton).Pressed
        Grayscale = CType(RG.Items(7), C1.Win.C1Ribbon.RibbonToggleButton).Pressed


        cfg.SetValue("measure", measureName)
        cfg.SetValue("min_max_y", min_max_y)
        ' Always True here; no ribbon item controls it.
        cfg.SetValue("single_serie_negative_points_in_red", single_serie_negative_points_in_red)
        ' Version 1 makes MiniGraph_SetMenuState read MergeColumns as stored instead of treating
        ' the configuration as new.
        cfg.SetValue("version", 1)
        If Not savedGraphSettings Is Nothing Then
            ' The saved chart text is loaded into a throwaway chart, given the toggled stack and
            ' invert values, and serialized back, so SavedGraph agrees with the Stacked and
            ' Inverted flags set below. With no saved text, SavedGraph is left as the default gave
            ' it.
            Using temp As New C1.Win.C1Chart.C1Chart
                temp.LoadChartFromString(savedGraphSettings)
                ' Only the first chart group gets the Stacked value.
                temp.ChartGroups(0).Stacked = stack
                temp.ChartArea.Inverted = invert
                savedGraphSettings = temp.SaveChartToString
            End Using
            cfg.SavedGraph = savedGraphSettings
        End If

        ' Merge and grayscale come straight from the toggles. Size, scale and values (items 8 to
        ' 10) are not read.
        cfg.MergeRows = miniGraphMergeRowsBtn
        cfg.MergeColumns = miniGraphMergeColumnsBtn
        cfg.Grayscale = Grayscale
        cfg.Stacked = stack
        cfg.Inverted = invert


        Return cfg

    End Function

    ''' <summary>
    ''' Changes and returns the same configuration object it is given rather than building a new
    ''' one, so callers holding OldCfg see every change.
    ''' </summary>
    Private Function MiniGraph_CreateMiniGraphConfiguration_FromMenu_Only(ByVal OldCfg As MiniGraph.IMiniGraphConfiguration, ByVal measureName As String, ByVal cmd_graphType As String, ByVal MeasureMax As Double, ByVal MeasureMin As Double, Optional ByVal savedGraphSettings As String = Nothing) As MiniGraph.IMiniGraphConfiguration
        Dim varMiniGraphType As MiniGraph.MiniGraphType
        Dim RG As C1.Win.C1Ribbon.RibbonGroup = MiniGraph_FindGroup(measureName)

        Dim min_max_y As Boolean = False
        Dim miniGraphMergeRowsBtn As Boolean = False
        Dim miniGraphMergeColumnsBtn As Boolean = False
        Dim stack As Boolean = False
        Dim invert As Boolean = False
        Dim Grayscale As Boolean = False
        Dim single_serie_negative_points_in_red As Boolean = True

        ' Several kinds share one type: "bar", "bar_stacked" and "bar_horizontal" give Bar, "pin"
        ' gives Line, and "numeric" gives NA. An unlisted kind leaves the variable at the enum's
        ' zero value.
        Select Case cmd_graphType
            Case "numeric" : varMiniGraphType = MiniGraph.MiniGraphType.NA
            Case "bar" : varMiniGraphType = MiniGraph.MiniGraphType.Bar
            Case "bar_stacked" : varMiniGraphType = MiniGraph.MiniGraphType.Bar
            Case "bar_horizontal" : varMiniGraphType = MiniGraph.MiniGraphType.Bar
            Case "line" : varMiniGraphType = MiniGraph.MiniGraphType.Line
            Case "area" : varMiniGraphType = MiniGraph.MiniGraphType.Area
            Case "data_bar" : varMiniGraphType = MiniGraph.MiniGraphType.DataBar
            Case "data_bar_percent" : varMiniGraphType = MiniGraph.MiniGraphType.DataBar
            Case "pin" : varMiniGraphType = MiniGraph.MiniGraphType.Line
        End Select
        ' The type is written before the toggles are read, so it is set even though the ribbon
        ' state plays no part in it.
        OldCfg.MiniGraphType = varMiniGraphType

        ' The same item indexes as MiniGraph_CreateMiniGraphConfiguration_FromMenu and the
        ' SetMenuState methods.
        min_max_y = CType(RG.Items(2), C1.Win.C1Ribbon.RibbonToggleButton).Pressed
        miniGraphMergeRowsBtn = CType(RG.Items(3), C1.Win.C1Ribbon.RibbonToggleButton).Pressed
        miniGraphMergeColumnsBtn = CType(RG.Items(4), C1.Win.C1Ribbon.RibbonToggleButton).Pressed
        stack = CType(RG.Items(5), C1.Win.C1Ribbon.RibbonToggleButton).Pressed
        invert = CType(RG.Items(6), C1.Win.C1Ribbon.RibbonToggleButton).Pressed
        Grayscale = CType(RG.Items(7), C1.Win.C1Ribbon.RibbonToggleButton).Pressed


        OldCfg.SetValue("measure", measureName)
        OldCfg.SetValue("min_max_y", min_max_y)
        ' The Key becomes the type name, so "bar_horizontal" is stored under the Key "Bar".
        OldCfg.Key = varMiniGraphType.ToString
        ' The kind picked names the configuration, as CreateDefault names it: the menu state, the
        ' settings dialog and the data bar's percent label read it.
        OldCfg.SetValue("cp_graph_type", cmd_graphType)
        ' Stamped so a later MiniGraph_SetMenuState reads MergeColumns as stored.
        OldCfg.SetValue("version", 1)
        ' As in the FromMenu function, the saved chart is rewritten through a temporary chart so
        ' its stacked and inverted state follows the toggles.
        If Not savedGraphSettings Is Nothing Then
            Using temp As New C1.Win.C1Chart.C1Chart
                temp.LoadChartFromString(savedGraphSettings)
                temp.ChartGroups(0).Stacked = stack
                temp.ChartArea.Inverted = invert
                savedGraphSettings = temp.SaveChartToString
            End Using
            OldCfg.SavedGraph = savedGraphSettings
        End If

        ' Merge, grayscale, stack and invert overwrite whatever OldCfg held before.
        OldCfg.MergeRows = miniGraphMergeRowsBtn
        OldCfg.MergeColumns = miniGraphMergeColumnsBtn
        OldCfg.Grayscale = Grayscale
        OldCfg.Stacked = stack
        OldCfg.Inverted = invert


        Return OldCfg
    End Function

    ''' <summary>
    ''' Reads MG_Use_Members from the active document's table source, for the designer, results and
    ''' dashboard windows. Every other window gives False.
    ''' </summary>
    Private ReadOnly Property MG_Use_Members() As Boolean
        Get
            ' This is an exact type comparison, so a window derived from one of these forms falls
            ' to the Else and gets False, unlike the TypeOf test in IsItStatic.
            If ActiveDocumentType Is GetType(FormQueryDesignerSource) Then
                With DirectCast(ActiveDocument, FormQueryDesignerSource)
                    ' With no table source, the Get ends without a Return and the property yields
                    ' the Boolean default, False.
                    If Not .CubePlayerResultsTableSource Is Nothing Then
                        Return CType(.CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).MG_Use_Members
                    End If
                End With
            ElseIf ActiveDocumentType Is GetType(FormQueryResultsSource) Then
                With DirectCast(ActiveDocument, FormQueryResultsSource)
                    If Not .CubePlayerResultsTableSource Is Nothing Then
                        Return CType(.CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).MG_Use_Members
                    End If
                End With
            ElseIf ActiveDocumentType Is GetType(FormQueryDashboardSource) Then
                With DirectCast(ActiveDocument, FormQueryDashboardSource)
                    If Not .CubePlayerResultsTableSource Is Nothing Then
                        Return CType(.CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).MG_Use_Members
                    End If
                End With
            ElseIf ActiveDocumentType Is GetType(FormQueryStaticReportSingleSource) Then
                'Will be false
                Return False
            ElseIf ActiveDocumentType Is GetType(FormQueryStaticReportSingleSource) Then
                Return False
            Else
                Return False
            End If

        End Get
    End Property

    ''' <summary>
    ''' Covers both single and multi source static reports; these route the gallery handler to the
    ''' _Static methods. The main window opens them as its own windows derived from these.
    ''' </summary>
    Private ReadOnly Property IsItStatic() As Boolean
        Get
            ' TypeOf also matches subclasses, which is what lets the derived report windows count
            ' as static.
            If TypeOf ActiveDocument Is GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryStaticReportSingleSource Then
                Return True
            ElseIf TypeOf ActiveDocument Is GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryStaticReportMultiSource Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' The ribbon command only rebuilds the mini graph menu, the same call the gallery handler
    ''' makes on an initialization run.
    ''' </summary>
    Public Sub OnMenuTableResultsDisplayMiniGraph(ByVal sender As Object, ByVal e As EventArgs)
        MiniGraph_InitializeMenu()
    End Sub

End Class
End Namespace
