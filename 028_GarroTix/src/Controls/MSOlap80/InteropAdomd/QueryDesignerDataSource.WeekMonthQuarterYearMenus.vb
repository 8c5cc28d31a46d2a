' Handles the time-period entries of the designer's context menu (last week, this and last month,
' this and last quarter, this year, last year) for the item held in mvarSelectedItem, and loads
' per-cube date formats from disk. Each period handler branches on the exact runtime type of the
' selection. For a plain Member it stores a code in PostaviIndeksVremenskogPomaka and forwards to
' OnMenuLastYear, which hands the member to OneMenuThisLastTimemember. For a CPMember it asks the
' user for a lag in FormSelectLag and appends a new lagged CPMember to the list view. The stored
' code is state shared between the click handler and OnMenuLastYear, so it must be assigned before
' the forward; exceptions in these paths are caught and discarded, so a failure ends the handler
' silently.
Option Strict Off
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports System.Windows.Forms

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView

#Region "Lately Used Date Parts"

    ''' <summary>
    ''' Click handler for Last Week. A Member selection is forwarded with a code; a CPMember
    ''' selection gets a lagged copy of its time member added to the list. The five other period
    ''' handlers below follow the same two paths and differ only in the code they store for the
    ''' Member path.
    ''' </summary>
    Private Sub OnMenuLastWeek(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuTimeFunction_LastWeek.Click

        ' With nothing selected the click is ignored.
        If mvarSelectedItem Is Nothing Then Exit Sub

        ' Select Case True runs the first Case whose expression is True. GetType Is compares exact
        ' runtime types, so an instance of a class derived from Member or CPMember matches neither
        ' case and the click does nothing.
        Select Case True
            Case mvarSelectedItem.GetType Is GetType(Member)
                ' Code 3 is stored for the Member path; the other handlers store 8, 4, 9, 5 and
                ' 10, and the Last Year click stores 6. It must be set before OnMenuLastYear runs,
                ' because that method does not set it.
                PostaviIndeksVremenskogPomaka = 3
                OnMenuLastYear(sender, e)
            Case mvarSelectedItem.GetType Is GetType(CPMember)

                Dim CPMember As CPMember

                Try

                    ' A CPMember without a time member gives nothing to lag, so the handler stops
                    ' without any message.
                    If DirectCast(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).TimeMember_Member Is Nothing Then Exit Sub
                    Dim TimeMeber As Member

                    TimeMeber = DirectCast(mvarSelectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).TimeMember_Member
                    ' Only members whose dimension reports IsTimeDimension are offered the lag
                    ' dialog; others end here.
                    If TimeMeber.Dimension.IsTimeDimension = False Then Exit Sub

                    Dim FCPLag As FormSelectLag
                    Dim DA As Boolean = False
                    Dim Index As Integer

                    ' A new dialog is created on every click and disposed below, so no dialog
                    ' state carries over from one click to the next.
                    FCPLag = New FormSelectLag("", "")
                    FCPLag.ImageList16 = Me.ImageList16
                    FCPLag.ImageList16Olap = Me.ImageList16Olap
                    FCPLag.SetButtonIcons()

                    ' The dialog is modal and owned by CPParentForm when one is set, otherwise by
                    ' this control. After ShowDialog returns, the dialog is sent back and its
                    ' owner is brought to the front.
                    If Not (CPParentForm Is Nothing) Then
                        FCPLag.ShowDialog(CPParentForm)
                        FCPLag.SendToBack()
                        CPParentForm.BringToFront()
                    Else
                        FCPLag.ShowDialog(Me)
                        FCPLag.SendToBack()
                        Me.BringToFront()
                    End If

                    ' The result is copied into DA and Index here because the form is closed and
                    ' disposed on the next lines, before the result is used.
                    If FCPLag.DialogOk Then
                        DA = True
                        Index = FCPLag.Index
                    End If

                    ' The dialog is released whether the user confirmed or cancelled.
                    FCPLag.Close()
                    FCPLag.Dispose()
                    FCPLag = Nothing

                    ' A cancelled dialog and a confirmed lag of 0 both end the handler without
                    ' adding anything.
                    If Not DA Then Exit Sub
                    If Index = 0 Then Exit Sub

                    ' The new CPMember wraps the selection's time member, not the selected
                    ' CPMember itself, with option Radj and the chosen lag; for example, picking
                    ' index 2 gives Lag = 2.
                    CPMember = New CPMember(TimeMeber, True, True)
                    CPMember.CPMemberOption = CPMember.CPOption.Radj
                    CPMember.Lag = Index

                    ' ItemPresent starts True, so a new CPMember with an empty UniqueName counts
                    ' as present and is never added. Otherwise IsItemPresent looks up the unique
                    ' name, and a match means the click adds nothing, which keeps the list free of
                    ' duplicates by unique name.
                    Dim ItemPresent As Boolean = True

                    If CPMember.UniqueName <> "" Then ItemPresent = IsItemPresent("", CPMember.UniqueName)
                    If ItemPresent = True Then Exit Sub

                    Dim LI As ListViewItem
                    ' Image index 34 marks the new row; the returned ListViewItem is kept in LI
                    ' but not used further.
                    LI = Me.AddListItem(CPMember.Caption, CPMember, 34)

                    ' After the refresh, PropertyChanged is raised with PropertyEnum.Member and a
                    ' Nothing value, so listeners learn that the member list changed but not which
                    ' item was added.
                    Me.ListViewControl.Refresh()

                    'Get any custom code to process
                    RaiseEvent PropertyChanged(Me, PropertyEnum.Member, CType(Nothing, Object))

                Catch ex As Exception

                End Try
        End Select

    End Sub

    ''' <summary>
    ''' Click handler for This Month; same flow as Last Week, with code 8 on the Member path.
    ''' </summary>
    Private Sub OnMenuThisMonth(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuTimeFunction_ThisMonth.Click

        If mvarSelectedItem Is Nothing Then Exit Sub

        Select Case True
            Case mvarSelectedItem.GetType Is GetType(Member)
                ' Code 8 stays in PostaviIndeksVremenskogPomaka after the call, until another
                ' handler overwrites it.
                PostaviIndeksVremenskogPomaka = 8
                OnMenuLastYear(sender, e)
            Case mvarSelectedItem.GetType Is GetType(CPMember)

                Dim CPMember As CPMember

                Try

                    ' DirectCast is safe from a cast error here because the Case above matched the
                    ' exact type CPMember.
                    If DirectCast(mvarSelectedItem, CPMember).TimeMember_Member Is Nothing Then Exit Sub
                    Dim TimeMeber As Member

                    TimeMeber = DirectCast(mvarSelectedItem, CPMember).TimeMember_Member
                    If TimeMeber.Dimension.IsTimeDimension = False Then Exit Sub

                    Dim FCPLag As FormSelectLag
                    Dim DA As Boolean = False
                    Dim Index As Integer

                    FCPLag = New FormSelectLag("", "")
                    FCPLag.ImageList16 = Me.ImageList16
                    FCPLag.ImageList16Olap = Me.ImageList16Olap
                    FCPLag.SetButtonIcons()

                    If Not (CPParentForm Is Nothing) Then
                        FCPLag.ShowDialog(CPParentForm)
                        FCPLag.SendToBack()
                        CPParentForm.BringToFront()
                    Else
                        FCPLag.ShowDialog(Me)
                        FCPLag.SendToBack()
                        Me.BringToFront()
                    End If

                    If FCPLag.DialogOk Then
                        DA = True
                        Index = FCPLag.Index
                    End If

                    FCPLag.Close()
                    FCPLag.Dispose()
                    FCPLag = Nothing

                    If Not DA Then Exit Sub
                    ' Index 0 is treated like a cancel; only a nonzero lag produces a new entry.
                    If Index = 0 Then Exit Sub

                    CPMember = New CPMember(TimeMeber, True, True)
                    CPMember.CPMemberOption = CPMember.CPOption.Radj
                    CPMember.Lag = Index

                    Dim ItemPresent As Boolean = True

                    ' The duplicate check runs on the new CPMember after Lag is set, so it sees
                    ' the unique name of the lagged member.
                    If CPMember.UniqueName <> "" Then ItemPresent = IsItemPresent("", CPMember.UniqueName)

                    If ItemPresent = True Then Exit Sub

                    Dim LI As ListViewItem
                    ' The new row goes to the end of the list; the selected CPMember is left in
                    ' place.
                    LI = Me.AddListItem(CPMember.Caption, CPMember, 34)

                    Me.ListViewControl.Refresh()

                    'Get any custom code to process
                    RaiseEvent PropertyChanged(Me, PropertyEnum.Member, CType(Nothing, Object))

                Catch ex As Exception

                End Try
        End Select

    End Sub

    ''' <summary>
    ''' Click handler for Last Month; same flow as Last Week, with code 4 on the Member path.
    ''' </summary>
    Private Sub OnMenuLastMonth(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuTimeFunction_LastMonth.Click

        If mvarSelectedItem Is Nothing Then Exit Sub

        Select Case True
            Case mvarSelectedItem.GetType Is GetType(Member)
                ' Code 4 is what OnMenuLastYear finds when it forwards a Member selected before a
                ' Last Month click.
                PostaviIndeksVremenskogPomaka = 4
                OnMenuLastYear(sender, e)
            Case mvarSelectedItem.GetType Is GetType(CPMember)

                Dim CPMember As CPMember

                Try

                    If DirectCast(mvarSelectedItem, CPMember).TimeMember_Member Is Nothing Then Exit Sub
                    Dim TimeMeber As Member

                    TimeMeber = DirectCast(mvarSelectedItem, CPMember).TimeMember_Member
                    ' A CPMember whose time member lies outside a time dimension is ignored
                    ' without a message.
                    If TimeMeber.Dimension.IsTimeDimension = False Then Exit Sub

                    Dim FCPLag As FormSelectLag
                    Dim DA As Boolean = False
                    Dim Index As Integer

                    FCPLag = New FormSelectLag("", "")
                    FCPLag.ImageList16 = Me.ImageList16
                    FCPLag.ImageList16Olap = Me.ImageList16Olap
                    FCPLag.SetButtonIcons()

                    If Not (CPParentForm Is Nothing) Then
                        FCPLag.ShowDialog(CPParentForm)
                        FCPLag.SendToBack()
                        CPParentForm.BringToFront()
                    Else
                        FCPLag.ShowDialog(Me)
                        FCPLag.SendToBack()
                        Me.BringToFront()
                    End If

                    If FCPLag.DialogOk Then
                        DA = True
                        Index = FCPLag.Index
                    End If

                    FCPLag.Close()
                    FCPLag.Dispose()
                    FCPLag = Nothing

                    If Not DA Then Exit Sub
                    ' Nothing is added when the user confirms with the first entry, index 0.
                    If Index = 0 Then Exit Sub

                    CPMember = New CPMember(TimeMeber, True, True)
                    CPMember.CPMemberOption = CPMember.CPOption.Radj
                    CPMember.Lag = Index

                    Dim ItemPresent As Boolean = True

                    If CPMember.UniqueName <> "" Then ItemPresent = IsItemPresent("", CPMember.UniqueName)

                    If ItemPresent = True Then Exit Sub

                    Dim LI As ListViewItem
                    LI = Me.AddListItem(CPMember.Caption, CPMember, 34)

                    Me.ListViewControl.Refresh()

                    'Get any custom code to process
                    RaiseEvent PropertyChanged(Me, PropertyEnum.Member, CType(Nothing, Object))

                Catch ex As Exception

                End Try
        End Select

    End Sub

    ''' <summary>
    ''' Click handler for This Quarter; same flow as Last Week, with code 9 on the Member path.
    ''' </summary>
    Private Sub OnMenuThisQuarter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuTimeFunction_ThisQuarter.Click

        If mvarSelectedItem Is Nothing Then Exit Sub

        Select Case True
            Case mvarSelectedItem.GetType Is GetType(Member)
                ' Code 9 is stored before the forward; OnMenuLastYear reads the selection again
                ' itself.
                PostaviIndeksVremenskogPomaka = 9
                OnMenuLastYear(sender, e)
            Case mvarSelectedItem.GetType Is GetType(CPMember)

                Dim CPMember As CPMember

                Try

                    If DirectCast(mvarSelectedItem, CPMember).TimeMember_Member Is Nothing Then Exit Sub
                    Dim TimeMeber As Member

                    TimeMeber = DirectCast(mvarSelectedItem, CPMember).TimeMember_Member
                    If TimeMeber.Dimension.IsTimeDimension = False Then Exit Sub

                    Dim FCPLag As FormSelectLag
                    Dim DA As Boolean = False
                    Dim Index As Integer

                    FCPLag = New FormSelectLag("", "")
                    FCPLag.ImageList16 = Me.ImageList16
                    FCPLag.ImageList16Olap = Me.ImageList16Olap
                    FCPLag.SetButtonIcons()

                    If Not (CPParentForm Is Nothing) Then
                        FCPLag.ShowDialog(CPParentForm)
                        FCPLag.SendToBack()
                        CPParentForm.BringToFront()
                    Else
                        FCPLag.ShowDialog(Me)
                        FCPLag.SendToBack()
                        Me.BringToFront()
                    End If

                    If FCPLag.DialogOk Then
                        DA = True
                        Index = FCPLag.Index
                    End If

                    FCPLag.Close()
                    FCPLag.Dispose()
                    FCPLag = Nothing

                    If Not DA Then Exit Sub
                    If Index = 0 Then Exit Sub

                    ' Each confirmed dialog builds a fresh CPMember; the selected one is not
                    ' changed.
                    CPMember = New CPMember(TimeMeber, True, True)
                    CPMember.CPMemberOption = CPMember.CPOption.Radj
                    CPMember.Lag = Index

                    Dim ItemPresent As Boolean = True

                    If CPMember.UniqueName <> "" Then ItemPresent = IsItemPresent("", CPMember.UniqueName)

                    If ItemPresent = True Then Exit Sub

                    Dim LI As ListViewItem
                    LI = Me.AddListItem(CPMember.Caption, CPMember, 34)

                    Me.ListViewControl.Refresh()

                    'Get any custom code to process
                    RaiseEvent PropertyChanged(Me, PropertyEnum.Member, CType(Nothing, Object))

                Catch ex As Exception

                End Try
        End Select

    End Sub

    ''' <summary>
    ''' Click handler for Last Quarter; same flow as Last Week, with code 5 on the Member path.
    ''' </summary>
    Private Sub OnMenuLastQuarter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuTimeFunction_LastQuarter.Click

        If mvarSelectedItem Is Nothing Then Exit Sub

        Select Case True
            Case mvarSelectedItem.GetType Is GetType(Member)
                ' Code 5 is stored before the forward, as in the other period handlers.
                PostaviIndeksVremenskogPomaka = 5
                OnMenuLastYear(sender, e)
            Case mvarSelectedItem.GetType Is GetType(CPMember)

                Dim CPMember As CPMember

                Try

                    If DirectCast(mvarSelectedItem, CPMember).TimeMember_Member Is Nothing Then Exit Sub
                    Dim TimeMeber As Member

                    TimeMeber = DirectCast(mvarSelectedItem, CPMember).TimeMember_Member
                    If TimeMeber.Dimension.IsTimeDimension = False Then Exit Sub

                    Dim FCPLag As FormSelectLag
                    Dim DA As Boolean = False
                    Dim Index As Integer

                    FCPLag = New FormSelectLag("", "")
                    FCPLag.ImageList16 = Me.ImageList16
                    FCPLag.ImageList16Olap = Me.ImageList16Olap
                    FCPLag.SetButtonIcons()

                    If Not (CPParentForm Is Nothing) Then
                        FCPLag.ShowDialog(CPParentForm)
                        FCPLag.SendToBack()
                        CPParentForm.BringToFront()
                    Else
                        FCPLag.ShowDialog(Me)
                        FCPLag.SendToBack()
                        Me.BringToFront()
                    End If

                    If FCPLag.DialogOk Then
                        DA = True
                        Index = FCPLag.Index
                    End If

                    FCPLag.Close()
                    FCPLag.Dispose()
                    FCPLag = Nothing

                    If Not DA Then Exit Sub
                    If Index = 0 Then Exit Sub

                    CPMember = New CPMember(TimeMeber, True, True)
                    CPMember.CPMemberOption = CPMember.CPOption.Radj
                    CPMember.Lag = Index

                    Dim ItemPresent As Boolean = True

                    If CPMember.UniqueName <> "" Then ItemPresent = IsItemPresent("", CPMember.UniqueName)

                    ' When a matching unique name is already listed, the dialog has still been
                    ' shown, but the list and listeners are left untouched.
                    If ItemPresent = True Then Exit Sub

                    Dim LI As ListViewItem
                    LI = Me.AddListItem(CPMember.Caption, CPMember, 34)

                    Me.ListViewControl.Refresh()

                    'Get any custom code to process
                    RaiseEvent PropertyChanged(Me, PropertyEnum.Member, CType(Nothing, Object))

                Catch ex As Exception

                End Try
        End Select

    End Sub

#Region "Context Menu Date Part Functions"
    ''' <summary>
    ''' Date formats are kept per cube under the Documents folder in GarroTix.CubePlayer\DTF. The
    ''' file name joins the server, database and cube names. For example, server "olap1", database
    ''' "Sales" and cube "Orders" give "olap1.Sales.Orders.xml".
    ''' </summary>
    Private Sub LoadDateFormats()

        Dim CubeDateFormatptr As String


        ' Personal is the user's Documents folder, so formats are kept per user as well as per
        ' cube.
        Dim Path As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        Dim dir As New System.IO.DirectoryInfo(Path)

        ' The path is joined with backslashes, following Windows separators.
        CubeDateFormatptr = Path + "\GarroTix.CubePlayer\DTF"
        ' Server, Database and Cube must be set before this runs, since their Name is read without
        ' a check; the parts are joined with dots as they stand.
        Dim CubeDateFormat As String = Server.Name + "." + Database.Name + "." + Cube.Name + ".xml"


        ' Three outcomes: folder and file present, so DateFormats is replaced by the loaded
        ' definition; folder present without the file, so DateFormats is unchanged; no folder, so
        ' it is created and DateFormats is unchanged, which means nothing loads on first use.
        If System.IO.Directory.Exists(CubeDateFormatptr) Then
            If System.IO.File.Exists(CubeDateFormatptr + "\" + CubeDateFormat) Then
                DateFormats = DateFormatDefinition.Load(CubeDateFormatptr + "\" + CubeDateFormat)
            End If
        Else
            System.IO.Directory.CreateDirectory(CubeDateFormatptr)
        End If

    End Sub

    ''' <summary>
    ''' Click handler for This Year; same flow as Last Week, with code 10 on the Member path.
    ''' </summary>
    Private Sub OnMenuThisYear(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuTimeFunction_ThisYear.Click

        If mvarSelectedItem Is Nothing Then Exit Sub

        Select Case True
            Case mvarSelectedItem.GetType Is GetType(Member)
                ' Code 10 is stored, then the Member is forwarded like the other periods.
                PostaviIndeksVremenskogPomaka = 10
                OnMenuLastYear(sender, e)


            Case mvarSelectedItem.GetType Is GetType(CPMember)

                Dim CPMember As CPMember

                Try

                    If DirectCast(mvarSelectedItem, CPMember).TimeMember_Member Is Nothing Then Exit Sub
                    Dim TimeMeber As Member

                    TimeMeber = DirectCast(mvarSelectedItem, CPMember).TimeMember_Member
                    If TimeMeber.Dimension.IsTimeDimension = False Then Exit Sub

                    Dim FCPLag As FormSelectLag
                    Dim DA As Boolean = False
                    Dim Index As Integer

                    FCPLag = New FormSelectLag("", "")
                    FCPLag.ImageList16 = Me.ImageList16
                    FCPLag.ImageList16Olap = Me.ImageList16Olap
                    FCPLag.SetButtonIcons()

                    If Not (CPParentForm Is Nothing) Then
                        FCPLag.ShowDialog(CPParentForm)
                        FCPLag.SendToBack()
                        CPParentForm.BringToFront()
                    Else
                        FCPLag.ShowDialog(Me)
                        FCPLag.SendToBack()
                        Me.BringToFront()
                    End If

                    If FCPLag.DialogOk Then
                        DA = True
                        Index = FCPLag.Index
                    End If

                    FCPLag.Close()
                    FCPLag.Dispose()
                    FCPLag = Nothing

                    If Not DA Then Exit Sub
                    If Index = 0 Then Exit Sub

                    CPMember = New CPMember(TimeMeber, True, True)
                    CPMember.CPMemberOption = CPMember.CPOption.Radj
                    CPMember.Lag = Index

                    Dim ItemPresent As Boolean = True

                    If CPMember.UniqueName <> "" Then ItemPresent = IsItemPresent("", CPMember.UniqueName)

                    If ItemPresent = True Then Exit Sub

                    Dim LI As ListViewItem
                    LI = Me.AddListItem(CPMember.Caption, CPMember, 34)

                    Me.ListViewControl.Refresh()

                    'Get any custom code to process
                    RaiseEvent PropertyChanged(Me, PropertyEnum.Member, CType(Nothing, Object))

                Catch ex As Exception
                End Try
        End Select

    End Sub

    ''' <summary>
    ''' The only handler bound to the Last Year item. It stores 6 and forwards without checking the
    ''' selection's type, so a CPMember selection reaches the not-supported message in
    ''' OnMenuLastYear instead of a lag dialog.
    ''' </summary>
    Private Sub OnMenuTimeFunctionLastYear(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuTimeFunction_LastYear.Click
        PostaviIndeksVremenskogPomaka = 6
        OnMenuLastYear(sender, e)
    End Sub

    ''' <summary>
    ''' This handler does not set PostaviIndeksVremenskogPomaka. The other period handlers, and
    ''' the Last Year click above, set it before they call here.
    ''' </summary>
    Private Sub OnMenuLastYear(ByVal sender As Object, ByVal e As System.EventArgs)
        ' OnMenuLastYear has no Handles clause; it runs only when one of the click handlers calls
        ' it, after the code has been stored.
        Dim MMtm As Member

        ' A click with nothing selected stops here as well, even after the caller has already
        ' stored its code.
        If mvarSelectedItem Is Nothing Then Exit Sub

        Select Case True

            ' For a Member the cast cannot fail, because the type was just matched exactly. The
            ' member goes to OneMenuThisLastTimemember, and any exception from it is swallowed.
            Case mvarSelectedItem.GetType Is GetType(Member)
                Try

                    MMtm = CType(mvarSelectedItem, Member)
                    OneMenuThisLastTimemember(MMtm)

                Catch ex As Exception
                End Try

            Case mvarSelectedItem.GetType Is GetType(CPMember)

                Try

                    ' Only the Last Year click reaches this branch with a CPMember, since the
                    ' other period handlers take their own CPMember path instead of forwarding.
                    ' The Try guards only the display of the message.
                    MessageBox.Show("Date Part from CPMember is not supported", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Catch ex As Exception
                End Try

        End Select

    End Sub


#End Region

#End Region

End Class

End Namespace
