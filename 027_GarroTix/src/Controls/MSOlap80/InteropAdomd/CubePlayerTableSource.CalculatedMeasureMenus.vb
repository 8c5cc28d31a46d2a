' Builds the drop-down under menuCreateMeasure that offers calculated measures for one clicked
' cell member of the cube player table. It groups simple, ratio, difference, percent-in-set,
' percent-in-series, rank, sum and average calculations. Which groups and entries appear depends
' on four things: the member's table axis index, how many query axes and measures QueryTableResult
' holds, the non-measure hierarchies passed in, and whether the designer check succeeds. Each
' clickable entry carries its input in Tag, either the cell member or a hierarchy, so the click
' handlers elsewhere in the class read it from the sender. The class state read here includes the
' designer flag and the hasSumRight/hasSumBottom/hasAvgRight/hasAvgBottom flags.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryResult

Imports System.Enum
Imports System.Diagnostics.Debug

Imports GarroTix.Common.Tooltips

Imports Microsoft
Imports Microsoft.AnalysisServices.AdomdClient

Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Preview

Imports GarroTix.Controls.MSOlap80.InteropAdomd.QueryGridSource
Imports GarroTix.Controls.MSOlap80.InteropAdomd.CellFormaters
Imports GarroTix.ParseExpressions
Imports GarroTix.Common.AlphaImageList
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution

Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
     Implements Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region " Methods "
    ''' <summary>
    ''' Rebuilds menuCreateMeasure for one cell member, which is expected to be a
    ''' QueryTableParserMember or an ADOMD Member. For any other type the caption is empty and the
    ''' axis index stays -1. In that case only the simple and custom entries, the difference group
    ''' and the clear entry can still appear. MyCPQueryHierarchies feeds only the difference group;
    ''' left as Nothing or empty, that group is skipped. The method reads both arguments and assigns
    ''' neither.
    ''' </summary>
    Private Sub PrepareCalculatedMeasureMenus(ByRef MyCellMember As Object, _
                                Optional ByRef MyCPQueryHierarchies As Connectors.MSOlap80.AdomdInterop.QueryContext.CPQueryHierarchies = Nothing)

        ' Caption of the clicked member, shown inside the parentheses of every "selected" entry.
        ' It stays empty when the type check below matches nothing or throws, so those labels then
        ' end in " ()".
        Dim WindowCaption As String = ""
        
        ' MyMenu2 and MyMenu3 usually hold a group submenu and MyMenu1 its entries. The simple and
        ' custom blocks swap these roles, so check each use before reusing a variable.
        Dim MyMenu1 As ToolStripMenuItem, MyMenu2 As ToolStripMenuItem, MyMenu3 As ToolStripMenuItem
        ' MyH ends up as the hierarchy handed to the difference handlers through Tag; MyHP is only
        ' the loop variable used to find it.
        Dim MyH As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
        Dim MyHP As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
        ' Four axis-index holders. Each section resets its holder to -1 before probing, so a
        ' member of neither known type keeps -1, which matches no Case and adds nothing for that
        ' section.
        Dim MyTi3 As Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum
        Dim MyTi As Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum
        Dim MyTi1 As Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum
        Dim MyTi2 As Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum

        ' Local snapshot of the designer state. On the designer path every "all measures" entry
        ' and the combined "all" difference submenu are left out, so only per-member entries
        ' remain.
        Dim IsDesigner As Boolean


        ' Icons for the four sum and average entries. Each keeps the image at index 28 only when
        ' its matching has... flag is True; otherwise it is Nothing and the entry shows no icon.
        Dim imgAvgB As Image
        Dim imgAvgR As Image
        Dim imgSumB As Image
        Dim imgSumR As Image

        ' Captions for the same four entries, built in two steps: an optional prefix first, then
        ' the right or bottom caption.
        Dim TextSumB As String
        Dim TextSumR As String
        Dim TextAvgB As String
        Dim TextAvgR As String

        ' CheckForDesigner must run first because it sets IsItDesigner, which the next line reads.
        CheckForDesigner()
        IsDesigner = IsItDesigner
        ' The field is reset right after being copied, so after this line it holds False and only
        ' the local copy keeps the result of the check.
        IsItDesigner = False

        ' Every caption starts with the remove-member text plus a space, and every icon starts as
        ' the image at index 28. The blocks below blank out each pair whose has... flag is False,
        ' so the prefix and icon remain only on entries whose flag is True.
        TextAvgB = My.Resources.CubePlayerLocalization.Z0013_REMOVE_MEMBER & " "
        TextAvgR = My.Resources.CubePlayerLocalization.Z0013_REMOVE_MEMBER & " "
        TextSumB = My.Resources.CubePlayerLocalization.Z0013_REMOVE_MEMBER & " "
        TextSumR = My.Resources.CubePlayerLocalization.Z0013_REMOVE_MEMBER & " "

        imgAvgB = ImageList16.Images(28)
        imgAvgR = ImageList16.Images(28)
        imgSumB = ImageList16.Images(28)
        imgSumR = ImageList16.Images(28)

        ' Example: with hasAvgBottom False, TextAvgB becomes an empty string and imgAvgB becomes
        ' Nothing, so after the appends below the bottom-average entry reads just the bottom
        ' caption with no icon. With hasAvgBottom True, the same entry reads the remove text, a
        ' space, then that caption, and it shows the icon.
        If Not Me.hasAvgBottom Then
            TextAvgB = ""
            imgAvgB = Nothing
        End If
        If Not Me.hasAvgRight Then
            TextAvgR = ""
            imgAvgR = Nothing
        End If
        If Not Me.hasSumBottom Then
            TextSumB = ""
            imgSumB = Nothing
        End If
        If Not Me.hasSumRight Then
            TextSumR = ""
            imgSumR = Nothing
        End If


        ' The appends run after the prefix decision, so both forms of each caption end with the
        ' same right or bottom text.
        TextSumR &= My.Resources.CubePlayerLocalization.MEASURE_SUM_CALCULATIONS_RIGHT
        TextSumB &= My.Resources.CubePlayerLocalization.MEASURE_SUM_CALCULATIONS_BOTTOM

        ' The average captions reuse the sum right and bottom resource strings. They are told
        ' apart only by sitting under the average submenu instead of the sum one.
        TextAvgR &= My.Resources.CubePlayerLocalization.MEASURE_SUM_CALCULATIONS_RIGHT
        TextAvgB &= My.Resources.CubePlayerLocalization.MEASURE_SUM_CALCULATIONS_BOTTOM

        ' grab the caption of the cell member
        
        Try
            ' Select Case True runs the first Case whose test is True. The tests compare exact
            ' runtime types with Is, so a subclass of either type matches neither and leaves the
            ' caption empty. A Nothing member makes GetType throw; the empty Catch keeps the
            ' caption empty and lets the method go on.
            Select Case True
                Case MyCellMember.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                    WindowCaption = CType(MyCellMember, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember).Caption
                Case MyCellMember.GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    WindowCaption = CType(MyCellMember, Microsoft.AnalysisServices.AdomdClient.Member).Caption
            End Select
        Catch ex As Exception
        End Try

        ' Everything from here sits in one Try with an empty Catch. If any step throws, building
        ' stops at that step and the menu keeps only the items added so far, with no error shown.
        ' For example, a Nothing member gets through the simple block, because setting Tag to
        ' Nothing does not throw, but the first GetType call it reaches in a later section throws.
        ' Clearing the drop-down first means items from the previous call never pile up.
        Try
            ' -----------------------  Simple Measure Calculations
            menuCreateMeasure.DropDownItems.Clear()
            ' The simple group is built for every member and every query shape. It holds the
            ' math-expression entry, a separator, then six fixed calculations.
            MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SIMPLE_CALCULATIONS, ImageList16.Images(69))
            menuCreateMeasure.DropDownItems.Add(MyMenu1)
            ' adding the math expressions
            MyMenu2 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0077_MATH_EXPRESSION & " " & My.Resources.CubePlayerLocalization.Z0077_MATH_EXPRESSION_1, Nothing, AddressOf OnMenuCreateMathMeasure)
            ' Each clickable entry stores the cell member in Tag, so the shared handler can tell
            ' from the sender which member was clicked.
            MyMenu2.Tag = MyCellMember
            MyMenu1.DropDownItems.Add(MyMenu2)
            MyMenu1.DropDownItems.Add(New ToolStripSeparator())

            ' adding the simple math calculations (sum,diff,ratio)
            MyMenu2 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SIMPLE_SUM, Nothing, AddressOf OnMenuCreateSimpleMeasure)
            ' The six entries below share one handler and carry the same Tag, so the only
            ' difference between them is the menu item itself, that is, its caption and position.
            MyMenu2.Tag = MyCellMember
            MyMenu1.DropDownItems.Add(MyMenu2)
            MyMenu2 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SIMPLE_DIFFERENCE, Nothing, AddressOf OnMenuCreateSimpleMeasure)
            MyMenu2.Tag = MyCellMember
            MyMenu1.DropDownItems.Add(MyMenu2)
            MyMenu2 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SIMPLE_DIFFERENCE_PERCENT, Nothing, AddressOf OnMenuCreateSimpleMeasure)
            MyMenu2.Tag = MyCellMember
            MyMenu1.DropDownItems.Add(MyMenu2)
            MyMenu2 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SIMPLE_RATIO, Nothing, AddressOf OnMenuCreateSimpleMeasure)
            MyMenu2.Tag = MyCellMember
            MyMenu1.DropDownItems.Add(MyMenu2)
            MyMenu2 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SIMPLE_MARKUP, Nothing, AddressOf OnMenuCreateSimpleMeasure)
            MyMenu2.Tag = MyCellMember
            MyMenu1.DropDownItems.Add(MyMenu2)
            MyMenu2 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SIMPLE_PRODUCT, Nothing, AddressOf OnMenuCreateSimpleMeasure)
            MyMenu2.Tag = MyCellMember
            MyMenu1.DropDownItems.Add(MyMenu2)

            ' adding the create custom calculation
            menuCreateMeasure.DropDownItems.Add(New ToolStripSeparator())
            ' The custom entry goes straight onto menuCreateMeasure instead of into a submenu, and
            ' it is clickable itself.
            MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_CUSTOM, ImageList16.Images(69), AddressOf OnMenuCreateCustomMeasure)
            MyMenu1.Tag = MyCellMember
            menuCreateMeasure.DropDownItems.Add(MyMenu1)

            ' -----------------------  RATIO Measure Calculations
            If Me.QueryTableResult.QueryAxisObjects.Count > 1 Then

                '--------------------------------
                ' Ratio To measures
                MyTi3 = -1
                ' The axis index comes straight from a parser member, or from GetTableAxisIndex
                ' for an ADOMD member. The enclosing test requires more than one query axis, so
                ' with a single axis no ratio group appears.
                Select Case True
                    Case MyCellMember.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                        MyTi3 = CType(MyCellMember, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember).TableAxisIndex
                    Case MyCellMember.GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        MyTi3 = GetTableAxisIndex(CType(MyCellMember, Microsoft.AnalysisServices.AdomdClient.Member))
                End Select
                ' Axis index 0 gives the row-parent ratio entry and 1 the column-parent entry. Any
                ' other value, including the -1 default, adds nothing, not even the separator.
                Select Case MyTi3
                    Case Is = 0
                        ' -- row
                        menuCreateMeasure.DropDownItems.Add(New ToolStripSeparator())
                        MyMenu2 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_RATIO_CALCULATIONS, ImageList16.Images(77))
                        menuCreateMeasure.DropDownItems.Add(MyMenu2)
                        MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_RATIO_CALCULATIONS_ROW, Nothing, AddressOf OnPercentToRowParent)
                        MyMenu1.Tag = MyCellMember
                        MyMenu2.DropDownItems.Add(MyMenu1)
                    ' Mirror of the row case: same group caption and image, differing only in the
                    ' entry caption and its handler.
                    Case Is = 1
                        menuCreateMeasure.DropDownItems.Add(New ToolStripSeparator())
                        MyMenu2 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_RATIO_CALCULATIONS, ImageList16.Images(77))
                        menuCreateMeasure.DropDownItems.Add(MyMenu2)
                        MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_RATIO_CALCULATIONS_COLUMN, Nothing, AddressOf OnPercentToColumnParent)
                        MyMenu1.Tag = MyCellMember
                        MyMenu2.DropDownItems.Add(MyMenu1)
                End Select
            End If

            '--------------------------------
            ' Diff Measures
            If Not MyCPQueryHierarchies Is Nothing AndAlso MyCPQueryHierarchies.Count > 0 Then
                ' Find the dimension the MyCellMember belongs to
                MyH = Nothing
                ' The loop keeps the last non-measure hierarchy it meets, not the first. Example:
                ' hierarchies Measures, A, B give MyH = B. If every hierarchy is a measure
                ' hierarchy, MyH stays Nothing and the difference group is skipped.
                For Each MyHP In MyCPQueryHierarchies
                    If Not MyHP.IsMeasureHierarchy Then MyH = MyHP
                Next
                If Not MyH Is Nothing Then
                    ' With two or more measures the group is nested, and Simple, Percent and Index
                    ' each become a submenu. With one measure, none, or QueryMeasures Nothing, the
                    ' Else branch adds those three as direct entries instead.
                    If Not Me.QueryTableResult.QueryMeasures Is Nothing AndAlso Me.QueryTableResult.QueryMeasures.Count > 1 Then
                        menuCreateMeasure.DropDownItems.Add(New ToolStripSeparator())
                        MyMenu2 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_DIFFERENCE_CALCULATIONS, ImageList16.Images(75))
                        menuCreateMeasure.DropDownItems.Add(MyMenu2)
                        ' The group item carries the cell member in Tag but gets no click handler
                        ' here.
                        MyMenu2.Tag = MyCellMember
                        ' -- Simple
                        MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_DIFFERENCE_CALCULATIONS_SIMPLE)
                        ' The per-member entry is item 0 of its submenu, and its Tag is the
                        ' hierarchy MyH rather than the member. The member itself is stored on the
                        ' submenu's Tag.
                        MyMenu1.DropDownItems.Add(New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SELECTED & " (" & WindowCaption & ")", Nothing, AddressOf OnMeasureDifferenceOnly))
                        MyMenu1.DropDownItems(0).Tag = MyH
                        MyMenu1.Tag = MyCellMember
                        ' Outside the designer, a separator and an "all measures" entry are added
                        ' after item 0. That order is why the Tag assignment above can index
                        ' position 0.
                        If Not IsDesigner Then
                            MyMenu1.DropDownItems.Add(New ToolStripSeparator())
                            MyMenu1.DropDownItems.Add(New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_ALL, Nothing, AddressOf OnDifferenceOnly))
                            MyMenu1.Tag = MyCellMember
                        End If
                        MyMenu2.DropDownItems.Add(MyMenu1)
                        ' -- Percent
                        MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_DIFFERENCE_CALCULATIONS_PERCENT)
                        ' Percent, and Index below it, repeat the Simple layout exactly, differing
                        ' only in captions and in the pair of handlers: one for the selected
                        ' member, one for all measures.
                        MyMenu1.DropDownItems.Add(New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SELECTED & " (" & WindowCaption & ")", Nothing, AddressOf OnMeasureDifferencePercent))
                        MyMenu1.DropDownItems(0).Tag = MyH
                        MyMenu1.Tag = MyCellMember
                        If Not IsDesigner Then
                            MyMenu1.DropDownItems.Add(New ToolStripSeparator())
                            MyMenu1.DropDownItems.Add(New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_ALL, Nothing, AddressOf OnDifferencePercent))
                            MyMenu1.Tag = MyCellMember
                        End If
                        MyMenu2.DropDownItems.Add(MyMenu1)
                        ' -- Index
                        MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_DIFFERENCE_CALCULATIONS_INDEX)
                        MyMenu1.DropDownItems.Add(New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SELECTED & " (" & WindowCaption & ")", Nothing, AddressOf OnMeasureDifferenceIndex))
                        MyMenu1.DropDownItems(0).Tag = MyH
                        MyMenu1.Tag = MyCellMember
                        If Not IsDesigner Then
                            MyMenu1.DropDownItems.Add(New ToolStripSeparator())
                            MyMenu1.DropDownItems.Add(New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_ALL, Nothing, AddressOf OnDifferenceIndex))
                            MyMenu1.Tag = MyCellMember
                        End If
                        MyMenu2.DropDownItems.Add(MyMenu1)
                        ' -- All
                        If Not IsDesigner Then
                            ' The combined "all" submenu exists only outside the designer. Its
                            ' per-member entry calls OnMeasureDifference with MyH in Tag, and its
                            ' "all" entry calls OnDifference.
                            MyMenu2.DropDownItems.Add(New ToolStripSeparator())
                            MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_DIFFERENCE_CALCULATIONS_ALL)
                            MyMenu1.DropDownItems.Add(New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SELECTED & " (" & WindowCaption & ")", Nothing, AddressOf OnMeasureDifference))
                            MyMenu1.DropDownItems(0).Tag = MyH
                            MyMenu1.DropDownItems.Add(New ToolStripSeparator())
                            MyMenu1.DropDownItems.Add(New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_ALL, Nothing, AddressOf OnDifference))
                            MyMenu1.Tag = MyCellMember
                            MyMenu2.DropDownItems.Add(MyMenu1)
                        End If
                    Else
                        ' Flat layout for fewer than two measures. Each entry calls the per-member
                        ' handler directly and carries MyH in Tag, no member caption is appended,
                        ' and no "all measures" variant is offered.
                        menuCreateMeasure.DropDownItems.Add(New ToolStripSeparator())
                        MyMenu2 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_DIFFERENCE_CALCULATIONS, ImageList16.Images(75))
                        menuCreateMeasure.DropDownItems.Add(MyMenu2)
                        MyMenu2.Tag = MyCellMember
                        ' -- Simple
                        MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_DIFFERENCE_CALCULATIONS_SIMPLE, Nothing, AddressOf OnMeasureDifferenceOnly)
                        MyMenu1.Tag = MyH
                        MyMenu2.DropDownItems.Add(MyMenu1)
                        ' -- Percent
                        MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_DIFFERENCE_CALCULATIONS_PERCENT, Nothing, AddressOf OnMeasureDifferencePercent)
                        MyMenu1.Tag = MyH
                        MyMenu2.DropDownItems.Add(MyMenu1)
                        ' -- Index
                        MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_DIFFERENCE_CALCULATIONS_INDEX, Nothing, AddressOf OnMeasureDifferenceIndex)
                        MyMenu1.Tag = MyH
                        MyMenu2.DropDownItems.Add(MyMenu1)
                        ' -- All
                        If Not IsDesigner Then
                            ' Outside the designer the flat layout still offers the combined
                            ' entry, again tagged with MyH.
                            MyMenu2.DropDownItems.Add(New ToolStripSeparator())
                            MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_DIFFERENCE_CALCULATIONS_ALL, Nothing, AddressOf OnMeasureDifference)
                            MyMenu1.Tag = MyH
                            MyMenu2.DropDownItems.Add(MyMenu1)
                        End If
                    End If
                End If
            End If

            '--------------------------------
            ' Percent To Measures
            If Me.QueryTableResult.QueryAxisObjects.Count > 0 Then
                ' This group needs only one query axis, unlike the ratio, series and rank groups,
                ' which need two.
                MyTi = -1
                Select Case True
                    Case MyCellMember.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                        MyTi = CType(MyCellMember, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember).TableAxisIndex
                    Case MyCellMember.GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        MyTi = GetTableAxisIndex(CType(MyCellMember, Microsoft.AnalysisServices.AdomdClient.Member))
                End Select
                ' Cases 0 and 1 build identical menus, so the axis index only decides whether the
                ' group appears at all. Unlike most groups, no separator is added before it.
                Select Case MyTi
                    Case Is = 0
                        ' -----------------------  Percent in set Measure Calculations
                        MyMenu2 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_PERCENT_IN_SET_CALCULATIONS, ImageList16.Images(81))
                        menuCreateMeasure.DropDownItems.Add(MyMenu2)

                        ' With two or more measures, the "all" entry is live and calls
                        ' OnPercentInSet. Otherwise it is added disabled and without a handler, so
                        ' it is visible but cannot be clicked.
                        If Not Me.QueryTableResult.QueryMeasures Is Nothing AndAlso Me.QueryTableResult.QueryMeasures.Count > 1 Then
                            MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SELECTED & " (" & WindowCaption & ")", Nothing, AddressOf OnMeasurePercentInSet)
                            MyMenu1.Tag = MyCellMember
                            MyMenu2.DropDownItems.Add(MyMenu1)
                            ' In the designer neither the separator nor any "all" entry is added;
                            ' only the per-member entry remains.
                            If Not IsDesigner Then
                                MyMenu2.DropDownItems.Add(New ToolStripSeparator)
                                MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_ALL, Nothing, AddressOf OnPercentInSet)
                                MyMenu2.DropDownItems.Add(MyMenu1)
                                MyMenu1.Tag = MyCellMember
                                MyMenu2.DropDownItems.Add(MyMenu1)
                            End If
                        Else
                            ' Reached with fewer than two measures or with QueryMeasures Nothing;
                            ' the per-member entry is still offered.
                            MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SELECTED & " (" & WindowCaption & ")", Nothing, AddressOf OnMeasurePercentInSet)
                            MyMenu1.Tag = MyCellMember
                            MyMenu2.DropDownItems.Add(MyMenu1)
                            If Not IsDesigner Then
                                MyMenu2.DropDownItems.Add(New ToolStripSeparator)
                                MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_ALL)
                                MyMenu1.Enabled = False
                                MyMenu2.DropDownItems.Add(MyMenu1)
                            End If
                        End If
                    ' Same build as case 0.
                    Case Is = 1
                        ' -----------------------  Percent in set Measure Calculations
                        MyMenu2 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_PERCENT_IN_SET_CALCULATIONS, ImageList16.Images(81))
                        menuCreateMeasure.DropDownItems.Add(MyMenu2)

                        If Not Me.QueryTableResult.QueryMeasures Is Nothing AndAlso Me.QueryTableResult.QueryMeasures.Count > 1 Then
                            MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SELECTED & " (" & WindowCaption & ")", Nothing, AddressOf OnMeasurePercentInSet)
                            MyMenu1.Tag = MyCellMember
                            MyMenu2.DropDownItems.Add(MyMenu1)
                            If Not IsDesigner Then
                                MyMenu2.DropDownItems.Add(New ToolStripSeparator)
                                MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_ALL, Nothing, AddressOf OnPercentInSet)
                                MyMenu2.DropDownItems.Add(MyMenu1)
                                MyMenu1.Tag = MyCellMember
                                MyMenu2.DropDownItems.Add(MyMenu1)
                            End If
                        Else
                            MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SELECTED & " (" & WindowCaption & ")", Nothing, AddressOf OnMeasurePercentInSet)
                            MyMenu1.Tag = MyCellMember
                            MyMenu2.DropDownItems.Add(MyMenu1)
                            If Not IsDesigner Then
                                MyMenu2.DropDownItems.Add(New ToolStripSeparator)
                                MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_ALL)
                                MyMenu1.Enabled = False
                                MyMenu2.DropDownItems.Add(MyMenu1)
                            End If
                        End If
                End Select
            End If

            '--------------------------------
            ' Percent in Series
            If Me.QueryTableResult.QueryAxisObjects.Count > 1 Then

                ' MyTi1 is shared with the sum section below. Each section resets it to -1 first,
                ' so no value carries over from one section to the next.
                MyTi1 = -1
                Select Case True
                    Case MyCellMember.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                        MyTi1 = CType(MyCellMember, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember).TableAxisIndex
                    Case MyCellMember.GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        MyTi1 = GetTableAxisIndex(CType(MyCellMember, Microsoft.AnalysisServices.AdomdClient.Member))
                End Select
                ' Cases 0 and 1 again build identical menus.
                Select Case MyTi1
                    Case Is = 0
                        ' -----------------------  Percent in series Measure Calculations
                        MyMenu2 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_PERCENT_IN_SERIES_CALCULATIONS, ImageList16.Images(80))
                        menuCreateMeasure.DropDownItems.Add(MyMenu2)

                        ' The axis-count part of this test always holds here, because the
                        ' enclosing If already requires more than one axis. Only the measure count
                        ' decides between the live and the disabled "all" entry.
                        If Me.QueryTableResult.QueryAxisObjects.Count > 1 AndAlso Not Me.QueryTableResult.QueryMeasures Is Nothing AndAlso Me.QueryTableResult.QueryMeasures.Count > 1 Then
                            MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SELECTED & " (" & WindowCaption & ")", Nothing, AddressOf OnMeasurePercentInSeries)
                            MyMenu1.Tag = MyCellMember
                            MyMenu2.DropDownItems.Add(MyMenu1)
                            If Not IsDesigner Then
                                MyMenu2.DropDownItems.Add(New ToolStripSeparator)
                                MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_ALL, Nothing, AddressOf OnPercentInSeries)
                                MyMenu2.DropDownItems.Add(MyMenu1)
                                MyMenu1.Tag = MyCellMember
                                MyMenu2.DropDownItems.Add(MyMenu1)

                            End If
                        Else
                            ' Same per-member entry as the branch above; only the "all" entry
                            ' differs, added disabled and without a handler.
                            MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SELECTED & " (" & WindowCaption & ")", Nothing, AddressOf OnMeasurePercentInSeries)
                            MyMenu1.Tag = MyCellMember
                            MyMenu2.DropDownItems.Add(MyMenu1)
                            If Not IsDesigner Then
                                MyMenu2.DropDownItems.Add(New ToolStripSeparator)
                                MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_ALL)
                                MyMenu1.Enabled = False
                                MyMenu2.DropDownItems.Add(MyMenu1)
                            End If
                        End If
                    ' Same build as case 0.
                    Case Is = 1
                        ' -----------------------  Percent in series Measure Calculations
                        MyMenu2 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_PERCENT_IN_SERIES_CALCULATIONS, ImageList16.Images(80))
                        menuCreateMeasure.DropDownItems.Add(MyMenu2)

                        If Me.QueryTableResult.QueryAxisObjects.Count > 1 AndAlso Not Me.QueryTableResult.QueryMeasures Is Nothing AndAlso Me.QueryTableResult.QueryMeasures.Count > 1 Then
                            MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SELECTED & " (" & WindowCaption & ")", Nothing, AddressOf OnMeasurePercentInSeries)
                            MyMenu1.Tag = MyCellMember
                            MyMenu2.DropDownItems.Add(MyMenu1)
                            If Not IsDesigner Then
                                MyMenu2.DropDownItems.Add(New ToolStripSeparator)
                                MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_ALL, Nothing, AddressOf OnPercentInSeries)
                                MyMenu2.DropDownItems.Add(MyMenu1)
                                MyMenu1.Tag = MyCellMember
                                MyMenu2.DropDownItems.Add(MyMenu1)
                            End If
                        Else
                            MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SELECTED & " (" & WindowCaption & ")", Nothing, AddressOf OnMeasurePercentInSeries)
                            MyMenu1.Tag = MyCellMember
                            MyMenu2.DropDownItems.Add(MyMenu1)
                            If Not IsDesigner Then
                                MyMenu2.DropDownItems.Add(New ToolStripSeparator)
                                MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_ALL)
                                MyMenu1.Enabled = False
                                MyMenu2.DropDownItems.Add(MyMenu1)
                            End If
                        End If
                End Select
            End If

            '--------------------------------
            ' RANK Measure Calculations
            If Me.QueryTableResult.QueryAxisObjects.Count > 1 Then
                ' MyTi2 is also reused by the average section, again after a reset to -1.
                MyTi2 = -1
                Select Case True
                    Case MyCellMember.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                        MyTi2 = CType(MyCellMember, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember).TableAxisIndex
                    Case MyCellMember.GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        MyTi2 = GetTableAxisIndex(CType(MyCellMember, Microsoft.AnalysisServices.AdomdClient.Member))
                End Select
                ' Rank follows the percent-in-series pattern: two or more axes for the group to
                ' appear, identical cases 0 and 1, and a live or disabled "all" entry depending on
                ' the measure count.
                Select Case MyTi2
                    Case Is = 0
                        ' -----------------------  Rank in set Measure Calculations
                        MyMenu2 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_RANK_CALCULATIONS, ImageList16.Images(82))
                        menuCreateMeasure.DropDownItems.Add(MyMenu2)

                        ' OnMeasureRank handles the selected member and OnRank handles all
                        ' measures; both receive the cell member through Tag.
                        If Me.QueryTableResult.QueryAxisObjects.Count > 1 AndAlso Not Me.QueryTableResult.QueryMeasures Is Nothing AndAlso Me.QueryTableResult.QueryMeasures.Count > 1 Then
                            MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SELECTED & " (" & WindowCaption & ")", Nothing, AddressOf OnMeasureRank)
                            MyMenu1.Tag = MyCellMember
                            MyMenu2.DropDownItems.Add(MyMenu1)
                            If Not IsDesigner Then
                                MyMenu2.DropDownItems.Add(New ToolStripSeparator)
                                MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_ALL, Nothing, AddressOf OnRank)
                                MyMenu2.DropDownItems.Add(MyMenu1)
                                MyMenu1.Tag = MyCellMember
                                MyMenu2.DropDownItems.Add(MyMenu1)
                            End If
                        Else
                            ' Fewer than two measures: the per-member rank entry stays, and the
                            ' "all" entry, outside the designer, is added disabled.
                            MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SELECTED & " (" & WindowCaption & ")", Nothing, AddressOf OnMeasureRank)
                            MyMenu1.Tag = MyCellMember
                            MyMenu2.DropDownItems.Add(MyMenu1)
                            If Not IsDesigner Then
                                MyMenu2.DropDownItems.Add(New ToolStripSeparator)
                                MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_ALL)
                                MyMenu1.Enabled = False
                                MyMenu2.DropDownItems.Add(MyMenu1)
                            End If
                        End If
                    ' Same build as case 0.
                    Case Is = 1
                        ' -----------------------  Rank in set Measure Calculations
                        MyMenu2 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_RANK_CALCULATIONS, ImageList16.Images(82))
                        menuCreateMeasure.DropDownItems.Add(MyMenu2)

                        If Me.QueryTableResult.QueryAxisObjects.Count > 1 AndAlso Not Me.QueryTableResult.QueryMeasures Is Nothing AndAlso Me.QueryTableResult.QueryMeasures.Count > 1 Then
                            MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SELECTED & " (" & WindowCaption & ")", Nothing, AddressOf OnMeasureRank)
                            MyMenu1.Tag = MyCellMember
                            MyMenu2.DropDownItems.Add(MyMenu1)
                            If Not IsDesigner Then
                                MyMenu2.DropDownItems.Add(New ToolStripSeparator)
                                MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_ALL, Nothing, AddressOf OnRank)
                                MyMenu2.DropDownItems.Add(MyMenu1)
                                MyMenu1.Tag = MyCellMember
                                MyMenu2.DropDownItems.Add(MyMenu1)
                            End If
                        Else
                            MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SELECTED & " (" & WindowCaption & ")", Nothing, AddressOf OnMeasureRank)
                            MyMenu1.Tag = MyCellMember
                            MyMenu2.DropDownItems.Add(MyMenu1)
                            If Not IsDesigner Then
                                MyMenu2.DropDownItems.Add(New ToolStripSeparator)
                                MyMenu1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_ALL)
                                MyMenu1.Enabled = False
                                MyMenu2.DropDownItems.Add(MyMenu1)
                            End If
                        End If
                End Select
            End If

            '--------------------------------
            ' Sum of measures
            If Me.QueryTableResult.QueryAxisObjects.Count > 0 Then

                ' The sum group needs only one axis. Which of its entries appear depends on the
                ' member's axis index and the axis count.
                MyTi1 = -1
                Select Case True
                    Case MyCellMember.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                        MyTi1 = CType(MyCellMember, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember).TableAxisIndex
                    Case MyCellMember.GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        MyTi1 = GetTableAxisIndex(CType(MyCellMember, Microsoft.AnalysisServices.AdomdClient.Member))
                End Select
                ' Axis 0 with a single query axis offers only the right-hand sum. Axis 0 with two
                ' or more axes, and axis 1 in every case, offer both right and bottom. Example:
                ' with one axis and the member on axis 0, the submenu gets one entry; with two
                ' axes it gets two.
                Select Case MyTi1
                    Case Is = 0
                        ' -----------------------  Sum of measures
                        menuCreateMeasure.DropDownItems.Add(New ToolStripSeparator())
                        MyMenu2 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SUM_CALCULATIONS, ImageList16.Images(84))
                        menuCreateMeasure.DropDownItems.Add(MyMenu2)

                        If Me.QueryTableResult.QueryAxisObjects.Count > 1 Then
                            ' At least one measure is needed for any entry. With none, or with
                            ' QueryMeasures Nothing, the sum submenu is still added but stays
                            ' empty.
                            If Not Me.QueryTableResult.QueryMeasures Is Nothing AndAlso Me.QueryTableResult.QueryMeasures.Count > 0 Then
                                MyMenu1 = New ToolStripMenuItem(TextSumR, imgSumR, AddressOf OnMeasureSumRight)
                                MyMenu1.Tag = MyCellMember
                                MyMenu2.DropDownItems.Add(MyMenu1)
                                MyMenu1 = New ToolStripMenuItem(TextSumB, imgSumB, AddressOf OnMeasureSumBottom)
                                MyMenu1.Tag = MyCellMember
                                MyMenu2.DropDownItems.Add(MyMenu1)
                            End If
                        Else
                            If Not Me.QueryTableResult.QueryMeasures Is Nothing AndAlso Me.QueryTableResult.QueryMeasures.Count > 0 Then
                                MyMenu1 = New ToolStripMenuItem(TextSumR, imgSumR, AddressOf OnMeasureSumRight)
                                MyMenu1.Tag = MyCellMember
                                MyMenu2.DropDownItems.Add(MyMenu1)
                            End If
                        End If
                    ' Axis 1 skips the axis-count test and always offers both directions, as long
                    ' as there is at least one measure.
                    Case Is = 1
                        ' -----------------------  Sum of measures
                        menuCreateMeasure.DropDownItems.Add(New ToolStripSeparator())

                        MyMenu2 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_SUM_CALCULATIONS, ImageList16.Images(84))
                        menuCreateMeasure.DropDownItems.Add(MyMenu2)

                        If Not Me.QueryTableResult.QueryMeasures Is Nothing AndAlso Me.QueryTableResult.QueryMeasures.Count > 0 Then
                            MyMenu1 = New ToolStripMenuItem(TextSumR, imgSumR, AddressOf OnMeasureSumRight)
                            MyMenu1.Tag = MyCellMember
                            MyMenu2.DropDownItems.Add(MyMenu1)
                            MyMenu1 = New ToolStripMenuItem(TextSumB, imgSumB, AddressOf OnMeasureSumBottom)
                            MyMenu1.Tag = MyCellMember
                            MyMenu2.DropDownItems.Add(MyMenu1)
                        End If
                End Select
            End If
                ' -----------------------  Average of measures
            If Me.QueryTableResult.QueryAxisObjects.Count > 0 Then

                ' Average applies the same rules as sum, using the average handlers and the Avg
                ' captions and icons.
                MyTi2 = -1
                Select Case True
                    Case MyCellMember.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                        MyTi2 = CType(MyCellMember, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember).TableAxisIndex
                    Case MyCellMember.GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        MyTi2 = GetTableAxisIndex(CType(MyCellMember, Microsoft.AnalysisServices.AdomdClient.Member))
                End Select
                ' No separator precedes the average group, so it sits directly after the sum
                ' group.
                Select Case MyTi2
                    Case Is = 0
                        MyMenu3 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_AVERAGE_CALCULATIONS, ImageList16.Images(74))
                        menuCreateMeasure.DropDownItems.Add(MyMenu3)

                        If Me.QueryTableResult.QueryAxisObjects.Count > 1 Then
                            If Not Me.QueryTableResult.QueryMeasures Is Nothing AndAlso Me.QueryTableResult.QueryMeasures.Count > 0 Then
                                MyMenu1 = New ToolStripMenuItem(TextAvgR, imgAvgR, AddressOf OnMeasureAverageRight)
                                MyMenu1.Tag = MyCellMember
                                MyMenu3.DropDownItems.Add(MyMenu1)
                                MyMenu1 = New ToolStripMenuItem(TextAvgB, imgAvgB, AddressOf OnMeasureAverageBottom)
                                MyMenu1.Tag = MyCellMember
                                MyMenu3.DropDownItems.Add(MyMenu1)
                            End If
                        Else
                            ' With a single axis and the member on axis 0, only the right-hand
                            ' average is offered, mirroring the sum group.
                            If Not Me.QueryTableResult.QueryMeasures Is Nothing AndAlso Me.QueryTableResult.QueryMeasures.Count > 0 Then
                                MyMenu1 = New ToolStripMenuItem(TextAvgR, imgAvgR, AddressOf OnMeasureAverageRight)
                                MyMenu1.Tag = MyCellMember
                                MyMenu3.DropDownItems.Add(MyMenu1)
                            End If
                        End If
                    ' Axis 1 offers both average directions whenever at least one measure exists.
                    Case Is = 1
                        MyMenu3 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MEASURE_AVERAGE_CALCULATIONS, ImageList16.Images(74))
                        menuCreateMeasure.DropDownItems.Add(MyMenu3)

                        If Not Me.QueryTableResult.QueryMeasures Is Nothing AndAlso Me.QueryTableResult.QueryMeasures.Count > 0 Then
                            MyMenu1 = New ToolStripMenuItem(TextAvgR, imgAvgR, AddressOf OnMeasureAverageRight)
                            MyMenu1.Tag = MyCellMember
                            MyMenu3.DropDownItems.Add(MyMenu1)
                            MyMenu1 = New ToolStripMenuItem(TextAvgB, imgAvgB, AddressOf OnMeasureAverageBottom)
                            MyMenu1.Tag = MyCellMember
                            MyMenu3.DropDownItems.Add(MyMenu1)
                        End If
                End Select
                ' Clear Average
                menuCreateMeasure.DropDownItems.Add(New ToolStripSeparator())
                ' The clear entry is added whenever there is at least one query axis, whatever the
                ' member's axis index, even when the sum and average groups were skipped. It is
                ' given no Tag.
                MyMenu3 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0096_CLEAR_AVERAGE_AND_SUM, ImageList16.Images(28), AddressOf OnClearSumAndAverage)
                menuCreateMeasure.DropDownItems.Add(MyMenu3)
            End If
        Catch ex As Exception
        End Try

    End Sub
#End Region


End Class
End Namespace
