' Builds the cell-specific entries of a grid cell's context menu: a pair of threshold filters
' based on the cell's formatted value, then Best/Worst submenus by count and by percent, and
' finally a rebuilt MenuOrder sort menu. There are two variants. The fast one takes a raw ADOMD
' Cell plus its grid row and column and gets the measure from
' QueryTableResult.GetFastQueryMeasure. The other takes a QueryTableCell and looks the measure up
' by name in QueryTableResult.QueryMeasures. Each variant runs two Try blocks in sequence: a
' Return in the first stops the whole method, while Exit Try only skips to the second block. Every
' added item carries the cell in its Tag, so its click handler receives the cell without any
' shared field.
Imports Microsoft.AnalysisServices.AdomdClient

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "Privates"
    ''' <summary>
    ''' Appends items to MyMenu and replaces the items of the class-level MenuOrder; it returns
    ''' nothing. MyRow and MyColumn are used only to locate the measure for this grid position. Any
    ''' exception in either block is discarded, so a failure leaves whatever items were added before
    ''' it in place and the method still returns normally.
    ''' </summary>
    Private Sub PrepareIsolateCellMenusFast(ByRef MyCell As Object, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByRef MyMenu As ToolStripMenuItem)
        ' Declared outside both Try blocks so that the measure found in the first block is still
        ' available to the second block's guards.
        Dim Measure As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing
        Dim oCell As Cell = Nothing
        Try

            ' A Return here leaves the whole method, so a null or foreign cell gets neither the
            ' threshold items nor the ranking submenus.
            If MyCell Is Nothing Then Return
            ' This is an exact type comparison, not TypeOf, so an object of a type derived from
            ' Cell is also rejected.
            If MyCell.GetType() IsNot GetType(Cell) Then Return

            oCell = CType(MyCell, Cell)
            ' The measure is looked up only when the cell has both a raw and a formatted value;
            ' otherwise Measure stays Nothing and the next line returns, so an empty cell gets no
            ' menus at all.
            If Not oCell Is Nothing AndAlso Not oCell.Value Is Nothing AndAlso Not oCell.FormattedValue Is Nothing Then
                ' The lookup is by grid position rather than by anything stored on the Cell, which
                ' is why this variant needs the row and column arguments.
                Measure = Me.QueryTableResult.GetFastQueryMeasure(Me.GridQueryControl, MyRow, MyColumn)

            End If
            ' Returning here, rather than using Exit Try, also skips the second block, even though
            ' that block repeats the same null test.
            If Measure Is Nothing Then Return
            ' Exit Try falls through to the second block, but that block exits on the same
            ' IsNumeric test, so a non-numeric measure ends up with no items from either block.
            If Not Measure.IsNumeric Then Exit Try
            ' Exit Try here lets the second block run, but it applies the same axis test, so both
            ' groups of items require measures on axis 0, the COLUMNS axis in MDX numbering.
            If Not (Me.QueryTableResult.MeasuresAxisPosition = 0) Then Exit Try
            ' A blank formatted value, such as "  ", skips only the threshold pair; the ranking
            ' submenus below are still built when the measure is numeric.
            If oCell.FormattedValue.Trim() = "" Then Exit Try
            ' The separator is added only after every guard has passed, so no stray separator
            ' appears when the threshold pair is skipped.
            MyMenu.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            Dim NewItem As System.Windows.Forms.ToolStripMenuItem
            ' The caption joins the measure caption and the trimmed formatted value. For example,
            ' a measure "Sales" and a cell showing " 1,200 " give "Sales >= 1,200". The handler
            ' gets the cell itself through Tag, not this text.
            NewItem = New System.Windows.Forms.ToolStripMenuItem(Measure.MeasureCaption & " >= " & oCell.FormattedValue.Trim(), Nothing, New System.EventHandler(AddressOf OnIsolateCellMaxFast))
            ' Both threshold items carry the same Cell object, so the two handlers share one
            ' source of truth for the clicked value.
            NewItem.Tag = oCell
            MyMenu.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem(Measure.MeasureCaption & " <= " & oCell.FormattedValue.Trim(), Nothing, New System.EventHandler(AddressOf OnIsolateCellMinFast))
            NewItem.Tag = oCell
            MyMenu.DropDownItems.Add(NewItem)

        Catch ex As Exception
        End Try
        ' The second block repeats the guards of the first because it also runs when the first
        ' block ends early through Exit Try or an exception. For example, when the formatted value
        ' is blank, oCell and Measure are set and this block still builds the rankings.
        Try
            If oCell Is Nothing Then Exit Try
            If Measure Is Nothing Then Exit Try
            If Not Measure.IsNumeric Then Exit Try
            ' The ranking menus need a loaded CellSet with exactly two axes; with one axis or
            ' three, the block ends here and only the threshold items, if any, remain.
            If Me.QueryTableResult.CellSet Is Nothing Then Exit Try
            If Not (Me.QueryTableResult.CellSet.Axes.Count = 2) Then Exit Try
            If Not (Me.QueryTableResult.MeasuresAxisPosition = 0) Then Exit Try

            ' The resulting layout is: separator, Best, Worst, separator, Best %, Worst %.
            ' Separators are added only before the Best and Best % menus, so each Best/Worst pair
            ' stays together.
            Dim Menu1 As New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_BEST)
            MyMenu.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            MyMenu.DropDownItems.Add(Menu1)

            Dim NewItem As System.Windows.Forms.ToolStripMenuItem
            ' The five count items (5, 10, 15, 20, 25) share one handler and one Tag, so only
            ' their Text tells them apart.
            NewItem = New System.Windows.Forms.ToolStripMenuItem("5", Nothing, New System.EventHandler(AddressOf OnIsolateCellBestFast))
            NewItem.Tag = oCell
            Menu1.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("10", Nothing, New System.EventHandler(AddressOf OnIsolateCellBestFast))
            NewItem.Tag = oCell
            Menu1.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("15", Nothing, New System.EventHandler(AddressOf OnIsolateCellBestFast))
            NewItem.Tag = oCell
            Menu1.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("20", Nothing, New System.EventHandler(AddressOf OnIsolateCellBestFast))
            NewItem.Tag = oCell
            Menu1.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("25", Nothing, New System.EventHandler(AddressOf OnIsolateCellBestFast))
            NewItem.Tag = oCell
            Menu1.DropDownItems.Add(NewItem)
            Menu1.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            ' The more-options item uses the same handler as the numeric items; its Text comes
            ' from the localized resource rather than a number, and the handler receives it in the
            ' same way.
            NewItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, New System.EventHandler(AddressOf OnIsolateCellBestFast))
            NewItem.Tag = oCell
            Menu1.DropDownItems.Add(NewItem)

            ' Added directly after Menu1 with no separator, so Best and Worst sit next to each
            ' other as a pair.
            Dim Menu2 As New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_WORST)
            MyMenu.DropDownItems.Add(Menu2)

            NewItem = New System.Windows.Forms.ToolStripMenuItem("5", Nothing, New System.EventHandler(AddressOf OnIsolateCellWorstFast))
            NewItem.Tag = oCell
            Menu2.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("10", Nothing, New System.EventHandler(AddressOf OnIsolateCellWorstFast))
            NewItem.Tag = oCell
            Menu2.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("15", Nothing, New System.EventHandler(AddressOf OnIsolateCellWorstFast))
            NewItem.Tag = oCell
            Menu2.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("20", Nothing, New System.EventHandler(AddressOf OnIsolateCellWorstFast))
            NewItem.Tag = oCell
            Menu2.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("25", Nothing, New System.EventHandler(AddressOf OnIsolateCellWorstFast))
            NewItem.Tag = oCell
            Menu2.DropDownItems.Add(NewItem)
            Menu2.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            NewItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, New System.EventHandler(AddressOf OnIsolateCellWorstFast))
            NewItem.Tag = oCell
            Menu2.DropDownItems.Add(NewItem)

            ' Every period is removed from the localized Best caption before "%" is appended. For
            ' example, a caption written as "Top." would become "Top%", which names the
            ' percent-based variant.
            Dim Menu3 As New System.Windows.Forms.ToolStripMenuItem(Replace(My.Resources.CubePlayerLocalization.MENU_BEST, ".", "") & "%")
            MyMenu.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            MyMenu.DropDownItems.Add(Menu3)

            NewItem = New System.Windows.Forms.ToolStripMenuItem("5", Nothing, New System.EventHandler(AddressOf OnIsolateCellBestPercentFast))
            NewItem.Tag = oCell
            Menu3.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("10", Nothing, New System.EventHandler(AddressOf OnIsolateCellBestPercentFast))
            NewItem.Tag = oCell
            Menu3.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("15", Nothing, New System.EventHandler(AddressOf OnIsolateCellBestPercentFast))
            NewItem.Tag = oCell
            Menu3.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("20", Nothing, New System.EventHandler(AddressOf OnIsolateCellBestPercentFast))
            NewItem.Tag = oCell
            Menu3.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("25", Nothing, New System.EventHandler(AddressOf OnIsolateCellBestPercentFast))
            NewItem.Tag = oCell
            Menu3.DropDownItems.Add(NewItem)
            Menu3.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            NewItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, New System.EventHandler(AddressOf OnIsolateCellBestPercentFast))
            NewItem.Tag = oCell
            Menu3.DropDownItems.Add(NewItem)

            ' The Worst caption gets the same period-stripping and "%" suffix as the Best % menu
            ' above.
            Dim Menu4 As New System.Windows.Forms.ToolStripMenuItem(Replace(My.Resources.CubePlayerLocalization.MENU_WORST, ".", "") & "%")
            MyMenu.DropDownItems.Add(Menu4)

            NewItem = New System.Windows.Forms.ToolStripMenuItem("5", Nothing, New System.EventHandler(AddressOf OnIsolateCellWorstPercentFast))
            NewItem.Tag = oCell
            Menu4.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("10", Nothing, New System.EventHandler(AddressOf OnIsolateCellWorstPercentFast))
            NewItem.Tag = oCell
            Menu4.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("15", Nothing, New System.EventHandler(AddressOf OnIsolateCellWorstPercentFast))
            NewItem.Tag = oCell
            Menu4.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("20", Nothing, New System.EventHandler(AddressOf OnIsolateCellWorstPercentFast))
            NewItem.Tag = oCell
            Menu4.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("25", Nothing, New System.EventHandler(AddressOf OnIsolateCellWorstPercentFast))
            NewItem.Tag = oCell
            Menu4.DropDownItems.Add(NewItem)
            Menu4.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            NewItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, New System.EventHandler(AddressOf OnIsolateCellWorstPercentFast))
            NewItem.Tag = oCell
            Menu4.DropDownItems.Add(NewItem)

            ' MenuOrder is shared class state outside MyMenu, and it is cleared before refilling.
            ' Without the clear, each right-click would stack another copy of the sort items.
            MenuOrder.DropDownItems.Clear()
            ' Both ascending items use image 204 and both descending items use 205, so the image
            ' index marks the direction, not the hierarchy option.
            NewItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ASCENDING, ImageList16.Images(204), AddressOf OnIsolateCellOrderFast)
            NewItem.Tag = oCell
            MenuOrder.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ASCENDING_HIERARCHY, ImageList16.Images(204), AddressOf OnIsolateCellOrderFast)
            NewItem.Tag = oCell
            MenuOrder.DropDownItems.Add(NewItem)
            MenuOrder.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            NewItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DESCENDING, ImageList16.Images(205), AddressOf OnIsolateCellOrderFast)
            NewItem.Tag = oCell
            MenuOrder.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DESCENDING_HIERARCHY, ImageList16.Images(205), AddressOf OnIsolateCellOrderFast)
            NewItem.Tag = oCell
            MenuOrder.DropDownItems.Add(NewItem)
            MenuOrder.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            ' The hierarchize item also tags the cell and uses the same order handler as the four
            ' sort items, so the handler must tell them apart by the item it receives.
            NewItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_HIERARCHIZE, ImageList16.Images(69), AddressOf OnIsolateCellOrderFast)
            NewItem.Tag = oCell
            MenuOrder.DropDownItems.Add(NewItem)


        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Does the same job as the fast variant, but for a QueryTableCell, which carries its own
    ''' measure name, caption, numeric flag and original values. No row or column is needed.
    ''' </summary>
    Private Sub PrepareIsolateCellMenus(ByRef MyCell As Object, ByRef MyMenu As ToolStripMenuItem)
        Dim Measure As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing
        Dim oCell As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell = Nothing
        Try

            If MyCell Is Nothing Then Return
            ' This is an exact type check on QueryTableCell; any other object, including a raw
            ' ADOMD Cell, returns before any item is added.
            If MyCell.GetType() IsNot GetType(Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell) Then Return

            oCell = CType(MyCell, Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
            ' A cell with no measure name skips the lookup. Measure then stays Nothing, so the
            ' second block also exits and the menu receives nothing.
            If Not oCell.CellMeasure = "" Then
                Measure = Nothing
                ' The lookup is by the cell's measure name. If the indexer throws for an unknown
                ' name, the Catch swallows it, Measure stays Nothing, and no items are added.
                Measure = Me.QueryTableResult.QueryMeasures(oCell.CellMeasure)
                If Measure Is Nothing Then Return
                ' This tests the cell's own numeric flag, while the second block tests
                ' Measure.IsNumeric. A non-numeric cell under a numeric measure therefore loses
                ' only the threshold pair and still gets the ranking submenus.
                If Not oCell.IsNumericCell Then Exit Try
                If Not (Me.QueryTableResult.MeasuresAxisPosition = 0) Then Exit Try
                ' The threshold items need both original values. If either is missing, Exit Try
                ' skips the pair but leaves the rankings to the second block.
                If oCell.ValueOriginal Is Nothing Then Exit Try
                If oCell.FormattedValueOriginal Is Nothing Then Exit Try
                ' A blank original formatted value, such as "", also skips only the threshold
                ' pair.
                If oCell.FormattedValueOriginal.Trim() = "" Then Exit Try
                MyMenu.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
                Dim NewItem As System.Windows.Forms.ToolStripMenuItem
                ' The caption uses the cell's own measure caption and original formatted value,
                ' not the looked-up Measure. For example, "Qty" with "42" gives "Qty >= 42".
                NewItem = New System.Windows.Forms.ToolStripMenuItem(oCell.CellMeasureCaption & " >= " & oCell.FormattedValueOriginal.Trim(), Nothing, New System.EventHandler(AddressOf OnIsolateCellMax))
                NewItem.Tag = oCell
                MyMenu.DropDownItems.Add(NewItem)
                NewItem = New System.Windows.Forms.ToolStripMenuItem(oCell.CellMeasureCaption & " <= " & oCell.FormattedValueOriginal.Trim(), Nothing, New System.EventHandler(AddressOf OnIsolateCellMin))
                NewItem.Tag = oCell
                MyMenu.DropDownItems.Add(NewItem)
            End If
        Catch ex As Exception
        End Try
        ' This runs after the first block whether it finished, exited early or threw, unless a
        ' Return there ended the method.
        Try
            If oCell Is Nothing Then Exit Try
            ' Measure is set only when the cell named a measure and the lookup succeeded, so this
            ' guard carries the first block's outcome forward.
            If Measure Is Nothing Then Exit Try
            If Not Measure.IsNumeric Then Exit Try
            If Me.QueryTableResult.CellSet Is Nothing Then Exit Try
            If Not (Me.QueryTableResult.CellSet.Axes.Count = 2) Then Exit Try
            If Not (Me.QueryTableResult.MeasuresAxisPosition = 0) Then Exit Try

            ' The submenu structure, labels and Tag use are the same as in the fast variant; only
            ' the handlers are the non-fast ones, which receive a QueryTableCell rather than a
            ' Cell.
            Dim Menu1 As New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_BEST)
            MyMenu.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            MyMenu.DropDownItems.Add(Menu1)

            Dim NewItem As System.Windows.Forms.ToolStripMenuItem
            NewItem = New System.Windows.Forms.ToolStripMenuItem("5", Nothing, New System.EventHandler(AddressOf OnIsolateCellBest))
            NewItem.Tag = oCell
            Menu1.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("10", Nothing, New System.EventHandler(AddressOf OnIsolateCellBest))
            NewItem.Tag = oCell
            Menu1.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("15", Nothing, New System.EventHandler(AddressOf OnIsolateCellBest))
            NewItem.Tag = oCell
            Menu1.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("20", Nothing, New System.EventHandler(AddressOf OnIsolateCellBest))
            NewItem.Tag = oCell
            Menu1.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("25", Nothing, New System.EventHandler(AddressOf OnIsolateCellBest))
            NewItem.Tag = oCell
            Menu1.DropDownItems.Add(NewItem)
            Menu1.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            NewItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, New System.EventHandler(AddressOf OnIsolateCellBest))
            NewItem.Tag = oCell
            Menu1.DropDownItems.Add(NewItem)

            Dim Menu2 As New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_WORST)
            MyMenu.DropDownItems.Add(Menu2)

            NewItem = New System.Windows.Forms.ToolStripMenuItem("5", Nothing, New System.EventHandler(AddressOf OnIsolateCellWorst))
            NewItem.Tag = oCell
            Menu2.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("10", Nothing, New System.EventHandler(AddressOf OnIsolateCellWorst))
            NewItem.Tag = oCell
            Menu2.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("15", Nothing, New System.EventHandler(AddressOf OnIsolateCellWorst))
            NewItem.Tag = oCell
            Menu2.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("20", Nothing, New System.EventHandler(AddressOf OnIsolateCellWorst))
            NewItem.Tag = oCell
            Menu2.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("25", Nothing, New System.EventHandler(AddressOf OnIsolateCellWorst))
            NewItem.Tag = oCell
            Menu2.DropDownItems.Add(NewItem)
            Menu2.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            NewItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, New System.EventHandler(AddressOf OnIsolateCellWorst))
            NewItem.Tag = oCell
            Menu2.DropDownItems.Add(NewItem)

            ' The percent menus use the same period-stripped caption plus "%" as in the fast
            ' variant.
            Dim Menu3 As New System.Windows.Forms.ToolStripMenuItem(Replace(My.Resources.CubePlayerLocalization.MENU_BEST, ".", "") & "%")
            MyMenu.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            MyMenu.DropDownItems.Add(Menu3)

            NewItem = New System.Windows.Forms.ToolStripMenuItem("5", Nothing, New System.EventHandler(AddressOf OnIsolateCellBestPercent))
            NewItem.Tag = oCell
            Menu3.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("10", Nothing, New System.EventHandler(AddressOf OnIsolateCellBestPercent))
            NewItem.Tag = oCell
            Menu3.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("15", Nothing, New System.EventHandler(AddressOf OnIsolateCellBestPercent))
            NewItem.Tag = oCell
            Menu3.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("20", Nothing, New System.EventHandler(AddressOf OnIsolateCellBestPercent))
            NewItem.Tag = oCell
            Menu3.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("25", Nothing, New System.EventHandler(AddressOf OnIsolateCellBestPercent))
            NewItem.Tag = oCell
            Menu3.DropDownItems.Add(NewItem)
            Menu3.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            NewItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, New System.EventHandler(AddressOf OnIsolateCellBestPercent))
            NewItem.Tag = oCell
            Menu3.DropDownItems.Add(NewItem)

            Dim Menu4 As New System.Windows.Forms.ToolStripMenuItem(Replace(My.Resources.CubePlayerLocalization.MENU_WORST, ".", "") & "%")
            MyMenu.DropDownItems.Add(Menu4)

            NewItem = New System.Windows.Forms.ToolStripMenuItem("5", Nothing, New System.EventHandler(AddressOf OnIsolateCellWorstPercent))
            NewItem.Tag = oCell
            Menu4.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("10", Nothing, New System.EventHandler(AddressOf OnIsolateCellWorstPercent))
            NewItem.Tag = oCell
            Menu4.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("15", Nothing, New System.EventHandler(AddressOf OnIsolateCellWorstPercent))
            NewItem.Tag = oCell
            Menu4.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("20", Nothing, New System.EventHandler(AddressOf OnIsolateCellWorstPercent))
            NewItem.Tag = oCell
            Menu4.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem("25", Nothing, New System.EventHandler(AddressOf OnIsolateCellWorstPercent))
            NewItem.Tag = oCell
            Menu4.DropDownItems.Add(NewItem)
            Menu4.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            NewItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, New System.EventHandler(AddressOf OnIsolateCellWorstPercent))
            NewItem.Tag = oCell
            Menu4.DropDownItems.Add(NewItem)

            ' This clears and refills the same shared MenuOrder as the fast variant. Whichever
            ' variant ran last decides which order handler, and which type of tagged cell, the
            ' sort items use.
            MenuOrder.DropDownItems.Clear()
            NewItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ASCENDING, ImageList16.Images(204), AddressOf OnIsolateCellOrder)
            NewItem.Tag = oCell
            MenuOrder.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_ASCENDING_HIERARCHY, ImageList16.Images(204), AddressOf OnIsolateCellOrder)
            NewItem.Tag = oCell
            MenuOrder.DropDownItems.Add(NewItem)
            MenuOrder.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            NewItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DESCENDING, ImageList16.Images(205), AddressOf OnIsolateCellOrder)
            NewItem.Tag = oCell
            MenuOrder.DropDownItems.Add(NewItem)
            NewItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DESCENDING_HIERARCHY, ImageList16.Images(205), AddressOf OnIsolateCellOrder)
            NewItem.Tag = oCell
            MenuOrder.DropDownItems.Add(NewItem)
            MenuOrder.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            NewItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_HIERARCHIZE, ImageList16.Images(69), AddressOf OnIsolateCellOrder)
            NewItem.Tag = oCell
            MenuOrder.DropDownItems.Add(NewItem)


        Catch ex As Exception
        End Try

    End Sub
#End Region


End Class

End Namespace
