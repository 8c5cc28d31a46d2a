' Fills and drives a pop-up completion list for an MDX query editor. InitFunctions loads two fixed
' word lists, elementF and mdxF. PopulateFunctions, PopulateElements and PopulateMeasures each
' clear the shared ListViewControl and refill it from one source: a word list, the children of a
' VezanaLista node, or the merged measure dictionaries. DoDoubleClick and DoTab read the selected
' row and, depending on FunctionMode, write text into MdxQueryEditor through PutItDown or
' InsertString, drill into a chosen element, or switch tabs. IsProcessing opens the form beside
' the editor point, kept inside the screen's working area, and on closing moves buffer into
' backBuffer and hides the form.
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.Utility
Imports System.Collections.Generic
Imports GarroTix.Utility.libObradaSifara

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMdxIntelliSense
    Inherits System.Windows.Forms.Form

#Region " Private fields "


    ''' <summary>
    ''' Appends the fixed entries to elementF and mdxF. PopulateFunctions lists them in the lists'
    ''' enumeration order.
    ''' </summary>
    Private Sub InitFunctions()
        ' DoDoubleClick and DoTab treat a row with exactly the text "[" specially when
        ' FunctionMode is ElementSelection: they switch TabMain to page 1 instead of inserting
        ' anything.
        elementF.Add("[")
        elementF.Add("AllMembers")
        elementF.Add("CHILDREN")
        elementF.Add("Count")
        elementF.Add("Current")
        elementF.Add("CurrentMember")
        elementF.Add("CurrentOrdinal")
        elementF.Add("DefaultMember")
        elementF.Add("DataMember")
        elementF.Add("Dimension")
        elementF.Add("FirstChild")
        elementF.Add("FirstSibling")
        elementF.Add("Hierarchy")
        elementF.Add("Hierarchies")
        ' The argument is part of the entry, so picking one of these rows inserts the text with
        ' its index.
        elementF.Add("Item(0)")
        elementF.Add("Item(1)")
        elementF.Add("Lag")
        elementF.Add("LastChild")
        elementF.Add("LastSibling")
        elementF.Add("Lead")
        elementF.Add("Level")
        elementF.Add("Levels")
        elementF.Add("MEMBERS")
        elementF.Add("MemberValue")
        elementF.Add("Name")
        elementF.Add("NextMember")
        elementF.Add("Ordinal")
        elementF.Add("Parent")
        elementF.Add("PrevMember")
        elementF.Add("Properties")
        elementF.Add("Siblings")
        elementF.Add("UniqueName")
        elementF.Add("UnknownMember")
        elementF.Add("Value")

        mdxF.Add("AddCalculatedMembers")
        mdxF.Add("AFTER")
        mdxF.Add("Aggregate")
        mdxF.Add("Ancestor")
        mdxF.Add("Ancestors")
        mdxF.Add("AS")
        mdxF.Add("ASC")
        mdxF.Add("Ascendants")
        mdxF.Add("Avg")
        mdxF.Add("Axis")
        mdxF.Add("BACK_COLOR")
        mdxF.Add("BASC")
        mdxF.Add("BEFORE")
        mdxF.Add("BEFORE_AND_AFTER")
        mdxF.Add("BDESC")
        mdxF.Add("BottomCount")
        mdxF.Add("BottomSum")
        mdxF.Add("BottomPercent")
        mdxF.Add("CalculationCurrentPass")
        mdxF.Add("CalculationPassValue")
        mdxF.Add("CASE")
        mdxF.Add("CELL PROPERTIES")
        mdxF.Add("CELL_EVALUATION_LIST")
        mdxF.Add("CELL_ORDINAL")
        mdxF.Add("ClosingPeriod")
        mdxF.Add("CoalesceEmpty")
        mdxF.Add("Correlation")
        mdxF.Add("Count")
        mdxF.Add("Cousin")
        mdxF.Add("Covariance")
        mdxF.Add("CovarianceN")
        mdxF.Add("CREATE")
        mdxF.Add("CREATE GLOBAL CUBE")
        mdxF.Add("CrossJoin")
        mdxF.Add("CUBE")
        mdxF.Add("CustomData")
        ' DoDoubleClick and DoTab match this label by exact text and call ToJeDimensionsFromCube
        ' instead of inserting it. Changing the wording here breaks that match.
        mdxF.Add("D - DIMENSIONS from cube")
        mdxF.Add("DESC")
        mdxF.Add("Descendants")
        mdxF.Add("DIMENSION")
        mdxF.Add("DIMENSION PROPERTIES")
        mdxF.Add("Dimensions")
        mdxF.Add("Distinct")
        mdxF.Add("DistinctCount")
        mdxF.Add("DrilldownLevel")
        mdxF.Add("DrilldownLevelBottom")
        mdxF.Add("DrilldownLevelTop")
        mdxF.Add("DrilldownMember")
        mdxF.Add("DrilldownMemberBottom")
        mdxF.Add("DrilldownMemberTop")
        mdxF.Add("DrillThrough")
        mdxF.Add("DrillupLevel")
        mdxF.Add("DrillupMember")
        mdxF.Add("Error")
        mdxF.Add("Except")
        mdxF.Add("Exists")
        mdxF.Add("Extract")
        mdxF.Add("Filter")
        mdxF.Add("FONT_FLAGS")
        mdxF.Add("FONT_SIZE")
        mdxF.Add("FORE_COLOR")
        mdxF.Add("FORMAT_STRING")
        mdxF.Add("FORMATTED_VALUE")
        mdxF.Add("FROM")
        mdxF.Add("Generate")
        mdxF.Add("GLOBAL")
        mdxF.Add("Head")
        mdxF.Add("Hierarchize")
        mdxF.Add("IIf")
        mdxF.Add("Intersect")
        mdxF.Add("IS")
        mdxF.Add("IsAncestor")
        mdxF.Add("IsEmpty")
        mdxF.Add("IsGeneration")
        mdxF.Add("IsLeaf")
        mdxF.Add("IsSibling")
        mdxF.Add("KPIGoal")
        mdxF.Add("KPIStatus")
        mdxF.Add("KPITrend")
        mdxF.Add("KPIWeight")
        mdxF.Add("KPICurrentTimeMember")
        mdxF.Add("KPIValue")
        mdxF.Add("LastPeriods")
        mdxF.Add("Leaves")
        mdxF.Add("LEVEL")
        mdxF.Add("LinkMember")
        mdxF.Add("LinRegIntercept")
        mdxF.Add("LinRegPoint")
        mdxF.Add("LinRegR2")
        mdxF.Add("LinRegSlope")
        mdxF.Add("LinRegVariance")
        mdxF.Add("LookupCube")
        ' Matched by exact text in DoDoubleClick and DoTab, which call ToJeMjeraSkocke instead of
        ' inserting the label.
        mdxF.Add("M - MEASURES from cube")
        mdxF.Add("Max")
        mdxF.Add("MeasureGroupMeasures")
        mdxF.Add("Measures")
        mdxF.Add("Median")
        mdxF.Add("MEMBER")
        mdxF.Add("Members")
        mdxF.Add("MemberToStr")
        mdxF.Add("Min")
        mdxF.Add("NameToSet")
        mdxF.Add("NON EMPTY")
        mdxF.Add("NonEmpty")
        mdxF.Add("NonEmptyCrossJoin")
        mdxF.Add("NON_EMPTY_BEHAVIOR")
        mdxF.Add("NOT")
        mdxF.Add("ON AXIS(0)")
        mdxF.Add("ON AXIS(1)")
        mdxF.Add("ON ROWS")
        mdxF.Add("ON COLUMNS")
        mdxF.Add("OpeningPeriod")
        mdxF.Add("OR")
        mdxF.Add("Order")
        mdxF.Add("ParallelPeriod")
        mdxF.Add("PeriodsToDate")
        mdxF.Add("Predict")
        mdxF.Add("Qtd")
        mdxF.Add("Rank")
        mdxF.Add("RollupChildren")
        mdxF.Add("Root")
        mdxF.Add("SELECT")
        mdxF.Add("SELECT On 0")
        mdxF.Add("SELECT On 0, On 1")
        mdxF.Add("SELF")
        mdxF.Add("SELF_AND_AFTER")
        mdxF.Add("SELF_AND_BEFORE")
        mdxF.Add("SELF_BEFORE_AFTER")
        mdxF.Add("SET")
        mdxF.Add("SetToArray")
        mdxF.Add("SetToStr")
        mdxF.Add("SOLVE_ORDER")
        mdxF.Add("Stddev")
        mdxF.Add("StddevP")
        mdxF.Add("Stdev")
        mdxF.Add("StdevP")
        mdxF.Add("Storage")
        mdxF.Add("StripCalculatedMembers")
        mdxF.Add("StrToMember")
        mdxF.Add("StrToSet")
        mdxF.Add("StrToTuple")
        mdxF.Add("StrToValue")
        mdxF.Add("Subset")
        mdxF.Add("Sum")
        mdxF.Add("Tail")
        mdxF.Add("THEN")
        mdxF.Add("ToggleDrillState")
        mdxF.Add("TopCount")
        mdxF.Add("TopSum")
        mdxF.Add("TopPercent")
        mdxF.Add("TupleToStr")
        mdxF.Add("Union")
        mdxF.Add("Unorder")
        mdxF.Add("UserName")
        mdxF.Add("ValidMeasure")
        mdxF.Add("Var")
        mdxF.Add("Variance")
        mdxF.Add("VarianceP")
        mdxF.Add("VarP")
        mdxF.Add("VisualTotals")
        mdxF.Add("WHEN")
        mdxF.Add("WHERE")
        mdxF.Add("WITH")
        mdxF.Add("WITH MEASURE")
        mdxF.Add("WITH MEMBER")
        mdxF.Add("WITH SET")
        ' In MdxFunctions mode the inserted text comes from mojTekst rather than straight from the
        ' label, so descriptive labels like this one are not typed into the editor as they stand.
        mdxF.Add("WMeasure - MEASURE without WITH")
        mdxF.Add("WMember - MEMBER without WITH")
        mdxF.Add("WSet - SET without WITH")
        mdxF.Add("Wtd")
        mdxF.Add("Ytd")

        ' Added after all fixed entries, so it is the last row when the MDX list is shown.
        mdxF.Add(Me.BatchJobSeparator)

    End Sub

#End Region

    ''' <summary>
    ''' Replaces every row with one per string, all using the same icon. The enum value is cast to
    ''' an image index. The list must not be empty, because the first row is selected at the end.
    ''' </summary>
    Private Sub PopulateFunctions(ByVal functions As IList(Of String), ByVal icon As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16)

        ' The clear-and-refill is bracketed by SuspendLayout/ResumeLayout so the control lays out
        ' once instead of once per added item.
        Me.ListViewControl.SuspendLayout()

        Me.ListViewControl.Items.Clear()

        For Each ss As String In functions
            Me.ListViewControl.Items.Add(New ListViewItem(ss, CInt(icon)))
        Next

        Me.ListViewControl.ResumeLayout()

        ' Preselects the first row so Tab or double-click has an item to act on.
        Me.ListViewControl.Items(0).Selected = True

    End Sub

    Private Sub PopulateElementFunctions()

        ' Element functions get the blue icon. Column 0 is then sized to its header text, not to
        ' the widest item.
        PopulateFunctions(Me.elementF, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.FUNCTION_BLUE)
        Me.ListViewControl.Columns(0).AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)

    End Sub

    Private Sub PopulateMdxFunctions()

        ' Same refill as for element functions, but with the yellow icon.
        PopulateFunctions(Me.mdxF, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.FUNCTION_YELLOW)
        Me.ListViewControl.Columns(0).AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)


    End Sub

    ''' <summary>
    ''' Shows the children of a VezanaLista node. Without an argument it starts from sveDimenzije.
    ''' Each child row keeps the node itself in Tag, which is what DoDoubleClick and DoTab use to
    ''' insert its key and then call back here with that node to drill down one level.
    ''' </summary>
    Public Sub PopulateElements(Optional ByVal startingPoint As VezanaLista = Nothing)

        '*************************************************************************************
        '*** glavnu listu popunjavamo u dva dijela - fastpick i sve ostalo *******************
        '*************************************************************************************

        If startingPoint Is Nothing Then

            startingPoint = Me.sveDimenzije

        End If
        ' Runs on the starting node before its Children are read and before the old rows are
        ' cleared.
        FillLevelMembers(startingPoint)

        ' BeginUpdate stops repainting while rows are added. It is paired with EndUpdate near the
        ' end of the method.
        Me.ListViewControl.BeginUpdate()
        Me.ListViewControl.SuspendLayout()


        Me.ListViewControl.Items.Clear()

        ' The server type is read once before the loop. It only affects the icon chosen for Member
        ' rows.
        Dim ServerTip As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType = dajservertip

        ' A node without children leaves the list empty: the "_fn" row is not added and no row is
        ' selected.
        If Not startingPoint.Children Is Nothing Then
            Dim e As IEnumerator(Of KeyValuePair(Of String, VezanaLista)) = startingPoint.Children.GetEnumerator

            ' Declared outside the loop, so a child whose Tip matches none of the cases below
            ' reuses the previous row's icon, or NOTHING for the first child.
            Dim slika As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16 = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.NOTHING

            ' This fixed row is added before the children, so it is always row 0. Its Tag is a
            ' string rather than a VezanaLista.
            Dim newListViewItem As ListViewItem = New ListViewItem("_fn", CInt(GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.FUNCTION_BLUE))
            newListViewItem.SubItems.Add("_fn")
            newListViewItem.Tag = "_fn"
            Me.ListViewControl.Items.Add(newListViewItem)

            Do While e.MoveNext

                Select Case e.Current.Value.Tip

                    Case TipElementa.Level
                        ' The icon name is built from the key's prefix before the first '-', read
                        ' as an integer. For example, key "03-Year" gives 3 and the enum name
                        ' "Level3". A non-numeric prefix, or a number with no matching LevelN
                        ' member, throws.
                        slika = CType([Enum].Parse(GetType(GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16), "Level" & Convert.ToInt32(e.Current.Key.Split("-"c)(0)).ToString), GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16)

                    Case TipElementa.Member

                        ' More than two children gives the blue icon. Otherwise the icon is green,
                        ' or yellow on a SQL 2000 OLAP server. For example, a count of 3 gives
                        ' blue and a count of 2 gives green or yellow.
                        If ServerTip <> GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Sql2000OlapServer Then
                            If e.Current.Value.Children.Count > 2 Then
                                slika = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.MEMBER_BLUE
                            Else
                                slika = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.MEMBER_GREEN
                            End If
                        Else
                            If e.Current.Value.Children.Count > 2 Then
                                slika = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.MEMBER_BLUE
                            Else
                                slika = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.MEMBER_YELLOW
                            End If
                        End If

                    ' Hierarchies use the same more-than-two threshold, but fall back to green
                    ' whatever the server type.
                    Case TipElementa.Hierarchy

                        If e.Current.Value.Children.Count > 2 Then
                            slika = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.MEMBER_BLUE
                        Else
                            slika = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.MEMBER_GREEN
                        End If

                End Select


                ' The visible text is Naziv and the second column is the full key Kljuè. The
                ' insertion code later uses only the key's last bracketed segment.
                newListViewItem = New ListViewItem(e.Current.Value.Naziv, CInt(slika))
                newListViewItem.SubItems.Add(e.Current.Value.Kljuè)
                Dim d As VezanaLista = e.Current.Value
                newListViewItem.Tag = e.Current.Value
                Me.ListViewControl.Items.Add(newListViewItem)
            Loop

            ' Selects row 0, which is the "_fn" row.
            Me.ListViewControl.Items(0).Selected = True

        End If



        Me.ListViewControl.Columns(0).AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)

        Me.ListViewControl.EndUpdate()

        Me.ListViewControl.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Lists regular and calculated measures together, sorted by name. SortedList.Add throws on a
    ''' duplicate key, so a name present in both dictionaries stops the refill before the list is
    ''' cleared.
    ''' </summary>
    Private Sub PopulateMeasures()

        Dim sl As New SortedList(Of String, String)
        For Each kvp As KeyValuePair(Of String, String) In Me.measures
            sl.Add(kvp.Key, kvp.Value)
        Next
        For Each kvp As KeyValuePair(Of String, String) In Me.calculatedMeasures
            sl.Add(kvp.Key, kvp.Value)
        Next

        Me.ListViewControl.SuspendLayout()

        Me.ListViewControl.Items.Clear()

        Dim n As ListViewItem

        ' The image index marks the origin: 30 if the name is in measures, otherwise 31. For
        ' example, measures {Sales} and calculatedMeasures {Margin} give the rows Margin (31),
        ' then Sales (30).
        For Each kvp As KeyValuePair(Of String, String) In sl

            If (Me.measures.ContainsKey(kvp.Key)) Then
                n = Me.ListViewControl.Items.Add(kvp.Key, kvp.Key, 30)
                n.SubItems.Add(kvp.Value)
            Else
                n = Me.ListViewControl.Items.Add(kvp.Key, kvp.Key, 31)
                n.SubItems.Add(kvp.Value)
            End If

        Next

        Me.ListViewControl.ResumeLayout()

        ' At least one measure must exist, because the first row is selected here.
        Me.ListViewControl.Items(0).Selected = True

        Me.ListViewControl.Columns(0).AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)

    End Sub

    ''' <summary>
    ''' DoDoubleClick and DoTab pass this to zagrade and clear it afterwards on every path that gets
    ''' past that check.
    ''' </summary>
    Public Property SelectedText() As String
        Set(ByVal Value As String)

            mvarMDXSelectedText = Value

        End Set
        Get

            Return mvarMDXSelectedText

        End Get
    End Property


    ''' <summary>
    ''' The length of this text is what DoDoubleClick and DoTab pass as the count to PutItDown and
    ''' InsertString.
    ''' </summary>
    Public Property TextBuffer() As String

        Set(ByVal Value As String)

            buffer = Value

        End Set
        Get

            Return buffer

        End Get

    End Property


    ''' <summary>
    ''' Holds the content buffer had when processing last switched off. The IsProcessing setter
    ''' copies it there before emptying buffer.
    ''' </summary>
    Public Property TextBackBuffer() As String

        Set(ByVal Value As String)

            backBuffer = Value

        End Set
        Get

            Return backBuffer

        End Get

    End Property

    ''' <summary>
    ''' Setting the same value again does nothing. Switching on records the editor's current
    ''' selection, places the form and raises ProcessingStarted. Switching off moves buffer into
    ''' backBuffer, empties buffer and hides the form.
    ''' </summary>
    Public Property IsProcessing() As Boolean

        Set(ByVal Value As Boolean)

            If processing <> Value Then

                ' The editor selection is captured before the state flips, so MojTekstOznaceni
                ' reflects the text selected when the pop-up opened.
                If Value = True And processing = False Then

                    MojTekstOznaceni = ""
                    MojTekstOznaceni = MdxQueryEditor.ActiveTextAreaControl.SelectionManager.SelectedText

                End If

                processing = Value

                If processing = False Then

                    backBuffer = buffer
                    buffer = ""
                    Me.Hide()

                Else

                    Dim spc As Point
                    Dim pc As Point
                    ' The form is anchored 25 pixels left of and 14 pixels below point, which is
                    ' taken in MdxQueryEditor client coordinates and converted to screen
                    ' coordinates.
                    spc = New Point(point.X - 25, point.Y + 14)
                    pc = Me.MdxQueryEditor.PointToScreen(spc)

                    ' Make sure that the folding window 
                    ' will be entirely visible.
                    Dim currentScreen As Screen
                    currentScreen = Screen.FromPoint(pc)
                    Dim pt As Point = pc

                    Dim x, y As Integer

                    Dim rc As Rectangle
                    Dim rc2 As Rectangle
                    Dim rc3 As Rectangle
                    rc = currentScreen.Bounds
                    rc2 = currentScreen.Bounds
                    ' These limits add the working area's size to the screen bounds' origin. For
                    ' example, a screen at X 0 with working width 1920 and a form 300 wide gives x
                    ' = 1620, so a wanted X of 1700 becomes 1620.
                    x = rc2.X + currentScreen.WorkingArea.Width - Me.Width
                    y = rc2.Y + currentScreen.WorkingArea.Height - Me.Height
                    If pt.X > x Then

                        pt.X = x

                    End If

                    If pt.Y > y Then

                        pt.Y = y

                    End If

                    ' Adjust the vertical location in case 
                    ' that the form window is too tall.
                    rc3 = currentScreen.Bounds

                    ' If the form would still reach the bottom of the working area, it is flipped
                    ' above the anchor. For example, pc.Y = 1000, height 200 and working height
                    ' 1040 give a clamped Y of 840. Since 840 + 200 = 1040 reaches the limit and
                    ' exceeds 1000, Y becomes 1000 - 200 - 14 = 786.
                    If pt.Y + Me.Height >= rc3.Y + currentScreen.WorkingArea.Height Then

                        If pt.Y + Me.Height > pc.Y Then

                            pt.Y = pc.Y - Me.Height - 14

                        End If

                    End If

                    Me.Location = pt

                    ' Raised only after Location is set, so handlers see the form in its final
                    ' position.
                    RaiseEvent ProcessingStarted()

                End If

            End If

        End Set
        Get

            Return processing

        End Get

    End Property


    ''' <summary>
    ''' While TabMain is the active control, Escape hides the form and every other dialog key is
    ''' swallowed by returning False without base handling. Hiding here does not set IsProcessing to
    ''' False, so buffer is not moved to backBuffer. Any other active control gets the normal
    ''' handling.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean

        Dim result As Boolean = False
        If Me.ActiveControl Is Me.TabMain Then

            If keyData = Keys.Escape Then

                Me.Hide()
                result = True
            End If

        Else

            result = MyBase.ProcessDialogKey(keyData)

        End If

        Return result

    End Function


    ''' <summary>
    ''' Only ASCII letters A to Z, in either case, and the digits 0 to 9 count. Accented letters
    ''' such as 'č' upper-case to characters outside A to Z and return False.
    ''' </summary>
    Private Function IsAlphaNumeric(ByVal c As Char) As Boolean

        Return (Char.ToUpper(c) >= "A"c And Char.ToUpper(c) <= "Z"c) Or (c >= "0"c And c <= "9"c)

    End Function

    Private Function IsAlpha(ByVal c As Char) As Boolean

        Return (Char.ToUpper(c) >= "A"c And Char.ToUpper(c) <= "Z"c)

    End Function

    ''' <summary>
    ''' Returns True for every key; the event data is not examined.
    ''' </summary>
    Private Function IsBufferKey(ByVal e As System.Windows.Forms.KeyEventArgs) As Boolean

        Return True

    End Function


    ''' <summary>
    ''' Needs a selected row. The form is hidden while zagrade shows its Yes/No prompt. On No,
    ''' SelectedText is written back with the buffer length as count and processing ends. On Yes,
    ''' the form is shown again and the row is handled by FunctionMode.
    ''' </summary>
    Private Sub DoDoubleClick()
        Dim daLiJeElement As Boolean


        Dim oznaka As String = ListViewControl.SelectedItems.Item(0).Text


        'Provjera da li se selectirano nalazi u selectu
        Me.Visible = False
        If Me.zagrade(SelectedText, MessageBoxButtons.YesNo, False, My.Resources.CubePlayerLocalization.Z00032_CONTINUE) = Windows.Forms.DialogResult.No Then


            Dim tempText As String = ""

            PutItDown(Me.SelectedText, Me.buffer.Length(), TempTekstDesno, True)

            SelectedText = ""

            Me.IsProcessing = False
            Exit Sub
        Else
            Me.Visible = True
        End If

        SelectedText = ""
        ' These two labels come from mdxF. They are dispatched before StoJeDesno runs and before
        ' buffer is touched.
        If oznaka = "M - MEASURES from cube" Then

            ToJeMjeraSkocke(False)

            Exit Sub
        End If

        If oznaka = "D - DIMENSIONS from cube" Then

            ToJeDimensionsFromCube(False)
            Exit Sub

        End If


        ' Runs before buffer is read and before any PutItDown call that passes TempTekstDesno.
        StoJeDesno()

        Dim TempTekst As String = Me.buffer
        ' The count of typed characters is taken before buffer is overwritten with the chosen
        ' text. For example, buffer "Cro" and a pick of "CrossJoin" pass 3.
        Dim PreviousLenth As Integer = Me.buffer.Length()


        Me.buffer = ListViewControl.SelectedItems.Item(0).Text

        ' Only MDX functions are inserted with setmarker False; every other mode passes True.
        Dim setmarker As Boolean = True
        If Me.FunctionMode = FunctionMode.MdxFunctions Then
            setmarker = False
        End If

        If Me.FunctionMode = FunctionMode.Measures Then
            ToJeMjera(PreviousLenth, setmarker)

            IsProcessing = False
            Exit Sub
        End If

        'izabran element
        If Me.FunctionMode = FunctionMode.Elements Then

            ' Row 0, "_fn", is no element: it is not taken.
            If Not TypeOf ListViewControl.SelectedItems.Item(0).Tag Is VezanaLista Then Exit Sub
            Try

                ' The chosen node is kept in lastElement before the key is split.
                lastElement = CType(ListViewControl.SelectedItems.Item(0).Tag, VezanaLista)

                Dim NodeT As VezanaLista = CType(ListViewControl.SelectedItems.Item(0).Tag, VezanaLista)

                Dim s As String = NodeT.Kljuè
                ' Only the last bracketed segment of the key is inserted. For example,
                ' "[Date].[Year].[2020]" becomes "[Date]||€||[Year]||€||[2020]", splits into three
                ' parts, and gives "[2020]". A key without "].[" is inserted whole.
                s = s.Replace("].[", "]||€||[")
                Dim dd As String() = Split(s, "||€||")
                Dim ds As String = dd(dd.Length - 1)

                Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(ds, PreviousLenth, setmarker)

                ' The list is refilled with the chosen node's children before processing ends, so
                ' the next opening continues one level deeper.
                PopulateElements(NodeT)
                IsProcessing = False

            Catch ex As Exception

                ' If any step throws, the error goes to Ostalo.E and IsProcessing is not reset by
                ' this method.
                Ostalo.E(ex)

            End Try

            Exit Sub
        End If

        If Me.FunctionMode = FunctionMode.ElementSelection Then

            ' Picking "[" only changes the tab page. Processing stays on and the buffer is left
            ' holding "[".
            If oznaka = "[" Then

                Me.TabMain.SelectedPageIndex = 1
                Exit Sub
            Else

                PutItDown(ListViewControl.SelectedItems.Item(0).Text, PreviousLenth, TempTekstDesno, setmarker)

            End If

        ElseIf Me.FunctionMode = FunctionMode.MdxFunctions Then


            Dim NP As String = ""

            Dim IDvar As String = ""

            Dim imeVarijable As String = ListViewControl.SelectedItems.Item(0).Text

            IDvar = ""
            Dim KockaV As String = ""

            KockaV = Me.dajkocku
            ' In this mode the text written is built by mojTekst from the trigger name, and buffer
            ' is set to that text rather than to the row label.
            NP = Me.mojTekst("DoubleClick")

            Me.buffer = NP
            PutItDown(NP, PreviousLenth, TempTekstDesno, setmarker)

        Else

            ' When the buffer is exactly "." in ElementFunctions mode, the count passed is 0
            ' instead of 1. For example, buffer "." passes 0, while ".Ch" passes 3.
            If Me.FunctionMode = FunctionMode.ElementFunctions AndAlso (TempTekst = ".") AndAlso (PreviousLenth = 1) Then

                daLiJeElement = True

            End If

            If daLiJeElement = True Then

                PutItDown(ListViewControl.SelectedItems.Item(0).Text, 0, TempTekstDesno, setmarker)

            Else
                PutItDown(ListViewControl.SelectedItems.Item(0).Text, PreviousLenth, TempTekstDesno, setmarker)

            End If

        End If

        IsProcessing = False

    End Sub

    ''' <summary>
    ''' Follows the same steps as DoDoubleClick, with two differences: it stops right after clearing
    ''' SelectedText when FastString is not empty, and it asks mojTekst for "Tab" text.
    ''' </summary>
    Private Sub DoTab()
        Dim daLiJeElement As Boolean
        Dim oznaka As String = ListViewControl.SelectedItems.Item(0).Text


        'Provjera da li se selectirano nalazi u selectu
        Me.Visible = False
        If Me.zagrade(SelectedText, MessageBoxButtons.YesNo, False, My.Resources.CubePlayerLocalization.Z00032_CONTINUE) = Windows.Forms.DialogResult.No Then

            Dim tempText As String = ""

            PutItDown(Me.SelectedText, Me.buffer.Length(), TempTekstDesno, True)

            SelectedText = ""

            Me.IsProcessing = False
            Exit Sub
        Else
            Me.Visible = True
        End If

        SelectedText = ""
        ' This early exit happens before any insertion and leaves IsProcessing as it was.
        If Me.FastString <> "" Then

            Exit Sub

        End If

        If oznaka = "M - MEASURES from cube" Then
            ToJeMjeraSkocke(False)

            Exit Sub
        End If

        If oznaka = "D - DIMENSIONS from cube" Then
            ToJeDimensionsFromCube(False)

            Exit Sub
        End If


        StoJeDesno()

        Dim TempTekst As String = Me.buffer
        Dim PreviousLenth As Integer = Me.buffer.Length()


        Me.buffer = ListViewControl.SelectedItems.Item(0).Text

        Dim setmarker As Boolean = True
        If Me.FunctionMode = FunctionMode.MdxFunctions Then
            setmarker = False
        End If

        If Me.FunctionMode = FunctionMode.Measures Then

            ToJeMjera(PreviousLenth, setmarker)

            IsProcessing = False
            Exit Sub
        End If

        'izabran element
        If Me.FunctionMode = FunctionMode.Elements Then

            ' Row 0, "_fn", is no element: it is not taken.
            If Not TypeOf ListViewControl.SelectedItems.Item(0).Tag Is VezanaLista Then Exit Sub
            Try

                lastElement = CType(ListViewControl.SelectedItems.Item(0).Tag, VezanaLista)

                Dim NodeT As VezanaLista = CType(ListViewControl.SelectedItems.Item(0).Tag, VezanaLista)

                Dim s As String = NodeT.Kljuè
                s = s.Replace("].[", "]||€||[")
                Dim dd As String() = Split(s, "||€||")
                Dim ds As String = dd(dd.Length - 1)

                Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(ds, PreviousLenth, setmarker)

                PopulateElements(NodeT)
                IsProcessing = False

            Catch ex As Exception


                Ostalo.E(ex)

            End Try

            Exit Sub
        End If

        If Me.FunctionMode = FunctionMode.ElementSelection Then

            If oznaka = "[" Then
                Me.TabMain.SelectedPageIndex = 1
                Exit Sub
            Else

                PutItDown(ListViewControl.SelectedItems.Item(0).Text, PreviousLenth, TempTekstDesno, setmarker)

            End If

        ElseIf Me.FunctionMode = FunctionMode.MdxFunctions Then


            Dim NP As String = ""

            Dim IDvar As String = ""

            Dim imeVarijable As String = ListViewControl.SelectedItems.Item(0).Text

            IDvar = ""
            Dim KockaV As String = ""

            KockaV = Me.dajkocku
            NP = Me.mojTekst("Tab")

            Me.buffer = NP
            PutItDown(NP, PreviousLenth, TempTekstDesno, setmarker)

        Else

            If Me.FunctionMode = FunctionMode.ElementFunctions AndAlso (TempTekst = ".") AndAlso (PreviousLenth = 1) Then

                daLiJeElement = True

            End If

            If daLiJeElement = True Then

                PutItDown(ListViewControl.SelectedItems.Item(0).Text, 0, TempTekstDesno, setmarker)

            Else
                PutItDown(ListViewControl.SelectedItems.Item(0).Text, PreviousLenth, TempTekstDesno, setmarker)

            End If

        End If

        IsProcessing = False

    End Sub

    ''' <summary>
    ''' Returns the last bracketed segment of a dotted key, split the same way as in DoDoubleClick.
    ''' For example, "[Measures].[Sales]" gives "[Sales]". Null or empty input, or any exception
    ''' (which is reported through Ostalo.E), gives "".
    ''' </summary>
    Private Function ChekStartAndEndBracket(ByVal ss As String) As String
        Dim NP As String = ""
        Try

            If String.IsNullOrEmpty(ss) Then Return ""
            ss = ss.Replace("].[", "]||€||[")
            Dim dd As String() = Split(ss, "||€||")
            Dim ds As String = dd(dd.Length - 1)
            NP = ds
        Catch ex As Exception
            Ostalo.E(ex)
        End Try
        Return NP
    End Function


    ''' <summary>
    ''' A plain wrapper over bItIsDot. Nothing else in the code shown reads or writes it.
    ''' </summary>
    Public Property ItIsDot() As Boolean
        Set(ByVal Value As Boolean)

            bItIsDot = Value

        End Set
        Get

            Return bItIsDot

        End Get

    End Property

End Class
End Namespace
