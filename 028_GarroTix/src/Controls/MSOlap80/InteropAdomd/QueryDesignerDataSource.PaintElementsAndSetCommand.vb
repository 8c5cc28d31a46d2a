' Colors and flags the rows of the designer's list view by hierarchy, and turns the list's items
' into MDX set text. Rows are grouped by the unique name of their hierarchy in order of first
' appearance. Each new group takes the next palette color and wraps around when the palette runs
' out; GetElementColor and HotFix_PaintElements both follow this numbering. A second column marks
' rows in one of two ways: "fn" for hierarchies that carry inner functions, and "G" for
' non-measure objects with a mini graph display. GetSetCommand walks the same items and keeps
' those belonging to one hierarchy. It joins their MDX fragments with "|"-separated tokens, then
' wraps or replaces the result before optimizing it, while OrganizeDimensionMembers publishes the
' chosen dimension order to the query designer before sorting the elements by it.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.Parsers.MsOlap80.AdomdInteropParser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.WinForms.Controls.Toolbar
Imports GarroTix.WinForms.Enumerations.Toolbar
Imports GarroTix.WinForms.Controls.Component
Imports GarroTix.WinForms.Controls.Component.DockingManager
Imports GarroTix.MiniGraph
Imports GarroTix.WinForms.Common
Imports GarroTix.WinForms.Controls.Dialog
Imports GarroTix.WinForms.Strings
Imports GarroTix.WinForms.Enumerations.Tooltip

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class QueryDesignerDataSource
        Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView

#Region " Declarations "





#End Region

#Region " Functions & Subs "

        ''' <summary>
        ''' Numbers the distinct hierarchy unique names in list order, with the first seen getting
        ''' 0, and returns the palette color for h's number wrapped into the palette range. A
        ''' hierarchy that no row belongs to gets palette entry 0. Every item's Tag is read as
        ''' IHierarchy here.
        ''' </summary>
        Private Function GetElementColor(ByVal h As IHierarchy) As Color
            Dim cont As Integer = 0

            Dim d As New Dictionary(Of String, Integer)

            Dim index As Integer = 0

            For Each i As ListViewItem In Me.ListViewControl.Items

                Dim hi As IHierarchy = i.Tag

                ' Only the first occurrence numbers a hierarchy, so later rows of the same
                ' hierarchy share its index.
                If d.ContainsKey(hi.Heirarchy.UniqueName) = False Then
                    d.Add(hi.Heirarchy.UniqueName, index)
                    index = index + 1
                End If

            Next

            If d.ContainsKey(h.Heirarchy.UniqueName) Then
                cont = d(h.Heirarchy.UniqueName)
                ' Equivalent to cont Mod paleta.Length; with 5 colors, index 7 becomes 7 - 1*5 =
                ' 2.
                If cont > paleta.Length - 1 Then
                    cont = cont - ((cont \ paleta.Length) * paleta.Length)
                End If
            Else
                cont = 0
            End If

            Return paleta(cont)

        End Function

        ''' <summary>
        ''' Recolors every row: column 0 gets its hierarchy's palette color and column 1 gets the
        ''' flag text, red when flagged. The palette number is wrapped when stored, while
        ''' GetElementColor wraps it when read, which gives the same slot.
        ''' </summary>
        Public Sub HotFix_PaintElements()
            Dim d As New Dictionary(Of String, Integer)

            Dim cont As Integer = 0

            Dim index As Integer = 0

            Dim CpFunction As New Dictionary(Of String, CPHeirarchy)

            Try
                Me.ListViewControl.BeginUpdate()

                ' Records only CP hierarchies with at least one inner function, keyed by unique
                ' name; for a duplicated name the first one wins. Rows of these hierarchies get
                ' the "fn" flag.
                For Each o As CPHeirarchy In CPHeirarchies
                    If o.CPInnerFunctions.Count > 0 Then
                        If CpFunction.ContainsKey(o.UniqueName) = False Then
                            CpFunction.Add(o.UniqueName, o)
                        End If
                    End If
                Next

                Dim Uniquenames As String = ""

                For Each i As ListViewItem In Me.ListViewControl.Items


                    Dim nccont As Integer

                    ' Rows tagged with a Heirarchy use that object's own unique name; every other
                    ' tag is read as IHierarchy in the Else branch and grouped by its parent
                    ' hierarchy's name.
                    If TypeOf i.Tag Is Heirarchy Then
                        nccont = 0

                        Uniquenames = CType(i.Tag, Heirarchy).UniqueName

                        ' A new name takes the current slot, then cont moves to the next index
                        ' wrapped into the palette. With 4 colors, names one to four get 0, 1, 2,
                        ' 3; after the fourth, index is 4 and cont = 4 - 1*4 = 0, so the fifth
                        ' name reuses color 0.
                        If d.ContainsKey(Uniquenames) = False Then
                            d.Add(Uniquenames, cont)
                            index = index + 1

                            If index > paleta.Length - 1 Then
                                cont = index - ((index \ paleta.Length) * paleta.Length)
                            Else
                                cont = index
                            End If
                        End If

                        Dim c As Color = paleta(d(Uniquenames))
                        Dim flagText As String = ""
                        ' Column 0 always shows the hierarchy color; the overrides of c below only
                        ' reach column 1.
                        i.SubItems(0).BackColor = c

                        If CpFunction.ContainsKey(Uniquenames) Then

                            c = Color.Red
                            flagText = "fn"
                        End If

                        ' Appends "G" for objects whose DisplayType is set and differs from the
                        ' name of MiniGraphType.None, except measures. Column 1 can therefore read
                        ' "", "fn", "G" or "fnG", and any non-empty flag turns it red.
                        If TypeOf i.Tag Is Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject Then
                            Dim b As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject = i.Tag

                            If (Not b.DisplayType Is Nothing) AndAlso b.DisplayType <> MiniGraphType.None.ToString Then
                                If Not TypeOf b Is Measure Then
                                    flagText += "G"
                                    c = Color.Red
                                End If
                            End If
                        End If


                        i.SubItems(1).BackColor = c
                        i.SubItems(1).Text = flagText
                    Else
                        ' Same coloring and flags as the branch above, keyed by the parent
                        ' hierarchy of the row's object.
                        Dim ele As IHierarchy = i.Tag

                        If d.ContainsKey(ele.Heirarchy.UniqueName) = False Then
                            d.Add(ele.Heirarchy.UniqueName, cont)
                            index = index + 1

                            If index > paleta.Length - 1 Then
                                cont = index - ((index \ paleta.Length) * paleta.Length)
                            Else
                                cont = index
                            End If
                        End If

                        Dim c As Color = paleta(d(ele.Heirarchy.UniqueName))
                        Dim flagText As String = ""
                        i.SubItems(0).BackColor = c


                        If CpFunction.ContainsKey(CType(ele, IHierarchy).Heirarchy.UniqueName) Then
                            c = Color.Red
                            flagText = "fn"
                        End If

                        If TypeOf i.Tag Is Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject Then
                            Dim b As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject = i.Tag

                            If b.DisplayType <> MiniGraphType.None.ToString AndAlso Not b.DisplayType Is Nothing Then

                                If Not TypeOf b Is Measure Then
                                    flagText += "G"
                                    c = Color.Red

                                End If
                            End If

                        End If

                        i.SubItems(1).BackColor = c
                        i.SubItems(1).Text = flagText

                    End If
                Next
            Catch ex As Exception
                ' Any exception stops the loop, leaving later rows with their previous colors, and
                ' is reported only by a fixed message box.
                MessageBox.Show("Hot_Fix Paint Elements - QueryDesignerDataSource", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' Runs even after an error so the BeginUpdate above is balanced and the list
                ' redraws.
                Me.ListViewControl.EndUpdate()
                Me.ListViewControl.Refresh()
            End Try

        End Sub

        ''' <summary>
        ''' Joins mvarOrganizeDimensions with " | " for the query designer's MeasurePosition, then
        ''' sorts the list elements in that order. {"A","B"} builds "A | B | ", which is trimmed to
        ''' "A | B", and an empty collection leaves "".
        ''' </summary>
        Public Sub OrganizeDimensionMembers()
            Dim Measurestring As String = ""


            For Each o As String In mvarOrganizeDimensions

                Measurestring = Measurestring & o & " | "

            Next

            ' Drops the trailing " | " appended after the last entry.
            If Measurestring.Length > 3 Then
                Measurestring = Measurestring.Substring(0, Len(Measurestring) - 3)
            End If

            mvarQueryDesigner.MeasurePosition = Measurestring

            SortElements(mvarOrganizeDimensions)

        End Sub

        ''' <summary>
        ''' Builds an MDX set for MyHierarchy from the list items whose objects belong to it.
        ''' Returns "" when there are no items, when nothing matches or when anything throws;
        ''' non-empty results end with a newline. Tokens are kept apart by "|" until the doubled
        ''' separators are collapsed near the end.
        ''' </summary>
        Private Function GetSetCommand(ByRef MySource As Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource, ByRef MyHierarchy As Heirarchy) As String
            Try
                Dim lstArray As New ArrayList

                Dim set_mdx As String = ""

                If Me.ListViewControl.Items.Count <= 0 Then
                    Return set_mdx
                End If

                For Each i As ListViewItem In Me.ListViewControl.Items


                    ' Type tests are exact, so an object of a subclass of a listed type matches no
                    ' case and contributes nothing. Hierarchy names are compared case-sensitively
                    ' in every case except named sets.
                    Select Case True
                        Case i.Tag.GetType() Is GetType(Level)
                            If CType(i.Tag, Level).HierarchyUniqueName.Equals(MyHierarchy.UniqueName) Then
                                ' A level contributes all of its members.
                                lstArray.Add(CType(i.Tag, Level).UniqueName & ".AllMembers")
                            End If

                        Case i.Tag.GetType() Is GetType(Member)
                            If CType(i.Tag, Member).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) Then
                                lstArray.Add(CType(i.Tag, Member).UniqueName)
                            End If
                        Case i.Tag.GetType() Is GetType(CPMember)
                            If CType(i.Tag, CPMember).Parent.Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) Then
                                lstArray.Add(CType(i.Tag, CPMember).UniqueName)
                            End If
                        Case i.Tag.GetType() Is GetType(CPLevel)
                            If CType(i.Tag, CPLevel).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) Then
                                lstArray.Add(CType(i.Tag, CPLevel).UniqueName)
                            End If

                        Case i.Tag.GetType() Is GetType(RangeMember)
                            If CType(i.Tag, RangeMember).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) Then


                                Dim rm As RangeMember = CType(i.Tag, RangeMember)

                                ' When parallel periods exist, the collection is cloned before the
                                ' MDX is built, and the clone is assigned back afterwards if the
                                ' count is unchanged. Without parallel periods, DefaultAction
                                ' chooses between the member expression and the plain unique name.
                                If rm.CPParallelPeriods.Count > 0 Then

                                    Dim pps As CPParallelPeriods = rm.CPParallelPeriods.Clone

                                    If rm.CPParallelPeriodOption = CPParallelPeriod.CPOption.MemberExpression Then
                                        lstArray.Add(rm.PPWithMemberExpression1Only)
                                    Else
                                        lstArray.Add(rm.GetParallelPeriodsMdx(True, True))
                                    End If

                                    If rm.CPParallelPeriods.Count = pps.Count Then
                                        rm.CPParallelPeriods = pps

                                    End If

                                Else

                                    If rm.DefaultAction = CPParallelPeriod.CPOption.MemberExpression Then
                                        lstArray.Add(rm.WithMemberExpressionOnly)
                                    Else
                                        lstArray.Add(rm.UniqueName)
                                    End If


                                End If

                            End If

                        Case i.Tag.GetType() Is GetType(TimeMember)
                            If CType(i.Tag, TimeMember).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) Then
                                Dim tm As TimeMember = CType(i.Tag, TimeMember)

                                ' With both parallel periods and periods-to-date, one combined
                                ' fragment from GetMdx is added. Otherwise each kind present adds
                                ' its own fragment, so a time member can add two fragments, and
                                ' one with neither adds nothing.
                                If tm.CPParallelPeriods.Count > 0 AndAlso tm.CPPeriodsToDates.Count > 0 Then

                                    Dim pps As CPParallelPeriods = tm.CPParallelPeriods.Clone

                                    If tm.CPParallelPeriodOption = CPParallelPeriod.CPOption.MemberExpression Then
                                        lstArray.Add(tm.PPWithMemberExpression1Only)
                                    Else
                                        lstArray.Add(tm.GetMdx(False, True))
                                    End If

                                    If tm.CPParallelPeriods.Count = pps.Count Then
                                        tm.CPParallelPeriods = pps
                                    End If
                                Else

                                    ' Parallel Period
                                    If tm.CPParallelPeriods.Count > 0 Then


                                        Dim pps As CPParallelPeriods = tm.CPParallelPeriods.Clone


                                        If tm.CPParallelPeriodOption = CPParallelPeriod.CPOption.MemberExpression Then
                                            lstArray.Add(tm.PPWithMemberExpression1Only)
                                        Else
                                            lstArray.Add(tm.GetParallelPeriodsMdx(True, True))
                                        End If


                                        If tm.CPParallelPeriods.Count = pps.Count Then
                                            tm.CPParallelPeriods = pps
                                        End If
                                    End If

                                    ' PeriodsToDates
                                    If tm.CPPeriodsToDates.Count > 0 Then
                                        If tm.DefaultAction = CPParallelPeriod.CPOption.MemberExpression Then
                                            lstArray.Add(tm.PTDWithMemberExpressionOnly)
                                        Else
                                            lstArray.Add(tm.GetPeriodsToDateMdx(False))
                                        End If
                                    End If
                                End If

                            End If


                        Case i.Tag.GetType() Is GetType(LocalCalculatedMember)
                            If CType(i.Tag, LocalCalculatedMember).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) Then

                                Dim calcmember As LocalCalculatedMember = CType(i.Tag, LocalCalculatedMember)

                                ' Empty expressions are skipped so no blank entry reaches the
                                ' join.
                                If calcmember.Expression <> "" Then
                                    lstArray.Add(calcmember.Expression)
                                End If
                            End If

                        Case i.Tag.GetType() Is GetType(LocalCalculatedSet)
                            ' The set's hierarchy is compared through its BaseObject UniqueName.
                            If CType(CType(i.Tag, LocalCalculatedSet).Heirarchy, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName.Equals(MyHierarchy.UniqueName) Then

                                Dim calcset As LocalCalculatedSet = CType(i.Tag, LocalCalculatedSet)

                                If calcset.Expression <> "" Then
                                    lstArray.Add(calcset.Expression)
                                End If

                            End If

                        Case i.Tag.GetType() Is GetType(NamedSet)
                            Dim ns As NamedSet = CType(i.Tag, NamedSet)

                            Dim add As Boolean = False
                            Dim set_command As String = ""

                            Dim key_h As Heirarchy

                            ' The named set is used when any of its hierarchies matches
                            ' MyHierarchy ignoring case; otherwise the item is skipped.
                            If ns.Heirarchies.Count > 0 Then
                                For Each key_h In ns.Heirarchies
                                    If key_h.UniqueName.ToUpper.Equals(MyHierarchy.UniqueName.ToUpper) Then add = True
                                Next
                            End If

                            If add = False Then Continue For

                            ' A single-hierarchy set is used after NoDimensionPropertiesString
                            ' strips it. A set over several hierarchies is narrowed to MyHierarchy
                            ' with Extract(set, MyHierarchy), built from "|"-separated tokens. A
                            ' count of 0 cannot reach this point because add stays False.
                            Select Case ns.Heirarchies.Count
                                Case 1
                                    set_command = NoDimensionPropertiesString(ns.SetExpression)
                                Case Is > 1
                                    set_command += "Extract|"
                                    set_command += "(|"
                                    set_command += NoDimensionPropertiesString(ns.SetExpression) & "|"
                                    set_command += ",|"
                                    set_command += MyHierarchy.UniqueName & "|"
                                    set_command += ")|"
                            End Select


                            If set_command <> "" Then lstArray.Add(set_command)

                    End Select
                Next

                If lstArray.Count <= 0 Then Return ""

                ' Fragments are joined with ",|", so "[A].[x]" and "[A].[y]" give
                ' "[A].[x],|[A].[y]".
                For Options As Integer = 0 To lstArray.Count - 1

                    If set_mdx <> "" Then set_mdx += ",|"
                    set_mdx = set_mdx & CStr(lstArray(Options))
                Next

                Dim fn_command As String = ""
                ' The function MDX is requested for the unwrapped list; a non-empty answer
                ' replaces the whole set two lines down.
                fn_command = Me.GetCPHierarchyFunctionMdx(MyHierarchy, set_mdx)

                ' InStr is 1-based, so the text is wrapped unless its trimmed form already starts
                ' with "{"; the example becomes "{|[A].[x],|[A].[y]|}".
                If InStr(set_mdx.Trim, "{") <> 1 Then set_mdx = "{|" & set_mdx & "|}"
                If Not (fn_command = "") Then set_mdx = fn_command

                ' Collapses doubled separators where a fragment ending in "|" meets the next
                ' token: an Extract ending ")|" followed by "|}" gives ")||}" and then ")|}".
                set_mdx = Replace(set_mdx, "||", "|")
                set_mdx = CommonRoutines.OptimizeMdxCommand(set_mdx)
                set_mdx += vbNewLine

                Return set_mdx
            Catch ex As Exception

            End Try
            Return ""
        End Function

#End Region


    End Class
End Namespace
