' Lets the cube table source edit member properties for a hierarchy through menu items whose Tag
' is a CPTableMemberProperty, using one dialog in two modes. In tooltip mode, the chosen
' properties are kept per hierarchy in MPselectedString and its split copy MPselected. Each entry
' is "hierarchy|€|props", and entries are joined by "||||". After a change, both strings are
' written to IQueryTableStyle. In the other mode, the selection is applied to the query, either as
' a designer AddMP command or through AddMemberProperties or AddMemberProperties_26, depending on
' CPVersion1.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports System.Windows.Forms

Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Imports System.Security.Permissions

Imports GarroTix.Orion

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements IQueryGridSyle

        ''' <summary>
        ''' Records NewMPs as the tooltip property list for NewHierarchy, replacing an existing
        ''' entry or adding a new one, and keeps MPselectedString and MPselected in step. It returns
        ''' True after a replace or an append, and False on the first entry and on any swallowed
        ''' exception.
        ''' </summary>
        Private Function ToolTipMP_Replace(ByVal NewHierarchy As String, ByVal NewMPs As String) As Boolean
            Dim exists As Boolean = False
            Dim MPstringReturn As String = ""
            Dim ExistingIndex As Integer = -1

            Try
                ' The hierarchy is passed to ToolTipHierarchies_Add before the property list is
                ' touched, even when NewMPs is empty.
                ToolTipHierarchies_Add(NewHierarchy, NewMPs)
                If MPselected IsNot Nothing AndAlso MPselected.Length > 0 Then
                    For i As Integer = 0 To MPselected.Length - 1
                        ' Matching on the hierarchy plus the "|€|" separator keeps "[A]" from
                        ' matching an entry for "[AB]".
                        If MPselected(i).StartsWith(NewHierarchy & "|€|") Then
                            exists = True
                            ExistingIndex = i
                            Exit For
                        End If
                    Next
                    If ExistingIndex <> -1 Then
                        ' An empty NewMPs blanks the entry, and the rebuild below then drops it
                        ' from the string.
                        If NewMPs = "" Then : MPselected(ExistingIndex) = ""
                        Else
                            MPselected(ExistingIndex) = NewHierarchy & "|€|" & NewMPs
                        End If
                        ' The string is rebuilt from the non-empty entries. For example, with
                        ' "[A]|€|p||||[B]|€|q", replacing [A] with "" gives "[B]|€|q", and
                        ' replacing [B] with "r" gives "[A]|€|p||||[B]|€|r".
                        MPstringReturn = ""
                        For i As Integer = 0 To MPselected.Length - 1
                            If Not String.IsNullOrEmpty(MPselected(i)) Then
                                If MPstringReturn <> "" Then : MPstringReturn &= "||||" & MPselected(i)
                                Else : MPstringReturn = MPselected(i)
                                End If
                            End If
                        Next
                        MPselectedString = MPstringReturn
                        MPselected = Nothing
                        ' The array is re-split from the rebuilt string so that later index
                        ' lookups see the same entries as the stored string.
                        MPselected = Split(MPselectedString, "||||")
                        Return True
                    Else
                        ' With no match, a new entry is appended, even when NewMPs is empty, which
                        ' gives "hierarchy|€|" with an empty list.
                        MPselectedString &= "||||" & NewHierarchy & "|€|" & NewMPs
                        MPselected = Nothing
                        MPselected = Split(MPselectedString, "||||")
                        Return True
                    End If
                Else
                    ' When no entries exist yet, the string is replaced with just this entry, and
                    ' execution falls through to Return False.
                    MPselectedString = NewHierarchy & "|€|" & NewMPs
                    MPselected = Nothing
                    MPselected = Split(MPselectedString, "||||")
                End If
            Catch ex As Exception
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Returns the property list stored for NewHierarchy, meaning the part of its MPselected
        ''' entry after "hierarchy|€|". NewMPs is not read.
        ''' </summary>
        Private Function ToolTipMP_Vrati(ByVal NewHierarchy As String, ByVal NewMPs As String) As String
            Dim exists As Boolean = False
            Dim MPstringReturn As String = ""
            Dim ExistingIndex As Integer = -1

            Try
                If MPselected IsNot Nothing AndAlso MPselected.Length > 0 Then
                    For i As Integer = 0 To MPselected.Length - 1
                        If MPselected(i).StartsWith(NewHierarchy & "|€|") Then
                            exists = True
                            MPstringReturn = MPselected(i)
                            ' Replace strips every occurrence of the prefix, not only the leading
                            ' one.
                            MPstringReturn = MPstringReturn.Replace(NewHierarchy & "|€|", "")
                            Exit For
                        End If
                    Next
                    If exists Then Return MPstringReturn
                End If
            Catch ex As Exception
            End Try
            ' Yields "" when MPselected is empty, when no entry matches, or when an exception was
            ' swallowed.
            Return MPstringReturn
        End Function

        ''' <summary>
        ''' Menu handler for choosing which member properties show as tooltips for a hierarchy. It
        ''' opens the dialog in tooltip mode and, on OK, updates and persists the per-hierarchy
        ''' tooltip strings.
        ''' </summary>
        Protected Overridable Sub OnDemandShowMemberProperties(ByVal sender As Object, ByVal e As EventArgs)
            Dim ColumnRow As String
            Dim IsItColumnOrRow As Boolean
            Dim Hierarchy As String
            Dim Selected As New ArrayList
            Dim Selected2 As String = ""
            Dim dlg As DialogMemberPropertiesSelectAndOrder
            Dim temp As String
            Dim MPstring As String
            Dim MPstringSelectedIs As Boolean

            ' The handler does nothing unless the sender is a ToolStripMenuItem whose Tag is
            ' exactly a CPTableMemberProperty.
            If sender Is Nothing Then Return
            If Not sender.GetType() Is GetType(ToolStripMenuItem) Then Return
            Dim MenuItemSender As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            If MenuItemSender Is Nothing Then Return
            If MenuItemSender.Tag Is Nothing Then Return
            If Not MenuItemSender.Tag.GetType() Is GetType(CPTableMemberProperty) Then Return
            Dim CPTableMemberPropertyMP As String = ""
            Dim cptmp As CPTableMemberProperty = CType(MenuItemSender.Tag, CPTableMemberProperty)
            Selected = New ArrayList
            Hierarchy = ""
            Dim dialogReturn As Boolean

            MPstringSelectedIs = False
            dialogReturn = False
            MPstring = ""
            Hierarchy = cptmp.Level.HierarchyUniqueName
            ColumnRow = "0"
            For Each tempHierarchy As Heirarchy In Me.QueryTableResult.CPRowQueryHierarchies
                If Hierarchy = tempHierarchy.UniqueName Then
                    ColumnRow = "1"
                    Exit For
                End If
            Next
            ' The column axis is checked after the row axis, so a hierarchy found on both ends up
            ' with "0".
            For Each tempHierarchy As Heirarchy In Me.QueryTableResult.CPColumnQueryHierarchies
                If Hierarchy = tempHierarchy.UniqueName Then
                    ColumnRow = "0"
                    Exit For
                End If
            Next
            ' The dialog gets the image lists and version before ShowMemberProperties loads the
            ' level's properties into it.
            dlg = New DialogMemberPropertiesSelectAndOrder
            dlg.ListViewControl.SmallImageList = Me.ImageList16Olap
            dlg.ImageList16 = Me.ImageList16
            dlg.ImageList16Olap = Me.ImageList16Olap
            dlg.SetButtonIcons()
            dlg.CPVersion = Me.CPVersion1
            dlg.IsItToolTipMod = True
            dlg.ShowMemberProperties(cptmp)
            dlg.ToolTips = Hierarchy
            If cptmp IsNot Nothing AndAlso cptmp.QueryMemberProperties IsNot Nothing AndAlso cptmp.QueryMemberProperties.Count > 0 Then
                dlg.IsItShowAllEnabled = True
            Else : dlg.IsItShowAllEnabled = False
            End If
            ' Clear is enabled only when the hierarchy already has a tooltip. If the list exists
            ' but has no match, the dialog's own default is left in place.
            If Not ToolTipHierarchies Is Nothing Then
                For Each ToolTipString As String In ToolTipHierarchies
                    If ToolTipString = Hierarchy Then
                        dlg.IsClearToolTipEnabled = True
                        Exit For
                    End If
                Next
            Else : dlg.IsClearToolTipEnabled = False
            End If
            ' The dialog receives the whole multi-hierarchy tooltip string, not just this
            ' hierarchy's entry.
            dlg.MPStringSelected = Me.MPselectedString
            dlg.ShowDialog()
            ' dialogReturn stays True, which stops the handler below, unless OK was pressed and
            ' every result was read without an exception.
            dialogReturn = True
            If dlg.DialogOk Then
                Try
                    If Not dlg.SelectedMembers Is Nothing Then
                        Selected = dlg.SelectedMembers
                    End If
                    MPstring = dlg.MPstring
                    MPstringSelectedIs = dlg.IsToolTipDefined
                    CPTableMemberPropertyMP = dlg.MPstring26
                    dialogReturn = False
                Catch exD As Exception
                End Try
            End If
            ' The results are copied out before the dialog is closed and disposed.
            dlg.Close()
            dlg.Dispose()
            dlg = Nothing

            If dialogReturn Then Return

            Try
                ' Tooltip changes are applied only for versions "2.5", "2.6" and "2.7…". Any
                ' exception here is swallowed, leaving the last state reached.
                If CPVersion1 = "2.5" Or CPVersion1 = "2.6" Or CPVersion1.StartsWith("2.7") Then
                    If MPstringSelectedIs Then
                        ToolTipMP_Replace(Hierarchy, MPstring)
                        ToolTipHierarchies_Set()
                    End If
                    ' The clear step runs after the replace step. Because ToolTipMP_Replace
                    ' re-adds the hierarchy through ToolTipHierarchies_Add, removing it afterwards
                    ' gives the removal the last word.
                    If MPstring = "||CLEAR||" Then
                        ToolTipMP_Replace(Hierarchy, "")
                        ToolTipHierarchies_Remove(Hierarchy)
                    End If
                    Dim tekhierarchy As String
                    tekhierarchy = Me.IQueryTableStyle.GetValue(Of String)("MPselected")
                    ' Both strings are stored in the table style, so the tooltip setup is kept
                    ' with it.
                    Me.IQueryTableStyle.SetValue("ToolTipHierarchiesString", ToolTipHierarchiesString)
                    Me.IQueryTableStyle.SetValue("MPselected", MPselectedString)
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Menu handler for choosing which member properties a level shows in the grid. It opens
        ''' the dialog in normal mode with the level's current properties, then applies the result
        ''' through a designer command or through AddMemberProperties or AddMemberProperties_26.
        ''' </summary>
        Protected Overridable Sub OnShowMemberProperties(ByVal sender As Object, ByVal e As EventArgs)
            Dim tempDimension As String
            Dim tempMeasureGroup As String
            Dim ColumnRow As String
            Dim IsItColumnOrRow As Boolean
            Dim Hierarchy As String
            Dim Level As String
            Dim HierarchyAtt As String
            Dim Selected As New ArrayList
            Dim Selected2 As String = ""
            Dim dlg As DialogMemberPropertiesSelectAndOrder
            Dim temp As String
            Dim MPstring As String
            Dim MPstringSelectedIs As Boolean

            If sender Is Nothing Then Return
            If Not sender.GetType() Is GetType(ToolStripMenuItem) Then Return
            Dim MenuItemSender As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            If MenuItemSender Is Nothing Then Return
            If MenuItemSender.Tag Is Nothing Then Return
            If Not MenuItemSender.Tag.GetType() Is GetType(CPTableMemberProperty) Then Return
            Dim CPTableMemberPropertyMP As String = ""
            Dim cptmp As CPTableMemberProperty = CType(MenuItemSender.Tag, CPTableMemberProperty)
            Selected = New ArrayList
            Hierarchy = ""
            Dim dialogReturn As Boolean
            Dim cptmp1 As CPTableMemberProperty

            MPstringSelectedIs = False
            dialogReturn = False
            MPstring = ""
            Hierarchy = cptmp.Level.HierarchyUniqueName
            Level = cptmp.Level.UniqueName
            ColumnRow = "0"
            Selected2 = ""
            tempDimension = ""
            tempMeasureGroup = ""
            IsItColumnOrRow = False
            For Each tempHierarchy As Heirarchy In Me.QueryTableResult.CPRowQueryHierarchies
                If Hierarchy = tempHierarchy.UniqueName Then
                    tempDimension = Hierarchy
                    ' tempMeasureGroup holds the unique name of the hierarchy's dimension, and it
                    ' becomes the first field of the designer command string.
                    tempMeasureGroup = tempHierarchy.Dimension.UniqueName
                    ColumnRow = "1"
                    IsItColumnOrRow = True
                    Exit For
                End If
            Next
            ' Unlike the tooltip handler, rows take precedence here: the column axis is searched
            ' only when the hierarchy is not on rows.
            If IsItColumnOrRow = False Then
                For Each tempHierarchy As Heirarchy In Me.QueryTableResult.CPColumnQueryHierarchies
                    If Hierarchy = tempHierarchy.UniqueName Then
                        tempDimension = Hierarchy
                        tempMeasureGroup = tempHierarchy.Dimension.UniqueName
                        ColumnRow = "0"
                        Exit For
                    End If
                Next
            End If
            dlg = New DialogMemberPropertiesSelectAndOrder
            dlg.ListViewControl.SmallImageList = Me.ImageList16Olap
            dlg.ImageList16 = Me.ImageList16
            dlg.ImageList16Olap = Me.ImageList16Olap
            dlg.SetButtonIcons()
            dlg.ShowMemberProperties(cptmp)
            dlg.CPVersion = Me.CPVersion1
            dlg.IsItToolTipMod = False
            dlg.ToolTips = Hierarchy
            ' The current properties are turned into one entry in the tooltip format. For example,
            ' hierarchy "[H]" with properties "[p1]" and "[p2]" gives "[H]|€|[p1]||[p2]". With no
            ' properties, Selected2 stays "".
            If cptmp IsNot Nothing AndAlso cptmp.QueryMemberProperties IsNot Nothing AndAlso cptmp.QueryMemberProperties.Count > 0 Then
                dlg.IsItShowAllEnabled = True
                For Each qmp As QueryMemberProperty In cptmp.QueryMemberProperties
                    If Selected2 = "" Then : Selected2 &= qmp.UniqueName
                    Else : Selected2 &= "||" & qmp.UniqueName
                    End If
                Next
                Selected2 = Hierarchy & "|€|" & Selected2
            Else : dlg.IsItShowAllEnabled = False
            End If
            If Not ToolTipHierarchies Is Nothing Then
                For Each ToolTipString As String In ToolTipHierarchies
                    If ToolTipString = Hierarchy Then
                        dlg.IsClearToolTipEnabled = True
                        Exit For
                    End If
                Next
            End If
            dlg.MPStringSelected = Selected2
            dlg.ShowDialog()
            ' dialog_retVal is cleared only on OK, so Cancel returns before anything is applied.
            Dim dialog_retVal As Boolean = True
            If dlg.DialogOk Then
                If dlg.SelectedMembers IsNot Nothing Then
                    Selected = dlg.SelectedMembers
                End If
                MPstring = dlg.MPstring
                MPstringSelectedIs = dlg.IsToolTipDefined
                CPTableMemberPropertyMP = dlg.MPstring26
                dialog_retVal = False
            End If
            dlg.Close()
            dlg.Dispose()
            dlg = Nothing
            If dialog_retVal Then Return
            Try
                ' In designer mode with any version other than "2.0", the change is sent as a
                ' designer command instead of being applied directly.
                CheckForDesigner()
                If Me.IsItDesigner AndAlso Me.CPVersion1 <> "2.0" Then
                    Try
                        ' IsItDesigner is cleared before the command is sent.
                        Me.IsItDesigner = False
                        Dim strasti As String = ""
                        Dim ASSelected2 As Boolean = False
                        Dim IsAddMP As Boolean = False
                        Dim strasti_ToolTip As String = ""
                        ' The four fields are dimension, hierarchy, level and the dialog's
                        ' MPstring26, joined by ten pipe characters.
                        strasti = tempMeasureGroup & "||||||||||" & Hierarchy & "||||||||||" & Level & "||||||||||" & CPTableMemberPropertyMP
                        strasti_ToolTip = ""
                        If IsAddMP Then
                            DesignerCommandClick(sender, Nothing, "MeasuresRemove", False, strasti_ToolTip, Nothing, "30", "Row", Nothing, Nothing)
                        Else
                            ' ColumnRow "0" sends "Col", which also covers a hierarchy found on
                            ' neither axis. Any other value sends "Row".
                            If ColumnRow = "0" Then
                                DesignerCommandClick(sender, Nothing, "AddMP", False, strasti, Nothing, "30", "Col", Nothing, Nothing)
                            Else
                                DesignerCommandClick(sender, Nothing, "AddMP", False, strasti, Nothing, "30", "Row", Nothing, Nothing)
                            End If
                        End If
                    Catch exmp As Exception
                        ' Designer errors are passed to Utility.E, and the handler then returns
                        ' without running the direct path below.
                        GarroTix.Orion.Utility.E(exmp)
                    End Try
                    Return
                End If

                ' For versions other than "2.0", AddMemberProperties_26 runs whether or not
                ' anything was selected. Version "2.0" calls AddMemberProperties only when the
                ' selection is non-empty.
                If Not Selected Is Nothing AndAlso Selected.Count > 0 Then
                    If Me.CPVersion1 <> "2.0" Then
                        AddMemberProperties_26(Nothing, CPTableMemberPropertyMP, Hierarchy, ColumnRow)
                    Else
                        AddMemberProperties(Selected)
                    End If
                Else
                    If Me.CPVersion1 <> "2.0" Then
                        AddMemberProperties_26(Nothing, CPTableMemberPropertyMP, Hierarchy, ColumnRow)
                    End If
                End If
            Catch ex As Exception
            End Try
        End Sub
    End Class
End Namespace
