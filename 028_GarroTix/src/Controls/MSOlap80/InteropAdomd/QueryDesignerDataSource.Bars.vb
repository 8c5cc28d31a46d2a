' Builds the extended drop-down for a cube member: navigation items, drill-down to child levels,
' and relative-period items for time dimensions. Every item carries its Member, or a Level for
' drill-down entries, in Tag, and handlers read their input back from there. The period handlers
' each store an index in PostaviIndeksVremenskogPomaka and then pass through one shared worker
' that checks the clicked item before handing its member to OneMenuThisLastTimemember.
' VremenskiPomak turns the period dialog's choices into a format string in MFormat and a
' five-field signed offset string in MPomak, using the same index numbering.
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView

#Region " Private Methhods "

    ''' <summary>
    ''' Rebuilds MyMenu's drop-down from scratch for MyMember. Exceptions in the navigation and
    ''' drill-down part are swallowed, leaving the items added so far. The time-dimension part that
    ''' follows runs outside that Try, so its exceptions reach the caller.
    ''' </summary>
    Friend Sub PrepareExtendedMemberMenuExternal(ByRef MyMember As Connectors.MSOlap80.AdomdInterop.Server.Member, ByRef MyMenu As System.Windows.Forms.ToolStripMenuItem)

        Try
            ' Clearing first keeps repeated openings from piling up items, and the Count = 1 test
            ' further down depends on the list starting empty here.
            MyMenu.DropDownItems.Clear()
            Dim MyItem As ToolStripMenuItem

            ' Create menu item and add it to the menu
            MyItem = New ToolStripMenuItem(MyMember.MemberCaption, ImageList16Olap.Images(33), AddressOf Me.OnMenuAddMember)
            ' Handlers get the member back from Tag rather than from a field, so each item must
            ' carry it.
            MyItem.Tag = MyMember
            MyMenu.DropDownItems.Add(MyItem)
            ' Prev/next, parallel and range items need a level with members. If Level is Nothing,
            ' reading Cardinality throws and control jumps to the Catch, skipping the rest of the
            ' Try.
            If MyMember.Level.Cardinality > 0 Then


                MyMenu.DropDownItems.Add(New ToolStripSeparator)

                MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0075_PrevMember, ImageList16Olap.Images(33), AddressOf Me.PrevMemberMenuClicked)
                MyItem.Tag = MyMember
                MyMenu.DropDownItems.Add(MyItem)

                MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0075_NextMember, ImageList16Olap.Images(33), AddressOf Me.NextMemberMenuClicked)
                MyItem.Tag = MyMember
                MyMenu.DropDownItems.Add(MyItem)

                MyMenu.DropDownItems.Add(New ToolStripSeparator)

                ' The parallel-member item is offered only on time hierarchies and gets its own
                ' trailing separator.
                If MyMember.Heirarchy.IsTimeHierarchy Then
                    MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0075_ParallelMember, ImageList16Olap.Images(49), AddressOf Me.ParallelMenuClicked)
                    MyItem.Tag = MyMember
                    MyMenu.DropDownItems.Add(MyItem)

                    MyMenu.DropDownItems.Add(New ToolStripSeparator)
                End If

                ' Range items are left out for Essbase servers. Every path through this block ends
                ' with a separator, which the Count = 1 test below relies on.
                If Server.ServerType <> Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.HyperionEssbase Then
                    Dim temp As String = MyMember.Caption
                    ' Caption is used here rather than MemberCaption and is cut for the label,
                    ' e.g. a 60-character caption becomes its first 50 characters plus " ..." (54
                    ' characters).
                    If temp.Length > 50 Then temp = temp.Substring(0, 50) & " ..."
                    Dim MyIcon As Image

                    ' Both range items share one icon, index 54 for time hierarchies and 35
                    ' otherwise.
                    If MyMember.Heirarchy.IsTimeHierarchy Then
                        MyIcon = ImageList16Olap.Images(54)
                    Else
                        MyIcon = ImageList16Olap.Images(35)
                    End If


                    ' The arrow text on each side of the caption is the only thing telling the two
                    ' range items apart; both carry the same member.
                    MyItem = New ToolStripMenuItem(">>> : " & temp, MyIcon, AddressOf Me.FromStartMenuClicked)
                    MyItem.Tag = MyMember
                    MyMenu.DropDownItems.Add(MyItem)

                    MyItem = New ToolStripMenuItem(temp & ": <<<", MyIcon, AddressOf Me.UpToEndMenuClicked)
                    MyItem.Tag = MyMember
                    MyMenu.DropDownItems.Add(MyItem)

                    MyMenu.DropDownItems.Add(New ToolStripSeparator)
                End If

            End If

            ' Members without a level or without children get no drill-down items and fall through
            ' to the time section.
            If MyMember.Level Is Nothing Then Exit Try
            If MyMember.ChildCount <= 0 Then Exit Try

            ' With children but no deeper level, only Ascendants is offered, and child and level
            ' items are skipped.
            If MyMember.Level.NextLevel Is Nothing Then
                MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0075_Ascendants, ImageList16Olap.Images(33), AddressOf Me.AscendansMenuClicked)
                MyItem.Tag = MyMember
                MyMenu.DropDownItems.Add(MyItem)

                Exit Try
            End If

            ' A count of 1 means only the caption item exists because the Cardinality branch was
            ' skipped, so a separator is added here. Otherwise that branch already ended with one.
            If MyMenu.DropDownItems.Count = 1 Then MyMenu.DropDownItems.Add(New ToolStripSeparator)

            MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0075_FirstChild, ImageList16Olap.Images(33), AddressOf Me.FirstChildMenuClicked)
            MyItem.Tag = MyMember
            MyMenu.DropDownItems.Add(MyItem)

            MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0075_LastChild, ImageList16Olap.Images(33), AddressOf Me.LasttChildMenuClicked)
            MyItem.Tag = MyMember
            MyMenu.DropDownItems.Add(MyItem)

            MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0075_Ascendants, ImageList16Olap.Images(33), AddressOf Me.AscendansMenuClicked)
            MyItem.Tag = MyMember
            MyMenu.DropDownItems.Add(MyItem)

            Dim MyLevel As Connectors.MSOlap80.AdomdInterop.Server.Level = MyMember.Level.NextLevel

            ' The label is the localized text with the literal "CHILDREN" appended.
            MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0075_Children & "Children".ToUpper, ImageList16Olap.Images(33), AddressOf Me.ChildrenMenuClicked)
            MyItem.Tag = MyMember
            MyMenu.DropDownItems.Add(MyItem)

            MyMenu.DropDownItems.Add(New ToolStripSeparator)

            ' Adds one item per level below the member's level, down to the bottom level. For
            ' example, a member on Year with Quarter, Month and Day below gets three items. These
            ' items carry the Level, not the Member, in Tag, so DrillDownMemberDescendantLevel
            ' receives a Level.
            While MyLevel IsNot Nothing
                MyItem = New ToolStripMenuItem(MyLevel.Caption, ImageList16Olap.Images(GarroTix.Controls.MSOlap80.AdomdControlBase.IconHelper.GetLevelIconIndex(MyLevel.Depth)), AddressOf Me.DrillDownMemberDescendantLevel)
                MyItem.Tag = MyLevel
                MyMenu.DropDownItems.Add(MyItem)
                ' Equivalent to taking NextLevel directly; the loop stops when it is Nothing.
                If MyLevel.NextLevel IsNot Nothing Then
                    MyLevel = MyLevel.NextLevel
                Else
                    MyLevel = Nothing
                End If
            End While

        Catch ex As Exception

        End Try

        ' Runs after the Try whether or not it ended early, so time items are appended after
        ' whatever navigation items were built. An exception thrown here is not caught in this
        ' method.
        If (MyMember.Dimension.IsTimeDimension = True) Then


            MyMenu.DropDownItems.Add(New ToolStripSeparator)

            ' A new variable is declared because the one inside the Try is scoped to that block.
            Dim MyItem As ToolStripMenuItem

            ' Create menu item and add it to the menu
            MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0015_PARALEL_PERIOD, Nothing, AddressOf OnMenuParallelPeriodExtended)
            MyItem.Tag = MyMember
            MyMenu.DropDownItems.Add(MyItem)

            ' This item has no click handler; it acts only as a parent whose submenu is filled
            ' from the hierarchy by PreparePeriodsToDateMenus.
            MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0015_PERIOD_TO_DATE)
            MyItem.Tag = MyMember
            PreparePeriodsToDateMenus(MyMember.Heirarchy, MyItem)
            MyMenu.DropDownItems.Add(MyItem)

            MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0015_LAST_PERIOD, Nothing, AddressOf OnMenuLastPeriodsExtended)
            MyItem.Tag = MyMember
            MyMenu.DropDownItems.Add(MyItem)

            MyMenu.DropDownItems.Add(New ToolStripSeparator)

            ' The level subtype decides which relative-period pairs appear. Days get
            ' today/yesterday; weeks, months, quarters and years get their own this/last pair.
            ' Half-year, hours, minutes and seconds get none. Any other subtype gets every pair.
            ' Date calculate is added for days, months, years and the fallback, but not for weeks
            ' or quarters.
            If MyMember.Level.SubType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelTypeEnum.MDLEVEL_TYPE_TIME_DAYS Then
                MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0015_TODAY, Nothing, AddressOf OnMenuTodayExternal)
                MyItem.Tag = MyMember
                MyMenu.DropDownItems.Add(MyItem)

                ' The five leading spaces indent each "last" item under its matching "this" item;
                ' the fallback list uses the same pattern.
                MyItem = New ToolStripMenuItem("     " & My.Resources.CubePlayerLocalization.Z0015_YESTERDAY, Nothing, AddressOf OnMenuYesterdayExternal)
                MyItem.Tag = MyMember
                MyMenu.DropDownItems.Add(MyItem)

                MyMenu.DropDownItems.Add(New ToolStripSeparator)

                MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0015_DATE_CALCULATE, Nothing, AddressOf OnMenuDateCalculateExternal)
                MyItem.Tag = MyMember
                MyMenu.DropDownItems.Add(MyItem)
            Else

                If MyMember.Level.SubType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelTypeEnum.MDLEVEL_TYPE_TIME_WEEKS Then
                    MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0017_THIS_WEEK, Nothing, AddressOf OnMenuThisWeekExternal)
                    MyItem.Tag = MyMember
                    MyMenu.DropDownItems.Add(MyItem)

                    MyItem = New ToolStripMenuItem("     " & My.Resources.CubePlayerLocalization.Z0015_LAST_WEEK, Nothing, AddressOf OnMenuLastWeekExternal)
                    MyItem.Tag = MyMember
                    MyMenu.DropDownItems.Add(MyItem)
                Else

                    If MyMember.Level.SubType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelTypeEnum.MDLEVEL_TYPE_TIME_MONTHS Then
                        MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0017_THIS_MONTH, Nothing, AddressOf OnMenuThisMonthExternal)
                        MyItem.Tag = MyMember
                        MyMenu.DropDownItems.Add(MyItem)

                        MyItem = New ToolStripMenuItem("     " & My.Resources.CubePlayerLocalization.Z0015_LAST_MONTH, Nothing, AddressOf OnMenuLastMonthExternal)
                        MyItem.Tag = MyMember
                        MyMenu.DropDownItems.Add(MyItem)

                        MyMenu.DropDownItems.Add(New ToolStripSeparator)

                        MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0015_DATE_CALCULATE, Nothing, AddressOf OnMenuDateCalculateExternal)
                        MyItem.Tag = MyMember
                        MyMenu.DropDownItems.Add(MyItem)
                    Else

                        If MyMember.Level.SubType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelTypeEnum.MDLEVEL_TYPE_TIME_QUARTERS Then
                            MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0017_THIS_QUARTER, Nothing, AddressOf OnMenuThisQuarterExternal)
                            MyItem.Tag = MyMember
                            MyMenu.DropDownItems.Add(MyItem)

                            MyItem = New ToolStripMenuItem("     " & My.Resources.CubePlayerLocalization.Z0015_LAST_Quarter, Nothing, AddressOf OnMenuLastQuarterExternal)
                            MyItem.Tag = MyMember
                            MyMenu.DropDownItems.Add(MyItem)
                        Else

                            If MyMember.Level.SubType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelTypeEnum.MDLEVEL_TYPE_TIME_YEARS Then
                                MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0017_THIS_YEAR, Nothing, AddressOf OnMenuThisYearExternal)
                                MyItem.Tag = MyMember
                                MyMenu.DropDownItems.Add(MyItem)

                                MyItem = New ToolStripMenuItem("     " & My.Resources.CubePlayerLocalization.Z0015_LAST_YEAR, Nothing, AddressOf OnMenuLastYearClicked)
                                MyItem.Tag = MyMember
                                MyMenu.DropDownItems.Add(MyItem)

                                MyMenu.DropDownItems.Add(New ToolStripSeparator)

                                MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0015_DATE_CALCULATE, Nothing, AddressOf OnMenuDateCalculateExternal)
                                MyItem.Tag = MyMember
                                MyMenu.DropDownItems.Add(MyItem)
                            Else
                                ' These four subtypes add nothing, so the menu ends with the
                                ' separator added before this chain.
                                If MyMember.Level.SubType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelTypeEnum.MDLEVEL_TYPE_TIME_HALF_YEAR Then
                                Else
                                    If MyMember.Level.SubType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelTypeEnum.MDLEVEL_TYPE_TIME_HOURS Then
                                    Else
                                        If MyMember.Level.SubType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelTypeEnum.MDLEVEL_TYPE_TIME_MINUTES Then
                                        Else
                                            If MyMember.Level.SubType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelTypeEnum.MDLEVEL_TYPE_TIME_SECONDS Then
                                            Else
                                                ' The fallback for subtypes not matched above,
                                                ' including non-time subtypes, adds all five pairs
                                                ' and date calculate.
                                                MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0015_TODAY, Nothing, AddressOf OnMenuTodayExternal)
                                                MyItem.Tag = MyMember
                                                MyMenu.DropDownItems.Add(MyItem)

                                                MyItem = New ToolStripMenuItem("     " & My.Resources.CubePlayerLocalization.Z0015_YESTERDAY, Nothing, AddressOf OnMenuYesterdayExternal)
                                                MyItem.Tag = MyMember
                                                MyMenu.DropDownItems.Add(MyItem)

                                                MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0017_THIS_WEEK, Nothing, AddressOf OnMenuThisWeekExternal)
                                                MyItem.Tag = MyMember
                                                MyMenu.DropDownItems.Add(MyItem)

                                                MyItem = New ToolStripMenuItem("     " & My.Resources.CubePlayerLocalization.Z0015_LAST_WEEK, Nothing, AddressOf OnMenuLastWeekExternal)
                                                MyItem.Tag = MyMember
                                                MyMenu.DropDownItems.Add(MyItem)

                                                MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0017_THIS_MONTH, Nothing, AddressOf OnMenuThisMonthExternal)
                                                MyItem.Tag = MyMember
                                                MyMenu.DropDownItems.Add(MyItem)

                                                MyItem = New ToolStripMenuItem("     " & My.Resources.CubePlayerLocalization.Z0015_LAST_MONTH, Nothing, AddressOf OnMenuLastMonthExternal)
                                                MyItem.Tag = MyMember
                                                MyMenu.DropDownItems.Add(MyItem)

                                                MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0017_THIS_QUARTER, Nothing, AddressOf OnMenuThisQuarterExternal)
                                                MyItem.Tag = MyMember
                                                MyMenu.DropDownItems.Add(MyItem)

                                                MyItem = New ToolStripMenuItem("     " & My.Resources.CubePlayerLocalization.Z0015_LAST_Quarter, Nothing, AddressOf OnMenuLastQuarterExternal)
                                                MyItem.Tag = MyMember
                                                MyMenu.DropDownItems.Add(MyItem)

                                                MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0017_THIS_YEAR, Nothing, AddressOf OnMenuThisYearExternal)
                                                MyItem.Tag = MyMember
                                                MyMenu.DropDownItems.Add(MyItem)

                                                MyItem = New ToolStripMenuItem("     " & My.Resources.CubePlayerLocalization.Z0015_LAST_YEAR, Nothing, AddressOf OnMenuLastYearClicked)
                                                MyItem.Tag = MyMember
                                                MyMenu.DropDownItems.Add(MyItem)

                                                MyMenu.DropDownItems.Add(New ToolStripSeparator)

                                                MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0015_DATE_CALCULATE, Nothing, AddressOf OnMenuDateCalculateExternal)
                                                MyItem.Tag = MyMember
                                                MyMenu.DropDownItems.Add(MyItem)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub

#End Region


#Region " Properties "

    ''' <summary>
    ''' Format text set by VremenskiPomak, with double quotes replaced by "|".
    ''' </summary>
    Public Property MFormat() As String
        Get
            Return MyF
        End Get
        Set(ByVal Value As String)
            MyF = Value
        End Set
    End Property

    ''' <summary>
    ''' Offset string set by VremenskiPomak: five "|"-separated fields, or empty when the selected
    ''' index matches no case.
    ''' </summary>
    Public Property MPomak() As String
        Get
            Return MyPomak
        End Get
        Set(ByVal Value As String)
            MyPomak = Value
        End Set
    End Property

    ''' <summary>
    ''' Index set by each period handler just before the shared worker runs, numbered the same way
    ''' as ComboBoxPeriod in VremenskiPomak.
    ''' </summary>
    Public Property PostaviIndeksVremenskogPomaka() As Integer
        Get
            Return OdabraniVremenskiIndeks
        End Get
        Set(ByVal Value As Integer)
            OdabraniVremenskiIndeks = Value
        End Set
    End Property

#End Region

#Region " Menu Clicks "

    ''' <summary>
    ''' Reads the period dialog and stores its format and offset on this control. The overload below
    ''' repeats this logic for the other form type, so the two must change together.
    ''' </summary>
    Public Sub VremenskiPomak(ByVal myform As FormSelectedPeriod_New)
        Dim Pomak As String = ""
        ' Every double quote becomes "|", e.g. dd"."MM is stored as dd|.|MM.
        Me.MFormat = Replace(myform.TextBoxFormat.Text, Chr(34), "|")
        If myform.ComboBoxPeriod.SelectedIndex = 0 Then
            ' Index 0 builds five fields from the five spinners, adding "+" before non-negative
            ' values because negatives already carry "-". For example, spinner values 0, -1, 2, 0,
            ' 5 give "+0|-1|+2|+0|+5".
            If myform.NumericUpDown1.Value >= 0 Then Pomak = "+"
            Pomak &= myform.NumericUpDown1.Value.ToString & "|"
            If myform.NumericUpDown2.Value >= 0 Then Pomak &= "+"
            Pomak &= myform.NumericUpDown2.Value.ToString & "|"
            If myform.NumericUpDown3.Value >= 0 Then Pomak &= "+"
            Pomak &= myform.NumericUpDown3.Value.ToString & "|"

            If myform.NumericUpDown4.Value >= 0 Then Pomak &= "+"
            Pomak &= myform.NumericUpDown4.Value.ToString & "|"
            If myform.NumericUpDown5.Value >= 0 Then Pomak &= "+"
            Pomak &= myform.NumericUpDown5.Value.ToString
        ElseIf myform.ComboBoxPeriod.SelectedIndex = 1 Then
            ' Indices 1 to 10 use fixed strings. A single -1 marks the shifted field: the first
            ' field for last year (6), the third for last month (4) and the fifth for yesterday
            ' (2).
            Pomak = "+0|+0|+0|+0|+0" 'danas
        ElseIf myform.ComboBoxPeriod.SelectedIndex = 2 Then
            Pomak = "+0|+0|+0|+0|-1" 'juce
        ElseIf myform.ComboBoxPeriod.SelectedIndex = 3 Then
            ' The week cases put "W" and the quarter cases put "Q" in the first field instead of a
            ' signed number, so a reader of MPomak cannot assume all five fields are numeric.
            Pomak = "W|+0|+0|-1|+0" 'prosle nedelje
        ElseIf myform.ComboBoxPeriod.SelectedIndex = 4 Then
            Pomak = "+0|+0|-1|+0|+0" 'prosli mesec
        ElseIf myform.ComboBoxPeriod.SelectedIndex = 5 Then
            Pomak = "Q|-1|+0|+0|+0" 'prosli kvartal
        ElseIf myform.ComboBoxPeriod.SelectedIndex = 6 Then
            Pomak = "-1|+0|+0|+0|+0" 'prosla godina
        ElseIf myform.ComboBoxPeriod.SelectedIndex = 7 Then
            Pomak = "W|+0|+0|+0|+0" 'ova nedelja
        ElseIf myform.ComboBoxPeriod.SelectedIndex = 8 Then
            Pomak = "+0|+0|-0|+0|+0" 'ovaj mesec
        ElseIf myform.ComboBoxPeriod.SelectedIndex = 9 Then
            Pomak = "Q|+0|+0|+0|+0" 'ovaj kvartal
        ElseIf myform.ComboBoxPeriod.SelectedIndex = 10 Then
            Pomak = "+0|+0|+0|+0|+0" 'ova godina
        End If

        ' If the index is outside 0 to 10, for example -1 with nothing selected, Pomak is still
        ' empty and MPomak is set to "".
        Me.MPomak = Pomak

    End Sub

    ''' <summary>
    ''' Same logic as the overload above, for FormSelectedPeriod_New_1; the two must produce
    ''' identical strings.
    ''' </summary>
    Public Sub VremenskiPomak(ByVal myform As FormSelectedPeriod_New_1)
        Dim Pomak As String = ""
        Me.MFormat = Replace(myform.TextBoxFormat.Text, Chr(34), "|")
        If myform.ComboBoxPeriod.SelectedIndex = 0 Then
            If myform.NumericUpDown1.Value >= 0 Then Pomak = "+"
            Pomak &= myform.NumericUpDown1.Value.ToString & "|"
            If myform.NumericUpDown2.Value >= 0 Then Pomak &= "+"
            Pomak &= myform.NumericUpDown2.Value.ToString & "|"
            If myform.NumericUpDown3.Value >= 0 Then Pomak &= "+"
            Pomak &= myform.NumericUpDown3.Value.ToString & "|"

            If myform.NumericUpDown4.Value >= 0 Then Pomak &= "+"
            Pomak &= myform.NumericUpDown4.Value.ToString & "|"
            If myform.NumericUpDown5.Value >= 0 Then Pomak &= "+"
            Pomak &= myform.NumericUpDown5.Value.ToString
        ElseIf myform.ComboBoxPeriod.SelectedIndex = 1 Then
            Pomak = "+0|+0|+0|+0|+0" 'danas
        ElseIf myform.ComboBoxPeriod.SelectedIndex = 2 Then
            Pomak = "+0|+0|+0|+0|-1" 'juce
        ElseIf myform.ComboBoxPeriod.SelectedIndex = 3 Then
            Pomak = "W|+0|+0|-1|+0" 'prosle nedelje
        ElseIf myform.ComboBoxPeriod.SelectedIndex = 4 Then
            Pomak = "+0|+0|-1|+0|+0" 'prosli mesec
        ElseIf myform.ComboBoxPeriod.SelectedIndex = 5 Then
            Pomak = "Q|-1|+0|+0|+0" 'prosli kvartal
        ElseIf myform.ComboBoxPeriod.SelectedIndex = 6 Then
            Pomak = "-1|+0|+0|+0|+0" 'prosla godina
        ElseIf myform.ComboBoxPeriod.SelectedIndex = 7 Then
            Pomak = "W|+0|+0|+0|+0" 'ova nedelja
        ElseIf myform.ComboBoxPeriod.SelectedIndex = 8 Then
            Pomak = "+0|+0|-0|+0|+0" 'ovaj mesec
        ElseIf myform.ComboBoxPeriod.SelectedIndex = 9 Then
            Pomak = "Q|+0|+0|+0|+0" 'ovaj kvartal
        ElseIf myform.ComboBoxPeriod.SelectedIndex = 10 Then
            Pomak = "+0|+0|+0|+0|+0" 'ova godina
        End If

        Me.MPomak = Pomak
    End Sub

    ''' <summary>
    ''' The values stored by these handlers are the ComboBoxPeriod indices that VremenskiPomak
    ''' reads: 0 date calculate, 1 today, 2 yesterday, 3 last week, 4 last month, 5 last quarter, 6 last year, 7
    ''' this week, 8 this month, 9 this quarter, 10 this year. Keep both sides in step when adding a
    ''' period.
    ''' </summary>
    Private Sub OnMenuDateCalculateExternal(ByVal MySender As Object, ByVal e As System.EventArgs)

        PostaviIndeksVremenskogPomaka = 0
        ' The index is set before the shared worker runs, so it already holds the new value when
        ' OneMenuThisLastTimemember is called. It also stays set if the worker exits early.
        OnMenuLastYearExternal(MySender, e)
    End Sub

    Private Sub OnMenuTodayExternal(ByVal MySender As Object, ByVal e As System.EventArgs)
        PostaviIndeksVremenskogPomaka = 1
        OnMenuLastYearExternal(MySender, e)
    End Sub


    Private Sub OnMenuYesterdayExternal(ByVal MySender As Object, ByVal e As System.EventArgs)
        PostaviIndeksVremenskogPomaka = 2
        OnMenuLastYearExternal(MySender, e)
    End Sub

    Private Sub OnMenuLastWeekExternal(ByVal MySender As Object, ByVal e As System.EventArgs)
        PostaviIndeksVremenskogPomaka = 3
        OnMenuLastYearExternal(MySender, e)
    End Sub

    Private Sub OnMenuThisWeekExternal(ByVal MySender As Object, ByVal e As System.EventArgs)
        PostaviIndeksVremenskogPomaka = 7
        OnMenuLastYearExternal(MySender, e)
    End Sub

    Private Sub OnMenuLastMonthExternal(ByVal MySender As Object, ByVal e As System.EventArgs)
        PostaviIndeksVremenskogPomaka = 4
        OnMenuLastYearExternal(MySender, e)
    End Sub

    Private Sub OnMenuThisMonthExternal(ByVal MySender As Object, ByVal e As System.EventArgs)
        PostaviIndeksVremenskogPomaka = 8
        OnMenuLastYearExternal(MySender, e)
    End Sub

    Private Sub OnMenuLastQuarterExternal(ByVal MySender As Object, ByVal e As System.EventArgs)
        PostaviIndeksVremenskogPomaka = 5
        OnMenuLastYearExternal(MySender, e)
    End Sub

    Private Sub OnMenuThisQuarterExternal(ByVal MySender As Object, ByVal e As System.EventArgs)
        PostaviIndeksVremenskogPomaka = 9
        OnMenuLastYearExternal(MySender, e)
    End Sub

    Private Sub OnMenuThisYearExternal(ByVal MySender As Object, ByVal e As System.EventArgs)
        PostaviIndeksVremenskogPomaka = 10
        OnMenuLastYearExternal(MySender, e)
    End Sub

    ''' <summary>
    ''' Despite the names, this is the last-year handler, and OnMenuLastYearExternal below is the
    ''' worker shared by every period handler.
    ''' </summary>
    Private Sub OnMenuLastYearClicked(ByVal MySender As Object, ByVal e As System.EventArgs)
        PostaviIndeksVremenskogPomaka = 6
        OnMenuLastYearExternal(MySender, e)
    End Sub

    ''' <summary>
    ''' Shared worker for all period items. It confirms the sender is a menu item tagged with a
    ''' Member and passes that member on, swallowing any exception from the call.
    ''' </summary>
    Private Sub OnMenuLastYearExternal(ByVal MySender As Object, ByVal e As System.EventArgs)

        If MySender Is Nothing Then Exit Sub
        ' This compares exact types, so a subclass of ToolStripMenuItem is rejected as well as any
        ' other sender.
        If MySender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub

        Dim MyMenu As ToolStripMenuItem = MySender

        If MyMenu Is Nothing Then Exit Sub
        If MyMenu.Tag Is Nothing Then Exit Sub
        ' Items built above carry a Member in Tag, except the level drill-down items, which carry
        ' a Level and would be rejected here.
        If MyMenu.Tag.GetType IsNot GetType(Connectors.MSOlap80.AdomdInterop.Server.Member) Then Exit Sub
        Try

            Dim MyMember As Connectors.MSOlap80.AdomdInterop.Server.Member = MyMenu.Tag

            ' The member comes from the clicked item's Tag, set when the menu was built.
            Call OneMenuThisLastTimemember(MyMember)



        Catch ex As Exception

        End Try

    End Sub

#End Region

End Class
End Namespace
