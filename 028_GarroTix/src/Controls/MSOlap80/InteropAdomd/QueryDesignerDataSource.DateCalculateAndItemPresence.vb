' Adds lag-based time-function items to the designer's list view and answers questions about what
' the list already holds. The date-calculate menu handler asks the user for a lag through a modal
' dialog and builds a new calculated member on the selected item's time member. It adds that
' member only when the two-argument IsItemPresent finds no item with the same unique name. The
' IsItemPresent overloads, IsInnerQueryPresent, IsInnerQueryAllowed and DesignerInnerQueries all
' scan ListViewControl.Items and read the object stored in each item's Tag, so the Tag types
' written by AddListItem are the state they share. PrepareInnerQueryMenus replaces the list with
' items tagged with DesignerInnerQuery objects, which is the type the inner-query checks and
' DesignerInnerQueries look for.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits AdomdControlBase.BaseToolBarListView

#Region "Events"
#End Region

    ''' <summary>
    ''' Handles the date-calculate menu item. The branch depends on the exact runtime type of
    ''' mvarSelectedItem, because GetType Is GetType does not match subclasses. A selection of any
    ''' other type leaves the list unchanged.
    ''' </summary>
    Private Sub OnMenuDateCalculate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuTimeFunction_DateCalculate.Click
        ' Without a selection there is nothing to base a time calculation on.
        If mvarSelectedItem Is Nothing Then Exit Sub

        Select Case True
            Case mvarSelectedItem.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                ' The value is set to 0 before delegating, so OnMenuLastYear runs with 0 in effect
                ' rather than a value left by an earlier call.
                PostaviIndeksVremenskogPomaka = 0

                OnMenuLastYear(sender, e)

            Case mvarSelectedItem.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)
                Try

                    ' Only a calculated member that wraps a time member can be lagged. Otherwise
                    ' the handler stops before any dialog is shown.
                    If DirectCast(mvarSelectedItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).TimeMember_Member Is Nothing Then Exit Sub
                    Dim zMember As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = DirectCast(mvarSelectedItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).TimeMember_Member
                    ' The wrapped member must also belong to a time dimension. A member of any
                    ' non-time dimension is rejected here, still before the dialog.
                    If Not zMember.Dimension.IsTimeDimension Then Exit Sub

                    ' LagIndexOption gets a value only when the dialog is confirmed, and
                    ' bAddLagIndex records that. A cancelled dialog therefore never reaches the
                    ' member creation below.
                    Dim LagIndexOption As Integer
                    Dim bAddLagIndex As Boolean = False

                    Dim icSelectLag As FormSelectLag
                    icSelectLag = New FormSelectLag("", "")
                    icSelectLag.ImageList16 = ImageList16
                    icSelectLag.ImageList16Olap = ImageList16Olap
                    icSelectLag.SetButtonIcons()
                    ' The dialog is owned by the parent form when one is set and by this control
                    ' otherwise. After the modal call returns, the dialog is sent back and that
                    ' same owner is brought to the front.
                    If Not CPParentForm Is Nothing Then
                        icSelectLag.ShowDialog(CPParentForm)
                        icSelectLag.SendToBack()
                        CPParentForm.BringToFront()
                    Else
                        icSelectLag.ShowDialog(Me)
                        icSelectLag.SendToBack()
                        Me.BringToFront()
                    End If
                    ' The chosen index is read before Close and Dispose, because the form is not
                    ' used after them.
                    If icSelectLag.DialogOk Then
                        bAddLagIndex = True
                        LagIndexOption = icSelectLag.Index
                    End If
                    icSelectLag.Close()
                    icSelectLag.Dispose()
                    icSelectLag = Nothing

                    If Not bAddLagIndex Then Exit Sub

                    ' An index of 0 is treated like a cancel and adds nothing.
                    If LagIndexOption = 0 Then Exit Sub

                    ' A separate calculated member is built on the time member, so the selected
                    ' item is not modified.
                    Dim zCPMember As New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(zMember, True, True)
                    zCPMember.CPMemberOption = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.TimeFunction
                    zCPMember.Lag = LagIndexOption

                    ' bIsItemPresent starts as True, so a new member whose UniqueName is empty
                    ' counts as already present and is never added. Only a non-empty name is
                    ' checked against the list.
                    Dim bIsItemPresent As Boolean = True
                    If zCPMember.UniqueName <> "" Then
                        bIsItemPresent = IsItemPresent("", zCPMember.UniqueName)
                    End If
                    If bIsItemPresent Then Exit Sub
                    ' The new member becomes the Tag of the added item, which is what the Tag
                    ' scans in this class read later.
                    Dim zItem As Windows.Forms.ListViewItem = AddListItem(zCPMember.Caption, zCPMember, 34)
                    ListViewControl.Refresh()

                    ' Listeners hear about changed list items only after an item was actually
                    ' added. Every early exit above skips this event.
                    RaiseEvent PropertyChanged(Me, PropertyEnum.ListViewItems, Nothing)
                Catch exc As Exception
                End Try

        End Select

    End Sub

    ''' <summary>
    ''' Reports whether the list already holds anything from the given dimension. Each tagged item
    ''' is matched on its exact type, and the dimension reached through it is compared by
    ''' UniqueName, case-sensitively. An empty list, or one with only untagged items, gives False.
    ''' </summary>
    Friend Function IsItemPresent(ByRef MyItem As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension) As Boolean

        If ListViewControl.Items.Count > 0 Then
            For Each zItem As Windows.Forms.ListViewItem In ListViewControl.Items
                ' Untagged items are skipped, so they never count as a match.
                If Not zItem.Tag Is Nothing Then

                    Select Case True
                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
                            If DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level).Dimension.UniqueName.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then Return True

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                            If DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).Dimension.UniqueName.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then Return True

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)
                            ' A calculated member is judged by its Parent's dimension, not by its
                            ' own.
                            If DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).Parent.Dimension.UniqueName.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then Return True

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)
                            ' A calculated level is judged through the level it wraps.
                            If DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel).Level.Dimension.UniqueName.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then Return True

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPIMember)
                            ' KPI members, measures and measure groups are not compared by name.
                            ' They count as present only when the dimension asked about is the
                            ' measures dimension.
                            If MyItem.IsMeasureDimension Then Return True

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
                            With DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
                                ' A range counts if either its start member or its end member lies
                                ' in the dimension.
                                If .StartMember.Dimension.UniqueName.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then Return True
                                If .EndMember.Dimension.UniqueName.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then Return True
                            End With

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
                            With DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
                                If .Member.Dimension.UniqueName.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then Return True
                            End With

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                            If MyItem.IsMeasureDimension Then Return True

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup)
                            If MyItem.IsMeasureDimension Then Return True

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
                            If DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember).Dimension.UniqueName.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then Return True

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
                            If DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).Dimension.UniqueName.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then Return True

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
                            With DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
                                If .Heirarchies.Count > 0 Then
                                    For Each zHeirarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In .Heirarchies
                                        ' Named sets are matched case-insensitively by
                                        ' upper-casing both names, unlike the other cases. A set
                                        ' with several hierarchies matches if any one of them is
                                        ' in the dimension; for example, 'Sales' and 'SALES'
                                        ' compare equal here.
                                        If zHeirarchy.Dimension.UniqueName.ToUpper.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName.ToUpper) Then Return True
                                    Next
                                End If
                            End With

                        Case Else
                            ' Any Tag type not listed above, such as a DesignerInnerQuery placed
                            ' by PrepareInnerQueryMenus, makes the method report True at once,
                            ' whatever dimension was asked about.
                            Return True
                    End Select

                End If
            Next
        End If

        ' Reached only when no tagged item matched.
        Return False

    End Function

    ''' <summary>
    ''' Runs the same scan as the dimension overload but compares at hierarchy level. Items from two
    ''' different hierarchies of one dimension therefore do not count as the same here.
    ''' </summary>
    Friend Function IsItemPresent(ByRef MyItem As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) As Boolean

        If ListViewControl.Items.Count > 0 Then
            For Each zItem As Windows.Forms.ListViewItem In ListViewControl.Items
                If Not zItem.Tag Is Nothing Then

                    Select Case True
                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
                            If DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level).Heirarchy.UniqueName.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then Return True

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                            If DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).Heirarchy.UniqueName.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then Return True

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)
                            ' Uses the hierarchy of the calculated member's Parent.
                            If DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).Parent.Heirarchy.UniqueName.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then Return True

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)
                            If DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel).Level.Heirarchy.UniqueName.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then Return True

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPIMember)
                            ' As in the dimension overload, measure-like items match only the
                            ' measures hierarchy.
                            If MyItem.IsMeasureHierarchy Then Return True

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
                            With DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
                                If .StartMember.Heirarchy.UniqueName.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then Return True
                                If .EndMember.Heirarchy.UniqueName.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then Return True
                            End With

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
                            With DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
                                If .Member.Heirarchy.UniqueName.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then Return True
                            End With

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                            If MyItem.IsMeasureHierarchy Then Return True

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup)
                            If MyItem.IsMeasureHierarchy Then Return True

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
                            If DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember).Heirarchy.UniqueName.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then Return True

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
                            If DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).Heirarchy.UniqueName.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then Return True

                        Case zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
                            With DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
                                If .Heirarchies.Count > 0 Then
                                    For Each zHeirarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In .Heirarchies
                                        ' The named set's hierarchies are compared by their own
                                        ' UniqueName, upper-cased on both sides.
                                        If DirectCast(zHeirarchy, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName.ToUpper.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName.ToUpper) Then Return True
                                    Next
                                End If
                            End With

                        Case Else
                            ' Unlisted Tag types again count as present.
                            Return True
                    End Select

                End If
            Next
        End If

        Return False

    End Function

    ''' <summary>
    ''' Only items tagged exactly as Measure are compared, so a KPI, measure group or calculated
    ''' member never makes a measure count as present. The UniqueName comparison is case-sensitive.
    ''' </summary>
    Friend Function IsItemPresent(ByRef MyItem As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) As Boolean

        If ListViewControl.Items.Count > 0 Then
            For Each zItem As Windows.Forms.ListViewItem In ListViewControl.Items
                If Not zItem.Tag Is Nothing AndAlso zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) Then
                    If DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).UniqueName.Equals(DirectCast(MyItem, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then Return True
                End If
            Next
        End If

        Return False

    End Function

    ''' <summary>
    ''' Measure groups are matched only against other measure-group items, by exact UniqueName.
    ''' MyItem's UniqueName is read directly, without the BaseObject cast used elsewhere.
    ''' </summary>
    Friend Function IsItemPresent(ByRef MyItem As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup) As Boolean

        If ListViewControl.Items.Count > 0 Then
            For Each zItem As Windows.Forms.ListViewItem In ListViewControl.Items
                If Not zItem.Tag Is Nothing AndAlso zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup) Then
                    If DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup).UniqueName.Equals(MyItem.UniqueName) Then Return True
                End If
            Next
        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns True as soon as one item carries a DesignerInnerQuery Tag. An empty list gives
    ''' False.
    ''' </summary>
    Friend Function IsInnerQueryPresent() As Boolean

        If ListViewControl.Items.Count > 0 Then
            For Each zItem As Windows.Forms.ListViewItem In ListViewControl.Items
                If Not zItem.Tag Is Nothing AndAlso zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DesignerInnerQuery) Then Return True
            Next
        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns True only when every tagged item is a DesignerInnerQuery, and untagged items are
    ''' ignored. An empty list gives True, so inner queries are allowed on an empty list or on one
    ''' that holds only inner queries.
    ''' </summary>
    Friend Function IsInnerQueryAllowed() As Boolean

        Dim bReturnValue As Boolean = True

        If ListViewControl.Items.Count > 0 Then
            For Each zItem As Windows.Forms.ListViewItem In ListViewControl.Items

                If Not zItem.Tag Is Nothing AndAlso Not zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DesignerInnerQuery) Then
                    ' One item of any other type decides the result, so the scan stops there.
                    bReturnValue = False
                    Exit For
                End If

            Next
        End If

        Return bReturnValue

    End Function

    ''' <summary>
    ''' Rebuilds the list from the query designer's inner queries.
    ''' </summary>
    Friend Sub PrepareInnerQueryMenus()

        ' Only filter lists against SQL Analysis Services servers are affected. In every other
        ' case the list is left untouched.
        If DataType <> DataTypeEnum.FilterData Then Exit Sub
        If mvarQueryDesigner.Cube.ServerType <> Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.SQLAnalysisServices Then Exit Sub
        Dim zInnerQueries As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DesignerInnerQueries = mvarQueryDesigner.DesignerInnerQueries

        ' The list is replaced only when at least one inner query exists and the designer has
        ' UseInnerQuery set. If either is missing, the current items stay.
        If Not zInnerQueries Is Nothing AndAlso zInnerQueries.Count > 0 AndAlso mvarQueryDesigner.UseInnerQuery Then
            ' ClearAllItems runs before any lookup, so if no inner query resolves, the list ends
            ' up empty.
            ClearAllItems(False)
            For Each zItem As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DesignerInnerQuery In zInnerQueries
                Dim zCPInnerQuery As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery = Nothing
                ' An inner query that the cube cannot resolve by group and item name is skipped.
                ' For example, two entries with only one found give one list item.
                zCPInnerQuery = Cube.CPInnerQuery(zItem.GroupName, zItem.ItemName)
                If Not zCPInnerQuery Is Nothing Then
                    Dim efIcon As OlapIcons16 = OlapIcons16.CPInnerQuery
                    Dim newItem As New Windows.Forms.ListViewItem
                    newItem.ImageIndex = efIcon
                    newItem.Text = zItem.ItemName
                    ' The DesignerInnerQuery, not the resolved CPInnerQuery, becomes the Tag. That
                    ' is the type that DesignerInnerQueries, IsInnerQueryPresent and
                    ' IsInnerQueryAllowed look for.
                    AddListItem(newItem, zItem)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns True for the six server types listed. Any other type falls out of the Select with no
    ''' Return, so the Get yields False, the Boolean default.
    ''' </summary>
    Public ReadOnly Property UseFilter() As Boolean
        Get
            Select Case mvarQueryDesigner.Cube.ServerType
                Case Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.LocalCube : Return True
                Case Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MicrosoftAnalysisServices : Return True
                Case Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.OracleOLAP : Return True
                Case Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.SAPBW : Return True
                Case Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.SAPHana : Return True
                Case Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.SQLAnalysisServices : Return True
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Builds a new collection on each read from the items tagged exactly as DesignerInnerQuery, in
    ''' list order. Adding to the returned collection therefore does not add items to the list.
    ''' </summary>
    Public ReadOnly Property DesignerInnerQueries() As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DesignerInnerQueries
        Get
            Dim zInnerQueries As New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DesignerInnerQueries

            If ListViewControl.Items.Count > 0 Then
                For Each zItem As Windows.Forms.ListViewItem In ListViewControl.Items
                    ' Untagged items and items with any other Tag type are left out.
                    If Not zItem.Tag Is Nothing AndAlso zItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DesignerInnerQuery) Then
                        zInnerQueries.Add(DirectCast(zItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DesignerInnerQuery))
                    End If
                Next
            End If

            Return zInnerQueries
        End Get
    End Property

End Class
End Namespace
