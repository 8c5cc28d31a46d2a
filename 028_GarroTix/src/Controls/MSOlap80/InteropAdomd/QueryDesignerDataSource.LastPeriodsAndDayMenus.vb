' Menu handlers for a query designer list view that add relative time items, plus two helpers that
' rewrite a delimited format string. Each handler starts from the shared mvarSelectedItem and
' exits unless that resolves to a member of a time dimension. It then shows a modal FormSelectLag
' owned by CPParentForm or by this control, and stops when the dialog is not confirmed or returns
' index 0. On success it builds a CPMember in last-period mode whose Lag is the dialog's Index,
' adds it through AddListItem and raises PropertyChanged with SelectedHierarchy. For a plain
' Member, the Today, Yesterday and This Week handlers only store an index in
' PostaviIndeksVremenskogPomaka and hand off to OnMenuLastYear. InsertBackSlash escapes every
' character of alternate delimited segments with a backslash and passes each segment through
' TimeStringConverter.
#Region " Imports "

Option Strict Off
Option Explicit On

Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.InteropAdomd.FormSelecteLag_New
Imports C1.Win.C1FlexGrid
Imports GarroTix.Convertions
Imports C1.Win.C1Input
Imports GarroTix.Miscellaneous

#End Region

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits BaseToolBarListView

#Region " Members "

#End Region

#Region " Time Hierarchy Menu "

    ''' <summary>
    ''' Handles the Last Periods menu by choosing a branch on the exact runtime type of
    ''' mvarSelectedItem, so a subclass of Member, NamedSet or CPMember matches no case. Each branch
    ''' asks for a lag count and appends a last-period CPMember to ListViewControl. BeginUpdate is
    ''' called inside a branch, and the single EndUpdate at the end closes it.
    ''' </summary>
    Private Sub OnMenuLastPeriods(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuTimeFunction_LastPeriods.Click
        Dim Broj As Integer
        Dim lvi As ListViewItem
#Region " Code "

        ' Without a selection there is no time member to start from; this exit also skips the
        ' EndUpdate below, before any BeginUpdate has run.
        If mvarSelectedItem Is Nothing Then Exit Sub

        Select Case True

            ' Plain Member selected: the new item wraps this member itself.
            Case mvarSelectedItem.GetType Is GetType(Member)

                'Prikazi formu sa izborom datuma
                Try
                    Dim Members As Member = CType(mvarSelectedItem, Member)

                    ' Only members of a time dimension get a last-period item; any other member
                    ' leaves the handler silently.
                    If Not Members.Dimension.IsTimeDimension Then Exit Sub

                    Dim UdjenoUlag As Boolean = False

                    ' The image lists are handed to the dialog before SetButtonIcons is called,
                    ' the same order used in every handler here.
                    Dim fsl As New FormSelectLag("", "")
                    fsl.ImageList16 = ImageList16
                    fsl.ImageList16Olap = ImageList16Olap
                    fsl.SetButtonIcons()

                    ' ShowDialog blocks until the dialog closes; it is owned by CPParentForm when
                    ' that is set, otherwise by this control, and afterwards the owner is brought
                    ' back to the front.
                    If Not CPParentForm Is Nothing Then
                        fsl.ShowDialog(CPParentForm)
                        fsl.SendToBack()
                        CPParentForm.BringToFront()
                    Else
                        fsl.ShowDialog(Me)
                        fsl.SendToBack()
                        Me.BringToFront()
                    End If

                    ' DialogOk and Index are read before the form is closed and disposed; an Index
                    ' of 3, for example, becomes Lag = 3 on the new item.
                    If fsl.DialogOk Then
                        UdjenoUlag = True
                        Broj = fsl.Index
                    End If
                    fsl.Close()
                    fsl.Dispose()
                    fsl = Nothing

                    If Not UdjenoUlag Then Exit Sub
                    ' A dialog that was not confirmed, or an index of 0, ends the handler without
                    ' touching the list, so a zero lag is never stored.
                    If Broj = 0 Then Exit Sub

                    ' The new item wraps the selected member in last-period mode, with Lag holding
                    ' the count from the dialog.
                    Dim tm As New CPMember(Members, True, True)
                    tm.CPMemberOption = CPMember.CPOption.MCP_LastPeriod
                    tm.Lag = Broj

                    ''							HAkoprovjeri je li prethodni dodan element izbacen van
                    ListViewControl.BeginUpdate()

                    Dim lviDeleted As ListViewItem
                    ' Finds the first row whose Tag is exactly a Member with the same ObjectID as
                    ' the selection; the search stops at that match.
                    For Each litem As ListViewItem In ListViewControl.Items
                        If Not litem.Tag Is Nothing AndAlso litem.Tag.GetType Is GetType(Member) Then
                            If CType(litem.Tag, Member).ObjectID.Equals(CType(mvarSelectedItem, Member).ObjectID) Then
                                lviDeleted = litem
                                Exit For
                            End If
                        End If
                    Next

                    ' The matching row is unchecked rather than removed, and BlocCheckedChange is
                    ' held true only while that happens.
                    If lviDeleted IsNot Nothing Then
                        BlocCheckedChange = True
                        lviDeleted.Checked = False
                        BlocCheckedChange = False
                    End If

                    ' Image index 53 is used when the new item's hierarchy is a time dimension, 34
                    ' otherwise.
                    If tm.Heirarchy.DimensionType = DimensionTypeEnum.TimeDimension Then
                        lvi = AddListItem(tm.Caption, tm, 53)
                    Else
                        lvi = AddListItem(tm.Caption, tm, 34)
                    End If

                    'Diganuti event PropertyChanged
                    RaiseEvent PropertyChanged(Me, PropertyEnum.SelectedHierarchy, Nothing)

                Catch ex As Exception
                End Try
            ' NamedSet branch: the selection is read as a CPMember with a TimeMember_Member, and
            ' without that time member the branch exits before any dialog is shown.
            Case mvarSelectedItem.GetType Is GetType(NamedSet)

                Try
                    'Prikazi formu sa izborom datuma

                    If CType(mvarSelectedItem, CPMember).TimeMember_Member Is Nothing Then Exit Sub

                    ' Nnn becomes the base of the new item, while Members serves only for the
                    ' time-dimension test.
                    Dim Nnn As CPMember = CType(mvarSelectedItem, CPMember)
                    Dim Members As Member = CType(mvarSelectedItem, CPMember).TimeMember_Member


                    If Not Members.Dimension.IsTimeDimension Then Exit Sub


                    Dim UdjenoUlag As Boolean = False

                    Dim fsl As New FormSelectLag("", "")
                    fsl.ImageList16 = ImageList16
                    fsl.ImageList16Olap = ImageList16Olap
                    fsl.SetButtonIcons()

                    If Not CPParentForm Is Nothing Then
                        fsl.ShowDialog(CPParentForm)
                        fsl.SendToBack()
                        CPParentForm.BringToFront()
                    Else
                        fsl.ShowDialog(Me)
                        fsl.SendToBack()
                        Me.BringToFront()
                    End If

                    If fsl.DialogOk Then
                        UdjenoUlag = True
                        Broj = fsl.Index
                    End If
                    fsl.Close()
                    fsl.Dispose()
                    fsl = Nothing

                    If Not UdjenoUlag Then Exit Sub
                    If Broj = 0 Then Exit Sub

                    Dim tm As CPMember

                    ' Whether or not Nnn has a ParentCPMember, the new item is built from
                    ' Nnn.Parent together with Nnn.
                    If Not Nnn.ParentCPMember Is Nothing Then
                        tm = New CPMember(Nnn.Parent, Nnn, True, True)
                    Else
                        tm = New CPMember(Nnn.Parent, Nnn, True, True)
                    End If

                    tm.CPMemberOption = CPMember.CPOption.MCP_LastPeriod
                    tm.Lag = Broj
                    ' MCPBaseElement links the last-period item back to the selected CPMember it
                    ' was derived from.
                    tm.MCPBaseElement = Nnn

                    ListViewControl.BeginUpdate()


                    '							HAkoprovjeri je li prethodni dodan element izbacen van
                    Dim lviDeleted As ListViewItem
                    ' Runs the same first-match search as the Member branch, comparing row tags
                    ' with the selection's ObjectID.
                    For Each litem As ListViewItem In ListViewControl.Items
                        If Not litem.Tag Is Nothing AndAlso litem.Tag.GetType Is GetType(Member) Then
                            If CType(litem.Tag, Member).ObjectID.Equals(CType(mvarSelectedItem, Member).ObjectID) Then
                                lviDeleted = litem
                                Exit For
                            End If
                        End If
                    Next

                    If lviDeleted IsNot Nothing Then
                        BlocCheckedChange = True
                        lviDeleted.Checked = False
                        BlocCheckedChange = False
                    End If

                    ' Items from this branch always get image index 53, with no time-dimension
                    ' test on the hierarchy.
                    lvi = AddListItem(tm.Caption, tm, 53)

                    'Diganuti event PropertyChanged
                    RaiseEvent PropertyChanged(Me, PropertyEnum.SelectedHierarchy, Nothing)

                Catch ex As Exception
                End Try

            ' CPMember branch: unlike the two above, it unchecks no row and instead refuses to add
            ' an item whose unique name is already listed.
            Case mvarSelectedItem.GetType Is GetType(CPMember)

                Try
                    'Prikazi formu sa izborom datuma

                    If CType(mvarSelectedItem, CPMember).TimeMember_Member Is Nothing Then Exit Sub

                    Dim Nnn As CPMember = CType(mvarSelectedItem, CPMember)
                    Dim Members As Member = CType(mvarSelectedItem, CPMember).TimeMember_Member


                    If Not Members.Dimension.IsTimeDimension Then Exit Sub


                    ' IsLagAdded plays the role UdjenoUlag has in the other branches: it is set
                    ' only when the dialog reports DialogOk.
                    Dim IsLagAdded As Boolean = False

                    Dim fsl As New FormSelectLag("", "")

                    'Add ICONS and COLORS resource.

                    fsl.ImageList16 = ImageList16
                    fsl.ImageList16Olap = ImageList16Olap
                    fsl.SetButtonIcons()

                    If Not CPParentForm Is Nothing Then
                        fsl.ShowDialog(CPParentForm)
                        fsl.SendToBack()
                        CPParentForm.BringToFront()
                    Else
                        fsl.ShowDialog(Me)
                        fsl.SendToBack()
                        Me.BringToFront()
                    End If

                    If fsl.DialogOk Then
                        IsLagAdded = True
                        Broj = fsl.Index
                    End If
                    fsl.Close()
                    fsl.Dispose()
                    fsl = Nothing

                    If Not IsLagAdded Then Exit Sub
                    If Broj = 0 Then Exit Sub

                    Dim tm As CPMember

                    If Not Nnn.ParentCPMember Is Nothing Then
                        tm = New CPMember(Nnn.Parent, Nnn, True, True)
                    Else
                        tm = New CPMember(Nnn.Parent, Nnn, True, True)
                    End If

                    tm.CPMemberOption = CPMember.CPOption.MCP_LastPeriod
                    tm.Lag = Broj

                    'Uvardi. sa false namjerno
                    Dim objExist As Boolean = True
                    ' objExist starts as True, so an item with an empty UniqueName counts as
                    ' present and is never added; otherwise IsItemPresent decides by unique name
                    ' alone.
                    If tm.UniqueName <> "" Then objExist = IsItemPresent("", tm.UniqueName)

                    If objExist Then Exit Sub

                    tm.MCPBaseElement = Nnn

                    ListViewControl.BeginUpdate()

                    ' Image index 53 is used here as well, and PropertyChanged follows so
                    ' listeners learn of the new item.
                    lvi = AddListItem(tm.Caption, tm, 53)

                    'Diganuti event PropertyChanged
                    RaiseEvent PropertyChanged(Me, PropertyEnum.SelectedHierarchy, Nothing)

                Catch ex As Exception
                End Try

        End Select

        ' Closes the BeginUpdate of whichever branch got that far; Exit Sub paths inside the
        ' branches never reach this line.
        ListViewControl.EndUpdate()

#End Region

    End Sub
#Region " Levels related functions "

    ''' <summary>
    ''' Splits s on delimiter, prefixes every character of alternate segments with a backslash, maps
    ''' each segment through TimeStringConverter, then joins the non-empty segments without the
    ''' delimiter. Example with delimiter ' and s = dd 'of' MM: the segments are dd , of and  MM; of
    ''' becomes \o\f, so the result is dd \o\f MM.
    ''' </summary>
    Private Function InsertBackSlash(ByVal s As String, ByVal delimiter As Char) As String


        Dim parts() As String = s.Split(delimiter)

        ' An s without the delimiter, including an empty s, splits into one segment and is
        ' returned unchanged.
        If parts.Length < 2 Then Return s

        ' The branch depends on whether s starts with a pipe, whatever the delimiter is; when it
        ' does not, the segments between delimiter pairs sit at odd indexes 1, 3, 5.
        If Not s(0) = "|"c Then
            Dim i As Integer

            For i = 1 To parts.Length - 1 Step 2
                If Not String.IsNullOrEmpty(parts(i)) Then
                    Dim t As String = parts(i)
                    Dim U As String = ""

                    Dim z As Char
                    For Each z In t
                        U &= "\"
                        U &= z
                    Next

                    parts(i) = U
                End If
            Next

            Dim x As Integer

            ' Converting after escaping means an escaped segment such as \Q no longer equals Q, so
            ' only unescaped segments can be rewritten.
            For x = 0 To parts.Length - 1

                parts(x) = TimeStringConverter(parts(x))

            Next

        Else
            Dim Increment As Integer = 0

            ' When s begins with the delimiter the first segment is empty, so escaping starts at
            ' index 1, otherwise at 0. Example with delimiter |: |Q|yyyy splits into an empty
            ' segment, Q and yyyy; Q becomes \Q and the result is \Qyyyy.
            If String.IsNullOrEmpty(parts(0)) Then Increment = 1


            Dim i As Integer

            For i = 0 + Increment To parts.Length - 1 Step 2
                If Not String.IsNullOrEmpty(parts(i)) Then
                    Dim t As String = parts(i)
                    Dim U As String = ""

                    Dim z As Char
                    For Each z In t
                        U &= "\"
                        U &= z
                    Next

                    parts(i) = U
                End If
            Next

            Dim x As Integer

            For x = 0 To parts.Length - 1

                parts(x) = TimeStringConverter(parts(x))

            Next
        End If

        Dim s1 As String = ""

        ' Empty segments, such as those from leading or adjacent delimiters, add nothing, and the
        ' delimiter itself is never put back.
        For Each item As String In parts
            If Not String.IsNullOrEmpty(item) Then
                s1 &= item
            End If
        Next


        Return s1

    End Function

    ''' <summary>
    ''' Rewrites a segment only when the whole segment is Q, QQ, W, WW, H or HH; for example, QQ
    ''' becomes |DOUBLEQ| and WW becomes |DOUBLEW|. Longer text such as QQQ or yyyy passes through
    ''' unchanged. A rewritten segment no longer equals any later token, so at most one replacement
    ''' applies.
    ''' </summary>
    Private Function TimeStringConverter(ByVal parts As String) As String

        If parts.ToUpper = "Q" Then
            parts = Replace(parts, "Q", "|SINGLEQ|")
        ElseIf parts.ToUpper = "QQ" Then
            parts = Replace(parts, "QQ", "|DOUBLEQ|")
        End If

        If parts.ToUpper = "W" Then
            parts = Replace(parts, "W", "|SINGLEW|")
        ElseIf parts.ToUpper = "WW" Then
            parts = Replace(parts, "WW", "|DOUBLEW|")
        End If

        If parts.ToUpper = "H" Then
            parts = Replace(parts, "H", "|SINGLEH|")
        ElseIf parts.ToUpper = "HH" Then
            parts = Replace(parts, "HH", "|DOUBLEH|")
        End If

        Return parts

    End Function

    ''' <summary>
    ''' Handles the Today menu. For a plain Member it stores 1 in PostaviIndeksVremenskogPomaka
    ''' before calling OnMenuLastYear, so that assignment must come first. For a CPMember it runs
    ''' the lag dialog and adds a last-period item.
    ''' </summary>
    Private Sub OnMenuToday(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuTimeFunction_Today.Click
        Dim Broj As Integer

#Region " Code "

        If mvarSelectedItem Is Nothing Then Exit Sub

        Select Case True

            Case mvarSelectedItem.GetType Is GetType(Member)
                'Prikazi formu sa izborom datuma
                Me.PostaviIndeksVremenskogPomaka = 1 'Today
                Me.OnMenuLastYear(sender, e)

            ' Here the new item wraps TimeMember_Member directly rather than the selected
            ' CPMember, and it gets no MCPBaseElement.
            Case mvarSelectedItem.GetType Is GetType(CPMember)

                Try
                    'Prikazi formu sa izborom datuma

                    If CType(mvarSelectedItem, CPMember).TimeMember_Member Is Nothing Then Exit Sub

                    Dim Members As Member = CType(mvarSelectedItem, CPMember).TimeMember_Member

                    If Not Members.Dimension.IsTimeDimension Then Exit Sub

                    Dim UdjenoUlag As Boolean = False

                    Dim fsl As New FormSelectLag("", "")
                    fsl.ImageList16 = ImageList16
                    fsl.ImageList16Olap = ImageList16Olap
                    fsl.SetButtonIcons()

                    If Not CPParentForm Is Nothing Then
                        fsl.ShowDialog(CPParentForm)
                        fsl.SendToBack()
                        CPParentForm.BringToFront()
                    Else
                        fsl.ShowDialog(Me)
                        fsl.SendToBack()
                        Me.BringToFront()
                    End If

                    If fsl.DialogOk Then
                        UdjenoUlag = True
                        Broj = fsl.Index
                    End If
                    fsl.Close()
                    fsl.Dispose()
                    fsl = Nothing
                    If Not UdjenoUlag Then Exit Sub
                    If Broj = 0 Then Exit Sub

                    Dim tm As New CPMember(Members, True, True)
                    tm.CPMemberOption = CPMember.CPOption.MCP_LastPeriod
                    tm.Lag = Broj

                    'Uvardi. sa false namjerno
                    Dim objExist As Boolean = True
                    ' As in OnMenuLastPeriods, an empty UniqueName leaves objExist True and blocks
                    ' the add; a non-empty one is added only when IsItemPresent finds no match.
                    If tm.UniqueName <> "" Then objExist = IsItemPresent("", tm.UniqueName)

                    If objExist Then Exit Sub


                    ListViewControl.BeginUpdate()


                    ' This branch always uses image index 34; the EndUpdate below closes the
                    ' BeginUpdate above and also runs after the Member hand-off.
                    Dim lvi As ListViewItem = AddListItem(tm.Caption, tm, 34)

                    'Diganuti event PropertyChanged
                    RaiseEvent PropertyChanged(Me, PropertyEnum.SelectedHierarchy, Nothing)

                Catch ex As Exception

                End Try

        End Select

        ListViewControl.EndUpdate()

#End Region

    End Sub

    ''' <summary>
    ''' Handles the Yesterday menu like OnMenuToday, but stores 2 for a plain Member before calling
    ''' OnMenuLastYear.
    ''' </summary>
    Private Sub OnMenuYesterday(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuTimeFunction_Yesterday.Click
        Dim Broj As Integer

#Region " Code "

        If mvarSelectedItem Is Nothing Then Exit Sub

        Select Case True

            Case mvarSelectedItem.GetType Is GetType(Member)
                'Prikazi formu sa izborom datuma
                Me.PostaviIndeksVremenskogPomaka = 2 'Yesterday
                Me.OnMenuLastYear(sender, e)

            ' CPMember branch; it matches OnMenuToday's except that it calls Refresh after adding
            ' instead of wrapping the add in BeginUpdate and EndUpdate.
            Case mvarSelectedItem.GetType Is GetType(CPMember)

                Try
                    'Prikazi formu sa izborom datuma

                    If CType(mvarSelectedItem, CPMember).TimeMember_Member Is Nothing Then Exit Sub

                    Dim Members As Member = CType(mvarSelectedItem, CPMember).TimeMember_Member

                    If Not Members.Dimension.IsTimeDimension Then Exit Sub

                    Dim UdjenoUlag As Boolean = False

                    Dim fsl As New FormSelectLag("", "")
                    fsl.ImageList16 = ImageList16
                    fsl.ImageList16Olap = ImageList16Olap
                    fsl.SetButtonIcons()

                    If Not CPParentForm Is Nothing Then
                        fsl.ShowDialog(CPParentForm)
                        fsl.SendToBack()
                        CPParentForm.BringToFront()
                    Else
                        fsl.ShowDialog(Me)
                        fsl.SendToBack()
                        Me.BringToFront()
                    End If

                    If fsl.DialogOk Then
                        UdjenoUlag = True
                        Broj = fsl.Index
                    End If
                    fsl.Close()
                    fsl.Dispose()
                    fsl = Nothing
                    If Not UdjenoUlag Then Exit Sub
                    If Broj = 0 Then Exit Sub


                    Dim tm As New CPMember(Members, True, True)
                    tm.CPMemberOption = CPMember.CPOption.MCP_LastPeriod
                    tm.Lag = Broj

                    'Uvardi. sa false namjerno
                    Dim objExist As Boolean = True
                    ' Same duplicate rule: an item with an empty UniqueName is never added.
                    If tm.UniqueName <> "" Then objExist = IsItemPresent("", tm.UniqueName)

                    If objExist Then Exit Sub


                    Dim lvi As ListViewItem = AddListItem(tm.Caption, tm, 34)

                    ' With no BeginUpdate in this handler, Refresh repaints the list right after
                    ' the item is added.
                    ListViewControl.Refresh()

                    'Diganuti event PropertyChanged
                    RaiseEvent PropertyChanged(Me, PropertyEnum.SelectedHierarchy, Nothing)

                Catch ex As Exception

                End Try

        End Select

#End Region

    End Sub

    ''' <summary>
    ''' Handles the This Week menu: it stores 7 for a plain Member before OnMenuLastYear runs, and
    ''' its CPMember branch matches OnMenuYesterday step for step.
    ''' </summary>
    Private Sub OnMenuThisWeek(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuTimeFunction_ThisWeek.Click
        Dim Broj As Integer

#Region " Code "

        If mvarSelectedItem Is Nothing Then Exit Sub

        Select Case True

            Case mvarSelectedItem.GetType Is GetType(Member)
                'Prikazi formu sa izborom datuma
                Me.PostaviIndeksVremenskogPomaka = 7 'ThisWeek
                Me.OnMenuLastYear(sender, e)

            Case mvarSelectedItem.GetType Is GetType(CPMember)

                Try
                    'Prikazi formu sa izborom datuma

                    If CType(mvarSelectedItem, CPMember).TimeMember_Member Is Nothing Then Exit Sub

                    Dim Members As Member = CType(mvarSelectedItem, CPMember).TimeMember_Member

                    If Not Members.Dimension.IsTimeDimension Then Exit Sub

                    Dim UdjenoUlag As Boolean = False

                    Dim fsl As New FormSelectLag("", "")
                    fsl.ImageList16 = ImageList16
                    fsl.ImageList16Olap = ImageList16Olap
                    fsl.SetButtonIcons()

                    If Not CPParentForm Is Nothing Then
                        fsl.ShowDialog(CPParentForm)
                        fsl.SendToBack()
                        CPParentForm.BringToFront()
                    Else
                        fsl.ShowDialog(Me)
                        fsl.SendToBack()
                        Me.BringToFront()
                    End If

                    If fsl.DialogOk Then
                        UdjenoUlag = True
                        Broj = fsl.Index
                    End If
                    fsl.Close()
                    fsl.Dispose()
                    fsl = Nothing
                    If Not UdjenoUlag Then Exit Sub
                    If Broj = 0 Then Exit Sub

                    ' The item wraps the time member in last-period mode with the dialog's Index
                    ' as Lag, just as the Today and Yesterday menus do.
                    Dim tm As New CPMember(Members, True, True)
                    tm.CPMemberOption = CPMember.CPOption.MCP_LastPeriod
                    tm.Lag = Broj

                    'Uvardi. sa false namjerno
                    Dim objExist As Boolean = True
                    If tm.UniqueName <> "" Then objExist = IsItemPresent("", tm.UniqueName)

                    If objExist Then Exit Sub


                    ' Uses image index 34 and a Refresh rather than BeginUpdate and EndUpdate, as
                    ' in OnMenuYesterday.
                    Dim lvi As ListViewItem = AddListItem(tm.Caption, tm, 34)

                    ListViewControl.Refresh()

                    'Diganuti event PropertyChanged
                    RaiseEvent PropertyChanged(Me, PropertyEnum.SelectedHierarchy, Nothing)

                Catch ex As Exception

                End Try

        End Select

#End Region

    End Sub

#End Region

#End Region

End Class
End Namespace
